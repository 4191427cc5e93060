' Stand-in for the maker's database helper POSMySQL.POSControl.CDBUtil, which is not to be had
' here: only the two calls that InventoryReportClass makes, done for real through MySql.Data.
Imports MySql.Data.MySqlClient

Namespace POSMySQL.POSControl
    Public Class CDBUtil
        ''' <summary>Runs the query and returns its rows. Opens the connection when it is closed.</summary>
        Public Function List(ByVal sql As String, ByVal conn As MySqlConnection) As DataTable
            Dim Dt As New DataTable
            If conn.State = ConnectionState.Closed Then conn.Open()
            Using Adapter As New MySqlDataAdapter(sql, conn)
                Adapter.Fill(Dt)
            End Using
            Return Dt
        End Function

        ''' <summary>Executes the statement. Opens the connection when it is closed.</summary>
        Public Sub sqlExecute(ByVal sql As String, ByVal conn As MySqlConnection)
            If conn.State = ConnectionState.Closed Then conn.Open()
            Using Cmd As New MySqlCommand(sql, conn)
                Cmd.ExecuteNonQuery()
            End Using
        End Sub
    End Class
End Namespace
