-- Communications: the publication requests sent to the insolvency bulletin and the
-- proofs of publication it sends back (041, 061, 126, SIMOWebService).

-- A publication request the bulletin admitted (SqlClientIxridex.AdaugaCerere): IdMesaj is the
-- transaction id sent with it, Cerere the published file.
CREATE TABLE dbo.BPI_CererePublicare (
    id int IDENTITY(1,1) PRIMARY KEY,
    IdDosar bigint NOT NULL,
    IdMesaj uniqueidentifier NOT NULL,
    Status int NOT NULL,
    TipCerere int NOT NULL,
    DataCreare datetime NOT NULL,
    DataUltimeiModificari datetime NULL,
    Cerere varbinary(max) NULL
)
GO
-- A proof of publication (SqlClientIxridex.AdaugaDovada), tied to its request; DataConfirmare and
-- IdPersoanaConfirmare are set when a user confirms that the proof was viewed (041).
CREATE TABLE dbo.BPI_DovadaPublicare (
    Id int IDENTITY(1,1) PRIMARY KEY,
    NumarInregistrare int NULL,
    DataInregistrare datetime NULL,
    NumarPublicare int NULL,
    DataPublicare datetime NULL,
    DataTransmitere datetime NULL,
    NumarDovada int NULL,
    DataDovada datetime NULL,
    Dovada varbinary(max) NULL,
    IdCererePublicare int NOT NULL,
    IdMesajOriginal uniqueidentifier NULL,
    DataConfirmare datetime NULL,
    IdPersoanaConfirmare int NULL
)
GO

-- The alerts of prior communications (023): those of the department's dossiers, of the dossiers
-- heard by the judge (@JudecatorId 0: any judge) and by the panel (@CompletId 0: any panel), the
-- unread first, as ComunicarePrealabilaAlertsCount counts them.
CREATE PROCEDURE ComunicarePrealabilaAlerts
    @DepartamentId int,
    @JudecatorId int,
    @CompletId int
AS
BEGIN
    SET NOCOUNT ON
    SELECT cp.id_comunicare_prealabila, cp.id_dosar, cp.id_versiune, d.numar_national, p.nume AS parte,
           cp.dataEmitereComunicare, cp.termenComunicare, cp.IsReaded
    FROM ComunicarePrealabila cp
    INNER JOIN Dosar d ON d.id_dosar = cp.id_dosar
    LEFT OUTER JOIN Parte p ON p.id_parte = cp.id_parte
    WHERE d.id_departament = @DepartamentId
      AND (@JudecatorId = 0 OR EXISTS (SELECT 1 FROM Sedinta_Dosar sd
           INNER JOIN Sedinta_Componenta sc ON sc.id_sedinta = sd.id_sedinta
           WHERE sd.id_dosar = cp.id_dosar AND sc.id_personal = @JudecatorId))
      AND (@CompletId = 0 OR EXISTS (SELECT 1 FROM Sedinta_Dosar sd
           INNER JOIN Sedinta s ON s.id_sedinta = sd.id_sedinta
           WHERE sd.id_dosar = cp.id_dosar AND s.id_complet = @CompletId))
    ORDER BY ISNULL(cp.IsReaded, 0), cp.termenComunicare, cp.id_comunicare_prealabila
END
GO
-- Marks the alert of a prior communication read, when the judge @JudecatorId opens it (023);
-- returns 0, or 1 when the communication does not exist.
CREATE PROCEDURE ComunicarePrealabilaUpdateReaded
    @id_comunicare_prealabila bigint,
    @JudecatorId int
AS
BEGIN
    SET NOCOUNT ON
    UPDATE ComunicarePrealabila SET IsReaded = 1 WHERE id_comunicare_prealabila = @id_comunicare_prealabila
    IF @@ROWCOUNT = 0 RETURN 1
    RETURN 0
END
GO

-- Parties, their representatives (Participant, N_TipParteInDosar: 23_hearings.sql) and addresses,
-- as the communications read them.
ALTER TABLE Adresa_Detalii ADD
    strada nvarchar(200) NULL,
    numar nvarchar(20) NULL,
    bloc nvarchar(20) NULL,
    scara nvarchar(20) NULL,
    etaj nvarchar(20) NULL,
    apartament nvarchar(20) NULL,
    cod_postal nvarchar(20) NULL,
    sector nvarchar(20) NULL
