-- Statistical reports: the duplicate dossiers (rap_duplicate.aspx), the dossiers'
-- internal movements (rap_circuit.aspx) and the registers the RapPar pages page through
-- ReportsUtilities.GetRegistryDataSet (the prosecutor's sheet, ProsecutorFisa.aspx, reads
-- v_ProsecutorDossiers of 31_hearings.sql).
USE ecris_cdms_2007
GO

-- A dossier's moves between the court's internal locations (Locatie_Intern): from
-- id_locatie_intern_sursa to id_locatie_intern_destinatie on data_operatie; in_out says whether it
-- went out (1) or came in (2).
CREATE TABLE Dosar_Circuit_Intern (
    id_dosar_circuit_intern bigint IDENTITY(1,1) PRIMARY KEY,
    id_dosar bigint NOT NULL,
    in_out int NULL,
    data_operatie datetime NOT NULL,
    id_locatie_intern_sursa int NOT NULL,
    id_locatie_intern_destinatie int NOT NULL,
    motiv nvarchar(200) NULL,
    observatii nvarchar(500) NULL
)
GO

-- The dossiers registered between @DataInceput and @DataSfarsit (whole days) that may repeat
-- another of the court's dossiers: one with the same object that has a party of the same name.
-- DosareSimilare lists those dossiers as "number@id" joined by "&".
CREATE PROCEDURE GetDuplicateReport
    @DataInceput datetime,
    @DataSfarsit datetime
