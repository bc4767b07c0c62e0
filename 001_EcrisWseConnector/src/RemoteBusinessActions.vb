' Receives unpacked transfer datasets from probation, detention and prosecutor systems and writes
' them into the court database, mostly through stored procedures run by SqlHelper on connection
' strings read from configuration. Each public Shared method handles one message kind and reads
' row 0 of a named or first table in BodyData.UnpackedDataSet. The prosecutor dossier import is
' the longest path: inside one transaction it creates the dossier, its attachment and its parties,
' marks the Dosar_Transfer row, commits, and then sends an acknowledgement back through
' InitiateDataTransfer. Failures on that path are recorded by ErrorDosarTransfer.
' GetDossierFromCourt answers the reverse request by locating a dossier and building an outgoing
' dataset with CourtXmlHelper.
Imports System.Data.SqlTypes
Imports System.Data.SqlClient
Imports Microsoft.ApplicationBlocks.Data

Imports Main = ECRIS.Court.BusinessLogic
Imports DataTransferUtilities
Imports System.Web.Configuration
Imports System.Configuration
Imports System.IO

Imports System.Reflection
Imports ECRIS.Court.Entities


''' <summary>
''' Holds only Shared members, so no instance state is kept between messages; each handler opens its
''' own connections and reads its own configuration.
''' </summary>
Public Class RemoteBusinessActions
    ''' <summary>
    ''' One logger for the whole class. The prosecutor dossier methods write to it before
    ''' rethrowing, and ProsecutorToCourtError uses it as its only record of a failed update.
    ''' </summary>
    Private Shared ReadOnly log As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    ''' <summary>
    ''' Send the acknowldegment to the source 
    ''' </summary>
    ''' <param name="drSettings"></param>
    ''' <param name="numarNational"></param>
    ''' <param name="idTransfer"></param>
    ''' <remarks></remarks>
    Private Shared Sub Acknowledgement(ByVal drSettings As DataRow, ByVal numarNational As String, ByVal idTransfer As Integer)

        ' Builds a one-row, four-column table in a fresh dataset. The prosecutor side receives it
        ' as the acknowledgement payload for the transfer that has just been committed.
        Dim ds As New DataSet
        Dim dt As New DataTable("Acknowledgement")
        ' The column types are fixed here, so values assigned below are converted to String or
        ' Int32 by the DataTable. A requesterId value that cannot become Int32 fails at
        ' assignment.
        Dim dcNrDosar1 As New DataColumn("nr_dosar1", Type.GetType("System.String"))
        Dim dcNrDosar2 As New DataColumn("nr_dosar2", Type.GetType("System.String"))
        Dim dcRequester As New DataColumn("requesterId", Type.GetType("System.Int32"))
        Dim dcIdTransfer As New DataColumn("idTransfer", Type.GetType("System.Int32"))
        dt.Columns.Add(dcNrDosar1)
        dt.Columns.Add(dcNrDosar2)
        dt.Columns.Add(dcRequester)
        dt.Columns.Add(dcIdTransfer)

        Dim tmpRow As DataRow = dt.NewRow()
        ' nr_dosar1 carries the prosecutor's national number taken from the settings row.
        ' nr_dosar2 carries the number the court produced for the new dossier.
        tmpRow("nr_dosar1") = drSettings("numar_national")
        tmpRow("nr_dosar2") = numarNational
        tmpRow("requesterId") = drSettings("requesterId")
        tmpRow("idTransfer") = idTransfer
        dt.Rows.Add(tmpRow)

        ds.Tables.Add(dt)

        Try
            ' The destination is the settings row's sourceId, so the acknowledgement goes back to
            ' the institution that sent the dossier. The message type string must match what the
            ' receiving side expects.
            InitiateDataTransfer.ToTargetDestination(ds, "Court->Prosecutor:Acknowledgement", drSettings("sourceId").ToString())
        Catch ex As Exception
            ' Any send failure reaches the caller unchanged. By that point the caller has already
            ' committed its transaction.
            Throw
        End Try
    End Sub

#Region " Probation "

#Region " Court "
    ''' <summary>
    ''' Stores a probation evaluation response through EvaluationRequestUpdate. When the payload
    ''' names a document (DocumentID above 0), it also attaches the report bytes to that document as
    ''' a .doc file.
    ''' </summary>
    Public Shared Sub ProbCourt_EvaluationRequestResponse(ByVal BodyData As clBodyData, ByVal MetaData As DataTransferUtilities.clMetaData)
        ' get the connection string from web.config
        Dim strConnectionString As String = System.Configuration.ConfigurationManager.ConnectionStrings("ConnectionString").ConnectionString
        ' All reads below use row 0 of the first table. An empty payload fails with an index
        ' error, which the Catch wraps in ApplicationException.
        With BodyData.UnpackedDataSet
            Try
                Dim returnCode As Integer
                Dim parameters(9) As SqlParameter

                ' This slot receives the procedure's RETURN value. It is read after execution: any
                ' result other than 0 is treated as failure.
                parameters(0) = New SqlParameter("@return_value", SqlDbType.Int, 4, ParameterDirection.ReturnValue, False, CType(0, Byte), CType(0, Byte), String.Empty, DataRowVersion.Default, 0)
                parameters(1) = New SqlParameter("@RequestGUID", SqlDbType.UniqueIdentifier)
                parameters(2) = New SqlParameter("@DateOfResponse", SqlDbType.DateTime)
                parameters(3) = New SqlParameter("@DataPrimirii", SqlDbType.DateTime)
                parameters(4) = New SqlParameter("@SolutionID", SqlDbType.BigInt)
                parameters(5) = New SqlParameter("@Report", SqlDbType.Image)
                parameters(6) = New SqlParameter("@Notes", SqlDbType.Text)
                parameters(7) = New SqlParameter("@SolutionNume", SqlDbType.VarChar, 250)
                parameters(8) = New SqlParameter("@SecondaryProbOfficeIDs", SqlDbType.VarChar, 250)
                parameters(9) = New SqlParameter("@Status", SqlDbType.Int)

                parameters(1).Value = .Tables(0).Rows(0).Item("RequestGUID")
                parameters(2).Value = .Tables(0).Rows(0).Item("DateOfResponse")
                ' The receipt date is always sent as NULL from this handler, whatever the payload
                ' holds.
                parameters(3).Value = System.DBNull.Value
                parameters(4).Value = .Tables(0).Rows(0).Item("SolutionID")
                parameters(5).Value = .Tables(0).Rows(0).Item("EvaluationReportImage")
                parameters(6).Value = .Tables(0).Rows(0).Item("Notes")
                parameters(7).Value = .Tables(0).Rows(0).Item("ModalitateSolutionare")
                parameters(8).Value = .Tables(0).Rows(0).Item("SecondaryProbOfficeIDs")
                ' The status is fixed at 4 for every evaluation response handled here.
                parameters(9).Value = 4

                SqlHelper.ExecuteNonQuery(strConnectionString, CommandType.StoredProcedure, "EvaluationRequestUpdate", parameters)

                ' A stored procedure that returns nothing leaves the value at 0. The check then
                ' passes and the method continues to the attachment step.
                returnCode = Convert.ToInt32(parameters(0).Value)
                If returnCode <> 0 Then
                    ' This exception is caught a few lines below and rewrapped. The caller sees an
                    ' ApplicationException whose message is this text.
                    Throw New System.Exception("!error!::EvaluationRequestUpdate:")
                End If

                'Verificare existenta document (referat de evaluare)
                Dim idDoc As Int64 = .Tables(0).Rows(0).Item("DocumentID")
                ' DocumentID values of 0 or less skip the attachment, so only the procedure update
                ' takes effect.
                If idDoc > 0 Then
                    Dim objAttachment As New ECRIS.Court.Entities.Attachment
                    Dim objAc As New Main.AttachmentController

                    objAttachment.DocumentId = idDoc
                    objAttachment.Description = "Evaluation report from Probation."
                    ' The size is the length of the same byte array stored as content. A DBNull
                    ' report here fails the cast and aborts the method after the database update
                    ' has already run.
                    objAttachment.AttachmentSize = CLng(CType(.Tables(0).Rows(0).Item("EvaluationReportImage"), Byte()).Length)
                    objAttachment.MimeType = "application/msword"
                    objAttachment.Extension = ".doc"

                    objAttachment.AttachmentContent = CType(.Tables(0).Rows(0).Item("EvaluationReportImage"), Byte())

                    ' When SolutionID formats to a non-empty string, it is parsed as Long and
                    ' zero-padded to six digits. For example "42" becomes
                    ' ReferatDeEvaluare_000042.doc. A formatted value that CLng cannot parse
                    ' throws.
                    Dim fileName As String = Utilities.FormatHelper(.Tables(0).Rows(0).Item("SolutionID"), String.Empty)
                    If Not fileName.Equals(String.Empty) Then
                        fileName = "ReferatDeEvaluare_" & CLng(fileName).ToString("000000") + ".doc"
                    Else
                        ' With no SolutionID the name is the bare prefix, without the ".doc"
                        ' suffix.
                        fileName = "ReferatDeEvaluare_"
                    End If

                    objAttachment.AttachmentName = fileName
                    ' This insert uses its own connection, outside any transaction. A failure here
                    ' leaves the EvaluationRequestUpdate change in place.
                    objAc.Insert(objAttachment)

                End If

            Catch ex As Exception
                ' Every failure in this method, including the return-code check, reaches the
                ' caller as ApplicationException with the original as InnerException.
                Throw New System.ApplicationException(ex.Message, ex)
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Records the probation answer to a subpoena against the hearing identified by SedintaGUID. It
    ''' writes a fixed transfer status together with a text that combines the solution name and
    ''' date.
    ''' </summary>
    Public Shared Sub ProbCourt_SubpoenaResponse(ByVal BodyData As clBodyData, ByVal MetaData As DataTransferUtilities.clMetaData)
        ' get the connection string from web.config
        Dim strConnectionString As String = System.Configuration.ConfigurationManager.ConnectionStrings("ConnectionString").ConnectionString
        Dim parameters() As SqlParameter
        With BodyData.UnpackedDataSet
            Try

                ' The three-slot array matches the three parameters of UpdateSubpoenaTransfer. All
                ' of them are set before execution.
                parameters = New SqlParameter(2) {}
                parameters(0) = New SqlParameter("@SedintaGUID", SqlDbType.UniqueIdentifier)
                parameters(1) = New SqlParameter("@TransferStatus", SqlDbType.Int)
                parameters(2) = New SqlParameter("@InfoMessage", SqlDbType.VarChar, 500)

                parameters(0).Value = .Tables(0).Rows(0)("SedintaGUID")
                ' The transfer status is always 2 for this message kind.
                parameters(1).Value = 2

                ' FormatHelper turns a missing date into the given default, an empty string. The
                ' date part is then left out of the message.
                Dim strSolutionString As String = Utilities.FormatHelper(.Tables(0).Rows(0).Item("SolutionDate"), String.Empty)
                If Not strSolutionString.Equals(String.Empty) Then
                    ' With a date the message reads "SolutionName (date text)"; without one it is
                    ' just SolutionName. The "+" concatenation requires SolutionName to be a
                    ' string and not DBNull.
                    strSolutionString = .Tables(0).Rows(0).Item("SolutionName") + " (" + strSolutionString + ")"
                Else
                    strSolutionString = .Tables(0).Rows(0).Item("SolutionName")
                End If

                parameters(2).Value = strSolutionString

                SqlHelper.ExecuteNonQuery(strConnectionString, CommandType.StoredProcedure, "UpdateSubpoenaTransfer", parameters)

            Catch ex As Exception
                Throw New System.ApplicationException(ex.Message, ex)
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Saves the intermediate solution text for an evaluation request and returns a success message
    ''' dataset. The method has no Try block, so any database error reaches the caller unwrapped.
    ''' </summary>
    Public Shared Function ProbationCourt_NotifyIntermediateSolution(ByVal BodyData As clBodyData, ByVal MetaData As DataTransferUtilities.clMetaData) As DataSet
        ' get the connection string from web.config
        Dim strConnectionString As String = System.Configuration.ConfigurationManager.ConnectionStrings("ConnectionString").ConnectionString
        'Actualizam inregisrarea din tabela
        Dim paramsEvalUpdate(3) As SqlParameter

        ' The return-value slot is declared so the parameter list matches the procedure. This
        ' method never reads it back.
        paramsEvalUpdate(0) = New SqlParameter("@return_value", SqlDbType.Int, 4, ParameterDirection.ReturnValue, False, CType(0, Byte), CType(0, Byte), String.Empty, DataRowVersion.Default, 0)
        paramsEvalUpdate(1) = New SqlParameter("@RequestGUID", SqlDbType.UniqueIdentifier)
        paramsEvalUpdate(2) = New SqlParameter("@RenewalState", SqlDbType.Int, 4)
        paramsEvalUpdate(3) = New SqlParameter("@IntermediateSolution", SqlDbType.Text)

        paramsEvalUpdate(1).Value = BodyData.UnpackedDataSet.Tables(0).Rows(0).Item("RequestGUID")
        ' RenewalState is always set to 0 when an intermediate solution arrives.
        paramsEvalUpdate(2).Value = 0
        paramsEvalUpdate(3).Value = BodyData.UnpackedDataSet.Tables(0).Rows(0).Item("IntermediateSolution")

        SqlHelper.ExecuteNonQuery(strConnectionString, CommandType.StoredProcedure, "EvaluationRequestRenewalUpdate", paramsEvalUpdate)

        ' The reply is always built with code 0 once the procedure call has finished without
        ' throwing.
        Return DataEncryptionUtilities.CreateMessage(0, "Intermediate solution sucesfully inserted in database!")
    End Function
#End Region

#End Region

    ''' <summary>
    ''' Inserts a notification about a prisoner moving between penitentiaries. The transfer fields
    ''' come from dtTransferInfo and the identity fields from dtPrisonerInfo, both read from row 0.
    ''' </summary>
    Public Shared Sub EVDETCourt_PersonMovement(ByVal BodyData As clBodyData, ByVal MetaData As DataTransferUtilities.clMetaData)
        ' get the connection string from web.config
        Dim strConnectionString As String = System.Configuration.ConfigurationManager.ConnectionStrings("ConnectionString").ConnectionString
        Dim ds As DataSet
        ' There are 17 slots, indexes 0 to 16, filled positionally by SetValue. Each index below
        ' must keep matching the name given here.
        Dim sqlParams(16) As SqlParameter
        With sqlParams
            .SetValue(New SqlParameter("@SourcePenitentiary", SqlDbType.NVarChar, 100), 0)
            .SetValue(New SqlParameter("@DestPenitentiary", SqlDbType.NVarChar, 100), 1)
            .SetValue(New SqlParameter("@dtTransferDate", SqlDbType.DateTime), 2)
            .SetValue(New SqlParameter("@TransferReason", SqlDbType.NVarChar, 100), 3)
            .SetValue(New SqlParameter("@DecisionDesc", SqlDbType.NVarChar, 1000), 4)
            .SetValue(New SqlParameter("@dtDecisionDate", SqlDbType.DateTime), 5)
            .SetValue(New SqlParameter("@PrisonerId", SqlDbType.Int), 6)
            .SetValue(New SqlParameter("@LastName", SqlDbType.NVarChar, 50), 7)
            .SetValue(New SqlParameter("@FirstName", SqlDbType.NVarChar, 50), 8)
            .SetValue(New SqlParameter("@NickName", SqlDbType.NVarChar, 40), 9)
            .SetValue(New SqlParameter("@FatherName", SqlDbType.NVarChar, 50), 10)
            .SetValue(New SqlParameter("@MotherName", SqlDbType.NVarChar, 50), 11)
            .SetValue(New SqlParameter("@Sex", SqlDbType.Bit), 12)
            ' The CNP parameter is a fixed 13-character Char, so shorter values are sent padded by
            ' the database type.
            .SetValue(New SqlParameter("@CNP", SqlDbType.Char, 13), 13)
            .SetValue(New SqlParameter("@BornPlace", SqlDbType.NVarChar, 25), 14)
            .SetValue(New SqlParameter("@dtArrivalDate", SqlDbType.DateTime), 15)
            .SetValue(New SqlParameter("@OperatorId", SqlDbType.Int), 16)
        End With

        ' PrisonerId is marked nullable because a moved person may have no prisoner id in the
        ' payload.
        sqlParams(6).IsNullable = True

        ds = BodyData.UnpackedDataSet
        ' Both tables are looked up by name. A payload missing either gets Nothing here and fails
        ' on the first Rows access below.
        Dim dtPrisonerInfo As DataTable = ds.Tables("dtPrisonerInfo")
        Dim dtTransferInfo As DataTable = ds.Tables("dtTransferInfo")

        sqlParams(0).Value = dtTransferInfo.Rows(0)("SourcePenitentiary")
        sqlParams(1).Value = dtTransferInfo.Rows(0)("DestPenitentiary")
        sqlParams(2).Value = dtTransferInfo.Rows(0)("dtTransferDate")
        sqlParams(3).Value = dtTransferInfo.Rows(0)("TransferReason")
        sqlParams(4).Value = dtTransferInfo.Rows(0)("DecisionDesc")
        ' Older payloads may not carry the decision date column. In that case NULL is sent instead
        ' of failing on a missing column.
        If dtTransferInfo.Columns.Contains("dtDecisionDate") Then
            sqlParams(5).Value = dtTransferInfo.Rows(0)("dtDecisionDate")
        Else
            sqlParams(5).Value = DBNull.Value
        End If

        sqlParams(6).Value = dtTransferInfo.Rows(0)("PrisonerId")
        sqlParams(7).Value = dtPrisonerInfo.Rows(0)("LastName")
        sqlParams(8).Value = dtPrisonerInfo.Rows(0)("FirstName")
        sqlParams(9).Value = dtPrisonerInfo.Rows(0)("NickName")
        sqlParams(10).Value = dtPrisonerInfo.Rows(0)("FatherName")
        sqlParams(11).Value = dtPrisonerInfo.Rows(0)("MotherName")
        sqlParams(12).Value = dtPrisonerInfo.Rows(0)("Sex")
        sqlParams(13).Value = dtPrisonerInfo.Rows(0)("CNP")
        sqlParams(14).Value = dtPrisonerInfo.Rows(0)("BornPlace")
        ' The arrival date and operator id are always sent as NULL from this handler.
        sqlParams(15).Value = DBNull.Value
        sqlParams(16).Value = DBNull.Value

        SqlHelper.ExecuteNonQuery(strConnectionString, CommandType.StoredProcedure, "InsertNotificationAboutPrisonerMovement", sqlParams)
    End Sub

    ''' <summary>
    ''' Writes the first dtDocumentAttachment row's bytes to a file under C:\Inetpub\ named by
    ''' document_name, and returns 0 once the writer has been closed.
    ''' </summary>
    Public Shared Function AB_TestCase(ByVal BodyData As clBodyData, ByVal MetaData As DataTransferUtilities.clMetaData) As Int64

        Dim ds As DataSet = BodyData.UnpackedDataSet
        Dim aData As Byte()
        Dim doc_Name As String

        doc_Name = ds.Tables("dtDocumentAttachment").Rows(0)("document_name")
        aData = CType(ds.Tables("dtDocumentAttachment").Rows(0)("document_image"), Byte())

        Dim bw As BinaryWriter
        ' GetFullPath normalises the base with its trailing separator, so the prefix check below
        ' compares like with like.
        Dim basePath As String = Path.GetFullPath("C:\Inetpub\")
        ' Path.Combine followed by GetFullPath resolves any ".." parts. For example, "..\a.txt"
        ' becomes C:\a.txt, which does not start with C:\Inetpub\, so it is rejected. An absolute
        ' name replaces the base entirely and is checked the same way.
        Dim filePath As String = Path.GetFullPath(Path.Combine(basePath, doc_Name))
        If Not filePath.StartsWith(basePath, StringComparison.OrdinalIgnoreCase) Then
            Throw New ArgumentException("Invalid document name.", "document_name")
        End If
        ' FileMode.Create overwrites an existing file of the same name.
        Dim fs As FileStream = New FileStream(filePath, FileMode.Create)
        bw = New BinaryWriter(fs)

        bw.Write(aData, 0, aData.Length)
        ' Closing the BinaryWriter also closes the underlying FileStream, which flushes the bytes
        ' to disk.
        bw.Close()

        Return 0
    End Function

#Region " Prosecutor To Court "
    ''' <summary>
    ''' Imports a prosecutor dossier as a new court dossier. Every database write runs in one
    ''' transaction on the ConnectionWebTransaction connection. After commit, an acknowledgement
    ''' carrying the new case number is sent back. On failure the transaction is rolled back, the
    ''' transfer row is marked as errored, and the exception is rethrown.
    ''' </summary>
    Public Shared Sub ProsecutorToCourtDossier(ByVal bodyData As DataTransferUtilities.clBodyData, ByVal metaData As DataTransferUtilities.clMetaData)
        ' get the connection string from web.config
        Dim strConnectionWebTransaction As String = System.Configuration.ConfigurationManager.ConnectionStrings("ConnectionWebTransaction").ConnectionString
        ' This second connection is used only by ErrorDosarTransfer. Its update therefore does not
        ' share the transaction that is rolled back in the catches.
        Dim conn As New SqlConnection(strConnectionWebTransaction)
        Dim sqlText As String
        ' build the command text
        Dim numarUnicCaz As String = String.Empty
        Dim idDosar As Long = 0
        Dim success As Boolean = True
        Dim comment As String = String.Empty
        With bodyData.UnpackedDataSet
            Dim drSettings As DataRow = .Tables("Settings").Rows(0)
            Dim strConnectionString As String = strConnectionWebTransaction
            Dim currentConn As New SqlConnection(strConnectionString)
            ' Read before the Try so that every catch can mark the correct Dosar_Transfer row.
            Dim strId_dosar_transfer As String = drSettings("id_dosar_transfer").ToString

            ' Starts as Nothing and is reset to Nothing after commit. The catches test it so they
            ' roll back only a transaction that is still open.
            Dim tran As SqlTransaction = Nothing
            Try
                currentConn.Open()
                tran = currentConn.BeginTransaction()


                Dim objParti As ECRIS.Court.BusinessLogic.ParteController
                Dim objAdresa As ECRIS.Court.Entities.Address
                Dim objParte As ECRIS.Court.Entities.Parte

                Dim StartParams(21) As SqlParameter
                Dim paramsParti(4) As SqlParameter

                Dim dossierFoundParams(0) As SqlParameter

                ' The value from Now is immediately replaced, so the dossier date is today's date
                ' with no time part.
                Dim dtFOS As DateTime = Now()
                dtFOS = DateTime.Today

                dossierFoundParams(0) = New SqlParameter("@NumarNational", drSettings("numar_national"))
                ' Runs inside the transaction. Any non-null result means a dossier with this
                ' national number already exists. The exception is then handled by the general
                ' catch: it rolls back, marks the transfer as errored and rethrows.
                Dim identicalDossierId As Object = SqlHelper.ExecuteScalar(tran, CommandType.StoredProcedure, "IsDossierAlreadyTransfered", dossierFoundParams)
                If Not (identicalDossierId Is Nothing Or identicalDossierId Is DBNull.Value) Then
                    Throw New ApplicationException("Dosarul a fost deja transferat.")
                End If

                Dim tipDocumentForeignKey As Int32 = 0
                ' A non-null blob_doc in row 0 decides both whether an attachment is created and
                ' which document type id goes to Dosar_Adauga. Without an attachment the type id
                ' stays 0.
                Dim hasAttachment As Boolean = Not .Tables("ProsecutorToCourt").Rows(0).IsNull("blob_doc")
                If hasAttachment Then
                    ' Run back combatibily and verify if the field is defined into the ProsecutorToCourt table
                    If .Tables("ProsecutorToCourt").Columns.Contains("idTipDoc") Then
                        tipDocumentForeignKey = .Tables("ProsecutorToCourt").Rows(0)("idTipDoc")
                    Else
                        ' get the default value
                        tipDocumentForeignKey = 3012
                    End If
                End If

                StartParams(0) = New SqlParameter("@id_departament", drSettings("id_departament"))
                ' The date is passed as text in day/month/year form, with the month not
                ' zero-padded.
                StartParams(1) = New SqlParameter("@data_dosar", dtFOS.ToString("dd/M/yyyy"))
                StartParams(2) = New SqlParameter("@id_tipcategoriecaz", drSettings("id_tipcategoriecaz"))
                StartParams(3) = New SqlParameter("@Id_StadiuProcesual", drSettings("id_stadiuprocesual"))
                StartParams(4) = New SqlParameter("@id_tipobiect", drSettings("id_tipobiect"))
                StartParams(5) = New SqlParameter("@id_StadiuProcesual2", SqlDbType.BigInt)
                StartParams(6) = New SqlParameter("@id_tipdocument", tipDocumentForeignKey)
                StartParams(7) = New SqlParameter("@id_institutie_src", drSettings("sourceId"))
                StartParams(8) = New SqlParameter("@nr_dosar_src", drSettings("numar_national"))
                StartParams(9) = New SqlParameter("@minori_arestati", "|0|")
                StartParams(10) = New SqlParameter("@id_user", drSettings("id_personal"))
                StartParams(11) = New SqlParameter("@number_of_parties", SqlDbType.BigInt)
                StartParams(12) = New SqlParameter("@number_of_components", SqlDbType.BigInt)
                ' @id_dosar and @numar_unic_caz_out are output parameters. Their values are read
                ' right after Dosar_Adauga and drive every later insert and the acknowledgement.
                StartParams(13) = New SqlParameter()
                StartParams(13).ParameterName = "@id_dosar"
                StartParams(13).SqlDbType = SqlDbType.BigInt
                StartParams(13).Size = 8
                StartParams(13).Direction = ParameterDirection.Output

                StartParams(14) = New SqlParameter()
                StartParams(14).ParameterName = "@numar_unic_caz_out"
                StartParams(14).SqlDbType = SqlDbType.VarChar
                StartParams(14).Size = 25
                StartParams(14).Direction = ParameterDirection.Output
                StartParams(15) = New SqlParameter("@DBArchiveName", SqlDbType.VarChar, 100)

                Dim archiveConn As New SqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings("ConnectionStringArchive").ConnectionString)
                ' SqlConnection.Database returns the catalog named in the connection string even
                ' when the connection is not open. Only that name is sent; no archive connection
                ' is opened here.
                StartParams(15).Value = archiveConn.Database

                StartParams(16) = New SqlParameter("@numar_national_sursa", DBNull.Value)
                StartParams(17) = New SqlParameter("@addStatistics", False)
                StartParams(18) = New SqlParameter("@numar_national_versionare", DBNull.Value)
                StartParams(19) = New SqlParameter("@isVersionedNeedNewId", False)
                StartParams(20) = New SqlParameter("@IdenticalDossiers", DBNull.Value)
                ' Creates the dossier inside the transaction. The procedure must fill output slot
                ' 13, or Int64.Parse of its value fails below.
                SqlHelper.ExecuteNonQuery(tran, CommandType.StoredProcedure, "Dosar_Adauga", StartParams)

                idDosar = Int64.Parse(StartParams(13).Value.ToString())
                numarUnicCaz = StartParams(14).Value.ToString

                ' insert data into the prosecutor dossiers table
                sqlText = "INSERT INTO ProsecutorDossiers(id_dosar, ProsecutorNumarNational, XmlContent, ProsecutorIDTransfer) VALUES (@id, @ProsecutorNumarNational, @xmlContent, @ProsecutorIDTransfer)"
                paramsParti = New SqlParameter(3) {}
                paramsParti(0) = New SqlParameter("@id", idDosar)
                paramsParti(1) = New SqlParameter("@ProsecutorNumarNational", drSettings("numar_national"))
                paramsParti(2) = New SqlParameter("@xmlContent", .Tables("ProsecutorToCourt").Rows(0)("fisaContent"))
                paramsParti(3) = New SqlParameter("@ProsecutorIDTransfer", .Tables("ProsecutorToCourt").Rows(0)("idTransfer"))
                SqlHelper.ExecuteNonQuery(tran, CommandType.Text, sqlText, paramsParti)

                'Folosim id-ul obiectului , daca exista cheie primara
                If hasAttachment Then
                    Dim objAttachment As New ECRIS.Court.Entities.Attachment
                    Dim objAc As New Main.AttachmentController
                    ' Looks up the document created with the dossier. The id is a Long formatted
                    ' into the SQL text. If no row exists, ExecuteScalar returns Nothing and
                    ' Convert.ToInt64 yields 0.
                    Dim idDoc As Int64 = Convert.ToInt64(SqlHelper.ExecuteScalar(tran, CommandType.Text, String.Format("SELECT id_document FROM v_Document WHERE id_dosar = {0}", idDosar)))
                    objAttachment.AttachmentContent = CType(.Tables("ProsecutorToCourt").Rows(0)("blob_doc"), Byte())
                    ' The name and description share one rule: 3012, including the default used
                    ' when idTipDoc is absent, gives the first label, and any other type gives the
                    ' second.
                    objAttachment.AttachmentName = IIf(tipDocumentForeignKey = 3012, "Rechizitoru", "Acord de recunoastere a vinovatiei")
                    objAttachment.AttachmentSize = objAttachment.AttachmentContent.Length()
                    objAttachment.DateCreated = Date.Now()
                    objAttachment.Description = IIf(tipDocumentForeignKey = 3012, "Rechizitoru", "Acord de recunoastere a vinovatiei")
                    objAttachment.DocumentId = idDoc
                    objAttachment.Extension = .Tables("ProsecutorToCourt").Rows(0)("extension").ToString()
                    objAttachment.MimeType = "application/msword"
                    ' This overload takes the transaction, so the attachment is rolled back
                    ' together with the dossier if a later step fails.
                    objAc.Insert(tran, objAttachment)
                End If

                ' Insert parties
                If Not .Tables("dtParti") Is Nothing AndAlso .Tables("dtParti").Rows.Count > 0 Then
                    objParti = New ECRIS.Court.BusinessLogic.ParteController()
                    Dim cntParties As Integer = 0
                    While .Tables("dtParti").Rows.Count > cntParties
                        Dim currentRow = .Tables("dtParti").Rows(cntParties)
                        objParte = New Parte()
                        objParte.Id_dosar = idDosar
                        ' The incoming party id is kept only to match citizenship rows below. The
                        ' court party receives its own id on insert.
                        Dim newIdParte As Nullable(Of Int64) = IIf(Utilities.IsNullValue(currentRow("id_parte")), Nothing, currentRow("id_parte"))
                        objParte.Id_tipcalitateparte = currentRow("id_tipcalitateparte")
                        ' A missing quality, or 79, is stored as 1063.
                        If objParte.Id_tipcalitateparte Is Nothing OrElse objParte.Id_tipcalitateparte = 79 Then
                            objParte.Id_tipcalitateparte = 1063
                        End If
                        ' The Select uses the raw row value, not the replaced one. So a row with
                        ' 79 is stored with quality 1063 but still gets class 2 and order 2.
                        ' Unlisted values, including 1063, get class 6 and order 2.
                        Select Case currentRow("id_tipcalitateparte")
                            Case 1
                                objParte.Id_tipclass_fond = 1
                                objParte.Ordine = 1
                            Case 1002
                                objParte.Id_tipclass_fond = 6
                                objParte.Ordine = 1
                            Case 1015
                                objParte.Id_tipclass_fond = 6
                                objParte.Ordine = 1
                            Case 78
                                objParte.Id_tipclass_fond = 3
                                objParte.Ordine = 2
                            Case 79
                                objParte.Id_tipclass_fond = 2
                                objParte.Ordine = 2
                            Case Else
                                objParte.Id_tipclass_fond = 6
                                objParte.Ordine = 2
                        End Select
                        ' Each nullable column is tested with Utilities.IsNullValue before
                        ' assignment, so DBNull becomes Nothing on the entity rather than failing
                        ' a conversion.
                        If Utilities.IsNullValue(currentRow("id_tiporganizatieparte")) Then
                            objParte.Parte_detalii.Id_tiporganizatieparte = Nothing
                        Else
                            objParte.Parte_detalii.Id_tiporganizatieparte = currentRow("id_tiporganizatieparte")
                        End If

                        objParte.Parte_detalii.Pf_nume = Utilities.InlocDate(currentRow("pfiz_nume"))
                        objParte.Parte_detalii.Pf_initiala = Utilities.InlocDate(currentRow("pfiz_initiala"))
                        objParte.Parte_detalii.Pf_prenume = Utilities.InlocDate(currentRow("pfiz_prenume"))
                        objParte.Nume = Utilities.InlocDate(currentRow("nume_compus"))
                        If Utilities.IsNullValue(currentRow("id_tipidentificatorparte")) Then
                            objParte.Id_tipnumaridentificare = Nothing
                        Else
                            objParte.Id_tipnumaridentificare = Utilities.InlocDate(currentRow("id_tipidentificatorparte"))
                        End If
                        objParte.Numar_identificare = Utilities.InlocDate(currentRow("nr_identificare"))
                        If Utilities.IsNullValue(currentRow("data_nasterii")) Then
                            objParte.Parte_detalii.Data_nastere = Nothing
                        Else
                            objParte.Parte_detalii.Data_nastere = currentRow("data_nasterii")
                        End If
                        objParte.Parte_detalii.Loc_nastere = Utilities.InlocDate(currentRow("locul_nasterii"))
                        If Utilities.IsNullValue(currentRow("id_judet_nastere")) Then
                            objParte.Parte_detalii.Id_judet_nastere = Nothing
                        Else
                            objParte.Parte_detalii.Id_judet_nastere = currentRow("id_judet_nastere")
                        End If
                        objParte.Parte_detalii.Nume_tata = Utilities.InlocDate(currentRow("nume_tata"))
                        objParte.Parte_detalii.Nume_mama = Utilities.InlocDate(currentRow("nume_mama"))
                        If Utilities.IsNullValue(currentRow("sex")) Then
                            objParte.Parte_detalii.Sex = Nothing
                        Else
                            objParte.Parte_detalii.Sex = currentRow("sex")
                        End If
                        ' Every imported party is stored with FiscalCriminalRecord set to False,
                        ' whatever the payload holds.
                        objParte.Parte_detalii.FiscalCriminalRecord = False

                        ' A new Address is built for each party and passed with it to the insert,
                        ' so each party gets exactly one address from its own row.
                        objAdresa = New ECRIS.Court.Entities.Address
                        If Utilities.IsNullValue(currentRow("id_judet")) Then
                            objAdresa.Id_judet = Nothing
                        Else
                            objAdresa.Id_judet = currentRow("id_judet")
                        End If
                        objAdresa.Adresa = Utilities.InlocDate(currentRow("adresa_compusa"))
                        If Utilities.IsNullValue(currentRow("este_domiciliu")) Then
                            objAdresa.Este_domiciliu = Nothing
                        Else
                            objAdresa.Este_domiciliu = currentRow("este_domiciliu")
                        End If

                        ' The payload's este_corespondent flag is stored as Se_emit_citatii on the
                        ' address.
                        If Utilities.IsNullValue(currentRow("este_corespondent")) Then
                            objAdresa.Se_emit_citatii = Nothing
                        Else
                            objAdresa.Se_emit_citatii = currentRow("este_corespondent")
                        End If

                        objAdresa.AdresaDetalii.Localitate = Utilities.InlocDate(currentRow("localitate"))
                        objAdresa.AdresaDetalii.Sector = Utilities.InlocDate(currentRow("sector"))
                        objAdresa.AdresaDetalii.Strada = Utilities.InlocDate(currentRow("strada"))
                        objAdresa.AdresaDetalii.Numar = Utilities.InlocDate(currentRow("numar"))
                        objAdresa.AdresaDetalii.Bloc = Utilities.InlocDate(currentRow("bloc"))
                        objAdresa.AdresaDetalii.Scara = Utilities.InlocDate(currentRow("scara"))
                        objAdresa.AdresaDetalii.Etaj = Utilities.InlocDate(currentRow("etaj"))
                        objAdresa.AdresaDetalii.Apartament = Utilities.InlocDate(currentRow("apartament"))
                        objAdresa.AdresaDetalii.Cod_postal = Utilities.InlocDate(currentRow("codul_postal"))
                        If Utilities.IsNullValue(currentRow("id_tara")) Then
                            objAdresa.AdresaDetalii.Id_tara = Nothing
                        Else
                            objAdresa.AdresaDetalii.Id_tara = currentRow("id_tara")
                        End If

                        'Verificare tabela cetateniei
                        If Not .Tables("dtCetatenii") Is Nothing AndAlso .Tables("dtCetatenii").Rows.Count > 0 Then
                            Dim nCntCetatenii As Integer = 0
                            Dim sCetatenii As String = ""
                            While .Tables("dtCetatenii").Rows.Count > nCntCetatenii
                                Dim curCetatenie As DataRow = .Tables("dtCetatenii").Rows(nCntCetatenii)
                                nCntCetatenii = nCntCetatenii + 1
                                ' Rows with a null party or type are skipped, and a party with no
                                ' incoming id matches nothing.
                                If Not Utilities.IsNullValue(curCetatenie("id_parte")) AndAlso Not Utilities.IsNullValue(curCetatenie("id_tip_cetatenie")) AndAlso newIdParte IsNot Nothing AndAlso newIdParte = curCetatenie("id_parte") Then
                                    sCetatenii = sCetatenii & IIf(String.IsNullOrEmpty(sCetatenii), "", ",") & curCetatenie("id_tip_cetatenie")
                                End If
                            End While
                            ' The CSV is assigned only when at least one citizenship matched;
                            ' otherwise the entity keeps its own default.
                            If Not String.IsNullOrEmpty(sCetatenii) Then
                                objParte.Parte_Cetatenii_CSV = sCetatenii
                            End If
                        End If
                        ' The party and its address are inserted inside the same transaction as
                        ' the dossier.
                        objParti.Insert(objParte, objAdresa, tran)
                        cntParties = cntParties + 1
                    End While
                End If

                ' State 1 with the new case number in the message marks the transfer as finished.
                ' This update commits together with the dossier.
                sqlText = "UPDATE Dosar_Transfer SET stare = 1, data_finalizare_transfer = GetDate(), mesaj = 'Succes => ' + @numarUnicCaz WHERE id_dosar_transfer = @id_dosar_transfer"
                SqlHelper.ExecuteNonQuery(tran, CommandType.Text, sqlText, New SqlParameter("@numarUnicCaz", numarUnicCaz), New SqlParameter("@id_dosar_transfer", strId_dosar_transfer))

                tran.Commit()
                ' Clearing tran means a failure in the acknowledgement skips rollback. Such a
                ' failure still reaches ErrorDosarTransfer, which sets stare 2 on a transfer that
                ' has already been committed.
                tran = Nothing

                ' acknowledgement
                Dim pTransferID As Integer = Convert.ToInt32(.Tables("ProsecutorToCourt").Rows(0)("idTransfer"))
                ' The acknowledgement carries the court's new case number and the prosecutor's
                ' transfer id so the sender can link both dossiers.
                Acknowledgement(drSettings, numarUnicCaz, pTransferID)
            Catch xmlEx As System.Xml.XmlException
                If Not tran Is Nothing Then
                    tran.Rollback()
                End If
                log.Error("Xml error. Details: " & xmlEx.Message, xmlEx)
                ErrorDosarTransfer(strId_dosar_transfer, xmlEx, conn)
                Throw
            Catch sqlEx As SqlClient.SqlException
                If Not tran Is Nothing Then
                    tran.Rollback()
                End If
                log.Error("Sql error. Details: " & sqlEx.Message, sqlEx)
                ErrorDosarTransfer(strId_dosar_transfer, sqlEx, conn)
                Throw
            Catch ex As Exception
                If Not tran Is Nothing Then
                    tran.Rollback()
                End If
                log.Error("General exception. Details: " & ex.Message, ex)
                ErrorDosarTransfer(strId_dosar_transfer, ex, conn)
                Throw
            Finally
                ' Only the transaction connection is closed here. The connection passed to
                ' ErrorDosarTransfer is managed by SqlHelper.
                If currentConn.State = ConnectionState.Open Then
                    currentConn.Close()
                End If
            End Try
        End With
    End Sub


    ''' <summary>
    ''' Updates the `Dosar_Transfer` table on failure
    ''' </summary>
    ''' <param name="id_dosar_transfer"></param>
    ''' <param name="exc"></param>
    ''' <param name="conn"></param>
    ''' <remarks></remarks>
    Private Shared Sub ErrorDosarTransfer(ByVal id_dosar_transfer As String, ByVal exc As Exception, ByVal conn As SqlClient.SqlConnection)
        ' State 2 with a fixed message marks the transfer as failed. The underlying exception text
        ' is only logged, not stored.
        Dim sqlEror As String = "UPDATE Dosar_Transfer SET stare = 2, mesaj = 'Error in communication' WHERE id_dosar_transfer = @id_dosar_transfer"
        Try
            ' This runs on the connection given by the caller, separate from the failed
            ' transaction, so the update is not undone by that rollback.
            SqlHelper.ExecuteNonQuery(conn, CommandType.Text, sqlEror, New SqlParameter("@id_dosar_transfer", id_dosar_transfer))
            log.Error("Error in method ProsecutorToCourtDossier. Details: " & exc.Message, exc)
        Catch ex As Exception
            log.Error("Error in method ErrorDosarTransfer. Details: " & ex.Message, ex)
            ' A failure to mark the row is logged and rethrown. It then takes the place of the
            ' exception the caller was handling.
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' Send error message from court
    ''' </summary>
    ''' <param name="bodyData"></param>
    ''' <param name="metaData"></param>
    ''' <remarks></remarks>
    Public Shared Sub ProsecutorToCourtError(ByVal bodyData As DataTransferUtilities.clBodyData, ByVal metaData As DataTransferUtilities.clMetaData)

        ' get the connection string from web.config
        Dim strConnectionWebTransaction As String = System.Configuration.ConfigurationManager.ConnectionStrings("ConnectionWebTransaction").ConnectionString
        ' Marks a transfer as failed with the error text sent by the other side. Unlike
        ' ErrorDosarTransfer, the message from the payload is stored in mesaj.
        Dim currentConn As New SqlConnection(strConnectionWebTransaction)
        With bodyData.UnpackedDataSet
            Dim comm As String = "UPDATE Dosar_Transfer SET stare = 2, data_finalizare_transfer = GetDate(), mesaj = @mesaj WHERE id_dosar_transfer = @id_dosar_transfer"
            ' Both values are read outside the Try. Missing Error or Settings tables therefore
            ' throw to the caller instead of being logged.
            Dim errorMsg As String = .Tables("Error").Rows(0)("ErrorMsg").ToString
            Dim idDosarTransfer As String = .Tables("Settings").Rows(0)("id_dosar_transfer").ToString

            Try
                SqlHelper.ExecuteNonQuery(currentConn, CommandType.Text, comm, New SqlParameter("@mesaj", errorMsg), New SqlParameter("@id_dosar_transfer", idDosarTransfer))
            Catch ex As Exception
                log.Error("Error in ProsecutorToCourtError(): " & ex.Message, ex)
            Finally
                If currentConn.State = ConnectionState.Open Then
                    currentConn.Close()
                End If
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Get a new dossier from the court
    ''' </summary>
    ''' <param name="bodyData"></param>
    ''' <param name="metaData"></param>
    ''' <remarks></remarks>
    Public Shared Function GetDossierFromCourt(ByVal bodyData As DataTransferUtilities.clBodyData, ByVal metaData As DataTransferUtilities.clMetaData) As DataSet
        ' Finds the court dossier sent to the requesting institution under a given national number
        ' and returns its data for transfer. If no such dossier exists it returns Nothing.
        Dim strConnectionWebTransaction As String = System.Configuration.ConfigurationManager.ConnectionStrings("ConnectionWebTransaction").ConnectionString


        'Deserialize the dataset received from the transfer request
        Dim requestDs As DataSet = bodyData.UnpackedDataSet

        Dim parts As Hashtable
        Dim presetParams As Hashtable
        Dim id_dosar As Long
        Dim numar_national As String = String.Empty

        Dim conn As New SqlClient.SqlConnection(strConnectionWebTransaction)
        Dim command As New SqlCommand
        ' parts holds the six section flags read below. presetParams holds the settings values
        ' and, once found, the dossier id. Both are handed to CourtXmlHelper.
        parts = New Hashtable(6)
        presetParams = New Hashtable(10)

        'Create the sentence
        Dim query As Text.StringBuilder
        query = New Text.StringBuilder

        'BindCourt Settings
        Dim drSettings As DataRow = requestDs.Tables("Settings").Rows(0)
        presetParams.Add("numar_national", drSettings("numar_national"))
        presetParams.Add("id_departament", drSettings("id_departament"))
        presetParams.Add("requesterId", drSettings("requesterId"))
        presetParams.Add("id_dosar_transfer", drSettings("id_dosar_transfer"))
        presetParams.Add("sourceId", drSettings("sourceId"))

        presetParams.Add("id_tipcategoriecaz", drSettings("id_tipcategoriecaz"))
        presetParams.Add("id_tipobiect", drSettings("id_tipobiect"))
        presetParams.Add("id_personal", drSettings("id_personal"))
        presetParams.Add("id_stadiuprocesual", drSettings("id_stadiuprocesual"))
        presetParams.Add("automat", drSettings("automat"))
        presetParams.Add("GenerateUniqueID", drSettings("GenerateUniqueID"))

        numar_national = drSettings("numar_national").ToString()
        ' requesterId is converted to Int32 before it is formatted into the query text, so only a
        ' number can reach the SQL. A non-numeric setting throws here.
        Dim requesterId As Integer = Convert.ToInt32(drSettings("requesterId").ToString)

        'Partes and Participants parameters
        'locate the dossier based on the numar_national and requster id
        query.Append("SELECT id_dosar ")
        query.Append("FROM v_Dosar ")
        query.Append("WHERE numar_national = @numar_national ")
        query.Append("AND id_dosar IN ")
        query.Append("(SELECT id_dosar FROM v_Dosar_Circuit_Extern ")
        query.Append("WHERE id_institutie_destinatie = ")
        query.AppendFormat("(SELECT TOP 1 v_Institutie.id FROM v_Institutie WHERE v_Institutie.id = '{0}' ))", requesterId.ToString())

        command.Connection = conn
        command.CommandText = query.ToString
        command.Parameters.AddWithValue("@numar_national", numar_national)
        Try
        conn.Open()

        Dim dataReader As SqlClient.SqlDataReader = command.ExecuteReader()
        If dataReader.Read() Then
            ' Only the first matching row is used, and the column is read as a 64-bit integer.
            id_dosar = dataReader.GetInt64(0)
            presetParams.Add("id_dosar", id_dosar)
        End If
        dataReader.Close()

        ' A dossier id of 0 means nothing was found. Both the flag lookup and the data build are
        ' skipped, and Nothing is returned.
        If id_dosar > 0 Then
            'set the partes
            Dim query2 As New Text.StringBuilder
            query2.Append("SELECT chkPartes, ")
            query2.Append("chkParticipants, ")
            query2.Append("chkComponents, ")
            query2.Append("chkStatisticalInfo, ")
            query2.Append("chkDocumentsFinal, ")
            query2.Append("id_dosar_circuit_extern ")
            query2.Append("FROM v_Dosar_Circuit_Extern ")
            query2.AppendFormat("WHERE id_dosar = {0} ", id_dosar.ToString())
            ' Descending order makes the first row the latest circuit entry, whose flags decide
            ' which sections are sent.
            query2.Append("ORDER BY id_dosar_circuit_extern DESC ")

            command.CommandText = query2.ToString()
            dataReader = command.ExecuteReader()
            If dataReader.Read() Then
                parts.Add("Partes", dataReader.GetBoolean(0).ToString)
                parts.Add("Participants", dataReader.GetBoolean(1).ToString)
                parts.Add("Components", dataReader.GetBoolean(2).ToString)
                parts.Add("StatisticalInfo", dataReader.GetBoolean(3).ToString)
                parts.Add("DocumentsFinal", dataReader.GetBoolean(4).ToString)
                parts.Add("id_dosar_circuit_extern", dataReader.GetInt64(5).ToString)
            Else
                ' Without a circuit row every section is requested. The circuit id is stored as
                ' the number 0, whereas the other branch stores it as a string.
                parts.Add("Partes", Boolean.TrueString)
                parts.Add("Participants", Boolean.TrueString)
                parts.Add("Components", Boolean.TrueString)
                parts.Add("StatisticalInfo", Boolean.TrueString)
                parts.Add("DocumentsFinal", Boolean.TrueString)
                parts.Add("id_dosar_circuit_extern", 0)
            End If
        End If
        If dataReader.IsClosed = False Then
            dataReader.Close()
            dataReader = Nothing
        End If
        Finally
        If conn.State = ConnectionState.Open Then
            conn.Close()
        End If
        End Try


        Dim ds_Send As DataSet = Nothing
        If id_dosar > 0 Then
            Dim courtXml As New Main.CourtXmlHelper
            Dim ms As New MemoryStream
            Try
                ' The configuration XML is read from the web application's Config folder through
                ' HttpContext, so this method needs an active web request.
                Dim configStream As New FileStream(System.Web.HttpContext.Current.Server.MapPath("Config\\configurare.xml"), FileMode.Open, FileAccess.Read)
                ' The buffer is sized to the whole file and filled in one Read call, then wrapped
                ' in a MemoryStream positioned at 0 for the helper.
                Dim bytes(Convert.ToInt32(configStream.Length) - 1) As Byte
                configStream.Read(bytes, 0, bytes.Length)
                configStream.Close()
                ms = New MemoryStream(bytes)
                ms.Position = 0

                ' By this point conn has been closed in the Finally above, and the same object is
                ' handed to the helper.
                courtXml.Connection = conn
                courtXml.DossierParts = parts
                courtXml.PresetParam = presetParams
                courtXml.Stream = ms
                ' SelectCourtData produces the outgoing dataset from the connection, the section
                ' flags, the preset values and the configuration stream set just above.
                ds_Send = courtXml.SelectCourtData()

            Catch ex As Exception
                Throw
            Finally
                ' Closes whichever MemoryStream ms refers to at this point, whether the initial
                ' empty one or the one holding the configuration bytes.
                ms.Close()
            End Try
        End If
        Return ds_Send
    End Function
