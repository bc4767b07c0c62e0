' Backs up two SQL Server databases to password-protected .bak files in a configured folder, using
' the login typed on the page. Page_Load reads the folder and password settings and disables the
' button if they are unusable. A valid click runs Backup, which calls BackupDatabase once per
' database. Server messages and errors collect in sbLog, which ends up in ltrLog.
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.IO
Imports ASP

Partial Class AdminBackup
    Inherits PageBase
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Used in seconds both as the script timeout and as the SQL connect timeout, so one run may
    ''' take up to two hours.
    ''' </summary>
    Private Const TimeOut As Integer = 7200

    ''' <summary>
    ''' Holds HTML log text for one request; it is filled by Backup, by InfoMessageHandler and by
    ''' the error branch of BackupDatabase.
    ''' </summary>
    Private sbLog As New System.Text.StringBuilder
    Private _backupFolder As String = ""

    ' parola fisierelor .bak
    Private _backupPassword As String = ""

    Private Const LOG_DATABASE As String = "Ecris_Log"
    Private Const COURTS_DATABASE As String = "ecris_cdms_2007"

    Private Sub InfoMessageHandler(ByVal mySender As Object, ByVal myEvent As SqlInfoMessageEventArgs)
        'search through the collection of errors and extract relevant information
        For Each e As SqlError In myEvent.Errors
            ' Server messages sent while BACKUP runs, such as progress and completion, arrive here
            ' and go into the page log.
            sbLog.AppendLine(e.Message)
        Next
    End Sub

    Protected Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        ' Timeout-ul trebuie sa fie setat in Init pt ca in Load e prea tarziu => eroare
        Server.ScriptTimeout = TimeOut
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The administration's check and log of the request, as its lost markup made them.
        str_date = GetDataAsStringForLogInfo() : LoadAdminSecurity() : CheckAdminSecurity()
        ' A null setting falls into the empty branch and reaches the Throw, as does a folder that
        ' does not exist; only an existing folder leaves through Exit Try.
        Try
            ' intoarce valorile configurate pentru copia de siguranta
            _backupFolder = Utilities.GetMasterConfigParameterSTR("db_backup_location")
            _backupPassword = Utilities.GetMasterConfigParameterSTR("db_backup_password")

            ' verifica parametrii daca exista
            If IsNothing(_backupFolder) OrElse IsNothing(_backupPassword) Then
            ElseIf Directory.Exists(_backupFolder) Then
                ' OK
                Exit Try
            End If
            Throw New ApplicationException("Vă rugăm să definiţi iniţial parametrii pentru copia de siguranţă")
        Catch ex As Exception
            mpMessage.ErrorMessage = ex.Message
            ' Any failure here, including one from reading the settings, blocks the backup until
            ' the settings are fixed.
            btnBackup.Enabled = False
        End Try
    End Sub

    Protected Sub btnBackup_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBackup.Click
        If Me.IsValid Then
            Backup()
        End If
    End Sub

    Private Sub Backup()
        Dim backupFilePath As String
        ' Keeps the configured server and catalog but replaces the credentials with the ones typed
        ' on the page.
        Dim builder As New SqlClient.SqlConnectionStringBuilder(ConnectionString)

        backupFilePath = ""

        builder.UserID = txbUsername.Text
        builder.Password = txbPassword.Text

        builder.ConnectTimeout = TimeOut

        ' -- Copie de siguranta BAZA PRINCIPALA

        backupFilePath = _backupFolder & generateBackupFileName(COURTS_DATABASE)
        sbLog.AppendFormat("<b>Backing up Ecris courts database to {0}</b><br />", backupFilePath)
        ' The file is named after COURTS_DATABASE, but the database backed up is the connection
        ' string's initial catalog.
        BackupDatabase(builder.ConnectionString, builder.InitialCatalog, backupFilePath, _backupPassword)

        ' --- Copie de siguranta BAZA LOG

        backupFilePath = _backupFolder & generateBackupFileName(LOG_DATABASE)
        sbLog.AppendFormat("<b>Backing up Ecris courts Log database to {0}</b><br />", backupFilePath)
        ' This runs even if the first backup failed, because BackupDatabase logs its errors and
        ' does not throw them.
        BackupDatabase(builder.ConnectionString, LOG_DATABASE, backupFilePath, _backupPassword)

        ltrLog.Text = sbLog.ToString.Replace(vbCr, "<br />")
    End Sub

    ''' <summary>
    ''' The name has minute precision, so two runs in the same minute give the same file name.
    ''' </summary>
    Private Function generateBackupFileName(ByVal databaseName As String) As String
        Dim fileName As String = ""

        ' E.g.: ecris_cdms_2007_200807072112.bak
        fileName = databaseName & "_" & DateTime.Now.ToString("yyyyMMddHHmm") & ".bak"

        Return fileName
    End Function

    Private Sub BackupDatabase(ByVal connString As String, ByVal database As String, ByVal backupFilePath As String, ByVal backupPassword As String)
        Dim cmdText As String = "BACKUP DATABASE @database TO DISK=@backupFilePath WITH MEDIAPASSWORD=@backupPassword"

        Dim conn As New SqlConnection(connString)
        Dim cmd As New SqlCommand(cmdText, conn)
        cmd.Parameters.AddWithValue("@database", database)
        cmd.Parameters.AddWithValue("@backupFilePath", backupFilePath)
        cmd.Parameters.AddWithValue("@backupPassword", backupPassword)
        Try
            ' Handler care primeste evenimente Info - e.g. when a backup is completed
            AddHandler conn.InfoMessage, AddressOf InfoMessageHandler

            conn.Open()

            ' ConnectionTimeout returns the 7200 set in Backup, so the BACKUP command gets the
            ' same two hours.
            cmd.CommandTimeout = conn.ConnectionTimeout

            cmd.ExecuteNonQuery()

            conn.Close()

            ' Stergerea handler-ului e necesara pentru a nu acumula handlere nefolositoare
            RemoveHandler conn.InfoMessage, AddressOf InfoMessageHandler
        Catch ex As Exception
            ' Errors are logged as HTML and not rethrown, so the page still renders the log.
            sbLog.AppendLine(String.Format("<span class=""mesajEroare"">{0}</span>", ex.Message))
            Exit Sub
        Finally
            If Not conn Is Nothing AndAlso conn.State <> ConnectionState.Closed Then
                conn.Close()
            End If
        End Try
    End Sub
End Class