AS
BEGIN
    SET NOCOUNT ON
    CREATE TABLE #similare (id_dosar bigint NOT NULL, id_similar bigint NOT NULL, numar_similar varchar(25) NULL)
    INSERT INTO #similare (id_dosar, id_similar, numar_similar)
    SELECT DISTINCT d.id_dosar, s.id_dosar, s.numar_national
    FROM Dosar d
    INNER JOIN Dosar s ON s.id_dosar <> d.id_dosar AND s.id_tipobiectdosar = d.id_tipobiectdosar
    INNER JOIN Parte pd ON pd.id_dosar = d.id_dosar
    INNER JOIN Parte ps ON ps.id_dosar = s.id_dosar AND LTRIM(RTRIM(ps.nume)) = LTRIM(RTRIM(pd.nume))
    WHERE d.data_inregistrarii >= @DataInceput AND d.data_inregistrarii < DATEADD(day, 1, @DataSfarsit)

    CREATE TABLE #raport (IdDosar bigint NOT NULL, NrNational varchar(25) NULL, DataInregistrarii datetime NULL,
                          Obiect nvarchar(300) NULL, DosareSimilare varchar(4000) NULL)
    INSERT INTO #raport (IdDosar, NrNational, DataInregistrarii, Obiect)
    SELECT d.id_dosar, d.numar_national, d.data_inregistrarii, o.denumire
    FROM Dosar d LEFT OUTER JOIN N_TipObiectDosar o ON o.id_tipobiectdosar = d.id_tipobiectdosar
    WHERE d.id_dosar IN (SELECT id_dosar FROM #similare)

    DECLARE @id bigint, @id_similar bigint, @numar varchar(25)
    DECLARE c CURSOR LOCAL FAST_FORWARD FOR SELECT id_dosar, id_similar, numar_similar FROM #similare ORDER BY id_dosar, id_similar
    OPEN c
    FETCH NEXT FROM c INTO @id, @id_similar, @numar
    WHILE @@FETCH_STATUS = 0
    BEGIN
        UPDATE #raport SET DosareSimilare = ISNULL(DosareSimilare + '&', '') + ISNULL(@numar, '') + '@' + CAST(@id_similar AS varchar(20))
        WHERE IdDosar = @id
        FETCH NEXT FROM c INTO @id, @id_similar, @numar
    END
    CLOSE c
    DEALLOCATE c

    SELECT IdDosar, NrNational, DataInregistrarii, Obiect, DosareSimilare FROM #raport ORDER BY DataInregistrarii, IdDosar
END
GO

-- The registers below are paged by GetRegistryDataSet: @filter is the WHERE text the page builds
-- from its filter (empty: all rows), @page_number the page of @page_size rows to return;
-- @total_count is the number of all rows, @read_count the rows returned, @iErrorCode 0.

-- The parties a document concerns (Document.id_parte, |id|id|), their names joined by ", ".
CREATE FUNCTION dbo.fn_Rap_PartiDocument(@id_parte varchar(1000))
RETURNS nvarchar(4000)
AS
BEGIN
    RETURN STUFF((SELECT N', ' + p.nume FROM Parte p
                  WHERE CHARINDEX('|' + CAST(p.id_parte AS varchar(20)) + '|', ISNULL(@id_parte, '')) > 0
                  ORDER BY p.id_parte FOR XML PATH('')), 1, 2, N'')
END
GO

-- The register of the preventive measures taken during the trial at first instance: the
-- conclusions (document types marked |INCHEIERE| that do not close the dossier) given in the penal
-- dossiers at a stage of the first-instance registry book, by date (DateOfInchiere), with the
-- defendants they concern and the warrants (types marked |MANDAT|) issued in the dossier.
CREATE PROCEDURE RapPar07_MandatelorDeArestarePreventiva
    @page_number int,
    @page_size int,
    @filter varchar(4000),
    @total_count int OUTPUT,
    @read_count int OUTPUT,
    @iErrorCode int OUTPUT
AS
BEGIN
    SET NOCOUNT ON
    CREATE TABLE #r (rn int NOT NULL, ID bigint NOT NULL, id_dosar bigint NOT NULL, NumarDosar varchar(25) NULL,
                     DataDosar datetime NULL, NumarInchiere varchar(50) NULL, DateOfInchiere datetime NULL,
                     Masura nvarchar(1000) NULL, Inculpati nvarchar(4000) NULL, Mandate nvarchar(4000) NULL)
    DECLARE @sql nvarchar(4000)
    SET @sql = N'INSERT INTO #r SELECT ROW_NUMBER() OVER (ORDER BY DateOfInchiere, ID), * FROM ('
        + N'SELECT A.id_document AS ID, B.id_dosar, B.numar_national AS NumarDosar, B.data AS DataDosar, A.numar AS NumarInchiere, '
        + N'A.data AS DateOfInchiere, A.descriere AS Masura, dbo.fn_Rap_PartiDocument(A.id_parte) AS Inculpati, '
        + N'STUFF((SELECT N''; '' + ISNULL(M.numar, N'''') + N'' / '' + ISNULL(CONVERT(varchar(10), M.data, 103), N'''') FROM Document M '
        + N'INNER JOIN N_TipDocument TM ON TM.id = M.id_tipdocument AND TM.filtru4 LIKE ''%|MANDAT|%'' '
        + N'WHERE M.id_dosar = B.id_dosar ORDER BY M.data, M.id_document FOR XML PATH('''')), 1, 2, N'''') AS Mandate '
        + N'FROM Document A INNER JOIN N_TipDocument T ON T.id = A.id_tipdocument AND T.filtru4 LIKE ''%|INCHEIERE|%'' AND T.inchide_dosar = 0 '
        + N'INNER JOIN Dosar B ON B.id_dosar = A.id_dosar '
        + N'INNER JOIN Master_Config C ON C.nume_parametru = ''id_materie_penala'' AND C.valoare_int = B.id_tipcategoriecaz '
        + N'WHERE B.id_tipstadiuprocesual IN (SELECT Stage_ID FROM N_Executions_RegistryBook_Stage WHERE RegistryBook_ID = 1)) X'
        + CASE WHEN LTRIM(ISNULL(@filter, '')) <> '' THEN N' WHERE ' + @filter ELSE N'' END
    EXEC (@sql)
    SELECT @total_count = COUNT(*) FROM #r
    SELECT ID, id_dosar, NumarDosar, DataDosar, NumarInchiere, DateOfInchiere, Masura, Inculpati, Mandate FROM #r
    WHERE rn > (@page_number - 1) * @page_size AND rn <= @page_number * @page_size ORDER BY rn
    SET @read_count = @@ROWCOUNT
    SET @iErrorCode = 0
END
GO

-- The register of values and offence objects: the dossiers that hold crime objects
-- (CrimeObjects, described in CrimeObjectsText) and came from another institution (Dosar_Inclus),
-- by the dossier's date (data); the page reads each one's origin and description by its id.
CREATE PROCEDURE RapPar17_ValuesAndOffenceObjects
    @page_number int,
    @page_size int,
    @filter varchar(4000),
    @total_count int OUTPUT,
    @read_count int OUTPUT,
    @iErrorCode int OUTPUT
