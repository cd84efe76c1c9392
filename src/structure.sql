-- The structure this program uses: one CREATE TABLE batch per table, separated by lines GO.
-- btncreate runs the batches one by one on the chosen database; a table that is already there is
-- skipped. Ids are bigint, amounts and prices float, dates datetime, flags bit, texts nvarchar.
-- A row id the code does not give is an IDENTITY; the tables savenew fills have a unique key
-- WITH (IGNORE_DUP_KEY = ON) over the columns it writes, so a value already there adds no row.
CREATE TABLE [dbo].[program](
	[idprogram] [bigint] IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[fprogram] [nvarchar](200) NULL)
GO
CREATE TABLE [dbo].[programitems](
	[idprogramitems] [bigint] IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[fprogramitems] [nvarchar](200) NULL,
	[fvis] [bit] NULL)
GO
CREATE TABLE [dbo].[branch](
	[idbranch] [bigint] IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[fbranch] [nvarchar](200) NULL,
	[idprogramitems] [bigint] NULL,
	[deleted] [bit] NULL,
	[fvis] [bit] NULL)
GO
CREATE TABLE [dbo].[branchmain](
	[idbranchmain] [bigint] IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[idbranch] [bigint] NULL,
	[fadres] [nvarchar](200) NULL)
GO
CREATE TABLE [dbo].[currancymain](
	[idcurrancymain] [bigint] IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[fcurrancy] [nvarchar](200) NULL,
	[fcurrancyfrac] [nvarchar](200) NULL,
	[fcurrancysymbol] [nvarchar](200) NULL)
GO
CREATE TABLE [dbo].[currancy](
	[idcurrancy] [bigint] IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[idcurrancymain] [bigint] NULL,
	[idprogramitems] [bigint] NULL,
	[fprcurrancy] [float] NULL,
	[fvis] [bit] NULL)
GO
CREATE TABLE [dbo].[stor](
	[idstor] [bigint] NULL,
	[fstor] [nvarchar](200) NULL,
	[idbranch] [bigint] NULL,
	[idprogramitems] [bigint] NULL,
	[fvis] [bit] NULL,
	CONSTRAINT [UQ_stor] UNIQUE ([fstor], [idbranch], [idprogramitems]) WITH (IGNORE_DUP_KEY = ON))
GO
CREATE TABLE [dbo].[sec](
	[iduser] [bigint] IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[fuser] [nvarchar](200) NULL,
	[idbranch] [bigint] NULL,
	[idprogramitems] [bigint] NULL)
GO
CREATE TABLE [dbo].[kindperson](
	[idkindperson] [bigint] IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[fkindperson] [nvarchar](200) NULL,
	[idbranch] [bigint] NULL,
	[idprogramitems] [bigint] NULL,
	CONSTRAINT [UQ_kindperson] UNIQUE ([fkindperson], [idbranch], [idprogramitems]) WITH (IGNORE_DUP_KEY = ON))
GO
CREATE TABLE [dbo].[groupperson](
	[idgroupperson] [bigint] IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[fgroupperson] [nvarchar](200) NULL,
	[idbranch] [bigint] NULL,
	[idprogramitems] [bigint] NULL,
	CONSTRAINT [UQ_groupperson] UNIQUE ([fgroupperson], [idbranch], [idprogramitems]) WITH (IGNORE_DUP_KEY = ON))
GO
CREATE TABLE [dbo].[person](
	[idperson] [bigint] NULL,
	[idprogramitems] [bigint] NULL,
	[idbranch] [bigint] NULL,
	[fadres] [nvarchar](200) NULL,
	[fcity] [nvarchar](200) NULL,
	[fcodeperson] [nvarchar](200) NULL,
	[fdballow] [nvarchar](200) NULL,
	[femail] [nvarchar](200) NULL,
	[feperson] [nvarchar](200) NULL,
	[fgov] [nvarchar](200) NULL,
	[fhid] [bit] NULL,
	[fhidcr] [bit] NULL,
	[fhidcrother] [bit] NULL,
	[fhidcurrent] [bit] NULL,
	[fhiddb] [bit] NULL,
	[fhiddbother] [bit] NULL,
	[fhidemp] [bit] NULL,
	[fhidpartners] [bit] NULL,
	[finsuranceno] [nvarchar](200) NULL,
	[fnote] [nvarchar](max) NULL,
	[fperson] [nvarchar](200) NULL,
	[fpict] [image] NULL,
	[fpictpath] [nvarchar](200) NULL,
	[ftaxcard] [nvarchar](200) NULL,
	[ftaxnofile] [nvarchar](200) NULL,
	[ftel1] [nvarchar](200) NULL,
	[ftel2] [nvarchar](200) NULL,
	[ftel3] [nvarchar](200) NULL,
	[ftel4] [nvarchar](200) NULL,
	[fwarn] [int] NULL,
	[idgroupperson] [bigint] NULL,
	[idkindperson] [bigint] NULL,
	[idmandob] [bigint] NULL)
GO
CREATE TABLE [dbo].[persondb](
	[idprogramitems] [bigint] NULL,
	[idbranch] [bigint] NULL,
	[idperson] [bigint] NULL,
	[idpersonaccount] [bigint] NULL,
	[fcodepersondb] [nvarchar](200) NULL,
	[fprlist] [int] NULL,
	[fprlist2] [int] NULL)
GO
CREATE TABLE [dbo].[personemp](
	[idprogramitems] [bigint] NULL,
	[idbranch] [bigint] NULL,
	[idperson] [bigint] NULL,
	[idpersonaccount] [bigint] NULL,
	[fcardkind] [nvarchar](200) NULL,
	[fcodepersonemp] [nvarchar](200) NULL,
	[fdateend] [datetime] NULL,
	[fdatestart] [datetime] NULL,
	[fdep] [nvarchar](200) NULL,
	[fdisallslf] [bit] NULL,
	[fgrad] [nvarchar](200) NULL,
	[fjob] [nvarchar](200) NULL,
	[fkind] [nvarchar](200) NULL,
	[fkstslf] [float] NULL,
	[fmalt] [nvarchar](200) NULL,
	[fnocard] [nvarchar](200) NULL,
	[fovertime] [bit] NULL,
	[fp_empcomation] [float] NULL,
	[fprcurrancy] [float] NULL,
	[fsalary] [float] NULL,
	[fsarf] [nvarchar](200) NULL,
	[idcashstor] [bigint] NULL,
	[idcurrancy] [bigint] NULL,
	[iddep] [bigint] NULL,
	[idsarf] [bigint] NULL,
	[idshift] [bigint] NULL)
