-- Objects of the administration's logs and settings: the log of deleted
-- secondary objects of dossiers (logofsecondaryobjectdeletions.aspx), the archive of the operation
-- log (log.aspx, log_users.aspx), the info kiosk's competences (InfoKiosk/Competences.aspx), the
-- configuration of the backup (Backup.aspx) and the permission groups' editor (grup_permisiuni.aspx).
USE ecris_cdms_2007
GO

-- One row per secondary object (an object type other than the main one) deleted from a dossier,
-- with the dossier's complexity before and after, the time, the user and his address.
CREATE TABLE SecondaryObjectsDeletionLog (
    SecondaryObjectsDeletionLogId int IDENTITY(1,1) PRIMARY KEY,
    DossierId bigint NOT NULL,
    TipObiectDosar int NOT NULL,
    ComplexityOfDossierBefore decimal(10,2) NULL,
    ComplexityOfDossierAfter decimal(10,2) NULL,
    DeletionTime datetime NOT NULL DEFAULT GETDATE(),
    userID int NULL,
    userName nvarchar(101) NULL,
    ip varchar(50) NULL
)
GO
CREATE VIEW v_SecondaryObjectsDeletionLog AS
SELECT SecondaryObjectsDeletionLogId, DossierId, TipObiectDosar, ComplexityOfDossierBefore, ComplexityOfDossierAfter,
       DeletionTime, userID, userName, ip
FROM SecondaryObjectsDeletionLog
GO

-- The backup (Backup.aspx) writes ecris_cdms_2007_<yyyyMMddHHmm>.bak and Ecris_Log_<...>.bak into
-- db_backup_location, joined to the file name as it stands (so it ends with a separator); a
-- relative folder is the server's default backup folder's (the checkout here), the page checks it
-- from its own working folder (also the checkout). db_backup_password protects the media set.
INSERT INTO Master_Config (nume_parametru, tip_valoare, valoare_str, descriere) VALUES
('db_backup_location', 'varchar', '.run/backup/', N'Folderul copiilor de siguranţă (se termină cu separatorul)'),
('db_backup_password', 'varchar', '', N'Parola copiilor de siguranţă')
GO