AS
BEGIN
    SET NOCOUNT ON
    CREATE TABLE #r (rn int NOT NULL, id_dosar bigint NOT NULL, numar_national varchar(25) NULL, data datetime NULL,
                     obiect nvarchar(300) NULL, parti nvarchar(4000) NULL)
    DECLARE @sql nvarchar(4000)
    SET @sql = N'INSERT INTO #r SELECT ROW_NUMBER() OVER (ORDER BY data, id_dosar), * FROM ('
        + N'SELECT B.id_dosar, B.numar_national, B.data, O.denumire AS obiect, '
        + N'STUFF((SELECT N'', '' + P.nume FROM Parte P WHERE P.id_dosar = B.id_dosar ORDER BY P.ordine, P.id_parte FOR XML PATH('''')), 1, 2, N'''') AS parti '
        + N'FROM Dosar B LEFT OUTER JOIN N_TipObiectDosar O ON O.id_tipobiectdosar = B.id_tipobiectdosar '
        + N'WHERE B.CrimeObjects = 1 AND EXISTS (SELECT 1 FROM Dosar_Inclus I WHERE I.id_dosar = B.id_dosar)) X'
        + CASE WHEN LTRIM(ISNULL(@filter, '')) <> '' THEN N' WHERE ' + @filter ELSE N'' END
    EXEC (@sql)
    SELECT @total_count = COUNT(*) FROM #r
    SELECT id_dosar, numar_national, data, obiect, parti FROM #r
    WHERE rn > (@page_number - 1) * @page_size AND rn <= @page_number * @page_size ORDER BY rn
    SET @read_count = @@ROWCOUNT
    SET @iErrorCode = 0
END
GO

-- The register of the judicial control practice: the solutions (document types that close the
-- dossier) given in the court's dossiers (B) whose control solution another court sent (sol,
-- SolutionsFromOtherCourts), with who drafted the solution (A.id_personal_redactare); filtered on
-- the dossier's date and number, the date the control solution was received and the drafter.
CREATE PROCEDURE RapPar22_JudicialControlPractice
    @page_number int,
    @page_size int,
    @filter varchar(4000),
    @total_count int OUTPUT,
    @read_count int OUTPUT,
    @iErrorCode int OUTPUT
AS
BEGIN
    SET NOCOUNT ON
    CREATE TABLE #r (rn int NOT NULL, ID bigint NOT NULL, NumarDosar varchar(25) NULL, DataDosar datetime NULL, Obiect nvarchar(300) NULL,
                     TipHotarare nvarchar(200) NULL, NumarHotarare varchar(50) NULL, DataHotarare datetime NULL, Redactor nvarchar(200) NULL,
                     InstantaControl nvarchar(200) NULL, NumarDosarControl varchar(25) NULL, SolutieControl nvarchar(200) NULL,
                     DataSolutieControl datetime NULL, NumarHotarareControl varchar(50) NULL, DataPrimirii datetime NULL)
    DECLARE @sql nvarchar(4000)
    SET @sql = N'INSERT INTO #r SELECT ROW_NUMBER() OVER (ORDER BY sol.d_received_date, sol.id), sol.id, B.numar_national, B.data, O.denumire, '
        + N'T.nume, A.numar, A.data, R.nume + N'' '' + R.prenume, I.nume, sol.source_numar_national, TD.nume, sol.source_session_date, '
        + N'sol.source_solution_document_number, sol.d_received_date '
        + N'FROM SolutionsFromOtherCourts sol INNER JOIN Dosar B ON B.id_dosar = sol.d_dosar_id '
        + N'INNER JOIN Document A ON A.id_dosar = B.id_dosar INNER JOIN N_TipDocument T ON T.id = A.id_tipdocument AND T.inchide_dosar = 1 '
        + N'LEFT OUTER JOIN N_TipObiectDosar O ON O.id_tipobiectdosar = B.id_tipobiectdosar '
        + N'LEFT OUTER JOIN Personal R ON R.id_personal = A.id_personal_redactare '
        + N'LEFT OUTER JOIN Institutie I ON I.id = sol.source_institute_id '
        + N'LEFT OUTER JOIN N_TipDecizie TD ON TD.id = sol.source_solution_type_id'
        + CASE WHEN LTRIM(ISNULL(@filter, '')) <> '' THEN N' WHERE ' + @filter ELSE N'' END
    EXEC (@sql)
    SELECT @total_count = COUNT(*) FROM #r
    SELECT ID, NumarDosar, DataDosar, Obiect, TipHotarare, NumarHotarare, DataHotarare, Redactor, InstantaControl, NumarDosarControl,
           SolutieControl, DataSolutieControl, NumarHotarareControl, DataPrimirii FROM #r
    WHERE rn > (@page_number - 1) * @page_size AND rn <= @page_number * @page_size ORDER BY rn
    SET @read_count = @@ROWCOUNT
    SET @iErrorCode = 0
