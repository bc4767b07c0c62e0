-- The databases the connection strings name: the courts database (ConnectionString), its archive
-- (ConnectionStringArchive, appSetting DBArchiveName), the info kiosk (InfoKioskConnectionString),
-- the web transfer database (ConnectionWebTransaction) and the log database that the code names as
-- ecris_log.dbo.*.
IF DB_ID('ecris_cdms_2007') IS NULL CREATE DATABASE ecris_cdms_2007
GO
IF DB_ID('ecris_cdms_arhiva') IS NULL CREATE DATABASE ecris_cdms_arhiva
GO
IF DB_ID('ecris_infokiosk') IS NULL CREATE DATABASE ecris_infokiosk
GO
IF DB_ID('ecris_log') IS NULL CREATE DATABASE ecris_log
GO
IF DB_ID('ecris_webtransaction') IS NULL CREATE DATABASE ecris_webtransaction
GO
