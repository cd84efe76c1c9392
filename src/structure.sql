-- The structure this program uses: one CREATE TABLE batch per table. btncreate runs the batches
-- one by one on the chosen database; a table that is already there is skipped.
-- Identity columns are written [bigint] IDENTITY(1,1) NOT NULL PRIMARY KEY.
CREATE TABLE [dbo].[program](
	[idprogram] [bigint] IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[fprogram] [nvarchar](100) NULL)
GO
CREATE TABLE [dbo].[programitems](
	[idprogramitems] [bigint] IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[fprogramitems] [nvarchar](100) NULL,
	[fvis] [bit] NULL CONSTRAINT [DF_programitems_fvis] DEFAULT ((1)))
GO
CREATE TABLE [dbo].[branch](
	[idbranch] [bigint] IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[fbranch] [nvarchar](100) NULL,
	[idprogramitems] [bigint] NULL,
	[deleted] [bit] NULL CONSTRAINT [DF_branch_deleted] DEFAULT ((0)),
	[fvis] [bit] NULL CONSTRAINT [DF_branch_fvis] DEFAULT ((1)))
GO
CREATE TABLE [dbo].[branchmain](
	[idbranchmain] [bigint] IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[idbranch] [bigint] NULL,
	[fadres] [nvarchar](200) NULL)
GO
CREATE TABLE [dbo].[currancymain](
	[idcurrancymain] [bigint] IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[fcurrancy] [nvarchar](100) NULL,
	[fcurrancyfrac] [nvarchar](100) NULL,
	[fcurrancysymbol] [nvarchar](20) NULL)
GO
CREATE TABLE [dbo].[currancy](
	[idcurrancy] [bigint] IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[idcurrancymain] [bigint] NULL,
	[idprogramitems] [bigint] NULL,
	[fprcurrancy] [float] NULL,
	[fvis] [bit] NULL CONSTRAINT [DF_currancy_fvis] DEFAULT ((1)))
GO
CREATE TABLE [dbo].[stor](
	[idstor] [bigint] NOT NULL,
	[fstor] [nvarchar](100) NULL,
	[idbranch] [bigint] NULL,
	[idprogramitems] [bigint] NULL,
	[fvis] [bit] NULL CONSTRAINT [DF_stor_fvis] DEFAULT ((1)),
	CONSTRAINT [UQ_stor] UNIQUE ([fstor], [idbranch], [idprogramitems]) WITH (IGNORE_DUP_KEY = ON))
GO
CREATE TABLE [dbo].[sec](
	[iduser] [bigint] IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[fuser] [nvarchar](100) NULL,
	[idbranch] [bigint] NULL,
	[idprogramitems] [bigint] NULL)
GO
