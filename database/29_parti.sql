-- Objects of a dossier's parties (pop_dosar_parti.aspx 012, the statistical form 009/010, the
-- bulk import 110): the parties' roles that keep statistics, their addresses with the details, the
-- statistical details of a party and its citizenships, the nomenclatures the form offers, the
-- search of parties by name, the procedures that save the details and import parties (with the
-- nomenclatures the import names); and the components (joined dossiers) of a dossier
-- (dosar_componente.aspx 006).
USE ecris_cdms_2007
GO

-- The parties of these roles fill a statistical form.
ALTER TABLE N_TipParteInDosar ADD IsStatistical bit NOT NULL DEFAULT 0
GO
ALTER VIEW v_N_TipParteInDosar AS SELECT id, nume, participant, se_citeaza, activ, IsStatistical FROM N_TipParteInDosar
GO

-- The penitentiary of an address (its other parts are 26_comunicari.sql's).
ALTER TABLE Adresa_Detalii ADD nume_penitenciar nvarchar(200) NULL
GO
CREATE VIEW v_Adresa_Detalii AS
SELECT id_adresa, tip_adresa, id_tara, localitate, id_institutie_penitenciar, nume_penitenciar, strada, numar, bloc, scara, etaj,
       apartament, sector, cod_postal
FROM Adresa_Detalii
GO
-- The parties with their addresses, by side of the dossier (ordine), with their role and whether
-- it keeps statistics.
ALTER VIEW v_Parte_Adresa_Simplu AS
SELECT p.id_dosar, p.id_parte, p.nume, a.id_adresa, a.adresa, a.este_domiciliu, a.se_emit_citatii, p.ordine,
       t.nume AS tipparteindosar, p.completare_tipcalitateparte, ISNULL(t.IsStatistical, 0) AS IsStatistical
FROM Parte p
INNER JOIN Adresa a ON a.id_parte = p.id_parte
LEFT OUTER JOIN N_TipParteInDosar t ON t.id = p.id_tipcalitateparte
GO
-- The parties of a dossier whose name holds the searched text; @search is written as the full-text
-- search of SQL Server takes it ("*text*").
CREATE FUNCTION dbo.fn_ListaIDParte(@id_dosar bigint, @search nvarchar(200))
RETURNS TABLE
AS
RETURN (SELECT id_parte FROM Parte
        WHERE id_dosar = @id_dosar AND nume LIKE '%' + REPLACE(REPLACE(@search, '"', ''), '*', '') + '%')
GO

-- A party's statistical details (sex and arrest are 23_hearings.sql's): its class (id_TipClass),
-- kind of person (id_tiporganizatieparte 1 natural person, 2 company), record, occupation, birth,
-- languages, studies, the company's data; IsCompleted once the form was saved, Closed once the
-- statistics were closed.
ALTER TABLE Parte_Detalii ADD
    id_TipClass int NULL,
    id_tipantecedente int NULL,
    ocupatie nvarchar(200) NULL,
    id_tiporganizatieparte int NULL,
    id_judet_nastere int NULL,
    id_nationalitate int NULL,
    stagiu_militar tinyint NULL,
    ordine int NULL,
    despagubiri_civile nvarchar(500) NULL,
    JudecatInArestDays smallint NULL,
    JudecatInArestMonths smallint NULL,
    JudecatInArestYears smallint NULL,
    FiscalCriminalRecord bit NULL,
    RegistrationNumber varchar(50) NULL,
    FiscalCode varchar(50) NULL,
    IBAN varchar(50) NULL,
    AssistentaJuridicaDinOficiu bit NULL,
    JudecatInStareDeArestInAceastaCauza bit NULL,
    Limba int NULL,
    Interpret bit NULL,
    Professions int NULL,
    IsCompleted bit NOT NULL DEFAULT 0,
    Closed bit NOT NULL DEFAULT 0,
    StudiesId int NULL,
    QualityOfAccusedPartyId int NULL,
    CompanyAntecedente bit NULL
