-- Objects read by the start of the program (Application_Start, Session_Start), the log-in
-- (index.aspx), the department change and the security checks of every page (PageBase,
-- CommonPage, Security_Check, PermissionController), and the error log.
USE ecris_cdms_2007
GO

CREATE TABLE Institutie (
    id int NOT NULL PRIMARY KEY,
    nume nvarchar(200) NOT NULL,
    localitate nvarchar(100) NULL,
    judet nvarchar(100) NULL,
    codECLI varchar(20) NULL,
    ECRIS_appserver varchar(100) NULL,
    id_tipentitatejudiciara int NULL,
    curenta bit NOT NULL DEFAULT 0
)
GO
CREATE VIEW v_Institutie AS
SELECT id, nume, localitate, judet, codECLI, ECRIS_appserver, id_tipentitatejudiciara FROM Institutie
GO
-- The court this installation serves.
CREATE VIEW v_Institutie_Curenta AS
SELECT id, nume, localitate, judet, codECLI FROM Institutie WHERE curenta = 1
GO

CREATE TABLE Departament (
    id_departament int IDENTITY(1,1) PRIMARY KEY,
    nume nvarchar(200) NOT NULL,
    este_registratura bit NOT NULL DEFAULT 0,
    adresa nvarchar(200) NULL,
    localitate nvarchar(100) NULL,
    cod_postal varchar(10) NULL,
    CodeOfDataOperator varchar(20) NULL
)
GO
CREATE VIEW v_Departament AS
SELECT id_departament, nume, este_registratura, adresa, localitate, cod_postal, CodeOfDataOperator FROM Departament
GO

CREATE TABLE L_Functie (
    id_functie int NOT NULL PRIMARY KEY,
    nume nvarchar(100) NOT NULL,
    in_complet bit NOT NULL DEFAULT 0
)
GO
CREATE VIEW v_L_Functie AS SELECT id_functie, nume, in_complet FROM L_Functie
GO

-- The staff, who are also the users (administered by the personal page, 137).
CREATE TABLE Personal (
    id_personal int IDENTITY(1,1) PRIMARY KEY,
    nume nvarchar(50) NOT NULL,
    prenume nvarchar(50) NOT NULL,
    id_departament int NULL,
    utilizator varchar(50) NOT NULL,
    parola varchar(50) NOT NULL,
    camera varchar(50) NULL,
    telefon varchar(50) NULL,
    id_functie int NULL,
    activ bit NOT NULL DEFAULT 1
)
GO
CREATE VIEW v_Personal AS
SELECT id_personal, nume, prenume, id_departament, utilizator, parola, camera, telefon, id_functie, activ FROM Personal
GO

-- One row per log-in; its id is the session id (id_sesiune) the operation log keeps.
CREATE TABLE Sesiune (
    id_sesiune bigint IDENTITY(1,1) PRIMARY KEY,
    id_personal int NOT NULL,
    ip varchar(16) NULL,
    data_start datetime NOT NULL DEFAULT GETDATE()
)
GO

CREATE TABLE N_TipCategorieCaz (id int NOT NULL PRIMARY KEY, nume nvarchar(100) NOT NULL, activ bit NOT NULL DEFAULT 1)
GO
CREATE VIEW v_N_TipCategorieCaz AS SELECT id, nume, activ FROM N_TipCategorieCaz
GO
CREATE TABLE N_TipStadiuProcesual (id int NOT NULL PRIMARY KEY, nume nvarchar(100) NOT NULL, activ bit NOT NULL DEFAULT 1)
GO
CREATE VIEW v_N_TipStadiuProcesual AS SELECT id, nume, activ FROM N_TipStadiuProcesual
GO
CREATE TABLE N_TipDocument (
    id int NOT NULL PRIMARY KEY,
    nume nvarchar(200) NOT NULL,
    activ bit NOT NULL DEFAULT 1,
    incoming bit NOT NULL DEFAULT 0,
    outgoing bit NOT NULL DEFAULT 0,
    se_editeaza bit NOT NULL DEFAULT 0,
    inchide_dosar bit NOT NULL DEFAULT 0
)
GO
CREATE VIEW v_N_TipDocument AS
SELECT id, nume, activ, incoming, outgoing, se_editeaza, inchide_dosar FROM N_TipDocument
GO
-- The document types whose document closes the dossier (a solution).
CREATE FUNCTION dbo.fn_BL_GetDocumentTypesThatCloseADossier()
RETURNS TABLE
AS
RETURN (SELECT id, nume FROM N_TipDocument WHERE inchide_dosar = 1)
GO

