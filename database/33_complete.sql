-- Objects of the court panels of a department (complete2.aspx, 003): what a panel takes (hour,
-- the most new dossiers and complexity of one hearing, the complexity of the dossiers waiting
-- without a first hearing, urgent dossiers, dossiers with minors/arrested, the stages, objects
-- and persons alerted), its vacation periods and the date it is available from; the matters of a
-- department that bound the objects offered.
USE ecris_cdms_2007
GO

-- The matters (N_TipCategorieCaz) a department judges (Departament.tipcategoriecaz,
-- 27_transfer.sql), as |1|2|: the objects a panel is offered are of these.
UPDATE Departament SET tipcategoriecaz = '|2|' WHERE nume = N'Secţia I civilă'
UPDATE Departament SET tipcategoriecaz = '|1|' WHERE nume = N'Secţia penală'
GO

-- minori_arestati: the kinds of dossiers the panel takes (|1|3|: with minors, with arrested,
-- criminal prosecution, preliminary chamber; |0|: any); OROperator: one of them is enough (else
-- all); Exclusivity: it takes only those. The day a panel takes new dossiers from is its
-- data_disponibil (24_admin_users.sql).
ALTER TABLE Complet ADD
    ora varchar(5) NULL,
    numar_dosare int NULL,
    complexitate_premergatoare int NULL,
    urgenta bit NOT NULL DEFAULT 0,
    id_presedinte int NULL,
    minori_arestati varchar(20) NULL,
    minori_arestatiOROperator bit NOT NULL DEFAULT 1,
    minori_arestatiExclusivity bit NOT NULL DEFAULT 0,
    ExcludeFromJudgedDossierDistribution bit NOT NULL DEFAULT 0,
    componenta_lege_207_2018 bit NOT NULL DEFAULT 0,
    ISSpecialPanel bit NOT NULL DEFAULT 0
GO
CREATE TABLE Complet_TipStadiuProcesual (id_complet int NOT NULL, id_tipstadiuprocesual int NOT NULL)
GO
CREATE VIEW v_Complet_TipStadiuProcesual AS
SELECT c.id_complet, c.id_tipstadiuprocesual, s.nume AS tipstadiuprocesual
FROM Complet_TipStadiuProcesual c INNER JOIN N_TipStadiuProcesual s ON s.id = c.id_tipstadiuprocesual
GO
CREATE TABLE Complet_TipObiectDosar (id_complet int NOT NULL, id_tipobiectdosar int NOT NULL)
GO
CREATE VIEW v_Complet_TipObiectDosar AS
SELECT c.id_complet, c.id_tipobiectdosar, o.denumire AS tipobiectdosar
FROM Complet_TipObiectDosar c INNER JOIN N_TipObiectDosar o ON o.id_tipobiectdosar = c.id_tipobiectdosar
GO
-- The persons alerted of the dossiers of the panel.
CREATE TABLE Complet_PersoaneAlertabile (CompletId int NOT NULL, PersoanaId int NOT NULL)
GO
-- Periods the panel does not sit (both days included).
CREATE TABLE Complet_Vacanta (
    id_complet_vacanta int IDENTITY(1,1) PRIMARY KEY,
    id_complet int NOT NULL,
    data_start datetime NOT NULL,
    data_end datetime NOT NULL
)
GO
CREATE VIEW v_Complet_Vacanta AS SELECT id_complet_vacanta, id_complet, data_start, data_end FROM Complet_Vacanta
GO
-- The panels as complete2.aspx lists (PageBase.lst_complete) and loads them; activ as a number,
-- which the list compares with 1.
CREATE VIEW v_Complet_Administrare AS
SELECT c.id_complet, c.nume, c.ora, c.id_departament, d.nume AS departament, c.numar_dosare, c.complexitate_cumulata,
       c.complexitate_premergatoare, c.urgenta, c.minori_arestati, c.minori_arestatiOROperator, c.minori_arestatiExclusivity,
       CAST(c.activ AS int) AS activ, c.ExcludeFromJudgedDossierDistribution, c.ISSpecialPanel, c.id_presedinte,
       c.componenta_lege_207_2018, c.data_disponibil
FROM Complet c INNER JOIN Departament d ON d.id_departament = c.id_departament
GO

