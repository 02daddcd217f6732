using System;
using System.Data.Common;
using Fennoren.Web.Help;

namespace Fennoren.Shopaid.Data4Sql
{
    /// <summary>
    /// The client's own settings, held in the Setup table.
    /// </summary>
    public class Setup
    {
        public static string GetClientName(DbConnection con)
        {
            return Convert.ToString(Helper.GetScalar(con, "SELECT ClientName FROM Setup"));
        }
    }
}
