-- Objects of the registers exported to Word: the drafters' administration
-- (admin/redactorAdmin.aspx, 024), the drafting register (rap_registru_redactare.aspx, 029) and the
-- warrants register (013) that number documents through the drafters, the general (079),
-- information (035), terms (086) registers, the alphabetical index (066) and the postponements
-- register (127). Their tables (L_Redactors and the links) are 28_documente.sql's.
USE ecris_cdms_2007
GO

-- The departments a user works in, with their names.
ALTER VIEW v_local_personal_cfg AS
SELECT c.id, c.id_personal, c.id_departament, c.model, d.nume AS departament
FROM local_personal_cfg c LEFT OUTER JOIN Departament d ON d.id_departament = c.id_departament
GO

-- Adds (@actiune 'A', the new id in @iNewRedactorID), modifies ('M') or deletes ('S') a drafter.
-- @iErrorCode and the return value: -1 when the input is not right (no name or department, no
-- such drafter), 0 when done.
CREATE PROCEDURE L_Redactors_AdaugaModificaSterge
    @ID int = NULL,
    @Name varchar(50) = NULL,
    @DepartmentID int = NULL,
    @TheCounter int = NULL,
    @activ tinyint = NULL,
    @actiune char(1),
    @iNewRedactorID int OUTPUT,
    @iErrorCode int OUTPUT
AS
BEGIN
    SET NOCOUNT ON
    SET @iNewRedactorID = 0
    SET @iErrorCode = -1
    IF @actiune IN ('A', 'M') AND (LTRIM(ISNULL(@Name, '')) = '' OR NOT EXISTS (SELECT 1 FROM Departament WHERE id_departament = @DepartmentID))
        RETURN -1
    IF @actiune IN ('M', 'S') AND NOT EXISTS (SELECT 1 FROM L_Redactors WHERE id = @ID)
        RETURN -1
    IF @actiune = 'A'
    BEGIN
        INSERT INTO L_Redactors (name, departmentid, activ, TheCounter) VALUES (@Name, @DepartmentID, ISNULL(@activ, 1), ISNULL(@TheCounter, 1))
        SET @iNewRedactorID = SCOPE_IDENTITY()
    END
    ELSE IF @actiune = 'M'
        UPDATE L_Redactors SET name = @Name, departmentid = @DepartmentID, activ = ISNULL(@activ, activ), TheCounter = ISNULL(@TheCounter, TheCounter)
        WHERE id = @ID
    ELSE IF @actiune = 'S'
        DELETE FROM L_Redactors WHERE id = @ID
    ELSE
        RETURN -1
    SET @iErrorCode = 0
    RETURN 0
END
GO
-- The drafter's document types, matters and procedural stages: removed all at once, added one
-- at a time. @iErrorCode 0.
CREATE PROCEDURE RemoveRedactorXSolutionDocument
    @RedactorID int,
    @iErrorCode int OUTPUT
AS
BEGIN
    SET NOCOUNT ON
    DELETE FROM RedactorXSolutionDocument WHERE redactorid = @RedactorID
    SET @iErrorCode = 0
END
GO
CREATE PROCEDURE RemoveRedactorXStadiuProcesual
    @RedactorID int,
    @iErrorCode int OUTPUT
AS
BEGIN
    SET NOCOUNT ON
    DELETE FROM RedactorXStadiuProcesual WHERE redactorid = @RedactorID
    SET @iErrorCode = 0
END
GO
CREATE PROCEDURE RemoveRedactorsJuridicalMatter
    @RedactorID int,
    @iErrorCode int OUTPUT
AS
BEGIN
    SET NOCOUNT ON
    DELETE FROM RedactorsJuridicalMatters WHERE reactorid = @RedactorID
    SET @iErrorCode = 0
END
GO
CREATE PROCEDURE SaveRedactorXSolutionDocument
    @RedactorID int,
    @TipDocumentID int,
    @iErrorCode int OUTPUT
AS
BEGIN
    SET NOCOUNT ON
    INSERT INTO RedactorXSolutionDocument (redactorid, tipdocumentid) VALUES (@RedactorID, @TipDocumentID)
    SET @iErrorCode = 0
END
GO
CREATE PROCEDURE SaveRedactorXStadiuProcesual
    @RedactorID int,
    @TipStadiuProcesualID int,
    @iErrorCode int OUTPUT
