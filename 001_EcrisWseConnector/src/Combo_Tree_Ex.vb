Public Class Combo_Tree_Ex

    ''' <summary>
    ''' Set only by AddDependencyControl; Fill_Combo_Tree reads it so the client-side
    ''' combo_tree_dependencies_ array is not declared a second time, which would discard entries
    ''' already assigned.
    ''' </summary>
    Dim hasdependencies

    ''' <summary>
    ''' Page whose Response receives all markup and scripts, and which is handed to every CSQL
    ''' recordset created here.
    ''' </summary>
    Dim myPage As PageBase

    Public Sub New(ByRef _page As PageBase)
        myPage = _page
        hasdependencies = False
    End Sub

    ''' <summary>
    ''' Writes every child of valoare_id_parinte within category valoare_id_categ and recurses into
    ''' children that have their own children. Returns True when the selected node (valoare_id in
    ''' category id_categ_selectata) is among the written nodes or below them, so the caller knows
    ''' to expand this branch. For example, with selection 42 under parent 7 under root 3, the call
    ''' for parent 7 returns True, so the call for parent 3 also returns True.
    ''' </summary>
    Private Function creaza_ramura(ByVal nume_combo As String, ByVal nume_tabela As String, ByVal camp_id As String, ByVal camp_id_parinte As String, ByVal camp_id_categorie As String, ByVal camp_nume As String, ByVal valoare_id As String, ByVal valoare_id_parinte As String, ByVal ordonare As String, ByVal notify As Boolean, ByVal valoare_id_categ As String, ByVal id_categ_selectata As String, ByVal filtru As String) As Boolean

        Dim x_are_subramura As Boolean
        x_are_subramura = False

        Dim rs_nc As New CSQL(myPage)
        Dim rs_temp As New CSQL(myPage)

        Dim v_startPos As String
        ' Ids are inserted without quotes, so they enter the SQL as numeric literals; filtru is
        ' appended as a raw extra condition and ordonare as raw ORDER BY text.
        v_startPos = "SELECT " & camp_id & " ," & camp_nume & " FROM " & nume_tabela & " WITH (NOLOCK) WHERE " & camp_id_parinte & "=" & valoare_id_parinte & " AND " & camp_id_categorie & "=" & valoare_id_categ
        If IsNullValue(filtru) = False And Len(Trim(filtru)) > 0 Then v_startPos = v_startPos & " AND " & filtru
        If IsNullValue(ordonare) = False And Len(Trim(ordonare)) <> 0 Then v_startPos = v_startPos & " ORDER BY " & ordonare

        rs_nc.OpenX(v_startPos)
        While Not rs_nc.EOF

            ' Counts the children of the current row with the same category and filter, which
            ' decides between a plain leaf marker and a clickable expander.
            v_startPos = "SELECT COUNT(" & camp_id & ") AS nr FROM " & nume_tabela & " WITH (NOLOCK) WHERE " & camp_id_parinte & "=" & rs_nc.Da(camp_id) & " AND " & camp_id_categorie & "=" & valoare_id_categ
            If IsNullValue(filtru) = False And Len(Trim(filtru)) > 0 Then v_startPos = v_startPos & " AND " & filtru

            ' rs_temp is reopened for each row rather than created anew, so only one count result
            ' is held at a time.
            rs_temp.OpenX(v_startPos)
            Dim nrcopii
            nrcopii = rs_temp.Da("nr")

            ' Leaves get a circle image without an id; a node with children gets a plus image
            ' whose id shares its suffix with the children span, letting the client toggle find
            ' both.
            If nrcopii = 0 Then
                myPage.Response.Write("<nobr><IMG src=""images/cerc.gif"" border=0 align=""absmiddle"" style=""margin-left:16px;"">")
            Else
                myPage.Response.Write("<nobr><IMG src=""images/plus.gif"" border=0 align=""absmiddle"" id=""img_tree_" & nume_combo & "_" & rs_nc.Da(camp_id) & "_" & valoare_id_categ & """ name=""img_tree_" & nume_combo & "_" & rs_nc.Da(camp_id) & "_" & valoare_id_categ & """ onclick=""combo_tree_ex_expand_colapse('" & nume_combo & "','" & rs_nc.Da(camp_id) & "','" & valoare_id_categ & "');"" style=""margin-left:16px;"">")
            End If

            ' The selection check compares ids as strings and also requires the category to match,
            ' since the same id can occur in different categories; the matching node is
            ' highlighted, its span name is stored in nume_span_selectat_ex, and the return flag
            ' is set so ancestors expand.
            Dim culoare_font, culoare_bg

            'selectez nodul
            If valoare_id = CStr(rs_nc.Da(camp_id)) And valoare_id_categ = id_categ_selectata Then
                x_are_subramura = True
                culoare_bg = "#e0e0f0"
                culoare_font = "#a00000"
                'salvez numele span-ului selectat
                myPage.Response.Write("<script>")
                myPage.Response.Write("nume_span_selectat_ex = ""span_ramura_tree_" & nume_combo & "_" & rs_nc.Da(camp_id) & "_" & valoare_id_categ & """;")
                myPage.Response.Write("</script>")
            Else
                culoare_font = "#000000"
                culoare_bg = "#fffcf0"
            End If

            ' The click handler receives the combo name, row id, category and the notify flag,
            ' written as the literal JavaScript true or false.
            myPage.Response.Write("<span id=""span_ramura_tree_" & nume_combo & "_" & rs_nc.Da(camp_id) & "_" & valoare_id_categ & """ name=""span_ramura_tree_" & nume_combo & "_" & rs_nc.Da(camp_id) & "_" & valoare_id_categ & """ onmouseover=""combo_tree_ex_mouse_over();"" onmouseout=""combo_tree_ex_mouse_out();"" onclick=""combo_tree_ex_selectare('" & nume_combo & "','" & rs_nc.Da(camp_id) & "','" & valoare_id_categ & "',")
            If notify Then
                myPage.Response.Write("true")
            Else
                myPage.Response.Write("false")
            End If
            myPage.Response.Write(");"" style=""cursor:default; color:'" & culoare_font & "'; background-color:'" & culoare_bg & "'"">")

            ' The display name is written into the span as it comes from the recordset.
            myPage.Response.Write(rs_nc.Da(camp_nume))

            myPage.Response.Write("</span></nobr><br>")

            If nrcopii > 0 Then

                ' The children container starts hidden and indented 16px; the recursive call
                ' writes its nodes inside it before it is closed.
                myPage.Response.Write("<span id=""span_copii_ramura_tree_" & nume_combo & "_" & rs_nc.Da(camp_id) & "_" & valoare_id_categ & """ name=""span_copii_ramura_tree_" & nume_combo & "_" & rs_nc.Da(camp_id) & "_" & valoare_id_categ & """ style=""display:none;margin-left:16px;"">")

                Dim valoare_ret
                ' The current row's id becomes the parent for the next level, so recursion depth
                ' follows the depth of the data, ending at rows whose child count is zero.
                valoare_ret = creaza_ramura(nume_combo, nume_tabela, camp_id, camp_id_parinte, camp_id_categorie, camp_nume, valoare_id, rs_nc.Da(camp_id), ordonare, notify, valoare_id_categ, id_categ_selectata, filtru)

                myPage.Response.Write("</span>")

                ' This script is written after the children span is closed, so the document.all
                ' lookups find elements the browser has already parsed; it appends an [id,
                ' expanded] pair to stare_ramuri_ex and advances numar_ramuri_ex.
                myPage.Response.Write("<script>")
                myPage.Response.Write("stare_ramuri_ex[numar_ramuri_ex] = new Array(2);")
                myPage.Response.Write("stare_ramuri_ex[numar_ramuri_ex][0] = " & rs_nc.Da(camp_id) & ";")
                If valoare_ret Then
                    ' Propagates a selection found deeper down, so every ancestor on the path is
                    ' expanded and shows a minus image.
                    x_are_subramura = True
                    myPage.Response.Write("document.all[""span_copii_ramura_tree_" & nume_combo & "_" & rs_nc.Da(camp_id) & "_" & valoare_id_categ & """].style.display=""block"";")
                    myPage.Response.Write("document.all[""img_tree_" & nume_combo & "_" & rs_nc.Da(camp_id) & "_" & valoare_id_categ & """].src=""images/minus.gif"";")
                    myPage.Response.Write("stare_ramuri_ex[numar_ramuri_ex][1] = true;")
                Else
                    myPage.Response.Write("stare_ramuri_ex[numar_ramuri_ex][1] = false;")
                End If
                myPage.Response.Write("numar_ramuri_ex++;")
                myPage.Response.Write("</script>")

            End If

            rs_nc.MoveNext()
        End While
        rs_nc = Nothing
        rs_temp = Nothing

        ' False when the loop found no rows, so an empty branch never forces its parent open.
        creaza_ramura = x_are_subramura

    End Function

    ''' <summary>
    ''' Emits a script that stores nume_dependent at position idx of combo_tree_dependencies_
    ''' followed by the combo name; only a call with idx 0 declares the array, so the first call is
    ''' expected to pass 0. For combo "a", calls (0,"x") and (1,"y") produce entries 0 and 1 holding
    ''' 'x' and 'y'. idx must be convertible by CInt.
    ''' </summary>
    Public Sub AddDependencyControl(ByVal nume_combo, ByVal idx, ByVal nume_dependent)
        If CInt(idx) = 0 Then
            myPage.Response.Write(vbLf & "<script language=JavaScript>" & vbLf)
            myPage.Response.Write(vbTab & "var combo_tree_dependencies_" & nume_combo & " = new Array();" & vbLf)
            myPage.Response.Write("</script>" & vbLf)
        End If
        myPage.Response.Write(vbLf & "<script language=JavaScript>" & vbLf)
        myPage.Response.Write("combo_tree_dependencies_" & nume_combo & "[" & idx & "] = '" & nume_dependent & "';" & vbLf)
        myPage.Response.Write("</script>" & vbLf)
        hasdependencies = True
    End Sub

    ''' <summary>
    ''' Entry point that writes the whole control. latime is the pixel width of the layer, and of
    ''' the text box plus button; filtru and ordonare are appended raw to each query just as in
    ''' creaza_ramura.
    ''' </summary>
    Public Sub Fill_Combo_Tree(ByVal nume_combo, ByVal nume_tabela, ByVal camp_id, ByVal camp_id_parinte, ByVal camp_id_categorie, ByVal camp_nume, ByVal camp_nume_categorie, ByVal valoare_id, ByVal valoare_id_categorie, ByVal ordonare, ByVal latime, ByVal filtru, ByVal notify)

        ' rs1 walks the categories, rs_nc first reads the selected name and then the root rows,
        ' and rs_temp holds child counts; reusing rs_nc is why it is reopened before each use.
        Dim rs1 As New CSQL(myPage)	'pentru ramura principala
        Dim rs_nc As New CSQL(myPage)	'pentru ramura copil
        Dim rs_temp As New CSQL(myPage)

        ' Without prior AddDependencyControl calls the array is declared empty here, so client
        ' code can read it either way.
        If Not hasdependencies Then
            myPage.Response.Write(vbLf & "<script language=JavaScript>" & vbLf)
            myPage.Response.Write(vbTab & "var combo_tree_dependencies_" & nume_combo & " = new Array();" & vbLf)
            myPage.Response.Write("</script>" & vbLf)
        End If

        Dim v_startpos

        Dim aux
        ' The display name is looked up only when both values are present and parse as whole
        ' numbers; otherwise the placeholder text is shown. For example, id "12" with category "3"
        ' queries the name of row 12 in category 3, while id "abc" falls back to the placeholder.
        If HasValue(valoare_id, True) AndAlso HasValue(valoare_id_categorie, True) AndAlso EsteIdNumeric(valoare_id) AndAlso EsteIdNumeric(valoare_id_categorie) Then
            v_startpos = "SELECT " & camp_nume & " FROM " & nume_tabela & " WITH (NOLOCK) WHERE " & camp_id & "=" & valoare_id & " AND " & camp_id_categorie & "=" & valoare_id_categorie
            If IsNullValue(filtru) = False And Len(Trim(filtru)) > 0 Then v_startpos = v_startpos & " AND " & filtru
            rs_nc.OpenX(v_startpos)
            aux = rs_nc.Da(camp_nume)
        Else
            aux = "-- Alegeţi din listă --"
        End If

        'Afisez textul care va apare in casuta editabila -------------------------

        myPage.Response.Write("<input type=hidden name=""" & nume_combo & "_id_categorie"" value=""" & System.Web.HttpUtility.HtmlEncode(Convert.ToString(valoare_id_categorie)) & """>")
        ' The hidden field named after the combo carries the selected id and the one with the
        ' _id_categorie suffix carries its category; both values are HTML-encoded before being
        ' written.
        myPage.Response.Write("<input type=hidden name=""" & nume_combo & """ value=""" & System.Web.HttpUtility.HtmlEncode(Convert.ToString(valoare_id)) & """>")
        ' The text box is 16px narrower than latime to leave room for the button image, so latime
        ' 200 gives 184px; clicking either one calls combo_tree_ex_afiseaza_tree with the combo
        ' name.
        myPage.Response.Write("<input type=""Text"" value=""" & System.Web.HttpUtility.HtmlEncode(Convert.ToString(aux)) & """ readonly name=""edit_area_" & nume_combo & """ style=""width:" & (latime - 16) & "px;"" onclick=""combo_tree_ex_afiseaza_tree('" & nume_combo & "');""><IMG src=""images/buton_combo.gif"" align=absmiddle onclick=""combo_tree_ex_afiseaza_tree('" & nume_combo & "');""><br>")

        ' The layer stays hidden and absolutely positioned with a fixed height of 200 until the
        ' client shows it; everything up to the closing div below goes inside it.
        myPage.Response.Write("<div name=""layer_tree_" & nume_combo & """ id=""layer_tree_" & nume_combo & """ style=""background-color:#fffcf0; border:'1 solid'; height:200; width:" & latime & "px; z-Index:10; overflow:scroll; position:absolute; visibility:hidden;"" align=left>")
        'acum afisez prima ramura


        myPage.Response.Write("<nobr><IMG src=""images/cerc.gif"" border=0 align=""absmiddle"">")

        Dim culoare_font, culoare_bg
        ' The "none" entry is highlighted when there is no current id, which covers null, "0" and
        ' empty.
        If IsNullValue(valoare_id) OrElse CStr(valoare_id) = "0" OrElse CStr(valoare_id) = "" Then
            culoare_bg = "#e0e0f0"
            culoare_font = "#a00000"
        Else
            culoare_font = "#000000"
            culoare_bg = "#fffcf0"
        End If

        ' The "none" entry uses the suffix _0_0 and reports id 0 and category 0 when clicked.
        myPage.Response.Write("<span id=""span_ramura_tree_" & nume_combo & "_0_0"" name=""span_ramura_tree_" & nume_combo & "_0_0"" onmouseover=""combo_tree_ex_mouse_over();""	onmouseout=""combo_tree_ex_mouse_out();"" onclick=""combo_tree_ex_selectare('" & nume_combo & "','0','0',")

        If notify Then
            myPage.Response.Write("true")
        Else
            myPage.Response.Write("false")
        End If
        myPage.Response.Write(");"" style=""cursor:default; color:'" & culoare_font & "'; background-color:'" & culoare_bg & "';"">-- Alegeţi din listă --</span></nobr><br>")

        ' Selection starts on the "none" entry; a later script for a matching node overwrites this
        ' value because it runs further down the page.
        myPage.Response.Write("<script>")
        myPage.Response.Write("nume_span_selectat_ex = ""span_ramura_tree_" & nume_combo & "_0_0"";")
        myPage.Response.Write("</script>")

        'afisez categoriile
        v_startpos = "SELECT DISTINCT " & camp_id_categorie & "," & camp_nume_categorie & " FROM " & nume_tabela & " WITH (NOLOCK)"
        ' WHERE is used here rather than AND because the category query has no other condition.
        If IsNullValue(filtru) = False And Len(Trim(filtru)) > 0 Then v_startpos = v_startpos & " WHERE " & filtru

        rs1.OpenX(v_startpos)
        While Not rs1.EOF		'acum lucrez pe recordset-ul principal

            'aflu daca exista copii pentru ramura
            v_startpos = "SELECT COUNT(*) AS nr FROM " & nume_tabela & " WITH (NOLOCK) WHERE " & camp_id_parinte & " IS NULL AND " & camp_id_categorie & "=" & rs1.Da(camp_id_categorie)
            If IsNullValue(filtru) = False And Len(Trim(filtru)) > 0 Then v_startpos = v_startpos & " AND " & filtru

            rs_nc.OpenX(v_startpos)
            Dim nrcopii
            nrcopii = rs_nc.Da("nr")

            If nrcopii > 0 Then
                myPage.Response.Write("<nobr><IMG src=""images/plus.gif"" border=0 align=""absmiddle"" id=""img_tree_ctg_" & nume_combo & "_" & rs1.Da(camp_id_categorie) & """ name=""img_tree_ctg_" & nume_combo & "_" & rs1.Da(camp_id_categorie) & """ onclick=""combo_tree_ex_expand_colapse_ctg('" & nume_combo & "'," & rs1.Da(camp_id_categorie) & ");"">")
            End If

            ' Clicking the category label toggles the category just as its plus image does.
            myPage.Response.Write("<span id=""span_ramura_tree_ctg_" & nume_combo & "_" & rs1.Da(camp_id_categorie) & """ name=""span_ramura_tree_ctg_" & nume_combo & "_" & rs1.Da(camp_id_categorie) & """ style=""font-weight:bold; cursor:default;"" onclick=""combo_tree_ex_expand_colapse_ctg('" & nume_combo & "'," & rs1.Da(camp_id_categorie) & ");"" onmouseover=""combo_tree_ex_mouse_over();"" onmouseout=""combo_tree_ex_mouse_out();"">")

            myPage.Response.Write(rs1.Da(camp_nume_categorie) & "</span></nobr><br>")

            If nrcopii > 0 Then

                myPage.Response.Write("<span id=""span_copii_ramura_tree_ctg_" & nume_combo & "_" & rs1.Da(camp_id_categorie) & """ name=""span_copii_ramura_tree_ctg_" & nume_combo & "_" & rs1.Da(camp_id_categorie) & """ style=""display:none;margin-left:16px;"">")
                'acum afisez prima ramura
                Dim x_ramura_principala_are_subramura
                x_ramura_principala_are_subramura = false
                
                ' Root rows of the current category, with the same filter and ordering as the
                ' deeper levels.
                v_startpos = "SELECT " & camp_id & "," & camp_nume & " FROM " & nume_tabela & " WITH (NOLOCK) WHERE " & camp_id_parinte & " IS NULL AND " & camp_id_categorie & "=" & rs1.Da(camp_id_categorie)
                If IsNullValue(filtru) = False And Len(Trim(filtru)) > 0 Then v_startpos = v_startpos & " AND " & filtru
                If IsNullValue(ordonare) = False And Len(Trim(ordonare)) > 0 Then v_startpos = v_startpos & " ORDER BY " & ordonare
                rs_nc.OpenX(v_startpos)
                While Not rs_nc.EOF
                    v_startpos = "SELECT COUNT(" & camp_id & ") AS nr FROM " & nume_tabela & " WITH (NOLOCK) WHERE " & camp_id_parinte & "=" & rs_nc.Da(camp_id) & " AND " & camp_id_categorie & "=" & rs1.Da(camp_id_categorie)
                    If IsNullValue(filtru) = False And Len(Trim(filtru)) > 0 Then v_startpos = v_startpos & " AND " & filtru
                    
                    rs_temp.Open(v_startpos)
                    Dim nrcopii2
                    nrcopii2 = rs_temp.Da("nr")

                    If nrcopii2 = 0 Then
                        myPage.Response.Write("<nobr><IMG src=""images/cerc.gif"" border=0 align=""absmiddle"">")
                    Else
                        myPage.Response.Write("<nobr><IMG src=""images/plus.gif"" border=0 align=""absmiddle"" id=""img_tree_" & nume_combo & "_" & rs_nc.Da(camp_id) & "_" & rs1.Da(camp_id_categorie) & """ name=""img_tree_" & nume_combo & "_" & rs_nc.Da(camp_id) & "_" & rs1.Da(camp_id_categorie) & """ onclick=""combo_tree_ex_expand_colapse('" & nume_combo & "','" & rs_nc.Da(camp_id) & "','" & rs1.Da(camp_id_categorie) & "');"">")
                    End If

                    'afisez si prima ramura principala, atunci cand dau expand
                    If CStr(rs_nc.Da(camp_id)) = CStr(valoare_id) And CStr(rs1.Da(camp_id_categorie)) = CStr(valoare_id_categorie) Then
                        ' A root row matching both the selected id and category is highlighted and
                        ' forces its category open, even if it has no children.
                        culoare_bg = "#e0e0f0"
                        culoare_font = "#a00000"
                        x_ramura_principala_are_subramura = true
                        'salvez numele span-ului selectat
                        myPage.Response.Write("<script>")
                        myPage.Response.Write("nume_span_selectat_ex = ""span_ramura_tree_" & nume_combo & "_" & rs_nc.Da(camp_id) & "_" & rs1.Da(camp_id_categorie) & """;")
                        myPage.Response.Write("</script>")
                    Else
                        culoare_font = "#000000"
                        culoare_bg = "#fffcf0"
                    End If

                    ' Root-row spans use the same id pattern and click handler as the nodes
                    ' written by creaza_ramura, so the client treats every level alike.
                    myPage.Response.Write("<span id=""span_ramura_tree_" & nume_combo & "_" & rs_nc.Da(camp_id) & "_" & rs1.Da(camp_id_categorie) & """ name=""span_ramura_tree_" & nume_combo & "_" & rs_nc.Da(camp_id) & "_" & rs1.Da(camp_id_categorie) & """ onmouseover=""combo_tree_ex_mouse_over();"" onmouseout=""combo_tree_ex_mouse_out();"" onclick=""combo_tree_ex_selectare('" & nume_combo & "','" & rs_nc.Da(camp_id) & "','" & rs1.Da(camp_id_categorie) & "',")
                    If notify Then
                        myPage.Response.Write("true")
                    Else
                        myPage.Response.Write("false")
                    End If

                    myPage.Response.Write(");"" style=""cursor:default; color:'" & culoare_font & "'; background-color:'" & culoare_bg & "';"">")

                    myPage.Response.Write(rs_nc.Da(camp_nume) & "</a></span></nobr><br>")

                    If nrcopii2 > 0 Then

                        myPage.Response.Write("<span id=""span_copii_ramura_tree_" & nume_combo & "_" & rs_nc.Da(camp_id) & "_" & rs1.Da(camp_id_categorie) & """ name=""span_copii_ramura_tree_" & nume_combo & "_" & rs_nc.Da(camp_id) & "_" & rs1.Da(camp_id_categorie) & """ style=""display:none;"">")

                        Dim valoare_ret As Boolean
                        ' The row's own category bounds the recursion, while valoare_id_categorie
                        ' is passed on as the selected category so the match test below root level
                        ' works as above.
                        valoare_ret = creaza_ramura(nume_combo, nume_tabela, camp_id, camp_id_parinte, camp_id_categorie, camp_nume, valoare_id, rs_nc.Da(camp_id), ordonare, notify, rs1.Da(camp_id_categorie), valoare_id_categorie,filtru)

                        myPage.Response.Write("</span>")
                        myPage.Response.Write("<script>")
                        myPage.Response.Write("stare_ramuri_ex[numar_ramuri_ex] = new Array(2);")
                        myPage.Response.Write("stare_ramuri_ex[numar_ramuri_ex][0] = " & rs_nc.Da(camp_id) & ";")
                        If valoare_ret Then
                            myPage.Response.Write("document.all[""span_copii_ramura_tree_" & nume_combo & "_" & rs_nc.Da(camp_id) & "_" & rs1.Da(camp_id_categorie) & """].style.display=""block"";")
                            myPage.Response.Write("document.all[""img_tree_" & nume_combo & "_" & rs_nc.Da(camp_id) & "_" & rs1.Da(camp_id_categorie) & """].src=""images/minus.gif"";")
                            myPage.Response.Write("stare_ramuri_ex[numar_ramuri_ex][1] = true;")
                            ' A selection anywhere below this root row also opens the enclosing
                            ' category.
                            x_ramura_principala_are_subramura = true
                        Else
                            myPage.Response.Write("stare_ramuri_ex[numar_ramuri_ex][1] = false;")
                        End If
                        myPage.Response.Write("numar_ramuri_ex++;")
                        myPage.Response.Write("</script>	")
                    End If
                    rs_nc.MoveNext()
                End While
                ' Closes the category's children span, then records an [category id, expanded]
                ' pair in stare_ramuri_ctg_ex, expanding the category and swapping its image when
                ' the selection lies inside.
                myPage.Response.Write("</span>")
                myPage.Response.Write("<script>")
                myPage.Response.Write("stare_ramuri_ctg_ex[numar_ramuri_ctg_ex] = new Array(2);")
                myPage.Response.Write("stare_ramuri_ctg_ex[numar_ramuri_ctg_ex][0] = " & rs1.Da(camp_id_categorie) & ";")

                If x_ramura_principala_are_subramura Then
                    myPage.Response.Write("document.all[""span_copii_ramura_tree_ctg_" & nume_combo & "_" & rs1.Da(camp_id_categorie) & """].style.display=""block"";")
                    myPage.Response.Write("document.all[""img_tree_ctg_" & nume_combo & "_" & rs1.Da(camp_id_categorie) & """].src=""images/minus.gif"";")
                    myPage.Response.Write("stare_ramuri_ctg_ex[numar_ramuri_ctg_ex][1] = true;")
                Else
                    myPage.Response.Write("stare_ramuri_ctg_ex[numar_ramuri_ctg_ex][1] = false;")
                End If

                myPage.Response.Write("numar_ramuri_ctg_ex++;")
                myPage.Response.Write("</script>")
            End If
            rs1.MoveNext()
        End While

        ' Closes the layer opened above; categories without root rows added only their labels
        ' inside it.
        myPage.Response.Write("</div>")

        rs1 = Nothing
        rs_nc = Nothing
        rs_temp = Nothing


    End Sub

    ''' <summary>
    ''' True when the value, converted to text, parses as a 64-bit whole number: "12" and "-5" pass,
    ''' while "1.5", "abc" and an empty value fail, as does Nothing, which Convert.ToString turns
    ''' into an empty string.
    ''' </summary>
    Private Function EsteIdNumeric(ByVal valoare) As Boolean
        Dim n As Long
        Return Long.TryParse(Convert.ToString(valoare), n)
    End Function


End Class
