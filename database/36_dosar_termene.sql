-- Objects of a dossier's terms (dosar_termene.aspx), the archived dossiers (arhivare_dosar_cautare.aspx)
-- and the new dossiers (dosare_nou_intrate.aspx). The archive's list reads
-- v_Arhiva_Dosar_Cautare (25_dosar.sql), the new dossiers' v_Dosar_Lista_Repartizare (21_distribution.sql).
USE ecris_cdms_2007
GO

-- Why a dossier's hearing was postponed (the terms' list shows its description).
CREATE TABLE N_ReasonOfPostponement (id int PRIMARY KEY, description nvarchar(200) NOT NULL)
GO
CREATE VIEW v_N_ReasonOfPostponement AS SELECT id, description FROM N_ReasonOfPostponement
GO
ALTER TABLE Sedinta_Dosar ADD reasonOfPostponementID int NULL
GO
-- The terms of the dossiers: the panel (private ones marked), the decision, what the dossier is
-- heard for, whether the automatic distribution put it there, its place on the list, why it was
-- postponed.
ALTER VIEW v_Sedinta_Dosar_Simplu AS
SELECT sd.id_sedinta, sd.id_dosar, s.data, s.id_departament, s.ora, s.id_complet, c.nume AS complet, c.private,
       sd.id_tipdecizie, sd.obiect_sedinta, sd.ordine, sd.reasonOfPostponementID,
       CAST(CASE WHEN EXISTS (SELECT 1 FROM Dosar_Repartizare_Sedinta_Istoric i WHERE i.id_dosar = sd.id_dosar
            AND i.id_sedinta = sd.id_sedinta AND i.mod_repartizare = 1) THEN 1 ELSE 0 END AS bit) AS repartizat_automat
FROM Sedinta_Dosar sd INNER JOIN Sedinta s ON s.id_sedinta = sd.id_sedinta INNER JOIN Complet c ON c.id_complet = s.id_complet
GO
-- The dossiers waiting for distribution, with their minors/arrested flags (the new dossiers' list).
ALTER VIEW v_Dosar_Lista_Repartizare AS
SELECT d.id_dosar, d.numar_national, d.id_departament, d.automat, d.data_inregistrarii, d.id_tipstadiuprocesual,
       st.nume AS tipstadiuprocesual, d.complexitate, d.id_tiptermen, t.tiptermen, d.obiect, o.denumire AS obiectdosar,
       DATEADD(day, t.zile_start + d.zile_amanare_repartizare, CONVERT(datetime, CONVERT(varchar(10), d.data_inregistrarii, 120), 120)) AS de_la,
       DATEADD(day, t.zile_stop + d.zile_amanare_repartizare, CONVERT(datetime, CONVERT(varchar(10), d.data_inregistrarii, 120), 120)) AS pana_la,
       d.minori_arestati
FROM Dosar d
LEFT OUTER JOIN N_TipStadiuProcesual st ON st.id = d.id_tipstadiuprocesual
LEFT OUTER JOIN L_TipTermen t ON t.id_tiptermen = d.id_tiptermen
LEFT OUTER JOIN N_TipObiectDosar o ON o.id_tipobiectdosar = d.id_tipobiectdosar
WHERE NOT EXISTS (SELECT 1 FROM Sedinta_Dosar sd WHERE sd.id_dosar = d.id_dosar)
  AND NOT EXISTS (SELECT 1 FROM DosareAlocateComplet a WHERE a.DosarId = d.id_dosar)
GO

-- Puts the dossier on the hearing of the panel @id_complet of the department on @data
-- (dd/mm/yyyy), made at @ora when the panel has none that day (Sedinta_Complet_Zi; @raspuns says
-- so), and records it. A first term given so makes the dossier one distributed by hand (automat 0).
-- Error 50000 when the dossier is on that hearing already.
CREATE PROCEDURE Sedinta_Dosar_Complet_Adauga
    @id_dosar bigint,
    @data varchar(10),
    @ora varchar(5),
    @id_complet int,
    @id_departament int,
    @id_personal int,
    @raspuns varchar(100) OUTPUT
AS
BEGIN
    SET NOCOUNT ON
    DECLARE @id_sedinta bigint
    EXEC Sedinta_Complet_Zi @id_complet, @id_departament, @data, @ora, @id_sedinta OUTPUT, @raspuns OUTPUT
    IF EXISTS (SELECT 1 FROM Sedinta_Dosar WHERE id_sedinta = @id_sedinta AND id_dosar = @id_dosar)
    BEGIN
        RAISERROR(N'Dosarul se află deja pe această şedinţă.', 16, 1)
        RETURN 1
    END
    IF NOT EXISTS (SELECT 1 FROM Sedinta_Dosar WHERE id_dosar = @id_dosar) UPDATE Dosar SET automat = 0 WHERE id_dosar = @id_dosar
    INSERT INTO Sedinta_Dosar (id_sedinta, id_dosar) VALUES (@id_sedinta, @id_dosar)
    INSERT INTO Dosar_Repartizare_Sedinta_Istoric (id_dosar, id_departament, id_sedinta, mod_repartizare, id_personal, actiune)
    VALUES (@id_dosar, @id_departament, @id_sedinta, 0, @id_personal, N'Adăugare')
    RETURN 0
END
GO

-- The pages' rights, granted as the seed grants the others'.
INSERT INTO local_interfaces (nume, fisiere_asoc, admin, reloadable, DossierRelated) VALUES
(N'Dosar - termene', '|dosar_termene.aspx|', 0, 0, 1),
(N'Dosare arhivate', '|arhivare_dosar_cautare.aspx|', 0, 1, 0),
(N'Dosare nou intrate', '|dosare_nou_intrate.aspx|', 0, 1, 0)
GO
INSERT INTO local_groups_interfaces (id_grup, id_interface, permisiuni)
SELECT g.id, i.id, CASE WHEN g.nume_grup = N'Administratori' THEN 'CAMST' ELSE 'CAMT' END FROM local_groups g, local_interfaces i
WHERE i.fisiere_asoc IN ('|dosar_termene.aspx|', '|arhivare_dosar_cautare.aspx|', '|dosare_nou_intrate.aspx|')
  AND (g.nume_grup = N'Administratori' OR i.DossierRelated = 1 AND g.nume_grup = N'Grefieri')
GO
