Imports POSMySQL.POSControl
Imports Xunit

''' <summary>
''' Sql keeps YearSetting between calls; ChangeHeader uses it, so SearchYearSetting runs before it.
''' </summary>
Public Class ClsSqlTests
    Private ReadOnly Sql As New ClsSql

    <Fact>
    Public Sub ChangeHeader_BuildsTheDisplayNumberWithTheYearSetting()
        ' Two documents with type header PO: month 7 with number 123, and month 12 with number
        ' 1234567, with 1 in Property.
        Dim Conn = Fresh("INSERT INTO Property VALUES (1)",
                         "INSERT INTO DocumentType VALUES (1, 'Purchase', 'PO', 0, 0)",
                         "INSERT INTO Document (DocumentID, ShopID, DocumentTypeID, DocumentDate, DocumentMonth, DocumentYear, DocumentNumber, ProductLevelID) VALUES " &
                         "(1, 1, 1, '2026-07-01', 7, 2026, 123, 1), (2, 1, 1, '2026-12-01', 12, 2026, 1234567, 1)")
        Dim Dt = New CDBUtil().List("SELECT t.DocumentTypeHeader, d.DocumentMonth, d.DocumentYear, d.DocumentNumber FROM Document d " &
                                    "JOIN DocumentType t ON t.DocumentTypeID = d.DocumentTypeID ORDER BY d.DocumentID", Conn)
        Sql.SearchYearSetting(Conn)

        ' The display number is the header, two-digit month, year plus 543, a slash and the number
        ' left-padded with zeros to six digits, so 123 becomes 000123. A longer number such as
        ' 1234567 is kept whole, and both overloads give the same form.
        Assert.Equal("PO072569/000123", Sql.ChangeHeader(Dt, 0))
        Assert.Equal("PO122569/1234567", Sql.ChangeHeader(Dt.Rows(1)))
    End Sub

    <Fact>
    Public Sub SearchYearSetting_GivesTheBuddhistEraOffsetForOne()
        ' 1 gives the text "543" and sets YearSetting; 0 gives "0".
        Assert.Equal("543", Sql.SearchYearSetting(Fresh("INSERT INTO Property VALUES (1)")))
        Assert.Equal(543, Sql.YearSetting)
        Assert.Equal("0", Sql.SearchYearSetting(Fresh("INSERT INTO Property VALUES (0)")))
        ' With no Property row the answer is empty and the setting stays as it was.
        Sql.YearSetting = 543
        Assert.Equal("", Sql.SearchYearSetting(Fresh()))
        Assert.Equal(543, Sql.YearSetting)
    End Sub

    <Fact>
    Public Sub SearchIpAndBase_FindWhereAnInventoryLives()
        Dim Conn = Fresh("INSERT INTO ProductLevel VALUES (1, 'Main Store', 1, 'inv_main', '127.0.0.1', 1)")

        ' The search returns the row's database name and address columns. SearchIP_ProLevel gives
        ' the address as text, or "-1" for an inventory ID with no row.
        Dim Dt = Sql.Search_Ip_And_Base(Conn, 1)
        Assert.Equal("inv_main", Dt.Rows(0)("DatabaseName"))
        Assert.Equal("127.0.0.1", Dt.Rows(0)("IpAddress"))
        Assert.Equal("127.0.0.1", Sql.SearchIP_ProLevel(Conn, 1))
        Assert.Equal("-1", Sql.SearchIP_ProLevel(Conn, 9))
    End Sub

    <Fact>
    Public Sub SearchProLevelID_ListsTheRolesInventoriesLessOne()
        ' Staff 7 carries the value 1, which StaffRoleAccessInventory links to inventories 1, 2
        ' and 3. Inventory 3 has 0 in its last column and is not listed, and inventory 4 is linked
        ' to 2 only.
        Dim Conn = Fresh("INSERT INTO ProductLevel VALUES (1, 'Main Store', 2, NULL, NULL, 1), (2, 'Kitchen', 1, NULL, NULL, 1), " &
                         "(3, 'Office', 3, NULL, NULL, 0), (4, 'Bar', 4, NULL, NULL, 1)",
                         "INSERT INTO Staffs VALUES (7, 1, 'Somchai', 'Jaidee')",
                         "INSERT INTO StaffRoleAccessInventory VALUES (1, 1), (1, 2), (1, 3), (2, 4)")

        Assert.Equal({"Kitchen", "Main Store"}, Column(Sql.SearchProLevelID(Conn, "7", "-1"), "ProductLevelName"))
        ' The third argument names one inventory to leave out; "-1" leaves none out.
        Assert.Equal({"Main Store"}, Column(Sql.SearchProLevelID(Conn, "7", "2"), "ProductLevelName"))
    End Sub

    <Fact>
    Public Sub SearchStaffName_JoinsTheNamesOrGivesASpace()
        Dim Conn = Fresh("INSERT INTO Staffs VALUES (7, 1, 'Somchai', 'Jaidee')")

        Assert.Equal("Somchai Jaidee", Sql.SearchStaffName(Conn, "7"))
        ' An unknown staff ID gives a single space rather than empty text.
        Assert.Equal(" ", Sql.SearchStaffName(Conn, "8"))
    End Sub

    Private Shared Function VendorRows() As MySql.Data.MySqlClient.MySqlConnection
        ' Group 3 and vendor 4 have 1 in their last column, and vendor 5 belongs to group 3. The
        ' vendor columns are ID, code, name, group and the shop value that SearchVendorShopID
        ' reads back.
        Return Fresh("INSERT INTO VendorGroup VALUES (1, 'G1', 'Fresh', 10, 0), (2, 'G2', 'Dry', 20, 0), (3, 'G3', 'Old', 30, 1)",
                     "INSERT INTO Vendors VALUES (1, 'V001', 'Beta Supply', 1, 10, 0), (2, 'V002', 'Alpha Foods', 1, 10, 0), " &
                     "(3, 'X003', 'Gamma Dry', 2, 20, 0), (4, 'V004', 'Gone Away', 1, 10, 1), (5, 'V005', 'Old Group', 3, 30, 0)")
    End Function

    <Fact>
    Public Sub VendorPickLists_LeaveDeletedRowsOut()
        Dim Conn = VendorRows()

        Assert.Equal({"Dry", "Fresh"}, Column(Sql.SearchVendorGroup(Conn, 0), "VendorGroupName"))
        ' Vendors 4 and 5 are both left out, so a live vendor in a deleted group is dropped too.
        ' Names come back sorted, and -1 takes every group.
        Assert.Equal({"Alpha Foods", "Beta Supply", "Gamma Dry"}, Column(Sql.SearchVendor(Conn, -1, 0), "VendorName"))
        Assert.Equal({"Alpha Foods", "Beta Supply"}, Column(Sql.SearchVendor(Conn, 1, 0), "VendorName"))
        ' The optional fourth argument narrows to one vendor ID, here vendor 1.
        Assert.Equal({"Beta Supply"}, Column(Sql.SearchVendor(Conn, 1, 0, 1), "VendorName"))
        Assert.Equal(20, Sql.SearchVendorShopID(Conn, 3))
        Assert.Equal(-1, Sql.SearchVendorShopID(Conn, 9))
        ' -1 is answered without a query, so no connection is needed.
        Assert.Equal(-1, Sql.SearchVendorShopID(Nothing, -1))
        ' Group 2's own shop column, 20, comes back.
        Assert.Equal(20, Sql.SearchVendorShopIDByVendorGroup(Conn, 2))
    End Sub

    <Fact>
    Public Sub SearchVendorByIDAndByName_MatchAndOrderAsAsked()
        Dim Conn = VendorRows()

        ' By code: 0 ends with, 1 starts with, 2 contains; order 1 is by name.
        Assert.Equal({"Alpha Foods"}, Column(Sql.SearchVendorByID(Conn, -1, 0, "02", 0, 0), "VendorName"))
        ' Codes starting with "V" include vendors 4 and 5, which the deleted-row rule still
        ' removes.
        Assert.Equal({"Alpha Foods", "Beta Supply"}, Column(Sql.SearchVendorByID(Conn, -1, 0, "V", 1, 1), "VendorName"))
        Assert.Equal({"V001", "V002", "X003"}, Column(Sql.SearchVendorByID(Conn, -1, 0, "00", 0, 2), "VendorCode"))
        ' By name: 0 starts with, 1 ends with; order 2 is by group name, then vendor name.
        Assert.Equal({"Gamma Dry"}, Column(Sql.SearchVendorByName(Conn, -1, 0, "Gam", 1, 0), "VendorName"))
        ' Names ending in "y" from the groups Dry and Fresh come back with Dry first, as the group
        ' name decides before the vendor name.
        Assert.Equal({"Gamma Dry", "Beta Supply"}, Column(Sql.SearchVendorByName(Conn, -1, 0, "y", 2, 1), "VendorName"))
        ' Search text with a single quote gives an empty result rather than an SQL error.
        Assert.Empty(Column(Sql.SearchVendorByName(Conn, -1, 0, "O'Brien", 1, 2), "VendorName"))
    End Sub

    <Fact>
    Public Sub MaterialPickLists_NarrowByGroupAndDepartment()
        ' Group 3, department 4 and material 4 are deleted; department 5 sits in group 3 and
        ' material 5 in department 5.
        Dim Conn = Fresh("INSERT INTO MaterialGroup VALUES (1, 'MG1', 'Food', 0), (2, 'MG2', 'Drink', 0), (3, 'MG3', 'Old', 1)",
                         "INSERT INTO MaterialDept VALUES (1, 'MD1', 'Rice', 1, 0), (2, 'MD2', 'Oil', 1, 0), (3, 'MD3', 'Juice', 2, 0), (4, 'MD4', 'Gone', 1, 1), (5, 'MD5', 'Lost', 3, 0)",
                         "INSERT INTO Materials (MaterialID, MaterialCode, MaterialName, MaterialDeptID, Deleted) VALUES " &
                         "(1, 'M1', 'Jasmine Rice', 1, 0), (2, 'M2', 'Palm Oil', 2, 0), (3, 'M3', 'Orange Juice', 3, 0), (4, 'M4', 'Brown Rice', 1, 1), (5, 'M5', 'Lost One', 5, 0)")

        Assert.Equal({"Drink", "Food"}, Column(Sql.SearchMaterialGroup(Conn, 0), "MaterialGroupName"))
        ' Departments of the deleted group are dropped along with deleted ones; "-1" takes every
        ' group and "1" narrows to group 1.
        Assert.Equal({"Juice", "Oil", "Rice"}, Column(Sql.SearchMaterialDept(Conn, 0, "-1"), "MaterialDeptName"))
        Assert.Equal({"Oil", "Rice"}, Column(Sql.SearchMaterialDept(Conn, 0, "1"), "MaterialDeptName"))
        ' Material 5 is dropped because its department belongs to a deleted group, though neither
        ' it nor its department is marked.
        Assert.Equal({"Jasmine Rice", "Orange Juice", "Palm Oil"}, Column(Sql.SearchMaterials(Conn, 0, "-1", "-1"), "MaterialName"))
        Assert.Equal({"Jasmine Rice", "Palm Oil"}, Column(Sql.SearchMaterials(Conn, 0, "1", "-1"), "MaterialName"))
        ' A department wins over the group.
        Assert.Equal({"Orange Juice"}, Column(Sql.SearchMaterials(Conn, 0, "1", "3"), "MaterialName"))
    End Sub

    <Fact>
    Public Sub ProductPickLists_NarrowByGroupAndDepartment()
        ' Group 3 has 1 in its fourth column and group 4 in its fifth, and neither is listed.
        ' Product 4 is deleted and product 5 sits in deleted department 4.
        Dim Conn = Fresh("INSERT INTO ProductGroup VALUES (1, 'PG1', 'Meals', 0, 0), (2, 'PG2', 'Drinks', 0, 0), (3, 'PG3', 'Notes', 1, 0), (4, 'PG4', 'Old', 0, 1)",
                         "INSERT INTO ProductDept VALUES (1, 'PD1', 'Rice Dishes', 1, 0), (2, 'PD2', 'Noodles', 1, 0), (3, 'PD3', 'Tea', 2, 0), (4, 'PD4', 'Gone', 1, 1)",
                         "INSERT INTO Products VALUES (1, 'P1', 'Fried Rice', 'B', 1, 0), (2, 'P2', 'Pad Thai', 'A', 2, 0), (3, 'P3', 'Thai Tea', 'C', 3, 0), " &
                         "(4, 'P4', 'Old Dish', 'D', 1, 1), (5, 'P5', 'Lost Dish', 'E', 4, 0)")

        Assert.Equal({"Drinks", "Meals"}, Column(Sql.SearchProductGroup(Conn, 0), "ProductGroupName"))
        Assert.Equal({"Noodles", "Rice Dishes", "Tea"}, Column(Sql.SearchProductDept(Conn, 0, "-1"), "ProductDeptName"))
        Assert.Equal({"Tea"}, Column(Sql.SearchProductDept(Conn, 0, "2"), "ProductDeptName"))
        ' Products come back in the order of their fourth column, A, B, C, not by name.
        Assert.Equal({"Pad Thai", "Fried Rice", "Thai Tea"}, Column(Sql.SearchProduct(Conn, 0, "-1", "-1"), "ProductName"))
        Assert.Equal({"Pad Thai", "Fried Rice"}, Column(Sql.SearchProduct(Conn, 0, "1", "-1"), "ProductName"))
        ' Department 1 wins over group 2, as with materials.
        Assert.Equal({"Fried Rice"}, Column(Sql.SearchProduct(Conn, 0, "2", "1"), "ProductName"))
    End Sub

    <Fact>
    Public Sub DropBase_DropsTheWorkTable()
        Dim Conn = Fresh("CREATE TABLE RptWork (ID INT)")
        Dim Count = "SELECT COUNT(*) FROM information_schema.tables WHERE table_schema = DATABASE() AND table_name = 'rptwork'"
        Assert.Equal("1", New CDBUtil().List(Count, Conn).Rows(0)(0).ToString())

        ' The table name is passed as given; the count query looks it up in lowercase.
        Sql.DropBase(Conn, "RptWork")

        Assert.Equal("0", New CDBUtil().List(Count, Conn).Rows(0)(0).ToString())
    End Sub

    <Fact>
    Public Sub SearchDocumentTypeIDAddReduce_ListsTheAdjustmentTypes()
        ' No adjustment types gives empty text.
        Assert.Equal("", Sql.SearchDocumentTypeIDAddReduce(Fresh()))
        Dim Conn = Fresh("INSERT INTO DocumentType VALUES (1, 'Purchase', 'PO', 0, 0), (5, 'Adjust Add', 'AA', 1, 0), " &
                         "(7, 'Adjust Reduce', 'AR', 1, 0), (8, 'Old Adjust', 'OA', 1, 1)")

        ' Only live types with 1 in the fourth column are joined with commas, the list form that
        ' FIND_IN_SET in DisplayInventoryReport reads.
        Assert.Equal("5,7", Sql.SearchDocumentTypeIDAddReduce(Conn))
    End Sub

    <Fact>
    Public Sub SearchRefIdAdjust_GivesTheReferringLinesOfTheMaterial()
        ' Documents 20 and 21 refer to document 10 in shop 1, while document 22 refers to it in
        ' shop 2. Document 21 also has a line for material 2.
        Dim Conn = Fresh("INSERT INTO Materials (MaterialID, MaterialCode, MaterialName, MaterialDeptID) VALUES (1, 'M1', 'Rice', 1), (2, 'M2', 'Oil', 1)",
                         "INSERT INTO Document (DocumentID, ShopID, DocumentTypeID, DocumentDate, DocumentMonth, DocumentYear, DocumentNumber, ProductLevelID, DocumentIdRef, DocIdRefShopId) VALUES " &
                         "(10, 1, 3, '2026-03-01', 3, 2026, 1, 1, NULL, NULL), (21, 1, 5, '2026-03-02', 3, 2026, 2, 1, 10, 1), " &
                         "(20, 1, 5, '2026-03-03', 3, 2026, 3, 1, 10, 1), (22, 1, 5, '2026-03-04', 3, 2026, 4, 1, 10, 2)",
                         "INSERT INTO DocDetail (DocumentID, ShopID, ProductID, Qty) VALUES (10, 1, 1, 9), (20, 1, 1, 2), (21, 1, 1, 3), (21, 1, 2, 4), (22, 1, 1, 5)")

        Dim Dt = Sql.Search_Ref_Id_Adjust(Conn, 10, 1, 1)

        ' Only the material 1 lines of shop-1 referrers come back, ordered by document ID even
        ' though document 21 is dated a day earlier. Qty reads back with four decimals.
        Assert.Equal({"20", "21"}, Column(Dt, "DocumentID"))
        Assert.Equal({"2.0000", "3.0000"}, Column(Dt, "Qty"))
    End Sub
End Class
