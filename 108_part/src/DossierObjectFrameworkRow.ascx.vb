' One row of a repeating list of rows. It fills two drop-downs from datasets cached in the page's
' _ViewState, and keeps the row's flags and values in hidden fields, text boxes and labels. It
' raises AssociationValueChanged so the container can add or remove rows. Changing the association
' type posts back, and the handler either asks for a new row, asks to remove the last one, or
' restores the previous choice. The search button queries v_N_ObjectAttributes with the filled
' boxes as filters and lists the matches in a repeater. Choosing a result copies that record into
' the row and clears the list, while uxRowIndex's rowspan follows the number of lines shown.
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports VI.BaseEntities.Enums
Imports Utilities

Partial Class _controls_Executions_DossierObjectFrameworkRow
    Inherits UserControl
    Implements IPostBackEventHandler


    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)

        ' utils is a plain field and is not kept across postbacks, so it is rebuilt on every load
        ' before the list fills below use it.
        Utils = New ExecutionsUtils(Page)

        Dim o As DataSet = Nothing
        ' Only an empty list is filled, so a list restored on postback keeps its items and its
        ' selection.
        If uxActNormativList.Items.Count = 0 Then
            ' The dataset is cached under a fixed key on the page, so every row of this type
            ' shares one copy, and loads that find the key skip GetListOfActNormativ.
            If DirectCast(Page, PageBase)._ViewState("MYActNormativLIST") Is Nothing Then
                o = utils.GetListOfActNormativ()
                ' The placeholder with value 0 goes in before caching, so the cached copy already
                ' holds it and it is added only once. Value 0 is the "nothing chosen" value that
                ' _ActNormativ > 0 relies on.
                Dim row As DataRow = o.Tables(0).NewRow
                row("value") = 0
                row("text") = utils.SELECTION_FIRST_ITEM_TEXT
                o.Tables(0).Rows.InsertAt(row, 0)
                DirectCast(Page, PageBase)._ViewState("MYActNormativLIST") = o
            Else
                o = DirectCast(Page, PageBase)._ViewState("MYActNormativLIST")
            End If
            uxActNormativList.DataSource = o
            uxActNormativList.DataTextField = "text"
            uxActNormativList.DataValueField = "value"
        End If

        ' Same caching pattern. Here the 0 placeholder is the "no association" value tested in
        ' uxAssociationTypeList_SelectedIndexChanged.
        If uxAssociationTypeList.Items.Count = 0 Then
            If DirectCast(Page, PageBase)._ViewState("MYObjectAssociationTypeLIST") Is Nothing Then
                o = utils.GetListOfObjectAssociationType()
                Dim row As DataRow = o.Tables(0).NewRow
                row("value") = 0
                row("text") = utils.SELECTION_FIRST_ITEM_TEXT
                o.Tables(0).Rows.InsertAt(row, 0)
                DirectCast(Page, PageBase)._ViewState("MYObjectAssociationTypeLIST") = o
            Else
                o = DirectCast(Page, PageBase)._ViewState("MYObjectAssociationTypeLIST")
            End If
            uxAssociationTypeList.DataSource = o
            uxAssociationTypeList.DataTextField = "text"
            uxAssociationTypeList.DataValueField = "value"
        End If
        ' Each change of association type posts back at once, so the change handler runs on that
        ' round trip.
        uxAssociationTypeList.AutoPostBack = True

        uxSearchButton.Text = Global.Resources.GlobalResources.search


    End Sub