-- The permission model. An interface is a page, or several: fisiere_asoc lists its files as
-- |a.aspx|b.aspx|. permisiuni holds the action codes granted: C read, A add, M modify, S delete,
-- T print. A user's configuration in a department (local_personal_cfg) takes the rights of its
-- groups (model = 0) or its own custom rights (model = 1).
CREATE TABLE local_interfaces (
    id int IDENTITY(1,1) PRIMARY KEY,
    nume nvarchar(200) NOT NULL,
    fisiere_asoc varchar(1000) NOT NULL,
    admin bit NOT NULL DEFAULT 0,
    reloadable bit NOT NULL DEFAULT 0,
    DossierRelated bit NOT NULL DEFAULT 0
)
GO
CREATE VIEW v_local_interfaces AS
SELECT id, nume, fisiere_asoc, admin, reloadable, DossierRelated FROM local_interfaces
GO
CREATE TABLE local_groups (
    id int IDENTITY(1,1) PRIMARY KEY,
    nume_grup nvarchar(100) NOT NULL,
    descriere nvarchar(1000) NULL
)
GO
CREATE VIEW v_local_groups AS SELECT id, nume_grup, descriere FROM local_groups
GO
CREATE TABLE local_groups_interfaces (id_grup int NOT NULL, id_interface int NOT NULL, permisiuni varchar(10) NOT NULL)
GO
CREATE VIEW v_local_groups_interfaces AS SELECT id_grup, id_interface, permisiuni FROM local_groups_interfaces
GO
CREATE TABLE local_personal_cfg (
    id int IDENTITY(1,1) PRIMARY KEY,
    id_personal int NOT NULL,
    id_departament int NOT NULL,
    model bit NOT NULL DEFAULT 0
)
GO
CREATE VIEW v_local_personal_cfg AS SELECT id, id_personal, id_departament, model FROM local_personal_cfg
GO
CREATE TABLE local_personal_groups (id_personal_cfg int NOT NULL, id_grup int NOT NULL)
GO
CREATE VIEW v_local_personal_groups AS SELECT id_personal_cfg, id_grup FROM local_personal_groups
GO
CREATE TABLE local_personal_custom (id_personal_cfg int NOT NULL, id_interface int NOT NULL, permisiuni varchar(10) NOT NULL)
GO
CREATE VIEW v_local_personal_custom AS SELECT id_personal_cfg, id_interface, permisiuni FROM local_personal_custom
GO
-- Rights on dossiers by their matter (id_tipcategoriecaz). A user with rows here has the
-- dossier check (contine_drepturi_dosar = 1): a dossier page is open to him only for the
-- matters and actions listed.
CREATE TABLE local_personal_drepturi_dosar (id_personal int NOT NULL, id_tipcategoriecaz int NOT NULL, permisiuni varchar(10) NOT NULL)
GO
CREATE VIEW v_local_personal_drepturi_dosar AS
SELECT id_personal, id_tipcategoriecaz, permisiuni FROM local_personal_drepturi_dosar
GO

-- RetVal 1 with @user_is_authorised = 1 when the user's rights on the dossier's matter hold the
-- action; RetVal 11 (no rights on the dossier or its matter) otherwise.
CREATE PROCEDURE Securitate_Verificare_Dosar
    @id_personal int,
    @id_dosar bigint,
    @id_departament int,
    @actiune varchar(10),
    @user_is_authorised int OUTPUT
