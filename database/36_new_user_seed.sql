-- Seed a new installation's pages need (issue 25): the statistical attributes of the penal objects
-- (dosar_statistical_executions.aspx, 064, offers a first-level attribute's children and their
-- leaves).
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