-- Adds (@id_complet NULL) or modifies a panel; the stages, objects and persons come as the ids
-- the form's lists post ("1, 3"). Refused when another panel of the department has the name.
CREATE PROCEDURE Complet_Salveaza
    @id_complet int,
    @nume varchar(50),
    @ora varchar(5),
    @id_departament int,
    @urgenta bit,
    @complexitate_cumulata int,
    @complexitate_premergatoare int,
    @numar_dosare int,
    @id_presedinte int,
    @minori_arestati varchar(20),
    @stadiiprocesuale varchar(500),
    @obiectedosare varchar(7000),
    @persoanealertabile varchar(7000),
    @activ smallint,
    @minori_arestatiOROperator bit,
    @minori_arestatiExclusivity bit,
    @ExcludeFromJudgedDossierDistribution bit,
    @componenta_lege_207_2018 bit,
    @ISSpecialPanel bit
AS
BEGIN
    SET NOCOUNT ON
    IF EXISTS (SELECT 1 FROM Complet WHERE id_departament = @id_departament AND nume = @nume AND id_complet <> ISNULL(@id_complet, 0))
    BEGIN
        RAISERROR(N'Există deja un complet cu acest nume în secţie.', 16, 1)
        RETURN 1
    END
    IF @id_complet IS NULL
    BEGIN
        INSERT INTO Complet (nume, id_departament, activ) VALUES (@nume, @id_departament, 1)
        SET @id_complet = SCOPE_IDENTITY()
    END
    UPDATE Complet
    SET nume = @nume, ora = @ora, urgenta = ISNULL(@urgenta, 0), complexitate_cumulata = @complexitate_cumulata,
        complexitate_premergatoare = @complexitate_premergatoare, numar_dosare = @numar_dosare, id_presedinte = NULLIF(@id_presedinte, 0),
        minori_arestati = @minori_arestati, activ = CASE WHEN ISNULL(@activ, 1) = 0 THEN 0 ELSE 1 END,
        minori_arestatiOROperator = ISNULL(@minori_arestatiOROperator, 1), minori_arestatiExclusivity = ISNULL(@minori_arestatiExclusivity, 0),
        ExcludeFromJudgedDossierDistribution = ISNULL(@ExcludeFromJudgedDossierDistribution, 0),
        componenta_lege_207_2018 = ISNULL(@componenta_lege_207_2018, 0), ISSpecialPanel = ISNULL(@ISSpecialPanel, 0)
    WHERE id_complet = @id_complet
    SET @stadiiprocesuale = ',' + REPLACE(ISNULL(@stadiiprocesuale, ''), ' ', '') + ','
    SET @obiectedosare = ',' + REPLACE(ISNULL(@obiectedosare, ''), ' ', '') + ','
    SET @persoanealertabile = ',' + REPLACE(ISNULL(@persoanealertabile, ''), ' ', '') + ','
    DELETE FROM Complet_TipStadiuProcesual WHERE id_complet = @id_complet
    INSERT INTO Complet_TipStadiuProcesual (id_complet, id_tipstadiuprocesual)
    SELECT @id_complet, id FROM N_TipStadiuProcesual WHERE CHARINDEX(',' + CAST(id AS varchar(10)) + ',', @stadiiprocesuale) > 0
    DELETE FROM Complet_TipObiectDosar WHERE id_complet = @id_complet
    INSERT INTO Complet_TipObiectDosar (id_complet, id_tipobiectdosar)
    SELECT @id_complet, id_tipobiectdosar FROM N_TipObiectDosar WHERE CHARINDEX(',' + CAST(id_tipobiectdosar AS varchar(10)) + ',', @obiectedosare) > 0
    DELETE FROM Complet_PersoaneAlertabile WHERE CompletId = @id_complet
    INSERT INTO Complet_PersoaneAlertabile (CompletId, PersoanaId)
    SELECT @id_complet, id_personal FROM Personal WHERE CHARINDEX(',' + CAST(id_personal AS varchar(10)) + ',', @persoanealertabile) > 0
    RETURN 0
END
GO
-- Refused while the panel has hearings or dossiers allocated to it.
CREATE PROCEDURE Complet_Sterge
    @id_complet int
