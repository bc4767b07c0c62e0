-- Nomenclatures and settings of the administration: the file paths (AdminCaleFisiere),
-- the court rooms (sala), the internal locations of the dossier circuit (circuit_intern), the
-- job titles (functie), the local document types (tipdocument_local), the dossier-object
-- nomenclature with its deadline type (obiect; L_TipTermen is in 21_distribution.sql) and the
-- editing periods per matter (AssignEditingPeriodsToMatters). Procedures return 0 on success unless said otherwise.
USE ecris_cdms_2007
GO

-- Folders where the files of the summons (tip 0), communications (1) and documents (2) are kept;
-- citations and communications name theirs by id_cale_fisier (smallint).
CREATE TABLE L_Cale_Fisier (
    id_cale_fisier smallint IDENTITY(1,1) PRIMARY KEY,
    cale_fisier varchar(200) NOT NULL,
    tip int NOT NULL,
    activ int NOT NULL DEFAULT 1
)
GO
CREATE VIEW v_L_Cale_Fisier AS SELECT id_cale_fisier, cale_fisier, tip, activ FROM L_Cale_Fisier
GO
-- The archive database keeps a copy of the paths, so that the files of archived dossiers are found.
USE ecris_cdms_arhiva
GO
CREATE TABLE L_Cale_Fisier (
    id_cale_fisier smallint NOT NULL PRIMARY KEY,
    cale_fisier varchar(200) NOT NULL,
    tip int NOT NULL,
    activ int NOT NULL DEFAULT 1
)
GO
CREATE VIEW v_L_Cale_Fisier AS SELECT id_cale_fisier, cale_fisier, tip, activ FROM L_Cale_Fisier
GO
USE ecris_cdms_2007
GO
-- A NULL @id_cale_fisier adds the path. The path is then copied into the archive database
-- @DBArchiveName; when that fails the path stays saved and @mesaj says why. RETURN 1 when the
-- path to modify does not exist.
CREATE PROCEDURE L_Cale_Fisier_Salveaza
    @id_cale_fisier int,
    @cale_fisier varchar(200),
    @tip int,
    @activ int,
    @mesaj varchar(100) OUTPUT,
    @DBArchiveName varchar(100)
AS
BEGIN
    SET NOCOUNT ON
    DECLARE @sql nvarchar(1000)
    SET @mesaj = ''
    IF @id_cale_fisier IS NULL
    BEGIN
        INSERT INTO L_Cale_Fisier (cale_fisier, tip, activ) VALUES (@cale_fisier, @tip, @activ)
        SET @id_cale_fisier = SCOPE_IDENTITY()
    END
    ELSE
    BEGIN
        UPDATE L_Cale_Fisier SET cale_fisier = @cale_fisier, tip = @tip, activ = @activ WHERE id_cale_fisier = @id_cale_fisier
        IF @@ROWCOUNT = 0 RETURN 1
    END
    IF DB_ID(@DBArchiveName) IS NULL
    BEGIN
        SET @mesaj = 'Calea nu a fost copiată în arhivă: baza de date ' + ISNULL(@DBArchiveName, '') + ' nu există.'
        RETURN 0
    END
    SET @sql = N'DELETE FROM ' + @DBArchiveName + N'.dbo.L_Cale_Fisier WHERE id_cale_fisier = @id; '
             + N'INSERT INTO ' + @DBArchiveName + N'.dbo.L_Cale_Fisier (id_cale_fisier, cale_fisier, tip, activ) VALUES (@id, @cale, @tip, @activ)'
    EXEC sp_executesql @sql, N'@id int, @cale varchar(200), @tip int, @activ int', @id_cale_fisier, @cale_fisier, @tip, @activ
    RETURN 0
END
GO
-- Deletes the path here and in the archive database. RETURN 1 when it does not exist.
CREATE PROCEDURE L_Cale_Fisier_Sterge
    @id_cale_fisier int,
    @DBArchiveName varchar(100)
AS
BEGIN
    SET NOCOUNT ON
    DECLARE @sql nvarchar(500)
    DELETE FROM L_Cale_Fisier WHERE id_cale_fisier = @id_cale_fisier
    IF @@ROWCOUNT = 0 RETURN 1
    IF DB_ID(@DBArchiveName) IS NOT NULL
    BEGIN
        SET @sql = N'DELETE FROM ' + @DBArchiveName + N'.dbo.L_Cale_Fisier WHERE id_cale_fisier = @id'
        EXEC sp_executesql @sql, N'@id int', @id_cale_fisier
    END
    RETURN 0
END
GO

