// Stand-in for DevExpress XtraReports (DevExpress.XtraReports.UI), which no package registry here
// serves. It holds what a report's code sets (label texts, the data source and member, the
// bindings) and renders nothing.
using System.Collections.Generic;

namespace DevExpress.XtraReports.UI
{
    public class XtraReport
    {
        public object DataSource { get; set; }
        public string DataMember { get; set; }
    }

    public class XRLabel
    {
        private readonly XRBindingCollection bindings = new XRBindingCollection();

        public string Text { get; set; }
        public XRBindingCollection DataBindings { get { return bindings; } }
    }

    public class XRBinding
    {
        public XRBinding(string propertyName, object dataSource, string dataMember)
        {
            PropertyName = propertyName;
            DataSource = dataSource;
            DataMember = dataMember;
        }

        public string PropertyName { get; private set; }
        public object DataSource { get; private set; }
        public string DataMember { get; private set; }
    }

    public class XRBindingCollection : List<XRBinding>
    {
        public void Add(string propertyName, object dataSource, string dataMember)
        {
            Add(new XRBinding(propertyName, dataSource, dataMember));
        }
    }
}
