-- Penal executions (issue 16): the execution records of penal solutions with their persons,
-- punishments, objects and alerts, the nomenclatures they name, and the objects of the dossier
-- they start from (parties, the documents of a hearing) that the creation page reads.
USE ecris_cdms_2007
GO

-- The parties of a dossier (id_tipcalitateparte: their role; ModeOfParticipation and
-- ModeOfInfractions: the penal details an execution copies).
CREATE TABLE Parte (
    id_parte bigint IDENTITY(1,1) PRIMARY KEY,
    id_dosar bigint NOT NULL,
    nume nvarchar(300) NOT NULL,
    id_tipcalitateparte int NULL,
    completare_tipcalitateparte nvarchar(200) NULL,
    id_tipclass_fond int NULL,
    numar_identificare varchar(50) NULL,
    id_tipnumaridentificare int NULL,
    ordine int NULL,
    ModeOfParticipation int NULL,
    ModeOfInfractions varchar(50) NULL
)
GO
CREATE VIEW v_Parte AS
SELECT id_parte, id_dosar, nume, id_tipcalitateparte, completare_tipcalitateparte, id_tipclass_fond, numar_identificare,
       id_tipnumaridentificare, ordine, ModeOfParticipation, ModeOfInfractions
FROM Parte
GO

-- The date a hearing's solution of a dossier was pronounced.
ALTER TABLE Sedinta_Dosar ADD data_pronuntare datetime NULL
GO
ALTER VIEW v_Sedinta_Dosar AS
SELECT sd.id_sedinta_dosar, sd.id_sedinta, sd.id_dosar, s.data, s.id_complet, s.id_departament, sd.data_inregistrare, sd.data_pronuntare
FROM Sedinta_Dosar sd INNER JOIN Sedinta s ON s.id_sedinta = sd.id_sedinta
GO
-- The documents given in a hearing of a dossier (the solutions an execution starts from).
CREATE TABLE Sedinta_Dosar_Document (
    id_sedinta_dosar_document bigint IDENTITY(1,1) PRIMARY KEY,
    id_sedinta bigint NOT NULL,
    id_dosar bigint NOT NULL,
    id_document bigint NOT NULL
)
GO
CREATE VIEW v_Sedinta_Dosar_Document AS
SELECT id_sedinta_dosar_document, id_sedinta, id_dosar, id_document FROM Sedinta_Dosar_Document
GO

-- Nomenclatures of the executions.
CREATE TABLE N_Currencies (id int NOT NULL PRIMARY KEY, nume nvarchar(50) NOT NULL, activ bit NOT NULL DEFAULT 1)
GO
CREATE VIEW v_N_Currencies AS SELECT id, nume, activ FROM N_Currencies
GO
-- The registry books of executions and the procedural stages each one registers.
CREATE TABLE N_Executions_RegistryBook (id int NOT NULL PRIMARY KEY, Name nvarchar(50) NOT NULL)
GO
CREATE TABLE N_Executions_RegistryBook_Stage (Stage_ID int NOT NULL PRIMARY KEY, RegistryBook_ID int NOT NULL)
GO
-- The periods of attack of a decision (ValueInDays after the communication or the hearing).
CREATE TABLE N_Executions_AttackPeriods (id int NOT NULL PRIMARY KEY, name nvarchar(100) NOT NULL, ValueInDays smallint NOT NULL, ValueInHours smallint NULL, activ bit NOT NULL DEFAULT 1)
GO
CREATE VIEW v_N_Executions_AttackPeriods AS SELECT id, name, ValueInDays, ValueInHours, activ FROM N_Executions_AttackPeriods
GO
CREATE TABLE N_TipExecutarePedeapsa (id int NOT NULL PRIMARY KEY, nume nvarchar(200) NOT NULL, activ bit NOT NULL DEFAULT 1)
GO
CREATE VIEW v_N_TipExecutarePedeapsa AS SELECT id, nume, activ FROM N_TipExecutarePedeapsa
GO

