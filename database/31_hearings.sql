-- Objects of the hearing pages that build on the dossier, documents and parties
-- objects (25, 28, 29): the hearing list print and the hearing result. The group's other
-- objects are in 21_hearings.sql and 23_hearings.sql.
USE ecris_cdms_2007
GO

-- The hearing list print (sedinta_lista_print2). A dossier's place on the list of its hearing.
ALTER TABLE Sedinta_Dosar ADD ordine int NULL
GO
-- The hearings of the dossiers (the earlier terms the list prints): the day, hour and panel.
CREATE VIEW v_Sedinta_Dosar_Simplu AS
SELECT sd.id_sedinta, sd.id_dosar, s.data, s.id_departament, s.ora, s.id_complet, c.nume AS complet
FROM Sedinta_Dosar sd INNER JOIN Sedinta s ON s.id_sedinta = sd.id_sedinta INNER JOIN Complet c ON c.id_complet = s.id_complet
GO
-- The dossiers on the list of a hearing: number, stage, object, matter (nume), whether a party
-- is judged under arrest (arested), where the dossier stands on the list (ordine).
CREATE VIEW v_Rap_ListaSedinta AS
SELECT sd.id_sedinta, d.id_dosar, d.numar_national, d.numar_chr, sd.ordine, d.id_tipstadiuprocesual, st.nume AS tipstadiuprocesual,
       d.data AS data_dosar, ISNULL(o.denumire, d.obiect) AS obiect_dosar, c.nume, d.DossierIsVisible, d.creator,
       CASE WHEN EXISTS (SELECT 1 FROM Parte p LEFT OUTER JOIN Parte_Detalii pd ON pd.id_parte = p.id_parte
                         WHERE p.id_dosar = d.id_dosar AND (p.JudecatInStareDeArestInAceastaCauza = 1 OR pd.judecat_in_arest = 1)) THEN 1 ELSE 0 END AS arested
FROM Sedinta_Dosar sd
INNER JOIN Dosar d ON d.id_dosar = sd.id_dosar
LEFT OUTER JOIN N_TipStadiuProcesual st ON st.id = d.id_tipstadiuprocesual
LEFT OUTER JOIN N_TipObiectDosar o ON o.id_tipobiectdosar = d.id_tipobiectdosar
LEFT OUTER JOIN N_TipCategorieCaz c ON c.id = d.id_tipcategoriecaz
GO
-- One page (@page_number from 1, @page_size rows) of the dossiers of the list that match
-- @filter (a condition on its columns), in @order; @total_count: how many match, @read_count:
-- how many this page holds. @iErrorCode 0.
CREATE PROCEDURE Rap_ListaSedintaPerPageCYLALIA
    @page_number int,
    @page_size int,
    @filter varchar(4000),
    @order varchar(4000),
    @total_count int OUTPUT,
    @read_count int OUTPUT,
    @iErrorCode int OUTPUT
AS
BEGIN
    SET NOCOUNT ON
    DECLARE @sql nvarchar(max), @first int
    SET @first = (@page_number - 1) * @page_size
    SET @sql = N'SELECT @n = COUNT(*) FROM v_Rap_ListaSedinta WHERE ' + @filter
    EXEC sp_executesql @sql, N'@n int OUTPUT', @n = @total_count OUTPUT
    SET @sql = N'SELECT * FROM (SELECT ROW_NUMBER() OVER (ORDER BY ' + @order + N') AS nr_crt, l.* FROM v_Rap_ListaSedinta l WHERE ' + @filter +
               N') t WHERE nr_crt > @first AND nr_crt <= @first + @size ORDER BY nr_crt'
    EXEC sp_executesql @sql, N'@first int, @size int', @first = @first, @size = @page_size
    SET @read_count = CASE WHEN @total_count <= @first THEN 0 WHEN @total_count - @first > @page_size THEN @page_size ELSE @total_count - @first END
    SET @iErrorCode = 0
END
GO

-- The result of a hearing (dosar_sedinta_rezultat). The extension of a document's stored file
-- (its type when sent to another institution).
ALTER TABLE Document ADD Extension varchar(10) NULL
GO
ALTER VIEW v_Document AS
SELECT id_document, id_dosar, id_departament, id_tipdocument, numar, numar_int, numar_full, data, descriere,
       id_personal_redactare, data_redactare, inchis, genereaza_dosar, SedintaID, id_parte, id_cale_fisier, numar_exemplare,
       tip, principal_penalty, complementary_penalty, ComunicareaHotarari, ConfirmareaInceperii, data_conceptei,
       reasonForDelayedEditing, IsDocumentTransferred, RedactorID, numar_year, id_sediu, codECLI, creator_id_personal, DocumentContent, Extension
