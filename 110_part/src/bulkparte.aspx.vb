Imports System.Data.SqlClient
Imports System.IO
Imports System.Configuration
Imports System.Security.Principal
Imports System.Text

Imports Microsoft.ApplicationBlocks.Data

Imports ECRIS.Court.BusinessLogic
Imports ECRIS.Court.Entities
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

''' <summary>
''' Bulk import of parties.
''' </summary>
Partial Public Class BulkParte
    Inherits CommonPage
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Column name that GetDictionary reads from each lookup row as the id value stored in the
    ''' dictionary.
    ''' </summary>
    Private Const ID As String = "id"
    ''' <summary>
    ''' Column name that GetDictionary reads from each lookup row as the text key. Cell values from
    ''' the sheet must match this text exactly to be found.
    ''' </summary>
    Private Const NUME As String = "nume"
    ''' <summary>
    ''' Organization-type id compared with the 'Tip parte' lookup result. Rows of this type need a
    ''' prenume and may carry an initial. Their nume is capped at 50 characters instead of 100.
    ''' </summary>
    Private Const PERSOANA_FIZICA As Integer = 1

    ''' <summary>
    ''' Both are set by GetPostedFile and read later in the same request by StartInserting. The
    ''' stored file name carries the session id, so two sessions uploading files with the same name
    ''' write to different paths.
    ''' </summary>
    Private _extension, _uploadedFileName As String

    ''' <summary>
    ''' Connection string for the OLE DB connection to the Excel file
    ''' </summary>
    Private ExcelConnection As String = ""
    ''' <summary>
    ''' A new party which will be inserted
    ''' </summary>
    Private _parte As Parte
    Private _address As Address
    ''' <summary>
    ''' Created again on every request by Initialize. StartInserting hands it the whole list of
    ''' accepted parties in a single Insert call.
    ''' </summary>
    Private _parteController As ParteController
    ''' <summary>
    ''' Parties that passed every check, collected across both sheets. It is cleared at the start of
    ''' each import, so one list never mixes two uploads.
    ''' </summary>
    Private _partes As New List(Of Parte)

    ''' <summary>
    ''' The selected dosar id.
    ''' </summary>
    Protected _id_dosar As Int64
    ''' <summary>
    ''' Concatenation of errors
    ''' </summary>
    Private _errorFileContent As String = ""

#Region "Events"

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Runs on every request, postbacks included, because the fields it fills do not survive
    ''' between requests. StartInserting needs both _id_dosar and _parteController to be set here
    ''' first.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load

        ' Messages are emptied only on the first load; on postbacks the button handlers decide
        ' what the message areas show.
        If Not Page.IsPostBack Then
            ClearMessages()
        End If

        ' If the query string has no id_dosar value, _id_dosar keeps its default of 0, and every
        ' later query filters on dosar 0.
        ReadQueryString()
        Initialize()
        btnImport.Text = Resources.GlobalResources.Import
    End Sub

    ''' <summary>
    ''' The two report buttons depend on the report that StartInserting leaves in session.
    ''' btnImport_Click resets that report to an empty string, so after a rejected file or a failed
    ''' import both buttons stay hidden.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As EventArgs) Handles Me.PreRender
        ' Null (no import yet in this session) and empty (an import started but produced no
        ' report) both hide the buttons; only a non-empty report shows them.
        If Session("errorFileContent") Is Nothing Then
            btnErrorListHTML.Visible = False
            btnErrorListTXT.Visible = False
        ElseIf Session("errorFileContent").ToString.Length > 0 Then
            btnErrorListHTML.Visible = True
            btnErrorListTXT.Visible = True
        Else
            btnErrorListHTML.Visible = False
            btnErrorListTXT.Visible = False
        End If
    End Sub

#End Region

