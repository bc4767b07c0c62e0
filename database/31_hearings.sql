-- Objects of the hearing pages (issue 11) that build on the dossier, documents and parties
-- objects (25, 28, 29): the hearing list print and the hearing result. The group's other
-- objects are in 21_hearings.sql and 23_hearings.sql.
USE ecris_cdms_2007
GO

-- The hearing list print (sedinta_lista_print2). A dossier's place on the list of its hearing.
ALTER TABLE Sedinta_Dosar ADD ordine int NULL
GO
-- The hearings of the dossiers (the earlier terms the list prints).
CREATE VIEW v_Sedinta_Dosar_Simplu AS
SELECT sd.id_sedinta, sd.id_dosar, s.data, s.id_departament FROM Sedinta_Dosar sd INNER JOIN Sedinta s ON s.id_sedinta = sd.id_sedinta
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
