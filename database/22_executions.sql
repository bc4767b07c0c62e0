-- Penal executions: the execution records of penal solutions with their persons,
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
CREATE PROCEDURE Executions_Penal_Modify
    @id_execution bigint,
    @RegistrationDate smalldatetime,
    @Person_AgeCommittedTheOffence smallint,
    @N_AttackPeriod_ID int,
    @AttackPeriodStartType bit,
    @CommunicationDate smalldatetime,
    @DateOfConfirmationOfDesicionCommunication smalldatetime,
    @DateOfResendingTheDecision smalldatetime,
    @DateWhenDecisionBecameFinal smalldatetime,
    @DateWhenDecisionBecameFinalOther smalldatetime,
    @N_JudgmentBecameFinalType_ID int,
    @Minutes nvarchar(max),
    @Mention varchar(255),
    @ClosingComments varchar(255),
    @HasAmnesty bit,
    @HasPardon bit,
    @IsClosed bit,
    @N_ResponsiblyJudicator_ID int,
    @FinalPunishents_Days smallint,
    @FinalPunishents_Months smallint,
    @FinalPunishents_Years smallint,
    @FinalPunishents_MoneyAmount money,
    @FinalPunishents_MoneyCurrency int,
    @FinalPunishents_DeductionDays smallint,
    @FinalPunishents_DeductionMonths smallint,
    @FinalPunishents_DeductionYears smallint,
    @FinalPunishents_DeductionMoneyAmount money,
    @FinalPunishents_DeductionMoneyCurrency int,
    @FinalPunishents_DeductionStartDate datetime,
    @FinalPunishents_DeductionEndDate datetime,
    @FinalPunishents_DeductionInfo varchar(200),
    @FinalPunishents_SporDays smallint,
    @FinalPunishents_SporMonths smallint,
    @FinalPunishents_SporYears smallint,
    @FinalPunishents_SporMoneyAmount money,
    @FinalPunishents_SporMoneyCurrency int,
    @FinalPunishents_ThisStageDays smallint,
    @FinalPunishents_ThisStageMonths smallint,
    @FinalPunishents_ThisStageYears smallint,
    @FinalPunishents_ThisStageMoneyAmount money,
    @FinalPunishents_ThisStageMoneyCurrency int,
    @FinalPunishents_OutputDays smallint,
    @FinalPunishents_OutputMonths smallint,
    @FinalPunishents_OutputYears smallint,
    @FinalPunishents_OutputMoneyAmount money,
    @FinalPunishents_OutputMoneyCurrency int,
    @FinalPunishents_ToExecuteDays smallint,
    @FinalPunishents_ToExecuteMonths smallint,
    @FinalPunishents_ToExecuteYears smallint,
    @FinalPunishents_ToExecuteMoneyAmount money,
    @FinalPunishents_ToExecuteMoneyCurrency int,
    @AmendsForTheState_Value money,
    @AmendsForTheState_Currency_ID int,
    @AmendsToPay_Value money,
    @AmendsToPay_Currency_ID int,
    @AmendsToReceive_Value money,
    @AmendsToReceive_Currency_ID int,
    @JudicialExpensies_Value money,
    @JudicialExpensies_Currency_ID int,
    @LowerFees_Value money,
    @LowerFees_Currency_ID int,
    @LowerFees_PayableBy bit,
    @CancelationAct varchar(1000),
    @AttempPeriod_Days smallint,
    @AttempPeriod_Months smallint,
    @AttempPeriod_Years smallint,
    @DateWhenTheSupervisionBegins smalldatetime,
    @DateWhenTheSupervisionEnds smalldatetime,
    @N_MeasuresAboutTheStateOfTheArest_ID int,
    @ObligationsIDs varchar(50),
    @N_ProbationService_ID int,
    @N_ReeducationCenter_ID int,
    @N_RelatedMeasuresAndObligations_IDs varchar(50),
    @N_supervisionAuthority_ID int,
    @N_WayOfExecution_ID int,
    @WorkPlace varchar(50),
    @ComplimentaryPunishmentsIDs varchar(50),
    @N_EducativeMeasures_ID int,
    @ParallerPunishmentsIDs varchar(50),
    @SafetyMeasuresIDs varchar(50),
    @N_ActionForSafetyMeasures_ID int,
    @DateOfStartOfExecution smalldatetime,
    @ConfirmationOfBegining_Number varchar(50),
    @ConfirmationOfBegining_Institution int,
    @ConfirmationOfBegining_Date smalldatetime,
    @SupervisionMeasureID int,
    @ObligationDetails varchar(400),
    @ObligationModifications varchar(200),
    @ProbationCounsellorID int,
    @StartDate smalldatetime,
    @EndDate smalldatetime,
    @CommunityServiceDays int,
    @PenitentiaryID int,
    @AddressNoConfirmation varchar(50),
    @LeftToExecute_Days smallint,
    @LeftToExecute_Months smallint,
    @LeftToExecute_Years smallint,
    @ExecutionModeID int,
    @ExecutionModeDetails varchar(300),
    @PunishmentMeasureTypeID int,
    @PersonResponsable varchar(100),
    @MeasureDetails varchar(500),
    @EducationalCenterID int,
    @ComplimentaryPunishmentsDetails varchar(400),
    @ComplimentaryPunishments_Days smallint,
    @ComplimentaryPunishments_Months smallint,
    @ComplimentaryPunishments_Years smallint,
    @ParallerPunishmentsDetails varchar(200),
    @SafetyMeasuresDetails varchar(1000),
    @SafetyMeasuresModifications varchar(800),
    @SuppressedSafetyMeasuresAmount varchar(200),
    @SuppressedSafetyMeasuresPossessions varchar(800),
    @AmendsToPayDetails varchar(400),
    @AmendsToRecieveDetails varchar(400),
    @AmendsForTheStateDetails varchar(400),
    @LawyerFeesDetails varchar(400),
    @ReturningPossessions varchar(400),
    @PassPossessionToStatePropertyID int,
    @JudicialExpenciesDetails varchar(300),
    @JudicialExpenciesSituationID int
AS
BEGIN
    SET NOCOUNT ON
    UPDATE Executions_Penal SET
        RegistrationDate = @RegistrationDate,
        Person_AgeCommittedTheOffence = @Person_AgeCommittedTheOffence,
        N_AttackPeriod_ID = @N_AttackPeriod_ID,
        AttackPeriodStartType = @AttackPeriodStartType,
        CommunicationDate = @CommunicationDate,
        DateOfConfirmationOfDesicionCommunication = @DateOfConfirmationOfDesicionCommunication,
        DateOfResendingTheDecision = @DateOfResendingTheDecision,
        DateWhenDecisionBecameFinal = @DateWhenDecisionBecameFinal,
        DateWhenDecisionBecameFinalOther = @DateWhenDecisionBecameFinalOther,
        N_JudgmentBecameFinalType_ID = @N_JudgmentBecameFinalType_ID,
        Minutes = @Minutes,
        Mention = @Mention,
        ClosingComments = @ClosingComments,
        HasAmnesty = @HasAmnesty,
        HasPardon = @HasPardon,
        IsClosed = @IsClosed,
        N_ResponsiblyJudicator_ID = @N_ResponsiblyJudicator_ID,
        FinalPunishents_Days = @FinalPunishents_Days,
        FinalPunishents_Months = @FinalPunishents_Months,
        FinalPunishents_Years = @FinalPunishents_Years,
        FinalPunishents_MoneyAmount = @FinalPunishents_MoneyAmount,
        FinalPunishents_MoneyCurrency = @FinalPunishents_MoneyCurrency,
        FinalPunishents_DeductionDays = @FinalPunishents_DeductionDays,
        FinalPunishents_DeductionMonths = @FinalPunishents_DeductionMonths,
        FinalPunishents_DeductionYears = @FinalPunishents_DeductionYears,
        FinalPunishents_DeductionMoneyAmount = @FinalPunishents_DeductionMoneyAmount,
        FinalPunishents_DeductionMoneyCurrency = @FinalPunishents_DeductionMoneyCurrency,
        FinalPunishents_DeductionStartDate = @FinalPunishents_DeductionStartDate,
        FinalPunishents_DeductionEndDate = @FinalPunishents_DeductionEndDate,
        FinalPunishents_DeductionInfo = @FinalPunishents_DeductionInfo,
        FinalPunishents_SporDays = @FinalPunishents_SporDays,
        FinalPunishents_SporMonths = @FinalPunishents_SporMonths,
        FinalPunishents_SporYears = @FinalPunishents_SporYears,
        FinalPunishents_SporMoneyAmount = @FinalPunishents_SporMoneyAmount,
        FinalPunishents_SporMoneyCurrency = @FinalPunishents_SporMoneyCurrency,
        FinalPunishents_ThisStageDays = @FinalPunishents_ThisStageDays,
        FinalPunishents_ThisStageMonths = @FinalPunishents_ThisStageMonths,
        FinalPunishents_ThisStageYears = @FinalPunishents_ThisStageYears,
        FinalPunishents_ThisStageMoneyAmount = @FinalPunishents_ThisStageMoneyAmount,
        FinalPunishents_ThisStageMoneyCurrency = @FinalPunishents_ThisStageMoneyCurrency,
        FinalPunishents_OutputDays = @FinalPunishents_OutputDays,
        FinalPunishents_OutputMonths = @FinalPunishents_OutputMonths,
        FinalPunishents_OutputYears = @FinalPunishents_OutputYears,
        FinalPunishents_OutputMoneyAmount = @FinalPunishents_OutputMoneyAmount,
        FinalPunishents_OutputMoneyCurrency = @FinalPunishents_OutputMoneyCurrency,
        FinalPunishents_ToExecuteDays = @FinalPunishents_ToExecuteDays,
        FinalPunishents_ToExecuteMonths = @FinalPunishents_ToExecuteMonths,
        FinalPunishents_ToExecuteYears = @FinalPunishents_ToExecuteYears,
        FinalPunishents_ToExecuteMoneyAmount = @FinalPunishents_ToExecuteMoneyAmount,
        FinalPunishents_ToExecuteMoneyCurrency = @FinalPunishents_ToExecuteMoneyCurrency,
        AmendsForTheState_Value = @AmendsForTheState_Value,
        AmendsForTheState_Currency_ID = @AmendsForTheState_Currency_ID,
        AmendsToPay_Value = @AmendsToPay_Value,
        AmendsToPay_Currency_ID = @AmendsToPay_Currency_ID,
        AmendsToReceive_Value = @AmendsToReceive_Value,
        AmendsToReceive_Currency_ID = @AmendsToReceive_Currency_ID,
        JudicialExpensies_Value = @JudicialExpensies_Value,
        JudicialExpensies_Currency_ID = @JudicialExpensies_Currency_ID,
        LowerFees_Value = @LowerFees_Value,
        LowerFees_Currency_ID = @LowerFees_Currency_ID,
        LowerFees_PayableBy = @LowerFees_PayableBy,
        CancelationAct = @CancelationAct,
        AttempPeriod_Days = @AttempPeriod_Days,
        AttempPeriod_Months = @AttempPeriod_Months,
        AttempPeriod_Years = @AttempPeriod_Years,
        DateWhenTheSupervisionBegins = @DateWhenTheSupervisionBegins,
        DateWhenTheSupervisionEnds = @DateWhenTheSupervisionEnds,
        N_MeasuresAboutTheStateOfTheArest_ID = @N_MeasuresAboutTheStateOfTheArest_ID,
        ObligationsIDs = @ObligationsIDs,
        N_ProbationService_ID = @N_ProbationService_ID,
        N_ReeducationCenter_ID = @N_ReeducationCenter_ID,
        N_RelatedMeasuresAndObligations_IDs = @N_RelatedMeasuresAndObligations_IDs,
        N_supervisionAuthority_ID = @N_supervisionAuthority_ID,
        N_WayOfExecution_ID = @N_WayOfExecution_ID,
        WorkPlace = @WorkPlace,
        ComplimentaryPunishmentsIDs = @ComplimentaryPunishmentsIDs,
        N_EducativeMeasures_ID = @N_EducativeMeasures_ID,
        ParallerPunishmentsIDs = @ParallerPunishmentsIDs,
        SafetyMeasuresIDs = @SafetyMeasuresIDs,
        N_ActionForSafetyMeasures_ID = @N_ActionForSafetyMeasures_ID,
        DateOfStartOfExecution = @DateOfStartOfExecution,
        ConfirmationOfBegining_Number = @ConfirmationOfBegining_Number,
        ConfirmationOfBegining_Institution = @ConfirmationOfBegining_Institution,
        ConfirmationOfBegining_Date = @ConfirmationOfBegining_Date,
        SupervisionMeasureID = @SupervisionMeasureID,
        ObligationDetails = @ObligationDetails,
        ObligationModifications = @ObligationModifications,
        ProbationCounsellorID = @ProbationCounsellorID,
        StartDate = @StartDate,
        EndDate = @EndDate,
        CommunityServiceDays = @CommunityServiceDays,
        PenitentiaryID = @PenitentiaryID,
        AddressNoConfirmation = @AddressNoConfirmation,
        LeftToExecute_Days = @LeftToExecute_Days,
        LeftToExecute_Months = @LeftToExecute_Months,
        LeftToExecute_Years = @LeftToExecute_Years,
        ExecutionModeID = @ExecutionModeID,
        ExecutionModeDetails = @ExecutionModeDetails,
        PunishmentMeasureTypeID = @PunishmentMeasureTypeID,
        PersonResponsable = @PersonResponsable,
        MeasureDetails = @MeasureDetails,
        EducationalCenterID = @EducationalCenterID,
        ComplimentaryPunishmentsDetails = @ComplimentaryPunishmentsDetails,
        ComplimentaryPunishments_Days = @ComplimentaryPunishments_Days,
        ComplimentaryPunishments_Months = @ComplimentaryPunishments_Months,
        ComplimentaryPunishments_Years = @ComplimentaryPunishments_Years,
        ParallerPunishmentsDetails = @ParallerPunishmentsDetails,
        SafetyMeasuresDetails = @SafetyMeasuresDetails,
        SafetyMeasuresModifications = @SafetyMeasuresModifications,
        SuppressedSafetyMeasuresAmount = @SuppressedSafetyMeasuresAmount,
        SuppressedSafetyMeasuresPossessions = @SuppressedSafetyMeasuresPossessions,
        AmendsToPayDetails = @AmendsToPayDetails,
        AmendsToRecieveDetails = @AmendsToRecieveDetails,
        AmendsForTheStateDetails = @AmendsForTheStateDetails,
        LawyerFeesDetails = @LawyerFeesDetails,
        ReturningPossessions = @ReturningPossessions,
        PassPossessionToStatePropertyID = @PassPossessionToStatePropertyID,
        JudicialExpenciesDetails = @JudicialExpenciesDetails,
        JudicialExpenciesSituationID = @JudicialExpenciesSituationID
    WHERE id_execution = @id_execution
    IF @@ROWCOUNT = 0 RETURN 1
    RETURN 0
