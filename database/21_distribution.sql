-- Objects of the distribution of dossiers to panels: the distribution terms
-- (admin/termen_distribuire.aspx, 057), the days excluded from distribution
-- (admin/excludeddistributiondays.aspx, 115, through 019/020), the automatic distribution
-- (repartizare_dosare.aspx, 027, through 019/020's DistributionController), the manual
-- assignments (modificare_repartizare_dosare_new.aspx, 011), the allocations to a panel without a
-- first hearing (repartizare_dosar_complet.aspx, 014) and the histories (026, 047, 069, 084, 130).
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

-- What the distribution reads of a dossier: its complexity (the load it puts on a hearing), the
-- days its distribution was postponed by, the panel it is allocated to (complet_responsabil,
-- tip_repartizare 1 when the distribution chose it), the recommended date of its first hearing
-- when it has none yet, and whether its preliminary acts, filter procedure and preliminary
-- chamber are done.
ALTER TABLE Dosar ADD complexitate int NULL, zile_amanare_repartizare int NOT NULL DEFAULT 0,
    complet_responsabil int NULL, tip_repartizare int NULL, data_recomandata datetime NULL,
    acte_prealabile_finalizate bit NOT NULL DEFAULT 0, procedura_filtru_finalizate bit NOT NULL DEFAULT 0,
    camera_preliminara_finalizate bit NOT NULL DEFAULT 0
GO
ALTER VIEW v_Dosar AS
SELECT id_dosar, numar, numar_chr, numar_national, data, data_initiala, data_inregistrarii, id_departament,
       id_tipcategoriecaz, id_tipstadiuprocesual, id_tipobiectdosar, obiect, obiectdosar, confidential, automat,
       data_repartizare, DossierIsVisible, creator, judecator_responsabil, id_tiptermen, complexitate
FROM Dosar
GO
-- The most complexity the dossiers of one hearing of the panel may add up to (NULL: no limit).
ALTER TABLE Complet ADD complexitate_cumulata int NULL
GO

-- Dossiers allocated to a panel that have no first hearing yet (JudgeId: the judge who takes
-- it, RecommendedDate: when its first hearing should be), and the history of the allocations.
CREATE TABLE DosareAlocateComplet (
    Id bigint IDENTITY(1,1) PRIMARY KEY,
    DosarId bigint NOT NULL,
    CompletId int NOT NULL,
    JudgeId int NULL,
    RecommendedDate datetime NULL,
    data datetime NOT NULL DEFAULT GETDATE()
)
GO
CREATE TABLE DosareAlocateCompletIstoric (
    id bigint IDENTITY(1,1) PRIMARY KEY,
    id_dosar bigint NOT NULL,
    numar_national varchar(25) NULL,
    numar_dosar varchar(25) NULL,
    id_departament int NOT NULL,
    id_complet int NOT NULL,
    nume_complet nvarchar(100) NULL,
    id_personal int NULL,
    data datetime NOT NULL DEFAULT GETDATE()
)
GO
-- The dossiers waiting for distribution: neither on a hearing nor allocated to a panel. de_la and
-- pana_la bound the days of their first hearing: the term's days after registration, moved by
-- the postponements.
CREATE VIEW v_Dosar_Lista_Repartizare AS
SELECT d.id_dosar, d.numar_national, d.id_departament, d.automat, d.data_inregistrarii, d.id_tipstadiuprocesual,
       st.nume AS tipstadiuprocesual, d.complexitate, d.id_tiptermen, t.tiptermen, d.obiect, o.denumire AS obiectdosar,
       DATEADD(day, t.zile_start + d.zile_amanare_repartizare, CONVERT(datetime, CONVERT(varchar(10), d.data_inregistrarii, 120), 120)) AS de_la,
       DATEADD(day, t.zile_stop + d.zile_amanare_repartizare, CONVERT(datetime, CONVERT(varchar(10), d.data_inregistrarii, 120), 120)) AS pana_la
FROM Dosar d
LEFT OUTER JOIN N_TipStadiuProcesual st ON st.id = d.id_tipstadiuprocesual
LEFT OUTER JOIN L_TipTermen t ON t.id_tiptermen = d.id_tiptermen
LEFT OUTER JOIN N_TipObiectDosar o ON o.id_tipobiectdosar = d.id_tipobiectdosar
WHERE NOT EXISTS (SELECT 1 FROM Sedinta_Dosar sd WHERE sd.id_dosar = d.id_dosar)
  AND NOT EXISTS (SELECT 1 FROM DosareAlocateComplet a WHERE a.DosarId = d.id_dosar)
GO

-- The outcome of the department's last distribution run, one row a dossier: the hearing (or,
-- allocated without a first hearing, only the panel) it got, or why it got none.
CREATE TABLE Dosar_Repartizare_Sedinta (
    id bigint IDENTITY(1,1) PRIMARY KEY,
    id_departament int NOT NULL,
    id_dosar bigint NOT NULL,
    id_sedinta bigint NULL,
    id_complet int NULL,
    succes bit NOT NULL,
    mesaj nvarchar(500) NULL,
    data datetime NOT NULL DEFAULT GETDATE()
)
GO
CREATE VIEW v_Dosar_Repartizare_Sedinta AS
SELECT r.id, r.id_departament, r.id_dosar, d.numar_national, r.id_sedinta, s.data AS data_sedinta, r.id_complet,
       c.nume AS nume_complet, r.succes, r.mesaj, st.nume AS tipstadiuprocesual, o.denumire AS tipobiectdosar, r.data
