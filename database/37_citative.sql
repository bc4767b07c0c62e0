-- Objects of a dossier's summons lists (dosar_citative.aspx): a list (Citativ) for a
-- hearing of the dossier, a summons (Citatie, 23_hearings.sql) for each party or participant
-- chosen at an address, with the notes that the hearing's next list takes over
-- (Utilities.GetPartyNotesFromPreviousCitativ); chosen summons deleted; the page's interface.
USE ecris_cdms_2007
GO

ALTER TABLE Citatie ADD informatii nvarchar(1000) NULL
GO
-- A summons list of the dossier for its hearing @id_sedinta, dated today, printing the panel
-- (@cu_complet) and the matter (@IncludeMatter); its id in @id_citativ.
CREATE PROCEDURE Citativ_Adauga
    @id_dosar bigint,
    @id_sedinta bigint,
    @cu_complet bit,
    @IncludeMatter bit,
    @id_citativ bigint OUTPUT
AS
BEGIN
    SET NOCOUNT ON
    INSERT INTO Citativ (id_dosar, id_sedinta, data, cu_complet, IncludeMatter)
    VALUES (@id_dosar, @id_sedinta, CONVERT(datetime, CONVERT(varchar(10), GETDATE(), 120), 120), @cu_complet, @IncludeMatter)
    SET @id_citativ = SCOPE_IDENTITY()
    RETURN 0
END
GO
-- A summons of the list to a party (@id_parte) or a participant (@id_participant) at an address
-- (NULL when he has none), numbered after the list's last, its file kept in the summons' folder
-- (L_Cale_Fisier tip 0, the newest active one).
CREATE PROCEDURE Citatie_Adauga
    @id_citativ bigint,
    @id_parte bigint,
    @id_participant bigint,
    @id_adresa bigint,
    @informatii nvarchar(1000)
AS
BEGIN
    SET NOCOUNT ON
    DECLARE @numar int, @id_cale_fisier int
    SELECT @numar = ISNULL(MAX(numar), 0) + 1 FROM Citatie WHERE id_citativ = @id_citativ
    SELECT TOP 1 @id_cale_fisier = id_cale_fisier FROM L_Cale_Fisier WHERE tip = 0 AND activ = 1 ORDER BY id_cale_fisier DESC
    INSERT INTO Citatie (id_citativ, id_parte, id_participant, id_adresa, numar, id_cale_fisier, informatii)
    VALUES (@id_citativ, @id_parte, @id_participant, @id_adresa, @numar, @id_cale_fisier, @informatii)
    RETURN 0
END
GO
-- Deletes a summons of the list.
CREATE PROCEDURE Citatie_Sterge
    @id_citativ bigint,
    @id_citatie bigint
AS
BEGIN
    SET NOCOUNT ON
    DELETE FROM Citatie WHERE id_citatie = @id_citatie AND id_citativ = @id_citativ
    RETURN 0
END
GO
-- The summons of a list given to parties, and those given to participants (id_parte there is the
-- participant), with their address (0 for none) and notes.
CREATE PROCEDURE Citativ_Lista_Parti_Modificare
    @id_dosar bigint,
    @id_citativ bigint
AS
BEGIN
    SET NOCOUNT ON
    SELECT c.id_citatie, c.id_parte, ISNULL(c.id_adresa, 0) AS id_adresa, c.informatii
    FROM Citatie c INNER JOIN Citativ ct ON ct.id_citativ = c.id_citativ
    WHERE ct.id_dosar = @id_dosar AND c.id_citativ = @id_citativ AND c.id_parte IS NOT NULL
END
GO
CREATE PROCEDURE Citativ_Lista_Participanti_Modificare
    @id_dosar bigint,
    @id_citativ bigint
AS
BEGIN
    SET NOCOUNT ON
    SELECT c.id_citatie, c.id_participant AS id_parte, ISNULL(c.id_adresa, 0) AS id_adresa, c.informatii
    FROM Citatie c INNER JOIN Citativ ct ON ct.id_citativ = c.id_citativ
    WHERE ct.id_dosar = @id_dosar AND c.id_citativ = @id_citativ AND c.id_participant IS NOT NULL
END
GO

-- The page's rights, granted as the seed grants the other dossier pages'.
INSERT INTO local_interfaces (nume, fisiere_asoc, admin, reloadable, DossierRelated) VALUES
(N'Dosar - citaţii, citative, comunicări', '|dosar_citative.aspx|', 0, 0, 1)
GO
INSERT INTO local_groups_interfaces (id_grup, id_interface, permisiuni)
SELECT g.id, i.id, CASE WHEN g.nume_grup = N'Administratori' THEN 'CAMST' ELSE 'CAMT' END FROM local_groups g, local_interfaces i
WHERE i.fisiere_asoc = '|dosar_citative.aspx|' AND g.nume_grup IN (N'Administratori', N'Grefieri')
GO
