Imports System.Data.SqlClient

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Maintenance action that rewrites the definition of dbo.welnenex on the database named by
    ''' conectstr. Clicking it more than once stores the same definition again and changes no data.
    ''' </summary>
    Private Sub btnupprocmohsen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnupprocmohsen.Click
        ' The Using block closes the connection even when the ALTER throws, and the exception then
        ' propagates out of this handler. The stored body first counts distinct iddet values in
        ' the chosen branch and activity whose rows and headers are not deleted. It counts across
        ' sadr, gard, ward, closed manf, restsadr, trans, sarf_s, sarf_w and transstorbranch, or
        ' only @uIddet2 when that is non-zero. It then visits them one at a time in iddet order
        ' through ROW_NUMBER.
        Using con As New SqlConnection(conectstr)
            ' The connection must be open before CreateCommand's command is executed. The command
            ' takes this connection, so the ALTER runs under the rights of the login in conectstr.
            con.Open()
            ' For each item, the body walks its incoming rows grouped by date, in date order; gard
            ' rows carry the zero datetime, so they come first. Quantities are turned into unit 1:
            ' unit 2 divides by fbkgun2, and unit 3 divides by fbkgun2 times fbkgun3. Per date,
            ' the body adds the quantity and charges outflow dated before that date at the
            ' previous unit cost. When the quantity left is positive and the total is non-zero,
            ' cost becomes the running total over the quantity left. Example: 10 units for 100
            ' give 10; then 10 for 140, with 4 out, give (100+140-40)/16 = 12.5.
            Dim cmd As SqlCommand = con.CreateCommand()
            ' The 300-second limit applies only to the ALTER statement sent from this click. It
            ' does not govern how long the recalculation may run when the procedure is called
            ' later.
            cmd.CommandTimeout = 300

            ' CreateCommand already ties cmd to con, so this sets the same connection again. In
            ' the stored body, each new unit cost is written to fprward on that item's rows dated
            ' on or after the current date, and also to fpr_s on sarf_s, trans and
            ' transstorbranch. The value is scaled by unit, so a cost of 12.5 becomes 3.125 for a
            ' unit-2 row with fbkgun2 of 4. Closed manf rows compare fcoststepsdateclosed instead
            ' of fdate, and sadr rows count as incoming at fpr_items only when fpr_items is
            ' non-zero.
            cmd.Connection = con



            ' This click only replaces the stored definition of dbo.welnenex. No cost is
            ' recalculated here; that happens only when something runs the procedure. ALTER
            ' PROCEDURE needs the procedure to exist already and must be the first statement of
            ' the batch, so nothing may be placed before it in this string. The SQL uses only
            ' single quotes; any double quote added inside this VB literal must be written twice
            ' or it ends the string.
            cmd.CommandText = "
ALTER PROCEDURE dbo.welnenex

@uIddet BIGINT=0,
@uIddet2 BIGINT=0,
		@umquntityun1 As MONEY = 0,
		@umgoodinoutcalcqun1 As MONEY = 0,
		@umoldgoodinoutcalcqun1 As MONEY = 0,
		@umtotcostgoodinout As MONEY = 0,
        @umtotcost As MONEY = 0,
		@ufdbtot As MONEY = 0,
        @umpr_costun1 As MONEY = 0,
		@ufdate DATETIME=null,
		@urowCount int = 0,
        @ucurrentRow int = 1,
		@urowCountiddet int = 0,
        @ucurrentRowiddet int = 1,
		@uidbranch int =1,
@uidprogramitems int =1



AS
DECLARE
@Iddet BIGINT=0,
@Iddet2 BIGINT=0,
	@mquntityun1 As MONEY = 0,
		@mgoodinoutcalcqun1 As MONEY = 0,

		@moldgoodinoutcalcqun1 As MONEY = 0,
		@mtotcostgoodinout As MONEY = 0,
        @mtotcost As MONEY = 0,
		@fdbtot As MONEY = 0,
        @mpr_costun1 As MONEY = 0,
		@fdate DATETIME=null,
		@rowCount int = 0,
        @currentRow int = 1,
		@rowCountiddet int = 0,
        @currentRowiddet int = 1,
		@idbranch int =1,
@idprogramitems int =1


SET @Iddet = @uIddet
SET @Iddet2 = @uIddet2
SET @mquntityun1 = @umquntityun1
SET @mgoodinoutcalcqun1 = @umgoodinoutcalcqun1
SET @moldgoodinoutcalcqun1 = @umoldgoodinoutcalcqun1
SET @mtotcostgoodinout = @umtotcostgoodinout
SET @mtotcost = @umtotcost
SET @fdbtot = @ufdbtot
SET @mpr_costun1 = @umpr_costun1
SET @fdate = @ufdate
SET @rowCount = @urowCount
SET @currentRow = @ucurrentRow
SET @rowCountiddet = @urowCountiddet
SET @currentRowiddet = @ucurrentRowiddet
SET @idbranch = @uidbranch
SET @idprogramitems = @uidprogramitems

