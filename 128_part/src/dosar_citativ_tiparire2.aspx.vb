Imports System
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Text
Imports Microsoft.ApplicationBlocks.Data
Imports ECRIS.Court.BusinessLogic
Imports ECRIS.Court.Entities
Imports System.Data.SqlClient

Partial Public Class dosar_citativ_tiparire2
    Inherits PageBase
    Implements System.Web.SessionState.IRequiresSessionState
    ' citativ
    Private _id_citativ As Long
    ''' <summary>
    ''' The hearing, dossier and summons-list ids come from ReadQueryString and stay 0 when their
    ''' query-string parameter is missing or empty. Every query on this page filters on them.
    ''' </summary>
    Private _id_sedinta As Long
    Private _id_dosar As Long
    ''' <summary>
    ''' DateDespreDosar sets these from the first row that joins the dossier to the hearing. The
    ''' header properties call members on them, so the ids must match a row before the header
    ''' renders.
    ''' </summary>
    Private _numar_national As String
    Private _numar_chr As String
    Private _stadiu_procesual As String
    Private _obiectDosar As String
    Private _completare_obiectdosar As String
    ''' <summary>
    ''' This is the fallback object text. Obiect returns it only when obiectdosar came back empty.
    ''' </summary>
    Private _obiect As String
    Private _nume_complet_jud As String
    ''' <summary>
    ''' SetOra sets this. When no hearing row is found for the user's department, it becomes an
    ''' empty string and the date becomes Date.MinValue.
    ''' </summary>
    Private _ora_sedinta As String
    Private _data_sedinta As Date
    ''' <summary>
    ''' TipRelatieCuPartea sets this. It keeps its previous value when the lookup returns no row.
    ''' </summary>
    Private _tip_relatie_cu_partea As Short
    ''' <summary>
    ''' SetCitativData sets this only when v_Citativ returns a date for the summons list. Only then
    ''' is the "Data:" placeholder made visible.
    ''' </summary>
    Private _citativ_data As Date
    ''' <summary>
    ''' This is read from the master configuration and set to 0 when the parameter has no integer
    ''' value.
    ''' </summary>
    Private _id_judet_Bucuresti As Integer
    ''' <summary>
    ''' This is the department's cu_nr_complet flag. It is False when the department query returns
    ''' nothing, and it gates the whole panel-composition section.
    ''' </summary>
    Private _cu_nr_complet As Boolean
    ''' <summary>
    ''' This holds the cu_complet column as text. The And test in Initialize converts it to Boolean.
    ''' </summary>
    Private _cu_complet As String
    Private _nr_randuri_goale As String
    ''' <summary>
    ''' NumberOfComponents sets this count of panel members linked to this hearing and dossier. The
    ''' function repeaters are bound only when it is above 0.
    ''' </summary>
    Private _numar As Integer
    ''' <summary>
    ''' These are the function ids for judge, assistant magistrate and clerk, taken from master
    ''' configuration. PersonAndFunction uses them to fill one repeater per function.
    ''' </summary>
    Private _id_functie_judecator As Integer
    Private _id_functie_magistrat_as As Integer
    Private _id_functie_grefier As Integer
    Private _id_adresa As Long
    Private _counter As Integer
    Private _query As New StringBuilder
    Private _chkTrimitere As Boolean
    ''' <summary>
    ''' This stays empty unless the summons list has IncludeMatter set. In that case SetMatter fills
    ''' it with the dossier's case-category name.
    ''' </summary>
    Private _matter As String = String.Empty
    ''' <summary>
    ''' This is False both when the summons-list row is missing and when its IncludeMatter column is
    ''' null.
    ''' </summary>
    Private _includeMatter As Boolean

    Private _masterConfigController As MasterConfigController
    Private _masterConfig As MasterConfig

    ''' <summary>
    ''' This holds the party rows with the participant rows appended after them. It is the single
    ''' data source of rptParte.
    ''' </summary>
    Private _parteUnionParticipant As DataSet

#Region "Properties"