-- A penal execution: the execution of a solution (SedintaDosarDocument_ID) against one person
-- of a dossier, numbered in its registry book, department and year. An execution received from
-- a higher court (IsIncoming) carries the dossier, document and person as they were sent.
-- IsNCPP: kept under the new penal procedure code (its details page is Executions_Details_ncpp).
CREATE TABLE Executions_Penal (
    id_execution bigint IDENTITY(1,1) PRIMARY KEY,
    Dossier_ID bigint NULL,
    DossierNumarNational varchar(25) NULL,
    ExecutionNumber int NOT NULL,
    ExecutionNumberYear smallint NOT NULL,
    Stage_ID int NOT NULL,
    RegistryBook_ID int NULL,
    RegistrationDate datetime NOT NULL,
    IsIncoming bit NOT NULL DEFAULT 0,
    IsNCPP bit NOT NULL DEFAULT 1,
    Department_ID int NOT NULL,
    CreatorUser_ID bigint NULL,
    SystemRegistrationDate datetime NOT NULL DEFAULT GETDATE(),
    SedintaDosarDocument_ID bigint NULL,
    DocumentType_ID int NULL,
    DocumentNumber varchar(50) NULL,
    SessionDate datetime NULL,
    Person_ID bigint NULL,
    Person_FullName nvarchar(300) NULL,
    Person_Addresses varchar(400) NULL,
    Person_ModeOfParticipation_ID int NULL,
    Person_ModeOfInfraction_IDs varchar(50) NULL,
    Person_Proffesion_ID int NULL,
    Person_Proffesion_string varchar(50) NULL,
    Person_IsArested bit NULL,
    Person_IsInMilitaryService bit NULL,
    Person_AgeCommittedTheOffence smallint NULL,
    CommunicationDate datetime NULL,
    AttackPeriodStartType bit NULL,
    N_AttackPeriod_ID int NULL,
    DateWhenDecisionBecameFinal datetime NULL,
    DateWhenDecisionBecameFinalOther datetime NULL,
    DateOfResendingTheDecision datetime NULL,
    N_JudgmentBecameFinalType_ID int NULL,
    DateOfConfirmationOfDesicionCommunication datetime NULL,
    Minutes nvarchar(max) NULL,
    Mention varchar(255) NULL,
    ClosingComments varchar(255) NULL,
    HasAmnesty bit NOT NULL DEFAULT 0,
    HasPardon bit NOT NULL DEFAULT 0,
    IsClosed bit NOT NULL DEFAULT 0,
    N_ResponsiblyJudicator_ID int NULL,
    HigherCourt_Execution_ID bigint NULL,
    HigherCourtInstitution_ID int NULL,
    HigherCourtDateReceived datetime NULL,
    HigherCourtExecutionNumber int NULL,
    HigherCourtExecutionNumberYear smallint NULL,
    HigherCourtDossierNumarNational varchar(25) NULL,
    HigherCourtIsSecondNotification bit NULL,
    HigherCourtDossierStageID int NULL,
    FinalPunishents_Days smallint NULL, FinalPunishents_Months smallint NULL, FinalPunishents_Years smallint NULL,
    FinalPunishents_MoneyAmount money NULL, FinalPunishents_MoneyCurrency int NULL,
    FinalPunishents_DeductionDays smallint NULL, FinalPunishents_DeductionMonths smallint NULL, FinalPunishents_DeductionYears smallint NULL,
    FinalPunishents_DeductionMoneyAmount money NULL, FinalPunishents_DeductionMoneyCurrency int NULL,
    FinalPunishents_DeductionStartDate datetime NULL, FinalPunishents_DeductionEndDate datetime NULL, FinalPunishents_DeductionInfo varchar(200) NULL,
    FinalPunishents_SporDays smallint NULL, FinalPunishents_SporMonths smallint NULL, FinalPunishents_SporYears smallint NULL,
    FinalPunishents_SporMoneyAmount money NULL, FinalPunishents_SporMoneyCurrency int NULL,
    FinalPunishents_MergeResultDays smallint NULL, FinalPunishents_MergeResultMonths smallint NULL, FinalPunishents_MergeResultYears smallint NULL,
    FinalPunishents_MergeResultMoneyAmount money NULL, FinalPunishents_MergeResultMoneyCurrency int NULL,
    FinalPunishents_ThisStageDays smallint NULL, FinalPunishents_ThisStageMonths smallint NULL, FinalPunishents_ThisStageYears smallint NULL,
    FinalPunishents_ThisStageMoneyAmount money NULL, FinalPunishents_ThisStageMoneyCurrency int NULL,
    FinalPunishents_OutputDays smallint NULL, FinalPunishents_OutputMonths smallint NULL, FinalPunishents_OutputYears smallint NULL,
    FinalPunishents_OutputMoneyAmount money NULL, FinalPunishents_OutputMoneyCurrency int NULL,
    FinalPunishents_ToExecuteDays smallint NULL, FinalPunishents_ToExecuteMonths smallint NULL, FinalPunishents_ToExecuteYears smallint NULL,
    FinalPunishents_ToExecuteMoneyAmount money NULL, FinalPunishents_ToExecuteMoneyCurrency int NULL,
    AmendsForTheState_Value money NULL, AmendsForTheState_Currency_ID int NULL,
    AmendsToPay_Value money NULL, AmendsToPay_Currency_ID int NULL,
    AmendsToReceive_Value money NULL, AmendsToReceive_Currency_ID int NULL,
    JudicialExpensies_Value money NULL, JudicialExpensies_Currency_ID int NULL,
    LowerFees_Value money NULL, LowerFees_Currency_ID int NULL, LowerFees_PayableBy bit NULL,
    CancelationAct varchar(1000) NULL,
    AttempPeriod_Days smallint NULL, AttempPeriod_Months smallint NULL, AttempPeriod_Years smallint NULL,
    DateWhenTheSupervisionBegins datetime NULL, DateWhenTheSupervisionEnds datetime NULL,
    N_MeasuresAboutTheStateOfTheArest_ID int NULL,
    ObligationsIDs varchar(50) NULL,
    N_ProbationService_ID int NULL,
    N_ReeducationCenter_ID int NULL,
    N_RelatedMeasuresAndObligations_IDs varchar(50) NULL,
    N_supervisionAuthority_ID int NULL,
    N_WayOfExecution_ID int NULL,
    WorkPlace varchar(50) NULL,
    ComplimentaryPunishmentsIDs varchar(50) NULL,
    N_EducativeMeasures_ID int NULL,
    ParallerPunishmentsIDs varchar(50) NULL,
    SafetyMeasuresIDs varchar(50) NULL,
    N_ActionForSafetyMeasures_ID int NULL,
    DateOfStartOfExecution datetime NULL,
    ConfirmationOfBegining_Number varchar(50) NULL,
    ConfirmationOfBegining_Institution int NULL,
    ConfirmationOfBegining_Date datetime NULL,
    SupervisionMeasureID int NULL,
    ObligationDetails varchar(400) NULL,
    ObligationModifications varchar(200) NULL,
    ProbationCounsellorID int NULL,
    StartDate datetime NULL,
    EndDate datetime NULL,
    CommunityServiceDays int NULL,
    PenitentiaryID int NULL,
    AddressNoConfirmation varchar(50) NULL,
    LeftToExecute_Days smallint NULL, LeftToExecute_Months smallint NULL, LeftToExecute_Years smallint NULL,
    ExecutionModeID int NULL,
    ExecutionModeDetails varchar(300) NULL,
    PunishmentMeasureTypeID int NULL,
    PersonResponsable varchar(100) NULL,
    MeasureDetails varchar(500) NULL,
    EducationalCenterID int NULL,
    ComplimentaryPunishmentsDetails varchar(400) NULL,
    ComplimentaryPunishments_Days smallint NULL, ComplimentaryPunishments_Months smallint NULL, ComplimentaryPunishments_Years smallint NULL,
    ParallerPunishmentsDetails varchar(200) NULL,
    SafetyMeasuresDetails varchar(1000) NULL,
    SafetyMeasuresModifications varchar(800) NULL,
    SuppressedSafetyMeasuresAmount varchar(200) NULL,
    SuppressedSafetyMeasuresPossessions varchar(800) NULL,
    AmendsToPayDetails varchar(400) NULL,
    AmendsToRecieveDetails varchar(400) NULL,
    AmendsForTheStateDetails varchar(400) NULL,
    LawyerFeesDetails varchar(400) NULL,
    ReturningPossessions varchar(400) NULL,
    PassPossessionToStatePropertyID int NULL,
    JudicialExpenciesDetails varchar(300) NULL,
    JudicialExpenciesSituationID int NULL
)
GO

