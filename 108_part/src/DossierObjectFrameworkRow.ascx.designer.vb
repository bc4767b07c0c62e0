Option Strict On
Option Explicit On


Partial Public Class _controls_Executions_DossierObjectFrameworkRow

    '''<summary>
    '''uxNomeclatoreAttributeID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxNomeclatoreAttributeID As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''uxHasSiblingRows control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxHasSiblingRows As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''uxAssociationTypeListPreviousValue control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxAssociationTypeListPreviousValue As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''uxIsPenult control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxIsPenult As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''uxDBObjectID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxDBObjectID As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''uxRecordIndexLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxRecordIndexLabel As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''uxRowIndex control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxRowIndex As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''uxArticleIndexTextBox control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxArticleIndexTextBox As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''uxArticleTextBox control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxArticleTextBox As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''uxAlineatIndexTextBox control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxAlineatIndexTextBox As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''uxAlineatTextBox control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxAlineatTextBox As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''uxPunctIndexTextBox control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxPunctIndexTextBox As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''uxPunctTextBox control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxPunctTextBox As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''uxTezaIndexTextBox control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxTezaIndexTextBox As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''uxTezaTextBox control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxTezaTextBox As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''uxLiteraIndexTextBox control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxLiteraIndexTextBox As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''uxLiteraTextBox control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxLiteraTextBox As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''uxActNormativList control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxActNormativList As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''uxSelectedAttributeName control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxSelectedAttributeName As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''uxAssociationTypeList control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxAssociationTypeList As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''uxSearchButton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxSearchButton As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''uxSearchResultsRepeater control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxSearchResultsRepeater As Global.System.Web.UI.WebControls.Repeater

    '''<summary>
    '''divSearchResults control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divSearchResults As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''uxNoSearchResultsMessage control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxNoSearchResultsMessage As Global.System.Web.UI.HtmlControls.HtmlTableRow

    '''<summary>
    '''uxToManyRecordsMessage control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uxToManyRecordsMessage As Global.System.Web.UI.HtmlControls.HtmlTableRow

    '''<summary>
    '''Profile property.
    '''</summary>
    '''<remarks>
    '''Auto-generated property.
    '''</remarks>
    Protected ReadOnly Property Profile() As Global.System.Web.Profile.DefaultProfile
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
    Protected ReadOnly Property ApplicationInstance() As Global.ASP.global_asax
        Get
            Return CType(Me.Context.ApplicationInstance, Global.ASP.global_asax)
        End Get
    End Property
End Class
