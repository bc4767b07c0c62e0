Imports ECRIS.Court.Controls
Imports ECRIS.Court.Entities
Imports ECRIS.Court.BusinessLogic
Imports Microsoft.ApplicationBlocks.Data
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Public Class DosarStatisticalExecutions
    Inherits CommonPage
    Implements System.Web.SessionState.IRequiresSessionState

#Region "Controls"
    Protected WithEvents WcAltNrDosar1 As _controls_wcAltNrDosar
    Protected WithEvents WcFMenu1 As _controls_wcFMenu
    Protected WithEvents UserMessagesPlaceHolder As Global.System.Web.UI.WebControls.Literal
    Protected WithEvents divError As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents divInfo As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lblObject As Global.System.Web.UI.WebControls.Label
    Protected WithEvents ddlObject As Global.ECRIS.Court.Controls.CourtDropDownListActive
    Protected WithEvents rfvddlObject As Global.System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents chkCuAplicarea13 As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkFamilyViolence As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents tbxCompletareObiect As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents hfPrincipal As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hfDosarObjectID As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents btnAddObject As Global.ECRIS.Court.Controls.CourtButton
    Protected WithEvents btnModifyObject As Global.ECRIS.Court.Controls.CourtButton
    Protected WithEvents btnDeleteObject As Global.ECRIS.Court.Controls.CourtButton
    Protected WithEvents pnlSecObjects As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents uxJFDossierObjectsGrid As Global.EcrisControl.CourtsGridView
    Protected WithEvents uxJFDossierObjectsSelectedObjectLabel As Global.System.Web.UI.WebControls.Label
    Protected WithEvents uxFeedBackForAttributesCountLabel As Global.System.Web.UI.WebControls.Label
    Protected WithEvents scriptManager As Global.System.Web.UI.ScriptManager
    Protected WithEvents uxAttributesTreeView As Global.System.Web.UI.WebControls.TreeView
    Protected WithEvents updatePanel As Global.System.Web.UI.UpdatePanel
    Protected WithEvents uxJFSaveObjectDetailsButton As Global.System.Web.UI.WebControls.Button
#End Region