BEGIN
-- SET NOCOUNT ON added to prevent extra result sets from
	-- interfering with SELECT statements.
		SET NOCOUNT on;
	IF @Iddet2=0
	BEGIN
	SET NOCOUNT on;
		SELECT @rowCountiddet = COUNT(*) FROM (
			select sadr.iddet from sadr
			left join invo_s on invo_s.idno_s=sadr.idno_s and invo_s.idprogramitems=sadr.idprogramitems and invo_s.idbranch=sadr.idbranch
			where sadr.deleted = 0 and invo_s.deleted=0 and invo_s.idbranch=@idbranch and invo_s.idprogramitems=@idprogramitems

			union select gard.iddet from gard
			left join invo_gard on gard.idno_s=invo_gard.idno_s and invo_gard.idprogramitems=gard.idprogramitems and invo_gard.idbranch=gard.idbranch
			where gard.deleted = 0 and invo_gard.deleted=0 and invo_gard.idbranch=@idbranch and invo_gard.idprogramitems=@idprogramitems

			union select ward.iddet from ward
			left join invo_w on invo_w.idno_s=ward.idno_s and invo_w.idprogramitems=ward.idprogramitems and invo_w.idbranch=ward.idbranch
			where ward.deleted = 0 and invo_w.deleted=0 and invo_w.idbranch=@idbranch and invo_w.idprogramitems=@idprogramitems

			union select manf.iddet from manf
			left join invo_manf on invo_manf.idno_s=manf.idno_s and invo_manf.idprogramitems=manf.idprogramitems and invo_manf.idbranch=manf.idbranch 
			where not fcoststepsdateclosed IS NULL AND manf.deleted = 0 and invo_manf.deleted=0 and invo_manf.idbranch=@idbranch and invo_manf.idprogramitems=@idprogramitems 

			union select restsadr.iddet from restsadr
			left join restinvo on restinvo.idno_s =restsadr.idno_s and restinvo.idprogramitems=restsadr.idprogramitems and restinvo.idbranch=restsadr.idbranch and restinvo.idcloseshift=restsadr.idcloseshift
			where restsadr.deleted = 0 and restinvo.deleted=0 and restinvo.idbranch=@idbranch and restinvo.idprogramitems=@idprogramitems

			union select trans.iddet from trans
			left join invo_trans on invo_trans.idno_s=trans.idno_s and invo_trans.idprogramitems=trans.idprogramitems and invo_trans.idbranch=trans.idbranch 
			where trans.deleted = 0 and invo_trans.deleted=0 and invo_trans.idbranch=@idbranch and invo_trans.idprogramitems=@idprogramitems


			union select sarf_s.iddet from sarf_s
			left join invo_sarf_s on invo_sarf_s.idno_s=sarf_s.idno_s and invo_sarf_s.idprogramitems=sarf_s.idprogramitems and invo_sarf_s.idbranch=sarf_s.idbranch
			where sarf_s.deleted = 0 and invo_sarf_s.deleted=0 and invo_sarf_s.idbranch=@idbranch and invo_sarf_s.idprogramitems=@idprogramitems

			union select sarf_w.iddet from sarf_w
			left join invo_sarf_w on invo_sarf_w.idno_s=sarf_w.idno_s and invo_sarf_w.idprogramitems=sarf_w.idprogramitems and invo_sarf_w.idbranch=sarf_w.idbranch
			where sarf_w.deleted = 0 and invo_sarf_w.deleted=0 and invo_sarf_w.idbranch=@idbranch and invo_sarf_w.idprogramitems=@idprogramitems

			union select transstorbranch.iddet from transstorbranch
			left join invo_transstorbranch on invo_transstorbranch.idno_s=transstorbranch.idno_s and invo_transstorbranch.idprogramitems=transstorbranch.idprogramitems and invo_transstorbranch.idbranch=transstorbranch.idbranch
			where transstorbranch.deleted = 0 and invo_transstorbranch.deleted=0 and transstorbranch.idbranch=@idbranch and transstorbranch.idprogramitems=@idprogramitems

				)xiddet 

	END
	Else
	BEGIN
		SELECT @rowCountiddet = COUNT(*) FROM (
			select sadr.iddet from sadr
			left join invo_s on invo_s.idno_s=sadr.idno_s and invo_s.idprogramitems=sadr.idprogramitems and invo_s.idbranch=sadr.idbranch
			where sadr.deleted = 0 and invo_s.deleted=0 and invo_s.idbranch=@idbranch and invo_s.idprogramitems=@idprogramitems

			union select gard.iddet from gard
			left join invo_gard on gard.idno_s=invo_gard.idno_s and invo_gard.idprogramitems=gard.idprogramitems and invo_gard.idbranch=gard.idbranch
			where gard.deleted = 0 and invo_gard.deleted=0 and invo_gard.idbranch=@idbranch and invo_gard.idprogramitems=@idprogramitems

			union select ward.iddet from ward
			left join invo_w on invo_w.idno_s=ward.idno_s and invo_w.idprogramitems=ward.idprogramitems and invo_w.idbranch=ward.idbranch
			where ward.deleted = 0 and invo_w.deleted=0 and invo_w.idbranch=@idbranch and invo_w.idprogramitems=@idprogramitems

			union select manf.iddet from manf
			left join invo_manf on invo_manf.idno_s=manf.idno_s and invo_manf.idprogramitems=manf.idprogramitems and invo_manf.idbranch=manf.idbranch 
			where not fcoststepsdateclosed IS NULL AND manf.deleted = 0 and invo_manf.deleted=0 and invo_manf.idbranch=@idbranch and invo_manf.idprogramitems=@idprogramitems

			union select restsadr.iddet from restsadr
			left join restinvo on restinvo.idno_s =restsadr.idno_s and restinvo.idprogramitems=restsadr.idprogramitems and restinvo.idbranch=restsadr.idbranch and restinvo.idcloseshift=restsadr.idcloseshift
			where restsadr.deleted = 0 and restinvo.deleted=0 and restinvo.idbranch=@idbranch and restinvo.idprogramitems=@idprogramitems


			union select trans.iddet from trans
			left join invo_trans on invo_trans.idno_s=trans.idno_s and invo_trans.idprogramitems=trans.idprogramitems and invo_trans.idbranch=trans.idbranch 
			where trans.deleted = 0 and invo_trans.deleted=0 and invo_trans.idbranch=@idbranch and invo_trans.idprogramitems=@idprogramitems

			union select sarf_s.iddet from sarf_s
			left join invo_sarf_s on invo_sarf_s.idno_s=sarf_s.idno_s and invo_sarf_s.idprogramitems=sarf_s.idprogramitems and invo_sarf_s.idbranch=sarf_s.idbranch
			where sarf_s.deleted = 0 and invo_sarf_s.deleted=0 and invo_sarf_s.idbranch=@idbranch and invo_sarf_s.idprogramitems=@idprogramitems

			union select sarf_w.iddet from sarf_w
			left join invo_sarf_w on invo_sarf_w.idno_s=sarf_w.idno_s and invo_sarf_w.idprogramitems=sarf_w.idprogramitems and invo_sarf_w.idbranch=sarf_w.idbranch
			where sarf_w.deleted = 0 and invo_sarf_w.deleted=0 and invo_sarf_w.idbranch=@idbranch and invo_sarf_w.idprogramitems=@idprogramitems

		    union select transstorbranch.iddet from transstorbranch
			left join invo_transstorbranch on invo_transstorbranch.idno_s=transstorbranch.idno_s and invo_transstorbranch.idprogramitems=transstorbranch.idprogramitems and invo_transstorbranch.idbranch=transstorbranch.idbranch
			where transstorbranch.deleted = 0 and invo_transstorbranch.deleted=0 and transstorbranch.idbranch=@idbranch and transstorbranch.idprogramitems=@idprogramitems

		   )xiddet WHERE xiddet.iddet=@Iddet2
	END






SET @currentRowiddet=1
WHILE (@currentRowiddet <= @rowCountiddet)

