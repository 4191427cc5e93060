Imports POSMySQL.POSControl
Imports MySql.Data.MySqlClient
Imports CostingClass.pRoMiSeCosting

''' <summary>
''' Each search builds its SQL by joining text onto a fixed base query, adds optional filters, and
''' passes the text with the caller's open connection to Dbutil.List, which returns the rows as a
''' DataTable. For many of the ID filters, -1 means no filter.
''' </summary>
Public Class ClsSql
    ''' <summary>
    ''' Runs the queries for this class: List for queries that return rows and sqlExecute for the
    ''' DROP statement.
    ''' </summary>
    Dim Dbutil As New CDBUtil
    Dim ClsFunc As New ClsFunction
    Dim ClsCost As New CostClass

    ''' <summary>
    ''' Stays 0 until SearchYearSetting runs, so ChangeHeader prints the stored year unless that is
    ''' called first.
    ''' </summary>
    Public YearSetting As Integer
    Public Enum GroupBy
        ByVendor = 1
        ByDocNo = 2
        ByDate = 3
        ByLocation = 4
        ByDescription = 5
    End Enum

    Public Enum TranFer
        TranIn = 1
        TranOut = 2
    End Enum

    ''' <summary>
    ''' The integer literal 2 is stored as the text "2". Only the Status setter below changes it.
    ''' </summary>
    Private StatusId As String = 2 ''''''ดึงปกติ ดึงเอกสารทุกใบ

    ''' <summary>
    ''' Write-only, so callers can set StatusId through this property but cannot read it back.
    ''' </summary>
    Public WriteOnly Property Status() As String
        Set(ByVal value As String)
            StatusId = value
        End Set
    End Property

    ''' <summary>
    ''' Gives the digits of a whole number, or the word NULL for anything else. For example, "12"
    ''' stays 12, while "" or "12a" becomes NULL. A comparison with NULL matches no row.
    ''' </summary>
    Private Shared Function SqlNumber(ByVal Value As String) As String
        Dim Number As Long
        ' TryParse with default styles accepts a leading sign and surrounding spaces, so " -5 "
        ' gives -5. Reformatting drops leading zeros, so "007" becomes 7.
        If Long.TryParse(Value, Number) Then
            Return Number.ToString()
        End If
        Return "NULL"
    End Function

    ''' <summary>
    ''' Escapes text placed between single quotes in the LIKE filters below. The callers add the
    ''' quotes and the wildcards. A Nothing value throws here.
    ''' </summary>
    Private Shared Function SqlText(ByVal Value As String) As String
        ' MySQL reads backslash as an escape inside string literals by default, so both it and the
        ' quote are doubled. A % or _ in the value is left alone and still acts as a LIKE
        ' wildcard.
        Return Value.Replace("\", "\\").Replace("'", "''")
    End Function
#Region "Sql Search Data"

    ''' <summary>
    ''' Builds a document code from one row of Dt. Any failure inside the Try gives a single space
    ''' instead of an exception, for example a missing column, a DBNull field or a Row outside the
    ''' table.
    ''' </summary>
    Public Function ChangeHeader(ByVal Dt As DataTable, ByVal Row As Integer) As String
        Try
            Dim Header As String
            Dim TMonth As String = Dt.Rows(Row).Item("DocumentMonth")
            Dim TYear As Integer = Dt.Rows(Row).Item("DocumentYear")
            Dim TNum As String = Dt.Rows(Row).Item("DocumentNumber")

            ' Months 10 to 12 already have two digits.
            If TMonth < 10 Then
                TMonth = "0" & TMonth
            End If

            ' Left-pads the number to six digits. Longer numbers stay as they are.
            If TNum.Length < 6 Then For iNum = 0 To 6 - TNum.Length - 1 : TNum = "0" & TNum : Next
            ' + binds tighter than &, so the year and YearSetting are added as numbers before
            ' joining. For example, month 7, number 123 and year Y give the header, then "07",
            ' then Y + YearSetting, then "/000123".
            Header = Dt.Rows(Row).Item("DocumenttypeHeader") & TMonth & TYear + YearSetting & "/" & TNum

            Return Header

        Catch ex As Exception
            ' Callers must treat a single space as "no header", because no exception leaves this
            ' method.
            Return " "

        End Try

    End Function
    ''' <summary>
    ''' Same steps as the DataTable overload, but the fields are read straight from Dr. Any failure
    ''' gives the same single space.
    ''' </summary>
    Public Function ChangeHeader(ByVal Dr As DataRow) As String
        Try
            Dim Header As String
            Dim TMonth As String = Dr("DocumentMonth")
            Dim TYear As Integer = Dr("DocumentYear")
            Dim TNum As String = Dr("DocumentNumber")

            If TMonth < 10 Then
                TMonth = "0" & TMonth
            End If

            If TNum.Length < 6 Then For iNum = 0 To 6 - TNum.Length - 1 : TNum = "0" & TNum : Next
            ' YearSetting is read at call time. A header built before SearchYearSetting has run
            ' adds 0 to the stored year.
            Header = Dr("DocumenttypeHeader") & TMonth & TYear + YearSetting & "/" & TNum

            Return Header

        Catch ex As Exception
            Return " "

        End Try

    End Function
    ''' <summary>
    ''' Reads the first row of Property, sets YearSetting to 543 or 0, and returns that value as
    ''' text, such as "543" or "0". If Property has no row it returns "".
    ''' </summary>
    Public Function SearchYearSetting(ByVal ObjConn As MySqlConnection) As String
        Dim Dt As New DataTable
        Dim sql As String = " Select YearSetting From Property "
        Dt = Dbutil.List(sql, ObjConn)
        If Dt.Rows.Count > 0 Then
            ' 1 selects Buddhist-era display, which runs 543 years ahead of the stored year.
            If Dt.Rows(0).Item(0) = 1 Then
                YearSetting = 543 'เมือ่ตั้งค่าให้แสดงปี พ.ศ. จะได้ค่า 1 
            Else
                YearSetting = 0
            End If
        Else
            ' With no Property row, YearSetting keeps its previous value.
            Return ""
        End If

        Return YearSetting
    End Function
    ''' <summary>
    ''' Returns DatabaseName and IpAddress for the rows whose ProductLevelID matches. An unknown ID
    ''' gives no rows.
    ''' </summary>
    Public Function Search_Ip_And_Base(ByVal ObjConn As MySqlConnection, ByVal ProLevelID As Integer) As DataTable
        Dim sql As String
        sql = "select DatabaseName,IpAddress " & _
              " From  ProductLevel  " & _
              " where(ProductLevelID =" & ProLevelID & ")"
        Return Dbutil.List(sql, ObjConn)

    End Function
    ''' <summary>
    ''' Returns the IpAddress of the first matching product level as text.
    ''' </summary>
    Public Function SearchIP_ProLevel(ByVal Objconn As MySqlConnection, ByVal ProductLevelID As Integer) As String
        Dim sql As String
        Dim Dt As DataTable

        sql = "select IpAddress " & _
            " From  ProductLevel  " & _
            " where(ProductLevelID =" & ProductLevelID & ")"

        Dt = New DataTable
        Dt = Dbutil.List(sql, Objconn)
        If Dt.Rows.Count > 0 Then
            Return Dt.Rows(0).Item(0)
        Else
            ' The Integer -1 comes back as the text "-1".
            Return -1
        End If

    End Function
    ''' <summary>
    ''' Lists the product levels that the staff member's role may reach for inventory (Isinv='1'),
    ''' in ProductLevelOrder. A StaffID that is not a whole number becomes NULL and matches no
    ''' staff.
    ''' </summary>
    Public Function SearchProLevelID(ByVal ObjConn As MySqlConnection, ByVal StaffID As String, ByVal NotProLevelID As String) As DataTable
        Dim sql As String = "select p.ProductLevelId,p.ProductLevelName " & _
                            "From Staffs s left outer join StaffRoleAccessInventory st " & _
                            "on st.StaffRoleID=s.StaffRoleid " & _
                            "inner  join ProductLevel p on st.ProductLevelID=p.ProductLevelId " & _
                            "where(StaffID =" & SqlNumber(StaffID) & " and Isinv='1')"


        ' This is a text comparison against "-1". A level given here is left out of the list.
        If NotProLevelID > "-1" Then
            ' If NotProLevelID is not a whole number, SqlNumber gives NULL. Then "<>NULL" is never
            ' true, and the whole list comes back empty.
            sql += " and p.ProductLevelID<>" & SqlNumber(NotProLevelID)
        End If

        ' ORDER BY goes last because filters are added to the WHERE clause above it.
        sql += " Order By ProductLevelOrder "

        Return Dbutil.List(sql, ObjConn)
    End Function
    ''' <summary>
    ''' Lists undeleted vendor groups ordered by name. Each row carries its group's ShopID.
    ''' </summary>
    Public Function SearchVendorGroup(ByVal ObjConn As MySqlConnection, ByVal ShopID As Integer) As DataTable
        Dim sql As String = " Select VendorGroupID,VendorGroupCode,VendorGroupName,ShopID from VendorGroup " & _
                            " Where deleted=0 " & _
                            " Order by VendorGroupName "
        Return Dbutil.List(sql, ObjConn)
    End Function
    Public Function SearchVendor(ByVal ObjConn As MySqlConnection, ByVal VendorGroupID As Integer, ByVal ShopID As Integer, Optional ByVal VendorId As Integer = -1) As DataTable
        ' The WHERE clause needs vg.deleted=0, and a vendor with no matching group row has NULL
        ' there. So despite the outer join, only vendors in an undeleted group are returned.
        Dim sql As String = " Select distinct v.VendorID,v.VendorCode,v.VendorName " & _
                            "From Vendors v left outer join VendorGroup vg on v.VendorGroupid=vg.VendorGroupid " & _
                            " Where v.Deleted=0" & _
                            " and vg.deleted=0 "
        ' -1 for either ID means no filter.
        If VendorGroupID > -1 Then
            sql += " And v.VendorGroupID=" & VendorGroupID
        End If

        If VendorId > -1 Then
            sql += " And v.Vendorid=" & VendorId
        End If
        sql += " Order By v.VendorName "

        Return Dbutil.List(sql, ObjConn)
    End Function
    Public Function SearchVendorShopID(ByVal objCnn As MySqlConnection, ByVal VendorID As Integer) As Integer
        Dim sql As String
        Dim Dt As DataTable

        Select Case VendorID
            ' -1 is passed through without a query. An unknown vendor also gives -1.
            Case -1
                Return -1
            Case Else
                sql = "select ShopID from vendors "
                sql &= " where VendorID=" & VendorID
                Dt = Dbutil.List(sql, objCnn)
                If Dt.Rows.Count > 0 Then
                    ' The ShopID of the first matching vendor, returned as an Integer.
                    Return Dt.Rows(0).Item("ShopID")
                Else
                    Return -1
                End If
        End Select

    End Function

    ''' <summary>
    ''' Looks up the shop that owns a vendor group.
    ''' </summary>
    Public Function SearchVendorShopIDByVendorGroup(ByVal objcnn As MySqlConnection, ByVal VendorGroupID As Integer) As Integer
        Dim sql As String
        Dim Dt As DataTable

        sql = "select ShopID from vendorgroup where VendorGroupID =" & VendorGroupID
        Dt = Dbutil.List(sql, objcnn)
        ' The group must exist. With no row, Rows(0) throws.
        Return Dt.Rows(0).Item("ShopID")

    End Function
    Public Function SearchVendorByID(ByVal ObjConn As MySqlConnection, ByVal VendorGroupID As Integer, ByVal ShopID As Integer, ByVal VendorCode As String, ByVal OrderBy As Integer, ByVal SelLike As Integer) As DataTable
        ' The join also matches shopid, so a vendor pairs only with its group row in the same
        ' shop. Together with vg.deleted=0 in the WHERE clause, this drops vendors that have no
        ' such row.
        Dim sql As String = " Select vg.VendorGroupName,v.VendorGroupid,v.VendorID,v.VendorCode,v.VendorName " & _
                            "From Vendors v left outer join VendorGroup vg on v.VendorGroupid=vg.VendorGroupid and v.shopid=vg.shopid" & _
                            " Where v.Deleted=0" & _
                            " and vg.deleted=0 "
        If VendorGroupID > -1 Then
            sql += " And v.VendorGroupID=" & VendorGroupID
        End If
        ' An empty code adds no pattern. Then every vendor that passes the group filter is
        ' returned.
        If VendorCode <> "" Then
            ' Here 0 is ends-with, 1 is starts-with and 2 is contains. Any other value adds no
            ' code filter.
            Select Case SelLike
                Case 0
                    ' For example, code "AB" gives like '%AB', which matches "XAB" but not "ABX".
                    sql += " And v.VendorCode like '%" + SqlText(VendorCode) + "'"
                Case 1
                    sql += " And v.VendorCode like '" + SqlText(VendorCode) + "%'"
                Case 2
                    sql += " And v.VendorCode like '%" + SqlText(VendorCode) + "%'"
            End Select
        End If
        ' Any other value leaves the rows unordered.
        Select Case OrderBy
            ' Each choice ends with further columns that order the rows whose first column is
            ' equal.
            Case 0
                sql += " Order By v.VendorCode,v.VendorName,vg.vendorGroupName "
            Case 1
                sql += " Order By v.VendorName,v.VendorCode,vg.vendorGroupName "
            Case 2
                sql += " Order By vg.vendorGroupName,v.VendorName,v.VendorID "
        End Select
        Return Dbutil.List(sql, ObjConn)
    End Function

    Public Function SearchVendorByName(ByVal ObjConn As MySqlConnection, ByVal VendorGroupID As Integer, ByVal ShopID As Integer, ByVal VendorName As String, ByVal OrderBy As Integer, ByVal SelLike As Integer) As DataTable
        ' Unlike SearchVendorByID, this join ignores shopid, so a vendor pairs with any group row
        ' that has its VendorGroupid.
        Dim sql As String = " Select vg.VendorGroupName,v.VendorGroupid,v.VendorID,v.VendorCode,v.VendorName " & _
                            "From Vendors v left outer join VendorGroup vg on v.VendorGroupid=vg.VendorGroupid " & _
                            " Where v.Deleted=0" & _
                            " and vg.deleted=0 "
        If VendorGroupID > -1 Then
            sql += " And v.VendorGroupID=" & VendorGroupID
        End If
        If VendorName <> "" Then
            ' Unlike SearchVendorByID, 0 is starts-with and 1 is ends-with here.
            Select Case SelLike
                Case 0
                    ' For example, name "Co" gives like 'Co%', which matches "Cola" but not
                    ' "Taco".
                    sql += " And v.Vendorname like '" + SqlText(VendorName) + "%'"
                Case 1
                    sql += " And v.VendorName like '%" + SqlText(VendorName) + "'"
                Case 2
                    sql += " And v.VendorName like '%" + SqlText(VendorName) + "%'"
            End Select
        End If
        ' Uses the same three orderings as SearchVendorByID. Any other value leaves the rows
        ' unordered.
        Select Case OrderBy
            Case 0
                sql += " Order By v.VendorCode,v.VendorName,vg.vendorGroupName "
            Case 1
                sql += " Order By v.VendorName,v.VendorCode,vg.vendorGroupName "
            Case 2
                sql += " Order By vg.vendorGroupName,v.VendorName,v.VendorID "
        End Select
        Return Dbutil.List(sql, ObjConn)
    End Function

    Public Function SearchMaterialGroup(ByVal ObjConn As MySqlConnection, ByVal ShopID As Integer) As DataTable
        ' Lists undeleted material groups by name.
        Dim sql As String = " Select MaterialGroupID,MaterialGroupCode,MaterialGroupName From MaterialGroup " & _
                            " Where deleted=0 " & _
                            " Order by MaterialGroupName "
        Return Dbutil.List(sql, ObjConn)
    End Function
    Public Function SearchMaterialDept(ByVal ObjConn As MySqlConnection, ByVal Shopid As Integer, ByVal MaterialGroupID As String) As DataTable
        ' The comma join is an inner join, so a department is listed only if its group exists and
        ' is undeleted.
        Dim sql As String = " Select md.MaterialDeptID,md.MaterialDeptCode,md.MaterialDeptname From MaterialDept md,MaterialGroup mg " & _
                            " Where md.Deleted=0 " & _
                            " and mg.MaterialGroupID=md.MaterialGroupID" & _
                            " And mg.Deleted=0"


        ' The string is compared as a number, so "-1" means every group and non-numeric text
        ' throws.
        If MaterialGroupID > -1 Then
            ' For example, MaterialGroupID "4" adds "And md.MaterialGroupID=4".
            sql += " And md.MaterialGroupID=" & SqlNumber(MaterialGroupID)
        End If
        sql += " Order by md.MaterialDeptName "
        Return Dbutil.List(sql, ObjConn)
    End Function
    Public Function SearchMaterials(ByVal ObjConn As MySqlConnection, ByVal ShopID As Integer, ByVal MaterialGroupID As String, ByVal MaterialDeptID As String) As DataTable
        ' A material is listed only when both its department and that department's group exist and
        ' are undeleted.
        Dim sql As String = " Select m.MaterialId,m.MaterialCode,m.Materialname From Materials m,MaterialDept md,MaterialGroup mg " & _
                            " where m.deleted=0 and md.MaterialDeptid=m.MaterialDeptid" & _
                            " and md.Deleted=0 " & _
                            " And md.MaterialGroupid=mg.MaterialGroupid And mg.Deleted=0 "

        ' A department ID wins. The group filter applies only when the department is -1.
        If MaterialDeptID > -1 Then
            sql += " And md.MaterialDeptid=" & SqlNumber(MaterialDeptID)
        ElseIf MaterialGroupID > -1 Then
            sql += " And mg.MaterialGroupid=" & SqlNumber(MaterialGroupID)
        End If

        sql += " Order By m.MaterialName"
        Return Dbutil.List(sql, ObjConn)
    End Function
    Public Function SearchProductGroup(ByVal objConn As MySqlConnection, ByVal ShopID As Integer) As DataTable
        Dim sql As String
        ' Groups flagged Iscomment are left out, as are deleted ones.
        sql = "select ProductGroupID,ProductGroupCode,ProductGroupName from productgroup " & _
            " where deleted = 0 and Iscomment = 0" & _
            " order by Productgroupname"
        Return Dbutil.List(sql, objConn)
    End Function
    Public Function SearchProductDept(ByVal objConn As MySqlConnection, ByVal ShopID As Integer, ByVal ProductGroupID As String) As DataTable
        Dim sql As String
        sql = "select pd.ProductDeptID,pd.ProductDeptCode,pd.ProductDeptName from productdept pd, productgroup pg" & _
            " where pg.productgroupid = pd.productgroupid" & _
            " And pd.deleted = 0" & _
            " And pg.deleted = 0 "

        ' "-1" lists departments of every undeleted group. Text that is not numeric throws in this
        ' comparison.
        If ProductGroupID > -1 Then
            sql += " and pg.ProductGroupID=" & SqlNumber(ProductGroupID)
        End If
        sql += " order by pd.productdeptname"
        Return Dbutil.List(sql, objConn)

    End Function
    Public Function SearchProduct(ByVal objConn As MySqlConnection, ByVal ShopID As Integer, ByVal ProductGroupID As String, ByVal ProductDeptID As String) As DataTable
        Dim sql As String
        ' A product is listed only when its department and group both exist and are undeleted.
        sql = "select p.ProductID,p.ProductCode,p.ProductName from products p, productdept pd, productgroup pg" & _
            " where p.Deleted = 0" & _
            " And p.ProductDeptID = pd.ProductDeptID " & _
            " And pd.Deleted = 0" & _
            " And pd.ProductGroupID = pg.ProductGroupID" & _
            " And pg.Deleted = 0"


        ' A department ID wins. The group filter applies only when the department is -1.
        If ProductDeptID > -1 Then
            sql += " and pd.productdeptid=" & SqlNumber(ProductDeptID)
        ElseIf ProductGroupID > -1 Then
            sql += " and pg.ProductGroupID=" & SqlNumber(ProductGroupID)
        End If

        sql += " order by p.ProductName1"
        Return Dbutil.List(sql, objConn)

    End Function

    ''' <summary>
    ''' Removes a report's work table. If Exists makes the call do nothing when the table is already
    ''' gone.
    ''' </summary>
    Public Sub DropBase(ByVal ObjConn As MySqlConnection, ByVal ReportName As String)
        ' ReportName is placed unquoted as the table name, so it must be a plain identifier.
        Dim sql As String = " Drop Table If Exists " & ReportName & ";"
        Dbutil.sqlExecute(sql, ObjConn)
    End Sub

    Public Function SearchStaffName(ByVal ObjConn As MySqlConnection, ByVal StaffID As String) As String
        Dim sql As String
        Dim Dt As New DataTable


        ' A StaffID that is not a whole number gives "StaffID=NULL", which finds no row. The
        ' method then returns its single space.
        sql = " Select StaffFirstName,StafflastName  From Staffs Where StaffID=" & SqlNumber(StaffID)

        Dt = Dbutil.List(sql, ObjConn)

        If Dt.Rows.Count > 0 Then
            ' First and last name joined with one space. For example, "Ann" and "Lee" give "Ann
            ' Lee".
            Return Dt.Rows(0).Item(0) & " " & Dt.Rows(0).Item(1)
        Else
            ' A single space, not an empty string, when the staff ID is not found.
            Return " "
        End If

    End Function
    ''' <summary>
    ''' Gathers the IDs of undeleted document types flagged IsAddReduceDoc into one comma-separated
    ''' string.
    ''' </summary>
    Public Function SearchDocumentTypeIDAddReduce(ByVal ObjCnn As MySqlConnection) As String
        Dim DtDocumentType As New DataTable
        Dim CommaSQL As String = ""

        ' Grouping by the ID keeps each type once in the list.
        Dim sql As String = "select DocumentTypeID from documenttype where IsAddReduceDoc=1 and Deleted=0 group by DocumentTypeID"
        DtDocumentType = Dbutil.List(sql, ObjCnn)

        If DtDocumentType.Rows.Count > 0 Then
            For j = 0 To DtDocumentType.Rows.Count - 1

                ' The first ID starts the list and each later one gets a comma before it, so the
                ' text never starts or ends with a comma.
                If CommaSQL = "" Then
                    CommaSQL = DtDocumentType.Rows(j).Item("DocumentTypeID").ToString
                Else
                    CommaSQL &= "," & DtDocumentType.Rows(j).Item("DocumentTypeID").ToString
                End If
            Next

            ' Comma-separated IDs such as "3,7,9". The result is empty when no type is marked.
            Return CommaSQL
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Returns the detail lines for one product from documents that point back to DocID in ShopID.
    ''' The inner join with Materials keeps only lines whose ProductId is a material.
    ''' </summary>
    Public Function Search_Ref_Id_Adjust(ByVal ObjConn As MySqlConnection, ByVal DocID As Integer, ByVal ShopID As Integer, ByVal ProductId As Integer) As DataTable

        ' dd.* returns every DocDetail column. The rows are ordered by referencing document and
        ' then by shop.
        Dim sql As String = " Select dd.*  From Document as d inner join DocDetail as dd on d.Documentid=dd.Documentid and d.ShopId=dd.ShopId " & _
                               "Inner join  Materials as m on m.materialid=dd.ProductId " & _
                               " Where d.DocumentIdRef=" & DocID & " And d.DocIdRefShopId=" & ShopID & _
                               " And dd.ProductId=" & ProductId & _
                               " Order by d.documentId ,d.ShopId "

        Return Dbutil.List(sql, ObjConn)
    End Function
#End Region

End Class
