Imports MySql.Data.MySqlClient
Imports Xunit
Imports By = InventoryReportClass.Cls_Report_Transfer_Receipt.Report_By_Type
Imports Doc = InventoryReportClass.Cls_Report_Transfer_Receipt.Report_Document

Public Class ReportTests
    ' Inventory 1 in March 2026 (Buddhist year 2569): purchases 1 and 2 (and 3 in April), a receive
    ' from PO, two receipts, a transfer-out to the kitchen, a transfer-in that receives the
    ' kitchen's transfer-out 5, and two adjustments.
    Private Shared ReadOnly Rows() As String = {
        "INSERT INTO Property VALUES (1)",
        "INSERT INTO ProductLevel VALUES (1, 'Main Store', 1, NULL, NULL, 1), (2, 'Kitchen', 2, NULL, NULL, 1)",
        "INSERT INTO VendorGroup VALUES (1, 'G1', 'Food', 1, 0)",
        "INSERT INTO Vendors VALUES (1, 'V1', 'Alpha Foods', 1, 1, 0), (2, 'V2', 'Beta Supply', 1, 2, 0)",
        "INSERT INTO MaterialGroup VALUES (1, 'MG1', 'Food', 0)",
        "INSERT INTO MaterialDept VALUES (1, 'MD1', 'Dry', 1, 0)",
        "INSERT INTO Materials VALUES (1, 'M01', 'Rice', 1, 'kg', 30, 28, 0), (2, 'M02', 'Sugar', 1, 'kg', 20, 19, 0)",
        "INSERT INTO DocumentType VALUES (1, 'Purchase', 'PO', 0, 0), (2, 'Receive', 'RO', 0, 0), (39, 'Receipt', 'RC', 0, 0), " &
            "(3, 'Transfer Out', 'TO', 0, 0), (25, 'Transfer In', 'TI', 0, 0), (5, 'Adjust Add', 'AA', 1, 0), (6, 'Adjust Reduce', 'AR', 1, 0)",
        "INSERT INTO Document VALUES " &
            "(1, 1, 1, '2026-03-02', 3, 2026, 1, 1, 1, NULL, 1, 'INV-1', NULL, NULL, NULL), " &
            "(2, 1, 1, '2026-03-05', 3, 2026, 2, 0, 1, NULL, 2, 'INV-2', 'late', NULL, NULL), " &
            "(3, 1, 1, '2026-04-01', 4, 2026, 3, 1, 1, NULL, 1, 'INV-3', NULL, NULL, NULL), " &
            "(4, 1, 2, '2026-03-03', 3, 2026, 1, 1, 1, NULL, 1, NULL, NULL, NULL, NULL), " &
            "(5, 1, 39, '2026-03-04', 3, 2026, 1, 1, 1, NULL, 2, NULL, NULL, NULL, NULL), " &
            "(6, 1, 39, '2026-03-10', 3, 2026, 2, 1, 1, NULL, 1, NULL, NULL, NULL, NULL), " &
            "(7, 1, 3, '2026-03-06', 3, 2026, 1, 1, 1, 2, NULL, NULL, 'to kitchen', NULL, NULL), " &
            "(8, 1, 3, '2026-03-07', 3, 2026, 5, 1, 2, 1, NULL, NULL, NULL, NULL, NULL), " &
            "(9, 1, 25, '2026-03-08', 3, 2026, 1, 1, 1, 2, NULL, NULL, NULL, 8, 1), " &
            "(10, 1, 5, '2026-03-09', 3, 2026, 1, 1, 1, NULL, NULL, NULL, 'found', NULL, NULL), " &
            "(11, 1, 6, '2026-03-09', 3, 2026, 1, 1, 1, NULL, NULL, NULL, 'spoiled', NULL, NULL)",
        "INSERT INTO DocDetail (DocumentID, ShopID, ProductID, Qty, PricePerUnit, Discount, VAT) VALUES " &
            "(1, 1, 1, 10, 30, 5, 20.65), (1, 1, 2, 5, 20, 0, 7), (2, 1, 1, 2, 31, 0, 0), (3, 1, 1, 100, 1, 0, 0), " &
            "(4, 1, 2, 4, 20, 0, 0), (4, 1, 1, 1, 29, 0, 0), (5, 1, 1, 1, 30, 0, 0), (6, 1, 2, 3, 21, 0, 0), " &
            "(7, 1, 1, 3, 28, 0, 0), (8, 1, 2, 2, 19, 0, 0), (9, 1, 2, 2, 19, 0, 0), (10, 1, 1, 1, 28, 0, 0), (11, 1, 2, 2, 19, 0, 0)"}

    ''' <summary>
    ''' xUnit builds a new instance per test, so this initializer runs Fresh(Rows) again for every
    ''' test.
    ''' </summary>
    Private Conn As MySqlConnection = Fresh(Rows)

    ''' <summary>Prepare_Report as a page calls it for inventory 1 from 1 March 2026; returns the Show table.</summary>
    Private Function Report(ByVal Group As By, ByVal Type As Doc, ByVal Sum As Boolean, Optional ByVal Status As String = "2",
                            Optional ByVal MatID As Integer = -1, Optional ByVal VendorID As Integer = -1, Optional ByVal ToLevel As String = "0",
                            Optional ByVal EndDate As String = "31/03/2026") As DataTable
        Dim Ds As New DataSet
        Dim StrErr As String = ""
        Assert.True(New Cls_Report_Transfer_Receipt().Prepare_Report(Conn, Group, Type, Status, Sum, "", "", -1, -1, MatID, -1, -1, VendorID, 1, ToLevel,
                                                                    "01/03/2026", EndDate, StrErr, Ds), StrErr)
        Assert.Equal(Ds.Tables("Show").Rows.Count, Ds.Tables("Report").Rows.Count)
        Return Ds.Tables("Show")
    End Function

    <Fact>
    Public Sub ByDate_PurchasesInDetailAndSummedPerDay()
        Dim Detail = Report(By.ByDate, Doc.Perchase, False)
        ' Documents 1 and 2 come back, document 1 with two lines; the third purchase falls after
        ' the end day.
        Assert.Equal({"02/03/2026", "02/03/2026", "05/03/2026"}, Column(Detail, "DocumentDate"))
        Assert.Equal({"PO032569/000001", "PO032569/000001", "PO032569/000002"}, Column(Detail, "DocumentNumber"))
        ' The first line is 10 at 30 less a discount of 5, giving 295, plus VAT 20.65 for 315.65.
        ' The costs are the material's last and average costs, all as two-decimal text.
        Assert.Equal({"INV-1", "M01", "Rice", "kg", "30.00", "28.00", "30.00", "10.00", "5.00", "295.00", "20.65", "315.65", "Alpha Foods"},
                     {"InvoiceReference", "MaterialCode", "MaterialName", "UnitName", "LastCost(Exc.Vat)", "Avg. Cost", "PricePerUnit", "Qty", "Discount",
                      "TotalCost(Exc.Vat)", "VAT", "TotalCost(Inc.Vat)", "VendorName"}.Select(Function(Name) Detail.Rows(0)(Name).ToString()))

        Dim Summed = Report(By.ByDate, Doc.Perchase, True)
        Assert.Equal({"02/03/2026", "05/03/2026"}, Column(Summed, "DocumentDate"))
        ' Document 1's day sums Qty 10 + 5 = 15 and total 295 + 5 × 20 = 395, with VAT 20.65 + 7
        ' giving 422.65. Document 2's day is 2 × 31 = 62 with no VAT.
        Assert.Equal({"15.00", "2.00"}, Column(Summed, "Qty"))
        Assert.Equal({"395.00", "62.00"}, Column(Summed, "Total Cost (Exc.Vat)"))
        Assert.Equal({"422.65", "62.00"}, Column(Summed, "Total Cost (Inc.Vat)"))
        ' The end day counts whole, and the days come in date order.
        Assert.Equal({"02/03/2026", "05/03/2026", "01/04/2026"}, Column(Report(By.ByDate, Doc.Perchase, True, EndDate:="01/04/2026"), "DocumentDate"))
    End Sub

    <Fact>
    Public Sub ByDate_SummedTransferInGivesItsDetailRows()
        ' Even when summed, a transfer-in comes back as its detail line: 2 at 19 is 38, the
        ' reference is the kitchen's transfer-out number 5, and the source is the other inventory.
        Dim Dt = Report(By.ByDate, Doc.TransferIn, True)

        Assert.Equal({"TI032569/000001"}, Column(Dt, "DocumentNumber"))
        Assert.Equal({"TO032569/000005"}, Column(Dt, "ReferenceDocumentNumber"))
        Assert.Equal({"Kitchen"}, Column(Dt, "From Location"))
        Assert.Equal({"38.00"}, Column(Dt, "Total Cost (Exc.Vat)"))
    End Sub

    <Fact>
    Public Sub ByDescription_ReceivesInDetailAndSummedPerMaterial()
        Dim Detail = Report(By.ByDescription, Doc.ReceivFromPO, False)
        ' Receive document 4 lists its lines by material name, though its Sugar line was inserted
        ' first.
        Assert.Equal({"Rice", "Sugar"}, Column(Detail, "MaterialName"))
        Assert.Equal({"RO032569/000001", "RO032569/000001"}, Column(Detail, "DocumentNumber"))

        Dim Summed = Report(By.ByDescription, Doc.ReceivFromPO, True)
        Assert.Equal({"Rice", "Sugar"}, Column(Summed, "MaterialName"))
        ' Rice 1 × 29 = 29 and Sugar 4 × 20 = 80.
        Assert.Equal({"29.00", "80.00"}, Column(Summed, "Total Cost (Exc.Vat)"))
        ' A summed transfer gives its detail rows.
        Assert.Equal({"Rice"}, Column(Report(By.ByDescription, Doc.TransferOut, True), "MaterialName"))
    End Sub

    <Fact>
    Public Sub ByDocument_AdjustmentsOfEveryAddReduceType()
        ' Both types with 1 in the DocumentType fourth column come back, listed by document
        ' number.
        Dim Detail = Report(By.ByDocNo, Doc.ReduceDecrease, False)
        Assert.Equal({"AA032569/000001", "AR032569/000001"}, Column(Detail, "DocumentNumber"))
        Assert.Equal({"Adjust Add", "Adjust Reduce"}, Column(Detail, "DocumentTypeName"))
        Assert.Equal({"found", "spoiled"}, Column(Detail, "Remark"))

        Dim Summed = Report(By.ByDocNo, Doc.ReduceDecrease, True)
        Assert.Equal({"AA032569/000001", "AR032569/000001"}, Column(Summed, "DocumentNumber"))
        ' The add is 1 × 28 = 28 and the reduce 2 × 19 = 38.
        Assert.Equal({"28.00", "38.00"}, Column(Summed, "Total Cost (Exc.Vat)"))
        ' A summed transfer gives its detail rows.
        Assert.Equal({"TO032569/000005"}, Column(Report(By.ByDocNo, Doc.TransferIn, True), "ReferenceDocumentNumber"))
    End Sub

    <Fact>
    Public Sub ByVendor_ReceiptsInDetailAndSummedPerVendor()
        Dim Detail = Report(By.ByVendor, Doc.Receipt, False)
        Assert.Equal({"Alpha Foods", "Beta Supply"}, Column(Detail, "VendorName"))
        ' Receipt 2 belongs to vendor 1 and receipt 1 to vendor 2, so sorting by vendor name
        ' reverses the document order.
        Assert.Equal({"RC032569/000002", "RC032569/000001"}, Column(Detail, "DocumentNumber"))

        Dim Summed = Report(By.ByVendor, Doc.Receipt, True)
        Assert.Equal({"Alpha Foods", "Beta Supply"}, Column(Summed, "VendorName"))
        ' Vendor 1 has 3 units on receipt 2 and vendor 2 has 1 unit on receipt 1.
        Assert.Equal({"3.00", "1.00"}, Column(Summed, "Qty"))
    End Sub

    <Fact>
    Public Sub ByLocation_TransfersNameTheOtherInventory()
        Dim Out = Report(By.ByLocation, Doc.TransferOut, False)
        ' Only document 7 qualifies; document 8 is also a transfer-out but belongs to the kitchen
        ' inventory.
        Assert.Equal({"Kitchen"}, Column(Out, "To Location"))
        Assert.Equal({"TO032569/000001"}, Column(Out, "DocumentNumber"))
        Assert.Equal({"to kitchen"}, Column(Out, "Remark"))

        ' The transfer-in names the kitchen as its source, from the same other-inventory join with
        ' the columns swapped.
        Assert.Equal({"Kitchen"}, Column(Report(By.ByLocation, Doc.TransferIn, False), "From Location"))
    End Sub

    <Fact>
    Public Sub Filters_NarrowByStatusMaterialVendorAndOtherInventory()
        ' Status "1" drops purchase 2, the one with 0 in that column. Material 1 keeps the rice
        ' lines of both purchases, and vendor 2 keeps purchase 2 only.
        Assert.Equal({"PO032569/000001", "PO032569/000001"}, Column(Report(By.ByDate, Doc.Perchase, False, Status:="1"), "DocumentNumber"))
        Assert.Equal({"Rice", "Rice"}, Column(Report(By.ByDate, Doc.Perchase, False, MatID:=1), "MaterialName"))
        Assert.Equal({"Beta Supply"}, Column(Report(By.ByDate, Doc.Perchase, False, VendorID:=2), "VendorName"))
        ' Other inventory "2" keeps the transfer to the kitchen, and "1" matches nothing.
        Assert.Single(Column(Report(By.ByLocation, Doc.TransferOut, False, ToLevel:="2"), "To Location"))
        Assert.Empty(Column(Report(By.ByLocation, Doc.TransferOut, False, ToLevel:="1"), "To Location"))
    End Sub

    <Fact>
    Public Sub LayoutBuilders_ResetTheTablesAPageGivesThem()
        Dim Cls As New Cls_Report_Transfer_Receipt
        Dim Dt As New DataTable
        Dt.Columns.Add("Old")
        Dt.Rows.Add("row")
        Dim Layout = Function() Dt.Columns.Cast(Of DataColumn)().Select(Function(Col) Col.ColumnName & ":" & Col.DataType.Name).ToArray()

        ' Each AddHeaderSum builder clears the columns and rows it is given and names the first
        ' column for its grouping. It types Total as Decimal when the flag is True and as String
        ' otherwise.
        Cls.AddHeaderSum_ByVendor(Dt, True)
        Assert.Equal({"Vendor:String", "Total:Decimal"}, Layout())
        Assert.Empty(Dt.Rows)
        Cls.AddHeaderSum_ByDescription(Dt, False)
        Assert.Equal({"Description:String", "Total:String"}, Layout())
        Cls.AddHeaderSum_ByDocNO(Dt, True)
        Assert.Equal({"DocumentNumber:String", "Total:Decimal"}, Layout())
        Cls.AddHeaderSum_ByLocation(Dt, False)
        Assert.Equal({"Location:String", "Total:String"}, Layout())

        Dim Ds As New DataSet
        ' The AddHeader builders fill the DataSet with Show and Report tables, replacing any from
        ' an earlier call, so the count stays 2.
        Cls.AddHeader_ByLocation(Ds, Doc.TransferIn)
        Assert.Equal({"Show", "Report"}, Ds.Tables.Cast(Of DataTable)().Select(Function(T) T.TableName))
        Assert.Equal("From Location", Ds.Tables(0).Columns(0).ColumnName)
        Cls.AddHeader_ByVendor(Ds)
        Assert.Equal(2, Ds.Tables.Count)
        Assert.Equal("VendorName", Ds.Tables(1).Columns(0).ColumnName)
        ' Show carries the display headings, Report the field names.
        Assert.True(Ds.Tables(0).Columns.Contains("TotalCost(Exc.Vat)") AndAlso Ds.Tables(1).Columns.Contains("TotalCostExcludeVAT"))
        Cls.AddHeader_ByDescription(Ds, Doc.Receipt)
        Assert.Equal("MaterialCode", Ds.Tables(0).Columns(0).ColumnName)
        ' By description the layout starts with the material code, by document with the number,
        ' and that Report table names its VAT column "Vat.".
        Cls.AddHeader_ByDocNo(Ds, Doc.ReduceDecrease)
        Assert.Equal("DocumentNumber", Ds.Tables(0).Columns(0).ColumnName)
        Assert.True(Ds.Tables(1).Columns.Contains("Vat."))
    End Sub

    <Fact>
    Public Sub AFailingQueryComesBackAsFalseWithItsMessage()
        ' Dropping DocDetail makes the report query fail, and the message naming the table reaches
        ' StrErr.
        Conn = Fresh("DROP TABLE DocDetail")
        Dim Ds As New DataSet
        Dim StrErr As String = ""

        Assert.False(New Cls_Report_Transfer_Receipt().Prepare_Report(Conn, By.ByDate, Doc.Perchase, "2", False, "", "", -1, -1, -1, -1, -1, -1, 1, "0",
                                                                     "01/03/2026", "31/03/2026", StrErr, Ds))
        Assert.Contains("docdetail", StrErr.ToLowerInvariant())
    End Sub
End Class