GO
CREATE TABLE [dbo].[persondbother](
	[idprogramitems] [bigint] NULL,
	[idbranch] [bigint] NULL,
	[idperson] [bigint] NULL,
	[idpersonaccount] [bigint] NULL,
	[fcodepersondbother] [nvarchar](200) NULL)
GO
CREATE TABLE [dbo].[personpartners](
	[idprogramitems] [bigint] NULL,
	[idbranch] [bigint] NULL,
	[idperson] [bigint] NULL,
	[idpersonaccount] [bigint] NULL,
	[fcodepersonpartners] [nvarchar](200) NULL)
GO
CREATE TABLE [dbo].[personcr](
	[idprogramitems] [bigint] NULL,
	[idbranch] [bigint] NULL,
	[idperson] [bigint] NULL,
	[idpersonaccount] [bigint] NULL,
	[fcodepersoncr] [nvarchar](200) NULL)
GO
CREATE TABLE [dbo].[personcrother](
	[idprogramitems] [bigint] NULL,
	[idbranch] [bigint] NULL,
	[idperson] [bigint] NULL,
	[idpersonaccount] [bigint] NULL,
	[fcodepersoncrother] [nvarchar](200) NULL)
GO
CREATE TABLE [dbo].[personcurrent](
	[idprogramitems] [bigint] NULL,
	[idbranch] [bigint] NULL,
	[idperson] [bigint] NULL,
	[idpersonaccount] [bigint] NULL,
	[fcodepersoncurrent] [nvarchar](200) NULL)
GO
CREATE TABLE [dbo].[accked](
	[idprogramitems] [bigint] NULL,
	[idbranch] [bigint] NULL,
	[idaccked] [bigint] NULL,
	[autoked] [bit] NULL,
	[dateentry] [datetime] NULL,
	[faccked] [nvarchar](200) NULL,
	[facckedcode] [nvarchar](200) NULL,
	[facckedmanual] [nvarchar](200) NULL,
	[facckedshort] [nvarchar](200) NULL,
	[fdate] [datetime] NULL,
	[fld] [nvarchar](200) NULL,
	[iduser] [bigint] NULL)
GO
CREATE TABLE [dbo].[dbcr](
	[idprogramitems] [bigint] NULL,
	[idbranch] [bigint] NULL,
	[idaccked] [bigint] NULL,
	[dateentry] [datetime] NULL,
	[famount] [float] NULL,
	[fdate] [datetime] NULL,
	[fdbcr] [int] NULL,
	[fnote] [nvarchar](max) NULL,
	[fprcurrancydbcr] [float] NULL,
	[idcentercost] [bigint] NULL,
	[idcurrancydbcr] [bigint] NULL,
	[idperson] [bigint] NULL,
	[idpersonaccount] [bigint] NULL,
	[iduser] [bigint] NULL)
GO
CREATE TABLE [dbo].[dbcrdue](
	[idprogramitems] [bigint] NULL,
	[idbranch] [bigint] NULL,
	[iddue] [bigint] NULL,
	[dateentry] [datetime] NULL,
	[famountdue] [float] NULL,
	[famountrat] [float] NULL,
	[fdate] [datetime] NULL,
	[fdatedue] [datetime] NULL,
	[fdbcr] [int] NULL,
	[firstked] [bit] NULL,
	[fprcurrancydue] [float] NULL,
	[frat] [float] NULL,
	[idaccked] [bigint] NULL,
	[idcentercost] [bigint] NULL,
	[idcurrancydue] [bigint] NULL,
	[idperson] [bigint] NULL,
	[idpersonaccount] [bigint] NULL,
	[iduser] [bigint] NULL,
	[fnote] [nvarchar](max) NULL,
	[fterm] [nvarchar](200) NULL,
	[fnocb] [nvarchar](200) NULL)
GO
CREATE TABLE [dbo].[chek](
	[idprogramitems] [bigint] NULL,
	[idbranch] [bigint] NULL,
	[idno_cb] [bigint] NULL,
	[dateentry] [datetime] NULL,
	[famount] [float] NULL,
	[famountrat] [float] NULL,
	[fdate] [datetime] NULL,
	[fdatedue] [datetime] NULL,
	[fdateinbank] [datetime] NULL,
	[fdbcr] [int] NULL,
	[firstked] [bit] NULL,
	[fnocb] [nvarchar](200) NULL,
	[fnote] [nvarchar](max) NULL,
	[fprcurrancydue] [float] NULL,
	[frat] [float] NULL,
	[fterm] [nvarchar](200) NULL,
	[idaccked] [bigint] NULL,
	[idacckeddateinbank] [bigint] NULL,
	[idbank] [bigint] NULL,
	[idcentercost] [bigint] NULL,
	[idcurrancydue] [bigint] NULL,
	[iddraw] [bigint] NULL,
	[idkindcb] [bigint] NULL,
	[idperson] [bigint] NULL,
	[idpersonaccount] [bigint] NULL,
	[idpersonaccountdraw] [bigint] NULL,
	[iduser] [bigint] NULL)