GO
CREATE VIEW v_Parte_Detalii AS
SELECT id_parte, pf_nume, pf_prenume, pf_initiala, nume_tata, nume_mama, data_nastere, loc_nastere, minor, DataEmiteriiMandatulu,
       DataExpirariiMandatulu, EvdetPrisonerId, id_TipClass, id_tipantecedente, ocupatie, id_tiporganizatieparte, id_judet_nastere, sex,
       judecat_in_arest, id_nationalitate, stagiu_militar, ordine, despagubiri_civile, JudecatInArestDays, JudecatInArestMonths,
       JudecatInArestYears, FiscalCriminalRecord, RegistrationNumber, FiscalCode, IBAN, AssistentaJuridicaDinOficiu,
       JudecatInStareDeArestInAceastaCauza, Limba, Interpret, Professions, IsCompleted, Closed, StudiesId, QualityOfAccusedPartyId,
       CompanyAntecedente
FROM Parte_Detalii
GO
-- The classes of parties the statistics count (Parte.id_tipclass_fond): 1 accused, 2 injured
-- party, 3 civil party, 4 plaintiff, 5 defendant.
CREATE TABLE N_TipClass (id int NOT NULL PRIMARY KEY, nume nvarchar(100) NOT NULL, activ bit NOT NULL DEFAULT 1)
GO
CREATE VIEW v_N_TipClass AS SELECT id, nume, activ FROM N_TipClass
GO
-- The parties with their details (22_executions.sql, 23_hearings.sql), whether their role keeps
-- statistics and their statistics' state.
ALTER VIEW v_Parte_Parte_Detalii AS
SELECT p.id_parte, p.id_dosar, p.nume, p.id_tipnumaridentificare, p.numar_identificare, p.ModeOfParticipation, p.ModeOfInfractions,
       d.pf_nume, d.pf_prenume, d.pf_initiala, d.nume_tata, d.nume_mama, d.data_nastere, d.loc_nastere, d.minor,
       d.DataEmiteriiMandatulu, d.DataExpirariiMandatulu, d.EvdetPrisonerId,
       p.id_tipcalitateparte, t.nume AS tipcalitateparte, p.completare_tipcalitateparte, p.ordine, p.ordine_in_dosar,
       p.id_tiporganizatieparte, p.JudecatInStareDeArestInAceastaCauza, d.judecat_in_arest, d.sex, d.judet_nastere,
       t.nume AS tipparteindosar, p.id_tipclass_fond, c.nume AS tipclassnume, ISNULL(t.IsStatistical, 0) AS IsStatistical,
       ISNULL(d.IsCompleted, 0) AS IsCompleted, ISNULL(d.Closed, 0) AS Closed
FROM Parte p
LEFT OUTER JOIN Parte_Detalii d ON d.id_parte = p.id_parte
LEFT OUTER JOIN N_TipParteInDosar t ON t.id = p.id_tipcalitateparte
LEFT OUTER JOIN N_TipClass c ON c.id = p.id_tipclass_fond
GO
CREATE TABLE Parte_Cetatenie (id_parte bigint NOT NULL, id_tipcetatenie int NOT NULL)
GO
CREATE VIEW v_Parte_Cetatenie AS SELECT id_parte, id_tipcetatenie, id_tipcetatenie AS id_cetatenie FROM Parte_Cetatenie
GO

