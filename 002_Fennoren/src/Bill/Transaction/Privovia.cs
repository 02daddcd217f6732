/*
 * Writes one sales bill as an 80-column plain-text file under the FilePath folder, named from the
 * transaction series and number. A caller first sets the IBillPrint properties, which only fill
 * private fields, and then calls CreatePrint. CreatePrint opens one connection and reads per-store
 * print settings, the bill header and product lines as XML, and store and customer details through
 * stored procedures. It then writes the client name, store address, customer block, product table,
 * totals, DL and TIN lines, footer and trailing feed, in that order. It returns "1" on success or
 * the exception's message on failure.
 */
using System;
using System.Collections.Generic;
using Fennoren.Web.Util4BillPrint;
using System.Collections;
using System.Data.Common;
using Fennoren.Shopaid.Data4Sql;
using System.Xml;
using System.IO;
using System.Text;
using Fennoren.Web.Help;
using Fennoren.Shopaid.Interfaces;
using System.Data.Sql;
using System.Data.SqlClient;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;


namespace Fennoren.Bill.Transaction
{
    public class Privovia : IBillPrint
    {
        #region Class Variables and Constructors

        private int Print_StoreCode;
        private int Print_TerminalNumber;
        private DateTime Print_TransactionDate;
        private int Print_TransactionNumber;
        private string Print_TransactionSeries;
        private string Print_Type;
        private string Print_FilePath;
        private string Print_Mode;
        private string PrintResult;

        DbConnection Con;

        string ParentFolderName;
        Hashtable ParamTable;
        /// <summary>
        /// Number of line breaks written after the final dash rule. It is loaded per store at the
        /// start of CreatePrint.
        /// </summary>
        int ForwardFeedLen;
        int ReverseFeedLen;
        int BottomLines;
        int TopLines;
        int NoofLines;

        Option4Store OPMS;
        OptionParameter OPM;

        public Privovia()
        {
            PrintResult = "1";
        }

        #endregion Class Variables and Constructors

        #region Create Print

        /// <summary>
        /// Status starts as "1" and is replaced by the exception message in the catch, so any
        /// failure returns text instead of throwing. Failures include a folder that can't be
        /// created, malformed XML, a missing attribute or a failed lookup. The writer and
        /// connection are closed in finally either way. A failure after the FileStream opens leaves
        /// a partly written file at path.
        /// </summary>
        public object CreatePrint()
        {
            XmlNode BillHeader;

            string result, path, TransactionKey;
            DbCommand cmd;
            DbConnection ConWeb = null;
            string strStorecode;
            XmlDocument XMLBillHeader = new XmlDocument();
            string BillCopyHeader = "";
            XmlDocument XMLBillInfo;
            StreamWriter Writer = null;
            string ClientName;

            string TextLine = "";

            XmlDocument XmlStoreAddress4PrintOut = null;
            XmlDocument XmlCustomer;
            string strCustomerCode;

            string BillCopyDetail;
            XmlNodeList BillProducts;

            string LineBreaks ="";
            int j;
            int i;
            string Status ="1";
            XmlNode StoreDetails;
            XmlNode LFCustomerDetails = null;
            // Width of every dash rule and of the customer name line. The product columns below
            // also add up to 80.
            int PageWidth = 80;
            int Billcopy = 2;
            string Footer_Message;

            string ExpDate;


            Fennoren.Shopaid.Data4Sql.NumberSeries NoSeries;
            Fennoren.Shopaid.Data4Sql.OptionGroup OptionGroup;

