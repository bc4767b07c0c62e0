-- Parameters of the info kiosk (database of InfoKioskConnectionString): name, title and
-- description, listed through v_Master_Config and written by uspMasterConfig_Save (a NULL @id adds
-- a parameter, otherwise it changes that one) and uspMasterConfig_Delete.
USE ecris_infokiosk
GO
CREATE TABLE dbo.MasterConfig (
    id_parametru int IDENTITY(1,1) NOT NULL CONSTRAINT PK_MasterConfig PRIMARY KEY,
    nume_parametru nvarchar(100) NOT NULL,
    titlu nvarchar(250) NOT NULL,
    descriere nvarchar(1000) NULL
)
GO
CREATE VIEW dbo.v_Master_Config
AS
SELECT id_parametru, nume_parametru, titlu, descriere FROM dbo.MasterConfig
GO
CREATE PROCEDURE dbo.uspMasterConfig_Save
    @id int = NULL,
    @name nvarchar(100),
    @title nvarchar(250),
    @description nvarchar(1000)
AS
BEGIN
    SET NOCOUNT ON
    IF @id IS NULL
    BEGIN
        INSERT INTO dbo.MasterConfig (nume_parametru, titlu, descriere) VALUES (@name, @title, @description)
        RETURN SCOPE_IDENTITY()
    END
    UPDATE dbo.MasterConfig SET nume_parametru = @name, titlu = @title, descriere = @description WHERE id_parametru = @id
    IF @@ROWCOUNT = 0
        RAISERROR('Parametrul %d nu exista.', 16, 1, @id)
    RETURN @id
END
GO
CREATE PROCEDURE dbo.uspMasterConfig_Delete
    @id int
AS
BEGIN
    SET NOCOUNT ON
    DELETE FROM dbo.MasterConfig WHERE id_parametru = @id
END
GO
