''' <summary>
''' Builds a tree-style dropdown for a web page. The caller sets the public fields, then calls
''' Create once. Create looks up the preselected record's display text, trace value and full path
''' with one query. It then writes four pieces of markup. The first is a script that toggles a
''' popup. The second is a hidden input that posts the selected key under the name in nume. The
''' third is a read-only text box. The last is a hidden iframe whose URL passes every setting to
''' lib/fill_combo_tree_dinamic.aspx, which fills the list. The constructor only supplies defaults,
''' so any field not assigned before Create keeps them.
''' </summary>
Public Class Combo_Tree_Dinamic
  Public nume As String
  Public tabela As String
  Public inaltime As Integer
  Public latime As Integer
  Public camp_cheie As String
  Public camp_cheie_parinte As String
  Public camp_descriere As String
  Public camp_calea_completa As String
  Public camp_indice As String
  ''' <summary>
  ''' Key of the record shown as selected; 0 means nothing is chosen. Create resets it to 0 when the
  ''' lookup finds no row.
  ''' </summary>
  Public valoare_cheie_selectata As Integer 'preselectie 
  Public ordonare As String
  Public filtru As String
  Public notify As Boolean

  ''' <summary>
  ''' Column read from the matched row and forwarded as urma_selectata; when no row matches, "|0|"
  ''' is sent instead.
  ''' </summary>
  Public camp_urma As String

  Public cale_fisier_stil As String


  Public class_not_selected As String
  Public class_selected As String
  Public class_onmouseover As String
  Public class_iframe As String

  Private myPage As PageBase

  ''' <summary>
  ''' Keeps the page so Create can run queries and write to its response. It also sets the default
  ''' column names (id, id_parinte, nume, calea_completa, urma) and a 200 x 200 px popup.
  ''' </summary>
  Public Sub New(ByRef _page As PageBase)
    'initializari
    myPage = _page
    nume = ""
    tabela = ""
    inaltime = 200
    latime = 200
    camp_cheie = "id"
    camp_cheie_parinte = "id_parinte"
    camp_descriere = "nume"
    camp_calea_completa = "calea_completa"
    camp_indice = ""
    valoare_cheie_selectata = 0
    ordonare = ""
    filtru = ""
    notify = False
    camp_urma = "urma"
    cale_fisier_stil = "../css/ecris.css"
    class_not_selected = "combo_tree_not_selected"
    class_selected = "combo_tree_selected"
    class_onmouseover = "combo_tree_onmouseover"
    class_iframe = "combo_tree_iframe"
  End Sub


  ''' <summary>
  ''' The query must run before any output, because its result decides the text box value and the
  ''' urma_selectata parameter.
  ''' </summary>
  Public Sub Create()
    Dim texte As String
    Dim latime_text As Integer
    Dim q As CSQL_sql
    Dim text_curent, urma_selectata
    Dim calea_completa_curenta
    Dim str As String

    'scriere cod HTML
    texte = "SELECT " & camp_descriere & "," & camp_urma
    ' IsNull makes a NULL full path come back as an empty string rather than a null value.
    If Len(camp_calea_completa) > 0 Then
      texte = texte & ", IsNull(" & camp_calea_completa & ",'') AS " & camp_calea_completa
    End If
    If Len(camp_indice) > 0 Then
      ' The index gets a trailing space so it reads as a prefix, e.g. index '1.2' and name 'Civil'
      ' display as '1.2 Civil'. A NULL index makes the sum NULL, which IsNull turns into ''.
      texte = texte & ", IsNull(" & camp_indice & " + ' ','') AS " & camp_indice
    End If
    If IsNullValue(valoare_cheie_selectata) Then
      valoare_cheie_selectata = 0
    ElseIf Len(valoare_cheie_selectata) = 0 Then
      valoare_cheie_selectata = 0
    End If
    'am inregistarea pe baza id_ului trecut
    texte = texte & " FROM " & tabela & " WHERE " & camp_cheie & "=" & valoare_cheie_selectata
    If (Not IsNullValue(filtru)) And Len(filtru) > 0 Then
      texte = texte & " AND (" & filtru & ")"
    End If
    text_curent = ""
    calea_completa_curenta = ""
    urma_selectata = ""
    q = New CSQL_sql(myPage)
    q.OpenX(texte)
    ' Only the first returned row is used.
    If Not q.EOF Then
      If Len(camp_indice) > 0 Then
        text_curent = q.Da(camp_indice) & q.Da(camp_descriere)
      Else
        text_curent = q.Da(camp_descriere)
      End If
      urma_selectata = q.Da(camp_urma)
      If Len(camp_calea_completa) > 0 Then
        If Len(camp_indice) > 0 Then
          calea_completa_curenta = q.Da(camp_indice) & q.Da(camp_calea_completa)
        Else
          calea_completa_curenta = q.Da(camp_calea_completa)
        End If
      End If
    Else
      ' When no row matches, a placeholder text and the trace "|0|" are used. The key is forced to
      ' 0, so the hidden input posts 0.
      text_curent = "-- Alegeţi din listă --"
      urma_selectata = "|0|"
      valoare_cheie_selectata = 0
      calea_completa_curenta = ""
    End If
    myPage.Response.Write("<script>" & vbLf)
    ' Every script name embeds nume, so several combos can share one page without their flags or
    ' functions colliding.
    myPage.Response.Write("var combo_tree_" & nume & "_iframe_afisat = false;" & vbLf)
    myPage.Response.Write("function combo_tree_afiseaza_iframe_" & nume & "() {" & vbLf)
    myPage.Response.Write("if (!combo_tree_" & nume & "_iframe_afisat) {" & vbLf)
    myPage.Response.Write("document.all['" & nume & "_iframe'].style.display = 'block';" & vbLf)
    myPage.Response.Write("combo_tree_" & nume & "_iframe_afisat = true;" & vbLf)
    myPage.Response.Write("}" & vbLf)
    myPage.Response.Write("else {" & vbLf)
    myPage.Response.Write("document.all['" & nume & "_iframe'].style.display = 'none';" & vbLf)
    myPage.Response.Write("combo_tree_" & nume & "_iframe_afisat = false;" & vbLf)
    myPage.Response.Write("}" & vbLf)
    myPage.Response.Write("}" & vbLf)
    myPage.Response.Write("</script>" & vbLf)
    ' The hidden field carries the key the form submits; the visible box, named nume_text, only
    ' shows text.
    myPage.Response.Write("<input type='hidden' name='" & nume & "' value='" & valoare_cheie_selectata & "'>" & vbLf)
    ' Sixteen pixels are left for the button image, e.g. latime 200 gives a 184 px text box.
    latime_text = latime - 16
    ' Double quotes in the text become single quotes because the value attribute is delimited by
    ' double quotes. Both the box and the image call the same toggle function.
    myPage.Response.Write("<input type='text' name='" & nume & "_text' value=""" & Replace(text_curent, """", "'") & """ style=""width:" & latime_text & "px;"" onclick=""combo_tree_afiseaza_iframe_" & nume & "();"" readonly><IMG src=""images/buton_combo.gif"" align=absmiddle onclick=""combo_tree_afiseaza_iframe_" & nume & "();""><br>" & vbLf)
    ' Each setting is URL-encoded into the iframe's query string, so the fill page gets the same
    ' columns, filter, order and classes.
    str = "lib/fill_combo_tree_dinamic.aspx"
    str = str & "?nume=" & myPage.Server.UrlEncode(nume)
    str = str & "&tabela=" & myPage.Server.UrlEncode(tabela)
    str = str & "&camp_cheie=" & myPage.Server.UrlEncode(camp_cheie)
    str = str & "&camp_cheie_parinte=" & myPage.Server.UrlEncode(camp_cheie_parinte)
    str = str & "&camp_descriere=" & myPage.Server.UrlEncode(camp_descriere)
    str = str & "&camp_calea_completa=" & myPage.Server.UrlEncode(camp_calea_completa)
    str = str & "&valoare_cheie_selectata=" & myPage.Server.UrlEncode(valoare_cheie_selectata)
    str = str & "&ordonare=" & myPage.Server.UrlEncode(ordonare)
    str = str & "&filtru=" & myPage.Server.UrlEncode(filtru)
    ' notify is sent as the literal text True or False.
    str = str & "&notify="
    If notify Then
      str = str & "True"
    Else
      str = str & "False"
    End If
    str = str & "&camp_urma=" & myPage.Server.UrlEncode(camp_urma)
    str = str & "&camp_indice=" & myPage.Server.UrlEncode(camp_indice)
    str = str & "&urma_selectata=" & myPage.Server.UrlEncode(urma_selectata)
    str = str & "&class_not_selected=" & myPage.Server.UrlEncode(class_not_selected)
    str = str & "&class_selected=" & myPage.Server.UrlEncode(class_selected)
    str = str & "&class_onmouseover=" & myPage.Server.UrlEncode(class_onmouseover)
    str = str & "&class_iframe=" & myPage.Server.UrlEncode(class_iframe)
    str = str & "&cale_fisier_stil=" & myPage.Server.UrlEncode(cale_fisier_stil)

    ' The iframe starts hidden and is absolutely positioned with z-index 100 so it overlays the
    ' content below. Its id nume_iframe is the one the toggle script looks up in document.all.
    myPage.Response.Write("<iframe src=""" & str & """ name='" & nume & "_iframe' id='" & nume & "_iframe' style=""height:" & inaltime & "; width:" & latime & "px; z-Index:100; position:absolute; display:none; border-left:'none'; border-right:'1px solid black'; border-bottom:'1px solid black';"" framespacing=0 frameborder=yes MARGINWIDTH=5></iframe>" & vbLf)

    ' The path line is written only when a full-path column is configured; its text is
    ' HTML-encoded.
    If Len(camp_calea_completa) > 0 Then
      myPage.Response.Write("<span id='span_" & nume & "_calea_completa' style=""width:" & latime_text & "px;"">" & myPage.Server.HtmlEncode(Convert.ToString(calea_completa_curenta)) & "</span>")
    End If
  End Sub

End Class
