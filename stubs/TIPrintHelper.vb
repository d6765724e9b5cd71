' Stand-in for the host application's print utility library: reads a transfer-in's header and
' lines from the database as the XML that torsaLio parses.
Namespace Fennoren.Web.Util4TIPrint
    Public Class TIPrintHelper
        ''' <summary>
        ''' The header of the transfer-in that the keys fDate, gNumber, SCode and FSCode name, as
        ''' &lt;TransferInCopy&gt;&lt;TransferIn .../&gt;&lt;/TransferInCopy&gt;, or "No Records".
        ''' </summary>
        Public Shared Function GetTransferInCopyHeader4Print(ByVal con As DbConnection, ByVal params As Hashtable) As String
            Dim xml As Object = NewCommand("SELECT xmlelement(name ""TransferInCopy"", xmlelement(name ""TransferIn"", xmlattributes(" &
                "TransactionValidity AS ""TransactionValidity"", to_char(TransferInDate, 'DD/MM/YYYY') AS ""TransferInDate"", Remarks AS ""Remarks"")))::text " &
                "FROM TransferIn WHERE TransferInDate = @fDate AND TransferInNumber = @gNumber AND StoreCode = @SCode AND FromStoreCode = @FSCode", con, params).ExecuteScalar()
            Return If(CStr(xml), "No Records")
        End Function

        ''' <summary>
        ''' The lines of the transfer-in that the keys gDate, gNumber, SCode and FSCode name, as the
        ''' XML of a DataSet with the table TransferinDetail, quantities rounded to qtyDecimals and
        ''' amounts formatted with amountFormat; or "No Record Found".
        ''' </summary>
        Public Shared Function GetTransferInCopyDetail4Print(ByVal con As DbConnection, ByVal params As Hashtable, ByVal qtyDecimals As Integer, ByVal amountFormat As String) As String
            Dim columns() As String = {"SNo", "ProductName", "EANCode", "AlphaBatchID", "Article", "Color", "Size", "Quantity", "MRP", "GrossAmount"}
            Dim lines As New DataTable("TransferinDetail")
            For Each column In columns
                lines.Columns.Add(column)
            Next
            Using reader = NewCommand("SELECT " & String.Join(", ", columns) & " FROM TransferInDetail " &
                "WHERE TransferInDate = @gDate AND TransferInNumber = @gNumber AND StoreCode = @SCode AND FromStoreCode = @FSCode ORDER BY SNo", con, params).ExecuteReader()
                While reader.Read()
                    Dim values(columns.Length - 1) As Object
                    reader.GetValues(values)
                    values(7) = Math.Round(CDec(values(7)), qtyDecimals)
                    values(8) = Format(values(8), amountFormat)
                    values(9) = Format(values(9), amountFormat)
                    lines.Rows.Add(values)
                End While
            End Using
            If lines.Rows.Count = 0 Then Return "No Record Found"
            Dim ds As New DataSet()
            ds.Tables.Add(lines)
            Return ds.GetXml()
        End Function
    End Class
End Namespace