-- The nomenclatures of the statistical form.
CREATE TABLE N_TipCetatenie (id int NOT NULL PRIMARY KEY, nume nvarchar(100) NOT NULL, id_parinte int NULL, activ bit NOT NULL DEFAULT 1)
GO
CREATE VIEW v_N_TipCetatenie AS SELECT id, nume, activ, id_parinte FROM N_TipCetatenie
GO
CREATE TABLE N_TipAntecedente (id int NOT NULL PRIMARY KEY, nume nvarchar(100) NOT NULL, activ bit NOT NULL DEFAULT 1)
GO
CREATE VIEW v_N_TipAntecedente AS SELECT id, nume, activ FROM N_TipAntecedente
GO
CREATE TABLE N_Professions (id int NOT NULL PRIMARY KEY, nume nvarchar(100) NOT NULL, activ bit NOT NULL DEFAULT 1)
GO
CREATE VIEW v_N_Professions AS SELECT id, nume, activ FROM N_Professions
GO
CREATE TABLE N_Languages (id int NOT NULL PRIMARY KEY, nume nvarchar(100) NOT NULL, activ bit NOT NULL DEFAULT 1)
GO
CREATE VIEW v_N_Languages AS SELECT id, nume, activ FROM N_Languages
GO
CREATE TABLE N_Studii (id int NOT NULL PRIMARY KEY, nume nvarchar(100) NOT NULL, activ bit NOT NULL DEFAULT 1)
GO
CREATE VIEW v_N_Studii AS SELECT id, nume, activ FROM N_Studii
GO
CREATE TABLE N_QualityOfAccusedParty (id int NOT NULL PRIMARY KEY, nume nvarchar(100) NOT NULL, activ bit NOT NULL DEFAULT 1)
GO
CREATE VIEW v_N_QualityOfAccusedParty AS SELECT id, nume, activ FROM N_QualityOfAccusedParty
GO
-- The counties with their code and postal region.
ALTER TABLE N_Judet ADD activ bit NOT NULL DEFAULT 1, prefix varchar(5) NULL, regiune_postala int NULL
GO
ALTER VIEW v_N_Judet AS SELECT id, nume, activ, prefix, regiune_postala FROM N_Judet
GO
-- The object types whose parties' occupation is asked.
ALTER TABLE N_TipObiectDosar ADD IsRelatedToProfession bit NOT NULL DEFAULT 0
GO
CREATE VIEW v_N_TipObiectDosar_IsRelatedToProfession AS
SELECT id_tipobiectdosar AS id FROM N_TipObiectDosar WHERE IsRelatedToProfession = 1
GO

-- Saves a party's statistical details (a row is made when it has none) and its citizenships
-- (@id_cetatenie: ids joined by commas, "1,5,").
-- RETURN 0, 1 when the party does not exist.
CREATE PROCEDURE Parte_Detalii_Modifica
    @id_parte bigint,
    @id_judet_nastere int,
    @fiul_lui_1 nvarchar(100),
    @fiul_lui_2 nvarchar(100),
    @data_nasterii datetime,
    @locul_nasterii nvarchar(100),
    @minor bit,
    @sex bit,
    @ocupatie nvarchar(200),
    @id_cetatenie varchar(1000),
    @id_nationalitate int,
    @id_tipantecedente int,
    @judecat_arest bit,
    @stagiu_militar int,
    @JudecatInArestDays smallint,
    @JudecatInArestMonths smallint,
    @JudecatInArestYears smallint,
    @FiscalCriminalRecord bit,
    @RegistrationNumber varchar(50),
    @FiscalCode varchar(50),
    @IBAN varchar(50),
    @AssistentaJuridicaDinOficiu bit,
    @JudecatInStareDeArestInAceastaCauza bit,
    @Limba int,
    @Interpret bit,
    @Professions int,
    @DataEmiteriiMandatulu datetime,
    @DataExpirariiMandatulu datetime,
    @IsCompleted bit,
    @Closed bit,
    @StudiesId int,
    @QualityOfAccusedPartyId int,
    @CompanyAntecedente bit,
    @EvdetPrisonerId int