#End Region

    ''' <summary>
    ''' Records the date on which proof of subpoena delivery was received, for the hearing
    ''' identified by SedintaGUID. Any failure is wrapped in ApplicationException.
    ''' </summary>
    Public Shared Sub Evdet_SubpoenaConfirmation(ByVal BodyData As clBodyData, ByVal MetaData As DataTransferUtilities.clMetaData)
        ' get the connection string from web.config
        Dim strConnectionString As String = System.Configuration.ConfigurationManager.ConnectionStrings("ConnectionString").ConnectionString
        Dim parameters() As SqlParameter

        With BodyData.UnpackedDataSet
            Try
                parameters = New SqlParameter(1) {}
                parameters(0) = New SqlParameter("@SedintaGUID", SqlDbType.UniqueIdentifier)
                parameters(1) = New SqlParameter("@ProofReceivingDate", SqlDbType.DateTime)

                ' Both values come from row 0 of the first table. DBNull passes through to the
                ' procedure unchanged.
                parameters(0).Value = .Tables(0).Rows(0).Item("SedintaGUID")
                parameters(1).Value = .Tables(0).Rows(0).Item("ProofReceivingDate")
                SqlHelper.ExecuteNonQuery(strConnectionString, CommandType.StoredProcedure, "sp_ProcessSubpoenaConfirmation", parameters)
            Catch ex As Exception
                Throw New System.ApplicationException(ex.Message, ex)

            End Try
        End With
    End Sub

    ''' <summary>
    ''' Gets from the court the number of created dossiers for a given national number. 
    ''' It should be 0 to process requests for partes, 1 or more to process requests for modification.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetCreatedDossiersNumber(ByVal BodyData As clBodyData, ByVal MetaData As DataTransferUtilities.clMetaData) As DataSet
        ' get the connection string from web.config
        Dim strConnectionString As String = System.Configuration.ConfigurationManager.ConnectionStrings("ConnectionString").ConnectionString

        ' The returned dataset has one table with a single untyped column. DataColumn defaults to
        ' String, so the count is stored as text, for example "1".
        Dim returnDs As New DataSet
        returnDs.Tables.Add()
        returnDs.Tables(0).Columns.Add("CreatedDossiersNumber")

        Dim parameters() As SqlParameter = New SqlParameter(1) {}
        ' The national number is taken from the first cell of the first table, whatever that
        ' column is named.
        parameters(0) = New SqlParameter("@numar_national", BodyData.UnpackedDataSet.Tables(0).Rows(0)(0))
        parameters(1) = New SqlParameter("@CreatedDossiersNumber", SqlDbType.SmallInt)
        ' The output parameter is SmallInt. If the procedure leaves it NULL, Convert.ToInt16
        ' throws and the method reports an ApplicationException.
        parameters(1).Direction = ParameterDirection.Output

        Try
            SqlHelper.ExecuteNonQuery(strConnectionString, CommandType.StoredProcedure, "sp_GetCreatedDossiersNumber", parameters)
            ' Exactly one row is added on success. By the documented rule, 0 directs the caller to
            ' the parties path and 1 or more to the modification path.
            returnDs.Tables(0).Rows.Add(New Object() {Convert.ToInt16(parameters(1).Value)})
        Catch ex As Exception
            Throw New System.ApplicationException(ex.Message, ex)
        End Try

        Return returnDs
    End Function

End Class