GO
CREATE TABLE [dbo].[bank](
	[idprogramitems] [bigint] NULL,
	[idbranch] [bigint] NULL,
	[idbank] [bigint] NULL,
	[dateentry] [datetime] NULL,
	[fackind] [nvarchar](200) NULL,
	[faddres] [nvarchar](200) NULL,
	[fbank] [nvarchar](200) NULL,
	[fbransh] [nvarchar](200) NULL,
	[fmail] [nvarchar](200) NULL,
	[fno_bank] [nvarchar](200) NULL,
	[fnotebank] [nvarchar](max) NULL,
	[fphone1] [nvarchar](200) NULL,
	[fphone2] [nvarchar](200) NULL,
	[fphone3] [nvarchar](200) NULL,
	[fphone4] [nvarchar](200) NULL,
	[fvis] [bit] NULL,
	[fvisa] [bit] NULL,
	[fvisbank] [bit] NULL,
	[iduser] [bigint] NULL)
GO
CREATE TABLE [dbo].[invo_gard](
	[idprogramitems] [bigint] NULL,
	[idbranch] [bigint] NULL,
	[idno_s] [bigint] NULL,
	[idaccked] [bigint] NULL,
	[iduser] [bigint] NULL,
	[dateentry] [datetime] NULL,
	[idperson] [bigint] NULL,
	[idpersonaccount] [bigint] NULL,
	[fno_i] [int] NULL,
	[fdate] [datetime] NULL,
	[idcurrancyinvo] [bigint] NULL,
	[fprcurrancyinvo] [float] NULL,
	[idcurrancy] [bigint] NULL,
	[fprcurrancy] [float] NULL)
GO
CREATE TABLE [dbo].[gard](
	[idprogramitems] [bigint] NULL,
	[idbranch] [bigint] NULL,
	[idgard] [bigint] NULL,
	[idcentercost] [bigint] NULL,
	[iduser] [bigint] NULL,
	[dateentry] [datetime] NULL,
	[idno_s] [bigint] NULL,
	[idexpdate] [bigint] NULL,
	[idstor] [bigint] NULL,
	[iddet] [bigint] NULL,
	[idunit] [bigint] NULL,
	[fbkg] [float] NULL,
	[fquntity] [float] NULL,
	[fbouns] [float] NULL,
	[fqtow] [float] NULL,
	[fpr_sd] [float] NULL,
	[fpdis] [float] NULL,
	[fpotherdis] [float] NULL,
	[fpr_s] [float] NULL,
	[fpr_s2] [float] NULL,
	[fpvtax] [float] NULL,
	[fvtax] [float] NULL,
	[fdet] [nvarchar](200) NULL,
	[fp_mandob] [float] NULL,
	[fcomation_mandob] [float] NULL,
	[fbkgun1] [float] NULL,
	[fbkgun2] [float] NULL,
	[fbkgun3] [float] NULL,
	[fdateout] [datetime] NULL,
	[fdatein] [datetime] NULL)
GO
CREATE TABLE [dbo].[ward](
	[idprogramitems] [bigint] NULL,
	[idbranch] [bigint] NULL,
	[idno_s] [bigint] NULL,
	[iddet] [bigint] NULL,
	[idexpdate] [bigint] NULL,
	[fquntity] [float] NULL)
GO
CREATE TABLE [dbo].[sadr](
	[idprogramitems] [bigint] NULL,
	[idbranch] [bigint] NULL,
	[idno_s] [bigint] NULL,
	[iddet] [bigint] NULL,
	[idexpdate] [bigint] NULL,
	[fquntity] [float] NULL)
GO
CREATE TABLE [dbo].[return_w](
	[idprogramitems] [bigint] NULL,
	[idbranch] [bigint] NULL,
	[idno_s] [bigint] NULL,
	[iddet] [bigint] NULL,
	[idexpdate] [bigint] NULL,
	[fquntity] [float] NULL)
GO
CREATE TABLE [dbo].[return_s](
	[idprogramitems] [bigint] NULL,
	[idbranch] [bigint] NULL,
	[idno_s] [bigint] NULL,
	[iddet] [bigint] NULL,
	[idexpdate] [bigint] NULL,
	[fquntity] [float] NULL)
GO
CREATE TABLE [dbo].[sarf_w](
	[idprogramitems] [bigint] NULL,
	[idbranch] [bigint] NULL,
	[idno_s] [bigint] NULL,
	[iddet] [bigint] NULL,
	[idexpdate] [bigint] NULL,
	[fquntity] [float] NULL)
GO
CREATE TABLE [dbo].[sarf_s](
	[idprogramitems] [bigint] NULL,
	[idbranch] [bigint] NULL,
	[idno_s] [bigint] NULL,
	[iddet] [bigint] NULL,
	[idexpdate] [bigint] NULL,
	[fquntity] [float] NULL)
GO
CREATE TABLE [dbo].[expdate](
	[idexpdate] [bigint] IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[fexpdate] [datetime] NULL,
	CONSTRAINT [UQ_expdate] UNIQUE ([fexpdate]) WITH (IGNORE_DUP_KEY = ON))
GO
CREATE TABLE [dbo].[kind](
	[idkind] [bigint] IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[fkind] [nvarchar](200) NULL,
	[idprogramitems] [bigint] NULL,
	CONSTRAINT [UQ_kind] UNIQUE ([fkind], [idprogramitems]) WITH (IGNORE_DUP_KEY = ON))
GO
CREATE TABLE [dbo].[main](
	[idname] [bigint] IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[fname] [nvarchar](200) NULL,
	[idkind] [bigint] NULL,
	CONSTRAINT [UQ_main] UNIQUE ([fname], [idkind]) WITH (IGNORE_DUP_KEY = ON))
GO
CREATE TABLE [dbo].[maincolor](
	[idcolor] [bigint] IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[fcolor] [nvarchar](200) NULL,
	[idname] [bigint] NULL,
	CONSTRAINT [UQ_maincolor] UNIQUE ([fcolor], [idname]) WITH (IGNORE_DUP_KEY = ON))
GO
CREATE TABLE [dbo].[mainsize](
	[idsize] [bigint] IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[fsize] [nvarchar](200) NULL,
	[idcolor] [bigint] NULL,
	CONSTRAINT [UQ_mainsize] UNIQUE ([fsize], [idcolor]) WITH (IGNORE_DUP_KEY = ON))