AS
BEGIN
    SET NOCOUNT ON
    DECLARE @rest varchar(1000), @i int
    IF NOT EXISTS (SELECT 1 FROM Parte WHERE id_parte = @id_parte) RETURN 1
    IF NOT EXISTS (SELECT 1 FROM Parte_Detalii WHERE id_parte = @id_parte)
        INSERT INTO Parte_Detalii (id_parte) VALUES (@id_parte)
    UPDATE Parte_Detalii
    SET id_judet_nastere = @id_judet_nastere, nume_tata = @fiul_lui_1, nume_mama = @fiul_lui_2,
        data_nastere = @data_nasterii,
        loc_nastere = @locul_nasterii, minor = ISNULL(@minor, 0), sex = @sex, ocupatie = @ocupatie, id_nationalitate = @id_nationalitate,
        id_tipantecedente = @id_tipantecedente, judecat_in_arest = @judecat_arest, stagiu_militar = @stagiu_militar,
        JudecatInArestDays = @JudecatInArestDays, JudecatInArestMonths = @JudecatInArestMonths, JudecatInArestYears = @JudecatInArestYears,
        FiscalCriminalRecord = @FiscalCriminalRecord, RegistrationNumber = @RegistrationNumber, FiscalCode = @FiscalCode, IBAN = @IBAN,
        AssistentaJuridicaDinOficiu = @AssistentaJuridicaDinOficiu, JudecatInStareDeArestInAceastaCauza = @JudecatInStareDeArestInAceastaCauza,
        Limba = @Limba, Interpret = @Interpret, Professions = @Professions, DataEmiteriiMandatulu = @DataEmiteriiMandatulu,
        DataExpirariiMandatulu = @DataExpirariiMandatulu, IsCompleted = ISNULL(@IsCompleted, 0), Closed = ISNULL(@Closed, 0),
        StudiesId = @StudiesId, QualityOfAccusedPartyId = @QualityOfAccusedPartyId, CompanyAntecedente = @CompanyAntecedente,
        EvdetPrisonerId = @EvdetPrisonerId
    WHERE id_parte = @id_parte
    IF ISNULL(@id_cetatenie, '') <> ''
    BEGIN
        DELETE FROM Parte_Cetatenie WHERE id_parte = @id_parte
        SET @rest = @id_cetatenie
        WHILE CHARINDEX(',', @rest) > 0
        BEGIN
            SET @i = CHARINDEX(',', @rest)
            IF @i > 1 INSERT INTO Parte_Cetatenie (id_parte, id_tipcetatenie) VALUES (@id_parte, CAST(LEFT(@rest, @i - 1) AS int))
            SET @rest = SUBSTRING(@rest, @i + 1, 1000)
        END
        IF @rest <> '' INSERT INTO Parte_Cetatenie (id_parte, id_tipcetatenie) VALUES (@id_parte, CAST(@rest AS int))
    END
    RETURN 0
END
GO

-- Seed: the roles that keep statistics (the parties, not the participants), the injured and civil
-- parties of the penal matter, and the nomenclatures of the form (citizenship 2 Romanian and 109
-- Moldovan first, as the form lists them).
UPDATE N_TipParteInDosar SET IsStatistical = 1 WHERE participant = 0
GO
INSERT INTO N_TipParteInDosar (id, nume, participant, IsStatistical) VALUES (9, N'Parte vătămată', 0, 1), (10, N'Parte civilă', 0, 1)
GO
INSERT INTO N_TipCategorieCaz_X_TipParteInDosar (id_TipCategorieCaz, id_TipParteInDosar) VALUES (1, 9), (1, 10)
GO
INSERT INTO N_TipClass (id, nume) VALUES (1, N'Inculpat'), (2, N'Parte vătămată'), (3, N'Parte civilă'), (4, N'Reclamant'), (5, N'Pârât')
GO
INSERT INTO N_TipCetatenie (id, nume) VALUES (2, N'română'), (109, N'moldovenească'), (3, N'maghiară'), (4, N'bulgară')
GO
INSERT INTO N_TipAntecedente (id, nume) VALUES (1, N'fără antecedente'), (2, N'recidivist'), (3, N'cu antecedente')
GO
INSERT INTO N_Professions (id, nume) VALUES (1, N'funcţionar'), (2, N'muncitor'), (3, N'medic'), (4, N'fără ocupaţie')
GO
INSERT INTO N_Languages (id, nume) VALUES (1, N'maghiară'), (2, N'romani'), (3, N'engleză')
GO
INSERT INTO N_Studii (id, nume) VALUES (1, N'primare'), (2, N'medii'), (3, N'superioare')
GO
INSERT INTO N_QualityOfAccusedParty (id, nume) VALUES (1, N'funcţionar public'), (2, N'altă calitate')
GO

