' Builds court data sets for subpoenas, attachments and prisoner checks, hands them to the
' data-transfer layer, and reports transfer status back to the caller. Outgoing packages are built
' the same way in ToTargetDestination and SynchronousLogic. Each looks up the source and target
' IPs, wraps the DataSet in clBodyData and clMetaData inside a clPackageSet, and assigns an
' encryption key from DataTransporter. ToTargetDestination then writes the package to the output
' log and returns its GUID, while SynchronousLogic calls the remote web service and unpacks the
' reply. Prisoner-related transfers first confirm the party's prisoner mapping through
' CourtEVDET_VerifyPrisonerInfo, which removes the mapping when the remote answer does not match.
' Private helpers read party, hearing, institution and file data from SQL views through SqlHelper
' and shape them into named DataTables, using the connection string named "ConnectionString" from
' configuration.
#Region " imports "

Imports System.Configuration
Imports System.Text
Imports System.IO
Imports Microsoft.ApplicationBlocks.Data
Imports System.Data.SqlClient
Imports DataTransferUtilities
Imports ECRIS.Court.Entities
Imports ECRIS.Court.BusinessLogic

#End Region

''' <summary>
''' Every member is Shared, so callers use the class without creating an instance. Apart from the
''' logger the class keeps no state between calls, and each database helper passes the configured
''' connection string to SqlHelper.
''' </summary>
Public Class InitiateDataTransfer

#Region " Class Variables "

    ''' <summary>
    ''' log4net logger named after this class. Only SynchronousLogic writes to it: it logs a failed
    ''' remote call, with the target IP and the exception, before wrapping and rethrowing that
    ''' exception.
    ''' </summary>
    Private Shared ReadOnly log As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

#End Region

#Region " Special procedures for DEV/TEST "

    ''' <summary>
    ''' Builds the EVDET subpoena data set from the given ids and from subpoena file bytes the
    ''' caller has already read. It queues the data set under the ExecutionSubpoena identity for
    ''' TargetInstitutionID and returns the package GUID from ToTargetDestination. It runs no
    ''' prisoner check itself. In this class, VerifySubpoenaForEVDET is the method that runs that
    ''' check and reads a subpoena file into a byte buffer.
    ''' </summary>
    Public Shared Function CourtEVDET_Subpoena(ByVal id_dosar As Long _
            , ByVal id_citativ As Long _
            , ByVal id_sedinta As Long _
            , ByVal id_parte As Long _
            , ByVal id_adresa As Long _
            , ByVal SedintaGUID As Guid _
            , ByVal PrezentaObligatorie As Integer _
            , ByVal TargetInstitutionID As Integer _
            , ByVal docImageBuffer As Byte()) As Guid
        ' The helper takes its arguments in a different order from this method's signature:
        ' id_parte comes before id_sedinta and id_citativ. Keep that order when editing either
        ' signature, because all of these are Long and a swap would not fail to compile.
        Dim dsSubpoena As DataSet = GetSubpoenaDataSetForEVDET(id_dosar, id_parte, id_sedinta, id_citativ, SedintaGUID, PrezentaObligatorie, TargetInstitutionID, docImageBuffer)
        Return ToTargetDestination(dsSubpoena, NotificationTypeLiterals.ExecutionSubpoena, TargetInstitutionID)
    End Function

    ''' <summary>
    ''' Assembles the probation subpoena data set and queues it for TargetInstitutionID. The data
    ''' set includes a Word attachment only when id_document is non-zero and a matching attachment
    ''' exists. The identity string is passed as a literal instead of a NotificationTypeLiterals
    ''' member, so a receiver matching on identity depends on this exact text.
    ''' </summary>
    Public Shared Function CourtProbation_Subpoena(ByVal id_dosar As Long _
            , ByVal id_citativ As Long _
            , ByVal id_sedinta As Long _
            , ByVal id_parte As Long _
            , ByVal id_adresa As Long _
            , ByVal id_document As Long _
            , ByVal SedintaGUID As Guid _
            , ByVal TargetInstitutionID As Integer) As Guid
        Dim dsSubpoena As DataSet = GetSubpoenaDataSetForProbation(id_dosar, id_parte, id_sedinta, id_citativ, id_document, SedintaGUID, TargetInstitutionID)
        Return ToTargetDestination(dsSubpoena, "Court->Probation:Subpoena:", TargetInstitutionID)
    End Function

    ''' <summary>
    ''' Records an attachment for a prisoner party and queues it for the penitentiary given by
    ''' TargetInstitutionID. The steps run in a fixed order: find the hearing GUID, verify the
    ''' prisoner mapping, insert the row through EVDETAttachmentInsert with a new AttachmentGUID,
    ''' then build and queue the data set. A failed verification throws before anything is written.
    ''' The method returns the package GUID, not AttachmentGUID.
    ''' </summary>
    Public Shared Function CourtEVDET_Attachment(ByVal DocumentType As Integer _
            , ByVal DataType As Integer _
            , ByVal id_dosar As Long _
            , ByVal id_sedinta As Long _
            , ByVal id_parte As Long _
            , ByVal DocumentText As String _
            , ByVal DocumentImage() As Byte _
            , ByVal TargetInstitutionID As Integer) As Guid
        Dim connectionString As String = ConfigurationManager.ConnectionStrings("ConnectionString").ConnectionString
        ' Looks up the hearing GUID for this dossier, hearing and party. The literal
        ' id_tipentitatejudiciara value 4 is the same filter used in the fallback query of
        ' GetEVDETAttachmentTransferStatus, so the two lookups find the same hearing record.
        Dim strSQL As New StringBuilder("SELECT SedintaGUID FROM v_SubpoenaTransfer")
        strSQL.Append(" WHERE id_dosar=@id_dosar")
        strSQL.Append(" AND id_sedinta=@id_sedinta")
        strSQL.Append(" AND id_parte=@id_parte")
        strSQL.Append(" AND id_tipentitatejudiciara=").Append("4")
        Dim SedintaGUID As Guid = Guid.Empty
        ' The GUID is created once, here, so the inserted database row and the transmitted data
        ' set carry the same AttachmentGUID. The by-GUID overload of
        ' GetEVDETAttachmentTransferStatus can then find the row later.
        Dim AttachmentGUID As Guid = Guid.NewGuid
        ' If this query throws or returns no row, SedintaGUID stays Guid.Empty. That later drops
        ' @SedintaGUID from the insert parameters and puts Guid.Empty into the SedintaGUID column
        ' of the transmitted data set.
        Try
            Dim dsTemp As DataSet = SqlHelper.ExecuteDataset(connectionString, CommandType.Text, strSQL.ToString(), _
                                                             New SqlParameter("@id_dosar", id_dosar), _
                                                             New SqlParameter("@id_sedinta", id_sedinta), _
                                                             New SqlParameter("@id_parte", id_parte))
            If dsTemp.Tables.Count <> 0 AndAlso dsTemp.Tables(0).Rows.Count <> 0 Then
                ' When several hearing records match, only the first returned row is used.
                SedintaGUID = CType(dsTemp.Tables(0).Rows(0)(0), Guid)
            End If
        Catch ex As Exception

        End Try
        Dim partyCtrl As New ParteController
        Dim partyObject As Parte = partyCtrl.GetParteObjectWithDetails(id_parte)
        ' A party without an EvdetPrisonerId fails at once, without any remote call. Otherwise the
        ' remote check runs with TargetInstitutionID as the expected penitentiary. A failed check
        ' also removes the party's mapping inside CourtEVDET_VerifyPrisonerInfo before this method
        ' throws Message_PrisonerNotMapped.
        Dim verifIsOK As Boolean = partyObject.Parte_detalii.EvdetPrisonerId.HasValue
        If verifIsOK Then
            verifIsOK = CourtEVDET_VerifyPrisonerInfo(id_parte, partyObject.Parte_detalii.EvdetPrisonerId, TargetInstitutionID)
        End If
        If Not verifIsOK Then
            Throw New ApplicationException(NotificationStatusUtils.Message_PrisonerNotMapped)
        End If
        ' VB array bounds are inclusive, so sqlParams(10) holds eleven parameters, indices 0 to
        ' 10. Index 4 is @SedintaGUID, the parameter that may be removed below.
        Dim sqlParams(10) As SqlParameter
        sqlParams(0) = New SqlParameter("@DocumentType", SqlDbType.Int)
        sqlParams(1) = New SqlParameter("@DataType", SqlDbType.Int)
        sqlParams(2) = New SqlParameter("@DocumentText", SqlDbType.Text)
        sqlParams(3) = New SqlParameter("@DocumentImage", SqlDbType.Image)
        sqlParams(4) = New SqlParameter("@SedintaGUID", SqlDbType.UniqueIdentifier)
        sqlParams(5) = New SqlParameter("@AttachmentGUID", SqlDbType.UniqueIdentifier)
        sqlParams(6) = New SqlParameter("@TransferStatus", SqlDbType.Int)       '0 Default
        sqlParams(7) = New SqlParameter("@TransferDate", SqlDbType.DateTime)
        sqlParams(8) = New SqlParameter("@id_sedinta", SqlDbType.BigInt)
        sqlParams(9) = New SqlParameter("@id_parte", SqlDbType.BigInt)
        sqlParams(10) = New SqlParameter("@TargetInstitutieID", SqlDbType.BigInt)
        sqlParams(0).Value = DocumentType
        sqlParams(1).Value = DataType
        sqlParams(2).Value = DocumentText
        sqlParams(3).Value = DocumentImage
        sqlParams(4).Value = SedintaGUID
        sqlParams(5).Value = AttachmentGUID
        sqlParams(6).Value = 0           '0 Default
        sqlParams(7).Value = Now
        sqlParams(8).Value = id_sedinta
        sqlParams(9).Value = id_parte
        sqlParams(10).Value = TargetInstitutionID
        ' set attachment in pending status (no hearing info)
        If SedintaGUID = Guid.Empty Then
            ' Removal goes by position, so it depends on @SedintaGUID staying at index 4.
            ' Reordering the assignments above would silently drop a different parameter. After
            ' removal the stored procedure receives ten parameters.
            Dim tmpList As List(Of SqlParameter) = New List(Of SqlParameter)(sqlParams)
            tmpList.RemoveAt(4)
            sqlParams = tmpList.ToArray
        End If
        ' The row is inserted before the package is built and queued. An exception after this
        ' point therefore leaves the row in place with TransferStatus 0, but no package is queued
        ' for it.
        SqlHelper.ExecuteNonQuery(connectionString, CommandType.StoredProcedure, "EVDETAttachmentInsert", sqlParams)
        ' The penitentiary column of the attachment table receives TargetInstitutionID. A second
        ' table, dtPartyInfo from GetPartyInfoForEVDET, is added next, and the data set is then
        ' queued under ExecutionDataTransfer_Attachment.
        Dim dsAttachment As DataSet = GetAttachmentDatasetForEVDET(DocumentType, DataType, SedintaGUID, AttachmentGUID, DocumentText, DocumentImage, TargetInstitutionID)
        ' add extra tables
        dsAttachment.Tables.Add(GetPartyInfoForEVDET(id_parte))
        ' send data
        Return ToTargetDestination(dsAttachment, NotificationTypeLiterals.ExecutionDataTransfer_Attachment, TargetInstitutionID)
    End Function

    Public Shared Function CourtProbation_EvaluationRequest() As Guid

    End Function

