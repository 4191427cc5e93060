Imports POSMySQL.POSControl
Imports MySql.Data.MySqlClient
Imports CostingClass.Cls_Costing
Imports pRoMiSeInventoryReportModule.InventoryReportModule
''' <summary>
''' Builds report data as a DataSet with two matching tables: a screen table at index 0 named Show
''' and a print table at index 1 named Report. Prepare_Report parses the date texts and picks one
''' Prepare_By method for the grouping. That method rebuilds the columns with an AddHeader_ method,
''' runs one DisplayInventoryReport query into a local DataTable, and copies each result row into
''' both tables through a filler. The fillers write by column name, so a header builder and its
''' filler form a pair that must be changed together.
''' </summary>
Public Class Cls_Report_Transfer_Receipt
    ''' <summary>
    ''' These codes are passed unchanged as the document-type argument of DisplayInventoryReport.
    ''' Every Prepare_ method maps report types to them the same way: Receipt to Receipt_Document,
    ''' ReceivFromPO to Receive_PO, TransferIn to TransferIn_Document, TransferOut to
    ''' TransferOut_Document and Perchase to Perchase_Document. ReduceDecrease has no constant here.
    ''' </summary>
    Const Receipt_Document As String = "39"
    Const Receive_PO As String = "2"
    Const TransferIn_Document As String = "25"
    Const TransferOut_Document As String = "3"
    Const Perchase_Document As String = "1"
    ''' <summary>
    ''' This is used only in the ReduceDecrease branches, where SearchDocumentTypeIDAddReduce is
    ''' called with the caller's connection to get the document type for the adjustment query.
    ''' </summary>
    Private ClsSql As New ClsSql
    ''' <summary>
    ''' Every filler calls CheckNull or CheckNull1 on this object with the source table, the row
    ''' index and the source column name. The value returned is what goes into both target rows. The
    ''' fillers choose one of the two per column, so a new column should follow the choice made for
    ''' the same column in the neighbouring fillers.
    ''' </summary>
    Private ClsFunc As New ClsFunction
    Private StatusId As String = "2"
    ''' <summary>
    ''' Every DisplayInventoryReport call in this class passes this object as its first argument, so
    ''' all queries made by one instance go through this single CDBUtil together with the connection
    ''' handed to Prepare_Report.
    ''' </summary>
    Private Dbutil As New POSMySQL.POSControl.CDBUtil
    ''' <summary>
    ''' Write-only. The default "2" is the status that takes every document, as in ClsSql.
    ''' </summary>
    Public WriteOnly Property Status() As String
        Set(ByVal value As String)
            StatusId = value
        End Set
    End Property
#Region " Add Header "
    ''' <summary>
    ''' Every header goes into both tables in the same call, so the screen table and the print table
    ''' always hold the same number of columns in the same order. The screen table always gets
    ''' untyped (string) columns. The print table gets a Decimal column only when IntOrString is
    ''' True.
    ''' </summary>
    Private Sub AddTxtHeader(ByRef GlShow As DataSet, ByVal StrTmp As String, Optional ByVal IntOrString As Boolean = False)
        ' Columns.Add with only a name creates a String column. DataColumnCollection throws
        ' DuplicateNameException when the name is already present. That is why every AddHeader_
        ' method clears the columns before adding any, and why one layout cannot list the same
        ' name twice.
        GlShow.Tables(0).Columns.Add(StrTmp)

        If IntOrString = True Then
            ' A Decimal column converts each value assigned to it, and a value that cannot be
            ' converted makes the row indexer throw an ArgumentException. Every AddTxtHeader call
            ' in this class leaves IntOrString at False, so every print column built here is a
            ' String column and the numbers written into it are kept as text.
            GlShow.Tables(1).Columns.Add(StrTmp, GetType(Decimal))
        Else
            GlShow.Tables(1).Columns.Add(StrTmp)
        End If
    End Sub

    ''' <summary>
    ''' This overload is for headers whose screen label differs from the print column name, for
    ''' example "Total Cost (Exc.Vat)" and "TotalCostExcludeVAT". The fillers must write each table
    ''' under its own name, or the DataRow indexer throws an ArgumentException.
    ''' </summary>
    Private Sub AddTxtHeader(ByRef GlShow As DataSet, ByVal strShow As String, ByVal strReport As String, Optional ByVal IntOrString As Boolean = False)
        ' Each table still gets exactly one column per call, so column i of the screen table and
        ' column i of the print table hold the same value even when their names differ.
        GlShow.Tables(0).Columns.Add(strShow)
        If IntOrString = True Then
            GlShow.Tables(1).Columns.Add(strReport, GetType(Decimal))
        Else
            GlShow.Tables(1).Columns.Add(strReport)
        End If
    End Sub

    ''' <summary>
    ''' The six columns are the same whatever Select_Type holds. Prepare_ByDescription builds this
    ''' layout for summed purchase-type and adjustment reports, and
    ''' AddDataInDataSet_ForShow_SumByDescript fills it.
    ''' </summary>
    Private Sub AddHeader_ByDiscription_Sum(ByRef GlShow As DataSet, ByVal Select_Type As Report_Document)
        ' These two new tables are used only when GlShow has no tables yet. Otherwise they are
        ' dropped, and the existing tables keep their names and their positions at index 0 and 1.
        Dim DtShow As New DataTable
        Dim DtReport As New DataTable
        DtShow.TableName = "Show"
        DtReport.TableName = "Report"
        Try
            ' On a DataSet with no tables, Tables(0) throws instead of returning Nothing, so in
            ' practice the Catch is what adds the Show and Report tables on the first call. Both
            ' tables are always added together, so index 0 is the screen table and index 1 is the
            ' print table.
            If GlShow.Tables(0) Is Nothing Then
                GlShow.Tables.Add(DtShow)
                GlShow.Tables.Add(DtReport)
            End If
        Catch ex As Exception
            GlShow.Tables.Add(DtShow)
            GlShow.Tables.Add(DtReport)
        End Try
        ' The existing tables are reused, not replaced, so the same DataSet can be prepared again
        ' for a different layout. Columns and rows of both tables are emptied before the new
        ' headers go in. This step assumes GlShow already holds either no tables or at least two.
        GlShow.Tables(0).Columns.Clear()
        GlShow.Tables(0).Rows.Clear()
        GlShow.Tables(1).Columns.Clear()
        GlShow.Tables(1).Rows.Clear()

        ' The key column comes first. Qty and Discount are spelled without a dot, unlike the Qty.
        ' of the detailed transfer and adjustment layouts, because the summed fillers write those
        ' exact names.
        AddTxtHeader(GlShow, "MaterialName")
        AddTxtHeader(GlShow, "Qty")
        AddTxtHeader(GlShow, "Discount")
        AddTxtHeader(GlShow, "Total Cost (Exc.Vat)", "TotalCostExcludeVAT")
        AddTxtHeader(GlShow, "VAT")
        AddTxtHeader(GlShow, "Total Cost (Inc.Vat)", "TotalCostIncludeVAT")
    End Sub
    ''' <summary>
    ''' Prepare_ByDocNo builds this six-column layout for summed purchase-type and adjustment
    ''' reports, whatever Select_Type holds. AddDataInDataSet_ForShow_SumByDocument fills it and
    ''' writes its key under DocumentNumber.
    ''' </summary>
    Private Sub AddHeader_ByDocNo_Sum(ByRef GlShow As DataSet, ByVal Select_Type As Report_Document)
        Dim DtShow As New DataTable
        Dim DtReport As New DataTable
        DtShow.TableName = "Show"
        DtReport.TableName = "Report"
        Try
            If GlShow.Tables(0) Is Nothing Then
                GlShow.Tables.Add(DtShow)
                GlShow.Tables.Add(DtReport)
            End If
        Catch ex As Exception
            GlShow.Tables.Add(DtShow)
            GlShow.Tables.Add(DtReport)
        End Try
        GlShow.Tables(0).Columns.Clear()
        GlShow.Tables(0).Rows.Clear()
        GlShow.Tables(1).Columns.Clear()
        GlShow.Tables(1).Rows.Clear()


        ' DocumentNumber is the key column written by the summed by-document filler. The five
        ' value columns after it use the same names as in the other summed layouts, so the same
        ' value writes work in each of them.
        AddTxtHeader(GlShow, "DocumentNumber")
        AddTxtHeader(GlShow, "Qty")
        AddTxtHeader(GlShow, "Discount")
        AddTxtHeader(GlShow, "Total Cost (Exc.Vat)", "TotalCostExcludeVAT")
        AddTxtHeader(GlShow, "VAT")
        AddTxtHeader(GlShow, "Total Cost (Inc.Vat)", "TotalCostIncludeVAT")
    End Sub
    ''' <summary>
    ''' This summed vendor layout takes no report type. Prepare_ByVendor builds it whenever
    ''' Select_Sum is True, before checking the report type. A transfer or adjustment request
    ''' therefore gets these six columns and no rows.
    ''' </summary>
    Private Sub AddHeader_ByVender_Sum(ByRef GlShow As DataSet)
        Dim DtShow As New DataTable
        Dim DtReport As New DataTable
        DtShow.TableName = "Show"
        DtReport.TableName = "Report"
        Try
            If GlShow.Tables(0) Is Nothing Then
                GlShow.Tables.Add(DtShow)
                GlShow.Tables.Add(DtReport)
            End If
        Catch ex As Exception
            GlShow.Tables.Add(DtShow)
            GlShow.Tables.Add(DtReport)
        End Try
        GlShow.Tables(0).Columns.Clear()
        GlShow.Tables(0).Rows.Clear()
        GlShow.Tables(1).Columns.Clear()
        GlShow.Tables(1).Rows.Clear()


        ' AddDataInDataSet_ForShow_SumByVender writes to this name in both of its tables. Renaming
        ' the column means changing those two writes at the same time.
        AddTxtHeader(GlShow, "VendorName")
        AddTxtHeader(GlShow, "Qty")
        AddTxtHeader(GlShow, "Discount")
        AddTxtHeader(GlShow, "Total Cost (Exc.Vat)", "TotalCostExcludeVAT")
        AddTxtHeader(GlShow, "VAT")
        AddTxtHeader(GlShow, "Total Cost (Inc.Vat)", "TotalCostIncludeVAT")
    End Sub
#End Region


