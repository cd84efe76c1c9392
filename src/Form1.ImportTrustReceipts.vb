' Imports opening receivable or payable balances from an Excel sheet into the dbcrdue table for
' the branch and activity chosen on the form. The code first checks the form selections and loads
' a customer classification and a person group. It then opens the workbook through OLE DB and
' checks the sheet's header names. Inside one SQL transaction, the first qualifying row creates a
' single accked journal header, and each qualifying row adds one dbcrdue line tied to it, finding
' or creating the person by name. Rows whose person cannot be resolved to a numeric id go to a
' tab-separated text file instead. Lookups share state through mseekrowdata, which seekdatarows
' fills, and through Gidpersonnew.
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.IO

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region "DB  CR Amana"
    ''' <summary>
    ''' Runs the whole import when the button is clicked. Any exception outside the SQL transaction
    ''' is logged and shown by the outer handler at the end.
    ''' </summary>
    Private Sub btndbdueamana_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btndbdueamana.Click
        ' The activity and branch ids are pasted unquoted into every later query string, so both
        ' boxes must hold numeric ids before anything is read.
        If idprogramitemsseek.Text = "" Then
            MsgBox("اختار النشاط")
            cmbprogramitemsseek.Focus()

            Return
        End If
        If idbranchseek.Text = "" Then
            MsgBox("اختار الفرع")
            cmbbranchseek.Focus()

            Return
        End If
        ' Becomes True once any row has been written to the text file instead of being posted. It
        ' is checked after commit to tell the user which file to open.
        Dim errflag As Boolean = False


        ' A value of 0 means the first attempt to read the workbook. A value of 1 means a retry
        ' that always uses the ACE provider, even for .xls files.
        Dim trycount As Integer = 0
        Dim fperson As String = ""
        Dim idperson As String = ""

        Dim openFileDialog1 As New OpenFileDialog()
        Dim gidgroupperson As String = ""
        Dim gidkindperson As String = ""
        Try
            ' The classification id is taken from column 1 of mseekrowdata. The field is cleared
            ' afterwards so a row from this lookup cannot be mistaken for the result of the next
            ' one.
            seekdatarows(gmysqlkindperson & " where fkindperson='عميل' and idbranch=" & idbranchseek.Text & " and idprogramitems=" & idprogramitemsseek.Text, 2)
            If Not IsNothing(mseekrowdata) Then
                If Not IsDBNull(mseekrowdata(1)) Then
                    gidkindperson = mseekrowdata(1)
                End If
                mseekrowdata = Nothing
            End If
            ' Reads the person group for this branch and activity the same way. It becomes the
            ' group of every person created during the import.
            seekdatarows(gmysqlgroupperson & " where idbranch=" & idbranchseek.Text & " and idprogramitems=" & idprogramitemsseek.Text & " order by idgroupperson ", 2)
            If Not IsNothing(mseekrowdata) Then
                If Not IsDBNull(mseekrowdata(1)) Then
                    gidgroupperson = mseekrowdata(1)
                End If
                mseekrowdata = Nothing
            End If
            ' The user id is checked here because it is bound to @iduser on the journal header and
            ' on every dbcrdue row.
            If Giduser = "" Then
                MsgBox("قم باضافة مستخدم جديد من الخيارات لهذا الفرع")
                Return
            End If
            If gidgroupperson = "" Then
                MsgBox("قم باضافة مجموعة جديدة للاشخاص لهذا الفرع")
                Return
            End If
            If gidkindperson = "" Then
                MsgBox("قم باضافة تصنيف جديد للاشخاص باسم عميل وكذلك مورد لهذا الفرع")
                Return
            End If
            With openFileDialog1
                ' FilterIndex 1 preselects the first pair, .xls files.
                .Filter = "Excel files(*.xls)|*.xls|files(*.xlsx)|*.xlsx|All files (*.*)|*.*"
                .FilterIndex = 1
                .Title = "Import data from Excel file"
            End With
            If (openFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK) Then
                Dim oleDbConn As OleDbConnection
                ' The loop runs once and ends at Exit Do. It repeats only when the handler below
                ' sets trycount to 1, which forces the ACE provider on the next pass.
                Do While True
                    Dim FileName As String = openFileDialog1.FileName
                    ' Examples: "book.xls" on the first pass uses Jet with Excel 8.0. "book.xlsx"
                    ' always uses ACE with Excel 12.0. "book.xls" on the retry pass also uses ACE.
                    If (Path.GetExtension(FileName).ToUpper = ".XLS" And trycount = 0) Then
                        oleDbConn = New OleDbConnection("provider=Microsoft.Jet.OLEDB.4.0;data source='" & FileName & "';Extended Properties='Excel 8.0; HDR=Yes; IMEX=1'")
                    Else
                        oleDbConn = New OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;data source='" & FileName & "';Extended Properties='Excel 12.0; HDR=Yes; IMEX=1'")
                    End If

                    ' The condition 1=0 returns no rows, only the schema, so the header names can
                    ' be checked before any data is read. HDR=Yes makes the first sheet row supply
                    ' the column names, and IMEX=1 reads mixed-type columns as text.
                    Dim oleDbAdapter As OleDbDataAdapter = _
                               New OleDbDataAdapter("select * from [Sheet1$] where 1=0 ", oleDbConn)
                    oleDbAdapter.TableMappings.Add("Table", "Test")
                    Dim dtfirst As DataTable = New DataTable()
                    Try
                        oleDbAdapter.Fill(dtfirst)
                    Catch ex As Exception When InStr(ex.ToString(), "Failure creating file") > 0 And trycount = 0
                        trycount = 1
                        Continue Do
                    End Try

                    Dim dattrue As Boolean = True
                    ' Columns are read by their enum_grddbcrdue positions. idno_s, fdate,
                    ' famountdue and famountsdad (invoice, journal date, value and paid) are read
                    ' unchecked. A sheet with fewer than 11 columns throws here, which the outer
                    ' handler catches.
                    If LCase(dtfirst.Columns(enum_grddbcrdue.fnocb).ColumnName) <> "رقم الورقة" Then dattrue = False
                    If LCase(dtfirst.Columns(enum_grddbcrdue.famountnet).ColumnName) <> "الباقى" Then dattrue = False
                    If LCase(dtfirst.Columns(enum_grddbcrdue.fdatedue).ColumnName) <> "تاريخ الاستحقاق" Then dattrue = False
                    If LCase(dtfirst.Columns(enum_grddbcrdue.fperson).ColumnName) <> "الاسـم" Then dattrue = False
                    If LCase(dtfirst.Columns(enum_grddbcrdue.fterm).ColumnName) <> "شرط الدفع" Then dattrue = False
                    If LCase(dtfirst.Columns(enum_grddbcrdue.fnote).ColumnName) <> "ملاحظات" Then dattrue = False
                    If dattrue = False Then
                        MsgBox("اعمدة جدول الاكسل غير مطابقة مع النماذج القياسى")
                        Return
                    End If
                    Dim nfilename As String = ""
                    ' The name has the form dbcrdue<day>_<month>_<year>_<hh>_<mm>_<AM/PM>.txt once
                    ' the colons are replaced. The hour is on a 12-hour clock, which is why the
                    ' AM/PM part is added. Two imports in the same minute and half-day get the
                    ' same name, and this StreamWriter constructor replaces an existing file.
                    nfilename = "dbcrdue" & DateAndTime.Now.Date.Day.ToString & "_" & DateAndTime.Month(Now) & "_" & DateAndTime.Year(Now) & "_" & DateAndTime.Now.ToString("hh:mm") & "_" & DateAndTime.Now.ToString("tt") & ".txt"
                    nfilename = nfilename.Replace(":", "_")
                    Using sr As New System.IO.StreamWriter(Gcurdir & "\" & nfilename)
                        ' The header matches the standard sheet layout. Each rejected row is
                        ' written in the same column order, with the first column left empty.
                        sr.WriteLine("م" & vbTab & "رقم الورقة" & vbTab & "الفاتورة" & vbTab & "اليومية" & vbTab & "القيمة" & vbTab & "المسدد" & vbTab & "الباقى" & vbTab & "تاريخ الاستحقاق" & vbTab & "الاسـم" & vbTab & "شرط الدفع" & vbTab & "ملاحظات")
                        Dim sqlConn As New System.Data.SqlClient.SqlConnection(conectstr)
                        sqlConn.Open()
                        Dim command As SqlClient.SqlCommand = sqlConn.CreateCommand()
                        command.CommandTimeout = 300
                        command.Parameters.AddWithValue("@iduser", Giduser)
                        command.Parameters.AddWithValue("@dateentry", Now)
                        sqlConn.Close()
                        Dim famount As Double = 0
                        Dim fnocb As String = ""
                        Dim idno_s As String = ""
                        Dim fdate As String = ""

                        Dim fdatedue As String = ""
                        Dim fterm As String = ""
                        Dim fnote As String = ""
                        Dim famountsdad As String = ""
                        Dim famountdue As String = ""


                        ' This second adapter reuses the same OLE DB connection but reads every
                        ' data row. Fill opens and closes the connection itself when it is closed.
                        oleDbAdapter = New OleDbDataAdapter("select * from [Sheet1$]", oleDbConn)

                        oleDbAdapter.TableMappings.Add("Table", "Test")

                        Dim ds As New DataSet
                        oleDbAdapter.Fill(ds)
                        ' Every journal and dbcrdue insert runs on this connection inside
                        ' sqlTrans. An exception rolls all of them back, so a failed import posts
                        ' nothing.
                        Using connection As New SqlConnection(conectstr)
                            connection.Open()
                            Dim mcommand As SqlCommand = connection.CreateCommand()
                            mcommand.CommandTimeout = 300
                            Dim sqlTrans As SqlTransaction

                            ' Start a local transaction.
                            sqlTrans = connection.BeginTransaction("SampleTransaction")

                            ' Must assign both transaction object and connection
                            ' to Command object for a pending local transaction
                            Try
                                mcommand.Connection = connection
                                mcommand.Transaction = sqlTrans
                                Dim cmddec As String = ""
                                ' A value of 1 means no row has qualified yet. The first
                                ' qualifying row creates the journal header and adds every command
                                ' parameter once, and later rows only change parameter values. If
                                ' no row qualifies, no header is created, yet the commit and the
                                ' success message still follow.
                                Dim loopstep As Integer = 1
                                Dim idaccked As Long = 0
                                For Each row As DataRow In ds.Tables(0).Rows
                                    ' Every per-row value, including the shared Gidpersonnew, is
                                    ' reset so a blank cell cannot inherit the previous row's
                                    ' value.
                                    fperson = ""
                                    Gidpersonnew = ""
                                    famount = 0
                                    fnocb = ""
                                    idno_s = ""
                                    fdate = ""
                                    idperson = ""
                                    fdatedue = ""

                                    fterm = ""
                                    fnote = ""
                                    famountsdad = ""
                                    famountdue = ""

                                    If Not IsDBNull(row(enum_grddbcrdue.fperson)) Then fperson = row(enum_grddbcrdue.fperson).ToString()
                                    If Not IsDBNull(row(enum_grddbcrdue.fdate)) Then fdate = row(enum_grddbcrdue.fdate).ToString()
                                    If Not IsDBNull(row(enum_grddbcrdue.fnote)) Then fnote = row(enum_grddbcrdue.fnote).ToString()

                                    If Not IsDBNull(row(enum_grddbcrdue.fnocb)) Then fnocb = row(enum_grddbcrdue.fnocb).ToString()

                                    If Not IsDBNull(row(enum_grddbcrdue.fdatedue)) Then fdatedue = row(enum_grddbcrdue.fdatedue).ToString()
                                    If Not IsDBNull(row(enum_grddbcrdue.fterm)) Then fterm = row(enum_grddbcrdue.fterm).ToString()
                                    If Not IsDBNull(row(enum_grddbcrdue.famountsdad)) Then famountsdad = row(enum_grddbcrdue.famountsdad).ToString()
                                    If Not IsDBNull(row(enum_grddbcrdue.famountdue)) Then famountdue = row(enum_grddbcrdue.famountdue).ToString()
                                    If Not IsDBNull(row(enum_grddbcrdue.idno_s)) Then idno_s = row(enum_grddbcrdue.idno_s).ToString()
                                    idno_s = Trim(idno_s)
                                    ' An invoice number other than empty or "0" is appended to the
                                    ' note. For example, the note "advance" with invoice 123
                                    ' becomes "advance الفاتورة 123", and the result is then cut
                                    ' to 50 characters.
                                    If idno_s <> "" And idno_s <> "0" Then fnote = Trim(fnote) & " الفاتورة " & idno_s
                                    fnote = Mid(fnote, 1, 50)
                                    ' When a paid amount is present, the payment-term cell is
                                    ' replaced by due-(paid). For example, due 1000 and paid 400
                                    ' give "1000-(400)". All spaces are removed and the text is
                                    ' cut to 50 characters.
                                    If famountsdad <> "" Then fterm = famountdue & "-(" & famountsdad & ")"
                                    fterm = fterm.Replace(" ", "")
                                    fterm = Mid(fterm, 1, 50)
                                    fnote = Trim(fnote)
                                    fterm = Trim(fterm)
                                    fnocb = Trim(fnocb)
                                    fperson = Trim(fperson)
                                    If Not IsDBNull(row(enum_grddbcrdue.famountnet)) Then
                                        ' If the remaining value does not parse, famount stays 0. The row
                                        ' then fails the check below and is neither posted nor written
                                        ' to the text file.
                                        System.Decimal.TryParse(row(enum_grddbcrdue.famountnet), famount)
                                    End If
                                    ' The sign of the remaining value is dropped, so -250 is
                                    ' stored as 250. Debit or credit direction comes only from
                                    ' @fdbcr.
                                    If famount < 0 Then famount = Math.Abs(famount)
                                    ' A row needs a name, a due date, a journal date and a
                                    ' non-zero remaining amount. Rows missing any of these are
                                    ' skipped without being written to the text file.
                                    If fperson <> "" And fdatedue <> "" And fdate <> "" And famount <> 0 Then
                                        ' Date validity is checked here only, for the first
                                        ' qualifying row. A later row with an unreadable due date
                                        ' throws at the conversion below, which rolls back the
                                        ' whole import.
                                        If loopstep = 1 Then


                                            mcommand.Parameters.AddWithValue("@iduser", Giduser)
                                            mcommand.Parameters.AddWithValue("@dateentry", Now)
                                            mcommand.Parameters.AddWithValue("@idbranch", idbranchseek.Text)
                                            mcommand.Parameters.AddWithValue("@idprogramitems", idprogramitemsseek.Text)
                                            Dim ndate As Date
                                            ' Returning from inside the Using blocks disposes the
                                            ' writer and the SQL connection. The text file is then
                                            ' left holding only its header line.
                                            If Not IsDate(fdate) Then
                                                sqlTrans.Rollback()
                                                txtmsg.Text = "التاريخ غير صحيح fdate"
                                                Return
                                            End If
                                            If Not IsDate(fdatedue) Then
                                                sqlTrans.Rollback()
                                                txtmsg.Text = "التاريخ غير صحيح fdatedue"
                                                Return
                                            End If
                                            ' The @fdate parameter is set once from the first
                                            ' qualifying row. Every dbcrdue line inserted
                                            ' afterwards reuses that same date, whatever its own
                                            ' journal-date cell holds.
                                            ndate = System.Convert.ToDateTime(fdate)

                                            mcommand.Parameters.AddWithValue("@fdate", ndate)
                                            mcommand.Parameters.AddWithValue("@facckedcode", "")
                                            ' The description joins the button caption with the
                                            ' caption of whichever amana option is checked. The
                                            ' same text fills faccked, facckedmanual and
                                            ' facckedshort.
                                            mcommand.Parameters.AddWithValue("@faccked", "قيد افتتاحى " & btndbdueamana.Text & " " & IIf(optamana1.Checked, optamana1.Text, optamana2.Text))
                                            mcommand.Parameters.AddWithValue("@facckedshort", "قيد افتتاحى " & btndbdueamana.Text & " " & IIf(optamana1.Checked, optamana1.Text, optamana2.Text))

                                            mcommand.Parameters.AddWithValue("@fld", "dbcr")
                                            ' TriState.True has the numeric value -1, and that is
                                            ' the value bound here.
                                            mcommand.Parameters.AddWithValue("@autoked", TriState.True)

                                            ' The new idaccked is one above the highest id for
                                            ' this branch and activity, or 1 when none exists.
                                            ' OUTPUT INSERTED returns it to the reader.
                                            mcommand.CommandText = "INSERT INTO accked (idbranch,idprogramitems,idaccked,facckedcode,fdate,faccked,facckedmanual,facckedshort,fld,autoked,iduser,dateentry) OUTPUT INSERTED.idaccked values (@idbranch,@idprogramitems,(SELECT IIF(NOT MAX(idaccked) IS NULL,MAX(idaccked)+1,1) FROM accked where idprogramitems=@idprogramitems AND idbranch=@idbranch),@facckedcode,@fdate,@faccked,@faccked,@facckedshort,@fld,@autoked,@iduser,@dateentry)"
                                            Dim readerd As SqlDataReader
                                            readerd = mcommand.ExecuteReader
                                            If readerd.HasRows Then
                                                readerd.Read()
                                                idaccked = readerd.Item("idaccked")
                                                ' Every dbcrdue line in this import is tied to this
                                                ' single journal header through @idaccked.
                                                mcommand.Parameters.AddWithValue("@idaccked", idaccked)
                                                readerd.Close()
                                            Else
                                                readerd.Close()
                                                sqlTrans.Rollback()
                                                txtmsg.Text = "لم يتم تسجيل قيد"
                                                idaccked = 0
                                                Return
                                            End If
                                            ' These typed parameters are added without values.
                                            ' Each posted row fills them in just before
                                            ' ExecuteNonQuery.
                                            mcommand.Parameters.Add("@idpersonaccount", SqlDbType.Int)


                                            mcommand.Parameters.Add("@idperson", SqlDbType.BigInt)
                                            mcommand.Parameters.Add("@famount", SqlDbType.Float)
                                            mcommand.Parameters.Add("@fnote", SqlDbType.VarChar)
                                            mcommand.Parameters.Add("@fterm", SqlDbType.VarChar)
                                            mcommand.Parameters.Add("@fnocb", SqlDbType.VarChar)
                                            mcommand.Parameters.Add("@fdatedue", SqlDbType.DateTime)
                                            mcommand.Parameters.AddWithValue("@idcurrancydue", idcurrancyseek.Text)
                                            mcommand.Parameters.AddWithValue("@fprcurrancydue", 1)
                                            ' When optdbcr1 is checked, lines get fdbcr -1 and
                                            ' account 1. Otherwise they get fdbcr 1 and account 5,
                                            ' as set further down.
                                            If optdbcr1.Checked Then
                                                mcommand.Parameters.AddWithValue("@fdbcr", -1)
                                            Else
                                                mcommand.Parameters.AddWithValue("@fdbcr", 1)
                                            End If


                                        End If
                                        ' Setting this to 2 keeps later rows from inserting
                                        ' another journal header or adding the same parameters
                                        ' twice.
                                        loopstep = 2
                                        ' gidgroupperson and gidkindperson were already required to be
                                        ' non-empty before the file was opened, so this block always
                                        ' runs.
                                        If gidgroupperson <> "" Or gidkindperson <> "" Or Trim(fperson) <> "" Then

                                            idperson = ""
                                            ' The person is matched by exact trimmed name within
                                            ' the branch and activity. Single quotes are doubled
                                            ' for the SQL literal, so O'Hara becomes O''Hara.
                                            seekdatarows("Select fperson,idperson from person  where fperson='" & fperson.Replace("'", "''") & "' and idbranch=" & idbranchseek.Text & " and idprogramitems=" & idprogramitemsseek.Text, 2)
                                            If Not IsNothing(mseekrowdata) Then
                                                If Not IsDBNull(mseekrowdata(1)) Then
                                                    idperson = mseekrowdata(1)
                                                    Gidpersonnew = mseekrowdata(1)
                                                End If
                                                mseekrowdata = Nothing
                                            End If
                                            ' An unknown name creates a new person in group
                                            ' gidgroupperson with classification gidkindperson. A
                                            ' non-numeric result sends the row to the text file instead
                                            ' of posting it.
                                            If idperson = "" And Trim(fperson) <> "" Then

                                                ' The returned value becomes the person id for this
                                                ' row. If it is empty or not numeric, the row goes
                                                ' to the text file below.
                                                Gidpersonnew = addeditperson(txtmsg, Me, gidgroupperson, "", "", "", "", "", "", "", "", gidkindperson, "", Trim(fperson), "", "", "", "", "", "", "", "", "", "", 0, False, False, False, False, False, False, False, "", 0, 0, "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", False, False, "", "", False, "", False, "", "", "", "", Nothing, idbranchseek.Text, idprogramitemsseek.Text, "", "", "", "")
                                            End If
                                            ' idperson takes Gidpersonnew in both cases, whether
                                            ' the person was found or just created.
                                            idperson = Gidpersonnew
                                        End If
                                        ' The new iddue is one above the highest iddue for this
                                        ' branch and activity, or 1 when none exists. The cost
                                        ' center is null, and frat and famountrat are always 0.
                                        cmddec = "INSERT INTO dbcrdue (iddue,idcentercost, idbranch,idprogramitems,  firstked, idaccked, idperson, idpersonaccount, fdate, fdatedue,  famountdue, frat, famountrat, fdbcr, idcurrancydue, fprcurrancydue,iduser,dateentry,fnote,fterm,fnocb)  OUTPUT INSERTED.iddue values ((SELECT IIF(NOT MAX(iddue) IS NULL,MAX(iddue)+1,1) FROM dbcrdue where idprogramitems=@idprogramitems AND idbranch=@idbranch)
                                                                   ,Null        ,@idbranch,@idprogramitems,  @firstked ,@idaccked,@idperson,@idpersonaccount,@fdate,@fdatedue, @famount,  0  ,0         ,@fdbcr,@idcurrancydue,@fprcurrancydue,@iduser,@dateentry,@fnote,@fterm,@fnocb)"

                                        ' @firstked is not a bound parameter. It is replaced in
                                        ' the SQL text with 1 or 0, and cmddec is rebuilt on each
                                        ' row so the replacement is made every time.
                                        If optfirstked1.Checked Then
                                            cmddec = cmddec.Replace("@firstked", "1")
                                        Else
                                            cmddec = cmddec.Replace("@firstked", "0")
                                        End If

                                        mcommand.CommandText = cmddec

                                        ' A row whose person id is not numeric is written to the
                                        ' text file with its parsed, unsigned amount. The row is
                                        ' not inserted.
                                        If Not IsNumeric(idperson) Then
                                            sr.WriteLine(vbTab & fnocb & vbTab & idno_s & vbTab & fdate & vbTab & famountdue & vbTab & famountsdad & vbTab & famount & vbTab & fdatedue & vbTab & fperson & vbTab & fterm & vbTab & fnote)
                                            errflag = True
                                        Else

                                            If optdbcr1.Checked Then
                                                mcommand.Parameters("@idpersonaccount").Value = 1
                                            Else
                                                mcommand.Parameters("@idpersonaccount").Value = 5
                                            End If
                                            mcommand.Parameters("@idperson").Value = idperson
                                            mcommand.Parameters("@famount").Value = famount
                                            mcommand.Parameters("@fnote").Value = fnote
                                            mcommand.Parameters("@fterm").Value = fterm
                                            mcommand.Parameters("@fnocb").Value = fnocb
                                            ' Convert.ToDateTime throws on an unreadable due date.
                                            ' The catch below then rolls back every insert made so
                                            ' far.
                                            mcommand.Parameters("@fdatedue").Value = System.Convert.ToDateTime(fdatedue)
                                            mcommand.ExecuteNonQuery()
                                        End If
                                    End If
                                Next
                                ' Attempt to commit the transaction.
                                sqlTrans.Commit()

                                MsgBox("تمت العملية بنجاح")

                                ' The writer is closed before the message so the user can open the
                                ' reported file at once. The Using block also disposes it.
                                sr.Close()
                                If errflag = True Then
                                    MsgBox("ملف الايصالات التى لم تسجل  " & nfilename)
                                    txtmsg.Text = "افتح الملف " & nfilename
                                End If
                            Catch ex As Exception
                                Try
                                    ' Attempt to roll back the transaction.
                                    sqlTrans.Rollback()
                                    savrerr("btndbcrdue", ex.ToString())
                                    MsgBox(ex.Message & " " & ex.Source)

                                Catch ex1 As Exception
                                    ' Handles any errors that may have occurred on the
                                    ' server that would cause the rollback to fail, such as
                                    ' a closed connection.

                                    If InStr(ex.ToString(), "Failure creating file") > 0 And trycount = 0 Then
                                        trycount = 1
                                        GoTo nextmd
                                    End If
                                    savrerr("btndbcrdue2", ex1.ToString())
                                    MsgBox(ex1.Message & " " & ex1.Source)
                                End Try
                            End Try
                        End Using
                    End Using
                    ' A normal pass, successful or not, ends the loop here. Only the jump to
                    ' nextmd or the Continue Do above repeats it.
                    Exit Do
nextmd:
                Loop
                ' The OLE DB connection opened by Fill is closed once after the loop, whichever
                ' provider was used.
                oleDbConn.Close()

            End If
        Catch ex As Exception
            ' Errors here, such as a missing provider, an unreadable file or a sheet with too few
            ' columns, are logged under "btndbcr" and shown in full.
            savrerr("btndbcr", ex.ToString())
            MessageBox.Show(ex.ToString())
        End Try

    End Sub
#End Region
End Class
