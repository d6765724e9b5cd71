' Stand-in for the host application's helper library: the connection to the application's
' database (PostgreSQL here, in place of SQL Server) and the look-ups that torsaLio calls.
Namespace Fennoren.Web.Help
    Public Class Helper
        ''' <summary>
        ''' A new, closed connection from the setting SHOPAID_DB (a connection string), by default
        ''' the local server that stubs/db.sh starts.
        ''' </summary>
        Public Shared Function GetConnection() As DbConnection
            Return New NpgsqlConnection(If(Environment.GetEnvironmentVariable("SHOPAID_DB"), "Host=localhost;Port=54329;Username=postgres;Database=shopaid"))
        End Function

        ''' <summary>
        ''' Calls the named routine with the store code on a connection of its own and returns its
        ''' text, or "" where it returns nothing.
        ''' </summary>
        Public Shared Function GetResult4StoredProcedure(ByVal name As String, ByVal storeCode As Integer) As String
            Using con As DbConnection = GetConnection()
                con.Open()
                Dim cmd As New NpgsqlCommand(name, con) With {.CommandType = CommandType.StoredProcedure}
                cmd.Parameters.AddWithValue(storeCode)
                Return Convert.ToString(cmd.ExecuteScalar())
            End Using
        End Function

        ''' <summary>The Format pattern for that many decimals: 2 gives "0.00", 0 gives "0".</summary>
        Public Shared Function GetPrecision4FormatFnc(ByVal decimals As Integer) As String
            Return If(decimals > 0, "0." & New String("0"c, decimals), "0")
        End Function

        ''' <summary>
        ''' The report format for the store's quantities, from its quantity precision. The flags and
        ''' values that the host passes beside the store code are not used here.
        ''' </summary>
        Public Shared Function GetPrecision4XtraReportQty(ByVal con As DbConnection, ByVal flag1 As Boolean, ByVal storeCode As Integer, ByVal flag2 As Boolean, ByVal value1 As Object, ByVal flag3 As Boolean, ByVal value2 As Object) As String
            Dim decimals As Object = NewCommand("SELECT QtyPrecision FROM Store WHERE StoreCode = @StoreCode", con, New Hashtable From {{"StoreCode", storeCode}}).ExecuteScalar()
            Return "{0:" & GetPrecision4FormatFnc(CInt(decimals)) & "}"
        End Function

        ''' <summary>
        ''' The option's value: the store's own where the option is store specific and the store has
        ''' a row, else the global one; Nothing where there is no such option.
        ''' </summary>
        Public Shared Function GetOptionValue(ByVal groupId As Integer, ByVal parameterId As Integer, ByVal storeCode As Integer, ByVal con As DbConnection, ByVal transaction As DbTransaction) As Object
            Dim cmd As NpgsqlCommand = NewCommand("SELECT CASE WHEN p.IsStoreSpecific THEN COALESCE(s.StoreSpecificValue, p.ParameterValue) ELSE p.ParameterValue END " &
                "FROM OptionParameter p LEFT JOIN Option4Store s ON s.OptionGroupID = p.OptionGroupID AND s.ParameterID = p.ParameterID AND s.StoreCode = @StoreCode " &
                "WHERE p.OptionGroupID = @GroupID AND p.ParameterID = @ParameterID", con,
                New Hashtable From {{"GroupID", groupId}, {"ParameterID", parameterId}, {"StoreCode", storeCode}})
            cmd.Transaction = transaction
            Return cmd.ExecuteScalar()
        End Function
    End Class
End Namespace

Friend Module Sql
    ''' <summary>A command on the connection with each (name, value) pair as a parameter.</summary>
    Function NewCommand(ByVal sql As String, ByVal con As DbConnection, ByVal params As IDictionary) As NpgsqlCommand
        Dim cmd As New NpgsqlCommand(sql, con)
        If params IsNot Nothing Then
            For Each name In params.Keys
                cmd.Parameters.AddWithValue(name, params(name))
            Next
        End If
        Return cmd
    End Function
End Module
