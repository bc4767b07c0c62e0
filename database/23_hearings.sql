-- Objects of the hearing pages that build on those of the executions (22): the result
-- of a dossier's hearing and the alerts. The group's first objects are in 21_hearings.sql.
USE ecris_cdms_2007
GO

-- The result of a dossier's hearing (dosar_sedinta_rezultat): the decision (pronounced on
-- data_pronuntare), its summary and the minutes; the prosecutor of the dossier in the hearing
-- (dosar_sedinta); what the dossier is heard for (obiect_sedinta, as the summons print it).
ALTER TABLE Sedinta_Dosar ADD
    id_procuror bigint NULL,
    id_tipdecizie int NULL,
    solutie_sumar varchar(max) NULL,
    minutes varchar(max) NULL,
    obiect_sedinta nvarchar(200) NULL
GO
ALTER VIEW v_Sedinta_Dosar AS
SELECT sd.id_sedinta_dosar, sd.id_sedinta, sd.id_dosar, s.data, s.id_complet, s.id_departament, sd.data_inregistrare,
       sd.id_procuror, sd.id_tipdecizie, sd.data_pronuntare, sd.solutie_sumar, sd.minutes, sd.obiect_sedinta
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

-- Court fees of a dossier (dosar_taxe_edit): a fee (id_parinte NULL) that a payer owes by a date
-- (data) for a hearing, and the payments made against it (id_parinte: the fee).
CREATE TABLE N_TipTaxa (id int NOT NULL PRIMARY KEY, nume nvarchar(200) NOT NULL, activ bit NOT NULL DEFAULT 1)
GO
CREATE VIEW v_N_TipTaxa AS SELECT id, nume, activ FROM N_TipTaxa
GO
CREATE TABLE N_TaxaTemeiLegal (id int NOT NULL PRIMARY KEY, nume nvarchar(300) NOT NULL, activ bit NOT NULL DEFAULT 1)
GO
CREATE TABLE Sedinta_Dosar_Taxa (
    id_sedinta_dosar_taxa bigint IDENTITY(1,1) PRIMARY KEY,
    id_dosar bigint NOT NULL,
    id_sedinta bigint NULL,
    id_tiptaxa int NOT NULL,
    data datetime NOT NULL,
    valoare decimal(18,2) NOT NULL,
    platitor nvarchar(200) NULL,
    id_parte bigint NULL,
    id_parinte bigint NULL,
    id_temeilegal int NULL,
    id_facilitate int NULL
)
GO
CREATE VIEW v_Sedinta_Dosar_Taxa AS
SELECT t.id_sedinta_dosar_taxa, t.id_dosar, t.id_sedinta, t.id_tiptaxa, n.nume AS tip_taxa, t.data, t.valoare, t.platitor,
       t.id_parte, t.id_parinte, t.id_temeilegal
FROM Sedinta_Dosar_Taxa t INNER JOIN N_TipTaxa n ON n.id = t.id_tiptaxa
GO
-- Each fee or payment with what it asks (de_plata, by termen_de_plata), what was paid against it
-- and what is left.
CREATE VIEW v_Sedinta_Dosar_Taxa_Sumar AS
SELECT t.id_sedinta_dosar_taxa, t.id_dosar, t.id_sedinta, t.id_parte, t.id_parinte, t.id_tiptaxa, n.nume AS tip_taxa,
       l.nume AS temei_legal, t.platitor, t.data AS termen_de_plata, t.valoare AS de_plata,
       ISNULL(p.platit, 0) AS platit, t.valoare - ISNULL(p.platit, 0) AS rest_de_plata
FROM Sedinta_Dosar_Taxa t
INNER JOIN N_TipTaxa n ON n.id = t.id_tiptaxa
LEFT OUTER JOIN N_TaxaTemeiLegal l ON l.id = t.id_temeilegal
LEFT OUTER JOIN (SELECT id_parinte, SUM(valoare) AS platit FROM Sedinta_Dosar_Taxa WHERE id_parinte IS NOT NULL GROUP BY id_parinte) p
       ON p.id_parinte = t.id_sedinta_dosar_taxa
