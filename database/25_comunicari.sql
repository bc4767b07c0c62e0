-- Communications (issue 15): the publication requests sent to the insolvency bulletin and the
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
-- The dossier's columns that DossierController (SqlClientDossier.PrepareSelect) reads from v_Dosar,
-- which the pages of this group open through CNrDosar and Utilities.GetDossieById (id_tiptermen
-- comes from 21_distribution.sql).
ALTER TABLE Dosar ADD
    id_tipdecizie_finala int NULL,
    data_solutionare datetime NULL,
    complexitate int NULL,
    minori_arestati varchar(50) NULL,
    motiv_repartizare nvarchar(500) NULL,
    lista_complete_incompatibile varchar(500) NULL,
    obiectdosarart13cp bit NULL,
    NumberOfComponents smallint NULL,
    NumberOfParties smallint NULL,
    id_tipstadiuprocesual2 int NULL,
    CrimeObjects bit NOT NULL DEFAULT 0,
    CrimeObjectsText nvarchar(max) NULL,
    ArchivingDate datetime NULL,
    StatisticalComplete bit NOT NULL DEFAULT 0,
    family_violence bit NULL,
    acte_prealabile_finalizate bit NULL,
    texte_lege nvarchar(max) NULL,
    continut_sesizare nvarchar(max) NULL,
    cuvinte_cheie nvarchar(max) NULL,
    id_departamente varchar(500) NULL,
    procedura_filtru_finalizate bit NULL,
    camera_preliminara_finalizate bit NULL,
    rejudecare_ncpp bit NULL,
    alte_persoane_alertabile nvarchar(max) NULL
GO
ALTER VIEW v_Dosar AS
SELECT id_dosar, numar, numar_chr, numar_national, data, data_initiala, data_inregistrarii, id_departament,
       id_tipcategoriecaz, id_tipstadiuprocesual, id_tipobiectdosar, obiect, obiectdosar, confidential, automat,
       data_repartizare, DossierIsVisible, creator, judecator_responsabil,
       id_tipdecizie_finala, data_solutionare, complexitate, id_tiptermen, minori_arestati, motiv_repartizare,
       lista_complete_incompatibile, obiectdosarart13cp, NumberOfComponents, NumberOfParties, id_tipstadiuprocesual2,
       CrimeObjects, CrimeObjectsText, ArchivingDate, StatisticalComplete, family_violence, acte_prealabile_finalizate,
       texte_lege, continut_sesizare, cuvinte_cheie, id_departamente, procedura_filtru_finalizate,
       camera_preliminara_finalizate, rejudecare_ncpp, alte_persoane_alertabile
FROM Dosar
GO
