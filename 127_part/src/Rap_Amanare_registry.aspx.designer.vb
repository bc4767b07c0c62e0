Partial Public Class Rap_Amanare_Registry

    Protected WithEvents divTitle As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    Protected WithEvents WcMessagePlaceholder1 As _controls_wcMessagePlaceholder

    Protected WithEvents WcDateFrom As _controls_wcDateInput

    Protected WithEvents WcDateTo As _controls_wcDateInput

    Protected WithEvents uxSortColumnList As Global.System.Web.UI.WebControls.DropDownList

    Protected WithEvents uxSortOrderList As Global.System.Web.UI.WebControls.DropDownList

    Protected WithEvents rbA4 As Global.System.Web.UI.WebControls.RadioButton

    Protected WithEvents rbA3 As Global.System.Web.UI.WebControls.RadioButton

    Protected WithEvents rbLandscape As Global.System.Web.UI.WebControls.RadioButton

    Protected WithEvents rbPortrait As Global.System.Web.UI.WebControls.RadioButton

    Protected WithEvents btnFiltreaza As Global.ECRIS.Court.Controls.CourtButton

    Protected WithEvents divBasic As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    Protected WithEvents divTitle2 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    Protected WithEvents btnInapoi As Global.System.Web.UI.WebControls.Button

    Protected WithEvents lblNumberOfPages As Global.System.Web.UI.WebControls.Label

    Protected WithEvents lblCurrentPage As Global.System.Web.UI.WebControls.Label

    Protected WithEvents comboPages As Global.System.Web.UI.WebControls.DropDownList

    Protected WithEvents hypDownloadDocument As Global.System.Web.UI.WebControls.HyperLink

    Protected WithEvents hiddenReportStamp As Global.System.Web.UI.WebControls.HiddenField

    Protected WithEvents Repeater1 As Global.System.Web.UI.WebControls.Repeater

    Protected WithEvents divPreview As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    Protected ReadOnly Property Profile() As Global.System.Web.Profile.DefaultProfile
        Get
            Return CType(Me.Context.Profile, Global.System.Web.Profile.DefaultProfile)
        End Get
    End Property

    Protected ReadOnly Property ApplicationInstance() As Global.ASP.global_asax
        Get
            Return CType(Me.Context.ApplicationInstance, Global.ASP.global_asax)
        End Get
    End Property
End Class
