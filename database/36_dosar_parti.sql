-- Objects of a dossier's parties (dosar_parti.aspx) and participants (dosar_participanti.aspx):
-- the modification of a party with its address (ParteController.Update; Parte_Adauga is
-- 32_transfer_parti.sql's), the participants' details, addresses and the parties they stand for
-- (ParticipantController), and the two pages' interfaces with the groups' rights.
USE ecris_cdms_2007
GO

-- Modifies a party, its details and the address @id_adresa (@comuna is the address's sector; an
-- address text not given is kept). RETURN 0.
CREATE PROCEDURE Parte_Modifica
    @id_dosar bigint, @id_parte bigint, @id_adresa bigint, @id_calitate int, @calitate_completare nvarchar(200), @id_tipparte int,
    @nume1 nvarchar(100), @nume2 nvarchar(10), @nume3 nvarchar(100), @nume nvarchar(300), @id_judet int, @localitate nvarchar(100),
    @comuna nvarchar(100), @strada nvarchar(200), @numar varchar(20), @bloc varchar(20), @scara varchar(20), @etaj varchar(20),
    @apartament varchar(20), @inlocuitor_adresa nvarchar(500), @id_tara int, @se_emit_citatii bit, @este_domiciliu bit,
    @tip_nridentificare int, @nr_identificare varchar(50), @ordine int, @cod_postal varchar(10), @tip_adresa int, @pen_id int,
    @pen_nume nvarchar(200), @locul_nasterii nvarchar(100), @id_judet_nastere int, @minor bit, @sex bit, @data_nasterii datetime,
    @fiul_lui_1 nvarchar(100), @fiul_lui_2 nvarchar(100), @judecat_arest bit, @JudecatInArestDays smallint,
    @JudecatInArestMonths smallint, @JudecatInArestYears smallint, @FiscalCriminalRecord bit, @ModeOfParticipation int,
    @ModeOfInfractions varchar(50), @id_tipclass_fond int, @EvdetPrisonerId int
AS
BEGIN
    SET NOCOUNT ON
    UPDATE Parte SET nume = @nume, id_tipcalitateparte = @id_calitate, completare_tipcalitateparte = @calitate_completare,
        id_tipclass_fond = @id_tipclass_fond, numar_identificare = @nr_identificare, id_tipnumaridentificare = @tip_nridentificare,
        ordine = @ordine, ModeOfParticipation = @ModeOfParticipation, ModeOfInfractions = @ModeOfInfractions, id_tiporganizatieparte = @id_tipparte
    WHERE id_parte = @id_parte
    UPDATE Parte_Detalii SET pf_nume = @nume1, pf_initiala = @nume2, pf_prenume = @nume3, id_tiporganizatieparte = @id_tipparte,
        nume_tata = @fiul_lui_1, nume_mama = @fiul_lui_2, data_nastere = @data_nasterii, loc_nastere = @locul_nasterii,
        minor = ISNULL(@minor, 0), sex = @sex, id_judet_nastere = @id_judet_nastere, judecat_in_arest = @judecat_arest,
        JudecatInArestDays = @JudecatInArestDays, JudecatInArestMonths = @JudecatInArestMonths, JudecatInArestYears = @JudecatInArestYears,
        FiscalCriminalRecord = @FiscalCriminalRecord, EvdetPrisonerId = @EvdetPrisonerId
    WHERE id_parte = @id_parte
    UPDATE Adresa SET adresa = ISNULL(@inlocuitor_adresa, adresa), este_domiciliu = ISNULL(@este_domiciliu, 0),
        se_emit_citatii = ISNULL(@se_emit_citatii, 0), id_judet = @id_judet
    WHERE id_adresa = @id_adresa AND id_parte = @id_parte
    UPDATE Adresa_Detalii SET tip_adresa = ISNULL(@tip_adresa, 0), id_tara = @id_tara, localitate = @localitate, id_institutie_penitenciar = @pen_id,
        nume_penitenciar = @pen_nume, strada = @strada, numar = @numar, bloc = @bloc, scara = @scara, etaj = @etaj, apartament = @apartament,
        sector = @comuna, cod_postal = @cod_postal
    WHERE id_adresa = @id_adresa
    RETURN 0
END
GO

-- A participant's personal details, the relation to the party he stands for (Participant.id_parte),
-- the parties each participant stands for, and the participants with their address, role and
-- institution as the list of dosar_participanti.aspx shows them.
CREATE TABLE Participant_Detalii (
    id_participant bigint NOT NULL PRIMARY KEY,
    data_nasterii datetime NULL,
    nume_tata nvarchar(100) NULL,
    nume_mama nvarchar(100) NULL,
    locul_nastere nvarchar(100) NULL,
    minor bit NULL,
    sex bit NULL,
    id_judet_nastere int NULL,
    judecat_arest bit NULL,
    JudecatInArestDays smallint NULL,
    JudecatInArestMonths smallint NULL,
    JudecatInArestYears smallint NULL
)
GO
CREATE VIEW v_Participant_Detalii AS
SELECT id_participant, data_nasterii, nume_tata, nume_mama, locul_nastere, minor, sex, id_judet_nastere FROM Participant_Detalii
GO
ALTER TABLE Participant ADD tip_relatie_cu_partea int NULL
GO
CREATE VIEW v_Dosar_Participant AS
SELECT id_participant AS id, id_dosar, id_parte, id_participant, tip_relatie_cu_partea FROM Participant WHERE id_parte IS NOT NULL
GO
CREATE VIEW v_Participant_Adresa_Informatii_Complete AS
SELECT p.id_participant, p.id_dosar, p.nume, p.id_institutie_src, i.nume AS institutie, p.nume_institutie_src, t.nume AS tipparteindosar,
       a.id_adresa, a.este_domiciliu
FROM Participant p
LEFT OUTER JOIN Adresa a ON a.id_participant = p.id_participant
LEFT OUTER JOIN Institutie i ON i.id = p.id_institutie_src
LEFT OUTER JOIN N_TipParteInDosar t ON t.id = p.id_tipparticipant
GO

-- Adds a participant of a dossier with his details and address; he stands for the first party of
-- @id_parte_txt ("12,40"). RETURN 0.
CREATE PROCEDURE Participant_Adauga
    @id_dosar bigint, @id_participant bigint, @id_tipparticipant int, @nume nvarchar(300), @id_judet int, @localitate nvarchar(100),
    @comuna nvarchar(100), @strada nvarchar(200), @numar varchar(20), @bloc varchar(20), @scara varchar(20), @etaj varchar(20),
    @apartament varchar(20), @cod_postal varchar(10), @inlocuitor_adresa nvarchar(500), @id_tara int, @se_emit_citatii bit,
    @este_domiciliu bit, @id_parte_txt varchar(500), @tip_relatie_cu_partea int, @id_institutie_src int, @nume_institutie_src nvarchar(200),
    @data_nasterii datetime, @nume_tata nvarchar(100), @nume_mama nvarchar(100), @locul_nastere nvarchar(100), @minor bit, @sex bit,
    @id_judet_nastere int, @judecat_arest bit, @JudecatInArestDays smallint, @JudecatInArestMonths smallint, @JudecatInArestYears smallint
AS
BEGIN
    SET NOCOUNT ON
    DECLARE @p bigint, @a bigint
    INSERT INTO Participant (id_dosar, id_parte, nume, id_tipparticipant, id_institutie_src, nume_institutie_src, tip_relatie_cu_partea)
    VALUES (@id_dosar, CAST(NULLIF(LEFT(@id_parte_txt, CHARINDEX(',', @id_parte_txt + ',') - 1), '') AS bigint), @nume, @id_tipparticipant,
        @id_institutie_src, @nume_institutie_src, @tip_relatie_cu_partea)
    SET @p = SCOPE_IDENTITY()
    INSERT INTO Participant_Detalii (id_participant, data_nasterii, nume_tata, nume_mama, locul_nastere, minor, sex, id_judet_nastere,
        judecat_arest, JudecatInArestDays, JudecatInArestMonths, JudecatInArestYears)
    VALUES (@p, @data_nasterii, @nume_tata, @nume_mama, @locul_nastere, @minor, @sex, @id_judet_nastere, @judecat_arest,
        @JudecatInArestDays, @JudecatInArestMonths, @JudecatInArestYears)
    INSERT INTO Adresa (id_participant, adresa, este_domiciliu, se_emit_citatii, id_judet)
    VALUES (@p, @inlocuitor_adresa, ISNULL(@este_domiciliu, 0), ISNULL(@se_emit_citatii, 0), @id_judet)
    SET @a = SCOPE_IDENTITY()
    INSERT INTO Adresa_Detalii (id_adresa, id_tara, localitate, strada, numar, bloc, scara, etaj, apartament, sector, cod_postal)
    VALUES (@a, @id_tara, @localitate, @strada, @numar, @bloc, @scara, @etaj, @apartament, @comuna, @cod_postal)
    RETURN 0
END
GO
-- Modifies a participant, his details and the address @id_adresa. RETURN 0.
CREATE PROCEDURE Participant_Modifica
    @id_dosar bigint, @id_participant bigint, @id_adresa bigint, @id_tipparticipant int, @nume nvarchar(300), @id_judet int,
    @localitate nvarchar(100), @comuna nvarchar(100), @strada nvarchar(200), @numar varchar(20), @bloc varchar(20), @scara varchar(20),
    @etaj varchar(20), @apartament varchar(20), @cod_postal varchar(10), @inlocuitor_adresa nvarchar(500), @id_tara int,
    @se_emit_citatii bit, @este_domiciliu bit, @id_parte_txt varchar(500), @tip_relatie_cu_partea int, @id_institutie_src int,
    @nume_institutie_src nvarchar(200), @data_nasterii datetime, @nume_tata nvarchar(100), @nume_mama nvarchar(100),
    @locul_nastere nvarchar(100), @minor bit, @sex bit, @id_judet_nastere int
AS
BEGIN
    SET NOCOUNT ON
    UPDATE Participant SET id_parte = CAST(NULLIF(LEFT(@id_parte_txt, CHARINDEX(',', @id_parte_txt + ',') - 1), '') AS bigint), nume = @nume,
        id_tipparticipant = @id_tipparticipant, id_institutie_src = @id_institutie_src, nume_institutie_src = @nume_institutie_src,
        tip_relatie_cu_partea = @tip_relatie_cu_partea
    WHERE id_participant = @id_participant
    UPDATE Participant_Detalii SET data_nasterii = @data_nasterii, nume_tata = @nume_tata, nume_mama = @nume_mama, locul_nastere = @locul_nastere,
        minor = @minor, sex = @sex, id_judet_nastere = @id_judet_nastere
    WHERE id_participant = @id_participant
    UPDATE Adresa SET adresa = @inlocuitor_adresa, este_domiciliu = ISNULL(@este_domiciliu, 0), se_emit_citatii = ISNULL(@se_emit_citatii, 0),
        id_judet = @id_judet
    WHERE id_adresa = @id_adresa AND id_participant = @id_participant
    UPDATE Adresa_Detalii SET id_tara = @id_tara, localitate = @localitate, strada = @strada, numar = @numar, bloc = @bloc, scara = @scara,
        etaj = @etaj, apartament = @apartament, sector = @comuna, cod_postal = @cod_postal
    WHERE id_adresa = @id_adresa
    RETURN 0
END
GO
-- Deletes a participant with his details and addresses (@id_adresa: the address he was opened at).
-- RETURN 0.
CREATE PROCEDURE Participant_Sterge
    @id_participant bigint,
    @id_adresa bigint
AS
BEGIN
    SET NOCOUNT ON
    DELETE FROM Adresa_Detalii WHERE id_adresa IN (SELECT id_adresa FROM Adresa WHERE id_participant = @id_participant)
    DELETE FROM Adresa WHERE id_participant = @id_participant
    DELETE FROM Participant_Detalii WHERE id_participant = @id_participant
    DELETE FROM Participant WHERE id_participant = @id_participant
    RETURN 0
END
GO

-- The parties' page is the interface of the parties' lists; the participants' page is a dossier's
-- interface of its own, with the rights the groups have on the dossiers' pages.
UPDATE local_interfaces SET fisiere_asoc = '|pop_dosar_parti.aspx|dosar_parti.aspx|' WHERE fisiere_asoc = '|pop_dosar_parti.aspx|'
GO
INSERT INTO local_interfaces (nume, fisiere_asoc, admin, reloadable, DossierRelated) VALUES (N'Dosar - participanţi', '|dosar_participanti.aspx|', 0, 0, 1)
GO
INSERT INTO local_groups_interfaces (id_grup, id_interface, permisiuni)
SELECT g.id, i.id, CASE WHEN g.nume_grup = N'Administratori' THEN 'CAMST' ELSE 'CAMT' END
FROM local_groups g, local_interfaces i
WHERE g.nume_grup IN (N'Administratori', N'Grefieri') AND i.fisiere_asoc = '|dosar_participanti.aspx|'
GO
