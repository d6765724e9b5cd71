''' <summary>
''' Prints transfer-in notes of stubs/sample.sql through torsaLio, as the host does, against the
''' PostgreSQL that stubs/db.sh starts. The tests of one class run one at a time.
''' </summary>
Public Class TransferInNoteTests
    ''' <summary>
    ''' A temporary folder that Print makes the ASP.NET application's physical path, so each test's
    ''' Terms.rtf sits under the web root the request sees.
    ''' </summary>
    Private Shared ReadOnly WebRoot As String = Path.Combine(Path.GetTempPath(), "shopaid-web")
    Private Shared ReadOnly Terms As String = Path.Combine(WebRoot, "shopaid/transferinpages/transferins/Terms.rtf")

    ''' <summary>The host's part: an ASP.NET request on WebRoot, with or without Terms.rtf, and CreatePrint.</summary>
    Private Shared Function Print(ByVal storeCode As Integer, ByVal fromStoreCode As Integer, ByVal day As String, ByVal number As Integer, Optional ByVal withTerms As Boolean = True) As XtraNorneno
        ' Created on every call because File.Delete throws when the folder itself is missing, and
        ' the first test to run may be the one that deletes.
        Directory.CreateDirectory(Path.GetDirectoryName(Terms))
        ' All tests share this one file, so each call writes or deletes it and drops whatever the
        ' previous test left.
        If withTerms Then File.WriteAllText(Terms, "{\rtf1 Terms of transfer}") Else File.Delete(Terms)
        ' The application paths must be set on the AppDomain before the HttpContext is built, or
        ' the request has no web root; the response goes to a discarded StringWriter.
        AppDomain.CurrentDomain.SetData(".appVPath", "/")
        AppDomain.CurrentDomain.SetData(".appPath", WebRoot)
        HttpContext.Current = New HttpContext(New SimpleWorkerRequest("", "", New StringWriter()))
        ' Series "A" with number 105 is what yields the ": A105" that the first test expects.
        Dim note As New torsaLio With {.StoreCode = storeCode, .FromStoreCode = fromStoreCode, .TransactionDate = Date.Parse(day),
            .TransactionNumber = number, .TransactionSeries = "A", .Type = "Transfer In Note"}
        Return CType(note, ITIPrint).CreatePrint()
    End Function

    ''' <summary>
    ''' Runs one statement on a connection of its own, closed even when the statement fails; tests
    ''' that change shared rows call it again in Finally to undo the change.
    ''' </summary>
    Private Shared Sub Execute(ByVal sql As String)
        Using con = Helper.GetConnection()
            con.Open()
            Dim cmd = con.CreateCommand()
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    <Fact>
    Public Sub PrintsTheTransferInNote()
        ' Store 2 receiving from store 1, transfer 105 of sample.sql, which has a header, five
        ' lines and a store footer.
        Dim note = Print(2, 1, "2026-12-01", 105)
        Assert.Equal(vbCrLf & vbCrLf & "Transfer In Note" & vbCrLf, note.CellHead.Text)
        Assert.Equal(": A105", note.lblTONo.Text)
        Assert.Equal(" Date : 01/12/2026", note.lblTODate.Text)
        Assert.Equal("City Mall Store", note.cellFromStore.Text)
        Assert.Equal("Shop 4, City Mall" & vbCrLf & "Mumbai", note.cellFromAddress.Text)
        Assert.Equal("Phone : 022-5550200" & vbCrLf & "TIN Number : 27AAACF5678" & vbCrLf, note.cellFromPhone.Text)
        Assert.Equal("Fennoren" & vbCrLf & "Central Warehouse", note.cellToStoreName.Text)
        Assert.Equal("Plot 12" & vbCrLf & "Industrial Area" & vbCrLf & "Pune", note.cellToAddress1.Text)
        Assert.Equal("Phone : 020-5550100" & vbCrLf & "TIN Number : 27AAACF1234" & vbCrLf & "CST Number : CST-1001" & vbCrLf & "DL Number  : DL-77", note.cellToPhone.Text)
        Dim lines As DataTable = note.DataSource.Tables(note.DataMember)
        Assert.Equal(5, lines.Rows.Count)
        Assert.Equal("1|Cotton Shirt|8901234500011|B-SH-01|SH-100|Blue|M|2|1250.00|2500.00", String.Join("|", lines.Rows(0).ItemArray))
        ' The fifth row carries no serial number, so only four of the five rows are numbered
        ' lines.
        Assert.True(lines.Rows(4).IsNull("SNo"))
        Assert.Equal("ProductDetail.EANCode", note.CellEAN.DataBindings(0).DataMember)
        Assert.Equal("12,235.60", note.cellTotalAmount.Text)
        Assert.Equal("0.00", note.Parameters("Precision").Value)
        Assert.Equal("Remarks : Urgent restock", note.lblRemarks.Text)
        Assert.Equal("{\rtf1 Terms of transfer}", note.lblTerms.Text)
        Assert.Equal("Thank you from Central Warehouse", note.lblGreetings.Text)
    End Sub

    <Fact>
    Public Sub TransferNotFoundGivesTheBlankReport()
        ' No transfer 999 exists on that day, so the header look-up gives "No Records" and every
        ' control must keep its designer text.
        Dim note = Print(2, 1, "2026-12-09", 999)
        Dim blank As New XtraNorneno()
        Assert.Null(note.DataSource)
        ' GetFields returns only public fields, and each one in XtraNorneno is an XRControl, so
        ' the cast always holds.
        For Each field In GetType(XtraNorneno).GetFields()
            Assert.Equal(CType(field.GetValue(blank), XRControl).Text, CType(field.GetValue(note), XRControl).Text)
        Next
    End Sub

    <Fact>
    Public Sub TransferWithoutLinesKeepsOnlyItsHeader()
        ' Transfer 107 has a header but no lines, so the header cells fill while bindings, totals,
        ' remarks and footer stay empty.
        Dim note = Print(2, 1, "2026-12-03", 107)
        Assert.Equal(": A107", note.lblTONo.Text)
        Assert.Equal("City Mall Store", note.cellFromStore.Text)
        Assert.Null(note.DataSource)
        Assert.Empty(note.CellSNo.DataBindings)
        Assert.Equal("", note.cellTotalAmount.Text & note.lblRemarks.Text & note.lblGreetings.Text)
        Assert.Equal(New XtraNorneno().lblTerms.Text, note.lblTerms.Text)
    End Sub

    <Fact>
    Public Sub CancelledTransferShowsTheCancelledCaption()
        Assert.Equal(" Transferin Copy  Cancelled", Print(2, 1, "2026-12-02", 106).CellHead.Text)
    End Sub

    <Fact>
    Public Sub DaldatroClientGetsAlphaBatchIdInTheEanColumn()
        ' Other tests expect the original client name; the Finally puts it back even when the
        ' assertion fails.
        Execute("UPDATE Setup SET ClientName = 'The dalDatro Group'")
        Try
            Assert.Equal("ProductDetail.AlphaBatchID", Print(2, 1, "2026-12-01", 105).CellEAN.DataBindings(0).DataMember)
        Finally
            Execute("UPDATE Setup SET ClientName = 'Fennoren Retail'")
        End Try
    End Sub

    <Fact>
    Public Sub StoreWithoutDetailsEndsThePrint()
        ' A source store 9 and a receiving store 9 each lack store details, and either one makes
        ' CreatePrint throw.
        Assert.Throws(Of ApplicationException)(Function() Print(2, 9, "2026-12-04", 108))
        Assert.Throws(Of ApplicationException)(Function() Print(9, 1, "2026-12-04", 110))
    End Sub

    <Fact>
    Public Sub FooterFallsBackToTheGlobalValue()
        ' Store 2 has no value of its own.
        Assert.Equal("Thank you", Print(1, 2, "2026-12-05", 109).lblGreetings.Text)
        ' An option that is not store specific ignores store 1's value.
        Execute("UPDATE OptionParameter SET IsStoreSpecific = false WHERE ParameterKey = 'TOutFooterMsg'")
        ' With the flag off, GetOptionValue returns ParameterValue whatever Option4Store holds for
        ' store 1.
        Try
            Assert.Equal("Thank you", Print(2, 1, "2026-12-01", 105).lblGreetings.Text)
        Finally
            Execute("UPDATE OptionParameter SET IsStoreSpecific = true WHERE ParameterKey = 'TOutFooterMsg'")
        End Try
    End Sub

    <Fact>
    Public Sub WithoutTermsFileTheDesignerTermsStay()
        ' withTerms False deletes Terms.rtf, so the designer text of lblTerms must stay.
        Assert.Equal(New XtraNorneno().lblTerms.Text, Print(2, 1, "2026-12-01", 105, withTerms:=False).lblTerms.Text)
    End Sub
End Class
