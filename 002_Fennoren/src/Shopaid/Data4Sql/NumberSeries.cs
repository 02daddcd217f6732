using System.Data.Common;
using Fennoren.Web.Help;

namespace Fennoren.Shopaid.Data4Sql
{
    /// <summary>
    /// The transaction number series that the filter selects, such as "SeriesName = 'SD'".
    /// </summary>
    public class NumberSeries
    {
        private object LastNumber;

        public NumberSeries(string filter, DbConnection con)
        {
            LastNumber = Helper.GetScalar(con, "SELECT LastNumber FROM NumberSeries WHERE " + filter);
        }
    }
}
