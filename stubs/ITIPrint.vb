' Stand-in for the host application's interface library: the interface through which the host
' sets a print plug-in's properties and calls CreatePrint.
Namespace Fennoren.Shopaid.Interfaces
    Public Interface ITIPrint
        Function CreatePrint() As Object
        Property FilePath() As String
        Property ImagePath() As String
        Property Mode() As String
        Property StoreCode() As Integer
        Property TerminalNumber() As Integer
        Property TransactionDate() As Date
        Property TransactionNumber() As Integer
        Property TransactionSeries() As String
        Property Type() As String
    End Interface
End Namespace
