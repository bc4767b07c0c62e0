-- Objects of the transfers between institutions: what the transfer service
-- (stubs/transferservice) and the court's data-transfer web service read and write of the
-- transfer log of 016's DataTransporter; the partner institutions and their addresses; the
-- evaluation requests sent to the probation services (InteractionProbation.aspx) and their answers.
USE ecris_cdms_2007
GO

-- The transfer log (WebTransactionLog, 22_executions): the oldest package of a log in a status
-- (Output: 0 waiting, 1 delivered, 3 failed for good; Input: 0 received, 2 processed), with
-- @FailedCount above 0 only one that failed fewer times than that.
CREATE PROCEDURE WebTransaction_GetPackageFromLog
    @LogType varchar(6),
    @Status int,
    @FailedCount int = 0
AS
BEGIN
    SET NOCOUNT ON
    SELECT TOP 1 LogUniqueStamp, LogTimeStamp, SourceIP, TargetIP, DataIdentity, DataImage
    FROM WebTransactionLog
    WHERE LogType = @LogType AND Status = @Status AND (@FailedCount <= 0 OR FailedCount < @FailedCount)
    ORDER BY id
    RETURN 0
END
GO
-- The oldest output package still waiting that failed @FailedCount times or more and was queued
-- at least @DelayedMinutes ago: one the delivery gives up.
CREATE PROCEDURE WebTransaction_GetFailedToTransfer
    @FailedCount varchar(6),
    @DelayedMinutes int
AS
BEGIN
    SET NOCOUNT ON
    SELECT TOP 1 LogUniqueStamp, LogTimeStamp, SourceIP, TargetIP, DataIdentity, DataImage
    FROM WebTransactionLog
    WHERE LogType = 'Output' AND Status = 0 AND FailedCount >= CAST(@FailedCount AS int)
      AND LogTimeStamp <= DATEADD(mi, -@DelayedMinutes, GETDATE())
    ORDER BY id
    RETURN 0
END
GO
-- Sets Status or ConfirmCount of a package; FailedCount -1 counts one more failed attempt.
CREATE PROCEDURE WebTransaction_UpdateLog
    @LogType varchar(6),
    @LogUniqueStamp uniqueidentifier,
    @FieldName varchar(50),
    @value int
AS
BEGIN
    SET NOCOUNT ON
    IF @FieldName = 'Status'
        UPDATE WebTransactionLog SET Status = @value WHERE LogType = @LogType AND LogUniqueStamp = @LogUniqueStamp
    ELSE IF @FieldName = 'ConfirmCount'
        UPDATE WebTransactionLog SET ConfirmCount = @value WHERE LogType = @LogType AND LogUniqueStamp = @LogUniqueStamp
    ELSE IF @FieldName = 'FailedCount'
        UPDATE WebTransactionLog SET FailedCount = CASE WHEN @value = -1 THEN FailedCount + 1 ELSE @value END
        WHERE LogType = @LogType AND LogUniqueStamp = @LogUniqueStamp
    ELSE
        RETURN 1
    RETURN 0
END
GO
-- What the transfer service notes of its work (a package it could not deliver, ...).
CREATE TABLE WebTransactionEventLog (
    id bigint IDENTITY(1,1) PRIMARY KEY,
    data datetime NOT NULL DEFAULT GETDATE(),
    Message nvarchar(max) NULL
)
GO
CREATE PROCEDURE WebTransactionEventLog_WriteEntry
    @Message nvarchar(max)
AS
BEGIN
    SET NOCOUNT ON
    INSERT INTO WebTransactionEventLog (Message) VALUES (@Message)
    RETURN 0
END
GO

-- The institutions of the network (prosecutor's offices 1, courts 2, penitentiaries 4, probation
-- services 5), this court too, are reached at the address (ECRIS_appserver) of the data-transfer
-- web service of the transfer service (Web.config, wsDataTransfer.Service), which answers for the
-- partners and passes what goes to a court on to the court's own.
UPDATE Institutie SET ECRIS_appserver = '127.0.0.1:8093' WHERE id_tipentitatejudiciara IN (1, 2, 4, 5)
GO

