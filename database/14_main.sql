-- Objects of the main page (main.aspx) and of the dossier/document security checks (PageBase
-- libSecurity_load, CommonPage, Securitate_Verificare_Dosar, Security_Verify_Document): the
-- dossiers and their unique register, the hearings with their panels and compositions, the
-- documents with their legal editing periods, and the prior communications.
USE ecris_cdms_2007
GO

-- Objects of a dossier by matter (id_tipcategoriecaz).
CREATE TABLE N_TipObiectDosar (
    id_tipobiectdosar int NOT NULL PRIMARY KEY,
    denumire nvarchar(300) NOT NULL,
    id_tipcategoriecaz int NULL,
    activ bit NOT NULL DEFAULT 1
)
GO
CREATE VIEW v_N_TipObiectDosar AS
SELECT id_tipobiectdosar, denumire, id_tipcategoriecaz, activ FROM N_TipObiectDosar
GO

-- A dossier. numar_national is the text number/court/year the unique register gives; obiect
-- is the object as written, obiectdosar the completion of the object type (id_tipobiectdosar).
-- A dossier that is not visible (DossierIsVisible = 0) opens only to its creator (0: unknown,
-- open to all) and to the judges of its hearings.
CREATE TABLE Dosar (
    id_dosar bigint IDENTITY(1,1) PRIMARY KEY,
    numar int NULL,
    numar_chr varchar(25) NULL,
    numar_national varchar(25) NULL,
    data datetime NULL,
    data_initiala datetime NULL,
    data_inregistrarii datetime NOT NULL DEFAULT GETDATE(),
    id_departament int NOT NULL,
    id_tipcategoriecaz int NOT NULL,
    id_tipstadiuprocesual int NOT NULL,
    id_tipobiectdosar int NULL,
    obiect nvarchar(500) NULL,
    obiectdosar nvarchar(500) NULL,
    confidential bit NOT NULL DEFAULT 0,
    automat bit NOT NULL DEFAULT 0,
    data_repartizare datetime NULL,
    DossierIsVisible bit NOT NULL DEFAULT 1,
    creator int NOT NULL DEFAULT 0,
    judecator_responsabil int NULL
)
GO
CREATE VIEW v_Dosar AS
SELECT id_dosar, numar, numar_chr, numar_national, data, data_initiala, data_inregistrarii, id_departament,
       id_tipcategoriecaz, id_tipstadiuprocesual, id_tipobiectdosar, obiect, obiectdosar, confidential, automat,
       data_repartizare, DossierIsVisible, creator, judecator_responsabil
FROM Dosar
GO
-- The dossiers as lists show them, with the names of their stage and object type.
CREATE VIEW v_Dosar_Lista AS
SELECT d.id_dosar, d.numar_national, d.numar_chr, d.data, d.id_departament, d.id_tipcategoriecaz,
       d.id_tipstadiuprocesual, s.nume AS tipstadiuprocesual, d.obiect, o.denumire AS obiectdosar,
       d.obiectdosar AS completare_obiectdosar
FROM Dosar d
LEFT OUTER JOIN N_TipStadiuProcesual s ON s.id = d.id_tipstadiuprocesual
LEFT OUTER JOIN N_TipObiectDosar o ON o.id_tipobiectdosar = d.id_tipobiectdosar
GO
-- The unique register of the court: one row per national number given (numar_national of year
-- an), the dossier's number being numar_national/court/an.
CREATE TABLE Dosar_Registru_Unic (
    id bigint IDENTITY(1,1) PRIMARY KEY,
    numar_national int NOT NULL,
    an int NOT NULL,
    id_dosar bigint NULL,
    data datetime NOT NULL DEFAULT GETDATE()
)
GO
CREATE VIEW v_Dosar_Registru_Unic AS
SELECT id, numar_national, an, id_dosar, data FROM Dosar_Registru_Unic
GO

-- Panels (complete) of a department, their hearings (sedinte), the judges sitting in a hearing
-- (Sedinta_Componenta), the dossiers of a hearing (Sedinta_Dosar, data_inregistrare being the
-- time the dossier was put on it) and the composition for one dossier of a hearing.
CREATE TABLE Complet (
    id_complet int IDENTITY(1,1) PRIMARY KEY,
    nume nvarchar(100) NOT NULL,
    id_departament int NOT NULL,
    activ bit NOT NULL DEFAULT 1
)
GO
CREATE VIEW v_Complet AS SELECT id_complet, nume, id_departament, activ FROM Complet
GO
CREATE TABLE Sedinta (
    id_sedinta bigint IDENTITY(1,1) PRIMARY KEY,
    data datetime NOT NULL,
    id_complet int NOT NULL,
    id_departament int NOT NULL,
    ora varchar(5) NULL
)
GO
CREATE VIEW v_Sedinta AS SELECT id_sedinta, data, id_complet, id_departament, ora FROM Sedinta
GO
CREATE TABLE Sedinta_Componenta (id_sedinta bigint NOT NULL, id_personal int NOT NULL)
GO
CREATE VIEW v_Sedinta_Componenta AS SELECT id_sedinta, id_personal FROM Sedinta_Componenta
GO
CREATE TABLE Sedinta_Dosar (
    id_sedinta_dosar bigint IDENTITY(1,1) PRIMARY KEY,
    id_sedinta bigint NOT NULL,
    id_dosar bigint NOT NULL,
    data_inregistrare datetime NOT NULL DEFAULT GETDATE()
)
GO
CREATE VIEW v_Sedinta_Dosar AS
SELECT sd.id_sedinta_dosar, sd.id_sedinta, sd.id_dosar, s.data, s.id_complet, s.id_departament, sd.data_inregistrare
FROM Sedinta_Dosar sd INNER JOIN Sedinta s ON s.id_sedinta = sd.id_sedinta
GO
CREATE TABLE Sedinta_Dosar_Componenta (id_sedinta bigint NOT NULL, id_dosar bigint NOT NULL, id_personal int NOT NULL)
GO
CREATE VIEW v_Sedinta_Dosar_Componenta AS SELECT id_sedinta, id_dosar, id_personal FROM Sedinta_Dosar_Componenta
GO
-- The main page's last distributed dossiers: their hearings, with the panel and whether the
-- distribution was random (automat).
CREATE VIEW v_Sedinta_Dosar_Pagina_Principala AS
SELECT sd.id_sedinta_dosar, sd.id_sedinta, d.id_dosar, d.numar_national, d.numar_chr, s.data,
       d.automat AS repartizat_automat, c.nume AS complet, d.id_departament, sd.data_inregistrare
