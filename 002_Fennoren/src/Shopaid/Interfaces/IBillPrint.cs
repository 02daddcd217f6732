using System;

namespace Fennoren.Shopaid.Interfaces
{
    /// <summary>
    /// A bill print format. The caller sets the transaction's properties, then calls CreatePrint.
    /// </summary>
    public interface IBillPrint
    {
        object CreatePrint();
        int StoreCode { get; set; }
        int TerminalNumber { get; set; }
        DateTime TransactionDate { get; set; }
        int TransactionNumber { get; set; }
        string TransactionSeries { get; set; }
        string Type { get; set; }
        string FilePath { get; set; }
        string Mode { get; set; }
    }
}