END
GO

-- The register of the execution of the penal conclusions pronounced on appeal (recurs): the
-- conclusions (types marked |INCHEIERE| that do not close the dossier) of the penal dossiers at a
-- stage of the appeal registry book, by the conclusion's date (data); the page reads their
-- hearing, persons and expenses.
CREATE PROCEDURE Rap_ExecutareIncheierilorPenalePronuntate
    @page_number int,
    @page_size int,
    @filter varchar(4000),
    @total_count int OUTPUT,
    @read_count int OUTPUT,
    @iErrorCode int OUTPUT
AS
BEGIN
    SET NOCOUNT ON
    CREATE TABLE #r (rn int NOT NULL, id_document bigint NOT NULL, id_dosar bigint NOT NULL, numar_national varchar(25) NULL,
                     numar varchar(50) NULL, data datetime NULL, id_parte varchar(1000) NULL, descriere nvarchar(1000) NULL)
    DECLARE @sql nvarchar(4000)
    SET @sql = N'INSERT INTO #r SELECT ROW_NUMBER() OVER (ORDER BY data, id_document), * FROM ('
        + N'SELECT A.id_document, B.id_dosar, B.numar_national, A.numar, A.data, A.id_parte, A.descriere '
        + N'FROM Document A INNER JOIN N_TipDocument T ON T.id = A.id_tipdocument AND T.filtru4 LIKE ''%|INCHEIERE|%'' AND T.inchide_dosar = 0 '
        + N'INNER JOIN Dosar B ON B.id_dosar = A.id_dosar '
        + N'INNER JOIN Master_Config C ON C.nume_parametru = ''id_materie_penala'' AND C.valoare_int = B.id_tipcategoriecaz '
        + N'WHERE B.id_tipstadiuprocesual IN (SELECT Stage_ID FROM N_Executions_RegistryBook_Stage WHERE RegistryBook_ID = 3)) X'
        + CASE WHEN LTRIM(ISNULL(@filter, '')) <> '' THEN N' WHERE ' + @filter ELSE N'' END
    EXEC (@sql)
    SELECT @total_count = COUNT(*) FROM #r
    SELECT id_document, id_dosar, numar_national, numar, data, id_parte, descriere FROM #r
    WHERE rn > (@page_number - 1) * @page_size AND rn <= @page_number * @page_size ORDER BY rn
    SET @read_count = @@ROWCOUNT
    SET @iErrorCode = 0
END
GO

-- The parties with their details and addresses (32_transfer_parti.sql), as the hearings' docket and
-- the penal registers read them too: ordine_parte is the side of the dossier (Parte.ordine, 1 or 2),
-- ordine their order in the dossier, as the lists of a dossier's two sides take them.
ALTER VIEW v_Parte_Adresa_Informatii_Complete AS
SELECT p.id_parte, p.id_dosar, p.nume, p.id_tipnumaridentificare, p.numar_identificare, d.pf_nume, d.pf_prenume, d.pf_initiala,
       d.data_nastere, d.loc_nastere, d.minor, a.id_adresa, a.adresa, a.id_judet, ISNULL(ad.tip_adresa, 0) AS tip_adresa, ad.id_institutie_penitenciar,
       p.id_tipcalitateparte, p.completare_tipcalitateparte, t.nume AS tipparteindosar, p.ordine_in_dosar AS ordine, p.ordine AS ordine_parte,
       ISNULL(p.id_tiporganizatieparte, d.id_tiporganizatieparte) AS id_tiporganizatieparte, d.nume_tata, d.nume_mama, d.id_judet_nastere,
       d.judecat_in_arest, d.sex, d.EvdetPrisonerId, a.este_domiciliu, a.se_emit_citatii, ad.id_tara, ad.localitate, ad.strada, ad.numar,
       ad.bloc, ad.scara, ad.etaj, ad.apartament, ad.sector, ad.cod_postal, ad.nume_penitenciar
