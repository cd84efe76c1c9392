' Imports opening balances of persons from an Excel sheet into one journal entry and its detail
' rows, and holds several maintenance handlers on the same form. The import checks the chosen
' branch and activity and finds a customer kind and a person group. It then reads the sheet
' through OLE DB and, inside a single SQL transaction, inserts one accked header and one dbcr row
' per usable sheet row, creating missing persons on the way. Lookups go through seekdatarows,
' whose row is read from the shared mseekrowdata and cleared after each use, and errors are
' appended to text files by savrerr. The other handlers reveal hidden buttons, add and stamp a
' version column, run a schema script, detach a database on close and prune grid column rows.
Imports System.Data.SqlClient
Imports System.IO
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Copies the second column of the selected row into idstorseek; clearing it first means that
    ''' with no selection the id stays empty.
    ''' </summary>
    Private Sub cmbstorseek_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbstorseek.SelectedIndexChanged
        idstorseek.Text = ""
        If cmbstorseek.SelectedIndex <> -1 Then idstorseek.Text = cmbstorseek.SelectedItem(1)
    End Sub
    ''' <summary>
    ''' Same pattern for the currency, also keeping column 3 of the selected row in the combo's Tag;
    ''' with no selection the Tag keeps its previous value.
    ''' </summary>
    Private Sub Cmbcurrancyseek_SelectedIndexChanged(sender As Object, e As EventArgs) Handles Cmbcurrancyseek.SelectedIndexChanged
        idcurrancyseek.Text = ""
        If Cmbcurrancyseek.SelectedIndex <> -1 Then
            idcurrancyseek.Text = Cmbcurrancyseek.SelectedItem(1)
            Cmbcurrancyseek.Tag = Cmbcurrancyseek.SelectedItem(3)
        End If
    End Sub
    ''' <summary>
    ''' Requires a chosen activity and branch first, since both ids are concatenated into every
    ''' lookup below and stored on every inserted row.
    ''' </summary>
    Private Sub btndbcr_Click(sender As Object, e As EventArgs) Handles btndbcr.Click
        If idprogramitemsseek.Text = "" Then
            MsgBox("اختار النشاط")
            cmbprogramitemsseek.Focus()
            Exit Sub
        End If
        If idbranchseek.Text = "" Then
            MsgBox("اختار الفرع")
            cmbbranchseek.Focus()
            Exit Sub
        End If
        ' trycount limits the retry: after a first "Failure creating file" error the sheet is
        ' reopened once more through the ACE provider, and a second failure is not retried.
        Dim trycount As Integer = 0
        Dim fperson As String = ""
        Dim idperson As String = ""
        Dim OpenFileDialog1 As New OpenFileDialog()
        Dim filepath1 As String
        Dim gidkindperson As String = ""
        Dim gidgroupperson As String = ""
        Try
            Dim loopquestion As Integer = 1
            ' Finds the kind named as customer for this branch and activity; its id is column 1 of
            ' the returned row, and mseekrowdata is cleared so a later lookup cannot read this row
            ' again.
            seekdatarows(gmysqlkindperson & " where fkindperson='عميل' and idbranch=" & idbranchseek.Text & " and idprogramitems=" & idprogramitemsseek.Text, 2)
            If Not IsNothing(mseekrowdata) Then
                If Not IsDBNull(mseekrowdata(1)) Then
                    gidkindperson = mseekrowdata(1)
                End If
                mseekrowdata = Nothing
            End If
            ' Same lookup for the person group, ordered by idgroupperson; the id is taken from
            ' column 1 of the row left in mseekrowdata.
            seekdatarows(gmysqlgroupperson & " where idbranch=" & idbranchseek.Text & " and idprogramitems=" & idprogramitemsseek.Text & " order by idgroupperson ", 2)
            If Not IsNothing(mseekrowdata) Then
                If Not IsDBNull(mseekrowdata(1)) Then
                    gidgroupperson = mseekrowdata(1)
                End If
                mseekrowdata = Nothing
            End If
            ' These three checks stop before any file dialog opens, because new persons created
            ' below need the user, the group and the kind.
            If Giduser = "" Then
                MsgBox("قم باضافة مستخدم جديد من الخيارات لهذا الفرع")
                Exit Sub
            End If
            If gidgroupperson = "" Then
                MsgBox("قم باضافة مجموعة جديدة للاشخاص لهذا الفرع")
                Exit Sub
            End If
            If gidkindperson = "" Then
                MsgBox("قم باضافة تصنيف جديد للاشخاص باسم عميل وكذلك مورد لهذا الفرع")
                Exit Sub
            End If
            With OpenFileDialog1
                .Filter = "Excel files(*.xls)|*.xls|files(*.xlsx)|*.xlsx|All files (*.*)|*.*"
                .FilterIndex = 1
                .Title = "Import data from Excel file"
            End With
            If OpenFileDialog1.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
