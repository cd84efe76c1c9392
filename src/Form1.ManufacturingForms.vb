Imports System.Data.SqlClient

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' For the activity in idprogramitemsseek, groups mainitem rows by name and iddet. For each
    ''' group it writes a new invo_manfforms header and one manfforms line with the summed quantity
    ''' and average cost. It then writes one coststepsmanfforms step and copies the group's mainitem
    ''' rows into costitemsmanfforms, and all four inserts share the idno_s found for that group.
    ''' Branch, currency and store are read from their seek boxes, which
    ''' btnmainitemtomanfforms_Click checks before calling.
    ''' </summary>
    Public Sub manfforms()

        ' One string is rebuilt for every statement in turn, so each block must set it fully
        ' before its Replace calls.
        Dim searchsql As String = ""
        Using mainSqlConn As New SqlConnection(conectstr)
            Dim mSql_command As New SqlCommand
            mSql_command.Connection = mainSqlConn
            ' Every insert below may run up to 120 seconds before the command times out.
            mSql_command.CommandTimeout = 120
            mainSqlConn.Open()

            ' A second connection carries the grouping reader, because mainSqlConn runs the
            ' inserts while that reader is still open, and a connection cannot run other commands
            ' while its own reader is open.
            Using sourceConnection As New SqlConnection(conectstr)
                sourceConnection.Open()

                Dim sourceCommand As SqlCommand = sourceConnection.CreateCommand

                sourceCommand.CommandTimeout = 120
                Try


                    sourceCommand.Connection = sourceConnection
                    ' Stays 0 when the activity has no coststepsname row, and that 0 is then
                    ' written into every coststepsmanfforms row made below.
                    Dim idcoststepsname As Int64 = 0
                    searchsql = "SELECT top 1 idcoststepsname FROM coststepsname where  idprogramitems=@idprogramitems "
                    ' The id is pasted into the SQL text rather than bound, so idprogramitemsseek
                    ' must hold a bare number for the statement to parse.
                    searchsql = searchsql.Replace("@idprogramitems", idprogramitemsseek.Text)
                    seekdatarows(searchsql, 1)

                    If Not IsNothing(mseekrowdata) Then
                        idcoststepsname = mseekrowdata(0)
                        ' Cleared after reading so that the next lookup's IsNothing check cannot
                        ' pick up this row again.
                        mseekrowdata = Nothing
                    End If


                    ' Yields one row per name and iddet, where fsumpr_c is the sum of fpr_s times
                    ' fquntity and fsumquntity is the sum of fquntity. Only idprogramitems filters
                    ' here, while the later copy into costitemsmanfforms also filters by branch.
                    searchsql = "select main.fname,mainitem.iddet,sum(fpr_s*fquntity) as fsumpr_c,sum(fquntity) as fsumquntity from mainitem