BEGIN
SET @iddet=0
SET @mtotcost=0
SET @mtotcostgoodinout=0
SET @mquntityun1=0
SET @mpr_costun1 =0
SET @moldgoodinoutcalcqun1 =0
SET @mgoodinoutcalcqun1=0
 	IF @Iddet2=0
	BEGIN

  SELECT TOP 1 @iddet=rt.iddet
  FROM (
         SELECT ROW_NUMBER() OVER (ORDER BY t.iddet) AS [RowNumber] ,t.iddet FROM (
			select sadr.iddet from sadr
			left join invo_s on invo_s.idno_s=sadr.idno_s and invo_s.idprogramitems=sadr.idprogramitems and invo_s.idbranch=sadr.idbranch
			where sadr.deleted = 0 and invo_s.deleted=0 and invo_s.idbranch=@idbranch and invo_s.idprogramitems=@idprogramitems

			union select gard.iddet from gard
			left join invo_gard on gard.idno_s=invo_gard.idno_s and invo_gard.idprogramitems=gard.idprogramitems and invo_gard.idbranch=gard.idbranch
			where gard.deleted = 0 and invo_gard.deleted=0 and invo_gard.idbranch=@idbranch and invo_gard.idprogramitems=@idprogramitems

			union select ward.iddet from ward
			left join invo_w on invo_w.idno_s=ward.idno_s and invo_w.idprogramitems=ward.idprogramitems and invo_w.idbranch=ward.idbranch
			where ward.deleted = 0 and invo_w.deleted=0 and invo_w.idbranch=@idbranch and invo_w.idprogramitems=@idprogramitems

			union select manf.iddet from manf
			left join invo_manf on invo_manf.idno_s=manf.idno_s and invo_manf.idprogramitems=manf.idprogramitems and invo_manf.idbranch=manf.idbranch 
			where not fcoststepsdateclosed IS NULL AND manf.deleted = 0 and invo_manf.deleted=0 and invo_manf.idbranch=@idbranch and invo_manf.idprogramitems=@idprogramitems

			union select restsadr.iddet from restsadr
			left join restinvo on restinvo.idno_s =restsadr.idno_s and restinvo.idprogramitems=restsadr.idprogramitems and restinvo.idbranch=restsadr.idbranch and restinvo.idcloseshift=restsadr.idcloseshift
			where restsadr.deleted = 0 and restinvo.deleted=0 and restinvo.idbranch=@idbranch and restinvo.idprogramitems=@idprogramitems

			union select trans.iddet from trans
			left join invo_trans on invo_trans.idno_s=trans.idno_s and invo_trans.idprogramitems=trans.idprogramitems and invo_trans.idbranch=trans.idbranch 
			where trans.deleted = 0 and invo_trans.deleted=0 and invo_trans.idbranch=@idbranch and invo_trans.idprogramitems=@idprogramitems

			union select sarf_s.iddet from sarf_s
			left join invo_sarf_s on invo_sarf_s.idno_s=sarf_s.idno_s and invo_sarf_s.idprogramitems=sarf_s.idprogramitems and invo_sarf_s.idbranch=sarf_s.idbranch
			where sarf_s.deleted = 0 and invo_sarf_s.deleted=0 and invo_sarf_s.idbranch=@idbranch and invo_sarf_s.idprogramitems=@idprogramitems

			union select sarf_w.iddet from sarf_w
			left join invo_sarf_w on invo_sarf_w.idno_s=sarf_w.idno_s and invo_sarf_w.idprogramitems=sarf_w.idprogramitems and invo_sarf_w.idbranch=sarf_w.idbranch
			where sarf_w.deleted = 0 and invo_sarf_w.deleted=0 and invo_sarf_w.idbranch=@idbranch and invo_sarf_w.idprogramitems=@idprogramitems

			union select transstorbranch.iddet from transstorbranch
			left join invo_transstorbranch on invo_transstorbranch.idno_s=transstorbranch.idno_s and invo_transstorbranch.idprogramitems=transstorbranch.idprogramitems and invo_transstorbranch.idbranch=transstorbranch.idbranch
			where transstorbranch.deleted = 0 and invo_transstorbranch.deleted=0 and transstorbranch.idbranch=@idbranch and transstorbranch.idprogramitems=@idprogramitems
			) t
       ) rt

		WHERE rt.[RowNumber] = @currentRowiddet;
	END   


	Else
	BEGIN

  SELECT TOP 1 @iddet=rt.iddet
  FROM (
         SELECT ROW_NUMBER() OVER (ORDER BY t.iddet) AS [RowNumber] ,t.iddet FROM (
			select sadr.iddet from sadr
			left join invo_s on invo_s.idno_s=sadr.idno_s and invo_s.idprogramitems=sadr.idprogramitems and invo_s.idbranch=sadr.idbranch
			where sadr.deleted = 0 and invo_s.deleted=0 and invo_s.idbranch=@idbranch and invo_s.idprogramitems=@idprogramitems

			union select gard.iddet from gard
			left join invo_gard on gard.idno_s=invo_gard.idno_s and invo_gard.idprogramitems=gard.idprogramitems and invo_gard.idbranch=gard.idbranch
			where gard.deleted = 0 and invo_gard.deleted=0 and invo_gard.idbranch=@idbranch and invo_gard.idprogramitems=@idprogramitems

			union select ward.iddet from ward
			left join invo_w on invo_w.idno_s=ward.idno_s and invo_w.idprogramitems=ward.idprogramitems and invo_w.idbranch=ward.idbranch
			where ward.deleted = 0 and invo_w.deleted=0 and invo_w.idbranch=@idbranch and invo_w.idprogramitems=@idprogramitems

			union select manf.iddet from manf
			left join invo_manf on invo_manf.idno_s=manf.idno_s and invo_manf.idprogramitems=manf.idprogramitems and invo_manf.idbranch=manf.idbranch 
			where not fcoststepsdateclosed IS NULL AND manf.deleted = 0 and invo_manf.deleted=0 and invo_manf.idbranch=@idbranch and invo_manf.idprogramitems=@idprogramitems

			union select restsadr.iddet from restsadr
			left join restinvo on restinvo.idno_s =restsadr.idno_s and restinvo.idprogramitems=restsadr.idprogramitems and restinvo.idbranch=restsadr.idbranch and restinvo.idcloseshift=restsadr.idcloseshift
			where restsadr.deleted = 0 and restinvo.deleted=0 and restinvo.idbranch=@idbranch and restinvo.idprogramitems=@idprogramitems

			union select trans.iddet from trans
			left join invo_trans on invo_trans.idno_s=trans.idno_s and invo_trans.idprogramitems=trans.idprogramitems and invo_trans.idbranch=trans.idbranch 
			where trans.deleted = 0 and invo_trans.deleted=0 and invo_trans.idbranch=@idbranch and invo_trans.idprogramitems=@idprogramitems


			union select sarf_s.iddet from sarf_s
			left join invo_sarf_s on invo_sarf_s.idno_s=sarf_s.idno_s and invo_sarf_s.idprogramitems=sarf_s.idprogramitems and invo_sarf_s.idbranch=sarf_s.idbranch
			where sarf_s.deleted = 0 and invo_sarf_s.deleted=0 and invo_sarf_s.idbranch=@idbranch and invo_sarf_s.idprogramitems=@idprogramitems

			union select sarf_w.iddet from sarf_w
			left join invo_sarf_w on invo_sarf_w.idno_s=sarf_w.idno_s and invo_sarf_w.idprogramitems=sarf_w.idprogramitems and invo_sarf_w.idbranch=sarf_w.idbranch
			where sarf_w.deleted = 0 and invo_sarf_w.deleted=0 and invo_sarf_w.idbranch=@idbranch and invo_sarf_w.idprogramitems=@idprogramitems

			union select transstorbranch.iddet from transstorbranch
			left join invo_transstorbranch on invo_transstorbranch.idno_s=transstorbranch.idno_s and invo_transstorbranch.idprogramitems=transstorbranch.idprogramitems and invo_transstorbranch.idbranch=transstorbranch.idbranch 
			where transstorbranch.deleted = 0 and invo_transstorbranch.deleted=0 and transstorbranch.idbranch=@idbranch and transstorbranch.idprogramitems=@idprogramitems

			) t
			WHERE t.iddet=@Iddet2
       ) rt

		WHERE rt.[RowNumber] = @currentRowiddet;
	END


	   SET @currentRowiddet = @currentRowiddet + 1;










            SELECT @rowCount = COUNT(*) FROM 
			    (Select goodprward.fdate,iddet,SUM((iif(goodprward.idunit=1,(goodprward.fquntity+goodprward.fbouns),0) +iif(goodprward.idunit=2, (goodprward.fquntity+goodprward.fbouns)/goodprward.fbkgun2,0)+iif(goodprward.idunit=3, (goodprward.fquntity+goodprward.fbouns)/(goodprward.fbkgun2*goodprward.fbkgun3),0))) As fcalcqun1,SUM(IIF(goodprward.fdbcr=1,goodprward.fquntity*((goodprward.fpr_s+goodprward.fpr_c)*goodprward.fprcurrancyinvo),0)) as fdbtot FROM
					(
					SELECT gard.idgard as id, 'gard' as title,1 as fdbcr,idcurrancyinvo,fprcurrancyinvo,cast(0 as datetime) as fdate,cast(0 as datetime) as dateentry,gard.iddet,gard.idunit,gard.fquntity,gard.fbouns,gard.fpr_s,gard.fpr_c,gard.fvtax,gard.fbkgun1,gard.fbkgun2,gard.fbkgun3
					   FROM            gard 
					left join invo_gard on gard.idno_s=invo_gard.idno_s and invo_gard.idprogramitems=gard.idprogramitems and invo_gard.idbranch=gard.idbranch
					where gard.deleted=0 and invo_gard.deleted=0 and invo_gard.idbranch=@idbranch and invo_gard.idprogramitems=@idprogramitems

					union all SELECT ward.idward,'ward',1,idcurrancyinvo,fprcurrancyinvo,invo_w.fdate,ward.dateentry, ward.iddet,ward.idunit,ward.fquntity,ward.fbouns,ward.fpr_s,ward.fpr_c,ward.fvtax,ward.fbkgun1,ward.fbkgun2,ward.fbkgun3
					   FROM            ward 
					left join invo_w on invo_w.idno_s=ward.idno_s and invo_w.idprogramitems=ward.idprogramitems and invo_w.idbranch=ward.idbranch
					where ward.deleted=0 and invo_w.deleted=0 and invo_w.idbranch=@idbranch and invo_w.idprogramitems=@idprogramitems

					union all SELECT sarf_w.idsarf_w,'sarf_w',1,idcurrancyinvo,fprcurrancyinvo,invo_sarf_w.fdate,sarf_w.dateentry,sarf_w.iddet,sarf_w.idunit,sarf_w.fquntity,sarf_w.fbouns,sarf_w.fpr_s,sarf_w.fpr_c,sarf_w.fvtax,sarf_w.fbkgun1,sarf_w.fbkgun2,sarf_w.fbkgun3
					   FROM            sarf_w 
					left join invo_sarf_w on invo_sarf_w.idno_s=sarf_w.idno_s and invo_sarf_w.idprogramitems=sarf_w.idprogramitems and invo_sarf_w.idbranch=sarf_w.idbranch
					where sarf_w.deleted=0 and invo_sarf_w.deleted=0 and invo_sarf_w.idbranch=@idbranch and invo_sarf_w.idprogramitems=@idprogramitems



					union all SELECT manf.idmanf, 'manf',1,idcurrancyinvo,fprcurrancyinvo,invo_manf.fcoststepsdateclosed,manf.dateentry, manf.iddet,manf.idunit,manf.fquntity,manf.fbouns,manf.fpr_s,manf.fpr_c,manf.fvtax,manf.fbkgun1,manf.fbkgun2,manf.fbkgun3
					   FROM            manf 
					left join invo_manf on invo_manf.idno_s=manf.idno_s and invo_manf.idprogramitems=manf.idprogramitems and invo_manf.idbranch=manf.idbranch 
					where manf.deleted=0 and invo_manf.deleted=0 and not fcoststepsdateclosed IS NULL and invo_manf.idbranch=@idbranch and invo_manf.idprogramitems=@idprogramitems

					union all SELECT sadr.idsadr,'sadradd',1,idcurrancyinvo,fprcurrancyinvo,invo_s.fdate,sadr.dateentry, sadr.iddet,sadr.idunit,sadr.fquntity,sadr.fbouns,sadr.fpr_items,0,0,sadr.fbkgun1,sadr.fbkgun2,sadr.fbkgun3
					   FROM            sadr 
					left join invo_s on invo_s.idno_s=sadr.idno_s and invo_s.idprogramitems=sadr.idprogramitems and invo_s.idbranch=sadr.idbranch
					where sadr.deleted=0 and invo_s.deleted=0 and sadr.fpr_items<>0 and invo_s.idbranch=@idbranch and invo_s.idprogramitems=@idprogramitems

					union all SELECT restsadr.idrestsadr,'sadradd',1,idcurrancyinvo,fprcurrancyinvo,restinvo.fdate,restsadr.dateentry, restsadr.iddet,restsadr.idunit,restsadr.fquntity,restsadr.fbouns,restsadr.fpr_items,0,0,restsadr.fbkgun1,restsadr.fbkgun2,restsadr.fbkgun3
					   FROM            restsadr 
					left join restinvo on restinvo.idno_s =restsadr.idno_s and restinvo.idprogramitems=restsadr.idprogramitems and restinvo.idbranch=restsadr.idbranch and restinvo.idcloseshift=restsadr.idcloseshift
					where restsadr.deleted=0 and restinvo.deleted=0 and restsadr.fpr_items<>0 and restinvo.idbranch=@idbranch and restinvo.idprogramitems=@idprogramitems

					union all SELECT transstorbranch.idtransstorbranch,'transstorbranch',1,idcurrancyinvo,fprcurrancyinvo,invo_transstorbranch.fdate,transstorbranch.dateentry,transstorbranch.iddet,transstorbranch.idunit,transstorbranch.fquntity,transstorbranch.fbouns,transstorbranch.fpr_s,transstorbranch.fpr_c,transstorbranch.fvtax,transstorbranch.fbkgun1,transstorbranch.fbkgun2,transstorbranch.fbkgun3
					   FROM            transstorbranch 
					left join invo_transstorbranch on invo_transstorbranch.idno_s=transstorbranch.idno_s and invo_transstorbranch.idprogramitems=transstorbranch.idprogramitems and invo_transstorbranch.idbranch=transstorbranch.idbranch
					where transstorbranch.deleted=0 and invo_transstorbranch.deleted=0 and transstorbranch.idbranchtrans=@idbranch and transstorbranch.idprogramitems=@idprogramitems


					)goodprward
					WHERE goodprward.iddet=@Iddet
		          GROUP BY goodprward.fdate,iddet

			)xiddet
