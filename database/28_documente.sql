-- Objects of a dossier's documents (dosar_documente.aspx, 074): the rest of a document's columns
-- (read by 019/020's SqlClientDocument), the lists of document types by kind (conclusions,
-- warrants, executions), the registers (redactors) that number the documents, the reopening
-- history, the links to the penal executions, the outside flow's lists, and what a closed
-- solution sends (through the transfer log, 22_executions.sql) to the courts the dossier passed
-- through.
USE ecris_cdms_2007
GO

-- The rest of a document (its transfer flag is 23_hearings.sql's): the parties it concerns
-- (|id|id|), copies, direction (tip 0 incoming, 1 outgoing), the penal execution flags, the
-- register that numbers it (RedactorID, numar_int of numar_year), the court's secondary seat
-- (id_sediu), its ECLI code and who made it.
ALTER TABLE Document ADD
    id_parte varchar(1000) NULL,
    id_cale_fisier smallint NULL,
    numar_exemplare smallint NULL,
    tip tinyint NULL,
    principal_penalty bit NULL,
    complementary_penalty bit NULL,
    ComunicareaHotarari bit NULL,
    ConfirmareaInceperii bit NULL,
    data_conceptei datetime NULL,
    reasonForDelayedEditing nvarchar(500) NULL,
    RedactorID int NULL,
    numar_year int NULL,
    id_sediu int NULL,
    codECLI varchar(100) NULL,
    creator_id_personal int NULL
GO
ALTER VIEW v_Document AS
SELECT id_document, id_dosar, id_departament, id_tipdocument, numar, numar_int, numar_full, data, descriere,
       id_personal_redactare, data_redactare, inchis, genereaza_dosar, SedintaID, id_parte, id_cale_fisier, numar_exemplare,
       tip, principal_penalty, complementary_penalty, ComunicareaHotarari, ConfirmareaInceperii, data_conceptei,
       reasonForDelayedEditing, IsDocumentTransferred, RedactorID, numar_year, id_sediu, codECLI, creator_id_personal, DocumentContent
FROM Document
GO

-- When a solution was closed and reopened, by whom and why.
CREATE TABLE DocumentReopeningHistory (
    id bigint IDENTITY(1,1) PRIMARY KEY,
    id_document bigint NOT NULL,
    id_personal_inchidere int NULL,
    data_inchidere datetime NULL,
    id_personal_redeschidere int NULL,
    data_redeschidere datetime NULL,
    motiv_redeschidere nvarchar(500) NULL,
    is_reopening bit NOT NULL DEFAULT 0
)
GO
CREATE PROCEDURE DocumentReopeningHistory_Add
    @Id_Document bigint,
    @Id_personal_Inchidere int,
    @Data_Inchidere datetime,
    @Id_personal_ReDeschidere int,
    @Data_Redeschidere datetime,
    @Motiv_Redeschidere nvarchar(500),
    @is_reopening bit
AS
BEGIN
    SET NOCOUNT ON
    INSERT INTO DocumentReopeningHistory (id_document, id_personal_inchidere, data_inchidere, id_personal_redeschidere, data_redeschidere, motiv_redeschidere, is_reopening)
    VALUES (@Id_Document, @Id_personal_Inchidere, @Data_Inchidere, @Id_personal_ReDeschidere, @Data_Redeschidere, @Motiv_Redeschidere, ISNULL(@is_reopening, 0))
    RETURN 0
END
GO

-- The roles of the people in a dossier (N_TipParteInDosar, 23_hearings.sql) each matter has.
CREATE TABLE N_TipCategorieCaz_X_TipParteInDosar (id_TipCategorieCaz int NOT NULL, id_TipParteInDosar int NOT NULL)
GO
CREATE VIEW v_N_TipCategorieCaz_X_TipParteInDosar AS
SELECT id_TipCategorieCaz, id_TipParteInDosar FROM N_TipCategorieCaz_X_TipParteInDosar
GO

-- The documents as the dossier's list shows them: the type's name, whether it is drafted, the
-- department and the last time the document was closed.
CREATE VIEW v_Document_Informatii_Complete AS
SELECT d.id_document, d.id_dosar, d.id_departament, d.id_tipdocument, d.numar, d.numar_int, d.numar_full, d.data, d.descriere,
       d.id_personal_redactare, d.data_redactare, d.inchis, d.genereaza_dosar, d.SedintaID, d.id_parte, d.numar_exemplare,
       d.tip, d.IsDocumentTransferred, d.RedactorID, t.nume AS tipdocument, t.se_editeaza, dep.nume AS sectia,
       (SELECT MAX(h.data_inchidere) FROM DocumentReopeningHistory h WHERE h.id_document = d.id_document) AS data_inchidere
FROM Document d
INNER JOIN N_TipDocument t ON t.id = d.id_tipdocument
LEFT OUTER JOIN Departament dep ON dep.id_departament = d.id_departament
GO

-- The outside flow with the institution's name (or the name written by hand).
CREATE VIEW v_Document_Flux_Extern_Informatii_Complete AS
SELECT f.id_document_flux_extern, f.id_document, f.id_institutie, f.denumire, ISNULL(i.nume, f.denumire) AS institutie, f.data,
       f.data_adresa, f.numar_adresa, f.data_confirmare, f.destination_date
FROM Document_Flux_Extern f LEFT OUTER JOIN Institutie i ON i.id = f.id_institutie
GO
CREATE PROCEDURE Document_Flux_Extern_Adauga
    @id_document bigint,
    @id_institutie int,
    @denumire nvarchar(200),
    @data datetime,
    @data_adresa datetime,
    @numar_adresa varchar(50),
    @data_confirmare datetime,
    @destination_date datetime
AS
BEGIN
    SET NOCOUNT ON
    INSERT INTO Document_Flux_Extern (id_document, id_institutie, denumire, data, data_adresa, numar_adresa, data_confirmare, destination_date)
    VALUES (@id_document, @id_institutie, @denumire, @data, @data_adresa, @numar_adresa, @data_confirmare, @destination_date)
    RETURN 0
END
GO
CREATE PROCEDURE Document_Flux_Extern_Modifica
    @id_document_flux_extern bigint,
    @id_institutie int,
    @denumire nvarchar(200),
    @data datetime,
    @data_adresa datetime,
    @numar_adresa varchar(50),
    @data_confirmare datetime,
    @destination_date datetime
AS
BEGIN
    SET NOCOUNT ON
    UPDATE Document_Flux_Extern
    SET id_institutie = @id_institutie, denumire = @denumire, data = @data, data_adresa = @data_adresa, numar_adresa = @numar_adresa,
        data_confirmare = @data_confirmare, destination_date = @destination_date
    WHERE id_document_flux_extern = @id_document_flux_extern
    RETURN 0
END
GO
CREATE PROCEDURE Document_Flux_Extern_Sterge
    @id_document_flux_extern bigint
AS
BEGIN
    SET NOCOUNT ON
    DELETE FROM Document_Flux_Extern WHERE id_document_flux_extern = @id_document_flux_extern
    RETURN 0
END
GO

-- The institutions as the national nomenclature gives them (26_comunicari.sql's view, with the
-- columns 020's nomenclature reads).
ALTER VIEW v_N_Institutie_Informatii_Complete AS
SELECT id, nume, adresa, localitate, judet, cod_postal, curenta, activ, CAST(NULL AS varchar(100)) AS ECRIS_dbserver, ECRIS_appserver,
       CAST(NULL AS varchar(100)) AS ECRIS_replserver, CAST(NULL AS int) AS id_judet, CAST(NULL AS int) AS id_localitate,
       CAST(NULL AS int) AS id_tipinstitutie, id_tipentitatejudiciara, CAST(NULL AS int) AS id_tipierarhiejudiciara
FROM Institutie
GO

-- The court's secondary seats.
CREATE TABLE N_SediuSecundar (
    id_sediusecundar int IDENTITY(1,1) PRIMARY KEY,
    nume nvarchar(200) NOT NULL,
    id_institutie int NOT NULL,
    activ bit NOT NULL DEFAULT 1
)
GO
CREATE VIEW v_N_SediuSecundar AS SELECT id_sediusecundar, nume, id_institutie, activ FROM N_SediuSecundar
GO

-- The document types a mail can be sent for, by the dossier's object.
CREATE TABLE SendMailXTipObiectDosar (id_tipdocument int NOT NULL, id_tipobiectdosar int NOT NULL)
GO

-- Kinds of document types: solutions (they close the dossier, mainOrder 1, or are conclusions,
-- filtru4 |INCHEIERE|), warrants (filtru4 |MANDAT|), and the ones only the hearings page adds (the
-- solutions that close the dossier). @id_tipcategoriecaz NULL: every matter; @activ 1: the active
-- types only.
CREATE FUNCTION dbo.fn_BL_GetSolutionDocumentTypes(@id_tipcategoriecaz int, @activ int)
RETURNS TABLE
AS
RETURN (SELECT id, nume, activ, incoming, outgoing, se_editeaza, CAST(inchide_dosar AS int) AS mainOrder
        FROM N_TipDocument
        WHERE (inchide_dosar = 1 OR filtru4 LIKE '%|INCHEIERE|%')
          AND (@id_tipcategoriecaz IS NULL OR id_tipcategoriecaz IS NULL OR id_tipcategoriecaz = @id_tipcategoriecaz)
          AND (@activ IS NULL OR activ = @activ))
GO
CREATE FUNCTION dbo.fn_BL_GetWarrantDocumentTypes(@id_tipcategoriecaz int, @activ int)
RETURNS TABLE
AS
RETURN (SELECT id, nume, activ, incoming, outgoing, se_editeaza
        FROM N_TipDocument
        WHERE filtru4 LIKE '%|MANDAT|%'
          AND (@id_tipcategoriecaz IS NULL OR id_tipcategoriecaz IS NULL OR id_tipcategoriecaz = @id_tipcategoriecaz)
          AND (@activ IS NULL OR activ = @activ))
GO
CREATE FUNCTION dbo.fn_BL_GetDocumentTypesFromHearingAdding()
RETURNS TABLE
AS
RETURN (SELECT id, nume FROM N_TipDocument WHERE inchide_dosar = 1)
GO
-- RETURN 1 when the type is a warrant's.
CREATE PROCEDURE IsWarrantDocumentType
    @documentTypeID bigint
AS
BEGIN
    SET NOCOUNT ON
    IF EXISTS (SELECT 1 FROM dbo.fn_BL_GetWarrantDocumentTypes(NULL, NULL) WHERE id = @documentTypeID) RETURN 1
    RETURN 0
END
GO

-- The registers (redactors) of a department that number the documents of some types, of some
-- matters and procedural stages; Redactors_Counters holds the last number each gave in a year,
-- TheCounter the number a register proposes next (refreshed from the numbers given in the year).
CREATE TABLE L_Redactors (
    id int IDENTITY(1,1) PRIMARY KEY,
    name nvarchar(100) NOT NULL,
    departmentid int NOT NULL,
    activ bit NOT NULL DEFAULT 1,
    TheCounter int NOT NULL DEFAULT 1
)
GO
CREATE VIEW v_L_Redactors AS SELECT id, name, departmentid, activ, TheCounter FROM L_Redactors
GO
CREATE TABLE RedactorXSolutionDocument (redactorid int NOT NULL, tipdocumentid int NOT NULL, id int IDENTITY(1,1) PRIMARY KEY)
GO
CREATE VIEW v_RedactorXSolutionDocument AS SELECT id, redactorid, tipdocumentid FROM RedactorXSolutionDocument
GO
CREATE TABLE RedactorsJuridicalMatters (reactorid int NOT NULL, id_tipcategoriecaz int NOT NULL, id int IDENTITY(1,1) PRIMARY KEY)
GO
CREATE VIEW v_RedactorsJuridicalMatters AS SELECT id, reactorid, id_tipcategoriecaz FROM RedactorsJuridicalMatters
GO
CREATE TABLE RedactorXStadiuProcesual (redactorid int NOT NULL, tipstadiuprocesualid int NOT NULL, id int IDENTITY(1,1) PRIMARY KEY)
GO
CREATE VIEW v_RedactorXStadiuProcesual AS SELECT id, redactorid, tipstadiuprocesualid FROM RedactorXStadiuProcesual
GO
CREATE TABLE Redactors_Counters (RedactorID int NOT NULL, an int NOT NULL, numar int NOT NULL)
GO
-- Sets each register's counter of @Year to the highest number its documents of that year hold,
-- and the number it proposes next to the one after it.
CREATE PROCEDURE Redactors_RefreshCounters
    @Year int,
    @iErrorCode int OUTPUT
AS
BEGIN
    SET NOCOUNT ON
    DELETE FROM Redactors_Counters WHERE an = @Year
    INSERT INTO Redactors_Counters (RedactorID, an, numar)
    SELECT RedactorID, @Year, MAX(numar_int) FROM Document WHERE RedactorID IS NOT NULL AND numar_year = @Year AND numar_int IS NOT NULL GROUP BY RedactorID
    UPDATE L_Redactors SET TheCounter = c.numar + 1 FROM L_Redactors INNER JOIN Redactors_Counters c ON c.RedactorID = L_Redactors.id AND c.an = @Year
    SET @iErrorCode = @@ERROR
END
GO
-- Gives the document the number @numar_int/@numar_year of the register. @iErrorCode -1 when
-- another document of the register holds that number, 0 when done.
CREATE PROCEDURE Document_UpdateNumar
    @id_document bigint,
    @RedactorID int,
    @numar_int int,
    @numar_year int,
    @iErrorCode int OUTPUT
AS
BEGIN
    SET NOCOUNT ON
    IF EXISTS (SELECT 1 FROM Document WHERE RedactorID = @RedactorID AND numar_int = @numar_int AND numar_year = @numar_year AND id_document <> @id_document)
    BEGIN
        SET @iErrorCode = -1
        RETURN
    END
    UPDATE Document SET RedactorID = @RedactorID, numar_int = @numar_int, numar_year = @numar_year,
        numar = CAST(@numar_int AS varchar(10)) + '/' + CAST(@numar_year AS varchar(4)),
        numar_full = CAST(@numar_int AS varchar(10)) + '/' + CAST(@numar_year AS varchar(4))
    WHERE id_document = @id_document
    SET @iErrorCode = 0
END
GO
-- Takes the document out of its register.
CREATE PROCEDURE Document_DeallocateNumar
    @id_document bigint
AS
BEGIN
    SET NOCOUNT ON
    UPDATE Document SET RedactorID = NULL, numar_int = NULL, numar_year = NULL, numar = NULL, numar_full = NULL WHERE id_document = @id_document
END
GO

-- Adds a document. A document of a register (@redactorID) without a number takes the register's
-- next number of the document's year; @id_execution links it to a penal execution. RETURN 0.
CREATE PROCEDURE Document_Adauga
    @id_dosar bigint,
    @id_tipdocument int,
    @id_departament int,
    @numar varchar(50),
    @data datetime,
    @genereaza_dosar bit,
    @id_parte varchar(1000),
    @inchis bit,
    @descriere nvarchar(1000),
    @data_redactare datetime,
    @id_personal_redactare int,
    @tip tinyint,
    @numar_exemplare smallint,
    @principal_penalty bit,
    @complementary_penalty bit,
    @ComunicareaHotarari bit,
    @ConfirmareaInceperii bit,
    @data_conceptei datetime,
    @reasonForDelayedEditing nvarchar(500),
    @creator_id_personal int,
    @id_document bigint = NULL OUTPUT,
    @redactorID int = NULL,
    @id_execution bigint = NULL,
    @sedintaID bigint = NULL,
    @id_sediu int = NULL
AS
BEGIN
    SET NOCOUNT ON
    DECLARE @numar_int int, @an int
    IF @redactorID IS NOT NULL AND ISNULL(@numar, '') = ''
    BEGIN
        SET @an = YEAR(ISNULL(@data, GETDATE()))
        SELECT @numar_int = ISNULL(MAX(numar_int), 0) + 1 FROM Document WHERE RedactorID = @redactorID AND numar_year = @an
        SET @numar = CAST(@numar_int AS varchar(10)) + '/' + CAST(@an AS varchar(4))
    END
    INSERT INTO Document (id_dosar, id_tipdocument, id_departament, numar, numar_int, numar_year, numar_full, data, genereaza_dosar, id_parte,
        inchis, descriere, data_redactare, id_personal_redactare, tip, numar_exemplare, principal_penalty, complementary_penalty,
        ComunicareaHotarari, ConfirmareaInceperii, data_conceptei, reasonForDelayedEditing, creator_id_personal, RedactorID, SedintaID, id_sediu)
    VALUES (@id_dosar, @id_tipdocument, @id_departament, @numar, @numar_int, @an, @numar, @data, ISNULL(@genereaza_dosar, 0), @id_parte,
        @inchis, @descriere, @data_redactare, @id_personal_redactare, @tip, @numar_exemplare, @principal_penalty, @complementary_penalty,
        @ComunicareaHotarari, @ConfirmareaInceperii, @data_conceptei, @reasonForDelayedEditing, @creator_id_personal, @redactorID, @sedintaID, @id_sediu)
    SET @id_document = SCOPE_IDENTITY()
    IF @id_execution IS NOT NULL
        INSERT INTO Document_Executions_Penal (id_execution, id_document) VALUES (@id_execution, @id_document)
    RETURN 0
END
GO
-- Modifies a document. @redactorID -1 (not sent) keeps its register, a NULL @codECLI its code;
-- @id_execution moves it to that execution. RETURN 0, 1 when the document does not exist.
CREATE PROCEDURE Document_Modifica
    @id_document bigint,
    @id_tipdocument int,
    @numar varchar(50),
    @data datetime,
    @genereaza_dosar bit,
    @id_parte varchar(1000),
    @inchis bit,
    @descriere nvarchar(1000),
    @data_redactare datetime,
    @id_personal_redactare int,
    @tip smallint,
    @numar_exemplare smallint,
    @principal_penalty bit,
    @complementary_penalty bit,
    @ComunicareaHotarari bit,
    @ConfirmareaInceperii bit,
    @data_conceptei datetime,
    @reasonForDelayedEditing nvarchar(500),
    @id_execution bigint = NULL,
    @sedintaID bigint = NULL,
    @redactorID int = -1,
    @id_sediu int = NULL,
    @codECLI varchar(100) = NULL
AS
BEGIN
    SET NOCOUNT ON
    IF NOT EXISTS (SELECT 1 FROM Document WHERE id_document = @id_document) RETURN 1
    UPDATE Document
    SET id_tipdocument = @id_tipdocument, numar = @numar, numar_full = @numar, data = @data, genereaza_dosar = ISNULL(@genereaza_dosar, 0),
        id_parte = @id_parte, inchis = @inchis, descriere = @descriere, data_redactare = @data_redactare,
        id_personal_redactare = @id_personal_redactare, tip = @tip, numar_exemplare = @numar_exemplare,
        principal_penalty = @principal_penalty, complementary_penalty = @complementary_penalty, ComunicareaHotarari = @ComunicareaHotarari,
        ConfirmareaInceperii = @ConfirmareaInceperii, data_conceptei = @data_conceptei, reasonForDelayedEditing = @reasonForDelayedEditing,
        SedintaID = @sedintaID, id_sediu = @id_sediu, codECLI = ISNULL(@codECLI, codECLI),
        RedactorID = CASE WHEN @redactorID = -1 THEN RedactorID ELSE @redactorID END
    WHERE id_document = @id_document
    IF @id_execution IS NOT NULL
    BEGIN
        DELETE FROM Document_Executions_Penal WHERE id_document = @id_document
        INSERT INTO Document_Executions_Penal (id_execution, id_document) VALUES (@id_execution, @id_document)
    END
    RETURN 0
END
GO
-- Deletes a document with its outside flow, attachments, e-mails and links. RETURN 0.
CREATE PROCEDURE Document_Sterge
    @id_document bigint
AS
BEGIN
    SET NOCOUNT ON
    DELETE FROM Document_Flux_Extern WHERE id_document = @id_document
    DELETE FROM Attachment WHERE DocumentId = @id_document
    DELETE FROM MailSendingDetail WHERE id_mailsending IN (SELECT id_mailsending FROM MailSending WHERE id_document = @id_document)
    DELETE FROM MailSending WHERE id_document = @id_document
    DELETE FROM Document_Executions_Penal WHERE id_document = @id_document
    DELETE FROM DocumentReopeningHistory WHERE id_document = @id_document
    DELETE FROM Document WHERE id_document = @id_document
    RETURN 0
END
GO

-- Whether a dossier may be closed: its parties and objects are closed statistically (the supreme
-- court, @HCCJ, keeps no statistics of them); a solution is allowed once both are closed.
CREATE PROCEDURE Dossier_Closing
    @DossierID bigint,
    @HCCJ bit,
    @IsPartiesClosed bit OUTPUT,
    @IsObjectsClosed bit OUTPUT,
    @IsSolutionAllowed bit OUTPUT,
    @IsClosingAllowed bit OUTPUT
AS
BEGIN
    SET NOCOUNT ON
    SET @IsPartiesClosed = 1
    SET @IsObjectsClosed = CASE WHEN @HCCJ = 1 OR NOT EXISTS (SELECT 1 FROM Dosar_Obiect WHERE id_dosar = @DossierID AND ISNULL(Closed, 0) = 0) THEN 1 ELSE 0 END
    SET @IsSolutionAllowed = CASE WHEN @IsPartiesClosed = 1 AND @IsObjectsClosed = 1 THEN 1 ELSE 0 END
    SET @IsClosingAllowed = @IsSolutionAllowed
END
GO

-- The data of a solution sent to the courts a dossier passed through.
CREATE VIEW v_DataForSolutionTransfer AS
SELECT sdd.id_dosar, sdd.id_document, ISNULL(sd.data_pronuntare, s.data) AS data_pronuntare, d.id_tipdecizie_finala AS id_tipdecizie,
       doc.descriere AS minutes, doc.numar_full AS numar_document, d.numar_national, d.id_tipstadiuprocesual AS Id_tipstadiuprocesual
FROM Sedinta_Dosar_Document sdd
INNER JOIN Document doc ON doc.id_document = sdd.id_document
INNER JOIN Dosar d ON d.id_dosar = sdd.id_dosar
INNER JOIN Sedinta s ON s.id_sedinta = sdd.id_sedinta
LEFT OUTER JOIN Sedinta_Dosar sd ON sd.id_sedinta = sdd.id_sedinta AND sd.id_dosar = sdd.id_dosar
GO

-- Seed: document types of each kind (two of each list the page offers, since it colours the
-- second) and the typists' function (they edit and delete every document).
INSERT INTO N_TipDocument (id, nume, incoming, outgoing, se_editeaza, inchide_dosar, filtru_rezervat, filtru4) VALUES
(4, N'Întâmpinare', 1, 0, 0, 0, NULL, NULL),
(5, N'Citaţie', 0, 1, 0, 0, NULL, NULL),
(6, N'Mandat de executare a pedepsei', 0, 1, 1, 0, NULL, '|MANDAT|'),
(7, N'Încheiere de admitere în principiu', 1, 0, 0, 0, NULL, '|INCHEIERE|'),
(8, N'Cerere de reexaminare', 1, 0, 0, 0, NULL, '|INCHEIERE|'),
(9, N'Adresă de la penitenciar', 1, 0, 0, 0, '|EXECUTARI|', '|EXECUTARI|'),
(10, N'Comunicare către penitenciar', 0, 1, 0, 0, '&|EXECUTARI|&', NULL),
(11, N'Adresă de la poliţie', 1, 0, 0, 0, '|EXECUTARI|', '|EXECUTARI|'),
(12, N'Comunicare către poliţie', 0, 1, 0, 0, '&|EXECUTARI|&', NULL)
GO
UPDATE N_TipDocument SET filtru4 = '|INCHEIERE|' WHERE id = 2
GO
INSERT INTO Master_Config (nume_parametru, tip_valoare, valoare_int, valoare_str, descriere) VALUES
('id_functie_dactilograf', 'int', 5, '5', N'Funcţia dactilografului (L_Functie): editează şi şterge orice document')
GO
INSERT INTO L_Functie (id_functie, nume, in_complet) VALUES (5, N'Dactilograf', 0)
GO
INSERT INTO N_TipCategorieCaz_X_TipParteInDosar (id_TipCategorieCaz, id_TipParteInDosar) VALUES (2, 1), (2, 2), (2, 3), (2, 4), (2, 7), (2, 8), (1, 5), (1, 6), (1, 7), (1, 8)
GO
