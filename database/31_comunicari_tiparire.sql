-- The forms of the communications: the prior communications (comunicarep_tiparire.aspx,
-- 007) and the preliminary chamber (CameraPreliminaraTiparire.aspx, 004), over the objects of
-- 26_comunicari.sql and the parties' addresses and secondary seats of 28_documente.sql and
-- 29_parti.sql.
USE ecris_cdms_2007
GO

-- The kind of place of an address (1 last domicile, 2 residence, 3 seat, 4 hotel, 5 hospital,
-- 6 military unit, 7 detention, 8 chosen address, 9 place of work, 10 harbour master's office,
-- 11 abroad) that tip_locatie_detalii names, and the address with its penitentiary (29_parti.sql).
ALTER TABLE Adresa_Detalii ADD tip_locatie_adresa int NULL, tip_locatie_detalii nvarchar(200) NULL
GO
ALTER VIEW v_Adresa_Adresa_Detalii AS
SELECT a.id_adresa, a.id_parte, a.id_participant, a.adresa, a.este_domiciliu, a.se_emit_citatii, a.id_judet, j.nume AS judet,
       d.tip_adresa, d.localitate, d.strada, d.numar, d.bloc, d.scara, d.etaj, d.apartament, d.cod_postal, d.sector,
       d.tip_locatie_adresa, d.tip_locatie_detalii, d.nume_penitenciar
FROM Adresa a
LEFT OUTER JOIN Adresa_Detalii d ON d.id_adresa = a.id_adresa
LEFT OUTER JOIN N_Judet j ON j.id = a.id_judet
GO
-- What the forms of the communications print (004, 007): the dossier (23_hearings.sql) with its
-- object type, the dossier's own object text and its responsible panel's name. A party's sex
-- (Parte_Detalii, 23_hearings.sql) is kept as the party pages send it, a bit (1: male).
ALTER VIEW v_Dosar_Informatii_Complete AS
SELECT d.id_dosar, d.numar, d.numar_chr, d.numar_national, d.data, d.data_inregistrarii, d.id_departament, d.id_tipcategoriecaz,
       c.nume AS tipcategoriecaz, d.id_tipstadiuprocesual, s.nume AS tipstadiuprocesual, d.id_tipobiectdosar, o.denumire AS tipobiectdosar,
       d.obiectdosar, d.obiect, d.automat, d.data_repartizare, d.complet_responsabil, d.judecator_responsabil, d.data_recomandata,
       d.DossierIsVisible, d.creator, ISNULL(cr.nume, '') AS nume_complet
FROM Dosar d
LEFT OUTER JOIN N_TipCategorieCaz c ON c.id = d.id_tipcategoriecaz
LEFT OUTER JOIN N_TipStadiuProcesual s ON s.id = d.id_tipstadiuprocesual
LEFT OUTER JOIN N_TipObiectDosar o ON o.id_tipobiectdosar = d.id_tipobiectdosar
LEFT OUTER JOIN Complet cr ON cr.id_complet = d.complet_responsabil
GO
-- The address of a secondary seat (N_SediuSecundar, 28_documente.sql), printed instead of the court's.
ALTER TABLE N_SediuSecundar ADD adresa nvarchar(300) NULL, localitate nvarchar(100) NULL
GO
ALTER VIEW v_N_SediuSecundar AS SELECT id_sediusecundar, nume, id_institutie, activ, adresa, localitate FROM N_SediuSecundar
GO
-- The three rows of the postage stamp of the summons and communications.
INSERT INTO Master_Config (nume_parametru, tip_valoare, valoare_int, valoare_str, descriere) VALUES
('timbru_postal_citatie_rand_1', 'varchar', NULL, 'PORTO PLĂTIT', N'Timbrul poştal al citaţiilor, rândul 1'),
('timbru_postal_citatie_rand_2', 'varchar', NULL, 'conform contractului', N'Timbrul poştal al citaţiilor, rândul 2'),
('timbru_postal_citatie_rand_3', 'varchar', NULL, 'cu Poşta Română', N'Timbrul poştal al citaţiilor, rândul 3')
GO
-- The preliminary-chamber forms of a dossier (004), from row @start_index to row @end_index (all
-- when not given): each communication with its party, representative, address and seat.
CREATE PROCEDURE CameraPreliminaraTiparire
    @id_dosar bigint,
    @tipcomunicare int,
    @start_index int,
    @end_index int
