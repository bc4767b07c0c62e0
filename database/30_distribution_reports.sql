-- Objects of the daily distribution situation (situatie_repartizare_zilnica_show.aspx, 130): the
-- hearings of the dossiers with the time each dossier was put on its hearing, and the dossiers of
-- each hearing, new (on their first hearing) or ongoing.
USE ecris_cdms_2007
GO

-- 26_comunicari.sql's definition, with the time the dossier was put on the hearing.
ALTER VIEW v_Sedinta_Dosar_Informatii_Complete AS
SELECT sd.id_sedinta_dosar, sd.id_sedinta, sd.id_dosar, s.data, s.id_complet, s.id_departament, sd.id_procuror, sd.id_tipdecizie,
       t.nume AS tipdecizie, t.calea_completa AS tipdecizie_calea_completa, sd.data_pronuntare, sd.solutie_sumar, sd.minutes,
       c.nume AS complet, s.ora, d.obiectdosar AS obiect_sedinta, sd.data_inregistrare
FROM Sedinta_Dosar sd
INNER JOIN Sedinta s ON s.id_sedinta = sd.id_sedinta
LEFT OUTER JOIN N_TipDecizie t ON t.id = sd.id_tipdecizie
LEFT OUTER JOIN Complet c ON c.id_complet = s.id_complet
INNER JOIN Dosar d ON d.id_dosar = sd.id_dosar
GO

-- The dossiers of a hearing: prim_termen when it is the dossier's first hearing, IsModified when
-- a user put the dossier on it (011), repartizat_automat when the dossier is distributed at random.
CREATE VIEW v_Sedinta_Repartizare_Lista_Dosare AS
SELECT sd.id_sedinta, sd.id_dosar, sd.data_inregistrare, s.data, s.id_complet, s.id_departament, d.numar_national, d.numar_chr,
       st.nume AS tipstadiuprocesual, d.automat AS repartizat_automat,
       CAST(CASE WHEN EXISTS (SELECT 1 FROM Sedinta_Dosar sd2 INNER JOIN Sedinta s2 ON s2.id_sedinta = sd2.id_sedinta
                              WHERE sd2.id_dosar = sd.id_dosar AND s2.data < s.data) THEN 0 ELSE 1 END AS bit) AS prim_termen,
       CAST(CASE WHEN EXISTS (SELECT 1 FROM Dosar_Repartizare_Sedinta_Istoric h
                              WHERE h.id_dosar = sd.id_dosar AND h.id_sedinta = sd.id_sedinta AND h.mod_repartizare = 0) THEN 1 ELSE 0 END AS bit) AS IsModified
FROM Sedinta_Dosar sd
INNER JOIN Sedinta s ON s.id_sedinta = sd.id_sedinta
INNER JOIN Dosar d ON d.id_dosar = sd.id_dosar
LEFT OUTER JOIN N_TipStadiuProcesual st ON st.id = d.id_tipstadiuprocesual
GO
