-- The operation log in the log database (ecris_log), written by Operatie_Adauga and read by the
-- log pages; LogCdms holds the current entries, LogCdmsYYYYMM the archived months.
USE ecris_log
GO
CREATE TABLE dbo.LogCdms (
    id bigint IDENTITY(1,1) PRIMARY KEY,
    data datetime NOT NULL DEFAULT GETDATE(),
    id_sesiune bigint NULL,
    id_department int NULL,
    id_utilizator int NULL,
    id_local_interfaces int NULL,
    id_dosar bigint NULL,
    ip varchar(16) NULL,
    metoda varchar(4) NULL,
    actiune varchar(1) NULL,
    date varchar(max) NULL,
    autorizare bit NULL,
    mesaj varchar(500) NULL
)
GO