AS
BEGIN
    SET NOCOUNT ON
    INSERT INTO RedactorXStadiuProcesual (redactorid, tipstadiuprocesualid) VALUES (@RedactorID, @TipStadiuProcesualID)
    SET @iErrorCode = 0
END
GO
CREATE PROCEDURE SaveRedactorsJuridicalMatter
    @RedactorID int,
    @id_tipcategoriecaz int,
    @iErrorCode int OUTPUT
AS
BEGIN
    SET NOCOUNT ON
    INSERT INTO RedactorsJuridicalMatters (reactorid, id_tipcategoriecaz) VALUES (@RedactorID, @id_tipcategoriecaz)
    SET @iErrorCode = 0
END
GO

-- The drafting register: the solutions (their types are fn_BL_GetSolutionDocumentTypes') with the
-- hearing they were given in (data, id_complet: the hearing of the dossier that holds the document,
-- or the one it was added in; the document's date when it has none), pronounced on
-- data_pronuntare (the hearing's pronouncement, else the document's date), drafted by
-- id_personal_redactare on data_redactare, numbered by their register (RedactorID: numar_int of
-- numar_year). EndDate is the end of the legal period for drafting (PeriodOfTimeForEditing of the
-- dossier's matter, stage and object), DaysToGo the days left until it (negative once passed).
-- id_sedinta: the hearing (the hearing result reads its document's number by it).
ALTER VIEW v_registru_redactare_hotarare2 AS
SELECT doc.id_document, s.id_sedinta, doc.id_dosar, d.id_departament, d.numar_national, d.id_tipstadiuprocesual, st.nume AS stadiu_procesual,
       doc.id_tipdocument, t.nume AS tipdocument, doc.numar, doc.numar_int, doc.numar_year, doc.numar_full,
       ISNULL(s.data, doc.data) AS data, s.id_complet, c.nume AS complet, ISNULL(sd.data_pronuntare, doc.data) AS data_pronuntare,
       doc.data_redactare, doc.data_conceptei, doc.reasonForDelayedEditing, doc.id_personal_redactare, p.nume + ' ' + p.prenume AS nume_redactare,
       doc.RedactorID, r.name AS RedactorName, doc.descriere AS solutia,
       DATEADD(day, pe.NoOfDays, ISNULL(sd.data_pronuntare, doc.data)) AS EndDate,
       DATEDIFF(day, GETDATE(), DATEADD(day, pe.NoOfDays, ISNULL(sd.data_pronuntare, doc.data))) AS DaysToGo
FROM Document doc
INNER JOIN dbo.fn_BL_GetSolutionDocumentTypes(NULL, NULL) t ON t.id = doc.id_tipdocument
INNER JOIN Dosar d ON d.id_dosar = doc.id_dosar
LEFT OUTER JOIN Sedinta_Dosar_Document sdd ON sdd.id_document = doc.id_document
LEFT OUTER JOIN Sedinta s ON s.id_sedinta = ISNULL(sdd.id_sedinta, doc.SedintaID)
LEFT OUTER JOIN Sedinta_Dosar sd ON sd.id_sedinta = s.id_sedinta AND sd.id_dosar = doc.id_dosar
LEFT OUTER JOIN Complet c ON c.id_complet = s.id_complet
LEFT OUTER JOIN N_TipStadiuProcesual st ON st.id = d.id_tipstadiuprocesual
LEFT OUTER JOIN Personal p ON p.id_personal = doc.id_personal_redactare
LEFT OUTER JOIN L_Redactors r ON r.id = doc.RedactorID
LEFT OUTER JOIN PeriodOfTimeForEditing pe ON pe.TipCategorieCazID = d.id_tipcategoriecaz AND pe.TipStadiuProcesualId = d.id_tipstadiuprocesual
       AND pe.TipObiectDosarID = d.id_tipobiectdosar AND pe.activ = 1
GO
-- The numbers the registers gave to the documents of archived dossiers.
CREATE VIEW v_Arhiva_Registru_Redactare_Hotarare AS
SELECT id_document, id_dosar, RedactorID, numar_int, numar_year FROM ecris_cdms_arhiva.dbo.Arhiva_Document WHERE RedactorID IS NOT NULL
GO
-- The drafting register's rows that match @filter (a condition on v_registru_redactare_hotarare2's
-- columns), the latest hearing first: page @page_number of @page_size rows, or all of them when
-- no page is asked for. RedactorID is -1 for a document no register numbers. @total_count: how
-- many match, @read_count: how many were read. @iErrorCode 0.
CREATE PROCEDURE GetRedactorsDocuments
    @page_number int = NULL,
    @page_size int = NULL,
    @filter varchar(4000),
    @total_count int OUTPUT,
    @read_count int OUTPUT,
    @iErrorCode int OUTPUT
AS
BEGIN
    SET NOCOUNT ON
    DECLARE @where nvarchar(4000), @sql nvarchar(max), @first int, @size int
    SET @where = CASE WHEN LTRIM(ISNULL(@filter, '')) = '' THEN N'' ELSE N' WHERE ' + @filter END
    SET @first = (ISNULL(@page_number, 1) - 1) * ISNULL(@page_size, 0)
    SET @size = ISNULL(@page_size, 2147483647)
    SET @sql = N'SELECT @n = COUNT(*) FROM v_registru_redactare_hotarare2' + @where
    EXEC sp_executesql @sql, N'@n int OUTPUT', @n = @total_count OUTPUT
    SET @sql = N'SELECT id_document, id_dosar, id_departament, numar_national, id_tipstadiuprocesual, stadiu_procesual, id_tipdocument, tipdocument, '
        + N'numar, numar_int, numar_year, ''/'' + CAST(numar_year AS varchar(4)) AS an_numar, numar_full, data, id_complet, complet, data_pronuntare, YEAR(data_pronuntare) AS an_pronuntare, '
        + N'data_redactare, data_conceptei, reasonForDelayedEditing, id_personal_redactare, nume_redactare, ISNULL(RedactorID, -1) AS RedactorID, '
        + N'RedactorName, solutia, EndDate, DaysToGo FROM v_registru_redactare_hotarare2' + @where
        + N' ORDER BY data DESC, id_document OFFSET @first ROWS FETCH NEXT @size ROWS ONLY'
    EXEC sp_executesql @sql, N'@first int, @size int', @first = @first, @size = @size
    SET @read_count = CASE WHEN @total_count <= @first THEN 0 WHEN @total_count - @first > @size THEN @size ELSE @total_count - @first END
    SET @iErrorCode = 0
END
GO

-- The dossiers as the general and the information registers list them, by the date they were
-- registered (data) in their department: the object (its type's name, the words completing it,
-- or the object written in), the stage and the decision that closed it.
CREATE VIEW v_Rap_RegistruDosare AS
SELECT d.id_dosar, d.numar, d.numar_national, d.data, d.id_departament, dep.nume AS departament, d.id_tipcategoriecaz,
       c.nume AS tipcategoriecaz, d.id_tipstadiuprocesual, st.nume AS tipstadiuprocesual, o.denumire AS denumire_obiect,
       d.obiectdosar, d.obiect, d.data_solutionare, td.nume AS solutie, d.confidential
FROM Dosar d
LEFT OUTER JOIN Departament dep ON dep.id_departament = d.id_departament
LEFT OUTER JOIN N_TipCategorieCaz c ON c.id = d.id_tipcategoriecaz
LEFT OUTER JOIN N_TipStadiuProcesual st ON st.id = d.id_tipstadiuprocesual
LEFT OUTER JOIN N_TipObiectDosar o ON o.id_tipobiectdosar = d.id_tipobiectdosar
LEFT OUTER JOIN N_TipDecizie td ON td.id = d.id_tipdecizie_finala
GO
-- The general register (rap_registru_intern.aspx): page @page_number (@page_size dossiers) of the
-- dossiers matching @filter, in the order they were registered, and for them: 1 the institutions
-- their joined dossiers come from (the investigating body), 2 the institutions they came from (the
-- first instance), 3 the appeals they went out with (the stage, why and when), 4 the dossiers they
-- hold, 5 their hearings (Termene, with the panel and hour in Complete), 6 their documents, 7 their
-- parties with an address and their quality. @total_count: how many dossiers match, @read_count:
-- how many the page holds. @iErrorCode 0.
CREATE PROCEDURE RapPar01_RegistruGeneral
    @page_number int,
    @page_size int,
    @filter varchar(4000),
    @total_count int OUTPUT,
    @read_count int OUTPUT,
    @iErrorCode int OUTPUT
AS
BEGIN
    SET NOCOUNT ON
    DECLARE @where nvarchar(4000), @sql nvarchar(max), @ids nvarchar(max), @first int, @p nvarchar(100)
    SET @where = CASE WHEN LTRIM(ISNULL(@filter, '')) = '' THEN N'' ELSE N' WHERE ' + @filter END
    SET @first = (@page_number - 1) * @page_size
    SET @p = N'@first int, @size int'
    SET @sql = N'SELECT @n = COUNT(*) FROM v_Rap_RegistruDosare' + @where
    EXEC sp_executesql @sql, N'@n int OUTPUT', @n = @total_count OUTPUT
    SET @ids = N'SELECT id_dosar FROM v_Rap_RegistruDosare' + @where + N' ORDER BY data, id_dosar OFFSET @first ROWS FETCH NEXT @size ROWS ONLY'
    SET @sql = N'SELECT * FROM v_Rap_RegistruDosare' + @where + N' ORDER BY data, id_dosar OFFSET @first ROWS FETCH NEXT @size ROWS ONLY'
    EXEC sp_executesql @sql, @p, @first = @first, @size = @page_size
    SET @sql = N'SELECT i.id_dosar, n.nume FROM Dosar_Inclus i INNER JOIN v_N_Institutie_InstantaParchetOrganCercetare n ON n.id = i.id_institutie '
        + N'WHERE i.id_dosar IN (' + @ids + N')'
    EXEC sp_executesql @sql, @p, @first = @first, @size = @page_size
    SET @sql = N'SELECT c.id_dosar_circuit_extern, c.id_dosar, n.nume FROM Dosar_Circuit_Extern c '
        + N'INNER JOIN v_N_Institutie_InstantaParchetOrganCercetare n ON n.id = c.id_institutie_sursa '
        + N'WHERE c.id_dosar IN (' + @ids + N') ORDER BY c.id_dosar, c.id_dosar_circuit_extern'
    EXEC sp_executesql @sql, @p, @first = @first, @size = @page_size
    SET @sql = N'SELECT c.id_dosar, s.nume AS tipcaleatac, ISNULL(c.motiv, '''') AS nume_declarator, CONVERT(varchar(10), c.data_iesire, 103) AS data_declarare '
        + N'FROM Dosar_Circuit_Extern c INNER JOIN N_TipStadiuProcesual s ON s.id = c.id_cale_atac WHERE c.id_dosar IN (' + @ids + N')'
    EXEC sp_executesql @sql, @p, @first = @first, @size = @page_size
    SET @sql = N'SELECT i.id_dosar, i.numar, n.nume AS institutie, i.sectia, i.data FROM Dosar_Inclus i LEFT OUTER JOIN Institutie n ON n.id = i.id_institutie '
        + N'WHERE i.id_dosar IN (' + @ids + N') ORDER BY i.id_dosar, i.data DESC'
    EXEC sp_executesql @sql, @p, @first = @first, @size = @page_size
    SET @sql = N'SELECT id_dosar, data AS Termene, complet + '' ORA '' + ISNULL(ora, '''') AS Complete FROM v_Sedinta_Dosar_Simplu '
        + N'WHERE id_dosar IN (' + @ids + N') ORDER BY id_dosar, data'
    EXEC sp_executesql @sql, @p, @first = @first, @size = @page_size
    SET @sql = N'SELECT d.id_dosar, t.nume AS tipdocument, d.data, d.numar FROM Document d INNER JOIN N_TipDocument t ON t.id = d.id_tipdocument '
        + N'WHERE d.id_dosar IN (' + @ids + N') ORDER BY d.id_dosar'
    EXEC sp_executesql @sql, @p, @first = @first, @size = @page_size
    SET @sql = N'SELECT p.id_dosar, p.nume, (SELECT TOP 1 a.adresa FROM Adresa a WHERE a.id_parte = p.id_parte ORDER BY a.este_domiciliu DESC, a.id_adresa) AS adresa, '
        + N't.nume AS tipparteindosar, p.completare_tipcalitateparte, ISNULL(p.ordine, 0) AS ordine FROM Parte p '
        + N'LEFT OUTER JOIN N_TipParteInDosar t ON t.id = p.id_tipcalitateparte WHERE p.id_dosar IN (' + @ids + N') ORDER BY p.id_dosar'
    EXEC sp_executesql @sql, @p, @first = @first, @size = @page_size
    SET @read_count = CASE WHEN @total_count <= @first THEN 0 WHEN @total_count - @first > @page_size THEN @page_size ELSE @total_count - @first END
    SET @iErrorCode = 0
END
GO
-- The parties as the alphabetical index lists them, with their dossier (not the confidential ones,
-- which the page leaves out).
CREATE VIEW v_Rap_OpisAlfabetic AS
SELECT p.id_parte, p.nume, t.nume AS calitate, d.id_dosar, d.numar_national, d.data, d.id_departament, d.id_tipobiectdosar,
       ISNULL(o.denumire, d.obiect) AS obiect, d.confidential
FROM Parte p
INNER JOIN Dosar d ON d.id_dosar = p.id_dosar
LEFT OUTER JOIN N_TipParteInDosar t ON t.id = p.id_tipcalitateparte
LEFT OUTER JOIN N_TipObiectDosar o ON o.id_tipobiectdosar = d.id_tipobiectdosar
GO
-- The alphabetical index (rap_opis_alfabetic.aspx): page @page_number (@page_size rows) of the
-- parties matching @filter, by name. @total_count, @read_count, @iErrorCode as above.
CREATE PROCEDURE RapPar02_OpisAlfabetic
    @page_number int,
    @page_size int,
    @filter varchar(4000),
    @total_count int OUTPUT,
    @read_count int OUTPUT,
    @iErrorCode int OUTPUT
AS
BEGIN
    SET NOCOUNT ON
    DECLARE @where nvarchar(4000), @sql nvarchar(max), @first int
    SET @where = CASE WHEN LTRIM(ISNULL(@filter, '')) = '' THEN N'' ELSE N' WHERE ' + @filter END
    SET @first = (@page_number - 1) * @page_size
    SET @sql = N'SELECT @n = COUNT(*) FROM v_Rap_OpisAlfabetic' + @where
    EXEC sp_executesql @sql, N'@n int OUTPUT', @n = @total_count OUTPUT
    SET @sql = N'SELECT * FROM v_Rap_OpisAlfabetic' + @where + N' ORDER BY nume, numar_national, id_parte OFFSET @first ROWS FETCH NEXT @size ROWS ONLY'
    EXEC sp_executesql @sql, N'@first int, @size int', @first = @first, @size = @page_size
    SET @read_count = CASE WHEN @total_count <= @first THEN 0 WHEN @total_count - @first > @page_size THEN @page_size ELSE @total_count - @first END
    SET @iErrorCode = 0
END
GO
-- The information register (rap_registru_informativ.aspx): page @page_number of the dossiers
-- matching @filter, in the order they were registered, and for them: 1 their parties (ordine_parte
-- 1 for the side of the first party entered, 2 for the other), 2 their hearings (data1) with the
-- panel and the solution, 3 the numbers of the solutions that closed them, 4 their external
-- circuit, 5 their moves between the court's departments (in_out 1: gone out), 6 their relations
-- to other dossiers, 7 the dossiers they hold. @total_count, @read_count, @iErrorCode as above.
CREATE PROCEDURE RapPar03_RegistruInformativ
    @page_number int,
    @page_size int,
    @filter varchar(4000),
    @total_count int OUTPUT,
    @read_count int OUTPUT,
    @iErrorCode int OUTPUT
AS
BEGIN
    SET NOCOUNT ON
    DECLARE @where nvarchar(4000), @sql nvarchar(max), @ids nvarchar(max), @first int, @p nvarchar(100)
    SET @where = CASE WHEN LTRIM(ISNULL(@filter, '')) = '' THEN N'' ELSE N' WHERE ' + @filter END
    SET @first = (@page_number - 1) * @page_size
    SET @p = N'@first int, @size int'
    SET @sql = N'SELECT @n = COUNT(*) FROM v_Rap_RegistruDosare' + @where
    EXEC sp_executesql @sql, N'@n int OUTPUT', @n = @total_count OUTPUT
    SET @ids = N'SELECT id_dosar FROM v_Rap_RegistruDosare' + @where + N' ORDER BY data, id_dosar OFFSET @first ROWS FETCH NEXT @size ROWS ONLY'
    SET @sql = N'SELECT * FROM v_Rap_RegistruDosare' + @where + N' ORDER BY data, id_dosar OFFSET @first ROWS FETCH NEXT @size ROWS ONLY'
    EXEC sp_executesql @sql, @p, @first = @first, @size = @page_size
    SET @sql = N'SELECT p.id_dosar, CASE WHEN p.id_tipcalitateparte = (SELECT TOP 1 f.id_tipcalitateparte FROM Parte f WHERE f.id_dosar = p.id_dosar ORDER BY f.id_parte) '
        + N'THEN 1 ELSE 2 END AS ordine_parte, p.nume, t.nume AS calitate FROM Parte p LEFT OUTER JOIN N_TipParteInDosar t ON t.id = p.id_tipcalitateparte '
        + N'WHERE p.id_dosar IN (' + @ids + N')'
    EXEC sp_executesql @sql, @p, @first = @first, @size = @page_size
    SET @sql = N'SELECT sd.id_dosar, s.data AS data1, c.nume AS complet, sd.solutie_sumar FROM Sedinta_Dosar sd INNER JOIN Sedinta s ON s.id_sedinta = sd.id_sedinta '
        + N'INNER JOIN Complet c ON c.id_complet = s.id_complet WHERE sd.id_dosar IN (' + @ids + N')'
    EXEC sp_executesql @sql, @p, @first = @first, @size = @page_size
    SET @sql = N'SELECT d.id_dosar, d.numar_full AS numar, d.data FROM Document d INNER JOIN N_TipDocument t ON t.id = d.id_tipdocument '
        + N'WHERE t.inchide_dosar = 1 AND d.id_dosar IN (' + @ids + N')'
    EXEC sp_executesql @sql, @p, @first = @first, @size = @page_size
    SET @sql = N'SELECT id_dosar, data_iesire, institutie_destinatie, data_intrare, institutie_sursa FROM v_Dosar_Circuit_Extern_Informatii_Complete '
        + N'WHERE id_dosar IN (' + @ids + N')'
    EXEC sp_executesql @sql, @p, @first = @first, @size = @page_size
    SET @sql = N'SELECT m.id_dosar, ''1'' AS in_out, s.nume AS locatie_sursa, d.nume AS locatie_destinatie, m.data AS data_operatie FROM Department_Movement m '
        + N'INNER JOIN Departament s ON s.id_departament = m.id_departament_sursa INNER JOIN Departament d ON d.id_departament = m.id_departament_destinatie '
        + N'WHERE m.id_dosar IN (' + @ids + N')'
    EXEC sp_executesql @sql, @p, @first = @first, @size = @page_size
    SET @sql = N'SELECT id_sursa AS id_dosar, numar_destinatie, tiprelatie, WayOfRelatingDossiersName FROM v_Relatie WHERE id_sursa IN (' + @ids + N')'
    EXEC sp_executesql @sql, @p, @first = @first, @size = @page_size
    SET @sql = N'SELECT i.id_dosar, i.numar, n.nume AS institutie, i.data, CAST(i.nr_volume AS varchar(10)) AS nr_volume, ISNULL(i.numar_decizie, '''') AS numar_decizie, '
        + N'ISNULL(CONVERT(varchar(10), i.data_decizie, 103), '''') AS data_decizie FROM Dosar_Inclus i LEFT OUTER JOIN Institutie n ON n.id = i.id_institutie '
        + N'WHERE i.id_dosar IN (' + @ids + N')'
    EXEC sp_executesql @sql, @p, @first = @first, @size = @page_size
    SET @read_count = CASE WHEN @total_count <= @first THEN 0 WHEN @total_count - @first > @page_size THEN @page_size ELSE @total_count - @first END
    SET @iErrorCode = 0
END
GO
-- The dossiers on the hearings, as the terms register lists them.
CREATE VIEW v_Rap_RegistruTermene AS
SELECT sd.id_sedinta_dosar, sd.id_sedinta, s.data, s.ora, s.id_complet, c.nume AS complet, s.id_departament, d.id_dosar, d.numar_national,
       d.id_tipstadiuprocesual, st.nume AS tipstadiuprocesual, ISNULL(o.denumire, d.obiect) AS obiect, sd.solutie_sumar AS solutie
FROM Sedinta_Dosar sd
INNER JOIN Sedinta s ON s.id_sedinta = sd.id_sedinta
INNER JOIN Complet c ON c.id_complet = s.id_complet
INNER JOIN Dosar d ON d.id_dosar = sd.id_dosar
LEFT OUTER JOIN N_TipStadiuProcesual st ON st.id = d.id_tipstadiuprocesual
LEFT OUTER JOIN N_TipObiectDosar o ON o.id_tipobiectdosar = d.id_tipobiectdosar
GO
-- The terms register (rap_registru_termene.aspx): page @page_number (@page_size rows) of the
-- dossiers of the hearing @filter names, in the order they were put on it. @total_count,
-- @read_count, @iErrorCode as above.
CREATE PROCEDURE RapPar04_RegistruTermene
    @page_number int,
    @page_size int,
    @filter varchar(4000),
    @total_count int OUTPUT,
    @read_count int OUTPUT,
    @iErrorCode int OUTPUT
AS
BEGIN
    SET NOCOUNT ON
    DECLARE @where nvarchar(4000), @sql nvarchar(max), @first int
    SET @where = CASE WHEN LTRIM(ISNULL(@filter, '')) = '' THEN N'' ELSE N' WHERE ' + @filter END
    SET @first = (@page_number - 1) * @page_size
    SET @sql = N'SELECT @n = COUNT(*) FROM v_Rap_RegistruTermene' + @where
    EXEC sp_executesql @sql, N'@n int OUTPUT', @n = @total_count OUTPUT
    SET @sql = N'SELECT * FROM v_Rap_RegistruTermene' + @where + N' ORDER BY id_sedinta_dosar OFFSET @first ROWS FETCH NEXT @size ROWS ONLY'
    EXEC sp_executesql @sql, N'@first int, @size int', @first = @first, @size = @page_size
    SET @read_count = CASE WHEN @total_count <= @first THEN 0 WHEN @total_count - @first > @page_size THEN @page_size ELSE @total_count - @first END
    SET @iErrorCode = 0
END
GO
-- One page (@page_number from 1, @page_size rows) of SELECT @select_part FROM @from_part WHERE
-- @where_part (none when empty) ORDER BY @order_part. @total_count: how many rows match,
-- @read_count: how many the page holds. @iErrorCode 0; RETURN 0.
CREATE PROCEDURE Rap_GetPagedData
    @page_size int,
    @page_number int,
    @select_part varchar(4000),
    @from_part varchar(4000),
    @where_part varchar(4000),
    @total_count int OUTPUT,
    @read_count int OUTPUT,
    @iErrorCode int OUTPUT,
    @order_part varchar(4000)
AS
BEGIN
    SET NOCOUNT ON
    DECLARE @where nvarchar(4000), @sql nvarchar(max), @first int
    SET @where = CASE WHEN LTRIM(ISNULL(@where_part, '')) = '' THEN N'' ELSE N' WHERE ' + @where_part END
    SET @first = (@page_number - 1) * @page_size
    SET @sql = N'SELECT @n = COUNT(*) FROM ' + @from_part + @where
    EXEC sp_executesql @sql, N'@n int OUTPUT', @n = @total_count OUTPUT
    SET @sql = N'SELECT ' + @select_part + N' FROM ' + @from_part + @where + N' ORDER BY '
        + CASE WHEN LTRIM(ISNULL(@order_part, '')) = '' THEN N'(SELECT NULL)' ELSE @order_part END
        + N' OFFSET @first ROWS FETCH NEXT @size ROWS ONLY'
    EXEC sp_executesql @sql, N'@first int, @size int', @first = @first, @size = @page_size
    SET @read_count = CASE WHEN @total_count <= @first THEN 0 WHEN @total_count - @first > @page_size THEN @page_size ELSE @total_count - @first END
    SET @iErrorCode = 0
    RETURN 0
END
GO

-- The hearings with their panel, whether it is private and whether it is active (the terms
-- register offers the active panels first).
ALTER VIEW v_Sedinta_Informatii_Complete AS
SELECT s.id_sedinta, s.data, s.ora, s.id_complet, c.nume AS complet, c.private, c.activ, s.id_departament
FROM Sedinta s INNER JOIN Complet c ON c.id_complet = s.id_complet
GO
