' Base class for the application's web pages. On load it resolves the current page name and checks
' the login. It picks up the ADODB connection held in session, builds either the admin header or
' the department handling, restores or creates the session-wide parameter object, and caches
' case-material and appeal-status ids from session into fields. Derived pages then use its
' helpers: a permission check that ends the response on refusal, case classification by querying
' v_dosar, scalar and reader queries through SqlHelper, tolerant parsing of request parameters,
' and HTML-encoded messages written into controls found by a recursive walk of the control tree.
' The constructor reads both named connection strings from configuration, so a missing entry fails
' page construction.
Imports System.Data
Imports System
Imports System.Data.Sql
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
Imports System.Drawing
Imports System.Configuration
Imports ECRIS.Comm.Remoting.ClientComm
Imports ECRIS.Court.Entities
Imports Microsoft.Office.Interop.Word
Imports Microsoft.ApplicationBlocks.Data
Imports ECRIS.Court.BusinessLogic
Imports DataTransferUtilities.ClientExtension
Imports Page = System.Web.UI.Page
Imports System.Web
Imports System.Reflection
Imports System.Web.UI

Partial Public Class PageBase
    Inherits System.Web.UI.Page

#Region "References to ECRISArhiv"

    ''' <summary>
    ''' Fixed numeric identifiers for derived pages. As Const values they are compiled into each
    ''' caller, so changing one means rebuilding every page that references it.
    ''' </summary>
    Public Const ID_CERERE_PRIVIND_INTERCEPTARI_SI_INREGISTRARI_AUDIOVIDEO As Integer = 2720
    Public Const ID_CERERE_PRIVIND_EFECTUAREA_DE_PERCHEZITII As Integer = 2730

#End Region


