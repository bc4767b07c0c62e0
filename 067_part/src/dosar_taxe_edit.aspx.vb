Imports System.Data.OleDb
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports System.Web.UI.HtmlControls

''' <summary>
''' A server page that adds, changes and deletes a case's fees, or the payments recorded against one
''' fee, and lists them. Page_Load only hooks ScrieCampuri to the placeholder, so all work happens
''' while the placeholder renders. ScrieCampuri runs, in order, the security and header calls,
''' reading the request into the page fields, the create/modify/delete handlers and the parent-fee
''' lookup; then it writes the form and the list from those same fields. An id_parinte other than
''' "0" switches the page from fees to payments: the form hides fee type, party and session and
''' takes them from the parent fee. Success resets the fields, so the form comes back empty.
''' </summary>
Public Class DosarTaxePlati

    Inherits PageBase
	Implements System.Web.SessionState.IRequiresSessionState

	''' <summary>
	''' Top menu control, bound through WithEvents; this class does not use it otherwise.
	''' </summary>
	Protected WithEvents uxMainMenu As _controls_TopMenu
	
 	''' <summary>
 	''' Gives typed access to the request's profile by casting Context.Profile.
 	''' </summary>
 	Protected ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
			Return CType(Me.Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property

 	''' <summary>
 	''' Gives typed access to the running application object by casting Context.ApplicationInstance.
 	''' </summary>
 	Protected ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return CType(Me.Context.ApplicationInstance, ASP.global_asax)
        End Get
    End Property


	''' <summary>
	''' Everything this page emits is written into this placeholder's render output by ScrieCampuri.
	''' </summary>
	Protected WithEvents phCampuri As PlaceHolder

	Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
		' The form is built at render time, not at load time, so the security checks and the
		' database work also wait until rendering.
		phCampuri.SetRenderMethodDelegate(AddressOf ScrieCampuri)
	End Sub

	' What the page runs where it stands: the security check, the action asked for (actiune), the
	' fee whose payments are shown (id_parinte), the form and the list of fees or payments.
	Private Sub ScrieCampuri(ByVal w As HtmlTextWriter, ByVal container As Control)
		' The security calls run before any request value is read or any stored procedure is
		' called.
		libSecurity_load() : libSecurity_check() : libHeader()
		' The order matters: actions need the fields that GetParamsAndInit reads, and a successful
		' action resets them before the form is written. IfParentExists runs last so idTipTaxa,
		' idParte and id_sedinta are set for the hidden fields below.
		GetParamsAndInit() : IfActionCreate() : IfActionModify() : IfActionDelete() : IfParentExists()
		' camp writes a caption and a text box, and passes the value through Inloc before placing
		' it in the value attribute.
		Dim combo As New CCombo(Me), camp = Sub(titlu As String, name As String, value As Object) w.Write(titlu & " <input name=""" & name & """ value=""" & Inloc(value) & """ /> ")
		' The hidden actiune field starts empty and is filled only by the submit buttons' onclick,
		' so a plain post reaches GetParamsAndInit with no action.
		w.Write("<form method=""post"" action=""dosar_taxe_edit.aspx""><input type=""hidden"" name=""actiune"" /><input type=""hidden"" name=""id_dosar"" value=""" & id_dosar & """ />" & _
			"<input type=""hidden"" name=""id_sedinta_dosar_taxa"" value=""" & id_sedinta_dosar_taxa & """ /><input type=""hidden"" name=""id_parinte"" value=""" & id_parinte & """ />")
		' In payment mode the payment takes the parent fee's type, party and session as hidden
		' values instead of letting the user pick them.
		If id_parinte <> "0" Then
			w.Write("<input type=""hidden"" name=""id_taxa"" value=""" & idTipTaxa & """ /><input type=""hidden"" name=""id_parte"" value=""" & idParte & """ /><input type=""hidden"" name=""id_sedinta"" value=""" & id_sedinta & """ />")
		Else
			w.Write("Tip taxă: ") : combo.FillCombo("id_taxa", "SELECT id, nume FROM v_N_TipTaxa WHERE activ = 1 ORDER BY nume", id_taxa)
			' The ids are converted with CLng before being joined into the SQL, so only parties
			' and sessions of this case are offered.
			w.Write(" Parte: ") : combo.FillCombo("id_parte", "SELECT id_parte, nume FROM v_Parte WHERE id_dosar = " & CLng(id_dosar) & " ORDER BY nume", id_parte)
			w.Write(" Şedinţa: ") : combo.FillCombo("id_sedinta", "SELECT id_sedinta, CONVERT(varchar(10), data, 103) FROM v_Sedinta_Dosar WHERE id_dosar = " & CLng(id_dosar) & " ORDER BY data", id_sedinta)
		End If
		w.Write("<br />")
		' The date is entered as three separate boxes. With the defaults from GetParamsAndInit,
		' each box shows 0 on a blank form.
		camp("Data (zi, lună, an)", "data_ziua", data_ziua) : camp("", "data_luna", data_luna) : camp("", "data_anul", data_anul)
		camp("Valoare (lei)", "valoare", valoare) : camp("Plătitor", "nume", nume)
		For Each a As String() In {New String() {"adauga", "Adaugă"}, New String() {"modifica", "Modifică"}, New String() {"sterge", "Şterge"}}
			' Each button writes its action name into the hidden actiune field before the form
			' posts, and the next request dispatches on that name.
			w.Write("<input type=""submit"" name=""btn_" & a(0) & """ value=""" & a(1) & """ onclick=""this.form.actiune.value='" & a(0) & "';"" /> ")
		Next
		' The link appears only for a selected top-level fee. It reopens the page with that fee's
		' id as id_parinte, which switches the page to its payments.
		If id_parinte = "0" And id_sedinta_dosar_taxa <> "0" Then w.Write("<a href=""dosar_taxe_edit.aspx?id_dosar=" & id_dosar & "&id_parinte=" & id_sedinta_dosar_taxa & """>Plăţi</a>")
		w.Write("</form>")
		' The list shows the case's top-level fees (id_parinte IS NULL) or only the payments of
		' the chosen parent, matching the mode of the form.
		AddTable("dosar_taxe", "id_dosar = " & CLng(id_dosar) & If(id_parinte = "0", " AND id_parinte IS NULL", " AND id_parinte = " & CLng(id_parinte)), 10, 300)
	End Sub

	'------------------------ Parametrii din cadrul paginii ----------------------------
	Protected id_parte, id_taxa, valoare, id_sedinta_dosar_taxa, data_luna, id_parinte, data_ziua, data_anul, de_platit As Object
	''' <summary>
	''' Fee type and party of the parent fee, set by IfParentExists and written only into the
	''' payment-mode hidden fields.
	''' </summary>
	Protected idTipTaxa, idParte As Object
	'-----------------------------------------------------------------------------------

	
	Protected Sub GetParamsAndInit()
        id_departament = Session("id_departament")
		' sql is shared: GetParamsAndInit uses it to load a selected row, and IfParentExists uses
		' it for the parent summary.
		sql = New CSQL(Me)
        sql_cnt = New CSQL(Me)

		If GetParamValue("id_dosar") = "" Then
			id_dosar = "0"
		Else
			id_dosar = GetParamValue("id_dosar")
		End If

		actiune = GetParamValue("actiune")

		' Every numeric field falls back to the string "0" when absent. The other methods compare
		' against "0" to mean none; nume alone stays an empty string.
		If GetParamValue("id_parte") = "" Then id_parte = "0" Else id_parte = GetParamValue("id_parte")
		If GetParamValue("id_taxa") = "" Then id_taxa = "0" Else id_taxa = GetParamValue("id_taxa")
		If GetParamValue("valoare") = "" Then valoare = "0" Else valoare = GetParamValue("valoare")
		If GetParamValue("id_sedinta_dosar_taxa") = "" Then id_sedinta_dosar_taxa = "0" Else id_sedinta_dosar_taxa = GetParamValue("id_sedinta_dosar_taxa")
		If GetParamValue("id_parinte") = "" Then id_parinte = "0" Else id_parinte = GetParamValue("id_parinte")
		If GetParamValue("data_ziua") = "" Then data_ziua = "0" Else data_ziua = GetParamValue("data_ziua")
		If GetParamValue("data_luna") = "" Then data_luna = "0" Else data_luna = GetParamValue("data_luna")
		If GetParamValue("data_anul") = "" Then data_anul = "0" Else data_anul = GetParamValue("data_anul")
		If GetParamValue("id_sedinta") = "" Then id_sedinta = "0" Else id_sedinta = GetParamValue("id_sedinta")
        nume = GetParamValue("nume")

		' The stored row is loaded only when no action was posted, so values the user just
		' submitted are not overwritten before they are saved.
		If actiune = "" And HasValue(id_sedinta_dosar_taxa, True) Then
			' Val keeps the leading digits and CLng makes them a Long, so the query text carries a
			' number (for example, "12abc" gives 12).
			str_sql = "SELECT id_sedinta_dosar_taxa, id_dosar, data, id_tiptaxa, platitor, id_parte, valoare, id_sedinta FROM v_Sedinta_Dosar_Taxa WHERE id_sedinta_dosar_taxa = " & CLng(Val(id_sedinta_dosar_taxa))
			sql.OpenX(str_sql)
			If Not sql.EOF Then
				' The stored date is split back into the three boxes the form shows.
				data_ziua = Day(sql.Da("data"))
				data_luna = Month(sql.Da("data"))
				data_anul = Year(sql.Da("data"))

				nume = sql.Da("platitor")
				If IsNullValue(sql.Da("id_parte")) Then
					id_parte = "0"
				Else
					id_parte = CStr(sql.Da("id_parte"))
				End If

				' id_dosar is taken from the loaded row, replacing the one from the request.
				id_dosar = CStr(sql.Da("id_dosar"))
				id_taxa = CStr(sql.Da("id_tiptaxa"))
				valoare = sql.Da("valoare")
				id_sedinta = sql.Da("id_sedinta")
			End If
		End If
	End Sub

	Protected Sub IfActionCreate()
		If actiune = "adauga" Then
			' id_dosar is "0" only when the request carried none.
			If id_dosar = "0" Then
				Response.Write("<div class=mesajEroare>Dosar inexistent!</div>")
			Else
                Dim sp As New CStoredProc(Me)

                sp.ProcName = "Sedinta_Dosar_Taxa_Adauga"

                ' The procedure's return value is read after Run; any value HasValue accepts is
                ' treated as a failure.
                sp.AddParam("RetVal", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamReturnValue)
                sp.AddParam("id_dosar", ADODB.DataTypeEnum.adBigInt, ADODB.ParameterDirectionEnum.adParamInput)
                sp.AddParam("id_tip_taxa", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamInput)
                sp.AddParamEx("data", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 10)
                sp.AddParamEx("valoare", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 15)
                sp.AddParamEx("platitor", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 200)
                sp.AddParam("id_parte", ADODB.DataTypeEnum.adBigInt, ADODB.ParameterDirectionEnum.adParamInput)
                sp.AddParam("id_parinte", ADODB.DataTypeEnum.adBigInt, ADODB.ParameterDirectionEnum.adParamInput)
                sp.AddParam("id_sedinta", ADODB.DataTypeEnum.adBigInt, ADODB.ParameterDirectionEnum.adParamInput)

                sp.Param("id_dosar") = id_dosar
                sp.Param("id_tip_taxa") = id_taxa
                ' Joined day-first with slashes; a blank form gives "0/0/0". The parameter is
                ' declared as ten characters.
                sp.Param("data") = data_ziua & "/" & data_luna & "/" & data_anul

                ' A decimal comma becomes a dot before the value is passed as text, so "12,50" is
                ' sent as "12.50".
                sp.Param("valoare") = Replace(valoare, ",", ".")

                If IsNullValue(nume) Then
                    sp.Param("platitor") = DBNull.Value
                Else
                    sp.Param("platitor") = nume
                End If

                ' A party of "0" is sent as database null rather than as id 0.
                If IsNullValue(id_parte, True) Then
                    sp.Param("id_parte") = DBNull.Value
                Else
                    sp.Param("id_parte") = id_parte
                End If

                sp.Param("id_parinte") = id_parinte

                sp.Param("id_sedinta") = id_sedinta

                ' Failure is a positive Run result, a pending Err, or a return value; each case
                ' shows Err.Description in the message.
                If sp.Run > 0 Then
                    Response.Write("<div class=mesajEroare>Eroare la adăugare!<br>" & Err.Description & "</div>")
                ElseIf Err.Number <> 0 OrElse HasValue(sp.Param("RetVal"), True) Then
                    Response.Write("<div class=mesajEroare>Eroare la adăugare!<br>" & Err.Description & "</div>")
                Else
                    Response.Write("<div class=mesajInformare>Adăugarea a fost efectuată cu succes.</div>")
                    ' On success, the fields and the action reset so the form is written empty.
                    ' id_sedinta_dosar_taxa is left unchanged.
                    id_taxa = "0"
                    data_ziua = "0"
                    data_luna = "0"
                    data_anul = "0"
                    id_parte = "0"
                    nume = ""
                    valoare = "0"
					de_platit = ""
					actiune = ""
					id_sedinta = "0"
                End If
            End If

            ' Clearing Err keeps a failure here from showing up in the checks of the later
            ' handlers in the same request.
            Err.Clear()
        End If
    End Sub

    Protected Sub IfActionModify()
        If actiune = "modifica" Then
            ' Modifying needs both a case and a selected fee or payment row; either missing gives
            ' a message and no call.
            If IsNullValue(id_dosar, True) Then
                Response.Write("<div class=mesajEroare>Dosar inexistent!</div>")
            ElseIf IsNullValue(id_sedinta_dosar_taxa, True) Then
                Response.Write("<div class=mesajEroare>Taxă neselectată!</div>")
            Else
                Dim sp As New CStoredProc(Me)

                sp.ProcName = "Sedinta_Dosar_Taxa_Modifica"

                sp.AddParam("RetVal", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamReturnValue)
                sp.AddParam("id_dosar", ADODB.DataTypeEnum.adBigInt, ADODB.ParameterDirectionEnum.adParamInput)
                sp.AddParam("ID", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamInput)
                sp.AddParam("id_tip_taxa", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamInput)
                sp.AddParamEx("data", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 10)
                sp.AddParamEx("valoare", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 15)
                sp.AddParamEx("platitor", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 200)
                sp.AddParam("id_parte", ADODB.DataTypeEnum.adBigInt, ADODB.ParameterDirectionEnum.adParamInput)
                sp.AddParam("id_parinte", ADODB.DataTypeEnum.adBigInt, ADODB.ParameterDirectionEnum.adParamInput)
                sp.AddParam("id_sedinta", ADODB.DataTypeEnum.adBigInt, ADODB.ParameterDirectionEnum.adParamInput)

                sp.Param("id_dosar") = id_dosar
                ' The selected row's id is what the procedure updates. Every other field is resent
                ' in full, as in create.
                sp.Param("ID") = id_sedinta_dosar_taxa
                sp.Param("id_tip_taxa") = id_taxa
                sp.Param("data") = data_ziua & "/" & data_luna & "/" & data_anul

                sp.Param("valoare") = Replace(valoare, ",", ".")

                ' Unlike create, an empty payer name here is tested directly against "" before
                ' being sent as null.
                If nume = "" Then
                    sp.Param("platitor") = DBNull.Value
                Else
                    sp.Param("platitor") = nume
                End If

                If IsNullValue(id_parte, True) Then
                    sp.Param("id_parte") = DBNull.Value
                Else
                    sp.Param("id_parte") = id_parte
                End If

                sp.Param("id_parinte") = id_parinte

                sp.Param("id_sedinta") = id_sedinta

                If sp.Run > 0 Then
                    Response.Write("<div class=mesajEroare>Eroare la modificare!<br>" & Err.Description & "</div>")
                ElseIf HasValue(sp.Param("RetVal"), True) Then
                    Response.Write("<div class=mesajEroare> Eroare la modificare!<br>" & Err.Description & "</div>")
                Else
                    Response.Write("<div class=mesajInformare>Modificarea a fost efectuată cu succes.</div>")
                    ' This also clears the selected row, so after a change the Plăţi link and the
                    ' loaded row are gone.
                    id_sedinta_dosar_taxa = "0"
                    id_taxa = "0"
                    data_ziua = "0"
                    data_luna = "0"
                    data_anul = "0"
                    id_parte = "0"
                    nume = ""
                    valoare = "0"
					de_platit = ""
					actiune = ""
					id_sedinta = "0"
                End If
            End If

            Err.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Deleting passes only the row id; the other fields matter only for resetting the form
    ''' afterwards.
    ''' </summary>
    Protected Sub IfActionDelete()
        If actiune = "sterge" Then
            If HasValue(id_dosar, True) Then
                If IsNullValue(id_sedinta_dosar_taxa, True) Then
                    Response.Write("<div class=mesajEroare>Taxă neselectată!</div>")
                Else
                    Dim sp As New CStoredProc(Me)

                    sp.ProcName = "Sedinta_Dosar_Taxa_Sterge"

                    sp.AddParam("RetVal", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamReturnValue)
                    sp.AddParam("id", ADODB.DataTypeEnum.adBigInt, ADODB.ParameterDirectionEnum.adParamInput)

                    sp.Param("id") = id_sedinta_dosar_taxa

                    ' From here on, errors raised in this method do not end the request, and Err
                    ' keeps their description for the message.
                    On Error Resume Next
                    If sp.Run > 0 Then
                        Response.Write("<div class=mesajEroare>Eroare la ştergere!<br>" & Err.Description & "</div>")
                    ElseIf HasValue(sp.Param("RetVal"), True) Then
                        Response.Write("<div class=mesajEroare>Eroare la ştergere!<br>" & Err.Description & "</div>")
                    Else
                        Response.Write("<div class=mesajInformare>Ştergerea a fost efectuată cu succes.</div>")
                        id_sedinta_dosar_taxa = "0"
                        id_taxa = "0"
                        data_ziua = "0"
                        data_luna = "0"
                        data_anul = "0"
                        id_parte = "0"
                        nume = ""
                        valoare = "0"
                        de_platit = ""
                        id_sedinta = "0"
                    End If
                End If
            Else
                Response.Write("<div class=mesajEroare>Dosar nedefinit</div>")
            End If

            Err.Clear()
        End If
    End Sub

    Protected Sub IfParentExists()
        ' Runs only in payment mode; the parent id is the fee row whose payments are shown.
        If id_parinte <> "0" Then
			sql.OpenX("select id_sedinta_dosar_taxa, rest_de_plata, id_parte, id_sedinta, tip_taxa, id_tiptaxa, platitor, termen_de_plata, de_plata, platit, id_dosar from v_Sedinta_Dosar_Taxa_Sumar where id_sedinta_dosar_taxa = " & CLng(Val(id_parinte)))
			If Not sql.EOF Then

                ' Writes a heading with the fee type, payer, amount due, amount paid and remainder
                ' from the summary view. Only the payer is passed through Inloc.
                Response.Write("<div class=""titluPagina"" align=""center"">Plăţi la <i>" & sql.Da("tip_taxa") & "</i> ")
                Response.Write("pentru <i><b>" & Inloc(sql.Da("platitor")) & "</b></i> în valoare de <i><b>" & sql.Da("de_plata") & "</b></i> lei")
                Response.Write(", din care plătiţi <i>" & sql.Da("platit") & "</i> lei ")
                Response.Write("<br>(rest de plată <i>" & sql.Da("rest_de_plata") & "</i> lei)</div>")

                ' These become the hidden fee type, party and session of any payment added from
                ' this page.
                idTipTaxa = sql.Da("id_tiptaxa")
                idParte = sql.Da("id_parte")
                id_sedinta = sql.Da("id_sedinta")
            Else
                Response.Write("Taxă inexistentă.")
                ' When the parent fee is not found, zeros fill the hidden fields and a notice is
                ' written in place of the heading.
                idTipTaxa = 0
                idParte = 0
                id_sedinta = "0"
            End If
        End If
    End Sub

End Class