GO
CREATE VIEW v_Adresa AS
SELECT id_adresa, este_domiciliu, adresa, id_parte, id_judet, se_emit_citatii, id_participant FROM Adresa
GO
-- An address with its details and its county's name.
CREATE VIEW v_Adresa_Adresa_Detalii AS
SELECT a.id_adresa, a.id_parte, a.id_participant, a.adresa, a.este_domiciliu, a.se_emit_citatii, a.id_judet, j.nume AS judet,
       d.tip_adresa, d.localitate, d.strada, d.numar, d.bloc, d.scara, d.etaj, d.apartament, d.cod_postal, d.sector
FROM Adresa a
LEFT OUTER JOIN Adresa_Detalii d ON d.id_adresa = a.id_adresa
LEFT OUTER JOIN N_Judet j ON j.id = a.id_judet
GO

-- The prior communications (030, 023, 007): one per party and address of a version of the
-- dossier's communications, with what the party is asked to do and the dates of each step.
CREATE TABLE ComunicarePrealabilaVersiune (
    id_versiune bigint IDENTITY(1,1) PRIMARY KEY,
    id_dosar bigint NOT NULL,
    data datetime NOT NULL DEFAULT GETDATE()
)
GO
ALTER TABLE ComunicarePrealabila ADD
    id_participant bigint NULL,
    depuneActe bit NOT NULL DEFAULT 0, nrExemplare int NULL, cerereChemare bit NOT NULL DEFAULT 0,
    inscrisuriDoveditoare bit NOT NULL DEFAULT 0, calitateReprezentant bit NOT NULL DEFAULT 0, extrasCarte bit NOT NULL DEFAULT 0,
    dovadaIndeplinire bit NOT NULL DEFAULT 0, indicaDetalii bit NOT NULL DEFAULT 0, numeParat bit NOT NULL DEFAULT 0,
    domiciliuParti bit NOT NULL DEFAULT 0, codParte bit NOT NULL DEFAULT 0, domiciliuComunicari bit NOT NULL DEFAULT 0,
    numeReprezentant bit NOT NULL DEFAULT 0, obiectCerere bit NOT NULL DEFAULT 0, valoareObiect bit NOT NULL DEFAULT 0,
    adresaImobil bit NOT NULL DEFAULT 0, motivCerere bit NOT NULL DEFAULT 0, doveziCerere bit NOT NULL DEFAULT 0,
    achitareTaxa bit NOT NULL DEFAULT 0, valoareTaxa money NULL,
    dataComunicare datetime NULL, dataRestituirii datetime NULL, indeplinireObligatii datetime NULL, neindeplinireObligatii datetime NULL,
    comunicareParat bit NOT NULL DEFAULT 0, dataEmitereParat datetime NULL, dataParat datetime NULL, restituireParat datetime NULL,
    termenParat datetime NULL, depusParat datetime NULL, nedepusParat datetime NULL, nrZileParat int NULL,
    comunicareReclamant bit NOT NULL DEFAULT 0, dataEmitereReclamant datetime NULL, dataReclamant datetime NULL,
    restituireReclamant datetime NULL, termenReclamant datetime NULL, depusReclamant datetime NULL, nedepusReclamant datetime NULL,
    nrZileReclamant int NULL,
    citareParti bit NOT NULL DEFAULT 0, mentiuneCitare nvarchar(650) NULL,
    val_ActeTrimitere nvarchar(50) NULL, val_PrezentarePrimarie nvarchar(50) NULL, val_LocatiePrezentare nvarchar(50) NULL,
    val_LocatieDetalii nvarchar(250) NULL,
    nrZileComunicare int NULL, sanctiuneObligatie bit NOT NULL DEFAULT 0, id_sediusecundar int NULL,
    comunicareRaport bit NULL, nrZileRaport int NULL, dataEmitereRaport datetime NULL, dataComunicareaRaport datetime NULL,
    dataRestituireRaport datetime NULL, dataTermenDepunereRaport datetime NULL, dataDepusReclamantRaport datetime NULL,
    dataNedepusReclamantRaport datetime NULL, dataTermenAlertareRaport datetime NULL, comunicareRaportAdmisibilitate bit NOT NULL DEFAULT 0
