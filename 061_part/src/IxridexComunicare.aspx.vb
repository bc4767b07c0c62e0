' Shows a communication page for one file and session. On the first load it binds the file's
' national number, the session's first document with its number, pronouncement date and text, and
' the list of parties, and it picks out the party typed "Debitor". Page_Load reads id_dosar and
' id_sedinta before anything else runs, because the binding step and both button handlers depend
' on them. The save button turns panelComunicare into a .doc file and streams it back. The send
' button builds the same file and passes it to a CererePublicareBPIComunicare request, then shows
' the outcome in the info or error label.
Imports System.Text

Partial Class ixridex_IxridexComunicare
    Inherits PageBase
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Filled during data binding and again in btnSendToBPI_Click, because a postback skips binding
    ''' and the field would otherwise stay empty.
    ''' </summary>
    Private NumarUnic As String
    Private id_document As Long

    Protected Sub Page_DataBinding(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.DataBinding
        NumarUnic = IxridexUtilities.GetNumarNationalByIDDosar(id_dosar, Session)
        litNumarDosar.Text = NumarUnic
        litNumarDosar2.Text = NumarUnic

        Dim sql As New CSQL_sql(Me)
        ' Only the first row is used, which is the lowest document id linked to this file and
        ' session. If there are no rows, the literals keep their markup values and no document
        ' text is loaded.
        sql.OpenX("SELECT TOP 1 d.numar, sd.data_pronuntare, d.id_document, td.nume as tipdocument " & _
        "FROM v_Sedinta_Dosar sd " & _
        "INNER JOIN v_Sedinta_Dosar_Document sdd ON sd.id_dosar = sdd.id_dosar AND sd.id_sedinta = sdd.id_sedinta " & _
        "INNER JOIN v_Document d ON sdd.id_document = d.id_document " & _
        "INNER JOIN v_N_TipDocument td ON d.id_tipdocument = td.id " & _
        "WHERE sd.id_dosar = " & CLng(id_dosar) & " AND sd.id_sedinta = " & id_sedinta & _
        " ORDER BY sdd.id_document ASC")

        If Not sql.EOF Then
            If Not Utilities.IsNullValue(sql.Da("numar")) Then
                litNumarSentinta.Text = sql.Da("numar")
                litNumarSentinta2.Text = sql.Da("numar")
            End If

            If Not Utilities.IsNullValue(sql.Da("data_pronuntare")) Then
                Dim dt As Date = sql.DaAsDate("data_pronuntare")
                ' The backslash keeps z literal, since z alone is a time-zone specifier. Day 5 of
                ' month 3 prints as ziua 05, luna 03, and as 05.03 in the short form.
                litDataSentinta.Text = dt.ToString("\ziua dd, luna MM, anul yyyy")
                litDataSentinta2.Text = dt.ToString("dd.MM.yyyy")
            End If

            'Taking the document text
            id_document = CType(sql.DaAsLong("id_document"), Long)
            litSentintaText.Text = IxridexUtilities.GetDocumentText(id_document, Server.MapPath("~/Templates/TempDoc"))
        End If

        ' Set here because the page raises DataBinding before it binds its child controls, so the
        ' party list binds with this source.
        IxridexListaParti1.DataSource = GetListaParti()

    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        id_dosar = GetParamValue("id_dosar")
        id_sedinta = GetParamValueAsLong("id_sedinta")
        ' Binding only on the first request keeps postbacks from querying again; the button
        ' handlers work from the ids read just above.
        If Not IsPostBack Then
            Me.DataBind()
        End If
    End Sub

    Private Function GetListaParti() As IEnumerable(Of IxridexParteInfo)
        Dim lst As List(Of IxridexParteInfo) = New List(Of IxridexParteInfo)

        Dim sqlPart As StringBuilder = New StringBuilder
        sqlPart.Append("SELECT id_parte, nume, tipparteindosar, adresa FROM v_Comunicare_Parte_Participant " & _
                       "WITH (NOLOCK) WHERE id_dosar=" & CLng(id_dosar) & _
                       " AND id_sedinta = " & id_sedinta & _
                       " ORDER BY numar")

        Dim sql As CSQL_sql = New CSQL_sql()
        sql.OpenX(sqlPart.ToString)
        While Not sql.EOF
            Dim ixridexParte As IxridexParteInfo = New IxridexParteInfo
            ixridexParte.IdParte = sql.DaAsLong("id_parte")
            ixridexParte.Nume = CStr(sql.Da("nume"))
            ixridexParte.TipParte = CStr(sql.Da("tipparteindosar"))
            ixridexParte.Adresa = CStr(sql.Da("Adresa"))
            lst.Add(ixridexParte)
            ' Rows arrive ordered by numar, so if several parties are Debitor, the last one's name
            ' and address stay in the literals.
            If ixridexParte.TipParte = "Debitor" Then
                litDebitor.Text = CStr(sql.Da("nume"))
                litAdresaDebitor.Text = CStr(sql.Da("adresa"))
            End If

            sql.MoveNext()
        End While

        Return lst
    End Function

    Protected Sub btnSaveWord_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSaveWord.Click
        Dim filePath As String = IxridexUtilities.SaveComunicareAsDoc(id_dosar, id_sedinta, Me.Context, panelComunicare)
        Response.ContentType = "application/msword"
        Response.AppendHeader("Content-Disposition", _
                              "inline;filename=ComunicareIXRIDEX-" + litNumarDosar.Text + ".doc")
        Response.TransmitFile(filePath)
        ' Ends the response so the page markup is not appended after the transmitted file.
        Response.End()
    End Sub

    Protected Sub btnSendToBPI_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSendToBPI.Click
        Dim filePath As String = IxridexUtilities.SaveComunicareAsDoc(id_dosar, id_sedinta, Me.Context, panelComunicare)

        NumarUnic = IxridexUtilities.GetNumarNationalByIDDosar(id_dosar, Session)

        Dim cerere As CererePublicareBPIComunicare
        Dim mesaj As String = String.Empty

        cerere = New CererePublicareBPIComunicare( _
                        CInt(Session("id_institutie_curenta")), _
                        CInt(Session("id_departament")), _
                        filePath, id_dosar, id_sedinta, NumarUnic)
        ' A false result with its reason in mesaj and a thrown exception both end in the error
        ' label.
        Try
            If cerere.SendPublicationRequestToBPI(mesaj) Then
                afiseazaInfo("Cererea a fost transmisă cu succes la BPI.")
            Else
                afiseazaEroare("Cererea n-a putut fi transmisă: " + mesaj)

            End If
        Catch e1 As Exception
            afiseazaEroare("Cererea n-a putut fi transmisă: " + e1.Message)
        End Try
    End Sub

    Private Sub afiseazaInfo(ByVal mesaj As String)
        lblMesajInfo.Text = mesaj
        lblMesajInfo.Visible = True
    End Sub

    Private Sub afiseazaEroare(ByVal mesaj As String)
        lblMesajEroare.Text = mesaj
        lblMesajEroare.Visible = True
    End Sub

End Class