#Region "Add Data In Show Data"
    ''' <summary>
    ''' Rows are written by column name, so every name here must match the header built for a
    ''' TransferIn report exactly, including "Qty.", "DisCount", "Standard Cost",
    ''' "ReferenceDocumentNumber" and "From Location". A missing column throws an ArgumentException,
    ''' which the calling Prepare_ method returns as StrErr.
    ''' </summary>
    Private Sub AddDataTransferIn_Show(ByVal Conn As MySqlConnection, ByVal Dt As DataTable, ByRef GlShow As DataSet)
        ' DR is the print-table row and DRShow the screen-table row. Each pair of lines below
        ' reads the same source cell twice. The print row uses print names such as
        ' TotalCostExcludeVAT, and the screen row uses labels such as Total Cost (Exc.Vat), as set
        ' up by the two-name AddTxtHeader.
        Dim DR As DataRow
        Dim DRShow As DataRow
        ' For an empty Dt the upper bound is -1 and the body never runs. The callers skip the call
        ' anyway when Dt has no rows.
        For i1 As Integer = 0 To Dt.Rows.Count - 1
            ' NewRow only creates a detached row; both rows are attached by the Rows.Add calls at
            ' the end of the iteration. Screen row i and print row i therefore always come from
            ' the same source row. If a column assignment throws, neither row for that index is
            ' added, but the rows added before it remain.
            DRShow = GlShow.Tables(0).NewRow
            DR = GlShow.Tables(1).NewRow
            ' The date is copied exactly as CheckNull returns it. No formatting happens here, so
            ' the text shown depends on the query result and on how the value converts into the
            ' String column.
            DR("DocumentDate") = ClsFunc.CheckNull(Dt, i1, "DocumentDate")
            DRShow("DocumentDate") = ClsFunc.CheckNull(Dt, i1, "DocumentDate")
            DR("DocumentNumber") = ClsFunc.CheckNull(Dt, i1, "DocumentNumber")
            DRShow("DocumentNumber") = ClsFunc.CheckNull(Dt, i1, "DocumentNumber")
            ' ReferenceDocumentNumber exists only in the TransferIn layouts. This write is one of
            ' the two that tie this filler to TransferIn headers.
            DR("ReferenceDocumentNumber") = ClsFunc.CheckNull(Dt, i1, "ReferenceDocumentNumber")
            DRShow("ReferenceDocumentNumber") = ClsFunc.CheckNull(Dt, i1, "ReferenceDocumentNumber")
            DR("MaterialCode") = ClsFunc.CheckNull1(Dt, i1, "MaterialCode")
            DRShow("MaterialCode") = ClsFunc.CheckNull1(Dt, i1, "MaterialCode")
            DR("MaterialName") = ClsFunc.CheckNull(Dt, i1, "MaterialName")
            DRShow("MaterialName") = ClsFunc.CheckNull(Dt, i1, "MaterialName")
            DR("UnitName") = ClsFunc.CheckNull(Dt, i1, "UnitName")
            DRShow("UnitName") = ClsFunc.CheckNull(Dt, i1, "UnitName")
            ' The source column PricePerUnit is shown as Standard Cost in the transfer and
            ' adjustment layouts. The receipt-type layouts keep the name PricePerUnit for the same
            ' source column.
            DR("Standard Cost") = ClsFunc.CheckNull1(Dt, i1, "PricePerUnit")
            DRShow("Standard Cost") = ClsFunc.CheckNull1(Dt, i1, "PricePerUnit")
            ' The source names stay plain (Qty, DisCount). Only the target names carry the
            ' detailed-layout spelling, so a change of layout spelling touches only the left-hand
            ' sides.
            DR("Qty.") = ClsFunc.CheckNull1(Dt, i1, "Qty")
            DRShow("Qty.") = ClsFunc.CheckNull1(Dt, i1, "Qty")
            DR("DisCount") = ClsFunc.CheckNull1(Dt, i1, "DisCount")
            DRShow("DisCount") = ClsFunc.CheckNull1(Dt, i1, "DisCount")
            DR("TotalCostExcludeVAT") = ClsFunc.CheckNull1(Dt, i1, "TotalPriceExcludeVAT")
            DRShow("Total Cost (Exc.Vat)") = ClsFunc.CheckNull1(Dt, i1, "TotalPriceExcludeVAT")
            DR("VAT") = ClsFunc.CheckNull1(Dt, i1, "VAT")
            DRShow("VAT") = ClsFunc.CheckNull1(Dt, i1, "VAT")
            DR("TotalCostIncludeVAT") = ClsFunc.CheckNull1(Dt, i1, "TotalPriceIncludeVAT")
            DRShow("Total Cost (Inc.Vat)") = ClsFunc.CheckNull1(Dt, i1, "TotalPriceIncludeVAT")
            ' From Location is read from the source column FromInventoryName. Every TransferIn
            ' layout (by date, description, document and location) ends its location slot with
            ' this name.
            DR("From Location") = ClsFunc.CheckNull(Dt, i1, "FromInventoryName")
            DRShow("From Location") = ClsFunc.CheckNull(Dt, i1, "FromInventoryName")
            DR("Remark") = ClsFunc.CheckNull(Dt, i1, "Remark")
            DRShow("Remark") = ClsFunc.CheckNull(Dt, i1, "Remark")
            ' The screen row is added first and the print row second. As long as both Adds
            ' succeed, index i in both tables points to source row i.
            GlShow.Tables(0).Rows.Add(DRShow)
            GlShow.Tables(1).Rows.Add(DR)
        Next
    End Sub
    ''' <summary>
    ''' This mirrors AddDataTransferIn_Show but writes "To Location" and no ReferenceDocumentNumber.
    ''' It must only be paired with the TransferOut header variants, which add exactly those
    ''' columns.
    ''' </summary>
    Private Sub AddDataTransferOut_Show(ByVal Conn As MySqlConnection, ByVal Dt As DataTable, ByRef GlShow As DataSet)
        Dim DR As DataRow
        Dim DRShow As DataRow
        For i1 As Integer = 0 To Dt.Rows.Count - 1
            DRShow = GlShow.Tables(0).NewRow
            DR = GlShow.Tables(1).NewRow
            ' This transfer-out filler writes 13 columns, one fewer than the transfer-in filler:
            ' there is no ReferenceDocumentNumber, and To Location replaces From Location. Paired
            ' with a TransferIn header, the write to To Location would throw, because that layout
            ' has From Location instead.
            DR("DocumentDate") = ClsFunc.CheckNull(Dt, i1, "DocumentDate")
            DRShow("DocumentDate") = ClsFunc.CheckNull(Dt, i1, "DocumentDate")
            DR("DocumentNumber") = ClsFunc.CheckNull(Dt, i1, "DocumentNumber")
            DRShow("DocumentNumber") = ClsFunc.CheckNull(Dt, i1, "DocumentNumber")
            DR("MaterialCode") = ClsFunc.CheckNull1(Dt, i1, "MaterialCode")
            DRShow("MaterialCode") = ClsFunc.CheckNull1(Dt, i1, "MaterialCode")
            DR("MaterialName") = ClsFunc.CheckNull(Dt, i1, "MaterialName")
            DRShow("MaterialName") = ClsFunc.CheckNull(Dt, i1, "MaterialName")
            DR("UnitName") = ClsFunc.CheckNull(Dt, i1, "UnitName")
            DRShow("UnitName") = ClsFunc.CheckNull(Dt, i1, "UnitName")
            DR("Standard Cost") = ClsFunc.CheckNull1(Dt, i1, "PricePerUnit")
            DRShow("Standard Cost") = ClsFunc.CheckNull1(Dt, i1, "PricePerUnit")
            DR("Qty.") = ClsFunc.CheckNull1(Dt, i1, "Qty")
            DRShow("Qty.") = ClsFunc.CheckNull1(Dt, i1, "Qty")
            DR("DisCount") = ClsFunc.CheckNull1(Dt, i1, "DisCount")
            DRShow("DisCount") = ClsFunc.CheckNull1(Dt, i1, "DisCount")
            DR("TotalCostExcludeVAT") = ClsFunc.CheckNull1(Dt, i1, "TotalPriceExcludeVAT")
            DRShow("Total Cost (Exc.Vat)") = ClsFunc.CheckNull1(Dt, i1, "TotalPriceExcludeVAT")
            DR("VAT") = ClsFunc.CheckNull1(Dt, i1, "VAT")
            DRShow("VAT") = ClsFunc.CheckNull1(Dt, i1, "VAT")
            DR("TotalCostIncludeVAT") = ClsFunc.CheckNull1(Dt, i1, "TotalPriceIncludeVAT")
            DRShow("Total Cost (Inc.Vat)") = ClsFunc.CheckNull1(Dt, i1, "TotalPriceIncludeVAT")
            ' To Location is read from ToInventoryName. Prepare_ByLocation sends every
            ' non-TransferIn request here, so for those requests this filler reads these same
            ' transfer source names.
            DR("To Location") = ClsFunc.CheckNull(Dt, i1, "ToInventoryName")
            DRShow("To Location") = ClsFunc.CheckNull(Dt, i1, "ToInventoryName")
            DR("Remark") = ClsFunc.CheckNull(Dt, i1, "Remark")
            DRShow("Remark") = ClsFunc.CheckNull(Dt, i1, "Remark")
            GlShow.Tables(0).Rows.Add(DRShow)
            GlShow.Tables(1).Rows.Add(DR)
        Next
    End Sub
    ''' <summary>
    ''' This writes only the six summed columns: key, quantity, discount and the three totals.
    ''' Because of that, it fits any of the _Sum header builders whose first column name matches the
    ''' key written below.
    ''' </summary>
    Private Sub AddDataInDataSet_ForShow_SumByDate(ByVal Conn As MySqlConnection, ByVal Dt As DataTable, ByRef GlShow As DataSet)
        Dim DR As DataRow
        Dim DRShow As DataRow
        For i1 As Integer = 0 To Dt.Rows.Count - 1
            DRShow = GlShow.Tables(0).NewRow
            DR = GlShow.Tables(1).NewRow
            ' The summed query result carries its group key in a column named MaterialName, even
            ' when grouping by date. That value is written under DocumentDate so it lines up with
            ' the AddHeader_ByDate_Sum layout.
            DR("DocumentDate") = ClsFunc.CheckNull1(Dt, i1, "MaterialName")
            DRShow("DocumentDate") = ClsFunc.CheckNull1(Dt, i1, "MaterialName")
            ' Qty and Discount are written without a dot, matching the six-column summed layouts.
            ' The dotted Qty. of the detailed layouts would not be found in those tables.
            DR("Qty") = ClsFunc.CheckNull1(Dt, i1, "Qty")
            DRShow("Qty") = ClsFunc.CheckNull1(Dt, i1, "Qty")
            DR("Discount") = ClsFunc.CheckNull1(Dt, i1, "Discount")
            DRShow("Discount") = ClsFunc.CheckNull1(Dt, i1, "Discount")
            DR("TotalCostExcludeVAT") = ClsFunc.CheckNull1(Dt, i1, "TotalPriceExcludeVAT")
            DRShow("Total Cost (Exc.Vat)") = ClsFunc.CheckNull1(Dt, i1, "TotalPriceExcludeVAT")
            DR("VAT") = ClsFunc.CheckNull1(Dt, i1, "VAT")
            DRShow("VAT") = ClsFunc.CheckNull1(Dt, i1, "VAT")
            DR("TotalCostIncludeVAT") = ClsFunc.CheckNull1(Dt, i1, "TotalPriceIncludeVAT")
            DRShow("Total Cost (Inc.Vat)") = ClsFunc.CheckNull1(Dt, i1, "TotalPriceIncludeVAT")
            GlShow.Tables(0).Rows.Add(DRShow)
            GlShow.Tables(1).Rows.Add(DR)
        Next
    End Sub
    ''' <summary>
    ''' Prepare_ByDescription sends summed rows of all three purchase types and of adjustments here,
    ''' after AddHeader_ByDiscription_Sum has built the matching six columns.
    ''' </summary>
    Private Sub AddDataInDataSet_ForShow_SumByDescript(ByVal Conn As MySqlConnection, ByVal Dt As DataTable, ByRef GlShow As DataSet)
        Dim DR As DataRow
        Dim DRShow As DataRow
        For i1 As Integer = 0 To Dt.Rows.Count - 1
            DRShow = GlShow.Tables(0).NewRow
            DR = GlShow.Tables(1).NewRow
            ' The summed result's key column and the target header are both named MaterialName
            ' here. This is the only summed filler whose source and target names agree.
            DR("MaterialName") = ClsFunc.CheckNull1(Dt, i1, "MaterialName")
            DRShow("MaterialName") = ClsFunc.CheckNull1(Dt, i1, "MaterialName")
            DR("Qty") = ClsFunc.CheckNull1(Dt, i1, "Qty")
            DRShow("Qty") = ClsFunc.CheckNull1(Dt, i1, "Qty")
            DR("Discount") = ClsFunc.CheckNull1(Dt, i1, "Discount")
            DRShow("Discount") = ClsFunc.CheckNull1(Dt, i1, "Discount")
            DR("TotalCostExcludeVAT") = ClsFunc.CheckNull1(Dt, i1, "TotalPriceExcludeVAT")
            ' The source names say Price and the target names say Cost. TotalPriceExcludeVAT
            ' becomes TotalCostExcludeVAT in the print table and Total Cost (Exc.Vat) on screen.
            ' The same holds for the including-VAT total two lines below.
            DRShow("Total Cost (Exc.Vat)") = ClsFunc.CheckNull1(Dt, i1, "TotalPriceExcludeVAT")
            DR("VAT") = ClsFunc.CheckNull1(Dt, i1, "VAT")
            DRShow("VAT") = ClsFunc.CheckNull1(Dt, i1, "VAT")
            DR("TotalCostIncludeVAT") = ClsFunc.CheckNull1(Dt, i1, "TotalPriceIncludeVAT")
            DRShow("Total Cost (Inc.Vat)") = ClsFunc.CheckNull1(Dt, i1, "TotalPriceIncludeVAT")
            GlShow.Tables(0).Rows.Add(DRShow)
            GlShow.Tables(1).Rows.Add(DR)
        Next
    End Sub
    ''' <summary>
    ''' Prepare_ByDocNo sends summed rows of all three purchase types and of adjustments here, after
    ''' AddHeader_ByDocNo_Sum has built the matching six columns.
    ''' </summary>
    Private Sub AddDataInDataSet_ForShow_SumByDocument(ByVal Conn As MySqlConnection, ByVal Dt As DataTable, ByRef GlShow As DataSet)
        Dim DR As DataRow
        Dim DRShow As DataRow
        For i1 As Integer = 0 To Dt.Rows.Count - 1
            DRShow = GlShow.Tables(0).NewRow
            DR = GlShow.Tables(1).NewRow
            ' As in the other summed fillers, the group key comes from the source column
            ' MaterialName and is stored under the header name of this grouping, here
            ' DocumentNumber.
            DR("DocumentNumber") = ClsFunc.CheckNull1(Dt, i1, "MaterialName")
            DRShow("DocumentNumber") = ClsFunc.CheckNull1(Dt, i1, "MaterialName")
            DR("Qty") = ClsFunc.CheckNull1(Dt, i1, "Qty")
            DRShow("Qty") = ClsFunc.CheckNull1(Dt, i1, "Qty")
            DR("Discount") = ClsFunc.CheckNull1(Dt, i1, "Discount")
            DRShow("Discount") = ClsFunc.CheckNull1(Dt, i1, "Discount")
            DR("TotalCostExcludeVAT") = ClsFunc.CheckNull1(Dt, i1, "TotalPriceExcludeVAT")
            DRShow("Total Cost (Exc.Vat)") = ClsFunc.CheckNull1(Dt, i1, "TotalPriceExcludeVAT")
            DR("VAT") = ClsFunc.CheckNull1(Dt, i1, "VAT")
            DRShow("VAT") = ClsFunc.CheckNull1(Dt, i1, "VAT")
            DR("TotalCostIncludeVAT") = ClsFunc.CheckNull1(Dt, i1, "TotalPriceIncludeVAT")
            DRShow("Total Cost (Inc.Vat)") = ClsFunc.CheckNull1(Dt, i1, "TotalPriceIncludeVAT")
            GlShow.Tables(0).Rows.Add(DRShow)
            GlShow.Tables(1).Rows.Add(DR)
        Next
    End Sub
    ''' <summary>
    ''' Only Prepare_ByVendor calls this filler, for summed Perchase, ReceivFromPO and Receipt
    ''' reports. Transfers and adjustments never reach it.
    ''' </summary>
    Private Sub AddDataInDataSet_ForShow_SumByVender(ByVal Conn As MySqlConnection, ByVal Dt As DataTable, ByRef GlShow As DataSet)
        Dim DR As DataRow
        Dim DRShow As DataRow
        For i1 As Integer = 0 To Dt.Rows.Count - 1
            DRShow = GlShow.Tables(0).NewRow
            DR = GlShow.Tables(1).NewRow
            ' The vendor key of the summed result is read from the source column MaterialName and
            ' placed under VendorName, the first column built by AddHeader_ByVender_Sum.
            DR("VendorName") = ClsFunc.CheckNull1(Dt, i1, "MaterialName")
            DRShow("VendorName") = ClsFunc.CheckNull1(Dt, i1, "MaterialName")
            DR("Qty") = ClsFunc.CheckNull1(Dt, i1, "Qty")
            DRShow("Qty") = ClsFunc.CheckNull1(Dt, i1, "Qty")
            DR("Discount") = ClsFunc.CheckNull1(Dt, i1, "Discount")
            DRShow("Discount") = ClsFunc.CheckNull1(Dt, i1, "Discount")
            DR("TotalCostExcludeVAT") = ClsFunc.CheckNull1(Dt, i1, "TotalPriceExcludeVAT")
            DRShow("Total Cost (Exc.Vat)") = ClsFunc.CheckNull1(Dt, i1, "TotalPriceExcludeVAT")
            DR("VAT") = ClsFunc.CheckNull1(Dt, i1, "VAT")
            DRShow("VAT") = ClsFunc.CheckNull1(Dt, i1, "VAT")
            DR("TotalCostIncludeVAT") = ClsFunc.CheckNull1(Dt, i1, "TotalPriceIncludeVAT")
            DRShow("Total Cost (Inc.Vat)") = ClsFunc.CheckNull1(Dt, i1, "TotalPriceIncludeVAT")
            GlShow.Tables(0).Rows.Add(DRShow)
            GlShow.Tables(1).Rows.Add(DR)
        Next
    End Sub
    ''' <summary>
    ''' This filler is shared by the detailed Purchase, Receive-from-PO and Receipt reports in every
    ''' grouping. Its target names ("LastCost(Exc.Vat)", "Avg. Cost", "TotalCost(Exc.Vat)" with no
    ''' space, "Qty", "Discount") must match the receipt-type column set in each AddHeader_ method
    ''' it is paired with.
    ''' </summary>
    Private Sub AddDataInDataSet_ForShow_Data(ByVal Conn As MySqlConnection, ByVal Dt As DataTable, ByRef GlShow As DataSet)
        Dim DR As DataRow
        Dim DRShow As DataRow
        For i1 As Integer = 0 To Dt.Rows.Count - 1
            DRShow = GlShow.Tables(0).NewRow
            DR = GlShow.Tables(1).NewRow
            ' This filler writes 16 columns, the full receipt-type set. It fits the receipt-type
            ' layouts of AddHeader_ByDate, AddHeader_ByDescription and AddHeader_ByDocNo and the
            ' detailed AddHeader_ByVendor layout, each of which has those same 16 names.
            DR("DocumentDate") = ClsFunc.CheckNull1(Dt, i1, "DocumentDate")
            DRShow("DocumentDate") = ClsFunc.CheckNull1(Dt, i1, "DocumentDate")
            DR("DocumentNumber") = ClsFunc.CheckNull1(Dt, i1, "DocumentNumber")
            DRShow("DocumentNumber") = ClsFunc.CheckNull1(Dt, i1, "DocumentNumber")
            DR("InvoiceReference") = ClsFunc.CheckNull1(Dt, i1, "InvoiceReference")
            DRShow("InvoiceReference") = ClsFunc.CheckNull1(Dt, i1, "InvoiceReference")
            DR("MaterialCode") = ClsFunc.CheckNull1(Dt, i1, "MaterialCode")
            DRShow("MaterialCode") = ClsFunc.CheckNull1(Dt, i1, "MaterialCode")
            DR("MaterialName") = ClsFunc.CheckNull(Dt, i1, "MaterialName")
            DRShow("MaterialName") = ClsFunc.CheckNull1(Dt, i1, "MaterialName")
            DR("UnitName") = ClsFunc.CheckNull1(Dt, i1, "UnitName")
            DRShow("UnitName") = ClsFunc.CheckNull1(Dt, i1, "UnitName")
            ' LastPricePerUnit appears under three names: the source name, the print name
            ' LastCostExcludeVAT and the screen label LastCost(Exc.Vat). The last two are created
            ' together by one two-name AddTxtHeader call in each receipt-type layout.
            DR("LastCostExcludeVAT") = ClsFunc.CheckNull1(Dt, i1, "LastPricePerUnit")
            DRShow("LastCost(Exc.Vat)") = ClsFunc.CheckNull1(Dt, i1, "LastPricePerUnit")
            ' AveragePricePerUnit goes to AverageCost in print and to Avg. Cost on screen. The dot
            ' and the space in the label are part of the column name and must stay as they are.
            DR("AverageCost") = ClsFunc.CheckNull1(Dt, i1, "AveragePricePerUnit")
            DRShow("Avg. Cost") = ClsFunc.CheckNull1(Dt, i1, "AveragePricePerUnit")
            DR("PricePerUnit") = ClsFunc.CheckNull1(Dt, i1, "PricePerUnit")
            DRShow("PricePerUnit") = ClsFunc.CheckNull1(Dt, i1, "PricePerUnit")
            DR("Qty") = ClsFunc.CheckNull1(Dt, i1, "Qty")
            DRShow("Qty") = ClsFunc.CheckNull1(Dt, i1, "Qty")
            DR("Discount") = ClsFunc.CheckNull1(Dt, i1, "Discount")
            DRShow("Discount") = ClsFunc.CheckNull1(Dt, i1, "Discount")
            DR("TotalCostExcludeVAT") = ClsFunc.CheckNull1(Dt, i1, "TotalPriceExcludeVAT")
            ' The screen label has no spaces here, TotalCost(Exc.Vat), unlike the Total Cost
            ' (Exc.Vat) of the summed, transfer and adjustment layouts. The print name
            ' TotalCostExcludeVAT is the same in every layout.
            DRShow("TotalCost(Exc.Vat)") = ClsFunc.CheckNull1(Dt, i1, "TotalPriceExcludeVAT")
            DR("VAT") = ClsFunc.CheckNull1(Dt, i1, "VAT")
            DRShow("VAT") = ClsFunc.CheckNull1(Dt, i1, "VAT")
            DR("TotalCostIncludeVAT") = ClsFunc.CheckNull1(Dt, i1, "TotalPriceIncludeVAT")
            DRShow("TotalCost(Inc.Vat)") = ClsFunc.CheckNull1(Dt, i1, "TotalPriceIncludeVAT")
            DR("Remark") = ClsFunc.CheckNull1(Dt, i1, "Remark")
            DRShow("Remark") = ClsFunc.CheckNull1(Dt, i1, "Remark")
            ' VendorName is written last here. Because writes are by name, the same call fills it
            ' whether the header puts it at the end (by date, description, document) or at the
            ' front (by vendor).
            DR("VendorName") = ClsFunc.CheckNull1(Dt, i1, "VendorName")
            DRShow("VendorName") = ClsFunc.CheckNull1(Dt, i1, "VendorName")
            GlShow.Tables(0).Rows.Add(DRShow)
            GlShow.Tables(1).Rows.Add(DR)
        Next
    End Sub
    ''' <summary>
    ''' This filler serves the detailed adjustment report. It writes "DocumentTypeName" and the VAT
    ''' amount under "Vat.", not "VAT", matching the ReduceDecrease columns of each header builder.
    ''' </summary>
    Private Sub AddDataAdjust_Show(ByVal Conn As MySqlConnection, ByVal Dt As DataTable, ByRef GlShow As DataSet)
        Dim DR As DataRow
        Dim DRShow As DataRow
        For i1 As Integer = 0 To Dt.Rows.Count - 1
            DRShow = GlShow.Tables(0).NewRow
            DR = GlShow.Tables(1).NewRow
            ' This filler writes 13 columns, matching the ReduceDecrease case of AddHeader_ByDate,
            ' AddHeader_ByDescription and AddHeader_ByDocNo. Each of those also has 13 columns in
            ' its own order.
            DR("DocumentDate") = ClsFunc.CheckNull(Dt, i1, "DocumentDate")
            DRShow("DocumentDate") = ClsFunc.CheckNull(Dt, i1, "DocumentDate")
            ' DocumentTypeName appears in the adjustment layouts and in no transfer or
            ' receipt-type layout, so this filler cannot be paired with those headers.
            DR("DocumentTypeName") = ClsFunc.CheckNull(Dt, i1, "DocumentTypeName")
            DRShow("DocumentTypeName") = ClsFunc.CheckNull(Dt, i1, "DocumentTypeName")
            DR("DocumentNumber") = ClsFunc.CheckNull(Dt, i1, "DocumentNumber")
            DRShow("DocumentNumber") = ClsFunc.CheckNull(Dt, i1, "DocumentNumber")
            DR("MaterialCode") = ClsFunc.CheckNull1(Dt, i1, "MaterialCode")
            DRShow("MaterialCode") = ClsFunc.CheckNull1(Dt, i1, "MaterialCode")
            DR("MaterialName") = ClsFunc.CheckNull(Dt, i1, "MaterialName")
            DRShow("MaterialName") = ClsFunc.CheckNull(Dt, i1, "MaterialName")
            DR("UnitName") = ClsFunc.CheckNull(Dt, i1, "UnitName")
            DRShow("UnitName") = ClsFunc.CheckNull(Dt, i1, "UnitName")
            DR("Standard Cost") = ClsFunc.CheckNull1(Dt, i1, "PricePerUnit")
            DRShow("Standard Cost") = ClsFunc.CheckNull1(Dt, i1, "PricePerUnit")
            DR("Qty.") = ClsFunc.CheckNull1(Dt, i1, "Qty")
            DRShow("Qty.") = ClsFunc.CheckNull1(Dt, i1, "Qty")
            DR("DisCount") = ClsFunc.CheckNull1(Dt, i1, "DisCount")
            DRShow("DisCount") = ClsFunc.CheckNull1(Dt, i1, "DisCount")
            DR("TotalCostExcludeVAT") = ClsFunc.CheckNull1(Dt, i1, "TotalPriceExcludeVAT")
            DRShow("Total Cost (Exc.Vat)") = ClsFunc.CheckNull1(Dt, i1, "TotalPriceExcludeVAT")
            DR("Vat.") = ClsFunc.CheckNull1(Dt, i1, "VAT")
            DRShow("Vat.") = ClsFunc.CheckNull1(Dt, i1, "VAT")
            DR("TotalCostIncludeVAT") = ClsFunc.CheckNull1(Dt, i1, "TotalPriceIncludeVAT")
            DRShow("Total Cost (Inc.Vat)") = ClsFunc.CheckNull1(Dt, i1, "TotalPriceIncludeVAT")
            DR("Remark") = ClsFunc.CheckNull(Dt, i1, "Remark")
            DRShow("Remark") = ClsFunc.CheckNull(Dt, i1, "Remark")
            GlShow.Tables(0).Rows.Add(DRShow)
            GlShow.Tables(1).Rows.Add(DR)
        Next
    End Sub