#End Region

#Region " Special procedures for DEV/TEST "

    ''' <summary>
    ''' Reads the file at PathFileName into a one-row test table and queues it under the literal
    ''' identity "A-&gt;B:TestCase:" for TargetInstitutionID. It returns the package GUID that
    ''' ToTargetDestination placed in the metadata.
    ''' </summary>
    Public Shared Function AB_TestCase(ByVal PathFileName As String, ByVal TargetInstitutionID As Integer) As Guid

        Dim dsTest As DataSet = GetTestDataSet(PathFileName, TargetInstitutionID)
        Return ToTargetDestination(dsTest, "A->B:TestCase:", TargetInstitutionID)
    End Function

#End Region

    ''' <summary>
    ''' Wraps DataToTransfer in a package and writes it to the output log through DataTransporter;
    ''' it does not call the target here. The returned GUID is the one stored in the package
    ''' metadata, so callers can use it to identify this package. TargetInstitutionID is declared as
    ''' String, and Integer arguments reach it through VB implicit conversion. The value is
    ''' converted back with CType for the IP lookup, so a non-numeric string throws at that point.
    ''' </summary>
    Public Shared Function ToTargetDestination(ByVal DataToTransfer As DataSet _
                          , ByVal DataIdentity As String _
                          , ByVal TargetInstitutionID As String) As Guid
        '----------------------------------------------------------------
        '-- ToTargeDestination :
        '----------------------------------------------------------------

        Dim ConnectionString As String = ConfigurationManager.ConnectionStrings("ConnectionString").ConnectionString
        ' A new GUID is created on each call. It goes into clMetaData and is also the return
        ' value, which ties the caller's result to the queued package.
        Dim RetGuid As Guid = Guid.NewGuid
        Dim EncriptionKey As String
        '----------------------------------------------------------------
        '-- create the datatransfer objects
        '----------------------------------------------------------------

        'get source and targer IP addresses
        Dim SourceIP As String = String.Empty
        Dim TargetIP As String = String.Empty
        ' GetSourceDestinationIPs fills SourceIP and TargetIP through ByRef arguments and returns
        ' False when no target address is configured for the institution. The thrown message
        ' appends the institution id to the resource text so the missing configuration can be
        ' identified.
        If Not Utilities.GetSourceDestinationIPs(SourceIP, CType(TargetInstitutionID, Integer), TargetIP) Then
            Throw New Exception(Resources.GlobalResources.Target_ip_address_not_specified & TargetInstitutionID.ToString)
        End If

        ' The metadata carries the identity string naming the kind of data, the target and source
        ' IPs, the creation time and the package GUID. SynchronousLogic builds its metadata with
        ' the same argument order.
        Dim MetaData As New clMetaData(DataIdentity _
                     , TargetIP _
                     , SourceIP _
                     , Now() _
                     , RetGuid _
                     , Nothing)

        Dim BodyData As New clBodyData(DataToTransfer, Nothing)
        Dim PackageSet As New clPackageSet(BodyData, MetaData)

        '----------------------------------------------------------------
        '-- assign and write the data in the Output Log 
        '-- located at ConnectionString
        '----------------------------------------------------------------

        'get encryption key and assign it to the package
        Dim dt As New DataTransporter(ConnectionString)
        ' The key comes from a DataTransporter bound to the same connection string. It is assigned
        ' to the package before PutPackageToOutputLog writes the package, which keeps the same
        ' order as in SynchronousLogic.
        EncriptionKey = dt.GetEncryptionKey()
        PackageSet.AssignEncryptionKey(EncriptionKey)
        dt.PutPackageToOutputLog(PackageSet)
        Return RetGuid
    End Function

    ''' <summary>
    ''' Asks the penitentiary side, synchronously, whether prisonerID is valid for penitentiaryID.
    ''' The request is a single table with one PrisonerID column and one row. The reply's first row
    ''' must have PrisonerStateId equal to 1 and PenitentiaryId equal to penitentiaryID. Any other
    ''' outcome, including a missing or empty reply, removes the party's mapping and returns False.
    ''' For example, a reply with PrisonerStateId 1 and PenitentiaryId 7, when penitentiaryID is 5,
    ''' takes the second branch and returns False.
    ''' </summary>
    Public Shared Function CourtEVDET_VerifyPrisonerInfo(ByVal id_parte As Long, ByVal prisonerID As Integer, ByVal penitentiaryID As Integer) As Boolean
        '
        ' try to retrieve prisoner information.. if any synchronous call result in error!
        '
        Dim DataToTransfer As New DataSet
        Dim resultData As DataSet
        ' bind data for transfer
        Dim tbPrisoner As New DataTable
        tbPrisoner.Columns.Add(New DataColumn("PrisonerID", Type.GetType("System.Int32")))
        tbPrisoner.Rows.Add(New Object() {prisonerID})
        DataToTransfer.Tables.Add(tbPrisoner)
        ' send to EVDET to be processed
        resultData = SynchronousLogic(DataToTransfer, NotificationTypeLiterals.ExecutionPrisonerInfo, penitentiaryID.ToString)
        Dim blnResult As Boolean
        ' OrElse stops at the first true test, so Rows(0) is indexed only after the checks for
        ' Nothing, no tables and no rows have passed. The PrisonerStateId comparison runs
        ' late-bound on the Object cell value.
        If resultData Is Nothing OrElse resultData.Tables.Count = 0 OrElse resultData.Tables(0).Rows.Count = 0 _
            OrElse Not resultData.Tables(0).Rows(0)("PrisonerStateId") = 1 Then
            CourtEVDET_UnmapPrisonerInfo(id_parte, prisonerID)
            blnResult = False
        ElseIf CType(resultData.Tables(0).Rows(0)("PenitentiaryId"), Integer) <> penitentiaryID Then
            CourtEVDET_UnmapPrisonerInfo(id_parte, prisonerID)
            blnResult = False
        Else
            blnResult = True
        End If
        Return blnResult
    End Function


    ''' <summary>
    ''' Runs the sp_UnmapParty stored procedure with the party id and the prisoner id.
    ''' CourtEVDET_VerifyPrisonerInfo calls it on both of its failure branches.
    ''' </summary>
    Public Shared Function CourtEVDET_UnmapPrisonerInfo(ByVal id_parte As Long, ByVal prisonerID As Integer)
        Dim connectionString As String = ConfigurationManager.ConnectionStrings("ConnectionString").ConnectionString
        Dim retVal
        Dim sqlParams(1) As SqlParameter
        sqlParams(0) = New SqlParameter("@id_parte", SqlDbType.BigInt)
        sqlParams(1) = New SqlParameter("@EvdetPrisonerId", SqlDbType.Int)
        sqlParams(0).Value = id_parte
        sqlParams(1).Value = prisonerID
        SqlHelper.ExecuteNonQuery(connectionString, CommandType.StoredProcedure, "sp_UnmapParty", sqlParams)
        Return retVal
    End Function
    ''' <summary>
    ''' Builds a package the same way as ToTargetDestination, but sends it straight to the target's
    ''' data-transfer web service and returns the unpacked reply instead of queueing the package.
    ''' The reply is unpacked with the same encryption key that was assigned to the outgoing
    ''' package.
    ''' </summary>
    Public Shared Function SynchronousLogic(ByVal DataToTransfer As DataSet _
                      , ByVal DataIdentity As String _
                      , ByVal TargetInstitutionID As String) As DataSet
        '----------------------------------------------------------------
        '-- SynchronousLogic :
        '----------------------------------------------------------------
        Dim RetDataSet As DataSet

        Dim ConnectionString As String = ConfigurationManager.ConnectionStrings("ConnectionString").ConnectionString
        ' This GUID only labels the request metadata. Unlike in ToTargetDestination, it is not
        ' returned to the caller.
        Dim RetGuid As Guid = Guid.NewGuid
        Dim EncriptionKey As String
        '----------------------------------------------------------------
        '-- create the datatransfer objects
        '----------------------------------------------------------------

        'get source and targer IP addresses
        Dim SourceIP As String = String.Empty
        Dim TargetIP As String = String.Empty
        If Not Utilities.GetSourceDestinationIPs(SourceIP, CType(TargetInstitutionID, Integer), TargetIP) Then
            Throw New Exception(Resources.GlobalResources.Target_ip_address_not_specified & TargetInstitutionID.ToString)
        End If

        Dim MetaData As New clMetaData(DataIdentity _
                     , TargetIP _
                     , SourceIP _
                     , Now() _
                     , RetGuid _
                     , Nothing)

        Dim BodyData As New clBodyData(DataToTransfer, Nothing)
        Dim PackageSet As New clPackageSet(BodyData, MetaData)

        'get encryption key and assign it to the package
        Dim dt As New DataTransporter(ConnectionString)
        EncriptionKey = dt.GetEncryptionKey()
        PackageSet.AssignEncryptionKey(EncriptionKey)
        '----------------------------------------------------------------
        '-- remote call to ECRISDataTransferWebService
        '----------------------------------------------------------------
        Dim DTWebService As New wsDataTransfer.Service
        ' The service address is rebuilt on every call from the target IP stored in the package
        ' metadata, using plain HTTP and a fixed service path. Changing where
        ' GetSourceDestinationIPs reads its IPs therefore changes which server is called.
        DTWebService.Url = "http://" + PackageSet.MetaData.TargetIP + "/ECRISDataTransferWebService/DataTransferWS.asmx"
        Try
            ' The packed data set and packed metadata are sent in one call. Any exception is
            ' logged together with the target IP, then rethrown wrapped in a new exception that
            ' keeps the original as InnerException.
            RetDataSet = DTWebService.CallRemoteFunction(PackageSet.BodyData.PackedDataSet, PackageSet.MetaData.PackedMetaData)
        Catch ex As Exception
            log.Error(String.Format(":error:SynchronousLogic:Remote call to 'http://{0}/ECRISDataTransferWebService' failed!", PackageSet.MetaData.TargetIP), ex)
            Throw New Exception(String.Format(":error:SynchronousLogic:Remote call to 'http://{0}/ECRISDataTransferWebService' failed!<br>", PackageSet.MetaData.TargetIP), ex)
        End Try


        Try
            ' Wrapping the returned data set in clBodyData with the key produces the unpacked data
            ' set. Any error in this step is reported as a decryption failure, with the cause kept
            ' as the inner exception.
            Dim BodyData2 As New clBodyData(RetDataSet, EncriptionKey)
            Return BodyData2.UnpackedDataSet
        Catch ex As Exception
            Throw New Exception(":error:SynchronousLogic:Decryption was not successful!", ex)
        End Try

    End Function


    ''' <summary>
    ''' Reads the subpoena transfer record for one dossier, hearing, party and
    ''' id_tipentitatejudiciara, and returns its InfoMessage. TransferStatusName receives an HTML
    ''' fragment: the status label, an initiated line and a confirmation line, separated by
    ''' &lt;br/&gt;. Each date appears as dd/MM/yyyy HH:mm, or as "-" when null. InitiationDate is
    ''' written only when DateOfIssue is present. With no matching row, the return value and
    ''' TransferStatusName are empty and InitiationDate keeps whatever the caller passed.
    ''' </summary>
    Public Shared Function GetSubpoenaTransferStatus(ByVal id_dosar As Long _
                            , ByVal id_sedinta As Long _
                            , ByVal id_parte As Long _
                            , ByVal id_tipentitatejudiciara As Long _
                            , ByRef TransferStatusName As String _
                            , Optional ByRef InitiationDate As Date = Nothing) As String
        Dim TransferStatus As Integer = 0
        Dim InfoMessage As String = String.Empty
        Dim strSQL As String
        Dim connectionString As String = ConfigurationManager.ConnectionStrings("ConnectionString").ConnectionString
        Dim rez As DataSet
        Dim DateOfResponseString As String

        TransferStatusName = String.Empty

        strSQL = String.Empty
        strSQL &= "SELECT TransferStatus, InfoMessage, DateOfIssue, DateOfResponse "
        strSQL &= "FROM v_SubpoenaTransfer_Citatii "
        strSQL &= "WHERE id_dosar = @id_dosar "
        strSQL &= "AND id_sedinta = @id_sedinta "
        strSQL &= "AND id_parte = @id_parte "
        strSQL &= "AND id_tipentitatejudiciara = @id_tipentitatejudiciara "

        rez = SqlHelper.ExecuteDataset(connectionString, CommandType.Text, strSQL, _
                                       New SqlParameter("@id_dosar", id_dosar), _
                                       New SqlParameter("@id_sedinta", id_sedinta), _
                                       New SqlParameter("@id_parte", id_parte), _
                                       New SqlParameter("@id_tipentitatejudiciara", id_tipentitatejudiciara))

        ' Only the first row is read. The code indexes Tables(0) without checking it, relying on
        ' ExecuteDataset returning a result table for the SELECT.
        If rez.Tables(0).Rows.Count > 0 Then
            ' FormatHelper gets "0" as its fallback before Integer.Parse. The parsed number is
            ' mapped by TransferStatusIDtoName, where values outside 0, 1, -1, 2 and 3 give an
            ' empty label.
            TransferStatusName = TransferStatusIDtoName(Integer.Parse(Utilities.FormatHelper(rez.Tables(0).Rows(0).Item("TransferStatus"), "0")))
            ' DateOfResponseString is reused for both lines. It first holds DateOfIssue for the
            ' initiated line, then is reset to "-" and filled from DateOfResponse for the
            ' confirmation line.
            DateOfResponseString = "-"
            If rez.Tables(0).Rows(0).Item("DateOfIssue") IsNot DBNull.Value Then
                DateOfResponseString = CDate(rez.Tables(0).Rows(0).Item("DateOfIssue")).ToString("dd/MM/yyyy HH:mm")
                InitiationDate = CDate(rez.Tables(0).Rows(0).Item("DateOfIssue"))
            End If
            TransferStatusName &= "<br/>" & Resources.GlobalResources.Date_Initiated & DateOfResponseString
            DateOfResponseString = "-"
            If rez.Tables(0).Rows(0).Item("DateOfResponse") IsNot DBNull.Value Then
                DateOfResponseString = CDate(rez.Tables(0).Rows(0).Item("DateOfResponse")).ToString("dd/MM/yyyy HH:mm")
            End If
            TransferStatusName &= "<br/>" & Resources.GlobalResources.Date_Confirmation & DateOfResponseString
            ' InfoMessage is passed through FormatHelper with an empty-string fallback before it
            ' becomes the return value.
            InfoMessage = Utilities.FormatHelper(rez.Tables(0).Rows(0).Item("InfoMessage"), "")
        End If

        Return InfoMessage
    End Function


    ''' <summary>
    ''' Returns the transfer status for a hearing GUID. ExecuteScalar reads the first column of the
    ''' first row. A missing row returns 0, which is also the value of the first status, so only an
    ''' empty TransferStatusName separates "no record" from status 0.
    ''' </summary>
    Public Shared Function GetSubpoenaTransferStatus(ByVal SedintaGUID As Guid _
                                                     , ByRef TransferStatusName As String) As Integer

        Dim strSQL As String
        Dim connectionString As String = ConfigurationManager.ConnectionStrings("ConnectionString").ConnectionString
        Dim rez As Object

        Dim TransferStatus As Integer = 0
        TransferStatusName = String.Empty
        strSQL = String.Empty
        strSQL &= "SELECT TransferStatus "
        strSQL &= "FROM v_SubpoenaTransfer "
        strSQL &= "WHERE SedintaGUID = @SedintaGUID "

        rez = SqlHelper.ExecuteScalar(connectionString, CommandType.Text, strSQL, New SqlParameter("@SedintaGUID", SedintaGUID))
        If rez IsNot Nothing Then
            TransferStatus = CInt(rez)
            TransferStatusName = TransferStatusIDtoName(TransferStatus)
        End If

        Return TransferStatus

    End Function

    ''' <summary>
    ''' First looks for an attachment record by hearing, party, document type and data type. If none
    ''' exists, it finds the party's hearing GUID in v_SubpoenaTransfer and looks for an attachment
    ''' with that GUID and the same two types. Every query selects the literal 0, so a found record
    ''' always gives 0 with the label for 0. When nothing is found the result is also 0 but
    ''' TransferStatusName stays empty. id_dosar is used only in the fallback lookup.
    ''' </summary>
    Public Shared Function GetEVDETAttachmentTransferStatus(ByVal id_dosar As Long _
                                                  , ByVal id_sedinta As Long _
                                                  , ByVal id_parte As Long _
                                                  , ByVal DocumentType As Integer _
                                                  , ByVal DataType As Integer _
                                                  , ByRef TransferStatusName As String) As Integer

        Dim connectionString As String = ConfigurationManager.ConnectionStrings("ConnectionString").ConnectionString
        Dim rez As Object

        Dim res As Integer = 0
        Dim SedintaGUID As Guid
        TransferStatusName = String.Empty
        Dim strSQL As New StringBuilder()
        strSQL.Append("SELECT 0 as TransferStatus ")
        strSQL.Append("FROM v_EVDETAttachmentTransfer ")
        strSQL.Append("WHERE id_sedinta = @id_sedinta ")
        strSQL.Append("AND id_parte = @id_parte ")
        strSQL.Append("AND DocumentType = @DocumentType ")
        strSQL.Append("AND DataType = @DataType ")
        '
        'Check if EVDETAttachment record exists
        'If exists res = 0 Transfer Status
        'Else check if an will be transfered for the party
        '
        rez = SqlHelper.ExecuteScalar(connectionString, CommandType.Text, strSQL.ToString, _
                                      New SqlParameter("@id_sedinta", id_sedinta), _
                                      New SqlParameter("@id_parte", id_parte), _
                                      New SqlParameter("@DocumentType", DocumentType), _
                                      New SqlParameter("@DataType", DataType))
        ' ExecuteScalar returns Nothing when the query yields no rows. That is what sends control
        ' into the fallback branch.
        If rez IsNot Nothing Then
            res = CInt(rez)
            TransferStatusName = TransferStatusIDtoName(res)
        Else
            strSQL = New StringBuilder()
            strSQL.Append("SELECT SedintaGUID ")
            strSQL.Append("FROM v_SubpoenaTransfer ")
            strSQL.Append("WHERE id_dosar = @id_dosar ")
            strSQL.Append("AND id_sedinta = @id_sedinta ")
            strSQL.Append("AND id_parte = @id_parte ")
            strSQL.Append("AND id_tipentitatejudiciara=4 ")
            SedintaGUID = Guid.Empty
            rez = SqlHelper.ExecuteScalar(connectionString, CommandType.Text, strSQL.ToString, _
                                          New SqlParameter("@id_dosar", id_dosar), _
                                          New SqlParameter("@id_sedinta", id_sedinta), _
                                          New SqlParameter("@id_parte", id_parte))
            ' The second search matches by SedintaGUID alone, without the id_sedinta and id_parte
            ' columns. The filter value 4 matches the hearing lookup in CourtEVDET_Attachment.
            If rez IsNot Nothing Then
                SedintaGUID = CType(rez, Guid)
                strSQL = New StringBuilder()
                strSQL.Append("SELECT 0 as TransferStatus ")
                strSQL.Append("FROM v_EVDETAttachmentTransfer ")
                strSQL.Append("WHERE SedintaGUID = @SedintaGUID ")
                strSQL.Append("AND DocumentType = @DocumentType ")
                strSQL.Append("AND DataType = @DataType ")
                rez = SqlHelper.ExecuteScalar(connectionString, CommandType.Text, strSQL.ToString, _
                                              New SqlParameter("@SedintaGUID", SedintaGUID), _
                                              New SqlParameter("@DocumentType", DocumentType), _
                                              New SqlParameter("@DataType", DataType))
                If rez IsNot Nothing Then
                    res = CInt(rez)
                    TransferStatusName = TransferStatusIDtoName(res)
                End If
            End If

        End If


        Return res

    End Function

    ''' <summary>
    ''' Finds an attachment by the AttachmentGUID created in CourtEVDET_Attachment. The query
    ''' selects the literal 0, so the result is 0 whether or not a record exists. Only
    ''' TransferStatusName, either the label for 0 or empty, shows which case occurred.
    ''' </summary>
    Public Shared Function GetEVDETAttachmentTransferStatus(ByVal AttachmentGUID As Guid _
                                                , ByRef TransferStatusName As String) As Integer

        Dim connectionString As String = ConfigurationManager.ConnectionStrings("ConnectionString").ConnectionString
        Dim rez As Object

        Dim TransferStatus As Integer = 0
        TransferStatusName = String.Empty
        Dim strSQL As String
        strSQL = String.Empty
        strSQL &= "SELECT 0 as TransferStatus "
        strSQL &= "FROM v_EVDETAttachmentTransfer "
        strSQL &= "WHERE AttachmentGUID = @AttachmentGUID "

        rez = SqlHelper.ExecuteScalar(connectionString, CommandType.Text, strSQL, New SqlParameter("@AttachmentGUID", AttachmentGUID))
        If rez IsNot Nothing Then
            TransferStatus = CInt(rez)
            TransferStatusName = TransferStatusIDtoName(TransferStatus)
        End If

        Return TransferStatus

    End Function

    ''' <summary>
    ''' Maps a numeric status to a localized label from GlobalResources. 0 means transfer in
    ''' progress, 1 means transferred, -1 means failed, 2 means transferred and accepted, and 3
    ''' means transferred but not accepted. Any other value, for example 4, returns an empty string.
    ''' </summary>
    Private Shared Function TransferStatusIDtoName(ByVal TransferStatus As Integer) As String
        '
        'Returns Transfer Status Label according to ID
        '
        Dim LabelToReturn As String
        If TransferStatus = 0 Then
            LabelToReturn = Resources.GlobalResources.Transfering_data_to_destination_institution
        ElseIf TransferStatus = 1 Then
            LabelToReturn = Resources.GlobalResources.Data_transfered_to_destination_institution
        ElseIf TransferStatus = -1 Then
            LabelToReturn = Resources.GlobalResources.Data_failed_to_transfer_to_destination_institution
        ElseIf TransferStatus = 2 Then
            LabelToReturn = Resources.GlobalResources.Data_transfered_and_accepted_to_destination_system
        ElseIf TransferStatus = 3 Then
            LabelToReturn = Resources.GlobalResources.Data_transfered_but_not_accepted_from_the_destination_system
        Else
            LabelToReturn = String.Empty
        End If
        Return LabelToReturn
    End Function

    ''' <summary>
    ''' Builds dsCourtSubpoena for a probation office. The dtObjects table from getDosarObjects
    ''' comes first, then one-row tables about the accused, the issuing court, the hearing and the
    ''' probation office. Party and institution lookups index Rows(0) directly, so a missing party
    ''' or current-institution row raises an exception instead of producing a partial data set.
    ''' </summary>
    Private Shared Function GetSubpoenaDataSetForProbation(ByVal id_dosar As Long, ByVal id_parte As Long, ByVal id_sedinta As Long _
                                                           , ByVal id_citativ As Long, ByVal id_document As Long, ByVal SedintaGUID As Guid, ByVal TargetInstitutieID As Integer) As DataSet

        Dim row As DataRow
        Dim col As DataColumn
        Dim dsSubpoena As DataSet
        Dim dsInstitutie As DataSet
        Dim dsParte As DataSet

        'Date About Accused Part
        Dim dtAccused As DataTable
        ' The two-byte array is never sent. Only its type, Byte(), is used to declare the
        ' document_image column.
        Dim bytDocumentImageArray() As Byte = New Byte(1) {1, 1}
        'Date About Issuer (Court Office)
        Dim dtIssuer As DataTable
        Dim strHearingInfo As String

        'Date About Probation Office
        Dim dtProbationOffice As DataTable
        Dim strProbationOfficeInfo As String

        'Hearing Info
        Dim dtHearing As DataTable

        '
        ' Accused Info Table
        '
        dtAccused = New DataTable("dtInfoAboutAccused")
        col = New DataColumn("id_dosar", Type.GetType("System.Int64"))
        dtAccused.Columns.Add(col)
        col = New DataColumn("SedintaGUID", Type.GetType("System.Guid"))
        dtAccused.Columns.Add(col)
        col = New DataColumn("numar_national", Type.GetType("System.String"))
        dtAccused.Columns.Add(col)
        col = New DataColumn("person_name", Type.GetType("System.String"))
        dtAccused.Columns.Add(col)
        col = New DataColumn("person_initials", Type.GetType("System.String"))
        dtAccused.Columns.Add(col)
        col = New DataColumn("person_surname", Type.GetType("System.String"))
        dtAccused.Columns.Add(col)
        col = New DataColumn("document_image", bytDocumentImageArray.GetType)
        dtAccused.Columns.Add(col)
        col = New DataColumn("document_name", Type.GetType("System.String"))
        dtAccused.Columns.Add(col)
        col = New DataColumn("date_of_birth", Type.GetType("System.DateTime"))
        dtAccused.Columns.Add(col)
        col = New DataColumn("underaged", Type.GetType("System.Int32"))
        dtAccused.Columns.Add(col)
        col = New DataColumn("tip_adresa", Type.GetType("System.Int32"))
        dtAccused.Columns.Add(col)
        col = New DataColumn("QualityOfTheParty", Type.GetType("System.String"))
        dtAccused.Columns.Add(col)
        col = New DataColumn("Address", Type.GetType("System.String"))
        dtAccused.Columns.Add(col)

        row = dtAccused.NewRow
        ' GetParteDetalii orders address rows by id_adresa descending, so Rows(0) is the party's
        ' row with the highest id_adresa.
        dsParte = GetParteDetalii(id_dosar, id_parte)
        row("id_dosar") = id_dosar
        row("SedintaGUID") = SedintaGUID
        ' Long.Parse(CStr(id_dosar)) converts the Long to a string and back, giving the same
        ' value. GetDossieById receives the dossier id unchanged.
        row("numar_national") = Utilities.GetDossieById(Long.Parse(CStr(id_dosar))).Numar_national
        ' Here person_name takes pf_nume and person_surname takes pf_prenume.
        ' GetSubpoenaDataSetForEVDET assigns these two source columns the other way round.
        row("person_name") = dsParte.Tables(0).Rows(0)("pf_nume")
        row("person_initials") = dsParte.Tables(0).Rows(0)("pf_initiala")
        row("person_surname") = dsParte.Tables(0).Rows(0)("pf_prenume")
        row("document_image") = Nothing
        row("document_name") = String.Empty
        '
        ' Populate "rechisitoriu" attachment info (image and filename)
        '
        If id_document <> 0 Then
            Dim dsRechisitoriu As DataSet = GetRechisitoriuAttachment(id_document)
            If dsRechisitoriu.Tables(0).Rows.Count > 0 Then
                row("document_image") = dsRechisitoriu.Tables(0).Rows(0)("AttachmentContent")
                row("document_name") = dsRechisitoriu.Tables(0).Rows(0)("AttachmentName")
            End If
        End If
        ' Birth date and address type are sent as null and underaged as 0, whatever the fetched
        ' party row contains in its data_nastere, tip_adresa and minor columns.
        row("date_of_birth") = DBNull.Value
        row("underaged") = 0
        row("tip_adresa") = DBNull.Value
        ' QualityOfTheParty is a String column, filled from the id_tipcalitateparte value, so the
        ' id is sent in text form.
        row("QualityOfTheParty") = dsParte.Tables(0).Rows(0)("id_tipcalitateparte")
        row("Address") = dsParte.Tables(0).Rows(0)("adresa")
        dtAccused.Rows.Add(row)

        '
        ' Issuer Info Table
        '
        dtIssuer = New DataTable("dtInfoAboutTheIssuer")
        col = New DataColumn("court_office_id", Type.GetType("System.Int32"))
        dtIssuer.Columns.Add(col)
        col = New DataColumn("court_office_nume", Type.GetType("System.String"))
        dtIssuer.Columns.Add(col)
        col = New DataColumn("date_of_request", Type.GetType("System.DateTime"))
        dtIssuer.Columns.Add(col)

        row = dtIssuer.NewRow
        ' v_Institutie_Curenta is read without a filter. Only its first row supplies the court id
        ' and name.
        dsInstitutie = getInstitutieCurrenta()
        row("court_office_id") = dsInstitutie.Tables(0).Rows(0)("id")
        row("court_office_nume") = dsInstitutie.Tables(0).Rows(0)("nume")
        row("date_of_request") = Now
        dtIssuer.Rows.Add(row)
        '
        ' HearingInfo Info Table
        '
        dtHearing = New DataTable("dtInfoAboutTheHearing")
        col = New DataColumn("DateAndTimeOfHearing", Type.GetType("System.DateTime"))
        dtHearing.Columns.Add(col)
        col = New DataColumn("PlaceOfHearing", Type.GetType("System.String"))
        dtHearing.Columns.Add(col)
        col = New DataColumn("FormalInvitation", Type.GetType("System.Int32"))
        dtHearing.Columns.Add(col)
        col = New DataColumn("TheRightToDefender", Type.GetType("System.Int32"))
        dtHearing.Columns.Add(col)
        col = New DataColumn("TheRightToAccessDossier", Type.GetType("System.Int32"))
        dtHearing.Columns.Add(col)
        row = dtHearing.NewRow
        ' getHearingInfo returns date|time|room. Parts 0 and 1 are joined with a space and
        ' converted by the DateTime column, and part 2 becomes the room with a "Sala: " prefix.
        ' For the input "d|t|R" the row gets "d t" and "Sala: R".
        strHearingInfo = getHearingInfo(id_sedinta, id_citativ, id_dosar)
        row("DateAndTimeOfHearing") = Split(strHearingInfo, "|")(0) & " " & Split(strHearingInfo, "|")(1)
        row("PlaceOfHearing") = "Sala: " & Split(strHearingInfo, "|")(2)
        ' These three flags are always set to 1 for probation subpoenas, regardless of the hearing
        ' data.
        row("FormalInvitation") = 1
        row("TheRightToDefender") = 1
        row("TheRightToAccessDossier") = 1
        dtHearing.Rows.Add(row)
        '
        ' Probation Office Info Table
        '
        dtProbationOffice = New DataTable("dtInfoAboutProbationOffice")
        col = New DataColumn("probation_office_id", Type.GetType("System.Int32"))
        dtProbationOffice.Columns.Add(col)
        col = New DataColumn("probation_office_nume", Type.GetType("System.String"))
        dtProbationOffice.Columns.Add(col)
        col = New DataColumn("probation_office_IP", Type.GetType("System.String"))
        dtProbationOffice.Columns.Add(col)
        row = dtProbationOffice.NewRow
        ' getInstitutieParameters returns name|IP for the target institution. If its lookup throws
        ' it returns "|", which splits into two empty strings, so the row then carries an empty
        ' name and IP instead of failing.
        strProbationOfficeInfo = getInstitutieParameters(TargetInstitutieID)
        row("probation_office_id") = TargetInstitutieID
        row("probation_office_nume") = Split(strProbationOfficeInfo, "|")(0)
        row("probation_office_IP") = Split(strProbationOfficeInfo, "|")(1)
        dtProbationOffice.Rows.Add(row)
        ' assembly the data set
        dsSubpoena = New DataSet("dsCourtSubpoena")
        ' Called on the new data set before the other tables are added, so dtObjects is the first
        ' table in dsCourtSubpoena, followed by the four tables built above.
        Call getDosarObjects(id_dosar, dsSubpoena)
        dsSubpoena.Tables.Add(dtAccused)
        dsSubpoena.Tables.Add(dtIssuer)
        dsSubpoena.Tables.Add(dtHearing)
        dsSubpoena.Tables.Add(dtProbationOffice)

        Return dsSubpoena
    End Function

    ''' <summary>
    ''' Returns a data set with a single table, "dt", holding at most one attachment with MIME type
    ''' application/msword for the document id. The table is empty when no such attachment exists,
    ''' and the caller checks for that.
    ''' </summary>
    Private Shared Function GetRechisitoriuAttachment(ByVal DocumentID As Long) As DataSet
        Dim connectionString As String = ConfigurationManager.ConnectionStrings("ConnectionString").ConnectionString
        Dim strSQL As New StringBuilder

        Dim ds As DataSet

        strSQL.Append("SELECT TOP 1 AttachmentContent, AttachmentName FROM v_Attachment ")
        strSQL.Append("WHERE MimeType = 'application/msword' ")
        strSQL.Append("AND DocumentId = @DocumentId ")

        ds = New DataSet("ds")
        SqlHelper.FillDataset(connectionString, CommandType.Text, strSQL.ToString, ds, New String() {"dt"}, _
                              New SqlParameter("@DocumentId", DocumentID))

        Return ds

    End Function

    ''' <summary>
    ''' Resolves a file-path id to its directory string from v_L_Cale_Fisier. With no matching row
    ''' Rows(0) throws, and VerifySubpoenaForEVDET turns that into its file-not-found message.
    ''' </summary>
    Private Shared Function GetCitatieDirectory(ByVal id_cale_fisier As Long) As String
        Dim connectionString As String = ConfigurationManager.ConnectionStrings("ConnectionString").ConnectionString
        Dim strSQL As New StringBuilder

        Dim ds As DataSet

        strSQL.Append("SELECT cale_fisier FROM v_L_Cale_Fisier ")
        strSQL.Append("WHERE id_cale_fisier = @id_cale_fisier ")

        ds = New DataSet("ds")
        SqlHelper.FillDataset(connectionString, CommandType.Text, strSQL.ToString, ds, New String() {"dt"}, _
                              New SqlParameter("@id_cale_fisier", id_cale_fisier))

        Return ds.Tables(0).Rows(0).Item("cale_fisier").ToString

    End Function

    ''' <summary>
    ''' Reads the whole subpoena file &lt;director&gt;\&lt;id_citatie&gt;.html into a byte array. A
    ''' missing trailing backslash is added, so "D:\docs" and "D:\docs\" give the same path. A
    ''' zero-length file returns Nothing rather than an empty array. A missing file throws from the
    ''' FileStream constructor.
    ''' </summary>
    Private Shared Function CitesteCitatie(ByVal id_citatie As String, ByVal director As String) As Byte()

        Dim b As Byte()
        Dim fs As FileStream
        Dim tempFName As Object

        If Not director.ToString.EndsWith("\") Then
            director += "\"
        End If

        tempFName = director & id_citatie & ".html"
        fs = New FileStream(CType(tempFName, String), FileMode.Open)
        If fs.Length = 0 Then
            fs.Close()
            CitesteCitatie = Nothing
            Exit Function
        End If


        ' ReDim with upper bound Length - 1 gives exactly Length bytes. The CInt conversions limit
        ' the file size to Integer.MaxValue bytes and throw an overflow exception above that.
        ReDim b(CInt(fs.Length) - 1)
        fs.Read(b, 0, CInt(fs.Length))
        fs.Close()
        Return b
    End Function

    ''' <summary>
    ''' Checks that the party is mapped to a valid prisoner, then loads the subpoena HTML for the
    ''' citativ into the ByRef docImageBuffer. The mapping check reads the party's rows with
    ''' tip_adresa 1. It throws Message_PrisonerNotMapped when EvdetPrisonerId is null or the remote
    ''' check fails. Every failure while locating or reading the file becomes
    ''' Message_FileCitatieNotFound.
    ''' </summary>
    Public Shared Sub VerifySubpoenaForEVDET(ByVal id_dosar As Long, ByVal id_parte As Long, _
                                ByVal id_citativ As Long, ByRef docImageBuffer As Byte())
        Dim hearingPrisoner As DataSet
        Dim verifIsOK As Boolean

        hearingPrisoner = GetParteDetaliiPenitenciar(id_dosar, id_parte)
        ' Rows(0) requires GetParteDetaliiPenitenciar to return a row. With none, this line throws
        ' an index exception, not the mapping message.
        verifIsOK = Not hearingPrisoner.Tables(0).Rows(0).IsNull("EvdetPrisonerId")
        If verifIsOK Then
            ' The expected penitentiary is the party's own id_institutie_penitenciar from the same
            ' row, not a target passed in by the caller.
            verifIsOK = CourtEVDET_VerifyPrisonerInfo(id_parte, _
                                                      CType(hearingPrisoner.Tables(0).Rows(0)("EvdetPrisonerId"), Integer), _
                                                      CType(hearingPrisoner.Tables(0).Rows(0)("id_institutie_penitenciar"), Integer))
        End If
        If Not verifIsOK Then
            Throw New ApplicationException(NotificationStatusUtils.Message_PrisonerNotMapped)
        End If
        Try
            Dim _citatie As Citatie
            _citatie = Utilities.GetCitatieObjectByCitativIDnParteID(id_citativ, id_parte)
            docImageBuffer = CitesteCitatie(_citatie.Id_citatie.ToString, GetCitatieDirectory(_citatie.Id_cale_fisier))
            ' An empty file leaves docImageBuffer as Nothing, so reading .Length throws. That
            ' exception, and the explicit one for a non-positive length, both reach the Catch
            ' below, which replaces them with the file-not-found message.
            If docImageBuffer.Length <= 0 Then
                Throw New ApplicationException()
            End If
        Catch ex As Exception
            Throw New ApplicationException(NotificationStatusUtils.Message_FileCitatieNotFound)
        End Try

    End Sub

    ''' <summary>
    ''' Builds dsCourtSubpoena for a penitentiary from four one-row tables. They hold the accused
    ''' with the subpoena file bytes, the initiating court, the hearing, and the target
    ''' penitentiary. Unlike the probation version, it adds no dtObjects table and reads the party
    ''' through GetParteDetaliiPenitenciar. It also fills CNP, parents' names and PrisonerId. Every
    ''' Rows(0) read needs at least one party row with tip_adresa 1.
    ''' </summary>
    Private Shared Function GetSubpoenaDataSetForEVDET(ByVal id_dosar As Long, ByVal id_parte As Long, ByVal id_sedinta As Long _
                                                           , ByVal id_citativ As Long, ByVal SedintaGUID As Guid _
                                                           , ByVal PrezentaObligatorie As Integer _
                                                           , ByVal TargetInstitutieID As Integer _
                                                           , ByVal docImageBuffer As Byte()) As DataSet

        Dim row As DataRow
        Dim col As DataColumn
        Dim dsSubpoena As DataSet
        Dim dsInstitutie As DataSet
        Dim dsParte As DataSet
        Dim partePenit As DataSet
        Dim Dosar As ECRIS.Court.Entities.Dossier
        Dim citatieInfo As ECRIS.Court.Entities.Citatie
        'Date About Accused Part
        Dim dtAccused As DataTable
        Dim bytDocumentImageArray() As Byte = New Byte(1) {1, 1}
        'Date About Issuer (Court Office)
        Dim dtIssuer As DataTable
        Dim strHearingInfo As String
        'Date About Penitentiary Office
        Dim dtPenitentiaryOffice As DataTable
        'Hearing Info
        Dim dtHearing As DataTable

        '
        ' bind all data from "tables"
        '
        partePenit = GetParteDetaliiPenitenciar(id_dosar, id_parte)
        ' get file info
        Dosar = Utilities.GetDossieById(Long.Parse(CStr(id_dosar)))
        ' The Citatie is looked up by citativ and party. Its TipCitatie becomes SummonTypeId in
        ' the hearing table.
        citatieInfo = Utilities.GetCitatieObjectByCitativIDnParteID(id_citativ, id_parte)
        '
        ' Accused Info Table
        '
        dtAccused = New DataTable("dtInfoAboutAccused")
        col = New DataColumn("SedintaGUID", Type.GetType("System.Guid"))
        dtAccused.Columns.Add(col)
        col = New DataColumn("numar_national", Type.GetType("System.String"))
        dtAccused.Columns.Add(col)
        col = New DataColumn("DateOfDosieCreation", Type.GetType("System.DateTime"))
        dtAccused.Columns.Add(col)
        col = New DataColumn("person_name", Type.GetType("System.String"))
        dtAccused.Columns.Add(col)
        col = New DataColumn("person_initials", Type.GetType("System.String"))
        dtAccused.Columns.Add(col)
        col = New DataColumn("person_surname", Type.GetType("System.String"))
        dtAccused.Columns.Add(col)
        col = New DataColumn("FatherName", Type.GetType("System.String"))
        dtAccused.Columns.Add(col)
        col = New DataColumn("MotherName", Type.GetType("System.String"))
        dtAccused.Columns.Add(col)
        col = New DataColumn("CNP", Type.GetType("System.String"))
        dtAccused.Columns.Add(col)
        col = New DataColumn("PrisonerId", Type.GetType("System.Int32"))
        dtAccused.Columns.Add(col)
        col = New DataColumn("document_image", bytDocumentImageArray.GetType)
        dtAccused.Columns.Add(col)

        row = dtAccused.NewRow
        row("SedintaGUID") = SedintaGUID
        row("numar_national") = Dosar.Numar_national
        row("DateOfDosieCreation") = Dosar.Data
        ' Here person_name takes pf_prenume and person_surname takes pf_nume, the reverse of the
        ' probation data set.
        row("person_name") = partePenit.Tables(0).Rows(0).Item("pf_prenume")
        row("person_initials") = partePenit.Tables(0).Rows(0).Item("pf_initiala")
        row("person_surname") = partePenit.Tables(0).Rows(0).Item("pf_nume")
        row("FatherName") = partePenit.Tables(0).Rows(0).Item("nume_tata")
        row("MotherName") = partePenit.Tables(0).Rows(0).Item("nume_mama")
        ' GetCNP returns the identification number only when its type id is 1. It returns an empty
        ' string for a null number or any other type.
        row("CNP") = GetCNP(partePenit.Tables(0).Rows(0).Item("numar_identificare"), partePenit.Tables(0).Rows(0).Item("id_tipnumaridentificare"))
        ' PrisonerId is copied from EvdetPrisonerId exactly as it is in the database row,
        ' including null.
        row("PrisonerId") = partePenit.Tables(0).Rows(0).Item("EvdetPrisonerId")
        '
        ' set image, empty for the main citation
        '
        row("document_image") = docImageBuffer
        dtAccused.Rows.Add(row)

        ' Issuer Info Table
        '
        dtIssuer = New DataTable("dtInfoAboutInitiator")
        col = New DataColumn("court_office_id", Type.GetType("System.Int32"))
        dtIssuer.Columns.Add(col)

        col = New DataColumn("date_of_request", Type.GetType("System.DateTime"))
        dtIssuer.Columns.Add(col)

        row = dtIssuer.NewRow
        dsInstitutie = getInstitutieCurrenta()
        row("court_office_id") = dsInstitutie.Tables(0).Rows(0)("id")

        row("date_of_request") = Now
        dtIssuer.Rows.Add(row)

        ' HearingInfo Info Table

        dtHearing = New DataTable("dtInfoAboutTheHearing")
        col = New DataColumn("DateAndTimeOfHearing", Type.GetType("System.DateTime"))
        dtHearing.Columns.Add(col)
        col = New DataColumn("PlaceOfHearing", Type.GetType("System.String"))
        dtHearing.Columns.Add(col)
        col = New DataColumn("FormalInvitation", Type.GetType("System.Int32"))
        dtHearing.Columns.Add(col)

        col = New DataColumn("SummonTypeId", Type.GetType("System.Int32"))
        dtHearing.Columns.Add(col)
        row = dtHearing.NewRow
        strHearingInfo = getHearingInfo(id_sedinta, id_citativ, id_dosar)
        ' The date and time parts are joined with a space for the DateTime column, as in the
        ' probation data set.
        row("DateAndTimeOfHearing") = Split(strHearingInfo, "|")(0) & " " & Split(strHearingInfo, "|")(1)
        ' PlaceOfHearing is the bare room name here, without the "Sala: " prefix that the
        ' probation data set adds.
        row("PlaceOfHearing") = Split(strHearingInfo, "|")(2)
        ' PrezentaObligatorie 1 gives FormalInvitation 1. Any other value, such as 0 or 2, gives
        ' 0.
        row("FormalInvitation") = IIf(PrezentaObligatorie = 1, 1, 0)

        row("SummonTypeId") = citatieInfo.TipCitatie
        dtHearing.Rows.Add(row)


        ' Penitentiary Office Info Table
        '
        dtPenitentiaryOffice = New DataTable("dtInfoAboutPenitentiaryOffice")
        col = New DataColumn("PenitentiaryId", Type.GetType("System.Int32"))
        dtPenitentiaryOffice.Columns.Add(col)
        row = dtPenitentiaryOffice.NewRow
        ' PenitentiaryId is the target institution the package is queued for, not the party's
        ' stored id_institutie_penitenciar.
        row("PenitentiaryId") = TargetInstitutieID
        dtPenitentiaryOffice.Rows.Add(row)
        ' assembly the data set
        dsSubpoena = New DataSet("dsCourtSubpoena")

        dsSubpoena.Tables.Add(dtAccused)
        dsSubpoena.Tables.Add(dtIssuer)
        dsSubpoena.Tables.Add(dtHearing)
        dsSubpoena.Tables.Add(dtPenitentiaryOffice)
        Return dsSubpoena
    End Function


    ''' <summary>
    ''' Builds the one-row dtPartyInfo table from the Parte entity. CourtEVDET_Attachment appends
    ''' this table to its attachment data set. CNP here is the raw Numar_identificare, without the
    ''' type check that GetCNP applies in the subpoena data set.
    ''' </summary>
    Private Shared Function GetPartyInfoForEVDET(ByVal id_parte As Long) As DataTable
        '
        ' bind all data from "tables"
        '
        Dim partyCtrl As New ParteController
        Dim partyObject As Parte = partyCtrl.GetParteObjectWithDetails(id_parte)
        '
        ' Accused Info Table
        '
        Dim dtPartyInfo As New DataTable("dtPartyInfo")
        Dim col As DataColumn
        col = New DataColumn("LastName", Type.GetType("System.String"))
        dtPartyInfo.Columns.Add(col)
        col = New DataColumn("FirstName", Type.GetType("System.String"))
        dtPartyInfo.Columns.Add(col)
        col = New DataColumn("FatherName", Type.GetType("System.String"))
        dtPartyInfo.Columns.Add(col)
        col = New DataColumn("MotherName", Type.GetType("System.String"))
        dtPartyInfo.Columns.Add(col)
        col = New DataColumn("CNP", Type.GetType("System.String"))
        dtPartyInfo.Columns.Add(col)
        col = New DataColumn("PrisonerId", Type.GetType("System.Int32"))
        dtPartyInfo.Columns.Add(col)
        Dim row As DataRow = dtPartyInfo.NewRow
        row("LastName") = partyObject.Parte_detalii.Pf_nume
        row("FirstName") = partyObject.Parte_detalii.Pf_prenume
        row("FatherName") = partyObject.Parte_detalii.Nume_tata
        row("MotherName") = partyObject.Parte_detalii.Nume_mama
        row("CNP") = partyObject.Numar_identificare
        row("PrisonerId") = partyObject.Parte_detalii.EvdetPrisonerId
        dtPartyInfo.Rows.Add(row)
        Return dtPartyInfo
    End Function


    ''' <summary>
    ''' Wraps one attachment in dtAttachment inside dsAttachment. The row holds the document and
    ''' data types, text, image, hearing and attachment GUIDs, the current institution id and the
    ''' penitentiary id. The TransferDate column is declared but given no value, so it is null in
    ''' the row. SedintaGUID may be Guid.Empty when no hearing was found.
    ''' </summary>
    Private Shared Function GetAttachmentDatasetForEVDET(ByVal DocumentType As Integer _
                                                       , ByVal DataType As Integer _
                                                       , ByVal SedintaGUID As Guid _
                                                       , ByVal AttachmentGUID As Guid _
                                                       , ByVal DocumentText As String _
                                                       , ByVal DocumentImage As Byte() _
                                                       , ByVal penitenciaryId As Integer) As DataSet
        '
        'Prepares the attachment dataset for EVDET
        '
        Dim row As DataRow
        Dim col As DataColumn
        Dim ds As DataSet
        Dim dt As DataTable
        ' Used only for its Byte() type when the DocumentImage column is declared.
        Dim bytDocumentImageArray() As Byte = New Byte(1) {1, 1}



        '
        ' Attachment Info Table
        '
        dt = New DataTable("dtAttachment")
        col = New DataColumn("DocumentType", Type.GetType("System.Int32"))
        dt.Columns.Add(col)
        col = New DataColumn("DataType", Type.GetType("System.Int32"))
        dt.Columns.Add(col)
        col = New DataColumn("DocumentText", Type.GetType("System.String"))
        dt.Columns.Add(col)
        col = New DataColumn("DocumentImage", bytDocumentImageArray.GetType)
        dt.Columns.Add(col)
        col = New DataColumn("SedintaGUID", Type.GetType("System.Guid"))
        dt.Columns.Add(col)
        col = New DataColumn("AttachmentGUID", Type.GetType("System.Guid"))
        dt.Columns.Add(col)
        col = New DataColumn("TransferDate", Type.GetType("System.DateTime"))
        dt.Columns.Add(col)
        col = New DataColumn("N_InstitutieId", Type.GetType("System.Int32"))
        dt.Columns.Add(col)
        col = New DataColumn("PenitentiaryId", Type.GetType("System.Int32"))
        dt.Columns.Add(col)


        row = dt.NewRow
        row("DocumentType") = DocumentType
        row("DataType") = DataType
        row("SedintaGUID") = SedintaGUID
        row("DocumentText") = DocumentText
        row("DocumentImage") = DocumentImage
        row("AttachmentGUID") = AttachmentGUID
        ' N_InstitutieId identifies the sending institution, read through Utilities rather than
        ' from v_Institutie_Curenta as the subpoena builders do.
        row("N_InstitutieId") = Utilities.GetCurrentInstitutionID()
        row("PenitentiaryId") = penitenciaryId
        dt.Rows.Add(row)
        ds = New DataSet("dsAttachment")
        ds.Tables.Add(dt)

        Return ds
    End Function
    ''' <summary>
    ''' Takes raw database values. It returns numar_identificare as a string only when the number is
    ''' not DBNull and id_tipnumaridentificare is non-null and equals 1. For example, a type of 2 or
    ''' a null type returns an empty string.
    ''' </summary>
    Private Shared Function GetCNP(ByVal numar_identificare As Object, ByVal id_tipnumaridentificare As Object) As String
        If numar_identificare Is DBNull.Value Then
            Return String.Empty
        End If
        If Not id_tipnumaridentificare Is DBNull.Value AndAlso CType(id_tipnumaridentificare, Integer) = 1 Then
            Return CType(numar_identificare, String)
        End If
        Return String.Empty
    End Function

    ''' <summary>
    ''' Loads a file into a one-row dtDocumentAttachment table inside dsTEST, with a fixed document
    ''' name. When the file does not exist, FileLen stays 0 and the buffer becomes a zero-length
    ''' array. Opening the FileStream then throws.
    ''' </summary>
    Private Shared Function GetTestDataSet(ByVal PathFileName As String, ByVal TargetInstitutieID As Integer) As DataSet

        Dim InFile As New FileInfo(PathFileName)
        Dim FileLen As Long = 0
        Dim docImageBuffer As Byte()
        Dim dsTest As DataSet
        Dim row As DataRow
        Dim col As DataColumn
        Dim dtTest As DataTable

        If InFile.Exists Then
            FileLen = InFile.Length
        End If
        ReDim docImageBuffer(CInt(FileLen) - 1)

        Dim fs As New FileStream(PathFileName, FileMode.Open)
        Dim reader As New BinaryReader(fs)
        Dim readcnt As Long

        ' A single Read call fills the buffer, and readcnt records how many bytes it returned.
        ' Closing the reader also closes the underlying FileStream.
        readcnt = reader.Read(docImageBuffer, 0, docImageBuffer.Length)
        reader.Close()

        dtTest = New DataTable("dtDocumentAttachment")
        col = New DataColumn("document_name", Type.GetType("System.String"))
        dtTest.Columns.Add(col)
        col = New DataColumn("document_image", docImageBuffer.GetType)
        dtTest.Columns.Add(col)

        row = dtTest.NewRow
        row("document_name") = "TestWordDosument.doc"
        row("document_image") = docImageBuffer
        dtTest.Rows.Add(row)

        dsTest = New DataSet("dsTEST")
        dsTest.Tables.Add(dtTest)

        Return dsTest

    End Function

