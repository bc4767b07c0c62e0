#Region "Imports's"
Imports ECRIS.Comm.Remoting
Imports ECRIS.Comm.Transfer
#End Region

''' <summary>
''' Renders a pick-list tree into the page response from a table whose rows point to a parent row.
''' The output has three parts: a hidden input that holds the selected id, a read-only text box that
''' shows the selected name, and a hidden, absolutely positioned div of nested spans, one per node.
''' Fill_Combo_TreeFixedWidth and Fill_Combo_TreeOld query each level and run a child-count query
''' per row, recursing through creaza_ramura; Fill_Combo_Tree loads the table once into a DataSet
''' and recurses in memory through CreateNode. The fields inaltime, camp_calea_completa and
''' camp_indice are read during rendering, so set them before calling a fill method.
''' AddDependencyControl must run before the fill method for the same combo. The emitted script
''' writes to the client variables stare_ramuri, numar_ramuri and nume_span_selectat, which it
''' expects the page to declare.
''' </summary>
Public Class Combo_Tree
	''' <summary>
	''' Height in pixels of the dropdown div written by each fill method. The constructor sets it to
	''' 200.
	''' </summary>
	Public inaltime
	''' <summary>
	''' Column holding the full path text of a node. When it is blank, no query selects it, each
	''' node's onclick passes an empty path, and the path div stays empty.
	''' </summary>
	Public camp_calea_completa
	''' <summary>
	''' Column whose value is written just before each node's name. The constructor leaves it empty,
	''' so by default no extra column is selected or shown.
	''' </summary>
	Public camp_indice
	''' <summary>
	''' The page whose Response receives all markup and script. It is also passed to every CSQL_sql
	''' cursor created here.
	''' </summary>
	Private myPage As PageBase
