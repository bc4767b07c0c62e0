-- Master configuration of the courts database: one row per named parameter, its value held in the
-- column its tip_valoare names (int, datetime or varchar; valoare_str also holds the text of an
-- int or date value). Read through v_Master_Config (MasterConfigController, pages and reports);
-- written by the settings page (setari_avansate_aplicatie) through Master_Config_Adauga,
-- Master_Config_Modifica and Master_Config_Sterge, which return 0 on success.
USE ecris_cdms_2007
GO
CREATE TABLE dbo.Master_Config (
    id_parametru int IDENTITY(1,1) NOT NULL CONSTRAINT PK_Master_Config PRIMARY KEY,
    nume_parametru varchar(100) NOT NULL CONSTRAINT UQ_Master_Config_nume_parametru UNIQUE,
    tip_valoare varchar(50) NOT NULL CONSTRAINT DF_Master_Config_tip_valoare DEFAULT 'varchar',
    valoare_str varchar(300) NULL,
    valoare_int int NULL,
    valoare_data datetime NULL,
    descriere varchar(250) NULL
)
GO
CREATE VIEW dbo.v_Master_Config
AS
SELECT id_parametru, nume_parametru, tip_valoare, valoare_str, valoare_int, valoare_data, descriere
FROM dbo.Master_Config
GO
-- @valoare_data comes as dd/mm/yyyy text.
CREATE PROCEDURE dbo.Master_Config_Adauga
    @nume_parametru varchar(100),
    @tip_valoare varchar(50),
    @valoare_int int = NULL,
    @valoare_data varchar(10) = NULL,
    @valoare_str varchar(300) = NULL,
    @descriere varchar(250) = NULL
AS
BEGIN
    SET NOCOUNT ON
    IF ISNULL(LTRIM(RTRIM(@nume_parametru)), '') = '' OR EXISTS (SELECT 1 FROM dbo.Master_Config WHERE nume_parametru = @nume_parametru)
        RETURN 1
    INSERT INTO dbo.Master_Config (nume_parametru, tip_valoare, valoare_str, valoare_int, valoare_data, descriere)
    VALUES (@nume_parametru, @tip_valoare, @valoare_str, @valoare_int, CONVERT(datetime, @valoare_data, 103), @descriere)
    IF @@ERROR <> 0 RETURN 2
    RETURN 0
END
GO
CREATE PROCEDURE dbo.Master_Config_Modifica
    @nume_parametru varchar(100),
    @tip_valoare varchar(50),
    @valoare_int int = NULL,
    @valoare_data varchar(10) = NULL,
    @valoare_str varchar(300) = NULL,
    @descriere varchar(250) = NULL
AS
BEGIN
    SET NOCOUNT ON
    UPDATE dbo.Master_Config
    SET tip_valoare = @tip_valoare, valoare_str = @valoare_str, valoare_int = @valoare_int,
        valoare_data = CONVERT(datetime, @valoare_data, 103), descriere = @descriere
    WHERE nume_parametru = @nume_parametru
    IF @@ROWCOUNT = 0 RETURN 1
    RETURN 0
END
GO
CREATE PROCEDURE dbo.Master_Config_Sterge
    @nume_parametru varchar(100)
AS
BEGIN
    SET NOCOUNT ON
    DELETE FROM dbo.Master_Config WHERE nume_parametru = @nume_parametru
    IF @@ROWCOUNT = 0 RETURN 1
    RETURN 0
END
GO
-- Flags read by the dossier transfer and the pages (the values read at start-up are seeded by
-- 12_start_config.sql).
SET NOCOUNT ON
INSERT INTO dbo.Master_Config (nume_parametru, tip_valoare, valoare_str, valoare_int, descriere) VALUES
    ('are_modul_repartizare_dosare_sectie', 'int', '0', 0, 'Instanta repartizeaza dosarele pe sectii (1) sau nu (0)'),
    ('stadii_procesuale_combinate', 'int', '0', 0, 'Stadii procesuale combinate (2) sau nu'),
    ('este_instalare_CYLALIA', 'int', '0', 0, 'Instalare CYLALIA (1) sau nu (0)')
GO