#Region "Starea Dosarului"

    ''' <summary>
    ''' Folosit pt definirea cereri de drept CIVIL.
    ''' Trebuie sa existe un rand in tabela "tblStare" ptr fiecare cerere (Starile unui Dosar)
    ''' </summary>
    Public Const ID_supravegherea_tehnică As Integer = 2681
    ''' <summary>
    ''' The values are not contiguous, so they cannot be treated as a range or iterated with a loop
    ''' counter.
    ''' </summary>
    Public Const ID_confirmare_supraveghere_tehnica As Integer = 2691
    Public Const ID_prelungire_supraveghere_tehnica As Integer = 2701
    Public Const ID_retinerea_trimiterilor_postale As Integer = 2706
    Public Const ID_predarea_trimiterilor_postale As Integer = 2711
    Public Const ID_perchezitionarea_trimiterilor_postale As Integer = 2721
    Public Const ID_obtinere_date_comunicari_electronice As Integer = 2731
    Public Const ID_obtinere_date_financiare As Integer = 2741
    ''' <summary>
    ''' [Cahier de documentare]
    ''' Conservarea şi transmiterea datelor privind traficul şi localizarea,
    ''' precum şi trecerea în revistă a datelor reţinute
    ''' </summary>
    Public Const ID_conservare_transmitere_date As Integer = 2744

    Public Const ID_perchezitie As Integer = 2746
    Public Const ID_perchezitie_informatica As Integer = 3053

    'Causes related to "app_sinteza_cauza.asp" page
    Public Const ID_adoptie As Integer = 5450
    Public Const ID_deschidere_procedura_adoptie As Integer = 5490
    Public Const ID_incredintare_pentru_adoptie As Integer = 5530
    Public Const ID_plasament As Integer = 5600
    Public Const ID_plasament_de_urgenta As Integer = 5610

    Public Const ID_prelungire_incredintare_pentru_adoptie As Integer = 5617
    Public Const ID_punere_sub_interdictie As Integer = 5618
    Public Const ID_revocare_incredintare_pentru_adoptie As Integer = 5672

#End Region

#Region "Actiuni si butoane"

    Private id_dosar_, id_lucrare_ As Object

    ''' <summary>
    ''' Action keys compared with the requested operation. They are kept separate from the display
    ''' captions below, which carry padding and diacritics.
    ''' </summary>
    Public Const act_ListSel_ As String = "ListSel"
    Public Const act_Adauga_ As String = "adauga"
    Public Const act_Modifica_ As String = "modifica"
    Public Const act_Sterge_ As String = "sterge"
    Public Const act_Cauta_ As String = "cauta"

    ''' <summary>
    ''' Captions are padded with spaces, so any comparison with a posted button value must use these
    ''' exact constants rather than trimmed text.
    ''' </summary>
    Public Const btn_Adauga_ As String = " Adaugă "
    Public Const btn_Modifica_ As String = " Modifică "
    Public Const btn_Sterge_ As String = " Şterge "
    Public Const btn_Cauta_ As String = " Caută "
    Public Const btn_Cancel_ As String = " Abandon "
    Public Const btn_Ok_ As String = "   OK   "

    ''' <summary>
    ''' The logger is keyed by the declaring type found through reflection, so every derived page
    ''' logs under this base class's name.
    ''' </summary>
    Private Shared ReadOnly logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

#End Region

    ''' <summary>
    ''' Defaults to False, so a page that never sets the property is treated as unauthorised by
    ''' libSecurity_check.
    ''' </summary>
    Private _security_user_is_authorised As Boolean

    Public Property security_user_is_authorised() As Boolean
        Get
            Return _security_user_is_authorised
        End Get
        Set(ByVal value As Boolean)
            _security_user_is_authorised = value
        End Set
    End Property

    Protected ReadOnly Property IsHCCJInstallation() As Boolean
        Get
            ' Or evaluates both comparisons. A missing session entry compares as zero under late
            ' binding, so the result is False.
            Return Session("id_institutie_curenta") = 839 Or Session("id_institutie_curenta") = 1
        End Get
    End Property

    ' the installation is a CYLALIA one when the master config says so (este_instalare_CYLALIA = 1)
    Protected ReadOnly Property IsCYLALIAInstallation() As Boolean
        Get
            ' Reads the master configuration on every access without caching. Any value other than
            ' 1 gives False.
            Return Utilities.GetMasterConfigParameterINT("este_instalare_CYLALIA") = 1
        End Get
    End Property


#Region "Private Classes"


    ''' <summary>
    ''' Public fields are shared mutable state for derived pages. A page instance is created per
    ''' request, so these values live for one request only.
    ''' </summary>
    Public Query As String
    Public tbl As CTable
    Public order_by As Object
    Public QueryCount As Object
    Public count As Integer
    Public pos, sort_col, sort_asc, show As Object
    Public ShowNavigate As Boolean
    Public cmd_str, PageTitle, PageLink As String ' web page navigation link and page title

    Public id_dosar__local, id_tipobiect As Object
    ''' <summary>
    ''' SetBrowserTitle uses this prefix, with or without a page-specific title appended.
    ''' </summary>
    Public PageTitlePrefix As String = "ECRIS 2007 Courts [Contoso Systems]"
    Public PageTitleProgReference As String = "Produs de Contoso Systems 2007"
    Public Filtru As Object, Nr As CNrDosar

    ' security section
    Public mesaj_permisiuni As String
    ''' <summary>
    ''' Result code that libSecurity_check uses to pick the refusal text. It must be set before that
    ''' check runs.
    ''' </summary>
    Public retval__ As Integer
    Public pagina_curenta_temp As Object
#End Region

#Region "Security Parameters"
    Public id_institutie As Object
    Public actiune As String = String.Empty
    Public actiune__ As String = String.Empty
    Public id_interface As Object
    Public security_loaded As Object
#End Region