AS
BEGIN
    SET NOCOUNT ON
    SELECT * FROM (
        SELECT ROW_NUMBER() OVER (ORDER BY p.ordine, cp.id_camera_preliminara) AS rand, cp.*,
               p.nume AS NumeParte, t.nume AS tipparteindosar, CAST(pd.sex AS bit) AS sex, pd.nume_tata, pd.nume_mama, pd.data_nastere,
               a.adresa AS Adresa, ISNULL(a.id_judet, 0) AS id_judet, a.judet AS NumeJudet, a.tip_locatie_adresa, a.tip_locatie_detalii,
               a.nume_penitenciar AS adresa_penitenciar, r.nume AS numeparticipant,
               ss.adresa AS adresaSediuSec, ss.localitate AS localitateSediuSec
        FROM CameraPreliminara cp
        LEFT OUTER JOIN Parte p ON p.id_parte = cp.id_parte
        LEFT OUTER JOIN Parte_Detalii pd ON pd.id_parte = cp.id_parte
        LEFT OUTER JOIN N_TipParteInDosar t ON t.id = p.id_tipcalitateparte
        LEFT OUTER JOIN v_Adresa_Adresa_Detalii a ON a.id_adresa = cp.id_adresa
        LEFT OUTER JOIN Participant r ON r.id_participant = cp.id_participant
        LEFT OUTER JOIN N_SediuSecundar ss ON ss.id_sediusecundar = cp.id_sediusecundar
        WHERE cp.id_dosar = @id_dosar AND cp.tipcomunicare = @tipcomunicare) x
    WHERE rand >= ISNULL(@start_index, 1) AND (@end_index IS NULL OR rand <= @end_index)
    ORDER BY rand
END
GO
-- Where and when the department's documents can be picked up (007).
ALTER TABLE Departament ADD camera_ridicare_acte nvarchar(100) NULL, ore_ridicare_acte nvarchar(50) NULL
GO
-- The prior-communication forms of a dossier's version (007), from row @start_index to row
-- @end_index (all when not given): each communication with its party, representative, address,
-- the department's room and hours for documents, and the seat.
CREATE PROCEDURE ComunicarePrealabilaTiparire
    @id_dosar bigint,
    @id_versiune bigint,
    @tipcomunicare int,
    @start_index int,
    @end_index int
AS
BEGIN
    SET NOCOUNT ON
    SELECT * FROM (
        SELECT ROW_NUMBER() OVER (ORDER BY p.ordine, cp.id_comunicare_prealabila) AS rand, cp.*,
               p.nume AS NumeParte, t.nume AS tipparteindosar, CAST(pd.sex AS bit) AS sex, pd.nume_tata, pd.nume_mama, pd.data_nastere,
               a.adresa AS Adresa, ISNULL(a.id_judet, 0) AS id_judet, a.judet AS NumeJudet, a.tip_locatie_adresa, a.tip_locatie_detalii,
               r.nume AS numeparticipant, r.tipparticipant AS TipReprezentant, dep.camera_ridicare_acte, dep.ore_ridicare_acte,
               ss.adresa AS adresaSediuSec, ss.localitate AS localitateSediuSec
        FROM ComunicarePrealabila cp
        INNER JOIN Dosar d ON d.id_dosar = cp.id_dosar
        LEFT OUTER JOIN Departament dep ON dep.id_departament = d.id_departament
        LEFT OUTER JOIN Parte p ON p.id_parte = cp.id_parte
        LEFT OUTER JOIN Parte_Detalii pd ON pd.id_parte = cp.id_parte
        LEFT OUTER JOIN N_TipParteInDosar t ON t.id = p.id_tipcalitateparte
        LEFT OUTER JOIN v_Adresa_Adresa_Detalii a ON a.id_adresa = cp.id_adresa
        LEFT OUTER JOIN v_ParticipantCuTip r ON r.id_participant = cp.id_participant
        LEFT OUTER JOIN N_SediuSecundar ss ON ss.id_sediusecundar = cp.id_sediusecundar
        WHERE cp.id_dosar = @id_dosar AND cp.id_versiune = @id_versiune AND cp.tipcomunicare = @tipcomunicare) x
    WHERE rand >= ISNULL(@start_index, 1) AND (@end_index IS NULL OR rand <= @end_index)
    ORDER BY rand
END
GO