-- Court rooms, each of a department or of none; SalaNumber is the number written on the door.
CREATE TABLE L_Sala (
    SalaId int IDENTITY(1,1) PRIMARY KEY,
    nume varchar(50) NOT NULL,
    activ tinyint NOT NULL DEFAULT 1,
    DepartmentId int NULL,
    SalaNumber varchar(50) NULL
)
GO
CREATE VIEW v_L_Sala AS SELECT SalaId, nume, activ, DepartmentId, SalaNumber FROM L_Sala
GO
-- @actiune: 'A' adds, 'M' modifies, 'S' deletes the room. @iErrorCode: 0 done, -1 the parameters
-- do not fit the action (no name to add or modify, no room id to modify or delete, another
-- action), 1 the room does not exist.
CREATE PROCEDURE L_Sala_AdaugaModificaSterge
    @SalaId int = NULL,
    @nume varchar(50) = NULL,
    @activ tinyint = NULL,
    @DepartmentId int = NULL,
    @SalaNumber varchar(50) = NULL,
    @actiune char(1),
    @iErrorCode int OUTPUT
AS
BEGIN
    SET NOCOUNT ON
    SET @iErrorCode = 0
    IF @actiune NOT IN ('A', 'M', 'S') OR (@actiune IN ('A', 'M') AND LTRIM(RTRIM(ISNULL(@nume, ''))) = '')
       OR (@actiune IN ('M', 'S') AND @SalaId IS NULL)
    BEGIN
        SET @iErrorCode = -1
        RETURN
    END
    IF @actiune = 'A'
        INSERT INTO L_Sala (nume, activ, DepartmentId, SalaNumber) VALUES (@nume, ISNULL(@activ, 1), @DepartmentId, @SalaNumber)
    ELSE IF @actiune = 'M'
    BEGIN
        UPDATE L_Sala SET nume = @nume, activ = ISNULL(@activ, activ), DepartmentId = @DepartmentId, SalaNumber = @SalaNumber WHERE SalaId = @SalaId
        IF @@ROWCOUNT = 0 SET @iErrorCode = 1
    END
    ELSE
    BEGIN
        DELETE FROM L_Sala WHERE SalaId = @SalaId
        IF @@ROWCOUNT = 0 SET @iErrorCode = 1
    END
END
GO

-- Internal locations (offices) a dossier passes through inside the court.
CREATE TABLE Locatie_Intern (
    id_locatie_intern int IDENTITY(1,1) PRIMARY KEY,
    nume varchar(100) NOT NULL
)
GO
CREATE VIEW v_Locatie_Intern AS SELECT id_locatie_intern, nume FROM Locatie_Intern
GO
-- A NULL @id_locatie_intern adds the location. RETURN 1 when the name is empty or another
-- location's, 2 when the location to modify does not exist.
CREATE PROCEDURE Locatie_Intern_Salveaza
    @id_locatie_intern int,
    @nume varchar(100)
AS
BEGIN
    SET NOCOUNT ON
    IF LTRIM(RTRIM(ISNULL(@nume, ''))) = ''
       OR EXISTS (SELECT 1 FROM Locatie_Intern WHERE nume = @nume AND id_locatie_intern <> ISNULL(@id_locatie_intern, 0))
        RETURN 1
    IF @id_locatie_intern IS NULL
        INSERT INTO Locatie_Intern (nume) VALUES (@nume)
    ELSE
    BEGIN
        UPDATE Locatie_Intern SET nume = @nume WHERE id_locatie_intern = @id_locatie_intern
        IF @@ROWCOUNT = 0 RETURN 2
    END
    RETURN 0
END
GO
-- RETURN 1 when the location does not exist.
CREATE PROCEDURE Locatie_Intern_Sterge
    @id_locatie_intern int
AS
BEGIN
    SET NOCOUNT ON
    DELETE FROM Locatie_Intern WHERE id_locatie_intern = @id_locatie_intern
    IF @@ROWCOUNT = 0 RETURN 1
    RETURN 0
END
GO

-- Job titles (L_Functie, 10_start.sql). A NULL @id_functie adds one under the next free id.
-- RETURN 1 when the name is another job title's, 2 when the one to modify does not exist.
CREATE PROCEDURE L_Functie_Salveaza
    @id_functie int,
    @nume varchar(100),
    @in_complet bit
AS
BEGIN
    SET NOCOUNT ON
    IF EXISTS (SELECT 1 FROM L_Functie WHERE nume = @nume AND id_functie <> ISNULL(@id_functie, 0))
        RETURN 1
    IF @id_functie IS NULL
        INSERT INTO L_Functie (id_functie, nume, in_complet)
        SELECT ISNULL(MAX(id_functie), 0) + 1, @nume, @in_complet FROM L_Functie
    ELSE
    BEGIN
        UPDATE L_Functie SET nume = @nume, in_complet = @in_complet WHERE id_functie = @id_functie
        IF @@ROWCOUNT = 0 RETURN 2
    END
    RETURN 0
END
GO
-- RETURN 1 when staff hold the job title, 2 when it does not exist.
CREATE PROCEDURE L_Functie_Sterge
    @id_functie int