' Retry point; on the second pass trycount is 1, so even an .xls file skips the Jet branch and is
' opened through ACE.
opensheet:
                filepath1 = OpenFileDialog1.FileName

                Dim ocn As System.Data.OleDb.OleDbConnection
                ' A .xls file on the first try uses Jet with Excel 8.0; .xlsx, other files and any
                ' retry use ACE with Excel 12.0. HDR=Yes takes the first sheet row as column
                ' names, and IMEX=1 reads mixed columns as text.
                If System.IO.Path.GetExtension(filepath1).ToUpper = ".XLS" And trycount = 0 Then
                    ocn = New System.Data.OleDb.OleDbConnection("provider=Microsoft.Jet.OLEDB.4.0;data source='" & filepath1 & _
                        "';Extended Properties='Excel 8.0; HDR=Yes; IMEX=1'")
                Else
                    ocn = New System.Data.OleDb.OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;data source='" & filepath1 & _
                     "';Extended Properties='Excel 12.0; HDR=Yes; IMEX=1'")
                End If
                ' The where 1=0 query returns no rows, so this fill yields only the column names
                ' needed for the header check.
                Dim oda As New System.Data.OleDb.OleDbDataAdapter("select * from [Sheet1$] where 1=0 ", ocn)
                oda.TableMappings.Add("Table", "Test")
                Dim dsxcel As DataTable = New DataTable()
                Try
                    oda.Fill(dsxcel)
                Catch ex As Exception When InStr(ex.ToString, "Failure creating file") > 0 And trycount = 0
                    trycount = 1
                    GoTo opensheet
                End Try
                Dim fldcolumn As Boolean = True
                ' Columns are checked by position and compared case-insensitively. The loop reads
                ' them by the same positions, those of enum_dbcr. A sheet with fewer than five
                ' columns throws here and reaches the outer Catch.
                If LCase(dsxcel.Columns(enum_dbcr.autono).ColumnName) <> "autono" Then fldcolumn = False
                If LCase(dsxcel.Columns(enum_dbcr.famount).ColumnName) <> "kst" Then fldcolumn = False
                If LCase(dsxcel.Columns(enum_dbcr.fperson).ColumnName) <> "to" Then fldcolumn = False
                If LCase(dsxcel.Columns(enum_dbcr.fdate).ColumnName) <> "da_s" Then fldcolumn = False
                If LCase(dsxcel.Columns(enum_dbcr.fnote).ColumnName) <> "kind" Then fldcolumn = False
                If fldcolumn = False Then
                    MsgBox("اعمدة جدول الاكسل غير مطابقة مع النماذج القياسى")
                    Exit Sub
                End If
                Dim famount As Double = 0
                Dim fdbcr As String = ""
                Dim fdate As String = ""
                Dim fnote As String = ""
                ' A second adapter reads every row of Sheet1 into ds, which the loop below walks
                ' in sheet order.
                oda = New System.Data.OleDb.OleDbDataAdapter("select * from [Sheet1$]", ocn)
                oda.TableMappings.Add("Table", "Test")
                Dim ds As New DataSet()
                oda.Fill(ds)
                Using conn As SqlConnection = New SqlConnection(conectstr)
                    conn.Open()
                    Dim command As SqlCommand
                    Dim transaction As SqlTransaction
                    command = conn.CreateCommand()
                    command.CommandTimeout = 300
                    ' Every insert below shares this transaction, so the header and its detail
                    ' rows are committed together or rolled back together.
                    transaction = conn.BeginTransaction("SampleTransaction")
                    Try
                        command.Connection = conn
                        command.Transaction = transaction
                        Dim mcomdest As String = ""
                        ' loopstep marks the first kept row: only then are the shared parameters
                        ' added and the header inserted, and later rows just change the per-row
                        ' values.
                        Dim loopstep As Integer = 1
                        For Each r As DataRow In ds.Tables(0).Rows
                            ' All row values are reset here, so a blank cell never inherits the
                            ' previous row's value.
                            fperson = ""
                            Gidpersonnew = ""
                            famount = 0
                            fdbcr = "1"
                            fdate = ""
                            fnote = ""
                            If Not IsDBNull(r(enum_dbcr.fperson)) Then
                                fperson = r(enum_dbcr.fperson).ToString
                            End If
                            If Not IsDBNull(r(enum_dbcr.fdate)) Then
                                fdate = r(enum_dbcr.fdate).ToString
                            End If
                            If Not IsDBNull(r(enum_dbcr.fnote)) Then
                                fnote = r(enum_dbcr.fnote).ToString
                            End If
                            If Not IsDBNull(r(enum_dbcr.famount)) Then
                                ' An amount that does not parse leaves famount at 0, so the row is
                                ' skipped below.
                                Decimal.TryParse(r(enum_dbcr.famount), famount)
                            End If
                            ' A negative amount flips the sign flag and is stored as a positive
                            ' value: -250 gives fdbcr "-1" and famount 250, while 250 keeps fdbcr
                            ' "1".
                            If famount < 0 Then
                                fdbcr = "-1"
                                famount = Math.Abs(famount)
                            End If
                            ' Rows lacking a person name or a date, or with a zero amount, are
                            ' skipped before anything is written, so such a row never becomes the
                            ' one that creates the header.
                            If fperson = "" Or fdate = "" Or famount = 0 Then Continue For
                            If loopstep = 1 Then
                                command.Parameters.AddWithValue("@iduser", Giduser)
                                command.Parameters.AddWithValue("@dateentry", Now)
                                command.Parameters.AddWithValue("@idbranch", idbranchseek.Text)
                                command.Parameters.AddWithValue("@idprogramitems", idprogramitemsseek.Text)
                                ' @fdate is set once from the first kept row, so the header and
                                ' every detail row carry that date; if it is not a valid date,
                                ' everything is rolled back and the import stops.
                                If Not IsDate(fdate) Then
                                    transaction.Rollback()
                                    txtmsg.Text = "التاريخ غير صحيح fdate"
                                    Exit Sub
                                Else
                                    Dim mfdate As Date = Convert.ToDateTime(fdate)
                                    command.Parameters.AddWithValue("@fdate", mfdate)
                                End If
                                Dim idaccked As Long = 0
                                command.Parameters.AddWithValue("@facckedcode", "")
                                command.Parameters.AddWithValue("@faccked", " قيد افتتاحى ارصدة الاشخاص والجهات")
                                command.Parameters.AddWithValue("@facckedshort", " قيد افتتاحى ارصدة الاشخاص والجهات")
                                command.Parameters.AddWithValue("@fld", "dbcr")
                                command.Parameters.AddWithValue("@autoked", TriState.True)
                                ' The new idaccked is the highest existing one for this branch and
                                ' activity plus one, or 1 when there is none; with a highest of 41
                                ' the header gets 42. OUTPUT returns it so the detail rows can
                                ' reference it.
                                command.CommandText = "INSERT INTO accked (idbranch,idprogramitems,idaccked,facckedcode,fdate,faccked,facckedmanual,facckedshort,fld,autoked,iduser,dateentry) OUTPUT INSERTED.idaccked values (@idbranch,@idprogramitems,(SELECT IIF(NOT MAX(idaccked) IS NULL,MAX(idaccked)+1,1) FROM accked where idprogramitems=@idprogramitems AND idbranch=@idbranch),@facckedcode,@fdate,@faccked,@faccked,@facckedshort,@fld,@autoked,@iduser,@dateentry)"
                                Dim reader1 As SqlDataReader = command.ExecuteReader()
                                ' The returned id becomes @idaccked for all detail rows; if no row
                                ' comes back, the transaction is rolled back and nothing is
                                ' imported.
                                If reader1.HasRows Then
                                    reader1.Read()
                                    idaccked = reader1("idaccked")
                                    command.Parameters.AddWithValue("@idaccked", idaccked)
                                    reader1.Close()
                                Else
                                    reader1.Close()
                                    transaction.Rollback()
                                    txtmsg.Text = "لم يتم تسجيل قيد"
                                    idaccked = 0
                                    Exit Sub
                                End If
                                ' Per-row parameters are declared once with their types and filled
                                ' for each row below; the cost center is null, the currency comes
                                ' from idcurrancyseek and its rate is fixed at 1.
                                command.Parameters.Add("@idpersonaccount", SqlDbType.BigInt)
                                command.Parameters.Add("@idperson", SqlDbType.BigInt)
                                command.Parameters.Add("@famount", SqlDbType.Float)
                                command.Parameters.Add("@fdbcr", SqlDbType.Int)
                                command.Parameters.Add("@fnote", SqlDbType.VarChar)
                                command.Parameters.AddWithValue("@idcentercost", DBNull.Value)
                                command.Parameters.AddWithValue("@idcurrancydbcr", idcurrancyseek.Text)
                                command.Parameters.AddWithValue("@fprcurrancydbcr", 1)

                            End If
                            loopstep = 2

                            ' By this point gidgroupperson and gidkindperson are both non-empty,
                            ' so the person lookup runs for every kept row.
                            If gidgroupperson <> "" Or gidkindperson <> "" Or Trim(fperson) <> "" Then
                                'seek person exist or no
                                idperson = ""
                                ' Looks up the person by exact name within this branch and
                                ' activity; single quotes in the name are doubled so the string
                                ' literal stays closed.
                                seekdatarows("Select fperson,idperson from person  where fperson='" & fperson.Replace("'", "''") & "' and idbranch=" & idbranchseek.Text & " and idprogramitems=" & idprogramitemsseek.Text, 2)
                                If Not IsNothing(mseekrowdata) Then
                                    If Not IsDBNull(mseekrowdata(1)) Then
                                        idperson = mseekrowdata(1)
                                        Gidpersonnew = mseekrowdata(1)
                                    End If
                                    mseekrowdata = Nothing
                                End If

                                ' A name that is not found is created through addeditperson with
                                ' the group and kind found at the start, and the returned value is
                                ' used as the person id.
                                If idperson = "" And Trim(fperson) <> "" Then
                                    Gidpersonnew = addeditperson(txtmsg, Me, gidgroupperson, "", "", "", "", "", "", "", "", gidkindperson, "", Trim(fperson),
                                        "", "", "", "", "", "", "", "", "", "", 0,
                                        False, False, False, False, False, False, False, "", 0, 0,
                                        "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "",
                                        False, False, "", "", False, "", False, "", "", "", "", Nothing,
                                        idbranchseek.Text, idprogramitemsseek.Text, "", "", "", "")
                                End If
                            End If
                            mcomdest = "INSERT INTO dbcr (idcentercost,idaccked,idpersonaccount,idperson,idbranch,idprogramitems,idcurrancydbcr,famount, fdbcr, fdate, fprcurrancydbcr, fnote,iduser,dateentry) values (@idcentercost,@idaccked,@idpersonaccount,@idperson,@idbranch,@idprogramitems,@idcurrancydbcr, @famount, @fdbcr, @fdate, @fprcurrancydbcr, @fnote,@iduser,@dateentry)"
                            command.CommandText = mcomdest
                            ' The sign flag picks the account: a positive amount books account 1,
                            ' and a negative one, such as -250, books account 5.
                            If fdbcr = 1 Then
                                command.Parameters("@idpersonaccount").Value = 1
                            Else
                                command.Parameters("@idpersonaccount").Value = 5
                            End If
                            ' Without a numeric person id the row is reported by name and skipped,
                            ' and the loop goes on with the remaining rows.
                            If Not IsNumeric(Gidpersonnew) Then
                                MsgBox("لم يسجل " & _
                                       fperson)
                                Continue For
                            End If

                            command.Parameters("@idperson").Value = Gidpersonnew
                            command.Parameters("@famount").Value = famount
                            command.Parameters("@fdbcr").Value = fdbcr
                            command.Parameters("@fnote").Value = fnote
                            command.ExecuteNonQuery()
                        Next
                        ' Commits once, after the last row, so every inserted dbcr row and the
                        ' header become visible together.
                        transaction.Commit()
                        MsgBox("تمت العملية بنجاح")
                    Catch ex As Exception
                        ' Any error during the inserts rolls back the whole import, then logs the
                        ' full exception and shows its message.
                        Try
                            transaction.Rollback()
                            savrerr("btndbcr", ex.ToString)
                            MsgBox(ex.Message & " " & ex.Source)
                        Catch ex2 As Exception
                            ' Reached only when the rollback itself throws; if the original error
                            ' was the file-creation failure on the first try, control goes back to
                            ' opensheet.
                            If InStr(ex.ToString, "Failure creating file") > 0 And trycount = 0 Then
                                trycount = 1
                                GoTo opensheet
                            End If
                            savrerr("btndbcr2", ex2.ToString)
                            MsgBox(ex2.Message & " " & ex2.Source)
                        End Try
                    End Try
                End Using

                ocn.Close()
            End If


        Catch ex As Exception
            ' The outer handler also catches errors from the header check, the dialog and the
            ' sheet reads, which happen outside the transaction.
            savrerr("btndbcr", ex.ToString)
            MessageBox.Show(ex.ToString)
        End Try

    End Sub
    ''' <summary>
    ''' Appends the text to a file under c:\logs, creating the folder first. The name is the tag
    ''' followed by day_month_year and hour_minute without zero padding, so a call at 9:05 ends in
    ''' "9_5.txt", and calls with the same tag in the same minute share one file.
    ''' </summary>
    Sub savrerr(mfrm As String, merrtxt As String)


        If Not Directory.Exists("c:\logs") Then
            Directory.CreateDirectory("c:\logs")
        End If
        File.AppendAllText("c:\logs\" & mfrm & " " & Date.Now.Day.ToString + "_" + Date.Now.Month.ToString + "_" + Date.Now.Year.ToString + " " + Date.Now.Hour.ToString + "_" + Date.Now.Minute.ToString & ".txt", String.Format("{0}{1}", Environment.NewLine, merrtxt))
    End Sub
    Private Sub txtalah_TextChanged(sender As Object, e As EventArgs) Handles txtalah.TextChanged
        ' Typing one of four fixed words reveals the maintenance buttons and hides btncert; any
        ' other text leaves the form unchanged.
        If txtalah.Text = "alah" Or txtalah.Text = "شمشا" Or txtalah.Text = "الله" Or txtalah.Text = "hggi" Then
            btncert.Visible = False
            btnimportfromexcel.Visible = True
            btnupdatemaindetbranch.Visible = True
            btnmainitemtomanfforms.Visible = True
            btngard.Visible = True
            Btnperson.Visible = True
            btndbcr.Visible = True
            btnchek.Visible = True
            btndbdueamana.Visible = True
            ' From here on, a failing statement is skipped, so the ALTER below fails quietly when
            ' the column already exists and the handler carries on.
            On Error Resume Next
            Dim lconn1 As New SqlConnection(conectstr)
            lconn1.Open()
            Dim command As SqlCommand
            command = lconn1.CreateCommand()
            command.CommandTimeout = 300
            command.Connection = lconn1
            ' USE switches this connection to the database chosen in cmbdata; closing brackets in
            ' its name are doubled so it stays one bracketed name.
            command.CommandText = "USE [" & cmbdata.Text.Replace("]", "]]") & "];   
        ALTER TABLE program ADD [numupdatedversion] [int] NULL"
            command.ExecuteNonQuery()
            ' The update is refused only when the stored version is above the label's version: a
            ' stored 12 against a label of 10 stops, while a stored 0 or no stored value lets it
            ' proceed.
            If chkautoupdate.Checked Then
                Dim mcurrantversion As Integer = lblnumupdatedversion.Text
                Dim mdbversion As Integer = 0
                seekdatarows("select top 1 numupdatedversion from program where not numupdatedversion is null ", 1)
                If Not IsNothing(mseekrowdata) Then
                    If Not IsDBNull(mseekrowdata(0)) Then
                        mdbversion = mseekrowdata(0)
                    End If
                    mseekrowdata = Nothing
                End If
                If mdbversion <> 0 Then
                    If (mdbversion > mcurrantversion) Then
                        MsgBox("Current version " & mdbversion & " is newer than the version to be updated " & mcurrantversion)
                        MsgBox("Update not complete")
                        lconn1.Close()
                        Exit Sub
                    End If
                End If
                ' Runs the structure script and then the btnrun handler before the version is
                ' recorded.
                Call btncreate_Click(Nothing, Nothing)
                Call btnrun_Click(Nothing, Nothing)

                command.CommandText = "USE [" & cmbdata.Text.Replace("]", "]]") & "];   
        update program set numupdatedversion=@numupdatedversion  "
                ' The label text is put straight into the statement in place of the parameter
                ' name, so every program row gets that number.
                command.CommandText = command.CommandText.Replace("@numupdatedversion", lblnumupdatedversion.Text)
                command.ExecuteNonQuery()

            End If
            lconn1.Close()

        End If
    End Sub
    Private Sub btncreate_Click(sender As Object, e As EventArgs) Handles btncreate.Click
        ' Runs the batches of structure.sql (beside the exe, separated by lines GO) one by one on
        ' the chosen database. A batch whose table is already there fails and is skipped.
        On Error Resume Next
        Dim lconn1 As New SqlConnection(conectstr)
        lconn1.Open()
        Dim command As SqlCommand
        command = lconn1.CreateCommand()
        command.CommandTimeout = 300
        command.Connection = lconn1
        ' Later batches run on this same connection, so they apply to the database selected here.
        command.CommandText = "USE [" & cmbdata.Text.Replace("]", "]]") & "]"
        command.ExecuteNonQuery()
        ' The split uses multiline mode, so GO must stand alone on its line, in any letter case,
        ' to separate batches.
        For Each mbatch As String In Regex.Split(File.ReadAllText(Path.Combine(Path.GetDirectoryName(GetType(Form1).Assembly.Location), "structure.sql")), "^\s*GO\s*$", RegexOptions.Multiline Or RegexOptions.IgnoreCase)
            If Trim(mbatch) <> "" Then
                command.CommandText = mbatch
                command.ExecuteNonQuery()
            End If
        Next
        lconn1.Close()
        ' With errors skipped, this message appears even when some batches failed.
        MsgBox("تمت العملية " & btncreate.Text)
    End Sub
    Private Sub lblprogramitemsseek_Click(sender As Object, e As EventArgs) Handles lblprogramitemsseek.Click
    End Sub

    Private Sub lblprogramitemsseek_DoubleClick(sender As Object, e As EventArgs) Handles lblprogramitemsseek.DoubleClick
        ' The three buttons copy both the visibility and the enabled state of btncreate, so a
        ' double-click shows them exactly where btncreate is available.
        btnspical.Visible = btncreate.Visible
        btnspical.Enabled = btncreate.Enabled
        btnupprocmohsen.Visible = btncreate.Visible
        btnupprocmohsen.Enabled = btncreate.Enabled
        btngrdcols.Visible = btncreate.Visible
        btngrdcols.Enabled = btncreate.Enabled


    End Sub
    Private Sub Form1_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        Try
            ' Connects to the server instance built from txtserver and the global instance name,
            ' without a database in the connection string, because the batch works from master.
            Using lconn1 As New SqlConnection("server=" & txtserver.Text & "\" + Gserverinstant & ";User ID=sa;Password=" + Gserverinstantpass + ";Connect Timeout=120")
                lconn1.Open()
                Dim command As SqlCommand

                command = lconn1.CreateCommand()
                command.CommandTimeout = 120
                command.CommandType = CommandType.Text
                ' If a database named datachang (compared in lowercase) has files on the server,
                ' the batch forces it into single-user mode, rolling back open transactions, and
                ' then detaches it.
                Dim mstr As String = "

USE [master]

BEGIN
IF EXISTS (
SELECT  db.name ,  Physical_Name FROM sys.master_files mf INNER JOIN     sys.databases db ON db.database_id = mf.database_id 	where lower(db.name) = 'datachang'
)
BEGIN
    ALTER DATABASE [datachang] SET SINGLE_USER WITH ROLLBACK IMMEDIATE
    EXEC master.dbo.sp_detach_db @dbname = N'datachang'
	
END
End
"
                command.CommandText = mstr
                command.ExecuteNonQuery()
            End Using
        Catch ex As Exception
            ' A failure here is only shown to the user; the form still closes.
            MsgBox(ex.Message & " " & ex.Source)
        End Try
    End Sub
    Private Sub btngrdcols_Click(sender As Object, e As EventArgs) Handles btngrdcols.Click
        ' Errors are skipped, so "ok" is shown whether or not the delete succeeded.
        On Error Resume Next
        Dim lconn1 As New SqlConnection(conectstr)
        lconn1.Open()
        Dim command As SqlCommand
        command = lconn1.CreateCommand()
        command.CommandTimeout = 300
        command.Connection = lconn1
        ' Removes every grdcols row whose idcol is above the fixed threshold and keeps the rows at
        ' or below it.
        command.CommandText = "DELETE FROM dbo.grdcols WHERE idcol>13193"
        command.ExecuteNonQuery()
        lconn1.Close()
        MsgBox("ok")

    End Sub
End Class