#End Region

#Region "By Date Header"
    ''' <summary>
    ''' Prepare_ByDate builds this layout for summed purchase-type and adjustment reports. Its key
    ''' column is DocumentDate, and the six columns do not depend on Select_Type.
    ''' </summary>
    Private Sub AddHeader_ByDate_Sum(ByRef GlShow As DataSet, ByVal Select_Type As Report_Document)
        Dim DtShow As New DataTable
        Dim DtReport As New DataTable
        DtShow.TableName = "Show"
        DtReport.TableName = "Report"
        Try
            If GlShow.Tables(0) Is Nothing Then
                GlShow.Tables.Add(DtShow)
                GlShow.Tables.Add(DtReport)
            End If
        Catch ex As Exception
            GlShow.Tables.Add(DtShow)
            GlShow.Tables.Add(DtReport)
        End Try
        GlShow.Tables(0).Columns.Clear()
        GlShow.Tables(0).Rows.Clear()
        GlShow.Tables(1).Columns.Clear()
        GlShow.Tables(1).Rows.Clear()


        ' Whatever AddDataInDataSet_ForShow_SumByDate copies into the key column is stored as
        ' text, since this is a String column.
        AddTxtHeader(GlShow, "DocumentDate")
        AddTxtHeader(GlShow, "Qty")
        AddTxtHeader(GlShow, "Discount")
        AddTxtHeader(GlShow, "Total Cost (Exc.Vat)", "TotalCostExcludeVAT")
        AddTxtHeader(GlShow, "VAT")
        AddTxtHeader(GlShow, "Total Cost (Inc.Vat)", "TotalCostIncludeVAT")
    End Sub
    ''' <summary>
    ''' Select_Type chooses among three column sets: 16 columns for the purchase types, 14 for
    ''' TransferIn or 13 for TransferOut, and 13 for adjustments. Any other value leaves both tables
    ''' without columns, so any later filler write would throw.
    ''' </summary>
    Private Sub AddHeader_ByDate(ByRef GlShow As DataSet, ByVal Select_Type As Report_Document)
        Dim DtShow As New DataTable
        Dim DtReport As New DataTable
        DtShow.TableName = "Show"
        DtReport.TableName = "Report"
        Try
            If GlShow.Tables(0) Is Nothing Then
                GlShow.Tables.Add(DtShow)
                GlShow.Tables.Add(DtReport)
            End If
        Catch ex As Exception
            GlShow.Tables.Add(DtShow)
            GlShow.Tables.Add(DtReport)
        End Try
        GlShow.Tables(0).Columns.Clear()
        GlShow.Tables(0).Rows.Clear()
        GlShow.Tables(1).Columns.Clear()
        GlShow.Tables(1).Rows.Clear()
        Select Case Select_Type
            Case Report_Document.Receipt, Report_Document.ReceivFromPO, Report_Document.Perchase
                AddTxtHeader(GlShow, "DocumentDate")
                AddTxtHeader(GlShow, "DocumentNumber")
                AddTxtHeader(GlShow, "InvoiceReference")
                AddTxtHeader(GlShow, "MaterialCode")
                AddTxtHeader(GlShow, "MaterialName")
                AddTxtHeader(GlShow, "UnitName")
                AddTxtHeader(GlShow, "LastCost(Exc.Vat)", "LastCostExcludeVAT")
                AddTxtHeader(GlShow, "Avg. Cost", "AverageCost")
                AddTxtHeader(GlShow, "PricePerUnit")
                AddTxtHeader(GlShow, "Qty")
                AddTxtHeader(GlShow, "Discount")
                AddTxtHeader(GlShow, "TotalCost(Exc.Vat)", "TotalCostExcludeVAT")
                AddTxtHeader(GlShow, "VAT")
                AddTxtHeader(GlShow, "TotalCost(Inc.Vat)", "TotalCostIncludeVAT")
                AddTxtHeader(GlShow, "VendorName")
                AddTxtHeader(GlShow, "Remark")
            Case Report_Document.TransferIn, Report_Document.TransferOut
                ' Worked count for TransferIn: DocumentDate, DocumentNumber and
                ' ReferenceDocumentNumber, nine shared columns from MaterialCode to Total Cost
                ' (Inc.Vat), then From Location and Remark, for 14 columns. TransferOut skips
                ' ReferenceDocumentNumber and takes To Location, for 13.
                AddTxtHeader(GlShow, "DocumentDate")
                AddTxtHeader(GlShow, "DocumentNumber")
                ' Testing the same value twice keeps the optional columns in fixed slots:
                ' ReferenceDocumentNumber third, and the location column just before Remark.
                If Select_Type = Report_Document.TransferIn Then
                    AddTxtHeader(GlShow, "ReferenceDocumentNumber")
                End If
                AddTxtHeader(GlShow, "MaterialCode")
                AddTxtHeader(GlShow, "MaterialName")
                AddTxtHeader(GlShow, "UnitName")
                AddTxtHeader(GlShow, "Standard Cost")
                AddTxtHeader(GlShow, "Qty.")
                AddTxtHeader(GlShow, "DisCount")
                AddTxtHeader(GlShow, "Total Cost (Exc.Vat)", "TotalCostExcludeVAT")
                AddTxtHeader(GlShow, "VAT")
                AddTxtHeader(GlShow, "Total Cost (Inc.Vat)", "TotalCostIncludeVAT")
                If Select_Type = Report_Document.TransferIn Then
                    AddTxtHeader(GlShow, "From Location")
                Else
                    AddTxtHeader(GlShow, "To Location")
                End If
                AddTxtHeader(GlShow, "Remark")
                
            Case Report_Document.ReduceDecrease
                ' DocumentTypeName is second in this by-date adjustment layout, and the VAT amount
                ' column is named Vat. instead of VAT.
                AddTxtHeader(GlShow, "DocumentDate")
                AddTxtHeader(GlShow, "DocumentTypeName")
                AddTxtHeader(GlShow, "DocumentNumber")
                AddTxtHeader(GlShow, "MaterialCode")
                AddTxtHeader(GlShow, "MaterialName")
                AddTxtHeader(GlShow, "UnitName")
                AddTxtHeader(GlShow, "Standard Cost")
                AddTxtHeader(GlShow, "Qty.")
                AddTxtHeader(GlShow, "DisCount")
                AddTxtHeader(GlShow, "Total Cost (Exc.Vat)", "TotalCostExcludeVAT")
                AddTxtHeader(GlShow, "Vat.")
                AddTxtHeader(GlShow, "Total Cost (Inc.Vat)", "TotalCostIncludeVAT")
                AddTxtHeader(GlShow, "Remark")
        End Select
    End Sub
    ''' <summary>
    ''' Returns True once the layout is built and any rows are copied, including when the query
    ''' returns no rows. It returns False with StrErr set when a query fails or an exception is
    ''' caught. ReturnDataSet must hold either no tables or its Show and Report pair from an earlier
    ''' call.
    ''' </summary>
    Private Function Prepare_ByDate(ByVal Conn As MySqlConnection, ByVal Report_By As Report_By_Type, ByVal Report_Type As Report_Document, ByVal ViewReportStatus As String, ByVal Select_Sum As Boolean, ByVal BilleHeadTableName As String, ByVal LastCostHeadTableName As String _
         , ByVal GroupMatID As Integer, ByVal DeptMatID As Integer, ByVal MatID As Integer _
         , ByVal GroupVendorId As Integer, ByVal VendorShopID As Integer, ByVal VendorID As Integer, ByVal ProLevelID As Integer, ByVal ToProLevelId As String, ByVal StartDate As Date _
        , ByVal EndDate As Date, ByRef StrErr As String _
        , ByRef ReturnDataSet As DataSet) As Boolean
        ' The header layout is built before the Try. An exception while building it is not turned
        ' into StrErr here; it reaches the Try in Prepare_Report. Transfers always get the detailed
        ' layout, since their rows are always detail rows.
        If Select_Sum = True AndAlso Report_Type <> Report_Document.TransferIn AndAlso Report_Type <> Report_Document.TransferOut Then
            AddHeader_ByDate_Sum(ReturnDataSet, Report_Type)
        Else
            AddHeader_ByDate(ReturnDataSet, Report_Type)
        End If
        Try
            Select Case Report_Type
                ' Transfer reports always request detail rows (the summing argument is False) and
                ' always use the detailed header and transfer fillers, whatever Select_Sum holds.
                ' Transfers pass ToProLevelId in the position where the other report types pass 0.
                Case Report_Document.TransferIn, Report_Document.TransferOut
                    ' Dt is a fresh table on every call. It only receives the query output and is
                    ' dropped once its rows have been copied.
                    Dim Dt As New DataTable
                    Select Case Report_Type
                        Case Report_Document.TransferIn
                            Dim StrDocType As String = TransferIn_Document
                            ' When the query returns False, the method stops and leaves StrErr as
                            ' set by DisplayInventoryReport. The headers are already in place and
                            ' the tables have no rows.
                            If DisplayInventoryReport(Dbutil, Conn, pRoMiSeInventoryReportModule.ReportType.TransferIn, pRoMiSeInventoryReportModule.ReportGroupBy.ByDate, StrDocType, ViewReportStatus, False, True, GroupMatID, DeptMatID, MatID, GroupVendorId, VendorShopID, VendorID, ProLevelID, ToProLevelId, StartDate, EndDate, 1, StrErr, Dt) = False Then
                                Return False
                            End If
                            ' An empty result is not an error: the tables keep their headers with
                            ' no rows, and the method returns True.
                            If Dt.Rows.Count > 0 Then
                                Call AddDataTransferIn_Show(Conn, Dt, ReturnDataSet)
                            End If
                        Case Report_Document.TransferOut
                            Dim StrDocType As String = TransferOut_Document
                            ' TransferOut differs from TransferIn only in its report type, its
                            ' document code and its filler. The same ToProLevelId is passed in the
                            ' same position.
                            If DisplayInventoryReport(Dbutil, Conn, pRoMiSeInventoryReportModule.ReportType.TransferOut, pRoMiSeInventoryReportModule.ReportGroupBy.ByDate, StrDocType, ViewReportStatus, False, True, GroupMatID, DeptMatID, MatID, GroupVendorId, VendorShopID, VendorID, ProLevelID, ToProLevelId, StartDate, EndDate, 1, StrErr, Dt) = False Then
                                Return False
                            End If
                            If Dt.Rows.Count > 0 Then
                                Call AddDataTransferOut_Show(Conn, Dt, ReturnDataSet)
                            End If
                    End Select

                ' For purchase-type reports, Select_Sum decides both the summing argument passed
                ' to the query and which filler is used: summed rows go to the _Sum filler, detail
                ' rows to AddDataInDataSet_ForShow_Data.
                Case Report_Document.ReceivFromPO, Report_Document.Receipt, Report_Document.Perchase
                    Dim Dt As New DataTable
                    ' Example: Receipt with Select_Sum True passes ReportType.Receipt,
                    ' ReportGroupBy.ByDate, Receipt_Document ("39") and True as the summing
                    ' argument. It then fills the six summed columns built by AddHeader_ByDate_Sum
                    ' through AddDataInDataSet_ForShow_SumByDate.
                    If Select_Sum = True Then
                        Select Case Report_Type
                            Case Report_Document.Perchase
                                Dim StrDocType As String = Perchase_Document
                                If DisplayInventoryReport(Dbutil, Conn, pRoMiSeInventoryReportModule.ReportType.Purchase, pRoMiSeInventoryReportModule.ReportGroupBy.ByDate, StrDocType, ViewReportStatus, True, True, GroupMatID, DeptMatID, MatID, GroupVendorId, VendorShopID, VendorID, ProLevelID, 0, StartDate, EndDate, 1, StrErr, Dt) = False Then
                                    Return False
                                End If
                                If Dt.Rows.Count > 0 Then
                                    Call AddDataInDataSet_ForShow_SumByDate(Conn, Dt, ReturnDataSet)
                                End If
                            Case Report_Document.ReceivFromPO
                                Dim StrDocType As String = Receive_PO
                                If DisplayInventoryReport(Dbutil, Conn, pRoMiSeInventoryReportModule.ReportType.Receive, pRoMiSeInventoryReportModule.ReportGroupBy.ByDate, StrDocType, ViewReportStatus, True, True, GroupMatID, DeptMatID, MatID, GroupVendorId, VendorShopID, VendorID, ProLevelID, 0, StartDate, EndDate, 1, StrErr, Dt) = False Then
                                    Return False
                                End If
                                If Dt.Rows.Count > 0 Then
                                    Call AddDataInDataSet_ForShow_SumByDate(Conn, Dt, ReturnDataSet)
                                End If
                            Case Report_Document.Receipt
                                Dim StrDocType As String = Receipt_Document
                                If DisplayInventoryReport(Dbutil, Conn, pRoMiSeInventoryReportModule.ReportType.Receipt, pRoMiSeInventoryReportModule.ReportGroupBy.ByDate, StrDocType, ViewReportStatus, True, True, GroupMatID, DeptMatID, MatID, GroupVendorId, VendorShopID, VendorID, ProLevelID, 0, StartDate, EndDate, 1, StrErr, Dt) = False Then
                                    Return False
                                End If
                                If Dt.Rows.Count > 0 Then
                                    Call AddDataInDataSet_ForShow_SumByDate(Conn, Dt, ReturnDataSet)
                                End If
                        End Select

                    Else
                        ' Example: Perchase with Select_Sum False passes Perchase_Document ("1")
                        ' and False. The 16-column detail filler then writes into the 16-column
                        ' receipt-type layout built by AddHeader_ByDate.
                        Select Case Report_Type
                            Case Report_Document.Perchase
                                Dim StrDocType As String = Perchase_Document
                                If DisplayInventoryReport(Dbutil, Conn, pRoMiSeInventoryReportModule.ReportType.Purchase, pRoMiSeInventoryReportModule.ReportGroupBy.ByDate, StrDocType, ViewReportStatus, False, True, GroupMatID, DeptMatID, MatID, GroupVendorId, VendorShopID, VendorID, ProLevelID, 0, StartDate, EndDate, 1, StrErr, Dt) = False Then
                                    Return False
                                End If
                                If Dt.Rows.Count > 0 Then
                                    Call AddDataInDataSet_ForShow_Data(Conn, Dt, ReturnDataSet)
                                End If
                            Case Report_Document.ReceivFromPO
                                Dim StrDocType As String = Receive_PO
                                If DisplayInventoryReport(Dbutil, Conn, pRoMiSeInventoryReportModule.ReportType.Receive, pRoMiSeInventoryReportModule.ReportGroupBy.ByDate, StrDocType, ViewReportStatus, False, True, GroupMatID, DeptMatID, MatID, GroupVendorId, VendorShopID, VendorID, ProLevelID, 0, StartDate, EndDate, 1, StrErr, Dt) = False Then
                                    Return False
                                End If
                                If Dt.Rows.Count > 0 Then
                                    Call AddDataInDataSet_ForShow_Data(Conn, Dt, ReturnDataSet)
                                End If
                            Case Report_Document.Receipt
                                Dim StrDocType As String = Receipt_Document
                                If DisplayInventoryReport(Dbutil, Conn, pRoMiSeInventoryReportModule.ReportType.Receipt, pRoMiSeInventoryReportModule.ReportGroupBy.ByDate, StrDocType, ViewReportStatus, False, True, GroupMatID, DeptMatID, MatID, GroupVendorId, VendorShopID, VendorID, ProLevelID, 0, StartDate, EndDate, 1, StrErr, Dt) = False Then
                                    Return False
                                End If
                                If Dt.Rows.Count > 0 Then
                                    Call AddDataInDataSet_ForShow_Data(Conn, Dt, ReturnDataSet)
                                End If
                        End Select
                    End If
                ' The adjustment document type is looked up from the database on every call rather
                ' than taken from a constant. For adjustments, an empty ReturnDocumentNumber is
                ' passed in the position where transfers pass ToProLevelId.
                Case Report_Document.ReduceDecrease
                    Dim Dt As New DataTable
                    ' This lookup runs inside the Try, so a failure here is returned as StrErr
                    ' like a query failure.
                    Dim DocumentTypeAdd As String = ClsSql.SearchDocumentTypeIDAddReduce(Conn)
                    Dim ReturnDocumentNumber As String = ""
                    ' Summed adjustment rows share AddDataInDataSet_ForShow_SumByDate with the
                    ' purchase types, so they are read through the same source names: MaterialName
                    ' for the key, Qty, Discount and the three totals.
                    If Select_Sum = True Then
                        If DisplayInventoryReport(Dbutil, Conn, pRoMiSeInventoryReportModule.ReportType.AdjustMaterial, pRoMiSeInventoryReportModule.ReportGroupBy.ByDate, DocumentTypeAdd, ViewReportStatus, True, True, GroupMatID, DeptMatID, MatID, GroupVendorId, VendorShopID, VendorID, ProLevelID, ReturnDocumentNumber, StartDate, EndDate, 1, StrErr, Dt) = False Then
                            Return False
                        End If
                        If Dt.Rows.Count > 0 Then
                            Call AddDataInDataSet_ForShow_SumByDate(Conn, Dt, ReturnDataSet)
                        End If
                    Else
                        If DisplayInventoryReport(Dbutil, Conn, pRoMiSeInventoryReportModule.ReportType.AdjustMaterial, pRoMiSeInventoryReportModule.ReportGroupBy.ByDate, DocumentTypeAdd, ViewReportStatus, False, True, GroupMatID, DeptMatID, MatID, GroupVendorId, VendorShopID, VendorID, ProLevelID, ReturnDocumentNumber, StartDate, EndDate, 1, StrErr, Dt) = False Then
                            Return False
                        End If
                        If Dt.Rows.Count > 0 Then
                            Call AddDataAdjust_Show(Conn, Dt, ReturnDataSet)
                        End If
                    End If
            End Select
            ' Execution also reaches this line when Report_Type matches no Case. The caller then
            ' gets True, whichever layout was built, and no rows.
            Return True
        Catch ex As Exception
            ' Rows copied before the failing row stay in both tables, so a False result can come
            ' with a partly filled DataSet. A failed query, by contrast, returns before any row is
            ' copied.
            StrErr = ex.Message
            Return False
        End Try
    End Function
#End Region
#Region "By Description Excel"
    ''' <summary>
    ''' The column sets match the by-date layouts, with the material code and name moved to the
    ''' front. Fillers write by name, so the order here only changes how the columns are displayed.
    ''' </summary>
    Public Sub AddHeader_ByDescription(ByRef GlShow As DataSet, ByVal Select_Type As Report_Document)
        Dim DtShow As New DataTable
        Dim DtReport As New DataTable
        DtShow.TableName = "Show"
        DtReport.TableName = "Report"
        Try
            If GlShow.Tables(0) Is Nothing Then
                GlShow.Tables.Add(DtShow)
                GlShow.Tables.Add(DtReport)
            End If
        Catch ex As Exception
            GlShow.Tables.Add(DtShow)
            GlShow.Tables.Add(DtReport)
        End Try
        GlShow.Tables(0).Columns.Clear()
        GlShow.Tables(0).Rows.Clear()
        GlShow.Tables(1).Columns.Clear()
        GlShow.Tables(1).Rows.Clear()
        ' Only the listed report types get columns. Any other value leaves both tables empty of
        ' columns.
        Select Case Select_Type
            Case Report_Document.TransferIn, Report_Document.TransferOut
                ' In the transfer layout by description, MaterialCode and MaterialName lead,
                ' followed by DocumentDate and DocumentNumber. The optional
                ' ReferenceDocumentNumber and location columns depend on the same TransferIn test
                ' as in the by-date layout, giving 14 or 13 columns.
                AddTxtHeader(GlShow, "MaterialCode")
                AddTxtHeader(GlShow, "MaterialName")
                AddTxtHeader(GlShow, "DocumentDate")
                AddTxtHeader(GlShow, "DocumentNumber")
                If Select_Type = Report_Document.TransferIn Then
                    AddTxtHeader(GlShow, "ReferenceDocumentNumber")
                End If
                AddTxtHeader(GlShow, "UnitName")
                AddTxtHeader(GlShow, "Standard Cost")
                AddTxtHeader(GlShow, "Qty.")
                AddTxtHeader(GlShow, "DisCount")
                AddTxtHeader(GlShow, "Total Cost (Exc.Vat)", "TotalCostExcludeVAT")
                AddTxtHeader(GlShow, "VAT")
                AddTxtHeader(GlShow, "Total Cost (Inc.Vat)", "TotalCostIncludeVAT")
                If Select_Type = Report_Document.TransferIn Then
                    AddTxtHeader(GlShow, "From Location")
                Else
                    AddTxtHeader(GlShow, "To Location")
                End If
                AddTxtHeader(GlShow, "Remark")
            ' The receipt types here put DocumentNumber and InvoiceReference before DocumentDate,
            ' the reverse of the by-date order. There are still 16 columns, all written by
            ' AddDataInDataSet_ForShow_Data.
            Case Report_Document.ReceivFromPO, Report_Document.Perchase, Report_Document.Receipt
                AddTxtHeader(GlShow, "MaterialCode")
                AddTxtHeader(GlShow, "MaterialName")
                AddTxtHeader(GlShow, "DocumentNumber")
                AddTxtHeader(GlShow, "InvoiceReference")
                AddTxtHeader(GlShow, "DocumentDate")
                AddTxtHeader(GlShow, "UnitName")
                AddTxtHeader(GlShow, "LastCost(Exc.Vat)", "LastCostExcludeVAT")
                AddTxtHeader(GlShow, "Avg. Cost", "AverageCost")
                AddTxtHeader(GlShow, "PricePerUnit")
                AddTxtHeader(GlShow, "Qty")
                AddTxtHeader(GlShow, "Discount")
                AddTxtHeader(GlShow, "TotalCost(Exc.Vat)", "TotalCostExcludeVAT")
                AddTxtHeader(GlShow, "VAT")
                AddTxtHeader(GlShow, "TotalCost(Inc.Vat)", "TotalCostIncludeVAT")
                AddTxtHeader(GlShow, "VendorName")
                AddTxtHeader(GlShow, "Remark")
            ' DocumentDate comes before DocumentTypeName in this layout. The 13 columns are filled
            ' by AddDataAdjust_Show.
            Case Report_Document.ReduceDecrease
                AddTxtHeader(GlShow, "MaterialCode")
                AddTxtHeader(GlShow, "MaterialName")
                AddTxtHeader(GlShow, "DocumentDate")
                AddTxtHeader(GlShow, "DocumentTypeName")
                AddTxtHeader(GlShow, "DocumentNumber")
                AddTxtHeader(GlShow, "UnitName")
                AddTxtHeader(GlShow, "Standard Cost")
                AddTxtHeader(GlShow, "Qty.")
                AddTxtHeader(GlShow, "DisCount")
                AddTxtHeader(GlShow, "Total Cost (Exc.Vat)", "TotalCostExcludeVAT")
                AddTxtHeader(GlShow, "Vat.")
                AddTxtHeader(GlShow, "Total Cost (Inc.Vat)", "TotalCostIncludeVAT")
                AddTxtHeader(GlShow, "Remark")
        End Select
    End Sub
    ''' <summary>
    ''' This resets the given table to a two-column Description/Total layout. When CheckDeci is
    ''' True, Total is Decimal, so its values are stored and compared as numbers; otherwise they are
    ''' stored as text.
    ''' </summary>
    Public Sub AddHeaderSum_ByDescription(ByRef dt As DataTable, ByVal CheckDeci As Boolean)
        ' Columns are cleared first, so any earlier layout of dt is lost. The table object passed
        ' in is changed in place.
        dt.Columns.Clear()
        dt.Rows.Clear()
        ' Description is always a String column. Only the Total column depends on CheckDeci.
        dt.Columns.Add("Description", GetType(String))
        If CheckDeci = True Then
            dt.Columns.Add("Total", GetType(Decimal))
        Else
            dt.Columns.Add("Total", GetType(String))
        End If
    End Sub
    ''' <summary>
    ''' This method works like Prepare_ByDate: headers first, then one query grouped ByDescription,
    ''' then one filler. It returns True on success or an empty result, and False with StrErr on
    ''' failure.
    ''' </summary>
    Private Function Prepare_ByDescription(ByVal Conn As MySqlConnection, ByVal Report_By As Report_By_Type, ByVal Report_Type As Report_Document, ByVal ViewReportStatus As String, ByVal Select_Sum As Boolean, ByVal BilleHeadTableName As String, ByVal LastCostHeadTableName As String _
         , ByVal GroupMatID As Integer, ByVal DeptMatID As Integer, ByVal MatID As Integer _
        , ByVal GroupVendorId As Integer, ByVal VendorShopID As Integer, ByVal VendorID As Integer, ByVal ProLevelID As Integer, ByVal ToProLevelId As String, ByVal StartDate As Date _
        , ByVal EndDate As Date, ByRef StrErr As String _
        , ByRef ReturnDataSet As DataSet) As Boolean
        ' Summed and detailed reports build different column sets. The choice here must agree with
        ' the filler chosen below: transfers always fill detail rows, whatever Select_Sum holds.
        If Select_Sum = True AndAlso Report_Type <> Report_Document.TransferIn AndAlso Report_Type <> Report_Document.TransferOut Then
            AddHeader_ByDiscription_Sum(ReturnDataSet, Report_Type)
        Else
            AddHeader_ByDescription(ReturnDataSet, Report_Type)
        End If
        Try
            Select Case Report_Type
                ' As in the by-date report, transfers always fetch detail rows, here grouped by
                ' description, and ignore Select_Sum for the header, the query and the filler.
                Case Report_Document.TransferIn, Report_Document.TransferOut
                    Dim Dt As New DataTable
                    Select Case Report_Type
                        Case Report_Document.TransferIn
                            Dim StrDocType As String = TransferIn_Document
                            ' Only the group-by argument, ReportGroupBy.ByDescription, differs
                            ' from the by-date TransferIn call. All other arguments, ToProLevelId
                            ' included, are passed the same way.
                            If DisplayInventoryReport(Dbutil, Conn, pRoMiSeInventoryReportModule.ReportType.TransferIn, pRoMiSeInventoryReportModule.ReportGroupBy.ByDescription, StrDocType, ViewReportStatus, False, True, GroupMatID, DeptMatID, MatID, GroupVendorId, VendorShopID, VendorID, ProLevelID, ToProLevelId, StartDate, EndDate, 1, StrErr, Dt) = False Then
                                Return False
                            End If
                            If Dt.Rows.Count > 0 Then
                                Call AddDataTransferIn_Show(Conn, Dt, ReturnDataSet)
                            End If
                        Case Report_Document.TransferOut
                            Dim StrDocType As String = TransferOut_Document
                            If DisplayInventoryReport(Dbutil, Conn, pRoMiSeInventoryReportModule.ReportType.TransferOut, pRoMiSeInventoryReportModule.ReportGroupBy.ByDescription, StrDocType, ViewReportStatus, False, True, GroupMatID, DeptMatID, MatID, GroupVendorId, VendorShopID, VendorID, ProLevelID, ToProLevelId, StartDate, EndDate, 1, StrErr, Dt) = False Then
                                Return False
                            End If
                            If Dt.Rows.Count > 0 Then
                                Call AddDataTransferOut_Show(Conn, Dt, ReturnDataSet)
                            End If
                    End Select

                Case Report_Document.ReceivFromPO, Report_Document.Receipt, Report_Document.Perchase
                    Dim Dt As New DataTable
                    ' Example: ReceivFromPO with Select_Sum True passes Receive_PO ("2") and True.
                    ' AddDataInDataSet_ForShow_SumByDescript then copies the key from the source
                    ' MaterialName into the target MaterialName.
                    If Select_Sum = True Then
                        Select Case Report_Type
                            Case Report_Document.Perchase
                                Dim StrDocType As String = Perchase_Document
                                If DisplayInventoryReport(Dbutil, Conn, pRoMiSeInventoryReportModule.ReportType.Purchase, pRoMiSeInventoryReportModule.ReportGroupBy.ByDescription, StrDocType, ViewReportStatus, True, True, GroupMatID, DeptMatID, MatID, GroupVendorId, VendorShopID, VendorID, ProLevelID, 0, StartDate, EndDate, 1, StrErr, Dt) = False Then
                                    Return False
                                End If
                                If Dt.Rows.Count > 0 Then
                                    Call AddDataInDataSet_ForShow_SumByDescript(Conn, Dt, ReturnDataSet)
                                End If
                            Case Report_Document.ReceivFromPO
                                Dim StrDocType As String = Receive_PO
                                If DisplayInventoryReport(Dbutil, Conn, pRoMiSeInventoryReportModule.ReportType.Receive, pRoMiSeInventoryReportModule.ReportGroupBy.ByDescription, StrDocType, ViewReportStatus, True, True, GroupMatID, DeptMatID, MatID, GroupVendorId, VendorShopID, VendorID, ProLevelID, 0, StartDate, EndDate, 1, StrErr, Dt) = False Then
                                    Return False
                                End If
                                If Dt.Rows.Count > 0 Then
                                    Call AddDataInDataSet_ForShow_SumByDescript(Conn, Dt, ReturnDataSet)
                                End If
                            Case Report_Document.Receipt
                                Dim StrDocType As String = Receipt_Document
                                If DisplayInventoryReport(Dbutil, Conn, pRoMiSeInventoryReportModule.ReportType.Receipt, pRoMiSeInventoryReportModule.ReportGroupBy.ByDescription, StrDocType, ViewReportStatus, True, True, GroupMatID, DeptMatID, MatID, GroupVendorId, VendorShopID, VendorID, ProLevelID, 0, StartDate, EndDate, 1, StrErr, Dt) = False Then
                                    Return False
                                End If
                                If Dt.Rows.Count > 0 Then
                                    Call AddDataInDataSet_ForShow_SumByDescript(Conn, Dt, ReturnDataSet)
                                End If
                        End Select

                    Else
                        ' The detailed purchase-type branch pairs AddHeader_ByDescription with
                        ' AddDataInDataSet_ForShow_Data. Both use the 16 receipt-type names, so
                        ' only the column order differs from the by-date report.
                        Select Case Report_Type
                            Case Report_Document.Perchase
                                Dim StrDocType As String = Perchase_Document
                                If DisplayInventoryReport(Dbutil, Conn, pRoMiSeInventoryReportModule.ReportType.Purchase, pRoMiSeInventoryReportModule.ReportGroupBy.ByDescription, StrDocType, ViewReportStatus, False, True, GroupMatID, DeptMatID, MatID, GroupVendorId, VendorShopID, VendorID, ProLevelID, 0, StartDate, EndDate, 1, StrErr, Dt) = False Then
                                    Return False
                                End If
                                If Dt.Rows.Count > 0 Then
                                    Call AddDataInDataSet_ForShow_Data(Conn, Dt, ReturnDataSet)
                                End If
                            Case Report_Document.ReceivFromPO
                                Dim StrDocType As String = Receive_PO
                                If DisplayInventoryReport(Dbutil, Conn, pRoMiSeInventoryReportModule.ReportType.Receive, pRoMiSeInventoryReportModule.ReportGroupBy.ByDescription, StrDocType, ViewReportStatus, False, True, GroupMatID, DeptMatID, MatID, GroupVendorId, VendorShopID, VendorID, ProLevelID, 0, StartDate, EndDate, 1, StrErr, Dt) = False Then
                                    Return False
                                End If
                                If Dt.Rows.Count > 0 Then
                                    Call AddDataInDataSet_ForShow_Data(Conn, Dt, ReturnDataSet)
                                End If
                            Case Report_Document.Receipt
                                Dim StrDocType As String = Receipt_Document
                                If DisplayInventoryReport(Dbutil, Conn, pRoMiSeInventoryReportModule.ReportType.Receipt, pRoMiSeInventoryReportModule.ReportGroupBy.ByDescription, StrDocType, ViewReportStatus, False, True, GroupMatID, DeptMatID, MatID, GroupVendorId, VendorShopID, VendorID, ProLevelID, 0, StartDate, EndDate, 1, StrErr, Dt) = False Then
                                    Return False
                                End If
                                If Dt.Rows.Count > 0 Then
                                    Call AddDataInDataSet_ForShow_Data(Conn, Dt, ReturnDataSet)
                                End If
                        End Select
                    End If
                ' Adjustments follow the same rule as the purchase types: summed rows go to the
                ' by-description _Sum filler, detail rows to AddDataAdjust_Show.
                Case Report_Document.ReduceDecrease
                    Dim Dt As New DataTable
                    ' The lookup runs before Select_Sum is tested, so the summed and detailed
                    ' adjustment queries use the same document type.
                    Dim DocumentTypeAdd As String = ClsSql.SearchDocumentTypeIDAddReduce(Conn)
                    Dim ReturnDocumentNumber As String = ""
                    If Select_Sum = True Then
                        If DisplayInventoryReport(Dbutil, Conn, pRoMiSeInventoryReportModule.ReportType.AdjustMaterial, pRoMiSeInventoryReportModule.ReportGroupBy.ByDescription, DocumentTypeAdd, ViewReportStatus, True, True, GroupMatID, DeptMatID, MatID, GroupVendorId, VendorShopID, VendorID, ProLevelID, ReturnDocumentNumber, StartDate, EndDate, 1, StrErr, Dt) = False Then
                            Return False
                        End If
                        If Dt.Rows.Count > 0 Then
                            ' Summed adjustments use the same by-description filler as the
                            ' purchase types, so their key also comes from the source MaterialName
                            ' column.
                            Call AddDataInDataSet_ForShow_SumByDescript(Conn, Dt, ReturnDataSet)
                        End If
                    Else
                        If DisplayInventoryReport(Dbutil, Conn, pRoMiSeInventoryReportModule.ReportType.AdjustMaterial, pRoMiSeInventoryReportModule.ReportGroupBy.ByDescription, DocumentTypeAdd, ViewReportStatus, False, True, GroupMatID, DeptMatID, MatID, GroupVendorId, VendorShopID, VendorID, ProLevelID, ReturnDocumentNumber, StartDate, EndDate, 1, StrErr, Dt) = False Then
                            Return False
                        End If
                        If Dt.Rows.Count > 0 Then
                            Call AddDataAdjust_Show(Conn, Dt, ReturnDataSet)
                        End If
                    End If
            End Select
            ' As in the by-date report, this line is also reached for a Report_Type that matches
            ' no Case. The result is then True, with the built header and no rows.
            Return True
        Catch ex As Exception
            StrErr = ex.Message
            Return False
        End Try
    End Function
#End Region

#Region "By Document Number Excel"
    ''' <summary>
    ''' This uses the same column sets as the other detailed layouts, with DocumentNumber first. For
    ''' TransferIn, ReferenceDocumentNumber follows it directly.
    ''' </summary>
    Public Sub AddHeader_ByDocNo(ByRef GlShow As DataSet, ByVal Select_Type As Report_Document)
        Dim DtShow As New DataTable
        Dim DtReport As New DataTable
        DtShow.TableName = "Show"
        DtReport.TableName = "Report"
        Try
            If GlShow.Tables(0) Is Nothing Then
                GlShow.Tables.Add(DtShow)
                GlShow.Tables.Add(DtReport)
            End If
        Catch ex As Exception
            GlShow.Tables.Add(DtShow)
            GlShow.Tables.Add(DtReport)
        End Try
        GlShow.Tables(0).Columns.Clear()
        GlShow.Tables(0).Rows.Clear()
        GlShow.Tables(1).Columns.Clear()
        GlShow.Tables(1).Rows.Clear()
        Select Case Select_Type
            Case Report_Document.TransferIn, Report_Document.TransferOut
                AddTxtHeader(GlShow, "DocumentNumber")
                If Select_Type = Report_Document.TransferIn Then
                    AddTxtHeader(GlShow, "ReferenceDocumentNumber")
                End If
                AddTxtHeader(GlShow, "DocumentDate")
                AddTxtHeader(GlShow, "MaterialCode")
                AddTxtHeader(GlShow, "MaterialName")
                AddTxtHeader(GlShow, "UnitName")
                AddTxtHeader(GlShow, "Standard Cost")
                AddTxtHeader(GlShow, "Qty.")
                AddTxtHeader(GlShow, "DisCount")
                AddTxtHeader(GlShow, "Total Cost (Exc.Vat)", "TotalCostExcludeVAT")
                AddTxtHeader(GlShow, "VAT")
                AddTxtHeader(GlShow, "Total Cost (Inc.Vat)", "TotalCostIncludeVAT")
                If Select_Type = Report_Document.TransferIn Then
                    AddTxtHeader(GlShow, "From Location")
                Else
                    AddTxtHeader(GlShow, "To Location")
                End If
                AddTxtHeader(GlShow, "Remark")
            ' In the receipt-type layout by document, DocumentDate comes second and
            ' InvoiceReference third. The same 16 names as the other receipt-type layouts are
            ' used.
            Case Report_Document.ReceivFromPO, Report_Document.Perchase, Report_Document.Receipt
                AddTxtHeader(GlShow, "DocumentNumber")
                AddTxtHeader(GlShow, "DocumentDate")
                AddTxtHeader(GlShow, "InvoiceReference")
                AddTxtHeader(GlShow, "MaterialCode")
                AddTxtHeader(GlShow, "MaterialName")
                AddTxtHeader(GlShow, "UnitName")
                AddTxtHeader(GlShow, "LastCost(Exc.Vat)", "LastCostExcludeVAT")
                AddTxtHeader(GlShow, "Avg. Cost", "AverageCost")
                AddTxtHeader(GlShow, "PricePerUnit")
                AddTxtHeader(GlShow, "Qty")
                AddTxtHeader(GlShow, "Discount")
                AddTxtHeader(GlShow, "TotalCost(Exc.Vat)", "TotalCostExcludeVAT")
                AddTxtHeader(GlShow, "VAT")
                AddTxtHeader(GlShow, "TotalCost(Inc.Vat)", "TotalCostIncludeVAT")
                AddTxtHeader(GlShow, "VendorName")
                AddTxtHeader(GlShow, "Remark")
            ' In the adjustment layout by document, DocumentNumber, DocumentDate and
            ' DocumentTypeName come first, then the ten shared columns ending with Remark, 13 in
            ' all.
            Case Report_Document.ReduceDecrease
                AddTxtHeader(GlShow, "DocumentNumber")
                AddTxtHeader(GlShow, "DocumentDate")
                AddTxtHeader(GlShow, "DocumentTypeName")
                AddTxtHeader(GlShow, "MaterialCode")
                AddTxtHeader(GlShow, "MaterialName")
                AddTxtHeader(GlShow, "UnitName")
                AddTxtHeader(GlShow, "Standard Cost")
                AddTxtHeader(GlShow, "Qty.")
                AddTxtHeader(GlShow, "DisCount")
                AddTxtHeader(GlShow, "Total Cost (Exc.Vat)", "TotalCostExcludeVAT")
                AddTxtHeader(GlShow, "Vat.")
                AddTxtHeader(GlShow, "Total Cost (Inc.Vat)", "TotalCostIncludeVAT")
                AddTxtHeader(GlShow, "Remark")
        End Select
    End Sub
    ''' <summary>
    ''' This resets the given table to DocumentNumber plus a Total column. Total is Decimal or
    ''' String according to CheckDeci.
    ''' </summary>
    Public Sub AddHeaderSum_ByDocNO(ByRef dt As DataTable, ByVal CheckDeci As Boolean)
        ' This is the same reset as AddHeaderSum_ByDescription, but the String key column is named
        ' DocumentNumber.
        dt.Columns.Clear()
        dt.Rows.Clear()
        dt.Columns.Add("DocumentNumber", GetType(String))
        If CheckDeci = True Then
            dt.Columns.Add("Total", GetType(Decimal))
        Else
            dt.Columns.Add("Total", GetType(String))
        End If
    End Sub
    ''' <summary>
    ''' This method works like the other Prepare_ methods, with the query grouped ByDocument. Summed
    ''' purchase-type and adjustment rows go to AddDataInDataSet_ForShow_SumByDocument.
    ''' </summary>
    Private Function Prepare_ByDocNo(ByVal Conn As MySqlConnection, ByVal Report_By As Report_By_Type, ByVal Report_Type As Report_Document, ByVal ViewReportStatus As String, ByVal Select_Sum As Boolean, ByVal BilleHeadTableName As String, ByVal LastCostHeadTableName As String _
        , ByVal GroupMatID As Integer, ByVal DeptMatID As Integer, ByVal MatID As Integer _
        , ByVal GroupVendorId As Integer, ByVal VendorShopID As Integer, ByVal VendorID As Integer, ByVal ProLevelID As Integer, ByVal ToProLevelId As String, ByVal StartDate As Date _
        , ByVal EndDate As Date, ByRef StrErr As String _
        , ByRef ReturnDataSet As DataSet) As Boolean
        ' The summed by-document layout has DocumentNumber as its key column, matching what
        ' AddDataInDataSet_ForShow_SumByDocument writes. Transfers always get the detailed layout.
        If Select_Sum = True AndAlso Report_Type <> Report_Document.TransferIn AndAlso Report_Type <> Report_Document.TransferOut Then
            AddHeader_ByDocNo_Sum(ReturnDataSet, Report_Type)
        Else
            AddHeader_ByDocNo(ReturnDataSet, Report_Type)
        End If
        Try
            Select Case Report_Type
                ' Transfers by document always fetch detail rows and use the detailed header and
                ' transfer fillers, whatever Select_Sum holds.
                Case Report_Document.TransferIn, Report_Document.TransferOut
                    Dim Dt As New DataTable
                    Select Case Report_Type
                        Case Report_Document.TransferIn
                            Dim StrDocType As String = TransferIn_Document
                            ' The TransferIn call differs from the by-date one only in the
                            ' ReportGroupBy.ByDocument argument. The detail rows then go to the
                            ' TransferIn by-document layout of 14 columns.
                            If DisplayInventoryReport(Dbutil, Conn, pRoMiSeInventoryReportModule.ReportType.TransferIn, pRoMiSeInventoryReportModule.ReportGroupBy.ByDocument, StrDocType, ViewReportStatus, False, True, GroupMatID, DeptMatID, MatID, GroupVendorId, VendorShopID, VendorID, ProLevelID, ToProLevelId, StartDate, EndDate, 1, StrErr, Dt) = False Then
                                Return False
                            End If
                            If Dt.Rows.Count > 0 Then
                                Call AddDataTransferIn_Show(Conn, Dt, ReturnDataSet)
                            End If
                        Case Report_Document.TransferOut
                            Dim StrDocType As String = TransferOut_Document
                            If DisplayInventoryReport(Dbutil, Conn, pRoMiSeInventoryReportModule.ReportType.TransferOut, pRoMiSeInventoryReportModule.ReportGroupBy.ByDocument, StrDocType, ViewReportStatus, False, True, GroupMatID, DeptMatID, MatID, GroupVendorId, VendorShopID, VendorID, ProLevelID, ToProLevelId, StartDate, EndDate, 1, StrErr, Dt) = False Then
                                Return False
                            End If
                            If Dt.Rows.Count > 0 Then
                                Call AddDataTransferOut_Show(Conn, Dt, ReturnDataSet)
                            End If
                    End Select

                Case Report_Document.ReceivFromPO, Report_Document.Receipt, Report_Document.Perchase
                    Dim Dt As New DataTable
                    ' Example: Perchase with Select_Sum True passes Perchase_Document ("1"),
                    ' ReportGroupBy.ByDocument and True. The summed rows then land under
                    ' DocumentNumber in the six-column layout from AddHeader_ByDocNo_Sum.
                    If Select_Sum = True Then
                        Select Case Report_Type
                            Case Report_Document.Perchase
                                Dim StrDocType As String = Perchase_Document
                                If DisplayInventoryReport(Dbutil, Conn, pRoMiSeInventoryReportModule.ReportType.Purchase, pRoMiSeInventoryReportModule.ReportGroupBy.ByDocument, StrDocType, ViewReportStatus, True, True, GroupMatID, DeptMatID, MatID, GroupVendorId, VendorShopID, VendorID, ProLevelID, 0, StartDate, EndDate, 1, StrErr, Dt) = False Then
                                    Return False
                                End If
                                If Dt.Rows.Count > 0 Then
                                    Call AddDataInDataSet_ForShow_SumByDocument(Conn, Dt, ReturnDataSet)
                                End If
                            Case Report_Document.ReceivFromPO
                                Dim StrDocType As String = Receive_PO
                                If DisplayInventoryReport(Dbutil, Conn, pRoMiSeInventoryReportModule.ReportType.Receive, pRoMiSeInventoryReportModule.ReportGroupBy.ByDocument, StrDocType, ViewReportStatus, True, True, GroupMatID, DeptMatID, MatID, GroupVendorId, VendorShopID, VendorID, ProLevelID, 0, StartDate, EndDate, 1, StrErr, Dt) = False Then
                                    Return False
                                End If
                                If Dt.Rows.Count > 0 Then
                                    Call AddDataInDataSet_ForShow_SumByDocument(Conn, Dt, ReturnDataSet)
                                End If
                            Case Report_Document.Receipt
                                Dim StrDocType As String = Receipt_Document
                                If DisplayInventoryReport(Dbutil, Conn, pRoMiSeInventoryReportModule.ReportType.Receipt, pRoMiSeInventoryReportModule.ReportGroupBy.ByDocument, StrDocType, ViewReportStatus, True, True, GroupMatID, DeptMatID, MatID, GroupVendorId, VendorShopID, VendorID, ProLevelID, 0, StartDate, EndDate, 1, StrErr, Dt) = False Then
                                    Return False
                                End If
                                If Dt.Rows.Count > 0 Then
                                    Call AddDataInDataSet_ForShow_SumByDocument(Conn, Dt, ReturnDataSet)
                                End If
                        End Select

                    Else
                        ' The detailed branch always uses AddDataInDataSet_ForShow_Data, paired
                        ' with the 16-column receipt-type case of AddHeader_ByDocNo.
                        Select Case Report_Type
                            Case Report_Document.Perchase
                                Dim StrDocType As String = Perchase_Document
                                If DisplayInventoryReport(Dbutil, Conn, pRoMiSeInventoryReportModule.ReportType.Purchase, pRoMiSeInventoryReportModule.ReportGroupBy.ByDocument, StrDocType, ViewReportStatus, False, True, GroupMatID, DeptMatID, MatID, GroupVendorId, VendorShopID, VendorID, ProLevelID, 0, StartDate, EndDate, 1, StrErr, Dt) = False Then
                                    Return False
                                End If
                                If Dt.Rows.Count > 0 Then
                                    Call AddDataInDataSet_ForShow_Data(Conn, Dt, ReturnDataSet)
                                End If
                            Case Report_Document.ReceivFromPO
                                Dim StrDocType As String = Receive_PO
                                If DisplayInventoryReport(Dbutil, Conn, pRoMiSeInventoryReportModule.ReportType.Receive, pRoMiSeInventoryReportModule.ReportGroupBy.ByDocument, StrDocType, ViewReportStatus, False, True, GroupMatID, DeptMatID, MatID, GroupVendorId, VendorShopID, VendorID, ProLevelID, 0, StartDate, EndDate, 1, StrErr, Dt) = False Then
                                    Return False
                                End If
                                If Dt.Rows.Count > 0 Then
                                    Call AddDataInDataSet_ForShow_Data(Conn, Dt, ReturnDataSet)
                                End If
                            Case Report_Document.Receipt
                                Dim StrDocType As String = Receipt_Document
                                If DisplayInventoryReport(Dbutil, Conn, pRoMiSeInventoryReportModule.ReportType.Receipt, pRoMiSeInventoryReportModule.ReportGroupBy.ByDocument, StrDocType, ViewReportStatus, False, True, GroupMatID, DeptMatID, MatID, GroupVendorId, VendorShopID, VendorID, ProLevelID, 0, StartDate, EndDate, 1, StrErr, Dt) = False Then
                                    Return False
                                End If
                                If Dt.Rows.Count > 0 Then
                                    Call AddDataInDataSet_ForShow_Data(Conn, Dt, ReturnDataSet)
                                End If
                        End Select
                    End If
                ' The adjustment document type is looked up from the database each time. The
                ' summed and detailed paths differ only in the summing argument and the filler.
                Case Report_Document.ReduceDecrease
                    Dim Dt As New DataTable
                    ' The adjustment document type is fetched again here, independently of the
                    ' other groupings. A lookup failure is caught below and returned through
                    ' StrErr.
                    Dim DocumentTypeAdd As String = ClsSql.SearchDocumentTypeIDAddReduce(Conn)
                    Dim ReturnDocumentNumber As String = ""
                    If Select_Sum = True Then
                        If DisplayInventoryReport(Dbutil, Conn, pRoMiSeInventoryReportModule.ReportType.AdjustMaterial, pRoMiSeInventoryReportModule.ReportGroupBy.ByDocument, DocumentTypeAdd, ViewReportStatus, True, True, GroupMatID, DeptMatID, MatID, GroupVendorId, VendorShopID, VendorID, ProLevelID, ReturnDocumentNumber, StartDate, EndDate, 1, StrErr, Dt) = False Then
                            Return False
                        End If
                        If Dt.Rows.Count > 0 Then
                            Call AddDataInDataSet_ForShow_SumByDocument(Conn, Dt, ReturnDataSet)
                        End If
                    Else
                        If DisplayInventoryReport(Dbutil, Conn, pRoMiSeInventoryReportModule.ReportType.AdjustMaterial, pRoMiSeInventoryReportModule.ReportGroupBy.ByDocument, DocumentTypeAdd, ViewReportStatus, False, True, GroupMatID, DeptMatID, MatID, GroupVendorId, VendorShopID, VendorID, ProLevelID, ReturnDocumentNumber, StartDate, EndDate, 1, StrErr, Dt) = False Then
                            Return False
                        End If
                        If Dt.Rows.Count > 0 Then
                            Call AddDataAdjust_Show(Conn, Dt, ReturnDataSet)
                        End If
                    End If
            End Select
            ' This line is reached when the chosen branch finished without a failed query, even if
            ' no rows were copied.
            Return True
        Catch ex As Exception
            StrErr = ex.Message
            Return False
        End Try
    End Function
#End Region

#Region "Group By Location"
    ''' <summary>
    ''' This location layout exists only for transfers. Any report type other than TransferIn gets
    ''' the "To Location" column and no ReferenceDocumentNumber, the same as TransferOut.
    ''' </summary>
    Public Sub AddHeader_ByLocation(ByRef GlShow As DataSet, ByVal Select_Type As Report_Document)
        Dim DtShow As New DataTable
        Dim DtReport As New DataTable
        DtShow.TableName = "Show"
        DtReport.TableName = "Report"
        Try
            If GlShow.Tables(0) Is Nothing Then
                GlShow.Tables.Add(DtShow)
                GlShow.Tables.Add(DtReport)
            End If
        Catch ex As Exception
            GlShow.Tables.Add(DtShow)
            GlShow.Tables.Add(DtReport)
        End Try
        GlShow.Tables(0).Columns.Clear()
        GlShow.Tables(0).Rows.Clear()
        GlShow.Tables(1).Columns.Clear()
        GlShow.Tables(1).Rows.Clear()
        ' Worked count: TransferIn gives 14 columns (the location, DocumentNumber,
        ' ReferenceDocumentNumber, DocumentDate and ten more ending with Remark). Any other value
        ' gives 13. These match the column sets written by AddDataTransferIn_Show and
        ' AddDataTransferOut_Show.
        If Select_Type = Report_Document.TransferIn Then
            AddTxtHeader(GlShow, "From Location")
        Else
            AddTxtHeader(GlShow, "To Location")
        End If
        AddTxtHeader(GlShow, "DocumentNumber")
        If Select_Type = Report_Document.TransferIn Then
            AddTxtHeader(GlShow, "ReferenceDocumentNumber")
        End If
        AddTxtHeader(GlShow, "DocumentDate")
        AddTxtHeader(GlShow, "MaterialCode")
        AddTxtHeader(GlShow, "MaterialName")
        AddTxtHeader(GlShow, "UnitName")
        AddTxtHeader(GlShow, "Standard Cost")
        AddTxtHeader(GlShow, "Qty.")
        AddTxtHeader(GlShow, "DisCount")
        AddTxtHeader(GlShow, "Total Cost (Exc.Vat)", "TotalCostExcludeVAT")
        AddTxtHeader(GlShow, "VAT")
        AddTxtHeader(GlShow, "Total Cost (Inc.Vat)", "TotalCostIncludeVAT")
        AddTxtHeader(GlShow, "Remark")
    End Sub
    ''' <summary>
    ''' This resets the given table to Location plus a Total column. Total is Decimal or String
    ''' according to CheckDeci.
    ''' </summary>
    Public Sub AddHeaderSum_ByLocation(ByRef dt As DataTable, ByVal CheckDeci As Boolean)
        dt.Columns.Clear()
        dt.Rows.Clear()
        ' Location is the String key column. Only Total follows CheckDeci.
        dt.Columns.Add("Location", GetType(String))
        If CheckDeci = True Then
            dt.Columns.Add("Total", GetType(Decimal))
        Else
            dt.Columns.Add("Total", GetType(String))
        End If
    End Sub
    ''' <summary>
    ''' Unlike the other Prepare_ methods, this one has no Select Case on Report_Type. It makes one
    ''' query grouped ByLocation and uses one of the two transfer fillers.
    ''' </summary>
    Private Function Prepare_ByLocation(ByVal Conn As MySqlConnection, ByVal Report_By As Report_By_Type, ByVal Report_Type As Report_Document, ByVal ViewReportStatus As String, ByVal Select_Sum As Boolean, ByVal BilleHeadTableName As String, ByVal LastCostHeadTableName As String _
       , ByVal GroupMatID As Integer, ByVal DeptMatID As Integer, ByVal MatID As Integer _
       , ByVal GroupVendorId As Integer, ByVal VendorShopID As Integer, ByVal VendorID As Integer, ByVal ProLevelID As Integer, ByVal ToProLevelId As String, ByVal StartDate As Date _
       , ByVal EndDate As Date, ByRef StrErr As String _
       , ByRef ReturnDataSet As DataSet) As Boolean
        ' Select_Sum plays no part in the location report: the header is always the detailed one
        ' and the query always asks for detail rows.
        Call AddHeader_ByLocation(ReturnDataSet, Report_Type)
        Try
            ' The table is created inside the Try, so everything after the header step, including
            ' the query and the filler, reports failures through StrErr.
            Dim Dt As New DataTable
            ' Every report type other than TransferIn is queried and filled as TransferOut,
            ' including purchase and adjustment values.
            If Report_Type = Report_Document.TransferIn Then
                Dim StrDocType As String = TransferIn_Document
                ' ReportGroupBy.ByLocation is passed, along with ToProLevelId, in the same
                ' position as in the other transfer calls. The TransferIn rows then fill the
                ' 14-column From Location layout.
                If DisplayInventoryReport(Dbutil, Conn, pRoMiSeInventoryReportModule.ReportType.TransferIn, pRoMiSeInventoryReportModule.ReportGroupBy.ByLocation, StrDocType, ViewReportStatus, False, True, GroupMatID, DeptMatID, MatID, GroupVendorId, VendorShopID, VendorID, ProLevelID, ToProLevelId, StartDate, EndDate, 1, StrErr, Dt) = False Then
                    Return False
                End If
                If Dt.Rows.Count > 0 Then
                    Call AddDataTransferIn_Show(Conn, Dt, ReturnDataSet)
                End If
            Else
                ' Example: Report_Document.Receipt routed here gets the 13-column To Location
                ' layout, a TransferOut query with TransferOut_Document ("3"), and
                ' AddDataTransferOut_Show.
                Dim StrDocType As String = TransferOut_Document
                If DisplayInventoryReport(Dbutil, Conn, pRoMiSeInventoryReportModule.ReportType.TransferOut, pRoMiSeInventoryReportModule.ReportGroupBy.ByLocation, StrDocType, ViewReportStatus, False, True, GroupMatID, DeptMatID, MatID, GroupVendorId, VendorShopID, VendorID, ProLevelID, ToProLevelId, StartDate, EndDate, 1, StrErr, Dt) = False Then
                    Return False
                End If
                If Dt.Rows.Count > 0 Then
                    Call AddDataTransferOut_Show(Conn, Dt, ReturnDataSet)
                End If
            End If
            Return True
        Catch ex As Exception
            StrErr = ex.Message
            Return False
        End Try
    End Function
#End Region

#Region "Group By Vendor"
    ''' <summary>
    ''' Unlike the other detailed receipt-type layouts, this one starts with VendorName and does not
    ''' add it again at the end. AddDataInDataSet_ForShow_Data writes VendorName by name, so it
    ''' fills this column.
    ''' </summary>
    Public Sub AddHeader_ByVendor(ByRef GlShow As DataSet)
        Dim DtShow As New DataTable
        Dim DtReport As New DataTable
        DtShow.TableName = "Show"
        DtReport.TableName = "Report"
        Try
            If GlShow.Tables(0) Is Nothing Then
                GlShow.Tables.Add(DtShow)
                GlShow.Tables.Add(DtReport)
            End If
        Catch ex As Exception
            GlShow.Tables.Add(DtShow)
            GlShow.Tables.Add(DtReport)
        End Try
        GlShow.Tables(0).Columns.Clear()
        GlShow.Tables(0).Rows.Clear()
        GlShow.Tables(1).Columns.Clear()
        GlShow.Tables(1).Rows.Clear()
        ' This layout has 16 columns: VendorName first, then the other 15 receipt-type columns in
        ' by-date order, ending with Remark.
        AddTxtHeader(GlShow, "VendorName")
        AddTxtHeader(GlShow, "DocumentDate")
        AddTxtHeader(GlShow, "DocumentNumber")
        AddTxtHeader(GlShow, "InvoiceReference")
        AddTxtHeader(GlShow, "MaterialCode")
        AddTxtHeader(GlShow, "MaterialName")
        AddTxtHeader(GlShow, "UnitName")
        AddTxtHeader(GlShow, "LastCost(Exc.Vat)", "LastCostExcludeVAT")
        AddTxtHeader(GlShow, "Avg. Cost", "AverageCost")
        AddTxtHeader(GlShow, "PricePerUnit")
        AddTxtHeader(GlShow, "Qty")
        AddTxtHeader(GlShow, "Discount")
        AddTxtHeader(GlShow, "TotalCost(Exc.Vat)", "TotalCostExcludeVAT")
        AddTxtHeader(GlShow, "VAT")
        AddTxtHeader(GlShow, "TotalCost(Inc.Vat)", "TotalCostIncludeVAT")
        AddTxtHeader(GlShow, "Remark")
    End Sub
    ''' <summary>
    ''' This resets the given table to Vendor plus a Total column. Total is Decimal or String
    ''' according to CheckDeci.
    ''' </summary>
    Public Sub AddHeaderSum_ByVendor(ByRef dt As DataTable, ByVal CheckDeci As Boolean)
        dt.Columns.Clear()
        dt.Rows.Clear()
        ' Vendor is the String key column. Only Total follows CheckDeci.
        dt.Columns.Add("Vendor", GetType(String))
        If CheckDeci = True Then
            dt.Columns.Add("Total", GetType(Decimal))
        Else
            dt.Columns.Add("Total", GetType(String))
        End If
    End Sub
    ''' <summary>
    ''' Unlike the other Prepare_ methods, the header choice here does not treat transfers
    ''' separately. Only the three purchase types are ever queried.
    ''' </summary>
    Private Function Prepare_ByVendor(ByVal Conn As MySqlConnection, ByVal Report_By As Report_By_Type, ByVal Report_Type As Report_Document, ByVal ViewReportStatus As String, ByVal Select_Sum As Boolean, ByVal BilleHeadTableName As String, ByVal LastCostHeadTableName As String _
        , ByVal GroupMatID As Integer, ByVal DeptMatID As Integer, ByVal MatID As Integer _
        , ByVal GroupVendorId As Integer, ByVal VendorShopID As Integer, ByVal VendorID As Integer, ByVal ProLevelID As Integer, ByVal ToProLevelId As String, ByVal StartDate As Date _
        , ByVal EndDate As Date, ByRef StrErr As String _
        , ByRef ReturnDataSet As DataSet) As Boolean
        ' Example: TransferIn with Select_Sum True gets the six-column summed vendor layout. Since
        ' no Case below matches, there are no rows and the result is True.
        If Select_Sum = True Then
            AddHeader_ByVender_Sum(ReturnDataSet)
        Else
            AddHeader_ByVendor(ReturnDataSet)
        End If
        Try
            ' The same Dt serves either branch below. Only one query runs per call, so it never
            ' holds rows from two queries.
            Dim Dt As New DataTable
            ' Only the purchase, receive-from-PO and receipt types fill rows in the vendor report.
            ' Any other report type leaves the built header with no rows, and the method returns
            ' True.
            If Select_Sum = True Then
                Select Case Report_Type
                    Case Report_Document.Perchase
                        Dim StrDocType As String = Perchase_Document
                        ' The summed and detailed vendor queries both write into Dt; the
                        ' summing argument passed here decides which shape of rows comes back.
                        If DisplayInventoryReport(Dbutil, Conn, pRoMiSeInventoryReportModule.ReportType.Purchase, pRoMiSeInventoryReportModule.ReportGroupBy.ByVendor, StrDocType, ViewReportStatus, True, True, GroupMatID, DeptMatID, MatID, GroupVendorId, VendorShopID, VendorID, ProLevelID, 0, StartDate, EndDate, 1, StrErr, Dt) = False Then
                            Return False
                        End If
                        If Dt.Rows.Count > 0 Then
                            Call AddDataInDataSet_ForShow_SumByVender(Conn, Dt, ReturnDataSet)
                        End If
                    Case Report_Document.ReceivFromPO
                        Dim StrDocType As String = Receive_PO
                        If DisplayInventoryReport(Dbutil, Conn, pRoMiSeInventoryReportModule.ReportType.Receive, pRoMiSeInventoryReportModule.ReportGroupBy.ByVendor, StrDocType, ViewReportStatus, True, True, GroupMatID, DeptMatID, MatID, GroupVendorId, VendorShopID, VendorID, ProLevelID, 0, StartDate, EndDate, 1, StrErr, Dt) = False Then
                            Return False
                        End If
                        If Dt.Rows.Count > 0 Then
                            Call AddDataInDataSet_ForShow_SumByVender(Conn, Dt, ReturnDataSet)
                        End If
                    Case Report_Document.Receipt
                        Dim StrDocType As String = Receipt_Document
                        If DisplayInventoryReport(Dbutil, Conn, pRoMiSeInventoryReportModule.ReportType.Receipt, pRoMiSeInventoryReportModule.ReportGroupBy.ByVendor, StrDocType, ViewReportStatus, True, True, GroupMatID, DeptMatID, MatID, GroupVendorId, VendorShopID, VendorID, ProLevelID, 0, StartDate, EndDate, 1, StrErr, Dt) = False Then
                            Return False
                        End If
                        If Dt.Rows.Count > 0 Then
                            Call AddDataInDataSet_ForShow_SumByVender(Conn, Dt, ReturnDataSet)
                        End If
                End Select
            Else
                Select Case Report_Type
                    Case Report_Document.Perchase
                        Dim StrDocType As String = Perchase_Document
                        ' Detailed vendor rows use the same 16-column filler as the other
                        ' groupings. It finds VendorName in the first slot of this layout.
                        If DisplayInventoryReport(Dbutil, Conn, pRoMiSeInventoryReportModule.ReportType.Purchase, pRoMiSeInventoryReportModule.ReportGroupBy.ByVendor, StrDocType, ViewReportStatus, False, True, GroupMatID, DeptMatID, MatID, GroupVendorId, VendorShopID, VendorID, ProLevelID, 0, StartDate, EndDate, 1, StrErr, Dt) = False Then
                            Return False
                        End If
                        If Dt.Rows.Count > 0 Then
                            Call AddDataInDataSet_ForShow_Data(Conn, Dt, ReturnDataSet)
                        End If
                    Case Report_Document.ReceivFromPO
                        Dim StrDocType As String = Receive_PO
                        If DisplayInventoryReport(Dbutil, Conn, pRoMiSeInventoryReportModule.ReportType.Receive, pRoMiSeInventoryReportModule.ReportGroupBy.ByVendor, StrDocType, ViewReportStatus, False, True, GroupMatID, DeptMatID, MatID, GroupVendorId, VendorShopID, VendorID, ProLevelID, 0, StartDate, EndDate, 1, StrErr, Dt) = False Then
                            Return False
                        End If
                        If Dt.Rows.Count > 0 Then
                            Call AddDataInDataSet_ForShow_Data(Conn, Dt, ReturnDataSet)
                        End If
                    Case Report_Document.Receipt
                        Dim StrDocType As String = Receipt_Document
                        If DisplayInventoryReport(Dbutil, Conn, pRoMiSeInventoryReportModule.ReportType.Receipt, pRoMiSeInventoryReportModule.ReportGroupBy.ByVendor, StrDocType, ViewReportStatus, False, True, GroupMatID, DeptMatID, MatID, GroupVendorId, VendorShopID, VendorID, ProLevelID, 0, StartDate, EndDate, 1, StrErr, Dt) = False Then
                            Return False
                        End If
                        If Dt.Rows.Count > 0 Then
                            Call AddDataInDataSet_ForShow_Data(Conn, Dt, ReturnDataSet)
                        End If
                End Select
            End If

            ' This line is reached for every Report_Type whose branch did not return False,
            ' including types with no matching Case.
            Return True
        Catch ex As Exception
            StrErr = ex.Message
            Return False
        End Try
    End Function