#Region "Standard Vars"
    ''' <summary>
    ''' sql_dosar is replaced on every call to IsPenalCaseInAppealInCassation or
    ''' IsCivilCaseInAppeal.
    ''' </summary>
    Public sql, sql_dosar As CSQL
    Public Const TBLPref As String = "table_"
    Public pagina_referer As String
    Public user_is_authorised As Boolean
    Public cmd As CStoredProc
    ''' <summary>
    ''' OnLoad assigns this from the session key "conexiune", which ConnectToDB fills. It stays
    ''' Nothing if no connection was opened earlier in the session.
    ''' </summary>
    Public database_conn As ADODB.Connection
    Public pagina_curenta, tip_raport As Object
    ''' <summary>
    ''' The constructor fills Days with fixed month lengths, and February is always 28.
    ''' </summary>
    Public titlu, choice, Days, str_date As Object
    Public lenstr, eroare_nr, eroare_msg As Object
    Public nume_fisier As Object
#End Region

    Public Menu As FMenu
    Public id_tipcategoriecaz As Object

    Public sql_cnt As CSQL
    Public sql_temp As CSQL
    Public noerror As Object
    Public str_sql As String
    Public id_sedinta, ordine As Object, idx As Integer, id_complet As Object, sir As Object, car As Object, nume As Object
    Public id_tiptermen As Object
    Private wh As Object
    Public dosar_nr As Object 'globbbal

    Protected connectionStr As String
    Protected connectionStrArchive As String

    ''' <summary>
    ''' Overridable because GetScalarValue and IsDossierAssosiated read through this property.
    ''' ConnectToDB reads the field directly, so an override does not change the ADODB connection.
    ''' </summary>
    Public Overridable ReadOnly Property ConnectionString() As String
        Get
            Return connectionStr
        End Get
    End Property

    ''' <summary>
    ''' ConnectToArhiveDB uses the archive string. It is separate from the main string so the two
    ''' databases can live on different servers.
    ''' </summary>
    Public ReadOnly Property ConnectionStringArchive() As String
        Get
            Return connectionStrArchive
        End Get
    End Property

    Public ReadOnly Property ApplicationVirtualFolder() As String
        Get
            ' ApplicationPath is "/" at a site root and is mapped to an empty string. Appending
            ' "/x.aspx" then gives "/x.aspx" at the root and "/app/x.aspx" under a virtual folder,
            ' with no doubled slash.
            Dim appPath As String = Request.ApplicationPath
            If appPath.Equals("/") Then
                Return String.Empty
            Else
                Return appPath
            End If
        End Get
    End Property

    Public ReadOnly Property ApplicationPhysicalPath() As String
        Get
            ' Mapping goes through the current Request, so this is only usable while a request is
            ' being processed.
            Return Request.MapPath(ApplicationVirtualFolder)
        End Get
    End Property

    ''' <summary>
    ''' Depends on security_user_is_authorised and retval__ being set beforehand. On refusal the
    ''' code is mapped to a message, for example 105 gives the department text and any unlisted code
    ''' such as 0 gives the generic text. The message is shown and logged, and Response.End stops
    ''' the rest of the page from running.
    ''' </summary>
    Public Sub libSecurity_check()
        If Not security_user_is_authorised Then

            Select Case retval__
                Case 100
                    mesaj_permisiuni = "Nu aveţi permisiunea de a accesa această interfaţă <br />sau de a efectua operaţia curentă"
                Case 103
                    mesaj_permisiuni = "Această interfaţă nu a fost identificată în modelul de securitate stabilit"
                Case 105
                    mesaj_permisiuni = "Nu aveţi permisiuni de access <br />în cadrul departamentului/compartimentului curent"
                Case 200
                    mesaj_permisiuni = "Nu aveţi permisiunea de a efectua această operaţie"
                Case 11
                    mesaj_permisiuni = "Nu aveţi permisiuni de acces pentru dosarul curent <br />sau materia juridică a acestuia şi/sau operaţia curentă"
                Case Else
                    mesaj_permisiuni = "Nu aveţi permisiuni de acces în interfaţa curentă"
            End Select

            ' Showing and logging must come before Response.End, because nothing after it executes
            ' on this request.
            Security_Check.ShowSecurityChechMessage(mesaj_permisiuni, retval__, Page)

            Security_Check.LogOperation(Page)
            Response.End()
        Else
            ' Access that is granted is logged too, so every check leaves a log entry whatever its
            ' outcome.
            mesaj_permisiuni = "Acces permis."
            Security_Check.LogOperation(Page)
        End If
    End Sub
    ''' <summary>
    ''' Delegates to the Boolean overload with False.
    ''' </summary>
    Public Sub libSecurity_load()
        libSecurity_load(False)
    End Sub
