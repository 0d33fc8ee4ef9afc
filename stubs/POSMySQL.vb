' Stand-in for the maker's POSMySQL library (POSControl.CDBUtil): runs SQL on the caller's open MySqlConnection.
Imports MySql.Data.MySqlClient

Namespace POSMySQL.POSControl
    Public Class CDBUtil
        ''' <summary>Runs a query and returns the filled table.</summary>
        Public Function List(ByVal sqlText As String, ByVal conn As MySqlConnection) As DataTable
            Dim table As New DataTable
            Using adapter As New MySqlDataAdapter(sqlText, conn)
                adapter.Fill(table)
            End Using
            Return table
        End Function

        ''' <summary>Executes SQL that may hold several statements separated by ';'.</summary>
        Public Function sqlExecute(ByVal sqlText As String, ByVal conn As MySqlConnection) As Integer
            Using command As New MySqlCommand(sqlText, conn)
                Return command.ExecuteNonQuery()
            End Using
        End Function
    End Class
End Namespace