GO
-- @data is day/month/year, @valoare a number with a decimal point; 0 for @id_parinte and
-- @id_sedinta means none. RETURN 1 when the dossier does not exist.
CREATE PROCEDURE Sedinta_Dosar_Taxa_Adauga
    @id_dosar bigint,
    @id_tip_taxa int,
    @data varchar(10),
    @valoare varchar(15),
    @platitor varchar(200),
    @id_parte bigint,
    @id_parinte bigint,
    @id_sedinta bigint
AS
BEGIN
    SET NOCOUNT ON
    IF NOT EXISTS (SELECT 1 FROM Dosar WHERE id_dosar = @id_dosar) RETURN 1
    INSERT INTO Sedinta_Dosar_Taxa (id_dosar, id_sedinta, id_tiptaxa, data, valoare, platitor, id_parte, id_parinte)
    VALUES (@id_dosar, NULLIF(@id_sedinta, 0), @id_tip_taxa, CONVERT(datetime, @data, 103), CONVERT(decimal(18,2), @valoare),
            @platitor, @id_parte, NULLIF(@id_parinte, 0))
    RETURN 0
END
GO
-- RETURN 1 when the fee or payment (@ID) is not one of the dossier's.
CREATE PROCEDURE Sedinta_Dosar_Taxa_Modifica
    @id_dosar bigint,
    @ID int,
    @id_tip_taxa int,
    @data varchar(10),
    @valoare varchar(15),
    @platitor varchar(200),
    @id_parte bigint,
    @id_parinte bigint,
    @id_sedinta bigint
AS
BEGIN
    SET NOCOUNT ON
    UPDATE Sedinta_Dosar_Taxa
    SET id_tiptaxa = @id_tip_taxa, data = CONVERT(datetime, @data, 103), valoare = CONVERT(decimal(18,2), @valoare),
        platitor = @platitor, id_parte = @id_parte, id_parinte = NULLIF(@id_parinte, 0), id_sedinta = NULLIF(@id_sedinta, 0)
    WHERE id_sedinta_dosar_taxa = @ID AND id_dosar = @id_dosar
    IF @@ROWCOUNT = 0 RETURN 1
    RETURN 0
END
GO
-- A fee goes with its payments. RETURN 1 when it does not exist.
CREATE PROCEDURE Sedinta_Dosar_Taxa_Sterge
    @id bigint
AS
BEGIN
    SET NOCOUNT ON
    IF NOT EXISTS (SELECT 1 FROM Sedinta_Dosar_Taxa WHERE id_sedinta_dosar_taxa = @id) RETURN 1
    DELETE FROM Sedinta_Dosar_Taxa WHERE id_parinte = @id
    DELETE FROM Sedinta_Dosar_Taxa WHERE id_sedinta_dosar_taxa = @id
    RETURN 0
END
GO
INSERT INTO N_TipTaxa (id, nume) VALUES (1, N'Taxă judiciară de timbru'), (2, N'Timbru judiciar'), (3, N'Amendă judiciară')
GO
INSERT INTO N_TaxaTemeiLegal (id, nume) VALUES (1, N'OUG 80/2013 art. 3'), (2, N'OUG 80/2013 art. 4')
GO

