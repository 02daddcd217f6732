''' <summary>
''' The purchase-order report that Banyan fills: its labels, and the detail cells bound to the
''' "Products" rows.
''' </summary>
Public Class RPO4Banyan
    Inherits XtraReport

    ''' <summary>
    ''' The example program reads every public field of this class by reflection and prints its
    ''' Text, so each field declared here needs a Text member or that loop fails at run time.
    ''' </summary>
    Public lblStoreAddress As New XRLabel()
    Public lblSupplierAddress As New XRLabel()
    Public lblSupplierCode As New XRLabel()
    Public lblPoNo As New XRLabel()
    Public lblDate As New XRLabel()
    Public lblValidUpto As New XRLabel()
    Public lblPlaceofDelivery As New XRLabel()
    Public lblPreparedBy As New XRLabel()
    Public lblCheckedBy As New XRLabel()
    Public lblAutorisedSign As New XRLabel()
    Public lblAmt As New XRLabel()
    Public lblTax As New XRLabel()
    Public lblTotAmt As New XRLabel()
    Public lblAmtInWords As New XRLabel()

    ''' <summary>
    ''' These detail cells are not filled through Text. Banyan binds them to columns of the Products
    ''' table, for example txtParticulars to Products.ProductName.
    ''' </summary>
    Public txtSNo As New XRLabel()
    Public txtParticulars As New XRLabel()
    Public txtQty As New XRLabel()
    Public txtUnit As New XRLabel()
    Public txtDesc As New XRLabel()
    Public txtRate As New XRLabel()
    Public txtTax As New XRLabel()
    Public txtValue As New XRLabel()

End Class