FROM Parte p
LEFT OUTER JOIN Parte_Detalii d ON d.id_parte = p.id_parte
LEFT OUTER JOIN Adresa a ON a.id_parte = p.id_parte
LEFT OUTER JOIN Adresa_Detalii ad ON ad.id_adresa = a.id_adresa
LEFT OUTER JOIN N_TipParteInDosar t ON t.id = p.id_tipcalitateparte
GO

-- The judges of a hearing: its president (presedinte) first, then in their order.
ALTER TABLE Sedinta_Componenta ADD presedinte bit NOT NULL DEFAULT 0, ordine int NULL
GO
CREATE VIEW v_Sedinta_Componenta_Informatii_Complete AS
SELECT sc.id_sedinta, s.data, s.id_departament, sc.id_personal, p.nume, p.prenume, f.nume AS functie, sc.presedinte, sc.ordine
FROM Sedinta_Componenta sc
INNER JOIN Sedinta s ON s.id_sedinta = sc.id_sedinta
INNER JOIN Personal p ON p.id_personal = sc.id_personal
LEFT OUTER JOIN L_Functie f ON f.id_functie = p.id_functie
GO

-- The hearings' docket: the dossiers of a hearing (id_sedinta) of the department on its date,
-- with their matter and stage, in the order they were put on it; DossierIsVisible and creator
-- say whose dossiers the page may show the parties of.
CREATE PROCEDURE RapPar05_CondicaSedintelor
    @page_number int,
    @page_size int,
    @filter varchar(4000),
    @total_count int OUTPUT,
    @read_count int OUTPUT,
    @iErrorCode int OUTPUT
AS
BEGIN
    SET NOCOUNT ON
    CREATE TABLE #r (rn int NOT NULL, id_dosar bigint NOT NULL, id_sedinta bigint NOT NULL, id_departament int NULL, data datetime NULL,
                     ora varchar(5) NULL, numar_national varchar(25) NULL, id_tipcategoriecaz int NULL, id_tipstadiuprocesual int NULL,
                     stadiu nvarchar(100) NULL, obiect nvarchar(300) NULL, solutie varchar(max) NULL, DossierIsVisible bit NULL, creator int NULL)
    DECLARE @sql nvarchar(4000)
    SET @sql = N'INSERT INTO #r SELECT ROW_NUMBER() OVER (ORDER BY data_inregistrare, id_dosar), id_dosar, id_sedinta, id_departament, data, ora, '
        + N'numar_national, id_tipcategoriecaz, id_tipstadiuprocesual, stadiu, obiect, solutie, DossierIsVisible, creator FROM ('
        + N'SELECT SD.id_dosar, SD.id_sedinta, S.id_departament, S.data, S.ora, SD.data_inregistrare, D.numar_national, D.id_tipcategoriecaz, '
        + N'D.id_tipstadiuprocesual, ST.nume AS stadiu, ISNULL(O.denumire + N'' '', N'''') + ISNULL(D.obiectdosar, N'''') AS obiect, '
        + N'SD.solutie_sumar AS solutie, D.DossierIsVisible, D.creator '
        + N'FROM Sedinta_Dosar SD INNER JOIN Sedinta S ON S.id_sedinta = SD.id_sedinta INNER JOIN Dosar D ON D.id_dosar = SD.id_dosar '
        + N'LEFT OUTER JOIN N_TipStadiuProcesual ST ON ST.id = D.id_tipstadiuprocesual '
        + N'LEFT OUTER JOIN N_TipObiectDosar O ON O.id_tipobiectdosar = D.id_tipobiectdosar) X'
        + CASE WHEN LTRIM(ISNULL(@filter, '')) <> '' THEN N' WHERE ' + @filter ELSE N'' END
    EXEC (@sql)
    SELECT @total_count = COUNT(*) FROM #r
    SELECT id_dosar, id_sedinta, data, ora, numar_national, stadiu, obiect, solutie, DossierIsVisible, creator FROM #r
    WHERE rn > (@page_number - 1) * @page_size AND rn <= @page_number * @page_size ORDER BY rn
    SET @read_count = @@ROWCOUNT
    SET @iErrorCode = 0
END
GO

-- The registry books of the penal executions, as the REPEHP filter lists them.
ALTER TABLE N_Executions_RegistryBook ADD activ bit NOT NULL DEFAULT 1
GO
CREATE VIEW v_N_Executions_RegistryBooks AS SELECT id AS ID, Name, activ FROM N_Executions_RegistryBook
GO

