Partial Public Class RapPar05_CondicaSedintelor

    '''<summary>
    '''divTitle control.
    '''</summary>
    Protected WithEvents divTitle As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''WcMessagePlaceholder1 control.
    '''</summary>
    Protected WithEvents WcMessagePlaceholder1 As Global._controls_wcMessagePlaceholder

    '''<summary>
    '''lblIdComplet control.
    '''</summary>
    Protected WithEvents lblIdComplet As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''WcComboIdComplet control.
    '''</summary>
    Protected WithEvents WcComboIdComplet As Global._controls_wcCombo

    '''<summary>
    '''lblMatter control.
    '''</summary>
    Protected WithEvents lblMatter As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''chkMatter control.
    '''</summary>
    Protected WithEvents chkMatter As Global.System.Web.UI.WebControls.CheckBoxList

    '''<summary>
    '''lblStadiu control.
    '''</summary>
    Protected WithEvents lblStadiu As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''chkStage control.
    '''</summary>
    Protected WithEvents chkStage As Global.System.Web.UI.WebControls.CheckBoxList

    '''<summary>
    '''WcDateFrom control.
    '''</summary>
    Protected WithEvents WcDateFrom As Global._controls_wcDateInput

    '''<summary>
    '''btnAlege control.
    '''</summary>
    Protected WithEvents btnAlege As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''rbA4 control.
    '''</summary>
    Protected WithEvents rbA4 As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''rbA3 control.
    '''</summary>
    Protected WithEvents rbA3 As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''rbLandscape control.
    '''</summary>
    Protected WithEvents rbLandscape As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''rbPortrait control.
    '''</summary>
    Protected WithEvents rbPortrait As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''btnFiltreaza control.
    '''</summary>
    Protected WithEvents btnFiltreaza As Global.ECRIS.Court.Controls.CourtButton

    '''<summary>
    '''divBasic control.
    '''</summary>
    Protected WithEvents divBasic As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''divTitle2 control.
    '''</summary>
    Protected WithEvents divTitle2 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''btnInapoi control.
    '''</summary>
    Protected WithEvents btnInapoi As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''lblNumberOfPages control.
    '''</summary>
    Protected WithEvents lblNumberOfPages As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblCurrentPage control.
    '''</summary>
    Protected WithEvents lblCurrentPage As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''comboPages control.
    '''</summary>
    Protected WithEvents comboPages As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''hypDownloadDocument control.
    '''</summary>
    Protected WithEvents hypDownloadDocument As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''hiddenReportStamp control.
    '''</summary>
    Protected WithEvents hiddenReportStamp As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''Repeater1 control.
    '''</summary>
    Protected WithEvents Repeater1 As Global.System.Web.UI.WebControls.Repeater

    '''<summary>
    '''divPreview control.
    '''</summary>
    Protected WithEvents divPreview As Global.System.Web.UI.HtmlControls.HtmlGenericControl
End Class