GO
-- The parties of a dossier to which prior communications go, with their role.
CREATE VIEW v_ParteComunicarePrealabila AS
SELECT p.id_parte, p.id_dosar, p.nume, p.ordine, t.nume AS tipparteindosar
FROM Parte p LEFT OUTER JOIN N_TipParteInDosar t ON t.id = p.id_tipcalitateparte
GO
-- The rows of the creation page (030): each party of the dossier with each of its addresses,
-- numbered in the parties' order, from row @start_index to row @end_index.
CREATE PROCEDURE ComunicarePrealabila_Lista_Parti_Creare
    @id_dosar bigint,
    @start_index int,
    @end_index int
AS
BEGIN
    SET NOCOUNT ON
    SELECT * FROM (
        SELECT ROW_NUMBER() OVER (ORDER BY p.ordine, p.id_parte, a.id_adresa) AS rand,
               p.id_parte, p.nume, p.tipparteindosar, a.id_adresa, a.adresa, a.se_emit_citatii, a.localitate, a.judet,
               (SELECT COUNT(*) FROM Participant r WHERE r.id_parte = p.id_parte) AS numar_reprezentanti,
               d.id_tipcategoriecaz, d.id_tipstadiuprocesual
        FROM v_ParteComunicarePrealabila p
        INNER JOIN v_Adresa_Adresa_Detalii a ON a.id_parte = p.id_parte
        INNER JOIN Dosar d ON d.id_dosar = p.id_dosar
        WHERE p.id_dosar = @id_dosar) r
    WHERE rand BETWEEN @start_index AND @end_index
    ORDER BY rand
END
GO
-- A new version of the dossier's prior communications; returns its id in @id_versiune.
CREATE PROCEDURE ComunicarePrealabilaVersiune_Adauga
    @id_dosar bigint,
    @id_versiune bigint OUTPUT
AS
BEGIN
    SET NOCOUNT ON
    INSERT INTO ComunicarePrealabilaVersiune (id_dosar) VALUES (@id_dosar)
    SET @id_versiune = SCOPE_IDENTITY()
END
GO
-- The communications of type @tipcomunicare of a version (030 fills its rows from them).
CREATE PROCEDURE ComunicarePrealabilaByDosarSedinta
    @id_dosar bigint,
    @tipcomunicare int,
    @id_versiune bigint
AS
BEGIN
    SET NOCOUNT ON
    SELECT * FROM ComunicarePrealabila
    WHERE id_dosar = @id_dosar AND tipcomunicare = @tipcomunicare AND id_versiune = @id_versiune
    ORDER BY id_comunicare_prealabila
END
GO
-- Deletes the communications of type @tipcomunicare of a version, or only the one given;
-- returns 0.
CREATE PROCEDURE ComunicarePrealabila_Sterge
    @id_versiune bigint,
    @tipcomunicare int,
    @id_comunicare_prealabila bigint = NULL
AS
BEGIN
    SET NOCOUNT ON
    DELETE FROM ComunicarePrealabila
    WHERE id_versiune = @id_versiune AND tipcomunicare = @tipcomunicare
      AND (@id_comunicare_prealabila IS NULL OR id_comunicare_prealabila = @id_comunicare_prealabila)
    RETURN 0
