-- Objects of the dossier's creation (dosar_creare.aspx) and search (Dosar_cautare.aspx): the rest of
-- the dossier's columns (read by 019/020's SqlClientDossier through v_Dosar), its objects (the main
-- one and the secondary ones), the dossier it came from at another court (Dosar_Inclus), the
-- document that started it and its outside flow, the associated dossiers,
-- the lists the creation form offers and the procedures that register a dossier.
USE ecris_cdms_2007
GO

-- The user message the pages show as it is (SqlError number 50001).
EXEC sp_addmessage @msgnum = 50001, @severity = 16, @msgtext = N'%s', @replace = 'replace'
GO

-- The rest of a dossier: final decision and its date, distribution reason,
-- incompatible panels, the minors/arrested flags as |1|2| (1 minors, 2 arrested, 3 criminal
-- investigation, 4 preliminary chamber; |0| none), counts of parties and volumes, the second
-- procedural stage, crime objects, archiving, the preliminary-referral fields (texte_lege,
-- continut_sesizare, cuvinte_cheie, id_departamente: ids joined by commas), the persons to alert
-- as |id|id| and, for a number taken from another court, the count of its dossiers there.
ALTER TABLE Dosar ADD
    id_tipdecizie_finala int NULL,
    data_solutionare datetime NULL,
    motiv_repartizare nvarchar(500) NULL,
    lista_complete_incompatibile varchar(500) NULL,
    minori_arestati varchar(20) NULL,
    obiectdosarart13cp bit NULL,
    NumberOfComponents smallint NULL,
    NumberOfParties smallint NULL,
    id_tipstadiuprocesual2 int NULL,
    CrimeObjects bit NOT NULL DEFAULT 0,
    CrimeObjectsText nvarchar(1000) NULL,
    ArchivingDate datetime NULL,
    StatisticalComplete bit NOT NULL DEFAULT 0,
    family_violence bit NULL,
    texte_lege nvarchar(500) NULL,
    continut_sesizare nvarchar(1000) NULL,
    cuvinte_cheie nvarchar(500) NULL,
    id_departamente varchar(50) NULL,
    rejudecare_ncpp bit NULL,
    alte_persoane_alertabile varchar(1000) NULL,
    CreatedDossiersNumber int NULL
GO
ALTER VIEW v_Dosar AS
SELECT id_dosar, numar, numar_chr, numar_national, data, data_initiala, data_inregistrarii, id_departament,
       id_tipcategoriecaz, id_tipstadiuprocesual, id_tipobiectdosar, obiect, obiectdosar, confidential, automat,
       data_repartizare, DossierIsVisible, creator, judecator_responsabil, id_tiptermen, complexitate,
       id_tipdecizie_finala, data_solutionare, motiv_repartizare, lista_complete_incompatibile, minori_arestati,
       obiectdosarart13cp, NumberOfComponents, NumberOfParties, id_tipstadiuprocesual2, CrimeObjects, CrimeObjectsText,
       ArchivingDate, StatisticalComplete, family_violence, acte_prealabile_finalizate, texte_lege, continut_sesizare,
       cuvinte_cheie, id_departamente, procedura_filtru_finalizate, camera_preliminara_finalizate, rejudecare_ncpp,
       alte_persoane_alertabile, CreatedDossiersNumber
FROM Dosar
GO

-- Object types: whether they are family violence, and filtru1 (penal: 1 or NULL under the old
-- code CPP, 2 and up under NCPP).
ALTER TABLE N_TipObiectDosar ADD
    family_violence bit NOT NULL DEFAULT 0,
    filtru1 int NULL
GO
ALTER VIEW v_N_TipObiectDosar AS
SELECT id_tipobiectdosar, denumire, id_tipcategoriecaz, activ, id_tiptermen, complexitate, perioda_archivare,
       family_violence, filtru1
FROM N_TipObiectDosar
GO