#Region " Database Logic "
    ''' <summary>
    ''' Fills a table named dtObjects in the given data set with the dossier's objects. Each row has
    ''' the category name, object name, object type id, a combined "object - category" name and a
    ''' principal flag. isnull applies only to the category part of DeedCodeName.
    ''' </summary>
    Private Shared Sub getDosarObjects(ByVal DossierID As Long, ByVal ds As DataSet)
        Dim connectionString As String = ConfigurationManager.ConnectionStrings("ConnectionString").ConnectionString
        Dim strSQL As New StringBuilder
        strSQL.Append("select ")
        strSQL.Append(vbTab & "TCC.nume as matter, ")
        strSQL.Append(vbTab & "TOD.denumire as object, ")
        strSQL.Append("  TOD.id_tipobiectdosar as DeedIdentity, ")
        strSQL.Append("  TOD.denumire + ' - ' + isnull(TCC.nume,'') as DeedCodeName, ")
        ' Any non-zero principal value becomes 1, so ORDER BY principal DESC puts principal
        ' objects before the others.
        strSQL.Append(vbTab & "case when OD.principal = 0 then 0 else 1 end as principal ")
        strSQL.Append("from v_Dosar_Obiect OD ")
        strSQL.Append("inner join v_N_TipObiectDosar TOD on OD.id_tipobiectdosar = TOD.id_tipobiectdosar ")
        strSQL.Append("inner join v_N_TipCategorieCaz TCC on TOD.id_tipcategoriecaz = TCC.id ")
        strSQL.Append("where id_dosar = @id_dosar ")
        strSQL.Append("order by principal DESC ")

        SqlHelper.FillDataset(connectionString, CommandType.Text, strSQL.ToString, ds, New String() {"dtObjects"}, _
                              New SqlParameter("@id_dosar", DossierID))

    End Sub


    ''' <summary>
    ''' Reads all address rows of one party in a dossier from v_Parte_Adresa_Informatii_Complete
    ''' into table "dt". Rows are limited to id_tiporganizatieparte 1 and ordered by id_adresa,
    ''' highest first. minor becomes 1 when it is non-null and 0 otherwise. InitialProceduralQuality
    ''' is a constant 0.
    ''' </summary>
    Private Shared Function GetParteDetalii(ByVal DossierID As Long, ByVal ParteID As Long) As DataSet
        Dim connectionString As String = ConfigurationManager.ConnectionStrings("ConnectionString").ConnectionString
        Dim strSQL As New StringBuilder
        Dim ds As DataSet

        strSQL.Append("SELECT ")
        strSQL.Append(vbTab & "id_parte, id_dosar, nume, id_tipcalitateparte, numar_identificare, ")
        strSQL.Append(vbTab & "id_tipnumaridentificare, completare_tipcalitateparte, adresa, ")
        strSQL.Append(vbTab & "localitate, id_tara, id_judet, id_adresa, pf_nume, pf_initiala, ")
        strSQL.Append(vbTab & "pf_prenume, nume_tata, nume_mama, data_nastere, loc_nastere, id_judet_nastere, ")
        strSQL.Append(vbTab & "judecat_in_arest, id_tiporganizatieparte, numar, strada, bloc, scara, ")
        strSQL.Append(vbTab & "etaj, tip_adresa, apartament, sector, cod_postal, nume_penitenciar, ")
        strSQL.Append(vbTab & "id_institutie_penitenciar, este_domiciliu, se_emit_citatii, tipparteindosar, ")
        strSQL.Append(vbTab & "ordine, ordine_parte, ")
        strSQL.Append(vbTab & "case when minor is null then 0 else 1 end as minor, ")
        strSQL.Append("  0 as InitialProceduralQuality, ")
        strSQL.Append("  EvdetPrisonerId ")
        strSQL.Append("FROM v_Parte_Adresa_Informatii_Complete ")
        strSQL.Append("WHERE id_tiporganizatieparte = 1 ")
        strSQL.Append("AND id_dosar = @id_dosar ")
        strSQL.Append("AND id_parte = @id_parte ")
        strSQL.Append("ORDER BY id_adresa DESC ")


        ds = New DataSet("ds")
        SqlHelper.FillDataset(connectionString, CommandType.Text, strSQL.ToString, ds, New String() {"dt"}, _
                              New SqlParameter("@id_dosar", DossierID), _
                              New SqlParameter("@id_parte", ParteID))

        Return ds
    End Function
    ''' <summary>
    ''' Runs the same query as GetParteDetalii with the extra filter tip_adresa = 1. Callers read
    ''' only Rows(0), which is the highest id_adresa among the filtered rows.
    ''' </summary>
    Private Shared Function GetParteDetaliiPenitenciar(ByVal DossierID As Long, ByVal ParteID As Long) As DataSet
        Dim connectionString As String = ConfigurationManager.ConnectionStrings("ConnectionString").ConnectionString
        Dim strSQL As New StringBuilder
        Dim ds As DataSet

        strSQL.Append("SELECT ")
        strSQL.Append(vbTab & "id_parte, id_dosar, nume, id_tipcalitateparte, numar_identificare, ")
        strSQL.Append(vbTab & "id_tipnumaridentificare, completare_tipcalitateparte, adresa, ")
        strSQL.Append(vbTab & "localitate, id_tara, id_judet, id_adresa, pf_nume, pf_initiala, ")
        strSQL.Append(vbTab & "pf_prenume, nume_tata, nume_mama, data_nastere, loc_nastere, id_judet_nastere, ")
        strSQL.Append(vbTab & "judecat_in_arest, id_tiporganizatieparte, numar, strada, bloc, scara, ")
        strSQL.Append(vbTab & "etaj, tip_adresa, apartament, sector, cod_postal, nume_penitenciar, ")
        strSQL.Append(vbTab & "id_institutie_penitenciar, este_domiciliu, se_emit_citatii, tipparteindosar, ")
        strSQL.Append(vbTab & "ordine, ordine_parte, ")
        strSQL.Append(vbTab & "case when minor is null then 0 else 1 end as minor, ")
        strSQL.Append("  0 as InitialProceduralQuality, ")
        strSQL.Append("  EvdetPrisonerId ")
        strSQL.Append("FROM v_Parte_Adresa_Informatii_Complete ")
        strSQL.Append("WHERE id_tiporganizatieparte = 1 ")
        strSQL.Append("AND tip_adresa = 1 ")
        strSQL.Append("AND id_dosar = @id_dosar ")
        strSQL.Append("AND id_parte = @id_parte ")
        strSQL.Append("ORDER BY id_adresa DESC ")


        ds = New DataSet("ds")
        SqlHelper.FillDataset(connectionString, CommandType.Text, strSQL.ToString, ds, New String() {"dt"}, _
                              New SqlParameter("@id_dosar", DossierID), _
                              New SqlParameter("@id_parte", ParteID))

        Return ds
    End Function

    ''' <summary>
    ''' Returns every row of v_Institutie_Curenta as table "dt". Callers use only the first row's id
    ''' and nume.
    ''' </summary>
    Private Shared Function getInstitutieCurrenta() As DataSet
        Dim connectionString As String = ConfigurationManager.ConnectionStrings("ConnectionString").ConnectionString
        Dim strSQL As New StringBuilder

        Dim ds As DataSet

        strSQL.Append("select ")
        strSQL.Append("id, nume ")
        strSQL.Append("from v_Institutie_Curenta ")

        ds = New DataSet("ds")
        SqlHelper.FillDataset(connectionString, CommandType.Text, strSQL.ToString, ds, New String() {"dt"})

        Return ds

    End Function

    ''' <summary>
    ''' Returns "name|server" for an institution, with a null server read as empty, so an
    ''' institution without a server gives "X|". Any lookup exception gives "|", which keeps the
    ''' two-part shape the probation data set splits on.
    ''' </summary>
    Private Shared Function getInstitutieParameters(ByVal InstitutieID As Integer) As String

        Dim ReturnValue As String

        Try
            ReturnValue = Utilities.GetSomethingFromSomething("nume + '|' + isnull(ECRIS_appserver,'') as NumeIP " _
                                                         , "v_N_Institutie" _
                                                         , "id = " & InstitutieID.ToString)
        Catch ex As Exception
            ReturnValue = "|"
        End Try

        Return ReturnValue

    End Function
    ''' <summary>
    ''' Returns "date|time|room". The hearing date is in SQL Server style 103 (dd/mm/yyyy), joined
    ''' to its time from v_Sedinta_Dosar, followed by the room name of the citativ. The two lookups
    ''' fail independently. A failed date lookup gives "|" and a failed room lookup gives "", so
    ''' "||" plus the room still splits into three parts for the callers.
    ''' </summary>
    Private Shared Function getHearingInfo(ByVal id_sedinta As Long, _
                                           ByVal id_citativ As Long, ByVal id_dosar As Long) As String
        Dim RetData As String
        Dim SalaNume As String
        Try
            RetData = Utilities.GetSomethingFromSomething("convert(varchar(20),data,103) + '|' + ora as dataora" _
                                                         , "v_Sedinta_Dosar" _
                                                         , String.Format("id_sedinta={0} AND id_dosar={1}", id_sedinta, id_dosar))
        Catch ex As Exception
            RetData = "|"
        End Try
        Try
            ' The left outer join to v_L_Sala keeps the citativ row even when it has no room
            ' assigned.
            SalaNume = Utilities.GetSomethingFromSomething("v_L_Sala.nume as salanume" _
                                                         , "v_Citativ left outer join v_L_Sala on v_L_Sala.SalaID = v_Citativ.SalaID" _
                                                         , "id_citativ = " & id_citativ.ToString)
        Catch ex As Exception
            SalaNume = ""
        End Try



        Return RetData & "|" & SalaNume
    End Function

#End Region

End Class
