' Builds a printable purchase-order report from database XML and returns it as an RPO4Banyan
' report object. Callers set StoreCode, TransactionDate, TransactionSeries, TransactionNumber and
' IsPending through the properties before calling CreatePrint, because those values select the
' order. CreatePrint fetches header and detail XML through POPrintHelper and uses the header's
' store and supplier codes for two more lookups that fill the address labels. It binds the detail
' rows to the report's line fields. Totals come from the header for confirmed orders and from the
' summed detail rows for pending ones, and the shared connection is closed in the Finally block on
' every exit.
Imports System
Imports System.Data.Common
Imports System.Data
Imports System.Data.SqlTypes
Imports System.Collections
Imports System.Xml

Imports Fennoren.Shopaid
Imports Fennoren.Web.Help
Imports Fennoren.Web.Util4POPrint

Imports DevExpress.XtraReports.UI

Public Class Banyan : Implements Interfaces.IPOPrint

    ''' <summary>
    ''' Backing fields for the IPOPrint properties; CreatePrint reads only the store code, date,
    ''' series, number and pending flag, while the other values are just stored and returned.
    ''' </summary>
    Private Print_StoreCode As Int32
    Private Print_TerminalNumber As Int32
    Private Print_TransactionDate As DateTime
    Private Print_TransactionNumber As Int32
    Private Print_TransactionSeries As String
    Private Print_Type As String
    Private Print_FilePath As String
    Private Print_Mode As String
    Private Print_ImagePath As String
    Private Print_IsPending As Boolean

    ''' <summary>
    ''' Shared by CreatePrint, which opens it and closes it in its Finally block, so each call
    ''' leaves it closed.
    ''' </summary>
    Private Con As DbConnection
    Private Cmd As DbCommand
    Private ParentFolderName As String
    Private ParamTable As Hashtable
    Private Adp As System.Data.Common.DbDataAdapter

    ''' <summary>
    ''' Throws ApplicationException when the header, detail, store or supplier XML lacks its
    ''' expected root element, and closes the connection whether it returns the report or throws.
    ''' </summary>
    Public Function CreatePrint() As Object Implements Interfaces.IPOPrint.CreatePrint

        Dim DirectTaxAmt As Double = 0.0
        Dim SupplierName As String
        Dim POCopyHeaderXML As String
        Dim dsPoCopyHeader As DataSet
        Dim POCopyDetailXML As String
        Dim dsPOCopyDetail As DataSet
        Dim xmlDocPOCopyHeader As XmlDocument
        Dim xmlDocPOCopyDetail As XmlDocument
        Dim PORow As DataRow
        Dim ds As DataSet
        Dim dtProducts As DataTable
        Dim storecode As Integer
        Dim xmlDocStore As XmlDocument
        Dim xmlDocSupplier As XmlDocument
        Dim StoreResult As String
        Dim SupplierResult As String
        Dim StoreAttributes As XmlNode
        Dim SupplierAttributes As XmlNode
        Dim TotalAmount As Double
        Dim SubTotal As Double
        Dim VatAmt As Double
        Dim AmountFormat As String
        Dim sr As System.IO.StringReader
        Dim srr As System.IO.StringReader
        Dim CompleteAdress As System.Text.StringBuilder = New System.Text.StringBuilder()
        Dim POHeader As XmlNode
        Dim SupplierCode As String
        Dim suppAddress As System.Text.StringBuilder = New System.Text.StringBuilder()
        Dim ValidUpto As String
        Dim StockTaken As Double
        Dim ClientName As String
        SubTotal = 0.0
        VatAmt = 0.0
        TotalAmount = 0.0
        StockTaken = 0.0
        Try
            ' Helper.GetConnection may hand back a connection that is already open, so Open is
            ' called only when it is not.
            Con = Helper.GetConnection()
            If Con.State <> ConnectionState.Open Then
                Con.Open()
            End If
            ' Keeps two decimal places, so a running net amount of 5 shows as Rs.5.00 on the
            ' amount label.
            AmountFormat = "##,##,##,###.00"
            Dim report As New RPO4Banyan
            Dim ParameterTable As Hashtable
            ParameterTable = New Hashtable()
            storecode = Print_StoreCode
            ' The same key set feeds both the header query and the detail query, so both describe
            ' the same order; IsPending travels as Status.
            ParameterTable.Add("PODate", Print_TransactionDate)
            ParameterTable.Add("POSeries", Print_TransactionSeries)
            ParameterTable.Add("PONumber", Print_TransactionNumber)
            ParameterTable.Add("SCode", Print_StoreCode)
            ParameterTable.Add("Status", Print_IsPending)
            POCopyHeaderXML = POPrintHelper.GetPOCopyHeader4Print(Con, ParameterTable, "0.00")
            POCopyDetailXML = POPrintHelper.GetPOCopyDetail4Print(Con, ParameterTable, "0.00")

            ' On the "No Record Found" reply the totals stay at zero, dsPoCopyHeader stays unset,
            ' and the header check below throws with that reply text.
            If POCopyHeaderXML <> "No Record Found" Then
                srr = New System.IO.StringReader(POCopyHeaderXML)
                dsPoCopyHeader = New DataSet()
                dsPoCopyHeader.ReadXml(srr)

                srr = New System.IO.StringReader(POCopyDetailXML)
                dsPOCopyDetail = New DataSet()
                dsPOCopyDetail.ReadXml(srr)
                ' Renamed so the row loop and any later reader see the detail rows under one table
                ' name.
                dsPOCopyDetail.Tables(0).TableName = "Products"
                dtProducts = dsPOCopyDetail.Tables(0)


                ' These running sums are shown only for pending orders; confirmed orders take
                ' their totals from the header row instead.
                For Each PORow In dtProducts.Rows
                    SubTotal += PORow("TotalPrice")
                    VatAmt += PORow("Vat")
                    StockTaken += PORow("StockOrdered")

                Next PORow

                ' For lines of 100.00 and 50.00 with VAT of 5.00
                ' and 2.50, SubTotal is 150, VatAmt is 7.5 and TotalAmount is 157.5.
                TotalAmount = SubTotal + VatAmt
            End If


            'XML VALIDATION FOR REPORT XML

            If POCopyHeaderXML.Contains("<POCopy>") Then
                xmlDocPOCopyHeader = New XmlDocument
                If POCopyHeaderXML IsNot Nothing Then
                    xmlDocPOCopyHeader.LoadXml(POCopyHeaderXML)
                End If
            Else
                Throw New ApplicationException(POCopyHeaderXML & " - ssp_POCopyHeaderXML")
            End If
            If POCopyDetailXML.Contains("<PODetails>") Then
                xmlDocPOCopyDetail = New XmlDocument
                If POCopyDetailXML IsNot Nothing Then
                    xmlDocPOCopyDetail.LoadXml(POCopyDetailXML)
                End If
            Else
                Throw New ApplicationException(POCopyDetailXML & " - ssp_POCopyDetailXML")
            End If

            'LOADING DATASET FROM XML
            sr = New System.IO.StringReader(POCopyDetailXML)
            ' A second DataSet is built from the same detail XML for binding; renaming its first
            ' table to Products makes the "Products.X" binding paths below resolve.
            ds = New DataSet("Products")
            ds.ReadXml(sr)
            ds.Tables(0).TableName = "Products"

            'STORING NODE IN XML NOE
            POHeader = xmlDocPOCopyHeader.DocumentElement.SelectSingleNode("//POCopy/PO")
            Dim Productnodes As XmlNodeList = xmlDocPOCopyDetail.DocumentElement.SelectNodes("//PODetails/PODetail")


            ' Val turns a non-numeric NetAmount into 0; for NetAmount values of 100.00 and 50.00
            ' the label ends as Rs.150.00, though both total branches below overwrite lblAmt
            ' later.
            For Each Product In Productnodes
                DirectTaxAmt += Val(Product.Attributes("NetAmount").value)
                report.lblAmt.Text = "Rs." + Format(DirectTaxAmt, AmountFormat)

            Next Product

            ' The store code is taken from the header, replacing the StoreCode property value. A
            ' zero skips the store lookup, so the address stays empty and the client name is used.
            storecode = POHeader.Attributes("SCode").Value
            'BINDING AND CALLING OF STORED PROCEDURE TO GET COMPANY ADDRESS 

            If storecode <> 0 Then
                ' Only a reply containing the StoreDetails root is loaded; any other reply aborts
                ' the print.
                StoreResult = POPrintHelper.GetResult4StoredProcedure("ssp_GetStoreDetails4PrintOut", storecode)
                If StoreResult.Contains("<StoreDetails>") Then
                    xmlDocStore = New XmlDocument
                    xmlDocStore.LoadXml(StoreResult)
                Else
                    Throw New ApplicationException(POCopyHeaderXML & " - ssp_GetStoreDetails4PrintOut")
                End If
            End If


            ' With no store lookup the null-conditional chain yields Nothing, and VB treats
            ' Nothing as equal to "", so every test below takes its empty path.
            StoreAttributes = xmlDocStore?.DocumentElement.SelectSingleNode("//StoreDetails/Store")
            ' Attributes(name) yields Nothing for a missing attribute, so every attribute read
            ' here must be present in a store lookup result.
            If StoreAttributes?.Attributes("StoreBrandName").Value <> "" Then
                ClientName = StoreAttributes.Attributes("StoreBrandName").Value
            Else
                ClientName = Fennoren.Shopaid.Data4Sql.Setup.GetClientName(Con)
            End If
            report.lblStoreAddress.Text = ClientName
            If StoreAttributes?.Attributes("Address1").Value <> "" Then
                CompleteAdress.Append(StoreAttributes.Attributes("Address1").Value & vbCrLf)
            End If
            If StoreAttributes?.Attributes("Address2").Value <> "" Then
                CompleteAdress.Append(StoreAttributes.Attributes("Address2").Value & vbCrLf)
            End If
            If StoreAttributes?.Attributes("Address3").Value <> "" Then
                CompleteAdress.Append(StoreAttributes.Attributes("Address3").Value & vbCrLf)
            End If
            If StoreAttributes?.Attributes("LandLine").Value <> "" Then
                CompleteAdress.Append("Phone : " & StoreAttributes.Attributes("LandLine").Value)
            End If
            ' Replaces the client name set above, so this label ends up with only the address
            ' lines; ClientName is shown again as the place of delivery.
            report.lblStoreAddress.Text = CompleteAdress.ToString()
            ' Compared as a string, so only the exact text "0" skips the supplier lookup.
            SupplierCode = POHeader.Attributes("SupplierCode").Value


            'BINDING AND CALLING OF STORED PROCEDURE TO GET SUPPLIER ADDRESS 


            If SupplierCode <> "0" Then
                SupplierResult = POPrintHelper.GetResult4StoredProcedure("ssp_GetSupplierDetails4PrintOut", SupplierCode)
                If SupplierResult.Contains("<SupplierDetails>") Then
                    xmlDocSupplier = New XmlDocument
                    xmlDocSupplier.LoadXml(SupplierResult)
                Else
                    Throw New ApplicationException(POCopyHeaderXML & " - ssp_GetSupplierDetails4PrintOut")
                End If
            End If


            SupplierAttributes = xmlDocSupplier?.DocumentElement.SelectSingleNode("//SupplierDetails/Supplier")

            ' Or evaluates both sides, and the second holds even for an empty name, so the name is
            ' copied whenever a supplier node exists; without one SupplierName stays Nothing.
            If SupplierAttributes?.Attributes("SupplierName").Value <> "" Or SupplierAttributes?.Attributes("SupplierName").Value IsNot Nothing Then
                        SupplierName = SupplierAttributes.Attributes("SupplierName").Value
            End If
            report.lblSupplierAddress.Text = SupplierName

            ' The supplier block starts with the name followed by a comma, and unlike the store
            ' block its phone number gets no "Phone : " label.
            If SupplierAttributes?.Attributes("SupplierName").Value <> "" Then
                suppAddress.Append(SupplierAttributes.Attributes("SupplierName").Value & ", " & vbCrLf)
            End If

            If SupplierAttributes?.Attributes("SPAddress1").Value <> "" Then
                suppAddress.Append(SupplierAttributes.Attributes("SPAddress1").Value & vbCrLf)
            End If
            If SupplierAttributes?.Attributes("SPAddress2").Value <> "" Then
                suppAddress.Append(SupplierAttributes.Attributes("SPAddress2").Value & vbCrLf)
            End If
            If SupplierAttributes?.Attributes("SPAddress3").Value <> "" Then
                suppAddress.Append(SupplierAttributes.Attributes("SPAddress3").Value & vbCrLf)
            End If
            If SupplierAttributes?.Attributes("SPLandLine").Value <> "" Then
                suppAddress.Append(SupplierAttributes.Attributes("SPLandLine").Value)
            End If
            report.lblSupplierAddress.Text = suppAddress.ToString()
            ' Series and number are joined with no separator, so series "PO" and number 15 print
            ' as PO15.
            report.lblPoNo.Text = POHeader.Attributes("POSeries").Value & POHeader.Attributes("PONumber").Value
            report.lblDate.Text = POHeader.Attributes("PODate").Value

            ' Without a supplier node the value is Nothing, which compares equal to 0, so the
            ' validity date is left blank; otherwise it is the PO date plus the days, for example
            ' PO date plus 15 days, shown as dd/MM/yyyy.
            If SupplierAttributes?.Attributes("POValidityDays").Value <> 0 Then
                ValidUpto = CDate(Helper.DateFormat(POHeader.Attributes("PODate").Value)).AddDays(SupplierAttributes.Attributes("POValidityDays").Value)
                report.lblValidUpto.Text = Format(CDate(ValidUpto), "dd/MM/yyyy")
            End If

            report.lblPlaceofDelivery.Text = ClientName
            report.lblSupplierCode.Text = POHeader.Attributes("SupplierCode").Value

            report.DataSource = ds
            report.DataMember = "Products"

            ' Every column named here must be present in the detail XML for the bound fields to
            ' show values.
            report.txtSNo.DataBindings.Add("Text", ds, "Products.SNo")
            report.txtParticulars.DataBindings.Add("Text", ds, "Products.ProductName")
            report.txtQty.DataBindings.Add("Text", ds, "Products.StockOrdered")
            report.txtRate.DataBindings.Add("Text", ds, "Products.MRP")
            report.txtValue.DataBindings.Add("Text", ds, "Products.TotalPrice")
            report.txtUnit.DataBindings.Add("Text", ds, "Products.PurchaseUnit")
            report.txtTax.DataBindings.Add("Text", ds, "Products.TaxDescription")
            report.txtDesc.DataBindings.Add("Text", ds, "Products.UnitDescription")

            ' ApprovedBy fills both the checked-by and the authorised-signature labels.
            report.lblCheckedBy.Text = POHeader.Attributes("ApprovedBy").Value

            report.lblPreparedBy.Text = POHeader.Attributes("UserName").Value

            report.lblAutorisedSign.Text = POHeader.Attributes("ApprovedBy").Value
            ' Confirmed orders print the stored header totals; pending orders print the sums from
            ' the detail loop, and the named "FIXED" format shows two decimals, so 157.5 prints as
            ' 157.50.
            If Print_IsPending = False Then
                report.lblAmt.Text = Format(dsPoCopyHeader.Tables(0).Rows(0)("SubTotal"), "FIXED")
                report.lblTax.Text = Format(dsPoCopyHeader.Tables(0).Rows(0)("TotalVat"), "FIXED")
                report.lblTotAmt.Text = Format(dsPoCopyHeader.Tables(0).Rows(0)("TotalAmount"), "FIXED")
            Else
                    report.lblAmt.Text = Format(SubTotal, "FIXED")
                report.lblTax.Text = Format(VatAmt, "FIXED")
                report.lblTotAmt.Text = Format(TotalAmount, "FIXED")

            End If

            If Print_IsPending = False Then
                    ' The words follow the same source as the printed total, the header's
                    ' TotalAmount text or the computed sum.
                    report.lblAmtInWords.Text = Helper.AmountInWords(dsPoCopyHeader.Tables(0).Rows(0)("TotalAmount").ToString())
            Else
                    report.lblAmtInWords.Text = Helper.AmountInWords(TotalAmount)
            End If


            Return report

        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on failure, so the connection opened at the start is always
            ' closed before control leaves.
            If Con IsNot Nothing Then
                Con.Close()
            End If
        End Try

    End Function


    ''' <summary>
    ''' Stored and returned only; CreatePrint does not read the file path.
    ''' </summary>
    Public Property FilePath() As String Implements Interfaces.IPOPrint.FilePath
        Get
            Return Print_FilePath
        End Get
        Set(ByVal Value As String)
            Print_FilePath = Value
        End Set
    End Property
    Public Property Mode() As String Implements Interfaces.IPOPrint.Mode
        Get
            Return Print_Mode
        End Get
        Set(ByVal Value As String)
            Print_Mode = Value
        End Set
    End Property
    ''' <summary>
    ''' Sent as SCode for the header and detail queries, but the store lookup uses the SCode
    ''' attribute from the returned header.
    ''' </summary>
    Public Property StoreCode() As Int32 Implements Interfaces.IPOPrint.StoreCode
        Get
            Return Print_StoreCode
        End Get
        Set(ByVal Value As Int32)
            Print_StoreCode = Value
        End Set
    End Property
    Public Property TerminalNumber() As Int32 Implements Interfaces.IPOPrint.TerminalNumber
        Get
            Return Print_TerminalNumber
        End Get
        Set(ByVal Value As Int32)
            Print_TerminalNumber = Value
        End Set
    End Property
    ''' <summary>
    ''' Sent as PODate when selecting the order's header and detail rows.
    ''' </summary>
    Public Property TransactionDate() As DateTime Implements Interfaces.IPOPrint.TransactionDate
        Get
            Return Print_TransactionDate
        End Get
        Set(ByVal Value As DateTime)
            Print_TransactionDate = Value
        End Set
    End Property
    ''' <summary>
    ''' Sent as PONumber; with the series, date and store code it selects the order.
    ''' </summary>
    Public Property TransactionNumber() As Integer Implements Interfaces.IPOPrint.TransactionNumber
        Get
            Return Print_TransactionNumber
        End Get
        Set(ByVal Value As Integer)
            Print_TransactionNumber = Value
        End Set
    End Property

    Public Property TransactionSeries() As String Implements Interfaces.IPOPrint.TransactionSeries
        Get
            Return Print_TransactionSeries
        End Get
        Set(ByVal Value As String)
            Print_TransactionSeries = Value
        End Set
    End Property

    Public Property Type() As String Implements Interfaces.IPOPrint.Type
        Get
            Return Print_Type
        End Get
        Set(ByVal Value As String)
            Print_Type = Value
        End Set
    End Property

    ''' <summary>
    ''' Sent as Status to both queries, and it also decides whether printed totals and amount in
    ''' words come from the header or from the detail sums.
    ''' </summary>
    Public Property IsPending() As Boolean Implements Interfaces.IPOPrint.IsPending
        Get
            Return Print_IsPending
        End Get
        Set(ByVal Value As Boolean)

            Print_IsPending = Value

        End Set
    End Property
    ''' <summary>
    ''' Stored and returned only; CreatePrint does not use the image path.
    ''' </summary>
    Public Property ImagePath() As String Implements Interfaces.IPOPrint.ImagePath
        Get
            Return Print_ImagePath
        End Get
        Set(ByVal Value As String)
            Print_ImagePath = Value
        End Set
    End Property


End Class
