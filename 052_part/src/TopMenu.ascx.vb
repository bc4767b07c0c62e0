' Builds the top navigation from a site map provider: the root's children are bound to a repeater,
' and each child's own children become a hidden list of links under a placeholder. Which links
' appear comes either from a per-session cache of allowed page names or, when the cached user or
' department differs from the session's, from permission lookups and an insolvency-section check.
' Page_Load must run SetSqlParameters before SetHeaderMenu, because CheckViewRights reads the
' action and page from the shared parameter array. On a cache miss PrepareMenu both renders a link
' and appends its page name to the string SetHeaderMenu later stores in session.
Imports System.Data
Imports System.Data.SqlClient
Imports ECRIS.Court.BusinessLogic
Imports System.Web.UI.HtmlControls
Imports System.Configuration

Partial Class _controls_TopMenu
    Inherits System.Web.UI.UserControl
#Region "Parameters"
    ''' <summary>
    ''' Session keys: the first two record the user and department the cached menu was built for,
    ''' the third holds the cached semicolon-separated list of allowed page names.
    ''' </summary>
    Private Const TM_USER_ID As String = "TopMenuUserId"
    Private Const TM_DEPARTMENT_ID As String = "TopMenuDepartmentId"
    Private Const TOP_MENU As String = "TopMenu"

    Private _cssSubMenuFirst As String
    Private _cssSubMenuLast As String
    Private _cssSelectedLink As String

    Private _connectionString As String
    ''' <summary>
    ''' CheckViewRights reads slot 2 (the action) and slot 3 (the page name, set per link) from this
    ''' array.
    ''' </summary>
    Private _sqlParam(5) As SqlParameter

    Private _currentPage As String
    Private _subMenu() As String
    ''' <summary>
    ''' Grows as "a.aspx;b.aspx;" during a cache miss and stays Nothing if no link was allowed.
    ''' </summary>
    Private _subMenuStr As String
    ''' <summary>
    ''' Set when any permission lookup throws; it stops the cache from being written on this
    ''' request.
    ''' </summary>
    Private _permissionCheckFailed As Boolean = False

    ''' <summary>
    ''' Setting this to AdminSiteMap turns IsAdmin on, which skips permission lookups and makes
    ''' ResolveUrlAdminClient prefix URLs with admin/.
    ''' </summary>
    Private _siteMapProviderName As String = "MainSiteMap"
    Private smProvider As SiteMapProvider
#End Region

#Region "Properties"

    Public ReadOnly Property IsAdmin
        Get
            Return _siteMapProviderName = "AdminSiteMap"
        End Get
    End Property

    Public WriteOnly Property CssSubMenuFirst() As String
        Set(ByVal value As String)
            _cssSubMenuFirst = value
        End Set
    End Property

    Public WriteOnly Property CssSubMenuLast() As String
        Set(ByVal value As String)
            _cssSubMenuLast = value
        End Set
    End Property

    Public WriteOnly Property CssSelectedLink() As String
        Set(ByVal value As String)
            _cssSelectedLink = value
        End Set
    End Property

    Public Property SiteMapProviderName() As String
        Get
            Return _siteMapProviderName
        End Get
        Set(ByVal value As String)
            _siteMapProviderName = value
        End Set
    End Property
#End Region

#Region "Methods"

    Protected Function ResolveUrlAdminClient(ByVal urlToResolve As String) As String
        If IsAdmin Then
            ' Replace rewrites every "~/" occurrence, so "~/x.aspx" becomes "~/admin/x.aspx"
            ' before it is resolved.
            urlToResolve = urlToResolve.Replace("~/", "~/admin/")
        End If

        Dim url As String = ResolveClientUrl(urlToResolve)
        Return url
    End Function

#End Region

#Region "Page Events"

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not IsPostBack Then
            Binding()
        End If

        ' These are set on every request, postback or not, because SetHeaderMenu needs smProvider
        ' for the nodes and _currentPage to mark the selected link.
        _connectionString = ConfigurationManager.ConnectionStrings("ConnectionString").ConnectionString
        _currentPage = Utilities.GetPage(Request.AppRelativeCurrentExecutionFilePath)
        smProvider = SiteMap.Providers(_siteMapProviderName)

        SetSqlParameters()
        SetHeaderMenu()

    End Sub

    Private Sub Binding()
    End Sub

    Private Sub SetSqlParameters()
        ' Values are read from session on each load, so permission lookups use the current user
        ' and department.
        _sqlParam(0) = New SqlParameter("@id_personal", Session("id_user"))
        _sqlParam(1) = New SqlParameter("@id_departament", Convert.ToInt32(Session("id_departament")))
        _sqlParam(2) = New SqlParameter("@actiune", "C")

        _sqlParam(3) = New SqlParameter()
        _sqlParam(3).ParameterName = "@pagina_curenta"

        _sqlParam(4) = New SqlParameter()
        _sqlParam(4).ParameterName = "@user_is_authorised"
        _sqlParam(4).SqlDbType = System.Data.SqlDbType.Int
        _sqlParam(4).Size = 4
        _sqlParam(4).Direction = System.Data.ParameterDirection.Output
        _sqlParam(4).IsNullable = False

        _sqlParam(5) = New SqlParameter()
        _sqlParam(5).ParameterName = "@id_interface"
        _sqlParam(5).SqlDbType = System.Data.SqlDbType.Int
        _sqlParam(5).Size = 4
        _sqlParam(5).Direction = System.Data.ParameterDirection.Output
        _sqlParam(5).IsNullable = False
    End Sub

    Private Function IsSameUser() As Boolean
        ' A missing stored user counts as a different user, which forces the menu to be rebuilt
        ' and the cache rewritten.
        If Session(TM_USER_ID) Is Nothing Or Session(TM_USER_ID) <> Session("id_user") Then
            Return False
        Else
            Return True
        End If
    End Function

    Private Function IsSameDepartment() As Boolean
        ' Both sides pass through an integer, so a session department of "07" is stored as "7" and
        ' matches "7" on later requests.
        If Session(TM_DEPARTMENT_ID) Is Nothing Or Session(TM_DEPARTMENT_ID) <> Convert.ToInt32(Session("id_departament")).ToString Then
            Return False
        Else
            Return True
        End If
    End Function

    Private Sub SetHeaderMenu()
        Dim myTemplate As HtmlGenericControl
        Dim myTempUL As HtmlGenericControl
        If smProvider.RootNode.HasChildNodes Then
            rptRoot.DataSource = smProvider.RootNode.ChildNodes
            rptRoot.DataBind()

            If Not Session(TOP_MENU) Is Nothing Then
                ' The cached string ends with ";", so the split also yields a trailing empty
                ' entry.
                _subMenu = Session(TOP_MENU).ToString().Split(";")
            End If

            For Each chNode As SiteMapNode In smProvider.RootNode.ChildNodes
                If chNode.HasChildNodes Then
                    Dim ulMenu As New HtmlGenericControl("ul")
                    ulMenu.Style.Add("display", "none")
                    ' The list id is the parent title with spaces removed; the DisplaySubMenu
                    ' script from PrepareMenu uses the same id.
                    ulMenu.Attributes.Add("id", chNode.Title.Replace(" ", String.Empty))

                    For i As Integer = 0 To chNode.ChildNodes.Count - 1
                        ' Cache hit: a child is kept only if its page name is in the cached list,
                        ' stopping at the first match. VB And evaluates all three conditions each
                        ' time.
                        If _subMenu IsNot Nothing And IsSameUser() And IsSameDepartment() Then
                            For Each page As String In _subMenu
                                If Utilities.GetPage(chNode.ChildNodes(i).Url) = page Then
                                    ulMenu.Controls.Add(PrepareMenu(chNode, i))
                                    Exit For
                                End If
                            Next
                        Else
                            'inca verifica daca id_departament-ul curent e cel al sectiei de insolventa
                            If chNode.ChildNodes(i).Url.ToLower().Contains("/insolvency.aspx") Then
                                ' Insolvency links skip the permission lookup and depend only on
                                ' the insolvency check and on the department matching the
                                ' session's insolvency section.
                                If Utilities.IsInsolvency() AndAlso Trim(Session("sectie_insolventa")) = Trim(Session("id_departament")) Then
                                    ulMenu.Controls.Add(PrepareMenu(chNode, i))
                                End If
                            Else
                                If CheckViewRights(chNode.ChildNodes(i).Url) Then
                                    ulMenu.Controls.Add(PrepareMenu(chNode, i))
                                End If
                            End If
                        End If
                    Next

                    ' Every sub-list is added hidden; PrepareMenu emits a DisplaySubMenu call for
                    ' the section holding the current page.
                    phSubMenu.Controls.Add(ulMenu)
                End If
            Next

            ' The cache is written only when the user or department changed and every permission
            ' lookup completed. PrepareMenu fills _subMenuStr when the user or department changed.
            ' If no page was allowed, Nothing is stored, so later requests skip the cache and
            ' check rights again.
            If (Not IsSameUser() Or Not IsSameDepartment()) And Not _permissionCheckFailed Then
                Session(TOP_MENU) = _subMenuStr
                Session(TM_USER_ID) = Session("id_user")
                Session(TM_DEPARTMENT_ID) = Convert.ToInt32(Session("id_departament")).ToString
            End If

            ' An extra visible list with one empty item is appended after the section lists
            ' whenever the root has children.
            myTempUL = New HtmlGenericControl("ul")
            myTempUL.Style.Add("display", "block")
            myTempUL.Attributes.Add("id", "MyTempUL")

            myTemplate = New HtmlGenericControl("li")
            myTempUL.Controls.Add(myTemplate)
            phSubMenu.Controls.Add(myTempUL)
        End If
    End Sub

    Private Function PrepareMenu(ByVal chNode As SiteMapNode, ByVal count As Integer) As HtmlGenericControl
        ' Only on a cache miss; on a hit the cached string is reused, so nothing is appended.
        If Not IsSameUser() Or Not IsSameDepartment() Then
            _subMenuStr &= Utilities.GetPage(chNode.ChildNodes(count).Url) & ";"
        End If

        Dim liRow As New HtmlGenericControl("li")
        Dim href As New HtmlAnchor()

        ' count is the child's index in the site map, not among the shown links, so if the first
        ' child was filtered out no shown item gets the first-item class.
        If count = 0 Then
            liRow.Attributes.Add("class", _cssSubMenuFirst)
        End If

        ' With a single child both conditions hold; Attributes.Add replaces the earlier class
        ' value, so the last-item class wins.
        If count = chNode.ChildNodes.Count - 1 Then
            liRow.Attributes.Add("class", _cssSubMenuLast)
        End If

        href.HRef = ResolveClientUrl(chNode.ChildNodes(count).Url)
        'daca suntem pe interfata de Insolventa si user-ul e cel de insolventa:
        '- la click pe link-urile din submeniul principal sa fiu redirectat pe aplicatia web (interfata de insolventa)
        If Utilities.IsInsolvency() AndAlso Trim(Session("sectie_insolventa")) = Trim(Session("id_departament")) Then
            If chNode.ChildNodes(count).Url.Contains("/rapoarte.aspx") Then
                ' For the insolvency section's user, these two links call a client function with
                ' the session's insolvency application URL instead of navigating locally.
                href.HRef = "javascript:redirectToInsolventa('" & Session("url_app_insolventa") & "/rapoarte.aspx')"
            ElseIf chNode.ChildNodes(count).Url.ToLower().Contains("/insolvency.aspx") Then
                href.HRef = "javascript:redirectToInsolventa('" & Session("url_app_insolventa") & "/mainmenu.aspx')"
            End If
        End If

        href.InnerHtml = chNode.ChildNodes(count).Title

        ' Compares the page names Utilities.GetPage derives from the current request and from the
        ' child URL.
        If _currentPage = Utilities.GetPage(chNode.ChildNodes(count).Url) Then
            Dim script As New HtmlGenericControl("script")
            script.InnerHtml = String.Format("DisplaySubMenu('{0}', document.getElementById('nav1{0}'))", chNode.Title.Replace(" ", String.Empty))
            phScript.Controls.Add(script)
            phScript.Visible = True

            ' This replaces any first or last class set above, so a selected item loses its
            ' position class.
            liRow.Attributes.Add("class", "Selected")
        End If

        liRow.Controls.Add(href)

        Return liRow
    End Function

    Private Function CheckViewRightsExtra(ByVal page As String) As Boolean
        'functia are scopul de a afisa sau nu link-uri/pagina care sunt
        'afisate/nu sunt afisate doar daca un anumit parametru din tabela MASTER_CONFIG este activ/inactiv
        Dim canView As Boolean = True

        ' Any error reading the configuration leaves canView True, so the link stays visible.
        Try
            Select Case page
                Case "dosar_executare_civila.aspx"
                    ' Only this page is gated here; every other page name returns True.
                    If Utilities.GetMasterConfigParameterINT("afiseaza_executari_civile") = 0 Then
                        canView = False
                    End If
            End Select
        Catch ex As Exception
        End Try

        Return canView
    End Function

    Private Function CheckViewRights(ByVal page As String) As Boolean
        Dim canView As Boolean

        If IsAdmin Then
            canView = True
        Else
            ' "~/dosare/lista.aspx?tip=1" becomes "lista.aspx?tip=1", then "lista.aspx" below. A
            ' "?" at position 0 is left in place because index must be above 0.
            Dim tempPage As String = page.Substring(page.LastIndexOf("/") + 1)
            Dim index = tempPage.IndexOf("?")

            If index > 0 Then
                tempPage = tempPage.Substring(0, tempPage.IndexOf("?"))
            End If

            _sqlParam(3).Value = tempPage

            Try
                ' The action passed is "C", taken from slot 2.
                Dim permission As Hashtable = PermissionController.CheckPermission(_sqlParam(3).Value, _sqlParam(2).Value, Session("id_user"), Session("id_departament"))
                ' The link shows only when the lookup authorises it and CheckViewRightsExtra
                ' allows it; And evaluates both sides.
                canView = Convert.ToBoolean(permission("UserIsAuthorised") And CheckViewRightsExtra(tempPage))
            Catch ex As Exception
                ' canView keeps its default False, hiding the link, and the flag blocks caching so
                ' the next request checks again.
                _permissionCheckFailed = True
                System.Diagnostics.Trace.TraceError(ex.ToString())
            End Try
        End If

        Return canView
    End Function

    Protected Sub rptRoot_ItemDataBound(sender As Object, e As System.Web.UI.WebControls.RepeaterItemEventArgs) Handles rptRoot.ItemDataBound
        ' Header, footer and separator items are skipped.
        If e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.Item Then
            Dim node As SiteMapNode = DirectCast(e.Item.DataItem, SiteMapNode)

            ' A root titled "Start" in any letter case shows the phStart template; every other
            ' root shows phOthers.
            If node.Title.ToLower() = "start" Then
                DirectCast(e.Item.FindControl("phStart"), PlaceHolder).Visible = True
            Else
                DirectCast(e.Item.FindControl("phOthers"), PlaceHolder).Visible = True
            End If
        End If
    End Sub
#End Region

End Class
