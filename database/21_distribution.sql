-- Objects of the distribution of dossiers to panels (issue 14): the distribution terms
-- (admin/termen_distribuire.aspx, 057) and the days excluded from distribution
-- (admin/excludeddistributiondays.aspx, 115, through 019/020).
USE ecris_cdms_2007
GO

-- Distribution terms: a dossier of the term gets its first hearing between zile_start and
-- zile_stop days after its registration. Term 1 is the urgent one (DistributionController).
CREATE TABLE L_TipTermen (
    id_tiptermen int IDENTITY(1,1) PRIMARY KEY,
    tiptermen nvarchar(200) NOT NULL,
    zile_start int NOT NULL,
    zile_stop int NOT NULL,
    activ bit NOT NULL DEFAULT 1
)
GO
CREATE VIEW v_L_TipTermen AS SELECT id_tiptermen, tiptermen, zile_start, zile_stop, activ FROM L_TipTermen
GO
-- A dossier's distribution term.
ALTER TABLE Dosar ADD id_tiptermen int NULL
GO

-- Adds a term (@id_tiptermen NULL) or modifies one. RETURN 1 when another term has the name,
-- 2 when the term to modify does not exist.
CREATE PROCEDURE L_TipTermen_Salveaza
    @id_tiptermen int,
    @tiptermen nvarchar(200),
    @zile_start int,
    @zile_stop int
AS
BEGIN
    SET NOCOUNT ON
    IF EXISTS (SELECT 1 FROM L_TipTermen WHERE tiptermen = @tiptermen AND (@id_tiptermen IS NULL OR id_tiptermen <> @id_tiptermen))
        RETURN 1
    IF @id_tiptermen IS NULL
    BEGIN
        INSERT INTO L_TipTermen (tiptermen, zile_start, zile_stop) VALUES (@tiptermen, @zile_start, @zile_stop)
        RETURN 0
    END
    UPDATE L_TipTermen SET tiptermen = @tiptermen, zile_start = @zile_start, zile_stop = @zile_stop WHERE id_tiptermen = @id_tiptermen
    IF @@ROWCOUNT = 0 RETURN 2
    RETURN 0
END
GO

-- RETURN 1 when dossiers have the term, 2 when it does not exist.
CREATE PROCEDURE L_TipTermen_Sterge
    @id_tiptermen int
AS
BEGIN
    SET NOCOUNT ON
    IF EXISTS (SELECT 1 FROM Dosar WHERE id_tiptermen = @id_tiptermen)
        RETURN 1
    DELETE FROM L_TipTermen WHERE id_tiptermen = @id_tiptermen
    IF @@ROWCOUNT = 0 RETURN 2
    RETURN 0
END
GO

-- Days on which no dossier is distributed (holidays): their hearings are left out.
CREATE TABLE ExcludedDistributionDays (
    id int IDENTITY(1,1) PRIMARY KEY,
    ExcludedDay datetime NOT NULL,
    Reason nvarchar(200) NOT NULL,
    CreationDate datetime NOT NULL DEFAULT GETDATE()
)
GO
CREATE VIEW v_ExcludedDistributionDays AS SELECT id, ExcludedDay, Reason, CreationDate FROM ExcludedDistributionDays
GO
-- A day is excluded once: error 50001 when it already is.
CREATE PROCEDURE ExcludedDistributionDays_Insert
    @ExcludedDay datetime,
    @Reason nvarchar(200)
AS
BEGIN
    SET NOCOUNT ON
    IF EXISTS (SELECT 1 FROM ExcludedDistributionDays WHERE DATEDIFF(day, ExcludedDay, @ExcludedDay) = 0)
    BEGIN
        RAISERROR(N'Ziua este deja exclusă de la repartizare.', 16, 1)
        RETURN 1
    END
    INSERT INTO ExcludedDistributionDays (ExcludedDay, Reason) VALUES (@ExcludedDay, @Reason)
    RETURN 0
END
GO
CREATE PROCEDURE ExcludedDistributionDays_Update
    @id int,
    @ExcludedDay datetime,
    @Reason nvarchar(200)
AS
BEGIN
    SET NOCOUNT ON
    IF EXISTS (SELECT 1 FROM ExcludedDistributionDays WHERE DATEDIFF(day, ExcludedDay, @ExcludedDay) = 0 AND id <> @id)
    BEGIN
        RAISERROR(N'Ziua este deja exclusă de la repartizare.', 16, 1)
        RETURN 1
    END
    UPDATE ExcludedDistributionDays SET ExcludedDay = @ExcludedDay, Reason = @Reason WHERE id = @id
    RETURN 0
END
GO
CREATE PROCEDURE ExcludedDistributionDays_Delete
    @id int
AS
BEGIN
    SET NOCOUNT ON
    DELETE FROM ExcludedDistributionDays WHERE id = @id
    RETURN 0
END
GO

-- Seed: the urgent term (id 1) and the ordinary one.
INSERT INTO L_TipTermen (tiptermen, zile_start, zile_stop) VALUES (N'Urgent', 1, 10), (N'Obişnuit', 10, 60)
GO
