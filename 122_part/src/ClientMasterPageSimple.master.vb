' Code-behind for a simple master page that builds header markup as strings for pages deriving
' from PageBase. Page_Load stores the hosting page in MyPage and sets its title, and libGlobala
' then writes to that MyPage, so it must run after Page_Load. libHeader returns script, stylesheet
' and print-style tags, plus a wait image the first time in each session. libGlobala returns
' no-cache meta tags, and libFunctions logs and clears any pending legacy Err state.
Imports System.Reflection
Imports log4net
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports ADODB
Partial Public Class ClientMasterPageSimple
    Inherits PageBaseForSimpleMaster
    Protected WithEvents TopMenu1 As _controls_TopMenu
    Protected WithEvents ContentPlaceHolder1 As System.Web.UI.WebControls.ContentPlaceHolder
    Protected WithEvents form1 As System.Web.UI.HtmlControls.HtmlForm
    ''' <summary>
    ''' One shared logger for all instances, named after the declaring type found through
    ''' reflection.
    ''' </summary>
    Private Shared ReadOnly logger As ILog = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType)
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' CType throws InvalidCastException if the hosting page does not derive from PageBase.
        MyPage = CType(Me.Page, PageBase)
        MyPage.Header.Title = MyPage.PageTitlePrefix
    End Sub
    Private Function libHeader() As String
        ' The result starts with a line break, so the markup begins on its own line.
        Dim strResult As String = String.Empty + vbCrLf
        libFunctions()
        ' A missing session value is not equal to "done", so only the first call in a session adds
        ' the wait image. Setting the flag then suppresses it for the rest of the session.
        If Session("optimized") <> "done" Then
            strResult &= "<div align=""center""><img src=""images/wait.gif"" name=""img_wait"" id=""img_wait"" style=""display:'block'""></div>" + vbCrLf
            Session("optimized") = "done"
            ' The hiding script waits for the window load event, so the image shows while the page loads.
            strResult &= "<script>" + vbCrLf
            strResult &= "(function () { var hideWait = function () { document.all[""img_wait""].style.display = 'none'; };" + vbCrLf
            strResult &= "if (window.addEventListener) { window.addEventListener('load', hideWait, false); } else { window.attachEvent('onload', hideWait); } })();" + vbCrLf
            strResult &= "</script>" + vbCrLf
        End If
        strResult &= "<script type=""text/javascript"" language=""JavaScript1.1"" src=""js/data.js""></script>" + vbCrLf
        strResult &= "<script type=""text/javascript"" language=""JavaScript1.1"" src=""js/combotree.js""></script>" + vbCrLf
        strResult &= "<script type=""text/javascript"" language=""JavaScript1.1"" src=""js/combotree_ex.js""></script>" + vbCrLf
        strResult &= "<script type=""text/javascript"" language=""JavaScript1.1"" src=""js/diverse.js""></script>" + vbCrLf
        strResult &= "<script type=""text/javascript"" language=""JavaScript1.1"" src=""js/cmb_tree_dyn.js""></script>" + vbCrLf
        strResult &= "<link rel=""StyleSheet"" href=""css/ecris.css"" type=""text/css"">" + vbCrLf
        strResult &= "<link href=""css/menu.css"" rel=""stylesheet"" type=""text/css"">" + vbCrLf
        ' This print-only style hides elements with class noprint when the page is printed.
        strResult &= "<style type=""text/css"" media=""print"">" + vbCrLf
        strResult &= ".noprint" + vbCrLf
        strResult &= "{" + vbCrLf
        strResult &= "display: none;" + vbCrLf
        strResult &= "}" + vbCrLf
        strResult &= "</style>" + vbCrLf
        Return strResult
    End Function
    Private Function libGlobala() As String
        ' Copies the page name and the session connection onto MyPage, so Page_Load must already
        ' have set MyPage.
        MyPage.pagina_curenta = MyPage.GetCurrentPageName()
        MyPage.database_conn = Session("conexiune")
        Dim strResult As String = String.Empty + vbCrLf
        ' An expiry date in the past, together with the no-cache headers, asks the browser to
        ' refetch the page.
        strResult &= "<META HTTP-EQUIV=""Expires"" CONTENT=""Mon, 01 Jan 1990 00:00:00 GMT"" />" + vbCrLf
        ' The "r" format writes the UTC time as an RFC 1123 date.
        strResult &= "<META HTTP-EQUIV=""Last-Modified"" CONTENT=""" + Now.ToUniversalTime.ToString("r") + """ /> " + vbCrLf
        strResult &= "<META HTTP-EQUIV=""Pragma"" content=""no-cache"" />" + vbCrLf
        strResult &= "<META HTTP-EQUIV=""Cache-Control"" content=""no-cache; must-revalidate; no-store"" />" + vbCrLf
        strResult &= "<META HTTP-EQUIV=""Content-Type"" CONTENT=""text/html; charset=windows-1250"" />" + vbCrLf
        ' Only IE8 gets the tag that makes it render as IE7.
        If PageBase.IsMSIE8() Then
            strResult &= "<META HTTP-EQUIV=""X-UA-Compatible"" CONTENT=""IE=EmulateIE7"">" + vbCrLf
        End If
        Return strResult
    End Function
    Public Sub libFunctions()
        ' Checks the legacy VB Err object and logs its description. Clearing it stops a later
        ' check from logging the same error again.
        If Err.Number <> 0 Then
            logger.Error("functions.aspx - Err: " & Err.Description)
            Err.Clear()
        End If
    End Sub
End Class
