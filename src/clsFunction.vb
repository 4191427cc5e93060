' Helpers for Web Forms pages that fill DropDownLists from a DataTable, turn DBNull fields into
' empty strings or zero, format numbers and dates as text, double quotes for SQL text and raise a
' browser alert. AddDataTableIntoCbo binds the list first, then can call AddFieldDataInCbo to put
' an "All" item at position 0, and then picks the selected item.
Imports System.Data
Imports System.Web.UI

Public Class ClsFunction

    Public Enum _TypeList
        Index = 0
        Value = 1
    End Enum
    Public Sub AddDataTableIntoCbo(ByVal Dt As DataTable, ByRef Cbo As System.Web.UI.WebControls.DropDownList, ByVal TxtField As String, ByVal IDField As String, ByVal List As String, Optional ByVal AddAll As Boolean = False, Optional ByVal TypeList As _TypeList = _TypeList.Index)
        'เอาข้อมูลจาก DataTable ใส่ ComboBox

        'ByVal List เอาไปใส่ใน Value List  ความหมายคือ ให้ Cbo ไหนถูกเลือก

        Cbo.Items.Clear()

        Cbo.DataTextField = TxtField
        Cbo.DataValueField = IDField
        Cbo.DataSource = Dt
        Cbo.DataBind()
        ' The All item is inserted after DataBind so the bind does not wipe it out; being at
        ' position 0, it shifts every bound item down one index, so in index mode List "0" selects
        ' "--  All --".
        If AddAll = True Then
            AddFieldDataInCbo(Cbo, "--  All --", "-1", 0, False)
        End If
        If Cbo.Items.Count > 0 Then
            ' -1 selects nothing. A value that is not a number, as value mode may hold, is selected
            ' as it is.
            If Not IsNumeric(List) OrElse List > -1 Then
                Select Case TypeList
                    Case _TypeList.Index
                        Cbo.SelectedIndex = List

                    Case _TypeList.Value
                        Cbo.SelectedValue = List

                End Select
            End If
        End If

    End Sub
    Public Sub AddFieldDataInCbo(ByRef Cbo As System.Web.UI.WebControls.DropDownList, ByVal TxtField As String, ByVal Id As String, ByVal Pos As Integer, ByVal SetFirst As Boolean)

        ' Inserting a plain string makes the item's value equal its text, so the next line
        ' replaces that value with Id.
        Cbo.Items.Insert(Pos, TxtField)
        Cbo.Items(Pos).Value = Id
        If SetFirst = True Then
            Cbo.SelectedIndex = 0
        End If

    End Sub
    Public Function CheckNull(ByVal Dr As DataRow, ByVal Field As String) As String
        If IsDBNull(Dr.Item(Field)) Then
            Return ""
        Else
            Return Dr.Item(Field)
        End If
    End Function
    ''' <summary>
    ''' Numeric values are shown with thousands separators and two decimals, so 1234.5 becomes
    ''' "1,234.50".
    ''' </summary>
    Public Function CheckNull(ByVal dt As DataTable, ByVal Row As Integer, ByVal Field As String) As String
        If IsDBNull(dt.Rows(Row).Item(Field)) Then
            Return ""
        Else
            If IsNumeric(dt.Rows(Row).Item(Field)) Then
                Return Format(dt.Rows(Row).Item(Field), "#,##0.00")
            Else
                Return dt.Rows(Row).Item(Field)
            End If

        End If
    End Function
    ''' <summary>
    ''' DBNull gives 0; any other value is converted implicitly to Decimal.
    ''' </summary>
    Public Function CheckNull(ByVal iObject As Object) As Decimal
        If IsDBNull(iObject) Then
            Return 0.00
        Else
            Return iObject
        End If
    End Function
    Public Function CheckNull1(ByVal dt As DataTable, ByVal Row As String, ByVal field As String) As String
        Dim AcrreditAmount As Decimal
        AcrreditAmount = 0.00
        If IsDBNull(dt.Rows(Row).Item(field)) Then
            Return ""
        Else
            If IsNumeric(dt.Rows(Row).Item(field)) Then
                ' The value is held as a Decimal before formatting, so a numeric string such as
                ' "1234.5" also gives "1,234.50".
                AcrreditAmount = dt.Rows(Row).Item(field)
                Return Format(AcrreditAmount, "#,##0.00")
            Else
                Return dt.Rows(Row).Item(field)
            End If

        End If
    End Function
    Shared Function Check_For_Insert(ByVal Str As String) As String
        ' Doubling single quotes lets the text sit inside a quoted SQL literal, so O'Neil becomes
        ' O''Neil.
        Str = Str.Replace("'", "''")
        Return Str
    End Function
    Public Function CheckDate(ByVal iDate As Date) As String
        Dim iYear As Integer = iDate.Year
        ' Years above 2500 are taken as Buddhist Era and moved back 543 years, so 2567 becomes
        ' 2024 and the result reads like "03 / 07 / 2024".
        If iYear > 2500 Then
            iYear = iYear - 543
        End If
        Return Format(iDate.Month, "00") & " / " & Format(iDate.Day, "00") & " / " & iYear
    End Function
    Public Sub MessageBox(ByVal msg As String, ByVal page As Object)
        ' Registration uses the fixed key "OnLoad", so only the first alert registered on a page
        ' during one request is kept.
        page.RegisterClientScriptBlock("OnLoad", "<SCRIPT>alert('" & msg & "');</SCRIPT>")
    End Sub
End Class