-- The objects (offences) of an execution, copied from the dossier's objects, with the solution
-- given for each; ExecutionObjectID's attributes are its legal qualification (article, ...).
CREATE TABLE Executions_Penal_Objects (
    id bigint IDENTITY(1,1) PRIMARY KEY,
    Execution_ID bigint NOT NULL,
    DossierObject_ID bigint NULL,
    TipObject_ID int NULL,
    ObjectExtraInfo nvarchar(200) NULL,
    IsMainDossierObject bit NOT NULL DEFAULT 0,
    Art13CP bit NOT NULL DEFAULT 0,
    FamilyViolence bit NULL,
    N_TypeOfSolution_ID int NULL,
    SolutionText nvarchar(255) NULL,
    IsImprisonmentEnabled bit NOT NULL DEFAULT 0,
    ImprisonmentDays smallint NULL, ImprisonmentMonths smallint NULL, ImprisonmentYears smallint NULL,
    IsFineEnabled bit NOT NULL DEFAULT 0,
    Fine money NULL, FineCurrency_ID int NULL,
    IsAdministrativeFineEnabled bit NOT NULL DEFAULT 0,
    AdministrativeFine money NULL, AdministrativeFineCurrency_ID int NULL,
    ChangeComments nvarchar(255) NULL,
    IsMerged bit NOT NULL DEFAULT 0,
    IsClosed bit NOT NULL DEFAULT 0,
    FineDays smallint NULL,
    FineFactor money NULL,
    EducationalMeasureTypeID int NULL
)
GO
CREATE VIEW v_Executions_Penal_Objects_FlatData AS
SELECT o.id, o.Execution_ID, o.DossierObject_ID, o.TipObject_ID, t.denumire AS ObjectTypeName, o.ObjectExtraInfo, o.IsMainDossierObject,
       o.Art13CP, o.FamilyViolence, o.N_TypeOfSolution_ID, o.SolutionText, o.IsImprisonmentEnabled, o.ImprisonmentDays, o.ImprisonmentMonths,
       o.ImprisonmentYears, o.IsFineEnabled, o.Fine, o.FineCurrency_ID, o.IsAdministrativeFineEnabled, o.AdministrativeFine,
       o.AdministrativeFineCurrency_ID, o.ChangeComments, o.IsMerged, o.IsClosed, o.FineDays, o.FineFactor, o.EducationalMeasureTypeID
