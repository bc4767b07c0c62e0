' Wraps a drop-down list in a user control that fills it from either a SQL query or a supplied
' DataSet and then preselects a value. Callers set AddDefaultItem and ActiveColumnIsPresent before
' calling one of the BindWith overloads, because Bind reads those flags when it runs. Both paths
' store the data and the wanted selection in fields and end in the shared private Bind, which
' chooses the value, text and optional active columns and applies the selection. A selection
' change in the inner list is re-raised as the control's own event.
Imports Microsoft.ApplicationBlocks.Data
Imports System.Data
Imports ECRIS.Court.Controls

Public Class _controls_wcCombo
    Inherits System.Web.UI.UserControl

    Private _activeColumnIsPresent As Boolean = False
    Private _addDefaultItem As Boolean = False
    Private _selectedValue As Object
    Private _width As Integer

    Private _BindIdColumn As String = Nothing
    Private _BindNameColumn As String = Nothing
    Private _BindActivColumn As String = Nothing

    Private _ds As DataSet

    Protected MyPage As PageBase

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        MyPage = CType(Me.Page, PageBase)
        ' A width of zero or less leaves the list's own width untouched.
        If _width > 0 Then
            combo.Width = _width
        End If
    End Sub

#Region "Properties"
    Public ReadOnly Property combo() As System.Web.UI.WebControls.DropDownList
        Get
            Return Me.DropDownList1
        End Get
    End Property

    Public WriteOnly Property AddDefaultItem() As Boolean
        Set(ByVal value As Boolean)
            _addDefaultItem = value
            ' Turning the default item off also drops any pending selection.
            If Not _addDefaultItem Then _selectedValue = Nothing
        End Set
    End Property

    Public WriteOnly Property ActiveColumnIsPresent() As Boolean
        Set(ByVal value As Boolean)
            _activeColumnIsPresent = value
        End Set
    End Property

    Public Property Width() As Integer
        Get
            Return _width
        End Get
        Set(ByVal value As Integer)
            _width = value
        End Set
    End Property

#End Region

#Region "Methods"

    Public Sub BindWithSql(ByVal Query As String, ByVal selectedValue As Object)
        ' The page is cast again here so its connection string can be reached even when binding
        ' happens before Load has set MyPage.
        MyPage = CType(Me.Page, PageBase)
        Dim putTableName(0) As String
        putTableName(0) = "dt"

        _ds = New DataSet

        ' The result is stored in a table named "dt", which Bind reads as Tables(0).
        SqlHelper.FillDataset(MyPage.ConnectionString, CommandType.Text, Query, _ds, putTableName)

        _selectedValue = selectedValue

        Bind()
    End Sub

    Public Sub BindWithSql(ByVal Query As String, ByVal selectedValue As Object, ByVal BindIdColumn As String, ByVal BindNameColumn As String, ByVal BindActivColumn As String)
        ' Column names are kept in fields, so they also apply to later binds on this instance that
        ' use the shorter overloads.
        _BindIdColumn = BindIdColumn
        _BindNameColumn = BindNameColumn
        _BindActivColumn = BindActivColumn
        BindWithSql(Query, selectedValue)
    End Sub

    Public Sub BindWithDataSet(ByVal dsCombo As DataSet, ByVal selectedValue As Object)

        _ds = dsCombo

        _selectedValue = selectedValue
        Bind()
    End Sub

    Public Sub BindWithDataSet(ByVal dsCombo As DataSet, ByVal selectedValue As Object, ByVal BindIdColumn As String, ByVal BindNameColumn As String, ByVal BindActivColumn As String)
        _BindIdColumn = BindIdColumn
        _BindNameColumn = BindNameColumn
        _BindActivColumn = BindActivColumn
        BindWithDataSet(dsCombo, selectedValue)
    End Sub

    Private Sub Bind()

        ' Nothing becomes an empty string, which is not numeric, so it is cleared. For example,
        ' "42" is kept, "abc" is cleared, and the string "0" is cleared by the next test.
        If Not IsNumeric(CStr(_selectedValue)) Then
            _selectedValue = Nothing
        ElseIf (_selectedValue.Equals(String.Empty) Or _selectedValue.Equals("0")) Then
            _selectedValue = Nothing
        End If

        DropDownList1.AddDefaultOption = _addDefaultItem

        DropDownList1.AddDefaultInactiveOption = _activeColumnIsPresent

        DropDownList1.DataSource = _ds.Tables(0)

        ' Unless both names are set, columns 0, 1 and 2 are used by position as the value, text
        ' and active flag.
        If (_BindIdColumn IsNot Nothing) And (_BindNameColumn IsNot Nothing) Then
            DropDownList1.DataValueField = _ds.Tables(0).Columns.Item(_BindIdColumn).ColumnName
            DropDownList1.DataTextField = _ds.Tables(0).Columns.Item(_BindNameColumn).ColumnName
            If _activeColumnIsPresent And _BindActivColumn IsNot Nothing Then
                DropDownList1.DataActiveField = _ds.Tables(0).Columns.Item(_BindActivColumn).ColumnName
            End If
        Else
            DropDownList1.DataValueField = _ds.Tables(0).Columns.Item(0).ColumnName
            DropDownList1.DataTextField = _ds.Tables(0).Columns.Item(1).ColumnName
            If _activeColumnIsPresent Then
                DropDownList1.DataActiveField = _ds.Tables(0).Columns.Item(2).ColumnName
            End If
        End If

        DropDownList1.DataBind()

        ' Builds a pipe-delimited list of column 0 values, so rows 3 and 7 give "|3|7|". Searching
        ' for "|7|" then matches whole values only, and 7 cannot match 17.
        Dim sCheck = "|"
        For Each dr As DataRow In _ds.Tables(0).Rows
            sCheck += dr.Item(0).ToString() & "|"
        Next

        If IsNothing(_selectedValue) Then

        ElseIf (InStr(sCheck, "|" & CStr(_selectedValue) & "|") > 0) Then
            DropDownList1.SelectedValue = CStr(_selectedValue)

        Else
            ' A value that is not in the rows falls back to the first item instead of being
            ' assigned as SelectedValue.
            DropDownList1.SelectedIndex = 0
        End If

    End Sub

#End Region

#Region "Event"

    Protected Sub DropDownList1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DropDownList1.SelectedIndexChanged
        ' Passes the inner list as the sender, so handlers receive DropDownList1 rather than this
        ' control.
        RaiseEvent SelectedIndexChanged(sender, e)
    End Sub

    Public Event SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)

#End Region

End Class