END
GO
-- Saves the communication of a party's row (030): a new one when @id_comunicare_prealabila is
-- not a saved one's id (-1 or empty), else it changes that one; returns 0.
CREATE PROCEDURE ComunicarePrealabila_Adauga
    @id_dosar bigint,
    @id_versiune bigint,
    @id_comunicare_prealabila bigint,
    @tipcomunicare int,
    @id_parte bigint,
    @id_participant bigint,
    @id_adresa bigint,
    @PersonalId int,
    @depuneActe bit,
    @nrExemplare int,
    @cerereChemare bit,
    @inscrisuriDoveditoare bit,
    @calitateReprezentant bit,
    @extrasCarte bit,
    @dovadaIndeplinire bit,
    @indicaDetalii bit,
    @numeParat bit,
    @domiciliuParti bit,
    @codParte bit,
    @domiciliuComunicari bit,
    @numeReprezentant bit,
    @obiectCerere bit,
    @valoareObiect bit,
    @adresaImobil bit,
    @motivCerere bit,
    @doveziCerere bit,
    @achitareTaxa bit,
    @valoareTaxa money,
    @dataEmitereComunicare datetime,
    @dataComunicare datetime,
    @dataRestituire datetime,
    @termenComunicare datetime,
    @indeplinireObligatii datetime,
    @neindeplinireObligatii datetime,
    @comunicareParat bit,
    @dataParat datetime,
    @dataRestituireParat datetime,
    @termenParat datetime,
    @depusParat datetime,
    @nedepusParat datetime,
    @comunicareReclamant bit,
    @dataReclamant datetime,
    @dataRestituireReclamant datetime,
    @termenReclamant datetime,
    @depusReclamant datetime,
    @nedepusReclamant datetime,
    @citareParti bit,
    @mentiuneCitare nvarchar(650),
    @val_ActeTrimitere nvarchar(50),
    @val_PrezentarePrimarie nvarchar(50),
    @val_LocatiePrezentare nvarchar(50),
    @val_LocatieDetalii nvarchar(250),
    @dataEmitereParat datetime,
    @dataEmitereReclamant datetime,
    @nrZileComunicare int,
    @nrZileReclamant int,
    @nrZileParat int,
    @sanctiuneObligatie bit,
    @id_sediu int,
    @comunicareRaport bit,
    @nrZileRaport int,
    @dataEmitereRaport datetime,
    @dataComunicareaRaport datetime,
    @dataRestituireRaport datetime,
    @dataTermenDepunereRaport datetime,
    @dataDepusReclamantRaport datetime,
    @dataNedepusReclamantRaport datetime,
    @dataTermenAlertareRaport datetime,
    @comunicareRaportAdmisibilitate bit
