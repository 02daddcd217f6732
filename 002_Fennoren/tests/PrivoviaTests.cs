/*
 * Prints bills through the Privovia format, which BillFormatFactory picks by name, and checks the
 * text file's lines by position against the loaded database. Print sets every IBillPrint property
 * before CreatePrint, which returns "1" on success. CopyBill1 makes header-only variants of bill
 * SD 1, so each test can vary the store, customer code or discount.
 */
using System;
using System.Data.Common;
using System.IO;
using Fennoren.Shopaid.Interfaces;
using Fennoren.Web.Help;
using Xunit;

namespace Fennoren.Tests
{
    // Runs against the database that 002_Fennoren/db/load.sh fills.
    public class PrivoviaTests
    {
        /// <summary>
        /// xUnit builds a new instance for each test, so each test writes into its own folder and
        /// files from different tests never mix.
        /// </summary>
        private readonly string Folder = Path.Combine(Path.GetTempPath(), "fennoren-" + Guid.NewGuid().ToString("N"));

        private string Print(int storeCode, int number)
        {
            IBillPrint print = BillFormatFactory.PlugFormat("Privovia");
            print.StoreCode = storeCode;
            print.TerminalNumber = 1;
            print.TransactionDate = Convert.ToDateTime("2012-04-02");
            print.TransactionNumber = number;
            print.TransactionSeries = "SD";
            print.FilePath = Folder;
            print.Mode = "BillCopy";
            return Convert.ToString(print.CreatePrint());
        }

        private string[] PrintedLines(int number)
        {
            return File.ReadAllLines(Folder + "\\SD" + number + ".txt");
        }

        // Adds a copy of bill SD 1's header under another store and number, with no lines.
        private static void CopyBill1(int storeCode, int number, int customerCode, decimal discount)
        {
            using (DbConnection con = Helper.GetConnection())
            {
                con.Open();
                // Deleting first lets the test run again on the same database without adding a
                // duplicate header row.
                Helper.GetScalar(con, "DELETE FROM BillHeader WHERE StoreCode = @p0 AND BillNumber = @p1", storeCode, number);
                // INSERT ... SELECT matches columns by position, so this list must follow
                // BillHeader's column order; the parameters replace the store code, bill number,
                // customer code and discount.
                Helper.GetScalar(con, "INSERT INTO BillHeader SELECT @p0, BillDate, BillSeries, @p1, DoctorName, @p2, CustomerName, ROD, @p3, BillAmount" +
                    " FROM BillHeader WHERE StoreCode = 1 AND BillNumber = 1", storeCode, number, customerCode, discount);
            }
        }

        [Fact]
        public void PrintsBillSD1FromTheDatabase()
        {
            Assert.Equal("1", Print(1, 1));
            string[] lines = PrintedLines(1);

            Assert.Equal("Fennoren Pharmacy", lines[0].Trim());
            Assert.Equal("12 Market Road,Near Bus Stand", lines[1].Trim());
            Assert.Equal("Gandhi Nagar,Chennai 600020", lines[2].Trim());
            Assert.Equal("CASH SALES : SD1", lines[5].Substring(0, 40).Trim());
            Assert.EndsWith("Date : 02/04/2012", lines[5]);
            Assert.Equal("Name : 1 - Ravi Kumar", lines[7].Trim());
            Assert.Equal("Add : 4 Lake View Street,Anna Nagar,", lines[8]);
            Assert.Equal("      West Extension,Chennai-600040.", lines[9]);
            // Expiry dates of three parts, two parts and none.
            Assert.Equal("   2 Paracetamol 500mg Tablet Cipla      B1207   08/14         25.50       51.00", lines[13]);
            Assert.Equal("   1 Amoxicillin 250mg Capsul Ranbaxy    A33     08/14         84.00       84.00", lines[14]);
            Assert.Equal("   3 Cough Syrup 100ml        Dabur      C9                    13.25       39.75", lines[15]);
            // ROD and the discount come from the header; with three product lines, the totals line
            // sits at index 18.
            Assert.Equal("Items : 3      ROD : 0.25  Discount : 5.00                        Total : 170.00", lines[18]);
            Assert.Equal("TIN No: 33012345678SIGN", lines[21]);
            Assert.Equal("Thank you. Get well soon.", lines[23].Trim());
        }

        [Fact]
        public void CustomerCodeZeroPrintsAddressLabelsOnlyAndNoDiscountLeavesItsSlotBlank()
        {
            CopyBill1(1, 2, 0, 0);
            Assert.Equal("1", Print(1, 2));
            string[] lines = PrintedLines(2);

            Assert.Equal("Name : 0 - Ravi Kumar", lines[7].Trim());
            Assert.Equal("Add : ", lines[8]);
            Assert.Equal("      ", lines[9]);
            // The copy has no product lines, so the count is 0 and the totals line moves up from
            // index 18 to 15; the zero discount leaves spaces where "Discount : 5.00" stood.
            Assert.Equal("Items : 0      ROD : 0.25                                         Total : 170.00", lines[15]);
        }

        [Fact]
        public void EachPrintClosesItsConnection()
        {
            // More prints than the 100 connections that Npgsql's pool, and PostgreSQL by default, allow.
            for (int i = 0; i <= 100; i++)
            {
                // If a print left its connection open, the 101st print would wait on a pool with
                // no free connection instead of returning.
                Assert.Equal("1", Print(1, 1));
            }
        }

        [Fact]
        public void StoreCodeZeroPrintsWithoutTheStoreLines()
        {
            CopyBill1(0, 1, 1, 5);
            Assert.Equal("1", Print(0, 1));
            string[] lines = PrintedLines(1);

            // With store 0, the two address lines are blank and the name line comes at index 6,
            // one line above where it is in the store 1 print.
            Assert.Equal("", lines[1].Trim());
            Assert.Equal("", lines[2].Trim());
            Assert.Equal("Name : 1 - Ravi Kumar", lines[6].Trim());
        }

        [Fact]
        public void StoreWithoutDetailsGivesAMessageInsteadOf1()
        {
            CopyBill1(9, 1, 1, 5);
            string result = Print(9, 1);

            Assert.StartsWith("<BillInfo><BillHeader ", result);
            // Store 9 has no store details, so CreatePrint returns the bill header XML followed by
            // the name of the routine that found nothing.
            Assert.EndsWith(" - ssp_GetStoreDetails4PrintOut", result);
        }
    }
}