#Region "Private fields"
    ''' <summary>
    ''' Backing store for the public Ids property. Nothing else in this class reads or writes it.
    ''' </summary>
    Private _ids As String

#End Region

#Region "Class variables"
    ''' <summary>
    ''' Rebuilt on every Page_Load from the current page instance.
    ''' </summary>
    Private utils As ExecutionsUtils
    ''' <summary>
    ''' Dossier id taken from the id_dosar query parameter. It is reread on each request, so it is
    ''' never kept in view state.
    ''' </summary>
    Private _id_dosar As Long
    Private _id_execution As Long
    Private _dossier As Dossier
    Private _dossierObject As DossierObject
    ''' <summary>
    ''' Rebuilt by ValidateAttributesGui before each validation pass. It maps every tree node that
    ''' received a verdict to its merged NodeState.
    ''' </summary>
    Private NodesStateList As Dictionary(Of TreeNode, NodeState)

    ''' <summary>
    ''' Verdicts from attribute tree validation. When a node gets several verdicts,
    ''' SetNodeValidState merges them: Invalid wins over everything, then Valid wins over
    ''' PedingValidation.
    ''' </summary>
    Public Enum NodeState
        Undefined = 0
        Invalid = 1
        Valid = 2
        PedingValidation = 3
    End Enum

#End Region


#Region "Properties"
    ''' <summary>
    ''' Typed access to the profile of the current request.
    ''' </summary>
    Protected ReadOnly Property Profile As System.Web.Profile.DefaultProfile
        Get
            Return CType(Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property


    ''' <summary>
    ''' Typed access to the application instance of the current request.
    ''' </summary>
    Protected ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return CType(Context.ApplicationInstance, ASP.global_asax)
        End Get
    End Property

    ''' <summary>
    ''' Holds the id of the dossier object selected in the grid, so it survives postbacks. Before
    ''' any row is chosen the view state entry is Nothing, which converts to 0 and means no
    ''' selection.
    ''' </summary>
    Private Property dossierObjectID As Long
        Get
            Return ViewState("dossierObjectID")
        End Get
        Set(ByVal value As Long)
            ViewState("dossierObjectID") = value
        End Set
    End Property

    Public Property Ids() As String
        Get
            Return _ids
        End Get
        Set(ByVal value As String)
            _ids = value
        End Set
    End Property

#End Region


#Region "Page Handlers"
    ''' <summary>
    ''' Runs on every request, postbacks included. The dossier is reloaded each time because
    ''' BindData needs its case category and UpdatePrimaryObject writes into it. Any exception here,
    ''' such as a non-numeric id_dosar, is shown in divError and does not propagate.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            'clear the labels
            ClearMessages()

            utils = New ExecutionsUtils(Me)

            'read the query string
            ReadQueryString()

            'get the dossier record
            Dim dbDosar As New DossierController
            ' When id_dosar is absent from the query string, _id_dosar stays 0 and this lookup
            ' runs with 0.
            _dossier = dbDosar.GetDossierObjectById(_id_dosar)

            pnlSecObjects.Visible = True

            'bind the object list
            BindData()

            If Not IsPostBack Then
                'bind the grid with the dossier objects
                GridDataBind()
            End If

            Me.MaintainScrollPositionOnPostBack = True
        Catch ex As Exception
            DisplayError(ex.Message)
        End Try
    End Sub
#End Region

#Region "GridHandlers"

    ''' <summary>
    ''' Fires for every bound row. It currently does no work for data rows.
    ''' </summary>
    Protected Sub uxJFDossierObjectsGrid_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles uxJFDossierObjectsGrid.RowDataBound
        If e.Row.RowType = DataControlRowType.DataRow AndAlso e.Row.DataItem IsNot Nothing Then
        End If
    End Sub

    ''' <summary>
    ''' Handles a click on a row link. It loads that row's dossier object into the edit form,
    ''' rebuilds the attribute tree for the object's type, and then checks the attributes already
    ''' stored for it. The order matters: the tree must exist before SetNodeChecked can find nodes
    ''' to check.
    ''' </summary>
    Protected Sub uxJFDossierObjectsGrid_RowCommand(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewCommandEventArgs) Handles uxJFDossierObjectsGrid.RowCommand
        If TypeOf e.CommandSource Is LinkButton Then

            Dim linkButton As LinkButton = CType(e.CommandSource, LinkButton)
            ' The row template holds the object id in a hidden field next to the link. Without it
            ' there is nothing to select, so the handler stops.
            Dim uxJFDossierObjectsGridIDHiddenField As HiddenField = CType(linkButton.Parent.FindControl("uxJFDossierObjectsGridID"), HiddenField)
            If uxJFDossierObjectsGridIDHiddenField Is Nothing Then
                Exit Sub
            End If

            ' The variable name notwithstanding, this hidden field holds the row's display text,
            ' which is copied into the selected-object label.
            Dim uxFeedBackForAttributesCount As HiddenField = CType(linkButton.Parent.FindControl("uxJFDossierObjectsGridSimpleName"), HiddenField)
            ' Stored in view state so that the later Save click knows which object's attributes to
            ' write.
            dossierObjectID = Utilities.GetValueAsLong(uxJFDossierObjectsGridIDHiddenField.Value)

            Dim dbController As New DossierObjectController()
            Dim dossierObject As New DossierObject()

            If dossierObjectID > 0 Then
                dossierObject = dbController.GetByID(dossierObjectID)
                SetDossierObject(dossierObject)
                uxJFDossierObjectsSelectedObjectLabel.Text = uxFeedBackForAttributesCount.Value
            End If

            ' When no object was loaded, this uses the type id of a freshly constructed
            ' DossierObject.
            FillAttributesListForCurrentDossierObject(dossierObject.Id_tipobiectdosar)

            Dim selAtts As New List(Of Integer)
            Dim sql As New CSQL_sql
            sql.AddBigIntAsID("DossierObjectID", dossierObject.Id_dosar_obiect)

            ' Column 1 is the attribute type id. Column 0, the detail row id, is not needed here
            ' because it matters only when deleting rows in SaveAttributes.
            Dim reader As SqlDataReader = sql.OpenAndGetReader("SELECT ID, N_ObjectAttribute_ID FROM v_Dosar_ObiectDetails WHERE id_dosar_obiect=@DossierObjectID")
            While reader.Read()
                selAtts.Add(CInt(reader.GetValue(1)))
            End While
            If Not reader.IsClosed Then reader.Close()

            'set the checked attributes in the attribute list
            For Each _att As Integer In selAtts
                SetNodeChecked(_att)
            Next

        End If
    End Sub

    ''' <summary>
    ''' Rebinds the grid from the database, and shows any error through the message area.
    ''' </summary>
    Protected Sub uxJFDossierObjectsGrid_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles uxJFDossierObjectsGrid.PageIndexChanging
        Try
            GridDataBind()
        Catch ex As Exception
            WriteErrorMessage(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Validates the checked attributes first. Only a valid tree is written to the database, after
    ''' which the object is marked closed and the grid is refreshed so its row styling reflects the
    ''' saved attributes.
    ''' </summary>
    Protected Sub uxJFSaveObjectDetailsButton_Click(sender As Object, e As EventArgs) Handles uxJFSaveObjectDetailsButton.Click
        Try
            Dim validationMessage As String = String.Empty
            Dim isValid As Boolean
            ' An empty tree counts as valid, so an object type that has no attributes can still be
            ' saved and closed.
            isValid = ValidateAttributesGui(errorMessage:=validationMessage)

            If isValid Then
                SaveAttributes()
                SaveIsClosed()
                WriteInfoMessage("Obiectele au fost salvate.")
                GridDataBind()
            Else
                ' This general message always comes first. When validation named specific parents
                ' that still lack a checked child, those names follow in a second message.
                WriteErrorMessage("Selectaţi cel puţin un atribut")
                If Not String.IsNullOrEmpty(validationMessage) Then
                    WriteErrorMessage(validationMessage)
                End If
            End If

        Catch
            ' Failures from SaveAttributes and SaveIsClosed both end here with one generic
            ' message. SaveAttributes has already rolled back its transaction before rethrowing.
            WriteErrorMessage("Eroare la salvarea datelor.")
        End Try
    End Sub
#End Region

#Region "GUI Handlers"

    ''' <summary>
    ''' Adds a new secondary object to the dossier from the form fields. A result of 0 means
    ''' success. The attribute tree is cleared because no object is selected anymore.
    ''' </summary>
    Protected Sub btnAddObject_Click(sender As Object, e As EventArgs) Handles btnAddObject.Click
        Try
            If Page.IsValid Then
                Dim result As Integer = InsertObject()
                If result = 0 Then
                    DisplayInfo("Obiectul dosarului a fost adaugat.")
                    GridDataBind()
                    uxJFDossierObjectsSelectedObjectLabel.Text = "Selectaţi un obiect din lista de mai sus."
                    uxAttributesTreeView.Nodes.Clear()
                Else
                    DisplayError("Eroare la adaugarea obiectului dosarului.")
                End If
            Else
                ' The page validators failed, for example rfvddlObject when no object type is
                ' chosen, so their messages are shown and nothing is written.
                DisplayError(DisplayErrorMessage())
            End If
        Catch ex As Exception
            DisplayError(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Updates the selected object. hfPrincipal was set by SetDossierObject from the Boolean
    ''' Principal flag, so it holds "True" for the primary object. The primary object is stored on
    ''' the dossier record itself, so its update goes through DossierController rather than
    ''' DossierObjectController.
    ''' </summary>
    Protected Sub btnModifyObject_Click(sender As Object, e As EventArgs) Handles btnModifyObject.Click
        Try
            If Page.IsValid Then
                Dim result As Integer
                If (hfPrincipal.Value = Boolean.TrueString) Then
                    result = UpdatePrimaryObject()
                Else
                    result = UpdateObject()
                End If

                If (result = 0) Then
                    DisplayInfo("Obiectul dosarului a fost modificat.")
                    ResetObjectForm()
                    GridDataBind()
                    uxJFDossierObjectsSelectedObjectLabel.Text = "Selectaţi un obiect din lista de mai sus."
                    uxAttributesTreeView.Nodes.Clear()
                Else
                    DisplayError("Eroare la modificarea obiectului dosarului.")
                End If
            Else
                DisplayError(DisplayErrorMessage())
            End If
        Catch ex As Exception
            DisplayError(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the object whose id is in hfDosarObjectID. SetDossierObject disables this button for
    ''' the primary object, so only secondary objects reach here through the UI.
    ''' </summary>
    Protected Sub btnDeleteObject_Click(sender As Object, e As EventArgs) Handles btnDeleteObject.Click
        Try
            Dim result As Integer = DeleteObject()
            If result = 0 Then
                DisplayInfo("Obiectul dosarului a fost sters.")
                ResetObjectForm()
                GridDataBind()
                uxJFDossierObjectsSelectedObjectLabel.Text = "Selectaţi un obiect din lista de mai sus."
                uxAttributesTreeView.Nodes.Clear()
            Else
                DisplayError("Eroare la stergerea obiectului dosarului.")
            End If
        Catch ex As Exception
            DisplayError(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Changing the object type resets both checkboxes. The family-violence checkbox is shown only
    ''' when the nomenclature marks the new type as family violence. Value 0 is the empty choice and
    ''' is not looked up.
    ''' </summary>
    Protected Sub ddlObject_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles ddlObject.SelectedIndexChanged
        chkFamilyViolence.Visible = False
        chkFamilyViolence.Checked = False
        chkCuAplicarea13.Checked = False
        If (ddlObject.SelectedValue <> 0) AndAlso IsFamilyViolence(ddlObject.SelectedValue) Then
            chkFamilyViolence.Visible = True
        Else
            chkFamilyViolence.Visible = False
        End If
    End Sub

#End Region


#Region "Sections data handlers"
    ''' <summary>
    ''' Clicking a node's text toggles its checkbox, as if the box itself had been clicked, and then
    ''' applies the same parent and child rules. The node is deselected afterwards so that a second
    ''' click on the same node raises this event again.
    ''' </summary>
    Protected Sub uxAttributesTreeView_SelectedNodeChanged(sender As Object, e As EventArgs) Handles uxAttributesTreeView.SelectedNodeChanged
        If uxAttributesTreeView.SelectedNode Is Nothing Then

        Else
            uxAttributesTreeView.SelectedNode.Checked = Not uxAttributesTreeView.SelectedNode.Checked
            CheckParentChildrenCheckedState(uxAttributesTreeView.SelectedNode)
            uxAttributesTreeView.SelectedNode.Selected = False

        End If
    End Sub

    ''' <summary>
    ''' Keeps the tree consistent after a checkbox change: checking a node checks its ancestors, and
    ''' unchecking a node unchecks its descendants.
    ''' </summary>
    Protected Sub uxAttributesTreeView_TreeNodeCheckChanged(sender As Object, e As System.Web.UI.WebControls.TreeNodeEventArgs) Handles uxAttributesTreeView.TreeNodeCheckChanged
        CheckParentChildrenCheckedState(e.Node)
    End Sub

#End Region


#Region "Data Access"
    ''' <summary>
    ''' Builds the attribute tree for an object type from a flat list of rows linked by ParentID.
    ''' Rows with a null ParentID serve only as grouping containers. Their subtrees are built first,
    ''' and then only their children are moved to the top level of the tree view, so the container
    ''' rows themselves are never shown. When the type id is 0 or less, the tree is simply left
    ''' empty.
    ''' </summary>
    Private Sub FillAttributesListForCurrentDossierObject(dossier_object_type_id As Integer)

        uxAttributesTreeView.Nodes.Clear()
        If dossier_object_type_id > 0 Then
            Dim dbController As New DossierObjectController()
            Dim dossierObject As New DossierObject()
            ' The object is reloaded here only to read its Obiectdosar text for the automatic
            ' check below.
            If dossierObjectID > 0 Then
                dossierObject = dbController.GetByID(dossierObjectID)
            End If

            Dim sql As New CSQL_sql(Me)
            sql.AddIntAsID("N_TipObiectDosar_ID", dossier_object_type_id)
            ' DisplayOrder, with ID as the tie-break, sets the order of siblings, because both the
            ' roots and the children keep the row order.
            sql.Open("SELECT ID, FullName, ParentID, N_TipObiectDosar_ID, active FROM v_N_ObjectAttributesForStatistics WHERE N_TipObiectDosar_ID=@N_TipObiectDosar_ID ORDER BY DisplayOrder, ID")
            Dim ds As DataSet = sql.GetDataSet()
            Dim nodeList As New List(Of TreeNode)


            For Each _row As DataRow In ds.Tables(0).Rows
                If IsDBNull(_row("ParentID")) Then
                    Dim _node As TreeNode = GetNewNode(_row("FullName"), _row("ID"))
                    GetNodesFromDataset(_node, ds)
                    nodeList.Add(_node)
                    _node.NavigateUrl = String.Empty
                End If
            Next

            For Each _node As TreeNode In nodeList
                ' Always takes child 0, because each pass removes that child. The loop ends when
                ' the container node is empty.
                While _node.ChildNodes.Count <> 0
                    Dim item As TreeNode = _node.ChildNodes(0)
                    If dossierObject.Obiectdosar IsNot Nothing AndAlso _
                        dossierObject.Obiectdosar.ToLower.Equals("divort prin acord") AndAlso _
                        item.Value = "229616" Then

                        ' in cazul divortului prin acord, if the node / value is 229616
                        ' we need to check automatically
                        item.Checked = True
                    End If
                    ' Mono's Add does not take the node from its former parent as .NET's does
                    _node.ChildNodes.Remove(item)
                    uxAttributesTreeView.Nodes.Add(item)
                End While

            Next
        End If

        ' This also covers a type id of 0 or less and a type whose rows all have a ParentID, since
        ' in both cases nothing is added to the tree.
        If uxAttributesTreeView.Nodes.Count = 0 Then
            uxFeedBackForAttributesCountLabel.Text = "Obiectul nu are atribute specificate"
        Else
            uxFeedBackForAttributesCountLabel.Text = String.Empty
        End If
    End Sub

    ''' <summary>
    ''' Attaches every row whose ParentID equals rootNode.Value as a child, then recurses into each
    ''' child. The whole table is scanned once per node, so the cost grows with the square of the
    ''' row count.
    ''' </summary>
    Private Sub GetNodesFromDataset(ByRef rootNode As TreeNode, ByRef ds As DataSet)
        For Each _row As DataRow In ds.Tables(0).Rows
            ' ParentID comes from the row as an object and Value is a string, so this comparison
            ' is late-bound.
            If Not IsDBNull(_row("ParentID")) AndAlso _row("ParentID") = rootNode.Value Then
                Dim _node As TreeNode = GetNewNode(_row("FullName"), _row("ID"))
                GetNodesFromDataset(_node, ds)
                rootNode.ChildNodes.Add(_node)
            End If
        Next


    End Sub

    ''' <summary>
    ''' Every node is created expanded and in Select mode, so clicking its text raises
    ''' SelectedNodeChanged instead of navigating away.
    ''' </summary>
    Private Function GetNewNode(text As Object, value As Object) As TreeNode
        Dim cc As New TreeNode

        cc.Text = text
        cc.Value = value
        cc.SelectAction = TreeNodeSelectAction.Select
        cc.Expanded = True
        cc.NavigateUrl = String.Empty


        Return cc

    End Function

    ''' <summary>
    ''' Applies two rules recursively. A checked node checks its parent, and that parent then checks
    ''' its own parent, up to the root. An unchecked node unchecks all of its descendants. For
    ''' example, checking a leaf three levels deep checks both ancestors above it, and unchecking
    ''' the top node clears the whole branch.
    ''' </summary>
    Private Sub CheckParentChildrenCheckedState(ByRef node As TreeNode)

        If node Is Nothing Then Return

        'node is checked
        If node.Checked Then
            'node's parent exist and is unchecked
            If node.Parent Is Nothing Then

            ElseIf Not node.Parent.Checked Then
                'check the parent
                node.Parent.Checked = True
                ' The recursion stops at the first ancestor that is already checked, because
                ' everything above it was checked when that ancestor was.
                CheckParentChildrenCheckedState(node.Parent)
            End If

            'node is unchecked
        ElseIf (node.ChildNodes.Count > 0) Then
            For Each _node As TreeNode In node.ChildNodes
                'uncheck all descendents
                _node.Checked = False
                CheckParentChildrenCheckedState(_node)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Also turns off scroll restoration, so the page returns to the top where the messages are
    ''' shown.
    ''' </summary>
    Private Function ValidateAttributesGui(ByRef errorMessage As String) As Boolean
        MaintainScrollPositionOnPostBack = False
        Dim isValid As Boolean = False

        If (uxAttributesTreeView.Nodes.Count = 0) Then
            isValid = True
        Else
            ' A fresh dictionary is needed on each pass, because verdicts from earlier postbacks
            ' would otherwise merge into the new result.
            NodesStateList = New Dictionary(Of TreeNode, NodeState)
            GetNodesValidationState(uxAttributesTreeView.Nodes)

            If (GetFinalValidationState(errorMessage)) Then
                isValid = True
            End If
        End If
        Return isValid

    End Function

    ''' <summary>
    ''' Passes only when at least one node has a verdict and every verdict is Valid. If nothing is
    ''' checked, the dictionary stays empty, so validation fails with an empty errorMessage. The
    ''' caller then shows only its general message.
    ''' </summary>
    Private Function GetFinalValidationState(ByRef errorMessage As String) As Boolean
        errorMessage = String.Empty
        ' An empty state list means no checked node was found anywhere, and that counts as
        ' invalid.
        Dim isValid As Boolean = (NodesStateList.Count > 0)
        Dim pedingList As New List(Of String)
        For Each _item As KeyValuePair(Of TreeNode, NodeState) In NodesStateList
            If _item.Value <> NodeState.Valid Then
                'atribut pedingValidation
                isValid = False
                ' Collects the display text of each node that is not Valid, so the message can
                ' name it.
                pedingList.Add(_item.Key.Text)
            End If
        Next

        If (Not isValid) AndAlso pedingList.Count > 0 Then
            Dim _message As String = String.Empty

            For Each _txt As String In pedingList
                _message &= _txt & ", "
            Next
            ' Removes the trailing ", " left by the loop. For example, the names A and B produce
            ' "A, B, ", which becomes "A, B".
            If _message.Length > 1 Then
                _message = _message.Substring(0, _message.Length - 2)
            End If
            errorMessage &= _message & ": Selectaţi cel puţin un atribut din ultimul nivel al ierarhiei."
        End If


        Return isValid
    End Function

    ''' <summary>
    ''' Visits the tree depth first, children before their parent. Every node, leaf or not, then
    ''' reports a verdict about its own parent.
    ''' </summary>
    Private Sub GetNodesValidationState(ByRef nodes As TreeNodeCollection)
        For Each _node As TreeNode In nodes
            If _node.ChildNodes.Count > 0 Then
                GetNodesValidationState(_node.ChildNodes)
            End If
            CheckParentState(_node)
        Next
    End Sub

    ''' <summary>
    ''' Checks one parent and child pair. Checked child under a checked parent: the parent is Valid.
    ''' Unchecked child under a checked parent: the parent is pending. Checked child under an
    ''' unchecked parent: the parent is Invalid. A checked parent with children A checked and B
    ''' unchecked ends up Valid, because Valid outranks pending. If both are unchecked, it stays
    ''' pending and is reported by name.
    ''' </summary>
    Private Sub CheckParentState(ByRef node As TreeNode)
        If node.Parent IsNot Nothing Then
            If node.Checked AndAlso node.Parent.Checked Then
                SetNodeValidState(NodesStateList, node.Parent, NodeState.Valid)
            End If
            If Not node.Checked AndAlso node.Parent.Checked Then
                SetNodeValidState(NodesStateList, node.Parent, NodeState.PedingValidation)
            End If
            If (node.Checked AndAlso Not node.Parent.Checked) Then
                SetNodeValidState(NodesStateList, node.Parent, NodeState.Invalid)
            End If
        ElseIf node.Checked AndAlso node.ChildNodes.Count = 0 Then
            SetNodeValidState(Me.NodesStateList, node, NodeState.Valid)
        End If
        Console.WriteLine("chech: " & node.ToString)
    End Sub

    ''' <summary>
    ''' Merges a new verdict into the existing one with the priority Invalid, then Valid, then
    ''' PedingValidation. If the node and both verdicts are pending, the result stays pending.
    ''' </summary>
    Private Sub SetNodeValidState(ByRef NodesStateList As Dictionary(Of TreeNode, NodeState), ByRef node As TreeNode, newValue As NodeState)
        Dim state As NodeState = newValue

        If NodesStateList.ContainsKey(node) Then

            Dim initialValue As NodeState = NodesStateList(node)
            If initialValue = NodeState.Invalid OrElse (newValue = NodeState.Invalid) Then
                state = NodeState.Invalid
            ElseIf initialValue = NodeState.Valid OrElse (newValue = NodeState.Valid) Then
                state = NodeState.Valid
            End If
            NodesStateList(node) = state
        Else
            'adauga o valoare noua, cu proprietatea de state.
            NodesStateList(node) = state
        End If


    End Sub


    ''' <summary>
    ''' Checks the node whose value is id. The search stops as soon as a top-level node matches.
    ''' Otherwise it descends into each subtree through the overload below.
    ''' </summary>
    Private Sub SetNodeChecked(id As Integer)

        For Each _node As TreeNode In uxAttributesTreeView.Nodes

            If CInt(_node.Value) = id Then
                _node.Checked = True
                Return
            ElseIf _node.ChildNodes.Count > 0 Then
                SetNodeChecked(id, _node)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Searches one subtree and checks every node whose value equals id. Unlike the top-level
    ''' search, it does not stop at the first match.
    ''' </summary>
    Private Function SetNodeChecked(id As Integer, ByRef parentNode As TreeNode) As Boolean

        For Each _node As TreeNode In parentNode.ChildNodes

            If CInt(_node.Value) = id Then
                _node.Checked = True
            Else
                If _node.ChildNodes.Count > 0 Then
                    SetNodeChecked(id, _node)
                End If
            End If
        Next
    End Function

    ''' <summary>
    ''' Collects the values of all checked nodes at every depth, parents included, in depth-first
    ''' order.
    ''' </summary>
    Protected Function GetSelectedAttributes() As List(Of Integer)

        Dim lst As New List(Of Integer)
        For Each _node As TreeNode In uxAttributesTreeView.Nodes

            If _node.Checked Then
                lst.Add(CInt(_node.Value))
            End If

            If _node.ChildNodes.Count > 0 Then
                GetSelectedAttributes(_node, lst)
            End If
        Next

        Return lst
    End Function

    ''' <summary>
    ''' Recursive helper. It appends to the caller's list instead of returning a new one.
    ''' </summary>
    Protected Sub GetSelectedAttributes(ByVal rootNode As TreeNode, ByRef lst As List(Of Integer))

        For Each _node As TreeNode In rootNode.ChildNodes
            If _node.Checked Then
                lst.Add(CInt(_node.Value))
            End If
            If _node.ChildNodes.Count > 0 Then
                GetSelectedAttributes(_node, lst)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Brings the stored attributes in line with the tree. Attributes that are selected but not
    ''' stored are inserted, and stored rows no longer selected are deleted. Attributes already
    ''' stored are left untouched. For example, stored {5→row 100, 7→row 101} with selection [5, 9]
    ''' inserts 9 and deletes row 101.
    ''' </summary>
    Private Sub SaveAttributes()

        ' With no object selected there is no owner for attribute rows, so nothing is saved.
        If (dossierObjectID = 0) Then
            Exit Sub
        End If

        Dim selectedAttributes As List(Of Integer)
        Dim attributesToDelete As List(Of Long)
        Dim attributesToUpdate As List(Of Integer)
        Dim attributesToInsert As List(Of Integer)
        Dim currentAttributes As Dictionary(Of Integer, Long)

        currentAttributes = New Dictionary(Of Integer, Long)
        Dim sql As New CSQL_sql
        sql.AddBigIntAsID("DossierObjectID", dossierObjectID)

        Dim reader As SqlDataReader = sql.OpenAndGetReader("SELECT ID, N_ObjectAttribute_ID FROM v_Dosar_ObiectDetails WHERE id_dosar_obiect=@DossierObjectID")
        While reader.Read()
            ' Maps attribute type id to detail row id, so a deletion can target the row.
            ' Dictionary.Add throws if an attribute id repeats, and that happens before any
            ' database change.
            currentAttributes.Add(CInt(reader.GetValue(1)), CLng(reader.GetValue(0)))
        End While
        If Not reader.IsClosed Then reader.Close()

        attributesToUpdate = New List(Of Integer)
        attributesToInsert = New List(Of Integer)
        attributesToDelete = New List(Of Long)
        selectedAttributes = GetSelectedAttributes()

        For Each attID As Integer In selectedAttributes
            If currentAttributes.ContainsKey(attID) Then
                'update row
                attributesToUpdate.Add(attID)
            Else
                'insert row
                attributesToInsert.Add(attID)
            End If
        Next


        For Each _item As KeyValuePair(Of Integer, Long) In currentAttributes
            ' Anything stored that was not reselected is removed by its row id.
            If Not attributesToUpdate.Contains(_item.Key) Then
                'delete atribut
                attributesToDelete.Add(_item.Value)
            End If
        Next

        'open connection
        Dim conn As New SqlConnection(Utilities.ConnectionString)
        conn.Open()
        ' All deletions and insertions share this one transaction, so the save applies completely
        ' or not at all.
        Dim transaction As SqlTransaction = conn.BeginTransaction("MyObjectsTrans")

        Try
            'delete the removed attributes
            For Each objID As Long In attributesToDelete
                DeleteAttributeRecord(objID, transaction)
            Next

            'create attributes
            For Each attID As Integer In attributesToInsert
                CreateAttributeRecord(dossierObjectID, attID, transaction)
            Next

            Try
                transaction.Commit()
            Catch 'commit nu a reusit
                Throw
            End Try
            conn.Close()
        Catch ex As Exception
            'error trying to insert / delete attributes
            Try
                ' Rollback and close are attempted, and any error from them is suppressed. The
                ' original exception is then rethrown so the click handler reports the failure.
                transaction.Rollback()
                conn.Close()
            Catch _ex As Exception
            End Try
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Runs the add procedure inside the caller's transaction and returns its return value.
    ''' SaveAttributes does not read that value.
    ''' </summary>
    Protected Function CreateAttributeRecord(dosarObjectID As Long, attributeTypeID As Integer, ByRef transaction As SqlTransaction) As Integer
        Dim result As Object = 1
        'create an attribute record
        Dim sp As New CStoredProcSQL(Me, "Dosar_ObiectDetails_Add")
        sp.AddBigIntAsID("id_dosar_obiect", dosarObjectID)
        sp.AddIntAsID("N_ObjectAttribute_ID", attributeTypeID)

        'execute the stored procedure
        sp.RunNoCheck(transaction)
        Return sp.GetRetVal
    End Function

    ''' <summary>
    ''' Deletes one detail row by its own id inside the caller's transaction.
    ''' </summary>
    Protected Function DeleteAttributeRecord(rowID As Long, ByRef transaction As SqlTransaction) As Integer
        'delete an attribute record
        Dim sp As New CStoredProcSQL(Me, "Dosar_ObiectDetails_Delete")
        sp.AddBigIntAsID("ID", rowID)

        'execute the stored procedure
        sp.RunNoCheck(transaction)
        Return sp.GetRetVal
    End Function

    ''' <summary>
    ''' Objects added from this page are always saved as secondary. The primary object lives on the
    ''' dossier record and changes only through UpdatePrimaryObject.
    ''' </summary>
    Private Function InsertObject() As Integer
        Dim _dosar As DossierObject = GetDossierObject()

        Dim dbdosar As New DossierObjectController
        _dosar.Principal = False
        ' The user id from the session and the client address are passed along with the change.
        Return dbdosar.Insert(_dosar, Session("id_user"), Request.ServerVariables("REMOTE_ADDR"))
    End Function

    Private Function UpdateObject() As Integer
        Dim _dosar As DossierObject = GetDossierObject()

        Dim dbdosar As New DossierObjectController
        Return dbdosar.Update(_dosar, Session("id_user"), Request.ServerVariables("REMOTE_ADDR"))
    End Function

    Private Function DeleteObject() As Integer
        Dim _dosar As DossierObject = GetDossierObject()

        Dim dbdosar As New DossierObjectController
        Return dbdosar.Delete(_dosar, Session("id_user"), Request.ServerVariables("REMOTE_ADDR"))
    End Function


    ''' <summary>
    ''' Writes the form values onto the dossier loaded in Page_Load and saves it through
    ''' DossierController. The family-violence flag counts only while its checkbox is visible.
    ''' </summary>
    Private Function UpdatePrimaryObject() As Integer

        Dim dbdosar As New DossierController
        _dossier.Id_tipobiectdosar = ddlObject.SelectedValue
        _dossier.Obiectdosarart13cp = chkCuAplicarea13.Checked
        _dossier.Family_violence = IIf(chkFamilyViolence.Visible, chkFamilyViolence.Checked, False)
        _dossier.Obiectdosar = tbxCompletareObiect.Text
        Return dbdosar.Update(_dossier, Session("id_user"))
    End Function

    ''' <summary>
    ''' Builds an object from the form fields. The id is set only when a grid row was selected. For
    ''' a new object the hidden field is empty and the id keeps its default.
    ''' </summary>
    Private Function GetDossierObject() As DossierObject
        Dim objj As New DossierObject

        If hfDosarObjectID.Value <> String.Empty Then
            objj.Id_dosar_obiect = CLng(hfDosarObjectID.Value)
        End If

        objj.Id_dosar = _id_dosar
        objj.Id_tipobiectdosar = ddlObject.SelectedValue
        objj.Obiectdosarart13cp = chkCuAplicarea13.Checked
        ' A checkbox hidden for the current type is saved as False, even if it was checked before
        ' the type changed.
        objj.Family_violence = IIf(chkFamilyViolence.Visible, chkFamilyViolence.Checked, False)
        objj.Obiectdosar = tbxCompletareObiect.Text
        objj.Principal = (hfPrincipal.Value = Boolean.TrueString)
        Return objj

    End Function

    ''' <summary>
    ''' Loads one object into the form. The form is reset first, so fields without a stored value
    ''' keep their defaults instead of data from a previously selected object.
    ''' </summary>
    Private Sub SetDossierObject(dossierObj As DossierObject)
        ResetObjectForm() 'default values

        ' The stored type may be missing from the dropdown, which lists only the dossier's case
        ' category. In that case the reset selection of 0 stays.
        If ddlObject.Items.FindByValue(dossierObj.Id_tipobiectdosar) IsNot Nothing Then
            ddlObject.SelectedValue = dossierObj.Id_tipobiectdosar
        End If

        If dossierObj.Obiectdosarart13cp.HasValue Then
            chkCuAplicarea13.Checked = dossierObj.Obiectdosarart13cp.Value
        End If
        chkFamilyViolence.Checked = False
        If (IsFamilyViolence(dossierObj.Id_tipobiectdosar)) Then
            chkFamilyViolence.Visible = True
            If dossierObj.Family_violence.HasValue Then
                chkFamilyViolence.Checked = dossierObj.Family_violence.Value
            End If
        End If

        tbxCompletareObiect.Text = dossierObj.Obiectdosar
        ' A Boolean assigned to a string becomes "True" or "False", which is what
        ' btnModifyObject_Click compares against Boolean.TrueString.
        hfPrincipal.Value = dossierObj.Principal
        hfDosarObjectID.Value = dossierObj.Id_dosar_obiect

        ' The primary object can be modified but not deleted from this page.
        If dossierObj.Principal Then
            btnDeleteObject.Enabled = False
            btnModifyObject.Enabled = True
        Else
            btnDeleteObject.Enabled = True
            btnModifyObject.Enabled = True
            btnAddObject.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' Returns the form to the "add new" state: only Add is enabled, and the hidden id and
    ''' principal flag are cleared, so GetDossierObject builds a new object.
    ''' </summary>
    Private Sub ResetObjectForm()
        btnAddObject.Enabled = True
        btnModifyObject.Enabled = False
        btnDeleteObject.Enabled = False
        ddlObject.SelectedValue = 0
        chkCuAplicarea13.Checked = False
        tbxCompletareObiect.Text = String.Empty
        hfDosarObjectID.Value = String.Empty
        hfPrincipal.Value = String.Empty

        chkFamilyViolence.Checked = False
        chkFamilyViolence.Visible = False
    End Sub

    ''' <summary>
    ''' Reads the family_violence flag of an object type from the national nomenclature.
    ''' </summary>
    Private Function IsFamilyViolence(obiectID As Integer) As Boolean

        Dim dboperation As New NationalNomenclatureController
        Dim dbobj As NationalNomenclature.N_TipObiectDosar = dboperation.Get_N_TipObiectDosarById(obiectID)
        Return dbobj.Family_violence

    End Function

    ''' <summary>
    ''' Marks the selected object as closed. Only the id and the Closed flag are set on the object
    ''' passed to UpdateClosed.
    ''' </summary>
    Private Function SaveIsClosed() As Integer
        Dim objj As New DossierObject
        Dim dbdosar As New DossierObjectController

        If hfDosarObjectID.Value <> String.Empty Then
            objj.Id_dosar_obiect = CLng(hfDosarObjectID.Value)
        End If


        objj.Closed = True

        Return dbdosar.UpdateClosed(objj)
    End Function
#End Region

#Region "Page Methods"

    ''' <summary>
    ''' Int64.Parse throws on a non-numeric value, and Page_Load then shows the message.
    ''' </summary>
    Private Sub ReadQueryString()
        If Not String.IsNullOrEmpty(Request("id_dosar")) Then
            _id_dosar = Int64.Parse(Request("id_dosar"))
        End If
    End Sub

    ''' <summary>
    ''' Fills the object type dropdown with the types of the dossier's case category, active types
    ''' first and then by id. DataActiveField tells the control which entries are active.
    ''' </summary>
    Private Sub BindData()
        If Not IsPostBack Then

            ddlObject.DataSource = SqlHelper.ExecuteDataset(ConnectionString, _
                                CommandType.Text, _
                                String.Format("SELECT id_tipobiectdosar, denumire, activ " & _
                                "FROM v_N_TipObiectDosar " & _
                                "WHERE id_tipcategoriecaz={0} " & _
                                "ORDER BY activ DESC, id_tipobiectdosar ASC", _dossier.Id_tipcategoriecaz))

            ddlObject.DataValueField = "id_tipobiectdosar"
            ddlObject.DataTextField = "denumire"
            ddlObject.DataActiveField = "activ"

            ddlObject.DataBind()
        End If
    End Sub

    ''' <summary>
    ''' Reloads the dossier's objects from the database each time, so the grid shows changes made
    ''' during the current request.
    ''' </summary>
    Private Sub GridDataBind()
        Dim dooc As New DossierObjectController

        uxJFDossierObjectsGrid.DataSource = dooc.GetByDossierIDForGrid(_id_dosar)
        uxJFDossierObjectsGrid.DataBind()
    End Sub

    ''' <summary>
    ''' Puts the message in the info box and shows it. Page_Load empties the text of both boxes at
    ''' the start of each request.
    ''' </summary>
    Private Sub DisplayInfo(ByVal message As String)
        divInfo.InnerHtml = message
        divInfo.Visible = True
    End Sub

    Private Sub DisplayError(ByVal message As String)
        divError.InnerHtml = message
        divError.Visible = True
    End Sub

    Private Sub ClearMessages()
        divError.InnerHtml = String.Empty
        divInfo.InnerHtml = String.Empty
    End Sub


    ''' <summary>
    ''' Styles each row's link just before rendering. Rows whose hidden flag is "0", meaning no
    ''' attributes, are shown in italics, and all other rows in bold.
    ''' </summary>
    Protected Sub uxJFDossierObjectsGrid_PreRender(sender As Object, e As EventArgs) Handles uxJFDossierObjectsGrid.PreRender

        For Each _gr As GridViewRow In uxJFDossierObjectsGrid.Rows
            If (_gr.RowType = DataControlRowType.DataRow) Then

                Dim uxJFDossierObjectsGridHasAttributes As HiddenField = CType(_gr.FindControl("uxJFDossierObjectsGridHasAttributes"), HiddenField)
                Dim uxJFDossierObjectsGridExtraInfo As HiddenField = CType(_gr.FindControl("uxJFDossierObjectsGridExtraInfo"), HiddenField)

                If (uxJFDossierObjectsGridHasAttributes.Value = "0") Then
                    CType(_gr.FindControl("uxJFDossierObjectsGridLinkButton"), LinkButton).Attributes.Add("style", "font-style:italic;")
                Else
                    CType(_gr.FindControl("uxJFDossierObjectsGridLinkButton"), LinkButton).Attributes.Add("style", "font-weight:bold;")
                End If

            End If
        Next

    End Sub

#End Region

End Class