#End Region

    ''' <summary>
    ''' The numbers are explicit, and ByLocation (4) is declared after ByDescription (5). Callers
    ''' that store or pass these as integers depend on the values, not on the declaration order.
    ''' </summary>
    Enum Report_By_Type
        ByVendor = 1
        ByDocNo = 2
        ByDate = 3
        ''' <summary>
        ''' Values 1 to 5 each match one Case in Prepare_Report. Any other integer cast to this type
        ''' matches none, and Prepare_Report then returns False.
        ''' </summary>
        ByDescription = 5
        ByLocation = 4
    End Enum
    ''' <summary>
    ''' These numbers are not the document type codes sent to the query. For example, Receipt is 3
    ''' while Receipt_Document is "39", and TransferOut is 5 while TransferOut_Document is "3". Keep
    ''' the two sets apart when mapping one to the other.
    ''' </summary>
    Enum Report_Document
        ''' <summary>
        ''' Receipt (3) maps to Receipt_Document ("39"), and ReceivFromPO (2) maps to Receive_PO
        ''' ("2"). Equal numbers here do not mean equal codes.
        ''' </summary>
        Receipt = 3
        ReceivFromPO = 2
        TransferIn = 4
        TransferOut = 5
        Perchase = 1
        ''' <summary>
        ''' ReduceDecrease has no document-type constant. Its code is looked up at query time
        ''' through ClsSql.SearchDocumentTypeIDAddReduce.
        ''' </summary>
        ReduceDecrease = 6
    End Enum
    ''' <summary>
    ''' This is the public entry point. It parses the two date texts, routes to the Prepare_ method
    ''' for the chosen grouping, and returns that method's result. On False, StrErr holds the
    ''' message, except when the Report_By value matches no Case.
    ''' </summary>
    Public Function Prepare_Report(ByVal Conn As MySqlConnection, ByVal Report_By As Report_By_Type, ByVal Report_Type As Report_Document, ByVal ViewReportStatus As String, ByVal Select_Sum As Boolean, ByVal BilleHeadTableName As String, ByVal LastCostHeadTableName As String _
    , ByVal GroupMatID As Integer, ByVal DeptMatID As Integer, ByVal MatID As Integer _
    , ByVal GroupVendorId As Integer, ByVal VendorShopID As Integer, ByVal VendorID As Integer, ByVal ProLevelID As Integer, ByVal ToProLevelID As String, ByVal StartDateText As String _
    , ByVal EndDateText As String, ByRef StrErr As String _
    , ByRef ReturnDataSet As DataSet) As Boolean
        ' DataSet.Clear removes the rows of every table but keeps the tables and their columns.
        ' The header step of each Prepare_ method then rebuilds the columns for the chosen layout.
        ReturnDataSet.Clear()
        ' datestr(2) declares three slots, indexes 0 to 2, but Split replaces the whole array, so
        ' its length comes from the text. Parts after the third are ignored. If ReturnDataSet is
        ' Nothing, the Clear call above has already thrown outside the Try.
        Dim datestr(2) As String
        ' The date text is read as day/month/year split on "/": part 0 is the day, part 1 the
        ' month and part 2 the year. This parsing sits outside the Try, so text with fewer than
        ' three parts, a non-numeric part or an impossible day or month throws to the caller
        ' instead of returning False through StrErr.
        datestr = StartDateText.Split("/")
        ' The Date constructor takes year, month, day, which is why the split parts are passed in
        ' reverse order. Only the date is kept, at midnight; StartDateText and EndDateText carry
        ' no time of day.
        Dim StartDate As New Date(CInt(datestr(2)), CInt(datestr(1)), CInt(datestr(0)))
        datestr = EndDateText.Split("/")
        ' EndDate is parsed the same way and is not compared with StartDate here. An end date
        ' before the start date is passed on to the query unchanged.
        Dim EndDate As New Date(CInt(datestr(2)), CInt(datestr(1)), CInt(datestr(0)))
        ' StrErr is never cleared in this class. On success it keeps whatever value the caller
        ' passed in, unless the query changed it, so a caller should test the Boolean result
        ' rather than StrErr alone.
        Try
            ' A Report_By value that matches no Case leaves the function result at its default of
            ' False and leaves StrErr unchanged. A caller cannot tell that from a failed query
            ' except by checking StrErr.
            Select Case Report_By
                Case Report_By_Type.ByDate
                    ' Assigning to Prepare_Report sets the return value without leaving the
                    ' function. Control then passes End Select and End Function, which return that
                    ' value.
                    Prepare_Report = Prepare_ByDate(Conn, Report_By, Report_Type, ViewReportStatus, Select_Sum, BilleHeadTableName, LastCostHeadTableName, GroupMatID, DeptMatID, MatID, GroupVendorId, VendorShopID, VendorID, ProLevelID, ToProLevelID, StartDate, EndDate, StrErr, ReturnDataSet)
                Case Report_By_Type.ByDescription
                    Prepare_Report = Prepare_ByDescription(Conn, Report_By, Report_Type, ViewReportStatus, Select_Sum, BilleHeadTableName, LastCostHeadTableName, GroupMatID, DeptMatID, MatID, GroupVendorId, VendorShopID, VendorID, ProLevelID, ToProLevelID, StartDate, EndDate, StrErr, ReturnDataSet)
                Case Report_By_Type.ByDocNo
                    Prepare_Report = Prepare_ByDocNo(Conn, Report_By, Report_Type, ViewReportStatus, Select_Sum, BilleHeadTableName, LastCostHeadTableName, GroupMatID, DeptMatID, MatID, GroupVendorId, VendorShopID, VendorID, ProLevelID, ToProLevelID, StartDate, EndDate, StrErr, ReturnDataSet)
                Case Report_By_Type.ByLocation
                    Prepare_Report = Prepare_ByLocation(Conn, Report_By, Report_Type, ViewReportStatus, Select_Sum, BilleHeadTableName, LastCostHeadTableName, GroupMatID, DeptMatID, MatID, GroupVendorId, VendorShopID, VendorID, ProLevelID, ToProLevelID, StartDate, EndDate, StrErr, ReturnDataSet)
                Case Report_By_Type.ByVendor
                    Prepare_Report = Prepare_ByVendor(Conn, Report_By, Report_Type, ViewReportStatus, Select_Sum, BilleHeadTableName, LastCostHeadTableName, GroupMatID, DeptMatID, MatID, GroupVendorId, VendorShopID, VendorID, ProLevelID, ToProLevelID, StartDate, EndDate, StrErr, ReturnDataSet)
            End Select
        Catch ex As Exception
            ' Query and filler errors are already caught inside the Prepare_ methods and returned
            ' as False. This Catch only sees exceptions that escape them.
            StrErr = ex.Message
            Return False
        End Try

    End Function
End Class
