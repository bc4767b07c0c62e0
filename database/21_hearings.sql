-- Objects of the hearing pages (issue 11): a hearing's summary and result (dosar_sedinta,
-- dosar_sedinta_rezultat), the court fees of a dossier (dosar_taxe_edit), the hearing list print
-- (sedinta_lista_print2), the document editor (DocumentEditView), the summons print
-- (dosar_citativ_tiparire2), solutions from other courts, the alerts, the mail queue
-- (SendMail), the forgotten dossiers report and the evaluation reports (lib/GetEvaluationReport).
USE ecris_cdms_2007
GO

-- Evaluation requests sent to the probation services (InteractionProbation) and the report each
-- answer brings (Report, the .doc the answer carries). Status: 0 sending, 1 sent, 3 failed,
-- 4 processed.
CREATE TABLE EvaluationRequests (
    RequestGUID uniqueidentifier NOT NULL PRIMARY KEY,
    ProbationOfficeID int NULL,
    ProbationOfficeNume varchar(200) NULL,
    ParteID bigint NULL,
    DosarID bigint NULL,
    AttachedAdresaID bigint NULL,
    ParteNume varchar(100) NULL,
    PartePrenume varchar(100) NULL,
    Gender int NULL,
    TemeiulCererii int NULL,
    ObiectulCererii varchar(max) NULL,
    DateOfRequest datetime NULL,
    DateOfResponse datetime NULL,
    DataPrimirii datetime NULL,
    Status int NOT NULL DEFAULT 0,
    RenewalDate datetime NULL,
    RenewalCount int NULL,
    RenewalState int NULL,
    SolutionID bigint NULL,
    SolutionNume varchar(200) NULL,
    Report varbinary(max) NULL,
    Notes varchar(max) NULL,
    SecondaryProbOfficeIDs varchar(200) NULL,
    IntermediateSolution varchar(max) NULL
)
GO
CREATE VIEW v_EvaluationRequests AS
SELECT RequestGUID, ProbationOfficeID, ProbationOfficeNume, ParteID, DosarID, AttachedAdresaID, ParteNume, PartePrenume,
       Gender, TemeiulCererii, ObiectulCererii, DateOfRequest, DateOfResponse, DataPrimirii, Status, RenewalDate,
       RenewalCount, RenewalState, SolutionID, SolutionNume, Report, Notes, SecondaryProbOfficeIDs, IntermediateSolution
FROM EvaluationRequests
GO

-- The decision types of a hearing (a tree: id_parinte 0 at the top). calea_completa is the
-- path of names from the top ("Soluţionat-Admite"), urma the path of ids ("|0|1|2|").
CREATE TABLE N_TipDecizie (
    id int NOT NULL PRIMARY KEY,
    id_parinte int NOT NULL DEFAULT 0,
    nume nvarchar(200) NOT NULL,
    calea_completa nvarchar(1000) NULL,
    urma varchar(200) NULL,
    activ bit NOT NULL DEFAULT 1
)
GO
CREATE VIEW v_N_TipDecizie AS
SELECT id, id_parinte, nume, calea_completa, urma, activ FROM N_TipDecizie
GO
INSERT INTO N_TipDecizie (id, id_parinte, nume, calea_completa, urma) VALUES
(1, 0, N'Soluţionat', N'Soluţionat', '|0|1|'),
(2, 1, N'Admite', N'Soluţionat-Admite', '|0|1|2|'),
(3, 1, N'Respinge', N'Soluţionat-Respinge', '|0|1|3|'),
(4, 0, N'Amânat', N'Amânat', '|0|4|'),
(5, 0, N'Suspendat', N'Suspendat', '|0|5|')
GO

-- Solutions other courts sent about their dossiers (SolutionTransferObj): the source dossier,
-- its solution and the dossier of this court it concerns (d_*).
CREATE TABLE SolutionsFromOtherCourts (
    id bigint IDENTITY(1,1) PRIMARY KEY,
    source_dosar_id bigint NULL,
    source_document_id bigint NULL,
    source_numar_national varchar(25) NULL,
    source_institute_id bigint NULL,
    source_session_date smalldatetime NULL,
    source_solution_type_id int NULL,
    source_minutes varchar(max) NULL,
    source_solution_document_number varchar(50) NULL,
    source_procedural_stage_id int NULL,
    d_received_date datetime NOT NULL DEFAULT GETDATE(),
    d_dosar_id bigint NULL,
    d_numar_national varchar(25) NULL
)
GO
CREATE VIEW v_SolutionsFromOtherCourts AS
SELECT s.id, s.source_dosar_id, s.source_document_id, s.source_numar_national, s.source_session_date, s.source_institute_id,
       i.nume AS source_institute_name, s.source_solution_type_id, t.nume AS source_solution_type_name, s.source_minutes,
       s.source_solution_document_number, s.source_procedural_stage_id, s.d_received_date, s.d_dosar_id, s.d_numar_national
FROM SolutionsFromOtherCourts s
LEFT OUTER JOIN Institutie i ON i.id = s.source_institute_id
LEFT OUTER JOIN N_TipDecizie t ON t.id = s.source_solution_type_id
GO

-- The result of a dossier's hearing (dosar_sedinta_rezultat): the decision, its pronouncement
-- date, its summary and the minutes; and the prosecutor who sits for the dossier (dosar_sedinta).
ALTER TABLE Sedinta_Dosar ADD
    id_procuror bigint NULL,
    id_tipdecizie int NULL,
    data_pronuntare datetime NULL,
    solutie_sumar varchar(max) NULL,
    minutes varchar(max) NULL