-- The summons print (dosar_citativ_tiparire2). A department prints the panel on its summons
-- lists (cu_nr_complet); a panel may be private (shown with [p]); the panel of a dossier's
-- hearing lists its president first (ordine).
ALTER TABLE Departament ADD cu_nr_complet bit NOT NULL DEFAULT 0
GO
ALTER VIEW v_Departament AS
SELECT id_departament, nume, este_registratura, adresa, localitate, cod_postal, CodeOfDataOperator, cu_nr_complet FROM Departament
GO
ALTER TABLE Complet ADD private bit NOT NULL DEFAULT 0
GO
CREATE VIEW v_Sedinta_Informatii_Complete AS
SELECT s.id_sedinta, s.data, s.ora, s.id_complet, c.nume AS complet, c.private, s.id_departament
FROM Sedinta s INNER JOIN Complet c ON c.id_complet = s.id_complet
GO
ALTER TABLE Sedinta_Dosar_Componenta ADD presedinte bit NOT NULL DEFAULT 0, ordine int NULL
GO
ALTER VIEW v_Sedinta_Dosar_Componenta AS SELECT id_sedinta, id_dosar, id_personal, presedinte, ordine FROM Sedinta_Dosar_Componenta
GO
CREATE VIEW v_Sedinta_Dosar_Componenta_Informatii_Complete AS
SELECT c.id_sedinta, c.id_dosar, c.id_personal, c.presedinte, c.ordine, p.nume, p.prenume, p.id_functie, f.nume AS functie
FROM Sedinta_Dosar_Componenta c
INNER JOIN Personal p ON p.id_personal = c.id_personal
LEFT OUTER JOIN L_Functie f ON f.id_functie = p.id_functie
GO
-- A summons list (citativ) of a dossier for a hearing, dated, with the blank rows to leave, and
-- whether it prints the panel (cu_complet) and the matter (IncludeMatter); its summons
-- (citatie), one per party or participant summoned at an address.
CREATE TABLE Citativ (
    id_citativ bigint IDENTITY(1,1) PRIMARY KEY,
    id_dosar bigint NOT NULL,
    id_sedinta bigint NOT NULL,
    data datetime NULL,
    nr_randuri_goale int NULL,
    cu_complet bit NOT NULL DEFAULT 0,
    IncludeMatter bit NULL,
    SalaID int NULL
)
GO
CREATE VIEW v_Citativ AS
SELECT id_citativ, id_dosar, id_sedinta, data, nr_randuri_goale, cu_complet, IncludeMatter, SalaID FROM Citativ
GO
CREATE TABLE Citatie (
    id_citatie bigint IDENTITY(1,1) PRIMARY KEY,
    id_citativ bigint NOT NULL,
    id_parte bigint NULL,
    id_participant bigint NULL,
    id_adresa bigint NULL,
    tip_citatie int NOT NULL DEFAULT 0,
    numar int NULL,
    id_cale_fisier int NULL,
    a_fost_editat_textul bit NOT NULL DEFAULT 0
)
GO
CREATE VIEW v_Citatie AS
SELECT id_citatie, id_citativ, id_parte, id_participant, id_adresa, tip_citatie, numar, id_cale_fisier, a_fost_editat_textul FROM Citatie
GO
INSERT INTO L_Functie (id_functie, nume, in_complet) VALUES (4, N'Magistrat asistent', 1)
GO
INSERT INTO Master_Config (nume_parametru, tip_valoare, valoare_int, valoare_str, descriere) VALUES
('id_functie_grefier', 'int', 3, '3', N'Funcţia grefierului (L_Functie)'),
('id_functie_magistrat_as', 'int', 4, '4', N'Funcţia magistratului asistent (L_Functie)'),
('id_judet_Bucuresti', 'int', NULL, NULL, N'Judeţul Bucureşti (N_Judet)')
GO

-- The forgotten dossiers report (RaportDosareUitate): the dossiers with their matter, stage,
-- object and allocation; the staff with their function; the dossiers' prior-communication
-- versions (under the name the report reads).
CREATE VIEW v_Dosar_Informatii_Complete AS
SELECT d.id_dosar, d.numar, d.numar_chr, d.numar_national, d.data, d.data_inregistrarii, d.id_departament, d.id_tipcategoriecaz,
       c.nume AS tipcategoriecaz, d.id_tipstadiuprocesual, s.nume AS tipstadiuprocesual, d.id_tipobiectdosar, o.denumire AS obiectdosar,
       d.obiect, d.automat, d.data_repartizare, d.complet_responsabil, d.judecator_responsabil, d.data_recomandata, d.DossierIsVisible, d.creator
FROM Dosar d
LEFT OUTER JOIN N_TipCategorieCaz c ON c.id = d.id_tipcategoriecaz
LEFT OUTER JOIN N_TipStadiuProcesual s ON s.id = d.id_tipstadiuprocesual
LEFT OUTER JOIN N_TipObiectDosar o ON o.id_tipobiectdosar = d.id_tipobiectdosar
GO
CREATE VIEW v_Personal_Informatii_Complete AS
SELECT p.id_personal, p.nume, p.prenume, p.id_departament, p.utilizator, p.id_functie, f.nume AS functie, f.in_complet, p.activ
FROM Personal p LEFT OUTER JOIN L_Functie f ON f.id_functie = p.id_functie
GO
CREATE VIEW ComunicariPrealabileVersiune AS
SELECT DISTINCT id_versiune AS id_comunicare_prealabila_versiune, id_dosar FROM ComunicarePrealabila WHERE id_versiune IS NOT NULL
GO