FROM Executions_Penal_Objects o
LEFT OUTER JOIN N_TipObiectDosar t ON t.id_tipobiectdosar = o.TipObject_ID
GO
-- The legal qualification of an execution's object: one row per article (RecordIndex).
CREATE TABLE Executions_Penal_ObjectDetails (
    id bigint IDENTITY(1,1) PRIMARY KEY,
    ExecutionObjectID bigint NOT NULL,
    Articol varchar(20) NULL, ArticolIndex varchar(20) NULL,
    Alineat varchar(20) NULL, AlineatIndex varchar(20) NULL,
    Punct varchar(20) NULL, PunctIndex varchar(20) NULL,
    Teza varchar(20) NULL, TezaIndex varchar(20) NULL,
    Litera varchar(20) NULL, LiteraIndex varchar(20) NULL,
    N_ActNormativID int NULL,
    N_TypeOfObjectAssociation_ID int NULL,
    RecordIndex smallint NOT NULL DEFAULT 1,
    N_ObjectAttribute_ID int NULL
)
GO
CREATE VIEW v_Executions_Penal_ObjectDetails AS
SELECT d.id, d.ExecutionObjectID, o.Execution_ID, d.Articol, d.ArticolIndex, d.Alineat, d.AlineatIndex, d.Punct, d.PunctIndex,
       d.Teza, d.TezaIndex, d.Litera, d.LiteraIndex, d.N_ActNormativID, d.N_TypeOfObjectAssociation_ID, d.RecordIndex, d.N_ObjectAttribute_ID
FROM Executions_Penal_ObjectDetails d INNER JOIN Executions_Penal_Objects o ON o.id = d.ExecutionObjectID
GO
-- The legal qualification an object type of the nomenclature starts with.
CREATE TABLE N_ObjectAttributes (
    id int IDENTITY(1,1) PRIMARY KEY,
    N_TipObiectDosar_ID int NOT NULL,
    Article varchar(20) NULL, Article_Index varchar(20) NULL,
    Alineat varchar(20) NULL, Alineat_Index varchar(20) NULL,
    Punct varchar(20) NULL, Punct_Index varchar(20) NULL,
    Teza varchar(20) NULL, Teza_Index varchar(20) NULL,
    Litera varchar(20) NULL, Litera_Index varchar(20) NULL,
    ActNormativ_ID int NULL
)
GO
CREATE VIEW v_N_ObjectAttributes AS
SELECT id, N_TipObiectDosar_ID, Article, Article_Index, Alineat, Alineat_Index, Punct, Punct_Index, Teza, Teza_Index, Litera, Litera_Index, ActNormativ_ID
FROM N_ObjectAttributes
GO