            try
            {
                // CreateDirectory also creates any missing parent folders, so a deep FilePath
                // works on the first print.
                if (!Directory.Exists(Print_FilePath))
                {
                    Directory.CreateDirectory(Print_FilePath);
                }

                Hashtable ht = new Hashtable();
                strStorecode = Print_StoreCode.ToString();

                ConWeb = Helper.GetConnection();
                ConWeb.Open();
                cmd = Helper.GetCommand();

                // Each setting passes through Conversions.ToInteger, so a non-numeric lookup
                // result throws and ends the print with that message as the status.
                ForwardFeedLen = Conversions.ToInteger(BillPrintHelper.GetForwardFeedLen(ConWeb, Print_StoreCode));
                BottomLines = Conversions.ToInteger(BillPrintHelper.GetBottomLines(ConWeb, Print_StoreCode));
                TopLines = Conversions.ToInteger(BillPrintHelper.GetTopLines(ConWeb, Print_StoreCode));
                NoofLines = Conversions.ToInteger(BillPrintHelper.GetNoofLines(ConWeb, Print_StoreCode));

                // The same four keys feed both bill-copy lookups, so the header and product XML
                // describe the same bill.
                ht.Add("bDate", Print_TransactionDate);
                ht.Add("bSeries", Print_TransactionSeries);
                ht.Add("bNumber", Print_TransactionNumber);
                ht.Add("SCode", strStorecode);
                // Both parts are trimmed before joining. For example, series " SD " and number 1
                // give "SD1", which also names the output file.
                TransactionKey = Strings.Trim(Print_TransactionSeries) + Strings.Trim(Print_TransactionNumber.ToString());

                BillCopyHeader = Conversions.ToString(BillPrintHelper.GetBillCopyHeader4Print(ConWeb, ht, Billcopy));
                BillCopyDetail = Conversions.ToString(BillPrintHelper.GetBillCopyDetail4Print(ConWeb, ht, Billcopy));

                XMLBillHeader = new XmlDocument();
                // LoadXml throws on empty or malformed text, and that message becomes the returned
                // status.
                XMLBillHeader.LoadXml(BillCopyHeader);

                XMLBillInfo = new XmlDocument();
                XMLBillInfo.LoadXml(BillCopyDetail);
                // The "//" XPath searches the whole document. SelectSingleNode returns the first
                // BillHeader, or null if there is none, in which case the later attribute reads
                // throw into the catch.
                BillHeader = XMLBillHeader.DocumentElement.SelectSingleNode("//BillInfo/BillHeader");
                BillProducts = XMLBillInfo.DocumentElement.SelectNodes("//BillInfo/Product");

                OptionGroup = new OptionGroup("OptionGroupDescription = 'Bill'", ConWeb);
                // Single quotes in the series are doubled before it is placed in the filter text,
                // so A'B becomes A''B. A null series becomes an empty string.
                NoSeries = new NumberSeries("SeriesName = '" + (Print_TransactionSeries ?? "").Replace("'", "''") + "'", ConWeb);
                XmlDocument XMLResult = new XmlDocument();
                XMLResult.LoadXml(OptionGroup.GetOptionParametersXML(Print_StoreCode));
                XmlNode BillOptions = XMLResult.SelectSingleNode("//BillOptions/Parameter[@ParameterKey = 'PrintPatient']");

                // With series "SD" and number 1, the file is FilePath\SD1.txt.
                path = Print_FilePath + "\\" + TransactionKey + ".txt";
                // FileMode.Create overwrites an earlier copy of the same bill. The finally block
                // closes the writer, and with it the stream, when an exception is thrown.
                FileStream Fw = new FileStream(path, FileMode.Create, FileAccess.Write);
                Writer = new StreamWriter(Fw);

                ClientName = Setup.GetClientName(ConWeb);

                // PadLeft to round(40 + length/2) centres the name on an 80-column page. A
                // 20-character name pads to 50, giving 30 leading spaces. Math.Round rounds halves
                // to even, so a 21-character name gives 50.5, which rounds to 50.
                Writer.WriteLine(ClientName.PadLeft((int)System.Math.Round(40.0 + ClientName.Length / 2.0)));

                // A store code that evaluates to zero skips the lookup. XmlStoreAddress4PrintOut
                // then stays null, and the store's address, DL and TIN lines print empty.
                if (Conversion.Val(strStorecode) != 0.0)
                {
                    result = Helper.GetResult4StoredProcedure("ssp_GetStoreDetails4PrintOut", strStorecode);
                    // A result without the StoreDetails tag is treated as a failed lookup. The
                    // thrown message joins the header XML with the procedure name.
                    if (result.Contains("<StoreDetails>"))
                    {
                        XmlStoreAddress4PrintOut = new XmlDocument();
                        XmlStoreAddress4PrintOut.LoadXml(result);
                    }
                    else
                    {
                        throw new ApplicationException(BillCopyHeader + " - ssp_GetStoreDetails4PrintOut");
                    }
                }

                // The "?." keeps StoreDetails null when no lookup ran. Each "?? """ below then
                // treats that case as an empty field.
                StoreDetails = XmlStoreAddress4PrintOut?.DocumentElement.SelectSingleNode("//StoreDetails/Store");

                StringBuilder sbAddress_Store = new StringBuilder();
                // The comma goes only before Address2, so an empty Address1 with a non-empty
                // Address2 leaves a leading comma.
                if ((StoreDetails?.Attributes["Address1"].Value ?? "") != "")
                {
                    sbAddress_Store.Append(StoreDetails.Attributes["Address1"].Value);
                }

                if ((StoreDetails?.Attributes["Address2"].Value ?? "") != "")
                {
                    sbAddress_Store.Append("," + StoreDetails.Attributes["Address2"].Value);
                }

                // An empty buffer pads to exactly 40, so a store without these fields still prints
                // a line of spaces.
                Writer.WriteLine(sbAddress_Store.ToString().PadLeft((int)System.Math.Round((40 + sbAddress_Store.ToString().Length / 2.0))));
                sbAddress_Store = new StringBuilder();
                // The second address line is Address3, a comma, the city, a space and the pincode,
                // each part added only when non-empty.
                if ((StoreDetails?.Attributes["Address3"].Value ?? "") != "")
                {
                    sbAddress_Store.Append(StoreDetails.Attributes["Address3"].Value + ",");
                }

                if ((StoreDetails?.Attributes["CityName"].Value ?? "") != "")
                {
                    sbAddress_Store.Append(StoreDetails.Attributes["CityName"].Value);
                }
                if ((StoreDetails?.Attributes["Pincode"].Value ?? "") != "")
                {
                    sbAddress_Store.Append(" " + StoreDetails.Attributes["Pincode"].Value);
                }

                Writer.WriteLine(sbAddress_Store.ToString().PadLeft((int)System.Math.Round((40 + sbAddress_Store.ToString().Length / 2.0))));
                if ((StoreDetails?.Attributes["LandLine"].Value ?? "") != "")
                {
                    // The label is right-aligned within 40 characters, so the number starts at
                    // column 41.
                    Writer.WriteLine(" Phone No : ".PadLeft(40) + StoreDetails.Attributes["LandLine"].Value);
                }
                Writer.WriteLine();

                string TransactionDate;
                TransactionDate = Conversions.ToString(Print_TransactionDate);

                // The date text is split on "/" and its first two parts are swapped. For example,
                // "04/02/2012" prints as "02/04/2012". Text with fewer than three slash-separated
                // parts makes the indexing throw into the catch.
                Writer.WriteLine(("CASH SALES : " + TransactionKey).PadRight(40) + ("Date : " + TransactionDate.Split('/')[1] + "/" + TransactionDate.Split('/')[0] + "/" + TransactionDate.Split('/')[2]).PadLeft(40));

                Writer.WriteLine(("Dr : " + BillHeader.Attributes["DoctorName"].Value).PadRight(40));

                Writer.WriteLine(("Name : " + BillHeader.Attributes["CustomerCode"].Value + " - " + BillHeader.Attributes["CustomerName"].Value).PadRight(PageWidth));

                    // The buffer is reused for the customer address, so it is emptied here and
                    // again after each printed line.
                    sbAddress_Store.Remove(0,sbAddress_Store.Length);

                    strCustomerCode = BillHeader.Attributes["CustomerCode"].Value;

                    // An empty code or "0" skips the customer lookup. LFCustomerDetails then stays
                    // null, and both address lines print blank after their prefixes.
                    if (!string.IsNullOrEmpty(strCustomerCode) && strCustomerCode != "0")
                    {
                        result = Helper.GetResult4StoredProcedure("ssp_GetCustomerDetails4PrintOut", strCustomerCode);
                        if (result.Contains("<CustomerDetails>"))
                        {
                            XmlCustomer = new XmlDocument();
                            XmlCustomer.LoadXml(result);
                            LFCustomerDetails = XmlCustomer.DocumentElement.SelectSingleNode("//CustomerDetails/Customer");
                        }
                        else
                        {
                            throw new ApplicationException(BillCopyHeader + " - ssp_GetCustomerDetails4PrintOut");
                        }
                    }

                    Writer.Write("Add : ");
                    if (LFCustomerDetails != null)
                    {
                        if (LFCustomerDetails.Attributes["CAAddress1"].Value != "")
                        {
                            sbAddress_Store.Append(LFCustomerDetails.Attributes["CAAddress1"].Value + ",");
                        }

                        if (LFCustomerDetails.Attributes["CAAddress2"].Value != "")
                        {
                            sbAddress_Store.Append(LFCustomerDetails.Attributes["CAAddress2"].Value + ",");
                        }
                    }

                    // Each customer address line is cut to 75 characters after its prefix. Every
                    // non-empty part keeps its trailing comma, dash or dot.
                    Writer.WriteLine(Strings.Left(sbAddress_Store.ToString(), 75));

                    sbAddress_Store.Remove(0, sbAddress_Store.Length);
                    // Six spaces, the width of "Add : ", line this address up under the first one.
                    Writer.Write("      ");
                    if (LFCustomerDetails != null)
                    {
                        if (LFCustomerDetails.Attributes["CAAddress3"].Value != "")
                        {
                            sbAddress_Store.Append(LFCustomerDetails.Attributes["CAAddress3"].Value + ",");
                        }

                        if (LFCustomerDetails.Attributes["CACityName"].Value != "")
                        {
                            sbAddress_Store.Append(LFCustomerDetails.Attributes["CACityName"].Value + "-");
                        }

                        if (LFCustomerDetails.Attributes["CAPinCode"].Value != "")
                        {
                            sbAddress_Store.Append(LFCustomerDetails.Attributes["CAPinCode"].Value + ".");
                        }
                    }

                    Writer.WriteLine(Strings.Left(sbAddress_Store.ToString(), 75));
                    sbAddress_Store.Remove(0, sbAddress_Store.Length);

                // The rule is written without a line end. The "\r\n" that starts the header line
                // below ends it.
                for (i = 1; i <= PageWidth; i++)
                {
                    Writer.Write("-");
                }

                // Header widths are 4, 24, 10, 7, 7, 11 and 10, with single spaces between them,
                // to match the product lines below.
                TextLine = TextLine + "Qty".PadLeft(4) + " ";
                TextLine = TextLine + "Particulars".PadRight(24) + " ";
                TextLine = TextLine + "Mfg Name".PadRight(10) + " ";
                TextLine = TextLine + "Batch".PadRight(7) + " ";
                TextLine = TextLine + "Expiry".PadRight(7) + " ";
                TextLine = TextLine + "Rate".PadRight(11) + " ";

                TextLine = TextLine + "Amount".PadRight(10);

                Writer.WriteLine("\r\n" + TextLine);

                for (i = 1; i <= PageWidth; i++)
                {
                    Writer.Write("-");
                }

                Writer.WriteLine();

                 foreach (XmlNode BillProduct in BillProducts)
                    {
                        // A three-part date keeps the second and third parts, and a two-part date
                        // keeps both. The year is cut to its last two digits, so "15/08/2025" and
                        // "08/2025" both become "08/25". A value with no slash throws on the [1]
                        // index.
                        if (BillProduct.Attributes["ExpiryDate"].Value != "")
                        {
                            if (BillProduct.Attributes["ExpiryDate"].Value.Split('/').Length > 2)
                            {
                                ExpDate = BillProduct.Attributes["ExpiryDate"].Value.Split('/')[1] + "/" + (BillProduct.Attributes["ExpiryDate"].Value.Split('/')[2].Length > 2 ? Strings.Right(BillProduct.Attributes["ExpiryDate"].Value.Split('/')[2], 2) : BillProduct.Attributes["ExpiryDate"].Value.Split('/')[2]);
                            }
                            else
                            {
                                ExpDate = BillProduct.Attributes["ExpiryDate"].Value.Split('/')[0] + "/" + (BillProduct.Attributes["ExpiryDate"].Value.Split('/')[1].Length > 2 ? Strings.Right(BillProduct.Attributes["ExpiryDate"].Value.Split('/')[1], 2) : BillProduct.Attributes["ExpiryDate"].Value.Split('/')[1]);
                            }
                        }
                        else
                        {
                            ExpDate = "";
                        }
                        // Column widths are 4+1+24+1+10+1+7+1+7+1+11+1+11, which is 80. Name,
                        // maker, batch and expiry are padded and cut to width. Quantity, MRP and
                        // Amount are only padded, so longer values push the later columns right.
                        StringBuilder sbProductLine = new StringBuilder();
                        sbProductLine.Append(BillProduct.Attributes["Quantity"].Value.PadLeft(4) + " ");
                        sbProductLine.Append(Strings.Left(BillProduct.Attributes["ProductName"].Value.PadRight(24), 24) + " ");
                        sbProductLine.Append(Strings.Left(BillProduct.Attributes["ManufacturerCode"].Value.PadRight(10), 10) + " ");
                        sbProductLine.Append(Strings.Left(BillProduct.Attributes["BatchDescription"].Value.PadRight(7), 7) + " ");
                        sbProductLine.Append(Strings.Left(ExpDate.PadRight(7), 7) + " ");
                        sbProductLine.Append(BillProduct.Attributes["MRP"].Value.PadLeft(11) + " ");
                        sbProductLine.Append(BillProduct.Attributes["Amount"].Value.PadLeft(11));
                        Writer.WriteLine(sbProductLine.ToString());
                    }

                Writer.WriteLine();
                for (i = 1; i <= PageWidth; i++)
                {
                    Writer.Write("-");
                }
                Writer.WriteLine();
                // Items 15, ROD 12, discount 20 and total 33 add up to 80. The blank 20 used when
                // the discount is zero or not numeric keeps Total right-aligned at the page edge.
                TextLine = ("Items : " + BillHeader.Attributes["TotalItems"].Value).PadRight(15);
                TextLine = TextLine + ("ROD : " + Strings.Format(BillHeader.Attributes["ROD"].Value,"FIXED")).PadRight(12);

                if(Conversion.Val(BillHeader.Attributes["DiscountAmount"].Value) > 0)
                {
                    TextLine = TextLine + ("Discount : " + BillHeader.Attributes["DiscountAmount"].Value).PadRight(20);
                }
                else
                {
                    TextLine = TextLine + "".PadRight(20);
                }
                TextLine = TextLine + ("Total : " + BillHeader.Attributes["BillAmount"].Value).PadLeft(33);
                Writer.WriteLine(TextLine);
                for (i = 1; i <= PageWidth; i++)
                {
                    Writer.Write("-");
                }
                Writer.WriteLine();

                sbAddress_Store.Remove(0, sbAddress_Store.Length);

                if((StoreDetails?.Attributes["DLNumber"].Value ?? "") != "")
                {
                    // The "\r\n" counts toward the 75-character cut, so it survives only when the
                    // DL number has at most 67 characters. "SIGN" follows the TIN number directly
                    // with no separator.
                    sbAddress_Store.Append(Strings.Left("DLNo: " + StoreDetails.Attributes["DLNumber"].Value + "\r\n", 75));
                }

                if ((StoreDetails?.Attributes["TINNumber"].Value ?? "") != "")
                {
                    sbAddress_Store.Append(Strings.Left("TIN No: " + StoreDetails.Attributes["TINNumber"].Value + "SIGN", 75));
                }
                Writer.WriteLine(sbAddress_Store.ToString());

                for (i = 1; i <= PageWidth; i++)
                {
                    Writer.Write("-");
                }
                Writer.WriteLine();
                Footer_Message = BillPrintHelper.GetBillFooterMessage1(strStorecode, ConWeb);

                // The footer is centred on column 37 rather than 40. For example, a 30-character
                // message pads to 52, giving 22 leading spaces.
                Writer.WriteLine(Footer_Message.PadLeft((int)System.Math.Round(37.0 + Footer_Message.Length / 2.0)));
                for (i = 1; i <= PageWidth; i++)
                {
                    Writer.Write("-");
                }
                // The final rule has no line end, so the first of these breaks ends it. A
                // ForwardFeedLen of 3 writes three CRLFs, and 0 or less leaves the file ending on
                // the rule.
                if (ForwardFeedLen > 0)
                {
                    LineBreaks = "";
                    for (j = 1; j <= ForwardFeedLen; j++)
                    {

                        LineBreaks = LineBreaks + "\r\n";
                    }
                    Writer.Write(LineBreaks);
                }

                // Closing the writer flushes the buffered text to the file and closes Fw with it.
                Writer.Close();
                Fw.Close();

            }