#Region "Initializations"
    Protected Overloads Overrides Sub OnLoad(ByVal e As EventArgs)
        pagina_curenta = GetCurrentPageName()

        Utilities.CheckUserLoginStatus(Me)

        ' CType of a missing session entry yields Nothing rather than an error, so later database
        ' use must cope with no connection.
        database_conn = CType(Session("conexiune"), ADODB.Connection)
        ' Exactly one branch runs: admin pages get their header, and all other pages go through
        ' department handling.
        If Utilities.IsAdminPage(Me) Then
            GenerateAdminHeader()
        Else
            ChangeDepartment()
        End If

        ' The object is created once per session and shared by reference, so changes made by one
        ' page persist for later pages in the same session.
        If IsNothing(Session("SessionParameters")) Then
            Me._sessionParameters = New clPageSessionParameters
            Session("SessionParameters") = Me._sessionParameters
        Else
            Me._sessionParameters = CType(Session("SessionParameters"), clPageSessionParameters)
        End If

        ' Values are copied into fields on each load. Before OnLoad runs, the four material and
        ' status properties read 0.
        Me._penalMaterial = Utilities.GetValueAsInt(Session("_penalMaterial"))
        Me._civilMaterial = Utilities.GetValueAsInt(Session("_civilMaterial"))
        Me._appealStatus = Utilities.GetValueAsInt(Session("_appealStatus"))
        Me._appealInCassationStatus = Utilities.GetValueAsInt(Session("_appealInCassationStatus"))

        ' The base OnLoad is called last so the page's Load handlers run only after all state
        ' above is in place.
        MyBase.OnLoad(e)
    End Sub
#End Region

#Region "Material caz civil/penal"

    Private _civilMaterial As Integer
    Private _penalMaterial As Integer
    Private _appealStatus As Integer
    Private _appealInCassationStatus As Integer

    Public ReadOnly Property CivilMaterial() As Integer
        Get
            Return _civilMaterial
        End Get
    End Property

    Public ReadOnly Property PenalMaterial() As Integer
        Get
            Return _penalMaterial
        End Get
    End Property

    Public ReadOnly Property AppealStatus() As Integer
        Get
            Return _appealStatus
        End Get
    End Property

    Public ReadOnly Property AppealInCassationStatus() As Integer
        Get
            Return _appealInCassationStatus
        End Get
    End Property