-- The addresses of a party (tip_adresa 0 postal, 1 penitentiary, 2 unknown) and their details.
CREATE TABLE Adresa (
    id_adresa bigint IDENTITY(1,1) PRIMARY KEY,
    id_parte bigint NULL,
    id_participant bigint NULL,
    adresa nvarchar(500) NULL,
    este_domiciliu bit NOT NULL DEFAULT 0,
    se_emit_citatii bit NOT NULL DEFAULT 0,
    id_judet int NULL
)
GO
CREATE TABLE Adresa_Detalii (
    id_adresa bigint NOT NULL PRIMARY KEY,
    tip_adresa int NOT NULL DEFAULT 0,
    id_tara int NULL,
    localitate nvarchar(100) NULL,
    id_institutie_penitenciar int NULL
)
GO
CREATE TABLE N_Judet (id int NOT NULL PRIMARY KEY, nume nvarchar(100) NOT NULL)
GO
CREATE VIEW v_N_Judet AS SELECT id, nume FROM N_Judet
GO
CREATE TABLE N_Tara (id int NOT NULL PRIMARY KEY, nume nvarchar(100) NOT NULL)
GO
-- A party's addresses as an execution copies them (its person's addresses).
CREATE VIEW v_Executions_Penal_PersonAddresses AS
SELECT a.id_adresa, a.id_parte, ISNULL(d.tip_adresa, 0) AS tip_adresa, a.este_domiciliu, a.adresa, a.se_emit_citatii,
       j.nume AS judet_name, t.nume AS tara_name
FROM Adresa a
LEFT OUTER JOIN Adresa_Detalii d ON d.id_adresa = a.id_adresa
LEFT OUTER JOIN N_Judet j ON j.id = a.id_judet
LEFT OUTER JOIN N_Tara t ON t.id = d.id_tara
WHERE a.id_parte IS NOT NULL
GO
CREATE VIEW v_Parte_Adresa_Simplu AS
SELECT p.id_dosar, p.id_parte, p.nume, a.id_adresa, a.adresa, a.este_domiciliu, a.se_emit_citatii
FROM Parte p INNER JOIN Adresa a ON a.id_parte = p.id_parte
GO

-- The alerts of the executions: internal ones the program computes (the attack period) and
-- external ones received from other institutions (SystemData: data of the message, as key=value
-- pairs or an id). AlertType: ExecutionAlertType of 001.
CREATE TABLE Executions_Penal_Alerts (
    id bigint IDENTITY(1,1) PRIMARY KEY,
    ExecutionID bigint NULL,
    Institution int NULL,
    Message nvarchar(255) NULL,
    IsInternal bit NOT NULL DEFAULT 1,
    IsReaded bit NOT NULL DEFAULT 0,
    DateCreated datetime NOT NULL DEFAULT GETDATE(),
    DateReaded datetime NULL,
    DateReceived datetime NULL,
    AlertStartDate datetime NOT NULL,
    DateOfExparation datetime NULL,
    ReadedByUserID bigint NULL,
    AlertType int NOT NULL,
    SystemData varchar(255) NULL
)
GO
CREATE VIEW v_Executions_Penal_Alerts AS
SELECT id, Institution, Message, ExecutionID, IsInternal, IsReaded, DateCreated, DateReaded, DateReceived, AlertStartDate,
       DateOfExparation, ReadedByUserID, AlertType, SystemData
FROM Executions_Penal_Alerts
GO
CREATE PROCEDURE Executions_Penal_Alerts_Create
    @ExecutionID bigint,
    @InstitutionID int,
    @Message varchar(255),
    @IsInternal bit,
    @DateReceived smalldatetime,
    @DateOfExparation smalldatetime,
    @AlertStartDate smalldatetime,
    @AlertType int,
    @SystemData varchar(255)
AS
BEGIN
    SET NOCOUNT ON
    INSERT INTO Executions_Penal_Alerts (ExecutionID, Institution, Message, IsInternal, DateReceived, DateOfExparation, AlertStartDate, AlertType, SystemData)
    VALUES (@ExecutionID, @InstitutionID, @Message, ISNULL(@IsInternal, 0), @DateReceived, @DateOfExparation, ISNULL(@AlertStartDate, GETDATE()), @AlertType, @SystemData)
    RETURN 0
END
GO
CREATE PROCEDURE Executions_Penal_Alerts_Modify
    @id bigint,
    @Message varchar(255),
    @IsReaded bit,
    @DateReaded smalldatetime,
    @DateOfExparation smalldatetime,
    @AlertStartDate smalldatetime,
    @ReadedByUserID bigint
AS
BEGIN
    SET NOCOUNT ON
    UPDATE Executions_Penal_Alerts SET Message = @Message, IsReaded = ISNULL(@IsReaded, 0), DateReaded = @DateReaded,
        DateOfExparation = @DateOfExparation, AlertStartDate = @AlertStartDate, ReadedByUserID = @ReadedByUserID
    WHERE id = @id
    IF @@ROWCOUNT = 0 RETURN 1
    RETURN 0
END
GO
CREATE PROCEDURE Executions_Penal_Alerts_ReadedState
    @id bigint,
    @IsReaded bit,
    @DateReaded smalldatetime,
    @ReadedByUserID bigint
