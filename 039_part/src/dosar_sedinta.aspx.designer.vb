Option Strict On
Option Explicit On


Partial Public Class DosarSedinta

    '''<summary>
    '''divHiddenFields control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divHiddenFields As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''WcMessagePlaceholder1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents WcMessagePlaceholder1 As _controls_wcMessagePlaceholder

    '''<summary>
    '''lblDataSedinta control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblDataSedinta As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''hyperLinkDosarul control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hyperLinkDosarul As Global.System.Web.UI.WebControls.HyperLink
    Protected WithEvents hlListaSedintei As Global.System.Web.UI.WebControls.HyperLink
    Protected WithEvents hlRezultatSedinta As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''WcFMenu1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents WcFMenu1 As _controls_wcFMenu

    '''<summary>
    '''btnModificaComponentaCompletuluiDJ control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnModificaComponentaCompletuluiDJ As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''trModificaComponentaComplet control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents trModificaComponentaComplet As Global.System.Web.UI.HtmlControls.HtmlTableRow

    '''<summary>
    '''repComponentaCompletului control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents repComponentaCompletului As Global.System.Web.UI.WebControls.Repeater

    '''<summary>
    '''cmbProcuror control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cmbProcuror As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''btnModificaProcuror control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnModificaProcuror As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''tdProcuror control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tdProcuror As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''btnModificaPresentaLaSedintaDJ control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnModificaPresentaLaSedintaDJ As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''tdCountPartiInDosar control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tdCountPartiInDosar As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''tdCountCarePrezente control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tdCountCarePrezente As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''tdCountParticipantiInDosar control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tdCountParticipantiInDosar As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''tdCountCarePrezenti control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tdCountCarePrezenti As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''pnlSolutiaSedinteiDeJudecata control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlSolutiaSedinteiDeJudecata As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''tdSolutiaField control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tdSolutiaField As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''tdSolutiaPeScurt control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tdSolutiaPeScurt As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''tdSolutieDataPronuntarii control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tdSolutieDataPronuntarii As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''repDocumentDeSolutionare control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents repDocumentDeSolutionare As Global.System.Web.UI.WebControls.Repeater

    '''<summary>
    '''testDiv control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents testDiv As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Profile property.
    '''</summary>
    '''<remarks>
    '''Auto-generated property.
    '''</remarks>
    Protected Shadows ReadOnly Property Profile() As Global.System.Web.Profile.DefaultProfile
        Get
            Return CType(Me.Context.Profile, Global.System.Web.Profile.DefaultProfile)
        End Get
    End Property

    '''<summary>
    '''ApplicationInstance property.
    '''</summary>
    '''<remarks>
    '''Auto-generated property.
    '''</remarks>
    Protected Shadows ReadOnly Property ApplicationInstance() As Global.ASP.global_asax
        Get
            Return CType(Me.Context.ApplicationInstance, Global.ASP.global_asax)
        End Get
    End Property
End Class