#Region "Session Parameters"

    ''' <summary>
    ''' Same instance as Session("SessionParameters") once OnLoad has run, and Nothing before that.
    ''' </summary>
    Private _sessionParameters As clPageSessionParameters

    Public ReadOnly Property sessionParameters() As clPageSessionParameters
        Get
            Return _sessionParameters
        End Get
    End Property

#End Region


#Region "Febrica numar dosar"

    ''' <summary>
    ''' Connection strings are read from configuration for every page instance. A missing named
    ''' entry makes the lookup return Nothing, and reading its ConnectionString throws.
    ''' </summary>
    Public Sub New()
        Days = New Object() {31, 28, 31, 30, 31, 30, 31, 31, 30, 31, 30, 31}
        connectionStr = ConfigurationManager.ConnectionStrings("ConnectionString").ConnectionString
        connectionStrArchive = ConfigurationManager.ConnectionStrings("ConnectionStringArchive").ConnectionString
    End Sub

    ''' <summary>
    ''' Reads the category and procedural stage of the case from v_dosar. As a side effect it stores
    ''' the category in id_tipcategoriecaz. A NULL stage cannot be converted by CInt and throws.
    ''' </summary>
    Public Function IsPenalCaseInAppealInCassation(ByVal dosar_id As Long) As Boolean
        sql_dosar = New CSQL(Page)
        sql_dosar.OpenX("SELECT id_tipcategoriecaz, id_tipstadiuprocesual FROM v_dosar where id_dosar=" & dosar_id)
        Me.id_tipcategoriecaz = sql_dosar.Da("id_tipcategoriecaz")
        Dim tipStadiuProcesual As Integer = CInt(sql_dosar.Da("id_tipstadiuprocesual"))

        Return Me.IsPenalCaseInAppealInCassation(CInt(Me.id_tipcategoriecaz), tipStadiuProcesual)
    End Function

    Public Function IsPenalCaseInAppealInCassation(ByVal tipCategorieCaz As Integer, tipStadiuProcesual As Integer) As Boolean
        ' Both conditions must hold. For example, if PenalMaterial were 2 and
        ' AppealInCassationStatus 4, then (2, 4) gives True while (2, 3) or (5, 4) give False.
        Return (tipCategorieCaz = PenalMaterial AndAlso AppealInCassationStatus = tipStadiuProcesual)
    End Function

    ''' <summary>
    ''' Same lookup and side effect on id_tipcategoriecaz as the penal variant above.
    ''' </summary>
    Public Function IsCivilCaseInAppeal(ByVal dosar_id As Long) As Boolean
        sql_dosar = New CSQL(Page)
        sql_dosar.OpenX("SELECT id_tipcategoriecaz, id_tipstadiuprocesual FROM v_dosar where id_dosar=" & dosar_id)
        Me.id_tipcategoriecaz = sql_dosar.Da("id_tipcategoriecaz")
        Dim tipStadiuProcesual As Integer = CInt(sql_dosar.Da("id_tipstadiuprocesual"))

        Return Me.IsCivilCaseInAppeal(CInt(Me.id_tipcategoriecaz), tipStadiuProcesual)
    End Function

    Public Function IsCivilCaseInAppeal(tipCategorieCaz As Integer, tipStadiuProcesual As Integer) As Boolean
        ' Any category other than PenalMaterial counts as civil, and the stage is checked against
        ' the literal 3, not AppealStatus. For example, category 5 with stage 3 gives True. If
        ' OnLoad has not run, PenalMaterial is 0, so every non-zero category qualifies.
        Return (tipCategorieCaz <> PenalMaterial AndAlso tipStadiuProcesual = 3)
    End Function