AS
BEGIN
    SET NOCOUNT ON
    IF EXISTS (SELECT 1 FROM ComunicarePrealabila WHERE id_comunicare_prealabila = @id_comunicare_prealabila)
        UPDATE ComunicarePrealabila SET
        id_dosar = @id_dosar,
        id_versiune = @id_versiune,
        tipcomunicare = @tipcomunicare,
        id_parte = @id_parte,
        id_participant = @id_participant,
        id_adresa = @id_adresa,
        PersonalId = @PersonalId,
        depuneActe = @depuneActe,
        nrExemplare = @nrExemplare,
        cerereChemare = @cerereChemare,
        inscrisuriDoveditoare = @inscrisuriDoveditoare,
        calitateReprezentant = @calitateReprezentant,
        extrasCarte = @extrasCarte,
        dovadaIndeplinire = @dovadaIndeplinire,
        indicaDetalii = @indicaDetalii,
        numeParat = @numeParat,
        domiciliuParti = @domiciliuParti,
        codParte = @codParte,
        domiciliuComunicari = @domiciliuComunicari,
        numeReprezentant = @numeReprezentant,
        obiectCerere = @obiectCerere,
        valoareObiect = @valoareObiect,
        adresaImobil = @adresaImobil,
        motivCerere = @motivCerere,
        doveziCerere = @doveziCerere,
        achitareTaxa = @achitareTaxa,
        valoareTaxa = @valoareTaxa,
        dataEmitereComunicare = @dataEmitereComunicare,
        dataComunicare = @dataComunicare,
        dataRestituirii = @dataRestituire,
        termenComunicare = @termenComunicare,
        indeplinireObligatii = @indeplinireObligatii,
        neindeplinireObligatii = @neindeplinireObligatii,
        comunicareParat = @comunicareParat,
        dataParat = @dataParat,
        restituireParat = @dataRestituireParat,
        termenParat = @termenParat,
        depusParat = @depusParat,
        nedepusParat = @nedepusParat,
        comunicareReclamant = @comunicareReclamant,
        dataReclamant = @dataReclamant,
        restituireReclamant = @dataRestituireReclamant,
        termenReclamant = @termenReclamant,
        depusReclamant = @depusReclamant,
        nedepusReclamant = @nedepusReclamant,
        citareParti = @citareParti,
        mentiuneCitare = @mentiuneCitare,
        val_ActeTrimitere = @val_ActeTrimitere,
        val_PrezentarePrimarie = @val_PrezentarePrimarie,
        val_LocatiePrezentare = @val_LocatiePrezentare,
        val_LocatieDetalii = @val_LocatieDetalii,
        dataEmitereParat = @dataEmitereParat,
        dataEmitereReclamant = @dataEmitereReclamant,
        nrZileComunicare = @nrZileComunicare,
        nrZileReclamant = @nrZileReclamant,
        nrZileParat = @nrZileParat,
        sanctiuneObligatie = @sanctiuneObligatie,
        id_sediusecundar = @id_sediu,
        comunicareRaport = @comunicareRaport,
        nrZileRaport = @nrZileRaport,
        dataEmitereRaport = @dataEmitereRaport,
        dataComunicareaRaport = @dataComunicareaRaport,
        dataRestituireRaport = @dataRestituireRaport,
        dataTermenDepunereRaport = @dataTermenDepunereRaport,
        dataDepusReclamantRaport = @dataDepusReclamantRaport,
        dataNedepusReclamantRaport = @dataNedepusReclamantRaport,
        dataTermenAlertareRaport = @dataTermenAlertareRaport,
        comunicareRaportAdmisibilitate = @comunicareRaportAdmisibilitate
        WHERE id_comunicare_prealabila = @id_comunicare_prealabila
    ELSE
        INSERT INTO ComunicarePrealabila (id_dosar, id_versiune, tipcomunicare, id_parte, id_participant, id_adresa, PersonalId, depuneActe, nrExemplare, cerereChemare, inscrisuriDoveditoare, calitateReprezentant, extrasCarte, dovadaIndeplinire, indicaDetalii, numeParat, domiciliuParti, codParte, domiciliuComunicari, numeReprezentant, obiectCerere, valoareObiect, adresaImobil, motivCerere, doveziCerere, achitareTaxa, valoareTaxa, dataEmitereComunicare, dataComunicare, dataRestituirii, termenComunicare, indeplinireObligatii, neindeplinireObligatii, comunicareParat, dataParat, restituireParat, termenParat, depusParat, nedepusParat, comunicareReclamant, dataReclamant, restituireReclamant, termenReclamant, depusReclamant, nedepusReclamant, citareParti, mentiuneCitare, val_ActeTrimitere, val_PrezentarePrimarie, val_LocatiePrezentare, val_LocatieDetalii, dataEmitereParat, dataEmitereReclamant, nrZileComunicare, nrZileReclamant, nrZileParat, sanctiuneObligatie, id_sediusecundar, comunicareRaport, nrZileRaport, dataEmitereRaport, dataComunicareaRaport, dataRestituireRaport, dataTermenDepunereRaport, dataDepusReclamantRaport, dataNedepusReclamantRaport, dataTermenAlertareRaport, comunicareRaportAdmisibilitate)
        VALUES (@id_dosar, @id_versiune, @tipcomunicare, @id_parte, @id_participant, @id_adresa, @PersonalId, @depuneActe, @nrExemplare, @cerereChemare, @inscrisuriDoveditoare, @calitateReprezentant, @extrasCarte, @dovadaIndeplinire, @indicaDetalii, @numeParat, @domiciliuParti, @codParte, @domiciliuComunicari, @numeReprezentant, @obiectCerere, @valoareObiect, @adresaImobil, @motivCerere, @doveziCerere, @achitareTaxa, @valoareTaxa, @dataEmitereComunicare, @dataComunicare, @dataRestituire, @termenComunicare, @indeplinireObligatii, @neindeplinireObligatii, @comunicareParat, @dataParat, @dataRestituireParat, @termenParat, @depusParat, @nedepusParat, @comunicareReclamant, @dataReclamant, @dataRestituireReclamant, @termenReclamant, @depusReclamant, @nedepusReclamant, @citareParti, @mentiuneCitare, @val_ActeTrimitere, @val_PrezentarePrimarie, @val_LocatiePrezentare, @val_LocatieDetalii, @dataEmitereParat, @dataEmitereReclamant, @nrZileComunicare, @nrZileReclamant, @nrZileParat, @sanctiuneObligatie, @id_sediu, @comunicareRaport, @nrZileRaport, @dataEmitereRaport, @dataComunicareaRaport, @dataRestituireRaport, @dataTermenDepunereRaport, @dataDepusReclamantRaport, @dataNedepusReclamantRaport, @dataTermenAlertareRaport, @comunicareRaportAdmisibilitate)
    RETURN 0
