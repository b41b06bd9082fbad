' Stand-in for Microsoft.ApplicationBlocks.Data (not served): runs a stored procedure with its
' values in order, as "CALL name(@p0, ...)" on MariaDB through MySqlConnector.
Imports System.Data
Imports MySqlConnector

Namespace Microsoft.ApplicationBlocks.Data
    Public NotInheritable Class SqlHelper
        Private Shared Function CreateCommand(ByVal connectionString As String, ByVal spName As String, ByVal parameterValues As Object()) As MySqlCommand
            Dim names(parameterValues.Length - 1) As String
            For i As Integer = 0 To parameterValues.Length - 1
                names(i) = "@p" & i
            Next
            Dim cmd As New MySqlCommand("CALL " & spName & "(" & String.Join(", ", names) & ")", New MySqlConnection(connectionString))
            For i As Integer = 0 To parameterValues.Length - 1
                cmd.Parameters.AddWithValue(names(i), parameterValues(i))
            Next
            cmd.Connection.Open()
            Return cmd
        End Function

        ''' <summary>The reader closes its connection when it is closed.</summary>
        Public Shared Function ExecuteReader(ByVal connectionString As String, ByVal spName As String, ByVal ParamArray parameterValues As Object()) As IDataReader
            Return CreateCommand(connectionString, spName, parameterValues).ExecuteReader(CommandBehavior.CloseConnection)
        End Function

        Public Shared Function ExecuteScalar(ByVal connectionString As String, ByVal spName As String, ByVal ParamArray parameterValues As Object()) As Object
            Using cmd As MySqlCommand = CreateCommand(connectionString, spName, parameterValues), cn As MySqlConnection = cmd.Connection
                Return cmd.ExecuteScalar()
            End Using
        End Function

        Public Shared Function ExecuteNonQuery(ByVal connectionString As String, ByVal spName As String, ByVal ParamArray parameterValues As Object()) As Integer
            Using cmd As MySqlCommand = CreateCommand(connectionString, spName, parameterValues), cn As MySqlConnection = cmd.Connection
                Return cmd.ExecuteNonQuery()
            End Using
        End Function
    End Class
End Namespace
