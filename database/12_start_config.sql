-- Master-config values read by the start (Session_Start), the log-in, the security checks, the
-- top menu and the main page. tip_valoare says which value column holds the value.
USE ecris_cdms_2007
GO
INSERT INTO Master_Config (nume_parametru, tip_valoare, valoare_int, valoare_str, descriere) VALUES
('id_materie_penala', 'int', 1, '1', N'Materia penală (N_TipCategorieCaz)'),
('id_materie_civil', 'int', 2, '2', N'Materia civilă (N_TipCategorieCaz)'),
('tipstadiu_procesual_STA_recurs', 'int', 3, '3', N'Stadiul procesual recurs (N_TipStadiuProcesual)'),
('tipstadiu_procesual_STA_recurs_in_casatie', 'int', 4, '4', N'Stadiul procesual recurs în casaţie (N_TipStadiuProcesual)'),
('id_functie_admin', 'int', 1, '1', N'Funcţia administratorului (L_Functie)'),
('id_functie_judecator', 'int', 2, '2', N'Funcţia judecătorului (L_Functie)'),
('afiseaza_executari_civile', 'int', 1, '1', N'Afişează pagina executărilor civile (1/0)'),
('url_app_insolventa', 'varchar', NULL, '', N'Adresa aplicaţiei de insolvenţă (goală: fără)'),
('sectie_insolventa', 'int', NULL, NULL, N'Secţia de insolvenţă (Departament)')
GO
