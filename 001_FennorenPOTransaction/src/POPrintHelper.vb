Namespace Global.Fennoren.Web.Util4POPrint

    ''' <summary>
    ''' The lookups that PO print formats make: the PO copy's XML for the PO that the PODate,
    ''' POSeries, PONumber, SCode and Status (pending or not) entries name.
    ''' </summary>
    Public Class POPrintHelper

        ''' <summary>
        ''' Gives &lt;POCopy&gt;&lt;PO .../&gt;&lt;/POCopy&gt;, or "No Record Found".
        ''' </summary>
        Public Shared Function GetPOCopyHeader4Print(ByVal Con As DbConnection, ByVal PO As Hashtable, ByVal AmountFormat As String) As String
            Return GetPOCopy(Con, "ssp_POCopyHeaderXML", PO)
        End Function

        ''' <summary>
        ''' Gives &lt;PODetails&gt;&lt;PODetail .../&gt;...&lt;/PODetails&gt;, one PODetail a PO line.
        ''' </summary>
        Public Shared Function GetPOCopyDetail4Print(ByVal Con As DbConnection, ByVal PO As Hashtable, ByVal AmountFormat As String) As String
            Return GetPOCopy(Con, "ssp_POCopyDetailXML", PO)
        End Function

        Public Shared Function GetResult4StoredProcedure(ByVal Procedure As String, ByVal Value As String) As String
            Return Help.Helper.GetResult4StoredProcedure(Procedure, Value)
        End Function

        Private Shared Function GetPOCopy(ByVal Con As DbConnection, ByVal Procedure As String, ByVal PO As Hashtable) As String
            Dim Result As Object = Help.Helper.GetScalar(Con, "SELECT " & Procedure & "(CAST(@p0 AS date), @p1, @p2, @p3, @p4)",
                PO("PODate"), PO("POSeries"), PO("PONumber"), PO("SCode"), PO("Status"))
            If IsDBNull(Result) Then
                Return "No Record Found"
            End If
            Return Result
        End Function

    End Class

End Namespace