-- The components (joined dossiers) of a dossier as dosar_componente.aspx (006) lists and loads
-- them (Dosar_Inclus, 25_dosar.sql), with the names of their court, stage and decision.
CREATE VIEW v_Dosar_Inclus_Informatii_Complete AS
SELECT c.id_dosar_inclus, c.id_dosar_inclus AS id, c.id_dosar, c.numar, c.data, c.id_institutie, i.nume AS institutie, c.sectia,
       c.id_tipstadiuprocesual, s.nume AS tipstadiuprocesual, c.id_tip_decizie, t.calea_completa AS tipdecizie, c.numar_decizie,
       c.data_decizie, c.nr_volume, c.numar_ordonata, c.data_ordonata
FROM Dosar_Inclus c
LEFT OUTER JOIN Institutie i ON i.id = c.id_institutie
LEFT OUTER JOIN N_TipStadiuProcesual s ON s.id = c.id_tipstadiuprocesual
LEFT OUTER JOIN N_TipDecizie t ON t.id = c.id_tip_decizie
GO
-- Adds a component to the dossier @id_dosar_parinte; dates come as dd/mm/yyyy. RETURN 0, -2 when
-- the component is dated after its dossier (added all the same), 1 when the dossier does not
-- exist.
CREATE PROCEDURE Dosar_Inclus_Adauga
    @id_dosar_parinte bigint,
    @numar varchar(50),
    @data varchar(10),
    @id_institutie int,
    @id_tip_decizie int,
    @numar_decizie varchar(15),
    @data_decizie varchar(10),
    @id_tipstadiuprocesual int,
    @id_comp bigint OUTPUT,
    @sectia_DC varchar(50),
    @nr_volume int,
    @numar_ordonata varchar(20),
    @data_ordonata datetime
AS
BEGIN
    SET NOCOUNT ON
    IF NOT EXISTS (SELECT 1 FROM Dosar WHERE id_dosar = @id_dosar_parinte) RETURN 1
    INSERT INTO Dosar_Inclus (id_dosar, numar, data, id_institutie, sectia, id_tipstadiuprocesual, id_tip_decizie, numar_decizie, data_decizie, nr_volume, numar_ordonata, data_ordonata)
    VALUES (@id_dosar_parinte, @numar, CONVERT(datetime, NULLIF(@data, ''), 103), NULLIF(@id_institutie, 0), @sectia_DC, @id_tipstadiuprocesual, @id_tip_decizie,
            @numar_decizie, CONVERT(datetime, NULLIF(@data_decizie, ''), 103), @nr_volume, @numar_ordonata, @data_ordonata)
    SET @id_comp = SCOPE_IDENTITY()
    IF EXISTS (SELECT 1 FROM Dosar WHERE id_dosar = @id_dosar_parinte AND data < CONVERT(datetime, NULLIF(@data, ''), 103)) RETURN -2
    RETURN 0