END
GO

-- The preliminary-chamber communications of a penal dossier (097, 004): one per party and
-- address, with the indictment's communication, the ex-officio lawyer, the terms for requests
-- and exceptions, the prosecutor's answer and the final solution.
CREATE TABLE CameraPreliminara (
    id_camera_preliminara bigint IDENTITY(1,1) PRIMARY KEY,
    id_dosar bigint NOT NULL,
    tipcomunicare int NULL,
    id_parte bigint NULL,
    id_participant bigint NULL,
    id_adresa bigint NULL,
    PersonalId int NULL,
    comunicareRechizitoriu bit NOT NULL DEFAULT 0,
    dataComunicareRechizitoriu datetime NULL,
    aparatorOficiu bit NOT NULL DEFAULT 0,
    termenFormulareCereri int NULL,
    dataComunicare datetime NULL,
    dataFormulareCereri datetime NULL,
    areNote bit NOT NULL DEFAULT 0,
    note nvarchar(650) NULL,
    nrZileRidicareActe int NULL,
    faraComunicareParchet bit NOT NULL DEFAULT 0,
    dataComunicareCereri datetime NULL,
    dataRaspunsParchet datetime NULL,
    dataComunicareIncheiere datetime NULL,
    id_raspunsParchet int NULL,
    id_decizieFinala int NULL,
    dataIncepereJudecare datetime NULL,
    temei nvarchar(200) NULL,
    id_sediusecundar int NULL
)
GO
CREATE VIEW v_ParteCameraPreliminara AS
SELECT p.id_parte, p.id_dosar, p.nume, p.ordine, t.nume AS tipparteindosar
FROM Parte p LEFT OUTER JOIN N_TipParteInDosar t ON t.id = p.id_tipcalitateparte
GO
-- The rows of the creation page (097): each party of the dossier with each of its addresses,
-- from row @start_index to row @end_index.
CREATE PROCEDURE CameraPreliminara_Lista_Parti_Creare
    @id_dosar bigint,
    @start_index int,
    @end_index int
AS
BEGIN
    SET NOCOUNT ON
    SELECT * FROM (
        SELECT ROW_NUMBER() OVER (ORDER BY p.ordine, p.id_parte, a.id_adresa) AS rand,
               p.id_parte, p.nume, p.tipparteindosar, a.id_adresa, a.adresa, a.se_emit_citatii, a.localitate, a.judet,
               (SELECT COUNT(*) FROM Participant r WHERE r.id_parte = p.id_parte) AS numar_reprezentanti
        FROM v_ParteCameraPreliminara p
        INNER JOIN v_Adresa_Adresa_Detalii a ON a.id_parte = p.id_parte
        WHERE p.id_dosar = @id_dosar) r
    WHERE rand BETWEEN @start_index AND @end_index
    ORDER BY rand
END
GO
CREATE PROCEDURE CameraPreliminaraByDosar
    @id_dosar bigint,
    @tipcomunicare int
AS
BEGIN
    SET NOCOUNT ON
    SELECT * FROM CameraPreliminara WHERE id_dosar = @id_dosar AND tipcomunicare = @tipcomunicare
    ORDER BY id_camera_preliminara
END
GO
-- Deletes the dossier's communications of type @tipcomunicare, or only the one given; returns 0.
CREATE PROCEDURE CameraPreliminara_Sterge
    @id_dosar bigint,
    @tipcomunicare int,
    @id_camera_preliminara bigint = NULL
AS
BEGIN
    SET NOCOUNT ON
    DELETE FROM CameraPreliminara
    WHERE id_dosar = @id_dosar AND tipcomunicare = @tipcomunicare
      AND (@id_camera_preliminara IS NULL OR id_camera_preliminara = @id_camera_preliminara)
    RETURN 0
