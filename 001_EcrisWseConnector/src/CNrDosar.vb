Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Strings
Imports System.Web.HttpContext

Public Class CNrDosar
  ''' <summary>
  ''' id_dosar is left untyped and holds 0, raw request text or a value read from the view. Every
  ''' link method tests it with Val, so 0, empty text or text that does not start with a digit all
  ''' mean no dossier.
  ''' </summary>
  Dim id_dosar
    ''' <summary>
    ''' NrDosar is filled from numar_chr cast to text. The query falls back to numar_national when
    ''' numar_chr is NULL, so after a successful lookup it is only empty if both columns are.
    ''' </summary>
    Dim NrDosar
  Dim NrNationalDosar
  ''' <summary>
  ''' IsConfidential is 0 when the session user is the creator or DossierIsVisible is 1, and 1
  ''' otherwise. It stays unset until a query row is read.
  ''' </summary>
  Dim IsConfidential

  Private db As CSQL
  Private dbx As CSQL
  Private myPage as PageBase

  Public Sub New(ByRef _page As PageBase)
        Err.Clear()
        myPage = _page
        db = New CSQL(_page)
    dbx = New CSQL(_page)
  End Sub

  ''' <summary>
  ''' The id comes through GetParamValue, and an empty value becomes 0. A non-zero id loads both
  ''' numbers, the confidentiality flag and the category from v_Dosar for the session's department.
  ''' A zero id copies the raw NrDosar parameter into both numbers, which OutParam then searches by.
  ''' </summary>
  Public Sub InitParam()
        If myPage.GetParamValue("id_dosar") = "" Then
            id_dosar = 0
        Else
            id_dosar = myPage.GetParamValue("id_dosar")
        End If

    ' Val reads the leading digits only. For example, "12abc" gives 12 and "abc" gives 0, so a
    ' non-numeric id takes the NrDosar branch.
    If Val(id_dosar) <> 0 Then
            Dim idTipCategorieCaz = Nothing

            ' The id_departament filter limits the lookup to the user's department. An id from
            ' another department hits EOF, and the number fields keep whatever they held before.
            If db.OpenX("SELECT ISNULL(cast(numar_chr as varchar(25)), numar_national) as numar_chr, numar_national, id_tipcategoriecaz, " & _
                        "case when creator = " & myPage.Session("id_user") & " or DossierIsVisible = 1 then 0 else 1 end As IsConfidential " & _
                        "FROM v_Dosar WITH(NOLOCK) WHERE id_dosar = " & Val(id_dosar) & " AND id_departament = " & myPage.Session("id_departament")) And Not db.EOF() Then
                NrDosar = db.Da("numar_chr")
                NrNationalDosar = db.Da("numar_national")
                IsConfidential = db.Da("IsConfidential")
                idTipCategorieCaz = db.Da("id_tipcategoriecaz")
            End If

            ' idTipCategorieCaz is still Nothing here when no row matched.
            Check(id_dosar, idTipCategorieCaz)
    Else
            ' id_dosar stays 0 in this branch, so the link methods show the not-found message
            ' unless OutParam later finds a match.
            NrDosar = myPage.GetParamValue("NrDosar")
            NrNationalDosar = myPage.GetParamValue("NrDosar")
        End If

  End Sub

    ''' <summary>
    ''' This does the same lookup as InitParam, but it reads id_dosar from the query string first
    ''' and falls back to the posted form. The branch is chosen by Utilities.HasValue instead of
    ''' Val, so a non-numeric id still runs the query, with Val giving 0.
    ''' </summary>
    Public Sub InitParam2()
        id_dosar = myPage.Request.QueryString("id_dosar")

        If Utilities.IsNullValue(id_dosar, True) Then
            id_dosar = myPage.Request.Form("id_dosar")
        End If

        If Utilities.HasValue(id_dosar, True) Then
            Dim idTipCategorieCaz = Nothing

            If db.OpenX("SELECT ISNULL(cast(numar_chr as varchar(25)), numar_national) as numar_chr, numar_national, id_tipcategoriecaz, " & _
                        "case when creator = " & myPage.Session("id_user") & " or DossierIsVisible = 1 then 0 else 1 end As IsConfidential " & _
                        "FROM v_Dosar WITH(NOLOCK) WHERE id_dosar = " & Val(id_dosar) & " AND id_departament = " & myPage.Session("id_departament")) And Not db.EOF() Then
                NrDosar = db.Da("numar_chr")
                NrNationalDosar = db.Da("numar_national")
                IsConfidential = db.Da("IsConfidential")
                idTipCategorieCaz = db.Da("id_tipcategoriecaz")
            End If

      Check(id_dosar, idTipCategorieCaz)
    Else
      NrDosar = myPage.GetParamValue("NrDosar")
      NrNationalDosar = myPage.GetParamValue("NrDosar")
    End If
  End Sub

    ''' <summary>
    ''' The local number wins, and the national one is used when NrDosar is empty or unset, since
    ''' Len of Nothing is 0.
    ''' </summary>
    Public Function OutNrDosar()
        If Len(NrDosar) = 0 Then
            OutNrDosar = NrNationalDosar
        Else
            OutNrDosar = NrDosar
        End If
    End Function

    Public Function OutNrNationalDosar()
        OutNrNationalDosar = NrNationalDosar
    End Function

    Public Function OutDosarIsConfidential()
        OutDosarIsConfidential = IsConfidential
    End Function

    ''' <summary>
    ''' InitParam runs first. The dossier is then searched by number, matching numar_national or
    ''' numar_chr against the trimmed NrDosar, and the function returns the found id or 0. For
    ''' example, with no id_dosar and NrDosar=1234, both numbers become "1234", the query matches
    ''' either column, and id_dosar takes the row's id.
    ''' </summary>
    Public Function OutParam()
        InitParam()

        If db.OpenX("SELECT id_dosar, id_tipcategoriecaz, numar_national, numar_chr, " & _
                    "case when creator = " & myPage.Session("id_user") & " or DossierIsVisible = 1 then 0 else 1 end As IsConfidential " & _
                    "FROM v_Dosar NOLOCK WHERE (numar_national = '" & Trim(myPage.Inloc(NrDosar)) & "' OR numar_chr = '" & Trim(myPage.Inloc(NrDosar)) & "' ) AND id_departament = " & myPage.Session("id_departament")) And Not db.EOF() Then
            id_dosar = db.Da("id_dosar")
            Dim idTipCategorieCaz = db.Da("id_tipcategoriecaz")
            NrDosar = db.Da("numar_chr")
            NrNationalDosar = db.Da("numar_national")
            IsConfidential = db.Da("IsConfidential")

            'daca dossierul e confidential si utilizatorul curent nu are acces, iesim
            If IsConfidential Then
                myPage.Response.Write("<div class=""mesajEroare"">Dosar confidential</div>")
                myPage.Response.End()
            End If
      Check(id_dosar, idTipCategorieCaz)
    Else
      ' A missing row resets the id to 0, so callers and the link methods treat the dossier as
      ' absent.
      id_dosar = 0
    End If
    OutParam = id_dosar
  End Function

    ''' <summary>
    ''' The search box is returned as a string. Its script navigates to
    ''' ProcessSearchFormTextbox.aspx with the typed number and the page's class name, and the text
    ''' field starts with the national number run through Inloc.
    ''' </summary>
    Public Function BuildDossierSearchFormString() As String

        Dim sb As New System.Text.StringBuilder()
        sb.Append("  <script type=""text/javascript"">" & vbCrLf)

        sb.Append("    function SearchDossierRequested(){" & vbCrLf)
        sb.Append("        elemSearchFormTextbox = document.getElementById('SearchDossierValue');" & vbCrLf)
        ' The page type name is added after & as a bare query item with no '='.
        sb.Append("        document.location.href = '/ProcessSearchFormTextbox.aspx?NrDosar=' + elemSearchFormTextbox.value + '&" & myPage.GetType.Name & "';" & vbCrLf)
        sb.Append("    }" & vbCrLf)

        sb.Append("  </script>" & vbCrLf)

        sb.Append("<div class=""DossierSearchBox"">")

        sb.Append("<table>" & vbLf)
        sb.Append("<tr>" & vbLf)
        sb.Append("<th >Alt dosar:</th>" & vbLf)
        sb.Append("<td>" & vbLf)
        sb.Append("<input type='text'  id='SearchDossierValue' name='NrDosar' value=""" & Trim(myPage.Inloc(NrNationalDosar)) & """ maxlength='25' size='25'>&nbsp;")
        sb.Append("</td>" & vbLf)
        sb.Append("<td>" & vbLf)
        sb.Append("<input type=""button"" onclick=""SearchDossierRequested();"" value=""Afişează"" class=""but"">" & vbLf)
        sb.Append("</td>" & vbLf)
        sb.Append("</tr>" & vbLf)
        sb.Append("</table>" & vbLf)
        sb.Append("</div>")

        Return sb.ToString

    End Function

    ''' <summary>
    ''' This writes the same markup that BuildDossierSearchFormString returns.
    ''' </summary>
    Public Sub DesenareForNET()
        myPage.Response.Write(Me.BuildDossierSearchFormString)
    End Sub

    ''' <summary>
    ''' This variant posts a form with field NrDosar back to pagina_curenta instead of using script
    ''' navigation.
    ''' </summary>
    Public Sub Desenare()

        myPage.Response.Write("<div class=""DossierSearchBox"">")

        myPage.Response.Write("<table>" & vbLf)
        myPage.Response.Write("<form name=frm action='" & myPage.pagina_curenta & "' method='POST'>" & vbLf)
        myPage.Response.Write("<tr>" & vbLf)
        myPage.Response.Write("<th >Alt dosar:</th>" & vbLf)
        myPage.Response.Write("<td>" & vbLf)
        myPage.Response.Write("<input type='text' name='NrDosar' value=""" & Trim(myPage.Inloc(NrNationalDosar)) & """ maxlength='25' >&nbsp;")
        myPage.Response.Write("</td>" & vbLf)
        myPage.Response.Write("<td>" & vbLf)
        myPage.Response.Write("<input type=""submit"" value=""Afişează"" class=""but"">" & vbLf)
        myPage.Response.Write("</td>" & vbLf)
        myPage.Response.Write("</tr>" & vbLf)
        myPage.Response.Write("</form>" & vbLf)
        myPage.Response.Write("</table>" & vbLf)
        myPage.Response.Write("</div>")

    End Sub

    ''' <summary>
    ''' There is no form element here, so submitting depends on a form around it on the page. The
    ''' button first clears an element named id_dosar, so InitParam2 finds no id and falls back to
    ''' the typed NrDosar.
    ''' </summary>
    Public Sub DesenareSP0001Test()
        myPage.Response.Write("<div class=""DossierSearchBox"">")
        myPage.Response.Write("<table>" & vbLf)
        myPage.Response.Write("<tr>" & vbLf)
        myPage.Response.Write("<th >Alt dosar:</th>" & vbLf)
        myPage.Response.Write("<td>" & vbLf)
        myPage.Response.Write("<input type='text' name='NrDosar' value=""" & Trim(myPage.Inloc(NrNationalDosar)) & """ maxlength='25' size='25'>&nbsp;")
        myPage.Response.Write("</td>" & vbLf)
        myPage.Response.Write("<td>" & vbLf)
        myPage.Response.Write("<input type=""submit"" value=""Afişează"" class=""but"" onclick=""javascript:this.document.all('id_dosar').value='';"">" & vbLf)
        myPage.Response.Write("</td>" & vbLf)
        myPage.Response.Write("</tr>" & vbLf)
        myPage.Response.Write("</table>" & vbLf)
        myPage.Response.Write("</div>")
    End Sub
    ''' <summary>
    ''' After the title, this writes either a dosar_detalii.aspx link with the id and the national
    ''' number run through Inloc, or the not-found message when Val(id_dosar) is 0. GetLink builds
    ''' the same markup as a string.
    ''' </summary>
    Public Sub Link(ByVal str As String)
        myPage.Response.Write("<div class=TitluPagina>" & str)


        If Val(id_dosar) <> 0 Then
            myPage.Response.Write("&nbsp;<span><a class=Link href='" & myPage.ResolveClientUrl("~\dosar_detalii.aspx") & "?id_dosar=" & id_dosar & "'>" & myPage.Inloc(NrNationalDosar) & "</a></span>")
    Else
            myPage.Response.Write("<div class=mesajEroare>Nu există nici un dosar cu acest număr în baza de date </div>")
        End If

        myPage.Response.Write("</div>")
    End Sub

    Public Function GetLink(ByVal str As String) As String
        Dim result As String = "<div class=TitluPagina>" & str

        If Val(id_dosar) <> 0 Then
            result = result & "&nbsp;<span><a class=Link href='" & myPage.ResolveClientUrl("~\dosar_detalii.aspx") & "?id_dosar=" & id_dosar & "'>" & myPage.Inloc(NrNationalDosar) & "</a></span>"
        Else
            result = result & "<div class=mesajEroare>Nu există nici un dosar cu acest număr în baza de date </div>"
        End If

        result = result & "</div>"
        Return result
    End Function

    ''' <summary>
    ''' This matches Link, but without the title div, and it writes str only when it is not empty.
    ''' </summary>
    Public Sub LinkWithoutDiv(ByVal str As String)

        If Not String.IsNullOrEmpty(str) Then myPage.Response.Write(str)

        If Val(id_dosar) <> 0 Then
            myPage.Response.Write("<span><a class=Link href='" & myPage.ResolveClientUrl("~\dosar_detalii.aspx") & "?id_dosar=" & id_dosar & "'>" & myPage.Inloc(NrNationalDosar) & "</a></span>")
    Else
            myPage.Response.Write("<div class=mesajEroare>Nu există nici un dosar cu acest număr în baza de date </div>")
        End If

    End Sub

    ''' <summary>
    ''' This is the string form of LinkWithoutDiv, with str placed in front unchanged.
    ''' </summary>
    Public Function GetLinkWithoutDiv(ByVal str As String) As String
        Dim result As String = str

        If Val(id_dosar) <> 0 Then
            result = result & "<span><a class=Link href='" & myPage.ResolveClientUrl("~\dosar_detalii.aspx") & "?id_dosar=" & id_dosar & "'>" & myPage.Inloc(NrNationalDosar) & "</a></span>"
        Else
            result = result & "<div class=mesajEroare>Nu există nici un dosar cu acest număr în baza de date </div>"
        End If

        GetLinkWithoutDiv = result
    End Function

    ''' <summary>
    ''' This returns the national number as plain text without any markup.
    ''' </summary>
    Public Function NoLink()
        NoLink = NrNationalDosar
    End Function

    Public Sub Check(ByVal id, ByVal cat)


    End Sub
End Class