-- The institutions as the national nomenclature lists them (26_comunicari), with their state,
-- addresses and kind (the transfer page offers the courts and prosecutor's offices).
ALTER VIEW v_N_Institutie_Informatii_Complete AS
SELECT id, nume, adresa, localitate, judet, cod_postal, curenta, activ, CAST(NULL AS varchar(100)) AS ECRIS_dbserver, ECRIS_appserver,
       CAST(NULL AS varchar(100)) AS ECRIS_replserver, CAST(NULL AS int) AS id_judet, CAST(NULL AS int) AS id_localitate,
       CAST(NULL AS int) AS id_tipinstitutie, id_tipentitatejudiciara, CAST(NULL AS int) AS id_tipierarhiejudiciara
FROM Institutie
GO

-- The evaluation requests (21_hearings): a new request, and what its transfer and the probation
-- service's answers change (a value not given keeps the one stored).
CREATE PROCEDURE EvaluationRequestInsert
    @RequestGUID uniqueidentifier,
    @ProbationOfficeID int,
    @ProbationOfficeNume varchar(200),
    @ParteID bigint,
    @DosarID bigint,
    @AttachedAdresaID bigint,
    @ParteNume varchar(100),
    @PartePrenume varchar(100),
    @Gender int,
    @TemeiulCererii int,
    @ObiectulCererii varchar(max),
    @DateOfRequest datetime,
    @DateOfResponse datetime,
    @Status int
AS
BEGIN
    SET NOCOUNT ON
    INSERT INTO EvaluationRequests (RequestGUID, ProbationOfficeID, ProbationOfficeNume, ParteID, DosarID, AttachedAdresaID,
        ParteNume, PartePrenume, Gender, TemeiulCererii, ObiectulCererii, DateOfRequest, DateOfResponse, Status)
    VALUES (@RequestGUID, @ProbationOfficeID, @ProbationOfficeNume, @ParteID, @DosarID, @AttachedAdresaID,
        @ParteNume, @PartePrenume, @Gender, @TemeiulCererii, @ObiectulCererii, @DateOfRequest, @DateOfResponse, @Status)
    RETURN 0
END
GO
CREATE PROCEDURE EvaluationRequestUpdate
    @RequestGUID uniqueidentifier,
    @DateOfResponse datetime = NULL,
    @DataPrimirii datetime = NULL,
    @SolutionID bigint = NULL,
    @Report varbinary(max) = NULL,
    @Notes varchar(max) = NULL,
    @SolutionNume varchar(250) = NULL,
    @SecondaryProbOfficeIDs varchar(250) = NULL,
    @Status int
AS
BEGIN
    SET NOCOUNT ON
    IF NOT EXISTS (SELECT 1 FROM EvaluationRequests WHERE RequestGUID = @RequestGUID)
        RETURN 1
    UPDATE EvaluationRequests SET
        DateOfResponse = ISNULL(@DateOfResponse, DateOfResponse),
        DataPrimirii = ISNULL(@DataPrimirii, DataPrimirii),
        SolutionID = ISNULL(@SolutionID, SolutionID),
        Report = ISNULL(@Report, Report),
        Notes = ISNULL(@Notes, Notes),
        SolutionNume = ISNULL(@SolutionNume, SolutionNume),
        SecondaryProbOfficeIDs = ISNULL(@SecondaryProbOfficeIDs, SecondaryProbOfficeIDs),
        Status = @Status
    WHERE RequestGUID = @RequestGUID
    RETURN 0
END
GO
CREATE PROCEDURE EvaluationRequestRenewalUpdate
    @RequestGUID uniqueidentifier,
    @RenewalDate datetime = NULL,
    @RenewalCount int = NULL,
    @RenewalState int,
    @IntermediateSolution varchar(max) = NULL
AS
BEGIN
    SET NOCOUNT ON
    IF NOT EXISTS (SELECT 1 FROM EvaluationRequests WHERE RequestGUID = @RequestGUID)
        RETURN 1
    UPDATE EvaluationRequests SET
        RenewalDate = ISNULL(@RenewalDate, RenewalDate),
        RenewalCount = ISNULL(@RenewalCount, RenewalCount),
        RenewalState = @RenewalState,
        IntermediateSolution = ISNULL(@IntermediateSolution, IntermediateSolution)
    WHERE RequestGUID = @RequestGUID
    RETURN 0
END
GO

-- A department as DepartmentController reads it (the transfer asks whether it is the registry):
-- its summons settings, stamp, load and contacts.
ALTER TABLE Departament ADD
    stampila_citatie nvarchar(500) NULL,
    citatie_cu_intampinare bit NOT NULL DEFAULT 0,
    citatie_cu_amenda bit NOT NULL DEFAULT 0,
    citatie_cu_termen bit NOT NULL DEFAULT 0,
    citatie_cu_info_nastere bit NOT NULL DEFAULT 0,
    citatie_cu_adresanecunoscuta bit NOT NULL DEFAULT 0,
    citatie_cu_copieactiune bit NOT NULL DEFAULT 0,
    citatie_cu_copiemotive bit NOT NULL DEFAULT 0,
    cu_stampila_unitatii bit NOT NULL DEFAULT 0,
    text_stampila_unitatii nvarchar(500) NULL,
    text_taxe nvarchar(1000) NULL,
    text_neprezentare nvarchar(1000) NULL,
    cu_text_neprezentare bit NOT NULL DEFAULT 0,
    nr_parti_adverse int NOT NULL DEFAULT 0,
    tipcategoriecaz varchar(50) NULL,
    procent_incarcare decimal(5,2) NOT NULL DEFAULT 100,
    minori_arestati tinyint NULL,
    Phone varchar(50) NULL,
    Fax varchar(50) NULL,
    Email varchar(100) NULL
GO
ALTER VIEW v_Departament AS
SELECT id_departament, nume, este_registratura, adresa, localitate, cod_postal, CodeOfDataOperator, cu_nr_complet, stampila_citatie,
       citatie_cu_intampinare, citatie_cu_amenda, citatie_cu_termen, citatie_cu_info_nastere, citatie_cu_adresanecunoscuta,
       citatie_cu_copieactiune, citatie_cu_copiemotive, cu_stampila_unitatii, text_stampila_unitatii, text_taxe, text_neprezentare,
       cu_text_neprezentare, nr_parti_adverse, tipcategoriecaz, procent_incarcare, minori_arestati, Phone, Fax, Email
FROM Departament
GO

-- The requests of this court (dosar_transfer.aspx) for a dossier of another court or of a
-- prosecutor's office (id_institutie_sursa), with the matter, stage and objects it is to be
-- registered with here; stare 0 waiting, 1 received (mesaj: the number it got, id_departament:
-- where it went), 2 failed (mesaj: why).
CREATE TABLE Dosar_Transfer (
    id_dosar_transfer bigint IDENTITY(1,1) PRIMARY KEY,
    numar_national varchar(25) NOT NULL,
    id_institutie_sursa int NOT NULL,
    id_institutie_destination int NOT NULL,
    id_departament int NOT NULL,
    id_tipcategoriecaz int NULL,
    id_stadiuprocesual int NULL,
    id_tipobiect int NULL,
    id_personal int NULL,
    generateUniqueId bit NOT NULL DEFAULT 0,
    DistributePerDepartment bit NOT NULL DEFAULT 0,
    automat bit NOT NULL DEFAULT 0,
    rejudecare_ncpp bit NOT NULL DEFAULT 0,
    stare smallint NOT NULL DEFAULT 0,
    mesaj nvarchar(1000) NULL,
    data_initiere_transfer datetime NOT NULL DEFAULT GETDATE(),
    data_finalizare_transfer datetime NULL
)
GO
CREATE TABLE Dosar_Transfer_Obiect (
    id bigint IDENTITY(1,1) PRIMARY KEY,
    id_dosar_transfer bigint NOT NULL,
    id_tipobiectdosar int NOT NULL,
    obiectdosar nvarchar(500) NULL,
    principal bit NOT NULL DEFAULT 0,
    obiectdosarart13cp bit NULL,
    family_violence bit NULL
)
GO
CREATE VIEW v_Dosar_Transfer AS
SELECT t.id_dosar_transfer, t.numar_national, t.id_institutie_sursa AS id_institutie, i.nume AS institutie, t.id_institutie_destination,
       t.id_departament, d.nume AS departament, t.id_tipcategoriecaz, t.id_stadiuprocesual, t.id_tipobiect, t.id_personal, t.generateUniqueId,
       t.DistributePerDepartment, t.automat, t.rejudecare_ncpp, t.stare, t.mesaj, t.data_initiere_transfer, t.data_finalizare_transfer
FROM Dosar_Transfer t
LEFT OUTER JOIN Institutie i ON i.id = t.id_institutie_sursa
LEFT OUTER JOIN Departament d ON d.id_departament = t.id_departament
GO
CREATE PROCEDURE Dosar_Transfer_Salveaza
    @numar_national varchar(25),
    @id_institutie_sursa int,
    @id_institutie_destination int,
    @id_departament int,
    @id_tipcategoriecaz int,
    @id_stadiuprocesual int,
    @id_tipobiect int,
    @id_personal int,
    @generateUniqueId bit,
    @DistributePerDepartment bit,
    @automat bit,
    @id_dosar_transfer bigint OUTPUT,
    @rejudecare_ncpp bit = 0
AS
BEGIN
    SET NOCOUNT ON
    INSERT INTO Dosar_Transfer (numar_national, id_institutie_sursa, id_institutie_destination, id_departament, id_tipcategoriecaz,
        id_stadiuprocesual, id_tipobiect, id_personal, generateUniqueId, DistributePerDepartment, automat, rejudecare_ncpp)
    VALUES (@numar_national, @id_institutie_sursa, @id_institutie_destination, @id_departament, NULLIF(@id_tipcategoriecaz, 0),
        NULLIF(@id_stadiuprocesual, 0), NULLIF(@id_tipobiect, 0), @id_personal, @generateUniqueId, @DistributePerDepartment, @automat,
        ISNULL(@rejudecare_ncpp, 0))
    SET @id_dosar_transfer = SCOPE_IDENTITY()
    RETURN 0
END
GO
CREATE PROCEDURE Dosar_Transfer_Obiect_Adauga
    @id_dosar_transfer bigint,
    @id_tipobiectdosar int,
    @obiectdosar nvarchar(500) = NULL,
    @principal bit = 0,
    @obiectdosarart13cp bit = NULL,
    @family_violence bit = NULL
AS
BEGIN
    SET NOCOUNT ON
    IF ISNULL(@id_tipobiectdosar, 0) = 0 RETURN 0
    INSERT INTO Dosar_Transfer_Obiect (id_dosar_transfer, id_tipobiectdosar, obiectdosar, principal, obiectdosarart13cp, family_violence)
    VALUES (@id_dosar_transfer, @id_tipobiectdosar, @obiectdosar, ISNULL(@principal, 0), @obiectdosarart13cp, @family_violence)
    RETURN 0
END
GO
CREATE PROCEDURE Dosar_Transfer_Sterge
    @id_dosar_transfer bigint
AS
BEGIN
    SET NOCOUNT ON
    DELETE FROM Dosar_Transfer WHERE id_dosar_transfer = @id_dosar_transfer
    RETURN 0
END
GO
CREATE PROCEDURE Dosar_Transfer_Object_Sterge
    @id_dosar_transfer bigint
AS
BEGIN
    SET NOCOUNT ON
    DELETE FROM Dosar_Transfer_Obiect WHERE id_dosar_transfer = @id_dosar_transfer
    RETURN 0
END
GO
-- The outcome of a request: received (1) in a department, or failed (2), with its message.
CREATE PROCEDURE DosarTransferUpdate
    @stare smallint,
    @mesaj nvarchar(1000),
    @id_departament int,
    @id_dosar_transfer bigint
AS
BEGIN
    SET NOCOUNT ON
    UPDATE Dosar_Transfer SET stare = @stare, mesaj = @mesaj, id_departament = ISNULL(@id_departament, id_departament),
        data_finalizare_transfer = GETDATE()
    WHERE id_dosar_transfer = @id_dosar_transfer
    RETURN 0
END
GO
-- 1 when a dossier of this court has the national number, else 0.
CREATE PROCEDURE sp_CheckNewDossierExists
    @numar_national varchar(25)
AS
BEGIN
    SET NOCOUNT ON
    IF EXISTS (SELECT 1 FROM Dosar WHERE numar_national = @numar_national) RETURN 1
    RETURN 0
END
GO

-- The dossiers received from a prosecutor's office: the file it sent (XmlContent), its number and
-- the id of its transfer; IsDossierAlreadyTransfered gives the court's dossier made of one.
CREATE TABLE ProsecutorDossiers (
    id bigint IDENTITY(1,1) PRIMARY KEY,
    id_dosar bigint NOT NULL,
    ProsecutorNumarNational varchar(25) NOT NULL,
    XmlContent nvarchar(max) NULL,
    ProsecutorIDTransfer int NULL
)
GO
CREATE PROCEDURE IsDossierAlreadyTransfered
    @NumarNational varchar(25)
AS
BEGIN
    SET NOCOUNT ON
    SELECT TOP 1 id_dosar FROM ProsecutorDossiers WHERE ProsecutorNumarNational = @NumarNational
END
GO
-- The indictment, the document a dossier received from a prosecutor's office starts with.
INSERT INTO N_TipDocument (id, nume, incoming, outgoing, se_editeaza, inchide_dosar) VALUES (3012, N'Rechizitoriu', 1, 0, 0, 0)
GO

-- An execution another court sent (ExecutionTransfer.ReceiveExecution): registered here as
-- incoming, on the local dossier and number FindLocalForDataIncomingExecution chose, with the
-- court it came from (HigherCourt_*); its details and objects are written after it.
CREATE PROCEDURE Executions_Penal_Create_Incoming
    @execution_id bigint OUTPUT,
    @dossier_id bigint = NULL,
    @dossier_national_number varchar(25) = NULL,
    @execution_number int = NULL,
    @execution_number_year smallint = NULL,
    @stage_id int = NULL,
    @dossier_session_document_id bigint = NULL,
    @RegistryBook_ID int = NULL,
    @department_id int = NULL,
    @creatorUser_id bigint = NULL,
    @Document_Session_Date smalldatetime = NULL,
    @Document_number varchar(50) = NULL,
    @Document_type_id int = NULL,
    @minutes nvarchar(max) = NULL,
    @HigherCourt_DossierNumarNational varchar(25) = NULL,
    @HigherCourt_Execution_ID bigint = NULL,
    @HigherCourt_ExecutionNumber int = NULL,
    @HigherCourt_ExecutionNumberYear smallint = NULL,
    @HigherCourt_Institution_ID int = NULL,
    @HigherCourt_DossierStageID int = NULL,
    @HigherCourt_IsSecondNotification bit = NULL,
    @person_id bigint = NULL,
    @person_addresses varchar(400) = NULL,
    @Person_Name nvarchar(300) = NULL,
    @Person_ModeOfParticipationID int = NULL,
    @Person_ModeOfInfractionsIDs varchar(50) = NULL,
    @Person_Profession_TXT varchar(50) = NULL,
    @Person_Profession_id int = NULL,
    @Person_Is_Arested bit = NULL,
    @Person_Is_In_Army bit = NULL
AS
BEGIN
    SET NOCOUNT ON
    IF @execution_number IS NULL OR @stage_id IS NULL OR @department_id IS NULL RETURN 1
    INSERT INTO Executions_Penal (Dossier_ID, DossierNumarNational, ExecutionNumber, ExecutionNumberYear, Stage_ID, RegistryBook_ID,
        RegistrationDate, IsIncoming, IsNCPP, Department_ID, CreatorUser_ID, SedintaDosarDocument_ID, DocumentType_ID, DocumentNumber,
        SessionDate, Minutes, Person_ID, Person_FullName, Person_Addresses, Person_ModeOfParticipation_ID, Person_ModeOfInfraction_IDs,
        Person_Proffesion_ID, Person_Proffesion_string, Person_IsArested, Person_IsInMilitaryService, HigherCourt_Execution_ID,
        HigherCourtInstitution_ID, HigherCourtDateReceived, HigherCourtExecutionNumber, HigherCourtExecutionNumberYear,
        HigherCourtDossierNumarNational, HigherCourtIsSecondNotification, HigherCourtDossierStageID)
    VALUES (@dossier_id, @dossier_national_number, @execution_number, ISNULL(@execution_number_year, YEAR(GETDATE())), @stage_id, @RegistryBook_ID,
        GETDATE(), 1, 1, @department_id, @creatorUser_id, @dossier_session_document_id, @Document_type_id, @Document_number,
        @Document_Session_Date, @minutes, @person_id, @Person_Name, @person_addresses, @Person_ModeOfParticipationID, @Person_ModeOfInfractionsIDs,
        @Person_Profession_id, @Person_Profession_TXT, @Person_Is_Arested, @Person_Is_In_Army, @HigherCourt_Execution_ID,
        @HigherCourt_Institution_ID, GETDATE(), @HigherCourt_ExecutionNumber, @HigherCourt_ExecutionNumberYear,
        @HigherCourt_DossierNumarNational, @HigherCourt_IsSecondNotification, @HigherCourt_DossierStageID)
    SET @execution_id = SCOPE_IDENTITY()
    RETURN 0
END
GO
-- The executions' persons, by which an execution received is matched to one registered here.
CREATE VIEW v_Executions_Penal_Persons AS
SELECT id_execution AS ID, Person_ID, Person_FullName, Dossier_ID, DossierNumarNational, ExecutionNumber, ExecutionNumberYear,
       RegistryBook_ID, Stage_ID, CreatorUser_ID, Department_ID
FROM Executions_Penal
GO
-- An object of an execution received (its qualification follows, Executions_Penal_ObjectAttribute_Create).
CREATE PROCEDURE Executions_Penal_Object_Create
    @Execution_ID bigint,
    @DossierObject_ID bigint = NULL,
    @TipObject_ID int = NULL,
    @ObjectExtraInfo nvarchar(200) = NULL,
    @IsMainDossierObject bit = NULL,
    @Art13CP bit = NULL,
    @FamilyViolence bit = NULL,
    @N_TypeOfSolution_ID int = NULL,
    @SolutionText nvarchar(255) = NULL,
    @IsImprisonmentEnabled bit = NULL,
    @ImprisonmentDays smallint = NULL,
    @ImprisonmentMonths smallint = NULL,
    @ImprisonmentYears smallint = NULL,
    @IsFineEnabled bit = NULL,
    @Fine money = NULL,
    @FineCurrency_ID int = NULL,
    @IsAdministrativeFineEnabled bit = NULL,
    @AdministrativeFine money = NULL,
    @AdministrativeFineCurrency_ID int = NULL,
    @ChangeComments nvarchar(255) = NULL,
    @IsMerged bit = NULL,
    @IsClosed bit = NULL,
    @ObjectUniq_id bigint OUTPUT
AS
BEGIN
    SET NOCOUNT ON
    INSERT INTO Executions_Penal_Objects (Execution_ID, DossierObject_ID, TipObject_ID, ObjectExtraInfo, IsMainDossierObject, Art13CP, FamilyViolence,
        N_TypeOfSolution_ID, SolutionText, IsImprisonmentEnabled, ImprisonmentDays, ImprisonmentMonths, ImprisonmentYears, IsFineEnabled, Fine,
        FineCurrency_ID, IsAdministrativeFineEnabled, AdministrativeFine, AdministrativeFineCurrency_ID, ChangeComments, IsMerged, IsClosed)
    VALUES (@Execution_ID, @DossierObject_ID, @TipObject_ID, @ObjectExtraInfo, ISNULL(@IsMainDossierObject, 0), ISNULL(@Art13CP, 0), @FamilyViolence,
        @N_TypeOfSolution_ID, @SolutionText, ISNULL(@IsImprisonmentEnabled, 0), @ImprisonmentDays, @ImprisonmentMonths, @ImprisonmentYears,
        ISNULL(@IsFineEnabled, 0), @Fine, @FineCurrency_ID, ISNULL(@IsAdministrativeFineEnabled, 0), @AdministrativeFine,
        @AdministrativeFineCurrency_ID, @ChangeComments, ISNULL(@IsMerged, 0), ISNULL(@IsClosed, 0))
    SET @ObjectUniq_id = SCOPE_IDENTITY()
    RETURN 0
END
GO

-- A solution another court sent about a dossier it had from this court (SolutionTransferObj's
-- incoming handler): 0 once it is kept.
CREATE PROCEDURE SolutionsFromOtherCourts_Insert
    @source_dosar_id bigint = NULL,
    @source_document_id bigint = NULL,
    @source_numar_national varchar(25) = NULL,
    @source_institute_id bigint = NULL,
    @source_session_date smalldatetime = NULL,
    @source_solution_type_id int = NULL,
    @source_minutes varchar(max) = NULL,
    @source_solution_document_number varchar(50) = NULL,
    @source_procedural_stage_id int = NULL,
    @d_dosar_id bigint = NULL,
    @d_numar_national varchar(25) = NULL
AS
BEGIN
    SET NOCOUNT ON
    INSERT INTO SolutionsFromOtherCourts (source_dosar_id, source_document_id, source_numar_national, source_institute_id, source_session_date,
        source_solution_type_id, source_minutes, source_solution_document_number, source_procedural_stage_id, d_dosar_id, d_numar_national)
    VALUES (@source_dosar_id, @source_document_id, @source_numar_national, @source_institute_id, @source_session_date,
        @source_solution_type_id, @source_minutes, @source_solution_document_number, @source_procedural_stage_id, @d_dosar_id, @d_numar_national)
    RETURN 0
END
GO

-- The hearings' subpoenas sent to the penitentiaries and probation services, under the hearing's
-- GUID, with what became of them; a document sent to a penitentiary goes with its prisoner's.
CREATE TABLE SubpoenaTransfer (
    id bigint IDENTITY(1,1) PRIMARY KEY,
    SedintaGUID uniqueidentifier NOT NULL,
    id_dosar bigint NOT NULL,
    id_sedinta bigint NOT NULL,
    id_parte bigint NOT NULL,
    id_tipentitatejudiciara int NOT NULL,
    TransferStatus int NOT NULL DEFAULT 0
)
GO
CREATE VIEW v_SubpoenaTransfer AS
SELECT SedintaGUID, id_dosar, id_sedinta, id_parte, id_tipentitatejudiciara, TransferStatus FROM SubpoenaTransfer
GO

-- The documents of a hearing sent to a penitentiary for a prisoner (InitiateDataTransfer's
-- CourtEVDET_Attachment), under the subpoena's GUID when the prisoner had one, else pending.
CREATE TABLE EVDETAttachment (
    id bigint IDENTITY(1,1) PRIMARY KEY,
    AttachmentGUID uniqueidentifier NOT NULL,
    SedintaGUID uniqueidentifier NULL,
    DocumentType int NOT NULL,
    DataType int NOT NULL,
    DocumentText nvarchar(max) NULL,
    DocumentImage varbinary(max) NULL,
    TransferStatus int NOT NULL DEFAULT 0,
    TransferDate datetime NULL,
    id_sedinta bigint NULL,
    id_parte bigint NULL,
    TargetInstitutieID bigint NULL
)
GO
CREATE PROCEDURE EVDETAttachmentInsert
    @DocumentType int,
    @DataType int,
    @DocumentText nvarchar(max) = NULL,
    @DocumentImage varbinary(max) = NULL,
    @SedintaGUID uniqueidentifier = NULL,
    @AttachmentGUID uniqueidentifier,
    @TransferStatus int = 0,
    @TransferDate datetime = NULL,
    @id_sedinta bigint = NULL,
    @id_parte bigint = NULL,
    @TargetInstitutieID bigint = NULL
AS
BEGIN
    SET NOCOUNT ON
    INSERT INTO EVDETAttachment (AttachmentGUID, SedintaGUID, DocumentType, DataType, DocumentText, DocumentImage, TransferStatus, TransferDate,
        id_sedinta, id_parte, TargetInstitutieID)
    VALUES (@AttachmentGUID, @SedintaGUID, @DocumentType, @DataType, @DocumentText, @DocumentImage, @TransferStatus, @TransferDate,
        @id_sedinta, @id_parte, @TargetInstitutieID)
    RETURN 0
END
GO
CREATE VIEW v_EVDETAttachmentTransfer AS
SELECT AttachmentGUID, SedintaGUID, DocumentType, DataType, TransferStatus, TransferDate, id_sedinta, id_parte, TargetInstitutieID FROM EVDETAttachment
GO

-- A party whose prisoner the penitentiary does not hold (any more) is no longer linked to him.
CREATE PROCEDURE sp_UnmapParty
    @id_parte bigint,
    @EvdetPrisonerId int
AS
BEGIN
    SET NOCOUNT ON
    UPDATE Parte_Detalii SET EvdetPrisonerId = NULL WHERE id_parte = @id_parte AND EvdetPrisonerId = @EvdetPrisonerId
    RETURN 0
END
GO