AS
BEGIN
    SET NOCOUNT ON
    IF EXISTS (SELECT 1 FROM Sedinta WHERE id_complet = @id_complet) OR EXISTS (SELECT 1 FROM DosareAlocateComplet WHERE CompletId = @id_complet)
    BEGIN
        RAISERROR(N'Completul are şedinţe sau dosare alocate.', 16, 1)
        RETURN 1
    END
    DELETE FROM Complet_TipStadiuProcesual WHERE id_complet = @id_complet
    DELETE FROM Complet_TipObiectDosar WHERE id_complet = @id_complet
    DELETE FROM Complet_PersoaneAlertabile WHERE CompletId = @id_complet
    DELETE FROM Complet_Vacanta WHERE id_complet = @id_complet
    DELETE FROM Complet WHERE id_complet = @id_complet
    RETURN 0
END
GO
-- Refused when the period overlaps another of the panel.
CREATE PROCEDURE Complet_Vacanta_Adauga
    @id_complet int,
    @data_start smalldatetime,
    @data_end smalldatetime
AS
BEGIN
    SET NOCOUNT ON
    IF EXISTS (SELECT 1 FROM Complet_Vacanta WHERE id_complet = @id_complet AND data_start <= @data_end AND data_end >= @data_start)
    BEGIN
        RAISERROR(N'Perioada se suprapune cu o alta a completului.', 16, 1)
        RETURN 1
    END
    INSERT INTO Complet_Vacanta (id_complet, data_start, data_end) VALUES (@id_complet, @data_start, @data_end)
    RETURN 0
END
GO
CREATE PROCEDURE Complet_Vacanta_Sterge
    @id_complet_vacanta varchar(500)
AS
BEGIN
    SET NOCOUNT ON
    DELETE FROM Complet_Vacanta WHERE id_complet_vacanta = CAST(@id_complet_vacanta AS int)
    RETURN 0
END
GO
-- The panel's availability: the day it takes new dossiers from (its data_disponibil, today at
-- the earliest, moved past the vacation periods it falls in), kept in data_disponibil and given
-- as dd/mm/yyyy; and its periods not over yet (dd/mm/yyyy - dd/mm/yyyy; ...), empty when none.
CREATE PROCEDURE ResetCompletData_RefreshStatus
    @id_complet int,
    @date_pauza varchar(2000) OUTPUT,
    @data_disponibil varchar(20) OUTPUT
AS
BEGIN
    SET NOCOUNT ON
    DECLARE @azi datetime, @zi datetime, @sfarsit datetime
    SET @azi = CONVERT(datetime, CONVERT(varchar(10), GETDATE(), 120), 120)
    SELECT @zi = data_disponibil FROM Complet WHERE id_complet = @id_complet
    IF @zi IS NULL OR @zi < @azi SET @zi = @azi
    SELECT @sfarsit = MAX(data_end) FROM Complet_Vacanta WHERE id_complet = @id_complet AND data_start <= @zi AND data_end >= @zi
    WHILE @sfarsit IS NOT NULL
    BEGIN
        SET @zi = DATEADD(day, 1, @sfarsit)
        SET @sfarsit = NULL
        SELECT @sfarsit = MAX(data_end) FROM Complet_Vacanta WHERE id_complet = @id_complet AND data_start <= @zi AND data_end >= @zi
    END
    UPDATE Complet SET data_disponibil = @zi WHERE id_complet = @id_complet
    SET @data_disponibil = CONVERT(varchar(10), @zi, 103)
    SET @date_pauza = ISNULL(STUFF((SELECT '; ' + CONVERT(varchar(10), data_start, 103) + ' - ' + CONVERT(varchar(10), data_end, 103)
                                    FROM Complet_Vacanta WHERE id_complet = @id_complet AND data_end >= @azi
                                    ORDER BY data_start FOR XML PATH('')), 1, 2, ''), '')
    RETURN 0
END
GO
-- The panel takes new dossiers from today again.
CREATE PROCEDURE ResetCompletData_ResetDataDisponibila
    @id_complet int
AS
BEGIN
    SET NOCOUNT ON
    UPDATE Complet SET data_disponibil = NULL WHERE id_complet = @id_complet
    RETURN 0
END
GO
