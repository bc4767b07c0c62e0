Imports ECRIS.Court.Entities
Imports ECRIS.Court.Entities.Common
Imports ECRIS.Court.BusinessLogic
Imports ECRIS.Court.BusinessLogic.Core
Imports ECRIS.Court.BusinessLogic.Filters
Imports ECRIS.Common
Imports ECRIS.Court.BusinessLogic.Common
Imports DataTransferUtilities.Models.DataTransfer
Imports DataTransferUtilities.Models.DataTransfer.RepresentModel
Imports DataTransferUtilities.Models.DataTransfer.OldModels
Imports DataTransferUtilities.DB.FWCore.Services.DataServices
Imports ECRIS.Court.BusinessLogic.Interfaces
Imports ECRIS.Court.BusinessLogic.LogOperations

Partial Public Class PageBase
    Inherits System.Web.UI.Page


#Region "LISTE"

#Region "LISTA ISTORIC_CIRCUIT_INTERN"

    ''' <summary>
    ''' Writes the cells of one row of the internal-circuit history. The in_out value picks an exit
    ''' link (1) or an entry link (2), and the same branch sets the arrow drawn between source and
    ''' destination. Any other in_out value leaves the first cell empty and the arrow blank.
    ''' </summary>
    Sub lst_dosar_circuit_intern_WriteLine(sql, rec_no)
        Response.Write("<TD align=center>")
        Dim sageata$ = ""
        ' For in_out = 1 the arrow becomes "&lt;&lt;", which the browser renders as <<. For 2 it
        ' becomes "&gt;&gt;", rendered as >>. Both links open dosar_circuit_intern.aspx through
        ' the parent frame's afisare_pagina, passing the circuit record id and the dossier id.
        If sql.da("in_out") = 1 Then
            Response.Write("<img src='images/iesire.jpg' align='absmiddle' style='margin:4px 2px 2px 2px;'/> - <a href=""javascript:window.parent.afisare_pagina('dosar_circuit_intern.aspx?id_dosar_circuit_intern=" & sql.da("id_dosar_circuit_intern") & "&id_dosar=" & sql.da("id_dosar") & "');"">ieşire</a>")
            sageata = "&lt;&lt;"
        ElseIf sql.da("in_out") = 2 Then
            Response.Write("<img src='images/intrare.jpg' align='absmiddle' style='margin:4px -1px 2px 2px;'/> - <a href=""javascript:window.parent.afisare_pagina('dosar_circuit_intern.aspx?id_dosar_circuit_intern=" & sql.da("id_dosar_circuit_intern") & "&id_dosar=" & sql.da("id_dosar") & "');"">intrare</a>")
            sageata = "&gt;&gt;"
        End If

        Response.Write("</TD><TD align=center>")
        ' Source and destination text pass through Inloc, while the arrow is fixed markup. When
        ' in_out is neither 1 nor 2, the two locations appear separated only by non-breaking
        ' spaces.
        Response.Write(Inloc(sql.da("locatie_sursa")) & "&nbsp;&nbsp;<b><font color=#0066ff>" & sageata & "</font></b>&nbsp;&nbsp;" & Inloc(sql.da("locatie_destinatie")))
        Response.Write("</TD><TD align=center>")
        Response.Write(Date2StringPct(sql.Da("data_operatie")))
        Response.Write("</TD>")
        ' The reason column is given half the table width, leaving the other columns to share the
        ' rest.
        Response.Write("<TD align=center width=50% >")
        Response.Write(Inloc(sql.Da("motiv")))
        Response.Write("</TD>")
        Response.Write("<TD >")
        Response.Write(Inloc(sql.Da("observatii")))
        Response.Write("</TD>")
    End Sub

#End Region

#Region " LISTA DOSAR_TERMENE "

    ''' <summary>
    ''' Hands lstmain the names of the column/query setup method and the row writer below.
    ''' </summary>
    Sub lst_dosar_termene()
        lstmain("lst_dosar_termene_InitList", "lst_dosar_termene_WriteLine")
    End Sub

    Sub lst_dosar_termene_InitList()

        ' The default "data desc" order applies only when DoDefaultSort returns True, so the
        ' latest hearing comes first. Only the date column is sortable: flag 1 with its asc/desc
        ' expressions, while the other columns use 0 and empty expressions.
        If DoDefaultSort() Then order_by = "data desc"

        tbl.AddCol(1, "Dată şedinţă", "data asc", "data desc")
        tbl.AddCol(0, "Complet judecată", "", "")
        tbl.AddCol(0, "Ora", "", "")
        tbl.AddCol(0, "Obiectul şedinţei", "", "")
        tbl.AddCol(0, "Judecat?", "", "")
        tbl.AddCol(0, "Repartizat", "", "")
        tbl.AddCol(0, "Motive de amânare /<br/>Alocare termen", "", "")
        tbl.AddCol(0, "Poziţia în lista de şedinţă", "", "")
        tbl.AddCol(0, "&nbsp;", "", "")

        ' Unlike the party lists, an empty [where] is allowed here. It yields no WHERE keyword at
        ' all, so the same filter text, or none, is appended to both the count query and the data
        ' query.
        Dim str_where$
        If [where] <> "" Then
            str_where = " where " & [where]
        Else
            str_where = ""
        End If

        QueryCount = "SELECT Count(*) FROM v_Sedinta_Dosar " & str_where

        ' Private sessions get " [p]" appended to the panel name in SQL; for example, complet "C3"
        ' with private = 1 shows as "C3 [p]". The LEFT OUTER JOIN keeps sessions with no
        ' postponement reason, and isnull then shows '-' for them.
        Query = "SELECT data, (CASE WHEN private = 1 THEN complet + ' [p]' ELSE complet END) AS complet, ora, id_dosar, id_sedinta, id_tipdecizie, "
        Query += "  obiect_sedinta, repartizat_automat, ordine, "
        Query += "  isnull(description, '-') as ReasonDescription, private "
        Query += "FROM v_Sedinta_Dosar_Simplu "
        Query += "LEFT OUTER JOIN v_N_ReasonOfPostponement on v_N_ReasonOfPostponement.id = v_Sedinta_Dosar_Simplu.reasonOfPostPonementID "
        Query += str_where

    End Sub

    Sub lst_dosar_termene_WriteLine(sql, rec_no)
        Response.Write("<TD>")
        ' The date link passes the formatted date, the dossier id and the session id to
        ' dosar_termene.aspx.
        Response.Write("<a href=""javascript:window.parent.afisare_pagina('dosar_termene.aspx?date=" & Date2String(sql.Da("data")) & "&id_dosar=" & sql.da("id_dosar") & "&id_sedinta=" & sql.Da("id_sedinta") & "&');"">")
        Response.Write(Date2String(sql.Da("data")))
        Response.Write("</a>")
        Response.Write("</TD><TD>")
        Response.Write(sql.Da("complet"))
        Response.Write("</TD><TD>")
        Response.Write(sql.Da("ora"))
        Response.Write("</TD><TD>")
        Response.Write(Inloc(sql.da("obiect_sedinta")))
        Response.Write("</TD><TD>")

        ' "NU" is shown when id_tipdecizie is Nothing or equals 220014 or 220015, and "DA"
        ' otherwise. Because Or is used rather than OrElse, all three tests are evaluated.
        If sql.da("id_tipdecizie") Is Nothing _
            Or sql.da("id_tipdecizie") = 220015 _
            Or sql.da("id_tipdecizie") = 220014 Then
            Response.Write("<b><font color=red>NU</font></b>")
        Else
            Response.Write("<b><font color=green>DA</font></b>")
        End If

        Response.Write("</TD><TD align='center'>")
        ' Only a True repartizat_automat prints "Automat"; any other value prints "Manual".
        If sql.Da("repartizat_automat") = True Then
            Response.Write("Automat")
        Else
            Response.Write("Manual")
        End If

        Response.Write("</TD><TD align='center'>")
        Response.Write(sql.Da("ReasonDescription"))

        Response.Write("</TD><TD align='center'>")
        ' A position of 0 is shown as "-", while any other value is written as is; for example, 3
        ' prints "3".
        ordine = sql.Da("ordine")
        If ordine = 0 Then
            Response.Write("-")
        Else
            Response.Write(ordine)
        End If

        Response.Write("</TD><TD align=center>")
        ' The last cell opens dosar_sedinta.aspx for the same session and dossier so the session's
        ' solution can be set.
        Response.Write("<a href=""javascript:window.parent.afisare_pagina('dosar_sedinta.aspx?id_sedinta=" & sql.Da("id_sedinta") & "&id_dosar=" & sql.da("id_dosar") & "');"" title=""Stabilirea soluţiei la şedinţa de judecată pentru dosarul curent..."">")
        Response.Write("Soluţie şedinţă ...")
        Response.Write("</a>")
        Response.Write("</TD>")
    End Sub