#Region "Fill Combo Tree"
	''' <summary>
	''' Set to True by AddDependencyControl and never set back to False in this class. While it is
	''' True, the fill methods skip declaring combo_tree_dependencies_&lt;combo&gt;, which keeps
	''' them from replacing an array that AddDependencyControl has already filled.
	''' </summary>
	Private hasdependencies
	''' <summary>
	''' Keeps the page reference and sets the defaults: no dependencies, height 200, path column
	''' "calea_completa", no index column.
	''' </summary>
	Public Sub New(ByRef _page As PageBase)
		myPage = _page
		hasdependencies = False
		inaltime = 200
		camp_calea_completa = "calea_completa"
		camp_indice = ""
	End Sub
	''' <summary>
	''' Writes every child of valoare_id_parinte as a node and recurses into each child that has
	''' children of its own. It returns True when valoare_id matches a row at this level or anywhere
	''' below, so the caller can expand the branch. Each call creates its own pair of cursors, so a
	''' recursive call does not move the caller's position in l_CSQL. l_CSQL2 is reused for the
	''' count query of each row.
	''' </summary>
	Private Function creaza_ramura(ByVal nume_combo As Object, ByVal nume_tabela As Object, ByVal camp_id As Object, ByVal camp_id_parinte As Object, ByVal camp_nume As Object, ByVal valoare_id As Object, ByVal valoare_id_parinte As Object, ByVal ordonare As String, ByVal notify As Boolean, ByVal filtru As String) As Boolean
		Dim v_are_selectat = False
		Dim v_are_copii

		Dim l_CSQL = New CSQL_sql(myPage)
		Dim l_CSQL2 = New CSQL_sql(myPage)

		' camp_nume is wrapped in isnull, so a node with a null name renders as an empty label
		' instead of failing string concatenation later.
		Dim v_sql As String = "SELECT " & camp_id & ",isnull(" & camp_nume & ",'') AS " & camp_nume
		If Trim(camp_calea_completa) <> "" Then
			v_sql = v_sql & ", isnull(" & camp_calea_completa & ",'') AS " & camp_calea_completa
		End If
		If Trim(camp_indice) <> "" Then
			v_sql = v_sql & ", isnull(" & camp_indice & ",'') AS " & camp_indice
		End If
		' The parent is matched with "=", so this finds only rows under a concrete parent id. Root
		' rows, whose parent is null or absent, are chosen by the calling fill method's own query.
		v_sql = v_sql & " FROM " & nume_tabela & " WITH (NOLOCK) WHERE " & camp_id_parinte & "=" & valoare_id_parinte
		' The filter is joined with AND. The fill methods wrap it in parentheses first, so an OR
		' inside the filter stays grouped.
		If (Not IsNullValue(filtru)) And Len(Trim(filtru)) > 0 Then
			v_sql = v_sql & " AND " & filtru
		End If
		If (Not IsNullValue(ordonare)) And Len(Trim(ordonare)) <> 0 Then
			v_sql = v_sql & " ORDER BY " & ordonare
		End If

		l_CSQL.OpenX(v_sql)
		While Not l_CSQL.EOF
			' The count uses the same filter as the listing. A node therefore gets a plus icon
			' only if at least one child would actually be rendered. For example, a node with 3
			' children that the filter all excludes gets nr = 0 and the plain circle icon, with no
			' expand handler.
			v_sql = "SELECT COUNT(" & camp_id & ") AS nr FROM " & nume_tabela & " WITH (NOLOCK) WHERE " & camp_id_parinte & "=" & l_CSQL.Da(camp_id)
			If (Not IsNullValue(filtru)) And Len(Trim(filtru)) > 0 Then
				v_sql = v_sql & " AND " & filtru
			End If
			l_CSQL2.OpenX(v_sql)
			v_are_copii = l_CSQL2.Da("nr")
			' Leaf rows get a circle icon with no id. Branch rows get a plus icon with the id
			' img_tree_<combo>_<id>, which the script emitted after the children uses to switch
			' the icon to minus.gif.
			If v_are_copii = 0 Then
				myPage.Response.Write("<nobr><IMG src=""images/cerc.gif"" border=0 align=""absmiddle"" style=""margin-left:16px;"">")
			Else
				myPage.Response.Write("<nobr><IMG src=""images/plus.gif"" border=0 align=""absmiddle"" id=""img_tree_" & nume_combo & "_" & l_CSQL.Da(camp_id) & """ name=""img_tree_" & nume_combo & "_" & l_CSQL.Da(camp_id) & """ onclick=""combo_tree_expand_colapse('" & nume_combo & "','" & l_CSQL.Da(camp_id) & "');"" style=""margin-left:16px;"">")
			End If
			Dim v_color_tree, v_bgcolor_tree
			' Both sides are compared as strings, so a numeric id 42 matches a valoare_id of "42".
			' The matching row is highlighted, and its span id is stored in nume_span_selectat.
			If CStr(valoare_id) = CStr(l_CSQL.Da(camp_id)) Then
				v_are_selectat = True
				v_bgcolor_tree = "#e0e0f0"
				v_color_tree = "#a00000"
				myPage.Response.Write("<script>")
				myPage.Response.Write("nume_span_selectat = ""span_ramura_tree_" & nume_combo & "_" & l_CSQL.Da(camp_id) & """;")
				myPage.Response.Write("</script>")
			Else
				v_color_tree = "#000000"
				v_bgcolor_tree = "#fffcf0"
			End If

			' The onclick arguments are the combo name, this row's id, the notify flag as a
			' JavaScript literal, and the full path. In the path, apostrophes are replaced with
			' &rsquo; so they cannot end the single-quoted JavaScript string early.
			myPage.Response.Write("<span id=""span_ramura_tree_" & nume_combo & "_" & l_CSQL.Da(camp_id) & """ name=""span_ramura_tree_" & nume_combo & "_" & l_CSQL.Da(camp_id) & """ onmouseover=""combo_tree_mouse_over();"" onmouseout=""combo_tree_mouse_out();"" onclick=""combo_tree_selectare('" & nume_combo & "','" & l_CSQL.Da(camp_id) & "',")
			If notify = True Then
				myPage.Response.Write("true")
			Else
				myPage.Response.Write("false")
			End If

			myPage.Response.Write(",'")
			If Trim(camp_calea_completa) <> "" Then
				myPage.Response.Write(Replace(l_CSQL.Da(camp_calea_completa), "'", "&rsquo;"))
			End If

			myPage.Response.Write("');"" style=""cursor:default; color:'" & v_color_tree & "'; background-color:'" & v_bgcolor_tree & "';"">")
			If Trim(camp_indice) <> "" Then
				myPage.Response.Write(l_CSQL.Da(camp_indice))

			End If
			myPage.Response.Write("&nbsp;" & l_CSQL.Da(camp_nume) & "</span></nobr><br>")
			' The children container starts hidden, and the recursive call writes its nodes inside
			' it. The script that follows records the branch in stare_ramuri as [id, expanded] and
			' advances numar_ramuri. Every ancestor of the selected row expands itself as the
			' recursion returns. For example, with selected id 7 under 5 under 2: the call listing
			' 5's children finds 7 and returns True; the call listing 2's children then opens 5
			' and returns True; the caller then opens 2.
			If v_are_copii > 0 Then
				myPage.Response.Write("<span id=""span_copii_ramura_tree_" & nume_combo & "_" & l_CSQL.Da(camp_id) & """ name=""span_copii_ramura_tree_" & nume_combo & "_" & l_CSQL.Da(camp_id) & """ style=""display:none;margin-left:16px;"">")
				Dim are_selectat As Boolean = creaza_ramura(nume_combo, nume_tabela, camp_id, camp_id_parinte, camp_nume, valoare_id, l_CSQL.Da(camp_id), ordonare, notify, filtru)
				myPage.Response.Write("</span>")
				myPage.Response.Write("<script>")
				myPage.Response.Write("stare_ramuri[numar_ramuri] = new Array(2);")
				myPage.Response.Write("stare_ramuri[numar_ramuri][0] = " & l_CSQL.Da(camp_id) & ";")

				If are_selectat = True Then
					' Carries the selection found below up to this level's return value, so that
					' higher levels open their containers too.
					v_are_selectat = True
					myPage.Response.Write("document.all[""span_copii_ramura_tree_" & nume_combo & "_" & l_CSQL.Da(camp_id) & """].style.display=""block"";")
					myPage.Response.Write("document.all[""img_tree_" & nume_combo & "_" & l_CSQL.Da(camp_id) & """].src=""images/minus.gif"";")
					myPage.Response.Write("stare_ramuri[numar_ramuri][1] = true;")
				Else
					myPage.Response.Write("stare_ramuri[numar_ramuri][1] = false;")
				End If

				myPage.Response.Write("numar_ramuri++;")
				myPage.Response.Write("</script>")
			End If
			l_CSQL.MoveNext()
		End While
		l_CSQL = Nothing
		l_CSQL2 = Nothing
		' True only if valoare_id matched a row here or in any subtree rendered by this call.
		creaza_ramura = v_are_selectat
	End Function

	''' <summary>
	''' Fills the client array combo_tree_dependencies_&lt;combo&gt;, one element per call, at
	''' position idx. The array is declared only when idx is 0, so for each combo the calls must
	''' start with idx 0. idx must convert to an integer, because CInt fails on non-numeric input.
	''' </summary>
	Public Sub AddDependencyControl(ByVal nume_combo, ByVal idx, ByVal nume_dependent)
		If CInt(idx) = 0 Then
			myPage.Response.Write(vbLf & "<script language=JavaScript>" & vbLf)
			myPage.Response.Write("	var combo_tree_dependencies_" & nume_combo & " = new Array();" & vbLf)
			myPage.Response.Write("</script>" & vbLf)
		End If
		myPage.Response.Write(vbLf & "<script language=JavaScript>" & vbLf)
		myPage.Response.Write("combo_tree_dependencies_" & nume_combo & "[" & idx & "] = '" & nume_dependent & "';" & vbLf)
		myPage.Response.Write("</script>" & vbLf)
		' Stops the fill methods from writing their own empty declaration, which would wipe out
		' the entries written here.
		hasdependencies = True
	End Sub

	''' <summary>
	''' Renders the combo with level-by-level queries, like Fill_Combo_TreeOld. Here the text box is
	''' 92% wide and the dropdown and path divs use auto width, so latime does not affect the
	''' markup.
	''' </summary>
	Public Sub Fill_Combo_TreeFixedWidth(ByVal nume_combo, ByVal nume_tabela, ByVal camp_id, ByVal camp_id_parinte, ByVal camp_nume, ByVal valoare_id, ByVal ordonare, ByVal latime, ByVal filtru, ByVal notify)
		If Not hasdependencies Then
			myPage.Response.Write(vbLf & "<script type=""text/javascript"" language=""JavaScript"">" & vbLf)
			myPage.Response.Write("	var combo_tree_dependencies_" & nume_combo & " = new Array();" & vbLf)
			myPage.Response.Write("</script>" & vbLf)
		End If

		' A filter longer than one character is wrapped in parentheses. For example, "a=1 OR b=2"
		' becomes "(a=1 OR b=2)", so joining it with AND to the parent condition keeps its
		' meaning.
		If Not IsNullValue(filtru) Then
			If Len(Trim(filtru)) > 1 Then
				filtru = "(" & filtru & ")"
			End If
		End If

		Dim l_CSQL = New CSQL_sql(myPage)
		Dim l_CSQL2 = New CSQL_sql(myPage)
		Dim v_calea_completa = ""

		' caut sa vad denumirea articolului selectat
		Dim v_val_nume_combo = ""
		Dim v_sql
		' Looks up the selected row to get its display name and path. The id is converted with
		' CLng, so a non-numeric value fails here. If the filter excludes the row or no row
		' matches, the text box is left empty.
		If HasValue(valoare_id) Then
			v_sql = "SELECT IsNull(" & camp_nume & ",'') AS " & camp_nume
			If Trim(camp_calea_completa) <> "" Then
				v_sql = v_sql & ", isnull(" & camp_calea_completa & ",'') AS " & camp_calea_completa
			End If
			If Trim(camp_indice) <> "" Then
				v_sql = v_sql & ", IsNull(" & camp_indice & ",'') AS " & camp_indice
			End If
			v_sql = v_sql & " FROM " & nume_tabela & " WITH (NOLOCK) WHERE " & camp_id & "=" & CLng(valoare_id)
			If (Not IsNullValue(filtru)) And Len(Trim(filtru)) > 0 Then
				v_sql = v_sql & " AND " & filtru
			End If

			l_CSQL.OpenX(v_sql)

			If Not l_CSQL.EOF Then
				v_val_nume_combo = l_CSQL.Da(camp_nume)
				If Trim(camp_calea_completa) <> "" Then
					v_calea_completa = l_CSQL.Da(camp_calea_completa)
				End If
			End If
		Else
			' Placeholder text shown when there is no selected value.
			v_val_nume_combo = "-- Alegeţi din listă --"
		End If

		' The hidden input carries the combo's own name, so the form posts the selected id rather
		' than the display text.
		myPage.Response.Write("<input type=hidden name=""" & nume_combo & """ value=""" & valoare_id & """>" & vbLf)
		myPage.Response.Write("<input type=""Text"" value=""" & System.Web.HttpUtility.HtmlEncode(Convert.ToString(v_val_nume_combo)) & """ readonly name=""edit_area_" & nume_combo & """ style=""width:92%;"" onclick=""combo_tree_afiseaza_tree('" & nume_combo & "');""><IMG src=""imagesNEW/buton_combo.gif"" align=absmiddle onclick=""combo_tree_afiseaza_tree('" & nume_combo & "');""><br>" & vbLf)
		myPage.Response.Write("<div name=""layer_tree_" & nume_combo & """ id=""layer_tree_" & nume_combo & """ style=""background-color:#fffcf0; border:solid 1px #7f9db9; height:" & inaltime & "px; width:auto; z-Index:1000; overflow:scroll; position:absolute; visibility:hidden;"" align=left>" & vbLf)
		myPage.Response.Write("<nobr><IMG src=""images/cerc.gif"" border=0 align=""absmiddle"">" & vbLf)
		Dim color, bgcolor
		' The synthetic "choose from list" node, with id 0, is highlighted when the value is null,
		' "0" or empty. A null value is replaced by "", so the string comparisons for each row
		' below compare against an empty string.
		If IsNullValue(valoare_id) = True OrElse CStr(valoare_id) = "0" OrElse CStr(valoare_id) = "" Then
			If IsNullValue(valoare_id) Then valoare_id = ""
			bgcolor = "#e0e0f0"
			color = "#a00000"
			myPage.Response.Write("<script>" & vbLf)
			myPage.Response.Write("nume_span_selectat = ""span_ramura_tree_" & nume_combo & "_0"";" & vbLf)
			myPage.Response.Write("</script>" & vbLf)
		Else
			color = "#000000"
			bgcolor = "#fffcf0"
		End If
		' The synthetic node passes id '0' and an empty path to combo_tree_selectare.
		myPage.Response.Write("<span id=""span_ramura_tree_" & nume_combo & "_0"" name=""span_ramura_tree_" & nume_combo & "_0"" onmouseover=""combo_tree_mouse_over();""	onmouseout=""combo_tree_mouse_out();"" onclick=""combo_tree_selectare('" & nume_combo & "','0',")
		If notify Then
			myPage.Response.Write("true")
		Else
			myPage.Response.Write("false")
		End If

		myPage.Response.Write(",'');"" style=""cursor:default; color:'" & color & "'; background-color:" & bgcolor & ";"">-- Alegeţi din listă --</span></nobr><br>" & vbLf)
		v_sql = "SELECT " & camp_id & ", IsNull(" & camp_nume & ",'') AS " & camp_nume
		If Trim(camp_calea_completa) <> "" Then
			v_sql = v_sql & ", IsNull(" & camp_calea_completa & ",'') AS " & camp_calea_completa
		End If
		If Trim(camp_indice) <> "" Then
			v_sql = v_sql & ", IsNull(" & camp_indice & ",'') AS " & camp_indice
		End If
		' A root is any row whose parent, with null treated as 0, is not the id of any row passing
		' the filter. For example, a row with parent 0, with a null parent, or whose parent row
		' the filter excludes all appear at the top level. The subquery gets the filter as WHERE,
		' and the outer query repeats it as AND.
		v_sql = v_sql & " FROM " & nume_tabela & " WITH (NOLOCK) WHERE IsNull(" & camp_id_parinte & ",0) NOT IN (SELECT " & camp_id & " FROM " & nume_tabela & " WITH (NOLOCK)"
		If (Not IsNullValue(filtru)) And Len(Trim(filtru)) > 0 Then
			v_sql = v_sql & " WHERE " & filtru
		End If
		v_sql = v_sql & ")"
		If (Not IsNullValue(filtru)) And Len(Trim(filtru)) > 0 Then
			v_sql = v_sql & " AND " & filtru
		End If
		If (Not IsNullValue(ordonare)) And Len(Trim(ordonare)) > 0 Then
			v_sql = v_sql & " ORDER BY " & ordonare
		End If

		l_CSQL.OpenX(v_sql)

		While Not l_CSQL.EOF

			' Child count for this root under the same filter. It decides between the leaf icon
			' and the expandable icon.
			v_sql = "SELECT COUNT(" & camp_id & ") AS nr FROM " & nume_tabela & " WITH (NOLOCK) WHERE " & camp_id_parinte & "=" & l_CSQL.Da(camp_id)
			If (Not IsNullValue(filtru)) And Len(Trim(filtru)) > 0 Then
				v_sql = v_sql & " AND " & filtru
			End If
			l_CSQL2.OpenX(v_sql)

			Dim v_are_copii = l_CSQL2.Da("nr")
			If v_are_copii = 0 Then
				myPage.Response.Write("<nobr><IMG src=""images/cerc.gif"" border=0 align=""absmiddle"">" & vbLf)
			Else
				myPage.Response.Write("<nobr><IMG src=""images/plus.gif"" border=0 align=""absmiddle"" id=""img_tree_" & nume_combo & "_" & l_CSQL.Da(camp_id) & """ name=""img_tree_" & nume_combo & "_" & l_CSQL.Da(camp_id) & """ onclick=""combo_tree_expand_colapse('" & nume_combo & "','" & l_CSQL.Da(camp_id) & "');"">" & vbLf)
			End If
			' The selected row is highlighted and recorded here when it is itself a root.
			If CStr(valoare_id) = CStr(l_CSQL.Da(camp_id)) Then
				bgcolor = "#e0e0f0"
				color = "#a00000"
				myPage.Response.Write("<script>" & vbLf)
				myPage.Response.Write("nume_span_selectat = ""span_ramura_tree_" & nume_combo & "_" & l_CSQL.Da(camp_id) & """;" & vbLf)
				myPage.Response.Write("</script>" & vbLf)
			Else
				color = "#000000"
				bgcolor = "#fffcf0"
			End If
			myPage.Response.Write("<span id=""span_ramura_tree_" & nume_combo & "_" & l_CSQL.Da(camp_id) & """ name=""span_ramura_tree_" & nume_combo & "_" & l_CSQL.Da(camp_id) & """ onmouseover=""combo_tree_mouse_over();"" onmouseout=""combo_tree_mouse_out();"" onclick=""combo_tree_selectare('" & nume_combo & "','" & l_CSQL.Da(camp_id) & "',")
			If notify Then
				myPage.Response.Write("true")
			Else
				myPage.Response.Write("false")
			End If

			myPage.Response.Write(",'")
			If Trim(camp_calea_completa) <> "" Then
				myPage.Response.Write(Replace(l_CSQL.Da(camp_calea_completa), "'", "&rsquo;"))
			End If

			myPage.Response.Write("');"" style=""cursor:default; color:'" & color & "'; background-color:'" & bgcolor & "';"">" & vbLf)
			If Trim(camp_indice) <> "" Then
				myPage.Response.Write(l_CSQL.Da(camp_indice))
			End If
			myPage.Response.Write("&nbsp;" & l_CSQL.Da(camp_nume) & "</span></nobr><br>" & vbLf)
			' Root-level children containers have no left margin. Deeper levels are indented by
			' creaza_ramura, which adds margin-left:16px to its own containers and icons.
			If v_are_copii > 0 Then
				myPage.Response.Write("<span id=""span_copii_ramura_tree_" & nume_combo & "_" & l_CSQL.Da(camp_id) & """ name=""span_copii_ramura_tree_" & nume_combo & "_" & l_CSQL.Da(camp_id) & """ style=""display:none;"">" & vbLf)
				Dim are_selectat As Boolean = creaza_ramura(nume_combo, nume_tabela, camp_id, camp_id_parinte, camp_nume, valoare_id, l_CSQL.Da(camp_id), ordonare, notify, filtru)
				myPage.Response.Write("</span>" & vbLf)
				myPage.Response.Write("<script>" & vbLf)
				myPage.Response.Write("stare_ramuri[numar_ramuri] = new Array(2);" & vbLf)
				myPage.Response.Write("stare_ramuri[numar_ramuri][0] = " & l_CSQL.Da(camp_id) & ";" & vbLf)
				If are_selectat = True Then
					myPage.Response.Write("document.all[""span_copii_ramura_tree_" & nume_combo & "_" & l_CSQL.Da(camp_id) & """].style.display=""block"";" & vbLf)
					myPage.Response.Write("document.all[""img_tree_" & nume_combo & "_" & l_CSQL.Da(camp_id) & """].src=""images/minus.gif"";" & vbLf)
					myPage.Response.Write("stare_ramuri[numar_ramuri][1] = true;" & vbLf)
				Else
					myPage.Response.Write("stare_ramuri[numar_ramuri][1] = false;" & vbLf)
				End If
				myPage.Response.Write("numar_ramuri++;" & vbLf)
				myPage.Response.Write("</script>			" & vbLf)
			End If
			l_CSQL.MoveNext()
		End While

		' Closes the dropdown div. The path div below shows the HTML-encoded full path of the
		' selected row, or nothing when none was found.
		myPage.Response.Write("	</div>" & vbLf)
		myPage.Response.Write("<div name=""div_calea_completa_" & nume_combo & """ id=""div_calea_completa_" & nume_combo & """ style=""width:auto;"">" & myPage.Server.HtmlEncode(Convert.ToString(v_calea_completa)) & "</div>" & vbLf)

		l_CSQL = Nothing
		l_CSQL2 = Nothing
	End Sub

	''' <summary>
	''' Same query flow as Fill_Combo_TreeFixedWidth, but with pixel widths taken from latime. For
	''' example, latime 300 gives a 284px text box and path div and a 304px dropdown.
	''' </summary>
	Public Sub Fill_Combo_TreeOld(ByVal nume_combo, ByVal nume_tabela, ByVal camp_id, ByVal camp_id_parinte, ByVal camp_nume, ByVal valoare_id, ByVal ordonare, ByVal latime, ByVal filtru, ByVal notify)
		If Not hasdependencies Then
			myPage.Response.Write(vbLf & "<script language=JavaScript>" & vbLf)
			myPage.Response.Write("	var combo_tree_dependencies_" & nume_combo & "=new Array();" & vbLf)
			myPage.Response.Write("</script>" & vbLf)
		End If

		If Not IsNullValue(filtru) Then
			If Len(Trim(filtru)) > 1 Then
				filtru = "(" & filtru & ")"
			End If
		End If

		Dim l_CSQL = New CSQL_sql(myPage)
		Dim l_CSQL2 = New CSQL_sql(myPage)
		Dim v_calea_completa = ""

		' caut sa vad denumirea articolului selectat
		Dim v_val_nume_combo = ""
		Dim v_sql
		If HasValue(valoare_id) Then
			v_sql = "SELECT IsNull(" & camp_nume & ",'') AS " & camp_nume
			If Trim(camp_calea_completa) <> "" Then
				v_sql = v_sql & ", isnull(" & camp_calea_completa & ",'') AS " & camp_calea_completa
			End If
			If Trim(camp_indice) <> "" Then
				v_sql = v_sql & ", IsNull(" & camp_indice & ",'') AS " & camp_indice
			End If
			v_sql = v_sql & " FROM " & nume_tabela & " WITH (NOLOCK) WHERE " & camp_id & "=" & CLng(valoare_id)
			If (Not IsNullValue(filtru)) And Len(Trim(filtru)) > 0 Then
				v_sql = v_sql & " AND " & filtru
			End If

			l_CSQL.OpenX(v_sql)

			If Not l_CSQL.EOF Then
				v_val_nume_combo = l_CSQL.Da(camp_nume)
				If Trim(camp_calea_completa) <> "" Then
					v_calea_completa = l_CSQL.Da(camp_calea_completa)
				End If
			End If
		Else
			v_val_nume_combo = "-- Alegeţi din listă --"
		End If

		myPage.Response.Write("<input type=hidden name=""" & nume_combo & """ value=""" & valoare_id & """>" & vbLf)
		myPage.Response.Write("<input type=""Text"" value=""" & System.Web.HttpUtility.HtmlEncode(Convert.ToString(v_val_nume_combo)) & """ readonly name=""edit_area_" & nume_combo & """ style=""width:" & (latime - 16) & "px;"" onclick=""combo_tree_afiseaza_tree('" & nume_combo & "');""><IMG src=""imagesNEW/buton_combo.gif"" align=absmiddle onclick=""combo_tree_afiseaza_tree('" & nume_combo & "');""><br>" & vbLf)
		myPage.Response.Write("<div name=""layer_tree_" & nume_combo & """ id=""layer_tree_" & nume_combo & """ style=""background-color:#fffcf0; border:solid 1px #7f9db9; height:" & inaltime & "px; width:" & (latime + 4) & "px; z-Index:1000; overflow:scroll; position:absolute; visibility:hidden;"" align=left>" & vbLf)
		myPage.Response.Write("<nobr><IMG src=""images/cerc.gif"" border=0 align=""absmiddle"">" & vbLf)
		Dim color, bgcolor
		If IsNullValue(valoare_id) = True OrElse CStr(valoare_id) = "0" OrElse CStr(valoare_id) = "" Then
			If IsNullValue(valoare_id) Then valoare_id = ""
			bgcolor = "#e0e0f0"
			color = "#a00000"
			myPage.Response.Write("<script>" & vbLf)
			myPage.Response.Write("nume_span_selectat = ""span_ramura_tree_" & nume_combo & "_0"";" & vbLf)
			myPage.Response.Write("</script>" & vbLf)
		Else
			color = "#000000"
			bgcolor = "#fffcf0"
		End If
		myPage.Response.Write("<span id=""span_ramura_tree_" & nume_combo & "_0"" name=""span_ramura_tree_" & nume_combo & "_0"" onmouseover=""combo_tree_mouse_over();""	onmouseout=""combo_tree_mouse_out();"" onclick=""combo_tree_selectare('" & nume_combo & "','0',")
		If notify Then
			myPage.Response.Write("true")
		Else
			myPage.Response.Write("false")
		End If

		myPage.Response.Write(",'');"" style=""cursor:default; color:'" & color & "'; background-color:" & bgcolor & ";"">-- Alegeţi din listă --</span></nobr><br>" & vbLf)

		v_sql = "SELECT " & camp_id & ", IsNull(" & camp_nume & ",'') AS " & camp_nume
		If Trim(camp_calea_completa) <> "" Then
			v_sql = v_sql & ", IsNull(" & camp_calea_completa & ",'') AS " & camp_calea_completa
		End If
		If Trim(camp_indice) <> "" Then
			v_sql = v_sql & ", IsNull(" & camp_indice & ",'') AS " & camp_indice
		End If
		v_sql = v_sql & " FROM " & nume_tabela & " WITH (NOLOCK) WHERE IsNull(" & camp_id_parinte & ",0) NOT IN (SELECT " & camp_id & " FROM " & nume_tabela & " WITH (NOLOCK)"
		If (Not IsNullValue(filtru)) And Len(Trim(filtru)) > 0 Then
			v_sql = v_sql & " WHERE " & filtru
		End If
		v_sql = v_sql & ")"
		If (Not IsNullValue(filtru)) And Len(Trim(filtru)) > 0 Then
			v_sql = v_sql & " AND " & filtru
		End If
		If (Not IsNullValue(ordonare)) And Len(Trim(ordonare)) > 0 Then
			v_sql = v_sql & " ORDER BY " & ordonare
		End If

		l_CSQL.OpenX(v_sql)

		While Not l_CSQL.EOF
			v_sql = "SELECT COUNT(" & camp_id & ") AS nr FROM " & nume_tabela & " WITH (NOLOCK) WHERE " & camp_id_parinte & "=" & l_CSQL.Da(camp_id)
			If (Not IsNullValue(filtru)) And Len(Trim(filtru)) > 0 Then
				v_sql = v_sql & " AND " & filtru
			End If
			l_CSQL2.OpenX(v_sql)

			Dim v_are_copii = l_CSQL2.Da("nr")
			If v_are_copii = 0 Then
				myPage.Response.Write("<nobr><IMG src=""images/cerc.gif"" border=0 align=""absmiddle"">" & vbLf)
			Else
				myPage.Response.Write("<nobr><IMG src=""images/plus.gif"" border=0 align=""absmiddle"" id=""img_tree_" & nume_combo & "_" & l_CSQL.Da(camp_id) & """ name=""img_tree_" & nume_combo & "_" & l_CSQL.Da(camp_id) & """ onclick=""combo_tree_expand_colapse('" & nume_combo & "','" & l_CSQL.Da(camp_id) & "');"">" & vbLf)
			End If
			If CStr(valoare_id) = CStr(l_CSQL.Da(camp_id)) Then
				bgcolor = "#e0e0f0"
				color = "#a00000"
				myPage.Response.Write("<script>" & vbLf)
				myPage.Response.Write("nume_span_selectat = ""span_ramura_tree_" & nume_combo & "_" & l_CSQL.Da(camp_id) & """;" & vbLf)
				myPage.Response.Write("</script>" & vbLf)
			Else
				color = "#000000"
				bgcolor = "#fffcf0"
			End If
			myPage.Response.Write("<span id=""span_ramura_tree_" & nume_combo & "_" & l_CSQL.Da(camp_id) & """ name=""span_ramura_tree_" & nume_combo & "_" & l_CSQL.Da(camp_id) & """ onmouseover=""combo_tree_mouse_over();"" onmouseout=""combo_tree_mouse_out();"" onclick=""combo_tree_selectare('" & nume_combo & "','" & l_CSQL.Da(camp_id) & "',")
			If notify Then
				myPage.Response.Write("true")
			Else
				myPage.Response.Write("false")
			End If

			myPage.Response.Write(",'")
			If Trim(camp_calea_completa) <> "" Then
				myPage.Response.Write(Replace(l_CSQL.Da(camp_calea_completa), "'", "&rsquo;"))
			End If

			myPage.Response.Write("');"" style=""cursor:default; color:'" & color & "'; background-color:'" & bgcolor & "';"">" & vbLf)
			If Trim(camp_indice) <> "" Then
				myPage.Response.Write(l_CSQL.Da(camp_indice))

			End If
			myPage.Response.Write("&nbsp;" & l_CSQL.Da(camp_nume) & "</span></nobr><br>" & vbLf)
			If v_are_copii > 0 Then
				myPage.Response.Write("<span id=""span_copii_ramura_tree_" & nume_combo & "_" & l_CSQL.Da(camp_id) & """ name=""span_copii_ramura_tree_" & nume_combo & "_" & l_CSQL.Da(camp_id) & """ style=""display:none;"">" & vbLf)
				Dim are_selectat As Boolean = creaza_ramura(nume_combo, nume_tabela, camp_id, camp_id_parinte, camp_nume, valoare_id, l_CSQL.Da(camp_id), ordonare, notify, filtru)
				myPage.Response.Write("</span>" & vbLf)
				myPage.Response.Write("<script>" & vbLf)
				myPage.Response.Write("stare_ramuri[numar_ramuri] = new Array(2);" & vbLf)
				myPage.Response.Write("stare_ramuri[numar_ramuri][0] = " & l_CSQL.Da(camp_id) & ";" & vbLf)
				If are_selectat = True Then
					myPage.Response.Write("document.all[""span_copii_ramura_tree_" & nume_combo & "_" & l_CSQL.Da(camp_id) & """].style.display=""block"";" & vbLf)
					myPage.Response.Write("document.all[""img_tree_" & nume_combo & "_" & l_CSQL.Da(camp_id) & """].src=""images/minus.gif"";" & vbLf)
					myPage.Response.Write("stare_ramuri[numar_ramuri][1] = true;" & vbLf)
				Else
					myPage.Response.Write("stare_ramuri[numar_ramuri][1] = false;" & vbLf)
				End If
				myPage.Response.Write("numar_ramuri++;" & vbLf)
				myPage.Response.Write("</script>			" & vbLf)
			End If
			l_CSQL.MoveNext()
		End While

		myPage.Response.Write("	</div>" & vbLf)
		myPage.Response.Write("<div name=""div_calea_completa_" & nume_combo & """ id=""div_calea_completa_" & nume_combo & """ style=""width:" & (latime - 16) & "px;"">" & myPage.Server.HtmlEncode(Convert.ToString(v_calea_completa)) & "</div>" & vbLf)

		l_CSQL = Nothing
		l_CSQL2 = Nothing
	End Sub

	''' <summary>
	''' Loads the whole table in one query, including the parent column, and builds the tree from
	''' the resulting DataSet through CreateNode. It issues no query per row. Roots here are only
	''' rows whose parent is null or 0, unlike the NOT IN rule used by the level-by-level methods.
	''' </summary>
	Public Sub Fill_Combo_Tree(ByVal nume_combo, ByVal nume_tabela, ByVal camp_id, ByVal camp_id_parinte, ByVal camp_nume, ByVal valoare_id, ByVal ordonare, ByVal latime, ByVal filtru, ByVal notify)
		If Not hasdependencies Then
			myPage.Response.Write(vbLf & "<script language=JavaScript>" & vbLf)
			myPage.Response.Write("	var combo_tree_dependencies_" & nume_combo & "=new Array();" & vbLf)
			myPage.Response.Write("</script>" & vbLf)
		End If

		If Not IsNullValue(filtru) Then
			If Len(Trim(filtru)) > 1 Then
				filtru = "(" & filtru & ")"
			End If
		End If

		Dim l_CSQL = New CSQL_sql(myPage)

		' selectez toate datele
		Dim v_sql As String = "SELECT " & camp_id & ", IsNull(" & camp_nume & ",'') AS " & camp_nume & "," & camp_id_parinte
		If Trim(camp_calea_completa) <> "" Then
			v_sql = v_sql & ", IsNull(" & camp_calea_completa & ",'') AS " & camp_calea_completa
		End If
		If Trim(camp_indice) <> "" Then
			v_sql = v_sql & ", IsNull(" & camp_indice & ",'') AS " & camp_indice
		End If
		' The filter becomes the only WHERE clause, so it restricts the whole DataSet that
		' CreateNode later searches for children.
		v_sql = v_sql & " FROM " & nume_tabela & " WITH (NOLOCK) "
		If (Not IsNullValue(filtru)) And Len(Trim(filtru)) > 0 Then
			v_sql = v_sql & " WHERE " & filtru
		End If
		' The query sorts by parent id first and then by ordonare, but only when ordonare is
		' given. Otherwise rows come back in whatever order the server returns them.
		If (Not IsNullValue(ordonare)) And Len(Trim(ordonare)) > 0 Then
			v_sql = v_sql & " ORDER BY " & camp_id_parinte & " ASC," & ordonare
		End If

		l_CSQL.OpenX(v_sql)

		Dim dsData = l_CSQL.GetDataSet()

		' caut sa vad denumirea articolului selectat
		Dim v_val_nume_combo As String = ""
		Dim v_calea_completa = ""

		' The selected name and path are taken from the loaded rows, not from a second query, so a
		' row excluded by the filter leaves the text box empty. CLng fails on a non-numeric
		' valoare_id.
		If HasValue(valoare_id) Then
			Dim dv_data As New DataView(dsData.Tables(0))
			dv_data.RowFilter = camp_id & "=" & CLng(valoare_id)

			If dv_data.Count <> 0 Then
				v_val_nume_combo = dv_data.Item(0).Row.Item(camp_nume)
				If Trim(camp_calea_completa) <> "" Then
					v_calea_completa = dv_data.Item(0).Row.Item(camp_calea_completa)
				End If
			End If
		Else
			v_val_nume_combo = "-- Alegeţi din listă --"
		End If

		myPage.Response.Write("<input type=hidden name=""" & nume_combo & """ value=""" & valoare_id & """>" & vbLf)
		myPage.Response.Write("<input type=""Text"" value=""" & System.Web.HttpUtility.HtmlEncode(Convert.ToString(v_val_nume_combo)) & """ readonly name=""edit_area_" & nume_combo & """ style=""width:" & (latime - 16) & "px;"" onclick=""combo_tree_afiseaza_tree('" & nume_combo & "');""><IMG src=""imagesNEW/buton_combo.gif"" align=absmiddle onclick=""combo_tree_afiseaza_tree('" & nume_combo & "');""><br>" & vbLf)
		myPage.Response.Write("<div name=""layer_tree_" & nume_combo & """ id=""layer_tree_" & nume_combo & """ style=""background-color:#fffcf0; border:solid 1px #7f9db9; height:" & inaltime & "px; width:" & (latime + 4) & "px; z-Index:1000; overflow:scroll; position:absolute; visibility:hidden;"" align=left>" & vbLf)
		myPage.Response.Write("<nobr><IMG src=""images/cerc.gif"" border=0 align=""absmiddle"">" & vbLf)
		' nod sintetic
		Dim color, bgcolor
		' Same synthetic-node rule as the other fill methods: a null, "0" or empty value
		' highlights the "choose from list" entry.
		If IsNullValue(valoare_id) = True OrElse CStr(valoare_id) = "0" OrElse CStr(valoare_id) = "" Then
			If IsNullValue(valoare_id) Then valoare_id = ""
			bgcolor = "#e0e0f0"
			color = "#a00000"
			myPage.Response.Write("<script>")
			myPage.Response.Write("nume_span_selectat=""span_ramura_tree_" & nume_combo & "_0"";")
			myPage.Response.Write("</script>" & vbLf)
		Else
			color = "#000000"
			bgcolor = "#fffcf0"
		End If

		myPage.Response.Write("<span id=""span_ramura_tree_" & nume_combo & "_0"" name=""span_ramura_tree_" & nume_combo & "_0"" onmouseover=""combo_tree_mouse_over();""	onmouseout=""combo_tree_mouse_out();"" onclick=""combo_tree_selectare('" & nume_combo & "','0',")
		If notify Then
			myPage.Response.Write("true")
		Else
			myPage.Response.Write("false")
		End If

		myPage.Response.Write(",'');"" style=""cursor:default;color:'" & color & "';background-color:" & bgcolor & """>-- Alegeţi din listă --</span></nobr><br>" & vbLf)

		' nodurile efective
		Dim dvRadute As New DataView(dsData.Tables(0))
		' Roots are rows with a null or 0 parent. The view's Sort is set only when ordonare equals
		' camp_nume. The rows are then taken through Table.Select, which returns them in the
		' DataTable's order, that is, the SQL ORDER BY.
		dvRadute.RowFilter = camp_id_parinte & " IS NULL OR " & camp_id_parinte & "=0"
		If camp_nume = ordonare Then
			dvRadute.Sort = ordonare
		End If
		' Each root renders its own subtree. The Boolean returned by CreateNode is not needed at
		' this level, because no enclosing container has to be expanded.
		If dvRadute.Count <> 0 Then
			Dim daRows As DataRow() = dvRadute.Table.Select(dvRadute.RowFilter)
			Dim drRow As DataRow
			For Each drRow In daRows
				CreateNode(nume_combo, dsData, drRow, camp_id, camp_nume, camp_id_parinte, ordonare, valoare_id, notify)
			Next
		End If

		' Closes the dropdown div and writes the path div at latime minus 16 pixels.
		myPage.Response.Write(" </div><div name=""div_calea_completa_" & nume_combo & """ id=""div_calea_completa_" & nume_combo & """ style=""width:" & (latime - 16) & "px"">" & myPage.Server.HtmlEncode(Convert.ToString(v_calea_completa)) & "</div>" & vbLf)
	End Sub

	''' <summary>
	''' Writes one node and, recursively, all of its descendants from the DataSet. It returns True
	''' when valoare_id equals this node's id or the id of any descendant, which tells the caller to
	''' open its container.
	''' </summary>
	Private Function CreateNode(ByVal nume_combo As String, ByVal dsData As DataSet, ByVal drNode As DataRow, ByVal camp_id As String, ByVal camp_nume As String, ByVal camp_id_parinte As String, ByVal ordonare As String, ByVal valoare_id As Object, ByVal notify As Boolean) As Boolean
		Dim bFound As Boolean = False
		Dim v_color_tree, v_bgcolor_tree
		Dim dvNode As New DataView(dsData.Tables(0))
		' Children are found by filtering the same table on this node's id. CLng requires that id
		' to be numeric.
		dvNode.RowFilter = camp_id_parinte & "=" & CLng(drNode(camp_id))
		If camp_nume = ordonare Then
			dvNode.Sort = ordonare
		End If
		Dim bHasChildren As Boolean = False
		If dvNode.Count <> 0 Then
			bHasChildren = True
		End If
		Dim v_style = ""
		Dim v_marginleft = ""
		' Only rows with a non-null parent are indented. For example, a root with parent 0 gets
		' margin-left:16px on its icon and children container, while a root with a null parent
		' does not.
		If Not drNode.IsNull(camp_id_parinte) Then
			v_marginleft = "margin-left:16px"
			v_style = " style=""" & v_marginleft & """"
		End If
		If Not bHasChildren Then
			myPage.Response.Write("<nobr><IMG src=""images/cerc.gif"" border=0 align=""absmiddle""" & v_style & ">" & vbLf)
		Else
			myPage.Response.Write("<nobr><IMG src=""images/plus.gif"" border=0 align=""absmiddle"" id=""img_tree_" & nume_combo & "_" & drNode(camp_id) & """ name=""img_tree_" & nume_combo & "_" & drNode(camp_id) & """ onclick=""combo_tree_expand_colapse('" & nume_combo & "','" & drNode(camp_id) & "');""" & v_style & ">" & vbLf)
		End If
		' String comparison, so an integer id matches a valoare_id passed as text.
		If CStr(valoare_id) = CStr(drNode(camp_id)) Then
			bFound = True
			v_bgcolor_tree = "#e0e0f0"
			v_color_tree = "#a00000"
			myPage.Response.Write("<script>")
			myPage.Response.Write("nume_span_selectat=""span_ramura_tree_" & nume_combo & "_" & drNode(camp_id) & """;" & vbLf)
			myPage.Response.Write("</script>")
		Else
			v_color_tree = "#000000"
			v_bgcolor_tree = "#fffcf0"
		End If
		myPage.Response.Write("<span id=""span_ramura_tree_" & nume_combo & "_" & drNode(camp_id) & """ name=""span_ramura_tree_" & nume_combo & "_" & drNode(camp_id) & """ onmouseover=""combo_tree_mouse_over();"" onmouseout=""combo_tree_mouse_out();"" onclick=""combo_tree_selectare('" & nume_combo & "','" & drNode(camp_id) & "',")
		If notify = True Then
			myPage.Response.Write("true")
		Else
			myPage.Response.Write("false")
		End If

		myPage.Response.Write(",'")
		If Trim(camp_calea_completa) <> "" Then
			' The path is taken straight from the row, with apostrophes replaced so the
			' single-quoted JavaScript argument stays intact.
			myPage.Response.Write(Replace(drNode.Item(camp_calea_completa), "'", "&rsquo;"))
		End If

		myPage.Response.Write("');"" style=""cursor:default;color:'" & v_color_tree & "';background-color:'" & v_bgcolor_tree & "'"">" & vbLf)
		If Trim(camp_indice) <> "" Then
			myPage.Response.Write(drNode.Item(camp_indice))

		End If
		myPage.Response.Write("&nbsp;" & drNode(camp_nume) & "</span></nobr><br>" & vbLf)

		' Every child is rendered even after one is found selected. The loop only records whether
		' any child returned True.
		If bHasChildren Then
			myPage.Response.Write("<span id=""span_copii_ramura_tree_" & nume_combo & "_" & drNode(camp_id) & """ name=""span_copii_ramura_tree_" & nume_combo & "_" & drNode(camp_id) & """ style=""display:none;" & v_marginleft & """>" & vbLf)
			Dim bHasChildrenSelected As Boolean = False
			'See if any of current node's children are selected.
			Dim daRows As DataRow() = dvNode.Table.Select(dvNode.RowFilter)
			Dim drRow As DataRow
			Dim bChildSelected As Boolean
			For Each drRow In daRows
				bChildSelected = CreateNode(nume_combo, dsData, drRow, camp_id, camp_nume, camp_id_parinte, ordonare, valoare_id, notify)
				If bChildSelected = True Then
					bHasChildrenSelected = True
				End If
			Next
			' The branch is recorded in stare_ramuri as [id, expanded]. It is expanded, with its
			' icon switched to minus.gif, when a descendant is selected. A node that is itself
			' selected but has no selected child stays collapsed.
			myPage.Response.Write("</span>" & vbLf)
			myPage.Response.Write("<script>" & vbLf)
			myPage.Response.Write("stare_ramuri[numar_ramuri]=new Array(2);")
			myPage.Response.Write("stare_ramuri[numar_ramuri][0]=" & drNode(camp_id) & ";")
			If bHasChildrenSelected = True Then
				bFound = True
				myPage.Response.Write("document.all[""span_copii_ramura_tree_" & nume_combo & "_" & drNode(camp_id) & """].style.display=""block"";")
				myPage.Response.Write("document.all[""img_tree_" & nume_combo & "_" & drNode(camp_id) & """].src=""images/minus.gif"";")
				myPage.Response.Write("stare_ramuri[numar_ramuri][1]=true;")
			Else
				myPage.Response.Write("stare_ramuri[numar_ramuri][1]=false;")
			End If
			myPage.Response.Write("numar_ramuri++;" & vbLf)
			myPage.Response.Write("</script>" & vbLf)
		End If
		' True when this node or any descendant matched valoare_id.
		CreateNode = bFound
	End Function
#End Region
End Class