END
GO
-- Modifies a component. RETURN 0, -2 when it is dated after its dossier (modified all the same),
-- 1 when it does not exist.
CREATE PROCEDURE Dosar_Inclus_Modifica
    @id_comp bigint,
    @numar varchar(50),
    @data varchar(10),
    @id_institutie int,
    @id_tip_decizie int,
    @numar_decizie varchar(15),
    @data_decizie varchar(10),
    @id_tipstadiuprocesual int,
    @id_co int OUTPUT,
    @sectia_DC varchar(50),
    @nr_volume int,
    @numar_ordonata varchar(20),
    @data_ordonata datetime
AS
BEGIN
    SET NOCOUNT ON
    IF NOT EXISTS (SELECT 1 FROM Dosar_Inclus WHERE id_dosar_inclus = @id_comp) RETURN 1
    UPDATE Dosar_Inclus
    SET numar = @numar, data = CONVERT(datetime, NULLIF(@data, ''), 103), id_institutie = NULLIF(@id_institutie, 0), sectia = @sectia_DC,
        id_tipstadiuprocesual = @id_tipstadiuprocesual, id_tip_decizie = @id_tip_decizie, numar_decizie = @numar_decizie,
        data_decizie = CONVERT(datetime, NULLIF(@data_decizie, ''), 103), nr_volume = @nr_volume, numar_ordonata = @numar_ordonata,
        data_ordonata = @data_ordonata
    WHERE id_dosar_inclus = @id_comp
    SET @id_co = @id_comp
    IF EXISTS (SELECT 1 FROM Dosar_Inclus c INNER JOIN Dosar d ON d.id_dosar = c.id_dosar WHERE c.id_dosar_inclus = @id_comp AND d.data < c.data) RETURN -2
    RETURN 0
END
GO
CREATE PROCEDURE Dosar_Inclus_Sterge
    @id_comp bigint
AS
BEGIN
    SET NOCOUNT ON
    DELETE FROM Dosar_Inclus WHERE id_dosar_inclus = @id_comp
    RETURN 0
END
GO