AS
BEGIN
    SET @user_is_authorised = 0
    IF EXISTS (SELECT 1 FROM v_Dosar d
               INNER JOIN local_personal_drepturi_dosar r ON r.id_tipcategoriecaz = d.id_tipcategoriecaz
               WHERE d.id_dosar = @id_dosar AND r.id_personal = @id_personal AND CHARINDEX(@actiune, r.permisiuni) > 0)
    BEGIN
        SET @user_is_authorised = 1
        RETURN 1
    END
    RETURN 11
END
GO

-- Returns 1 when the document exists (0 otherwise). Any user may preview it; only the person
-- it is assigned to for drafting may edit it, or anyone when it is assigned to nobody.
CREATE PROCEDURE Security_Verify_Document
    @id_document bigint,
    @id_personal int,
    @user_is_authorised_preview bigint OUTPUT,
    @user_is_authorised_edit bigint OUTPUT
AS
BEGIN
    DECLARE @redactor int
    SET @user_is_authorised_preview = 0
    SET @user_is_authorised_edit = 0
    IF NOT EXISTS (SELECT 1 FROM v_Document WHERE id_document = @id_document)
        RETURN 0
    SELECT @redactor = id_personal_redactare FROM v_Document WHERE id_document = @id_document
    SET @user_is_authorised_preview = 1
    IF @redactor IS NULL OR @redactor = @id_personal
        SET @user_is_authorised_edit = 1
    RETURN 1
END
GO

-- The operation log of every page the security check passes through (allowed or not).
CREATE PROCEDURE Operatie_Adauga
    @id_sesiune bigint,
    @id_departament int,
    @id_utilizator int,
    @id_local_interfaces int,
    @id_dosar bigint,
    @ip varchar(16),
    @metoda varchar(4),
    @actiune varchar(1),
    @date varchar(max),
    @autorizare bit,
    @mesaj varchar(500)
AS
BEGIN
    INSERT INTO ecris_log.dbo.LogCdms (data, id_sesiune, id_department, id_utilizator, id_local_interfaces, id_dosar, ip, metoda, actiune, date, autorizare, mesaj)
    VALUES (GETDATE(), @id_sesiune, @id_departament, @id_utilizator, @id_local_interfaces, @id_dosar, @ip, @metoda, @actiune, @date, @autorizare, @mesaj)
    RETURN 0
END
GO

CREATE TABLE Eroare_Istoric (
    id_log_eroare int IDENTITY(1,1) PRIMARY KEY,
    data datetime NOT NULL DEFAULT GETDATE(),
    id_personal int NULL,
    ip varchar(50) NULL,
    id_interface int NULL,
    pagina varchar(50) NULL,
    metoda varchar(50) NULL,
    actiune varchar(50) NULL,
    str_date varchar(max) NULL,
    errmsg varchar(max) NULL,
    sql_text varchar(max) NULL
)
GO
CREATE VIEW v_Eroare_Istoric AS
SELECT e.id_log_eroare, e.data, e.id_personal, p.nume + ' ' + p.prenume AS nume_personal, e.ip,
       ISNULL(i.nume, e.pagina) AS nume_interfata, e.pagina, e.metoda, e.actiune, e.str_date, e.errmsg, e.sql_text
FROM Eroare_Istoric e
LEFT OUTER JOIN Personal p ON p.id_personal = e.id_personal
LEFT OUTER JOIN local_interfaces i ON i.id = e.id_interface
GO
-- Parameters in the order PageBase.Log_Error binds them by position.
CREATE PROCEDURE Eroare_Istoric_Adauga
    @id_personal int,
    @ip varchar(50),
    @id_interface int,
    @pagina varchar(50),
    @metoda varchar(50),
    @actiune varchar(50),
    @str_date varchar(max),
    @errmsg varchar(max),
    @sql_text varchar(max)
AS
BEGIN
    INSERT INTO Eroare_Istoric (id_personal, ip, id_interface, pagina, metoda, actiune, str_date, errmsg, sql_text)
    VALUES (@id_personal, @ip, @id_interface, @pagina, @metoda, @actiune, @str_date, @errmsg, @sql_text)
    RETURN 0
END
GO
