' Runs against the database that 002_Fennoren/db/load.sh fills.
Public Class BanyanTests

    ''' <summary>
    ''' Builds the print through the IPOPrint interface with series "PO" and store 1 by default. The
    ''' Object from CreatePrint is converted to RPO4Banyan on return.
    ''' </summary>
    Private Shared Function Print(ByVal PODate As String, ByVal PONumber As Integer, ByVal IsPending As Boolean, Optional ByVal StoreCode As Integer = 1) As RPO4Banyan
        Dim PO As Fennoren.Shopaid.Interfaces.IPOPrint = New Banyan()
        PO.StoreCode = StoreCode
        PO.TransactionDate = CDate(PODate)
        PO.TransactionNumber = PONumber
        PO.TransactionSeries = "PO"
        PO.IsPending = IsPending
        Return PO.CreatePrint()
    End Function

    ''' <summary>
    ''' Changes supplier 1's shared row in place, so a test that calls this must restore 30 days
    ''' afterwards, as the Finally block below does.
    ''' </summary>
    Private Shared Sub SetValidityDays(ByVal Days As Integer)
        Using Con = Helper.GetConnection()
            Con.Open()
            Helper.GetScalar(Con, "UPDATE Supplier SET POValidityDays = @p0 WHERE SupplierCode = 1", Days)
        End Using
    End Sub

    ' Adds a copy of saved PO 1 and its lines under another store, number and supplier.
    Private Shared Sub CopyPO1(ByVal StoreCode As Integer, ByVal PONumber As Integer, ByVal SupplierCode As Integer)
        ' Deleting first lets the copy be rerun without duplicates. Details go before the header,
        ' and both INSERT … SELECT lists depend on the tables' column order.
        Using Con = Helper.GetConnection()
            Con.Open()
            Helper.GetScalar(Con, "DELETE FROM PODetail WHERE StoreCode = @p0 AND PONumber = @p1", StoreCode, PONumber)
            Helper.GetScalar(Con, "DELETE FROM POHeader WHERE StoreCode = @p0 AND PONumber = @p1", StoreCode, PONumber)
            Helper.GetScalar(Con, "INSERT INTO POHeader SELECT @p0, PODate, POSeries, @p1, IsPending, @p2, UserName, ApprovedBy, SubTotal, TotalVat, TotalAmount" &
                " FROM POHeader WHERE StoreCode = 1 AND PONumber = 1", StoreCode, PONumber, SupplierCode)
            Helper.GetScalar(Con, "INSERT INTO PODetail SELECT @p0, PODate, POSeries, @p1, SNo, ProductCode, StockOrdered, MRP, TotalPrice, Vat, NetAmount" &
                " FROM PODetail WHERE StoreCode = 1 AND PONumber = 1", StoreCode, PONumber)
        End Using
    End Sub

    <Fact>
    Public Sub PrintsSavedPOFromTheDatabase()
        Dim Report = Print("2012-04-05", 1, False)

        Assert.Equal("12 Market Road" & vbCrLf & "Near Bus Stand" & vbCrLf & "Gandhi Nagar" & vbCrLf & "Phone : 044-24411234", Report.lblStoreAddress.Text)
        Assert.Equal("Sri Balaji Pharma Distributors, " & vbCrLf & "7 Godown Street" & vbCrLf & "Parrys Corner" & vbCrLf & "Chennai 600001" & vbCrLf & "044-25223344", Report.lblSupplierAddress.Text)
        Assert.Equal("PO1", Report.lblPoNo.Text)
        ' Dates print day first: 2012-04-05 comes out as 05/04/2012.
        Assert.Equal("05/04/2012", Report.lblDate.Text)
        Assert.Equal("Fennoren Medicals", Report.lblPlaceofDelivery.Text)
        Assert.Equal("150.00", Report.lblAmt.Text)
        Assert.Equal("7.50", Report.lblTax.Text)
        ' The total is 150.00 + 7.50 = 157.50, and the words below spell out 157 rupees and 50
        ' paise.
        Assert.Equal("157.50", Report.lblTotAmt.Text)
        Assert.Equal("Rupees One Hundred Fifty Seven and Fifty Paise Only", Report.lblAmtInWords.Text)

        Dim Rows = Report.DataSource.Tables(Report.DataMember).Rows
        Assert.Equal(2, Rows.Count)
        ' Rows is zero-based, so Rows(1) is the PO's second line.
        Assert.Equal("Cough Syrup 100ml", Rows(1)("ProductName"))
        Assert.Equal("Products.ProductName", Report.txtParticulars.DataBindings(0).DataMember)
    End Sub

    <Fact>
    Public Sub PendingPOPrintsTheSumsOfItsLinesNotItsHeader()
        Dim Report = Print("2012-04-06", 2, True)

        Assert.Equal("420.00", Report.lblAmt.Text)
        Assert.Equal("21.00", Report.lblTax.Text)
        ' For a pending PO the totals come from its lines: 420.00 + 21.00 = 441.00. With no paise,
        ' the words end without a Paise part.
        Assert.Equal("441.00", Report.lblTotAmt.Text)
        Assert.Equal("Rupees Four Hundred Forty One Only", Report.lblAmtInWords.Text)
    End Sub

    <Fact>
    Public Sub MissingPOThrowsNamingTheHeaderRoutine()
        ' PO 1 is saved, not pending, so asking for it as pending finds no header and throws.
        Dim ex = Assert.Throws(Of ApplicationException)(Function() Print("2012-04-05", 1, True))

        Assert.EndsWith(" - ssp_POCopyHeaderXML", ex.Message)
    End Sub

    <Fact>
    Public Sub StoreOrSupplierCodeZeroPrintsWithoutItsAddress()
        CopyPO1(0, 1, 1)
        Dim Report = Print("2012-04-05", 1, False, 0)
        Assert.Equal("", Report.lblStoreAddress.Text)
        ' Under store 0 the place of delivery differs from store 1's "Fennoren Medicals".
        Assert.Equal("Fennoren Pharmacy", Report.lblPlaceofDelivery.Text)
        ' 5 April plus supplier 1's 30 validity days gives 5 May.
        Assert.Equal("05/05/2012", Report.lblValidUpto.Text)

        CopyPO1(1, 3, 0)
        Report = Print("2012-04-05", 3, False)
        Assert.Equal("", Report.lblSupplierAddress.Text)
        ' With supplier 0, lblValidUpto keeps the text a fresh report starts with, yet the totals
        ' still print.
        Assert.Equal(New RPO4Banyan().lblValidUpto.Text, Report.lblValidUpto.Text)
        Assert.Equal("157.50", Report.lblTotAmt.Text)
    End Sub

    <Fact>
    Public Sub ValidUptoIsThePODatePlusTheSuppliersValidityDays()
        Assert.Equal("05/05/2012", Print("2012-04-05", 1, False).lblValidUpto.Text)
        Try
            SetValidityDays(0)
            ' Zero validity days leave lblValidUpto at its default text.
            Assert.Equal(New RPO4Banyan().lblValidUpto.Text, Print("2012-04-05", 1, False).lblValidUpto.Text)
        Finally
            SetValidityDays(30)
        End Try
    End Sub

End Class
