Imports System.Data.SqlClient
Imports Microsoft.Office.Interop


Partial Public Class PageBase
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Sets up the headers and the count and data queries for one party's legal classifications.
    ''' `where` must hold three '#'-separated parts: case id, party id and work id. Only the party
    ''' id filters the SQL. The other two are kept in id_dosar_ and id_lucrare_ for the links each
    ''' row writes.
    ''' </summary>
    Public Sub lst_dosar_parte_infractiuni_InitList()

        ' Sorting by stabilita_de first keeps rows of the same origin together, which the grouping
        ' in WriteLine relies on, and any user sort is appended after it. For example, an order_by
        ' of "fapta_nume asc" becomes "stabilita_de, data asc, fapta_nume asc".
        If Len(order_by) > 0 Then
            order_by = "stabilita_de, data asc, " & order_by
        Else
            order_by = "stabilita_de,data asc "
        End If

        ' These columns pass 0 and empty sort expressions, unlike the participant list, which
        ' passes 1 and asc/desc pairs.
        tbl.AddCol(0, "Data", "", "")
        tbl.AddCol(0, "Stabilită de", "", "")
        tbl.AddCol(0, "Fapta", "", "")

        Dim arr, id_parte, where_parte
        ' Fewer than three '#'-separated parts makes arr(1) or arr(2) throw an index-out-of-range
        ' exception.
        arr = Split(where, "#")
        id_dosar_ = arr(0)
        id_parte = arr(1)
        id_lucrare_ = arr(2)


        ' CLng turns the party id into a number before it is joined into the SQL, and a
        ' non-numeric value throws here.
        where_parte = " where id_parte = " & CLng(id_parte)

        QueryCount = "select count(*) from view_Incadrari with (nolock) " & where_parte
        Query = "select data, stabilita_nume, fapta_nume, id_parte, id, cea_mai_importanta, stabilita_de, descriere from view_Incadrari with (nolock) " & where_parte

        ' Clears the origin remembered between rows, so the first WriteLine call starts a new
        ' group.
        Session("stabilita_de_tmp") = ""

    End Sub

    ''' <summary>
    ''' Writes one classification row. A heading row comes first whenever stabilita_de differs from
    ''' the previous row's value held in session. A second row follows with the circumstances and
    ''' the description.
    ''' </summary>
    Public Sub lst_dosar_parte_infractiuni_WriteLine(ByVal sql, ByVal rec_no)
        Dim id, id_parte, rs
        Dim stabilita_de = sql.Da("stabilita_de")

        ' Only the values 1, 2 and 3 get a heading text (investigating body, prosecutor's office,
        ' court). Any other value still writes an empty full-width cell and a new row.
        If stabilita_de <> Session("stabilita_de_tmp") Then
            Response.Write("<td colspan=3>")
            If stabilita_de = 1 Then
                Response.Write("<b>" & "Încadrări stabilite de organul de cercetare:" & "</b>")
            End If
            If stabilita_de = 2 Then
                Response.Write("<b>" & "Încadrări stabilite de parchet" & "</b>")
            End If

            If stabilita_de = 3 Then
                Response.Write("<b>" & "Încadrări stabilite de instanţă" & "</b>")
            End If
            Response.Write("</td>")
            ' The heading cell closes the current row and WriteTR opens a fresh one for the data
            ' cells, so each heading takes a row of its own.
            Response.Write("</tr>")
            tbl.WriteTR(rec_no)
            Session("stabilita_de_tmp") = stabilita_de
        End If

        Response.Write("<TD>")
        ' id_parte here holds the query string for the detail page. It combines the ids parsed in
        ' InitList with this row's id and party id.
        id_parte = "actiune=ListSel&id_lucrare=" & id_lucrare_ & "&id_incadrare=" & sql.Da("id") & "&id_dosar=" & id_dosar_ & "&id_parte=" & sql.Da("id_parte")

        Response.Write("<a href=""javascript:window.parent.navigate('dosar_parte_infractiuni.aspx?" & id_parte & "');"">") 'ca un link
        ' sql.Da(0), (1) and (2) read by position, so they depend on the column order in Query:
        ' data, stabilita_nume, fapta_nume.
        Response.Write(Inloc(sql.Da(0)))
        Response.Write("</a>")
        Response.Write("</TD><TD>")
        Response.Write(Inloc(sql.Da(1)))
        Response.Write("</TD><TD>")
        ' The classification flagged cea_mai_importanta has its offence shown in bold.
        If sql.Da("cea_mai_importanta") Then
            Response.Write("<b>")
        End If
        Response.Write(Inloc(sql.Da(2)))
        If sql.Da("cea_mai_importanta") Then
            Response.Write("</b>")
        End If

        Response.Write("</TD>")

        id = sql.Da("id")
        ' A separate CSQL runs one extra query per row to fetch that classification's
        ' circumstances.
        rs = New CSQL(Page)

        Response.Write("</tr>")
        tbl.WriteTR(rec_no)
        Response.Write("<td colspan=3>&nbsp;&nbsp;&nbsp;&nbsp;")
        ' Circumstances are listed inline in their stored order, each as its basis text followed
        ' by the association name in bold.
        rs.Open("SELECT nume_temei, nume_asociere, id FROM view_FXP_Circumstanta WITH (NOLOCK) WHERE id_incadrare = " & id & " ORDER BY ordine")
        Do While Not rs.EOF
            Response.Write("" & Inloc(rs.Da(0)) & "<b>" & Inloc(rs.Da(1)) & "</b> ")
            rs.MoveNext()
        Loop

        ' The description is shown only when it is longer than one character.
        If Not IsNull(sql.Da("descriere")) And Len(sql.Da("descriere")) > 1 Then
            Response.Write("<br />" & "Descriere: " & Inloc(sql.Da("descriere")))
        End If
        Response.Write("</td>")
    End Sub

    ''' <summary>
    ''' Runs the list routine with the participant init and row-writer methods, passed by name.
    ''' </summary>
    Public Sub lst_dosar_participanti()
        Me.lstmain("lst_dosar_participanti_InitList", "lst_dosar_participanti_WriteLine")
    End Sub

    ''' <summary>
    ''' When DoDefaultSort returns true, rows are ordered by participant id and then address id,
    ''' both descending.
    ''' </summary>
    Public Sub lst_dosar_participanti_InitList()
        If DoDefaultSort() Then order_by = "id_participant desc, id_adresa desc"

        tbl.AddCol(1, "Nume", "nume asc", "nume desc")
        tbl.AddCol(1, "Tip", "tipparteindosar asc", "tipparteindosar desc")
        tbl.AddCol(1, "De la", "institutie asc", "institutie desc")
        tbl.AddCol(1, "Este adresa de domiciliu?", "este_domiciliu asc", "este_domiciliu desc")


        ' Here `where` is a bare case id, converted with CLng before it goes into both queries.
        QueryCount = "select count(*) from v_Participant_Adresa_Informatii_Complete nolock WHERE id_dosar = " & CLng(where)
        Query = "select nume, id_institutie_src, institutie, nume_institutie_src, tipparteindosar,  este_domiciliu, id_participant, id_adresa from v_Participant_Adresa_Informatii_Complete nolock where id_dosar = " & CLng(where)

    End Sub

    Public Sub lst_dosar_participanti_WriteLine(ByVal sql, ByVal rec_no)

        Response.Write("<TD nowrap>")
        ' The link passes `where` as id_dosar, together with this row's participant and address
        ' ids, to the parent frame's afisare_pagina.
        Response.Write("<a href=""javascript:window.parent.afisare_pagina('dosar_participanti.aspx?id_dosar=" & where & "&id_participant=" & sql.Da("id_participant") & "&id_adresa=" & sql.Da("id_adresa") & "');"">")
        Response.Write(Inloc(sql.Da("nume")))
        Response.Write("</a>")
        Response.Write("</TD><TD nowrap>")
        Response.Write(sql.Da("tipparteindosar"))
        Response.Write("</TD><TD>")

        ' When a source institution id is present, the institution name is shown. Otherwise the
        ' free-text source name is used.
        If Len(sql.Da("id_institutie_src")) > 0 Then
            Response.Write(Inloc(sql.Da("institutie")))
        Else
            Response.Write(Inloc(sql.Da("nume_institutie_src")))
        End If

        Response.Write("</TD><td nowrap>")
        ' A true este_domiciliu shows a green DA, and anything else shows a red NU.
        If sql.Da("este_domiciliu") Then
            Response.Write("<font color='forestgreen'>" & "DA" & "</font>")
        Else
            Response.Write("<font color='red'>" & "NU" & "</font>")
        End If
        Response.Write("</td>")
    End Sub

    Public Sub lst_dosar_taxe()
        Me.lstmain("lst_dosar_taxe_InitList", "lst_dosar_taxe_WriteLine")
    End Sub

    ''' <summary>
    ''' Taxes have fixed, unsortable columns and an empty default order. `where` is inserted as a
    ''' whole SQL condition, not as an id.
    ''' </summary>
    Public Sub lst_dosar_taxe_InitList()
        If DoDefaultSort() Then order_by = ""
        tbl.AddCol(0, "Nr. Crt.", "", "")
        tbl.AddCol(0, "Tip taxă", "", "")
        tbl.AddCol(0, "Temei legal", "", "")

        tbl.AddCol(0, "Plătitor", "", "")
        tbl.AddCol(0, "Termen plată", "", "")
        tbl.AddCol(0, "De plată (lei)", "", "")
        tbl.AddCol(0, "Plătit (lei)", "", "")
        QueryCount = "select count(*) from v_Sedinta_Dosar_Taxa_Sumar with (nolock) where " & where
        Query = "select id_sedinta_dosar_taxa, tip_taxa, temei_legal, platitor, termen_de_plata, de_plata, platit, id_dosar from v_Sedinta_Dosar_Taxa_Sumar WITH (NOLOCK) where " & where

    End Sub

    Public Sub lst_dosar_taxe_WriteLine(ByVal sql, ByVal rec_no)
        Response.Write("<TD align=center>")
        ' The link text is rec_no, so the numbering follows the list position and not the tax id.
        ' The payer cell links to the same edit page.
        Response.Write("<a href=""javascript:window.parent.afisare_pagina('dosar_taxe_edit.aspx?id_dosar=" & sql.Da("id_dosar") & "&id_sedinta_dosar_taxa=" & sql.Da("id_sedinta_dosar_taxa") & "');""><b>" & rec_no & "</b></a>")
        Response.Write("</TD>")

        Response.Write("<TD> ")
        Response.Write(sql.Da("Tip_Taxa"))
        Response.Write("</TD>")
        Response.Write("<TD> ")
        Response.Write(sql.Da("Temei_Legal"))
        Response.Write("</TD>")

        Response.Write("<TD> ")
        Response.Write("<a href=""javascript:window.parent.afisare_pagina('dosar_taxe_edit.aspx?id_dosar=" & sql.Da("id_dosar") & "&id_sedinta_dosar_taxa=" & sql.Da("id_sedinta_dosar_taxa") & "');""><b>" & Inloc(sql.Da("platitor")) & "</b></a>")
        Response.Write("</TD>")
        Response.Write("<TD> ")
        Response.Write(Date2String(sql.Da("termen_de_plata")))
        Response.Write("</TD>")

        Response.Write("<TD align=right>")
        Response.Write(Show2Zecimals(sql.Da("de_plata")))
        Response.Write("</TD> ")

        Response.Write("<TD align=center>")
        Response.Write(Show2Zecimals(sql.da("platit")))
        Response.Write("</TD>")


    End Sub

    Public Sub lst_dosar_componente()
        Me.lstmain("lst_dosar_componente_InitList", "lst_dosar_componente_WriteLine")
    End Sub

    ''' <summary>
    ''' `where` is an optional extra condition, and the "1=1" prefix lets it be appended with AND or
    ''' left out. For example, a `where` of "id_dosar = 5" yields "WHERE 1=1  AND id_dosar = 5", and
    ''' an empty one leaves just "WHERE 1=1".
    ''' </summary>
    Public Sub lst_dosar_componente_InitList()

        If DoDefaultSort() Then order_by = "id desc"
        tbl.AddCol(1, "Numar dosar component", "numar asc", "numar desc")
        tbl.AddCol(1, "Institutie", "institutie asc", "institutie desc")

        ' The section column appears only when IsCYLALIAInstallation is true. WriteLine checks the
        ' same flag, so the header count and the cell count stay equal.
        If IsCYLALIAInstallation Then tbl.AddCol(1, "Secţia la sursă", "sectia asc", "sectia desc")

        tbl.AddCol(1, "Stadiu procesual", "tipstadiuprocesual asc", "tipstadiuprocesual desc")
        tbl.AddCol(1, "Decizie", "tipdecizie asc", "tipdecizie desc")

        Dim where1 As String
        If where <> "" Then
            where1 = " AND " & where
        Else
            where1 = ""
        End If

        QueryCount = "select count(numar) from v_Dosar_Inclus_Informatii_Complete with (nolock) where 1=1 " & where1

        Query = "SELECT numar, institutie, tipstadiuprocesual, tipdecizie, id_dosar_inclus, id_dosar, sectia FROM v_Dosar_Inclus_Informatii_Complete WITH (NOLOCK) WHERE 1=1 " & where1
    End Sub

    Public Sub lst_dosar_componente_WriteLine(ByVal sql, ByVal rec_no)
        Response.Write("<td>")
        Response.Write("<a href=""javascript:window.parent.afisare_pagina('dosar_componente.aspx?id_dosar=" & sql.da("id_dosar") & "&id_comp=" & sql.da("id_dosar_inclus") & "');"">")
        Response.Write(sql.Da("numar"))
        Response.Write("</a>")
        Response.Write("</td>")

        ' These values are written without Inloc, unlike the names in the other lists.
        Response.Write(String.Format("<td>{0}</td>", sql.Da("institutie")))

        If IsCYLALIAInstallation Then
            Response.Write(String.Format("<td>{0}</td>", sql.Da("sectia")))
        End If

        Response.Write(String.Format("<td>{0}</td>", sql.Da("tipstadiuprocesual")))
        Response.Write(String.Format("<td>{0}</td>", sql.Da("tipdecizie")))

    End Sub

    ''' <summary>
    ''' Runs the list routine with the civil-enforcement init and row-writer methods, passed by
    ''' name.
    ''' </summary>
    Public Sub lst_dosar_executare_civila()
        Me.lstmain("lst_dosar_executare_civila_InitList", "lst_dosar_executare_civila_WriteLine")
    End Sub

End Class
