Option Strict Off
Imports System.Data.SqlClient
Imports System
Imports System.Web.UI.WebControls

Partial Public Class PageBase
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Prepares the list of enforcement titles: it sets the default order, declares two columns and
    ''' builds matching count and data queries over v_Executare_Civila_Titlu.
    ''' </summary>
    Sub lst_dosar_executare_civila_InitList()
        ' order_by is replaced only when DoDefaultSort returns True; otherwise the order already
        ' in order_by is kept.
        If DoDefaultSort() Then
            order_by = "id_executare_civila_titlu desc"
        End If
        ' Sortable columns pass 1 with ascending and descending ORDER BY expressions, and
        ' unsortable ones pass 0 with empty strings.
        tbl.AddCol(1, "Denumire titlu", "denumire asc", "denumire desc")
        tbl.AddCol(0, "Obligaţia de executat", "", "")
        Dim temp1
        ' Because both queries already contain "where 1=1", an extra filter can always be joined
        ' with " AND ". An empty where leaves the condition true, so every row is listed.
        If where <> "" Then
            temp1 = " AND " & where
        Else
            temp1 = ""
        End If
        QueryCount = "SELECT COUNT(*) FROM v_Executare_Civila_Titlu NOLOCK where 1=1 " & temp1
        Query = "SELECT id_dosar, id_executare_civila, id_executare_civila_titlu, denumire, obligatia_de_executat FROM " & _
        "v_Executare_Civila_Titlu NOLOCK where 1=1 " & temp1
    End Sub

    ''' <summary>
    ''' Writes the two cells of one row in the same order as the columns declared above. The first
    ''' cell links through window.parent.afisare_pagina to the detail page and carries the three ids
    ''' from the current record.
    ''' </summary>
    Sub lst_dosar_executare_civila_WriteLine(ByVal sql, ByVal rec_no)
        Response.Write("<TD align=center>")
        Response.Write("<a href=""javascript:window.parent.afisare_pagina('dosar_executare_civila.aspx?id_dosar=" & sql.Da("id_dosar") & _
        "&id_executare_civila=" & sql.Da("id_executare_civila") & "&id_executare_civila_titlu=" & sql.Da("id_executare_civila_titlu") & "');"">")
        Response.Write(Inloc(sql.Da("denumire")))
        Response.Write("</a>")
        Response.Write("</TD><TD align=center>")
        Response.Write(sql.Da("obligatia_de_executat"))
        Response.Write("</TD>")
    End Sub

    Sub lst_cai_de_atac()
        ' Passes the names of its InitList and WriteLine routines to lstmain as string literals,
        ' so renaming either Sub means changing this string too.
        lstmain("lst_cai_de_atac_InitList", "lst_cai_de_atac_WriteLine")
    End Sub

    Sub lst_cai_de_atac_InitList()
        If DoDefaultSort() Then
            order_by = "id_cale_atac desc"
        End If
        tbl.AddCol(1, "Tip acţiune", "tipcaleatac asc", "tipcaleatac desc")
        tbl.AddCol(1, "Cine declară", "nume_declarator asc", "nume_declarator desc")
        tbl.AddCol(1, "La data", "data_declarare asc", "data_declarare desc")
        tbl.AddCol(1, "Împotriva soluţiei", "impotriva_decizie_id_tipdecizie ASC", "impotriva_decizie_id_tipdecizie DESC")
        tbl.AddCol(1, "Stabilită de", "impotriva_decizie_id_institutie ASC", "impotriva_decizie_id_institutie DESC")
        tbl.AddCol(0, "Număr exemplare", "", "")
        ' Both queries share the same where text, so the total count and the rows shown describe
        ' the same set of records.
        QueryCount = "SELECT count(id_cale_atac) from v_Cale_Atac_Informatii_Complete2 NOLOCK where " & where
        Query = "SELECT tipcaleatac, sursa_declaratoare,numar_inchidere, nume_declarator, data_declarare, " & _
            "impotriva_institutie, id_cale_atac, id_dosar, numar_exemplare FROM v_Cale_Atac_Informatii_Complete2 NOLOCK " & _
            "where " & where
    End Sub

    ''' <summary>
    ''' Emits six cells that line up with the six columns declared in lst_cai_de_atac_InitList; any
    ''' column added there needs a cell here.
    ''' </summary>
    Sub lst_cai_de_atac_WriteLine(ByVal sql, ByVal rec_no)
        Response.Write("<TD>")
        Response.Write("<a href=""javascript:window.parent.afisare_pagina('dosar_cale_de_atac.aspx?id_cale_de_atac=" & sql.Da("id_cale_atac") & _
        "&id_dosar=" & sql.Da("id_dosar") & "');"">")
        Response.Write(sql.Da("tipcaleatac"))
        Response.Write("</a>")
        Response.Write("</TD><TD>")
        ' The source and the declarator name are each optional. The " - " separator appears only
        ' when both are non-empty, so a row with only a name shows just that name.
        If Len(sql.Da("sursa_declaratoare")) > 0 Then
            Response.Write(Me.Inloc(sql.Da("sursa_declaratoare")))
        End If
        If (Len(sql.Da("sursa_declaratoare")) > 0 And Len(sql.Da("nume_declarator")) > 0) Then
            Response.Write(" - ")
        End If
        If Len(sql.Da("nume_declarator")) > 0 Then
            Response.Write(Me.Inloc(sql.Da("nume_declarator")))
        End If
        Response.Write("</TD><TD>")
        Response.Write(Date2String(sql.Da("data_declarare")))
        Response.Write("</TD><td>")
        ' The cell under "Împotriva soluţiei" shows numar_inchidere, so the Query must keep
        ' selecting that column.
        Response.Write(Me.Inloc(sql.Da("numar_inchidere")))
        Response.Write("</TD><td>")
        Response.Write(Me.Inloc(sql.Da("impotriva_institutie")))
        Response.Write("</TD><TD>")
        Response.Write(sql.Da("numar_exemplare"))
        Response.Write("</TD>")
    End Sub

    Sub lst_dosar_miscare()
        lstmain("lst_dosar_miscare_InitList", "lst_dosar_miscare_WriteLine")
    End Sub

    Sub lst_dosar_miscare_InitList()
        If DoDefaultSort() Then
            ' Ties on data_iesire are broken by id_dosar_circuit_extern, so moves dated the same
            ' day keep a fixed order between page loads.
            order_by = " data_iesire desc, id_dosar_circuit_extern desc "
        End If

        ' Every sort expression here ends with id_dosar_circuit_extern for the same reason: two
        ' moves from the same source court stay in one order whatever the page.
        tbl.AddCol(1, "Instanţa sursă", "institutie_sursa asc, id_dosar_circuit_extern asc", "institutie_sursa desc, id_dosar_circuit_extern desc")
        tbl.AddCol(1, "Data ieşirii", " data_iesire asc, id_dosar_circuit_extern asc ", " data_iesire desc, id_dosar_circuit_extern desc ")
        tbl.AddCol(0, "Instanţa destinaţie", "", "")
        tbl.AddCol(1, "Data intrării", " data_intrare asc, id_dosar_circuit_extern asc ", " data_intrare desc, id_dosar_circuit_extern desc ")
        tbl.AddCol(0, "Descriere", "", "")

        Dim temp
        If where <> "" Then
            temp = where
        Else
            temp = ""
        End If

        QueryCount = "select count(*) from v_Dosar_Circuit_Extern_Informatii_Complete with (nolock) where " & temp
        Query = "select id_dosar_circuit_extern, id_dosar, institutie_sursa, institutie_destinatie, data_intrare, data_iesire, id_cale_atac, motiv  " & _
                " from v_Dosar_Circuit_Extern_Informatii_Complete with (nolock) where " & temp

    End Sub

    Sub lst_dosar_miscare_WriteLine(ByVal sql, ByVal rec_no)

        Response.Write("<TD>")
        ' The link passes both the case id and the movement id so the detail page can open that
        ' exact movement.
        Response.Write("<a href=""javascript:window.parent.afisare_pagina('dosar_miscare.aspx?id_dosar=" & sql.Da("id_dosar") & "&id_dosar_circuit_extern=" & sql.Da("id_dosar_circuit_extern") & "');"">")
        Response.Write(Me.Inloc(sql.Da("institutie_sursa")))
        Response.Write("</a>")
        Response.Write("</TD><TD>")
        Response.Write(Date2String(sql.Da("data_iesire")))
        Response.Write("</TD><TD>")
        Response.Write(Me.Inloc(sql.Da("institutie_destinatie")))
        Response.Write("</TD><TD>")
        Response.Write(Date2String(sql.Da("data_intrare")))
        Response.Write("</TD><TD>")
        Response.Write(Me.Inloc(sql.Da("motiv")))
        Response.Write("</TD>")
    End Sub
    Sub lst_dosar_consultari()
        lstmain("lst_dosar_consultari_InitList", "lst_dosar_consultari_WriteLine")
    End Sub

    Sub lst_dosar_consultari_InitList()
        If DoDefaultSort() Then
            ' An empty default order means no ORDER BY is chosen, and all four columns pass 0, so
            ' nothing on this list is sortable.
            order_by = ""
        End If
        tbl.AddCol(0, "Data consultării", "", "")
        tbl.AddCol(0, "Consultat de", "", "")
        tbl.AddCol(0, "Locul", "", "")
        tbl.AddCol(0, "Data returnării", "", "")

        QueryCount = "select count(*) from v_Consultare_Dosar with (nolock) where " & where
        Query = "select id_consultare_dosar,id_dosar, data, data_returnare, nume, nonlocal from v_Consultare_Dosar  WITH (NOLOCK) " & _
                "where " & where
    End Sub

    ''' <summary>
    ''' Renders one consultation as four cells. The last two depend on nonlocal, which separates
    ''' archive consultations from case files that were lent out.
    ''' </summary>
    Sub lst_dosar_consultari_WriteLine(ByVal sql, ByVal rec_no)

        Response.Write("<TD> ")
        Response.Write(sql.Da("data"))
        Response.Write("</TD>")

        Response.Write("<TD> ")
        Response.Write("<a href=""javascript:window.parent.afisare_pagina('dosar_consultari.aspx?id_dosar=" & sql.Da("id_dosar") & "&id=" & sql.Da("id_consultare_dosar") & "');""><b>" & Me.Inloc(sql.Da("nume")) & "</b></a>")
        Response.Write("</TD>")

        Response.Write("<TD width=""10%""> ")
        ' A False nonlocal is labelled "Arhivă" and a True one "Împrumutat".
        If Not sql.Da("nonlocal") Then
            Response.Write("<b>Arhivă</b>")
        Else
            Response.Write("<b>Împrumutat</b>")

        End If
        Response.Write("</TD>")

        Response.Write("<TD>")
        ' Only lent files have a return date. A local consultation still gets an empty cell so the
        ' row keeps four columns.
        If sql.Da("nonlocal") Then

            ' A null data_returnare means the file is still out. Instead of a date, the cell shows
            ' a notice and a link that opens the same consultation with actiune=modifica and
            ' identificator_form=2.
            If Not IsNull(sql.Da("data_returnare")) Then
                Response.Write(sql.Da("data_returnare"))
            Else
                Response.Write("<b>Dosarul nu a fost returnat &nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;" & _
                           "<b><a href=""javascript:window.parent.afisare_pagina('dosar_consultari.aspx?actiune=modifica&id_dosar=" & sql.Da("id_dosar") & _
                           "&id=" & sql.Da("id_consultare_dosar") & "&identificator_form=2');"">" & "&lt;&lt;&lt;&lt;returnare dosar" & "</a>")
            End If
        Else
            Response.Write("  ")
        End If
        Response.Write("</TD>")

    End Sub

    Sub lst_arhivare_dosar_cautare()
        lstmain("lst_arhivare_dosar_cautare_InitList", "lst_arhivare_dosar_cautare_WriteLine")
    End Sub

    Sub lst_arhivare_dosar_cautare_InitList()
        If DoDefaultSort() Then
            order_by = "id_dosar DESC"
        End If
        ' Sorting by year(data) and then numar orders cases by year first. For example, case 5
        ' from 2019 comes before case 3 from 2020 when ascending.
        tbl.AddCol(1, "Număr unic <br />(număr în format vechi)", "year(data) asc, numar asc", "year(data) desc, numar desc")
        tbl.AddCol(1, "Dată dosar", "data asc", "data desc")
        tbl.AddCol(1, "Stadiu procesual", "tipstadiuprocesual asc", "tipstadiuprocesual desc")
        tbl.AddCol(1, "Obiectul dosarului", "tipstadiuprocesualobiectdosar asc, tipobiectdosar asc, obiect asc", _
                        "tipstadiuprocesualobiectdosar desc, tipobiectdosar desc, obiect desc")

        Dim temp
        ' The extra filter is joined with only a space after the department condition, so any
        ' where text given here must begin with its own connector such as AND.
        If where <> "" Then
            temp = " " & where
        Else
            temp = ""
        End If

        ' Both queries are limited to the department stored in Session("id_departament"), so a
        ' user only finds cases of their own department. Count and data queries use the same
        ' condition, which keeps paging totals consistent.
        QueryCount = "select count(*) from v_Arhiva_Dosar_Cautare where id_departament=" & Session("id_departament") & temp
        Query = "select numar_chr, tipstadiuprocesual, id_dosar, numar_national, data, tipstadiuprocesualobiectdosar, tipobiectdosar, obiect " & _
        " from v_Arhiva_Dosar_Cautare where id_departament=" & Session("id_departament") & temp
    End Sub

End Class
