using System;
using System.Configuration;
using System.Data.Common;
using System.Globalization;
using Npgsql;

namespace Fennoren.Web.Help
{
    /// <summary>
    /// Connections, commands and lookups on the database named by the connection string "Fennoren",
    /// and the text helpers that the print formats share.
    /// </summary>
    public class Helper
    {
        private static readonly string[] Units = { "Zero", "One", "Two", "Three", "Four", "Five", "Six", "Seven", "Eight", "Nine", "Ten",
            "Eleven", "Twelve", "Thirteen", "Fourteen", "Fifteen", "Sixteen", "Seventeen", "Eighteen", "Nineteen" };
        private static readonly string[] Tens = { "", "", "Twenty", "Thirty", "Forty", "Fifty", "Sixty", "Seventy", "Eighty", "Ninety" };

        public static DbConnection GetConnection()
        {
            return new NpgsqlConnection(ConfigurationManager.ConnectionStrings["Fennoren"].ConnectionString);
        }

        public static DbCommand GetCommand()
        {
            return new NpgsqlCommand();
        }

        /// <summary>
        /// Runs the SQL on an open connection, with the values as the parameters @p0, @p1 and so on,
        /// and returns the first column of the first row, or null when there is no row.
        /// </summary>
        public static object GetScalar(DbConnection con, string sql, params object[] values)
        {
            using (DbCommand cmd = GetCommand())
            {
                cmd.Connection = con;
                cmd.CommandText = sql;
                for (int i = 0; i < values.Length; i++)
                {
                    DbParameter parameter = cmd.CreateParameter();
                    parameter.ParameterName = "p" + i;
                    parameter.Value = values[i];
                    cmd.Parameters.Add(parameter);
                }
                return cmd.ExecuteScalar();
            }
        }

        /// <summary>
        /// Calls a lookup routine with one value and returns the XML text it gives, or "" when it finds
        /// no row.
        /// </summary>
        public static string GetResult4StoredProcedure(string procedure, string value)
        {
            using (DbConnection con = GetConnection())
            {
                con.Open();
                return Convert.ToString(GetScalar(con, "SELECT " + procedure + "(@p0)", value));
            }
        }

        /// <summary>
        /// Turns a day/month/year date such as "02/04/2012" into "2012-04-02", which CDate reads
        /// whatever the culture.
        /// </summary>
        public static string DateFormat(string date)
        {
            return DateTime.ParseExact(date, "dd/MM/yyyy", CultureInfo.InvariantCulture).ToString("yyyy-MM-dd");
        }

        /// <summary>
        /// Gives an amount such as "157.50" in words, in rupees and paise with Indian grouping:
        /// "Rupees One Hundred Fifty Seven and Fifty Paise Only".
        /// </summary>
        public static string AmountInWords(string amount)
        {
            long paise = (long)Math.Round(decimal.Parse(amount, CultureInfo.InvariantCulture) * 100, MidpointRounding.AwayFromZero);
            string words = "Rupees " + NumberInWords(paise / 100);
            if (paise % 100 > 0)
            {
                words = words + " and " + NumberInWords(paise % 100) + " Paise";
            }
            return words + " Only";
        }

        private static string NumberInWords(long number)
        {
            if (number >= 10000000)
            {
                return GroupInWords(number / 10000000, " Crore", number % 10000000);
            }
            if (number >= 100000)
            {
                return GroupInWords(number / 100000, " Lakh", number % 100000);
            }
            if (number >= 1000)
            {
                return GroupInWords(number / 1000, " Thousand", number % 1000);
            }
            if (number >= 100)
            {
                return GroupInWords(number / 100, " Hundred", number % 100);
            }
            if (number >= 20)
            {
                return Tens[number / 10] + (number % 10 > 0 ? " " + Units[number % 10] : "");
            }
            return Units[number];
        }

        private static string GroupInWords(long count, string group, long rest)
        {
            return NumberInWords(count) + group + (rest > 0 ? " " + NumberInWords(rest) : "");
        }
    }
}