-- The objects of a dossier: one main (principal = 1, the one Dosar.id_tipobiectdosar names) and
-- the secondary ones. Closed is set when the object is closed statistically.
CREATE TABLE Dosar_Obiect (
    id_dosar_obiect bigint IDENTITY(1,1) PRIMARY KEY,
    id_dosar bigint NOT NULL,
    id_tipobiectdosar int NOT NULL,
    obiectdosar nvarchar(500) NULL,
    principal bit NOT NULL DEFAULT 0,
    obiectdosarart13cp bit NULL,
    family_violence bit NULL,
    Closed bit NOT NULL DEFAULT 0
)
GO
CREATE VIEW v_Dosar_Obiect AS
SELECT id_dosar_obiect, id_dosar, id_tipobiectdosar, obiectdosar, principal, obiectdosarart13cp, family_violence, Closed
FROM Dosar_Obiect
GO
-- With the matter's name and the object type's complexity; HasAttributes is 0 (no legal
-- qualification rows are kept for a dossier's objects).
CREATE VIEW v_Dosar_Obiect_Informatii_Complete AS
SELECT o.id_dosar_obiect, o.id_dosar, o.id_tipobiectdosar, o.obiectdosar, o.principal, o.obiectdosarart13cp,
       o.family_violence, o.Closed, t.denumire, c.nume AS tipcategoriecaz, t.complexitate, 0 AS HasAttributes
FROM Dosar_Obiect o
INNER JOIN N_TipObiectDosar t ON t.id_tipobiectdosar = o.id_tipobiectdosar
LEFT OUTER JOIN N_TipCategorieCaz c ON c.id = t.id_tipcategoriecaz
GO

-- The dossiers a dossier comes from or holds (the dossier at the court it came from, joined ones).
CREATE TABLE Dosar_Inclus (
    id_dosar_inclus bigint IDENTITY(1,1) PRIMARY KEY,
    id_dosar bigint NOT NULL,
    numar varchar(50) NULL,
    data datetime NULL,
    id_institutie int NULL,
    sectia nvarchar(50) NULL,
    id_tipstadiuprocesual int NULL,
    id_tip_decizie int NULL,
    numar_decizie varchar(15) NULL,
    data_decizie datetime NULL,
    nr_volume int NULL,
    numar_ordonata varchar(20) NULL,
    data_ordonata datetime NULL
)
GO
CREATE VIEW v_Dosar_Inclus AS
SELECT id_dosar_inclus, id_dosar, numar, data, id_institutie, sectia, id_tipstadiuprocesual, id_tip_decizie,
       numar_decizie, data_decizie, nr_volume, numar_ordonata, data_ordonata
FROM Dosar_Inclus
GO

-- A document's outside flow: the institution or person (denumire) it came from or goes to, the
-- number and date of their address.
CREATE TABLE Document_Flux_Extern (
    id_document_flux_extern bigint IDENTITY(1,1) PRIMARY KEY,
    id_document bigint NOT NULL,
    id_institutie int NULL,
    denumire nvarchar(200) NULL,
    data datetime NULL,
    data_adresa datetime NULL,
    numar_adresa varchar(50) NULL,
    data_confirmare datetime NULL,
    destination_date datetime NULL
)
GO
CREATE VIEW v_Document_Flux_Extern AS
SELECT id_document_flux_extern, id_document, id_institutie, denumire, data, data_adresa, numar_adresa, data_confirmare,
       destination_date
FROM Document_Flux_Extern
GO
CREATE VIEW v_Document_Document_Flux_Extern AS
SELECT d.id_document, d.id_dosar, d.id_tipdocument, d.numar, d.data, d.genereaza_dosar, f.id_document_flux_extern,
       f.id_institutie, f.denumire, f.numar_adresa, f.data_adresa
FROM Document d
INNER JOIN Document_Flux_Extern f ON f.id_document = d.id_document
GO

-- Associated dossiers: numar_national is associated with (taken over from, or identical to) the
-- dossier ParentNumarNational; Identical marks the identical ones.
CREATE TABLE Dosar_Associated (
    id bigint IDENTITY(1,1) PRIMARY KEY,
    numar_national varchar(25) NOT NULL,
    ParentNumarNational varchar(25) NOT NULL,
    Identical bit NOT NULL DEFAULT 0,
    data datetime NOT NULL DEFAULT GETDATE()
)
GO
CREATE VIEW v_Dosar_Associated AS
SELECT id, numar_national, ParentNumarNational, Identical, data FROM Dosar_Associated
GO

-- Institutions a dossier comes from: courts (id_tipentitatejudiciara 2), prosecutors' offices
-- (1) and investigation bodies (3).
CREATE VIEW v_N_Institutie_InstantaParchetOrganCercetare AS
SELECT id, nume, activ, id_tipentitatejudiciara FROM Institutie WHERE id_tipentitatejudiciara IN (1, 2, 3)
GO

-- The dossiers as the creation and search lists show them.
CREATE VIEW v_Dosar_Creare AS
SELECT d.id_dosar, d.numar, d.numar_chr, d.numar_national, d.data, d.id_departament, dep.nume AS DepartamentNume,
       d.id_tipcategoriecaz, d.id_tipstadiuprocesual, s.nume AS tipstadiuprocesual, s.nume AS tipstadiuprocesualobiectdosar,
       d.id_tipobiectdosar, o.denumire AS tipobiectdosar, d.obiect, d.obiectdosar, d.minori_arestati, d.texte_lege,
       d.continut_sesizare, d.cuvinte_cheie, d.id_tipdecizie_finala, d.data_solutionare, d.automat, d.confidential,
       d.creator, d.DossierIsVisible, d.data_initiala, d.complet_responsabil, d.judecator_responsabil, d.alte_persoane_alertabile
FROM Dosar d
INNER JOIN Departament dep ON dep.id_departament = d.id_departament
LEFT OUTER JOIN N_TipStadiuProcesual s ON s.id = d.id_tipstadiuprocesual
LEFT OUTER JOIN N_TipObiectDosar o ON o.id_tipobiectdosar = d.id_tipobiectdosar
GO

-- The dossiers a registry sent to a department as it registered them (the creation page's
-- DepartmentDistribute, with are_modul_repartizare_dosare_sectie on): who sent them, when, and
-- whether the department was chosen automatically.
CREATE TABLE Dosar_Repartizare_Departament (
    id int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    id_dosar bigint NOT NULL,
    id_departament int NOT NULL,
    id_personal int NOT NULL,
    automat bit NOT NULL DEFAULT 1,
    data_repartizare datetime NOT NULL DEFAULT GETDATE()
)
GO
CREATE VIEW v_Dosar_Repartizare_Departament AS
SELECT c.id_dosar, c.numar_chr, c.tipstadiuprocesual, c.data, c.numar_national, c.tipstadiuprocesualobiectdosar,
       c.tipobiectdosar, c.obiect, c.obiectdosar, dep.nume AS departament, r.id_departament, r.id_personal, r.automat, r.data_repartizare
FROM Dosar_Repartizare_Departament r
INNER JOIN v_Dosar_Creare c ON c.id_dosar = r.id_dosar
INNER JOIN Departament dep ON dep.id_departament = r.id_departament
GO

-- Registers a dossier (the creation page, and the transfer from a prosecutor's office with fewer
-- parameters). Dates come as dd/mm/yyyy [hh:mi:ss] text. Without @numar_unic_caz the register
-- gives the next national number of the dossier's year (number/court/year); a given number must
-- be new. The main object goes to Dosar_Obiect, the starting document (@id_tipdocument) with its
-- outside flow to Document and Document_Flux_Extern, the dossier at the source court
-- (@nr_dosar_src) to Dosar_Inclus; its complexity and term follow its objects' types, and it waits
-- for the automatic distribution (automat 1). RETURN 0; errors the user must read are raised as 50001.
CREATE PROCEDURE Dosar_Adauga
    @id_departament int OUTPUT,
    @data_dosar varchar(20),
    @data_initiala_dosar varchar(20) = NULL,
    @numar_int bigint = NULL,
    @numar_chr varchar(20) = NULL,
    @id_tipcategoriecaz int,
    @Id_StadiuProcesual int,
    @Id_StadiuProcesual2 int = NULL,
    @id_tipdocument int = NULL,
    @text_src nvarchar(100) = NULL,
    @id_institutie_src int = NULL,
    @texte_lege nvarchar(500) = NULL,
    @continut_sesizare nvarchar(1000) = NULL,
    @cuvinte_cheie nvarchar(500) = NULL,
    @id_departamente varchar(50) = NULL,
    @nr_dosar_src varchar(50) = NULL,
    @nr_document varchar(50) = NULL,
    @data_document varchar(20) = NULL,
    @numar_in_registru varchar(20) = NULL,
    @data_primire_document varchar(20) = NULL,
    @numar_unic_caz varchar(25) = NULL,
    @id_dosar bigint OUTPUT,
    @dt_DC varchar(20) = NULL,
    @id_tipstadiuprocesual_DC bigint = NULL,
    @id_tip_decizie_DC bigint = NULL,
    @numar_decizie_DC varchar(15) = NULL,
    @dt_dec_DC varchar(10) = NULL,
    @id_tipobiect bigint = NULL,
    @obiectdosar nvarchar(500) = NULL,
    @minori_arestati varchar(20) = NULL,
    @id_tiptermen bigint = NULL,
    @id_user int,
    @numar_unic_caz_out varchar(25) OUTPUT,
    @sectia_DC nvarchar(50) = NULL,
    @obiectdosarart13cp bit = NULL,
    @number_of_parties smallint = NULL,
    @number_of_components smallint = NULL,
    @DBArchiveName varchar(200) = NULL,
    @numar_national_sursa varchar(25) = NULL,
    @addStatistics bit = 0,
    @numar_national_versionare varchar(25) = NULL,
    @isVersionedNeedNewId bit = 0,
    @IdenticalDossiers varchar(4000) = NULL,
    @confidential bit = 0,
    @rejudecare_ncpp bit = 0,
    @numar_ordonata varchar(20) = NULL,
    @data_ordonata smalldatetime = NULL,
    @family_violence bit = NULL,
    @DepartmentDistribute bit = 0
AS
BEGIN
    SET NOCOUNT ON
    DECLARE @data datetime, @an int, @nr int, @id_instanta int, @mesaj nvarchar(400), @id_document bigint
    SET @data = CONVERT(datetime, @data_dosar, 103)
    SET @an = YEAR(@data)
    SELECT @id_instanta = id FROM Institutie WHERE curenta = 1
    -- Registered by a registry for distribution: the dossier goes to the department that is not a
    -- registry and has the fewest dossiers (the lowest id among equals), given back to the caller.
    IF @DepartmentDistribute = 1
        SELECT TOP 1 @id_departament = dp.id_departament FROM Departament dp WHERE dp.este_registratura = 0
        ORDER BY (SELECT COUNT(*) FROM Dosar d WHERE d.id_departament = dp.id_departament), dp.id_departament

    IF @numar_unic_caz IS NULL
    BEGIN
        SELECT @nr = ISNULL(MAX(numar_national), 0) + 1 FROM Dosar_Registru_Unic WHERE an = @an
        SET @numar_unic_caz_out = CAST(@nr AS varchar(10)) + '/' + CAST(@id_instanta AS varchar(10)) + '/' + CAST(@an AS varchar(4))
        -- A number some dossier holds already (one the register lost) is passed over.
        WHILE EXISTS (SELECT 1 FROM Dosar WHERE numar_national = @numar_unic_caz_out)
        BEGIN
            SET @nr = @nr + 1
            SET @numar_unic_caz_out = CAST(@nr AS varchar(10)) + '/' + CAST(@id_instanta AS varchar(10)) + '/' + CAST(@an AS varchar(4))
        END
    END
    ELSE
    BEGIN
        IF EXISTS (SELECT 1 FROM Dosar WHERE numar_national = @numar_unic_caz)
        BEGIN
            SET @mesaj = N'Dosarul cu numărul ' + @numar_unic_caz + N' există deja.'
            RAISERROR (50001, 16, 1, @mesaj)
            RETURN 1
        END
        SET @nr = CAST(LEFT(@numar_unic_caz, CHARINDEX('/', @numar_unic_caz) - 1) AS int)
        SET @numar_unic_caz_out = @numar_unic_caz
    END

    INSERT INTO Dosar (numar, numar_chr, numar_national, data, data_initiala, id_departament, id_tipcategoriecaz,
        id_tipstadiuprocesual, id_tipstadiuprocesual2, id_tipobiectdosar, obiectdosar, obiectdosarart13cp, family_violence,
        minori_arestati, id_tiptermen, confidential, rejudecare_ncpp, creator, NumberOfParties, NumberOfComponents,
        texte_lege, continut_sesizare, cuvinte_cheie, id_departamente, automat)
    VALUES (ISNULL(@numar_int, @nr), @numar_chr, @numar_unic_caz_out, @data, ISNULL(CONVERT(datetime, @data_initiala_dosar, 103), @data),
        @id_departament, @id_tipcategoriecaz, @Id_StadiuProcesual, NULLIF(@Id_StadiuProcesual2, 0), @id_tipobiect, @obiectdosar,
        @obiectdosarart13cp, @family_violence, ISNULL(@minori_arestati, '|0|'), @id_tiptermen, ISNULL(@confidential, 0),
        ISNULL(@rejudecare_ncpp, 0), @id_user, @number_of_parties, @number_of_components, @texte_lege, @continut_sesizare,
        @cuvinte_cheie, @id_departamente, 1)
    SET @id_dosar = SCOPE_IDENTITY()

    INSERT INTO Dosar_Registru_Unic (numar_national, an, id_dosar) VALUES (@nr, @an, @id_dosar)
    IF @DepartmentDistribute = 1
        INSERT INTO Dosar_Repartizare_Departament (id_dosar, id_departament, id_personal, automat) VALUES (@id_dosar, @id_departament, @id_user, 1)

    IF @id_tipobiect IS NOT NULL
        INSERT INTO Dosar_Obiect (id_dosar, id_tipobiectdosar, obiectdosar, principal, obiectdosarart13cp, family_violence)
        VALUES (@id_dosar, @id_tipobiect, @obiectdosar, 1, @obiectdosarart13cp, @family_violence)

    IF ISNULL(@id_tipdocument, 0) <> 0
    BEGIN
        INSERT INTO Document (id_dosar, id_departament, id_tipdocument, numar, data, genereaza_dosar)
        VALUES (@id_dosar, @id_departament, @id_tipdocument, @numar_in_registru,
                ISNULL(CONVERT(datetime, @data_primire_document, 103), @data), 1)
        SET @id_document = SCOPE_IDENTITY()
        IF @id_institutie_src IS NOT NULL OR @text_src IS NOT NULL
            INSERT INTO Document_Flux_Extern (id_document, id_institutie, denumire, data, data_adresa, numar_adresa)
            VALUES (@id_document, @id_institutie_src, @text_src, ISNULL(CONVERT(datetime, @data_primire_document, 103), @data),
                    CONVERT(datetime, @data_document, 103), @nr_document)
    END

    IF @nr_dosar_src IS NOT NULL
        INSERT INTO Dosar_Inclus (id_dosar, numar, data, id_institutie, sectia, id_tipstadiuprocesual, id_tip_decizie,
            numar_decizie, data_decizie, numar_ordonata, data_ordonata)
        VALUES (@id_dosar, @nr_dosar_src, CONVERT(datetime, @dt_DC, 103), @id_institutie_src, @sectia_DC,
            NULLIF(@id_tipstadiuprocesual_DC, 0), NULLIF(@id_tip_decizie_DC, 0), @numar_decizie_DC,
            CONVERT(datetime, @dt_dec_DC, 103), @numar_ordonata, @data_ordonata)

    IF @IdenticalDossiers IS NOT NULL
        INSERT INTO Dosar_Associated (numar_national, ParentNumarNational, Identical)
        SELECT @numar_unic_caz_out, numar_national, 1 FROM Dosar
        WHERE CHARINDEX(',' + numar_national + ',', ',' + @IdenticalDossiers + ',') > 0
    IF @numar_national_versionare IS NOT NULL
        INSERT INTO Dosar_Associated (numar_national, ParentNumarNational) VALUES (@numar_unic_caz_out, @numar_national_versionare)
    EXEC Dossier_Complexity_Update @id_dosar
    RETURN 0
END
GO

-- Adds an object to a dossier (a secondary one: the main one is added with the dossier).
-- RETURN 0; 1 when the dossier does not exist, 2 when the object type does not, 3 when the dossier
-- already has an object of that type.
CREATE PROCEDURE Dosar_Obiect_Adauga
    @id_dosar bigint,
    @id_tipobiectdosar int,
    @obiectdosar nvarchar(500) = NULL,
    @obiectdosarart13cp bit = NULL,
    @family_violence bit = NULL,
    @userID int = NULL,
    @ip varchar(50) = NULL,
    @numar_national_sursa varchar(25) = NULL,
    @addStatistics bigint = 0
AS
BEGIN
    SET NOCOUNT ON
    IF NOT EXISTS (SELECT 1 FROM Dosar WHERE id_dosar = @id_dosar) RETURN 1
    IF NOT EXISTS (SELECT 1 FROM N_TipObiectDosar WHERE id_tipobiectdosar = @id_tipobiectdosar) RETURN 2
    IF EXISTS (SELECT 1 FROM Dosar_Obiect WHERE id_dosar = @id_dosar AND id_tipobiectdosar = @id_tipobiectdosar) RETURN 3
    INSERT INTO Dosar_Obiect (id_dosar, id_tipobiectdosar, obiectdosar, principal, obiectdosarart13cp, family_violence)
    VALUES (@id_dosar, @id_tipobiectdosar, @obiectdosar, 0, @obiectdosarart13cp, @family_violence)
    EXEC Dossier_Complexity_Update @id_dosar
    RETURN 0
END
GO

-- Seed: the court is a court (judiciary entity 2), a prosecutor's office and another court (at
-- the transfer service's address) as sources, object types with a family-violence one and the NCPP filter, the ways of
-- relating dossiers, and the master-config values the creation and search read (the
-- preliminary-referral ones serve the supreme court only: 0 elsewhere).
UPDATE Institutie SET id_tipentitatejudiciara = 2 WHERE id = 2
GO
INSERT INTO Institutie (id, nume, localitate, judet, ECRIS_appserver, id_tipentitatejudiciara, curenta) VALUES
(3, N'Parchetul de pe lângă Tribunalul Exemplu', N'Bucureşti', N'Bucureşti', NULL, 1, 0),
(4, N'Judecătoria Exemplu', N'Bucureşti', N'Bucureşti', '127.0.0.1:8093', 2, 0)
GO
UPDATE N_TipObiectDosar SET filtru1 = 2 WHERE id_tipobiectdosar = 2
GO
INSERT INTO N_TipObiectDosar (id_tipobiectdosar, denumire, id_tipcategoriecaz, family_violence, filtru1) VALUES
(3, N'contestaţie la executare', 2, 0, NULL),
(4, N'ordin de protecţie', 2, 1, NULL),
(5, N'divorţ', 2, 0, NULL),
(6, N'furt calificat', 1, 0, 1)
GO
INSERT INTO Master_Config (nume_parametru, tip_valoare, valoare_int, valoare_str, descriere) VALUES
('id_institutie_parchet', 'int', 1, '1', N'Tipul de entitate judiciară al parchetelor (sursele listate primele la penal)'),
('id_dep_sesizare_prealabila', 'int', 0, '0', N'Secţia sesizărilor prealabile (doar la instanţa supremă)'),
('id_stadiu_sesizare_prealabila', 'int', 0, '0', N'Stadiul procesual al sesizărilor prealabile (doar la instanţa supremă)'),
('id_dep_ril', 'int', 0, '0', N'Secţia recursurilor în interesul legii (doar la instanţa supremă)'),
('id_stadiu_ril', 'int', 0, '0', N'Stadiul procesual al recursurilor în interesul legii (doar la instanţa supremă)'),
('departamente_sesizare_prealabila', 'varchar', NULL, '', N'Secţiile care pot fi sesizate (id-uri despărţite prin virgulă)')
GO

-- Keeps a dossier's complexity (the sum of its objects' types' complexity) and, when it has none,
-- the distribution term of its main object's type. RETURN 0.
CREATE PROCEDURE Dossier_Complexity_Update
    @id_dosar bigint
AS
BEGIN
    SET NOCOUNT ON
    UPDATE Dosar SET complexitate = (SELECT SUM(ISNULL(t.complexitate, 0)) FROM Dosar_Obiect o
                                     INNER JOIN N_TipObiectDosar t ON t.id_tipobiectdosar = o.id_tipobiectdosar
                                     WHERE o.id_dosar = @id_dosar),
                     id_tiptermen = ISNULL(id_tiptermen, (SELECT t.id_tiptermen FROM N_TipObiectDosar t
                                                         WHERE t.id_tipobiectdosar = Dosar.id_tipobiectdosar))
    WHERE id_dosar = @id_dosar
    RETURN 0
END
GO

-- Modifies a dossier's general data and its main object. @data comes as yyyy-mm-ddThh:mi:ss and
-- @data_initiala as yyyymmdd, whatever the page's culture; '' leaves no date.
-- RETURN 0; 1 when the dossier does not exist.
CREATE PROCEDURE Dosar_Modifica
    @id bigint,
    @id_departament int,
    @numar int,
    @numar_chr varchar(25),
    @data varchar(30),
    @data_initiala varchar(30),
    @id_stadiu_procesual int,
    @id_categorie_caz int,
    @confidential bit,
    @minori_arestati varchar(20),
    @id_tipobiect int,
    @obiectdosar nvarchar(500),
    @id_user int,
    @obiectdosarart13cp bit,
    @DossierIsVisible bit,
    @CrimeObjects bit,
    @CrimeObjectsText nvarchar(1000),
    @id_tipstadiuprocesual2 int,
    @family_violence bit,
    @ArchivingDate datetime,
    @StatisticalComplete bit,
    @DBArchiveName varchar(200),
    @NumberOfParties smallint,
    @NumberOfComponents smallint,
    @judecator_responsabil int,
    @acte_prealabile_finalizate bit,
    @texte_lege nvarchar(500),
    @continut_sesizare nvarchar(1000),
    @cuvinte_cheie nvarchar(500),
    @id_departs varchar(50),
    @procedura_filtru_finalizate bit,
    @camera_preliminara_finalizate bit,
    @rejudecare_ncpp bit,
    @alte_persoane_alertabile varchar(1000)
AS
BEGIN
    SET NOCOUNT ON
    IF NOT EXISTS (SELECT 1 FROM Dosar WHERE id_dosar = @id) RETURN 1
    DECLARE @d datetime, @di datetime
    IF ISNULL(@data, '') <> ''
        SET @d = CONVERT(datetime, @data, 126)
    IF ISNULL(@data_initiala, '') <> ''
        SET @di = CONVERT(datetime, @data_initiala, 112)
    UPDATE Dosar SET id_departament = @id_departament, numar = ISNULL(@numar, numar), numar_chr = @numar_chr, data = @d,
        data_initiala = @di, id_tipstadiuprocesual = @id_stadiu_procesual, id_tipcategoriecaz = @id_categorie_caz,
        confidential = ISNULL(@confidential, 0), minori_arestati = @minori_arestati, id_tipobiectdosar = @id_tipobiect,
        obiectdosar = @obiectdosar, obiectdosarart13cp = @obiectdosarart13cp, DossierIsVisible = ISNULL(@DossierIsVisible, 1),
        CrimeObjects = ISNULL(@CrimeObjects, 0), CrimeObjectsText = @CrimeObjectsText, id_tipstadiuprocesual2 = @id_tipstadiuprocesual2,
        family_violence = @family_violence, ArchivingDate = @ArchivingDate, StatisticalComplete = ISNULL(@StatisticalComplete, 0),
        NumberOfParties = @NumberOfParties, NumberOfComponents = @NumberOfComponents, judecator_responsabil = NULLIF(@judecator_responsabil, 0),
        acte_prealabile_finalizate = ISNULL(@acte_prealabile_finalizate, 0), texte_lege = @texte_lege,
        continut_sesizare = @continut_sesizare, cuvinte_cheie = @cuvinte_cheie, id_departamente = @id_departs,
        procedura_filtru_finalizate = ISNULL(@procedura_filtru_finalizate, 0),
        camera_preliminara_finalizate = ISNULL(@camera_preliminara_finalizate, 0), rejudecare_ncpp = @rejudecare_ncpp,
        alte_persoane_alertabile = @alte_persoane_alertabile
    WHERE id_dosar = @id
    IF EXISTS (SELECT 1 FROM Dosar_Obiect WHERE id_dosar = @id AND principal = 1)
        UPDATE Dosar_Obiect SET id_tipobiectdosar = @id_tipobiect, obiectdosar = @obiectdosar,
            obiectdosarart13cp = @obiectdosarart13cp, family_violence = @family_violence
        WHERE id_dosar = @id AND principal = 1
    ELSE IF @id_tipobiect IS NOT NULL
        INSERT INTO Dosar_Obiect (id_dosar, id_tipobiectdosar, obiectdosar, principal, obiectdosarart13cp, family_violence)
        VALUES (@id, @id_tipobiect, @obiectdosar, 1, @obiectdosarart13cp, @family_violence)
    RETURN 0
END
GO

-- Modifies a secondary object of a dossier. RETURN 0; 1 when it is not a secondary object of the
-- dossier, 3 when the dossier has another object of the new type.
CREATE PROCEDURE Dosar_Obiect_Modifica
    @id_dosar_obiect bigint,
    @id_dosar bigint,
    @id_tipobiectdosar int,
    @obiectdosar nvarchar(500) = NULL,
    @obiectdosarart13cp bit = NULL,
    @family_violence bit = NULL,
    @userID int = NULL,
    @ip varchar(50) = NULL
AS
BEGIN
    SET NOCOUNT ON
    IF NOT EXISTS (SELECT 1 FROM Dosar_Obiect WHERE id_dosar_obiect = @id_dosar_obiect AND id_dosar = @id_dosar AND principal = 0) RETURN 1
    IF EXISTS (SELECT 1 FROM Dosar_Obiect WHERE id_dosar = @id_dosar AND id_tipobiectdosar = @id_tipobiectdosar AND id_dosar_obiect <> @id_dosar_obiect) RETURN 3
    UPDATE Dosar_Obiect SET id_tipobiectdosar = @id_tipobiectdosar, obiectdosar = @obiectdosar,
        obiectdosarart13cp = @obiectdosarart13cp, family_violence = @family_violence
    WHERE id_dosar_obiect = @id_dosar_obiect
    EXEC Dossier_Complexity_Update @id_dosar
    RETURN 0
END
GO

-- Deletes a secondary object of a dossier and logs it (with the dossier's complexity before and
-- after) in SecondaryObjectsDeletionLog. RETURN 0; 1 when it is not a secondary object of the dossier.
CREATE PROCEDURE Dosar_Obiect_Sterge
    @id_dosar_obiect bigint,
    @id_dosar bigint,
    @userID int = NULL,
    @ip varchar(50) = NULL
AS
BEGIN
    SET NOCOUNT ON
    DECLARE @tip int, @inainte int, @dupa int
    SELECT @tip = id_tipobiectdosar FROM Dosar_Obiect WHERE id_dosar_obiect = @id_dosar_obiect AND id_dosar = @id_dosar AND principal = 0
    IF @tip IS NULL RETURN 1
    SELECT @inainte = complexitate FROM Dosar WHERE id_dosar = @id_dosar
    DELETE FROM Dosar_Obiect WHERE id_dosar_obiect = @id_dosar_obiect
    EXEC Dossier_Complexity_Update @id_dosar
    SELECT @dupa = complexitate FROM Dosar WHERE id_dosar = @id_dosar
    INSERT INTO SecondaryObjectsDeletionLog (DossierId, TipObiectDosar, ComplexityOfDossierBefore, ComplexityOfDossierAfter, userID, userName, ip)
    SELECT @id_dosar, @tip, @inainte, @dupa, @userID, nume + ' ' + prenume, @ip FROM Personal WHERE id_personal = @userID
    RETURN 0
END
GO

-- What a court answers another that registers a dossier under a national number this court
-- gave (Court->Court:GetCreatedDossiersNumber): how many dossiers it has under that number.
CREATE PROCEDURE sp_GetCreatedDossiersNumber
    @numar_national varchar(25),
    @CreatedDossiersNumber smallint OUTPUT
AS
BEGIN
    SET NOCOUNT ON
    SELECT @CreatedDossiersNumber = COUNT(*) FROM Dosar WHERE numar_national = @numar_national
    RETURN 0
END
GO

-- The deleted dossiers: who deleted them, when and why (@action: D a deletion from its page).
CREATE TABLE Dosar_Sters (
    id bigint IDENTITY(1,1) PRIMARY KEY,
    id_dosar bigint NOT NULL,
    numar_national varchar(25) NULL,
    id_departament int NULL,
    id_user int NULL,
    motiv nvarchar(500) NULL,
    actiune varchar(10) NULL,
    data datetime NOT NULL DEFAULT GETDATE()
)
GO
-- Deletes a dossier with its objects, documents, parties, movements and the other data the page
-- warns of; its national number stays used in the register. A dossier put on a hearing is not
-- deleted (the message starts with "Detalii:", which the page shows). RETURN 0; 1 when it does not exist.
CREATE PROCEDURE Dosar_Sterge
    @id_dosar bigint,
    @id_user int,
    @reasonForDeletion nvarchar(500),
    @action varchar(10)
AS
BEGIN
    SET NOCOUNT ON
    IF NOT EXISTS (SELECT 1 FROM Dosar WHERE id_dosar = @id_dosar) RETURN 1
    IF EXISTS (SELECT 1 FROM Sedinta_Dosar WHERE id_dosar = @id_dosar)
    BEGIN
        RAISERROR (N'Detalii: dosarul are termene de judecată; nu poate fi şters.', 16, 1)
        RETURN 2
    END
    BEGIN TRANSACTION
    INSERT INTO Dosar_Sters (id_dosar, numar_national, id_departament, id_user, motiv, actiune)
    SELECT id_dosar, numar_national, id_departament, @id_user, @reasonForDeletion, @action FROM Dosar WHERE id_dosar = @id_dosar
    DELETE FROM Attachment WHERE DocumentId IN (SELECT id_document FROM Document WHERE id_dosar = @id_dosar)
    DELETE FROM Document_Flux_Extern WHERE id_document IN (SELECT id_document FROM Document WHERE id_dosar = @id_dosar)
    DELETE FROM Document WHERE id_dosar = @id_dosar
    DELETE FROM Adresa WHERE id_parte IN (SELECT id_parte FROM Parte WHERE id_dosar = @id_dosar)
    DELETE FROM Parte_Detalii WHERE id_parte IN (SELECT id_parte FROM Parte WHERE id_dosar = @id_dosar)
    DELETE FROM Participant WHERE id_dosar = @id_dosar
    DELETE FROM Parte WHERE id_dosar = @id_dosar
    DELETE FROM Dosar_Obiect WHERE id_dosar = @id_dosar
    DELETE FROM Dosar_Inclus WHERE id_dosar = @id_dosar
    DELETE FROM Department_Movement WHERE id_dosar = @id_dosar
    DELETE FROM ComunicarePrealabila WHERE id_dosar = @id_dosar
    DELETE FROM Dosar_Associated WHERE numar_national = (SELECT numar_national FROM Dosar WHERE id_dosar = @id_dosar)
    UPDATE Dosar_Registru_Unic SET id_dosar = NULL WHERE id_dosar = @id_dosar
    DELETE FROM Dosar WHERE id_dosar = @id_dosar
    COMMIT TRANSACTION
    RETURN 0
END
GO

-- The versions of a dossier: a transfer or a re-registration makes a new dossier (id_dosar_dst)
-- from another (id_dosar_src); all the versions keep the national number of the first one.
CREATE TABLE Version_History (
    id_version_history bigint IDENTITY(1,1) PRIMARY KEY,
    national_no_firstversion varchar(25) NOT NULL,
    id_dosar_src bigint NULL,
    id_dosar_dst bigint NULL,
    numar_national varchar(25) NULL,
    DateOfMovement datetime NOT NULL DEFAULT GETDATE(),
    TypeOfMovement nvarchar(100) NULL,
    Actiune nvarchar(200) NULL,
    action_type int NULL,
    id_departament_sursa int NULL,
    id_departament_destinatie int NULL,
    id_institutie int NULL,
    id_institutie_sursa int NULL,
    id_institutie_destinatie int NULL
)
GO
CREATE VIEW v_VersionHistory AS
SELECT v.id_version_history, v.national_no_firstversion, v.id_dosar_src, v.id_dosar_dst, v.numar_national AS NumarNational,
       v.id_dosar_dst AS DossierID, v.DateOfMovement, v.TypeOfMovement, v.Actiune, v.action_type,
       v.id_departament_sursa, ds.nume AS departament_sursa, v.id_departament_destinatie, dd.nume AS departament_destinatie,
       v.id_institutie, i.nume AS institutie, v.id_institutie_sursa, isr.nume AS institutie_sursa,
       v.id_institutie_destinatie, idst.nume AS institutie_destinatie
FROM Version_History v
LEFT OUTER JOIN Departament ds ON ds.id_departament = v.id_departament_sursa
LEFT OUTER JOIN Departament dd ON dd.id_departament = v.id_departament_destinatie
LEFT OUTER JOIN Institutie i ON i.id = v.id_institutie
LEFT OUTER JOIN Institutie isr ON isr.id = v.id_institutie_sursa
LEFT OUTER JOIN Institutie idst ON idst.id = v.id_institutie_destinatie
GO

-- Archives a dossier: copies it, its objects, the dossiers it holds, its documents and associated
-- dossiers into the archive database @BD_Archive and notes the archiving date on it. Anyone may
-- take it out again (Arhiva_Sterge) for @perioada_arhivare years (0: permanent archiving).
-- RETURN 0; an archived dossier raises an error.
CREATE PROCEDURE Arhiva_Adauga
    @id_dosar bigint,
    @perioada_arhivare int,
    @BD_Archive varchar(200)
AS
BEGIN
    SET NOCOUNT ON
    DECLARE @acum datetime, @sql nvarchar(4000)
    IF NOT EXISTS (SELECT 1 FROM Dosar WHERE id_dosar = @id_dosar) RETURN 1
    IF EXISTS (SELECT 1 FROM Dosar WHERE id_dosar = @id_dosar AND ArchivingDate IS NOT NULL)
    BEGIN
        RAISERROR (N'Dosarul este deja arhivat.', 16, 1)
        RETURN 2
    END
    SET XACT_ABORT ON
    SET @acum = GETDATE()
    SET @sql = N'INSERT INTO ' + @BD_Archive + N'.dbo.Arhiva_Dosar (id_dosar, numar, numar_chr, numar_national, data, data_initiala, '
        + N'id_departament, DepartamentNume, id_tipcategoriecaz, id_tipstadiuprocesual, tipstadiuprocesual, id_tipobiectdosar, tipobiectdosar, '
        + N'obiect, obiectdosar, minori_arestati, id_tipdecizie_finala, data_solutionare, texte_lege, continut_sesizare, cuvinte_cheie, '
        + N'ArchivingDate, perioada_arhivare) '
        + N'SELECT id_dosar, numar, numar_chr, numar_national, data, data_initiala, id_departament, DepartamentNume, id_tipcategoriecaz, '
        + N'id_tipstadiuprocesual, tipstadiuprocesual, id_tipobiectdosar, tipobiectdosar, obiect, obiectdosar, minori_arestati, '
        + N'id_tipdecizie_finala, data_solutionare, texte_lege, continut_sesizare, cuvinte_cheie, @acum, @perioada '
        + N'FROM v_Dosar_Creare WHERE id_dosar = @id; '
        + N'INSERT INTO ' + @BD_Archive + N'.dbo.Arhiva_Dosar_Obiect (id_dosar_obiect, id_dosar, id_tipobiectdosar, denumire, obiectdosar, principal) '
        + N'SELECT id_dosar_obiect, id_dosar, id_tipobiectdosar, denumire, obiectdosar, principal FROM v_Dosar_Obiect_Informatii_Complete WHERE id_dosar = @id; '
        + N'INSERT INTO ' + @BD_Archive + N'.dbo.Arhiva_Dosar_Inclus (id_dosar_inclus, id_dosar, numar, data, id_institutie) '
        + N'SELECT id_dosar_inclus, id_dosar, numar, data, id_institutie FROM Dosar_Inclus WHERE id_dosar = @id; '
        + N'INSERT INTO ' + @BD_Archive + N'.dbo.Arhiva_Document (id_document, id_dosar, id_tipdocument, numar, numar_full, data, genereaza_dosar, '
        + N'id_institutie, denumire, RedactorID, numar_int, numar_year) SELECT d.id_document, d.id_dosar, d.id_tipdocument, d.numar, d.numar_full, d.data, d.genereaza_dosar, '
        + N'f.id_institutie, f.denumire, d.RedactorID, d.numar_int, d.numar_year FROM Document d LEFT OUTER JOIN Document_Flux_Extern f ON f.id_document = d.id_document WHERE d.id_dosar = @id; '
        + N'INSERT INTO ' + @BD_Archive + N'.dbo.Arhiva_Dosar_Associated (numar_national, ParentNumarNational, Identical) '
        + N'SELECT a.numar_national, a.ParentNumarNational, a.Identical FROM Dosar_Associated a INNER JOIN Dosar d ON d.numar_national = a.numar_national '
        + N'WHERE d.id_dosar = @id'
    BEGIN TRANSACTION
    EXEC sp_executesql @sql, N'@id bigint, @acum datetime, @perioada int', @id = @id_dosar, @acum = @acum, @perioada = @perioada_arhivare
    UPDATE Dosar SET ArchivingDate = @acum WHERE id_dosar = @id_dosar
    COMMIT TRANSACTION
    RETURN 0
END
GO

-- Takes a dossier out of the archive: the copy made at @ArchivingDate. RETURN 0.
CREATE PROCEDURE Arhiva_Sterge
    @id_dosar bigint,
    @ArchivingDate datetime
AS
BEGIN
    SET NOCOUNT ON
    DELETE FROM ecris_cdms_arhiva.dbo.Arhiva_Dosar_Obiect WHERE id_dosar = @id_dosar
    DELETE FROM ecris_cdms_arhiva.dbo.Arhiva_Dosar_Inclus WHERE id_dosar = @id_dosar
    DELETE FROM ecris_cdms_arhiva.dbo.Arhiva_Document WHERE id_dosar = @id_dosar
    DELETE FROM ecris_cdms_arhiva.dbo.Arhiva_Dosar_Associated
    WHERE numar_national IN (SELECT numar_national FROM ecris_cdms_arhiva.dbo.Arhiva_Dosar WHERE id_dosar = @id_dosar)
    DELETE FROM ecris_cdms_arhiva.dbo.Arhiva_Dosar WHERE id_dosar = @id_dosar AND ArchivingDate = @ArchivingDate
    UPDATE Dosar SET ArchivingDate = NULL WHERE id_dosar = @id_dosar
    RETURN 0
END
GO

-- The dossiers associated with a dossier (both ways), or identical to it (@include_me 1: itself
-- too), as the associated dossiers' page lists them.
CREATE PROCEDURE GetAssociatedDossiers
    @numar_national varchar(25),
    @include_me int
AS
BEGIN
    SET NOCOUNT ON
    SELECT d.id_dosar, d.numar_national, d.data, d.DepartamentNume, d.tipstadiuprocesual, d.tipobiectdosar, d.obiectdosar
    FROM v_Dosar_Creare d
    WHERE d.numar_national IN (SELECT ParentNumarNational FROM Dosar_Associated WHERE numar_national = @numar_national AND Identical = 0
                               UNION SELECT numar_national FROM Dosar_Associated WHERE ParentNumarNational = @numar_national AND Identical = 0)
       OR (@include_me = 1 AND d.numar_national = @numar_national)
    ORDER BY d.data DESC
END
GO
CREATE PROCEDURE GetAssociatedIdenticalDossiers
    @numar_national varchar(25),
    @include_me int
AS
BEGIN
    SET NOCOUNT ON
    SELECT d.id_dosar, d.numar_national, d.data, d.DepartamentNume, d.tipstadiuprocesual, d.tipobiectdosar, d.obiectdosar
    FROM v_Dosar_Creare d
    WHERE d.numar_national IN (SELECT ParentNumarNational FROM Dosar_Associated WHERE numar_national = @numar_national AND Identical = 1
                               UNION SELECT numar_national FROM Dosar_Associated WHERE ParentNumarNational = @numar_national AND Identical = 1)
       OR (@include_me = 1 AND d.numar_national = @numar_national)
    ORDER BY d.data DESC
END
GO
-- A dossier that came from another court under the national number of a dossier of this court
-- (its source dossier, Dosar_Inclus.numar, is that number) is associated with it. RETURN 0.
CREATE PROCEDURE UpdateAssociatedIdenticalTableWithTransferedDossiers
AS
BEGIN
    SET NOCOUNT ON
    INSERT INTO Dosar_Associated (numar_national, ParentNumarNational)
    SELECT DISTINCT d.numar_national, s.numar_national
    FROM Dosar_Inclus i
    INNER JOIN Dosar d ON d.id_dosar = i.id_dosar
    INNER JOIN Dosar s ON s.numar_national = i.numar AND s.id_dosar <> d.id_dosar
    WHERE NOT EXISTS (SELECT 1 FROM Dosar_Associated a WHERE a.numar_national = d.numar_national AND a.ParentNumarNational = s.numar_national)
    RETURN 0
END
GO

-- Relations of a dossier with other dossiers or works (tip_sursa / tip_destinatie 0: a dossier by
-- its national number, with its id; 1: a work by its number), the relation's text and way.
CREATE TABLE N_WaysOfRelatingDossiers (id int NOT NULL PRIMARY KEY, nume nvarchar(200) NOT NULL, activ bit NOT NULL DEFAULT 1)
GO
CREATE VIEW v_N_WaysOfRelatingDossiers AS SELECT id, nume, activ FROM N_WaysOfRelatingDossiers
GO
CREATE TABLE Relatie (
    id_relatie bigint IDENTITY(1,1) PRIMARY KEY,
    id_sursa bigint NULL,
    numar_sursa varchar(50) NOT NULL,
    tip_sursa int NOT NULL,
    id_destinatie bigint NULL,
    numar_destinatie varchar(50) NOT NULL,
    tip_destinatie int NOT NULL,
    tiprelatie nvarchar(200) NULL,
    WayOfRelatingDossiers int NULL
)
GO
CREATE VIEW v_Relatie AS
SELECT r.id_relatie, r.id_sursa, r.numar_sursa, r.tip_sursa, r.id_destinatie, r.numar_destinatie, r.tip_destinatie, r.tiprelatie,
       r.WayOfRelatingDossiers, w.nume AS WayOfRelatingDossiersName
FROM Relatie r LEFT OUTER JOIN N_WaysOfRelatingDossiers w ON w.id = r.WayOfRelatingDossiers
GO
-- Adds a relation (@id_relatie NULL) or modifies one. A dossier destination must exist (its id is
-- kept); a dossier is not related to itself. RETURN 0; 1 when refused.
CREATE PROCEDURE Relatie_Adauga
    @id_sursa bigint,
    @numar_sursa varchar(50),
    @tip_sursa int,
    @numar_destinatie varchar(50),
    @tip_destinatie int,
    @tiprelatie nvarchar(200),
    @WayOfRelatingDossiers int = NULL,
    @id_relatie bigint = NULL
AS
BEGIN
    SET NOCOUNT ON
    DECLARE @id_destinatie bigint
    IF @tip_destinatie = 0
    BEGIN
        SELECT @id_destinatie = id_dosar FROM Dosar WHERE numar_national = @numar_destinatie
        IF @id_destinatie IS NULL
        BEGIN
            RAISERROR (N'EROARE LA PROCESAREA DATELOR, <br />Detalii: În baza de date nu există dosarul / lucrarea cu numărul specificat de dvs.', 16, 1)
            RETURN 1
        END
        IF @id_destinatie = @id_sursa RETURN 1
    END
    IF @id_relatie IS NULL
        INSERT INTO Relatie (id_sursa, numar_sursa, tip_sursa, id_destinatie, numar_destinatie, tip_destinatie, tiprelatie, WayOfRelatingDossiers)
        VALUES (@id_sursa, @numar_sursa, @tip_sursa, @id_destinatie, @numar_destinatie, @tip_destinatie, @tiprelatie, @WayOfRelatingDossiers)
    ELSE
    BEGIN
        UPDATE Relatie SET id_destinatie = @id_destinatie, numar_destinatie = @numar_destinatie, tip_destinatie = @tip_destinatie,
            tiprelatie = @tiprelatie, WayOfRelatingDossiers = @WayOfRelatingDossiers
        WHERE id_relatie = @id_relatie AND id_sursa = @id_sursa
        IF @@ROWCOUNT = 0 RETURN 1
    END
    RETURN 0
END
GO
-- RETURN 0; 1 when the relation does not exist or is not one of the dossier @id_dosar.
CREATE PROCEDURE Relatie_Sterge
    @id_relatie bigint,
    @id_dosar bigint
AS
BEGIN
    SET NOCOUNT ON
    DELETE FROM Relatie WHERE id_relatie = @id_relatie AND ((tip_sursa = 0 AND id_sursa = @id_dosar) OR (tip_destinatie = 0 AND id_destinatie = @id_dosar))
    IF @@ROWCOUNT = 0 RETURN 1
    RETURN 0
END
GO

-- Gives the dossiers (their ids in @ids_dosar as .12.34.) a responsible judge (0: left as it is)
-- and the persons to alert (|3|7|; '': left as they are). RETURN 0.
CREATE PROCEDURE Dosar_Asociaza_Responsabil
    @ids_dosar varchar(8000),
    @alte_persoane_alertabile varchar(1000),
    @judecator_responsabil int
AS
BEGIN
    SET NOCOUNT ON
    UPDATE Dosar SET judecator_responsabil = CASE WHEN ISNULL(@judecator_responsabil, 0) > 0 THEN @judecator_responsabil ELSE judecator_responsabil END,
        alte_persoane_alertabile = CASE WHEN ISNULL(@alte_persoane_alertabile, '') <> '' THEN @alte_persoane_alertabile ELSE alte_persoane_alertabile END
    WHERE CHARINDEX('.' + CAST(id_dosar AS varchar(20)) + '.', @ids_dosar) > 0
    RETURN 0
END
GO

INSERT INTO N_WaysOfRelatingDossiers (id, nume) VALUES (1, N'Conexare'), (2, N'Disjungere'), (3, N'Strămutare')
GO

-- The archive database (ConnectionStringArchive, appSetting DBArchiveName): the archived dossiers
-- as the search shows them, their objects, the dossiers they hold, their documents with the
-- document's source, and their associated dossiers; the views the search reads in archive mode.
USE ecris_cdms_arhiva
GO
CREATE TABLE Arhiva_Dosar (
    id_dosar bigint NOT NULL PRIMARY KEY,
    numar int NULL,
    numar_chr varchar(25) NULL,
    numar_national varchar(25) NULL,
    data datetime NULL,
    data_initiala datetime NULL,
    id_departament int NOT NULL,
    DepartamentNume nvarchar(200) NULL,
    id_tipcategoriecaz int NULL,
    id_tipstadiuprocesual int NULL,
    tipstadiuprocesual nvarchar(100) NULL,
    id_tipobiectdosar int NULL,
    tipobiectdosar nvarchar(300) NULL,
    obiect nvarchar(500) NULL,
    obiectdosar nvarchar(500) NULL,
    minori_arestati varchar(20) NULL,
    id_tipdecizie_finala int NULL,
    data_solutionare datetime NULL,
    texte_lege nvarchar(500) NULL,
    continut_sesizare nvarchar(1000) NULL,
    cuvinte_cheie nvarchar(500) NULL,
    ArchivingDate datetime NOT NULL,
    perioada_arhivare int NULL
)
GO
CREATE VIEW v_Arhiva_Dosar AS
SELECT id_dosar, numar, numar_chr, numar_national, data, data_initiala, id_departament, id_tipcategoriecaz, id_tipstadiuprocesual,
       id_tipobiectdosar, obiect, obiectdosar, minori_arestati, id_tipdecizie_finala, data_solutionare, ArchivingDate, perioada_arhivare
FROM Arhiva_Dosar
GO
CREATE VIEW v_Arhiva_Dosar_Cautare AS
SELECT id_dosar, numar, numar_chr, numar_national, data, id_departament, DepartamentNume, id_tipcategoriecaz, id_tipstadiuprocesual,
       tipstadiuprocesual, tipstadiuprocesual AS tipstadiuprocesualobiectdosar, id_tipobiectdosar, tipobiectdosar, obiect, obiectdosar,
       minori_arestati, texte_lege, continut_sesizare, cuvinte_cheie, id_tipdecizie_finala, data_solutionare, ArchivingDate
FROM Arhiva_Dosar
GO
CREATE TABLE Arhiva_Dosar_Obiect (
    id_dosar_obiect bigint NOT NULL PRIMARY KEY,
    id_dosar bigint NOT NULL,
    id_tipobiectdosar int NOT NULL,
    denumire nvarchar(300) NULL,
    obiectdosar nvarchar(500) NULL,
    principal bit NOT NULL DEFAULT 0
)
GO
CREATE VIEW v_Arhiva_Dosar_Obiect AS
SELECT id_dosar_obiect, id_dosar, id_tipobiectdosar, denumire, obiectdosar, principal FROM Arhiva_Dosar_Obiect
GO
CREATE TABLE Arhiva_Dosar_Inclus (
    id_dosar_inclus bigint NOT NULL PRIMARY KEY,
    id_dosar bigint NOT NULL,
    numar varchar(50) NULL,
    data datetime NULL,
    id_institutie int NULL
)
GO
CREATE VIEW v_Arhiva_Dosar_Inclus AS SELECT id_dosar_inclus, id_dosar, numar, data, id_institutie FROM Arhiva_Dosar_Inclus
GO
CREATE TABLE Arhiva_Document (
    id_document bigint NOT NULL PRIMARY KEY,
    id_dosar bigint NOT NULL,
    id_tipdocument int NOT NULL,
    numar varchar(50) NULL,
    numar_full varchar(100) NULL,
    data datetime NULL,
    genereaza_dosar bit NOT NULL DEFAULT 0,
    id_institutie int NULL,
    denumire nvarchar(200) NULL,
    RedactorID int NULL,
    numar_int int NULL,
    numar_year int NULL
)
GO
CREATE VIEW v_Arhiva_Document AS
SELECT id_document, id_dosar, id_tipdocument, numar, numar_full, data, genereaza_dosar FROM Arhiva_Document
GO
CREATE VIEW v_Arhiva_Document_Document_Flux_Extern AS
SELECT id_document, id_dosar, id_tipdocument, numar, data, genereaza_dosar, id_institutie, denumire
FROM Arhiva_Document WHERE id_institutie IS NOT NULL OR denumire IS NOT NULL
GO
CREATE TABLE Arhiva_Dosar_Associated (
    id bigint IDENTITY(1,1) PRIMARY KEY,
    numar_national varchar(25) NOT NULL,
    ParentNumarNational varchar(25) NOT NULL,
    Identical bit NOT NULL DEFAULT 0
)
GO
CREATE VIEW v_Arhiva_Dosar_Associated AS
SELECT id, numar_national, ParentNumarNational, Identical FROM Arhiva_Dosar_Associated
GO
-- The object types, for the search of archived dossiers by their objects' names.
CREATE VIEW N_TipObiectDosar AS
SELECT id_tipobiectdosar, denumire, id_tipcategoriecaz, activ FROM ecris_cdms_2007.dbo.N_TipObiectDosar
GO
