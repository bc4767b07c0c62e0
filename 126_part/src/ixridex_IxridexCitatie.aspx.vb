' An ASP.NET page that shows a summons for one case and offers two actions on it. Page_Load reads
' the case, summons and hearing ids from the request on every request. On the first load only,
' DataBind raises panelCitatie_DataBinding, which fills the literals from the summons row, the
' matching hearing row and the party list. Both button handlers pass the panel to
' SaveCitatieAsDoc: one streams the file back as Word, the other sends it in a BPI publication
' request.
Imports System.Collections.Generic
Imports System.Text
Imports System.Web.SessionState

Partial Public Class ixridex_IxridexCitatie
    Inherits PageBase
    Implements IRequiresSessionState
    ''' <summary>
    ''' Page fields do not survive between requests, so the postback handler for BPI sets this again
    ''' instead of relying on the value from data binding.
    ''' </summary>
    Private NumarUnic As String
    Private id_citativ As Long

    Protected Sub panelCitatie_DataBinding(ByVal sender As Object, ByVal e As EventArgs) Handles panelCitatie.DataBinding
        Dim oRs As CSQL_sql = New CSQL_sql(Me)
        Dim oRsDosar As CSQL_sql
        Dim oRsSedinta As CSQL_sql
        Dim complet As String
        Dim dataHour As String
        Dim data as String
        Dim litigiu As String
        Dim ora As String


        NumarUnic = IxridexUtilities.GetNumarNationalByIDDosar(id_dosar, Session)
        litNumarDosar.Text = NumarUnic

        oRsDosar = New CSQL_sql(Me)
        oRsSedinta = New CSQL_sql(Me)

        Dim parsedDate As DateTime

        ' If no summons row exists, litDataCitatie keeps its markup text.
        oRsDosar.OpenX("SELECT *" & _
                       " FROM v_Citativ NOLOCK" & _
                       " WHERE id_citativ = " & id_citativ)

        If Not oRsDosar.EOF() Then
            parsedDate = oRsDosar.DaAsDate("data")

            ' The backslash escapes 'z', which is otherwise a time-zone specifier. The remaining
            ' letters are literals, so day 5 of month 3 renders as "ziua 05, luna 03, anul"
            ' followed by the year.
            litDataCitatie.Text = parsedDate.ToString("\ziua dd, luna MM, anul yyyy")

        End If

        Dim sqlCmd As StringBuilder = New StringBuilder()
        sqlCmd.Append("SELECT complet, ")
        sqlCmd.Append("ora, ")
        sqlCmd.Append("data, ")
        sqlCmd.Append("obiect_sedinta ")
        sqlCmd.Append("FROM v_Sedinta_Dosar_Informatii_Complete NOLOCK ")
        sqlCmd.AppendFormat("WHERE id_dosar = {0} ", CLng(id_dosar))
        ' The hearing comes from the summons row's id_sedinta, not from the id_sedinta request
        ' parameter.
        sqlCmd.AppendFormat("AND id_sedinta = {0} ", oRsDosar.Da("id_sedinta"))

        oRsSedinta.OpenX(sqlCmd.ToString())

        If Not oRsSedinta.EOF() Then
            complet = oRsSedinta.Da("complet")
            ' "\d" escapes 'd', which would otherwise print the day inside the word "de".
            dataHour = oRsSedinta.DaAsDate("data").ToString("\ziua \de dd, luna MM, anul yyyy")
            data = oRsSedinta.DaAsDate("data").ToString("dd.MM.yyyy")
            litigiu = Inloc(oRsSedinta.Da("obiect_sedinta"))
            ora = oRsSedinta.Da("ora")

            If (Utilities.IsNullValue(litigiu)) Then
                litigiu = ""
            End If
        Else
            ' With no matching hearing, every field shows a placeholder instead of being left
            ' empty.
            complet = "-"
            dataHour = "-"
            ora = "-nedefinită-"
            data = "-"
        End If

        litTermen.Text = data
        litComplet.Text = complet
        litDataSedinta.Text = dataHour
        ' Colons become commas, so "10:30" is shown as "10,30".
        litOraSedinta.Text = ora.Replace(":", ",")

        ' This is set during the panel's own DataBinding, before its child controls bind. Calling
        ' GetListaParti here also fills the debtor literals.
        IxridexListaParti1.DataSource = Me.GetListaParti
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        id_dosar = GetParamValue("id_dosar")
        id_citativ = GetParamValueAsLong("id_citativ")
        id_sedinta = GetParamValueAsLong("id_sedinta")
        ' On postbacks the panel keeps the values it was given on the first load, and those are
        ' the values the buttons export.
        If Not IsPostBack Then
            Me.DataBind()
        End If
    End Sub

    ''' <summary>
    ''' Reads the summons' parties into a list for the party control and copies debtor details into
    ''' the page as it goes.
    ''' </summary>
    Private Function GetListaParti() As IEnumerable(Of IxridexParteInfo)
        Dim lstParti As New List(Of IxridexParteInfo)

        Dim sqlCmd As StringBuilder = New StringBuilder()
        sqlCmd.Append("SELECT id_parte, ")
        sqlCmd.Append("nume, ")
        sqlCmd.Append("tipparteindosar, ")
        sqlCmd.Append("adresa ")
        sqlCmd.Append("FROM v_Citativ_Citatii_Parti_Participanti with(nolock) ")
        sqlCmd.AppendFormat("WHERE id_citativ = {0} ", id_citativ)

        Dim oRs As New CSQL_sql()
        oRs.OpenX(sqlCmd.ToString)

        While Not oRs.EOF
            Dim parte As New IxridexParteInfo
            parte.IdParte = oRs.DaAsLong("id_parte")
            parte.Nume = oRs.Da("nume")
            parte.TipParte = oRs.Da("tipparteindosar")
            parte.adresa = oRs.Da("Adresa")
            lstParti.Add(parte)
            ' Only an exact "Debitor" type matches. If several parties match, the last one read
            ' wins.
            If (parte.TipParte = "Debitor") Then
                litDebitor.Text = CStr(oRs.Da("nume"))
                litAdresaDebitor.Text = CStr(oRs.Da("adresa"))
            End If
            oRs.MoveNext()
        End While
        Return lstParti
    End Function

    Protected Sub btnSaveWord_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSaveWord.Click
        ' SaveCitatieAsDoc returns a file path, which is streamed unchanged as the response body.
        Dim filename As String = IxridexUtilities.SaveCitatieAsDoc(id_dosar, id_citativ, Context, panelCitatie)

        Me.Response.ContentType = "application/msword"
        Me.Response.AppendHeader("Content-Disposition", "inline;filename=CitatieIXRIDEX-" & litNumarDosar.Text & ".doc")
        Me.Response.TransmitFile(filename)

        ' Ending the response stops the page's own HTML from being appended to the Word file.
        Me.Response.End()
    End Sub


    Protected Sub btnSendToBPI_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSendToBPI.Click
        Dim filename As String = IxridexUtilities.SaveCitatieAsDoc(id_dosar, id_citativ, Context, panelCitatie)
        NumarUnic = IxridexUtilities.GetNumarNationalByIDDosar(id_dosar, Session)

        Dim cerereBPI As CererePublicareBPICitatie
        Dim mesaj As String = String.Empty

        cerereBPI = New CererePublicareBPICitatie(Session("id_institutie_curenta"), _
                                                  Session("id_departament"), _
                                                  filename, _
                                                  id_dosar, _
                                                  id_citativ, _
                                                  id_sedinta, _
                                                  NumarUnic)

        ' A false result reports the text returned in mesaj, while an exception reports its
        ' message. Both paths use the error label.
        Try
            If cerereBPI.SendPublicationRequestToBPI(mesaj) Then
                Me.afiseazaInfo("Cererea a fost transmisă cu succes la BPI.")
            Else
                Me.afiseazaEroare("Cererea n-a putut fi transmisă: " & mesaj)
            End If
        Catch ex As Exception
            Me.afiseazaEroare("Cererea n-a putut fi transmisă: " & ex.Message)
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
