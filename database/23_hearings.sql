-- Objects of the hearing pages (issue 11) that build on those of the executions (22): the result
-- of a dossier's hearing and the alerts. The group's first objects are in 21_hearings.sql.
USE ecris_cdms_2007
GO

-- The result of a dossier's hearing (dosar_sedinta_rezultat): the decision (pronounced on
-- data_pronuntare), its summary and the minutes; and the prosecutor of the dossier in the
-- hearing (dosar_sedinta).
ALTER TABLE Sedinta_Dosar ADD
    id_procuror bigint NULL,
    id_tipdecizie int NULL,
    solutie_sumar varchar(max) NULL,
    minutes varchar(max) NULL
GO
ALTER VIEW v_Sedinta_Dosar AS
SELECT sd.id_sedinta_dosar, sd.id_sedinta, sd.id_dosar, s.data, s.id_complet, s.id_departament, sd.data_inregistrare,
       sd.id_procuror, sd.id_tipdecizie, sd.data_pronuntare, sd.solutie_sumar, sd.minutes
FROM Sedinta_Dosar sd INNER JOIN Sedinta s ON s.id_sedinta = sd.id_sedinta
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
