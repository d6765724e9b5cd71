' Stand-in for the host application's data library: the option tables and the client's name.
' Each filter is the caller's own WHERE clause and is used as given.
Namespace Fennoren.Shopaid.Data4Sql
    ''' <summary>The OptionParameter row that the filter matches.</summary>
    Public Class OptionParameter
        Public ReadOnly Property ParameterID As Integer
        Public ReadOnly Property ParameterValue As String
        Public ReadOnly Property IsStoreSpecific As Boolean

        Public Sub New(ByVal filter As String, ByVal con As DbConnection)
            Using reader = NewCommand("SELECT ParameterID, ParameterValue, IsStoreSpecific FROM OptionParameter WHERE " & filter, con, Nothing).ExecuteReader()
                If reader.Read() Then
                    ParameterID = reader("ParameterID")
                    ParameterValue = reader("ParameterValue")
                    IsStoreSpecific = reader("IsStoreSpecific")
                End If
            End Using
        End Sub
    End Class

    ''' <summary>The store's own value of an option, from the Option4Store row that the filter matches.</summary>
    Public Class Option4Store
        Public ReadOnly Property StoreSpecificValue As String

        Public Sub New(ByVal filter As String, ByVal con As DbConnection)
            Dim value As Object = NewCommand("SELECT StoreSpecificValue FROM Option4Store WHERE " & filter, con, Nothing).ExecuteScalar()
            If value Is Nothing Then Throw New Option4StoreNotFoundException(filter)
            StoreSpecificValue = value
        End Sub
    End Class

    Public Class Option4StoreNotFoundException
        Inherits Exception
        Public Sub New(ByVal filter As String)
            MyBase.New("No Option4Store row where " & filter)
        End Sub
    End Class

    Public Class Setup
        Public Shared Function GetClientName(ByVal con As DbConnection) As String
            Return CStr(NewCommand("SELECT ClientName FROM Setup", con, Nothing).ExecuteScalar())
        End Function
    End Class
End Namespace
