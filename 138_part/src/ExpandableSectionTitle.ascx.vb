Public Class _controls_Executions_ExpandableSectionTitle
    Inherits System.Web.UI.UserControl

    Protected WithEvents uxExpandStateImage As Global.System.Web.UI.WebControls.Image

    Protected WithEvents uxExpandableLink As Global.System.Web.UI.WebControls.HyperLink

    Protected WithEvents uxSectionTitleLabel As Global.System.Web.UI.WebControls.Label

    Protected WithEvents HeaderElement As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    Protected WithEvents uxExpandableRegionHidden As Global.System.Web.UI.WebControls.HiddenField

#Region " Public Variables Declaration"
    'Public Variables Declaration
    Public _ShowLinkText As String
    Public _HideLinkText As String
    'End Public Variables Declaration
#End Region

#Region " Private Constant Declarations"
    'Private Constant Declarations
    'End Private Constant Declarations
#End Region

#Region " Private Variables Declarations"
    'Private Variables Declarations
    Private _dataSectionId As String
    Private _dataSectionClientId As String
    'End Private Variables Declarations
#End Region

#Region " Protected Properties"
    'Protected Properties

    Protected ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return CType(Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property

    Protected ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return CType(Context.ApplicationInstance, ASP.global_asax)
        End Get
    End Property
    'End Protected Properties
#End Region

#Region " Event Handlers"
    'Event Handlers
    'End Event Handlers
#End Region

#Region " Constructors and Finalizers"
    'Constructors and Finalizers
    'End Constructors and Finalizers
#End Region

#Region " Page_... Methods"
    'Page_... Methods
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)
        ' The link texts are loaded here, and also by IsSectionExpanded when it is set before
        ' OnLoad.
        _ShowLinkText = Resources.GlobalResources.ShowLink_text
        _HideLinkText = Resources.GlobalResources.HideLink_Text

        ' A "javascript:" URL keeps the link from navigating away when it is clicked.
        uxExpandableLink.NavigateUrl = "javascript:"

        ' DataSectionID must name a control that GetControl returns as an HtmlControl. Otherwise
        ' the cast or the attribute write throws, because this path has no Nothing check.
        If Not String.IsNullOrEmpty(_dataSectionId) Then
            Dim datasectiontobehidden As System.Web.UI.HtmlControls.HtmlControl = DirectCast(CType(Page, PageBase).GetControl(_dataSectionId), System.Web.UI.HtmlControls.HtmlControl)
            ' This replaces the section's whole class with the hidden field value, so any other
            ' CSS classes on that section are lost. The value is "show" or "inv"; an empty value,
            ' before anything sets it, becomes "show", as the section is drawn then.
            If String.IsNullOrEmpty(uxExpandableRegionHidden.Value) Then uxExpandableRegionHidden.Value = "show"
            datasectiontobehidden.Attributes.Add("class", uxExpandableRegionHidden.Value)
            ' Any value except "show", including an empty field, gets the show text and the down
            ' arrow.
            uxExpandableLink.Text = CStr(IIf(uxExpandableRegionHidden.Value = "show", _HideLinkText, _ShowLinkText))
            uxExpandStateImage.ImageUrl = CStr(IIf(uxExpandableRegionHidden.Value = "show", ResolveUrl("~/imagesNEW/arrow_up.gif"), ResolveUrl("~/imagesNEW/arrow_down.gif")))
            ' A click switches the hidden field between "show" and "inv" and applies it to the section, the link and the arrow.
            uxExpandableLink.Attributes("onclick") = String.Format("var h=document.getElementById('{0}'),v=h.value=='show'?'inv':'show';h.value=v;document.getElementById('{1}').className=v;this.innerHTML=v=='show'?'{2}':'{3}';document.getElementById('{4}').src=v=='show'?'{5}':'{6}';", HiddenRegionClientID, _dataSectionClientId, _HideLinkText, _ShowLinkText, ImageClientID, ResolveUrl("~/imagesNEW/arrow_up.gif"), ResolveUrl("~/imagesNEW/arrow_down.gif"))
        End If
    End Sub
    'End Page_... Methods
#End Region

#Region " Public Methods"
    'Public Methods
    'End Public Methods
#End Region

#Region " Protected Methods"
    'Protected Methods
    'End Protected Methods