-- A hearing's summary (dosar_sedinta). The roles of the people of a dossier: its parties' and
-- its participants' (participant = 1: prosecutors, lawyers, witnesses); se_citeaza: they are
-- summoned.
CREATE TABLE N_TipParteInDosar (
    id int NOT NULL PRIMARY KEY,
    nume nvarchar(100) NOT NULL,
    participant bit NOT NULL DEFAULT 0,
    se_citeaza bit NOT NULL DEFAULT 1,
    activ bit NOT NULL DEFAULT 1
)
GO
CREATE VIEW v_N_TipParteInDosar AS SELECT id, nume, participant, se_citeaza, activ FROM N_TipParteInDosar
GO
INSERT INTO N_TipParteInDosar (id, nume, participant) VALUES
(1, N'Reclamant', 0), (2, N'Pârât', 0), (3, N'Debitor', 0), (4, N'Creditor', 0), (5, N'Inculpat', 0),
(6, N'Procuror', 1), (7, N'Avocat', 1), (8, N'Martor', 1)
GO
-- The e-mail address a party takes mails of its dossier's documents at (SendMail).
ALTER TABLE Parte ADD email_address varchar(200) NULL
GO
ALTER VIEW v_Parte AS
SELECT id_parte, id_dosar, nume, id_tipcalitateparte, completare_tipcalitateparte, id_tipclass_fond, numar_identificare,
       id_tipnumaridentificare, ordine, ModeOfParticipation, ModeOfInfractions, email_address
FROM Parte
GO
-- The participants of a dossier: its prosecutor, the parties' lawyers (id_parte: whom they
-- represent), witnesses; their role is id_tipparticipant.
CREATE TABLE Participant (
    id_participant bigint IDENTITY(1,1) PRIMARY KEY,
    id_dosar bigint NOT NULL,
    id_parte bigint NULL,
    nume nvarchar(300) NOT NULL,
    id_tipparticipant int NULL,
    id_institutie_src int NULL,
    nume_institutie_src nvarchar(200) NULL,
    email_address varchar(200) NULL
)
GO
CREATE VIEW v_Participant AS
SELECT id_participant, id_dosar, id_parte, nume, id_tipparticipant, id_institutie_src, nume_institutie_src, email_address FROM Participant
GO
CREATE VIEW v_ParticipantCuTip AS
SELECT p.id_participant, p.id_dosar, p.id_parte, p.nume, p.id_tipparticipant, t.nume AS tipparticipant
FROM Participant p LEFT OUTER JOIN N_TipParteInDosar t ON t.id = p.id_tipparticipant
GO
-- Who of a dossier's parties and participants came to a hearing (fizic_prezent).
CREATE TABLE Prezenta (
    id_prezenta bigint IDENTITY(1,1) PRIMARY KEY,
    id_sedinta bigint NOT NULL,
    id_dosar bigint NOT NULL,
    id_parte bigint NULL,
    id_participant bigint NULL,
    fizic_prezent bit NOT NULL DEFAULT 0
)
GO
CREATE VIEW v_Prezenta AS SELECT id_prezenta, id_sedinta, id_dosar, id_parte, id_participant, fizic_prezent FROM Prezenta
GO
-- A dossier's hearing with its decision's name and path.
CREATE VIEW v_Sedinta_Dosar_Informatii_Complete AS
SELECT sd.id_sedinta_dosar, sd.id_sedinta, sd.id_dosar, s.data, s.id_complet, s.id_departament, sd.id_procuror, sd.id_tipdecizie,
       t.nume AS tipdecizie, t.calea_completa AS tipdecizie_calea_completa, sd.data_pronuntare, sd.solutie_sumar, sd.minutes
FROM Sedinta_Dosar sd
INNER JOIN Sedinta s ON s.id_sedinta = sd.id_sedinta
LEFT OUTER JOIN N_TipDecizie t ON t.id = sd.id_tipdecizie
GO
-- A document sent on to another court (the transfer queue) is no longer among the hearing's.
ALTER TABLE Document ADD IsDocumentTransferred bit NOT NULL DEFAULT 0
GO
ALTER VIEW v_Document AS
SELECT id_document, id_dosar, id_departament, id_tipdocument, numar, numar_int, numar_full, data, descriere,
       id_personal_redactare, data_redactare, inchis, genereaza_dosar, SedintaID, DocumentContent, IsDocumentTransferred
