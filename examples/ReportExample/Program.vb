Imports MySql.Data.MySqlClient
Imports InventoryReportClass

''' <summary>
''' Does a page's part for one report: Prepare_Report on the command line's choices, then prints
''' the Show table. The connection string comes from INVENTORY_DB_CONNECTION, as in the tests.
''' </summary>
Module Program
    ''' <summary>
    ''' Returns 2 when the argument count is wrong, 1 when Prepare_Report fails after printing its
    ''' message, and 0 after printing the table. CInt and CBool throw on text they cannot convert
    ''' instead of returning a code.
    ''' </summary>
    Function Main(ByVal Args() As String) As Integer
        If Args.Length <> 6 Then
            Console.WriteLine("usage: ReportExample <grouping: 1 vendor, 2 document, 3 date, 4 location, 5 description> " &
                              "<report: 1 purchase, 2 receive, 3 receipt, 4 transfer-in, 5 transfer-out, 6 adjustment> " &
                              "<sum: True|False> <inventory ID> <start dd/MM/yyyy> <end dd/MM/yyyy>")
            Return 2
        End If
        ' GetEnvironmentVariable gives Nothing when the variable is unset, so the two-argument If
        ' falls back to the local default.
        Dim ConnectionString As String = If(Environment.GetEnvironmentVariable("INVENTORY_DB_CONNECTION"),
            "Server=127.0.0.1;Port=3316;Database=inventory;User Id=root;SslMode=None;CharSet=utf8mb4")
        Dim Ds As New DataSet
        Dim StrErr As String = ""
        Using Conn As New MySqlConnection(ConnectionString)
            ' The fixed arguments are the defaults the report tests use: status "2", six -1
            ' filters and "0" for the other inventory. Only the inventory, document type and dates
            ' narrow the rows.
            If Not New Cls_Report_Transfer_Receipt().Prepare_Report(Conn, CInt(Args(0)), CInt(Args(1)), "2", CBool(Args(2)), "", "",
                                                                    -1, -1, -1, -1, -1, -1, CInt(Args(3)), "0", Args(4), Args(5), StrErr, Ds) Then
                Console.WriteLine(StrErr)
                Return 1
            End If
        End Using
        Dim Show As DataTable = Ds.Tables("Show")
        Console.WriteLine(String.Join(" | ", Show.Columns.Cast(Of DataColumn)().Select(Function(Col) Col.ColumnName)))
        For Each Dr As DataRow In Show.Rows
            ' Null cells print as empty text between the separators.
            Console.WriteLine(String.Join(" | ", Dr.ItemArray))
        Next
        Return 0
    End Function
End Module
