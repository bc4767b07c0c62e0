-- Objects of the statistical data of a dossier's objects (dosar_statistical_executions.aspx, 064):
-- the attributes ticked for each object of a dossier (Dosar_ObiectDetails, also read by 056's
-- DossierObjectFrameworkContainer in view mode) and the tree of statistical attributes of the
-- nomenclature's object types. Loads after the dossier's objects (25_dosar.sql).
USE ecris_cdms_2007
GO

-- A statistical attribute of the nomenclature: its name, the attribute it belongs under (none for a
-- first-level one), its place among its siblings and whether it is still offered. The legal
-- qualifications kept in the same table have no Name.
ALTER TABLE N_ObjectAttributes ADD
    Name nvarchar(500) NULL,
    ParentAttribute_ID int NULL,
    DisplayOrder int NOT NULL DEFAULT 0,
    active bit NOT NULL DEFAULT 1
GO
-- The legal qualifications (22_executions.sql) are the rows without a Name.
ALTER VIEW v_N_ObjectAttributes AS
SELECT a.id, a.N_TipObiectDosar_ID, a.N_TipObiectDosar_ID AS ParentID, a.Article, a.Article_Index, a.Alineat, a.Alineat_Index, a.Punct, a.Punct_Index,
       a.Teza, a.Teza_Index, a.Litera, a.Litera_Index, a.ActNormativ_ID, n.name AS ActNormativ_Name,
       'Art. ' + ISNULL(a.Article, '') + ISNULL(' alin. ' + a.Alineat, '') + ISNULL(' pct. ' + a.Punct, '') + ISNULL(' lit. ' + a.Litera, '') + ISNULL(' ' + n.name, '') AS FullName
FROM N_ObjectAttributes a LEFT OUTER JOIN N_ObjectActNormativ n ON n.id = a.ActNormativ_ID
WHERE a.Name IS NULL
GO
CREATE VIEW v_N_ObjectAttributesForStatistics AS
SELECT id AS ID, Name AS FullName, ParentAttribute_ID AS ParentID, N_TipObiectDosar_ID, active, DisplayOrder
FROM N_ObjectAttributes
WHERE Name IS NOT NULL
GO

-- The attributes of a dossier's object: a statistical attribute (N_ObjectAttribute_ID) or a legal
-- qualification (article, paragraph, ... of a normative act).
CREATE TABLE Dosar_ObiectDetails (
    ID bigint IDENTITY(1,1) PRIMARY KEY,
    id_dosar_obiect bigint NOT NULL,
    Articol varchar(20) NULL, ArticolIndex varchar(20) NULL,
    Alineat varchar(20) NULL, AlineatIndex varchar(20) NULL,
    Punct varchar(20) NULL, PunctIndex varchar(20) NULL,
    Teza varchar(20) NULL, TezaIndex varchar(20) NULL,
    Litera varchar(20) NULL, LiteraIndex varchar(20) NULL,
    N_ActNormativID int NULL,
    N_TypeOfObjectAssociation_ID int NULL,
    RecordIndex smallint NOT NULL DEFAULT 1,
    N_ObjectAttribute_ID int NULL
)
GO
CREATE VIEW v_Dosar_ObiectDetails AS
SELECT ID, id_dosar_obiect, Articol, ArticolIndex, Alineat, AlineatIndex, Punct, PunctIndex, Teza, TezaIndex,
       Litera, LiteraIndex, N_ActNormativID, N_TypeOfObjectAssociation_ID, RecordIndex, N_ObjectAttribute_ID
FROM Dosar_ObiectDetails
GO

-- HasAttributes: 1 when the object has attributes.
ALTER VIEW v_Dosar_Obiect_Informatii_Complete AS
SELECT o.id_dosar_obiect, o.id_dosar, o.id_tipobiectdosar, o.obiectdosar, o.principal, o.obiectdosarart13cp,
       o.family_violence, o.Closed, t.denumire, c.nume AS tipcategoriecaz, t.complexitate,
       CASE WHEN EXISTS (SELECT 1 FROM Dosar_ObiectDetails d WHERE d.id_dosar_obiect = o.id_dosar_obiect) THEN 1 ELSE 0 END AS HasAttributes
FROM Dosar_Obiect o
INNER JOIN N_TipObiectDosar t ON t.id_tipobiectdosar = o.id_tipobiectdosar
LEFT OUTER JOIN N_TipCategorieCaz c ON c.id = t.id_tipcategoriecaz
GO

-- Adds an attribute to a dossier's object. RETURN 0; 1 when the object does not exist.
CREATE PROCEDURE Dosar_ObiectDetails_Add
    @id_dosar_obiect bigint,
    @Articol varchar(20) = NULL, @ArticolIndex varchar(20) = NULL,
    @Alineat varchar(20) = NULL, @AlineatIndex varchar(20) = NULL,
    @Punct varchar(20) = NULL, @PunctIndex varchar(20) = NULL,
    @Teza varchar(20) = NULL, @TezaIndex varchar(20) = NULL,
    @Litera varchar(20) = NULL, @LiteraIndex varchar(20) = NULL,
    @N_ActNormativID int = NULL,
    @N_TypeOfObjectAssociation_ID int = NULL,
    @RecordIndex smallint = 1,
    @N_ObjectAttribute_ID int = NULL
AS
BEGIN
    SET NOCOUNT ON
    IF NOT EXISTS (SELECT 1 FROM Dosar_Obiect WHERE id_dosar_obiect = @id_dosar_obiect) RETURN 1
    INSERT INTO Dosar_ObiectDetails (id_dosar_obiect, Articol, ArticolIndex, Alineat, AlineatIndex, Punct, PunctIndex,
        Teza, TezaIndex, Litera, LiteraIndex, N_ActNormativID, N_TypeOfObjectAssociation_ID, RecordIndex, N_ObjectAttribute_ID)
    VALUES (@id_dosar_obiect, @Articol, @ArticolIndex, @Alineat, @AlineatIndex, @Punct, @PunctIndex,
        @Teza, @TezaIndex, @Litera, @LiteraIndex, @N_ActNormativID, @N_TypeOfObjectAssociation_ID, ISNULL(@RecordIndex, 1), @N_ObjectAttribute_ID)
    RETURN 0
END
GO

-- Deletes an attribute of a dossier's object. RETURN 0; 1 when it does not exist.
CREATE PROCEDURE Dosar_ObiectDetails_Delete
    @ID bigint
AS
BEGIN
    SET NOCOUNT ON
    IF NOT EXISTS (SELECT 1 FROM Dosar_ObiectDetails WHERE ID = @ID) RETURN 1
    DELETE FROM Dosar_ObiectDetails WHERE ID = @ID
    RETURN 0
END
GO

-- Marks a dossier's object closed (or open) statistically. RETURN 0; 1 when it does not exist.
CREATE PROCEDURE Dosar_Obiect_UpdateClosed
    @id_dosar_obiect bigint,
    @IsClosed bit
AS
BEGIN
    SET NOCOUNT ON
    IF NOT EXISTS (SELECT 1 FROM Dosar_Obiect WHERE id_dosar_obiect = @id_dosar_obiect) RETURN 1
    UPDATE Dosar_Obiect SET Closed = ISNULL(@IsClosed, 0) WHERE id_dosar_obiect = @id_dosar_obiect
    RETURN 0
END
GO
