' Shows active decision types from v_N_TipDecizie (rows with filtru_rezervat 'INS' or null) as a
' tree used as a picker. LoadListData adds a placeholder node and the rows with lungime=1.
' GetNewTreeNode builds each node and runs an extra query to decide whether the node can expand.
' TreeNodePopulate then loads children lazily through GetSubNodes. Choosing a node, by click or
' through SelectedValue, copies its text, value and tooltip into uxSelectedText, uxSelectedValue
' and uxSelectedTextFull, which SelectedValue reads back when no node is selected.
Imports System.Data
Imports System.Linq
Imports System.Web
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Xml.Linq

Partial Class _controls_wcSolutionDropDownList
    Inherits System.Web.UI.UserControl

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)

        uxSelectedText.Style.Add("cursor", "hand")

    End Sub

    Public Sub LoadListData()
        Dim query As String = "SELECT id, nume as name, id_parinte as parent_id, urma as full_id_path, calea_completa as full_name FROM v_N_TipDecizie WHERE (filtru_rezervat='INS' OR filtru_rezervat IS NULL) AND activ=1 AND lungime=1 ORDER BY nume ASC"
        Dim sqlQ As New CSQL_sql(Page)


        'First Select Box
        Dim tn As New TreeNode
        tn.Text = "--alegeti de lista--"
        ' The placeholder's value is 0, so picking it makes SelectedValue return "0" rather than
        ' Nothing.
        tn.Value = 0
        tn.PopulateOnDemand = False
        tn.ToolTip = ""
        tn.SelectAction = TreeNodeSelectAction.Select


        ' The placeholder is added before the data rows, so it is the first root node.
        uxSolutionsTreeView.Nodes.Add(tn)

        With sqlQ
            .Open(query)

            For Each row As DataRow In .GetDataSet().Tables(0).Rows
                ' Each row goes through GetNewTreeNode, which runs its own child query, so n root
                ' rows cost n+1 queries.
                uxSolutionsTreeView.Nodes.Add(GetNewTreeNode(row.Item("name"), row.Item("full_name"), row.Item("id")))

            Next

        End With

    End Sub

    Private Sub GetSubNodes(ByRef rootNode As TreeNode)
        Dim dt As DataTable
        Dim root_id As String = rootNode.Value

        ' Single quotes in the id are doubled so it stays one SQL string literal; for example, O'B
        ' is embedded as 'O''B'.
        Dim query As String = "SELECT id, nume as name, id_parinte as parent_id, urma as full_id_path, calea_completa as full_name FROM v_N_TipDecizie WHERE (filtru_rezervat='INS' OR filtru_rezervat IS NULL) AND activ=1 AND id_parinte='" & Replace(root_id, "'", "''") & "'ORDER BY nume ASC"
        Dim sqlQ As New CSQL_sql(Page)


        With sqlQ
            .Open(query)

            dt = .GetDataSet().Tables(0)

            For Each row As DataRow In dt.Rows
                rootNode.ChildNodes.Add(GetNewTreeNode(row.Item("name"), row.Item("full_name"), row.Item("id")))
            Next

        End With

    End Sub

    Protected Sub uxSolutionsTreeView_TreeNodePopulate(sender As Object, e As TreeNodeEventArgs) Handles uxSolutionsTreeView.TreeNodePopulate
        ' Nodes that already have children are left alone, so a repeated populate event does not
        ' add them twice.
        If e.Node.ChildNodes.Count > 0 Then
            Return
        End If
        GetSubNodes(e.Node)

    End Sub

    Protected Sub uxSolutionsTreeView_SelectedNodeChanged(sender As Object, e As EventArgs) Handles uxSolutionsTreeView.SelectedNodeChanged

        uxSelectedText.Text = uxSolutionsTreeView.SelectedNode.Text
        uxSelectedValue.Value = uxSolutionsTreeView.SelectedNode.Value
        uxSelectedTextFull.Text = uxSolutionsTreeView.SelectedNode.ToolTip

    End Sub


    Public Property SelectedValue()
        Get
            ' SelectedNode is Nothing until a node is selected; the value set or chosen before is
            ' returned then, or Nothing.
            If uxSolutionsTreeView.SelectedNode Is Nothing Then
                Return If(String.IsNullOrEmpty(uxSelectedValue.Value), Nothing, uxSelectedValue.Value)
            End If
            Return uxSolutionsTreeView.SelectedNode.Value
        End Get
        Set(value)
            SelectNode(value)
        End Set
    End Property

    Protected Sub SelectNode(value As Object)
        ' The value is stored before searching, so it is kept even when no loaded node matches;
        ' children that have not been populated yet are not searched.
        uxSelectedValue.Value = CStr(value)

        For Each child As TreeNode In uxSolutionsTreeView.Nodes
            If child.Value = value Then
                child.Selected = True

                uxSelectedText.Text = child.Text
                uxSelectedValue.Value = child.Value
                uxSelectedTextFull.Text = child.ToolTip

                ' Exit Sub leaves only this level; a match found by a recursive call does not stop
                ' this loop, so later matches can overwrite the fields.
                Exit Sub
            End If

            SelectNode(child, value)
        Next


    End Sub

    ''' <summary>
    ''' Walks the already loaded descendants depth-first, checking each child before recursing into
    ''' it.
    ''' </summary>
    Protected Sub SelectNode(ByRef root As TreeNode, value As Object)

        For Each child As TreeNode In root.ChildNodes
            If child.Value = value Then
                child.Selected = True
                uxSelectedText.Text = child.Text
                uxSelectedValue.Value = child.Value
                uxSelectedTextFull.Text = child.ToolTip

                Exit Sub
            End If

            SelectNode(child, value)
        Next

    End Sub

    Public Function GetNewTreeNode(text As String, fulltext As String, value As String)
        Dim myTreeNode As New TreeNode
        myTreeNode.Text = text
        myTreeNode.Value = value
        myTreeNode.ToolTip = fulltext
        Dim sqlQ As CSQL_sql
        sqlQ = New CSQL_sql(Page)

        With sqlQ

            .Open("SELECT id FROM v_N_TipDecizie WHERE (filtru_rezervat='INS' OR filtru_rezervat IS NULL) AND activ=1 AND id_parinte='" & Replace(value, "'", "''") & "'")
            ' A node with at least one active child row gets PopulateOnDemand, so expanding it
            ' raises TreeNodePopulate. Otherwise it is treated as a leaf, and its expand state is
            ' toggled.
            If .GetDataSet().Tables(0).Rows.Count > 0 Then

                myTreeNode.PopulateOnDemand = True
            Else
                myTreeNode.PopulateOnDemand = False
                myTreeNode.ToggleExpandState()

            End If
            myTreeNode.SelectAction = TreeNodeSelectAction.Select
        End With


        Return myTreeNode
    End Function
End Class