END
GO
-- Deletes an execution with its objects, their qualification and measures, its alerts, its
-- supervision request, transfers, actions, previous convictions and documents' links (RETURN 1:
-- no such execution).
CREATE PROCEDURE Executions_Penal_Delete
    @execution_id bigint
AS
BEGIN
    SET NOCOUNT ON
    IF NOT EXISTS (SELECT 1 FROM Executions_Penal WHERE id_execution = @execution_id) RETURN 1
    DELETE FROM Executions_Penal_ObjectMeasures WHERE ExecutionObjectID IN (SELECT id FROM Executions_Penal_Objects WHERE Execution_ID = @execution_id)
    DELETE FROM Executions_Penal_ObjectDetails WHERE ExecutionObjectID IN (SELECT id FROM Executions_Penal_Objects WHERE Execution_ID = @execution_id)
    DELETE FROM Executions_Penal_Objects WHERE Execution_ID = @execution_id
    DELETE FROM Executions_Penal_Alerts WHERE ExecutionID = @execution_id
    DELETE FROM Executions_Penal_SupervisionRequest WHERE ID = @execution_id
    DELETE FROM Executions_Penal_Transfers WHERE id_execution = @execution_id
    DELETE FROM Executions_Penal_Evdet_Transfer WHERE ID = @execution_id
    DELETE FROM Document_Executions_Penal WHERE id_execution = @execution_id
    DELETE FROM Executions_Penal_Actions WHERE ExecutionID = @execution_id
    DELETE FROM Executions_Penal_PreviousObjectsUnmerged WHERE PreviousObjectID IN (SELECT id FROM Executions_Penal_PreviousObjects WHERE Execution_ID = @execution_id)
    DELETE FROM Executions_Penal_PreviousObjects WHERE Execution_ID = @execution_id
    DELETE FROM Executions_Penal WHERE id_execution = @execution_id
    RETURN 0
END
GO
-- The measures (educational or of safety) of an execution's object, by detail type, with their
-- length.
CREATE TABLE Executions_Penal_ObjectMeasures (
    id bigint IDENTITY(1,1) PRIMARY KEY,
    ExecutionObjectID bigint NOT NULL,
    MeasureDetailTypeID int NOT NULL,
    MeasureDays smallint NULL,
    MeasureWeeks smallint NULL,
    MeasureMonths smallint NULL,
    MeasureYears smallint NULL
)
GO
-- Sets the length of one measure of an object (a second save replaces it).
CREATE PROCEDURE Executions_Penal_ObjectMeasure_Create
    @ExecutionObjectID bigint,
    @MeasureDetailTypeID int,
    @Days smallint,
    @Months smallint,
    @Years smallint,
    @Weeks smallint
AS
BEGIN
    SET NOCOUNT ON
    DELETE FROM Executions_Penal_ObjectMeasures WHERE ExecutionObjectID = @ExecutionObjectID AND MeasureDetailTypeID = @MeasureDetailTypeID
    INSERT INTO Executions_Penal_ObjectMeasures (ExecutionObjectID, MeasureDetailTypeID, MeasureDays, MeasureWeeks, MeasureMonths, MeasureYears)
    VALUES (@ExecutionObjectID, @MeasureDetailTypeID, @Days, @Weeks, @Months, @Years)
    RETURN 0
END
GO
-- The solution given for one object of an execution (RETURN 1: no such object).
CREATE PROCEDURE Executions_Penal_ObjectSolution_Modify
    @object_id bigint,
    @SolutionText varchar(255),
    @N_TypeOfSolution_ID int,
    @ImprisonmentDays smallint,
    @ImprisonmentMonths smallint,
    @ImprisonmentYears smallint,
    @Fine money,
    @FineCurrency_ID int,
    @IsImprisonmentEnabled bit,
    @IsFineEnabled bit,
    @IsAdministrativeFineEnabled bit,
    @AdministrativeFine money,
    @AdministrativeFineCurrency_ID int,
    @ChangeComments varchar(255),
    @FineDays int = NULL,
    @FineFactor decimal(18, 4) = NULL,
    @EducationalMeasureTypeID int = NULL
AS
BEGIN
    SET NOCOUNT ON
    UPDATE Executions_Penal_Objects SET SolutionText = @SolutionText, N_TypeOfSolution_ID = @N_TypeOfSolution_ID,
        ImprisonmentDays = @ImprisonmentDays, ImprisonmentMonths = @ImprisonmentMonths, ImprisonmentYears = @ImprisonmentYears,
        Fine = @Fine, FineCurrency_ID = @FineCurrency_ID, IsImprisonmentEnabled = ISNULL(@IsImprisonmentEnabled, 0),
        IsFineEnabled = ISNULL(@IsFineEnabled, 0), IsAdministrativeFineEnabled = ISNULL(@IsAdministrativeFineEnabled, 0),
        AdministrativeFine = @AdministrativeFine, AdministrativeFineCurrency_ID = @AdministrativeFineCurrency_ID,
        ChangeComments = @ChangeComments, FineDays = @FineDays, FineFactor = @FineFactor, EducationalMeasureTypeID = @EducationalMeasureTypeID
    WHERE id = @object_id
    IF @@ROWCOUNT = 0 RETURN 1
    RETURN 0
END
GO
CREATE PROCEDURE Executions_Penal_ObjectAttribute_Modify
    @ID bigint,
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
    @N_ActNormativID int,
    @N_TypeOfObjectAssociation_ID int,
    @RecordIndex smallint,
    @N_ObjectAttribute_ID int
AS
BEGIN
    SET NOCOUNT ON
    UPDATE Executions_Penal_ObjectDetails SET Articol = @Articol, ArticolIndex = @ArticolIndex, Alineat = @Alineat, AlineatIndex = @AlineatIndex,
        Punct = @Punct, PunctIndex = @PunctIndex, Teza = @Teza, TezaIndex = @TezaIndex, Litera = @Litera, LiteraIndex = @LiteraIndex,
        N_ActNormativID = @N_ActNormativID, N_TypeOfObjectAssociation_ID = @N_TypeOfObjectAssociation_ID, RecordIndex = @RecordIndex,
        N_ObjectAttribute_ID = @N_ObjectAttribute_ID
    WHERE id = @ID
    IF @@ROWCOUNT = 0 RETURN 1
    RETURN 0