FROM Document
GO
-- The documents given in a dossier's hearing, with their type (filtru4 '|INCHEIERE|': a solution
-- document), who drafts them and whether their file is stored (HasDocument).
CREATE VIEW v_Sedinta_Dosar_Document_Informatii_Complete AS
SELECT sdd.id_sedinta_dosar_document, sdd.id_sedinta, sdd.id_dosar, sdd.id_document, d.id_tipdocument, t.nume AS tipdocument,
       t.se_editeaza, t.filtru4, d.numar, d.numar_full, d.data, d.inchis, d.data_redactare, d.id_personal_redactare,
       p.nume AS nume_personal_redactare, p.prenume AS prenume_personal_redactare, d.IsDocumentTransferred,
       CASE WHEN d.DocumentContent IS NULL THEN 0 ELSE 1 END AS HasDocument, sd.data_pronuntare
FROM Sedinta_Dosar_Document sdd
INNER JOIN Document d ON d.id_document = sdd.id_document
INNER JOIN N_TipDocument t ON t.id = d.id_tipdocument
LEFT OUTER JOIN Personal p ON p.id_personal = d.id_personal_redactare
LEFT OUTER JOIN Sedinta_Dosar sd ON sd.id_sedinta = sdd.id_sedinta AND sd.id_dosar = sdd.id_dosar
GO
UPDATE N_TipDocument SET filtru4 = '|INCHEIERE|' WHERE id IN (1, 2)
GO
-- The prosecutor of the dossier in the hearing (NULL: none). RETURN 1 when the dossier is not on
-- the hearing.
CREATE PROCEDURE Sedinta_Dosar_Procuror_Modifica
    @id_sedinta bigint,
    @id_dosar bigint,
    @id_procuror bigint
AS
BEGIN
    SET NOCOUNT ON
    UPDATE Sedinta_Dosar SET id_procuror = @id_procuror WHERE id_sedinta = @id_sedinta AND id_dosar = @id_dosar
    IF @@ROWCOUNT = 0 RETURN 1
    RETURN 0
END
GO

-- The parties as the summons and the hearing list print them: their role's name, their order in
-- the dossier, whether they are judged under arrest (in this dossier or generally) and their
-- kind of organisation; a person's sex and county of birth.
ALTER TABLE Parte ADD ordine_in_dosar int NULL, id_tiporganizatieparte int NULL, JudecatInStareDeArestInAceastaCauza bit NULL
GO
ALTER TABLE Parte_Detalii ADD judecat_in_arest bit NULL, sex bit NULL, judet_nastere nvarchar(100) NULL
GO
ALTER VIEW v_Parte_Parte_Detalii AS
SELECT p.id_parte, p.id_dosar, p.nume, p.id_tipnumaridentificare, p.numar_identificare, p.ModeOfParticipation, p.ModeOfInfractions,
       d.pf_nume, d.pf_prenume, d.pf_initiala, d.nume_tata, d.nume_mama, d.data_nastere, d.loc_nastere, d.minor,
       d.DataEmiteriiMandatulu, d.DataExpirariiMandatulu, d.EvdetPrisonerId,
       p.id_tipcalitateparte, t.nume AS tipcalitateparte, p.completare_tipcalitateparte, p.ordine, p.ordine_in_dosar,
       p.id_tiporganizatieparte, p.JudecatInStareDeArestInAceastaCauza, d.judecat_in_arest, d.sex, d.judet_nastere
FROM Parte p
LEFT OUTER JOIN Parte_Detalii d ON d.id_parte = p.id_parte
LEFT OUTER JOIN N_TipParteInDosar t ON t.id = p.id_tipcalitateparte
GO
-- The summons of a list given to parties, and those given to participants (id_parte there is
-- the participant; ordine and ordineParte: the order of the party he represents).
CREATE VIEW v_Citativ_Citatie_Parte_ALL AS
SELECT c.id_citativ, c.id_citatie, p.id_parte, p.nume, t.nume AS tipparteindosar, p.completare_tipcalitateparte, a.adresa, j.nume AS judet,
       c.numar, ISNULL(pd.judecat_in_arest, 0) AS judecat_in_arest, pd.nume_tata, pd.nume_mama, pd.data_nastere, pd.loc_nastere, pd.sex,
       pd.judet_nastere, ISNULL(ad.tip_adresa, 0) AS tip_adresa, c.id_adresa, c.id_participant, c.tip_citatie, p.ordine,
       p.ordine_in_dosar AS ordineDetalii
