/*
 * Asks BillFormatFactory.PlugFormat for the "Privovia" bill format, sets fixed store, terminal,
 * date, series, number, folder and mode values, and calls CreatePrint. The constructor wires
 * Page_Load to Load, so this runs on every request, postbacks included.
 */
using System;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

namespace Fennoren
{
	public class WebForm1 : System.Web.UI.Page
	{
        protected System.Web.UI.HtmlControls.HtmlForm form1;

        public WebForm1()
        {
            this.Load += new EventHandler(Page_Load);
        }

        protected void Page_Load(object sender, EventArgs e)
        {
            Fennoren.Shopaid.Interfaces.IBillPrint Print = BillFormatFactory.PlugFormat("Privovia");
            Print.StoreCode = 1;
            Print.TerminalNumber = 1;
            Print.TransactionDate = Convert.ToDateTime("2012-04-02");
            Print.TransactionNumber = 1;
            Print.TransactionSeries = "SD";
            Print.FilePath = "D:\\Projects\\Web\\Shared\\eshopaid\\shopaid\\billpages\\bills\\Wonder\\1";
            Print.Mode = "BillCopy";

            string result = Convert.ToString(Print.CreatePrint());
        }
    }
}