AS
BEGIN
    SET NOCOUNT ON
    IF EXISTS (SELECT 1 FROM Personal WHERE id_functie = @id_functie) RETURN 1
    DELETE FROM L_Functie WHERE id_functie = @id_functie
    IF @@ROWCOUNT = 0 RETURN 2
    RETURN 0
END
GO

-- Document types (N_TipDocument, 10_start.sql) with the columns the nomenclature controller
-- reads: the template file (cale_fisier, under the site root), the flags of the document
-- lists, the court of a local type (id_institutie) and the filters (filtru4 '|INCHEIERE|' for a
-- conclusion).
ALTER TABLE N_TipDocument ADD
    cale_fisier varchar(200) NULL,
    necesita_confirmare bit NULL,
    id_tipcategoriecaz int NULL,
    tip_petitie bit NULL,
    tip_in_dosar bit NULL,
    tip_cerere bit NULL,
    tip_genereaza_dosar bit NULL,
    id_institutie int NULL,
    filtru_rezervat varchar(50) NULL,
    filtru4 varchar(200) NULL
GO
ALTER VIEW v_N_TipDocument AS
SELECT id, nume, activ, incoming, outgoing, se_editeaza, inchide_dosar, cale_fisier, necesita_confirmare,
       id_tipcategoriecaz, tip_petitie, tip_in_dosar, tip_cerere, tip_genereaza_dosar, id_institutie, filtru_rezervat, filtru4
FROM N_TipDocument
GO
-- The document types the court itself defined (tipdocument_local.aspx).
CREATE VIEW v_N_TipDocument_Local AS
SELECT t.id, t.nume, t.cale_fisier, t.activ, t.se_editeaza, t.incoming, t.outgoing
FROM N_TipDocument t INNER JOIN Institutie i ON i.id = t.id_institutie AND i.curenta = 1
GO
-- RETURNs the new type's id (the next free one), -1 when the name is empty or taken.
CREATE PROCEDURE N_TipDocument_Adauga
    @nume nvarchar(200),
    @cale_fisier varchar(200),
    @se_editeaza bit,
    @tip_incheiere bit,
    @necesita_confirmare bit,
    @tip_petitie bit,
    @tip_in_dosar bit,
    @tip_cerere bit,
    @id_institutie int,
    @active tinyint,
    @incoming bit,
    @outgoing bit
AS
BEGIN
    SET NOCOUNT ON
    DECLARE @id int
    IF LTRIM(RTRIM(ISNULL(@nume, ''))) = '' OR EXISTS (SELECT 1 FROM N_TipDocument WHERE nume = @nume) RETURN -1
    SELECT @id = ISNULL(MAX(id), 0) + 1 FROM N_TipDocument
    INSERT INTO N_TipDocument (id, nume, activ, incoming, outgoing, se_editeaza, cale_fisier, necesita_confirmare, tip_petitie,
                               tip_in_dosar, tip_cerere, id_institutie, filtru4)
    VALUES (@id, @nume, ISNULL(@active, 1), ISNULL(@incoming, 0), ISNULL(@outgoing, 0), ISNULL(@se_editeaza, 0), NULLIF(@cale_fisier, ''),
            @necesita_confirmare, @tip_petitie, @tip_in_dosar, @tip_cerere, @id_institutie,
            CASE WHEN @tip_incheiere = 1 THEN '|INCHEIERE|' END)
    RETURN @id
END
GO
-- RETURN 1 when the name is another type's, 2 when the type does not exist.
CREATE PROCEDURE N_TipDocument_Modifica
    @id int,
    @nume nvarchar(200),
    @cale_fisier varchar(200),
    @se_editeaza bit,
    @tip_incheiere bit,
    @necesita_confirmare bit,
    @tip_petitie bit,
    @tip_in_dosar bit,
    @tip_cerere bit,
    @id_institutie int,
    @active tinyint,
    @incoming bit,
    @outgoing bit
AS
BEGIN
    SET NOCOUNT ON
    IF EXISTS (SELECT 1 FROM N_TipDocument WHERE nume = @nume AND id <> @id) RETURN 1
    UPDATE N_TipDocument
    SET nume = @nume, activ = ISNULL(@active, activ), incoming = ISNULL(@incoming, 0), outgoing = ISNULL(@outgoing, 0),
        se_editeaza = ISNULL(@se_editeaza, 0), cale_fisier = NULLIF(@cale_fisier, ''), necesita_confirmare = @necesita_confirmare,
        tip_petitie = @tip_petitie, tip_in_dosar = @tip_in_dosar, tip_cerere = @tip_cerere, id_institutie = @id_institutie,
        filtru4 = CASE WHEN @tip_incheiere = 1 THEN '|INCHEIERE|' END
    WHERE id = @id
    IF @@ROWCOUNT = 0 RETURN 2
    RETURN 0
