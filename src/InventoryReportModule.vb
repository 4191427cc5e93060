Imports POSMySQL.POSControl
Imports MySql.Data.MySqlClient

Namespace Global.pRoMiSeInventoryReportModule
    ''' <summary>
    ''' The report queries behind Cls_Report_Transfer_Receipt.Prepare_Report.
    ''' </summary>
    Public Module InventoryReportModule

        ''' <summary>
        ''' Within DisplayInventoryReport only TransferIn changes the query: it swaps which joined
        ''' inventory is reported as the source and which as the destination. Every other member
        ''' takes the same path.
        ''' </summary>
        Public Enum ReportType
            Purchase
            Receive
            Receipt
            TransferIn
            TransferOut
            AdjustMaterial
        End Enum

        ''' <summary>
        ''' Each member picks the grouping key and sort order in the Select Case below; ByLocation
        ''' reaches it through Case Else.
        ''' </summary>
        Public Enum ReportGroupBy
            ByDate
            ByDescription
            ByDocument
            ByLocation
            ByVendor
        End Enum

        ''' <summary>
        ''' Fills Dt with the lines of the documents whose type is in DocumentTypeIDs (one ID or a comma
        ''' list), dated StartDate to EndDate, of the inventory ProLevelID: one row per line, or with
        ''' SumData one row per key of the grouping, the key in MaterialName. ViewReportStatus "2"
        ''' takes every document; -1 in a filter takes every row. On a database error it returns False
        ''' with StrErr holding the message. CDBUtil takes no parameters, so the query runs on Conn
        ''' through MySqlDataAdapter. Every caller passes True for UnusedFlag and 1 for UnusedNumber;
        ''' nothing hangs on them.
        ''' </summary>
        Public Function DisplayInventoryReport(ByVal Dbutil As CDBUtil, ByVal Conn As MySqlConnection, ByVal Report As ReportType, ByVal GroupBy As ReportGroupBy _
            , ByVal DocumentTypeIDs As String, ByVal ViewReportStatus As String, ByVal SumData As Boolean, ByVal UnusedFlag As Boolean _
            , ByVal GroupMatID As Integer, ByVal DeptMatID As Integer, ByVal MatID As Integer _
            , ByVal GroupVendorId As Integer, ByVal VendorShopID As Integer, ByVal VendorID As Integer, ByVal ProLevelID As Integer, ByVal ToProLevelID As String _
            , ByVal StartDate As Date, ByVal EndDate As Date, ByVal UnusedNumber As Integer, ByRef StrErr As String, ByRef Dt As DataTable) As Boolean
            ' DocumentKey sorts and groups by document identity. DocumentFields returns the number
            ' cast to text, so the filled column is a string column that can later take the
            ' formatted display number.
            Dim DocumentKey As String = "t.DocumentTypeHeader, d.DocumentMonth, d.DocumentYear, d.DocumentNumber"
            Dim DocumentFields As String = "t.DocumentTypeHeader, d.DocumentMonth, d.DocumentYear, CAST(d.DocumentNumber AS CHAR) AS DocumentNumber"
            Dim Key As String
            Dim Order As String
            ' Key becomes the MaterialName column of a summed row, and Order drives GROUP BY and
            ' ORDER BY. For ByDate the key is the formatted day, but grouping and sorting use the
            ' raw date, so days come out in date order rather than text order.
            Select Case GroupBy
                Case ReportGroupBy.ByDate
                    Key = "DATE_FORMAT(d.DocumentDate, '%d/%m/%Y')"
                    Order = "d.DocumentDate"
                Case ReportGroupBy.ByDocument
                    ' The display number is built below by ClsSql.ChangeHeader.
                    Key = "''"
                    Order = DocumentKey
                Case ReportGroupBy.ByDescription
                    Key = "m.MaterialName"
                    Order = Key
                Case ReportGroupBy.ByVendor
                    Key = "v.VendorName"
                    Order = Key
                ' The grouped name is the other inventory of each document, since every row
                ' already belongs to ProLevelID through p.
                Case Else
                    Key = "o.ProductLevelName"
                    Order = Key
            End Select

            ' A line's total before VAT: Qty 10, PricePerUnit 30 and Discount 5 give 295, and with
            ' VAT 20.65 the included total is 315.65.
            Dim Total As String = "dd.Qty * dd.PricePerUnit - dd.Discount"
            Dim sql As String
            If SumData Then
                sql = "SELECT " & Key & " AS MaterialName, " & If(GroupBy = ReportGroupBy.ByDocument, DocumentFields & ", ", "") &
                      "SUM(dd.Qty) AS Qty, SUM(dd.Discount) AS Discount, SUM(" & Total & ") AS TotalPriceExcludeVAT," &
                      " SUM(dd.VAT) AS VAT, SUM(" & Total & " + dd.VAT) AS TotalPriceIncludeVAT"
            Else
                ' The other inventory of a transfer is where a transfer-in comes from and where a
                ' transfer-out goes to.
                Dim FromTo As String = If(Report = ReportType.TransferIn, "o.ProductLevelName AS FromInventoryName, p.ProductLevelName AS ToInventoryName",
                                          "p.ProductLevelName AS FromInventoryName, o.ProductLevelName AS ToInventoryName")
                ' ReferenceDocumentNumber starts as an empty placeholder and is filled after the
                ' fill only for referenced documents. The Ref columns are null otherwise because
                ' of the left join.
                sql = "SELECT DATE_FORMAT(d.DocumentDate, '%d/%m/%Y') AS DocumentDate, " & DocumentFields & "," &
                      " rt.DocumentTypeHeader AS RefDocumentTypeHeader, r.DocumentMonth AS RefDocumentMonth, r.DocumentYear AS RefDocumentYear," &
                      " r.DocumentNumber AS RefDocumentNumber, '' AS ReferenceDocumentNumber, d.InvoiceRef AS InvoiceReference," &
                      " m.MaterialCode, m.MaterialName, m.UnitName, dd.PricePerUnit, m.LastCost AS LastPricePerUnit, m.AverageCost AS AveragePricePerUnit," &
                      " dd.Qty, dd.Discount, " & Total & " AS TotalPriceExcludeVAT, dd.VAT, " & Total & " + dd.VAT AS TotalPriceIncludeVAT, " &
                      FromTo & ", d.Remark, v.VendorName, t.DocumentTypeName"
            End If
            ' Inner joins drop lines whose material or its department row is missing; left joins
            ' keep documents with no vendor, no other inventory or no reference. FIND_IN_SET
            ' matches the type ID against the comma list, so "5,7" takes both types, and BETWEEN
            ' keeps both end days.
            sql &= " FROM Document d INNER JOIN DocumentType t ON t.DocumentTypeID = d.DocumentTypeID" &
                   " INNER JOIN DocDetail dd ON dd.DocumentID = d.DocumentID AND dd.ShopID = d.ShopID" &
                   " INNER JOIN Materials m ON m.MaterialID = dd.ProductID" &
                   " INNER JOIN MaterialDept md ON md.MaterialDeptID = m.MaterialDeptID" &
                   " LEFT JOIN Vendors v ON v.VendorID = d.VendorID" &
                   " LEFT JOIN ProductLevel p ON p.ProductLevelID = d.ProductLevelID" &
                   " LEFT JOIN ProductLevel o ON o.ProductLevelID = d.OtherProductLevelID" &
                   " LEFT JOIN Document r ON r.DocumentID = d.DocumentIdRef AND r.ShopID = d.DocIdRefShopId" &
                   " LEFT JOIN DocumentType rt ON rt.DocumentTypeID = r.DocumentTypeID" &
                   " WHERE FIND_IN_SET(d.DocumentTypeID, @DocumentTypeIDs) AND d.DocumentDate BETWEEN @StartDate AND @EndDate" &
                   " AND d.ProductLevelID = @ProLevelID"

            Dim Cmd As New MySqlCommand()
            Cmd.Parameters.AddWithValue("@DocumentTypeIDs", DocumentTypeIDs)
            ' Date drops any time part, so both ends are whole days.
            Cmd.Parameters.AddWithValue("@StartDate", StartDate.Date)
            Cmd.Parameters.AddWithValue("@EndDate", EndDate.Date)
            Cmd.Parameters.AddWithValue("@ProLevelID", ProLevelID)
            ' "2" is the code's own "every document" status.
            If ViewReportStatus <> "2" Then
                sql &= " AND d.DocumentStatus = @Status"
                Cmd.Parameters.AddWithValue("@Status", ViewReportStatus)
            End If
            Dim OtherLevelID As Integer
            ' Empty, non-numeric, zero or negative text adds no filter; "2" keeps only documents
            ' whose other inventory is 2.
            If Integer.TryParse(ToProLevelID, OtherLevelID) AndAlso OtherLevelID > 0 Then
                sql &= " AND d.OtherProductLevelID = @OtherLevelID"
                Cmd.Parameters.AddWithValue("@OtherLevelID", OtherLevelID)
            End If
            ' The two arrays pair by index, and the index also names the parameter, so a new
            ' filter needs both entries at the same position. Filtering on a vendor column drops
            ' documents with no vendor, because the left-joined value is null.
            Dim FilterColumns() As String = {"md.MaterialGroupID", "m.MaterialDeptID", "m.MaterialID", "v.VendorGroupID", "v.ShopID", "d.VendorID"}
            Dim FilterValues() As Integer = {GroupMatID, DeptMatID, MatID, GroupVendorId, VendorShopID, VendorID}
            For i As Integer = 0 To FilterColumns.Length - 1
                ' -1 is the "All" value of the pick lists.
                If FilterValues(i) > -1 Then
                    sql &= " AND " & FilterColumns(i) & " = @Filter" & i
                    Cmd.Parameters.AddWithValue("@Filter" & i, FilterValues(i))
                End If
            Next
            If SumData Then
                sql &= " GROUP BY " & Order & " ORDER BY " & Order
            Else
                ' Detail rows sort by the grouping expression first, then by date, document and
                ' line ID, which fixes the order inside a group.
                sql &= " ORDER BY " & Order & ", d.DocumentDate, " & DocumentKey & ", dd.DocDetailID"
            End If

            Try
                Cmd.CommandText = sql
                Cmd.Connection = Conn
                ' Dt is ByRef and is replaced before the fill, so after an exception the caller
                ' holds the new table, not its earlier one.
                Dt = New DataTable
                Using Adapter As New MySqlDataAdapter(Cmd)
                    Adapter.Fill(Dt)
                End Using

                Dim Numbers As New InventoryReportClass.ClsSql
                ' Loads the year offset that ChangeHeader adds to DocumentYear, so it must run
                ' before any ChangeHeader call; with 1 in Property the offset is 543.
                Numbers.SearchYearSetting(Conn)
                If SumData Then
                    ' Only the document grouping needs a display number. Its row carries the four
                    ' DocumentFields columns that ChangeHeader(Dr) reads, and the result replaces
                    ' the empty key in MaterialName.
                    If GroupBy = ReportGroupBy.ByDocument Then
                        For Each Dr As DataRow In Dt.Rows
                            Dr("MaterialName") = Numbers.ChangeHeader(Dr)
                        Next
                    End If
                Else
                    ' The referenced document's fields under the names that ChangeHeader reads.
                    Dim Refs As DataTable = Dt.DefaultView.ToTable(False, "RefDocumentTypeHeader", "RefDocumentMonth", "RefDocumentYear", "RefDocumentNumber")
                    ' DefaultView has no sort or filter here, so Refs row i is Dt row i. Cutting
                    ' the first three letters turns RefDocumentNumber into DocumentNumber and
                    ' likewise for the other three columns.
                    For Each Col As DataColumn In Refs.Columns
                        Col.ColumnName = Col.ColumnName.Substring(3)
                    Next
                    For i As Integer = 0 To Dt.Rows.Count - 1
                        ' Overwrites the text number with the header, two-digit month, offset
                        ' year, a slash and the number padded to six digits, e.g. number 1 as
                        ' 000001.
                        Dt.Rows(i)("DocumentNumber") = Numbers.ChangeHeader(Dt, i)
                        If Not IsDBNull(Refs.Rows(i)("DocumentNumber")) Then
                            Dt.Rows(i)("ReferenceDocumentNumber") = Numbers.ChangeHeader(Refs, i)
                        End If
                    Next
                End If
                Return True
            Catch ex As Exception
                ' Any failure, in the query or in ChangeHeader, comes back as False; a missing
                ' table's message names that table.
                StrErr = ex.Message
                Return False
            End Try
        End Function
    End Module
End Namespace