            catch (Exception E)
            {
                // Only the message is kept. The exception type and stack trace are not returned.
                Status = E.Message;
            }
            finally
            {
                // Writer is null when the failure happens before the file opens. ConWeb is null
                // when GetConnection itself failed.
                if (Writer != null)
                {
                    Writer.Close();
                }
                if (ConWeb != null)
                {
                    ConWeb.Close();
                }
            }


            return Status;
        }

        #endregion Create Print

        #region IBillPrint Members

        /// <summary>
        /// These properties only store and return their fields. CreatePrint reads store, date,
        /// number, series and folder, so those must be set before it is called.
        /// </summary>
        public int StoreCode
        {
            get
            {
                return Print_StoreCode;
            }
            set
            {
                Print_StoreCode = value;
            }
        }

        public int TerminalNumber
        {
            get
            {
                return Print_TerminalNumber;
            }
            set
            {
                Print_TerminalNumber = value;
            }
        }

        public DateTime TransactionDate
        {
            get
            {
                return Print_TransactionDate;
            }
            set
            {
                Print_TransactionDate = value;
            }
        }

        public int TransactionNumber
        {
            get
            {
                return Print_TransactionNumber;
            }
            set
            {
                Print_TransactionNumber = value;
            }
        }

        public string TransactionSeries
        {
            get
            {
                return Print_TransactionSeries;
            }
            set
            {
                Print_TransactionSeries = value;
            }
        }

        public string Type
        {
            get
            {
                return Print_Type;
            }
            set
            {
                Print_Type = value;
            }
        }

        public string FilePath
        {
            get
            {
                return Print_FilePath;
            }
            set
            {
                Print_FilePath = value;
            }
        }

        public string Mode
        {
            get
            {
                return Print_Mode;
            }
            set
            {
                Print_Mode = value;
            }
        }

        #endregion IBillPrint Members
    }
}
