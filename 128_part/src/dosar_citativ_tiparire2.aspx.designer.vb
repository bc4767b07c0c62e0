Option Strict On
Option Explicit On

Partial Public Class dosar_citativ_tiparire2

    '''<summary>
    '''rptJudecator control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rptJudecator As Global.System.Web.UI.WebControls.Repeater

    '''<summary>
    '''rptMagistrat control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rptMagistrat As Global.System.Web.UI.WebControls.Repeater

    '''<summary>
    '''rptGrefier control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rptGrefier As Global.System.Web.UI.WebControls.Repeater

    '''<summary>
    '''phCuComplet control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents phCuComplet As Global.System.Web.UI.WebControls.PlaceHolder

    '''<summary>
    '''phCuNrComplet control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents phCuNrComplet As Global.System.Web.UI.WebControls.PlaceHolder

    '''<summary>
    '''rptParte control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rptParte As Global.System.Web.UI.WebControls.Repeater

    '''<summary>
    '''phParti control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents phParti As Global.System.Web.UI.WebControls.PlaceHolder

    '''<summary>
    '''phCitativData control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents phCitativData As Global.System.Web.UI.WebControls.PlaceHolder

    '''<summary>
    '''form1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm
End Class