#Region "Atributes"

    ''' <summary>
    ''' The selected dosar id.
    ''' </summary>
    Protected ReadOnly Property IdDosar() As Int64
        Get
            ' Holds 0 when the page was opened without an id_dosar value.
            Return _id_dosar

        End Get

    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' Must run before StartInserting, which calls Insert on the controller made here.
    ''' </summary>
    Private Sub Initialize()

        _parteController = New ParteController

    End Sub

    Private Sub ReadQueryString()

        ' In VB a string compared with Nothing by = is also equal when it is empty, so either test
        ' alone already rejects a missing or empty value. Int64.Parse throws a FormatException for
        ' text such as "abc", which fails the request in Page_Load.
        If Not (Request.Item("id_dosar") = Nothing) And Not (Request.Item("id_dosar") = String.Empty) Then
            _id_dosar = Int64.Parse(Request.Item("id_dosar"))
        End If

    End Sub

    ''' <summary>
    ''' Builds the lookup used for the three 'Calitate proc#' columns, in two steps. It first reads
    ''' the dosar's id_tipcategoriecaz. It then lists the TipParteInDosar rows with participant = 0
    ''' and se_citeaza = 1 that are linked to the matching category group.
    ''' </summary>
    Private Function TipCategorieCaz() As DataSet
        Dim sb As New StringBuilder

        sb.Append("SELECT id_tipcategoriecaz ")
        sb.Append("FROM v_Dosar ")
        sb.AppendFormat("WHERE id_dosar = {0}", _id_dosar)

        id_tipcategoriecaz = SqlHelper.ExecuteScalar(connectionStr, System.Data.CommandType.Text, sb.ToString())

        sb = New StringBuilder()
        sb.Append("SELECT v_N_TipParteInDosar.id, v_N_TipParteInDosar.nume ")
        sb.Append("FROM v_N_TipCategorieCaz_X_TipParteInDosar ")
        sb.Append("INNER JOIN v_N_TipParteInDosar ON v_N_TipCategorieCaz_X_TipParteInDosar.id_TipParteInDosar = v_N_TipParteInDosar.id ")
        sb.Append("INNER JOIN v_N_TipCategorieCaz ON v_N_TipCategorieCaz_X_TipParteInDosar.id_TipCategorieCaz = v_N_TipCategorieCaz.id ")
        sb.Append("WHERE v_N_TipParteInDosar.participant = 0 ")
        sb.Append("AND v_N_TipParteInDosar.se_citeaza = 1 ")
        ' A dosar whose category equals PenalMaterial gets only entries linked to that category.
        ' Any other dosar gets entries linked to every other category, so an entry linked to
        ' several of them comes back once per link.
        If id_tipcategoriecaz = PenalMaterial Then
            sb.AppendFormat("AND id_TipCategorieCaz = {0} ", PenalMaterial)
        Else
            sb.AppendFormat("AND id_TipCategorieCaz != {0} ", PenalMaterial)
        End If
        ' Rows with the higher activ value come first. When GetDictionary meets the same nume
        ' twice, it keeps the id from that earlier row.
        sb.Append("ORDER BY v_N_TipParteInDosar.activ DESC, v_N_TipParteInDosar.nume ASC")

        Return SqlHelper.ExecuteDataset(ConnectionString, CommandType.Text, sb.ToString())

    End Function

    ''' <summary>
    ''' Turns a two-column (id, nume) result into a map from name to id, reading only the first
    ''' table. When the same nume appears twice, the first row wins and later ones are dropped
    ''' without notice. Keys use the default string comparer, which is ordinal and case-sensitive:
    ''' "X" and "x", or a value with a trailing space, are different keys.
    ''' </summary>
    Private Function GetDictionary(ByVal dataset As DataSet) As Dictionary(Of String, Integer)

        Dim dict As New Dictionary(Of String, Integer)
        For Each dataRow As DataRow In dataset.Tables(0).Rows
            If Not dict.ContainsKey(dataRow(NUME).ToString()) Then
                dict.Add(dataRow(NUME).ToString(), Convert.ToInt32(dataRow(ID)))
            End If
        Next
        Return dict

    End Function

    ''' <summary>
    ''' Lookup for the 'Classa procesuala fond' column, taken from every row of the view without a
    ''' filter.
    ''' </summary>
    Private Function TipClassa() As DataSet

        Dim sb As New StringBuilder

        sb.Append("SELECT id, nume ")
        sb.Append("FROM v_N_TipClass ")

        Return SqlHelper.ExecuteDataset(ConnectionString, CommandType.Text, sb.ToString())

    End Function

    ''' <summary>
    ''' Lookup for the 'Tip parte' column. The id it yields is compared with PERSOANA_FIZICA to
    ''' choose the name rules.
    ''' </summary>
    Private Function TipParte() As DataSet

        Dim sb As New StringBuilder

        sb.Append("SELECT id, nume ")
        sb.Append("FROM v_N_TipOrganizatieParte ")

        Return SqlHelper.ExecuteDataset(ConnectionString, CommandType.Text, sb.ToString())

    End Function

    ''' <summary>
    ''' Lookup for the 'Ţara' column. It is consulted only when the address checks run, and again
    ''' when a postal address is stored.
    ''' </summary>
    Private Function TipTara() As DataSet

        Dim sb As New StringBuilder

        sb.Append("SELECT id, nume ")
        sb.Append("FROM v_N_Tara ")

        Return SqlHelper.ExecuteDataset(ConnectionString, CommandType.Text, sb.ToString())

    End Function

    ''' <summary>
    ''' Lookup for the 'Judeţ' column. It is consulted only when the tara text, in lower case, is
    ''' "romania".
    ''' </summary>
    Private Function TipJudet() As DataSet

        Dim sb As New StringBuilder

        sb.Append("SELECT id, nume ")
        sb.Append("FROM v_N_Judet ")

        Return SqlHelper.ExecuteDataset(ConnectionString, CommandType.Text, sb.ToString())

    End Function

    ''' <summary>
    ''' Returns -1 for a name not in the map, and every caller tests for -1 to report a value that
    ''' is "nu e din nomenclator". An empty cell also yields -1 unless a lookup row has an empty
    ''' nume, so callers test Length = 0 first to give a separate message.
    ''' </summary>
    Private Function GetIDFromDictionary(ByVal nume As String, ByVal dict As Dictionary(Of String, Integer)) As Integer
        If dict.ContainsKey(nume) Then
            Return Convert.ToInt32(dict(nume).ToString())
        Else
            Return -1
        End If

    End Function

    ''' <summary>
    ''' Counts parties already stored on this dosar with the same full name and calitate id; any
    ''' count above zero converts to True. nume is passed as a parameter, while the two numeric ids
    ''' are formatted into the text. The calitate id is -1 when its text was not found in the
    ''' lookup.
    ''' </summary>
    Private Function IsDuplicateInDB(ByVal nume As String, ByVal tipcalitateID As Integer) As Boolean

        Dim sbdup As New StringBuilder
        sbdup.Append("SELECT count(id_parte) ")
        sbdup.Append("FROM v_Parte ")
        sbdup.AppendFormat("WHERE id_dosar={0} AND nume=@nume AND id_tipcalitateparte={1}", _id_dosar, tipcalitateID)
        Return Convert.ToBoolean(Convert.ToInt32(SqlHelper.ExecuteScalar(ConnectionString, CommandType.Text, sbdup.ToString(), New SqlParameter("@nume", nume))))

    End Function

    ''' <summary>
    ''' Get uploaded file from client and save it to the server
    ''' </summary>
    ''' <returns>Returns "True" in success and "False" elsewhere</returns>
    Private Function GetPostedFile() As Boolean
        ' Get the file path
        If Not fuImport.HasFile Then
            ' Returns before touching the file, so ExcelConnection stays empty and btnImport_Click
            ' does not call StartInserting.
            divError.InnerHtml = Me.GetLocalResourceObject("FileNameMissing").ToString()
            Return False
        End If

        ' Get the PostedFile
        Dim PostedFile As HttpPostedFile = fuImport.PostedFile

        ' Get the file's extension
        _extension = Path.GetExtension(PostedFile.FileName)

        ' Check that the file's extension is xls
        If _extension.ToLower() <> ".xls" Then
            ' Only the extension is checked, compared in lower case. "A.XLS" passes, while ".xlsx"
            ' or a name without an extension is refused; the content itself is not inspected here.
            divError.InnerHtml = Me.GetLocalResourceObject("FormatNotValid").ToString()
            Return False
        End If

        ' Add name and session id to uploaded file
        _uploadedFileName = Path.GetFileNameWithoutExtension(PostedFile.FileName.Substring(PostedFile.FileName.LastIndexOf("\") + 1)) + "_" + HttpContext.Current.Session.SessionID + ".xls"
        ' The line above keeps only the part after the last backslash, so "C:\docs\a_b.xls" is
        ' saved as "a_b_<session id>.xls". Here LastIndexOf finds the underscore added before the
        ' session id, so the session value is "a_b" as long as the session id holds no underscore.
        ' This base name is later used for the report and the text file name.
        Session("uploadedFileName") = _uploadedFileName.Substring(0, _uploadedFileName.LastIndexOf("_"))

        ' Save file to server
        Try
            ' The file is saved in the application root. StartInserting deletes it again on both
            ' its success path and its failure path.
            PostedFile.SaveAs(Server.MapPath("~/" + _uploadedFileName))
            ' HDR=YES makes the first sheet row the column names that AddPartes reads by name.
            ' IMEX=1 asks the Jet provider to return mixed-type columns as text, which the checks
            ' then convert themselves.
            ExcelConnection = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + Server.MapPath("~/" + _uploadedFileName) + ";Extended Properties=""Excel 8.0;HDR=YES;IMEX=1;"""
        Catch ex As Exception
            ' The message is HTML-encoded because divError renders its content as HTML.
            divError.InnerHtml = HttpUtility.HtmlEncode(ex.Message.ToString())
            Return False
        End Try

        Return True

    End Function

    ''' <summary>
    ''' Reads one sheet row by row and checks each row. A row without errors becomes a Parte added
    ''' to _partes; a row with errors is described in divError. For every non-blank row it also
    ''' appends one HTML table row (sheet, full name, calitate text, result) to _errorFileContent,
    ''' ending in either the error list or "inserat". The five dictionaries map lookup texts to ids,
    ''' and nothing is written to the database here.
    ''' </summary>
    Private Sub AddPartes(ByVal sheet As String, ByVal reader As OleDbDataReader, ByVal dictTipCalitate As Dictionary(Of String, Integer), ByVal dictTipClassa As Dictionary(Of String, Integer), ByVal dictTipParte As Dictionary(Of String, Integer), ByVal dictTipTara As Dictionary(Of String, Integer), ByVal dictTipJudet As Dictionary(Of String, Integer))

        ' Counts data rows only. With HDR=YES the header is not returned, so "rândul 1" in a
        ' message means the first row below the header.
        Dim rowCount As Integer = 0
        Dim intNo As Integer = 0
        Dim partie As String = ""
        ' Keys of the non-duplicate rows seen so far in this sheet. The list is local to each
        ' call, so the same party appearing in both sheets is not caught here. Inserts happen only
        ' after both sheets are read, so IsDuplicateInDB sees only parties stored before this
        ' import.
        Dim lstPartsCurrentTable As New List(Of String)

        Try
            While reader.Read()
                rowCount = rowCount + 1

                ' Get data from Excel file and verify that the values are of the correct type
                Dim tip_parte As String = Convert.ToString(reader("Tip parte"))
                ' Reading a column that the sheet lacks throws, which ends the whole import
                ' through StartInserting's Catch. Each sheet therefore needs every column that is
                ' read unconditionally below.
                Dim idx_tiporganizatieparte As Integer = GetIDFromDictionary(tip_parte, dictTipParte)
                Dim parte_nume As String = Convert.ToString(reader("Nume"))
                Dim pf_prenume As String = ""
                Dim pf_initiala As String = ""
                ' Prenume and the initial are read only for PERSOANA_FIZICA rows, so a sheet whose
                ' rows are all of other types may omit those two columns.
                If idx_tiporganizatieparte = PERSOANA_FIZICA Then
                    pf_prenume = Convert.ToString(reader("Prenume"))
                    pf_initiala = Convert.ToString(reader("Iniţiala tatălui"))
                End If
                Dim parte_nume_complet As String = ""
                ' The provider reports a period in a header name as '#'. A header written
                ' "Calitate proc. curentă" is read here as "Calitate proc# curentă", and the same
                ' applies to "Nr#", "Bl#" and the others.
                Dim tip_calitate_proc_curenta As String = Convert.ToString(reader("Calitate proc# curentă"))
                Dim idx_tipcalitate_proc_curenta As Integer = GetIDFromDictionary(tip_calitate_proc_curenta, dictTipCalitate)
                Dim tip_classa As String = Convert.ToString(reader("Classa procesuala fond"))
                Dim idx_tip_classa As Integer = GetIDFromDictionary(tip_classa, dictTipClassa)
                Dim tip_calitate_proc_anterioara As String = Convert.ToString(reader("Calitate proc# anterioară"))
                Dim idx_tipcalitate_proc_anterioara As Integer = GetIDFromDictionary(tip_calitate_proc_anterioara, dictTipCalitate)
                Dim tip_calitate_proc_anterioara2 As String = Convert.ToString(reader("Calitate proc# anterioară 2"))
                Dim idx_tipcalitate_proc_anterioara2 As Integer = GetIDFromDictionary(tip_calitate_proc_anterioara2, dictTipCalitate)
                Dim adresa_postala As String = Convert.ToString(reader("Adresa poştală"))
                Dim tara As String = Convert.ToString(reader("Ţara"))
                Dim judet As String = Convert.ToString(reader("Judeţ"))     ' 'judet' is a mandatory field (with exceptions) but it is not included in 'adresa' field
                Dim localitate As String = Convert.ToString(reader("Localitate"))
                Dim comuna As String = Convert.ToString(reader("Comună / Sector"))
                Dim sector As String = ""
                Dim adresa As String = ""
                Dim cod_postal As String = Convert.ToString(reader("Cod poştal"))
                Dim strada As String = Convert.ToString(reader("Stradă"))
                Dim numar As String = Convert.ToString(reader("Nr#"))
                Dim bloc As String = Convert.ToString(reader("Bl#"))
                Dim scara As String = Convert.ToString(reader("Sc#"))
                Dim etaj As String = Convert.ToString(reader("Et#"))
                Dim apartament As String = Convert.ToString(reader("Ap#"))
                Dim necunoscut As String = Convert.ToString(reader("Adresă necunoscută"))
                Dim se_emit_citatii As String = Convert.ToString(reader("La această adresă se pot emite citaţii"))
                Dim este_domiciliu As String = Convert.ToString(reader("Aceasta este adresa de domiciliu"))
                ' A row whose tip_parte, parte_nume, pf_prenume, calitate, classa, tara,
                ' localitate and strada are all empty counts as blank. It is skipped with no
                ' report line, although rowCount has already advanced.
                partie = tip_parte + parte_nume + pf_prenume + tip_calitate_proc_curenta + tip_classa + tara + localitate + strada

                If partie.Length > 0 Then
                    ' With nume "A", initial "B" and prenume "C", the full name is "A B. C". An
                    ' initial of "B." gives the same "A B. C", and no initial gives "A C". For
                    ' other types the full name is just nume.
                    If idx_tiporganizatieparte = PERSOANA_FIZICA Then
                        If pf_initiala.Length > 0 And Not pf_initiala.EndsWith(".") Then
                            parte_nume_complet = parte_nume + " " + pf_initiala + ". " + pf_prenume
                        ElseIf pf_initiala.Length > 0 Then
                            parte_nume_complet = parte_nume + " " + pf_initiala + " " + pf_prenume
                        Else
                            parte_nume_complet = parte_nume + " " + pf_prenume
                        End If
                    Else
                        parte_nume_complet = parte_nume
                    End If

                    ' Message prefix for divError, for example "<br>Parte fizica - rândul 3 (A B.
                    ' C, R): ". Each user value is HTML-encoded because both divError and the
                    ' stored report are rendered as HTML.
                    Dim informatiiParte As String = "<br>" + HttpUtility.HtmlEncode(sheet) + " - rândul " + Convert.ToString(rowCount) + " (" + HttpUtility.HtmlEncode(parte_nume_complet) + ", " + HttpUtility.HtmlEncode(tip_calitate_proc_curenta) + "): "
                    ' Opens this row's report cells now. The last cell is closed with "</td></tr>"
                    ' after the outcome text is added below.
                    _errorFileContent += "<tr><td>" + HttpUtility.HtmlEncode(sheet) + "</td><td>" + HttpUtility.HtmlEncode(parte_nume_complet) + "</td><td>" + HttpUtility.HtmlEncode(tip_calitate_proc_curenta) + "</td><td>"
                    ' Despite its name, parteInserted turns True as soon as the row has any error.
                    ' Each check writes its message bare when it is the first error and with a
                    ' leading ", " otherwise. A row that ends with it still False is accepted.
                    Dim parteInserted As Boolean = False
                    Dim errors As String = ""
                    ' Check for duplicated parte in current table or in DB
                    If lstPartsCurrentTable.Count > 0 And lstPartsCurrentTable.Contains(parte_nume_complet & idx_tipcalitate_proc_curenta) Or IsDuplicateInDB(parte_nume_complet, idx_tipcalitate_proc_curenta) Then
                        errors += "duplicat"
                        parteInserted = True
                    Else
                        ' Every non-duplicate row is remembered, including rows that later fail
                        ' other checks. A second row with the same key is therefore reported as a
                        ' duplicate even when the first one was rejected.
                        lstPartsCurrentTable.Add(parte_nume_complet & idx_tipcalitate_proc_curenta)
                    End If

                    ' The field checks below run one after another and each adds its own message,
                    ' so a single report line can list several problems.
                    If parteInserted = False Then
                        'tip parte verificare
                        If tip_parte.Length = 0 Then
                            If parteInserted = False Then
                                errors += "nu aţi introdus tipul părţii"
                                parteInserted = True
                            Else
                                errors += ", nu aţi introdus tipul părţii"
                            End If
                        ElseIf idx_tiporganizatieparte = -1 Then
                            If parteInserted = False Then
                                errors += "tipul părţii nu e din nomenclator"
                                parteInserted = True
                            Else
                                errors += ", tipul părţii nu e din nomenclator"
                            End If
                        End If
                        'nume verificare
                        If parte_nume.Length = 0 Then
                            If parteInserted = False Then
                                errors += "nu aţi introdus numele"
                                parteInserted = True
                            Else
                                errors += ", nu aţi introdus numele"
                            End If
                        ElseIf parte_nume.Length > 50 And idx_tiporganizatieparte = PERSOANA_FIZICA Then
                            If parteInserted = False Then
                                errors += "numele depăşeşte 50 caractere"
                                parteInserted = True
                            Else
                                errors += ", numele depăşeşte 50 caractere"
                            End If
                        ElseIf parte_nume.Length > 100 And idx_tiporganizatieparte <> 1 Then
                            If parteInserted = False Then
                                errors += "numele depăşeşte 100 caractere"
                                parteInserted = True
                            Else
                                errors += ", numele depăşeşte 100 caractere"
                            End If
                        End If
                        'prenume verificare
                        If idx_tiporganizatieparte = PERSOANA_FIZICA Then
                            ' Prenume is required and capped at 50 characters, for PERSOANA_FIZICA
                            ' rows only.
                            If pf_prenume.Length = 0 Then
                                If parteInserted = False Then
                                    errors += "nu aţi introdus prenumele"
                                    parteInserted = True
                                Else
                                    errors += ", nu aţi introdus prenumele"
                                End If
                            ElseIf pf_prenume.Length > 50 Then
                                If parteInserted = False Then
                                    errors += "prenumele depăşeşte 50 caractere"
                                    parteInserted = True
                                Else
                                    errors += ", prenumele depăşeşte 50 caractere"
                                End If
                            End If
                            ' An initial of up to two characters passes, such as "B" or "B.";
                            ' "BC." is refused.
                            If pf_initiala.Length > 2 Then
                                If parteInserted = False Then
                                    errors += "iniţiala tatălui nu e din nomenclator"
                                    parteInserted = True
                                Else
                                    errors += ", iniţiala tatălui nu e din nomenclator"
                                End If
                            End If
                        End If
                        'tip calitate proc curenta
                        If tip_calitate_proc_curenta.Length = 0 Then
                            If parteInserted = False Then
                                errors += "nu aţi introdus calitatea proc. curentă"
                                parteInserted = True
                            Else
                                errors += ", nu aţi introdus calitatea proc. curentă"
                            End If
                        ElseIf idx_tipcalitate_proc_curenta = -1 Then
                            If parteInserted = False Then
                                errors += "calitatea proc. curentă nu e din nomenclator"
                                parteInserted = True
                            Else
                                errors += ", calitatea proc. curentă nu e din nomenclator"
                            End If
                        End If
                        'tip classa
                        If tip_classa.Length = 0 Then
                            If parteInserted = False Then
                                errors += "nu aţi introdus classa procesuala fond"
                                parteInserted = True
                            Else
                                errors += ", nu aţi introdus classa procesuala fond"
                            End If
                        ElseIf idx_tip_classa = -1 Then
                            If parteInserted = False Then
                                errors += "classa procesuala fond nu e din nomenclator"
                                parteInserted = True
                            Else
                                errors += ", classa procesuala fond nu e din nomenclator"
                            End If
                        End If
                        'tip calitate proc anterioara
                        If tip_calitate_proc_anterioara.Length > 0 And idx_tipcalitate_proc_anterioara = -1 Then
                            If parteInserted = False Then
                                errors += "calitatea proc. anterioară nu e din nomenclator"
                                parteInserted = True
                            Else
                                errors += ", calitatea proc. anterioară nu e din nomenclator"
                            End If
                        End If
                        'tip calitate proc anterioara 2
                        If tip_calitate_proc_anterioara2.Length > 0 And idx_tipcalitate_proc_anterioara2 = -1 Then
                            If parteInserted = False Then
                                errors += "calitatea proc. anterioară 2 nu e din nomenclator"
                                parteInserted = True
                            Else
                                errors += ", calitatea proc. anterioară 2 nu e din nomenclator"
                            End If
                        End If
                        ' Set only when a conversion failure is the row's first error. After an
                        ' earlier error the address checks below still run, and their own Try
                        ' blocks absorb the bad value; either way the row is rejected.
                        Dim hasTypeConvertErrors As Boolean = False
                        ' Test if the data string can be converted to the appropriate type
                        Try
                            If adresa_postala.Length > 0 Then
                                intNo = Convert.ToInt32(adresa_postala)
                            End If
                        Catch ex As Exception
                            If parteInserted = False Then
                                errors += "adresa poştală nu e numerică"
                                parteInserted = True
                                hasTypeConvertErrors = True
                            Else
                                errors += ", adresa poştală nu e numerică"
                            End If
                        End Try
                        Try
                            If necunoscut.Length > 0 Then
                                intNo = Convert.ToInt32(necunoscut)
                            End If
                        Catch ex As Exception
                            If parteInserted = False Then
                                errors += "adresa necunoscută nu e numerică"
                                parteInserted = True
                                hasTypeConvertErrors = True
                            Else
                                errors += ", adresa necunoscută nu e numerică"
                            End If
                        End Try
                        Try
                            ' Comuna is tested as a number only when localitate is "BUCURESTI" in
                            ' any letter case. The comparison is exact, so a spelling with
                            ' diacritics takes the comuna path instead.
                            If comuna.Length > 0 And localitate.ToUpper = "BUCURESTI" Then
                                intNo = Convert.ToInt32(comuna)
                            End If
                        Catch ex As Exception
                            If parteInserted = False Then
                                errors += "sectorul nu e numeric"
                                parteInserted = True
                                hasTypeConvertErrors = True
                            Else
                                errors += ", sectorul nu e numeric"
                            End If
                        End Try
                        Try
                            If se_emit_citatii.Length > 0 Then
                                intNo = Convert.ToInt32(se_emit_citatii)
                            End If
                        Catch ex As Exception
                            If parteInserted = False Then
                                errors += "se pot emite citaţii nu e numeric"
                                parteInserted = True
                                hasTypeConvertErrors = True
                            Else
                                errors += ", se pot emite citaţii nu e numeric"
                            End If
                        End Try
                        Try
                            If este_domiciliu.Length > 0 Then
                                intNo = Convert.ToInt32(este_domiciliu)
                            End If
                        Catch ex As Exception
                            If parteInserted = False Then
                                errors += "este domiciliu nu e numeric"
                                parteInserted = True
                                hasTypeConvertErrors = True
                            Else
                                errors += ", este domiciliu nu e numeric"
                            End If
                        End Try

                        ' The address rules below need the flag values, so they are skipped when a
                        ' flag failed to convert as the row's first error.
                        If Not hasTypeConvertErrors Then
                            ' Test if the address is postal or unknown
                            Dim adper As Boolean = False
                            Dim aduns As Boolean = False
                            Try
                                If adresa_postala.Length > 0 Then
                                    adper = Convert.ToBoolean(Convert.ToInt32(adresa_postala))
                                End If
                            Catch ex As Exception

                            End Try
                            Try
                                If necunoscut.Length > 0 Then
                                    aduns = Convert.ToBoolean(Convert.ToInt32(necunoscut))
                                End If
                            Catch ex As Exception

                            End Try

                            ' Test if address postala este completata impreuna cu address necunoscut
                            If adresa_postala.Length > 0 And necunoscut.Length > 0 Then
                                If adper Xor aduns Then
                                Else
                                    If parteInserted = False Then
                                        errors += "adresa e fie poştală, fie necunoscută"
                                        parteInserted = True
                                    Else
                                        errors += ", adresa e fie poştală, fie necunoscută"
                                    End If
                                End If
                            End If

                            ' Address fields are checked only when the postal flag is blank or
                            ' non-zero and the unknown flag is blank or zero. An address marked
                            ' unknown needs no tara, localitate or strada.
                            If (adresa_postala.Length = 0 Or adper) And (necunoscut.Length = 0 Or aduns = False) Then

                                'tara verificare
                                If tara.Length = 0 Then
                                    If parteInserted = False Then
                                        errors += "nu aţi introdus ţara"
                                        parteInserted = True
                                    Else
                                        errors += ", nu aţi introdus ţara"
                                    End If
                                ElseIf GetIDFromDictionary(tara, dictTipTara) = -1 Then
                                    If parteInserted = False Then
                                        errors += "ţara nu e din nomenclator"
                                        parteInserted = True
                                    Else
                                        errors += ", ţara nu e din nomenclator"
                                    End If
                                End If
                                'judet verificare
                                If tara.ToLower = "romania" And judet.Length = 0 Then
                                    If parteInserted = False Then
                                        errors += "nu aţi introdus judeţul"
                                        parteInserted = True
                                    Else
                                        errors += ", nu aţi introdus judeţul"
                                    End If
                                ElseIf tara.ToLower = "romania" And GetIDFromDictionary(judet, dictTipJudet) = -1 Then
                                    If parteInserted = False Then
                                        errors += "judeţul nu e din nomenclator"
                                        parteInserted = True
                                    Else
                                        errors += ", judeţul nu e din nomenclator"
                                    End If
                                End If
                                'localitate verificare
                                If localitate.Length = 0 Then
                                    If parteInserted = False Then
                                        errors += "nu aţi introdus localitatea"
                                        parteInserted = True
                                    Else
                                        errors += ", nu aţi introdus localitatea"
                                    End If
                                ElseIf localitate.Length > 100 Then
                                    If parteInserted = False Then
                                        errors += "localitatea depăşeşte 100 caractere"
                                        parteInserted = True
                                    Else
                                        errors += ", localitatea depăşeşte 100 caractere"
                                    End If
                                End If
                                'comuna verificare
                                If comuna.Length > 0 Then
                                    If localitate.ToUpper = "BUCURESTI" Then
                                        Try
                                            ' And does not short-circuit, so a non-numeric comuna
                                            ' throws inside the condition and reaches the Catch,
                                            ' which reports the same message.
                                            If comuna.Length = 1 And Convert.ToInt32(comuna) >= 1 And Convert.ToInt32(comuna) <= 6 Then
                                                sector = "sector " + comuna
                                            Else
                                                If parteInserted = False Then
                                                    errors += "sectorul e incorect"
                                                    parteInserted = True
                                                Else
                                                    errors += ", sectorul e incorect"
                                                End If
                                            End If
                                        Catch ex As Exception
                                            If parteInserted = False Then
                                                errors += "sectorul e incorect"
                                                parteInserted = True
                                            Else
                                                errors += ", sectorul e incorect"
                                            End If
                                        End Try
                                    ElseIf comuna.Length > 45 Then
                                        If parteInserted = False Then
                                            errors += "comuna depăşeşte 45 caractere"
                                            parteInserted = True
                                        Else
                                            errors += ", comuna depăşeşte 45 caractere"
                                        End If
                                    Else
                                        sector = "com. " + comuna
                                    End If
                                End If
                                'cod_postal verificare
                                If cod_postal.Length > 10 Then
                                    If parteInserted = False Then
                                        errors += "codul poştal depăşeşte 10 caractere"
                                        parteInserted = True
                                    Else
                                        errors += ", codul poştal depăşeşte 10 caractere"
                                    End If
                                End If
                                'strada verificare
                                If strada.Length = 0 Then
                                    If parteInserted = False Then
                                        errors += "nu aţi introdus strada"
                                        parteInserted = True
                                    Else
                                        errors += ", nu aţi introdus strada"
                                    End If
                                ElseIf strada.Length > 50 Then
                                    If parteInserted = False Then
                                        errors += "strada depăşeşte 50 caractere"
                                        parteInserted = True
                                    Else
                                        errors += ", strada depăşeşte 50 caractere"
                                    End If
                                End If
                                'bloc verificare
                                If bloc.Length > 10 Then
                                    If parteInserted = False Then
                                        errors += "bl. depăşeşte 10 caractere"
                                        parteInserted = True
                                    Else
                                        errors += ", bl. depăşeşte 10 caractere"
                                    End If
                                End If
                                'numar verificare
                                If numar.Length > 10 Then
                                    If parteInserted = False Then
                                        errors += "nr. depăşeşte 10 caractere"
                                        parteInserted = True
                                    Else
                                        errors += ", nr. depăşeşte 10 caractere"
                                    End If
                                End If
                                'scara verificare
                                If scara.Length > 10 Then
                                    If parteInserted = False Then
                                        errors += "sc. depăşeşte 10 caractere"
                                        parteInserted = True
                                    Else
                                        errors += ", sc. depăşeşte 10 caractere"
                                    End If
                                End If
                                'etaj verificare
                                If etaj.Length > 10 Then
                                    If parteInserted = False Then
                                        errors += "et. depăşeşte 10 caractere"
                                        parteInserted = True
                                    Else
                                        errors += ", et. depăşeşte 10 caractere"
                                    End If
                                End If
                                'apartament verificare
                                If apartament.Length > 10 Then
                                    If parteInserted = False Then
                                        errors += "ap. depăşeşte 10 caractere"
                                        parteInserted = True
                                    Else
                                        errors += ", ap. depăşeşte 10 caractere"
                                    End If
                                End If
                            End If
                        End If
                    End If
                    ' A rejected row goes to divError and to the report. An accepted row is
                    ' written as "inserat" in the report and becomes a Parte.
                    If parteInserted = True Then
                        Me.divError.InnerHtml += informatiiParte + errors + ".</br>"
                        _errorFileContent += errors
                    Else
                        _errorFileContent += "inserat"
                        ' If data is correct insert it into the database
                        ' If localitate is 'Bucuresti',
                        '  adresa = "<localitate>, <sector>, <strada>, nr. <nr>,
                        '  bl. <bloc>, sc. <scara>, et. <etaj>, ap. <apartament>"
                        ' For Bucuresti the Localitate must be 'BUCURESTI'.
                        ' For Bucuresti if Comuna/Sector is present it must be only
                        ' one char from '1' to '6'.
                        ' For other cities 'comuna/sector' will be displayed
                        ' with 'com.' in the 'adresa' field
                        If localitate.ToUpper = "BUCURESTI" Then
                            adresa = localitate
                            If comuna.Length > 0 Then
                                adresa += ", " + sector
                            End If
                        Else
                            adresa = sector
                            If localitate.Length > 0 Then
                                If adresa.Length > 0 Then
                                    adresa += ", " + localitate
                                Else
                                    adresa = localitate
                                End If
                            End If
                        End If
                        If strada.Length > 0 Then
                            If adresa.Length = 0 Then
                                adresa = strada
                            Else
                                adresa += ", " + strada
                            End If
                        End If
                        If numar.Length > 0 Then
                            If adresa.Length = 0 Then
                                adresa = "nr. " + numar
                            Else
                                adresa += ", nr. " + numar
                            End If
                        End If
                        If bloc.Length > 0 Then
                            If adresa.Length = 0 Then
                                adresa = "bl. " + bloc
                            Else
                                adresa += ", bl. " + bloc
                            End If
                        End If
                        If scara.Length > 0 Then
                            If adresa.Length = 0 Then
                                adresa = "sc. " + scara
                            Else
                                adresa += ", sc. " + scara
                            End If
                        End If
                        If etaj.Length > 0 Then
                            If adresa.Length = 0 Then
                                adresa = "et. " + etaj
                            Else
                                adresa += ", et. " + etaj
                            End If
                        End If
                        If apartament.Length > 0 Then
                            If adresa.Length = 0 Then
                                adresa = "ap. " + apartament
                            Else
                                adresa += ", ap. " + apartament
                            End If
                        End If
                        If cod_postal.Length > 0 Then
                            If adresa.Length = 0 Then
                                adresa = "cod postal " + cod_postal
                            Else
                                adresa += ", cod postal " + cod_postal
                            End If
                        End If
                        ' Tara is appended only when it differs from "ROMANIA", compared in upper
                        ' case.
                        If tara.Length > 0 And tara.ToUpper() <> "ROMANIA" Then
                            If adresa.Length = 0 Then
                                adresa = tara
                            Else
                                adresa += ", " + tara
                            End If
                        End If

                        ' A new Parte is made for each accepted row, so each list entry is a
                        ' separate object even though the field _parte is reused.
                        _parte = New Parte()
                        _parte.Id_dosar = _id_dosar
                        _parte.Nume = parte_nume_complet
                        _parte.Id_tipcalitateparte = idx_tipcalitate_proc_curenta
                        _parte.Id_tipclass_fond = idx_tip_classa

                        ' Pf_nume receives nume for every type, while prenume and the initial are
                        ' set only for PERSOANA_FIZICA rows.
                        _parte.Parte_detalii.Pf_nume = parte_nume
                        If idx_tiporganizatieparte = PERSOANA_FIZICA Then
                            _parte.Parte_detalii.Pf_prenume = pf_prenume
                            If pf_initiala.Length > 0 Then
                                _parte.Parte_detalii.Pf_initiala = pf_initiala
                            End If
                        End If
                        _parte.Parte_detalii.Id_tiporganizatieparte = idx_tiporganizatieparte

                        ' The earlier calitate values are stored as text, not ids: "P1 - P2" when
                        ' both are filled, or just P1 alone. A second value with an empty first
                        ' one is not stored.
                        If tip_calitate_proc_anterioara.Length > 0 Then
                            If tip_calitate_proc_anterioara2.Length > 0 Then
                                _parte.Completare_tipcalitateparte = tip_calitate_proc_anterioara + " - " + tip_calitate_proc_anterioara2
                            Else
                                _parte.Completare_tipcalitateparte = tip_calitate_proc_anterioara
                            End If
                        End If

                        ' These flags are stored only when filled. The conversions cannot fail
                        ' here, because an accepted row has already passed the numeric checks on
                        ' the same values.
                        If este_domiciliu.Length > 0 Then
                            _parte.Adresa.Este_domiciliu = Convert.ToBoolean(Convert.ToInt32(este_domiciliu))
                        End If

                        If se_emit_citatii.Length > 0 Then
                            _parte.Adresa.Se_emit_citatii = Convert.ToBoolean(Convert.ToInt32(se_emit_citatii))
                        End If

                        ' Tip_adresa becomes 0 when the postal flag is blank or non-zero. The
                        ' unknown flag is applied after it, so a non-zero unknown flag ends at 2;
                        ' the earlier checks keep both flags from being non-zero together.
                        If adresa_postala.Length = 0 OrElse Convert.ToBoolean(Convert.ToInt32(adresa_postala)) Then
                            _parte.Adresa.AdresaDetalii.Tip_adresa = 0
                        End If

                        If necunoscut.Length > 0 AndAlso Convert.ToBoolean(Convert.ToInt32(necunoscut)) Then
                            _parte.Adresa.AdresaDetalii.Tip_adresa = 2
                        End If

                        ' Only a postal address (0) gets the tara, judeţ and detail fields and the
                        ' composed adresa. Any other type gets an empty adresa text.
                        Select Case _parte.Adresa.AdresaDetalii.Tip_adresa.Value
                            Case 0
                                _parte.Adresa.AdresaDetalii.Id_tara = GetIDFromDictionary(tara, dictTipTara)
                                ' Id_judet is set only for "romania", matched in lower case as in
                                ' the checks.
                                If tara.ToLower = "romania" Then
                                    _parte.Adresa.Id_judet = GetIDFromDictionary(judet, dictTipJudet)
                                End If
                                ' Sector stores comuna as typed, such as "3", not the "sector 3"
                                ' text used in adresa.
                                _parte.Adresa.AdresaDetalii.Localitate = localitate
                                If comuna.Length > 0 Then
                                    _parte.Adresa.AdresaDetalii.Sector = comuna
                                End If
                                If cod_postal.Length > 0 Then
                                    _parte.Adresa.AdresaDetalii.Cod_postal = cod_postal
                                End If
                                _parte.Adresa.AdresaDetalii.Strada = strada
                                If bloc.Length > 0 Then
                                    _parte.Adresa.AdresaDetalii.Bloc = bloc
                                End If
                                If apartament.Length > 0 Then
                                    _parte.Adresa.AdresaDetalii.Apartament = apartament
                                End If
                                If numar.Length > 0 Then
                                    _parte.Adresa.AdresaDetalii.Numar = numar
                                End If
                                If scara.Length > 0 Then
                                    _parte.Adresa.AdresaDetalii.Scara = scara
                                End If
                                If etaj.Length > 0 Then
                                    _parte.Adresa.AdresaDetalii.Etaj = etaj
                                End If
                                _parte.Adresa.Adresa = adresa
                            Case Else
                                _parte.Adresa.Adresa = ""
                        End Select

                        ' Insertion waits until both sheets are read, and StartInserting then
                        ' sends the whole list at once.
                        _partes.Add(_parte)
                    End If
                    ' Closes the report row opened before the checks, for accepted and rejected
                    ' rows alike.
                    _errorFileContent += "</td></tr>"
                End If
            End While
        Catch ex As Exception
            ' Any exception, including a missing column, leaves the loop and reaches
            ' StartInserting's Catch.
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Runs one import. It loads the five lookups once, reads the "parte fizica" and then the
    ''' "parte juridica" sheet through AddPartes, inserts every accepted party, and builds the
    ''' report. It relies on GetPostedFile having set ExcelConnection and _uploadedFileName earlier
    ''' in the same request. Any exception lands in the Catch, which deletes the upload and shows
    ''' the message. Insert comes only after both sheets are read, so a failure while reading
    ''' inserts nothing.
    ''' </summary>
    Private Sub StartInserting()
        Dim dictTipCalitate As Dictionary(Of String, Integer) = GetDictionary(TipCategorieCaz())
        Dim dictTipClassa As Dictionary(Of String, Integer) = GetDictionary(TipClassa())
        Dim dictTipParte As Dictionary(Of String, Integer) = GetDictionary(TipParte())
        Dim dictTipTara As Dictionary(Of String, Integer) = GetDictionary(TipTara())
        Dim dictTipJudet As Dictionary(Of String, Integer) = GetDictionary(TipJudet())
        ' Reset so that the list and the report hold only this upload.
        _partes.Clear()
        _errorFileContent = ""
        Dim oleConnection As OleDbConnection
        Try
            ' Mono's System.Data has no OleDb: its OleDbConnection throws when made and again when the
            ' collector finalizes it, which ends the server's process. Under Mono the import says so.
            If Type.GetType("Mono.Runtime") IsNot Nothing Then Throw New NotSupportedException("Fişierul Excel nu poate fi citit: serverul nu are OleDb (Microsoft.Jet.OLEDB.4.0).")
            ' ExcelConnection comes from GetPostedFile, and btnImport_Click calls this method only
            ' after that method succeeds.
            oleConnection = New OleDbConnection(ExcelConnection)
            oleConnection.Open()

            'The selected table
            Dim oleCommand As New OleDbCommand("SELECT * FROM [parte fizica$]", oleConnection)

            'Use a data reader to fetch the excel data
            Dim oleDataReader As OleDbDataReader = oleCommand.ExecuteReader()

            ' With the Jet provider, a "$" suffix in the FROM clause names a worksheet, so a
            ' workbook without a sheet of this exact name throws before any row is read.
            AddPartes("Parte fizica", oleDataReader, dictTipCalitate, dictTipClassa, dictTipParte, dictTipTara, dictTipJudet)
            ' The first reader is closed before the second command runs on the same connection.
            oleDataReader.Close()

            Dim oleCommand2 As New OleDbCommand("SELECT * FROM [parte juridica$]", oleConnection)

            oleDataReader = oleCommand2.ExecuteReader()

            ' Each row keeps its own 'Tip parte' value, so either sheet may hold any type as long
            ' as its columns exist.
            AddPartes("Parte juridica", oleDataReader, dictTipCalitate, dictTipClassa, dictTipParte, dictTipTara, dictTipJudet)
            oleDataReader.Close()
            oleConnection.Close()

            ' Called even when no row passed.
            _parteController.Insert(_partes)

            ' The success message appears only when at least one party was accepted; rejected rows
            ' have already filled divError.
            If _partes.Count > 0 Then
                DisplayInfo()
            End If

            ' Shows divError when AddPartes wrote any row message into it.
            DisplayError()
            ' The upload is removed right after reading, so it does not stay on disk after the
            ' import.
            My.Computer.FileSystem.DeleteFile(Server.MapPath("~/" + _uploadedFileName))
            ' The rows collected by AddPartes become one bordered table. The header built below
            ' (user, time, numar_national, departament name, file name) is placed before it, with
            ' each line ended by "<br />" so the text export can turn it into line breaks.
            _errorFileContent = "<table border=1>" + _errorFileContent + "</table>"
            Dim strFileExtra As String = "Utilizator: " & HttpUtility.HtmlEncode(Convert.ToString(Session("nume_user"))) & "<br />Data: " & Format(Now, "d MMM yyyy HH:mm")
            Dim numarDosar As String = SqlHelper.ExecuteScalar(connectionStr, System.Data.CommandType.Text, "select numar_national from v_Dosar where id_dosar=" & _id_dosar).ToString()
            Dim unitateJust As String = CStr(SqlHelper.ExecuteScalar(connectionStr, System.Data.CommandType.Text, "select nume from v_Departament where id_departament in (select id_departament from v_Dosar where id_dosar=" & _id_dosar & ")"))
            strFileExtra = strFileExtra + "<br />Dosar: " + HttpUtility.HtmlEncode(numarDosar) + "<br />Departament: " + HttpUtility.HtmlEncode(unitateJust)
            ' The report shows the client's base name plus ".xls"; "a_b_<session id>.xls" is
            ' listed as "a_b.xls".
            strFileExtra = strFileExtra + "<br />Nume fisier: " + HttpUtility.HtmlEncode(_uploadedFileName.Substring(0, _uploadedFileName.LastIndexOf("_")) + ".xls") + "<br />"
            _errorFileContent = strFileExtra + _errorFileContent

            'Divert to session
            Session.Item("errorFileContent") = _errorFileContent
        Catch ex As Exception
            ' Closes the workbook connection when one was created, then deletes the upload as on
            ' the success path.
            If oleConnection IsNot Nothing Then oleConnection.Close()
            My.Computer.FileSystem.DeleteFile(Server.MapPath("~/" + _uploadedFileName))
            ' Replaces any row messages already in divError with the encoded exception text. The
            ' session report stays the empty string set by btnImport_Click, so Page_PreRender
            ' hides the report buttons.
            divError.InnerHtml = HttpUtility.HtmlEncode(ex.Message)
            DisplayError()
        End Try

    End Sub

    ''' <summary>
    ''' Formats the local resource "InvalidData" with the row number and a field name into divError
    ''' and shows it.
    ''' </summary>
    Private Sub DisplayError(ByVal rowCount As Integer, ByVal what As String)

        divError.InnerHtml = String.Format(Me.GetLocalResourceObject("InvalidData").ToString(), rowCount, what)
        divError.Visible = True

    End Sub

    ''' <summary>
    ''' divError is shown only when some step has put text in it.
    ''' </summary>
    Private Sub DisplayError()

        divError.Visible = divError.InnerHtml.Length > 0

    End Sub

    Private Sub DisplayInfo()
        divInfo.InnerHtml = Me.GetLocalResourceObject("BulkInsertOk").ToString()
        divInfo.Visible = True

    End Sub

    ''' <summary>
    ''' Empties both message areas on a first load and leaves their visibility as it is.
    ''' </summary>
    Private Sub ClearMessages()
        divError.InnerHtml = String.Empty
        divInfo.InnerHtml = String.Empty
    End Sub

#End Region

#Region "Import"

    ''' <summary>
    ''' Resets every output and the session report first, so a rejected file or a failed import
    ''' leaves no report from an earlier run. StartInserting runs only when GetPostedFile has saved
    ''' the file.
    ''' </summary>
    Protected Sub btnImport_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnImport.Click
        divError.InnerHtml = ""
        divOutput.InnerHtml = ""
        divInfo.Visible = False
        Session("errorFileContent") = ""
        If GetPostedFile() Then
            StartInserting()
        End If
    End Sub

    ''' <summary>
    ''' Sends the template workbook whose virtual path is stored under the appSettings key
    ''' "importParteFilePath". An empty setting does nothing.
    ''' </summary>
    Protected Sub btnDownloadFile_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnDownloadFile.Click
        ' From the web.config file read the path 
        'to the file 
        Dim filePath As String = ConfigurationManager.AppSettings("importParteFilePath").ToString()
        If filePath.Length > 0 Then
            Dim file As New FileInfo(Server.MapPath(filePath))
            If file.Exists Then

                ' Clear the content of the response 
                Response.Clear()

                ' LINE1: Add the file name and attachment, 
                ' which will force the open/cancel/save 
                ' dialog to show, to the header 

                ' LINE2: Add the file size to the header 

                ' LINE3: Set the HTTP content type 

                ' LINE4 :Write the file to HTTP output 
                ' stream 

                Response.AddHeader("Content-Disposition", "attachment; filename=" + file.Name)
                ' The file is sent as a generic binary attachment; Response.End then stops the
                ' page, so no page markup is appended to it.
                Response.AddHeader("Content-Length", file.Length.ToString())
                Response.ContentType = "application/octet-stream"
                Response.WriteFile(file.FullName)

                ' End the page

                Response.End()
            Else
                ' Shown when the configured path has no file on this server.
                divError.InnerHtml = "Fişierul nu există pe server."
                DisplayError()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shows the stored report as HTML. Cell values were encoded when the report was built, so they
    ''' appear as plain text.
    ''' </summary>
    Protected Sub btnErrorListHTML_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnErrorListHTML.Click
        divOutput.InnerHtml = CStr(Session("errorFileContent"))
    End Sub

    ''' <summary>
    ''' Sends the stored report as a UTF-8 text file; for the upload "a_b.xls" the file is named
    ''' "ListaErori_a_b.txt".
    ''' </summary>
    Protected Sub btnErrorListTXT_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnErrorListTXT.Click
        Page.Response.Clear()
        Page.Response.Buffer = True
        Page.Response.AddHeader("Content-Disposition", "attachment; filename=ListaErori_" & Session("uploadedFileName") & ".txt")
        Page.Response.ContentType = "text/plain"
        Page.Response.ContentEncoding = System.Text.Encoding.UTF8
        Page.Response.Charset = ""
        Page.EnableViewState = False
        ' The replacements turn the HTML into lines: "<br />" and the table start, end and row
        ' boundaries become CRLF, and each cell boundary becomes a tab plus "|  ". HtmlDecode then
        ' restores the encoded user text. A row "<tr><td>Parte
        ' fizica</td><td>A</td><td>R</td><td>inserat</td></tr>" becomes its own line: "Parte
        ' fizica", a tab and "|  A", and so on.
        Page.Response.Write(HttpUtility.HtmlDecode(Session("errorFileContent").ToString().Replace("<br />", Chr(13) & Chr(10)).Replace("<table border=1><tr><td>", Chr(13) & Chr(10)).Replace("</td></tr></table>", Chr(13) & Chr(10)).Replace("</td><td>", Chr(9) & "|  ").Replace("</td></tr><tr><td>", Chr(13) & Chr(10))))
        ' Ends the response so that no page markup follows the text.
        Page.Response.End()
    End Sub

#End Region

End Class 'BulkParte