-- The ways an attack path reaches the court (6: another way, described in PrimitPrinDesctiption).
CREATE TABLE N_Attack_Primit_Prin (id int NOT NULL PRIMARY KEY, nume nvarchar(100) NOT NULL, activ bit NOT NULL DEFAULT 1)
GO
CREATE VIEW v_N_Attack_Primit_Prin AS SELECT id, nume, activ FROM N_Attack_Primit_Prin
GO
INSERT INTO N_Attack_Primit_Prin (id, nume) VALUES
(1, N'Registratură'), (2, N'Poştă'), (3, N'Fax'), (4, N'E-mail'), (5, N'Penitenciar'), (6, N'Altă modalitate')
GO
-- The attack paths (appeals) declared against a document of a dossier (DocumentID): their date, kind
-- (id_tipcaleatac, the stage they open), who declared them (the parties |id|id| or, for others, as
-- written in sursa_declaratoare) and how they arrived.
CREATE TABLE Cale_Atac (
    id_cale_atac bigint IDENTITY(1,1) PRIMARY KEY,
    id_dosar bigint NOT NULL,
    DocumentID bigint NULL,
    data_declarare datetime NOT NULL,
    id_tipcaleatac int NOT NULL,
    id_parte_declaratoare varchar(1000) NULL,
    sursa_declaratoare nvarchar(200) NULL,
    AttackPrimitPrinID int NOT NULL,
    PrimitPrinDesctiption nvarchar(200) NULL
)
GO
CREATE VIEW v_cale_atac AS
SELECT id_cale_atac, id_dosar, DocumentID, data_declarare, id_tipcaleatac, id_parte_declaratoare, sursa_declaratoare,
       AttackPrimitPrinID, PrimitPrinDesctiption
FROM Cale_Atac
GO

-- The versions of the dossiers (Version_History): each versioning of a dossier (a transfer, a
-- re-registration) is an action on its date; the dossier it versioned is its version.
CREATE VIEW v_Creation_Version_Action AS
SELECT id_version_history AS id_version_action, DateOfMovement AS ActionDate, TypeOfMovement, Actiune FROM Version_History
GO
CREATE VIEW v_Version_Dosar AS
SELECT v.id_version_history AS id_version_action, d.id_dosar, d.numar_national, d.id_departament, d.id_tipstadiuprocesual
FROM Version_History v INNER JOIN Dosar d ON d.id_dosar = v.id_dosar_src
GO

-- The register of recording and enforcing penal judgments (REPEHP): the department's penal
-- executions (Department_ID) by registration date (RegistrationDate) and registry book
-- (RegistryBook_ID), with their way of execution; the page reads the rest of each by its id.
CREATE PROCEDURE RapPar13_REPEHP
    @page_number int,
    @page_size int,
    @filter varchar(4000),
    @total_count int OUTPUT,
    @read_count int OUTPUT,
    @iErrorCode int OUTPUT
AS
BEGIN
    SET NOCOUNT ON
    CREATE TABLE #r (rn int NOT NULL, id_execution bigint NOT NULL)
    DECLARE @sql nvarchar(4000)
    SET @sql = N'INSERT INTO #r SELECT ROW_NUMBER() OVER (ORDER BY ExecutionNumberYear, ExecutionNumber, id_execution), id_execution '
        + N'FROM Executions_Penal' + CASE WHEN LTRIM(ISNULL(@filter, '')) <> '' THEN N' WHERE ' + @filter ELSE N'' END
    EXEC (@sql)
    SELECT @total_count = COUNT(*) FROM #r
    SELECT e.*, CAST(e.ExecutionNumber AS varchar(10)) + '/' + CAST(e.ExecutionNumberYear AS varchar(4)) AS NumarExecutare,
           ISNULL(d.numar_national, e.DossierNumarNational) AS numar_national, w.nume AS WayOfExecution_Name, t.nume AS DocumentTypeName
    FROM #r r
    INNER JOIN v_Executions_Penal_FlatData e ON e.id_execution = r.id_execution
    LEFT OUTER JOIN Dosar d ON d.id_dosar = e.Dossier_ID
    LEFT OUTER JOIN N_TipExecutarePedeapsa w ON w.id = e.N_WayOfExecution_ID
    LEFT OUTER JOIN N_TipDocument t ON t.id = e.DocumentType_ID
    WHERE r.rn > (@page_number - 1) * @page_size AND r.rn <= @page_number * @page_size ORDER BY r.rn
    SET @read_count = @@ROWCOUNT
    SET @iErrorCode = 0
END
GO
