using System;
using System.Data.Common;
using Fennoren.Web.Help;

namespace Fennoren.Shopaid.Data4Sql
{
    /// <summary>
    /// The option group that the filter selects, such as "OptionGroupDescription = 'Bill'", and
    /// its parameters as set for each store.
    /// </summary>
    public class OptionGroup
    {
        private DbConnection Con;
        private string GroupDescription;

        public OptionGroup(string filter, DbConnection con)
        {
            Con = con;
            GroupDescription = Convert.ToString(Helper.GetScalar(con, "SELECT OptionGroupDescription FROM OptionGroup WHERE " + filter));
        }

        /// <summary>
        /// Gives the group's parameters for the store, such as
        /// &lt;BillOptions&gt;&lt;Parameter ParameterKey="PrintPatient" ParameterValue="1"/&gt;&lt;/BillOptions&gt;.
        /// </summary>
        public string GetOptionParametersXML(int storeCode)
        {
            string parameters = Convert.ToString(Helper.GetScalar(Con,
                "SELECT xmlagg(xmlelement(name \"Parameter\", xmlattributes(o.ParameterKey AS \"ParameterKey\", o.ParameterValue AS \"ParameterValue\")) ORDER BY o.ParameterKey)::text" +
                " FROM Option4Store o JOIN OptionGroup g ON g.OptionGroupCode = o.OptionGroupCode" +
                " WHERE g.OptionGroupDescription = @p0 AND o.StoreCode = @p1", GroupDescription, storeCode));
            return "<" + GroupDescription + "Options>" + parameters + "</" + GroupDescription + "Options>";
        }
    }
}
