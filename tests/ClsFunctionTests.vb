Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports POSMySQL.POSControl
Imports Xunit

''' <summary>
''' xUnit makes a new instance of the class for each test, so Func starts afresh every time.
''' </summary>
Public Class ClsFunctionTests
    Private ReadOnly Func As New ClsFunction

    Private Shared Function VendorGroups() As DataTable
        Return New ClsSql().SearchVendorGroup(Fresh("INSERT INTO VendorGroup VALUES (4, 'G4', 'Dry', 0, 0), (7, 'G7', 'Fresh', 0, 0)"), 0)
    End Function

    <Fact>
    Public Sub AddDataTableIntoCbo_FillsTheListWithAllFirst()
        Dim Cbo As New DropDownList

        ' True adds the "All" item first, with value -1, the value that DisplayInventoryReport
        ' treats as no filter.
        Func.AddDataTableIntoCbo(VendorGroups(), Cbo, "VendorGroupName", "VendorGroupID", "-1", True)

        Assert.Equal({"--  All --", "Dry", "Fresh"}, Cbo.Items.Cast(Of ListItem)().Select(Function(I) I.Text).ToArray())
        Assert.Equal({"-1", "4", "7"}, Cbo.Items.Cast(Of ListItem)().Select(Function(I) I.Value).ToArray())
    End Sub

    <Fact>
    Public Sub AddDataTableIntoCbo_PreSelectsByIndexAndByValue()
        Dim ByIndex As New DropDownList
        ' Without a list type the "1" is read as an index, and since no All item is added here,
        ' index 1 is the second group.
        Func.AddDataTableIntoCbo(VendorGroups(), ByIndex, "VendorGroupName", "VendorGroupID", "1")
        Assert.Equal("Fresh", ByIndex.SelectedItem.Text)

        Dim ByValue As New DropDownList
        ' With _TypeList.Value the text is matched against the value field, so "4" picks its group
        ' even with the All item in front.
        Func.AddDataTableIntoCbo(VendorGroups(), ByValue, "VendorGroupName", "VendorGroupID", "4", True, ClsFunction._TypeList.Value)
        Assert.Equal("Dry", ByValue.SelectedItem.Text)

        Dim ByCode As New DropDownList
        ' The value field may be the code column, and "G7" then picks group 7.
        Func.AddDataTableIntoCbo(VendorGroups(), ByCode, "VendorGroupName", "VendorGroupCode", "G7", False, ClsFunction._TypeList.Value)
        Assert.Equal("Fresh", ByCode.SelectedItem.Text)
    End Sub

    <Fact>
    Public Sub CheckNull_FormatsNumbersAndEmptiesNulls()
        Dim Conn = Fresh("INSERT INTO Materials (MaterialID, MaterialCode, MaterialName, MaterialDeptID, UnitName, LastCost) VALUES (1, 'M1', 'Rice', 1, NULL, 1234.5)")
        Dim Dt = New CDBUtil().List("SELECT UnitName, LastCost, MaterialName FROM Materials", Conn)

        Assert.Equal("", Func.CheckNull(Dt.Rows(0), "UnitName"))
        Assert.Equal("Rice", Func.CheckNull(Dt.Rows(0), "MaterialName"))
        ' The table overloads format a number with a thousands separator and two decimals and give
        ' empty text for a null; the single-value overload returns a Decimal, zero for null.
        Assert.Equal("1,234.50", Func.CheckNull(Dt, 0, "LastCost"))
        Assert.Equal("", Func.CheckNull(Dt, 0, "UnitName"))
        Assert.Equal(0D, Func.CheckNull(Dt.Rows(0)("UnitName")))
        Assert.Equal(1234.5D, Func.CheckNull(Dt.Rows(0)("LastCost")))
        Assert.Equal("1,234.50", Func.CheckNull1(Dt, "0", "LastCost"))
        Assert.Equal("Rice", Func.CheckNull1(Dt, "0", "MaterialName"))
    End Sub

    <Fact>
    Public Sub CheckForInsert_DoublesQuotesSoTheTextStores()
        Dim Conn = Fresh()
        ' Each single quote is doubled so the text can sit inside a quoted SQL literal; the stored
        ' name reads back with one quote.
        Assert.Equal("O''Brien", ClsFunction.Check_For_Insert("O'Brien"))

        Call New CDBUtil().sqlExecute("INSERT INTO Staffs VALUES (1, 1, '" & ClsFunction.Check_For_Insert("O'Brien") & "', 'Smith')", Conn)

        Assert.Equal("O'Brien Smith", New ClsSql().SearchStaffName(Conn, "1"))
    End Sub

    <Fact>
    Public Sub CheckDate_GivesMonthDayYearAndBringsBuddhistYearsBack()
        ' Month comes before day, with spaced slashes, and a year 543 ahead is brought back by
        ' 543.
        Assert.Equal("12 / 05 / 2026", Func.CheckDate(New Date(2026, 12, 5)))
        Assert.Equal("01 / 05 / 2026", Func.CheckDate(New Date(2569, 1, 5)))
    End Sub

    <Fact>
    Public Sub MessageBox_RegistersAnAlertOnThePage()
        Dim Pg As New Page

        Func.MessageBox("Saved", Pg)

        Assert.True(Pg.IsClientScriptBlockRegistered("OnLoad"))
    End Sub
End Class