#End Region

    ''' <summary>
    ''' Scans every entry linearly instead of indexing, because keys may be stored in a type other
    ''' than String and late-bound = compares them by value. Returns 0 when nothing matches, which
    ''' cannot be told apart from a stored value of 0.
    ''' </summary>
    Public Function GetIndexFromDossieID(ByVal table As Hashtable, ByVal dossierID As String) As Object
        Dim enumerator As IDictionaryEnumerator
        enumerator = table.GetEnumerator()

        While enumerator.MoveNext
            If enumerator.Key = dossierID Then
                Return enumerator.Value
            End If
        End While

        Return 0
    End Function
    Public Function ConnectToDB() As Object
        Dim conn As ADODB.Connection = CType(CreateObject("ADODB.Connection"), ADODB.Connection)
        ' ConnectionTimeout is in seconds and limits only how long opening the connection may
        ' take.
        conn.ConnectionTimeout = 360
        ' The OLE DB provider is prepended to the configured string, so the configuration entry
        ' carries no provider of its own.
        conn.Open("Provider=SQLOLEDB;" + connectionStr, "", "", -1)
        ' Storing the connection in session lets OnLoad on later requests pick it up as
        ' database_conn.
        Session("conexiune") = conn
        Session("contor_timp") = 1
        Return conn
    End Function

    Public Function ConnectToArhiveDB() As ADODB.Connection
        Dim conn As ADODB.Connection = (CType(CreateObject("ADODB.Connection"), ADODB.Connection))
        conn.ConnectionTimeout = 360
        ' The archive connection is not put in session, so the caller owns it and must close it.
        conn.Open("Provider=SQLOLEDB;" + connectionStrArchive, "", "", -1)
        Return conn
    End Function
    ''' <summary>
    ''' Under late binding, obj = Nothing is also True for values equal to their type's default. For
    ''' example, IsNull(0) and IsNull("") both return True, as well as DBNull and Nothing.
    ''' </summary>
    Public Function IsNull(ByRef obj As Object)
        IsNull = False
        If IsDBNull(obj) OrElse obj = Nothing Then IsNull = True
    End Function
    ''' <summary>
    ''' Returns 0 for anything missing or unparseable. "12" gives 12, while "3.5" passes IsNumeric
    ''' but fails Integer.TryParse and gives 0, and "3000000000" overflows and gives 0.
    ''' </summary>
    Public Function ConvertToInt(ByVal obj As Object)
        Dim ret As Integer = 0
        If Utilities.HasValue(obj, True) AndAlso IsNumeric(obj) Then
            Integer.TryParse(obj.ToString(), ret)
        End If
        Return ret
    End Function

    ' Load the first colum of the first line from the first table returned by the query.
    'Get a single scalar value.
    Public Function GetScalarValue(ByVal query As String) As Object
        ' An empty query returns Nothing without touching the database. DBNull is mapped to
        ' Nothing so callers test a single case, which also covers a query with no rows. Database
        ' errors propagate from this overload.
        If Utilities.IsNullValue(query) Then Return Nothing
        Dim result As Object = Nothing
        Dim conn As String = Me.ConnectionString
        result = SqlHelper.ExecuteScalar(conn, CommandType.Text, query)
        If IsDBNull(result) Then result = Nothing
        Return result
    End Function

    ''' <summary>
    ''' Unlike the plain overload, a SqlException is caught here and yields Nothing, which looks the
    ''' same as a NULL or missing row.
    ''' </summary>
    Public Function GetScalarValue(ByVal query As String, ByVal ParamArray commandParameters() As SqlParameter) As Object
        If Utilities.IsNullValue(query) Then Return Nothing
        Dim result As Object = Nothing
        Dim conn As String = Me.ConnectionString
        Try
            result = SqlHelper.ExecuteScalar(conn, CommandType.Text, query, commandParameters)
        Catch ex As SqlException

        End Try
        If IsDBNull(result) Then result = Nothing
        Return result
    End Function

    ''' <summary>
    ''' Only HasRows is used, so any number of matching rows gives True. The reader is closed before
    ''' returning.
    ''' </summary>
    Public Function IsDossierAssosiated(ByVal dossierID As Long) As Boolean
        Dim isAssosiated As Boolean = False
        Dim result As SqlDataReader = SqlHelper.ExecuteReader(Me.ConnectionString, CommandType.Text,
                                                              String.Format("SELECT id_dosar FROM v_Dosar_Associated WHERE id_dosar={0}", dossierID))
        isAssosiated = result.HasRows
        result.Close()
        Return isAssosiated
    End Function
    ''' <summary>
    ''' Returns 0 when the parameter is missing or not a whole number in Long range, for example
    ''' "abc" or "1.5". This cannot be told apart from an explicit 0.
    ''' </summary>
    Public Function GetParamValueAsLong(ByVal name As String) As Long
        Dim value As Object = GetParamValue(name)
        Dim idValue As Long
        If Utilities.HasValue(value) AndAlso Long.TryParse(value, idValue) Then
            Return idValue
        End If
        Return 0
    End Function
    ''' <summary>
    ''' Same as the Long variant, but values outside Integer range such as "3000000000" also give 0.
    ''' </summary>
    Public Function GetParamValueAsInt(ByVal name As String) As Integer
        Dim value As Object = GetParamValue(name)
        Dim idValue As Integer
        If Utilities.HasValue(value) AndAlso Integer.TryParse(value, idValue) Then
            Return idValue
        End If
        Return 0
    End Function
    ''' <summary>
    ''' Decimal.TryParse uses the thread's current culture, so the accepted decimal separator
    ''' follows that culture.
    ''' </summary>
    Public Function GetParamValueAsDecimal(ByVal name As String) As Decimal
        Dim value As Object = GetParamValue(name)
        Dim idValue As Decimal
        If Utilities.HasValue(value) AndAlso Decimal.TryParse(value, idValue) Then
            Return idValue
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Setati un mesaj de eroare in pagina principala.
    ''' </summary>
    ''' <param name="message">Mesajul de eroare</param>
    Public Function WriteErrorMessage(ByVal message As String) As Boolean
        ' The message is HTML-encoded, wrapped in a div with the CSS class, and appended to
        ' UserMessagesPlaceHolder.Text, so earlier messages on the page are kept.
        Return WriteMessage("mesajEroare", message)
    End Function

    ''' <summary>
    ''' Setati mesaj de eroare
    ''' </summary>
    ''' <param name="message">Mesajul de eroare</param>
    ''' <param name="controlID">ID-ul control-ului unde va fi aplicat mesajul</param>
    ''' <param name="PropertyName">Proprietatea control-ului unde va fi aplicat mesajul</param>
    ''' <returns>Returneaza True daca a fost gasit HMTLContol-ul cu ID-ul "controlID"</returns>
    Public Function WriteErrorMessage(ByVal message As String, ByVal controlID As String, ByVal PropertyName As String) As Boolean
        Return WriteMessage("mesajEroare", message, controlID, PropertyName)
    End Function

    ''' <summary>
    ''' Setati un mesaj de Informare in pagina principala.
    ''' </summary>
    ''' <param name="message">Mesajul de informare</param>
    Public Function WriteInfoMessage(ByVal message As String) As Boolean
        Return WriteMessage("mesajInformare", message)
    End Function

    ''' <summary>
    ''' Setati mesaj de informare
    ''' </summary>
    ''' <param name="message">Mesajul de informare</param>
    ''' <param name="controlID">ID-ul control-ului unde va fi aplicat mesajul</param>
    ''' <param name="PropertyName">Proprietatea control-ului unde va fi aplicat mesajul</param>
    ''' <returns>Returneaza True daca a fost gasit HMTLContol-ul cu ID-ul "controlID"</returns>
    Public Function WriteInfoMessage(ByVal message As String, ByVal controlID As String, ByVal PropertyName As String) As Boolean
        Return WriteMessage("mesajInformare", message, controlID, PropertyName)
    End Function

    ''' <summary>
    ''' Setati un mesaj de Avertizare in pagina principala.
    ''' </summary>
    ''' <param name="message">Mesajul de avertizare</param>
    Public Function WriteAttentionMessage(ByVal message As String) As Boolean
        Return WriteMessage("mesajAvertizare", message)
    End Function

    ''' <summary>
    ''' Returns False and writes nothing if the page has no UserMessagesPlaceHolder. The
    ''' four-argument form falls back to Response.Write instead.
    ''' </summary>
    Private Function WriteMessage(ByVal className As String, ByVal message As String) As Boolean
        Return SetPropertyValue("UserMessagesPlaceHolder", "Text", String.Format("<div class={0}>{1}</div>", className, Server.HtmlEncode(message)), True)
    End Function

    Private Function WriteMessage(ByVal className As String, ByVal message As String, ByVal controlID As String, ByVal PropertyName As String) As Boolean
        ' The fallback writes straight to the response, ahead of the rendered page markup, and
        ' returns False so callers know the target control was missing.
        If Not SetPropertyValue(controlid, propertyname, String.Format("<div class={0}>{1}</div>", className, Server.HtmlEncode(message)), True) Then
            Response.Write(String.Format("<div class={0}>{1}</div>", className, Server.HtmlEncode(message)))
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Depth-first search from the page itself. It returns the first control with that ID in tree
    ''' order, or Nothing.
    ''' </summary>
    Public Function GetControl(ByVal controlID As String) As Control
        Dim control As Control = Nothing
        GetControl(Me, controlID, control)
        Return control
    End Function

    ''' <summary>
    ''' The search recurses only into controls that have children. With duplicate IDs in different
    ''' naming containers, the earliest one in tree order wins.
    ''' </summary>
    Public Function GetControl(ByRef parentCnt As Control, ByVal controlID As String, ByRef returnCNT As Control) As Boolean
        For Each cnt As Control In parentCnt.Controls
            If cnt.ID = controlID Then
                returnCNT = cnt
                Return True
            Else
                If cnt.Controls.Count > 0 Then
                    If GetControl(cnt, controlID, returnCNT) Then
                        Return True
                    End If
                End If
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Empty arguments throw, and the only case that returns False is a control that cannot be
    ''' found. If the control lacks the property, the reflection call raises MissingMethodException;
    ''' the message is then written to the response and True is still returned.
    ''' </summary>
    Private Function SetPropertyValue(ByVal controlID As String, ByVal PropertyName As String, ByVal message As String, ByVal KeepPreviousValue As Boolean) As Boolean
        If String.IsNullOrEmpty(controlID) OrElse String.IsNullOrEmpty(PropertyName) Then
            Throw New ApplicationException("No Control ID or No Property Name provided in method WriteMessage!!")
        End If

        'Gasiti control-ul respectiv va si seta proprietatea sa
        Dim control As Control = GetControl(controlID)
        If control IsNot Nothing Then
            Try
                Dim previousValue As String = ""
                If KeepPreviousValue Then
                    ' With KeepPreviousValue, the current property value is read by reflection and
                    ' the new text is appended. For example, "<div>A</div>" followed by message B
                    ' becomes "<div>A</div><div>B</div>".
                    previousValue = control.GetType().InvokeMember(PropertyName, Reflection.BindingFlags.GetProperty, Nothing, control, Nothing).ToString()
                End If

                previousValue += message
                control.GetType().InvokeMember(PropertyName,
                                               System.Reflection.BindingFlags.SetProperty,
                                               Nothing, control, New Object() {previousValue})
                Return True
            Catch ex As System.MissingMethodException
                Response.Write(message)
                Return True
            End Try
        End If

        Return False
    End Function

    ''' <summary>
    ''' Default target is the InnerHtml of "PageMainTitleDefault". KeepPreviousValue is False, so
    ''' the title replaces the old content instead of being appended.
    ''' </summary>
    Public Function SetPageTitle(ByVal title As String) As Boolean
        Return SetPageTitle(title, "PageMainTitleDefault", "InnerHtml")
    End Function

    Public Function SetPageTitle(ByVal title As String, ByVal containerID As String, ByVal containerProperty As String) As Boolean
        Return SetPropertyValue(containerID, containerProperty, Server.HtmlEncode(title), False)
    End Function

    ''' <summary>
    ''' Page.Header exists only when the page's head element runs at the server. An empty title
    ''' resets the browser title to the prefix alone and returns False.
    ''' </summary>
    Public Function SetBrowserTitle(ByVal title As String) As Boolean
        If Not String.IsNullOrEmpty(title) Then
            Page.Header.Title = PageTitlePrefix & " |>> " & title
            Return True
        End If
        Page.Header.Title = PageTitlePrefix
        Return False
    End Function

    ''' <summary>
    ''' A missing resource key yields Nothing, so ToString throws a NullReferenceException.
    ''' </summary>
    Public Function GetLResource(ByVal key As String) As String
        Return GetLocalResourceObject(key).ToString()
    End Function

    ''' <summary>
    ''' Exposes the protected ViewState publicly so code outside the page class can store values
    ''' that round-trip with the page.
    ''' </summary>
    Public ReadOnly Property _ViewState() As StateBag
        Get
            Return ViewState
        End Get
    End Property
#End Region
End Class