END
GO
CREATE PROCEDURE Executions_Penal_ObjectAttribute_Delete
    @objectAttribute_id bigint
AS
BEGIN
    SET NOCOUNT ON
    DELETE FROM Executions_Penal_ObjectDetails WHERE id = @objectAttribute_id
    RETURN 0
END
GO

-- The institutions: active or not; id_tipentitatejudiciara 1 prosecutor's office, 2 court,
-- 4 penitentiary, 5 probation service, 6 educational centre. ECRIS_appserver: the address its
-- packages go to.
ALTER TABLE Institutie ADD activ bit NOT NULL DEFAULT 1
GO
CREATE VIEW v_N_Institutie AS
SELECT id, nume, localitate, judet, codECLI, ECRIS_appserver, id_tipentitatejudiciara, activ FROM Institutie
GO
CREATE VIEW v_N_Institutie_Probation AS
SELECT id, nume, ECRIS_appserver FROM Institutie WHERE id_tipentitatejudiciara = 5 AND activ = 1
GO
CREATE VIEW v_N_Institutie_CentruReeducare AS
SELECT id, nume, activ FROM Institutie WHERE id_tipentitatejudiciara = 6
GO
-- The counsellors of a probation service.
CREATE TABLE N_ConsilieriInstitutie (id int NOT NULL PRIMARY KEY, nume nvarchar(100) NOT NULL, id_institutie int NOT NULL, activ bit NOT NULL DEFAULT 1)
GO
CREATE VIEW v_N_ConsilieriInstitutie AS SELECT id, nume, id_institutie, activ FROM N_ConsilieriInstitutie
GO
-- The judges (the staff of the judge's function) a closed execution is assigned to.
CREATE VIEW v_Personel_Judecatores AS
SELECT p.id_personal AS id, p.nume + ' ' + p.prenume AS name
FROM Personal p INNER JOIN Master_Config m ON m.nume_parametru = 'id_functie_judecator' AND m.valoare_int = p.id_functie
WHERE p.activ = 1
GO

-- The nomenclatures of the details of an execution (filtru1: the way of execution, or the
-- measure type, an entry belongs to).
CREATE TABLE N_Executions_JudgmentBecameFinalType (id int NOT NULL PRIMARY KEY, name nvarchar(200) NOT NULL, activ bit NOT NULL DEFAULT 1)
GO
CREATE VIEW v_N_Executions_JudgmentBecameFinalType AS SELECT id, name, activ FROM N_Executions_JudgmentBecameFinalType
GO
CREATE TABLE N_Executions_SupervisionAuthority (id int NOT NULL PRIMARY KEY, Name nvarchar(200) NOT NULL, activ bit NOT NULL DEFAULT 1)
GO
CREATE VIEW v_N_Executions_SupervisionAuthority AS SELECT id, Name, activ FROM N_Executions_SupervisionAuthority
GO
CREATE TABLE N_Executions_SupervisionMeasures (id int NOT NULL PRIMARY KEY, Name nvarchar(300) NOT NULL, activ bit NOT NULL DEFAULT 1, filtru1 int NULL)
GO
CREATE VIEW v_N_Executions_SupervisionMeasures AS SELECT id, Name, activ, filtru1 FROM N_Executions_SupervisionMeasures
GO
CREATE TABLE N_Executions_Obligations (id int NOT NULL PRIMARY KEY, Name nvarchar(300) NOT NULL, activ bit NOT NULL DEFAULT 1, filtru1 int NULL)
GO
CREATE VIEW v_N_Executions_Obligations AS SELECT id, Name, activ, filtru1 FROM N_Executions_Obligations
GO
CREATE TABLE N_Executions_ReeducationCenter (id int NOT NULL PRIMARY KEY, Name nvarchar(200) NOT NULL, activ bit NOT NULL DEFAULT 1)
GO
CREATE VIEW v_N_Executions_ReeducationCenter AS SELECT id, Name, activ FROM N_Executions_ReeducationCenter
GO
CREATE TABLE N_Executions_RelatedMeasuresAndObligations (id int NOT NULL PRIMARY KEY, Name nvarchar(300) NOT NULL, activ bit NOT NULL DEFAULT 1)
GO
CREATE VIEW v_N_Executions_RelatedMeasuresAndObligations AS SELECT id, Name, activ FROM N_Executions_RelatedMeasuresAndObligations
GO
CREATE TABLE N_Executions_MeasuresAboutTheStateOfTheArest (id int NOT NULL PRIMARY KEY, Name nvarchar(200) NOT NULL, activ bit NOT NULL DEFAULT 1)
GO
CREATE VIEW v_N_Executions_MeasuresAboutTheStateOfTheArest AS SELECT id, Name, activ FROM N_Executions_MeasuresAboutTheStateOfTheArest
GO
CREATE TABLE N_Executions_ActionsForSafetyMeasures (id int NOT NULL PRIMARY KEY, Name nvarchar(200) NOT NULL, activ bit NOT NULL DEFAULT 1)
GO
CREATE VIEW v_N_Executions_ActionsForSafetyMeasures AS SELECT id, Name, activ FROM N_Executions_ActionsForSafetyMeasures
GO
CREATE TABLE N_Executions_JudicialExpenciesSituation (id int NOT NULL PRIMARY KEY, Name nvarchar(200) NOT NULL, activ bit NOT NULL DEFAULT 1)
GO
CREATE TABLE N_Executions_PassPossessionToStateProperty (id int NOT NULL PRIMARY KEY, Name nvarchar(200) NOT NULL, activ bit NOT NULL DEFAULT 1)
GO
CREATE TABLE N_Executions_Mode (id int NOT NULL PRIMARY KEY, Name nvarchar(200) NOT NULL, activ bit NOT NULL DEFAULT 1)
GO
CREATE TABLE N_Executions_PunishmentMeasureType (id int NOT NULL PRIMARY KEY, Name nvarchar(200) NOT NULL, activ bit NOT NULL DEFAULT 1, filtru1 int NULL)
GO
CREATE TABLE N_Executions_MeasureDetailTypes (id int NOT NULL PRIMARY KEY, Name nvarchar(200) NOT NULL, activ bit NOT NULL DEFAULT 1, filtru1 int NULL)
GO
-- Complementary and accessory punishments (filtru1 1 complementary, 2 both), educational and
-- safety measures.
CREATE TABLE N_TipPedeapsaComplimentara (id int NOT NULL PRIMARY KEY, nume nvarchar(200) NOT NULL, activ bit NOT NULL DEFAULT 1, filtru1 int NULL)
GO
CREATE VIEW V_N_TipPedeapsaComplimentara AS SELECT id, nume, activ, filtru1 FROM N_TipPedeapsaComplimentara
GO
CREATE TABLE N_TipMasuriEducative (id int NOT NULL PRIMARY KEY, nume nvarchar(200) NOT NULL, activ bit NOT NULL DEFAULT 1)
GO
CREATE VIEW V_N_TipMasuriEducative AS SELECT id, nume, activ FROM N_TipMasuriEducative
GO
CREATE TABLE N_TipMasuraSiguranta (id int NOT NULL PRIMARY KEY, nume nvarchar(200) NOT NULL, activ bit NOT NULL DEFAULT 1)
GO
CREATE VIEW V_N_TipMasuraSiguranta AS SELECT id, nume, activ FROM N_TipMasuraSiguranta
GO
-- The normative acts and the ways an object's articles are joined.
CREATE TABLE N_ObjectActNormativ (id int NOT NULL PRIMARY KEY, name nvarchar(200) NOT NULL)
GO
CREATE VIEW v_N_ObjectActNormativ AS SELECT id, name FROM N_ObjectActNormativ
GO
CREATE TABLE N_Executions_TypeOfObjectAssociation (id int NOT NULL PRIMARY KEY, name nvarchar(100) NOT NULL)
GO
CREATE VIEW v_N_Executions_TypeOfObjectAssociation AS SELECT id, name FROM N_Executions_TypeOfObjectAssociation
GO
-- The qualifications of the nomenclature with their full text (Art. 228 alin. 1 Cod penal) and
-- their act's name; ParentID: the object type.
ALTER VIEW v_N_ObjectAttributes AS
SELECT a.id, a.N_TipObiectDosar_ID, a.N_TipObiectDosar_ID AS ParentID, a.Article, a.Article_Index, a.Alineat, a.Alineat_Index, a.Punct, a.Punct_Index,
       a.Teza, a.Teza_Index, a.Litera, a.Litera_Index, a.ActNormativ_ID, n.name AS ActNormativ_Name,
       'Art. ' + ISNULL(a.Article, '') + ISNULL(' alin. ' + a.Alineat, '') + ISNULL(' pct. ' + a.Punct, '') + ISNULL(' lit. ' + a.Litera, '') + ISNULL(' ' + n.name, '') AS FullName
FROM N_ObjectAttributes a LEFT OUTER JOIN N_ObjectActNormativ n ON n.id = a.ActNormativ_ID
GO
-- The object details with the act's name and the qualification's full text, as the requests
-- sent to probation describe them.
ALTER VIEW v_Executions_Penal_ObjectDetails AS
SELECT d.id, d.ExecutionObjectID, o.Execution_ID, d.Articol, d.ArticolIndex, d.Alineat, d.AlineatIndex, d.Punct, d.PunctIndex,
       d.Teza, d.TezaIndex, d.Litera, d.LiteraIndex, d.N_ActNormativID, n.name AS N_ActNormativName, d.N_TypeOfObjectAssociation_ID,
       d.RecordIndex, d.N_ObjectAttribute_ID, o.TipObject_ID AS N_TipObiectDosar_ID,
       'Art. ' + ISNULL(d.Articol, '') + ISNULL(' alin. ' + d.Alineat, '') + ISNULL(' lit. ' + d.Litera, '') + ISNULL(' ' + n.name, '') AS FullName
FROM Executions_Penal_ObjectDetails d
INNER JOIN Executions_Penal_Objects o ON o.id = d.ExecutionObjectID
LEFT OUTER JOIN N_ObjectActNormativ n ON n.id = d.N_ActNormativID
GO

-- Seed of the details' nomenclatures.
INSERT INTO N_Executions_JudgmentBecameFinalType (id, name) VALUES (1, N'prin neapelare'), (2, N'prin retragerea apelului'), (3, N'prin respingerea apelului'), (4, N'la pronunţare')
GO
INSERT INTO N_Executions_SupervisionAuthority (id, Name) VALUES (1, N'Serviciul de probaţiune'), (2, N'Poliţia')
GO
INSERT INTO N_Executions_SupervisionMeasures (id, Name, filtru1) VALUES
(1, N'să se prezinte la serviciul de probaţiune', 5), (2, N'să primească vizitele consilierului de probaţiune', 5),
(3, N'să se prezinte la serviciul de probaţiune', 6), (4, N'să anunţe schimbarea locuinţei', 6)
GO
INSERT INTO N_Executions_Obligations (id, Name, filtru1) VALUES
(1, N'să urmeze un curs de pregătire şcolară', 5), (2, N'să nu părăsească teritoriul României', 5),
(3, N'să presteze o muncă neremunerată în folosul comunităţii', 6), (4, N'să nu se apropie de persoana vătămată', 6),
(5, N'să frecventeze un program de reintegrare socială', 9), (6, N'să desfăşoare o activitate', NULL)
GO
INSERT INTO N_Executions_ReeducationCenter (id, Name) VALUES (1, N'Centrul de reeducare Exemplu')
GO
INSERT INTO N_Executions_RelatedMeasuresAndObligations (id, Name) VALUES (1, N'interzicerea unor drepturi'), (2, N'obligaţia de a nu conduce vehicule')
GO
INSERT INTO N_Executions_MeasuresAboutTheStateOfTheArest (id, Name) VALUES (1, N'menţinerea arestării'), (2, N'punerea în libertate'), (3, N'arestul la domiciliu')
GO
INSERT INTO N_Executions_ActionsForSafetyMeasures (id, Name) VALUES (1, N'confiscare'), (2, N'restituire')
GO
INSERT INTO N_Executions_JudicialExpenciesSituation (id, Name) VALUES (1, N'achitate'), (2, N'neachitate')
GO
INSERT INTO N_Executions_PassPossessionToStateProperty (id, Name) VALUES (1, N'bunuri confiscate'), (2, N'corpuri delicte')
GO
INSERT INTO N_Executions_Mode (id, Name) VALUES (1, N'plata integrală'), (2, N'plata în rate'), (3, N'muncă neremunerată')
GO
INSERT INTO N_Executions_PunishmentMeasureType (id, Name, filtru1) VALUES (1, N'stagiu de formare civică', 9), (2, N'supraveghere', 9), (3, N'internare într-un centru educativ', 10)
GO
INSERT INTO N_Executions_MeasureDetailTypes (id, Name, filtru1) VALUES
(1, N'stagiu de formare civică', 1), (2, N'supravegherea', 1), (3, N'internarea într-un centru educativ', 2), (4, N'internarea într-un centru de detenţie', 2)
GO
INSERT INTO N_TipPedeapsaComplimentara (id, nume, filtru1) VALUES
(1, N'interzicerea exercitării unor drepturi', 1), (2, N'degradarea militară', 1), (3, N'publicarea hotărârii', 1), (4, N'interzicerea dreptului de a fi ales', 2)
GO
INSERT INTO N_TipMasuriEducative (id, nume) VALUES (1, N'stagiu de formare civică'), (2, N'supravegherea'), (3, N'consemnarea la sfârşit de săptămână'), (4, N'asistarea zilnică')
GO
INSERT INTO N_TipMasuraSiguranta (id, nume) VALUES
(1, N'obligarea la tratament medical'), (2, N'internarea medicală'), (3, N'interzicerea ocupării unei funcţii'),
(6, N'confiscarea specială'), (8, N'interzicerea de a se afla în anumite localităţi'), (9, N'confiscarea extinsă')
GO
INSERT INTO N_ObjectActNormativ (id, name) VALUES (1, N'Cod penal'), (2, N'Cod de procedură penală'), (3, N'Legea 143/2000')
GO
INSERT INTO N_Executions_TypeOfObjectAssociation (id, name) VALUES (1, N'cu aplicarea'), (2, N'raportat la'), (3, N'şi')
GO
INSERT INTO N_ObjectAttributes (N_TipObiectDosar_ID, Article, Alineat, ActNormativ_ID) VALUES (2, '228', '1', 1), (2, '229', '1', 1)
GO
INSERT INTO Institutie (id, nume, localitate, judet, ECRIS_appserver, id_tipentitatejudiciara, curenta) VALUES
(1601, N'Curtea de Apel Exemplu', N'Bucureşti', N'Bucureşti', '127.0.0.1', 2, 0),
(1602, N'Penitenciarul Exemplu', N'Bucureşti', N'Bucureşti', '127.0.0.1', 4, 0),
(1603, N'Serviciul de probaţiune de pe lângă Tribunalul Exemplu', N'Bucureşti', N'Bucureşti', '127.0.0.1', 5, 0),
(1604, N'Centrul educativ Exemplu', N'Bucureşti', N'Bucureşti', NULL, 6, 0)
GO
INSERT INTO N_ConsilieriInstitutie (id, nume, id_institutie) VALUES (1, N'Georgescu Ana', 1603), (2, N'Marin Ioan', 1603)
GO

-- The external circuit of a dossier: its coming from (institutie_sursa) or going to another
-- institution (institutie_destinatie), with the parts of the dossier the transfer carries.
CREATE TABLE Dosar_Circuit_Extern (
    id_dosar_circuit_extern bigint IDENTITY(1,1) PRIMARY KEY,
    id_dosar bigint NOT NULL,
    id_institutie_sursa int NULL,
    id_institutie_destinatie int NULL,
    data_iesire datetime NULL,
    data_intrare datetime NULL,
    id_cale_atac int NULL,
    motiv nvarchar(500) NULL,
    chkPartes bit NOT NULL DEFAULT 1,
    chkParticipants bit NOT NULL DEFAULT 1,
    chkComponents bit NOT NULL DEFAULT 1,
    chkStatisticalInfo bit NOT NULL DEFAULT 1,
    chkDocumentsFinal bit NOT NULL DEFAULT 1
)
GO
CREATE VIEW v_Dosar_Circuit_Extern AS
SELECT id_dosar_circuit_extern, id_dosar, id_institutie_sursa, id_institutie_destinatie, data_iesire, data_intrare, id_cale_atac, motiv,
       chkPartes, chkParticipants, chkComponents, chkStatisticalInfo, chkDocumentsFinal
FROM Dosar_Circuit_Extern
GO
CREATE VIEW v_Dosar_Circuit_Extern_Informatii_Complete AS
SELECT c.id_dosar_circuit_extern, c.id_dosar, c.id_institutie_sursa, s.nume AS institutie_sursa, c.id_institutie_destinatie,
       d.nume AS institutie_destinatie, c.data_iesire, c.data_intrare, c.id_cale_atac, c.motiv
FROM Dosar_Circuit_Extern c
LEFT OUTER JOIN Institutie s ON s.id = c.id_institutie_sursa
LEFT OUTER JOIN Institutie d ON d.id = c.id_institutie_destinatie
GO

-- The solution types as the solution list of an execution's object reads them: its level in the
-- tree (lungime, 1 for the top) and the instances it is kept for (filtru_rezervat: INS for the
-- courts, NULL for all).
ALTER TABLE N_TipDecizie ADD filtru_rezervat varchar(20) NULL
GO
ALTER VIEW v_N_TipDecizie AS
SELECT id, id_parinte, nume, calea_completa, urma, activ, filtru_rezervat, LEN(urma) - LEN(REPLACE(urma, '|', '')) - 2 AS lungime FROM N_TipDecizie
GO

-- The sending of an execution to other courts: one row per destination and dossier
-- (s_NotificationStatus: NotificationStatus of 001).
CREATE TABLE Executions_Penal_Transfers (
    id bigint IDENTITY(1,1) PRIMARY KEY,
    id_execution bigint NOT NULL,
    dest_institution_id int NOT NULL,
    dest_dossier_national_number varchar(25) NULL,
    s_DateSend datetime NULL,
    s_CourtsUserID int NULL,
    s_NotificationStatus smallint NOT NULL DEFAULT 0
)
GO
CREATE VIEW v_Executions_Penal_Transfers AS
SELECT t.id, t.id_execution, t.dest_institution_id, i.nume AS dest_institution_name, t.dest_dossier_national_number, t.s_DateSend,
       t.s_CourtsUserID, t.s_NotificationStatus
FROM Executions_Penal_Transfers t LEFT OUTER JOIN Institutie i ON i.id = t.dest_institution_id
GO
CREATE PROCEDURE Executions_Penal_Transfer_Create
    @id_execution bigint,
    @dest_institution_id int,
    @s_CourtsUserID int,
    @s_NotificationStatus smallint,
    @s_DateSend smalldatetime,
    @dest_dossier_national_number varchar(25),
    @new_id bigint OUTPUT
AS
BEGIN
    SET NOCOUNT ON
    INSERT INTO Executions_Penal_Transfers (id_execution, dest_institution_id, dest_dossier_national_number, s_DateSend, s_CourtsUserID, s_NotificationStatus)
    VALUES (@id_execution, @dest_institution_id, @dest_dossier_national_number, @s_DateSend, @s_CourtsUserID, @s_NotificationStatus)
    SET @new_id = SCOPE_IDENTITY()
    RETURN 0
END
GO
CREATE PROCEDURE Executions_Penal_Transfer_UpdateNotificationStatus
    @ID bigint,
    @NewStatus int
AS
BEGIN
    SET NOCOUNT ON
    UPDATE Executions_Penal_Transfers SET s_NotificationStatus = @NewStatus WHERE id = @ID
    IF @@ROWCOUNT = 0 RETURN 1
    RETURN 0
END
GO

-- The warrant of an execution sent to a penitentiary (one per execution: ID is the execution's
-- id), with the answers the penitentiary sends back (v_*).
CREATE TABLE Executions_Penal_Evdet_Transfer (
    ID bigint NOT NULL PRIMARY KEY,
    s_Initiated_from_evdet bit NOT NULL DEFAULT 0,
    s_Initiated_date datetime NOT NULL DEFAULT GETDATE(),
    s_Initiated_from_evdet_Date_Reply datetime NULL,
    s_PedingAnswer bit NOT NULL DEFAULT 0,
    s_dest_institution_id int NULL,
    v_evdet_Record_ID int NULL,
    v_ConfirmingTheReception_Received bit NOT NULL DEFAULT 0,
    v_ConfirmingTheReception_Received_Date datetime NULL,
    v_WarrantIsEnforced_Received bit NOT NULL DEFAULT 0,
    v_WarrantIsEnforced_Received_Date datetime NULL,
    v_PersonReleased_Received bit NOT NULL DEFAULT 0,
    v_PersonReleased_Received_Date datetime NULL,
    v_document_id bigint NULL,
    s_NotificationStatus int NOT NULL DEFAULT 0,
    s_CourtsUserID int NULL,
    s_Action_was_send bit NOT NULL DEFAULT 0
)
GO
CREATE VIEW v_Executions_Penal_Evdet_Transfer AS
SELECT ID, ID AS ExecutionID, s_Initiated_from_evdet, s_Initiated_date, s_Initiated_from_evdet_Date_Reply, s_PedingAnswer, s_dest_institution_id,
       v_evdet_Record_ID, v_ConfirmingTheReception_Received, v_ConfirmingTheReception_Received_Date, v_WarrantIsEnforced_Received,
       v_WarrantIsEnforced_Received_Date, v_PersonReleased_Received, v_PersonReleased_Received_Date, v_document_id, s_NotificationStatus,
       s_CourtsUserID, s_Action_was_send
FROM Executions_Penal_Evdet_Transfer
GO
CREATE PROCEDURE Executions_Penal_Evdet_Transfer_Create
    @ID bigint,
    @s_CourtsUserID bigint,
    @s_dest_institution_id int,
    @s_NotificationStatus int,
    @v_document_id bigint
AS
BEGIN
    SET NOCOUNT ON
    INSERT INTO Executions_Penal_Evdet_Transfer (ID, s_CourtsUserID, s_dest_institution_id, s_NotificationStatus, v_document_id, s_Initiated_date)
    VALUES (@ID, @s_CourtsUserID, @s_dest_institution_id, @s_NotificationStatus, @v_document_id, GETDATE())
    RETURN 0
END
GO
CREATE PROCEDURE Executions_Penal_Evdet_Transfer_Delete
    @ID bigint
AS
BEGIN
    SET NOCOUNT ON
    DELETE FROM Executions_Penal_Evdet_Transfer WHERE ID = @ID
    RETURN 0
END
GO
CREATE PROCEDURE Executions_Penal_Evdet_Transfer_UpdateNotificationStatus
    @RecordID bigint,
    @NewStatus int
AS
BEGIN
    SET NOCOUNT ON
    UPDATE Executions_Penal_Evdet_Transfer SET s_NotificationStatus = @NewStatus WHERE ID = @RecordID
    IF @@ROWCOUNT = 0 RETURN 1
    RETURN 0
END
GO
CREATE PROCEDURE Executions_Penal_Evdet_Transfer_UpdateStatus
    @RecordID bigint,
    @v_evdet_Record_ID int,
    @NewStatus int
AS
BEGIN
    SET NOCOUNT ON
    UPDATE Executions_Penal_Evdet_Transfer SET s_NotificationStatus = @NewStatus, v_evdet_Record_ID = @v_evdet_Record_ID WHERE ID = @RecordID
    IF @@ROWCOUNT = 0 RETURN 1
    RETURN 0
END
GO
CREATE PROCEDURE Executions_Penal_Evdet_Transfer_UpdateHardCopyConfirmation
    @RecordID bigint,
    @v_ConfirmingTheReception_Received bit,
    @v_ConfirmingTheReception_Received_Date smalldatetime,
    @Evdet_Record_ID int,
    @NotificationStatus int
AS
BEGIN
    SET NOCOUNT ON
    UPDATE Executions_Penal_Evdet_Transfer SET v_ConfirmingTheReception_Received = @v_ConfirmingTheReception_Received,
        v_ConfirmingTheReception_Received_Date = @v_ConfirmingTheReception_Received_Date, v_evdet_Record_ID = @Evdet_Record_ID,
        s_NotificationStatus = @NotificationStatus
    WHERE ID = @RecordID
    IF @@ROWCOUNT = 0 RETURN 1
    RETURN 0
END
GO
CREATE PROCEDURE Executions_Penal_Evdet_Transfer_WarrantIsEnforced
    @RecordID bigint,
    @v_WarrantIsEnforced_Received bit,
    @v_WarrantIsEnforced_Received_Date smalldatetime
AS
BEGIN
    SET NOCOUNT ON
    UPDATE Executions_Penal_Evdet_Transfer SET v_WarrantIsEnforced_Received = @v_WarrantIsEnforced_Received,
        v_WarrantIsEnforced_Received_Date = @v_WarrantIsEnforced_Received_Date
    WHERE ID = @RecordID
    IF @@ROWCOUNT = 0 RETURN 1
    RETURN 0
END
GO
-- The penitentiary confirmed it received the warrant's hard copy: the execution's confirmation
-- of its start.
CREATE PROCEDURE Executions_Penal_Update_WarrantHardCopyReveived
    @execution_id bigint,
    @ConfirmationOfBegining_Institution int,
    @ConfirmationOfBegining_Date smalldatetime,
    @ConfirmationOfBegining_Number varchar(50)
AS
BEGIN
    SET NOCOUNT ON
    UPDATE Executions_Penal SET ConfirmationOfBegining_Institution = @ConfirmationOfBegining_Institution,
        ConfirmationOfBegining_Date = @ConfirmationOfBegining_Date, ConfirmationOfBegining_Number = @ConfirmationOfBegining_Number
    WHERE id_execution = @execution_id
    IF @@ROWCOUNT = 0 RETURN 1
    RETURN 0
END
GO
CREATE PROCEDURE Executions_Penal_Update_WarrantStart
    @execution_id bigint,
    @DateOfStartOfExecution smalldatetime
AS
BEGIN
    SET NOCOUNT ON
    UPDATE Executions_Penal SET DateOfStartOfExecution = @DateOfStartOfExecution WHERE id_execution = @execution_id
    IF @@ROWCOUNT = 0 RETURN 1
    RETURN 0
END
GO

-- The supervision request's record: created when first sent, reset when sent again, updated by
-- the answers of the probation service.
CREATE PROCEDURE Executions_Penal_SupervisionRequest_Create
    @execution_id bigint,
    @ProbationOfficeID int,
    @s_CourtsUserID bigint,
    @s_NotificationStatus smallint,
    @s_DateSended smalldatetime
AS
BEGIN
    SET NOCOUNT ON
    INSERT INTO Executions_Penal_SupervisionRequest (ID, ProbationOfficeID, s_CourtsUserID, s_NotificationStatus, s_DateSended)
    VALUES (@execution_id, @ProbationOfficeID, @s_CourtsUserID, @s_NotificationStatus, @s_DateSended)
    RETURN 0
END
GO
CREATE PROCEDURE Executions_Penal_SupervisionRequest_Modify
    @ID bigint,
    @ProbationOfficeID int,
    @v_ProbationRecordID int,
    @v_PersonAttended bit,
    @v_DatePersonAttended smalldatetime,
    @v_PersonDoesNotObserveObligations bit,
    @v_DatePersonDoesNotObserveObligations smalldatetime,
    @v_SupervisionPeriodHasEnded bit,
    @v_DateSupervisionPeriodHasEnded smalldatetime,
    @s_CourtsUserID bigint,
    @s_DateSended smalldatetime,
    @s_NotificationStatus smallint
AS
BEGIN
    SET NOCOUNT ON
    UPDATE Executions_Penal_SupervisionRequest SET ProbationOfficeID = @ProbationOfficeID, v_ProbationRecordID = @v_ProbationRecordID,
        v_PersonAttended = @v_PersonAttended, v_DatePersonAttended = @v_DatePersonAttended,
        v_PersonDoesNotObserveObligations = ISNULL(@v_PersonDoesNotObserveObligations, 0), v_DatePersonDoesNotObserveObligations = @v_DatePersonDoesNotObserveObligations,
        v_SupervisionPeriodHasEnded = ISNULL(@v_SupervisionPeriodHasEnded, 0), v_DateSupervisionPeriodHasEnded = @v_DateSupervisionPeriodHasEnded,
        s_CourtsUserID = @s_CourtsUserID, s_DateSended = @s_DateSended, s_NotificationStatus = ISNULL(@s_NotificationStatus, 0)
    WHERE ID = @ID
    IF @@ROWCOUNT = 0 RETURN 1
    RETURN 0
END
GO
CREATE PROCEDURE Executions_Penal_SupervisionRequest_UpdateNotificationStatus
    @ID bigint,
    @NewStatus int
AS
BEGIN
    SET NOCOUNT ON
    UPDATE Executions_Penal_SupervisionRequest SET s_NotificationStatus = @NewStatus WHERE ID = @ID
    IF @@ROWCOUNT = 0 RETURN 1
    RETURN 0
END
GO
CREATE PROCEDURE Executions_Penal_SupervisionRequest_ReceiveConfirmation
    @ID bigint,
    @ProbationOfficeID int,
    @v_ProbationRecordID int,
    @s_NotificationStatus smallint
AS
BEGIN
    SET NOCOUNT ON
    UPDATE Executions_Penal_SupervisionRequest SET ProbationOfficeID = @ProbationOfficeID, v_ProbationRecordID = @v_ProbationRecordID,
        s_NotificationStatus = @s_NotificationStatus
    WHERE ID = @ID
    IF @@ROWCOUNT = 0 RETURN 1
    RETURN 0
END
GO

-- The content of a document (the scanned or drafted file) and the documents of an execution
-- (its warrants, the sentence a supervision request carries).
ALTER TABLE Document ADD DocumentContent varbinary(max) NULL
GO
ALTER VIEW v_Document AS
SELECT id_document, id_dosar, id_departament, id_tipdocument, numar, numar_int, numar_full, data, descriere,
       id_personal_redactare, data_redactare, inchis, genereaza_dosar, SedintaID, DocumentContent
FROM Document
GO
CREATE TABLE Document_Executions_Penal (
    id bigint IDENTITY(1,1) PRIMARY KEY,
    id_execution bigint NOT NULL,
    id_document bigint NOT NULL
)
GO
CREATE VIEW v_Document_Executions_Penal AS
SELECT id, id_execution, id_document FROM Document_Executions_Penal
GO
-- The documents of an execution a supervision request carries, with the execution's person as
-- the party (|id|) they concern.
CREATE VIEW v_Executions_Penal_SupervisionRequest_Documents AS
SELECT de.id_execution, de.id_document, '|' + CAST(e.Person_ID AS varchar(20)) + '|' AS id_parte, d.DocumentContent
FROM Document_Executions_Penal de
INNER JOIN Executions_Penal e ON e.id_execution = de.id_execution
INNER JOIN Document d ON d.id_document = de.id_document
GO

-- The parties' personal details (a natural person's names, birth, identity papers, the
-- warrant issued for him, the prisoner he is in the penitentiaries' system) and the parties with
-- their addresses, as the packages sent to probation and to the penitentiaries describe them.
CREATE TABLE Parte_Detalii (
    id_parte bigint NOT NULL PRIMARY KEY,
    pf_nume nvarchar(100) NULL,
    pf_prenume nvarchar(100) NULL,
    pf_initiala nvarchar(10) NULL,
    nume_tata nvarchar(100) NULL,
    nume_mama nvarchar(100) NULL,
    data_nastere datetime NULL,
    loc_nastere nvarchar(100) NULL,
    minor bit NOT NULL DEFAULT 0,
    DataEmiteriiMandatulu datetime NULL,
    DataExpirariiMandatulu datetime NULL,
    EvdetPrisonerId int NULL
)
GO
CREATE VIEW v_Parte_Parte_Detalii AS
SELECT p.id_parte, p.id_dosar, p.nume, p.id_tipnumaridentificare, p.numar_identificare, p.ModeOfParticipation, p.ModeOfInfractions,
       d.pf_nume, d.pf_prenume, d.pf_initiala, d.nume_tata, d.nume_mama, d.data_nastere, d.loc_nastere, d.minor,
       d.DataEmiteriiMandatulu, d.DataExpirariiMandatulu, d.EvdetPrisonerId
FROM Parte p LEFT OUTER JOIN Parte_Detalii d ON d.id_parte = p.id_parte
GO
CREATE VIEW v_Parte_Adresa_Informatii_Complete AS
SELECT p.id_parte, p.id_dosar, p.nume, p.id_tipnumaridentificare, p.numar_identificare, d.pf_nume, d.pf_prenume, d.pf_initiala,
       d.data_nastere, d.loc_nastere, d.minor, a.id_adresa, a.adresa, a.id_judet, ISNULL(ad.tip_adresa, 0) AS tip_adresa, ad.id_institutie_penitenciar
FROM Parte p
LEFT OUTER JOIN Parte_Detalii d ON d.id_parte = p.id_parte
LEFT OUTER JOIN Adresa a ON a.id_parte = p.id_parte
LEFT OUTER JOIN Adresa_Detalii ad ON ad.id_adresa = a.id_adresa
GO

-- The transfer log of the packages sent to (Output) and received from (Input) other
-- institutions (016's DataTransporter): the package's data (DataImage, encrypted with the key
-- WebCrypto_GetKey gives), its addresses and its state (Status 0 waiting, 1 transferred).
CREATE TABLE WebCrypto_Key ([key] varchar(8) NOT NULL)
GO
INSERT INTO WebCrypto_Key ([key]) VALUES ('ecr1s16k')
GO
CREATE PROCEDURE WebCrypto_GetKey
    @key varchar(8) OUTPUT
AS
BEGIN
    SET NOCOUNT ON
    SELECT TOP 1 @key = [key] FROM WebCrypto_Key
    RETURN 0
END
GO
CREATE TABLE WebTransactionLog (
    id bigint IDENTITY(1,1) PRIMARY KEY,
    LogType varchar(6) NOT NULL,
    LogUniqueStamp uniqueidentifier NOT NULL,
    LogTimeStamp datetime NOT NULL,
    SourceIP varchar(15) NULL,
    TargetIP varchar(15) NULL,
    DataIdentity varchar(50) NULL,
    DataImage varbinary(max) NULL,
    DataXMLSerialized nvarchar(max) NULL,
    Status int NOT NULL DEFAULT 0,
    ConfirmCount int NOT NULL DEFAULT 0,
    FailedCount int NOT NULL DEFAULT 0
)
GO
CREATE PROCEDURE WebTransaction_PutPackageIntoLog
    @LogType varchar(6),
    @LogUniqueStamp uniqueidentifier,
    @LogTimeStamp datetime,
    @SourceIP varchar(15),
    @TargetIP varchar(15),
    @DataIdentity varchar(50),
    @DataImage varbinary(max),
    @DataXMLSerialized nvarchar(max)
AS
BEGIN
    SET NOCOUNT ON
    INSERT INTO WebTransactionLog (LogType, LogUniqueStamp, LogTimeStamp, SourceIP, TargetIP, DataIdentity, DataImage, DataXMLSerialized)
    VALUES (@LogType, @LogUniqueStamp, @LogTimeStamp, @SourceIP, @TargetIP, @DataIdentity, @DataImage, @DataXMLSerialized)
    RETURN 0
END
GO
-- The institution this installation is (its packages' source).
IF NOT EXISTS (SELECT 1 FROM Master_Config WHERE nume_parametru = 'id_institutie_curenta')
    INSERT INTO Master_Config (nume_parametru, tip_valoare, valoare_int, valoare_str, descriere)
    SELECT 'id_institutie_curenta', 'int', id, CAST(id AS varchar(10)), 'Institutia curenta (Institutie)' FROM Institutie WHERE curenta = 1
GO

-- The ways of execution of the former penal code (inactive: only the executions kept under it,
-- on Executions_Details, choose them) and the one that is supervised.
INSERT INTO N_TipExecutarePedeapsa (id, nume, activ) VALUES
(1, N'Executare în regim de detenţie', 0), (2, N'Suspendare condiţionată', 0), (3, N'Suspendare sub supraveghere', 0), (4, N'Executare la locul de muncă', 0)
GO
INSERT INTO Master_Config (nume_parametru, tip_valoare, valoare_int, valoare_str, descriere) VALUES
('id_Suspendarea_executarii_pedepsei_sub_supraveghere', 'int', 3, '3', 'Modalitatea de executare supravegheata (N_TipExecutarePedeapsa)')
GO
-- The document types of the warrants an execution sends to the penitentiary, as |id|id|
-- (N_TipDocument): of final convictions, of preventive arrest, others.
INSERT INTO Master_Config (nume_parametru, tip_valoare, valoare_int, valoare_str, descriere) VALUES
('id_warrant_document_types_for_executions_condamnari_definitive', 'varchar', NULL, '|6|', 'Tipurile de documente ale mandatelor pentru condamnari definitive'),
('id_warrant_document_types_for_executions_arest_preventiv', 'varchar', NULL, '', 'Tipurile de documente ale mandatelor de arestare preventiva'),
('id_warrant_document_types_for_executions', 'varchar', NULL, '', 'Alte tipuri de documente ale mandatelor executarilor')
GO

-- The courts among the institutions (an institution of no type is a court), active or not.
ALTER VIEW v_N_Institutie_Instanta AS
SELECT id, nume, localitate, judet, codECLI, activ FROM Institutie WHERE ISNULL(id_tipentitatejudiciara, 2) = 2
GO

-- The actions on an execution (postponement, interruption, ... of the punishment): outgoing
-- ones, sent to another court's execution (Dest_*), and incoming ones received from another
-- court (Source_*, s_IsIncoming, waiting to be accepted while s_PendingAccept). A postponement
-- accepted takes the next number of its department's postponement register for the year.
CREATE TABLE N_TipActiunePedeapsa (id int NOT NULL PRIMARY KEY, nume nvarchar(200) NOT NULL, activ bit NOT NULL DEFAULT 1)
GO
CREATE VIEW v_N_TipActiunePedeapsa AS SELECT id, nume, activ FROM N_TipActiunePedeapsa
GO
CREATE TABLE Executions_Penal_Actions (
    id bigint IDENTITY(1,1) PRIMARY KEY,
    ExecutionID bigint NOT NULL,
    N_ActionTypeID int NULL,
    SuspensionPeriod_Years smallint NULL, SuspensionPeriod_Months smallint NULL, SuspensionPeriod_Days smallint NULL,
    ActionDate datetime NULL,
    ActionEndDate datetime NULL,
    Imprisonment_Years smallint NULL, Imprisonment_Months smallint NULL, Imprisonment_Days smallint NULL,
    PenalFine_Value money NULL,
    PenalFine_Currency bigint NULL,
    WarrantNumber varchar(50) NULL,
    PreviousSolution varchar(255) NULL,
    DeductionPeriod varchar(255) NULL,
    Observations varchar(255) NULL,
    SolutionInstitution_ID int NULL,
    Dest_Institution_ID int NULL,
    Dest_SolutionsNumber varchar(20) NULL,
    Dest_SolutionsDate datetime NULL,
    Dest_ExecutionNumber bigint NULL,
    Dest_DossierNumber varchar(25) NULL,
    Source_Action_ID bigint NULL,
    Source_ExecutionID bigint NULL,
    Source_Institution_ID int NULL,
    Source_SolutionsNumber varchar(20) NULL,
    Source_SolutionsDate datetime NULL,
    Source_DossierNumber varchar(25) NULL,
    Source_ExecutionNumber bigint NULL,
    s_DateCreated datetime NOT NULL DEFAULT GETDATE(),
    s_DateReceived datetime NULL,
    s_DateSent datetime NULL,
    s_IsIncoming bit NOT NULL DEFAULT 0,
    s_NotificationStatus int NULL,
    s_HasBeenSent bit NOT NULL DEFAULT 0,
    s_PendingAccept bit NOT NULL DEFAULT 0,
    Amanare_registry_number int NULL,
    Amanare_Year int NULL,
    EVDETTransferDate datetime NULL
)
GO
-- An action with its type's name, its institutions' names and its execution's number, dossier and
-- solution (x_*, the data an outgoing action carries as its source).
CREATE VIEW v_Executions_Penal_Actions AS
SELECT a.*, t.nume AS N_ActionTypeName, d.nume AS Dest_Institution_Name, s.nume AS Source_Institution_Name,
       e.ExecutionNumber AS x_ExecutionNumber, e.DossierNumarNational AS x_DossierNumber, e.DocumentNumber AS x_SolutionNumber,
       e.SessionDate AS x_SolutionDate
FROM Executions_Penal_Actions a
INNER JOIN Executions_Penal e ON e.id_execution = a.ExecutionID
LEFT OUTER JOIN N_TipActiunePedeapsa t ON t.id = a.N_ActionTypeID
LEFT OUTER JOIN Institutie d ON d.id = a.Dest_Institution_ID
LEFT OUTER JOIN Institutie s ON s.id = a.Source_Institution_ID
GO
-- The postponement register: the numbered postponements of the department's executions.
CREATE VIEW v_Amanare_Registry AS
SELECT a.*, t.nume AS N_ActionTypeIDName, e.ExecutionNumber, e.ExecutionNumberYear, e.DossierNumarNational, e.Department_ID
FROM Executions_Penal_Actions a
INNER JOIN Executions_Penal e ON e.id_execution = a.ExecutionID
LEFT OUTER JOIN N_TipActiunePedeapsa t ON t.id = a.N_ActionTypeID
WHERE a.Amanare_registry_number IS NOT NULL
GO
CREATE PROCEDURE Executions_Penal_Actions_Create
    @dest_Institution_ID int, @dest_SolutionsNumber varchar(20), @dest_SolutionsDate smalldatetime, @dest_DossierNumber varchar(25),
    @dest_ExecutionNumber bigint, @execution_id bigint, @n_actiontype_id int,
    @suspension_period_years smallint, @suspension_period_months smallint, @suspension_period_days smallint,
    @action_date smalldatetime, @action_enddate smalldatetime,
    @imprisonment_years smallint, @imprisonment_months smallint, @imprisonment_days smallint,
    @penalfine_value money, @penalfine_currency bigint, @warrant_number varchar(50), @previous_solution varchar(255),
    @deduction_period varchar(255), @observations varchar(255), @SolutionInstitution_ID int
AS
BEGIN
    SET NOCOUNT ON
    IF NOT EXISTS (SELECT 1 FROM Executions_Penal WHERE id_execution = @execution_id) RETURN 1
    INSERT INTO Executions_Penal_Actions (ExecutionID, N_ActionTypeID, SuspensionPeriod_Years, SuspensionPeriod_Months, SuspensionPeriod_Days,
        ActionDate, ActionEndDate, Imprisonment_Years, Imprisonment_Months, Imprisonment_Days, PenalFine_Value, PenalFine_Currency,
        WarrantNumber, PreviousSolution, DeductionPeriod, Observations, SolutionInstitution_ID, Dest_Institution_ID, Dest_SolutionsNumber,
        Dest_SolutionsDate, Dest_ExecutionNumber, Dest_DossierNumber, s_IsIncoming)
    VALUES (@execution_id, @n_actiontype_id, @suspension_period_years, @suspension_period_months, @suspension_period_days,
        @action_date, @action_enddate, @imprisonment_years, @imprisonment_months, @imprisonment_days, @penalfine_value, @penalfine_currency,
        @warrant_number, @previous_solution, @deduction_period, @observations, @SolutionInstitution_ID, @dest_Institution_ID, @dest_SolutionsNumber,
        @dest_SolutionsDate, @dest_ExecutionNumber, @dest_DossierNumber, 0)
    RETURN 0
END
GO
CREATE PROCEDURE Executions_Penal_Actions_Modify
    @action_id bigint,
    @dest_Institution_ID int, @dest_SolutionsNumber varchar(20), @dest_SolutionsDate smalldatetime, @dest_DossierNumber varchar(25),
    @dest_ExecutionNumber bigint, @execution_id bigint, @n_actiontype_id int,
    @suspension_period_years smallint, @suspension_period_months smallint, @suspension_period_days smallint,
    @action_date smalldatetime, @action_enddate smalldatetime,
    @imprisonment_years smallint, @imprisonment_months smallint, @imprisonment_days smallint,
    @penalfine_value money, @penalfine_currency bigint, @warrant_number varchar(50), @previous_solution varchar(255),
    @deduction_period varchar(255), @observations varchar(255), @SolutionInstitution_ID int,
    @Source_Institution_ID int = NULL, @Source_SolutionsNumber varchar(20) = NULL, @Source_SolutionsDate smalldatetime = NULL,
    @Source_DossierNumber varchar(25) = NULL, @Source_ExecutionNumber bigint = NULL
AS
BEGIN
    SET NOCOUNT ON
    UPDATE Executions_Penal_Actions SET N_ActionTypeID = @n_actiontype_id, SuspensionPeriod_Years = @suspension_period_years,
        SuspensionPeriod_Months = @suspension_period_months, SuspensionPeriod_Days = @suspension_period_days, ActionDate = @action_date,
        ActionEndDate = @action_enddate, Imprisonment_Years = @imprisonment_years, Imprisonment_Months = @imprisonment_months,
        Imprisonment_Days = @imprisonment_days, PenalFine_Value = @penalfine_value, PenalFine_Currency = @penalfine_currency,
        WarrantNumber = @warrant_number, PreviousSolution = @previous_solution, DeductionPeriod = @deduction_period, Observations = @observations,
        SolutionInstitution_ID = @SolutionInstitution_ID, Dest_Institution_ID = @dest_Institution_ID, Dest_SolutionsNumber = @dest_SolutionsNumber,
        Dest_SolutionsDate = @dest_SolutionsDate, Dest_ExecutionNumber = @dest_ExecutionNumber, Dest_DossierNumber = @dest_DossierNumber,
        Source_Institution_ID = ISNULL(@Source_Institution_ID, Source_Institution_ID), Source_SolutionsNumber = ISNULL(@Source_SolutionsNumber, Source_SolutionsNumber),
        Source_SolutionsDate = ISNULL(@Source_SolutionsDate, Source_SolutionsDate), Source_DossierNumber = ISNULL(@Source_DossierNumber, Source_DossierNumber),
        Source_ExecutionNumber = ISNULL(@Source_ExecutionNumber, Source_ExecutionNumber)
    WHERE id = @action_id AND ExecutionID = @execution_id
    IF @@ROWCOUNT = 0 RETURN 1
    RETURN 0
END
GO
CREATE PROCEDURE Executions_Penal_Actions_Delete
    @action_id bigint,
    @execution_id bigint
AS
BEGIN
    SET NOCOUNT ON
    DELETE FROM Executions_Penal_Actions WHERE id = @action_id AND ExecutionID = @execution_id
    IF @@ROWCOUNT = 0 RETURN 1
    RETURN 0
END
GO
-- An action received from another court, waiting to be accepted; @action_id: its id here.
CREATE PROCEDURE Executions_Penal_Actions_Create_Incoming
    @dest_Institution_ID int, @dest_SolutionsNumber varchar(20), @dest_SolutionsDate smalldatetime, @dest_DossierNumber varchar(25),
    @dest_ExecutionNumber bigint, @execution_id bigint, @n_actiontype_id int,
    @suspension_period_years smallint, @suspension_period_months smallint, @suspension_period_days smallint,
    @action_date smalldatetime, @action_enddate smalldatetime,
    @imprisonment_years smallint, @imprisonment_months smallint, @imprisonment_days smallint,
    @penalfine_value money, @penalfine_currency bigint, @warrant_number varchar(50), @previous_solution varchar(255),
    @deduction_period varchar(255), @observations varchar(255), @SolutionInstitution_ID int,
    @Source_Action_ID bigint, @Source_DossierNumber varchar(25), @Source_ExecutionID bigint, @Source_Institution_ID int,
    @Source_SolutionsDate smalldatetime, @Source_SolutionsNumber varchar(20), @Source_ExecutionNumber bigint,
    @action_id bigint OUTPUT
AS
BEGIN
    SET NOCOUNT ON
    IF NOT EXISTS (SELECT 1 FROM Executions_Penal WHERE id_execution = @execution_id) RETURN 1
    INSERT INTO Executions_Penal_Actions (ExecutionID, N_ActionTypeID, SuspensionPeriod_Years, SuspensionPeriod_Months, SuspensionPeriod_Days,
        ActionDate, ActionEndDate, Imprisonment_Years, Imprisonment_Months, Imprisonment_Days, PenalFine_Value, PenalFine_Currency,
        WarrantNumber, PreviousSolution, DeductionPeriod, Observations, SolutionInstitution_ID, Dest_Institution_ID, Dest_SolutionsNumber,
        Dest_SolutionsDate, Dest_ExecutionNumber, Dest_DossierNumber, Source_Action_ID, Source_DossierNumber, Source_ExecutionID,
        Source_Institution_ID, Source_SolutionsDate, Source_SolutionsNumber, Source_ExecutionNumber, s_IsIncoming, s_PendingAccept, s_DateReceived)
    VALUES (@execution_id, @n_actiontype_id, @suspension_period_years, @suspension_period_months, @suspension_period_days,
        @action_date, @action_enddate, @imprisonment_years, @imprisonment_months, @imprisonment_days, @penalfine_value, @penalfine_currency,
        @warrant_number, @previous_solution, @deduction_period, @observations, @SolutionInstitution_ID, @dest_Institution_ID, @dest_SolutionsNumber,
        @dest_SolutionsDate, @dest_ExecutionNumber, @dest_DossierNumber, @Source_Action_ID, @Source_DossierNumber, @Source_ExecutionID,
        @Source_Institution_ID, @Source_SolutionsDate, @Source_SolutionsNumber, @Source_ExecutionNumber, 1, 1, GETDATE())
    SET @action_id = SCOPE_IDENTITY()
    RETURN 0
END
GO
CREATE PROCEDURE Executions_Penal_Actions_AcceptIncoming
    @action_id bigint,
    @execution_id bigint
AS
BEGIN
    SET NOCOUNT ON
    UPDATE Executions_Penal_Actions SET s_PendingAccept = 0 WHERE id = @action_id AND ExecutionID = @execution_id AND s_IsIncoming = 1
    IF @@ROWCOUNT = 0 RETURN 1
    RETURN 0
END
GO
CREATE PROCEDURE Executions_Penal_Actions_SaveAmanarePosition
    @ActionID bigint,
    @AmanarePosition int
AS
BEGIN
    SET NOCOUNT ON
    UPDATE Executions_Penal_Actions SET Amanare_registry_number = @AmanarePosition, Amanare_Year = YEAR(GETDATE()) WHERE id = @ActionID
    IF @@ROWCOUNT = 0 RETURN 1
    RETURN 0
END
GO
CREATE PROCEDURE Executions_Penal_Actions_UpdateNotificationStatus
    @ActionID bigint,
    @NewStatus int
AS
BEGIN
    SET NOCOUNT ON
    UPDATE Executions_Penal_Actions SET s_NotificationStatus = @NewStatus WHERE id = @ActionID
    IF @@ROWCOUNT = 0 RETURN 1
    RETURN 0
END
GO
CREATE PROCEDURE Executions_Penal_Actions_UpdateSendState
    @id bigint,
    @s_DateSent smalldatetime,
    @s_HasBeenSent bit
AS
BEGIN
    SET NOCOUNT ON
    UPDATE Executions_Penal_Actions SET s_DateSent = @s_DateSent, s_HasBeenSent = @s_HasBeenSent WHERE id = @id
    IF @@ROWCOUNT = 0 RETURN 1
    RETURN 0
END
GO
CREATE PROCEDURE Executions_Penal_Actions_UpdateEVDETTransferDate
    @ActionID bigint
AS
BEGIN
    SET NOCOUNT ON
    UPDATE Executions_Penal_Actions SET EVDETTransferDate = GETDATE() WHERE id = @ActionID
    RETURN 0
END
GO
INSERT INTO N_TipActiunePedeapsa (id, nume) VALUES
(1, N'Amânarea executării pedepsei'), (2, N'Întreruperea executării pedepsei'), (3, N'Revocarea întreruperii'),
(4, N'Liberarea condiţionată'), (5, N'Contopirea pedepselor')
GO

-- The previous convictions of an execution's person (for the merging of punishments) and, for
-- each, its unmerged parts (the punishment of each deed, IsMerged once merged into the result).
CREATE TABLE N_Executions_ObjectsPunishmentActions (id int NOT NULL PRIMARY KEY, Name nvarchar(200) NOT NULL, activ bit NOT NULL DEFAULT 1)
GO
CREATE VIEW v_N_Executions_ObjectsPunishmentActions AS SELECT id, Name, activ FROM N_Executions_ObjectsPunishmentActions
GO
CREATE TABLE Executions_Penal_PreviousObjects (
    id bigint IDENTITY(1,1) PRIMARY KEY,
    Execution_ID bigint NOT NULL,
    Fapte varchar(255) NULL,
    Dossier_Number varchar(25) NULL,
    Court_ID int NULL,
    SolutionDocument_Number varchar(50) NULL,
    SolutionDate datetime NULL,
    FapteDate datetime NULL,
    DateBecomeFinal datetime NULL,
    Imprisonment_Years smallint NULL, Imprisonment_Months smallint NULL, Imprisonment_Days smallint NULL,
    FineAmount money NULL,
    FineCurrency_ID int NULL,
    ActionToPerform_ID int NULL
)
GO
CREATE TABLE Executions_Penal_PreviousObjectsUnmerged (
    id bigint IDENTITY(1,1) PRIMARY KEY,
    PreviousObjectID bigint NOT NULL,
    Fapte varchar(255) NULL,
    PunishmentInchisoare_Years smallint NULL, PunishmentInchisoare_Months smallint NULL, PunishmentInchisoare_Days smallint NULL,
    PunishmentAmendaPenal_Value money NULL,
    PunishmentAmendaPenal_Currency int NULL,
    ActiuneDeEfectuat int NULL,
    IsMerged bit NOT NULL DEFAULT 0
)
GO
CREATE VIEW v_Executions_Penal_PreviousObjectsUnmerged AS
SELECT id, Fapte, PreviousObjectID, PunishmentInchisoare_Years, PunishmentInchisoare_Months, PunishmentInchisoare_Days,
       PunishmentAmendaPenal_Value, PunishmentAmendaPenal_Currency, ActiuneDeEfectuat, IsMerged
FROM Executions_Penal_PreviousObjectsUnmerged
GO
-- HasUnmergedObjects: the conviction was split into parts; IsMerged: a part of it was merged.
CREATE VIEW v_Executions_Penal_PreviousObjects AS
SELECT p.id, p.Execution_ID, p.Fapte, p.Dossier_Number, p.Court_ID, c.nume AS Court_Name, p.SolutionDocument_Number, p.SolutionDate, p.FapteDate,
       p.DateBecomeFinal, p.Imprisonment_Years, p.Imprisonment_Months, p.Imprisonment_Days, p.FineAmount, p.FineCurrency_ID, p.ActionToPerform_ID,
       CAST(CASE WHEN EXISTS (SELECT 1 FROM Executions_Penal_PreviousObjectsUnmerged u WHERE u.PreviousObjectID = p.id) THEN 1 ELSE 0 END AS bit) AS HasUnmergedObjects,
       CAST(CASE WHEN EXISTS (SELECT 1 FROM Executions_Penal_PreviousObjectsUnmerged u WHERE u.PreviousObjectID = p.id AND u.IsMerged = 1) THEN 1 ELSE 0 END AS bit) AS IsMerged
FROM Executions_Penal_PreviousObjects p LEFT OUTER JOIN Institutie c ON c.id = p.Court_ID
GO
CREATE PROCEDURE Executions_Penal_PreviousObjects_Create
    @Fapte varchar(255), @Dossier_Number varchar(25), @Court_ID int, @SolutionDocument_Number varchar(50),
    @SolutionDate smalldatetime, @FapteDate smalldatetime, @DateBecomeFinal smalldatetime,
    @Imprisonment_Years smallint, @Imprisonment_Months smallint, @Imprisonment_Days smallint,
    @FineAmount money, @FineCurrency_ID int, @ActionToPerform_ID int, @Execution_ID bigint
AS
BEGIN
    SET NOCOUNT ON
    IF NOT EXISTS (SELECT 1 FROM Executions_Penal WHERE id_execution = @Execution_ID) RETURN 1
    INSERT INTO Executions_Penal_PreviousObjects (Execution_ID, Fapte, Dossier_Number, Court_ID, SolutionDocument_Number, SolutionDate, FapteDate,
        DateBecomeFinal, Imprisonment_Years, Imprisonment_Months, Imprisonment_Days, FineAmount, FineCurrency_ID, ActionToPerform_ID)
    VALUES (@Execution_ID, @Fapte, @Dossier_Number, @Court_ID, @SolutionDocument_Number, @SolutionDate, @FapteDate,
        @DateBecomeFinal, @Imprisonment_Years, @Imprisonment_Months, @Imprisonment_Days, @FineAmount, @FineCurrency_ID, @ActionToPerform_ID)
    RETURN 0
END
GO
CREATE PROCEDURE Executions_Penal_PreviousObjects_Modify
    @prvobj_id bigint,
    @Fapte varchar(255), @Dossier_Number varchar(25), @Court_ID int, @SolutionDocument_Number varchar(50),
    @SolutionDate smalldatetime, @FapteDate smalldatetime, @DateBecomeFinal smalldatetime,
    @Imprisonment_Years smallint, @Imprisonment_Months smallint, @Imprisonment_Days smallint,
    @FineAmount money, @FineCurrency_ID int, @ActionToPerform_ID int, @Execution_ID bigint
AS
BEGIN
    SET NOCOUNT ON
    UPDATE Executions_Penal_PreviousObjects SET Fapte = @Fapte, Dossier_Number = @Dossier_Number, Court_ID = @Court_ID,
        SolutionDocument_Number = @SolutionDocument_Number, SolutionDate = @SolutionDate, FapteDate = @FapteDate, DateBecomeFinal = @DateBecomeFinal,
        Imprisonment_Years = @Imprisonment_Years, Imprisonment_Months = @Imprisonment_Months, Imprisonment_Days = @Imprisonment_Days,
        FineAmount = @FineAmount, FineCurrency_ID = @FineCurrency_ID, ActionToPerform_ID = @ActionToPerform_ID
    WHERE id = @prvobj_id AND Execution_ID = @Execution_ID
    IF @@ROWCOUNT = 0 RETURN 1
    RETURN 0
END
GO
CREATE PROCEDURE Executions_Penal_PreviousObjects_Delete
    @prvobj_id bigint
AS
BEGIN
    SET NOCOUNT ON
    DELETE FROM Executions_Penal_PreviousObjectsUnmerged WHERE PreviousObjectID = @prvobj_id
    DELETE FROM Executions_Penal_PreviousObjects WHERE id = @prvobj_id
    IF @@ROWCOUNT = 0 RETURN 1
    RETURN 0
END
GO
CREATE PROCEDURE Executions_Penal_PreviousObjectsUnmerged_Create
    @fapte varchar(255), @previous_object_id bigint,
    @punishment_inchisoare_years smallint, @punishment_inchisoare_months smallint, @punishment_inchisoare_days smallint,
    @punishment_amendapenal_value money, @punishment_amendapenal_currency int, @actiune_de_efectuat int, @is_merged int
AS
BEGIN
    SET NOCOUNT ON
    IF NOT EXISTS (SELECT 1 FROM Executions_Penal_PreviousObjects WHERE id = @previous_object_id) RETURN 1
    INSERT INTO Executions_Penal_PreviousObjectsUnmerged (PreviousObjectID, Fapte, PunishmentInchisoare_Years, PunishmentInchisoare_Months,
        PunishmentInchisoare_Days, PunishmentAmendaPenal_Value, PunishmentAmendaPenal_Currency, ActiuneDeEfectuat, IsMerged)
    VALUES (@previous_object_id, @fapte, @punishment_inchisoare_years, @punishment_inchisoare_months,
        @punishment_inchisoare_days, @punishment_amendapenal_value, @punishment_amendapenal_currency, @actiune_de_efectuat, ISNULL(@is_merged, 0))
    RETURN 0
END
GO
CREATE PROCEDURE Executions_Penal_PreviousObjectsUnmerged_Modify
    @prv_id bigint,
    @fapte varchar(255), @previous_object_id bigint,
    @punishment_inchisoare_years smallint, @punishment_inchisoare_months smallint, @punishment_inchisoare_days smallint,
    @punishment_amendapenal_value money, @punishment_amendapenal_currency int, @actiune_de_efectuat int, @is_merged int
AS
BEGIN
    SET NOCOUNT ON
    UPDATE Executions_Penal_PreviousObjectsUnmerged SET Fapte = @fapte, PunishmentInchisoare_Years = @punishment_inchisoare_years,
        PunishmentInchisoare_Months = @punishment_inchisoare_months, PunishmentInchisoare_Days = @punishment_inchisoare_days,
        PunishmentAmendaPenal_Value = @punishment_amendapenal_value, PunishmentAmendaPenal_Currency = @punishment_amendapenal_currency,
        ActiuneDeEfectuat = @actiune_de_efectuat, IsMerged = ISNULL(@is_merged, 0)
    WHERE id = @prv_id AND PreviousObjectID = @previous_object_id
    IF @@ROWCOUNT = 0 RETURN 1
    RETURN 0
END
GO
CREATE PROCEDURE Executions_Penal_PreviousObjectsUnmerged_Delete
    @prv_id bigint,
    @previous_object_id bigint
AS
BEGIN
    SET NOCOUNT ON
    DELETE FROM Executions_Penal_PreviousObjectsUnmerged WHERE id = @prv_id AND PreviousObjectID = @previous_object_id
    IF @@ROWCOUNT = 0 RETURN 1
    RETURN 0
END
GO
INSERT INTO N_Executions_ObjectsPunishmentActions (id, Name) VALUES (1, N'se contopeşte'), (2, N'se execută separat'), (3, N'se descontopeşte')
GO