AS
BEGIN
    SET NOCOUNT ON
    UPDATE Executions_Penal_Alerts SET IsReaded = @IsReaded, DateReaded = @DateReaded, ReadedByUserID = @ReadedByUserID WHERE id = @id
    IF @@ROWCOUNT = 0 RETURN 1
    RETURN 0
END
GO
CREATE PROCEDURE Executions_Penal_Alerts_Delete
    @id bigint
AS
BEGIN
    SET NOCOUNT ON
    DELETE FROM Executions_Penal_Alerts WHERE id = @id
    RETURN 0
END
GO

-- The request for supervision sent to a probation service: one per execution (ID is the
-- execution's id), with the answers the service sends back (v_*) and the state of the sending
-- (s_NotificationStatus: NotificationStatus of 001).
CREATE TABLE Executions_Penal_SupervisionRequest (
    ID bigint NOT NULL PRIMARY KEY,
    ProbationOfficeID int NULL,
    v_ProbationRecordID int NULL,
    v_PersonAttended bit NULL,
    v_DatePersonAttended datetime NULL,
    v_PersonDoesNotObserveObligations bit NOT NULL DEFAULT 0,
    v_DatePersonDoesNotObserveObligations datetime NULL,
    v_SupervisionPeriodHasEnded bit NOT NULL DEFAULT 0,
    v_DateSupervisionPeriodHasEnded datetime NULL,
    s_CourtsUserID bigint NULL,
    s_DateSended datetime NULL,
    s_NotificationStatus smallint NOT NULL DEFAULT 0
)
GO
CREATE VIEW v_Executions_Penal_SupervisionRequest AS
SELECT ID, ID AS ExecutionID, ProbationOfficeID, v_ProbationRecordID, v_PersonAttended, v_DatePersonAttended, v_PersonDoesNotObserveObligations,
       v_DatePersonDoesNotObserveObligations, v_SupervisionPeriodHasEnded, v_DateSupervisionPeriodHasEnded, s_CourtsUserID, s_DateSended, s_NotificationStatus
FROM Executions_Penal_SupervisionRequest
GO

-- Every column of an execution, with the names of its stage and registry book. IsMerged: one of
-- its objects was merged with previous convictions; IsAttackPeriodElapsed: its attack-period
-- alert has started; RequestForSupervisionHasBeenSent: a supervision request exists.
CREATE VIEW v_Executions_Penal_FlatData_Ext AS
SELECT e.*, s.nume AS Stage_Name, r.Name AS RegistryBookName,
       CAST(CASE WHEN EXISTS (SELECT 1 FROM Executions_Penal_Objects o WHERE o.Execution_ID = e.id_execution AND o.IsMerged = 1) THEN 1 ELSE 0 END AS bit) AS IsMerged,
       CAST(CASE WHEN EXISTS (SELECT 1 FROM Executions_Penal_Alerts a WHERE a.ExecutionID = e.id_execution AND a.AlertType = 1 AND a.AlertStartDate <= GETDATE()) THEN 1 ELSE 0 END AS bit) AS IsAttackPeriodElapsed,
       CAST(CASE WHEN EXISTS (SELECT 1 FROM Executions_Penal_SupervisionRequest q WHERE q.ID = e.id_execution) THEN 1 ELSE 0 END AS bit) AS RequestForSupervisionHasBeenSent
FROM Executions_Penal e
LEFT OUTER JOIN N_TipStadiuProcesual s ON s.id = e.Stage_ID
LEFT OUTER JOIN N_Executions_RegistryBook r ON r.id = e.RegistryBook_ID
GO
CREATE VIEW v_Executions_Penal_FlatData AS
SELECT * FROM v_Executions_Penal_FlatData_Ext
GO
-- The executions' list: the document's type name, the person, the way of execution, the attack
-- period (AttackStage) and the start of the execution (DateOfPlacement); ExecutionNumberYear is
-- the number as written, number/year.
CREATE VIEW v_Executions_Penal_GridList AS
SELECT e.id_execution, e.Dossier_ID, e.SedintaDosarDocument_ID, t.nume AS DocumentTypeName, e.DocumentNumber, e.SessionDate,
       e.Stage_Name, e.Stage_ID, e.RegistryBookName, e.ExecutionNumber,
       CAST(e.ExecutionNumber AS varchar(10)) + '/' + CAST(e.ExecutionNumberYear AS varchar(4)) AS ExecutionNumberYear,
       e.DossierNumarNational, e.Person_FullName AS PersonFullName, e.CommunicationDate, e.AttackPeriodStartType,
       e.FinalPunishents_Years, e.FinalPunishents_Months, e.FinalPunishents_Days, e.FinalPunishents_MoneyAmount, e.FinalPunishents_MoneyCurrency,
       w.nume AS WayOfExecution_Name, e.IsClosed, e.IsIncoming, e.DateOfStartOfExecution AS DateOfPlacement, ap.name AS AttackStage,
       e.RegistrationDate, e.IsNCPP, e.Department_ID, e.RegistryBook_ID
FROM v_Executions_Penal_FlatData_Ext e
LEFT OUTER JOIN N_TipDocument t ON t.id = e.DocumentType_ID
LEFT OUTER JOIN N_TipExecutarePedeapsa w ON w.id = e.N_WayOfExecution_ID
LEFT OUTER JOIN N_Executions_AttackPeriods ap ON ap.id = e.N_AttackPeriod_ID
GO
-- The penal dossiers an execution can be created for.
CREATE VIEW v_Executions_Penal_Dosar_Info AS
SELECT d.id_dosar, d.numar_national, d.id_tipstadiuprocesual, d.id_departament
FROM Dosar d INNER JOIN Master_Config m ON m.nume_parametru = 'id_materie_penala' AND m.valoare_int = d.id_tipcategoriecaz
GO
-- The solutions of a dossier (documents of a type that closes the dossier, given in a hearing),
-- with the date of their pronouncement.
CREATE VIEW v_Executions_Penal_Solution_Documents AS
SELECT sdd.id_sedinta_dosar_document, sdd.id_dosar, sdd.id_sedinta, sdd.id_document, t.nume, doc.numar,
       ISNULL(sd.data_pronuntare, s.data) AS data_pronuntare
FROM Sedinta_Dosar_Document sdd
INNER JOIN Document doc ON doc.id_document = sdd.id_document
INNER JOIN N_TipDocument t ON t.id = doc.id_tipdocument AND t.inchide_dosar = 1
INNER JOIN Sedinta s ON s.id_sedinta = sdd.id_sedinta
LEFT OUTER JOIN Sedinta_Dosar sd ON sd.id_sedinta = sdd.id_sedinta AND sd.id_dosar = sdd.id_dosar
GO
-- The alerts as the alerts page lists them, with their execution and the sending institution;
-- id_alert is the alert's id.
CREATE VIEW v_Executions_Penal_Alerts_Grid AS
SELECT a.id AS id_alert, e.ExecutionNumber, e.ExecutionNumberYear, e.Stage_Name, e.DossierNumarNational, e.HigherCourtDateReceived,
       i.nume AS Institution_Name, a.IsReaded, a.DateCreated, a.DateReaded, a.DateReceived, a.AlertStartDate, a.AlertType, a.Message,
       a.IsInternal, a.ExecutionID, e.Department_ID, a.SystemData
FROM Executions_Penal_Alerts a
LEFT OUTER JOIN v_Executions_Penal_FlatData_Ext e ON e.id_execution = a.ExecutionID
LEFT OUTER JOIN Institutie i ON i.id = a.Institution
GO

-- @registry_book_id: the registry book of the stage's executions (RETURN 1: none).
CREATE PROCEDURE Executions_Penal_GetRegistryBookID
    @dossier_stage_id int,
    @registry_book_id int OUTPUT
AS
BEGIN
    SET NOCOUNT ON
    SELECT @registry_book_id = RegistryBook_ID FROM N_Executions_RegistryBook_Stage WHERE Stage_ID = @dossier_stage_id
    IF @registry_book_id IS NULL RETURN 1
    RETURN 0
END
GO
-- Creates the execution of a solution (@dossier_session_document_id) of a dossier against one of
-- its parties: numbered in the stage's registry book for the year of the document, with the
-- party's name and addresses, and the dossier's main object as its first object. @newID: its id.
CREATE PROCEDURE Executions_Penal_Create
    @dossier_id bigint,
    @execution_number int,
    @stage_id int,
    @dossier_session_document_id bigint,
    @person_id bigint,
    @person_addresses varchar(400),
    @department_id bigint,
    @creatorUser_id bigint,
    @newID bigint OUTPUT
AS
BEGIN
    SET NOCOUNT ON
    DECLARE @registry int, @year int, @doctype int, @docnumber varchar(50), @session datetime, @person nvarchar(300), @national varchar(25)
    SELECT @registry = RegistryBook_ID FROM N_Executions_RegistryBook_Stage WHERE Stage_ID = @stage_id
    SELECT @year = YEAR(ISNULL(doc.data, GETDATE())), @doctype = doc.id_tipdocument, @docnumber = doc.numar, @session = s.data
    FROM Sedinta_Dosar_Document sdd
    INNER JOIN Document doc ON doc.id_document = sdd.id_document
    INNER JOIN Sedinta s ON s.id_sedinta = sdd.id_sedinta
    WHERE sdd.id_sedinta_dosar_document = @dossier_session_document_id AND sdd.id_dosar = @dossier_id
    IF @year IS NULL RETURN 1
    SELECT @person = nume FROM Parte WHERE id_parte = @person_id AND id_dosar = @dossier_id
    IF @person IS NULL RETURN 2
    SELECT @national = numar_national FROM Dosar WHERE id_dosar = @dossier_id

    INSERT INTO Executions_Penal (Dossier_ID, DossierNumarNational, ExecutionNumber, ExecutionNumberYear, Stage_ID, RegistryBook_ID,
        RegistrationDate, IsIncoming, IsNCPP, Department_ID, CreatorUser_ID, SedintaDosarDocument_ID, DocumentType_ID, DocumentNumber,
        SessionDate, Person_ID, Person_FullName, Person_Addresses, Person_ModeOfParticipation_ID, Person_ModeOfInfraction_IDs)
    SELECT @dossier_id, @national, @execution_number, @year, @stage_id, @registry, GETDATE(), 0, 1, @department_id, @creatorUser_id,
        @dossier_session_document_id, @doctype, @docnumber, @session, @person_id, @person, @person_addresses, ModeOfParticipation, ModeOfInfractions
    FROM Parte WHERE id_parte = @person_id
    SET @newID = SCOPE_IDENTITY()

    INSERT INTO Executions_Penal_Objects (Execution_ID, TipObject_ID, ObjectExtraInfo, IsMainDossierObject)
    SELECT @newID, id_tipobiectdosar, obiectdosar, 1 FROM Dosar WHERE id_dosar = @dossier_id AND id_tipobiectdosar IS NOT NULL
    RETURN 0
END
GO
-- The first legal qualification of an object, from its object type (or as sent).
CREATE PROCEDURE Executions_Penal_ObjectAttribute_Create
    @Articol varchar(20),
    @ArticolIndex varchar(20),
    @Alineat varchar(20),
    @AlineatIndex varchar(20),
    @Punct varchar(20),
    @PunctIndex varchar(20),
    @Teza varchar(20),
    @TezaIndex varchar(20),
    @Litera varchar(20),
    @LiteraIndex varchar(20),
    @ExecutionObjectID bigint,
    @N_ActNormativID int,
    @N_TypeOfObjectAssociation_ID int = NULL,
    @RecordIndex smallint,
    @N_ObjectAttribute_ID int
AS
BEGIN
    SET NOCOUNT ON
    INSERT INTO Executions_Penal_ObjectDetails (ExecutionObjectID, Articol, ArticolIndex, Alineat, AlineatIndex, Punct, PunctIndex, Teza, TezaIndex,
        Litera, LiteraIndex, N_ActNormativID, N_TypeOfObjectAssociation_ID, RecordIndex, N_ObjectAttribute_ID)
    VALUES (@ExecutionObjectID, @Articol, @ArticolIndex, @Alineat, @AlineatIndex, @Punct, @PunctIndex, @Teza, @TezaIndex,
        @Litera, @LiteraIndex, @N_ActNormativID, @N_TypeOfObjectAssociation_ID, @RecordIndex, @N_ObjectAttribute_ID)
    RETURN 0
END
GO

-- Seed: currencies, registry books, attack periods, ways of execution.
INSERT INTO N_Currencies (id, nume) VALUES (1, 'RON'), (2, 'EUR'), (3, 'USD')
GO
INSERT INTO N_Executions_RegistryBook (id, Name) VALUES (1, 'Fond'), (2, 'Apel'), (3, 'Recurs')
GO
INSERT INTO N_Executions_RegistryBook_Stage (Stage_ID, RegistryBook_ID) VALUES (1, 1), (2, 2), (3, 3), (4, 3)
GO
INSERT INTO N_Executions_AttackPeriods (id, name, ValueInDays, ValueInHours) VALUES
(1, N'Apel - 10 zile', 10, NULL), (2, N'Contestaţie - 3 zile', 3, NULL), (3, N'Recurs în casaţie - 30 zile', 30, NULL)
GO
INSERT INTO N_TipExecutarePedeapsa (id, nume) VALUES
(5, N'Amânarea aplicării pedepsei'), (6, N'Suspendarea executării pedepsei sub supraveghere'),
(7, N'Executarea pedepsei în regim de detenţie'), (8, N'Executarea amenzii'),
(9, N'Măsuri educative neprivative de libertate'), (10, N'Măsuri educative privative de libertate')
GO