#Region "UserInterface Properties"
    ''' <summary>
    ''' This casts the request's profile to the default profile type. It fails if the configured
    ''' profile is of another type.
    ''' </summary>
    Protected ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return CType(MyBase.Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property

    Protected ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return CType(MyBase.Context.ApplicationInstance, ASP.global_asax)
        End Get
    End Property
#End Region

    ''' <summary>
    ''' This is "0" when no id_dosar was passed.
    ''' </summary>
    Protected ReadOnly Property DosarId() As String
        Get
            Return _id_dosar.ToString()
        End Get
    End Property

    Protected ReadOnly Property NumarNational() As String
        Get
            Return _numar_national
        End Get
    End Property

    ' se afiseaza intre paranteze langa numarul national
    Protected ReadOnly Property NumarChr() As String
        Get
            ' With numar_chr "123", this renders "(Număr în format vechi 123)". DateDespreDosar
            ' turns a null numar_chr into an empty string, which yields no text here.
            If (_numar_chr.Length > 0) Then
                Return String.Format("(Număr în format vechi {0})", _numar_chr)
            Else
                Return String.Empty
            End If
        End Get
    End Property

    ''' <summary>
    ''' This field is filled from the obiect_sedinta column, not from tipstadiuprocesual. It is
    ''' shown upper-cased.
    ''' </summary>
    Protected ReadOnly Property StadiuProcesual() As String
        Get
            Return _stadiu_procesual.ToUpper()
        End Get
    End Property

    Protected ReadOnly Property Matter() As String
        Get
            Return _matter
        End Get
    End Property

    Protected ReadOnly Property Obiect() As String
        Get
            ' When obiectdosar is "A" and its completion is "B", the result is "A - B". When
            ' obiectdosar is "A" with no completion, the result is "A". An empty obiectdosar falls
            ' back to the obiect column. Len treats Nothing as length 0.
            If _obiectDosar.Length > 0 Then
                If (Len(_completare_obiectdosar) > 0) Then
                    Return _obiectDosar + " - " + _completare_obiectdosar
                Else : Return _obiectDosar
                End If
            Else
                Return _obiect
            End If
        End Get
    End Property

    Protected ReadOnly Property NumeCompletJud() As String
        Get
            Return _nume_complet_jud.ToUpper()
        End Get
    End Property

    Protected ReadOnly Property OraSedinta() As String
        Get
            Return _ora_sedinta
        End Get
    End Property

    ''' <summary>
    ''' This uses the current culture's short date pattern. With no hearing row, it prints
    ''' Date.MinValue.
    ''' </summary>
    Protected ReadOnly Property DataSedinta() As String
        Get
            Return _data_sedinta.ToShortDateString
        End Get
    End Property

    Protected ReadOnly Property CitativData() As String
        Get
            Return _citativ_data.ToShortDateString
        End Get
    End Property
#End Region


#Region "Page Life Cycle"

    ''' <summary>
    ''' The query string must be read first, because every query in Initialize filters on those ids.
    ''' The render delegates read the properties only when the page renders, after Initialize has
    ''' loaded the data.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ReadQueryString()

        Initialize()
        phAntet.SetRenderMethodDelegate(AddressOf ScrieAntet)
        ' This delegate replaces the placeholder's child content with the date line. It appears
        ' only if SetCitativData made the placeholder visible.
        phCitativData.SetRenderMethodDelegate(Sub(w, c) w.Write("Data: " & CitativData))
    End Sub

    ''' <summary>
    ''' The markup of this placeholder is replaced at render time by ScrieAntet.
    ''' </summary>
    Protected WithEvents phAntet As PlaceHolder

    ' The head of the list: the dossier, its matter and object, the panel and the hearing.
    Private Sub ScrieAntet(ByVal w As HtmlTextWriter, ByVal container As Control)
        ' Database text is HTML-encoded so that markup characters show as text. The date is
        ' formatted by DataSedinta and written as is.
        w.Write("<h3>CITATIV</h3><p>Dosarul nr. " & HttpUtility.HtmlEncode(NumarNational) & " " & HttpUtility.HtmlEncode(NumarChr) & "<br />" & _
                HttpUtility.HtmlEncode(StadiuProcesual) & " " & HttpUtility.HtmlEncode(Matter) & "<br />Obiect: " & HttpUtility.HtmlEncode(Obiect) & "<br />" & _
                "Complet: " & HttpUtility.HtmlEncode(NumeCompletJud) & "<br />Şedinţa din " & DataSedinta & " ora " & HttpUtility.HtmlEncode(OraSedinta) & "</p>")
    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' Request() looks in the query string, form, cookies and server variables, in that order.
    ''' Convert.ToInt64 throws on a non-numeric value.
    ''' </summary>
    Private Sub ReadQueryString()
        If (Not String.IsNullOrEmpty(Request("id_dosar"))) Then
            _id_dosar = Convert.ToInt64(Request("id_dosar"))
        End If

        If (Not String.IsNullOrEmpty(Request("id_sedinta"))) Then
            _id_sedinta = Convert.ToInt64(Request("id_sedinta"))
        End If

        If (Not String.IsNullOrEmpty(Request("id_citativ"))) Then
            _id_citativ = Convert.ToInt64(Request("id_citativ"))
        End If
    End Sub

    ''' <summary>
    ''' The order matters. DateDespreCitativ must run before SetMatter, which reads _includeMatter.
    ''' It must also run before the composition block, which reads _cu_complet. SetCuNrComplete must
    ''' run before the _cu_nr_complet test.
    ''' </summary>
    Private Sub Initialize()

        _masterConfigController = New MasterConfigController()
        _masterConfig = New MasterConfig()

        ' The parameter returned by the controller replaces the freshly created MasterConfig.
        _masterConfig = _masterConfigController.GetParameters("id_judet_Bucuresti")
        If Not _masterConfig.Valoare_int Is Nothing Then
            _id_judet_Bucuresti = _masterConfig.Valoare_int.Value
        Else
            _id_judet_Bucuresti = 0
        End If


        'preluam configurarile functiilor
        SetFunctie()

        ' get with_number_of_complet from department table 
        SetCuNrComplete()

        ' get information about given citativ
        DateDespreCitativ()

        'get matter
        SetMatter()

        ' get all references about given dosar ( file )
        DateDespreDosar()

        ' get scheduled time
        SetOra()

        ' The panel-member section appears only for departments that print panel numbers. The
        ' per-function repeaters additionally need the summons list's cu_complet flag and at least
        ' one member.
        If (_cu_nr_complet) Then
            phCuNrComplet.Visible = True

            ' "nr" must be > 0 !
            NumberOfComponents()

            ' if header will render for every component groups
            If (_cu_complet And _numar > 0) Then
                phCuComplet.Visible = True

                PrepareFunctieRepeater()
            End If
        End If

        'setam data citativului
        SetCitativData()

        ' the parties and participants summoned
        _parteUnionParticipant = GetParte()
        ' ImportRow copies values by column name. Participant rows therefore follow all party rows
        ' in their own query order, and only columns that also exist in the party table carry
        ' over.
        For Each row As DataRow In GetParticipant().Tables(0).Rows
            _parteUnionParticipant.Tables(0).ImportRow(row)
        Next
        ' A DataSet source binds its first table, which here holds the combined rows.
        rptParte.DataSource = _parteUnionParticipant
        rptParte.DataBind()
    End Sub

    ''' <summary>
    ''' This issues one query per function id, so each repeater lists only the members holding that
    ''' function.
    ''' </summary>
    Private Sub PrepareFunctieRepeater()
        ' set judecator
        rptJudecator.DataSource = PersonAndFunction(_id_functie_judecator)
        rptJudecator.DataBind()

        ' set magistrat
        rptMagistrat.DataSource = PersonAndFunction(_id_functie_magistrat_as)
        rptMagistrat.DataBind()

        'set grefier
        rptGrefier.DataSource = PersonAndFunction(_id_functie_grefier)
        rptGrefier.DataBind()
    End Sub

    Private Sub SetFunctie()
        _id_functie_judecator = CType(_masterConfigController.GetParameters("id_functie_judecator").Valoare_int, Integer)
        _id_functie_magistrat_as = CType(_masterConfigController.GetParameters("id_functie_magistrat_as").Valoare_int, Integer)
        _id_functie_grefier = CType(_masterConfigController.GetParameters("id_functie_grefier").Valoare_int, Integer)
    End Sub

    Private Sub SetCuNrComplete()
        ' This requires id_departament in the session; ToString on a missing entry throws.
        ' ExecuteScalar returns Nothing when the department has no row, and that is treated as
        ' False.
        Dim _query As String = "SELECT cu_nr_complet FROM v_Departament NOLOCK WHERE id_departament = " + Session("id_departament").ToString
        Dim _cu_nr_complet_resp As Object = SqlHelper.ExecuteScalar(ConnectionString, CommandType.Text, _query)

        If Not _cu_nr_complet_resp Is Nothing Then
            _cu_nr_complet = Convert.ToBoolean(_cu_nr_complet_resp)
        Else
            _cu_nr_complet = False
        End If
    End Sub

    ''' <summary>
    ''' This reads the three print settings of the summons list. If no row matches, the fields keep
    ''' their defaults.
    ''' </summary>
    Private Sub DateDespreCitativ()
        Dim _query As String = "SELECT nr_randuri_goale, "
        _query += "cu_complet, "
        _query += "IncludeMatter "
        _query += "FROM v_Citativ NOLOCK "
        _query += "WHERE id_citativ = " + _id_citativ.ToString()

        Dim dsField As New DataSet
        dsField = SqlHelper.ExecuteDataset(ConnectionString, CommandType.Text, _query)

        If dsField.Tables(0).Rows.Count > 0 Then
            _cu_complet = dsField.Tables(0).Rows(0).Item("cu_complet").ToString()
            _nr_randuri_goale = dsField.Tables(0).Rows(0).Item("nr_randuri_goale").ToString()
            ' A null IncludeMatter becomes False, so the matter line stays empty.
            _includeMatter = CBool(IIf(dsField.Tables(0).Rows(0).IsNull("IncludeMatter"), False, dsField.Tables(0).Rows(0).Item("IncludeMatter")))
        End If
    End Sub

    ''' <summary>
    ''' The query maps the dossier's id_tipcategoriecaz to its category name. It runs only when the
    ''' summons list asks for the matter.
    ''' </summary>
    Private Sub SetMatter()
        Dim sb As New System.Text.StringBuilder()

        sb.Append("SELECT nume ")
        sb.Append("FROM v_N_TipCategorieCaz tcc ")
        sb.Append("INNER JOIN v_Dosar d ON tcc.id = d.id_tipcategoriecaz ")
        sb.AppendFormat("WHERE id_dosar = {0} ", _id_dosar)

        If (_includeMatter) Then _matter = Convert.ToString(SqlHelper.ExecuteScalar(ConnectionString, CommandType.Text, sb.ToString()))
    End Sub

    ''' <summary>
    ''' The join through V_Sedinta_Dosar ties the dossier data to the requested hearing. Only the
    ''' first returned row is used.
    ''' </summary>
    Private Sub DateDespreDosar()
        Dim dsField As New DataSet
        Dim strQueryField As StringBuilder = New StringBuilder()

        strQueryField.Append("SELECT numar_national, ")
        strQueryField.Append("numar_chr, ")
        strQueryField.Append("tipstadiuprocesual, ")
        strQueryField.Append("obiect, ")
        strQueryField.Append("obiectdosar, ")
        strQueryField.Append("completare_obiectdosar, ")
        strQueryField.Append("obiect_sedinta ")
        strQueryField.Append("FROM v_Dosar_Lista ")
        strQueryField.Append("INNER JOIN V_Sedinta_Dosar ON v_Dosar_Lista.id_dosar = V_Sedinta_Dosar.id_dosar ")
        strQueryField.AppendFormat("WHERE v_Dosar_Lista.id_dosar = {0}", _id_dosar)
        strQueryField.AppendFormat("AND V_Sedinta_Dosar.id_sedinta = {0}", _id_sedinta)

        dsField = SqlHelper.ExecuteDataset(ConnectionString, CommandType.Text, strQueryField.ToString())

        If dsField.Tables(0).Rows.Count > 0 Then
            _obiect = dsField.Tables(0).Rows(0).Item("obiect").ToString()
            _obiectDosar = dsField.Tables(0).Rows(0).Item("obiectdosar").ToString()
            _completare_obiectdosar = dsField.Tables(0).Rows(0).Item("completare_obiectdosar").ToString()
            _numar_national = dsField.Tables(0).Rows(0).Item("numar_national").ToString()
            _stadiu_procesual = dsField.Tables(0).Rows(0).Item("obiect_sedinta").ToString()

            ' A null numar_chr becomes an empty string, so the Length test in NumarChr has a value
            ' to check.
            If dsField.Tables(0).Rows(0).IsNull("numar_chr") Then
                _numar_chr = String.Empty
            Else
                _numar_chr = dsField.Tables(0).Rows(0).Item("numar_chr").ToString()
            End If
        End If
    End Sub

    ''' <summary>
    ''' The hearing is also filtered by the session's department. A hearing of another department
    ''' yields the empty defaults below.
    ''' </summary>
    Private Sub SetOra()
        Dim dsField As New DataSet
        Dim strQueryField As StringBuilder = New StringBuilder()

        strQueryField.Append("SELECT ora, ")
        strQueryField.Append("complet, ")
        strQueryField.Append("data ")
        strQueryField.Append("FROM v_Sedinta_Informatii_Complete ")
        strQueryField.AppendFormat("WHERE id_sedinta = {0} ", _id_sedinta)
        strQueryField.AppendFormat("AND id_departament = {0} ", Session("id_departament").ToString())

        dsField = SqlHelper.ExecuteDataset(ConnectionString, CommandType.Text, strQueryField.ToString())

        If dsField.Tables(0).Rows.Count > 0 Then
            _ora_sedinta = dsField.Tables(0).Rows(0).Item("ora").ToString()
            _nume_complet_jud = dsField.Tables(0).Rows(0).Item("complet").ToString()
            _data_sedinta = Convert.ToDateTime(dsField.Tables(0).Rows(0).Item("data"))
        Else
            _nume_complet_jud = String.Empty
            _data_sedinta = Date.MinValue
            _ora_sedinta = String.Empty
        End If
    End Sub

    ''' <summary>
    ''' This stores the count in _numar as a side effect. Initialize reads _numar right after
    ''' calling it.
    ''' </summary>
    Private Function NumberOfComponents() As Integer
        Dim _query As String = "SELECT COUNT(*) As nr FROM v_Sedinta_Dosar_Componenta WHERE id_sedinta=" + _id_sedinta.ToString() + " AND id_dosar = " + _id_dosar.ToString()
        _numar = Convert.ToInt32(SqlHelper.ExecuteScalar(ConnectionString, CommandType.Text, _query).ToString())
    End Function

    ''' <summary>
    ''' Null name parts become empty strings. For example, nume "Pop" with a null prenume gives "Pop
    ''' ". The panel president (presedinte = 0 excluded) is left out, and rows follow the ordine
    ''' column.
    ''' </summary>
    Private Function PersonAndFunction(ByVal id_functie As Integer) As DataSet
        Dim ds As DataSet

        Dim strQuery As New StringBuilder()

        ' am ales sa evidentiez numai prenumele si numele ---> fara adresa
        ' de obicei judecatorii, magistratii asistenti etc. sunt din alt judet
        strQuery.Append("SELECT ISNULL(nume, '') + ' ' + ISNULL(prenume, '') As nume, ")
        strQuery.Append("functie ")
        strQuery.Append("FROM v_Sedinta_Dosar_Componenta_Informatii_Complete ")
        strQuery.AppendFormat("WHERE id_dosar = {0} ", _id_dosar)
        strQuery.AppendFormat("AND id_sedinta = {0} ", _id_sedinta)
        strQuery.AppendFormat("AND presedinte = 0 AND id_functie = {0} ", id_functie)
        strQuery.Append("ORDER BY ordine ")

        ds = SqlHelper.ExecuteDataset(ConnectionString, CommandType.Text, strQuery.ToString())

        Return ds
    End Function

    ''' <summary>
    ''' The date line is shown only when the query returns a value. Otherwise _citativ_data stays at
    ''' its default.
    ''' </summary>
    Private Sub SetCitativData()
        Dim _query As String = "SELECT data FROM v_Citativ NOLOCK WHERE id_citativ = " + _id_citativ.ToString()
        Dim _data_resp As Object = SqlHelper.ExecuteScalar(ConnectionString, CommandType.Text, _query)

        If Not _data_resp Is Nothing Then
            phCitativData.Visible = True
            _citativ_data = Convert.ToDateTime(_data_resp)
        End If
    End Sub

    ' Obtine toate partile citativului
    Private Function GetParte() As DataSet
        ' The rows are sorted by ordine, then ordineDetalii, then numar. This is the order in
        ' which parties are printed.
        Dim ds As DataSet

        Dim strQuery As New StringBuilder()

        strQuery.Append("SELECT id_parte, ")
        strQuery.Append("nume, ")
        strQuery.Append("tipparteindosar, ")
        strQuery.Append("completare_tipcalitateparte, ")
        strQuery.Append("adresa,judet, ")
        strQuery.Append("numar, ")
        strQuery.Append("judecat_in_arest, ")
        strQuery.Append("nume_tata, ")
        strQuery.Append("nume_mama, ")
        strQuery.Append("data_nastere, ")
        strQuery.Append("loc_nastere, ")
        strQuery.Append("sex, ")
        strQuery.Append("judet_nastere, ")
        strQuery.Append("judecat_in_arest, ")
        strQuery.Append("tip_adresa, ")
        strQuery.Append("id_adresa, ")
        strQuery.Append("id_participant, ")
        strQuery.Append("tip_citatie, ")
        strQuery.Append("ordine, ")
        strQuery.Append("ordineDetalii, ")
        strQuery.Append("id_citatie ")
        strQuery.Append("FROM v_Citativ_Citatie_Parte_ALL ")
        strQuery.AppendFormat("WHERE id_citativ = {0} ", _id_citativ.ToString())
        strQuery.Append("ORDER BY ordine, ordineDetalii, numar")

        ds = SqlHelper.ExecuteDataset(ConnectionString, CommandType.Text, strQuery.ToString())

        Return ds
    End Function

    ''' <summary>
    ''' The participant rows are shaped to the party column list so they can be appended to the
    ''' party table. Person-only fields are filled with NULL or 0, and the participant's id_parte is
    ''' exposed as id_participant.
    ''' </summary>
    Public Function GetParticipant() As DataSet
        Dim ds As DataSet

        Dim strQuery As New StringBuilder()

        strQuery.Append("SELECT NULL AS id_parte, ")
        strQuery.Append("nume, ")
        strQuery.Append("tipparteindosar, ")
        strQuery.Append("completare_tipcalitateparte, ")
        strQuery.Append("adresa, ")
        strQuery.Append("judet, ")
        strQuery.Append("numar, ")
        strQuery.Append("0 AS judecat_in_arest, ")
        strQuery.Append("NULL AS nume_tata, ")
        strQuery.Append("NULL AS nume_mama, ")
        strQuery.Append("NULL AS data_nastere, ")
        strQuery.Append("NULL AS loc_nastere, ")
        strQuery.Append("NULL AS sex, ")
        strQuery.Append("NULL AS judet_nastere, ")
        strQuery.Append("0 AS judecat_in_arest, ")
        strQuery.Append("0 AS tip_adresa, ")
        strQuery.Append("id_adresa, ")
        strQuery.Append("id_parte AS id_participant, ")
        strQuery.Append("0 AS tip_citatie, ")
        strQuery.Append("ordineParte, ")
        strQuery.Append("ordineParteDetalii, ")
        strQuery.Append("id_citatie ")
        strQuery.Append("FROM v_Citativ_Citatie_Participant_ALL ")
        strQuery.AppendFormat("WHERE id_citativ = {0} ", _id_citativ.ToString())
        strQuery.Append("ORDER BY ordine, numar")

        ds = SqlHelper.ExecuteDataset(ConnectionString, CommandType.Text, strQuery.ToString())

        Return ds
    End Function

    ''' <summary>
    ''' This looks up the relation type for the row's participant and summons within this dossier.
    ''' The value is converted to Short. When no row matches, the field is left unchanged.
    ''' </summary>
    Private Sub TipRelatieCuPartea(ByVal drow As DataRow)
        Dim _query As New StringBuilder
        _query.Append("SELECT tip_relatie_cu_partea ")
        _query.Append("FROM v_Dosar_Participant NOLOCK ")
        _query.AppendFormat("WHERE id_dosar = {0} ", _id_dosar)
        _query.AppendFormat("AND id_participant = {0} ", CInt(drow.Item("id_participant").ToString()))
        _query.AppendFormat("AND id_citatie = {0} ", CInt(drow.Item("id_citatie").ToString()))

        Dim _resp As Object = SqlHelper.ExecuteScalar(ConnectionString, CommandType.Text, _query.ToString())
        If Not _resp Is Nothing Then
            _tip_relatie_cu_partea = Convert.ToInt16(_resp)
        End If
    End Sub

#End Region

End Class
