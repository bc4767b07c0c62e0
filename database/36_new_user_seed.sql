-- Seed a new installation's pages need: the statistical attributes of the penal objects
-- (dosar_statistical_executions.aspx, 064, offers a first-level attribute's children and their
-- leaves), and the outgoing document types a mail can be sent for, for every object
-- (SendMailXTipObiectDosar: dosar_documente.aspx's "Trimite e-mail" and "Istoric e-mail", 074).
USE ecris_cdms_2007
GO
INSERT INTO N_ObjectAttributes (N_TipObiectDosar_ID, Name, DisplayOrder)
SELECT id_tipobiectdosar, denumire + N' (atribute statistice)', 1 FROM N_TipObiectDosar WHERE id_tipcategoriecaz = 1
GO
INSERT INTO N_ObjectAttributes (N_TipObiectDosar_ID, Name, ParentAttribute_ID, DisplayOrder)
SELECT N_TipObiectDosar_ID, N'prejudiciu', id, 1 FROM N_ObjectAttributes WHERE Name LIKE N'% (atribute statistice)'
UNION ALL SELECT N_TipObiectDosar_ID, N'recidivă', id, 2 FROM N_ObjectAttributes WHERE Name LIKE N'% (atribute statistice)'
GO
INSERT INTO N_ObjectAttributes (N_TipObiectDosar_ID, Name, ParentAttribute_ID, DisplayOrder)
SELECT N_TipObiectDosar_ID, N'recuperat', id, 1 FROM N_ObjectAttributes WHERE Name = N'prejudiciu'
UNION ALL SELECT N_TipObiectDosar_ID, N'nerecuperat', id, 2 FROM N_ObjectAttributes WHERE Name = N'prejudiciu'
GO
INSERT INTO SendMailXTipObiectDosar (id_tipdocument, id_tipobiectdosar)
SELECT t.id, o.id_tipobiectdosar FROM N_TipDocument t CROSS JOIN N_TipObiectDosar o WHERE t.outgoing = 1
GO
-- The object types' complexity, as the national nomenclature gives it (095 shows it; a dossier's is its
-- objects', which the automatic distribution weighs against a panel's most).
UPDATE N_TipObiectDosar SET complexitate = CASE id_tipobiectdosar WHEN 1 THEN 2 WHEN 2 THEN 3 WHEN 3 THEN 1 WHEN 4 THEN 1 WHEN 5 THEN 2 WHEN 6 THEN 4 END
GO
