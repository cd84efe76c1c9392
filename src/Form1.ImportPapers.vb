Imports System.Data.SqlClient
Imports System.IO
Imports System.Data.OleDb

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Private Sub btnchek_Click(sender As System.Object, e As System.EventArgs) Handles btnchek.Click
        ' The ids of the chosen activity and branch are pasted into the SQL of the lookups and
        ' bound as parameters of every insert, so both must be chosen first.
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


        ' connExcel and adapter are replaced on each pass of the retry loop below. trycount
        ' switches an .xls file from Jet to ACE after a "Failure creating file" error, and ok1
        ' records whether any paper was written to the log file instead of being stored.
        Dim connExcel As OleDbConnection
        Dim ok1 As Boolean = False
        Dim trycount As Integer = 0
        Dim fperson As String = ""
        Dim idperson As String = ""
        Dim drawby As String = ""
        Dim fbank As String = ""
        Dim ds As DataSet
        Dim adapter As OleDbDataAdapter
        Dim openFile As New OpenFileDialog

        Dim path As String
        Dim gidkindperson As String = ""
        Dim gidgroupperson As String = ""

        Try
            ' The default person kind (the customer kind) is read as element 1 of the row
            ' seekdatarows leaves in mseekrowdata, and the default group below the same way. Both
            ' are given to every person or drawer this import has to add. Clearing mseekrowdata
            ' keeps the row from being read by the next lookup.
            seekdatarows(gmysqlkindperson & " where fkindperson='عميل' and idbranch=" & idbranchseek.Text & " and idprogramitems=" & idprogramitemsseek.Text, 2)
            If Not IsNothing(mseekrowdata) Then
                If Not IsDBNull(mseekrowdata(1)) Then
                    gidkindperson = mseekrowdata(1)
                End If
                mseekrowdata = Nothing
            End If
            ' Ordered by id, which decides which group of the branch and activity becomes the
            ' default.
            seekdatarows(gmysqlgroupperson & " where idbranch=" & idbranchseek.Text & " and idprogramitems=" & idprogramitemsseek.Text & " order by idgroupperson ", 2)
            If Not IsNothing(mseekrowdata) Then
                If Not IsDBNull(mseekrowdata(1)) Then
                    gidgroupperson = mseekrowdata(1)
                End If
                mseekrowdata = Nothing
            End If

            ' User, group and kind are checked in this order, and the first one missing ends the
            ' import before a file is chosen.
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

            With openFile
                .Filter = "Excel files(*.xls)|*.xls|files(*.xlsx)|*.xlsx|All files (*.*)|*.*"
                .FilterIndex = 1
                .Title = "Import data from Excel file"
            End With

            If openFile.ShowDialog = Windows.Forms.DialogResult.OK Then

                ' Each pass opens the file once. The loop runs a second time only when a "Failure
                ' creating file" error on the first pass sends it back with trycount set, and Exit
                ' While ends it after the import.
                While True
                    path = openFile.FileName
                    ' Jet is used for an .xls file on the first pass and ACE otherwise. HDR=Yes
                    ' takes the first row as headers, and IMEX=1 reads mixed columns as text.
                    If System.IO.Path.GetExtension(path).ToUpper = ".XLS" And trycount = 0 Then
                        connExcel = New System.Data.OleDb.OleDbConnection("provider=Microsoft.Jet.OLEDB.4.0;data source='" + path + "';Extended Properties='Excel 8.0; HDR=Yes; IMEX=1'")
                    Else
                        connExcel = New System.Data.OleDb.OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;data source='" + path + "';Extended Properties='Excel 12.0; HDR=Yes; IMEX=1'")
                    End If

                    ' WHERE 1=0 fetches only the columns, so the headers can be checked before any
                    ' row is read.
                    adapter = New OleDbDataAdapter("select * from [Sheet1$] where 1=0 ", connExcel)
                    adapter.TableMappings.Add("Table", "Test")
                    Dim dtfirst As New DataTable()
                    ' Only the provider error on the first pass is caught here; any other error
                    ' leaves through the outer Catch.
                    Try
                        adapter.Fill(dtfirst)
                    Catch ex As Exception When InStr(ex.ToString, "Failure creating file") > 0 And trycount = 0
                        trycount = 1
                        Continue While
                    End Try


                    Dim ok2 As Boolean = True
                    ' Headers are checked by position, the numeric value of each enum_grdchek
                    ' member, and must match the expected text exactly, since LCase leaves Arabic
                    ' letters as they are. A sheet with fewer columns throws on Columns.Item and
                    ' reaches the outer Catch. The date, invoice, due and paid columns read below
                    ' are taken by position without a header check.
                    If LCase(dtfirst.Columns.Item(enum_grdchek.fkindcb).ColumnName) <> ("الورقة") Then
                        ok2 = False
                    End If
                    If LCase(dtfirst.Columns.Item(enum_grdchek.fnocb).ColumnName) <> ("رقم الورقة") Then
                        ok2 = False
                    End If

                    If LCase(dtfirst.Columns.Item(enum_grdchek.fno_bank).ColumnName) <> ("رقم الحساب") Then
                        ok2 = False
                    End If
                    If LCase(dtfirst.Columns.Item(enum_grdchek.famountnet).ColumnName) <> ("الباقى") Then
                        ok2 = False
                    End If

                    If LCase(dtfirst.Columns.Item(enum_grdchek.fdatedue).ColumnName) <> ("تاريخ الاستحقاق") Then
                        ok2 = False
                    End If
                    If LCase(dtfirst.Columns.Item(enum_grdchek.fperson).ColumnName) <> ("الاسـم") Then
                        ok2 = False
                    End If


                    If LCase(dtfirst.Columns.Item(enum_grdchek.fdraw).ColumnName) <> ("مسحوب على") Then
                        ok2 = False
                    End If

                    If LCase(dtfirst.Columns.Item(enum_grdchek.fterm).ColumnName) <> ("شرط الدفع") Then
                        ok2 = False
                    End If
                    If LCase(dtfirst.Columns.Item(enum_grdchek.fdateinbank).ColumnName) <> ("تاريخ التحويل") Then
                        ok2 = False
                    End If
                    If LCase(dtfirst.Columns.Item(enum_grdchek.fnote).ColumnName) <> ("ملاحظات") Then
                        ok2 = False
                    End If

                    ' Any mismatch ends the import before the log file or any database connection
                    ' is created.
                    If ok2 = False Then
                        MsgBox("اعمدة جدول الاكسل غير مطابقة مع النماذج القياسى")
                        Return
                    End If

                    Dim nomfile As String = ""
                    ' The log file is named from the day, month, year, 12-hour time and the
                    ' culture's AM/PM designator, with colons turned into underscores. Day 5 of
                    ' month 3 at 14:07 gives chek5_3_<year>_02_07_PM.txt with the usual
                    ' designator.
                    nomfile = "chek" & Now.Date.Day.ToString & "_" & Month(Now) & "_" & Year(Now) & "_" & Now.ToString("hh:mm") & "_" & Now.ToString("tt") & ".txt"
                    nomfile = nomfile.Replace(":", "_")
                    ' The file is created in Gcurdir before any row is read. It collects the
                    ' papers that cannot be stored and holds only the header line when every paper
                    ' is stored.
                    Using sw As New StreamWriter(Gcurdir & "\" & nomfile)

                        ' This is the tab-separated header line of the log. Each logged paper
                        ' below writes its fields in this order and leaves the first column empty.
                        sw.WriteLine("م" & vbTab & "الورقة" & vbTab & "رقم الورقة" & vbTab & "الفاتورة" & vbTab & "رقم الحساب" & vbTab & "اليومية" & vbTab & "القيمة" & vbTab & "المسدد" & vbTab & "الباقى" & vbTab & "تاريخ الاستحقاق" & vbTab & "الاسـم" & vbTab & "مسحوب على" & vbTab & "شرط الدفع" & vbTab & "تاريخ التحويل" & vbTab & "ملاحظات")

                        ' Bank accounts are added through this separate connection, outside the
                        ' transaction below, so a rollback does not remove banks already added.
                        ' Its user and entry-time parameters are bound once.
                        Using connbank As New SqlConnection(conectstr)
                            connbank.Open()
                            Dim cmdbank As SqlCommand = connbank.CreateCommand

                            cmdbank.CommandTimeout = 300

                            cmdbank.Parameters.AddWithValue("@iduser", Giduser)

                            cmdbank.Parameters.AddWithValue("@dateentry", Now)


                            ' Per-row fields. All are reset at the start of each row so no value
                            ' carries over from the previous paper.
                            Dim fdebit As Double = 0
                            Dim fdate As String = ""
                            Dim fnote As String = ""
                            Dim fkindcb As String = ""
                            Dim fnocb As String = ""
                            Dim idno_s As String = ""
                            Dim fno_bank As String = ""
                            Dim fdatedue As String = ""
                            Dim fdraw As String = ""
                            Dim fterm As String = ""
                            Dim fdateinbank As String = ""
                            Dim famountdue As String = ""
                            Dim famountsdad As String = ""


                            ' The full sheet is read through the same Excel connection once the
                            ' headers have passed.
                            adapter = New OleDbDataAdapter("select * from [Sheet1$]", connExcel)
                            adapter.TableMappings.Add("Table", "Test")
                            ds = New DataSet
                            adapter.Fill(ds)

                            ' The journal entry and every paper insert share this connection and
                            ' its transaction. They are committed together after the last row or
                            ' rolled back together.
                            Using connection As SqlConnection = New SqlConnection(conectstr)
                                connection.Open()
                                Dim command As SqlCommand = connection.CreateCommand
                                command.CommandTimeout = 300

                                Dim transaction As SqlTransaction


                                transaction = connection.BeginTransaction("SampleTransaction")

                                ' Must assign both transaction object and connection
                                ' to Command object for a pending local transaction
                                Try
                                    command.Connection = connection
                                    command.Transaction = transaction


                                    Dim sqlQuery As String = ""
                                    ' loopstep stays 1 until the first row that passes the
                                    ' required-field test. That row creates the journal entry and
                                    ' the command parameters, and every later row reuses them.
                                    Dim loopstep As Integer = 1

                                    Dim idaccked As Long = 0
                                    For Each row As DataRow In ds.Tables(0).Rows
                                        fperson = ""
                                        ' Gidpersonnew is cleared with the row fields because the
                                        ' person and drawer lookups below pass their ids through
                                        ' it.
                                        Gidpersonnew = ""
                                        fdebit = 0
                                        fdate = ""
                                        fnote = ""
                                        fkindcb = ""
                                        fnocb = ""
                                        fno_bank = ""
                                        fbank = ""
                                        drawby = ""
                                        idperson = ""
                                        fdatedue = ""
                                        fdraw = ""
                                        fterm = ""
                                        fdateinbank = ""
                                        idno_s = ""
                                        famountdue = ""
                                        famountsdad = ""

                                        ' Cells are read with the enum's numeric value as the
                                        ' column index; DBNull leaves the field empty.
                                        If Not IsDBNull(row(enum_grdchek.fperson)) Then
                                            fperson = row(enum_grdchek.fperson).ToString
                                        End If

                                        If Not IsDBNull(row(enum_grdchek.fdate)) Then fdate = row(enum_grdchek.fdate).ToString
                                        If Not IsDBNull(row(enum_grdchek.fnote)) Then fnote = row(enum_grdchek.fnote).ToString
                                        If Not IsDBNull(row(enum_grdchek.fkindcb)) Then fkindcb = row(enum_grdchek.fkindcb).ToString
                                        If Not IsDBNull(row(enum_grdchek.fnocb)) Then fnocb = row(enum_grdchek.fnocb).ToString
                                        If Not IsDBNull(row(enum_grdchek.fno_bank)) Then fno_bank = row(enum_grdchek.fno_bank).ToString
                                        If Not IsDBNull(row(enum_grdchek.fdatedue)) Then fdatedue = row(enum_grdchek.fdatedue).ToString
                                        If Not IsDBNull(row(enum_grdchek.fdraw)) Then fdraw = row(enum_grdchek.fdraw).ToString
                                        If Not IsDBNull(row(enum_grdchek.fterm)) Then fterm = row(enum_grdchek.fterm).ToString
                                        If Not IsDBNull(row(enum_grdchek.fdateinbank)) Then fdateinbank = row(enum_grdchek.fdateinbank).ToString
                                        If Not IsDBNull(row(enum_grdchek.famountsdad)) Then famountsdad = row(enum_grdchek.famountsdad).ToString
                                        If Not IsDBNull(row(enum_grdchek.famountdue)) Then famountdue = row(enum_grdchek.famountdue).ToString
                                        If Not IsDBNull(row(enum_grdchek.idno_s)) Then idno_s = row(enum_grdchek.idno_s).ToString
                                        ' An invoice number other than blank or "0" is appended to
                                        ' the note, so note "abc" with invoice 15 becomes "abc
                                        ' الفاتورة 15". The note is then cut to its first 50
                                        ' characters.
                                        idno_s = Trim(idno_s)
                                        If idno_s <> "" And idno_s <> "0" Then
                                            fnote = Trim(fnote) & " الفاتورة " & idno_s

                                        End If
                                        fnote = Mid(fnote, 1, 50)
                                        ' When the paid amount is present, the term is replaced by
                                        ' the due and paid amounts, so 1000 and 400 give
                                        ' "1000-(400)". All spaces are then removed and the result
                                        ' is cut to 50 characters.
                                        If famountsdad <> "" Then
                                            fterm = famountdue & "-(" & famountsdad & ")"
                                        End If
                                        fterm = fterm.Replace(" ", "")
                                        fterm = Mid(fterm, 1, 50)

                                        fno_bank = Trim(fno_bank)
                                        fnote = Trim(fnote)
                                        fterm = Trim(fterm)
                                        fdraw = Trim(fdraw)
                                        fnocb = Trim(fnocb)
                                        fperson = Trim(fperson)


                                        ' The remaining amount is the value stored. An unparseable
                                        ' cell leaves fdebit at 0, which skips the row below.
                                        If Not IsDBNull(row(enum_grdchek.famountnet)) Then
                                            Decimal.TryParse(row(enum_grdchek.famountnet), fdebit)
                                        End If

                                        ' The sign is dropped because the direction comes from the
                                        ' debit/credit option, not from the amount.
                                        If fdebit < 0 Then
                                            fdebit = Math.Abs(fdebit)
                                        End If
                                        ' When no drawer is named, the person is its own drawer.
                                        If fdraw = "" Then fdraw = fperson


                                        ' A paper needs a name, a due date, a date and a nonzero
                                        ' amount. A row missing any of them is skipped and is not
                                        ' written to the log.
                                        If fperson <> "" And fdatedue <> "" And fdate <> "" And fdebit <> 0 Then
                                            If loopstep = 1 Then
                                                command.Parameters.AddWithValue("@iduser", Giduser)
                                                command.Parameters.AddWithValue("@dateentry", Now)
                                                command.Parameters.AddWithValue("@idbranch", idbranchseek.Text)
                                                command.Parameters.AddWithValue("@idprogramitems", idprogramitemsseek.Text)


                                                ' Both dates are validated only here, on the first
                                                ' valid row. This row's date becomes @fdate for the
                                                ' whole import, so every stored paper carries it,
                                                ' and a later row's bad due date throws at its
                                                ' conversion and the Catch rolls back everything.
                                                ' Exit Sub leaves the Using blocks, which close the
                                                ' connections and the log file.
                                                If IsDate(fdate) = False Then
                                                    transaction.Rollback()
                                                    txtmsg.Text = ("التاريخ غير صحيح fdate")
                                                    Exit Sub
                                                End If
                                                If IsDate(fdatedue) = False Then
                                                    transaction.Rollback()
                                                    txtmsg.Text = ("التاريخ غير صحيح fdatedue")
                                                    Exit Sub
                                                End If
                                                Dim gdatetest As DateTime = Convert.ToDateTime(fdate)

                                                command.Parameters.AddWithValue("@fdate", gdatetest)
                                                command.Parameters.AddWithValue("@facckedcode", "")
                                                ' The entry text is built from the button caption
                                                ' and the caption of the chosen debit/credit option;
                                                ' facckedmanual receives the same text.
                                                command.Parameters.AddWithValue("@faccked", "قيد افتتاحى " & btnchek.Text & " " & IIf(optdbcr1.Checked = True, optdbcr1.Text, optdbcr2.Text))
                                                command.Parameters.AddWithValue("@facckedshort", "قيد افتتاحى " & btnchek.Text & " " & IIf(optdbcr1.Checked = True, optdbcr1.Text, optdbcr2.Text))
                                                command.Parameters.AddWithValue("@fld", "dbcr")
                                                ' TriState.True carries the value -1.
                                                command.Parameters.AddWithValue("@autoked", TriState.True)
                                                ' The new idaccked is the highest one in this branch
                                                ' and activity plus 1, or 1 when there is none.
                                                ' OUTPUT INSERTED returns it to the reader.
                                                command.CommandText = "INSERT INTO accked (idbranch,idprogramitems,idaccked,facckedcode,fdate,faccked,facckedmanual,facckedshort,fld,autoked,iduser,dateentry) OUTPUT INSERTED.idaccked values (@idbranch,@idprogramitems,(SELECT IIF(NOT MAX(idaccked) IS NULL,MAX(idaccked)+1,1) FROM accked where idprogramitems=@idprogramitems AND idbranch=@idbranch),@facckedcode,@fdate,@faccked,@faccked,@facckedshort,@fld,@autoked,@iduser,@dateentry)"

                                                ' The reader is closed on both paths because the
                                                ' same command runs again on this connection.
                                                Dim readerked As SqlDataReader = command.ExecuteReader()


                                                If readerked.HasRows = True Then
                                                    readerked.Read()
                                                    idaccked = (readerked("idaccked"))

                                                    ' @idaccked is added only now, after the insert that
                                                    ' computes it, and every paper below points at this
                                                    ' one entry.
                                                    command.Parameters.AddWithValue("@idaccked", idaccked)


                                                    readerked.Close()
                                                Else
                                                    readerked.Close()

                                                    ' No id came back, so everything is rolled back and
                                                    ' the message goes to txtmsg.
                                                    transaction.Rollback()
                                                    txtmsg.Text = ("لم يتم تسجيل قيد")
                                                    idaccked = 0
                                                    Exit Sub
                                                End If

                                                ' Typed parameters are created once without values,
                                                ' and each stored row fills them before its insert.
                                                command.Parameters.Add("@idpersonaccount", SqlDbType.Int)
                                                command.Parameters.Add("@idkindcb", SqlDbType.Int)
                                                command.Parameters.Add("@idperson", SqlDbType.BigInt)
                                                command.Parameters.Add("@iddraw", SqlDbType.BigInt)

                                                command.Parameters.Add("@famount", SqlDbType.Float)

                                                command.Parameters.Add("@fnote", SqlDbType.VarChar)
                                                command.Parameters.Add("@fterm", SqlDbType.VarChar)

                                                command.Parameters.Add("@fnocb", SqlDbType.VarChar)

                                                command.Parameters.Add("@fdatedue", SqlDbType.DateTime)
                                                ' The currency is the one chosen on the form, with
                                                ' rate 1.
                                                command.Parameters.AddWithValue("@idcurrancydue", idcurrancyseek.Text)
                                                command.Parameters.AddWithValue("@fprcurrancydue", 1)
                                                command.Parameters.Add("@idacckeddateinbank", SqlDbType.BigInt)
                                                command.Parameters.Add("@idbank", SqlDbType.BigInt)
                                                command.Parameters.Add("@fdateinbank", SqlDbType.DateTime)

                                                ' The first option stores fdbcr -1 and the other 1.
                                                ' The person account below follows the same choice
                                                ' (1 or 5).
                                                If optdbcr1.Checked = True Then
                                                    command.Parameters.AddWithValue("@fdbcr", -1)
                                                Else
                                                    command.Parameters.AddWithValue("@fdbcr", 1)
                                                End If

                                            End If 'End First

                                            ' From here on, the setup above is skipped for every
                                            ' later row.
                                            loopstep = 2

                                            ' The default group and kind were checked to be
                                            ' non-empty, so this test always holds and the person
                                            ' is looked up on every stored row. Quotes in the name
                                            ' are doubled for the SQL literal.
                                            If gidgroupperson <> "" Or gidkindperson <> "" Or Trim(fperson) <> "" Then
                                                idperson = ""
                                                seekdatarows("Select fperson,idperson from person  where fperson='" & fperson.Replace("'", "''") & "' and idbranch=" & idbranchseek.Text & " and idprogramitems=" & idprogramitemsseek.Text, 2)

                                                If Not IsNothing(mseekrowdata) Then
                                                    If Not IsDBNull(mseekrowdata(1)) Then
                                                        idperson = mseekrowdata(1)
                                                        Gidpersonnew = mseekrowdata(1)

                                                    End If
                                                    mseekrowdata = Nothing
                                                End If
                                                ' A name that is not found is added with the default
                                                ' group and the customer kind. Found or added, its
                                                ' id ends up in Gidpersonnew and from there in
                                                ' idperson.
                                                If idperson = "" And Trim(fperson) <> "" Then
                                                    Gidpersonnew = addeditperson(txtmsg, Me, gidgroupperson, "", "", "", "", "", "", "", "", gidkindperson, "", Trim(fperson), "", "", "", "", "", "", "", "", "", "", 0, False, False, False, False, False, False, False, "", 0, 0, "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", False, False, "", "", False, "", False, "", "", "", "", Nothing, idbranchseek.Text, idprogramitemsseek.Text, "", "", "", "")
                                                End If

                                                idperson = Gidpersonnew
                                            End If
                                            ' This test always holds for the same reason. The
                                            ' drawer is looked up and added like the person, and
                                            ' its id is taken from Gidpersonnew.
                                            If gidgroupperson <> "" Or gidkindperson <> "" Or Trim(fdraw) <> "" Or Trim(fperson) <> Trim(fdraw) Then
                                                drawby = ""
                                                seekdatarows("Select fperson,idperson from person  where fperson='" & fdraw.Replace("'", "''") & "' and idbranch=" & idbranchseek.Text & " and idprogramitems=" & idprogramitemsseek.Text, 2)

                                                If Not IsNothing(mseekrowdata) Then
                                                    If Not IsDBNull(mseekrowdata(1)) Then
                                                        drawby = mseekrowdata(1)
                                                        Gidpersonnew = mseekrowdata(1)
                                                    End If
                                                    mseekrowdata = Nothing
                                                End If
                                                If drawby = "" And Trim(fdraw) <> "" Then
                                                    Gidpersonnew = addeditperson(txtmsg, Me, gidgroupperson, "", "", "", "", "", "", "", "", gidkindperson, "", Trim(fdraw), "", "", "", "", "", "", "", "", "", "", 0, False, False, False, False, False, False, False, "", 0, 0, "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", False, False, "", "", False, "", False, "", "", "", "", Nothing, idbranchseek.Text, idprogramitemsseek.Text, "", "", "", "")
                                                End If
                                                drawby = Gidpersonnew
                                            End If
                                            ' Falls back to the person when the drawer id is still
                                            ' empty.
                                            If drawby = "" Then
                                                drawby = idperson
                                            End If
                                            ' A bank is looked up or added only when both the
                                            ' account number and the transfer date are given;
                                            ' otherwise fbank stays empty.
                                            If Trim(fno_bank) <> "" And fdateinbank <> "" Then
                                                fbank = ""
                                                seekdatarows("Select fno_bank,idbank from bank  where fno_bank='" & Trim(fno_bank).Replace("'", "''") & "' and idbranch=" & idbranchseek.Text & " and idprogramitems=" & idprogramitemsseek.Text, 2)
                                                If Not IsNothing(mseekrowdata) Then
                                                    If Not IsDBNull(mseekrowdata(1)) Then
                                                        If Not IsNothing(mseekrowdata(1)) Then
                                                            fbank = mseekrowdata(1)
                                                        End If
                                                    End If
                                                    mseekrowdata = Nothing
                                                End If
                                                If fbank = "" Then
                                                    ' A missing account is added with id max plus 1 in
                                                    ' this branch and activity. The account number is
                                                    ' also used as its name, and the other fields get
                                                    ' fixed defaults.
                                                    sqlQuery = "INSERT INTO  bank (idbank,idbranch,idprogramitems,fvisa,fno_bank,fvisbank,fbank    ,fbransh,fackind  ,fphone1,fphone2,fphone3,fphone4,fmail,fnotebank,faddres,iduser,dateentry,fvis) OUTPUT INSERTED.idbank values((SELECT IIF(NOT MAX(idbank) IS NULL,MAX(idbank)+1,1) FROM bank where idprogramitems=@idprogramitems AND idbranch=@idbranch)
                                                                          ,@idbranch,@idprogramitems,0  ,@fno_bank ,0     ,@fno_bank,'القاهرة','جارى',''      ,''    ,''     ,''     ,''   ,''       ,''     ,@iduser,@dateentry,0) "

                                                    ' The bank command's parameters are added the first
                                                    ' time a bank is inserted and reused afterwards,
                                                    ' with only the account number changing.
                                                    If Not cmdbank.Parameters.Contains("@idbranch") Then
                                                        cmdbank.Parameters.AddWithValue("@idbranch", idbranchseek.Text)
                                                        cmdbank.Parameters.AddWithValue("@idprogramitems", idprogramitemsseek.Text)
                                                        cmdbank.Parameters.Add("@fno_bank", SqlDbType.VarChar)
                                                    End If
                                                    cmdbank.Parameters("@fno_bank").Value = Trim(fno_bank)

                                                    cmdbank.CommandText = sqlQuery
                                                    Dim readerbank As SqlDataReader = cmdbank.ExecuteReader()


                                                    If readerbank.HasRows = True Then
                                                        readerbank.Read()
                                                        ' fbank becomes the new bank id. With no returned
                                                        ' row it stays empty, and the paper goes to the log.
                                                        fbank = readerbank("idbank")

                                                    End If
                                                    readerbank.Close()
                                                End If
                                            End If
                                            ' idno_cb is computed as max plus 1 within the branch
                                            ' and activity, and idpersonaccountdraw is always 1.
                                            sqlQuery = "INSERT INTO chek  (idno_cb,idcentercost,idbranch,idprogramitems,firstked,idaccked,idperson,idpersonaccount, iddraw,idpersonaccountdraw,fnocb, idkindcb, fdbcr,     famount,frat,famountrat, fdate,fdatedue, fterm,fnote,idcurrancydue,fprcurrancydue,iduser,dateentry,idacckeddateinbank,idbank,fdateinbank) OUTPUT INSERTED.idno_cb values ((SELECT IIF(NOT MAX(idno_cb) IS NULL,MAX(idno_cb)+1,1) FROM chek where idprogramitems=@idprogramitems AND idbranch=@idbranch)
                                                                   ,Null        ,@idbranch,@idprogramitems,@firstked,@idaccked,@idperson,  @idpersonaccount, @iddraw,1,                 @fnocb, @idkindcb, @fdbcr,   @famount,0   ,0         , @fdate,@fdatedue, @fterm,@fnote,@idcurrancydue,@fprcurrancydue,@iduser,@dateentry,@idacckeddateinbank,@idbank,@fdateinbank)"
                                            ' @firstked is replaced in the SQL text by the literal
                                            ' 1 or 0 from the option, so it is never bound as a
                                            ' parameter.
                                            If optfirstked1.Checked = True Then
                                                sqlQuery = sqlQuery.Replace("@firstked", "1")
                                            Else
                                                sqlQuery = sqlQuery.Replace("@firstked", "0")
                                            End If


                                            command.CommandText = sqlQuery

                                            ' And binds tighter than Or. The paper is logged
                                            ' instead of stored when the person id is not numeric,
                                            ' or when an account number is given but no bank id
                                            ' was found or added. A row with an account number but
                                            ' no transfer date never looks up a bank, so it is
                                            ' always logged.
                                            If IsNumeric(idperson) = False Or fno_bank <> "" And fbank = "" Then
                                                ' The leading tab leaves the first column empty. The
                                                ' amount written is the remaining amount after its
                                                ' sign was dropped.
                                                sw.WriteLine(vbTab & fkindcb & vbTab & fnocb & vbTab & idno_s & vbTab & fno_bank & vbTab & fdate & vbTab & famountdue & vbTab & famountsdad & vbTab & fdebit & vbTab & fdatedue & vbTab & fperson & vbTab & fdraw & vbTab & fterm & vbTab & fdateinbank & vbTab & fnote)
                                                ok1 = True
                                            Else

                                                ' The person account is 1 with the first
                                                ' debit/credit option and 5 with the other.
                                                If optdbcr1.Checked = True Then
                                                    command.Parameters("@idpersonaccount").Value = 1
                                                Else
                                                    command.Parameters("@idpersonaccount").Value = 5
                                                End If

                                                command.Parameters("@idperson").Value = idperson


                                                command.Parameters("@iddraw").Value = drawby

                                                command.Parameters("@famount").Value = fdebit

                                                command.Parameters("@fnote").Value = fnote

                                                command.Parameters("@fterm").Value = fterm

                                                command.Parameters("@fnocb").Value = fnocb


                                                ' The due date is converted here for every stored
                                                ' row, not only the first.
                                                command.Parameters("@fdatedue").Value = Convert.ToDateTime(fdatedue)
                                                ' The transfer fields link to this import's journal
                                                ' entry and to the bank only when both are present;
                                                ' otherwise they are stored as NULL.
                                                If fbank <> "" And fdateinbank <> "" Then
                                                    command.Parameters("@idacckeddateinbank").Value = idaccked
                                                    command.Parameters("@idbank").Value = fbank
                                                    command.Parameters("@fdateinbank").Value = Convert.ToDateTime(fdateinbank)
                                                Else
                                                    command.Parameters("@idacckeddateinbank").Value = DBNull.Value
                                                    command.Parameters("@idbank").Value = DBNull.Value
                                                    command.Parameters("@fdateinbank").Value = DBNull.Value
                                                End If
                                                Dim idkindcb As Integer
                                                ' Only a kind cell equal to "شيك" gives kind 1; any
                                                ' other text, blank included, gives 2.
                                                If fkindcb = "شيك" Then
                                                    idkindcb = 1
                                                Else
                                                    idkindcb = 2
                                                End If
                                                command.Parameters("@idkindcb").Value = idkindcb

                                                command.ExecuteNonQuery()
                                            End If


                                        End If 'end if

                                    Next row

                                    ' All papers are committed at once after the last row. The log
                                    ' is closed after the success message and is named to the user
                                    ' only when a paper was written to it.
                                    transaction.Commit()
                                    MsgBox("تمت العملية بنجاح")
                                    sw.Close()
                                    If ok1 Then
                                        MsgBox("ملف الاوراق التى لم تسجل  " & nomfile)
                                        txtmsg.Text = "افتح الملف " & nomfile
                                    End If
                                Catch ex As Exception
                                    ' Any error inside the row loop rolls back the journal entry
                                    ' and every paper, then is logged under btnchek and shown.
                                    ' Banks added through the other connection stay.
                                    Try
                                        ' Attempt to roll back the transaction.
                                        transaction.Rollback()
                                        savrerr("btnchek", ex.ToString)

                                        MsgBox(ex.Message & " " & ex.Source)


                                    Catch ex2 As Exception
                                        ' Handles any errors that may have occurred 
                                        '  on the server that would cause the rollback to fail, 
                                        '  such as a closed connection.
                                        If (InStr(ex.ToString, "Failure creating file")) > 0 And trycount = 0 Then
                                            ' When the rollback itself fails and the original
                                            ' error was the provider error on the first pass, the
                                            ' whole import restarts with ACE; Continue While
                                            ' disposes the Using blocks first.
                                            trycount = 1
                                            Continue While
                                        End If
                                        ' Otherwise the rollback error is logged under btnchek2
                                        ' and shown.
                                        savrerr("btnchek2", ex2.ToString)

                                        MsgBox(ex2.Message & " " & ex2.Source)
                                    End Try

                                End Try
                                ' One full pass ends the loop, whether it committed or rolled
                                ' back.
                                Exit While
                            End Using
                        End Using
                    End Using

                End While
                ' Closes the Excel connection of the last pass.
                connExcel.Close()
            End If
        Catch ex As Exception
            ' Errors outside the transaction, such as a missing header column or a failed sheet
            ' read, are logged under btndbcr and shown.
            savrerr("btndbcr", ex.ToString)
            MessageBox.Show(ex.ToString)
        End Try
    End Sub

End Class