FROM Sedinta_Dosar sd
INNER JOIN Sedinta s ON s.id_sedinta = sd.id_sedinta
INNER JOIN Dosar d ON d.id_dosar = sd.id_dosar
INNER JOIN Complet c ON c.id_complet = s.id_complet
GO

-- Documents of a dossier. id_personal_redactare is who drafts it; data_redactare is set when
-- the drafting is done.
CREATE TABLE Document (
    id_document bigint IDENTITY(1,1) PRIMARY KEY,
    id_dosar bigint NOT NULL,
    id_departament int NULL,
    id_tipdocument int NOT NULL,
    numar varchar(50) NULL,
    numar_int int NULL,
    numar_full varchar(100) NULL,
    data datetime NULL,
    descriere nvarchar(1000) NULL,
    id_personal_redactare int NULL,
    data_redactare datetime NULL,
    inchis bit NULL,
    genereaza_dosar bit NOT NULL DEFAULT 0,
    SedintaID bigint NULL
)
GO
CREATE VIEW v_Document AS
SELECT id_document, id_dosar, id_departament, id_tipdocument, numar, numar_int, numar_full, data, descriere,
       id_personal_redactare, data_redactare, inchis, genereaza_dosar, SedintaID
FROM Document
GO
-- The legal period (days) for drafting a document, by matter, procedural stage and object.
CREATE TABLE PeriodOfTimeForEditing (
    id int IDENTITY(1,1) PRIMARY KEY,
    TipCategorieCazID int NOT NULL,
    TipStadiuProcesualId int NOT NULL,
    TipObiectDosarID int NOT NULL,
    NoOfDays int NOT NULL,
    activ bit NOT NULL DEFAULT 1
)
GO
-- Documents still to be drafted (their type is drafted, data_redactare not yet set) that have a
-- legal period; RemainingDays is negative when the period (EndDate) has passed.
CREATE VIEW v_Document_PendingLegalEditTimes AS
SELECT doc.id_document, doc.id_dosar, doc.id_tipdocument, doc.data, doc.id_personal_redactare, p.NoOfDays,
       DATEADD(day, p.NoOfDays, doc.data) AS EndDate, DATEDIFF(day, GETDATE(), DATEADD(day, p.NoOfDays, doc.data)) AS RemainingDays
FROM Document doc
INNER JOIN N_TipDocument t ON t.id = doc.id_tipdocument AND t.se_editeaza = 1
INNER JOIN Dosar d ON d.id_dosar = doc.id_dosar
INNER JOIN PeriodOfTimeForEditing p ON p.TipCategorieCazID = d.id_tipcategoriecaz AND p.TipStadiuProcesualId = d.id_tipstadiuprocesual
       AND p.TipObiectDosarID = d.id_tipobiectdosar AND p.activ = 1
WHERE doc.data_redactare IS NULL
GO

-- Prior communications (comunicari prealabile) of a dossier; IsReaded is set when the judge
-- opens the alert.
CREATE TABLE ComunicarePrealabila (
    id_comunicare_prealabila bigint IDENTITY(1,1) PRIMARY KEY,
    id_dosar bigint NOT NULL,
    id_versiune bigint NULL,
    tipcomunicare int NULL,
    id_parte bigint NULL,
    id_adresa bigint NULL,
    PersonalId int NULL,
    dataEmitereComunicare datetime NULL,
    termenComunicare datetime NULL,
    IsReaded bit NULL
)
GO
-- The number of unread prior communications of the department's dossiers heard by the judge
-- (@JudecatorId 0: by any judge).
CREATE PROCEDURE ComunicarePrealabilaAlertsCount
    @DepartamentId int,
    @JudecatorId int
AS
BEGIN
    SET NOCOUNT ON
    SELECT COUNT(*) FROM ComunicarePrealabila cp
    INNER JOIN Dosar d ON d.id_dosar = cp.id_dosar
    WHERE d.id_departament = @DepartamentId AND ISNULL(cp.IsReaded, 0) = 0
      AND (@JudecatorId = 0 OR EXISTS (SELECT 1 FROM Sedinta_Dosar sd
           INNER JOIN Sedinta_Componenta sc ON sc.id_sedinta = sd.id_sedinta
           WHERE sd.id_dosar = cp.id_dosar AND sc.id_personal = @JudecatorId))
END
GO

-- Seed: the object types, a panel of each department and a drafting period.
INSERT INTO N_TipObiectDosar (id_tipobiectdosar, denumire, id_tipcategoriecaz) VALUES
(1, N'pretenţii', 2), (2, N'furt', 1)
GO
INSERT INTO Complet (nume, id_departament) VALUES (N'C1', 1), (N'P1', 2)
GO
INSERT INTO PeriodOfTimeForEditing (TipCategorieCazID, TipStadiuProcesualId, TipObiectDosarID, NoOfDays) VALUES (2, 1, 1, 30)
GO