FROM Document
GO
-- The solution document types offered for a dossier's matter, with the court a local type is
-- of (id_institutie).
ALTER FUNCTION dbo.fn_BL_GetSolutionDocumentTypes(@id_tipcategoriecaz int, @activ int)
RETURNS TABLE
AS
RETURN (SELECT id, nume, activ, incoming, outgoing, se_editeaza, CAST(inchide_dosar AS int) AS mainOrder, id_institutie
        FROM N_TipDocument
        WHERE (inchide_dosar = 1 OR filtru4 LIKE '%|INCHEIERE|%')
          AND (@id_tipcategoriecaz IS NULL OR id_tipcategoriecaz IS NULL OR id_tipcategoriecaz = @id_tipcategoriecaz)
          AND (@activ IS NULL OR activ = @activ))
GO
-- The number a hearing's document holds in its register (the redaction register).
CREATE VIEW v_registru_redactare_hotarare2 AS
SELECT sdd.id_document, sdd.id_sedinta, sdd.id_dosar, d.numar, d.RedactorID, d.data_redactare
FROM Sedinta_Dosar_Document sdd INNER JOIN Document d ON d.id_document = sdd.id_document
GO
CREATE VIEW v_N_Institutie_Penitenciar AS SELECT id, nume FROM Institutie WHERE id_tipentitatejudiciara = 4 AND activ = 1
GO
-- The dossiers received from a prosecutor's office.
CREATE VIEW v_ProsecutorDossiers AS
SELECT id, id_dosar, ProsecutorNumarNational, XmlContent, ProsecutorIDTransfer FROM ProsecutorDossiers
GO
-- Saves the result of a dossier's hearing. @data_pronuntare is day/month/year (NULL clears it;
-- left out, as saving the minutes alone does, it stays). RETURN 1 when the dossier is not on
-- the hearing.
CREATE PROCEDURE Sedinta_Dosar_Salveaza
    @id_dosar bigint,
    @id_sedinta bigint,
    @id_tipdecizie int,
    @data_pronuntare varchar(10) = '',
    @solutie_sumar varchar(max),
    @minutes varchar(max)
AS
BEGIN
    SET NOCOUNT ON
    UPDATE Sedinta_Dosar
    SET id_tipdecizie = NULLIF(@id_tipdecizie, 0), solutie_sumar = @solutie_sumar, minutes = @minutes,
        data_pronuntare = CASE WHEN @data_pronuntare = '' THEN data_pronuntare ELSE CONVERT(datetime, @data_pronuntare, 103) END
    WHERE id_dosar = @id_dosar AND id_sedinta = @id_sedinta
    IF @@ROWCOUNT = 0 RETURN 1
    RETURN 0
END
GO
-- Adds (@id_document NULL) a document of a dossier's hearing, numbered in the register
-- @RedactorID gives (Document_Adauga), or modifies one of the hearing's. Dates are
-- day/month/year. RETURN 1 when the document is not the hearing's.
CREATE PROCEDURE Sedinta_Dosar_Document_Salveaza
    @id_document bigint,
    @id_sedinta bigint,
    @id_dosar bigint,
    @id_tipdocument int,
    @numar varchar(50),
    @data_document varchar(10),
    @data_redactare varchar(10),
    @id_personal_redactare int,
    @id_departament int,
    @data_conceptei varchar(10),
    @reasonForDelayedEditing varchar(max),
    @RedactorID int,
    @creator_id_personal int
AS
BEGIN
    SET NOCOUNT ON
    DECLARE @data datetime, @redactare datetime, @conceptei datetime, @motiv nvarchar(500)
    SET @data = CONVERT(datetime, @data_document, 103)
    SET @redactare = CONVERT(datetime, @data_redactare, 103)
    SET @conceptei = CONVERT(datetime, @data_conceptei, 103)
    SET @motiv = @reasonForDelayedEditing
    IF @id_document IS NULL
    BEGIN
        EXEC Document_Adauga @id_dosar = @id_dosar, @id_tipdocument = @id_tipdocument, @id_departament = @id_departament, @numar = @numar,
            @data = @data, @genereaza_dosar = 0, @id_parte = NULL, @inchis = 0, @descriere = NULL, @data_redactare = @redactare,
            @id_personal_redactare = @id_personal_redactare, @tip = 1, @numar_exemplare = NULL, @principal_penalty = NULL,
            @complementary_penalty = NULL, @ComunicareaHotarari = NULL, @ConfirmareaInceperii = NULL, @data_conceptei = @conceptei,
            @reasonForDelayedEditing = @motiv, @creator_id_personal = @creator_id_personal, @id_document = @id_document OUTPUT,
            @redactorID = @RedactorID, @sedintaID = @id_sedinta
        INSERT INTO Sedinta_Dosar_Document (id_sedinta, id_dosar, id_document) VALUES (@id_sedinta, @id_dosar, @id_document)
        RETURN 0
    END
    IF NOT EXISTS (SELECT 1 FROM Sedinta_Dosar_Document WHERE id_document = @id_document AND id_sedinta = @id_sedinta AND id_dosar = @id_dosar)
        RETURN 1
    UPDATE Document
    SET id_tipdocument = @id_tipdocument, data = @data, data_redactare = @redactare, id_personal_redactare = @id_personal_redactare,
        data_conceptei = @conceptei, reasonForDelayedEditing = @motiv
    WHERE id_document = @id_document
    RETURN 0
END
GO
