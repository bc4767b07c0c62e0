' Renders a two-level picker on an ASP.NET page, where items belong to categories. Create writes
' browser script, two hidden inputs, a read-only caption box that shows or hides a drop-down list
' iframe, and a small search-by-number box. The constructor only sets defaults. Callers may
' overwrite the public fields before calling Create, which reads them all, so the order must be
' construct, adjust, then Create. When a key is already selected, Create runs one query joining
' the item table to its category table to recover the category key and the "category - item"
' caption. Both iframes load helper pages whose query strings repeat these settings, and the
' generated script keeps the hidden inputs and the list iframe in step.
Imports Microsoft.VisualBasic
Imports System.Web.HttpServerUtility
Imports ecris.ZENNERIO.csql
Imports System.Text

Public Class Combo_Ierarhic
    ''' <summary>
    ''' Every field is an untyped Object written straight into script and HTML. nume becomes part of
    ''' each element name and script function name, so two pickers on one page need different nume
    ''' values or their names collide.
    ''' </summary>
    Public nume, inaltime, latime, tabela, camp_cheie, camp_denumire, camp_ierarhie, tabela_ierarhie, camp_cheie_ierarhie, camp_denumire_ierarhie, valoare_cheie_selectata, valoare_ierarhie_selectata, cale_fisier_stil, class_selected, class_onmouseover, class_iframe, cod_penal, filtru As Object
    Private myPage As PageBase
    ''' <summary>
    ''' class_not_selected is set only by the constructor and reaches the list iframe only through
    ''' its URL.
    ''' </summary>
    Private class_not_selected As Object
    Public Sub New(ByRef _page As PageBase)
        myPage = _page
        nume = ""
        ' A cod_penal of -1 matches neither the 0 nor the 1 branch in Create, so by default no
        ' filtru1 condition is added to the query.
        cod_penal = -1
        valoare_cheie_selectata = -1
        ' Sizes are in pixels. The caption box is drawn 13 pixels narrower than latime, so the
        ' default 500 gives a 487px box.
        inaltime = 350
        latime = 500
        tabela = "v_N_TipObiectDosar"
        camp_cheie = "id_tipobiectdosar"
        camp_denumire = "denumire"
        camp_ierarhie = "id_tipcategoriecaz"
        tabela_ierarhie = "v_N_TipCategorieCaz"
        camp_cheie_ierarhie = "id"
        camp_denumire_ierarhie = "nume"
        cale_fisier_stil = "../css/ecris.css"
        class_selected = "combo_tree_selected"
        class_not_selected = "combo_tree_not_selected"
        class_onmouseover = "combo_tree_onmouseover"
        class_iframe = "combo_tree_iframe"
        filtru = ""
    End Sub

    Public Sub Create()

        'Generam scriptul de cautare
        myPage.Response.Write("<script>" & Chr(10))
        ' The search function refuses an empty id with an alert. Otherwise it copies the id into
        ' the "valoare" field of the hidden search iframe and submits that iframe's "cautare"
        ' form, so the search result is handled by the page loaded in that iframe.
        myPage.Response.Write("function combo_ierarhic_" & nume & "_cauta(form)" & Chr(10))
        myPage.Response.Write("{" & Chr(10))
        myPage.Response.Write("	if(document.all[""" & nume & "_cautare_id""].value.length == 0)" & Chr(10))
        myPage.Response.Write("	{" & Chr(10))
        myPage.Response.Write("		alert(""Completaţi valoarea indicativului numeric al obiectului!"");" & Chr(10))
        myPage.Response.Write("		return;" & Chr(10))
        myPage.Response.Write("	}" & Chr(10))
        myPage.Response.Write("	" & Chr(10))
        myPage.Response.Write("	//alert(document.all[""" & nume & "_cautare_id""].value);" & Chr(10))
        myPage.Response.Write("	document.frames(""combo_ierarhic_" & nume & "_iframe_cautare"").document.all[""valoare""].value = document.all[""" & nume & "_cautare_id""].value;" & Chr(10))
        myPage.Response.Write("	document.frames(""combo_ierarhic_" & nume & "_iframe_cautare"").document.forms[""cautare""].submit();" & Chr(10))
        myPage.Response.Write("};" & Chr(10))
        ' This flag mirrors whether the list iframe is visible. Each call flips the iframe between
        ' display block and none, and the flag starts false to match the iframe's initial
        ' display:none.
        myPage.Response.Write("var combo_ierarhic_" & nume & "_iframe_afisat = false;" & Chr(10))
        myPage.Response.Write("function combo_ierarhic_afiseaza_iframe_" & nume & "()" & Chr(10))
        myPage.Response.Write("{" & Chr(10))
        myPage.Response.Write("	" & Chr(10))
        myPage.Response.Write("	if (!combo_ierarhic_" & nume & "_iframe_afisat) {" & Chr(10))
        myPage.Response.Write("		document.all['combo_ierarhic_" & nume & "_iframe'].style.display = 'block';" & Chr(10))
        myPage.Response.Write("		combo_ierarhic_" & nume & "_iframe_afisat = true;" & Chr(10))
        myPage.Response.Write("		}" & Chr(10))
        myPage.Response.Write("	else {" & Chr(10))
        myPage.Response.Write("		document.all['combo_ierarhic_" & nume & "_iframe'].style.display = 'none';" & Chr(10))
        myPage.Response.Write("		combo_ierarhic_" & nume & "_iframe_afisat = false;" & Chr(10))
        myPage.Response.Write("	}" & Chr(10))
        myPage.Response.Write("};" & Chr(10))
        myPage.Response.Write("var combo_ierarhic_" & nume & "_iframe_afisat = false;" & Chr(10))
        myPage.Response.Write("function combo_ierarhic_afiseaza_iframe_" & nume & "() {" & Chr(10))
        myPage.Response.Write("	if (!combo_ierarhic_" & nume & "_iframe_afisat) {" & Chr(10))
        myPage.Response.Write("		document.all['combo_ierarhic_" & nume & "_iframe'].style.display = 'block';" & Chr(10))
        myPage.Response.Write("		combo_ierarhic_" & nume & "_iframe_afisat = true;" & Chr(10))
        myPage.Response.Write("	}" & Chr(10))
        myPage.Response.Write("	else {" & Chr(10))
        myPage.Response.Write("		document.all['combo_ierarhic_" & nume & "_iframe'].style.display = 'none';" & Chr(10))
        myPage.Response.Write("		combo_ierarhic_" & nume & "_iframe_afisat = false;" & Chr(10))
        myPage.Response.Write("	}" & Chr(10))
        myPage.Response.Write("}" & Chr(10))
        ' update_valori_ takes a caption, an item key and a category key. It writes them into the
        ' caption box and the two hidden inputs, then copies both keys into the list iframe's
        ' fields and resubmits its combo_ierarhic form.
        myPage.Response.Write("function update_valori_" & nume & "(denumire, valoare_cheie, valoare_cheie_ierarhie)" & Chr(10))
        myPage.Response.Write("	{" & Chr(10))
        myPage.Response.Write("" & Chr(10))
        myPage.Response.Write("		document.all[""" & nume & "_nume""].value = denumire;" & Chr(10))
        myPage.Response.Write("" & Chr(10))
        myPage.Response.Write("		document.all[""" & nume & "_cheie_ierarhie""].value = valoare_cheie_ierarhie;" & Chr(10))
        myPage.Response.Write("" & Chr(10))
        myPage.Response.Write("		document.all[""" & nume & """].value = valoare_cheie;" & Chr(10))
        myPage.Response.Write("" & Chr(10))
        myPage.Response.Write("		document.frames['combo_ierarhic_" & nume & "_iframe'].document.all[""valoare_cheie_selectata""].value = valoare_cheie;" & Chr(10))
        myPage.Response.Write("" & Chr(10))
        myPage.Response.Write("		document.frames['combo_ierarhic_" & nume & "_iframe'].document.all[""valoare_ierarhie_selectata""].value = valoare_cheie_ierarhie;" & Chr(10))
        myPage.Response.Write("" & Chr(10))
        myPage.Response.Write("		document.frames['combo_ierarhic_" & nume & "_iframe'].document.forms[""combo_ierarhic""].submit();" & Chr(10))
        myPage.Response.Write("	}" & Chr(10))
        myPage.Response.Write("" & Chr(10))
        myPage.Response.Write("</script>" & Chr(10))


        ' latime_iframe is only used for the caption box width; the list iframe itself uses the
        ' full latime.
        Dim latime_iframe = (latime - 13)
        ' v_BRESEDINTA_DOSARE holds the caption. It stays empty when no key is selected or the
        ' query finds no row.
        Dim v_BRESEDINTA_DOSARE = ""

        Dim SQL As New CSQL_sql(myPage)
        If Utilities.HasValue(valoare_cheie_selectata, True) Then
            Dim sSql As New StringBuilder
            ' The category caption column is aliased with a "_0" suffix so it can be read by a
            ' name distinct from the item caption column. The join is an INNER JOIN, so an item
            ' whose category key has no match in tabela_ierarhie returns no row.
            sSql.Append("SELECT ").Append( _
                                "[").Append(tabela).Append("].[").Append(camp_cheie).Append("], " & _
                                "[").Append(tabela).Append("].[").Append(camp_denumire).Append("], " & _
                                " [").Append(tabela).Append("].[").Append(camp_ierarhie).Append("], " & _
                                "[").Append(tabela_ierarhie).Append("].[").Append(camp_denumire_ierarhie).Append("] as [").Append(camp_denumire_ierarhie).Append("_0], " & _
                                "[").Append(tabela).Append("].[activ]").Append(" FROM ").Append( _
                                "[").Append(tabela_ierarhie).Append("] INNER JOIN [").Append(tabela).Append("] ON [").Append(tabela).Append("].[").Append(camp_ierarhie).Append("] = [").Append(tabela_ierarhie).Append("].[").Append(camp_cheie_ierarhie).Append("]").Append( _
                               " WHERE " & _
                                "[").Append(tabela).Append("].[").Append(camp_cheie).Append("] = ")
            ' Numeric keys are appended as-is. Any other key is wrapped in single quotes with
            ' embedded quotes doubled, so a key such as O'B becomes 'O''B'.
            If IsNumeric(valoare_cheie_selectata) Then
                sSql.Append(valoare_cheie_selectata)
            Else
                sSql.Append("'").Append(Replace(CStr(valoare_cheie_selectata), "'", "''")).Append("'")
            End If
            ' The filtru1 condition applies only when tabela is exactly v_N_TipObiectDosar. A null
            ' filtru1 counts as 1, so with cod_penal 0 rows with filtru1 null or 1 pass, and with
            ' cod_penal 1 only rows with filtru1 above 1 pass.
            If tabela.Equals("v_N_TipObiectDosar") Then
                If cod_penal = 0 Then
                    sSql.Append(" AND IsNull(").Append(tabela).Append(".filtru1,1)=1")
                ElseIf cod_penal = 1 Then
                    sSql.Append(" AND IsNull(").Append(tabela).Append(".filtru1,1)>1")
                End If
            End If
            ' The same filtru1 rule is checked against the category table name. It adds a
            ' condition only when tabela_ierarhie is set to v_N_TipObiectDosar.
            If tabela_ierarhie.Equals("v_N_TipObiectDosar") Then
                If cod_penal = 0 Then
                    sSql.Append(" AND IsNull(").Append(tabela_ierarhie).Append(".filtru1,1)=1")
                ElseIf cod_penal = 1 Then
                    sSql.Append(" AND IsNull(").Append(tabela_ierarhie).Append(".filtru1,1)>1")
                End If
            End If
            SQL.OpenX(sSql.ToString)
            ' Only the current row is read. With no row, valoare_ierarhie_selectata keeps whatever
            ' the caller set, which is Nothing unless it was assigned.
            If Not SQL.EOF Then
                valoare_ierarhie_selectata = CStr(SQL.Da(camp_ierarhie))
                ' Shows "category - item". Double and single quotes become &quot; because the text
                ' is written inside a single-quoted value attribute.
                v_BRESEDINTA_DOSARE = Replace(Replace(myPage.Inloc(SQL.Da(camp_denumire_ierarhie & "_0")) & " - " & myPage.Inloc(SQL.Da(camp_denumire)), Chr(34), "&quot;"), "'", "&quot;")
            End If
        End If
        ' update_valori_ writes these two hidden inputs, and they carry the chosen item key and
        ' category key when the surrounding form posts.
        myPage.Response.Write("<input type='hidden' name='" & nume & "' value='" & valoare_cheie_selectata & "'>" & Chr(10))
        myPage.Response.Write("<input type='hidden' name='" & nume & "_cheie_ierarhie' value='" & valoare_ierarhie_selectata & "'>" & Chr(10))
        ' url1 loads the search helper page. It carries the table, column and filter settings plus
        ' cod_penal, but no style classes or current selection.
        Dim url1 = "lib/fill_combo_ierarhic_cautare.aspx?" & _
                    "cod_penal=" & cod_penal & "&" & _
                    "nume=" & myPage.Server.UrlEncode(nume) & "&" & _
                    "tabela=" & myPage.Server.UrlEncode(tabela) & "&" & _
                    "camp_cheie=" & myPage.Server.UrlEncode(camp_cheie) & "&" & _
                    "camp_denumire=" & myPage.Server.UrlEncode(camp_denumire) & "&" & _
                    "camp_ierarhie=" & myPage.Server.UrlEncode(camp_ierarhie) & "&" & _
                    "tabela_ierarhie=" & myPage.Server.UrlEncode(tabela_ierarhie) & "&" & _
                    "camp_cheie_ierarhie=" & myPage.Server.UrlEncode(camp_cheie_ierarhie) & "&" & _
                    "camp_denumire_ierarhie=" & myPage.Server.UrlEncode(camp_denumire_ierarhie) & "&" & _
                    "filtru=" & myPage.Server.UrlEncode(filtru)
        ' url loads the list helper page. It also passes the CSS file, the style classes and the
        ' current item and category keys, so the list page knows which entry is selected.
        Dim url = "lib/fill_combo_ierarhic.aspx?" & _
                    "cod_penal=" & cod_penal & "&" & _
                    "nume=" & myPage.Server.UrlEncode(nume) & "&" & _
                    "tabela=" & myPage.Server.UrlEncode(tabela) & "&" & _
                    "camp_cheie=" & myPage.Server.UrlEncode(camp_cheie) & "&" & _
                    "camp_denumire=" & myPage.Server.UrlEncode(camp_denumire) & "&" & _
                    "camp_ierarhie=" & myPage.Server.UrlEncode(camp_ierarhie) & "&" & _
                    "tabela_ierarhie=" & myPage.Server.UrlEncode(tabela_ierarhie) & "&" & _
                    "camp_cheie_ierarhie=" & myPage.Server.UrlEncode(camp_cheie_ierarhie) & "&" & _
                    "camp_denumire_ierarhie=" & myPage.Server.UrlEncode(camp_denumire_ierarhie) & "&" & _
                    "filtru=" & myPage.Server.UrlEncode(filtru) & "&" & _
                    "cale_fisier_stil=" & myPage.Server.UrlEncode(cale_fisier_stil) & "&" & _
                    "class_onmouseover=" & myPage.Server.UrlEncode(class_onmouseover) & "&" & _
                    "class_iframe=" & myPage.Server.UrlEncode(class_iframe) & "&" & _
                    "class_selected=" & myPage.Server.UrlEncode(class_selected) & "&" & _
                    "valoare_cheie_selectata=" & myPage.Server.UrlEncode(valoare_cheie_selectata) & "&" & _
                    "valoare_ierarhie_selectata=" & myPage.Server.UrlEncode(valoare_ierarhie_selectata) & "&" & _
                    "class_not_selected=" & myPage.Server.UrlEncode(class_not_selected)

        ' The search iframe is sized 0 by 0. It exists only to hold the "cautare" form that the
        ' search function fills and submits.
        myPage.Response.Write("<iframe src=""" & url1 & """ name='combo_ierarhic_" & nume & "_iframe_cautare' id='combo_ierarhic_" & nume & "_iframe_cautare' style=""height:0; width:0;""></iframe>" & Chr(10))
        ' The caption box is read-only, so a value can be chosen only through the list or the
        ' search. Clicking the box or the arrow image calls the same toggle function.
        myPage.Response.Write("<table border=0 cellspacing=0 cellpadding=0><tr><td colspan=2><input type='text' readonly name='" & nume & "_nume' value='" & (myPage.Inloc(v_BRESEDINTA_DOSARE)) & "' style=""width:" & latime_iframe & "px;""  onclick=""combo_ierarhic_afiseaza_iframe_" & nume & "();""><IMG src=""images/buton_combo.gif"" align=absmiddle onclick=""combo_ierarhic_afiseaza_iframe_" & nume & "();""><br>")
        ' The list iframe is absolutely positioned with z-Index 100 so it drops over the content
        ' below. It starts hidden, matching the toggle flag's initial false.
        myPage.Response.Write("<iframe src=""" & url & """ name='combo_ierarhic_" & nume & "_iframe' id='combo_ierarhic_" & nume & "_iframe' style=""height:" & inaltime & "px; width:" & latime & "px; z-Index:100; position:absolute; display:none; border-right:'1px solid black'; border-bottom:'1px solid black'; border-left:'1px solid black'; border-top:'1px solid black';"" framespacing=0 frameborder=no MARGINWIDTH=0></iframe>" & Chr(10))
        myPage.Response.Write("</td></tr><tr><td width='10%'>")
        ' The search id field accepts at most 10 characters. The search function reads this field
        ' by name to decide whether to submit.
        myPage.Response.Write("<input type='text' name='" & nume & "_cautare_id' title='Căutare în lista de obiecte după indicativul numeric al obiectului' maxlength=10 size=8>" & Chr(10))
        ' The button runs the search function written at the top of Create, which checks this
        ' field and submits the hidden search iframe.
        myPage.Response.Write("</td><td align='left'>&nbsp;<input type='button' name='Caută' value='Caută' title='Căutare în lista de obiecte după indicativul numeric al obiectului' class='butCauta' onclick='combo_ierarhic_" & nume & "_cauta(this.form);'>" & Chr(10))
        myPage.Response.Write("</td></tr></table>")
    End Sub
End Class
