Imports System.Web
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Security.Cryptography
Imports Microsoft.VisualBasic
Imports System.Math
Imports System.Web.HttpServerUtility
Imports ECRIS.Court.Entities.External

Partial Public Class PageBase
    Inherits System.Web.UI.Page


#Region " Functionalities"

#Region " Web Extensions"

    ''' <summary>
    ''' Writes the cells of one archived-case row from the current record of sql; rec_no is not used
    ''' here. The first cell links to the case detail page, opened in the parent window and keyed by
    ''' id_dosar.
    ''' </summary>
    Public Sub lst_arhivare_dosar_cautare_WriteLine(ByVal sql, ByVal rec_no)
        Response.Write("<TD title=""Detalii despre dosar ..."" align=""center"" width=5% >")
        Response.Write("<a href=""javascript:window.parent.afisare_pagina('arhivare_dosar_fisa.aspx?id_dosar=" & sql.Da("id_dosar") & "');"">")

        Response.Write("<b>" & Inloc(sql.Da("numar_national")) & "</b>")
        ' The old-format number is shown on a second line, in parentheses, only when the field is
        ' not null.
        If Not IsNull(sql.Da("numar_chr")) Then
            Response.Write("<br />" & Inloc("(" & Inloc(sql.Da("numar_chr")) & ")"))
        End If
        Response.Write("</a>")

        Response.Write("</TD><TD align=""center"" width=5% >")
        Response.Write(Date2String(sql.Da("data")))
        Response.Write("</TD><TD width=5% >")
        Response.Write(sql.Da("tipstadiuprocesual"))


        Response.Write("</TD><TD width=10% >")
        ' When a typed object exists, the cell shows the procedural stage and the object type
        ' joined by " - ". Otherwise it falls back to the free-text obiect, HTML-encoded, with
        ' Convert.ToString turning a null into an empty string.
        If HasValue(sql.Da("tipobiectdosar")) Then
            Response.Write(sql.Da("tipstadiuprocesualobiectdosar") & " - " & sql.Da("tipobiectdosar"))
        Else
            Response.Write(Server.HtmlEncode(Convert.ToString(sql.Da("obiect"))))
        End If
        Response.Write("</TD>")
    End Sub

    Public Sub lst_dosar_version_cautare()
        ' lstmain receives the init and row-writer methods as name strings, so these strings must
        ' keep matching the method names below.
        lstmain("lst_dosar_version_cautare_InitList", "lst_dosar_version_cautare_WriteLine")
    End Sub

    Public Sub lst_dosar_version_cautare_InitList()

        ' The default order is applied only when DoDefaultSort returns True.
        If DoDefaultSort() Then
            order_by = "id_dosar DESC"
        End If

        ' Each AddCol gives a header and the ascending and descending ORDER BY fragments. The
        ' first column sorts by the year of data and then by numar_chr, so on ascending order a
        ' case from an earlier year comes before any case from a later year.
        tbl.AddCol(1, "Număr unic <br />(număr în format vechi)", "year(data) asc, numar_chr asc", "year(data) desc, numar_chr desc")
        tbl.AddCol(1, "Dată", "DateOfMovement asc", "DateOfMovement desc")
        tbl.AddCol(1, "Tip", "TypeOfMovement asc", "TypeOfMovement desc")
        tbl.AddCol(1, "Actiune", "Actiune asc", "Actiune desc")
        tbl.AddCol(1, "Obiectul dosarului", "tipstadiuprocesualobiectdosar asc, tipobiectdosar asc, obiect asc", "tipstadiuprocesualobiectdosar desc, tipobiectdosar desc, obiect desc")

        Dim filtru
        ' Here where is appended after a single space and not after " AND ", so the caller's text
        ' must carry its own connective. In lst_complet the AND is added by the code.
        If where <> "" Then
            filtru = " " & where
        Else
            filtru = ""
        End If

        Query = ""
        Query += "SELECT numar_chr, id_tipstadiuprocesual, tipstadiuprocesual, id_dosar, v_Dosar_Version_Cautare.id_version_action, numar_national, DepartamentNume, "
        Query += "data, tipstadiuprocesualobiectdosar, tipobiectdosar, obiect, DateOfMovement, TypeOfMovement, Actiune FROM "

        Dim v_Dosar_Version_Cautare = ""

        v_Dosar_Version_Cautare += " v_Dosar_Version_Cautare "

        ' A row is kept when the session department is the source or owner of the case, or when
        ' the current institution is the destination. Because filtru follows the closing
        ' parenthesis, it applies to the whole OR group.
        v_Dosar_Version_Cautare += "where ((id_departament_sursa=" & Session("id_departament") & " OR id_departament=" & Session("id_departament") & ") OR id_institutie_destinatie = " & Session("id_institutie_curenta") & ")" & filtru


        Query += v_Dosar_Version_Cautare
        ' The count query reuses the same view and WHERE text, so the total covers exactly the
        ' rows listed.
        QueryCount = "SELECT count(*) FROM " & v_Dosar_Version_Cautare
    End Sub

    Public Sub lst_dosar_version_cautare_WriteLine(ByVal sql, ByVal rec_no)
        Response.Write("<TD title=""Detalii despre dosar ..."" align=""center"" width=5% >")
        ' The link passes both id_dosar and id_version_action, so the detail page is keyed to this
        ' particular version of the case.
        Response.Write("<a href=""javascript:window.parent.afisare_pagina('dosar_version_fisa.aspx?id_dosar=" & sql.Da("id_dosar") & "&id_version_action=" & sql.Da("id_version_action") & "');"">")

        Response.Write("<b>" & Inloc(sql.Da("numar_national")) & "</b>")
        If Not IsNull(sql.Da("numar_chr")) Then
            Response.Write("<br />" & Inloc("(" & Inloc(sql.Da("numar_chr")) & ")"))
        End If
        Response.Write("</a>")

        Response.Write("</TD><TD align=""center"" width=5% >")
        ' This list dates rows by DateOfMovement, while the archive list uses data.
        Response.Write(Date2String(sql.Da("DateOfMovement")))
        Response.Write("</TD><TD width=5% >")
        Response.Write(sql.Da("TypeOfMovement"))
        Response.Write("</TD><TD width=5% >")
        Response.Write(sql.Da("Actiune"))

        Response.Write("</TD><TD width=10% >")
        If HasValue(sql.Da("tipobiectdosar")) Then
            Response.Write(sql.Da("tipstadiuprocesualobiectdosar") & " - " & sql.Da("tipobiectdosar"))
        Else
            Response.Write(Server.HtmlEncode(Convert.ToString(sql.Da("obiect"))))
        End If
        Response.Write("</TD>")
    End Sub

    Public Sub lst_complet()
        lstmain("lst_complet_InitList", "lst_complet_WriteLine")
    End Sub

    Public Sub lst_complet_InitList()

        If DoDefaultSort() Then
            order_by = "data desc"
        End If

        tbl.AddCol(1, "Data", "data asc", "data desc")
        tbl.AddCol(1, "Nume complet", "complet asc", "complet desc")
        ' These two columns get empty sort fragments. Their content is built per row in
        ' lst_complet_WriteLine from a separate query, not from a selected column.
        tbl.AddCol(1, "Preşedinte", "", "")
        tbl.AddCol(1, "Complet de Judecată", "", "")

        Dim filtru
        If where <> "" Then
            filtru = " AND " & where
        Else
            filtru = ""
        End If

        ' The count reads v_Sedinta, while the rows come from v_Sedinta_Informatii_Complete. Both
        ' are filtered by the session department and the same filtru.
        QueryCount = "select count(id_sedinta) from v_Sedinta  WITH (NOLOCK) " & " WHERE id_departament = " & Session("id_departament") & filtru
        ' Private sessions get " [p]" appended to the panel name, so "C3" becomes "C3 [p]".
        Query = "SELECT data, (CASE WHEN private = 1 THEN complet + ' [p]' ELSE complet END) AS complet, id_sedinta, id_complet FROM v_Sedinta_Informatii_Complete WITH (NOLOCK) WHERE id_departament = " & Session("id_departament") & filtru
    End Sub


    Public Sub lst_complet_WriteLine(ByVal sql, ByVal rec_no)
        Response.Write("<td>")
        Response.Write("<a href=""javascript:window.parent.afisare_pagina('complete.aspx?id_sedinta=" & sql.Da("id_sedinta") & "&date=" & Date2String(sql.Da("data")) & "&id_complet=" & sql.da("id_complet") & "');"">" & Date2String(sql.Da("data")) & "</a>")
        Response.Write("</td>")
        Response.Write("<td>")
        Response.Write(sql.Da("complet"))
        Response.Write("</td>")
        ' A second CSQL object runs one extra query for each listed row to fetch that session's
        ' members.
        Dim tsql As New CSQL(Page)
        Dim sql_persoana = tsql
        ' The meeting date is matched through CONVERT style 103 (dd/mm/yyyy), and members come
        ' back ordered by ordine.
        Query = "SELECT nume, prenume, presedinte FROM v_Sedinta_Componenta_Informatii_Complete WHERE id_departament = " & Session("id_departament") & " AND id_sedinta = " & sql.Da("id_sedinta") & " AND data = CONVERT(DATETIME, '" & sql.Da("data") & "', 103) order by ordine"
        Dim presedinte = ""
        Dim complet_judecata = ""
        sql_persoana.Open(Query)
        While Not sql_persoana.EOF
            ' A member flagged presedinte becomes the president, and if several are flagged, the
            ' last one read wins. Every other member is appended as "nume&nbsp;prenume, ".
            If sql_persoana.Da("presedinte") = True Then
                presedinte = sql_persoana.Da("nume") & "&nbsp;" & sql_persoana.Da("prenume")
            Else
                complet_judecata &= sql_persoana.Da("nume") & "&nbsp;" & sql_persoana.Da("prenume") & ", "
            End If

            sql_persoana.MoveNext()
        End While

        ' Removes the trailing ", " after the last member, so "A&nbsp;B, C&nbsp;D, " becomes
        ' "A&nbsp;B, C&nbsp;D&nbsp;". With no members the string is empty and is left unchanged.
        If Len(complet_judecata) > 2 Then
            complet_judecata = Left(complet_judecata, Len(complet_judecata) - 2) & "&nbsp;"
        End If

        Response.Write("<td>")
        Response.Write(presedinte)
        Response.Write("</td>")

        Response.Write("<td>")
        Response.Write(complet_judecata)
        Response.Write("</td>")
    End Sub

    Public Sub lst_dosare_nou_intrate()
        lstmain("lst_dosare_nou_intrate_InitList", "lst_dosare_nou_intrate_WriteLine")
    End Sub

    Public Sub lst_dosare_nou_intrate_InitList()
        If DoDefaultSort() Then
            ' The default order lists the lowest id_dosar first.
            order_by = "id_dosar asc"
        End If

        tbl.AddCol(1, "Număr unic dosar", "numar_national asc", "numar_national desc")
        tbl.AddCol(1, "Stadiu procesual", "tipstadiuprocesual asc", "tipstadiuprocesual desc")
        tbl.AddCol(1, "Termen de distribuire", "tiptermen asc", "tiptermen desc")
        tbl.AddCol(1, "Complexitate", "complexitate asc", "complexitate desc")
        tbl.AddCol(1, "Obiectul dosarului", "obiect asc", "obiect desc")
        tbl.AddCol(1, " Dosar...", "cu_minori_arestati asc", "cu_minori_arestati desc")

        ' Unlike the other lists, this one applies no where filter; both queries are limited only
        ' by the session department.
        QueryCount = "select count(*) from v_Dosar_Lista_Repartizare WHERE id_departament=" & Session("id_departament")

        Query = "select id_dosar, numar_national , tipstadiuprocesual, complexitate, tiptermen, obiect, obiectdosar, minori_arestati FROM v_Dosar_Lista_Repartizare WHERE id_departament=" & Session("id_departament")
    End Sub

#End Region

#End Region
End Class
