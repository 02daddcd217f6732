Namespace Global.Fennoren.Shopaid.Interfaces

    ''' <summary>
    ''' A purchase-order print format. The caller sets the PO's properties, then calls CreatePrint.
    ''' </summary>
    Public Interface IPOPrint
        Function CreatePrint() As Object
        Property FilePath() As String
        Property Mode() As String
        Property StoreCode() As Int32
        Property TerminalNumber() As Int32
        Property TransactionDate() As DateTime
        Property TransactionNumber() As Integer
        Property TransactionSeries() As String
        Property Type() As String
        Property IsPending() As Boolean
        Property ImagePath() As String
    End Interface

End Namespace