FROM Dosar_Repartizare_Sedinta r
INNER JOIN Dosar d ON d.id_dosar = r.id_dosar
LEFT OUTER JOIN Sedinta s ON s.id_sedinta = r.id_sedinta
LEFT OUTER JOIN Complet c ON c.id_complet = r.id_complet
LEFT OUTER JOIN N_TipStadiuProcesual st ON st.id = d.id_tipstadiuprocesual
LEFT OUTER JOIN N_TipObiectDosar o ON o.id_tipobiectdosar = d.id_tipobiectdosar
GO

-- Every change of a dossier's hearing: put on id_sedinta (NULL when only taken off or sent to
-- another department), taken from previoushearing; mod_repartizare 1 when the distribution
-- did it, 0 when a user did.
CREATE TABLE Dosar_Repartizare_Sedinta_Istoric (
    id_dosar_repartizare_sedinta_istoric bigint IDENTITY(1,1) PRIMARY KEY,
    id_dosar bigint NOT NULL,
    id_departament int NOT NULL,
    id_sedinta bigint NULL,
    previoushearing bigint NULL,
    mod_repartizare int NOT NULL,
    id_personal int NULL,
    data_repartizare datetime NOT NULL DEFAULT GETDATE(),
    motiv nvarchar(300) NULL,
    detalii nvarchar(500) NULL,
    actiune nvarchar(100) NOT NULL
)
GO
CREATE VIEW v_Dosar_Repartizare_Sedinta_Istoric AS
SELECT h.id_dosar_repartizare_sedinta_istoric, h.id_dosar, d.numar_national, d.numar_chr AS numar_dosar, h.id_departament,
       dp.nume AS departament, h.id_sedinta, s.data AS data_sedinta, c.nume AS nume_complet, h.previoushearing,
       ps.data AS previousDateHearing, h.mod_repartizare, h.id_personal, p.nume, p.prenume, h.data_repartizare,
       h.motiv, h.detalii, h.actiune