SET @currentRow=1
WHILE (@currentRow <= @rowCount)

BEGIN



  SELECT TOP 1 @iddet=rt.iddet,@mquntityun1 =@mquntityun1+ rt.fcalcqun1,@fdbtot=rt.fdbtot,@fdate=rt.fdate
  FROM (										

         SELECT ROW_NUMBER() OVER (ORDER BY t.fdate) AS [RowNumber] ,t.fdate,iddet,t.fcalcqun1,t.fdbtot FROM (
			Select goodprward.fdate,iddet,SUM((iif(goodprward.idunit=1,(goodprward.fquntity+goodprward.fbouns),0) +iif(goodprward.idunit=2, (goodprward.fquntity+goodprward.fbouns)/goodprward.fbkgun2,0)+iif(goodprward.idunit=3, (goodprward.fquntity+goodprward.fbouns)/(goodprward.fbkgun2*goodprward.fbkgun3),0))) As fcalcqun1,SUM(IIF(goodprward.fdbcr=1,goodprward.fquntity*((goodprward.fpr_s+goodprward.fpr_c)*goodprward.fprcurrancyinvo),0)) as fdbtot FROM
					(
					SELECT gard.idgard as id, 'gard' as title,1 as fdbcr,idcurrancyinvo,fprcurrancyinvo,cast(0 as datetime) as fdate,cast(0 as datetime) as dateentry,gard.iddet,gard.idunit,gard.fquntity,gard.fbouns,gard.fpr_s,gard.fpr_c,gard.fvtax,gard.fbkgun1,gard.fbkgun2,gard.fbkgun3
					   FROM            gard 
					left join invo_gard on gard.idno_s=invo_gard.idno_s and invo_gard.idprogramitems=gard.idprogramitems and invo_gard.idbranch=gard.idbranch
					where gard.deleted=0 and invo_gard.deleted=0 and invo_gard.idbranch=@idbranch and invo_gard.idprogramitems=@idprogramitems

					union all SELECT ward.idward,'ward',1,idcurrancyinvo,fprcurrancyinvo,invo_w.fdate,ward.dateentry, ward.iddet,ward.idunit,ward.fquntity,ward.fbouns,ward.fpr_s,ward.fpr_c,ward.fvtax,ward.fbkgun1,ward.fbkgun2,ward.fbkgun3
					   FROM            ward 
					left join invo_w on invo_w.idno_s=ward.idno_s and invo_w.idprogramitems=ward.idprogramitems and invo_w.idbranch=ward.idbranch
					where ward.deleted=0 and invo_w.deleted=0 and invo_w.idbranch=@idbranch and invo_w.idprogramitems=@idprogramitems

					union all SELECT sarf_w.idsarf_w,'sarf_w',1,idcurrancyinvo,fprcurrancyinvo,invo_sarf_w.fdate,sarf_w.dateentry,sarf_w.iddet,sarf_w.idunit,sarf_w.fquntity,sarf_w.fbouns,sarf_w.fpr_s,sarf_w.fpr_c,sarf_w.fvtax,sarf_w.fbkgun1,sarf_w.fbkgun2,sarf_w.fbkgun3
					   FROM            sarf_w 
					left join invo_sarf_w on invo_sarf_w.idno_s=sarf_w.idno_s and invo_sarf_w.idprogramitems=sarf_w.idprogramitems and invo_sarf_w.idbranch=sarf_w.idbranch
					where sarf_w.deleted=0 and invo_sarf_w.deleted=0 and invo_sarf_w.idbranch=@idbranch and invo_sarf_w.idprogramitems=@idprogramitems

					union all SELECT transstorbranch.idtransstorbranch,'transstorbranch',1,idcurrancyinvo,fprcurrancyinvo,invo_transstorbranch.fdate,transstorbranch.dateentry,transstorbranch.iddet,transstorbranch.idunit,transstorbranch.fquntity,transstorbranch.fbouns,transstorbranch.fpr_s,transstorbranch.fpr_c,transstorbranch.fvtax,transstorbranch.fbkgun1,transstorbranch.fbkgun2,transstorbranch.fbkgun3
					   FROM            transstorbranch 
					left join invo_transstorbranch on invo_transstorbranch.idno_s=transstorbranch.idno_s and invo_transstorbranch.idprogramitems=transstorbranch.idprogramitems and invo_transstorbranch.idbranch=transstorbranch.idbranch
					where transstorbranch.deleted=0 and invo_transstorbranch.deleted=0 and transstorbranch.idbranchtrans=@idbranch and transstorbranch.idprogramitems=@idprogramitems


					union all SELECT manf.idmanf, 'manf',1,idcurrancyinvo,fprcurrancyinvo,invo_manf.fcoststepsdateclosed,manf.dateentry, manf.iddet,manf.idunit,manf.fquntity,manf.fbouns,manf.fpr_s,manf.fpr_c,manf.fvtax,manf.fbkgun1,manf.fbkgun2,manf.fbkgun3
					   FROM            manf 
					left join invo_manf on invo_manf.idno_s=manf.idno_s and invo_manf.idprogramitems=manf.idprogramitems and invo_manf.idbranch=manf.idbranch 
					where manf.deleted=0 and invo_manf.deleted=0 and not fcoststepsdateclosed IS NULL and invo_manf.idbranch=@idbranch and invo_manf.idprogramitems=@idprogramitems

					union all SELECT sadr.idsadr,'sadradd',1,idcurrancyinvo,fprcurrancyinvo,invo_s.fdate,sadr.dateentry, sadr.iddet,sadr.idunit,sadr.fquntity,sadr.fbouns,sadr.fpr_items,0,0,sadr.fbkgun1,sadr.fbkgun2,sadr.fbkgun3
					   FROM            sadr 
					left join invo_s on invo_s.idno_s=sadr.idno_s and invo_s.idprogramitems=sadr.idprogramitems and invo_s.idbranch=sadr.idbranch
					where sadr.deleted=0 and invo_s.deleted=0 and sadr.fpr_items<>0 and invo_s.idbranch=@idbranch and invo_s.idprogramitems=@idprogramitems

					union all SELECT restsadr.idrestsadr,'sadradd',1,idcurrancyinvo,fprcurrancyinvo,restinvo.fdate,restsadr.dateentry, restsadr.iddet,restsadr.idunit,restsadr.fquntity,restsadr.fbouns,restsadr.fpr_items,0,0,restsadr.fbkgun1,restsadr.fbkgun2,restsadr.fbkgun3
					   FROM            restsadr 
					left join restinvo on restinvo.idno_s =restsadr.idno_s and restinvo.idprogramitems=restsadr.idprogramitems and restinvo.idbranch=restsadr.idbranch and restinvo.idcloseshift=restsadr.idcloseshift
					where restsadr.deleted=0 and restinvo.deleted=0 and restsadr.fpr_items<>0 and restinvo.idbranch=@idbranch and restinvo.idprogramitems=@idprogramitems

					)goodprward
					WHERE goodprward.iddet=@Iddet
		          GROUP BY goodprward.fdate,iddet


			) t
       ) rt
        WHERE rt.[RowNumber] = @currentRow;
       SET @currentRow = @currentRow + 1;



	   SET @moldgoodinoutcalcqun1=@mgoodinoutcalcqun1
		 SELECT @mgoodinoutcalcqun1=IIF(NOT SUM(mgoodinoutcalcqun1) IS NULL,SUM(mgoodinoutcalcqun1),0) FROM(
		 SELECT goodinout.fdate,iddet,SUM((iif(goodinout.idunit=1,(goodinout.fquntity+goodinout.fbouns),0) +iif(goodinout.idunit=2, (goodinout.fquntity+goodinout.fbouns)/goodinout.fbkgun2,0)+iif(goodinout.idunit=3, (goodinout.fquntity+goodinout.fbouns)/(goodinout.fbkgun2*goodinout.fbkgun3),0))) As mgoodinoutcalcqun1 FROM

					(SELECT 'return_s' AS titlte,1 AS fdbcr,invo_return_s.fdate,return_s.dateentry,return_s.iddet,return_s.idunit,return_s.fquntity,return_s.fbouns,return_s.fbkgun1,return_s.fbkgun2,return_s.fbkgun3
					   FROM            return_s 
					left join invo_return_s on invo_return_s.idno_s =return_s.idno_s and invo_return_s.idprogramitems=return_s.idprogramitems and invo_return_s.idbranch=return_s.idbranch
					where return_s.deleted=0 and invo_return_s.deleted=0 and invo_return_s.idbranch=@idbranch and invo_return_s.idprogramitems=@idprogramitems AND fprward>0



					union all SELECT 'sadr',-1,invo_s.fdate,sadr.dateentry, sadr.iddet,sadr.idunit,sadr.fquntity,sadr.fbouns,sadr.fbkgun1,sadr.fbkgun2,sadr.fbkgun3
					   FROM            sadr 
					left join invo_s on invo_s.idno_s=sadr.idno_s and invo_s.idprogramitems=sadr.idprogramitems and invo_s.idbranch=sadr.idbranch
					where sadr.deleted=0 and invo_s.deleted=0 and sadr.fpr_items=0 and invo_s.idbranch=@idbranch and invo_s.idprogramitems=@idprogramitems AND fprward>0


					union all SELECT 'sadr',-1,restinvo.fdate,restsadr.dateentry, restsadr.iddet,restsadr.idunit,restsadr.fquntity,restsadr.fbouns,restsadr.fbkgun1,restsadr.fbkgun2,restsadr.fbkgun3
					   FROM            restsadr 
					left join restinvo on restinvo.idno_s =restsadr.idno_s and restinvo.idprogramitems=restsadr.idprogramitems and restinvo.idbranch=restsadr.idbranch and restinvo.idcloseshift=restsadr.idcloseshift
					where restsadr.deleted=0 and restinvo.deleted=0 and restsadr.fpr_items=0 and restinvo.idbranch=@idbranch and restinvo.idprogramitems=@idprogramitems AND fprward>0

					union all SELECT 'return_w',-1,invo_return_w.fdate,return_w.dateentry, return_w.iddet,return_w.idunit,return_w.fquntity,return_w.fbouns,return_w.fbkgun1,return_w.fbkgun2,return_w.fbkgun3
					   FROM            return_w 
					left join invo_return_w on invo_return_w.idno_s =return_w.idno_s and invo_return_w.idprogramitems=return_w.idprogramitems and invo_return_w.idbranch=return_w.idbranch
					where return_w.deleted=0 and invo_return_w.deleted=0 and invo_return_w.idbranch=@idbranch and invo_return_w.idprogramitems=@idprogramitems AND fprward>0

					union all SELECT 'sarf_s',-1,invo_sarf_s.fdate,sarf_s.dateentry,sarf_s.iddet,sarf_s.idunit,sarf_s.fquntity,sarf_s.fbouns,sarf_s.fbkgun1,sarf_s.fbkgun2,sarf_s.fbkgun3
					   FROM            sarf_s 
					left join invo_sarf_s on invo_sarf_s.idno_s=sarf_s.idno_s and invo_sarf_s.idprogramitems=sarf_s.idprogramitems and invo_sarf_s.idbranch=sarf_s.idbranch
					where sarf_s.deleted=0 and invo_sarf_s.deleted=0 and invo_sarf_s.idbranch=@idbranch and invo_sarf_s.idprogramitems=@idprogramitems AND fprward>0

					union all SELECT 'transstorbranch',-1,invo_transstorbranch.fdate,transstorbranch.dateentry,transstorbranch.iddet,transstorbranch.idunit,transstorbranch.fquntity,transstorbranch.fbouns,transstorbranch.fbkgun1,transstorbranch.fbkgun2,transstorbranch.fbkgun3
					   FROM            transstorbranch 
					left join invo_transstorbranch on invo_transstorbranch.idno_s=transstorbranch.idno_s and invo_transstorbranch.idprogramitems=transstorbranch.idprogramitems and invo_transstorbranch.idbranch=transstorbranch.idbranch
					where transstorbranch.deleted=0 and invo_transstorbranch.deleted=0 and transstorbranch.idbranch=@idbranch and transstorbranch.idprogramitems=@idprogramitems AND fprward>0


					union all SELECT 'itemssadr',-1,invo_s.fdate,itemssadr.dateentry, itemssadr.iddet,itemssadr.idunit,itemssadr.fquntity,0,itemssadr.fbkgun1,itemssadr.fbkgun2,itemssadr.fbkgun3
					   FROM            itemssadr 
					left join invo_s on invo_s.idno_s=itemssadr.idno_s and invo_s.idprogramitems=itemssadr.idprogramitems and invo_s.idbranch=itemssadr.idbranch
					where itemssadr.deleted=0  and invo_s.deleted=0 and invo_s.idbranch=@idbranch and invo_s.idprogramitems=@idprogramitems


					union all SELECT 'itemssadr',-1,restinvo.fdate,restitemssadr.dateentry, restitemssadr.iddet,restitemssadr.idunit,restitemssadr.fquntity,0,restitemssadr.fbkgun1,restitemssadr.fbkgun2,restitemssadr.fbkgun3
					   FROM            restitemssadr 
					left join restinvo on restinvo.idno_s =restitemssadr.idno_s and restinvo.idprogramitems=restitemssadr.idprogramitems and restinvo.idbranch=restitemssadr.idbranch and restinvo.idcloseshift=restitemssadr.idcloseshift
                    where restitemssadr.deleted=0  and restinvo.deleted=0 and restinvo.idbranch=@idbranch and restinvo.idprogramitems=@idprogramitems


					   union all SELECT 'costitemsward',-1,costitemsward.fdate,costitemsward.dateentry,costitemsward.iddet,costitemsward.idunit,costitemsward.fquntity,0,costitemsward.fbkgun1,costitemsward.fbkgun2,costitemsward.fbkgun3
						 FROM            costitemsward 
					   left JOIN invo_w on invo_w.idno_s =costitemsward.idno_s and invo_w.idprogramitems=costitemsward.idprogramitems and invo_w.idbranch=costitemsward.idbranch
					   where costitemsward.deleted=0 and invo_w.deleted=0 and invo_w.idbranch=@idbranch and invo_w.idprogramitems=@idprogramitems

					union all SELECT 'costitemssarf_w',-1,costitemssarf_w.fdate,costitemssarf_w.dateentry,costitemssarf_w.iddet,costitemssarf_w.idunit,costitemssarf_w.fquntity,0,costitemssarf_w.fbkgun1,costitemssarf_w.fbkgun2,costitemssarf_w.fbkgun3
						 FROM            costitemssarf_w 
					   left JOIN invo_sarf_w on invo_sarf_w.idno_s =costitemssarf_w.idno_s and invo_sarf_w.idprogramitems=costitemssarf_w.idprogramitems and invo_sarf_w.idbranch=costitemssarf_w.idbranch
					   where costitemssarf_w.deleted=0 and invo_sarf_w.deleted=0 and invo_sarf_w.idbranch=@idbranch and invo_sarf_w.idprogramitems=@idprogramitems




					   union all SELECT 'costitemsmanf',-1,costitemsmanf.fdate,costitemsmanf.dateentry,costitemsmanf.iddet,costitemsmanf.idunit,costitemsmanf.fquntity,0,costitemsmanf.fbkgun1,costitemsmanf.fbkgun2,costitemsmanf.fbkgun3
					   FROM            costitemsmanf 
					    left JOIN invo_manf on invo_manf.idno_s =costitemsmanf.idno_s and invo_manf.idprogramitems=costitemsmanf.idprogramitems and invo_manf.idbranch=costitemsmanf.idbranch
						where costitemsmanf.deleted=0 and invo_manf.deleted=0 and invo_manf.idbranch=@idbranch and invo_manf.idprogramitems=@idprogramitems
					   )goodinout
					   WHERE Iddet=@iddet AND fdate<@fdate
					   GROUP BY goodinout.fdate,iddet)xinout




							    SET @mtotcostgoodinout=(@mgoodinoutcalcqun1-@moldgoodinoutcalcqun1)*@mpr_costun1
							    SET @mtotcost = @mtotcost + @fdbtot-@mtotcostgoodinout
								IF @mquntityun1-@mgoodinoutcalcqun1 > 0 And @mtotcost <> 0 
								BEGIN
									SET @mpr_costun1 = @mtotcost/(@mquntityun1-@mgoodinoutcalcqun1)
								END

							   UPDATE ward SET ward.fprward=iif(idunit=1,@mpr_costun1,iif(idunit=2,@mpr_costun1/fbkgun2,iif(idunit=3,@mpr_costun1/(fbkgun2*fbkgun3),0))) from ward ward
							   left join invo_w on invo_w.idno_s=ward.idno_s and invo_w.idprogramitems=ward.idprogramitems and invo_w.idbranch=ward.idbranch
							   WHERE fdate>=@fdate AND iddet=@Iddet and ward.idbranch=@idbranch and ward.idprogramitems=@idprogramitems

							   UPDATE gard SET gard.fprward=iif(idunit=1,@mpr_costun1,iif(idunit=2,@mpr_costun1/fbkgun2,iif(idunit=3,@mpr_costun1/(fbkgun2*fbkgun3),0))) from gard gard
							   left join invo_gard on gard.idno_s=invo_gard.idno_s and invo_gard.idprogramitems=gard.idprogramitems and invo_gard.idbranch=gard.idbranch
							   WHERE fdate>=@fdate AND iddet=@Iddet and gard.idbranch=@idbranch and gard.idprogramitems=@idprogramitems

							   UPDATE sarf_w SET sarf_w.fprward=iif(idunit=1,@mpr_costun1,iif(idunit=2,@mpr_costun1/fbkgun2,iif(idunit=3,@mpr_costun1/(fbkgun2*fbkgun3),0))) from sarf_w sarf_w
							   left join invo_sarf_w on invo_sarf_w.idno_s=sarf_w.idno_s and invo_sarf_w.idprogramitems=sarf_w.idprogramitems and invo_sarf_w.idbranch=sarf_w.idbranch
							   WHERE fdate>=@fdate AND iddet=@Iddet and sarf_w.idbranch=@idbranch and sarf_w.idprogramitems=@idprogramitems

							   UPDATE manf SET manf.fprward=iif(idunit=1,@mpr_costun1,iif(idunit=2,@mpr_costun1/fbkgun2,iif(idunit=3,@mpr_costun1/(fbkgun2*fbkgun3),0))) from manf manf
							   left join invo_manf on invo_manf.idno_s=manf.idno_s and invo_manf.idprogramitems=manf.idprogramitems and invo_manf.idbranch=manf.idbranch 
							   WHERE fcoststepsdateclosed>=@fdate AND iddet=@Iddet and manf.idbranch=@idbranch and manf.idprogramitems=@idprogramitems


							   UPDATE return_s SET return_s.fprward=iif(idunit=1,@mpr_costun1,iif(idunit=2,@mpr_costun1/fbkgun2,iif(idunit=3,@mpr_costun1/(fbkgun2*fbkgun3),0))) from return_s return_s
						       left join invo_return_s on invo_return_s.idno_s=return_s.idno_s and invo_return_s.idprogramitems=return_s.idprogramitems and invo_return_s.idbranch=return_s.idbranch
							   WHERE fdate>=@fdate AND iddet=@Iddet and return_s.idbranch=@idbranch and return_s.idprogramitems=@idprogramitems


							   UPDATE return_w SET return_w.fprward=iif(idunit=1,@mpr_costun1,iif(idunit=2,@mpr_costun1/fbkgun2,iif(idunit=3,@mpr_costun1/(fbkgun2*fbkgun3),0))) from return_w  return_w
							   left join invo_return_w on invo_return_w.idno_s=return_w.idno_s and invo_return_w.idprogramitems=return_w.idprogramitems and invo_return_w.idbranch=return_w.idbranch
							   WHERE fdate>=@fdate AND iddet=@Iddet and invo_return_w.idbranch=@idbranch and invo_return_w.idprogramitems=@idprogramitems


							   UPDATE sadr SET sadr.fprward=iif(idunit=1,@mpr_costun1,iif(idunit=2,@mpr_costun1/fbkgun2,iif(idunit=3,@mpr_costun1/(fbkgun2*fbkgun3),0))) from sadr sadr
							   left join invo_s on invo_s.idno_s=sadr.idno_s and invo_s.idprogramitems=sadr.idprogramitems and invo_s.idbranch=sadr.idbranch
							   WHERE fdate>=@fdate AND iddet=@Iddet and sadr.idbranch=@idbranch and sadr.idprogramitems=@idprogramitems

							  UPDATE restsadr SET restsadr.fprward=iif(idunit=1,@mpr_costun1,iif(idunit=2,@mpr_costun1/fbkgun2,iif(idunit=3,@mpr_costun1/(fbkgun2*fbkgun3),0))) from restsadr restsadr
							   left join restinvo on restinvo.idno_s =restsadr.idno_s and restinvo.idprogramitems=restsadr.idprogramitems and restinvo.idbranch=restsadr.idbranch and restinvo.idcloseshift=restsadr.idcloseshift
							   WHERE fdate>=@fdate AND iddet=@Iddet and restsadr.idbranch=@idbranch and restsadr.idprogramitems=@idprogramitems



							   UPDATE sarf_s SET sarf_s.fprward=iif(idunit=1,@mpr_costun1,iif(idunit=2,@mpr_costun1/fbkgun2,iif(idunit=3,@mpr_costun1/(fbkgun2*fbkgun3),0))) ,fpr_s=iif(idunit=1,@mpr_costun1,iif(idunit=2,@mpr_costun1/fbkgun2,iif(idunit=3,@mpr_costun1/(fbkgun2*fbkgun3),0)))  from sarf_s  
							   left join invo_sarf_s on invo_sarf_s.idno_s=sarf_s.idno_s and invo_sarf_s.idprogramitems=sarf_s.idprogramitems and invo_sarf_s.idbranch=sarf_s.idbranch
							   WHERE fdate>=@fdate AND iddet=@Iddet and sarf_s.idbranch=@idbranch and sarf_s.idprogramitems=@idprogramitems

							   UPDATE trans SET trans.fprward=iif(idunit=1,@mpr_costun1,iif(idunit=2,@mpr_costun1/fbkgun2,iif(idunit=3,@mpr_costun1/(fbkgun2*fbkgun3),0))) ,fpr_s=iif(idunit=1,@mpr_costun1,iif(idunit=2,@mpr_costun1/fbkgun2,iif(idunit=3,@mpr_costun1/(fbkgun2*fbkgun3),0)))  from trans  
							   left join invo_trans on invo_trans.idno_s=trans.idno_s and invo_trans.idprogramitems=trans.idprogramitems and invo_trans.idbranch=trans.idbranch 
							   WHERE fdate>=@fdate AND iddet=@Iddet and invo_trans.idbranch=@idbranch and invo_trans.idprogramitems=@idprogramitems

							   UPDATE transstorbranch SET transstorbranch.fprward=iif(idunit=1,@mpr_costun1,iif(idunit=2,@mpr_costun1/fbkgun2,iif(idunit=3,@mpr_costun1/(fbkgun2*fbkgun3),0))) ,fpr_s=iif(idunit=1,@mpr_costun1,iif(idunit=2,@mpr_costun1/fbkgun2,iif(idunit=3,@mpr_costun1/(fbkgun2*fbkgun3),0)))  from transstorbranch  
							   left join invo_transstorbranch on invo_transstorbranch.idno_s=transstorbranch.idno_s and invo_transstorbranch.idprogramitems=transstorbranch.idprogramitems and invo_transstorbranch.idbranch=transstorbranch.idbranch 
							   WHERE fdate>=@fdate AND iddet=@Iddet and transstorbranch.idbranch=@idbranch and transstorbranch.idprogramitems=@idprogramitems
END
END
End

"
            ' This executes only the ALTER batch, which stores the new definition and returns no
            ' rows. A syntax or permission error raises an exception here, and the message below
            ' is then not shown. The procedure body runs only on a later call, under that caller's
            ' command settings.
            cmd.ExecuteNonQuery()


            ' This message means only that the new procedure definition was stored. No cost has been
            ' recalculated at this point.
            MsgBox("ok")
        End Using


    End Sub
End Class