-- The bulk import of parties (bulkparte.aspx, 110) names a party's kind, country and county as
-- the nomenclatures do: the kinds of party (1 natural person, 2 legal person), the countries
-- ("Romania" asks for the county) and the counties.
CREATE TABLE N_TipOrganizatieParte (id int NOT NULL PRIMARY KEY, nume nvarchar(100) NOT NULL, activ bit NOT NULL DEFAULT 1)
GO
CREATE VIEW v_N_TipOrganizatieParte AS SELECT id, nume, activ FROM N_TipOrganizatieParte
GO
INSERT INTO N_TipOrganizatieParte (id, nume) VALUES (1, N'Persoană fizică'), (2, N'Persoană juridică')
GO
CREATE VIEW v_N_Tara AS SELECT id, nume FROM N_Tara
GO
INSERT INTO N_Tara (id, nume) VALUES (1, N'Romania'), (2, N'Republica Moldova'), (3, N'Ungaria'), (4, N'Bulgaria'), (5, N'Serbia'),
(6, N'Ucraina'), (7, N'Italia'), (8, N'Spania'), (9, N'Germania'), (10, N'Franţa'), (11, N'Austria'), (12, N'Marea Britanie')
GO
INSERT INTO N_Judet (id, nume, prefix) VALUES (1, N'Alba', 'AB'), (2, N'Arad', 'AR'), (3, N'Argeş', 'AG'), (4, N'Bacău', 'BC'),
(5, N'Bihor', 'BH'), (6, N'Bistriţa-Năsăud', 'BN'), (7, N'Botoşani', 'BT'), (8, N'Braşov', 'BV'), (9, N'Brăila', 'BR'),
(10, N'Bucureşti', 'B'), (11, N'Buzău', 'BZ'), (12, N'Caraş-Severin', 'CS'), (13, N'Călăraşi', 'CL'), (14, N'Cluj', 'CJ'),
(15, N'Constanţa', 'CT'), (16, N'Covasna', 'CV'), (17, N'Dâmboviţa', 'DB'), (18, N'Dolj', 'DJ'), (19, N'Galaţi', 'GL'),
(20, N'Giurgiu', 'GR'), (21, N'Gorj', 'GJ'), (22, N'Harghita', 'HR'), (23, N'Hunedoara', 'HD'), (24, N'Ialomiţa', 'IL'),
(25, N'Iaşi', 'IS'), (26, N'Ilfov', 'IF'), (27, N'Maramureş', 'MM'), (28, N'Mehedinţi', 'MH'), (29, N'Mureş', 'MS'),
(30, N'Neamţ', 'NT'), (31, N'Olt', 'OT'), (32, N'Prahova', 'PH'), (33, N'Satu Mare', 'SM'), (34, N'Sălaj', 'SJ'),
(35, N'Sibiu', 'SB'), (36, N'Suceava', 'SV'), (37, N'Teleorman', 'TR'), (38, N'Timiş', 'TM'), (39, N'Tulcea', 'TL'),
(40, N'Vaslui', 'VS'), (41, N'Vâlcea', 'VL'), (42, N'Vrancea', 'VN')
GO
-- One party of the import with its details and address, within the import's transaction
-- (SqlClientParte.Insert): @firstName is the family name, @lastName the given name, @village the
-- commune or sector; the party comes last in the dossier's order. RETURN 0.
CREATE PROCEDURE BulkParteInsert
    @id_dosar bigint,
    @nume nvarchar(300),
    @id_TipCalitateParte int = NULL,
    @Id_tipclass_fond int = NULL,
    @firstName nvarchar(100) = NULL,
    @lastName nvarchar(100) = NULL,
    @fatherinitial nvarchar(10) = NULL,
    @TipParteId int = NULL,
    @Completare_tipcalitateparte nvarchar(200) = NULL,
    @este_domiciliu bit = NULL,
    @emite_citatii bit = NULL,
    @tip_adresa int = NULL,
    @id_tara int = NULL,
    @id_judet int = NULL,
    @locality nvarchar(100) = NULL,
    @village nvarchar(50) = NULL,
    @zip nvarchar(20) = NULL,
    @street nvarchar(200) = NULL,
    @block nvarchar(20) = NULL,
    @ap nvarchar(20) = NULL,
    @no nvarchar(20) = NULL,
    @stairs nvarchar(20) = NULL,
    @floor nvarchar(20) = NULL,
    @adresa nvarchar(500) = NULL
AS
BEGIN
    SET NOCOUNT ON
    DECLARE @p bigint, @a bigint
    INSERT INTO Parte (id_dosar, nume, id_tipcalitateparte, completare_tipcalitateparte, id_tipclass_fond, ordine, id_tiporganizatieparte)
    SELECT @id_dosar, @nume, @id_TipCalitateParte, @Completare_tipcalitateparte, @Id_tipclass_fond, ISNULL(MAX(ordine), 0) + 1, @TipParteId
    FROM Parte WHERE id_dosar = @id_dosar
    SET @p = SCOPE_IDENTITY()
    INSERT INTO Parte_Detalii (id_parte, pf_nume, pf_prenume, pf_initiala, id_tiporganizatieparte)
    VALUES (@p, @firstName, @lastName, @fatherinitial, @TipParteId)
    INSERT INTO Adresa (id_parte, adresa, este_domiciliu, se_emit_citatii, id_judet)
    VALUES (@p, @adresa, ISNULL(@este_domiciliu, 0), ISNULL(@emite_citatii, 0), NULLIF(@id_judet, -1))
    SET @a = SCOPE_IDENTITY()
    INSERT INTO Adresa_Detalii (id_adresa, tip_adresa, id_tara, localitate, sector, cod_postal, strada, numar, bloc, scara, etaj, apartament)
    VALUES (@a, ISNULL(@tip_adresa, 0), @id_tara, @locality, @village, @zip, @street, @no, @block, @stairs, @floor, @ap)
    RETURN 0
END
GO
