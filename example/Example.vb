''' <summary>
''' The start: does the host's part for one transfer-in note and prints what the report shows.
''' Arguments: StoreCode FromStoreCode TransactionDate(yyyy-MM-dd) TransactionNumber TransactionSeries Type WebRoot
''' </summary>
Module Example
    Sub Main(ByVal args() As String)
        ' The ASP.NET request that the host serves the note in; its web root holds Terms.rtf.
        AppDomain.CurrentDomain.SetData(".appVPath", "/")
        AppDomain.CurrentDomain.SetData(".appPath", Path.GetFullPath(args(6)))
        HttpContext.Current = New HttpContext(New SimpleWorkerRequest("", "", Console.Out))

        Dim note As New torsaLio With {.StoreCode = CInt(args(0)), .FromStoreCode = CInt(args(1)),
            .TransactionDate = Date.ParseExact(args(2), "yyyy-MM-dd", Nothing), .TransactionNumber = CInt(args(3)),
            .TransactionSeries = args(4), .Type = args(5)}
        Dim report As XtraReport = CType(note, ITIPrint).CreatePrint()

        For Each field In report.GetType().GetFields()
            Dim control As XRControl = field.GetValue(report)
            Console.WriteLine(field.Name & ": " & control.Text.Replace(vbCrLf, vbCrLf & "    "))
            For Each binding In control.DataBindings
                Console.WriteLine("    [" & binding.PropertyName & " bound to " & binding.DataMember & "]")
            Next
        Next
        For Each parameter In report.Parameters
            Console.WriteLine("Parameter " & parameter.Name & ": " & parameter.Value)
        Next
        If report.DataSource IsNot Nothing Then
            Dim lines As DataTable = report.DataSource.Tables(report.DataMember)
            Console.WriteLine("Table " & report.DataMember & ": " & String.Join(" | ", lines.Columns.Cast(Of DataColumn)))
            For Each row As DataRow In lines.Rows
                Console.WriteLine("    " & String.Join(" | ", row.ItemArray))
            Next
        End If
    End Sub
End Module