FROM Dosar_Repartizare_Sedinta_Istoric h
INNER JOIN Dosar d ON d.id_dosar = h.id_dosar
INNER JOIN Departament dp ON dp.id_departament = h.id_departament
LEFT OUTER JOIN Sedinta s ON s.id_sedinta = h.id_sedinta
LEFT OUTER JOIN Complet c ON c.id_complet = s.id_complet
LEFT OUTER JOIN Sedinta ps ON ps.id_sedinta = h.previoushearing
LEFT OUTER JOIN Personal p ON p.id_personal = h.id_personal
GO
-- '*' when the dossier was later taken off the hearing this change put it on.
CREATE FUNCTION dbo.GetModifiedFlag(@id bigint)
RETURNS varchar(1)
AS
BEGIN
    IF EXISTS (SELECT 1 FROM Dosar_Repartizare_Sedinta_Istoric h
               INNER JOIN Dosar_Repartizare_Sedinta_Istoric u ON u.id_dosar = h.id_dosar AND u.previoushearing = h.id_sedinta
                   AND u.id_dosar_repartizare_sedinta_istoric > h.id_dosar_repartizare_sedinta_istoric
               WHERE h.id_dosar_repartizare_sedinta_istoric = @id)
        RETURN '*'
    RETURN ''
END
GO

-- The hearing score of a dossier's allocation: the complexity its panel carried, counting the
-- dossier, when the distribution gave it the dossier (the score it compared the panels by).
CREATE FUNCTION dbo.fn_HearingScoreCalculation(@id_dosar bigint)
RETURNS int
AS
BEGIN
    DECLARE @id_complet int, @data datetime, @scor int
    SELECT @id_complet = id_complet, @data = data FROM DosareAlocateCompletIstoric
    WHERE id = (SELECT MAX(id) FROM DosareAlocateCompletIstoric WHERE id_dosar = @id_dosar)
    SELECT @scor = SUM(ISNULL(d.complexitate, 0)) FROM DosareAlocateCompletIstoric i
    INNER JOIN Dosar d ON d.id_dosar = i.id_dosar
    WHERE i.id_complet = @id_complet AND i.data <= @data
    RETURN ISNULL(@scor, 0)
END
GO

