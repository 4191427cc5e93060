Imports MySql.Data.MySqlClient
Imports Xunit

' Every test makes the database afresh, so the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The test database: the server that db/start.sh runs, reached through the setting
''' INVENTORY_DB_CONNECTION.
''' </summary>
Public Module TestDb
    Public ReadOnly ConnectionString As String = If(Environment.GetEnvironmentVariable("INVENTORY_DB_CONNECTION"),
        "Server=127.0.0.1;Port=3316;Database=inventory;User Id=root;SslMode=None;CharSet=utf8mb4")

    ''' <summary>
    ''' Makes the database afresh from db/schema.sql, runs the given statements in it and returns a
    ''' closed connection to it, as a page hands one to the library.
    ''' </summary>
    Public Function Fresh(ParamArray Statements() As String) As MySqlConnection
        Dim Builder As New MySqlConnectionStringBuilder(ConnectionString)
        Dim Name As String = Builder.Database
        Builder.Database = ""
        Using Server As New MySqlConnection(Builder.ConnectionString)
            Server.Open()
            Dim sql As String = "DROP DATABASE IF EXISTS `" & Name & "`; CREATE DATABASE `" & Name & "` CHARACTER SET utf8mb4; USE `" & Name & "`;" &
                File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "schema.sql")) & String.Join(";" & vbLf, Statements)
            Using Cmd As New MySqlCommand(sql, Server)
                Cmd.ExecuteNonQuery()
            End Using
        End Using
        Return New MySqlConnection(ConnectionString)
    End Function

    ''' <summary>The values of one column, as text.</summary>
    Public Function Column(ByVal Dt As DataTable, ByVal Name As String) As String()
        Return Dt.Rows.Cast(Of DataRow)().Select(Function(Dr) Dr(Name).ToString()).ToArray()
    End Function
End Module