GO
CREATE TABLE [dbo].[mainfarz](
	[idfarz] [bigint] IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[ffarz] [nvarchar](200) NULL,
	[idsize] [bigint] NULL,
	CONSTRAINT [UQ_mainfarz] UNIQUE ([ffarz], [idsize]) WITH (IGNORE_DUP_KEY = ON))
GO
CREATE TABLE [dbo].[maindet](
	[iddet] [bigint] IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[idfarz] [bigint] NULL,
	[falarm_s] [bit] NULL,
	[falarm_w] [bit] NULL,
	[fbounsforqu_s] [bit] NULL,
	[fcalcpr_rfromfirst] [bit] NULL,
	[fchkrased] [bit] NULL,
	[fcombin] [int] NULL,
	[fdarb] [float] NULL,
	[fdep] [float] NULL,
	[fefect_s] [nvarchar](200) NULL,
	[fefect_w] [nvarchar](200) NULL,
	[fexpdate] [bit] NULL,
	[fhig] [float] NULL,
	[fmodel] [nvarchar](200) NULL,
	[fnote] [nvarchar](max) NULL,
	[fnum] [float] NULL,
	[fnumdim] [int] NULL,
	[fpdis_s1] [float] NULL,
	[fpdis_s2] [float] NULL,
	[fpdis_s3] [float] NULL,
	[fpdis_s4] [float] NULL,
	[fpdis_s5] [float] NULL,
	[fpdis_w] [float] NULL,
	[fpotherdis_s] [float] NULL,
	[fpotherdis_w] [float] NULL,
	[fpr_byqu_s] [bit] NULL,
	[fpr_rpolicy] [int] NULL,
	[fpr_spolicy] [int] NULL,
	[fprcent_s] [float] NULL,
	[fprcent_w] [float] NULL,
	[fprnum] [float] NULL,
	[fqu_tow] [bit] NULL,
	[frat_gomhor] [float] NULL,
	[frat_mandob] [float] NULL,
	[fratpr_r1] [float] NULL,
	[fratpr_r2] [float] NULL,
	[fratpr_r3] [float] NULL,
	[fratpr_r4] [float] NULL,
	[fratpr_r5] [float] NULL,
	[fser] [bit] NULL,
	[fservice] [bit] NULL,
	[fshowpdis_s] [bit] NULL,
	[fshowpdis_w] [bit] NULL,
	[fshowpotherdis_s] [bit] NULL,
	[fshowpotherdis_w] [bit] NULL,
	[fshowpr_sd_s] [bit] NULL,
	[fshowpr_sd_w] [bit] NULL,
	[fshowtaxp] [bit] NULL,
	[ftaxp] [float] NULL,
	[ftxtalarm_s] [nvarchar](200) NULL,
	[ftxtalarm_w] [nvarchar](200) NULL,
	[fvis] [bit] NULL,
	[fwid] [float] NULL,
	[idcompany1] [bigint] NULL,
	[idcompany2] [bigint] NULL,
	[idcompany3] [bigint] NULL,
	[idstorin] [bigint] NULL,
	[idstorout] [bigint] NULL,
	[fqunit1_max] [float] NULL,
	[fqunit1_min] [float] NULL)
GO
CREATE TABLE [dbo].[mainunits](
	[iddet] [bigint] NULL,
	[idunit] [bigint] NULL,
	[fbkg] [float] NULL,
	[feunit] [nvarchar](200) NULL,
	[fpr_market] [float] NULL,
	[fpr_r1] [float] NULL,
	[fpr_r2] [float] NULL,
	[fpr_r3] [float] NULL,
	[fpr_r4] [float] NULL,
	[fpr_r5] [float] NULL,
	[funit] [nvarchar](200) NULL,
	[fpreminut] [float] NULL)
GO
CREATE TABLE [dbo].[extracode](
	[idextracode] [bigint] NULL,
	[iddet] [bigint] NULL,
	[idunit] [bigint] NULL,
	[fcodeunit] [nvarchar](200) NULL)
GO
CREATE TABLE [dbo].[maindetbranch](
	[idmaindetbranch] [bigint] IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[idprogramitems] [bigint] NULL,
	[idbranch] [bigint] NULL,
	[iddet] [bigint] NULL)
GO
CREATE TABLE [dbo].[mainitem](
	[idmainitem] [bigint] IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[autodate] [datetime] NULL,
	[dateentry] [datetime] NULL,
	[fbkg] [float] NULL,
	[fbkgun1] [float] NULL,
	[fbkgun2] [float] NULL,
	[fbkgun3] [float] NULL,
	[fbouns] [float] NULL,
	[fdet] [nvarchar](200) NULL,
	[fpdis] [float] NULL,
	[fpotherdis] [float] NULL,
	[fpr_c] [float] NULL,
	[fpr_s] [float] NULL,
	[fpr_sd] [float] NULL,
	[fpvtax] [float] NULL,
	[fqtow] [float] NULL,
	[fquntity] [float] NULL,
	[fvtax] [float] NULL,
	[idbranch] [bigint] NULL,
	[iddet] [bigint] NULL,
	[iddetitem] [bigint] NULL,
	[idprogramitems] [bigint] NULL,
	[idstor] [bigint] NULL,
	[idunit] [bigint] NULL,
	[idunititem] [bigint] NULL,
	[iduser] [bigint] NULL)
GO
CREATE TABLE [dbo].[mainitems](
	[code] [nvarchar](200) NULL,
	[itemname] [nvarchar](200) NULL,
	[pr_s] [nvarchar](200) NULL,
	[qu_s] [nvarchar](200) NULL)
GO
CREATE TABLE [dbo].[coststepsname](
	[idcoststepsname] [bigint] IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[fcoststepsname] [nvarchar](200) NULL,
	[idprogramitems] [bigint] NULL)
GO
CREATE TABLE [dbo].[invo_manfforms](
	[idprogramitems] [bigint] NULL,
	[idbranch] [bigint] NULL,
	[idno_s] [bigint] NULL,
	[dateentry] [datetime] NULL,
	[fdate] [datetime] NULL,
	[fno_i] [int] NULL,
	[fnote] [nvarchar](max) NULL,
	[fprcurrancy] [float] NULL,
	[fprcurrancyinvo] [float] NULL,
	[idaccked] [bigint] NULL,
	[idcurrancy] [bigint] NULL,
	[idcurrancyinvo] [bigint] NULL,
	[iduser] [bigint] NULL)