#Region "Interface Implementations"
    ''' <summary>
    ''' Listeners get the row's ID, the selected association ID, the row's position in its parent,
    ''' the row itself and the requested change type.
    ''' </summary>
    Public Event AssociationValueChanged As EventHandler(Of AssociationTypeChangedEventArgs)

    ''' <summary>
    ''' The event argument is ignored: the event tells of this row and asks no change of the rows.
    ''' </summary>
    Public Sub RaisePostBackEvent(ByVal eventArgument As String) Implements System.Web.UI.IPostBackEventHandler.RaisePostBackEvent
        ' Nothing given for the enum parameter becomes the enum's zero value.
        OnAssociationValueChanged(GetEventArgs(Me, Nothing))
    End Sub

    Protected Sub OnAssociationValueChanged(ByVal e As AssociationTypeChangedEventArgs)
        RaiseEvent AssociationValueChanged(Me, e)
    End Sub

    ''' <summary>
    ''' Examples: a lone row (HasSiblingRow False) set to type 3 raises AddRow. A row with a sibling
    ''' that is not penult set to 0 gets its old value back and raises nothing. A penult row set to
    ''' 0 raises RemoveLastRow. SelectedValue is compared with 0 through VB's implicit conversion,
    ''' so the placeholder's "0" matches.
    ''' </summary>
    Protected Sub uxAssociationTypeList_SelectedIndexChanged(sender As Object, e As EventArgs) Handles uxAssociationTypeList.SelectedIndexChanged
        If Not HasSiblingRow And Not uxAssociationTypeList.SelectedValue = 0 Then
            'add row
            Me.OnAssociationValueChanged(Me.GetEventArgs(Me, OFChangeType.AddRow))
        End If

        ' The previous value is written only by the _TipAsociere setter, so this returns the list
        ' to the last value set from code.
        If HasSiblingRow And Not IsPenult And uxAssociationTypeList.SelectedValue = 0 Then
            'prevent change the Sibling Type
            uxAssociationTypeList.SelectedValue = uxAssociationTypeListPreviousValue.Value
        End If


        If IsPenult And uxAssociationTypeList.SelectedValue = 0 Then
            'removing last row, this row will be removed with all his sibling
            Me.OnAssociationValueChanged(Me.GetEventArgs(Me, OFChangeType.RemoveLastRow))

        End If

    End Sub

    ''' <summary>
    ''' The row parameter is not read; all values come from Me. rowIndex counts every control in
    ''' Parent.Controls, not only rows, and Parent must exist.
    ''' </summary>
    Private Function GetEventArgs(ByRef row As _controls_Executions_DossierObjectFrameworkRow, ByVal changeType As OFChangeType) As AssociationTypeChangedEventArgs
        Dim controlID As String = Me.ID
        Dim associationID As Integer = uxAssociationTypeList.SelectedValue
        Dim rowIndex As Integer = Me.Parent.Controls.IndexOf(Me)
        Return New AssociationTypeChangedEventArgs(controlID, associationID, rowIndex, Me, changeType)
    End Function

    ''' <summary>
    ''' Kept as text in a hidden field so it survives postbacks. CBool of an empty string throws, so
    ''' the setter must run before the getter is read.
    ''' </summary>
    Public Property IsPenult() As Boolean
        Get
            Return CBool(uxIsPenult.Value)
        End Get
        Set(ByVal value As Boolean)
            uxIsPenult.Value = CStr(value)
        End Set
    End Property
#End Region


    ''' <summary>
    ''' Same storage as IsPenult, with the hidden field's text converted implicitly both ways. An
    ''' empty value fails to convert.
    ''' </summary>
    Public Property HasSiblingRow() As Boolean
        Get
            Return uxHasSiblingRows.Value
        End Get
        Set(ByVal value As Boolean)
            uxHasSiblingRows.Value = value
        End Set
    End Property

    ''' <summary>
    ''' CType of an empty string to Long throws, so the value must be set before it is read.
    ''' </summary>
    Public Property _DBObjectID As Long
        Get
            Return CType(uxDBObjectID.Value, Long)
        End Get
        Set(ByVal value As Long)
            uxDBObjectID.Value = CStr(value)
        End Set
    End Property

    ''' <summary>
    ''' An empty hidden field reads as 0 instead of failing the conversion.
    ''' </summary>
    Public Property _NomeclatoreAttributeID As Integer
        Get
            Return CInt(IIf(String.IsNullOrEmpty(uxNomeclatoreAttributeID.Value), 0, uxNomeclatoreAttributeID.Value))

        End Get
        Set(ByVal value As Integer)
            uxNomeclatoreAttributeID.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Filled from FullName when a search result is chosen.
    ''' </summary>
    Public Property _NomeclatoreAttributeName As String
        Get
            Return uxSelectedAttributeName.Text
        End Get
        Set(ByVal value As String)
            uxSelectedAttributeName.Text = value
        End Set
    End Property

    Public Property _RecordIndex As String
        Get
            Return uxRecordIndexLabel.Text
        End Get
        Set(ByVal value As String)
            uxRecordIndexLabel.Text = value
        End Set
    End Property


    ''' <summary>
    ''' These text boxes hold the row's data and also serve as search filters in GetGuiParamValues.
    ''' </summary>
    Public Property _Articol As String

        Get
            Return uxArticleTextBox.Text
        End Get
        Set(ByVal value As String)
            uxArticleTextBox.Text = value
        End Set
    End Property
    Public Property _ArticolIndex As String

        Get
            Return uxArticleIndexTextBox.Text
        End Get
        Set(ByVal value As String)

            uxArticleIndexTextBox.Text = value
        End Set
    End Property

    Public Property _Alineat As String
        Get
            Return uxAlineatTextBox.Text
        End Get
        Set(ByVal value As String)
            uxAlineatTextBox.Text = value
        End Set
    End Property
    Public Property _AlineatIndex As String
        Get
            Return uxAlineatIndexTextBox.Text
        End Get
        Set(ByVal value As String)
            uxAlineatIndexTextBox.Text = value
        End Set
    End Property

    Public Property _Punct As String
        Get
            Return uxPunctTextBox.Text
        End Get
        Set(ByVal value As String)
            uxPunctTextBox.Text = value
        End Set
    End Property
    Public Property _PunctIndex As String
        Get
            Return uxPunctIndexTextBox.Text
        End Get
        Set(ByVal value As String)
            uxPunctIndexTextBox.Text = value
        End Set
    End Property

    Public Property _Teza As String
        Get
            Return uxTezaTextBox.Text
        End Get
        Set(ByVal value As String)
            uxTezaTextBox.Text = value
        End Set
    End Property
    Public Property _TezaIndex As String
        Get
            Return uxTezaIndexTextBox.Text
        End Get
        Set(ByVal value As String)
            uxTezaIndexTextBox.Text = value
        End Set
    End Property

    Public Property _Litera As String
        Get
            Return uxLiteraTextBox.Text
        End Get
        Set(ByVal value As String)
            uxLiteraTextBox.Text = value
        End Set
    End Property
    Public Property _LiteraIndex As String
        Get
            Return uxLiteraIndexTextBox.Text
        End Get
        Set(ByVal value As String)
            uxLiteraIndexTextBox.Text = value
        End Set
    End Property

    ''' <summary>
    ''' An empty selection reads as 0, the same as the placeholder. The setter's value must be one
    ''' of the list's values.
    ''' </summary>
    Public Property _ActNormativ As Int32
        Get
            Return CInt(IIf(String.IsNullOrEmpty(uxActNormativList.SelectedValue), 0, uxActNormativList.SelectedValue))
        End Get
        Set(ByVal value As Int32)
            uxActNormativList.SelectedValue = value
        End Set
    End Property

    ''' <summary>
    ''' The setter also records the value as the one the change handler restores.
    ''' </summary>
    Public Property _TipAsociere As Int32
        Get
            Return uxAssociationTypeList.SelectedValue

        End Get
        Set(ByVal value As Int32)
            uxAssociationTypeList.SelectedValue = value
            uxAssociationTypeListPreviousValue.Value = value
        End Set
    End Property

