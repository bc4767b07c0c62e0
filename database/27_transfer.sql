-- Objects of the transfers between institutions (issue 17): what the transfer service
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

-- The partner institutions: the prosecutor's office; the other court, the penitentiary and the
-- probation service are the executions' (22). The ECRIS_appserver of the institutions on this
-- machine, this court's too, is the address of the data-transfer web service of the transfer
-- service (Web.config, wsDataTransfer.Service), which answers for the partners and passes what
-- goes to a court on to the court's own.
INSERT INTO Institutie (id, nume, localitate, judet, ECRIS_appserver, id_tipentitatejudiciara, curenta) VALUES
(1605, N'Parchetul de pe lângă Tribunalul Exemplu', N'Bucureşti', N'Bucureşti', '127.0.0.1:8093', 1, 0)
GO
UPDATE Institutie SET ECRIS_appserver = '127.0.0.1:8093' WHERE id IN (1601, 1602, 1603) OR curenta = 1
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