GO
CREATE TABLE [dbo].[manfforms](
	[idprogramitems] [bigint] NULL,
	[idbranch] [bigint] NULL,
	[idmanfforms] [bigint] NULL,
	[dateentry] [datetime] NULL,
	[fbkg] [float] NULL,
	[fbkgun1] [float] NULL,
	[fbkgun2] [float] NULL,
	[fbkgun3] [float] NULL,
	[fbouns] [float] NULL,
	[fcomation_mandob] [float] NULL,
	[fdarb] [float] NULL,
	[fdatein] [datetime] NULL,
	[fdateout] [datetime] NULL,
	[fdep] [nvarchar](200) NULL,
	[fdet] [nvarchar](200) NULL,
	[fhig] [float] NULL,
	[fnum] [float] NULL,
	[fnumdim] [int] NULL,
	[fp_mandob] [float] NULL,
	[fpdis] [float] NULL,
	[fpotherdis] [float] NULL,
	[fpr_c] [float] NULL,
	[fpr_items] [float] NULL,
	[fpr_s] [float] NULL,
	[fpr_s2] [float] NULL,
	[fpr_sd] [float] NULL,
	[fprnum] [float] NULL,
	[fpvtax] [float] NULL,
	[fqtow] [float] NULL,
	[fquntity] [float] NULL,
	[fratpr_c] [float] NULL,
	[fvtax] [float] NULL,
	[fwid] [float] NULL,
	[fwight] [float] NULL,
	[iddet] [bigint] NULL,
	[idexpdate] [bigint] NULL,
	[idno_s] [bigint] NULL,
	[idstor] [bigint] NULL,
	[idunit] [bigint] NULL,
	[iduser] [bigint] NULL)
GO
CREATE TABLE [dbo].[coststepsmanfforms](
	[idprogramitems] [bigint] NULL,
	[idbranch] [bigint] NULL,
	[idcoststeps] [bigint] NULL,
	[dateentry] [datetime] NULL,
	[fcoststeps] [nvarchar](200) NULL,
	[fcoststepsdateend] [datetime] NULL,
	[fcoststepsdatestart] [datetime] NULL,
	[idcoststepsname] [bigint] NULL,
	[idno_s] [bigint] NULL,
	[iduser] [bigint] NULL)
GO
CREATE TABLE [dbo].[costitemsmanfforms](
	[idprogramitems] [bigint] NULL,
	[idbranch] [bigint] NULL,
	[idno_s] [bigint] NULL,
	[dateentry] [datetime] NULL,
	[fbkg] [float] NULL,
	[fbkgun1] [float] NULL,
	[fbkgun2] [float] NULL,
	[fbkgun3] [float] NULL,
	[fdate] [datetime] NULL,
	[fdet] [nvarchar](200) NULL,
	[fpr_s] [float] NULL,
	[fquntity] [float] NULL,
	[fwight] [float] NULL,
	[idaccked] [bigint] NULL,
	[idcoststeps] [bigint] NULL,
	[iddet] [bigint] NULL,
	[idstor] [bigint] NULL,
	[idunit] [bigint] NULL,
	[iduser] [bigint] NULL)
GO
CREATE TABLE [dbo].[osol](
	[idprogramitems] [bigint] NULL,
	[idbranch] [bigint] NULL,
	[idosol] [bigint] NULL,
	[deleted] [bit] NULL,
	[iduserdeleted] [bigint] NULL,
	[datedeleted] [datetime] NULL)
GO
CREATE TABLE [dbo].[osolcurdep](
	[idprogramitems] [bigint] NULL,
	[idbranch] [bigint] NULL,
	[idosol] [bigint] NULL,
	[deleted] [bit] NULL,
	[iduserdeleted] [bigint] NULL,
	[datedeleted] [datetime] NULL)
GO
CREATE TABLE [dbo].[osololdrenew](
	[idprogramitems] [bigint] NULL,
	[idbranch] [bigint] NULL,
	[idosol] [bigint] NULL,
	[deleted] [bit] NULL,
	[iduserdeleted] [bigint] NULL,
	[datedeleted] [datetime] NULL)
GO
CREATE TABLE [dbo].[osolsadr](
	[idprogramitems] [bigint] NULL,
	[idbranch] [bigint] NULL,
	[idosol] [bigint] NULL,
	[deleted] [bit] NULL,
	[iduserdeleted] [bigint] NULL,
	[datedeleted] [datetime] NULL)
GO
CREATE TABLE [dbo].[langmsg](
	[idlang] [bigint] IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[arb] [nvarchar](200) NULL,
	[arbdes] [nvarchar](max) NULL,
	[eng] [nvarchar](200) NULL,
	[engdes] [nvarchar](max) NULL,
	[langconstant] [nvarchar](200) NULL,
	[langmsg] [nvarchar](200) NULL)
GO
CREATE TABLE [dbo].[grdname](
	[idgrd] [bigint] IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[grdname] [nvarchar](200) NULL)
GO
CREATE TABLE [dbo].[grdcols](
	[idcol] [bigint] IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[colalign] [nvarchar](200) NULL,
	[colaligneng] [nvarchar](200) NULL,
	[coldispindex] [int] NULL,
	[colfontprn] [nvarchar](200) NULL,
	[colfontprneng] [nvarchar](200) NULL,
	[colfontscrn] [nvarchar](200) NULL,
	[colfontscrneng] [nvarchar](200) NULL,
	[colname] [nvarchar](200) NULL,
	[colreadonly] [bit] NULL,
	[colsortmode] [int] NULL,
	[coltype] [nvarchar](200) NULL,
	[colvis] [bit] NULL,
	[colvisdef] [bit] NULL,
	[colwidth] [float] NULL,
	[colwidtheng] [float] NULL,
	[idgrd] [bigint] NULL,
	[idlang] [bigint] NULL)
