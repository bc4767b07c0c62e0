-- Objects of the hearing pages: a hearing's summary and result (dosar_sedinta,
-- dosar_sedinta_rezultat), the court fees of a dossier (dosar_taxe_edit), the hearing list print
-- (sedinta_lista_print2), the document editor (DocumentEditView), the summons print
-- (dosar_citativ_tiparire2), solutions from other courts, the alerts, the mail queue
-- (SendMail), the forgotten dossiers report and the evaluation reports (lib/GetEvaluationReport).
USE ecris_cdms_2007
GO

-- Evaluation requests sent to the probation services (InteractionProbation) and the report each
-- answer brings (Report, the .doc the answer carries). Status: 0 sending, 1 sent, 3 failed,
-- 4 processed.
CREATE TABLE EvaluationRequests (
    RequestGUID uniqueidentifier NOT NULL PRIMARY KEY,
    ProbationOfficeID int NULL,
    ProbationOfficeNume varchar(200) NULL,
    ParteID bigint NULL,
    DosarID bigint NULL,
    AttachedAdresaID bigint NULL,
    ParteNume varchar(100) NULL,
    PartePrenume varchar(100) NULL,
    Gender int NULL,
    TemeiulCererii int NULL,
    ObiectulCererii varchar(max) NULL,
    DateOfRequest datetime NULL,
    DateOfResponse datetime NULL,
    DataPrimirii datetime NULL,
    Status int NOT NULL DEFAULT 0,
    RenewalDate datetime NULL,
    RenewalCount int NULL,
    RenewalState int NULL,
    SolutionID bigint NULL,
    SolutionNume varchar(200) NULL,
    Report varbinary(max) NULL,
    Notes varchar(max) NULL,
    SecondaryProbOfficeIDs varchar(200) NULL,
    IntermediateSolution varchar(max) NULL
)
GO
CREATE VIEW v_EvaluationRequests AS
SELECT RequestGUID, ProbationOfficeID, ProbationOfficeNume, ParteID, DosarID, AttachedAdresaID, ParteNume, PartePrenume,
       Gender, TemeiulCererii, ObiectulCererii, DateOfRequest, DateOfResponse, DataPrimirii, Status, RenewalDate,
       RenewalCount, RenewalState, SolutionID, SolutionNume, Report, Notes, SecondaryProbOfficeIDs, IntermediateSolution
FROM EvaluationRequests
GO

-- The decision types of a hearing (a tree: id_parinte 0 at the top). calea_completa is the
-- path of names from the top ("Soluţionat-Admite"), urma the path of ids ("|0|1|2|"); suspenda
-- marks the decisions that suspend the dossier.
CREATE TABLE N_TipDecizie (
    id int NOT NULL PRIMARY KEY,
    id_parinte int NOT NULL DEFAULT 0,
    nume nvarchar(200) NOT NULL,
    calea_completa nvarchar(1000) NULL,
    urma varchar(200) NULL,
    activ bit NOT NULL DEFAULT 1,
    suspenda bit NOT NULL DEFAULT 0
)
GO
CREATE VIEW v_N_TipDecizie AS
SELECT id, id_parinte, nume, calea_completa, urma, activ, suspenda FROM N_TipDecizie
GO
INSERT INTO N_TipDecizie (id, id_parinte, nume, calea_completa, urma, suspenda) VALUES
(1, 0, N'Soluţionat', N'Soluţionat', '|0|1|', 0),
(2, 1, N'Admite', N'Soluţionat-Admite', '|0|1|2|', 0),
(3, 1, N'Respinge', N'Soluţionat-Respinge', '|0|1|3|', 0),
(4, 0, N'Amânat', N'Amânat', '|0|4|', 0),
(5, 0, N'Suspendat', N'Suspendat', '|0|5|', 1)
GO

-- Solutions other courts sent about their dossiers (SolutionTransferObj): the source dossier,
-- its solution and the dossier of this court it concerns (d_*).
CREATE TABLE SolutionsFromOtherCourts (
    id bigint IDENTITY(1,1) PRIMARY KEY,
    source_dosar_id bigint NULL,
    source_document_id bigint NULL,
    source_numar_national varchar(25) NULL,
    source_institute_id bigint NULL,
    source_session_date smalldatetime NULL,
    source_solution_type_id int NULL,
    source_minutes varchar(max) NULL,
    source_solution_document_number varchar(50) NULL,
    source_procedural_stage_id int NULL,
    d_received_date datetime NOT NULL DEFAULT GETDATE(),
    d_dosar_id bigint NULL,
    d_numar_national varchar(25) NULL
)
GO
CREATE VIEW v_SolutionsFromOtherCourts AS
SELECT s.id, s.source_dosar_id, s.source_document_id, s.source_numar_national, s.source_session_date, s.source_institute_id,
       i.nume AS source_institute_name, s.source_solution_type_id, t.nume AS source_solution_type_name, s.source_minutes,
       s.source_solution_document_number, s.source_procedural_stage_id, s.d_received_date, s.d_dosar_id, s.d_numar_national
FROM SolutionsFromOtherCourts s
LEFT OUTER JOIN Institutie i ON i.id = s.source_institute_id
LEFT OUTER JOIN N_TipDecizie t ON t.id = s.source_solution_type_id
GO

