' Stand-in for Microsoft.ApplicationBlocks.Data (not served): runs a stored procedure with its
' values in order, as "CALL name(@p0, ...)" on MariaDB through MySqlConnector.
Imports System.Data
Imports MySqlConnector

Namespace Microsoft.ApplicationBlocks.Data
    Public NotInheritable Class SqlHelper
        ''' <summary>An open command of the text with the values as @p0, @p1, ...; the portal stand-in's own SQL uses it too.</summary>
        Friend Shared Function CreateCommand(ByVal connectionString As String, ByVal commandText As String, ByVal parameterValues As Object()) As MySqlCommand
            Dim cmd As New MySqlCommand(commandText, New MySqlConnection(connectionString))
            For i As Integer = 0 To parameterValues.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, parameterValues(i))
            Next
            cmd.Connection.Open()
            Return cmd
        End Function

        Private Shared Function CreateCallCommand(ByVal connectionString As String, ByVal spName As String, ByVal parameterValues As Object()) As MySqlCommand
            Dim names(parameterValues.Length - 1) As String
            For i As Integer = 0 To parameterValues.Length - 1
                names(i) = "@p" & i
            Next
            Return CreateCommand(connectionString, "CALL " & spName & "(" & String.Join(", ", names) & ")", parameterValues)
        End Function

        ''' <summary>The reader closes its connection when it is closed.</summary>
        Public Shared Function ExecuteReader(ByVal connectionString As String, ByVal spName As String, ByVal ParamArray parameterValues As Object()) As IDataReader
            Return CreateCallCommand(connectionString, spName, parameterValues).ExecuteReader(CommandBehavior.CloseConnection)
        End Function

        Public Shared Function ExecuteScalar(ByVal connectionString As String, ByVal spName As String, ByVal ParamArray parameterValues As Object()) As Object
            Using cmd As MySqlCommand = CreateCallCommand(connectionString, spName, parameterValues), cn As MySqlConnection = cmd.Connection
                Return cmd.ExecuteScalar()
            End Using
        End Function

        Public Shared Function ExecuteNonQuery(ByVal connectionString As String, ByVal spName As String, ByVal ParamArray parameterValues As Object()) As Integer
            Using cmd As MySqlCommand = CreateCallCommand(connectionString, spName, parameterValues), cn As MySqlConnection = cmd.Connection
                Return cmd.ExecuteNonQuery()
            End Using
        End Function
    End Class
End Namespace
