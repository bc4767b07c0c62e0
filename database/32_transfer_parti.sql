-- Objects of the transfers between institutions over the parties' details
-- (29_parti.sql): the party a dossier received from a prosecutor's office brings.
USE ecris_cdms_2007
GO

-- Adds a party with its details and address to a dossier (the parties a transfer brings,
-- ParteController); @comuna is the address's sector, @Parte_Cetatenii_CSV its citizenships
-- ("3,7"). RETURN 0.
CREATE PROCEDURE Parte_Adauga
    @id_dosar bigint,
    @id_parte bigint = NULL,
    @id_calitate int = NULL,
    @calitate_completare nvarchar(200) = NULL,
    @id_tipparte int = NULL,
    @nume1 nvarchar(100) = NULL,
    @nume2 nvarchar(10) = NULL,
    @nume3 nvarchar(100) = NULL,
    @nume nvarchar(300),
    @id_judet int = NULL,
    @localitate nvarchar(100) = NULL,
    @comuna nvarchar(100) = NULL,
    @strada nvarchar(200) = NULL,
    @numar varchar(20) = NULL,
    @bloc varchar(20) = NULL,
    @scara varchar(20) = NULL,
    @etaj varchar(20) = NULL,
    @apartament varchar(20) = NULL,
    @inlocuitor_adresa nvarchar(500) = NULL,
    @id_tara int = NULL,
    @se_emit_citatii bit = NULL,
    @este_domiciliu bit = NULL,
    @tip_nridentificare int = NULL,
    @nr_identificare varchar(50) = NULL,
    @ordine int = NULL,
    @cod_postal varchar(10) = NULL,
    @tip_adresa int = NULL,
    @pen_id int = NULL,
    @pen_nume nvarchar(200) = NULL,
    @locul_nasterii nvarchar(100) = NULL,
    @id_judet_nastere int = NULL,
    @minor bit = NULL,
    @sex bit = NULL,
    @data_nasterii datetime = NULL,
    @fiul_lui_1 nvarchar(100) = NULL,
    @fiul_lui_2 nvarchar(100) = NULL,
    @judecat_arest bit = NULL,
    @JudecatInArestDays smallint = NULL,
    @JudecatInArestMonths smallint = NULL,
    @JudecatInArestYears smallint = NULL,
    @FiscalCriminalRecord bit = NULL,
    @ModeOfParticipation int = NULL,
    @ModeOfInfractions varchar(50) = NULL,
    @id_tipclass_fond int = NULL,
    @Parte_Cetatenii_CSV varchar(200) = NULL
AS
BEGIN
    SET NOCOUNT ON
    DECLARE @p bigint, @a bigint, @rest varchar(200), @c int
    INSERT INTO Parte (id_dosar, nume, id_tipcalitateparte, completare_tipcalitateparte, id_tipclass_fond, numar_identificare,
        id_tipnumaridentificare, ordine, ModeOfParticipation, ModeOfInfractions, id_tiporganizatieparte)
    VALUES (@id_dosar, @nume, @id_calitate, @calitate_completare, @id_tipclass_fond, @nr_identificare, @tip_nridentificare, @ordine,
        @ModeOfParticipation, @ModeOfInfractions, @id_tipparte)
    SET @p = SCOPE_IDENTITY()
    INSERT INTO Parte_Detalii (id_parte, pf_nume, pf_prenume, pf_initiala, nume_tata, nume_mama, data_nastere, loc_nastere, minor, sex,
        id_tiporganizatieparte, id_judet_nastere, judecat_in_arest, JudecatInArestDays, JudecatInArestMonths, JudecatInArestYears,
        FiscalCriminalRecord)
    VALUES (@p, @nume1, @nume3, @nume2, @fiul_lui_1, @fiul_lui_2, @data_nasterii, @locul_nasterii, ISNULL(@minor, 0), @sex,
        @id_tipparte, @id_judet_nastere, @judecat_arest, @JudecatInArestDays, @JudecatInArestMonths, @JudecatInArestYears, @FiscalCriminalRecord)
    INSERT INTO Adresa (id_parte, adresa, este_domiciliu, se_emit_citatii, id_judet)
    VALUES (@p, @inlocuitor_adresa, ISNULL(@este_domiciliu, 0), ISNULL(@se_emit_citatii, 0), @id_judet)
    SET @a = SCOPE_IDENTITY()
    INSERT INTO Adresa_Detalii (id_adresa, tip_adresa, id_tara, localitate, id_institutie_penitenciar, nume_penitenciar, strada, numar,
        bloc, scara, etaj, apartament, sector, cod_postal)
    VALUES (@a, ISNULL(@tip_adresa, 0), @id_tara, @localitate, @pen_id, @pen_nume, @strada, @numar, @bloc, @scara, @etaj, @apartament,
        @comuna, @cod_postal)
    SET @rest = @Parte_Cetatenii_CSV
    WHILE LEN(ISNULL(@rest, '')) > 0
    BEGIN
        SET @c = CASE WHEN CHARINDEX(',', @rest) > 0 THEN CHARINDEX(',', @rest) ELSE LEN(@rest) + 1 END
        INSERT INTO Parte_Cetatenie (id_parte, id_tipcetatenie) VALUES (@p, CAST(LEFT(@rest, @c - 1) AS int))
        SET @rest = SUBSTRING(@rest, @c + 1, 200)
    END
    RETURN 0
END
GO

-- The parties with their details and addresses (22_executions), as the evaluation requests to the
-- probation services (InteractionProbation.aspx) and the packages to the penitentiaries read them.
ALTER VIEW v_Parte_Adresa_Informatii_Complete AS
SELECT p.id_parte, p.id_dosar, p.nume, p.id_tipnumaridentificare, p.numar_identificare, d.pf_nume, d.pf_prenume, d.pf_initiala,
       d.data_nastere, d.loc_nastere, d.minor, a.id_adresa, a.adresa, a.id_judet, ISNULL(ad.tip_adresa, 0) AS tip_adresa, ad.id_institutie_penitenciar,
       p.id_tipcalitateparte, p.completare_tipcalitateparte, t.nume AS tipparteindosar, p.ordine, p.ordine_in_dosar AS ordine_parte,
       ISNULL(p.id_tiporganizatieparte, d.id_tiporganizatieparte) AS id_tiporganizatieparte, d.nume_tata, d.nume_mama, d.id_judet_nastere,
       d.judecat_in_arest, d.sex, d.EvdetPrisonerId, a.este_domiciliu, a.se_emit_citatii, ad.id_tara, ad.localitate, ad.strada, ad.numar,
       ad.bloc, ad.scara, ad.etaj, ad.apartament, ad.sector, ad.cod_postal, ad.nume_penitenciar
FROM Parte p
LEFT OUTER JOIN Parte_Detalii d ON d.id_parte = p.id_parte
LEFT OUTER JOIN Adresa a ON a.id_parte = p.id_parte
LEFT OUTER JOIN Adresa_Detalii ad ON ad.id_adresa = a.id_adresa
LEFT OUTER JOIN N_TipParteInDosar t ON t.id = p.id_tipcalitateparte
GO