END
GO
-- RETURN 1 when documents of the type exist, 2 when the type does not exist.
CREATE PROCEDURE N_TipDocument_Sterge
    @id int
AS
BEGIN
    SET NOCOUNT ON
    IF EXISTS (SELECT 1 FROM Document WHERE id_tipdocument = @id) RETURN 1
    DELETE FROM N_TipDocument WHERE id = @id
    IF @@ROWCOUNT = 0 RETURN 2
    RETURN 0
END
GO

-- The dossier objects (N_TipObiectDosar, 14_main.sql) with their deadline type, archiving
-- period in years (0: permanent), complexity and whether they are a contravention.
ALTER TABLE N_TipObiectDosar ADD
    id_tiptermen int NULL,
    perioda_archivare int NULL,
    complexitate int NULL,
    IsContraventional bit NOT NULL DEFAULT 0
GO
CREATE VIEW v_N_TipObiectDosarComplet AS
SELECT o.id_tipobiectdosar, o.denumire, o.id_tipcategoriecaz, c.nume AS tipcategoriecaz, o.complexitate, o.id_tiptermen,
       t.tiptermen, t.zile_stop, o.perioda_archivare, o.IsContraventional, o.activ
FROM N_TipObiectDosar o
LEFT OUTER JOIN N_TipCategorieCaz c ON c.id = o.id_tipcategoriecaz
LEFT OUTER JOIN L_TipTermen t ON t.id_tiptermen = o.id_tiptermen
GO
-- NULL @id_tiptermen or @perioda_arhivare clear them. RETURN 1 when the object does not exist.
CREATE PROCEDURE N_TipObiectDosar_Modifica
    @id_tipobiectdosar int,
    @id_tiptermen int,
    @perioda_arhivare int
AS
BEGIN
    SET NOCOUNT ON
    UPDATE N_TipObiectDosar SET id_tiptermen = @id_tiptermen, perioda_archivare = @perioda_arhivare
    WHERE id_tipobiectdosar = @id_tipobiectdosar
    IF @@ROWCOUNT = 0 RETURN 1
    RETURN 0
END
GO

-- Every matter x procedural stage x main object of that matter, with the legal period for
-- drafting its documents (NoOfDays, PeriodOfTimeForEditing in 14_main.sql) when one is assigned.
-- id is the matter's id.
CREATE VIEW v_PeriodOfTimeForEditing AS
SELECT c.id, c.nume AS matter, s.id AS TipStadiuProcesualId, s.nume AS Stadiu, o.id_tipobiectdosar AS TipObiectDosarID,
       o.denumire AS Obiect, p.NoOfDays, p.activ
FROM N_TipCategorieCaz c
CROSS JOIN N_TipStadiuProcesual s
INNER JOIN N_TipObiectDosar o ON o.id_tipcategoriecaz = c.id
LEFT OUTER JOIN PeriodOfTimeForEditing p ON p.TipCategorieCazID = c.id AND p.TipStadiuProcesualId = s.id AND p.TipObiectDosarID = o.id_tipobiectdosar
GO
-- Assigns the legal period for drafting (days) to a matter, stage and main object, or changes
-- the one assigned. @iErrorCode: 0 done, 1 the object is not of the matter.
CREATE PROCEDURE N_TipCategorieCaz_Modifica
    @TipCategorieCazID int,
    @TipStadiuProcesualId int,
    @TipObiectDosarId int,
    @NoOfDays int,
    @iErrorCode int OUTPUT
AS
BEGIN
    SET NOCOUNT ON
    SET @iErrorCode = 0
    IF NOT EXISTS (SELECT 1 FROM N_TipObiectDosar WHERE id_tipobiectdosar = @TipObiectDosarId AND id_tipcategoriecaz = @TipCategorieCazID)
    BEGIN
        SET @iErrorCode = 1
        RETURN
    END
    UPDATE PeriodOfTimeForEditing SET NoOfDays = @NoOfDays, activ = 1
    WHERE TipCategorieCazID = @TipCategorieCazID AND TipStadiuProcesualId = @TipStadiuProcesualId AND TipObiectDosarID = @TipObiectDosarId
    IF @@ROWCOUNT = 0
        INSERT INTO PeriodOfTimeForEditing (TipCategorieCazID, TipStadiuProcesualId, TipObiectDosarID, NoOfDays)
        VALUES (@TipCategorieCazID, @TipStadiuProcesualId, @TipObiectDosarId, @NoOfDays)
END
GO

-- Seed: a room and the registry and archive of the internal circuit.
INSERT INTO L_Sala (nume, activ, DepartmentId, SalaNumber) VALUES ('Sala 1', 1, 1, '1')
GO
INSERT INTO Locatie_Intern (nume) VALUES ('Registratură'), ('Arhivă')
GO