FROM Citatie c
INNER JOIN Parte p ON p.id_parte = c.id_parte
LEFT OUTER JOIN N_TipParteInDosar t ON t.id = p.id_tipcalitateparte
LEFT OUTER JOIN Parte_Detalii pd ON pd.id_parte = p.id_parte
LEFT OUTER JOIN Adresa a ON a.id_adresa = c.id_adresa
LEFT OUTER JOIN Adresa_Detalii ad ON ad.id_adresa = c.id_adresa
LEFT OUTER JOIN N_Judet j ON j.id = a.id_judet
GO
CREATE VIEW v_Citativ_Citatie_Participant_ALL AS
SELECT c.id_citativ, c.id_citatie, r.id_participant AS id_parte, r.nume, t.nume AS tipparteindosar, CAST(NULL AS nvarchar(200)) AS completare_tipcalitateparte,
       a.adresa, j.nume AS judet, c.numar, c.id_adresa, p.ordine, p.ordine AS ordineParte, p.ordine_in_dosar AS ordineParteDetalii
FROM Citatie c
INNER JOIN Participant r ON r.id_participant = c.id_participant
LEFT OUTER JOIN Parte p ON p.id_parte = r.id_parte
LEFT OUTER JOIN N_TipParteInDosar t ON t.id = r.id_tipparticipant
LEFT OUTER JOIN Adresa a ON a.id_adresa = c.id_adresa
LEFT OUTER JOIN N_Judet j ON j.id = a.id_judet
GO

-- Queues a mail of a document to the parties and participants of its dossier that have an
-- e-mail address: those in @ids_parti ("<id_parte>_1,<id_participant>_2,..."), or all of them
-- when it is NULL. Its recipients wait in MailSendingDetail (no data_trimitere yet) for the
-- mail service. @iErrorCode 1: the document has no file stored, nothing is queued.
CREATE PROCEDURE Document_SendMail
    @id_dosar bigint,
    @id_document bigint,
    @id_utilizator int,
    @ids_parti varchar(4000),
    @iErrorCode int OUTPUT
AS
BEGIN
    SET NOCOUNT ON
    DECLARE @id int, @lista varchar(4002)
    IF NOT EXISTS (SELECT 1 FROM Document WHERE id_document = @id_document AND id_dosar = @id_dosar AND DocumentContent IS NOT NULL)
    BEGIN
        SET @iErrorCode = 1
        RETURN
    END
    SET @lista = ',' + @ids_parti + ','
    INSERT INTO MailSending (id_dosar, id_document, id_utilizator) VALUES (@id_dosar, @id_document, @id_utilizator)
    SET @id = SCOPE_IDENTITY()
    INSERT INTO MailSendingDetail (id_mailsending, adrese_email, status)
    SELECT @id, email_address, N'În aşteptare' FROM Parte
    WHERE id_dosar = @id_dosar AND email_address IS NOT NULL
      AND (@lista IS NULL OR CHARINDEX(',' + CAST(id_parte AS varchar(30)) + '_1,', @lista) > 0)
    UNION ALL
    SELECT @id, email_address, N'În aşteptare' FROM Participant
    WHERE id_dosar = @id_dosar AND email_address IS NOT NULL
      AND (@lista IS NULL OR CHARINDEX(',' + CAST(id_participant AS varchar(30)) + '_2,', @lista) > 0)
    SET @iErrorCode = 0
END
GO

-- The document editor (DocumentEditView): a document's stored file, and the template of its
-- type a document without one starts from (a path under the site root).
CREATE VIEW v_DocumentContents AS SELECT id_document, DocumentContent FROM Document
GO
UPDATE N_TipDocument SET cale_fisier = 'Templates\Document.doc' WHERE id IN (1, 2)
GO