#End Region

#Region " Private Methods"
    'Private Methods
    'End Private Methods
#End Region

#Region " Public Properties"
    'Public Properties
    Public Property SectionTitle() As String
        Get
            Return uxSectionTitleLabel.Text
        End Get
        Set(ByVal value As String)
            uxSectionTitleLabel.Text = value
        End Set
    End Property

    Public Property DataSectionID() As String
        Get
            Return _dataSectionId
        End Get
        Set(ByVal value As String)
            _dataSectionId = value
        End Set
    End Property

    Public Property DataSectionClientID() As String
        Get
            Return _dataSectionClientId
        End Get
        Set(ByVal value As String)
            _dataSectionClientId = value
        End Set
    End Property


    Public ReadOnly Property LinkClientID() As String
        Get
            Return uxExpandableLink.ClientID
        End Get
    End Property

    Public ReadOnly Property ImageClientID() As String
        Get
            Return uxExpandStateImage.ClientID
        End Get
    End Property

    Public ReadOnly Property HiddenRegionClientID() As String
        Get
            Return uxExpandableRegionHidden.ClientID
        End Get
    End Property

    <System.Configuration.DefaultSettingValue("False")> _
    Public Property IsSectionExpanded() As Boolean
        Get
            ' Only "inv" counts as collapsed, so an empty hidden field reads as expanded, as OnLoad
            ' draws it.
            If uxExpandableRegionHidden.Value = "inv" Then
                Return False
            Else
                Return True
            End If
        End Get
        Set(ByVal value As Boolean)
            If value Then
                uxExpandableRegionHidden.Value = "show"
            Else
                uxExpandableRegionHidden.Value = "inv"
            End If
            ' This looks the section up even when DataSectionID is empty. A missing section only
            ' skips the class update; the link and arrow still change.
            Dim datasectiontobehidden As System.Web.UI.HtmlControls.HtmlControl = DirectCast(CType(Page, PageBase).GetControl(_dataSectionId), System.Web.UI.HtmlControls.HtmlControl)
            If Not datasectiontobehidden Is Nothing Then
                datasectiontobehidden.Attributes.Add("class", uxExpandableRegionHidden.Value)
            End If
            If String.IsNullOrEmpty(_ShowLinkText) Then _ShowLinkText = Resources.GlobalResources.ShowLink_text
            If String.IsNullOrEmpty(_HideLinkText) Then _HideLinkText = Resources.GlobalResources.HideLink_Text
            uxExpandableLink.Text = CStr(IIf(uxExpandableRegionHidden.Value = "show", _HideLinkText, _ShowLinkText))
            uxExpandStateImage.ImageUrl = CStr(IIf(uxExpandableRegionHidden.Value = "show", ResolveUrl("~/imagesNEW/arrow_up.gif"), ResolveUrl("~/imagesNEW/arrow_down.gif")))
        End Set
    End Property


    <System.Configuration.DefaultSettingValue("1")> _
    Public Property SectionLevel() As Integer
        Get
            ' This matches the exact class string. A header whose class was set any other way
            ' reads as level 0.
            If HeaderElement.Attributes("class") = "TitluFormular" Then
                Return 1
            ElseIf HeaderElement.Attributes("class") = "TitluFormularLv2" Then
                Return 2
            ElseIf HeaderElement.Attributes("class") = "TitluFormularLv2JF" Then
                Return 3
            Else
                Return 0
            End If
        End Get
        Set(ByVal value As Integer)
            ' Values outside 1 to 3 fall back to level 1, so setting 5 reads back as 1.
            Select Case value
                Case 1
                    HeaderElement.Attributes("class") = "TitluFormular"
                Case 2
                    HeaderElement.Attributes("class") = "TitluFormularLv2"
                Case 3
                    HeaderElement.Attributes("class") = "TitluFormularLv2JF"
                Case Else
                    HeaderElement.Attributes("class") = "TitluFormular"
            End Select
        End Set
    End Property

    Public Property Height() As String
        Get
            Return HeaderElement.Style("height")
        End Get
        Set(ByVal value As String)
            ' Add overwrites any earlier height.
            HeaderElement.Style.Add("height", value)
        End Set
    End Property
    'End Public Properties
#End Region

End Class