END
GO
-- Saves the preliminary-chamber communication of a party's row (097): a new one when
-- @id_camera_preliminara is not a saved one's id, else it changes that one; returns 0.
CREATE PROCEDURE CameraPreliminara_Adauga
    @id_dosar bigint,
    @id_camera_preliminara bigint,
    @tipcomunicare int,
    @id_parte bigint,
    @id_participant bigint,
    @id_adresa bigint,
    @PersonalId int,
    @comunicareRechizitoriu bit,
    @dataComunicareRechizitoriu datetime,
    @aparatorOficiu bit,
    @termenFormulareCereri int,
    @dataComunicare datetime,
    @dataFormulareCereri datetime,
    @areNote bit,
    @note nvarchar(650),
    @nrZileRidicareActe int,
    @faraComunicareParchet bit,
    @dataComunicareCereri datetime,
    @dataRaspunsParchet datetime,
    @dataComunicareIncheiere datetime,
    @id_raspunsParchet int,
    @id_decizieFinala int,
    @dataIncepereJudecare datetime,
    @temei nvarchar(200),
    @id_sediu int
AS
BEGIN
    SET NOCOUNT ON
    IF EXISTS (SELECT 1 FROM CameraPreliminara WHERE id_camera_preliminara = @id_camera_preliminara)
        UPDATE CameraPreliminara SET
        id_dosar = @id_dosar,
        tipcomunicare = @tipcomunicare,
        id_parte = @id_parte,
        id_participant = @id_participant,
        id_adresa = @id_adresa,
        PersonalId = @PersonalId,
        comunicareRechizitoriu = @comunicareRechizitoriu,
        dataComunicareRechizitoriu = @dataComunicareRechizitoriu,
        aparatorOficiu = @aparatorOficiu,
        termenFormulareCereri = @termenFormulareCereri,
        dataComunicare = @dataComunicare,
        dataFormulareCereri = @dataFormulareCereri,
        areNote = @areNote,
        note = @note,
        nrZileRidicareActe = @nrZileRidicareActe,
        faraComunicareParchet = @faraComunicareParchet,
        dataComunicareCereri = @dataComunicareCereri,
        dataRaspunsParchet = @dataRaspunsParchet,
        dataComunicareIncheiere = @dataComunicareIncheiere,
        id_raspunsParchet = @id_raspunsParchet,
        id_decizieFinala = @id_decizieFinala,
        dataIncepereJudecare = @dataIncepereJudecare,
        temei = @temei,
        id_sediusecundar = @id_sediu
        WHERE id_camera_preliminara = @id_camera_preliminara
    ELSE
        INSERT INTO CameraPreliminara (id_dosar, tipcomunicare, id_parte, id_participant, id_adresa, PersonalId, comunicareRechizitoriu, dataComunicareRechizitoriu, aparatorOficiu, termenFormulareCereri, dataComunicare, dataFormulareCereri, areNote, note, nrZileRidicareActe, faraComunicareParchet, dataComunicareCereri, dataRaspunsParchet, dataComunicareIncheiere, id_raspunsParchet, id_decizieFinala, dataIncepereJudecare, temei, id_sediusecundar)
        VALUES (@id_dosar, @tipcomunicare, @id_parte, @id_participant, @id_adresa, @PersonalId, @comunicareRechizitoriu, @dataComunicareRechizitoriu, @aparatorOficiu, @termenFormulareCereri, @dataComunicare, @dataFormulareCereri, @areNote, @note, @nrZileRidicareActe, @faraComunicareParchet, @dataComunicareCereri, @dataRaspunsParchet, @dataComunicareIncheiere, @id_raspunsParchet, @id_decizieFinala, @dataIncepereJudecare, @temei, @id_sediu)
    RETURN 0
END
GO

-- The court with its address, as the communications print it (004, 007, 061, 105).
ALTER TABLE Institutie ADD adresa nvarchar(300) NULL, cod_postal varchar(10) NULL
GO
CREATE VIEW v_N_Institutie_Informatii_Complete AS
SELECT id, nume, adresa, localitate, judet, cod_postal, curenta FROM Institutie
GO
-- A hearing of a dossier (23_hearings.sql) with its panel's name, hour and the dossier's object (126).
ALTER VIEW v_Sedinta_Dosar_Informatii_Complete AS
SELECT sd.id_sedinta_dosar, sd.id_sedinta, sd.id_dosar, s.data, s.id_complet, s.id_departament, sd.id_procuror, sd.id_tipdecizie,
       t.nume AS tipdecizie, t.calea_completa AS tipdecizie_calea_completa, sd.data_pronuntare, sd.solutie_sumar, sd.minutes,
       c.nume AS complet, s.ora, d.obiectdosar AS obiect_sedinta