GO
CREATE TABLE [dbo].[grdcolsdet](
	[id] [bigint] IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[colfontscrn] [nvarchar](200) NULL,
	[colfontscrneng] [nvarchar](200) NULL,
	[colwidth] [float] NULL,
	[colwidtheng] [float] NULL,
	[grdnamems] [nvarchar](200) NULL,
	[idcol] [bigint] NULL,
	[idgrd] [bigint] NULL)
GO
CREATE TABLE [dbo].[barcode](
	[idbarcode] [bigint] IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[fbarcodeborder] [nvarchar](200) NULL,
	[fbarcodehig] [float] NULL,
	[fbarcodemargbottom] [float] NULL,
	[fbarcodemarginercol] [float] NULL,
	[fbarcodemarginerrow] [float] NULL,
	[fbarcodemarginerrowtow] [float] NULL,
	[fbarcodemargleft] [float] NULL,
	[fbarcodemargright] [float] NULL,
	[fbarcodemargtop] [float] NULL,
	[fbarcodemergidunit] [bit] NULL,
	[fbarcodemergmain] [bit] NULL,
	[fbarcodemergquntity] [bit] NULL,
	[fbarcodename] [nvarchar](200) NULL,
	[fbarcodenameeng] [nvarchar](200) NULL,
	[fbarcodenumindia] [bit] NULL,
	[fbarcodeone] [bit] NULL,
	[fbarcodetow] [bit] NULL,
	[fbarcodewidth] [float] NULL,
	[fbarcodsufix] [nvarchar](200) NULL,
	[fdbfms] [nvarchar](200) NULL,
	[fdefault] [bit] NULL,
	[fnumbarcodecols] [float] NULL,
	[fnumbarcoderows] [float] NULL,
	[fpagehig] [float] NULL,
	[fpagewidth] [float] NULL,
	[fpdis_s1] [float] NULL,
	[fpdis_s2] [float] NULL,
	[fpictbarcode] [image] NULL,
	[fprlist1] [int] NULL,
	[fprlist2] [int] NULL,
	[idbranch] [bigint] NULL,
	[idprinter] [bigint] NULL,
	[idprogram] [bigint] NULL,
	[idprogramitems] [bigint] NULL)
GO
CREATE TABLE [dbo].[barcodedet](
	[id] [bigint] IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[colname] [nvarchar](200) NULL,
	[fborder] [bit] NULL,
	[fbordereng] [bit] NULL,
	[fontcolor] [nvarchar](200) NULL,
	[fontcoloreng] [nvarchar](200) NULL,
	[fontname] [nvarchar](200) NULL,
	[fontnameeng] [nvarchar](200) NULL,
	[frotat] [float] NULL,
	[frotateng] [float] NULL,
	[fshad] [bit] NULL,
	[fshadeng] [bit] NULL,
	[ftitlewidth] [float] NULL,
	[ftitlewidtheng] [float] NULL,
	[ftitlewrap] [bit] NULL,
	[ftitlewrapeng] [bit] NULL,
	[idbarcode] [bigint] NULL,
	[idbranch] [bigint] NULL,
	[idlang] [bigint] NULL,
	[idprogramitems] [bigint] NULL,
	[iduser] [bigint] NULL,
	[item] [int] NULL,
	[rtl] [bit] NULL,
	[rtleng] [bit] NULL,
	[title] [nvarchar](200) NULL,
	[titleeng] [nvarchar](200) NULL,
	[vis] [bit] NULL,
	[x] [float] NULL,
	[xeng] [float] NULL,
	[y] [float] NULL,
	[yeng] [float] NULL)
GO
CREATE TABLE [dbo].[barcodelogo](
	[id] [bigint] IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[dateentry] [datetime] NULL,
	[fbarcodelogohig1] [float] NULL,
	[fbarcodelogohig2] [float] NULL,
	[fbarcodelogohig3] [float] NULL,
	[fbarcodelogohig4] [float] NULL,
	[fbarcodelogohigeng1] [float] NULL,
	[fbarcodelogohigeng2] [float] NULL,
	[fbarcodelogohigeng3] [float] NULL,
	[fbarcodelogohigeng4] [float] NULL,
	[fbarcodelogoleft1] [float] NULL,
	[fbarcodelogoleft2] [float] NULL,
	[fbarcodelogoleft3] [float] NULL,
	[fbarcodelogoleft4] [float] NULL,
	[fbarcodelogolefteng1] [float] NULL,
	[fbarcodelogolefteng2] [float] NULL,
	[fbarcodelogolefteng3] [float] NULL,
	[fbarcodelogolefteng4] [float] NULL,
	[fbarcodelogorotat1] [float] NULL,
	[fbarcodelogorotat2] [float] NULL,
	[fbarcodelogorotat3] [float] NULL,
	[fbarcodelogorotat4] [float] NULL,
	[fbarcodelogorotateng1] [float] NULL,
	[fbarcodelogorotateng2] [float] NULL,
	[fbarcodelogorotateng3] [float] NULL,
	[fbarcodelogorotateng4] [float] NULL,
	[fbarcodelogotop1] [float] NULL,
	[fbarcodelogotop2] [float] NULL,
	[fbarcodelogotop3] [float] NULL,
	[fbarcodelogotop4] [float] NULL,
	[fbarcodelogotopeng1] [float] NULL,
	[fbarcodelogotopeng2] [float] NULL,
	[fbarcodelogotopeng3] [float] NULL,
	[fbarcodelogotopeng4] [float] NULL,
	[fbarcodelogowid1] [float] NULL,
	[fbarcodelogowid2] [float] NULL,
	[fbarcodelogowid3] [float] NULL,
	[fbarcodelogowid4] [float] NULL,
	[fbarcodelogowideng1] [float] NULL,
	[fbarcodelogowideng2] [float] NULL,
	[fbarcodelogowideng3] [float] NULL,
	[fbarcodelogowideng4] [float] NULL,
	[idbarcode] [bigint] NULL,
	[idbranch] [bigint] NULL,
	[idprogramitems] [bigint] NULL,
	[iduser] [bigint] NULL,
	[logo1] [image] NULL,
	[logo2] [image] NULL,
	[logo3] [image] NULL,
	[logo4] [image] NULL,
	[logoeng1] [image] NULL,
	[logoeng2] [image] NULL,
	[logoeng3] [image] NULL,
	[logoeng4] [image] NULL,
	[logopath1] [nvarchar](200) NULL,
	[logopath2] [nvarchar](200) NULL,
	[logopath3] [nvarchar](200) NULL,
	[logopath4] [nvarchar](200) NULL,
	[logopatheng1] [nvarchar](200) NULL,
	[logopatheng2] [nvarchar](200) NULL,
	[logopatheng3] [nvarchar](200) NULL,
	[logopatheng4] [nvarchar](200) NULL,
	[logoprn1] [bit] NULL,
	[logoprn2] [bit] NULL,
	[logoprn3] [bit] NULL,
	[logoprn4] [bit] NULL)