#End Region

#Region "LISTA DOSAR_PARTI_PENALE (SP S2)"

    ''' <summary>
    ''' Same lstmain pattern as the term list, for parties with ordine = 2.
    ''' </summary>
    Sub lst_dosar_parti_dreapta()
        lstmain("lst_dosar_parti_dreapta_InitList", "lst_dosar_parti_dreapta_WriteLine")
    End Sub

    Sub lst_dosar_parti_dreapta_InitList()

        ' Default order is id_parte ascending. The capacity and name columns can be sorted, and
        ' the third column (statistics icon) cannot.
        If DoDefaultSort() Then order_by = "id_parte ASC"

        tbl.AddCol(1, "Calitate", "tipparteindosar asc", "tipparteindosar desc")
        tbl.AddCol(1, "Nume", "nume asc", "nume desc")
        tbl.AddCol(0, "", "", "")

        ' [where] is appended directly after "AND", so the caller must supply a non-empty
        ' condition. The count query and the data query share the view and the ordine = 2 filter,
        ' so their totals match.
        QueryCount = "select count(*) from v_Parte_Adresa_Simplu WITH (NOLOCK) where ordine = 2 AND  " & [where]
        Query = "select tipparteindosar, nume, este_domiciliu, completare_tipcalitateparte, id_parte, id_dosar, id_adresa from v_Parte_Adresa_Simplu WITH (NOLOCK) where ordine = 2 AND " & [where]

    End Sub

    ''' <summary>
    ''' Writes capacity, then the completion text after " - ", but only when Utilities.HasValue
    ''' accepts it.
    ''' </summary>
    Sub lst_dosar_parti_dreapta_WriteLine(sql, rec_no)
        'lista parti penal
        Response.Write("<td>")
        Response.Write(sql.Da("tipparteindosar"))
        Dim c = sql.Da("completare_tipcalitateparte")
        If Utilities.HasValue(c) Then
            Response.Write(" - " & Inloc(c))
        End If
        Response.Write("</a>")

        Response.Write("</TD><TD>")

        ' The name link carries the dossier, party and address ids. A party listed with several
        ' addresses therefore yields a separate link per address row.
        Response.Write("<a href=""javascript:window.parent.afisare_pagina('dosar_parti.aspx?id_dosar=" & sql.Da("id_dosar") & "&id_parte=" & sql.Da("id_parte") & "&id_adresa=" & sql.Da("id_adresa") & "');"">")

        nume = sql.Da("nume")
        ' A null or zero-length name is shown in red as "NUME LIPSĂ"; otherwise the name goes
        ' through Inloc.
        If IsNull(nume) Or Len(nume) = 0 Then
            Response.Write("<span style='color:red'>NUME LIPSĂ</span>")
        Else
            Response.Write(Inloc(nume))
        End If
        Response.Write("</a>")

        ' A small green diamond marks the row whose address is the party's domicile.
        If sql.Da("este_domiciliu") Then
            Response.Write("&nbsp;<IMG src='images/romb_verde.gif' height=9px title=""Aceasta este adresa de domiciliu"">")
        End If

        Response.Write("</TD><td nowrap align=""center"">")

        ' The statistics icon opens dosar_parte_statistica.aspx with the same three ids as the
        ' name link.
        Response.Write("<a href=""javascript:window.parent.afisare_pagina('dosar_parte_statistica.aspx?id_dosar=" & sql.Da("id_dosar") & "&id_parte=" & sql.Da("id_parte") & "&id_adresa=" & sql.Da("id_adresa") & "');"" title=""Detalii statistice""><img border=0 style=""margin:'0px';"" src=""images/info_statistica.gif""></a>")
        Response.Write("</td>")
    End Sub

#End Region

#Region "LISTA DOSAR_PARTI_DS"

    ''' <summary>
    ''' Same lstmain pattern, for parties with ordine = 1.
    ''' </summary>
    Sub lst_dosar_parti_stanga()
        lstmain("lst_dosar_parti_stanga_InitList", "lst_dosar_parti_stanga_WriteLine")
    End Sub

    Sub lst_dosar_parti_stanga_InitList()

        If DoDefaultSort() Then order_by = "id_parte ASC"

        tbl.AddCol(1, "Calitate", "tipparteindosar asc", "tipparteindosar desc")
        tbl.AddCol(1, "Nume", "nume asc", "nume desc")
        tbl.AddCol(0, "", "", "")

        ' Identical to the ordine = 2 queries apart from the ordine value, with the same need for
        ' a non-empty [where].
        QueryCount = "SELECT count(*) from v_Parte_Adresa_Simplu WITH (NOLOCK) WHERE ordine = 1 AND  " & [where]
        Query = "SELECT tipparteindosar, nume, este_domiciliu, completare_tipcalitateparte, id_parte, id_dosar, id_adresa from v_Parte_Adresa_Simplu WITH (NOLOCK) WHERE ordine = 1 AND " & [where]
    End Sub

    ''' <summary>
    ''' Output matches lst_dosar_parti_dreapta_WriteLine cell for cell. The only difference is that
    ''' nume is declared locally with Dim here.
    ''' </summary>
    Sub lst_dosar_parti_stanga_WriteLine(sql, rec_no)
        'lista parti
        Response.Write("<td>")
        Response.Write(sql.Da("tipparteindosar"))
        Dim c = sql.Da("completare_tipcalitateparte")
        If Utilities.HasValue(c) Then
            Response.Write(" - " & Inloc(c))
        End If
        Response.Write("</a>")

        Response.Write("</TD><TD>")

        Response.Write("<a href=""javascript:window.parent.afisare_pagina('dosar_parti.aspx?id_dosar=" & sql.Da("id_dosar") & "&id_parte=" & sql.Da("id_parte") & "&id_adresa=" & sql.Da("id_adresa") & "');"">")

        Dim nume = sql.Da("nume")
        If IsNull(nume) Or Len(nume) = 0 Then
            Response.Write("<span style='color:red'>NUME LIPSĂ</span>")
        Else
            Response.Write(Inloc(nume))
        End If
        Response.Write("</a>")

        If sql.Da("este_domiciliu") Then
            Response.Write("&nbsp;<IMG src='images/romb_verde.gif' height=9px title=""Aceasta este adresa de domiciliu"">")
        End If

        Response.Write("</TD><td nowrap align=""center"">")

        Response.Write("<a href=""javascript:window.parent.afisare_pagina('dosar_parte_statistica.aspx?id_dosar=" & sql.Da("id_dosar") & "&id_parte=" & sql.Da("id_parte") & "&id_adresa=" & sql.Da("id_adresa") & "');"" title=""Detalii statistice""><img border=0 style=""margin:'0px';"" src=""images/info_statistica.gif""></a>")
        Response.Write("</td>")
    End Sub

#End Region

    ''' <summary>
    ''' Hands lstmain the names lst_dosar_parte_infractiuni_InitList and
    ''' lst_dosar_parte_infractiuni_WriteLine, following the same pattern as the lists above.
    ''' </summary>
    Sub lst_dosar_parte_infractiuni()
        lstmain("lst_dosar_parte_infractiuni_InitList", "lst_dosar_parte_infractiuni_WriteLine")
    End Sub

#End Region
End Class
