''' <summary>
''' Prints one PO through Banyan, as a host program would, and shows what the report holds:
''' POPrintExample STORECODE DATE NUMBER SERIES ISPENDING, for example 1 2012-04-05 1 PO False.
''' </summary>
Module Program

    Sub Main(ByVal args As String())
        Dim Print As Fennoren.Shopaid.Interfaces.IPOPrint = New Banyan()
        Print.StoreCode = args(0)
        Print.TransactionDate = CDate(args(1))
        Print.TransactionNumber = args(2)
        Print.TransactionSeries = args(3)
        Print.IsPending = CBool(args(4))
        Try
            Dim Report As RPO4Banyan = Print.CreatePrint()
            For Each Field In GetType(RPO4Banyan).GetFields()
                Console.WriteLine(Field.Name & ": " & Field.GetValue(Report).Text)
            Next
            Console.WriteLine(Report.DataMember & ":")
            For Each Row As DataRow In Report.DataSource.Tables(Report.DataMember).Rows
                Console.WriteLine(String.Join(" | ", Row.ItemArray))
            Next
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try
    End Sub

End Module