left join maindet on maindet.iddet=mainitem.iddet
left join mainfarz on mainfarz.idfarz=maindet.idfarz
left join mainsize on mainsize.idsize=mainfarz.idsize
left join maincolor on maincolor.idcolor=mainsize.idcolor
left join main on main.idname=maincolor.idname
left join kind on kind.idkind=main.idkind
where mainitem.idprogramitems=@idprogramitems
group by main.fname,mainitem.iddet "
                    searchsql = searchsql.Replace("@idprogramitems", idprogramitemsseek.Text)

                    sourceCommand.CommandText = searchsql
                    Dim reader As SqlDataReader = sourceCommand.ExecuteReader()
                    ' With no rows the loop is skipped entirely and "ok" is still shown.
                    If reader.HasRows Then
                        Do While reader.Read()
                            Dim idmanfforms As Int64 = 0
                            ' Next number within activity and branch: MAX plus one, or 1 when the
                            ' table has no row for them, so ids 1 to 7 give 8.
                            searchsql = "SELECT IIF(NOT MAX(idmanfforms) IS NULL,MAX(idmanfforms)+1,1) FROM manfforms where  idprogramitems=@idprogramitems AND idbranch=@idbranch"
                            searchsql = searchsql.Replace("@idprogramitems", idprogramitemsseek.Text)
                            searchsql = searchsql.Replace("@idbranch", idbranchseek.Text)
                            seekdatarows(searchsql, 1)
                            If Not IsNothing(mseekrowdata) Then
                                idmanfforms = mseekrowdata(0)
                                mseekrowdata = Nothing
                            End If

                            Dim idno_s As Int64 = 0
                            ' Each group gets its own invoice number. Because the header is
                            ' inserted before the next pass, a highest idno_s of 4 gives this
                            ' group 5, and the next group then reads 5 and uses 6.
                            searchsql = "SELECT IIF(NOT MAX(idno_s) IS NULL,MAX(idno_s)+1,1) FROM invo_manfforms where  idprogramitems=@idprogramitems AND idbranch=@idbranch"
                            searchsql = searchsql.Replace("@idprogramitems", idprogramitemsseek.Text)
                            searchsql = searchsql.Replace("@idbranch", idbranchseek.Text)
                            seekdatarows(searchsql, 1)

                            If Not IsNothing(mseekrowdata) Then
                                idno_s = mseekrowdata(0)
                                mseekrowdata = Nothing
                            End If


                            ' Style 103 in CONVERT reads day, then month, then year, which matches
                            ' the dd/MM/yyyy text substituted below; any other text format would
                            ' shift or reject the dates.
                            searchsql = "INSERT into invo_manfforms(idno_s, idaccked, idbranch, idprogramitems, iduser ,dateentry                          ,fno_i  ,fdate                          ,fnote    ,idcurrancyinvo,fprcurrancyinvo,idcurrancy,fprcurrancy)
                                                   select  @idno_s,@idaccked,@idbranch,@idprogramitems,@iduser ,CONVERT(DATETIME,'@dateentry',103) ,@fno_i ,CONVERT(DATETIME,'@fdate',103) ,@fnote ,@idcurrancyinvo,@fprcurrancyinvo,@idcurrancy,@fprcurrancy"


                            searchsql = searchsql.Replace("@idno_s", idno_s)
                            ' The same number serves as both idno_s and fno_i of the header.
                            searchsql = searchsql.Replace("@fno_i", idno_s)
                            ' The literal Null leaves idaccked empty in the new header.
                            searchsql = searchsql.Replace("@idaccked", "Null")
                            searchsql = searchsql.Replace("@idbranch", idbranchseek.Text)
                            searchsql = searchsql.Replace("@idprogramitems", idprogramitemsseek.Text)
                            searchsql = searchsql.Replace("@iduser", Giduser)
                            searchsql = searchsql.Replace("@dateentry", Today.ToString("dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture))
                            searchsql = searchsql.Replace("@fdate", Today.ToString("dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture))

                            ' @idcurrancyinvo must be replaced before @idcurrancy, since replacing
                            ' the shorter name first would also hit the longer one and leave its
                            ' value followed by invo. The same order holds for the two fprcurrancy
                            ' names.
                            searchsql = searchsql.Replace("@idcurrancyinvo", idcurrancyseek.Text)
                            searchsql = searchsql.Replace("@idcurrancy", idcurrancyseek.Text)

                            searchsql = searchsql.Replace("@fprcurrancyinvo", 1)
                            searchsql = searchsql.Replace("@fprcurrancy", 1)
                            mSql_command.CommandText = searchsql
                            ' The command object is reused across statements and loop passes. The
                            ' list is emptied before @fnote is added and again after the insert,
                            ' so later statements carry no leftover parameter.
                            mSql_command.Parameters.Clear()
                            ' @fnote stays in the text and is bound as a real parameter, so the
                            ' name is stored as given; a NULL name from the left joins becomes
                            ' empty text.
                            mSql_command.Parameters.AddWithValue("@fnote", reader("fname").ToString)
                            mSql_command.ExecuteNonQuery()
                            mSql_command.Parameters.Clear()

                            ' idmanfforms is worked out inside the insert as MAX plus one for the
                            ' activity and branch. Apart from iddet, quantity and cost, the
                            ' columns get fixed values: idunit and fbkgun1 to fbkgun3 are 1,
                            ' fratpr_c is 100, idexpdate and both in/out dates are null, and the
                            ' rest are 0.
                            searchsql = "INSERT into manfforms(idmanfforms                                                                                         ,idbranch, idprogramitems ,iduser, dateentry                        , idno_s,idexpdate,idstor   , iddet,idunit, fbkg,fwight, fnumdim, fnum, fdep, fwid, fhig, fdarb, fprnum, fquntity, fbouns, fqtow, fpr_sd, fpdis, fpotherdis, fpr_s, fpr_s2,fpr_items,fpr_c, fpvtax, fvtax, fdet, fp_mandob, fcomation_mandob, fbkgun1, fbkgun2, fbkgun3,fratpr_c,fdatein,fdateout) 
	 select (SELECT IIF(NOT MAX(idmanfforms) IS NULL,MAX(idmanfforms)+1,1) FROM manfforms where idprogramitems=@idprogramitems AND idbranch=@idbranch)     ,@idbranch,@idprogramitems,@iduser,CONVERT(DATETIME,'@dateentry',103),@idno_s,null     ,@idstor ,@iddet,1     , 0   ,0     , 0      , 0   , 0   , 0   , 0   , 0    , 0     ,@fquntity, 0     , 0    , 0     , 0    , 0         , 0    , 0     ,0        ,@fpr_c, 0    , 0    , 0   , 0        , 0               , 1      , 1      , 1      ,100     ,null   ,null
"

                            searchsql = searchsql.Replace("@idno_s", idno_s)
                            searchsql = searchsql.Replace("@idbranch", idbranchseek.Text)
                            searchsql = searchsql.Replace("@idprogramitems", idprogramitemsseek.Text)
                            searchsql = searchsql.Replace("@idstor", idstorseek.Text)
                            searchsql = searchsql.Replace("@iduser", Giduser)
                            searchsql = searchsql.Replace("@dateentry", Today.ToString("dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture))

                            ' The reader's column values are turned into text here, so iddet and
                            ' quantity appear as literals in the statement.
                            searchsql = searchsql.Replace("@iddet", reader("iddet"))
                            searchsql = searchsql.Replace("@fquntity", reader("fsumquntity"))
                            ' The product is non-zero only when both sums are, which guards the
                            ' division. For example, 2 at 10 and 3 at 20 give fsumpr_c 80 and
                            ' fsumquntity 5, so fpr_c is 16.0000. A value below 1, such as 0.5, is
                            ' written as .5000 because # adds no leading zero.
                            If reader("fsumpr_c") * reader("fsumquntity") <> 0 Then
                                searchsql = searchsql.Replace("@fpr_c", Format(reader("fsumpr_c") / reader("fsumquntity"), "#.0000"))
                            Else
                                searchsql = searchsql.Replace("@fpr_c", 0)
                            End If

                            mSql_command.CommandText = searchsql
                            mSql_command.ExecuteNonQuery()

                            Dim idcoststeps As Int64 = 0
                            ' The step takes the next idcoststeps for the activity and branch, a
                            ' fixed text label, today as both start and end date, and the
                            ' idcoststepsname found at the start. OUTPUT returns the new id so the
                            ' copied items can point to it.
                            searchsql = "insert into coststepsmanfforms(idcoststeps                                                                                                                  ,idbranch, idprogramitems,idcoststepsname    ,idno_s ,fcoststeps , fcoststepsdatestart                        ,fcoststepsdateend                         ,iduser,dateentry) 
	 OUTPUT INSERTED.idcoststeps SELECT  (SELECT IIF(NOT MAX(idcoststeps) IS NULL,MAX(idcoststeps)+1,1) FROM coststepsmanfforms where idprogramitems=@idprogramitems AND idbranch=@idbranch) ,@idbranch,@idprogramitems,@idcoststepsname ,@idno_s ,'عامة'     ,CONVERT(DATETIME,'@dateentry',103)         ,CONVERT(DATETIME,'@dateentry',103)         ,@iduser,CONVERT(DATETIME,'@dateentry',103)
	 
"
                            searchsql = searchsql.Replace("@idno_s", idno_s)
                            searchsql = searchsql.Replace("@idbranch", idbranchseek.Text)
                            searchsql = searchsql.Replace("@idprogramitems", idprogramitemsseek.Text)
                            searchsql = searchsql.Replace("@iduser", Giduser)
                            searchsql = searchsql.Replace("@idcoststepsname", idcoststepsname)
                            searchsql = searchsql.Replace("@dateentry", Today.ToString("dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture))


                            mSql_command.CommandText = searchsql
                            ' This reader runs on mainSqlConn, so it must be closed before the
                            ' next ExecuteNonQuery on that connection.
                            Dim reader1 As SqlDataReader = mSql_command.ExecuteReader()
                            ' If no row comes back, idcoststeps stays 0 and the copied items are
                            ' tied to step 0.
                            If reader1.HasRows Then
                                reader1.Read()
                                idcoststeps = reader1("idcoststeps")
                            End If
                            reader1.Close()


                            ' Copies each mainitem row of this activity, branch and iddet, taking
                            ' iddetitem as the item, today as fdate and zero weight. It keeps the
                            ' source row's own quantity, price, iduser and dateentry.
                            searchsql = "insert into costitemsmanfforms(idno_s,idaccked, idbranch, idprogramitems, idcoststeps, iddet    ,idunit,idstor, fdate                             ,fbkg,fwight,fquntity,fpr_s,fdet,fbkgun1,fbkgun2,fbkgun3,iduser,dateentry) 
	  SELECT                                                   @idno_s,null   ,  idbranch, idprogramitems,@idcoststeps, iddetitem,idunit,idstor     ,CONVERT(DATETIME,'@fdate',103),0   ,0     ,fquntity,fpr_s,fdet,fbkgun1,fbkgun2,fbkgun3,iduser,dateentry	  
	  from mainitem where idprogramitems=@idprogramitems AND idbranch=@idbranch and iddet=@iddet
"
                            searchsql = searchsql.Replace("@idno_s", idno_s)
                            searchsql = searchsql.Replace("@fdate", Today.ToString("dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture))
                            searchsql = searchsql.Replace("@iddet", reader("iddet"))
                            searchsql = searchsql.Replace("@idcoststeps", idcoststeps)
                            searchsql = searchsql.Replace("@idbranch", idbranchseek.Text)
                            searchsql = searchsql.Replace("@idprogramitems", idprogramitemsseek.Text)

                            mSql_command.CommandText = searchsql
                            mSql_command.ExecuteNonQuery()


                        Loop

                    End If
                    ' Each statement commits on its own. An exception partway through leaves in
                    ' place the rows of earlier groups and the earlier statements of the current
                    ' group.
                    MsgBox("ok")


                Catch ex As Exception
                    ' The inner Try keeps a failure while showing the first message from leaving
                    ' the method.
                    Try
                        MsgBox(ex.Message & " " & ex.Source)
                    Catch ex1 As Exception
                        MsgBox(ex1.Message & " " & ex1.Source)
                    End Try


                End Try

            End Using
        End Using
    End Sub
    ''' <summary>
    ''' Checks activity, branch, currency and store in that order. It stops at the first empty one
    ''' with a prompt and moves focus to its combo box, so manfforms runs only when all four ids are
    ''' filled.
    ''' </summary>
    Private Sub btnmainitemtomanfforms_Click(sender As Object, e As EventArgs) Handles btnmainitemtomanfforms.Click
        If idprogramitemsseek.Text = "" Then
            MsgBox("اختار النشاط")
            cmbprogramitemsseek.Focus()
        ElseIf idbranchseek.Text = "" Then
            MsgBox("اختار الفرع")
            cmbbranchseek.Focus()
        ElseIf idcurrancyseek.Text = "" Then
            MsgBox("اختار العملة")
            Cmbcurrancyseek.Focus()
        ElseIf idstorseek.Text = "" Then
            MsgBox("اختار المخزن")
            cmbstorseek.Focus()
        Else
            manfforms()
        End If

    End Sub

    ''' <summary>
    ''' Trims grdcols in the database named in cmbdata back to the point where it first departs from
    ''' datachang.dbo.grdcols.
    ''' </summary>
    Private Sub btnment_Click(sender As Object, e As EventArgs) Handles btnment.Click
        Try


            Using mconet As New SqlConnection(conectstr)
                mconet.Open()
                Dim mSql_command As SqlCommand = mconet.CreateCommand
                mSql_command.CommandTimeout = 300
                mSql_command.Connection = mconet
                ' After USE, the unqualified grdcols is the chosen database's table, while
                ' datachang.dbo.grdcols stays fixed. The inner query keeps local rows whose idcol
                ' and colname pair is absent from datachang, takes the lowest such idcol, and
                ' deletes every local row above that value minus 1. Example: ids 1 to 10 with only
                ' 7 renamed gives 7, so rows 7 to 10 go. With no differing row the subquery is
                ' NULL and nothing is deleted.
                mSql_command.CommandText = "USE [" & cmbdata.Text.Replace("]", "]]") & "]; " & vbCrLf &
    "" & vbCrLf &
    "delete from grdcols where idcol>" & vbCrLf &
    "" & vbCrLf &
    "(select top 1 idcol from (" & vbCrLf &
    "(   " & vbCrLf &
    "" & vbCrLf &
    "	(   SELECT 'datachang.dbo.grdcols' as source,idcol,colname FROM datachang.dbo.grdcols" & vbCrLf &
    "    EXCEPT" & vbCrLf &
    "    SELECT 'datachang.dbo.grdcols' as source, idcol,colname FROM grdcols)  " & vbCrLf &
    "UNION ALL" & vbCrLf &
    "  (    SELECT 'grdcols' as source, idcol,colname FROM grdcols" & vbCrLf &
    "    EXCEPT" & vbCrLf &
    "    SELECT 'grdcols' as source, idcol,colname FROM datachang.dbo.grdcols) " & vbCrLf &
    ")" & vbCrLf &
    "" & vbCrLf &
    ")xall" & vbCrLf &
    "where source='grdcols'" & vbCrLf &
    "order by idcol" & vbCrLf &
    "" & vbCrLf &
    ")-1" & vbCrLf &
    "" & vbCrLf &
    "" & vbCrLf &
    ""
                ' The delete and its comparison run as one batch with up to 300 seconds allowed.
                mSql_command.ExecuteNonQuery()
            End Using

        Catch ex As Exception
            ' ex.ToString shows the whole exception, including its stack trace, rather than only
            ' the message.
            MsgBox(ex.ToString)
        End Try
    End Sub
End Class
