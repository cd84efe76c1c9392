Imports System.Data.SqlClient
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs one query and copies the first row's first numcol columns, as strings, into the
    ''' form-level array mseekrowdata. The array gets numcol + 1 slots, indexes 0 to numcol, and
    ''' only 0 to numcol - 1 are filled. For example, numcol = 3 gives four slots: slots 0 to 2 are
    ''' filled and slot 3 stays Nothing. With no rows every slot stays Nothing. Errors are logged
    ''' and shown but not rethrown, so callers see Nothing entries.
    ''' </summary>
    Public Sub seekdatarows(ByVal sql As String, ByVal numcol As Integer)
        Dim mint As Integer
        ' Clearing before ReDim Preserve throws away the previous call's values, so ReDim builds a
        ' fresh array and no stale data survives.
        mseekrowdata = Nothing
        ReDim Preserve mseekrowdata(numcol)
        Try
            ' The connection and command are created on first use and kept in form fields. Later
            ' calls reuse them and only swap CommandText, with a 300-second timeout.
            If IsNothing(cmdseekdatarows) Then
                Connseekdatarows = New SqlConnection(conectstr)
                Connseekdatarows.Open()
                cmdseekdatarows = Connseekdatarows.CreateCommand
                cmdseekdatarows.CommandTimeout = 300
            End If
            cmdseekdatarows.CommandText = sql
            ' The reader must be closed before this shared command runs again, because a
            ' connection normally allows only one open reader.
            Dim readerdatarows As SqlDataReader = cmdseekdatarows.ExecuteReader()
            If readerdatarows.HasRows Then
                ' Only the first row is read; any further rows are ignored.
                readerdatarows.Read()
                For mint = 0 To numcol - 1
                    ' ToString turns a DBNull column into an empty string, so NULLs arrive as "".
                    mseekrowdata(mint) = readerdatarows(mint).ToString
                Next
            End If
            readerdatarows.Close()
        Catch ex As Exception
            ' Errors are logged under the tag "seekdatarows" before being shown.
            savrerr("seekdatarows", ex.ToString)


            MsgBox(ex.Message & " " & ex.Source)
        End Try
    End Sub


    ''' <summary>
    ''' Inserts a value and returns the new key through mgetidvalue, read from the OUTPUT INSERTED
    ''' column aliased id. If the insert returns no row, a second pass runs a SELECT with the same
    ''' values to fetch an existing row's key. It uses a lazily created command kept in form fields.
    ''' </summary>
    Sub savenew(ByVal ttab As String, ByVal fld As String, ByVal flddata As String, ByVal fldid As String, ByVal fldiddata As String, ByVal fldid2 As String, ByVal fldiddata2 As String, ByVal madd As Boolean, ByVal Efld As String, ByVal Eflddata As String, ByVal mgetidfld As String, ByRef mgetidvalue As String)

        ' Blank or whitespace-only data leaves without touching the database or the caller's
        ' mgetidvalue.
        If Trim(flddata) = "" Then
            Exit Sub
        End If
        Try
            ' mitemp marks the pass: 1 builds an INSERT and 2 builds a lookup SELECT. The loop
            ' runs at most twice.
            Dim mitemp As Integer = 1
            Do
                If IsNothing(cmdsavenew) Then
                    Connsavenew = New SqlConnection(conectstr)
                    Connsavenew.Open()
                    cmdsavenew = Connsavenew.CreateCommand
                    cmdsavenew.CommandTimeout = 300
                End If
                ' The parameters are cleared every pass because the AddWithValue calls below would
                ' otherwise add @Eflddata, @idbranch and @idprogramitems twice on the second pass.
                cmdsavenew.Parameters.Clear()
                cmdsavenew.Parameters.Add("@flddata", SqlDbType.VarChar)
                ' The fexpdate path never declares @fldiddata, so it expects an empty fldiddata;
                ' the keyed branch below indexes that parameter by name.
                If fld <> "fexpdate" Then
                    cmdsavenew.Parameters.Add("@fldiddata", SqlDbType.VarChar)
                End If
                ' @fldiddata2 is declared only for the stor table, so a non-empty fldiddata2
                ' expects ttab to be stor.
                If ttab = "stor" Then
                    cmdsavenew.Parameters.Add("@fldiddata2", SqlDbType.VarChar)
                End If

                ' When fld is empty and is not fexpdate, @flddata keeps no value. The statements
                ' built for that case leave @flddata out.
                If fld = "fexpdate" Then
                    cmdsavenew.Parameters("@flddata").Value = flddata
                Else
                    If fld <> "" Then
                        cmdsavenew.Parameters("@flddata").Value = flddata
                    End If
                End If

                ' A non-empty fldiddata means the row is identified by two columns, fld and fldid,
                ' with an optional third, fldid2.
                If fldiddata <> "" Then
                    cmdsavenew.Parameters("@fldiddata").Value = fldiddata
                    If Efld = "" Then


                        If fldiddata2 <> "" Then
                            cmdsavenew.Parameters("@fldiddata2").Value = fldiddata2
                        End If

                        ' Example: ttab t, fld a, fldid b and mgetidfld k give "INSERT INTO t(a,b)
                        ' OUTPUT INSERTED.k As id values(@flddata,@fldiddata)".
                        If mitemp = 1 Then
                            cmdsavenew.CommandText = "INSERT INTO " & ttab & "(" & fld & "," & fldid & ") OUTPUT INSERTED." & mgetidfld & " As id values(@flddata,@fldiddata)"
                            ' With a second key this statement replaces the two-column one. An
                            ' empty fld is dropped from both the column list and the values,
                            ' giving "(b,c) ... values(@fldiddata,@fldiddata2)".
                            If fldiddata2 <> "" Then
                                cmdsavenew.CommandText = "INSERT INTO " & ttab & "(" & IIf(fld <> "", fld & ",", "") & fldid & "," & fldid2 & ") OUTPUT INSERTED." & mgetidfld & " As id values(" & IIf(fld <> "", "@flddata,", "") & "@fldiddata,@fldiddata2)"
                            End If
                        Else
                            ' On the second pass the same column values find the existing row's
                            ' key instead of inserting one.
                            cmdsavenew.CommandText = "Select " & mgetidfld & " As id from " & ttab & " where " & fld & "=@flddata And " & fldid & "=@fldiddata"
                            If fldiddata2 <> "" Then
                                cmdsavenew.CommandText = "Select " & mgetidfld & " As id from " & ttab & " where " & IIf(fld <> "", fld & "=@flddata And ", "") & fldid & "=@fldiddata And " & fldid2 & "=@fldiddata2"
                            End If
                        End If
                    End If
                    ' This block runs after the one above and overwrites its CommandText. With
                    ' Efld set, the fldiddata2 key is not used, and the extra column Efld is
                    ' written on insert.
                    If Efld <> "" Then
                        cmdsavenew.Parameters.AddWithValue("@Eflddata", Eflddata)
                        If mitemp = 1 Then
                            cmdsavenew.CommandText = "INSERT INTO " & ttab & "(" & fld & "," & fldid & "," & Efld & ") OUTPUT INSERTED." & mgetidfld & " As id values(@flddata,@fldiddata,@Eflddata)"
                        Else
                            cmdsavenew.CommandText = "Select " & mgetidfld & " As id from " & ttab & " where " & fld & "=@flddata And " & fldid & "=@fldiddata"
                        End If

                    End If

                Else
                    ' Without fldiddata the row is identified by fld alone.
                    If Efld = "" Then
                        If mitemp = 1 Then

                            ' For expdate the key column is filled explicitly, with identity
                            ' insert switched on in the same batch, and ttab and mgetidfld are
                            ' ignored. The new key is the current maximum plus 1: a maximum of 41
                            ' gives 42, and an empty table gives 1.
                            If fld = "fexpdate" Then
                                cmdsavenew.CommandText = "SET IDENTITY_INSERT expdate on;" &
                                "INSERT INTO expdate (fexpdate,idexpdate) OUTPUT INSERTED.idexpdate As id values(@flddata,(SELECT IIF(NOT MAX(idexpdate) IS NULL,MAX(idexpdate)+1,1) FROM expdate))"

                            Else
                                cmdsavenew.CommandText = "INSERT INTO " & ttab & "(" & fld & ") OUTPUT INSERTED." & mgetidfld & " As id values(@flddata)"
                            End If

                        Else
                            ' The lookup pass matches on fld only.
                            cmdsavenew.CommandText = "Select " & mgetidfld & " As id from " & ttab & " where " & fld & "=@flddata"
                        End If

                    End If
                    If Efld <> "" Then
                        ' As in the keyed branch, the extra column Efld replaces the plain insert
                        ' or lookup built just above.
                        cmdsavenew.Parameters.AddWithValue("@Eflddata", Eflddata)
                        If mitemp = 1 Then
                            cmdsavenew.CommandText = "INSERT INTO " & ttab & "(" & fld & "," & Efld & ") OUTPUT INSERTED." & mgetidfld & " As id values(@flddata,@Eflddata)"
                        Else
                            cmdsavenew.CommandText = "Select " & mgetidfld & " As id from " & ttab & " where " & fld & "=@flddata"
                        End If

                    End If

                End If

                ' On the first pass for stor, this replaces every statement built above. idstor
                ' becomes the maximum plus 1 within the same branch and program item, taken from
                ' the form's seek text boxes. For example, existing idstor values 1, 2 and 5 give
                ' 6, and the first row for that pair gets 1.
                If ttab = "stor" And mitemp = 1 Then
                    Dim mtemp As String = "INSERT INTO stor (fstor,idbranch, idprogramitems,idstor) OUTPUT INSERTED." & mgetidfld & " As id  values(@flddata,@idbranch, @idprogramitems,(Select IIF(Not MAX(idstor) Is NULL,MAX(idstor)+1,1) FROM stor where idprogramitems=@idprogramitems And idbranch=@idbranch))"
                    cmdsavenew.Parameters.AddWithValue("@idbranch", idbranchseek.Text)
                    cmdsavenew.Parameters.AddWithValue("@idprogramitems", idprogramitemsseek.Text)
                    cmdsavenew.CommandText = mtemp
                End If
                ' The value is reset before each execute so the test below sees "" when no row
                ' came back.
                mgetidvalue = ""
                Dim readerexec As SqlDataReader = cmdsavenew.ExecuteReader()
                If readerexec.HasRows Then
                    readerexec.Read()
                    ' Every statement aliases its key column as id, which is the name read here.
                    mgetidvalue = readerexec.Item("id")

                End If
                readerexec.Close()

                ' An empty result after the insert pass triggers the lookup pass. Any other
                ' outcome, including an empty lookup, ends the loop.
                If mitemp = 1 And mgetidvalue = "" Then
                    mitemp = 2
                Else
                    Exit Do
                End If

            Loop
        Catch ex As Exception
            ' On an error the message is shown and logged. mgetidvalue keeps whatever it held when
            ' the failure happened.
            MsgBox(ex.ToString)
            savrerr("savenew", ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Finds the first row of ttab matching flddata and writes its seekfldid column into the label
    ''' seeklblid. It opens a new connection on each call. The label is cleared first, so a miss or
    ''' an error leaves it empty.
    ''' </summary>
    Public Sub seekid(ByVal ttab As String, ByVal fld As String, ByVal flddata As String, ByVal fldid As String, ByVal fldiddata As String, ByVal seeklblid As Label, ByVal seekfldid As String, ByVal xtracond As String)
        seeklblid.Text = ""
        Dim connseekid As New SqlConnection(conectstr)
        Try
            Dim xtra As String
            ' The second key applies only when fldiddata is non-empty and the table is neither
            ' person nor stor. For those two tables fldiddata is ignored and the match uses fld
            ' alone.
            If fldiddata <> "" And ttab <> "person" And ttab <> "stor" Then
                xtra = " where " & fld & "=@flddata And " & fldid & "=@fldiddata "
            Else
                xtra = " where " & fld & "=@flddata "
            End If
            ' xtracond is appended directly after the where clause, so it must begin with a
            ' connector such as " And ..." or an Order By.
            xtra &= xtracond
            Dim cmdseekid As SqlCommand = New SqlCommand("Select * from " & ttab & xtra, connseekid)
            cmdseekid.Parameters.AddWithValue("@flddata", flddata)
            ' This uses the same condition as the where clause, so @fldiddata is added exactly
            ' when the SQL refers to it.
            If fldiddata <> "" And ttab <> "person" And ttab <> "stor" Then
                cmdseekid.Parameters.AddWithValue("@fldiddata", fldiddata)
            End If

            ' A newly created connection is closed at this point, so Open is what runs here.
            If connseekid.State = ConnectionState.Open Then
            Else
                connseekid.Open()
            End If

            cmdseekid.CommandTimeout = 120
            Dim readerseekrowdata As SqlDataReader = cmdseekid.ExecuteReader()
            If readerseekrowdata.HasRows Then
                readerseekrowdata.Read()
                ' seekfldid must name a column returned by Select *. An unknown name throws and is
                ' handled by the Catch.
                seeklblid.Text = readerseekrowdata(seekfldid).ToString
            End If
            readerseekrowdata.Close()
            ' The connection is closed and disposed on success. The error path only closes it.
            connseekid.Close()
            connseekid.Dispose()

        Catch ex As Exception
            connseekid.Close()
            MsgBox(ex.ToString)
            ' Errors are logged under the tag "myfunction".
            savrerr("myfunction", ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Returns column mfldseek of the first row in mtab where mfld matches mdatafld. The result is
    ''' "" on empty input, no match or an error. It uses a lazily created command kept in form
    ''' fields.
    ''' </summary>
    Public Function Getid(ByVal mtab As String, ByVal mfld As String, ByVal mdatafld As String, ByVal mshowmsg As Boolean, ByVal mfldseek As String, ByVal xtracond As String) As String
        Dim mtemp2 As String
        mtemp2 = ""
        ' Empty input returns "" without querying the database.
        If mdatafld = "" Then
            Getid = mtemp2
            Exit Function
        End If
        Try
            Dim xstr As String = " where " & mfld & "=@mdatafld"
            ' InStr returns a position, and any non-zero position counts as True. A column name
            ' containing "Date" is compared through format() against the text in mdatafld. This
            ' statement uses @Mformatdate, which this method never adds, so it must already exist
            ' in cmdgetid's parameters.
            If InStr(mfld, "Date") Then
                xstr = " where format(" & mfld & ",@Mformatdate)=@mdatafld" & xtracond
            Else
                ' In the non-date branch xtracond is appended only when it is non-empty. In the
                ' date branch it is always appended.
                If xtracond <> "" Then
                    xstr &= xtracond
                End If
            End If

            Dim Qfldid As String = ""


            Qfldid = "Select " & mfldseek & " from " & mtab & xstr

            ' @mdatafld is declared once, when the command is created, and later calls only set
            ' its value.
            If IsNothing(cmdgetid) Then
                Conngetid = New SqlConnection(conectstr)
                Conngetid.Open()
                cmdgetid = Conngetid.CreateCommand
                cmdgetid.CommandTimeout = 300
                cmdgetid.Parameters.Add("@mdatafld", SqlDbType.VarChar)
            End If

            cmdgetid.CommandText = Qfldid
            cmdgetid.Parameters("@mdatafld").Value = mdatafld


            Dim readerseekrowdata As SqlDataReader = cmdgetid.ExecuteReader()
            If readerseekrowdata.HasRows Then
                readerseekrowdata.Read()

                ' The column comes back as a string, and a NULL becomes "".
                mtemp2 = readerseekrowdata(mfldseek).ToString

            End If
            readerseekrowdata.Close()

        Catch ex As Exception
            MsgBox(ex.ToString)
            ' Errors are logged under the tag "myfunctiongetid", and "" is returned.
            savrerr("myfunctiongetid", ex.ToString)

        End Try
        Getid = mtemp2
    End Function
    ''' <summary>
    ''' Makes sure a maindet row exists for midfarz and reads back its iddet, then updates that row
    ''' from form-level values. It then adds up to three mainunits rows with unit ids 1, 2 and 3,
    ''' skipping any unit the item already has. The key is handed back through iddet only when
    ''' firetxtiddetchang is 1.
    ''' </summary>
    Public Sub insertintomain_det_units(ByVal midfarz As String, ByRef iddet As String, ByVal firetxtiddetchang As Integer,
                    ByVal moreunit As Integer, ByVal idbranch As String, ByVal munit1 As String, ByVal mbkg1 As Double, ByVal munit2 As String,
                    ByVal mbkg2 As Double, ByVal munit3 As String, ByVal mbkg3 As Double, ByVal idprogramitems As String, ByVal minputiddet As String,
                    ByVal mEunit1 As String, ByVal mEunit2 As String, ByVal mEunit3 As String)


        Try
            ' An empty midfarz leaves before any database work.
            If midfarz = "" Then
                Exit Sub
            End If
            ' @minputiddet is declared at creation only if the checkbox is ticked then. The check
            ' below adds it later if the box is ticked afterwards.
            If IsNothing(cmdinsertintomain) Then
                Conninsertintomain = New SqlConnection(conectstr)
                Conninsertintomain.Open()
                cmdinsertintomain = Conninsertintomain.CreateCommand
                cmdinsertintomain.CommandTimeout = 300
                cmdinsertintomain.Parameters.Add("@idfarz", SqlDbType.VarChar)
                If Me.chkenteriddet.Checked Then
                    cmdinsertintomain.Parameters.Add("@minputiddet", SqlDbType.VarChar)
                End If
            End If

            cmdinsertintomain.Parameters("@idfarz").Value = midfarz
            If Me.chkenteriddet.Checked Then
                If Not cmdinsertintomain.Parameters.Contains("@minputiddet") Then cmdinsertintomain.Parameters.Add("@minputiddet", SqlDbType.VarChar)
                cmdinsertintomain.Parameters("@minputiddet").Value = minputiddet
                ' With the checkbox ticked, the caller's minputiddet is written into the identity
                ' column, and the batch ends with identity insert switched off. Both variants
                ' insert only when no maindet row has this idfarz, so repeating a call adds
                ' nothing.
                cmdinsertintomain.CommandText = "
SET IDENTITY_INSERT dbo.maindet off
SET IDENTITY_INSERT dbo.maindet on
INSERT INTO maindet (iddet,idfarz) select @minputiddet,@idfarz where  not exists (SELECT idfarz FROM maindet where idfarz=@idfarz)
SET IDENTITY_INSERT dbo.maindet off
"
            Else
                cmdinsertintomain.CommandText = "INSERT INTO maindet (idfarz) select @idfarz where  not exists (SELECT idfarz FROM maindet where idfarz=@idfarz)"

            End If

            cmdinsertintomain.ExecuteNonQuery()

            Dim middet As String = ""
            Dim midunit As String = ""
            Dim mcodetype As String = ""
            Dim mcodeunit As String = ""
            ' middet is expected to come back holding the iddet of the maindet row for midfarz. If
            ' it is still empty, the update and the units are skipped.
            Getcodes("maindet", "idfarz", midfarz, False, middet, midunit, mcodetype, mcodeunit)
            If middet = "" Then
                Exit Sub
            End If

            Dim mchktrans As Boolean = False
            ' The row's key is appended to the SQL text. The @ names in the SET list are left to
            ' updatemaindet, which gets this statement together with the form-level G values.
            Dim updatemaindetsql As String = "Update maindet SET idcompany1=@idcompany1,idcompany2=@idcompany2,idcompany3=@idcompany3,fmodel=@fmodel,fnumdim=@fnumdim,fnum=@fnum,fdep=@fdep,fwid=@fwid,fhig=@fhig,fdarb=@fdarb,fprnum=@fprnum,fratpr_r1=@fratpr_r1,fratpr_r2=@fratpr_r2,fratpr_r3=@fratpr_r3,fratpr_r4=@fratpr_r4,fratpr_r5=@fratpr_r5,frat_gomhor=@frat_gomhor,frat_mandob=@frat_mandob,fpr_byqu_s=@fpr_byqu_s,fservice=@fservice,fchkrased=@fchkrased,ftaxp=@ftaxp,fexpdate=@fexpdate,fpr_spolicy=@fpr_spolicy,fpr_rpolicy=@fpr_rpolicy,fcalcpr_rfromfirst=@fcalcpr_rfromfirst,fqu_tow=@fqu_tow,fser=@fser,fvis=@fvis,falarm_s=@falarm_s,ftxtalarm_s=@ftxtalarm_s,falarm_w=@falarm_w,ftxtalarm_w=@ftxtalarm_w,fpdis_w=@fpdis_w,fprcent_w=@fprcent_w,fefect_w=@fefect_w,fpdis_s1=@fpdis_s1,fpdis_s2=@fpdis_s2,fpdis_s3=@fpdis_s3,fpdis_s4=@fpdis_s4,fpdis_s5=@fpdis_s5,fprcent_s=@fprcent_s,fefect_s=@fefect_s,fpotherdis_w=@fpotherdis_w,fpotherdis_s=@fpotherdis_s,fnote=@fnote,fshowpr_sd_s=@fshowpr_sd_s, fshowpdis_s=@fshowpdis_s, fshowpotherdis_s=@fshowpotherdis_s, fshowpr_sd_w=@fshowpr_sd_w, fshowpdis_w=@fshowpdis_w, fshowpotherdis_w=@fshowpotherdis_w, fshowtaxp=@fshowtaxp,fbounsforqu_s=@fbounsforqu_s where iddet=" & middet


            updatemaindet(updatemaindetsql, "", Gidpersonnew, Gidpersonnew2, Gidpersonnew3, "", "",
                       Gfmodel, Gnumdim, Gnum, Gdep, Gwid, Ghig, Gdarb, "",
                        Gratpr_r1, Gratpr_r2, Gratpr_r3, Gratpr_r4, Gratpr_r5, Grat_gomhor, Grat_mandob,
                        Gfqunit1_max, Gfqunit1_min, False, Gservice, Gchkrased, Gtaxp,
                        Gexpdate, Gpr_spolicy, Gpr_rpolicy, False, Gqu_tow, mchktrans, False, Galarm_s, Gftxtalarm_s,
                   Galarm_w, "", Gpdis_w, "%", Gefect_w, Gpdis_s1, Gpdis_s2, Gpdis_s3, Gpdis_s4,
                         Gpdis_s5, "%", Gefect_s, Gpotherdis_w, Gpotherdis_s, Gfnote, Gshowpr_sd_s, Gshowpdis_s,
                         Gshowpotherdis_s, Gshowpr_sd_w, Gshowpdis_w, Gshowpotherdis_w, Gshowtaxp, False,
                         idbranch, middet, idprogramitems)

            ' A second shared command is used for the units. All of its parameters are declared
            ' once, and later calls only assign values.
            If IsNothing(cmdinsertintomain2) Then
                Conninsertintomain2 = New SqlConnection(conectstr)
                Conninsertintomain2.Open()
                cmdinsertintomain2 = Conninsertintomain2.CreateCommand
                cmdinsertintomain2.CommandTimeout = 300
                cmdinsertintomain2.Parameters.Add("@iddet", SqlDbType.VarChar)
                cmdinsertintomain2.Parameters.Add("@idprogramitems", SqlDbType.VarChar)
                cmdinsertintomain2.Parameters.Add("@idunit", SqlDbType.VarChar)
                cmdinsertintomain2.Parameters.Add("@funit", SqlDbType.VarChar)
                cmdinsertintomain2.Parameters.Add("@fEunit", SqlDbType.VarChar)

                cmdinsertintomain2.Parameters.Add("@mpr_r1un1", SqlDbType.VarChar)
                cmdinsertintomain2.Parameters.Add("@mpr_r2un1", SqlDbType.VarChar)
                cmdinsertintomain2.Parameters.Add("@mpr_r3un1", SqlDbType.VarChar)
                cmdinsertintomain2.Parameters.Add("@mpr_r4un1", SqlDbType.VarChar)
                cmdinsertintomain2.Parameters.Add("@mpr_r5un1", SqlDbType.VarChar)
                cmdinsertintomain2.Parameters.Add("@mpr_marketun1", SqlDbType.VarChar)
                cmdinsertintomain2.Parameters.Add("@fbkg", SqlDbType.VarChar)
                cmdinsertintomain2.Parameters.Add("@idunit2", SqlDbType.VarChar)
                cmdinsertintomain2.Parameters.Add("@funit2", SqlDbType.VarChar)
                cmdinsertintomain2.Parameters.Add("@fEunit2", SqlDbType.VarChar)

                cmdinsertintomain2.Parameters.Add("@mpr_r1un2", SqlDbType.VarChar)
                cmdinsertintomain2.Parameters.Add("@mpr_r2un2", SqlDbType.VarChar)
                cmdinsertintomain2.Parameters.Add("@mpr_r3un2", SqlDbType.VarChar)
                cmdinsertintomain2.Parameters.Add("@mpr_r4un2", SqlDbType.VarChar)
                cmdinsertintomain2.Parameters.Add("@mpr_r5un2", SqlDbType.VarChar)
                cmdinsertintomain2.Parameters.Add("@mpr_marketun2", SqlDbType.VarChar)
                cmdinsertintomain2.Parameters.Add("@fbkg2", SqlDbType.VarChar)
                cmdinsertintomain2.Parameters.Add("@idunit3", SqlDbType.VarChar)
                cmdinsertintomain2.Parameters.Add("@funit3", SqlDbType.VarChar)
                cmdinsertintomain2.Parameters.Add("@fEunit3", SqlDbType.VarChar)
                cmdinsertintomain2.Parameters.Add("@mpr_r1un3", SqlDbType.VarChar)
                cmdinsertintomain2.Parameters.Add("@mpr_r2un3", SqlDbType.VarChar)
                cmdinsertintomain2.Parameters.Add("@mpr_r3un3", SqlDbType.VarChar)
                cmdinsertintomain2.Parameters.Add("@mpr_r4un3", SqlDbType.VarChar)
                cmdinsertintomain2.Parameters.Add("@mpr_r5un3", SqlDbType.VarChar)
                cmdinsertintomain2.Parameters.Add("@mpr_marketun3", SqlDbType.VarChar)
                cmdinsertintomain2.Parameters.Add("@fbkg3", SqlDbType.VarChar)


            End If
            ' Each selected row is inserted only when the pair of iddet and idunit is absent. The
            ' select list follows the column order, where fpr_market comes before fpr_r4.
            Dim xxcommand As String = "INSERT INTO mainunits (iddet,idunit,funit,fEunit,fbkg,fpr_r1,fpr_r2,fpr_r3,fpr_market,fpr_r4,fpr_r5) 
                                                             select @iddet,@idunit,@funit,@fEunit,@fbkg,@mpr_r1un1,@mpr_r2un1,@mpr_r3un1,@mpr_marketun1,@mpr_r4un1,@mpr_r5un1 where  not exists (SELECT iddet,idunit FROM mainunits where iddet=@iddet and idunit=@idunit)"
            ' moreunit 1 inserts unit 1 only, 2 inserts units 1 and 2, and 3 or more inserts all
            ' three. Values for units 2 and 3 are still assigned below when their rows are not in
            ' the SQL.
            If moreunit > 1 Then
                xxcommand &= " UNION ALL Select @iddet,@idunit2,@funit2,@fEunit2,@fbkg2,@mpr_r1un2,@mpr_r2un2,@mpr_r3un2,@mpr_marketun2,@mpr_r4un2,@mpr_r5un2  where  Not exists (Select iddet, idunit FROM mainunits where iddet=@iddet And idunit=@idunit2)"
            End If
            If moreunit > 2 Then
                xxcommand &= " UNION ALL Select @iddet,@idunit3,@funit3,@fEunit3,@fbkg3,@mpr_r1un3,@mpr_r2un3,@mpr_r3un3,@mpr_marketun3,@mpr_r4un3,@mpr_r5un3  where  Not exists (Select iddet, idunit FROM mainunits where iddet=@iddet And idunit=@idunit3)"
            End If

            cmdinsertintomain2.CommandText = xxcommand

            cmdinsertintomain2.Parameters("@iddet").Value = middet
            cmdinsertintomain2.Parameters("@idprogramitems").Value = idprogramitems
            ' The unit ids are the fixed strings "1", "2" and "3", and they match the row order of
            ' the UNION.
            cmdinsertintomain2.Parameters("@idunit").Value = "1"
            cmdinsertintomain2.Parameters("@funit").Value = munit1
            cmdinsertintomain2.Parameters("@fEunit").Value = mEunit1

            ' The prices come from form-level fields rather than from the method's arguments.
            cmdinsertintomain2.Parameters("@mpr_r1un1").Value = mpr_r1un1
            cmdinsertintomain2.Parameters("@mpr_r2un1").Value = mpr_r2un1
            cmdinsertintomain2.Parameters("@mpr_r3un1").Value = mpr_r3un1
            cmdinsertintomain2.Parameters("@mpr_r4un1").Value = mpr_r4un1
            cmdinsertintomain2.Parameters("@mpr_r5un1").Value = mpr_r5un1
            cmdinsertintomain2.Parameters("@mpr_marketun1").Value = mpr_marketun1
            ' A zero factor is stored as 1, so mbkg1 = 0 writes 1 and mbkg1 = 12 writes 12.
            If mbkg1 <> 0 Then
                cmdinsertintomain2.Parameters("@fbkg").Value = mbkg1
            Else
                cmdinsertintomain2.Parameters("@fbkg").Value = 1
            End If
            cmdinsertintomain2.Parameters("@idunit2").Value = "2"
            cmdinsertintomain2.Parameters("@funit2").Value = munit2
            cmdinsertintomain2.Parameters("@fEunit2").Value = mEunit2
            cmdinsertintomain2.Parameters("@mpr_r1un2").Value = mpr_r1un2
            cmdinsertintomain2.Parameters("@mpr_r2un2").Value = mpr_r2un2
            cmdinsertintomain2.Parameters("@mpr_r3un2").Value = mpr_r3un2
            cmdinsertintomain2.Parameters("@mpr_r4un2").Value = mpr_r4un2
            cmdinsertintomain2.Parameters("@mpr_r5un2").Value = mpr_r5un2
            cmdinsertintomain2.Parameters("@mpr_marketun2").Value = mpr_marketun2
            ' The same rule applies to unit 2: a zero factor becomes 1.
            If mbkg2 <> 0 Then
                cmdinsertintomain2.Parameters("@fbkg2").Value = mbkg2
            Else
                cmdinsertintomain2.Parameters("@fbkg2").Value = 1
            End If
            cmdinsertintomain2.Parameters("@idunit3").Value = "3"
            cmdinsertintomain2.Parameters("@funit3").Value = munit3
            cmdinsertintomain2.Parameters("@fEunit3").Value = mEunit3

            cmdinsertintomain2.Parameters("@mpr_r1un3").Value = mpr_r1un3
            cmdinsertintomain2.Parameters("@mpr_r3un3").Value = mpr_r3un3
            cmdinsertintomain2.Parameters("@mpr_r2un3").Value = mpr_r2un3
            cmdinsertintomain2.Parameters("@mpr_r4un3").Value = mpr_r4un3
            cmdinsertintomain2.Parameters("@mpr_r5un3").Value = mpr_r5un3
            cmdinsertintomain2.Parameters("@mpr_marketun3").Value = mpr_marketun3
            ' The same rule applies to unit 3: a zero factor becomes 1.
            If mbkg3 <> 0 Then
                cmdinsertintomain2.Parameters("@fbkg3").Value = mbkg3
            Else
                cmdinsertintomain2.Parameters("@fbkg3").Value = 1
            End If

            cmdinsertintomain2.ExecuteNonQuery()
            ' iddet is ByRef, and it changes only when the flag is 1; otherwise the caller's value
            ' is left as it was.
            If firetxtiddetchang = 1 Then
                iddet = middet
            End If

        Catch ex As Exception
            ' Errors are logged under the tag "opt_insertintomain_det_units" and then shown.
            savrerr("opt_insertintomain_det_units", ex.ToString)
            MsgBox(ex.Message & " " & ex.Source)
        End Try
    End Sub
End Class
