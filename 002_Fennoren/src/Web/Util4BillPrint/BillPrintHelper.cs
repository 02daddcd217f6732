using System;
using System.Collections;
using System.Data.Common;
using Fennoren.Web.Help;

namespace Fennoren.Web.Util4BillPrint
{
    /// <summary>
    /// The lookups that bill print formats make: the store's bill options and the bill copy's XML.
    /// </summary>
    public class BillPrintHelper
    {
        public static object GetForwardFeedLen(DbConnection con, int storeCode)
        {
            return GetBillOption(con, storeCode, "ForwardFeedLen");
        }

        public static object GetBottomLines(DbConnection con, int storeCode)
        {
            return GetBillOption(con, storeCode, "BottomLines");
        }

        public static object GetTopLines(DbConnection con, int storeCode)
        {
            return GetBillOption(con, storeCode, "TopLines");
        }

        public static object GetNoofLines(DbConnection con, int storeCode)
        {
            return GetBillOption(con, storeCode, "NoofLines");
        }

        public static string GetBillFooterMessage1(string storeCode, DbConnection con)
        {
            return Convert.ToString(GetBillOption(con, Convert.ToInt32(storeCode), "BillFooterMessage1"));
        }

        /// <summary>
        /// Gives &lt;BillInfo&gt;&lt;BillHeader .../&gt;&lt;/BillInfo&gt; for the bill that the
        /// bDate, bSeries, bNumber and SCode entries name, or null when there is no such bill.
        /// </summary>
        public static object GetBillCopyHeader4Print(DbConnection con, Hashtable bill, int billCopy)
        {
            return GetBillCopy(con, "ssp_BillCopyHeaderXML", bill);
        }

        /// <summary>
        /// Gives &lt;BillInfo&gt;&lt;Product .../&gt;...&lt;/BillInfo&gt;, one Product a bill line.
        /// </summary>
        public static object GetBillCopyDetail4Print(DbConnection con, Hashtable bill, int billCopy)
        {
            return GetBillCopy(con, "ssp_BillCopyDetailXML", bill);
        }

        private static object GetBillCopy(DbConnection con, string procedure, Hashtable bill)
        {
            return Helper.GetScalar(con, "SELECT " + procedure + "(CAST(@p0 AS date), @p1, @p2, CAST(@p3 AS integer))",
                bill["bDate"], bill["bSeries"], bill["bNumber"], bill["SCode"]);
        }

        private static object GetBillOption(DbConnection con, int storeCode, string parameterKey)
        {
            return Helper.GetScalar(con, "SELECT o.ParameterValue FROM Option4Store o JOIN OptionGroup g ON g.OptionGroupCode = o.OptionGroupCode" +
                " WHERE g.OptionGroupDescription = @p0 AND o.StoreCode = @p1 AND o.ParameterKey = @p2", "Bill", storeCode, parameterKey);
        }
    }
}