GO
CREATE TABLE [dbo].[grdmainreports](
	[idreportmain] [bigint] IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[fdbfms] [nvarchar](200) NULL,
	[freportformdef] [nvarchar](200) NULL,
	[freportsort] [nvarchar](200) NULL,
	[freportsort2] [nvarchar](200) NULL,
	[grdnamems] [nvarchar](200) NULL,
	[idbranch] [bigint] NULL,
	[idgrd] [bigint] NULL,
	[idlang] [bigint] NULL,
	[idprogram] [bigint] NULL,
	[idprogramitems] [bigint] NULL,
	[mnutxt] [nvarchar](200) NULL)
GO
CREATE TABLE [dbo].[grdreportforms](
	[idreport] [bigint] IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[freportform] [nvarchar](200) NULL,
	[idreportmain] [bigint] NULL)
GO
CREATE TABLE [dbo].[grdreportscols](
	[id] [bigint] IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[colfontprn] [nvarchar](200) NULL,
	[colfontprneng] [nvarchar](200) NULL,
	[colprindex] [int] NULL,
	[colsum] [bit] NULL,
	[colwidth] [float] NULL,
	[ftitlewrap] [bit] NULL,
	[idbranch] [bigint] NULL,
	[idcol] [bigint] NULL,
	[idgrd] [bigint] NULL,
	[idprogramitems] [bigint] NULL,
	[idreport] [bigint] NULL,
	[iduser] [bigint] NULL)
GO
CREATE TABLE [dbo].[grdreportsdet](
	[id] [bigint] IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[centerinpage] [bit] NULL,
	[colname] [nvarchar](200) NULL,
	[fborder] [bit] NULL,
	[fbordereng] [bit] NULL,
	[fonfirstpageonly] [bit] NULL,
	[fonfirstpageonlyeng] [bit] NULL,
	[fontcolor] [nvarchar](200) NULL,
	[fontcoloreng] [nvarchar](200) NULL,
	[fontname] [nvarchar](200) NULL,
	[fontnameeng] [nvarchar](200) NULL,
	[frotat] [float] NULL,
	[frotateng] [float] NULL,
	[ftitlewidth] [float] NULL,
	[ftitlewidtheng] [float] NULL,
	[ftitlewrap] [bit] NULL,
	[ftitlewrapeng] [bit] NULL,
	[idbranch] [bigint] NULL,
	[idlang] [bigint] NULL,
	[idprogramitems] [bigint] NULL,
	[idreport] [bigint] NULL,
	[iduser] [bigint] NULL,
	[item] [int] NULL,
	[rtl] [bit] NULL,
	[rtleng] [bit] NULL,
	[title] [nvarchar](200) NULL,
	[titleeng] [nvarchar](200) NULL,
	[vis] [bit] NULL,
	[x] [float] NULL,
	[xeng] [float] NULL,
	[y] [float] NULL,
	[yeng] [float] NULL,
	[yflowup] [bit] NULL)
GO
CREATE TABLE [dbo].[grdreportsetting](
	[id] [bigint] IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[fnumcopyprintrep] [float] NULL,
	[fprinttwocol] [bit] NULL,
	[freportcolname3] [nvarchar](200) NULL,
	[freportmargbot] [float] NULL,
	[freportmargleft] [float] NULL,
	[freportmargright] [float] NULL,
	[freportmargtop] [float] NULL,
	[freportmargtop2] [float] NULL,
	[freportorintation] [nvarchar](200) NULL,
	[freportpagehig] [float] NULL,
	[freportpagerol] [nvarchar](200) NULL,
	[freportpagewidth] [float] NULL,
	[idbranch] [bigint] NULL,
	[idprinter] [bigint] NULL,
	[idprogramitems] [bigint] NULL,
	[idreport] [bigint] NULL,
	[iduser] [bigint] NULL)