-- The operation log's archive: SyncronizeLog moves the entries of the months before the last
-- twelve from LogCdms into one table a month, LogCdmsYYYYMM (made with LogCdms's columns when
-- missing), and notes the time of the move in ArchiveInfo. The log pages search LogCdms for the
-- last year and an archived month in its table.
USE ecris_log
GO
CREATE TABLE dbo.ArchiveInfo (
    id int IDENTITY(1,1) PRIMARY KEY,
    last_date datetime NOT NULL
)
GO
CREATE PROCEDURE dbo.SyncronizeLog
AS
BEGIN
    SET NOCOUNT ON
    DECLARE @limit datetime, @month varchar(6), @sql nvarchar(2000)
    SET @limit = DATEADD(month, -12, CONVERT(datetime, CONVERT(varchar(6), GETDATE(), 112) + '01', 112))
    WHILE EXISTS (SELECT 1 FROM dbo.LogCdms WHERE data < @limit)
    BEGIN
        SELECT @month = CONVERT(varchar(6), MIN(data), 112) FROM dbo.LogCdms WHERE data < @limit
        IF OBJECT_ID('ecris_log.dbo.LogCdms' + @month, 'U') IS NULL
        BEGIN
            SET @sql = N'CREATE TABLE dbo.LogCdms' + @month + N' (id bigint NOT NULL PRIMARY KEY, data datetime NOT NULL, '
                + N'id_sesiune bigint NULL, id_department int NULL, id_utilizator int NULL, id_local_interfaces int NULL, '
                + N'id_dosar bigint NULL, ip varchar(16) NULL, metoda varchar(4) NULL, actiune varchar(1) NULL, '
                + N'date varchar(max) NULL, autorizare bit NULL, mesaj varchar(500) NULL)'
            EXEC (@sql)
        END
        SET @sql = N'INSERT INTO dbo.LogCdms' + @month + N' (id, data, id_sesiune, id_department, id_utilizator, id_local_interfaces, id_dosar, ip, metoda, actiune, date, autorizare, mesaj) '
            + N'SELECT id, data, id_sesiune, id_department, id_utilizator, id_local_interfaces, id_dosar, ip, metoda, actiune, date, autorizare, mesaj '
            + N'FROM dbo.LogCdms WHERE CONVERT(varchar(6), data, 112) = ''' + @month + N''''
        EXEC (@sql)
        DELETE FROM dbo.LogCdms WHERE CONVERT(varchar(6), data, 112) = @month
    END
    INSERT INTO dbo.ArchiveInfo (last_date) VALUES (GETDATE())
END
GO

-- The info kiosk's competences (database of InfoKioskConnectionString): listed through
-- v_Competenta; uspCompetenta_Save adds one (NULL @id) or changes that one, uspCompetenta_Delete
-- removes it.
USE ecris_infokiosk
GO
CREATE TABLE dbo.Competenta (
    id_competenta int IDENTITY(1,1) NOT NULL CONSTRAINT PK_Competenta PRIMARY KEY,
    nume nvarchar(250) NOT NULL,
    descriere nvarchar(1000) NULL
)
GO
CREATE VIEW dbo.v_Competenta
AS
SELECT id_competenta, nume, descriere FROM dbo.Competenta
GO
CREATE PROCEDURE dbo.uspCompetenta_Save
    @id int = NULL,
    @name nvarchar(250),
    @description nvarchar(1000)
AS
BEGIN
    SET NOCOUNT ON
    IF @id IS NULL
    BEGIN
        INSERT INTO dbo.Competenta (nume, descriere) VALUES (@name, @description)
        RETURN SCOPE_IDENTITY()
    END
    UPDATE dbo.Competenta SET nume = @name, descriere = @description WHERE id_competenta = @id
    IF @@ROWCOUNT = 0
        RAISERROR('Competenţa %d nu există.', 16, 1, @id)
    RETURN @id
END
GO
CREATE PROCEDURE dbo.uspCompetenta_Delete
    @id int
AS
BEGIN
    SET NOCOUNT ON
    DELETE FROM dbo.Competenta WHERE id_competenta = @id
END
GO

-- The permission groups' editor (grup_permisiuni.aspx). Grup_Salveaza adds a group (a NULL
-- @id_grup, given back) or renames and describes one: RETURN 1 when another group has the name.
USE ecris_cdms_2007
GO
CREATE PROCEDURE Grup_Salveaza
    @id_grup int OUTPUT,
    @nume_grup nvarchar(100),
    @descriere nvarchar(1000)
AS
BEGIN
    SET NOCOUNT ON
    IF EXISTS (SELECT 1 FROM local_groups WHERE nume_grup = @nume_grup AND id <> ISNULL(@id_grup, 0))
        RETURN 1
    IF @id_grup IS NULL
    BEGIN
        INSERT INTO local_groups (nume_grup, descriere) VALUES (@nume_grup, @descriere)
        SET @id_grup = SCOPE_IDENTITY()
        RETURN 0
    END
    UPDATE local_groups SET nume_grup = @nume_grup, descriere = @descriere WHERE id = @id_grup
    IF @@ROWCOUNT = 0 RETURN 2
    RETURN 0
END
GO
-- The rights (letters of CAMST) of a group on an interface; none take the interface from the group.
CREATE PROCEDURE Grup_Interfata_Salveaza
    @id_grup int,
    @id_interface int,
    @permisiuni varchar(10)
AS
BEGIN
    SET NOCOUNT ON
    DELETE FROM local_groups_interfaces WHERE id_grup = @id_grup AND id_interface = @id_interface
    IF ISNULL(@permisiuni, '') <> '' AND EXISTS (SELECT 1 FROM local_interfaces WHERE id = @id_interface)
        INSERT INTO local_groups_interfaces (id_grup, id_interface, permisiuni) VALUES (@id_grup, @id_interface, @permisiuni)
    RETURN 0
END
GO
-- Gives a person the group in a department (his own for 0); his configuration there, by groups
-- (model 0), is made when missing. RETURN 1 without a department.
CREATE PROCEDURE Grup_Utilizator_Adauga
    @id_grup int,
    @id_personal int,
    @id_departament int
AS
BEGIN
    SET NOCOUNT ON
    DECLARE @id_cfg int
    IF ISNULL(@id_departament, 0) = 0
        SELECT @id_departament = id_departament FROM Personal WHERE id_personal = @id_personal
    IF NOT EXISTS (SELECT 1 FROM Departament WHERE id_departament = @id_departament)
        RETURN 1
    SELECT @id_cfg = id FROM local_personal_cfg WHERE id_personal = @id_personal AND id_departament = @id_departament
    IF @id_cfg IS NULL
    BEGIN
        INSERT INTO local_personal_cfg (id_personal, id_departament, model) VALUES (@id_personal, @id_departament, 0)
        SET @id_cfg = SCOPE_IDENTITY()
    END
    IF NOT EXISTS (SELECT 1 FROM local_personal_groups WHERE id_personal_cfg = @id_cfg AND id_grup = @id_grup)
        INSERT INTO local_personal_groups (id_personal_cfg, id_grup) VALUES (@id_cfg, @id_grup)
    RETURN 0
END
GO
-- The interfaces of each group with their rights (the list of groups counts them).
CREATE VIEW v_Local_Groups_Interfaces_Local_Interfaces AS
SELECT gi.id_grup, gi.id_interface, gi.permisiuni, li.nume, li.fisiere_asoc, li.admin
FROM local_groups_interfaces gi
INNER JOIN local_interfaces li ON li.id = gi.id_interface
GO

-- The reset of the panels' date (reset_data_complet.aspx): a panel takes new dossiers at
-- distribution from its data_disponibil on (NULL: from today). ResetCompletData_Get lists the
-- active panels with that date and their hearings and dossiers of the next @numDays days.
ALTER TABLE Complet ADD data_disponibil datetime NULL
GO
CREATE PROCEDURE ResetCompletData_Get
    @numDays int
AS
BEGIN
    SET NOCOUNT ON
    DECLARE @azi datetime
    SET @azi = CONVERT(datetime, CONVERT(varchar(10), GETDATE(), 120), 120)
    SELECT c.id_complet, c.nume AS complet, d.nume AS departament,
           CONVERT(varchar(10), CASE WHEN c.data_disponibil > @azi THEN c.data_disponibil ELSE @azi END, 103) AS data_disponibil,
           (SELECT COUNT(*) FROM Sedinta s WHERE s.id_complet = c.id_complet AND s.data >= @azi AND s.data < DATEADD(day, @numDays + 1, @azi)) AS numar_sedinte,
           (SELECT COUNT(*) FROM Sedinta s INNER JOIN Sedinta_Dosar sd ON sd.id_sedinta = s.id_sedinta
            WHERE s.id_complet = c.id_complet AND s.data >= @azi AND s.data < DATEADD(day, @numDays + 1, @azi)) AS numar_dosare
    FROM Complet c
    INNER JOIN Departament d ON d.id_departament = c.id_departament
    WHERE c.activ = 1
    ORDER BY d.nume, c.nume
END
GO
-- The panel's date set @days days after today: @data_disponibil gives it (dd/mm/yyyy) and
-- @dosare the dossiers already on its hearings before it (within the next @daysInAdvance days),
-- which it will hear though closed to new ones. ResetCompletData_Update also sets the date.
CREATE PROCEDURE ResetCompletData_Calculate
    @completId int,
    @daysInAdvance int,
    @days int,
    @dosare varchar(2000) OUTPUT,
    @data_disponibil varchar(20) OUTPUT
AS
BEGIN
    SET NOCOUNT ON
    DECLARE @azi datetime, @data datetime, @numar varchar(25)
    IF NOT EXISTS (SELECT 1 FROM Complet WHERE id_complet = @completId)
    BEGIN
        RAISERROR('Completul %d nu există.', 16, 1, @completId)
        RETURN 1
    END
    SET @azi = CONVERT(datetime, CONVERT(varchar(10), GETDATE(), 120), 120)
    SET @data = DATEADD(day, @days, @azi)
    SET @data_disponibil = CONVERT(varchar(10), @data, 103)
    SET @dosare = ''
    DECLARE dosare_complet CURSOR FOR
        SELECT d.numar_national FROM Sedinta s
        INNER JOIN Sedinta_Dosar sd ON sd.id_sedinta = s.id_sedinta
        INNER JOIN Dosar d ON d.id_dosar = sd.id_dosar
        WHERE s.id_complet = @completId AND s.data >= @azi AND s.data < @data AND s.data < DATEADD(day, @daysInAdvance + 1, @azi)
        ORDER BY s.data, d.numar_national
    OPEN dosare_complet
    FETCH NEXT FROM dosare_complet INTO @numar
    WHILE @@FETCH_STATUS = 0
    BEGIN
        SET @dosare = LEFT(@dosare + CASE WHEN @dosare = '' THEN '' ELSE ', ' END + ISNULL(@numar, ''), 2000)
        FETCH NEXT FROM dosare_complet INTO @numar
    END
    CLOSE dosare_complet
    DEALLOCATE dosare_complet
    RETURN 0
END
GO
CREATE PROCEDURE ResetCompletData_Update
    @completId int,
    @daysInAdvance int,
    @days int,
    @dosare varchar(2000) OUTPUT,
    @data_disponibil varchar(20) OUTPUT
AS
BEGIN
    SET NOCOUNT ON
    DECLARE @r int
    EXEC @r = ResetCompletData_Calculate @completId, @daysInAdvance, @days, @dosare OUTPUT, @data_disponibil OUTPUT
    IF @r <> 0 RETURN @r
    UPDATE Complet SET data_disponibil = CONVERT(datetime, @data_disponibil, 103) WHERE id_complet = @completId
    RETURN 0
END
GO