FROM Sedinta_Dosar sd
INNER JOIN Sedinta s ON s.id_sedinta = sd.id_sedinta
LEFT OUTER JOIN N_TipDecizie t ON t.id = sd.id_tipdecizie
LEFT OUTER JOIN Complet c ON c.id_complet = s.id_complet
INNER JOIN Dosar d ON d.id_dosar = sd.id_dosar
GO
-- The communications of a hearing's solution to the parties (061): each to a party (or its
-- representative, id_participant) at an address, its file kept in the folder id_cale_fisier.
CREATE TABLE Comunicare (
    id_comunicare bigint IDENTITY(1,1) PRIMARY KEY,
    id_sedinta bigint NOT NULL,
    id_dosar bigint NOT NULL,
    id_parte bigint NULL,
    id_participant bigint NULL,
    id_adresa bigint NOT NULL,
    tip int NOT NULL DEFAULT 0,
    numar int NULL,
    text_inceput nvarchar(max) NULL,
    id_cale_fisier smallint NULL,
    data_primire_dovada datetime NULL,
    data_expediere datetime NULL,
    CommunicationDocumentType int NULL,
    Data_Primire_Comunicare datetime NULL,
    PersonalId int NULL
)
GO
-- A communication with its addressee (the party, or its representative), role, address, county
-- and folder.
CREATE VIEW v_Comunicare_Parte_Participant AS
SELECT c.id_comunicare, c.id_dosar, c.id_sedinta, c.id_parte, c.id_participant, c.id_adresa, c.numar,
       ISNULL(r.nume, p.nume) AS nume, t.nume AS tipparteindosar, a.adresa, a.judet, l.cale_fisier
FROM Comunicare c
LEFT OUTER JOIN Parte p ON p.id_parte = c.id_parte
LEFT OUTER JOIN Participant r ON r.id_participant = c.id_participant
LEFT OUTER JOIN N_TipParteInDosar t ON t.id = p.id_tipcalitateparte
LEFT OUTER JOIN v_Adresa_Adresa_Detalii a ON a.id_adresa = c.id_adresa
LEFT OUTER JOIN L_Cale_Fisier l ON l.id_cale_fisier = c.id_cale_fisier
GO
-- The summons lists (Citativ, Citatie: 23_hearings.sql) as the IXRIDEX summons reads them (126).
-- A summons with its dossier, addressee, role, county and folder.
CREATE VIEW v_Citativ_Citatie_Parte AS
SELECT ct.id_dosar, ct.id_sedinta, c.id_citativ, c.id_citatie, c.id_parte, c.id_participant, c.id_adresa, c.numar,
       ISNULL(r.nume, p.nume) AS nume, t.nume AS tipparteindosar, a.adresa, a.judet, l.cale_fisier
FROM Citatie c
INNER JOIN Citativ ct ON ct.id_citativ = c.id_citativ
LEFT OUTER JOIN Parte p ON p.id_parte = c.id_parte
LEFT OUTER JOIN Participant r ON r.id_participant = c.id_participant
LEFT OUTER JOIN N_TipParteInDosar t ON t.id = ISNULL(r.id_tipparticipant, p.id_tipcalitateparte)
LEFT OUTER JOIN v_Adresa_Adresa_Detalii a ON a.id_adresa = c.id_adresa
LEFT OUTER JOIN L_Cale_Fisier l ON l.id_cale_fisier = c.id_cale_fisier
GO
-- The parties summoned by a summons list, as the IXRIDEX summons lists them (126).
CREATE VIEW v_Citativ_Citatii_Parti_Participanti AS
SELECT id_citativ, id_dosar, id_parte, nume, tipparteindosar, adresa, numar FROM v_Citativ_Citatie_Parte
GO
