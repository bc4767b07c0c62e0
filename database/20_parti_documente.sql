-- Objects of the pages of a dossier's parties, panels, components, documents, attachments and
-- movements: the movements of dossiers between departments (dosar_movements.aspx,
-- departament_movements.aspx).
USE ecris_cdms_2007
GO

-- The departments a user works in (his configurations), as the department lists show them.
CREATE VIEW v_Personal_Securitate AS
SELECT c.id_personal, c.id_departament, d.nume AS departament
FROM local_personal_cfg c INNER JOIN Departament d ON d.id_departament = c.id_departament
GO
-- The courts among the institutions.
CREATE VIEW v_N_Institutie_Instanta AS
SELECT id, nume, localitate, judet, codECLI FROM Institutie
GO

-- A dossier under transfer to another court (TransferStatusID not 0) may not be moved.
ALTER TABLE Dosar ADD TransferStatusID int NULL
GO

-- The moves of a dossier from one department of the court to another.
CREATE TABLE Department_Movement (
    id_department_movement bigint IDENTITY(1,1) PRIMARY KEY,
    id_dosar bigint NOT NULL,
    numar_national varchar(25) NOT NULL,
    id_departament_sursa int NOT NULL,
    id_departament_destinatie int NOT NULL,
    id_institutie int NOT NULL,
    data datetime NOT NULL,
    note varchar(2000) NULL,
    id_personal int NOT NULL,
    data_inregistrare datetime NOT NULL DEFAULT GETDATE()
)
GO
CREATE VIEW v_Department_Movement AS
SELECT id_department_movement, id_dosar, numar_national, id_departament_sursa, id_departament_destinatie,
       id_institutie, data, note, id_personal, data_inregistrare
FROM Department_Movement
GO

-- Moves the dossier to @id_departament_destinatie and records the move. RETURN 0 on success,
-- 1 when the dossier does not exist, 2 when it is not in @id_departament_sursa, 3 when the
-- destination is the source or no department (@id_department_movement 0 then).
CREATE PROCEDURE MoveDossierToAnotherDepartment
    @id_dosar bigint,
    @numar_national varchar(25),
    @id_departament_sursa int,
    @id_departament_destinatie int OUTPUT,
    @id_institutie int,
    @data smalldatetime,
    @note varchar(2000),
    @userId int,
    @id_department_movement bigint OUTPUT
AS
BEGIN
    SET NOCOUNT ON
    SET @id_department_movement = 0
    IF NOT EXISTS (SELECT 1 FROM Dosar WHERE id_dosar = @id_dosar) RETURN 1
    IF NOT EXISTS (SELECT 1 FROM Dosar WHERE id_dosar = @id_dosar AND id_departament = @id_departament_sursa) RETURN 2
    IF @id_departament_destinatie = @id_departament_sursa
       OR NOT EXISTS (SELECT 1 FROM Departament WHERE id_departament = @id_departament_destinatie) RETURN 3
    BEGIN TRANSACTION
    UPDATE Dosar SET id_departament = @id_departament_destinatie WHERE id_dosar = @id_dosar
    INSERT INTO Department_Movement (id_dosar, numar_national, id_departament_sursa, id_departament_destinatie, id_institutie, data, note, id_personal)
    VALUES (@id_dosar, @numar_national, @id_departament_sursa, @id_departament_destinatie, @id_institutie, @data, @note, @userId)
    SET @id_department_movement = SCOPE_IDENTITY()
    COMMIT TRANSACTION
    RETURN 0
END
GO

-- The files attached to a document (attachments.aspx, 032).
CREATE TABLE Attachment (
    AttachmentId bigint IDENTITY(1,1) PRIMARY KEY,
    DocumentId bigint NOT NULL,
    AttachmentName nvarchar(255) NOT NULL,
    Extension varchar(20) NULL,
    MimeType varchar(100) NULL,
    AttachmentSize bigint NOT NULL,
    AttachmentContent varbinary(max) NOT NULL,
    Description nvarchar(255) NULL,
    DateCreated datetime NOT NULL DEFAULT GETDATE()
)
GO
CREATE VIEW v_Attachment AS
SELECT AttachmentId, DocumentId, AttachmentName, Extension, MimeType, AttachmentSize, AttachmentContent, Description, DateCreated
FROM Attachment
GO
CREATE PROCEDURE InsertAttachment
    @AttachmentName nvarchar(255),
    @Extension varchar(20),
    @MimeType varchar(100),
    @AttachmentSize bigint,
    @AttachmentContent varbinary(max),
    @Description nvarchar(255),
    @DocumentId bigint
AS
BEGIN
    SET NOCOUNT ON
    INSERT INTO Attachment (DocumentId, AttachmentName, Extension, MimeType, AttachmentSize, AttachmentContent, Description)
    VALUES (@DocumentId, @AttachmentName, @Extension, @MimeType, @AttachmentSize, @AttachmentContent, @Description)
END
GO
CREATE PROCEDURE DeleteAttachment
    @AttachmentId bigint
AS
BEGIN
    SET NOCOUNT ON
    DELETE FROM Attachment WHERE AttachmentId = @AttachmentId
END
GO

-- The e-mails sent for a document (dosar_istoric_mail.aspx, 124): a batch (MailSending) per
-- sending, by a user, and its recipients (MailSendingDetail) with their status and answer.
CREATE TABLE MailSending (
    id_mailsending int IDENTITY(1,1) PRIMARY KEY,
    id_dosar bigint NOT NULL,
    id_document bigint NOT NULL,
    id_utilizator int NOT NULL,
    data_creare datetime NOT NULL DEFAULT GETDATE()
)
GO
CREATE VIEW v_MailSending AS
SELECT m.id_mailsending, m.id_dosar, m.id_document, m.id_utilizator, m.data_creare, p.nume + ' ' + p.prenume AS utilizator
FROM MailSending m LEFT OUTER JOIN Personal p ON p.id_personal = m.id_utilizator
GO
CREATE TABLE MailSendingDetail (
    id_mailsendingdetail int IDENTITY(1,1) PRIMARY KEY,
    id_mailsending int NOT NULL,
    adrese_email varchar(1000) NOT NULL,
    data_trimitere datetime NULL,
    status nvarchar(100) NULL,
    data_raspuns datetime NULL
)
GO
CREATE VIEW v_MailSendingDetail AS
SELECT id_mailsendingdetail, id_mailsending, adrese_email, data_trimitere, status, data_raspuns FROM MailSendingDetail
GO