GO
CREATE TABLE [dbo].[grdreportslogo](
	[id] [bigint] IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[freportlogohig1] [float] NULL,
	[freportlogohig2] [float] NULL,
	[freportlogohig3] [float] NULL,
	[freportlogohig4] [float] NULL,
	[freportlogohigeng1] [float] NULL,
	[freportlogohigeng2] [float] NULL,
	[freportlogohigeng3] [float] NULL,
	[freportlogohigeng4] [float] NULL,
	[freportlogoleft1] [float] NULL,
	[freportlogoleft2] [float] NULL,
	[freportlogoleft3] [float] NULL,
	[freportlogoleft4] [float] NULL,
	[freportlogolefteng1] [float] NULL,
	[freportlogolefteng2] [float] NULL,
	[freportlogolefteng3] [float] NULL,
	[freportlogolefteng4] [float] NULL,
	[freportlogoonfirstpageonly1] [bit] NULL,
	[freportlogoonfirstpageonly2] [bit] NULL,
	[freportlogoonfirstpageonly3] [bit] NULL,
	[freportlogoonfirstpageonly4] [bit] NULL,
	[freportlogotop1] [float] NULL,
	[freportlogotop2] [float] NULL,
	[freportlogotop3] [float] NULL,
	[freportlogotop4] [float] NULL,
	[freportlogotopeng1] [float] NULL,
	[freportlogotopeng2] [float] NULL,
	[freportlogotopeng3] [float] NULL,
	[freportlogotopeng4] [float] NULL,
	[freportlogowid1] [float] NULL,
	[freportlogowid2] [float] NULL,
	[freportlogowid3] [float] NULL,
	[freportlogowid4] [float] NULL,
	[freportlogowideng1] [float] NULL,
	[freportlogowideng2] [float] NULL,
	[freportlogowideng3] [float] NULL,
	[freportlogowideng4] [float] NULL,
	[idbranch] [bigint] NULL,
	[idprogramitems] [bigint] NULL,
	[idreport] [bigint] NULL,
	[iduser] [bigint] NULL,
	[logo1] [image] NULL,
	[logo2] [image] NULL,
	[logo3] [image] NULL,
	[logo4] [image] NULL,
	[logoeng1] [image] NULL,
	[logoeng2] [image] NULL,
	[logoeng3] [image] NULL,
	[logoeng4] [image] NULL,
	[logopath1] [nvarchar](200) NULL,
	[logopath2] [nvarchar](200) NULL,
	[logopath3] [nvarchar](200) NULL,
	[logopath4] [nvarchar](200) NULL,
	[logopatheng1] [nvarchar](200) NULL,
	[logopatheng2] [nvarchar](200) NULL,
	[logopatheng3] [nvarchar](200) NULL,
	[logopatheng4] [nvarchar](200) NULL,
	[logoprn1] [bit] NULL,
	[logoprn2] [bit] NULL,
	[logoprn3] [bit] NULL,
	[logoprn4] [bit] NULL)
GO
CREATE TABLE [dbo].[smsopt](
	[idsmsopt] [bigint] IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[fdelay] [float] NULL,
	[flang] [nvarchar](200) NULL,
	[fmaxstrarb] [float] NULL,
	[fmaxstreng] [float] NULL,
	[fmessage] [nvarchar](max) NULL,
	[fmobilesender] [nvarchar](200) NULL,
	[fnumbers] [float] NULL,
	[fpassword] [nvarchar](200) NULL,
	[fsender] [nvarchar](200) NULL,
	[furl] [nvarchar](200) NULL,
	[fuser] [nvarchar](200) NULL,
	[idbranch] [bigint] NULL,
	[idprogramitems] [bigint] NULL)
GO
CREATE TABLE [dbo].[smsmain](
	[idsms] [bigint] IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[fdbfms] [nvarchar](200) NULL,
	[ffooter] [nvarchar](max) NULL,
	[fheader] [nvarchar](max) NULL,
	[fsmsname] [nvarchar](200) NULL,
	[idbranch] [bigint] NULL,
	[idgrd] [bigint] NULL,
	[idlang] [bigint] NULL,
	[idprogramitems] [bigint] NULL,
	[idsmsopt] [bigint] NULL)
GO
CREATE TABLE [dbo].[smsgrdcols](
	[id] [bigint] IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[ffootercol] [nvarchar](200) NULL,
	[fheadercol] [nvarchar](200) NULL,
	[fheaderfldfun] [nvarchar](200) NULL,
	[flangcolheader] [nvarchar](200) NULL,
	[fldfun] [nvarchar](200) NULL,
	[fsort] [nvarchar](200) NULL,
	[idbranch] [bigint] NULL,
	[idcol] [bigint] NULL,
	[idgrd] [bigint] NULL,
	[idprogramitems] [bigint] NULL,
	[idsms] [bigint] NULL)
GO
CREATE TABLE [dbo].[transactionfld](
	[id] [bigint] IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[ftxt] [nvarchar](max) NULL,
	[idlang] [bigint] NULL,
	[idlang2] [bigint] NULL,
	[transactionfld] [nvarchar](200) NULL)
GO
CREATE TABLE [dbo].[secmnu](
	[id] [bigint] IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[btnexport] [bit] NULL,
	[btnhiderow] [bit] NULL,
	[btnprint] [bit] NULL,
	[btnsaveconfiggrdonscreen] [bit] NULL,
	[cmddelet] [bit] NULL,
	[cmdeditrow] [bit] NULL,
	[cmdsave] [bit] NULL,
	[groupseek] [bit] NULL,
	[idbranch] [bigint] NULL,
	[idlang] [bigint] NULL,
	[idprogram] [bigint] NULL,
	[idprogramitems] [bigint] NULL,
	[iduser] [bigint] NULL,
	[mnulevel1] [int] NULL,
	[mnulevel2] [int] NULL,
	[mnulevel3] [int] NULL,
	[mnulevel4] [int] NULL,
	[mnuname] [nvarchar](200) NULL,
	[mnutask] [bit] NULL,
	[mnuvis] [bit] NULL)
GO
CREATE TABLE [dbo].[sectab](
	[id] [bigint] IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[idbranch] [bigint] NULL,
	[idlang] [bigint] NULL,
	[idprogramitems] [bigint] NULL,
	[iduser] [bigint] NULL,
	[mnuname] [nvarchar](200) NULL,
	[mnuvis] [bit] NULL)
GO
CREATE TABLE [dbo].[secbit](
	[id] [bigint] IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[chkbit] [bit] NULL,
	[chkname] [nvarchar](200) NULL,
	[idbranch] [bigint] NULL,
	[idprogramitems] [bigint] NULL,
	[iduser] [bigint] NULL)
GO
CREATE TABLE [dbo].[secopt](
	[id] [bigint] IDENTITY(1,1) NOT NULL PRIMARY KEY,
	[fgrdcolor1] [nvarchar](200) NULL,
	[fgrdcolor2] [nvarchar](200) NULL)
GO
CREATE TABLE [dbo].[empkinddays](
	[idkinddays] [bigint] NULL,
	[fkinddays] [int] NULL)
GO
CREATE TABLE [dbo].[langchang](
	[idlang] [bigint] NULL,
	[arb] [nvarchar](200) NULL,
	[eng] [nvarchar](200) NULL)
GO
