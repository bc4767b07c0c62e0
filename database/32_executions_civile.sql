-- Objects of the civil executions report (rap_executari_civile.aspx, 049): the civil executions of
-- a dossier (modalitate_executare: the way they are carried out, 0 or 1; the payments are read
-- for the titles of way 0), their enforceable titles with the payments made, the appeals against them, the lists the report's
-- filters offer and the parties of a dossier with their role.
USE ecris_cdms_2007
GO

-- The bailiffs' offices and the names of the enforceable titles, chosen by name.
CREATE TABLE N_Executions_Offices (id int IDENTITY(1,1) PRIMARY KEY, Name nvarchar(200) NOT NULL, activ bit NOT NULL DEFAULT 1)
GO
CREATE TABLE N_Executions_TitleName (id int IDENTITY(1,1) PRIMARY KEY, Name nvarchar(200) NOT NULL, activ bit NOT NULL DEFAULT 1)
GO

CREATE TABLE Executare_Civila (
    id_executare_civila bigint IDENTITY(1,1) PRIMARY KEY,
    id_dosar bigint NOT NULL,
    modalitate_executare bit NOT NULL DEFAULT 0,
    birou_executor nvarchar(200) NULL,
    numar_dosar_executor varchar(50) NULL,
    tipexecutare nvarchar(200) NULL,
    data_incetare_executor datetime NULL,
    modalitate_incetare_executor nvarchar(200) NULL
)
GO
-- With the dossier's number, date, department and procedural stage.
CREATE VIEW v_Executare_Civila_Informatii_Complete AS
SELECT e.id_executare_civila, e.id_dosar, d.numar_national, d.data, d.id_departament, d.id_tipstadiuprocesual,
       e.modalitate_executare, e.birou_executor, e.numar_dosar_executor, e.tipexecutare, e.data_incetare_executor,
       e.modalitate_incetare_executor
FROM Executare_Civila e INNER JOIN Dosar d ON d.id_dosar = e.id_dosar
GO

CREATE TABLE Executare_Civila_Titlu (
    id_executare_civila_titlu bigint IDENTITY(1,1) PRIMARY KEY,
    id_executare_civila bigint NOT NULL,
    denumire nvarchar(200) NULL,
    tipexecutareobligatie nvarchar(200) NULL,
    obligatia_de_executat nvarchar(1000) NULL,
    proces_verbal_contraventie nvarchar(200) NULL,
    data_inregistrare datetime NULL
)
GO
-- With the execution's dossier and way of execution.
CREATE VIEW v_Executare_Civila_Titlu AS
SELECT t.id_executare_civila_titlu, t.id_executare_civila, e.id_dosar, e.modalitate_executare, t.denumire, t.tipexecutareobligatie,
       t.obligatia_de_executat, t.proces_verbal_contraventie, t.data_inregistrare
FROM Executare_Civila_Titlu t INNER JOIN Executare_Civila e ON e.id_executare_civila = t.id_executare_civila
GO

CREATE TABLE Executare_Civila_Plata (
    id_executare_civila_plata bigint IDENTITY(1,1) PRIMARY KEY,
    id_executare_civila_titlu bigint NOT NULL,
    suma decimal(18, 2) NULL,
    mentiuni nvarchar(500) NULL
)
GO
CREATE VIEW v_Executare_Civila_Plata AS
SELECT id_executare_civila_plata, id_executare_civila_titlu, suma, mentiuni FROM Executare_Civila_Plata
GO

CREATE TABLE N_TipCaleAtac (id int NOT NULL PRIMARY KEY, nume nvarchar(100) NOT NULL, activ bit NOT NULL DEFAULT 1)
GO
INSERT INTO N_TipCaleAtac (id, nume) VALUES (1, N'apel'), (2, N'recurs'), (3, N'contestaţie'), (4, N'contestaţie la executare')
GO
-- An appeal against a civil execution, declared by a party of the dossier or by another source,
-- against a decision (its type, institution, number and date) and the solution given to it.
CREATE TABLE Executare_Civila_Cale_Atac (
    id_executare_civila_cale_atac bigint IDENTITY(1,1) PRIMARY KEY,
    id_executare_civila bigint NOT NULL,
    id_tipcaleatac int NOT NULL,
    id_parte bigint NULL,
    sursa_declaratoare nvarchar(200) NULL,
    data_declarare datetime NULL,
    impotriva_id_tipdecizie int NULL,
    impotriva_id_institutie int NULL,
    impotriva_decizie_numar varchar(50) NULL,
    impotriva_decizie_data datetime NULL,
    solutie_id_tipdecizie int NULL,
    solutie_id_institutie int NULL,
    solutie_numar varchar(50) NULL,
    solutie_data datetime NULL,
    solutie_pe_scurt nvarchar(1000) NULL
)
GO
CREATE VIEW v_Executare_Civila_Cale_Atac AS
SELECT c.id_executare_civila_cale_atac, c.id_executare_civila, e.id_dosar, t.nume AS tipcaleatac, p.nume AS nume_parte,
       c.sursa_declaratoare, c.data_declarare, di.nume AS impotriva_tipdecizie, ii.nume AS impotriva_institutie,
       c.impotriva_decizie_numar, c.impotriva_decizie_data, ds.nume AS solutie_tipdecizie, isol.nume AS solutie_institutie,
       c.solutie_numar, c.solutie_data, c.solutie_pe_scurt
FROM Executare_Civila_Cale_Atac c
INNER JOIN Executare_Civila e ON e.id_executare_civila = c.id_executare_civila
INNER JOIN N_TipCaleAtac t ON t.id = c.id_tipcaleatac
LEFT OUTER JOIN Parte p ON p.id_parte = c.id_parte
LEFT OUTER JOIN N_TipDecizie di ON di.id = c.impotriva_id_tipdecizie
LEFT OUTER JOIN Institutie ii ON ii.id = c.impotriva_id_institutie
LEFT OUTER JOIN N_TipDecizie ds ON ds.id = c.solutie_id_tipdecizie
LEFT OUTER JOIN Institutie isol ON isol.id = c.solutie_id_institutie
GO

-- The parties of a dossier with the name of their role.
CREATE VIEW v_ParteInDosar AS
SELECT p.id_parte, p.id_dosar, p.nume, p.id_tipcalitateparte, t.nume AS tipparteindosar, p.completare_tipcalitateparte, p.ordine
FROM Parte p LEFT OUTER JOIN N_TipParteInDosar t ON t.id = p.id_tipcalitateparte
GO