#Region "Search Object Attributes"

    ''' <summary>
    ''' Base SELECT with no WHERE. The trailing space lets callers append "WHERE ..." directly.
    ''' </summary>
    Private query_objectAttributes As String = "SELECT FullName, " & _
                " Article, Article_Index, Alineat, Alineat_Index," & _
                " Punct, Punct_Index, Teza, Teza_Index," & _
                " Litera, Litera_Index, ActNormativ_ID, ActNormativ_Name, id, ParentID " & _
                " FROM v_N_ObjectAttributes "

    Private utils As ExecutionsUtils

    ''' <summary>
    ''' The first condition is added to an empty string and gets no leading AND; each later one
    ''' does.
    ''' </summary>
    Protected Sub CheckWHEREParamForAND(ByRef value As String)
        'concat AND if neccesary
        If Not String.IsNullOrEmpty(value) Then
            value &= " AND "
        End If
    End Sub

    ''' <summary>
    ''' An empty value adds nothing. With WhereValue "" and fieldValue "x" for Teza, the result is
    ''' "Teza LIKE '%x%' ", and a second call for Punct adds "AND Punct LIKE ..." after it.
    ''' </summary>
    Protected Sub AddLIKEParam(ByRef WhereValue As String, ByVal DBFieldName As String, ByVal fieldValue As String)
        If Not String.IsNullOrEmpty(fieldValue) AndAlso Not String.IsNullOrEmpty(DBFieldName) Then
            CheckWHEREParamForAND(WhereValue)
            WhereValue &= DBFieldName & " LIKE '%" & fieldValue & "%' "
        End If
    End Sub

    ''' <summary>
    ''' Returns "" when no box is filled and no act is chosen; the search then runs the base query
    ''' with no WHERE.
    ''' </summary>
    Private Function GetGuiParamValues() As String
        Dim WhereValue = ""

        AddLIKEParam(WhereValue, "Alineat", Utilities.GetSafeSqlText(_Alineat))
        AddLIKEParam(WhereValue, "Alineat_Index", Utilities.GetSafeSqlText(_AlineatIndex))
        AddLIKEParam(WhereValue, "Article", Utilities.GetSafeSqlText(_Articol))
        AddLIKEParam(WhereValue, "Article_Index", Utilities.GetSafeSqlText(_ArticolIndex))
        AddLIKEParam(WhereValue, "Litera", Utilities.GetSafeSqlText(_Litera))
        AddLIKEParam(WhereValue, "Litera_Index", Utilities.GetSafeSqlText(_LiteraIndex))
        AddLIKEParam(WhereValue, "Punct", Utilities.GetSafeSqlText(_Punct))
        AddLIKEParam(WhereValue, "Punct_Index", Utilities.GetSafeSqlText(_PunctIndex))
        AddLIKEParam(WhereValue, "Teza", Utilities.GetSafeSqlText(_Teza))
        AddLIKEParam(WhereValue, "Teza_Index", Utilities.GetSafeSqlText(_TezaIndex))


        ' Only a real act adds a filter; the 0 placeholder is skipped.
        If _ActNormativ > 0 Then
            CheckWHEREParamForAND(WhereValue)
            WhereValue &= "ActNormativ_ID=" & _ActNormativ & " "
        End If

        Return WhereValue
    End Function

    ''' <summary>
    ''' The clicked button's Parent must be the RepeaterItem itself, or DirectCast throws. The
    ''' hidden field's text is converted implicitly to Integer.
    ''' </summary>
    Protected Sub uxSearchResultButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim itm As RepeaterItem = DirectCast(DirectCast(sender, Button).Parent, RepeaterItem)
        Dim hf As HiddenField = DirectCast(itm.FindControl("uxSerachResultObjectIdHiddenField"), HiddenField)
        Dim id As Integer = hf.Value

        Dim pageSql As CSQL_sql = New CSQL_sql(Page)
        Dim sql As CSQL_sql = pageSql
        sql.Open(query_objectAttributes & " WHERE id=" & id)
        ' With no matching record the fields stay as they were, but the results are still cleared
        ' below.
        If sql.EOF = False Then

            _Articol = sql.DaAsString("Article")
            _ArticolIndex = sql.DaAsString("Article_Index")
            _Alineat = sql.DaAsString("Alineat")
            _AlineatIndex = sql.DaAsString("Alineat_Index")
            _Litera = sql.DaAsString("Litera")
            _LiteraIndex = sql.DaAsString("Litera_Index")
            _Punct = sql.DaAsString("Punct")
            _PunctIndex = sql.DaAsString("Punct_Index")
            _Teza = sql.DaAsString("Teza")
            _TezaIndex = sql.DaAsString("Teza_Index")

            ' Setting _ActNormativ selects the act in the drop-down.
            _ActNormativ = sql.DaAsInt("ActNormativ_ID")
            _NomeclatoreAttributeName = sql.DaAsString("FullName")
            _NomeclatoreAttributeID = sql.DaAsLong("id")

        End If

        ' Collapses the list and resets rowspan to 3 after every choice.
        Me.ClearSearchResults()

    End Sub

    ''' <summary>
    ''' With no filters, every record in the view is queried before the count check below.
    ''' </summary>
    Protected Sub uxSearchButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles uxSearchButton.Click

        Dim query As String = query_objectAttributes

        Dim guiParams = Me.GetGuiParamValues
        If Not String.IsNullOrEmpty(guiParams) Then
            query &= "WHERE " & guiParams
        End If

        query &= " ORDER BY FullName"

        Dim pageSql As CSQL_sql = New CSQL_sql(Page)
        Dim sql As CSQL_sql = pageSql

        sql.Open(query)

        uxNoSearchResultsMessage.Visible = False
        uxToManyRecordsMessage.Visible = False

        ' A base of 3 table rows plus one line per result or message: 7 matches give rowspan 10,
        ' while too many or no matches show one message line, giving 4.
        If (sql.GetDataSet().Tables(0).Rows.Count > 500) Then
            uxToManyRecordsMessage.Visible = True
            uxSearchResultsRepeater.DataSource = Nothing
            uxSearchResultsRepeater.DataBind()
            uxRowIndex.Attributes("rowspan") = 4
        ElseIf sql.GetDataSet().Tables(0).Rows.Count > 0 Then
            uxSearchResultsRepeater.DataSource = sql.GetDataSet
            uxSearchResultsRepeater.DataBind()
            uxRowIndex.Attributes("rowspan") = 3 + sql.GetDataSet().Tables(0).Rows.Count
        Else
            uxNoSearchResultsMessage.Visible = True
            uxSearchResultsRepeater.DataSource = Nothing
            uxSearchResultsRepeater.DataBind()
            uxRowIndex.Attributes("rowspan") = 4
        End If

    End Sub

    ''' <summary>
    ''' Public so the container can reset a row; rowspan 3 is the base with nothing listed.
    ''' </summary>
    Public Sub ClearSearchResults()
        uxNoSearchResultsMessage.Visible = False
        uxToManyRecordsMessage.Visible = False
        uxSearchResultsRepeater.DataSource = Nothing
        uxSearchResultsRepeater.DataBind()
        uxRowIndex.Attributes("rowspan") = 3
    End Sub

    ''' <summary>
    ''' Header and footer items have no DataItem and are skipped. Each non-null part is added with
    ''' its prefix and a trailing space. Article 5, Alineat 2 and ActNormativ_Name "X" give "Art. 5
    ''' alin. 2  X", with two spaces before the name.
    ''' </summary>
    Protected Sub uxSearchResultsRepeater_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.RepeaterItemEventArgs) Handles uxSearchResultsRepeater.ItemDataBound
        If e.Item Is Nothing Then Exit Sub
        If e.Item.DataItem Is Nothing Then Exit Sub

        Dim attributes As Label = DirectCast(e.Item.FindControl("uxSearchResultAttributesLabel"), Label)

        Dim row As DataRow = DirectCast(e.Item.DataItem, DataRowView).Row
        Dim value As String = ""
        If Not row.IsNull("Article") Then
            value &= "Art. " & row("Article") & " "
        End If

        If Not row.IsNull("Article_Index") Then
            value &= "ind. " & row("Article_Index") & " "
        End If

        If Not row.IsNull("Alineat") Then
            value &= "alin. " & row("Alineat") & " "
        End If

        If Not row.IsNull("Alineat_Index") Then
            value &= "ind. " & row("Alineat_Index") & " "
        End If

        If Not row.IsNull("Punct") Then
            value &= "pct. " & row("Punct") & " "
        End If

        If Not row.IsNull("Punct_Index") Then
            value &= "ind. " & row("Punct_Index") & " "
        End If

        If Not row.IsNull("Teza") Then
            value &= "teza. " & row("Teza") & " "
        End If

        If Not row.IsNull("Teza_Index") Then
            value &= "ind. " & row("Teza_Index") & " "
        End If

        If Not row.IsNull("Litera") Then
            value &= "lit. " & row("Litera") & " "
        End If

        If Not row.IsNull("Litera_Index") Then
            value &= "ind. " & row("Litera_Index") & " "
        End If

        If Not row.IsNull("ActNormativ_Name") Then
            value &= " " & row("ActNormativ_Name")
        End If


        attributes.Text = value

        Dim postBtn As Button = DirectCast(e.Item.FindControl("uxSearchResultButton"), Button)

        ' Every result's select button gets the same resource text.
        postBtn.Text = Global.Resources.GlobalResources._Select


    End Sub

#End Region

End Class