GO
ALTER VIEW v_Sedinta_Dosar AS
SELECT sd.id_sedinta_dosar, sd.id_sedinta, sd.id_dosar, s.data, s.id_complet, s.id_departament, sd.data_inregistrare,
       sd.id_procuror, sd.id_tipdecizie, sd.data_pronuntare, sd.solutie_sumar, sd.minutes
FROM Sedinta_Dosar sd INNER JOIN Sedinta s ON s.id_sedinta = sd.id_sedinta
GO
-- The decision types that suspend the dossier.
ALTER TABLE N_TipDecizie ADD suspenda bit NOT NULL DEFAULT 0
GO
UPDATE N_TipDecizie SET suspenda = 1 WHERE id = 5
GO

-- Alerts (Alerts.aspx). The hearings of the dossiers held more than a day ago with no decision
-- recorded; NumarNumber and NumarYear are the first and last parts of the dossier's number.
CREATE VIEW v_AlertsWithoutSolution AS
SELECT sd.id_dosar, sd.id_sedinta, d.numar_national, s.data, d.tipstadiuprocesual, d.obiectdosar,
       SUBSTRING(d.numar_national, 1, CHARINDEX('/', d.numar_national) - 1) AS NumarNumber,
       REVERSE(SUBSTRING(REVERSE(d.numar_national), 1, CHARINDEX('/', REVERSE(d.numar_national)) - 1)) AS NumarYear,
       DATEDIFF(d, s.data, GETDATE()) AS DelayedDays, d.id_departament
FROM Sedinta_Dosar sd
INNER JOIN Sedinta s ON s.id_sedinta = sd.id_sedinta
INNER JOIN v_Dosar_Lista d ON d.id_dosar = sd.id_dosar
WHERE DATEDIFF(d, s.data, GETDATE()) > 1 AND sd.id_tipdecizie IS NULL
GO
-- The dossiers whose last decided hearing suspended them, with the days left of the six months
-- after which a suspended dossier lapses (negative once they passed).
CREATE VIEW v_Dosar_Suspended AS
SELECT d.numar_national, d.id_dosar, sd.data_pronuntare, d.id_departament,
       DATEDIFF(d, GETDATE(), DATEADD(m, 6, sd.data_pronuntare)) AS RemainingSuspensionDays
FROM Sedinta_Dosar sd
INNER JOIN Sedinta s ON s.id_sedinta = sd.id_sedinta
INNER JOIN N_TipDecizie t ON t.id = sd.id_tipdecizie AND t.suspenda = 1
INNER JOIN Dosar d ON d.id_dosar = sd.id_dosar
WHERE sd.data_pronuntare IS NOT NULL
  AND NOT EXISTS (SELECT 1 FROM Sedinta_Dosar sd2 INNER JOIN Sedinta s2 ON s2.id_sedinta = sd2.id_sedinta
                  WHERE sd2.id_dosar = sd.id_dosar AND sd2.id_tipdecizie IS NOT NULL AND s2.data > s.data)
GO
-- Notices of the penitentiaries' service (EVDET) that a prisoner was moved.
CREATE TABLE NotificationAboutPrisonerMovement (
    Notification_id int IDENTITY(1,1) PRIMARY KEY,
    SourcePenitentiary nvarchar(100) NULL,
    DestPenitentiary nvarchar(100) NULL,
    dtTransferDate datetime NULL,
    TransferReason nvarchar(100) NULL,
    DecisionDesc nvarchar(1000) NULL,
    dtDecisionDate datetime NULL,
    PrisonerId int NULL,
    LastName nvarchar(50) NULL,
    FirstName nvarchar(50) NULL,
    NickName nvarchar(40) NULL,
    FatherName nvarchar(50) NULL,
    MotherName nvarchar(50) NULL,
    Sex bit NULL,
    CNP char(13) NULL,
    BornPlace nvarchar(25) NULL,
    dtArrivalDate datetime NULL,
    OperatorId int NULL
)
GO
CREATE VIEW v_NotificationAboutPrisonerMovement AS
SELECT Notification_id, SourcePenitentiary, DestPenitentiary, dtTransferDate, TransferReason, DecisionDesc, dtDecisionDate,
       PrisonerId, LastName, FirstName, NickName, FatherName, MotherName, Sex, CNP, BornPlace, dtArrivalDate, OperatorId
FROM NotificationAboutPrisonerMovement
GO
-- Parameters in the order RemoteBusinessActions.EVDETCourt_PersonMovement binds them.
CREATE PROCEDURE InsertNotificationAboutPrisonerMovement
    @SourcePenitentiary nvarchar(100), @DestPenitentiary nvarchar(100), @dtTransferDate datetime, @TransferReason nvarchar(100),
    @DecisionDesc nvarchar(1000), @dtDecisionDate datetime, @PrisonerId int, @LastName nvarchar(50), @FirstName nvarchar(50),
    @NickName nvarchar(40), @FatherName nvarchar(50), @MotherName nvarchar(50), @Sex bit, @CNP char(13), @BornPlace nvarchar(25),
    @dtArrivalDate datetime, @OperatorId int
AS
BEGIN
    INSERT INTO NotificationAboutPrisonerMovement (SourcePenitentiary, DestPenitentiary, dtTransferDate, TransferReason, DecisionDesc,
        dtDecisionDate, PrisonerId, LastName, FirstName, NickName, FatherName, MotherName, Sex, CNP, BornPlace, dtArrivalDate, OperatorId)
    VALUES (@SourcePenitentiary, @DestPenitentiary, @dtTransferDate, @TransferReason, @DecisionDesc, @dtDecisionDate, @PrisonerId,
        @LastName, @FirstName, @NickName, @FatherName, @MotherName, @Sex, @CNP, @BornPlace, @dtArrivalDate, @OperatorId)
    RETURN 0
END
GO