-- Puts the dossier on the hearing (the distribution's choice, or the one the user accepted with
-- the panel's complexity exceeded) and records it. RETURN 1 when the dossier already has a
-- hearing or the hearing is not of the department.
CREATE PROCEDURE DistributeDossier
    @id_dosar bigint,
    @id_sedinta bigint,
    @id_departament int,
    @id_personal int
AS
BEGIN
    SET NOCOUNT ON
    DECLARE @id_complet int, @mesaj nvarchar(500)
    SELECT @id_complet = s.id_complet, @mesaj = N'Repartizat pe completul ' + c.nume + N', şedinţa din ' + CONVERT(varchar(10), s.data, 103)
    FROM Sedinta s INNER JOIN Complet c ON c.id_complet = s.id_complet
    WHERE s.id_sedinta = @id_sedinta AND s.id_departament = @id_departament
    IF @id_complet IS NULL OR EXISTS (SELECT 1 FROM Sedinta_Dosar WHERE id_dosar = @id_dosar)
        RETURN 1
    INSERT INTO Sedinta_Dosar (id_sedinta, id_dosar) VALUES (@id_sedinta, @id_dosar)
    UPDATE Dosar SET data_repartizare = GETDATE(), complet_responsabil = @id_complet, tip_repartizare = 1 WHERE id_dosar = @id_dosar
    INSERT INTO Dosar_Repartizare_Sedinta_Istoric (id_dosar, id_departament, id_sedinta, mod_repartizare, id_personal, detalii, actiune)
    VALUES (@id_dosar, @id_departament, @id_sedinta, 1, @id_personal, @mesaj, N'Repartizare automată')
    DELETE FROM Dosar_Repartizare_Sedinta WHERE id_departament = @id_departament AND id_dosar = @id_dosar
    INSERT INTO Dosar_Repartizare_Sedinta (id_departament, id_dosar, id_sedinta, id_complet, succes, mesaj)
    VALUES (@id_departament, @id_dosar, @id_sedinta, @id_complet, 1, @mesaj)
    RETURN 0
END
GO

-- Moves the days of the dossier's first hearing @number_of_days later. RETURN 1 when the dossier
-- does not exist.
CREATE PROCEDURE PostponeDistribution
    @id_dosar bigint,
    @number_of_days int
AS
BEGIN
    SET NOCOUNT ON
    UPDATE Dosar SET zile_amanare_repartizare = zile_amanare_repartizare + @number_of_days WHERE id_dosar = @id_dosar
    IF @@ROWCOUNT = 0 RETURN 1
    RETURN 0
END
GO

-- Distributes the department's dossiers waiting for it (automat = 1), oldest first. A dossier
-- goes to the earliest hearing of an active panel within its days (see v_Dosar_Lista_Repartizare,
-- from today on, excluded days left out) that its complexity keeps within the panel's limit,
-- the least loaded first, then at random. When hearings are there but each would exceed its
-- limit, the run stops and hands back the dossier, the least exceeded hearing, its load, its
-- limit and the dossier's complexity, for the user to accept the excess (DistributeDossier) or
-- postpone the dossier (PostponeDistribution) and run on (@initialize 0). With no hearing in
-- its days the dossier is allocated without a first hearing to the least loaded active panel,
-- its first hearing recommended on the first day of its days that is not excluded. A dossier
-- with no term or no complexity is left waiting. @counter is the number of dossiers distributed;
-- @initialize 1 starts a new run, clearing the department's outcome list.
CREATE PROCEDURE AutomaticDistribution
    @id_departament int,
    @id_personal int,
    @initialize bit,
    @counter int OUTPUT,
    @ProblematicDossierID bigint OUTPUT,
    @suggestedSedintaID bigint OUTPUT,
    @CurrentSedintaComplx int OUTPUT,
    @MaxCompletComplx int OUTPUT,
    @ProblematicDossierComplx real OUTPUT
AS
BEGIN
    SET NOCOUNT ON
    DECLARE @azi datetime, @id_dosar bigint, @complexitate int, @id_tiptermen int, @de_la datetime, @pana_la datetime,
            @id_sedinta bigint, @id_complet int, @nume_complet nvarchar(100)
    SELECT @counter = 0, @ProblematicDossierID = NULL, @suggestedSedintaID = NULL, @CurrentSedintaComplx = NULL,
           @MaxCompletComplx = NULL, @ProblematicDossierComplx = NULL
    SET @azi = CONVERT(datetime, CONVERT(varchar(10), GETDATE(), 120), 120)
    IF @initialize = 1
        DELETE FROM Dosar_Repartizare_Sedinta WHERE id_departament = @id_departament

    DECLARE dosare CURSOR LOCAL STATIC FOR
        SELECT id_dosar, complexitate, id_tiptermen, de_la, pana_la FROM v_Dosar_Lista_Repartizare
        WHERE id_departament = @id_departament AND automat = 1
        ORDER BY data_inregistrarii, id_dosar
    OPEN dosare
    FETCH NEXT FROM dosare INTO @id_dosar, @complexitate, @id_tiptermen, @de_la, @pana_la
    WHILE @@FETCH_STATUS = 0
    BEGIN
        DELETE FROM Dosar_Repartizare_Sedinta WHERE id_departament = @id_departament AND id_dosar = @id_dosar
        IF @id_tiptermen IS NULL OR @complexitate IS NULL
            INSERT INTO Dosar_Repartizare_Sedinta (id_departament, id_dosar, succes, mesaj)
            VALUES (@id_departament, @id_dosar, 0, N'Dosarul nu are termen de distribuire sau complexitate.')
        ELSE
        BEGIN
            IF @de_la < @azi SET @de_la = @azi
            -- The hearings of its days, with the complexity already on them.
            SELECT s.id_sedinta, s.data, c.complexitate_cumulata AS maxim,
                   (SELECT ISNULL(SUM(ISNULL(dd.complexitate, 0)), 0) FROM Sedinta_Dosar sd INNER JOIN Dosar dd ON dd.id_dosar = sd.id_dosar
                    WHERE sd.id_sedinta = s.id_sedinta) AS incarcare
            INTO #sedinte
            FROM Sedinta s INNER JOIN Complet c ON c.id_complet = s.id_complet
            WHERE s.id_departament = @id_departament AND c.activ = 1 AND s.data >= @de_la AND s.data < DATEADD(day, 1, @pana_la)
              AND NOT EXISTS (SELECT 1 FROM ExcludedDistributionDays e WHERE DATEDIFF(day, e.ExcludedDay, s.data) = 0)
            SET @id_sedinta = NULL
            SELECT TOP 1 @id_sedinta = id_sedinta FROM #sedinte
            WHERE maxim IS NULL OR incarcare + @complexitate <= maxim
            ORDER BY data, incarcare, NEWID()
            IF @id_sedinta IS NOT NULL
            BEGIN
                EXEC DistributeDossier @id_dosar, @id_sedinta, @id_departament, @id_personal
                SET @counter = @counter + 1
            END
            ELSE IF EXISTS (SELECT 1 FROM #sedinte)
            BEGIN
                SELECT TOP 1 @suggestedSedintaID = id_sedinta, @CurrentSedintaComplx = incarcare, @MaxCompletComplx = maxim
                FROM #sedinte ORDER BY incarcare + @complexitate - maxim, data
                SET @ProblematicDossierID = @id_dosar
                SET @ProblematicDossierComplx = @complexitate
                DROP TABLE #sedinte
                CLOSE dosare
                DEALLOCATE dosare
                RETURN 0
            END
            ELSE
            BEGIN
                WHILE EXISTS (SELECT 1 FROM ExcludedDistributionDays WHERE DATEDIFF(day, ExcludedDay, @de_la) = 0)
                    SET @de_la = DATEADD(day, 1, @de_la)
                SET @id_complet = NULL
                SELECT TOP 1 @id_complet = c.id_complet, @nume_complet = c.nume FROM Complet c
                WHERE c.id_departament = @id_departament AND c.activ = 1
                ORDER BY (SELECT ISNULL(SUM(ISNULL(dd.complexitate, 0)), 0) FROM DosareAlocateComplet a
                          INNER JOIN Dosar dd ON dd.id_dosar = a.DosarId WHERE a.CompletId = c.id_complet), NEWID()
                IF @id_complet IS NULL
                    INSERT INTO Dosar_Repartizare_Sedinta (id_departament, id_dosar, succes, mesaj)
                    VALUES (@id_departament, @id_dosar, 0, N'Secţia nu are complete active.')
                ELSE
                BEGIN
                    INSERT INTO DosareAlocateComplet (DosarId, CompletId, RecommendedDate) VALUES (@id_dosar, @id_complet, @de_la)
                    INSERT INTO DosareAlocateCompletIstoric (id_dosar, numar_national, numar_dosar, id_departament, id_complet, nume_complet, id_personal)
                    SELECT id_dosar, numar_national, numar_chr, id_departament, @id_complet, @nume_complet, @id_personal FROM Dosar WHERE id_dosar = @id_dosar
                    UPDATE Dosar SET data_repartizare = GETDATE(), complet_responsabil = @id_complet, tip_repartizare = 1, data_recomandata = @de_la
                    WHERE id_dosar = @id_dosar
                    INSERT INTO Dosar_Repartizare_Sedinta (id_departament, id_dosar, id_complet, succes, mesaj)
                    VALUES (@id_departament, @id_dosar, @id_complet, 1, N'Repartizat fără prim termen pe completul ' + @nume_complet
                            + N', termen recomandat ' + CONVERT(varchar(10), @de_la, 103))
                    SET @counter = @counter + 1
                END
            END
            DROP TABLE #sedinte
        END
        FETCH NEXT FROM dosare INTO @id_dosar, @complexitate, @id_tiptermen, @de_la, @pana_la
    END
    CLOSE dosare
    DEALLOCATE dosare
    RETURN 0
END
GO

-- A dossier on a hearing, as the manual assignments list it.
CREATE VIEW v_Sedinta_Dosar_Simplu_Dosar AS
SELECT sd.id_sedinta, s.data, s.ora, s.id_complet, c.nume AS complet, s.id_departament, d.id_dosar, d.numar_national,
       d.numar_chr, d.automat, sd.data_inregistrare
FROM Sedinta_Dosar sd
INNER JOIN Sedinta s ON s.id_sedinta = sd.id_sedinta
INNER JOIN Complet c ON c.id_complet = s.id_complet
INNER JOIN Dosar d ON d.id_dosar = sd.id_dosar
GO

-- The hearing of the panel @id_complet of the department on @data (dd/mm/yyyy), made at @ora when
-- the panel has none that day (@raspuns then says so, else it is empty).
CREATE PROCEDURE Sedinta_Complet_Zi
    @id_complet int,
    @id_departament int,
    @data varchar(10),
    @ora varchar(5),
    @id_sedinta bigint OUTPUT,
    @raspuns varchar(100) OUTPUT
AS
BEGIN
    SET NOCOUNT ON
    DECLARE @zi datetime
    SET @zi = CONVERT(datetime, @data, 103)
    SET @id_sedinta = NULL
    SET @raspuns = ''
    SELECT @id_sedinta = id_sedinta FROM Sedinta WHERE id_complet = @id_complet AND id_departament = @id_departament AND DATEDIFF(day, data, @zi) = 0
    IF @id_sedinta IS NULL
    BEGIN
        INSERT INTO Sedinta (data, id_complet, id_departament, ora) VALUES (@zi, @id_complet, @id_departament, @ora)
        SET @id_sedinta = SCOPE_IDENTITY()
        SET @raspuns = 'A fost creată şedinţa completului din ' + @data + '.'
    END
END
GO

-- Moves the dossier from the hearing @id_sedinta_old to the panel's hearing of @data (dd/mm/yyyy),
-- made at @ora when the panel has none that day, and records why. @raspuns warns of a hearing
-- made and of a day excluded from distribution. Error 50000 when the dossier is not on the old
-- hearing or is already on the new one.
CREATE PROCEDURE Sedinta_Dosar_Complet_Modifica
    @id_sedinta_old bigint,
    @id_dosar bigint,
    @data varchar(10),
    @ora varchar(5),
    @id_complet int,
    @id_departament int,
    @id_personal int,
    @motiv varchar(300),
    @raspuns varchar(100) OUTPUT
AS
BEGIN
    SET NOCOUNT ON
    DECLARE @zi datetime, @id_sedinta bigint
    SET @raspuns = ''
    SET @zi = CONVERT(datetime, @data, 103)
    IF NOT EXISTS (SELECT 1 FROM Sedinta_Dosar WHERE id_sedinta = @id_sedinta_old AND id_dosar = @id_dosar)
    BEGIN
        RAISERROR(N'Dosarul nu se află pe şedinţa aleasă.', 16, 1)
        RETURN 1
    END
    EXEC Sedinta_Complet_Zi @id_complet, @id_departament, @data, @ora, @id_sedinta OUTPUT, @raspuns OUTPUT
    IF @id_sedinta = @id_sedinta_old
    BEGIN
        RAISERROR(N'Dosarul se află deja pe această şedinţă.', 16, 1)
        RETURN 1
    END
    IF EXISTS (SELECT 1 FROM ExcludedDistributionDays WHERE DATEDIFF(day, ExcludedDay, @zi) = 0)
        SET @raspuns = @raspuns + ' Ziua este exclusă de la repartizare.'
    UPDATE Sedinta_Dosar SET id_sedinta = @id_sedinta, data_inregistrare = GETDATE() WHERE id_sedinta = @id_sedinta_old AND id_dosar = @id_dosar
    UPDATE Dosar SET complet_responsabil = @id_complet WHERE id_dosar = @id_dosar
    INSERT INTO Dosar_Repartizare_Sedinta_Istoric (id_dosar, id_departament, id_sedinta, previoushearing, mod_repartizare, id_personal, motiv, actiune)
    VALUES (@id_dosar, @id_departament, @id_sedinta, @id_sedinta_old, 0, @id_personal, @motiv, N'Modificare')
    RETURN 0
END
GO

-- Takes the dossier off the hearing and records why. Error 50000 when it is not on it.
CREATE PROCEDURE Sedinta_Dosar_Complet_Sterge
    @id_dosar bigint,
    @id_sedinta bigint,
    @id_departament int,
    @motiv varchar(300),
    @id_personal int
AS
BEGIN
    SET NOCOUNT ON
    DELETE FROM Sedinta_Dosar WHERE id_sedinta = @id_sedinta AND id_dosar = @id_dosar
    IF @@ROWCOUNT = 0
    BEGIN
        RAISERROR(N'Dosarul nu se află pe şedinţa aleasă.', 16, 1)
        RETURN 1
    END
    INSERT INTO Dosar_Repartizare_Sedinta_Istoric (id_dosar, id_departament, previoushearing, mod_repartizare, id_personal, motiv, actiune)
    VALUES (@id_dosar, @id_departament, @id_sedinta, 0, @id_personal, @motiv, N'Ştergere')
    RETURN 0
END
GO

-- Sends the dossier to the other department that has the fewest dossiers (the lowest id among
-- equals), taking it off its hearing @id_sedinta_old (-1: none) and its panel, and records the
-- move. Error 50000 when the court has no other department.
CREATE PROCEDURE Dosar_Repartizare_Departament_ByIdDosar
    @id_dosar bigint,
    @id_user int,
    @id_sedinta_old bigint,
    @motiv varchar(300),
    @id_departament int OUTPUT,
    @departament_nume varchar(200) OUTPUT
AS
BEGIN
    SET NOCOUNT ON
    DECLARE @sursa int, @numar_national varchar(25)
    SELECT @sursa = id_departament, @numar_national = numar_national FROM Dosar WHERE id_dosar = @id_dosar
    SET @id_departament = NULL
    SELECT TOP 1 @id_departament = dp.id_departament, @departament_nume = dp.nume FROM Departament dp
    WHERE dp.id_departament <> @sursa
    ORDER BY (SELECT COUNT(*) FROM Dosar d WHERE d.id_departament = dp.id_departament), dp.id_departament
    IF @id_departament IS NULL
    BEGIN
        RAISERROR(N'Instanţa nu are altă secţie.', 16, 1)
        RETURN 1
    END
    BEGIN TRANSACTION
    DELETE FROM Sedinta_Dosar WHERE id_dosar = @id_dosar AND id_sedinta = @id_sedinta_old
    DELETE FROM DosareAlocateComplet WHERE DosarId = @id_dosar
    UPDATE Dosar SET id_departament = @id_departament, complet_responsabil = NULL, data_recomandata = NULL WHERE id_dosar = @id_dosar
    INSERT INTO Department_Movement (id_dosar, numar_national, id_departament_sursa, id_departament_destinatie, id_institutie, data, note, id_personal)
    SELECT @id_dosar, @numar_national, @sursa, @id_departament, id, GETDATE(), @motiv, @id_user FROM Institutie WHERE curenta = 1
    INSERT INTO Dosar_Repartizare_Sedinta_Istoric (id_dosar, id_departament, previoushearing, mod_repartizare, id_personal, motiv, detalii, actiune)
    VALUES (@id_dosar, @id_departament, CASE WHEN @id_sedinta_old > 0 THEN @id_sedinta_old END, 0, @id_user, @motiv,
            N'Din secţia ' + (SELECT nume FROM Departament WHERE id_departament = @sursa), N'Repartizare pe secţie')
    COMMIT TRANSACTION
    RETURN 0
END
GO

-- The department distribution of 011 is on (are_modul_repartizare_dosare_sectie = 1).
IF NOT EXISTS (SELECT 1 FROM Master_Config WHERE nume_parametru = 'are_modul_repartizare_dosare_sectie')
    INSERT INTO Master_Config (nume_parametru, tip_valoare, valoare_int, valoare_str, descriere)
    VALUES ('are_modul_repartizare_dosare_sectie', 'int', 1, '1', N'Dosarele se pot repartiza pe secţii (1/0)')
GO
