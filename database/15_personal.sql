-- Objects of the staff administration (admin/personal.aspx, 137): the list with the department
-- and function names, and the procedures that add and modify a person (RETURN 0 on success).
USE ecris_cdms_2007
GO

CREATE VIEW v_Personal_Administrare AS
SELECT p.id_personal, p.nume, p.prenume, p.nume + ' ' + p.prenume AS nume_complet, p.utilizator, p.camera, p.telefon,
       p.id_departament, d.nume AS departament, p.id_functie, f.nume AS functie, p.activ
FROM Personal p
LEFT OUTER JOIN Departament d ON d.id_departament = p.id_departament
LEFT OUTER JOIN L_Functie f ON f.id_functie = p.id_functie
GO

-- RETURN 1 when the user name is taken, since the log-in finds a user by it.
CREATE PROCEDURE Personal_Adauga
    @nume varchar(50),
    @prenume varchar(50),
    @id_departament int,
    @utilizator varchar(50),
    @parola varchar(50),
    @camera varchar(50),
    @telefon varchar(50),
    @id_functie int,
    @activ bit
AS
BEGIN
    SET NOCOUNT ON
    IF EXISTS (SELECT 1 FROM Personal WHERE utilizator = @utilizator)
        RETURN 1
    INSERT INTO Personal (nume, prenume, id_departament, utilizator, parola, camera, telefon, id_functie, activ)
    VALUES (@nume, @prenume, @id_departament, @utilizator, @parola, @camera, @telefon, @id_functie, @activ)
    RETURN 0
END
GO

-- A NULL @parola keeps the password. RETURN 1 when the user name is another person's, 2 when
-- the person does not exist.
CREATE PROCEDURE Personal_Modifica
    @id_personal int,
    @nume varchar(50),
    @prenume varchar(50),
    @id_departament int,
    @utilizator varchar(50),
    @parola varchar(50),
    @camera varchar(50),
    @telefon varchar(50),
    @id_functie int,
    @activ bit
AS
BEGIN
    SET NOCOUNT ON
    IF EXISTS (SELECT 1 FROM Personal WHERE utilizator = @utilizator AND id_personal <> @id_personal)
        RETURN 1
    UPDATE Personal
    SET nume = @nume, prenume = @prenume, id_departament = @id_departament, utilizator = @utilizator,
        parola = ISNULL(@parola, parola), camera = @camera, telefon = @telefon, id_functie = @id_functie, activ = @activ
    WHERE id_personal = @id_personal
    IF @@ROWCOUNT = 0 RETURN 2
    RETURN 0
END
GO
