' Imports an opening stock count from the first sheet of an Excel workbook into SQL Server, for
' the branch, activity, currency and store chosen on the form. The click handler checks those
' selections and finds a supplier person kind and a person group. It then opens the workbook
' through OLE DB and checks the headers with an empty query before reading Sheet1. Inside one
' transaction it inserts an accked journal entry and an invo_gard header built from the first data
' row. It then inserts one gard line for each row whose item (kind, name, color, size, farz)
' resolves to an iddet through a second connection. Rows with a quantity but no matching item go
' to a tab-separated text file instead, and everything commits at the end or is rolled back in the
' outer Catch.
Imports System.IO
Imports System.Data.SqlClient
Imports System.Data.OleDb

Partial Public Class Form1
    Inherits Form

    ''' <summary>
    ''' Runs the whole import on one click: selection checks, lookups, file choice, then a loop that
    ''' opens the workbook at most twice (Jet first, then ACE) and processes it once.
    ''' </summary>
    Private Sub btngard_Click(sender As Object, e As EventArgs) Handles btngard.Click
        ' The checks run in order (activity, branch, currency, store). Only the first empty id is
        ' reported, and its combo box gets the focus, so one click reports at most one missing
        ' selection.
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
        If idcurrancyseek.Text = "" Then
            MsgBox("اختار العملة")
            Cmbcurrancyseek.Focus()
            Exit Sub
        End If
        If idstorseek.Text = "" Then
            MsgBox("اختار المخزن")
            cmbstorseek.Focus()
            Exit Sub
        End If
        ' trycount stays 0 on the first pass. The inner Catch sets it to 1 and jumps back through
        ' the While loop, so an .xls file is then opened through ACE instead of Jet.
        Dim trycount As Integer = 0
        '----------------------------------------------------------------------
        Dim gidkindperson As String = ""
        ' Branch and activity ids are concatenated into the SQL text. The result is read from
        ' mseekrowdata, where column 1 holds the kind id, used later when a new person has to be
        ' created.
        seekdatarows(gmysqlkindperson & " where fkindperson='مورد' and idbranch=" & idbranchseek.Text & " and idprogramitems=" & idprogramitemsseek.Text, 2)
        ' gidkindperson is set only when a row came back and its second column is not null;
        ' otherwise it stays "" and the check further down stops the handler.
        If IsNothing(mseekrowdata) = False Then If IsDBNull(mseekrowdata(1)) = False Then gidkindperson = mseekrowdata(1)
        ' Cleared so the next seekdatarows result cannot be mistaken for this one.
        mseekrowdata = Nothing
        '----------------------------------------------------------------------
        Dim gidgroupperson As String = ""
        ' Ordered by idgroupperson, so the group id taken from mseekrowdata(1) is that of the
        ' first group of the branch and activity.
        seekdatarows(gmysqlgroupperson & " where idbranch=" & idbranchseek.Text & " and idprogramitems=" & idprogramitemsseek.Text & " order by idgroupperson ", 2)
        If IsNothing(mseekrowdata) = False Then If IsDBNull(mseekrowdata(1)) = False Then gidgroupperson = mseekrowdata(1)
        mseekrowdata = Nothing
        '----------------------------------------------------------------------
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
        ' Per-row item defaults: unit 1 and conversion factors 1 unless the item lookup finds
        ' units 2 or 3.
        Dim oldunit As Integer = 1
        Dim olddet As String = ""
        Dim txtunit As String = ""
        Dim fbkgun2 As Double = 1
        Dim fbkgun3 As Double = 1
        Dim txtexperson As String = ""
        Dim txtidperson As String = ""
        Dim OpenFileDialog1 As New OpenFileDialog
        With OpenFileDialog1
            ' FilterIndex 1 preselects *.xls. If the dialog is cancelled, nothing else happens.
            .Filter = "Excel files(*.xls)|*.xls|files(*.xlsx)|*.xlsx|All files (*.*)|*.*"
            .FilterIndex = 1
            .Title = "Import data from Excel file"
        End With
        If OpenFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            ' The loop body normally runs once and leaves through Exit While. It repeats only
            ' through Continue While or GoTo oo, after trycount has been set to 1.
            While 1
                Dim FileName = OpenFileDialog1.FileName
                Dim oleDbConn As OleDbConnection
                ' Jet is used only for an .xls file on the first attempt. An .xlsx file, any other
                ' extension, or a retry uses ACE. HDR=Yes makes the first sheet row the column
                ' names, and IMEX=1 reads mixed-type columns as text.
                If Path.GetExtension(FileName).ToUpper() = ".XLS" And trycount = 0 Then
                    oleDbConn = New OleDbConnection("provider=Microsoft.Jet.OLEDB.4.0;data source='" & FileName & "';Extended Properties='Excel 8.0; HDR=Yes; IMEX=1'")
                Else
                    oleDbConn = New OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;data source='" & FileName & "';Extended Properties='Excel 12.0; HDR=Yes; IMEX=1'")
                End If

                ' The condition 1=0 returns no rows but still fills the column schema, so the
                ' headers can be checked before any data is loaded.
                Dim oleDbAdapter = New OleDbDataAdapter("select * from [Sheet1$] where 1=0 ", oleDbConn)
                oleDbAdapter.TableMappings.Add("Table", "Test")
                Dim testDataTable As New DataTable
                Try
                    oleDbAdapter.Fill(testDataTable)
                Catch ex As Exception When InStr(ex.ToString(), "Failure creating file") > 0 And trycount = 0
                    trycount = 1
                    Continue While
                End Try
                ' Set to False by any mismatching header below, and never set back to True.
                Dim fldcolumn As Boolean = True
                ' Headers are checked by position, not case-sensitive, for the first eight columns
                ' only. Columns da_exp, too, da_s and size, which are read later, are not checked.
                If LCase(testDataTable.Columns(enum_gard.stor).ColumnName) <> "stor" Then fldcolumn = False
                If LCase(testDataTable.Columns(enum_gard.name).ColumnName) <> "name" Then fldcolumn = False
                If LCase(testDataTable.Columns(enum_gard.color).ColumnName) <> "color" Then fldcolumn = False
                If LCase(testDataTable.Columns(enum_gard.farz).ColumnName) <> "farz" Then fldcolumn = False
                If LCase(testDataTable.Columns(enum_gard.kind).ColumnName) <> "kind" Then fldcolumn = False
                If LCase(testDataTable.Columns(enum_gard.unit).ColumnName) <> "unit" Then fldcolumn = False
                If LCase(testDataTable.Columns(enum_gard.qu_s).ColumnName) <> "qu_s" Then fldcolumn = False
                If LCase(testDataTable.Columns(enum_gard.pr_s).ColumnName) <> "pr_s" Then fldcolumn = False

                If fldcolumn = False Then
                    MsgBox("اعمدة جدول الاكسل غير مطابقة مع النماذج القياسى")
                    ' Leaves the loop before any data is read or any database connection is
                    ' opened.
                    Exit While
                End If
                ' Reads every data row of Sheet1. With HDR=Yes the header row is not among them,
                ' and the rows are later walked in sheet order through Tables(0).
                oleDbAdapter = New OleDbDataAdapter("select * from [Sheet1$]", oleDbConn)
                oleDbAdapter.TableMappings.Add("Table", "Test")
                Dim dataSet As New DataSet
                oleDbAdapter.Fill(dataSet)
                ' connitems is a separate connection used only for item lookups, so those reads
                ' run outside the import transaction.
                Using connitems As New SqlClient.SqlConnection(conectstr)
                    connitems.Open()
                    Dim cmditems As SqlCommand = connitems.CreateCommand
                    cmditems.CommandTimeout = 300
                    ' mainms and maindbf are table names, not parameters. They are put into the
                    ' SQL by string Replace, so "id@ms" becomes "idgard" and "@dbf" becomes
                    ' "invo_gard".
                    Dim mainms As String = "gard"
                    Dim maindbf As String = "invo_gard"
                    Dim idaccked As String = ""
                    Dim idno_s As String = ""
                    '------------------------------------------------------------------------------------------------
                    Using connection As New SqlClient.SqlConnection(conectstr)
                        Dim command As SqlCommand
                        Dim transaction As SqlTransaction
                        connection.Open()
                        command = connection.CreateCommand()
                        command.CommandTimeout = 300
                        transaction = connection.BeginTransaction("SampleTransaction")
                        command.Connection = connection
                        command.Transaction = transaction
                        ' These parameters are added once and shared by the journal, header and
                        ' line inserts. @dateentry takes Now once, so every inserted row gets the
                        ' same entry time.
                        command.Parameters.AddWithValue("@idbranch", idbranchseek.Text)
                        command.Parameters.AddWithValue("@idprogramitems", idprogramitemsseek.Text)
                        command.Parameters.AddWithValue("@iduser", Giduser)
                        command.Parameters.AddWithValue("@dateentry", Now)
                        Dim showRewind As Boolean = False
                        Dim nomfile As String = ""
                        ' Built from day, month, year, hh:mm and the AM/PM designator. The Replace
                        ' turns a time of 02:07 into 02_07, because ":" is not allowed in a file
                        ' name. Two imports in the same minute produce the same name, and
                        ' StreamWriter overwrites the existing file.
                        nomfile = Now.Date.Day.ToString() & "_" & Month(Now) & "_" & Year(Now) & "_" & Now.ToString("hh:mm") & "_" & Now.ToString("tt") & ".txt"
                        nomfile = nomfile.Replace(":", "_")
                        Dim sw As New StreamWriter(Gcurdir & "\" & nomfile)
                        ' Header of the tab-separated list of rows whose item was not found. It
                        ' uses the same column order as the WriteLine in the row loop.
                        sw.WriteLine("kind" & Chr(9) & "name" & Chr(9) & "color" & Chr(9) & "size" & Chr(9) & "farz" & Chr(9) & "qu_s" & Chr(9) & "pr_s")
                        Try
                            '-----------------------------------------------------------
                            Dim txt_day As String = ""
                            Dim txtkind As String = ""
                            Dim txtname As String = ""
                            Dim txtcolor As String = "*"
                            Dim txtsize As String = "*"
                            Dim txtfarz As String = "*"
                            Dim txtfdate As String = ""
                            ' 1 marks the first data row, whose block creates the journal entry
                            ' and the invoice header. It is set to 2 after that block, so the
                            ' block runs once.
                            Dim rowcount As Integer = 1
                            ' Remembers the stor text of the last looked-up row, so consecutive
                            ' rows with the same store skip the lookup.
                            Dim oldstor As String = ""
                            Dim txtstor As String = ""
                            For Each row As DataRow In dataSet.Tables(0).Rows
                                ' Only the first data row supplies the entry date (da_s) and the
                                ' person (too), and these apply to every line. An invalid date
                                ' rolls everything back and skips to ngard.
                                If rowcount = 1 Then
                                    ' A null da_s leaves txtfdate as "", which fails IsDate and
                                    ' ends the import.
                                    If IsDBNull(row(enum_gard.da_s)) = False Then txtfdate = row(enum_gard.da_s).ToString
                                    If IsDate(txtfdate) = False Then
                                        ' The writer is closed before the rollback. GoTo ngard
                                        ' jumps to the end of the inner Using, so both connections
                                        ' are disposed and Exit While follows. The text file is
                                        ' left holding only its header.
                                        sw.Close()
                                        command.Transaction.Rollback()
                                        txtmsg.Text = "التاريخ غير صحيح da_s"
                                        idaccked = ""
                                        GoTo ngard
                                    End If
                                    ' IsDate and Convert.ToDateTime both follow the current
                                    ' culture, so any text accepted above converts here.
                                    Dim mfdate As DateTime = Convert.ToDateTime(txtfdate)
                                    command.Parameters.AddWithValue("@fdate", mfdate)
                                    If IsDBNull(row(enum_gard.too)) = False Then txtexperson = Trim(row(enum_gard.too).ToString)
                                    ' A blank too cell falls back to the fixed person name جرد.
                                    If txtexperson = "" Then txtexperson = "جرد"
                                    ' Cleared so a person id from an earlier run is not reused
                                    ' when the lookup fails.
                                    Gidpersonnew = ""
                                    If Trim(txtexperson) <> "" Then
                                        txtidperson = ""
                                        ' Exact match on the person name within the branch and
                                        ' activity. Doubling single quotes keeps a name containing
                                        ' an apostrophe valid inside the SQL literal.
                                        seekdatarows("select fperson,idperson from person  where fperson='" & txtexperson.Replace("'", "''") & "' and idbranch=" & idbranchseek.Text & " and idprogramitems=" & idprogramitemsseek.Text, 2)
                                        If IsNothing(mseekrowdata) = False Then
                                            If IsDBNull(mseekrowdata(1)) = False Then
                                                txtidperson = mseekrowdata(1)
                                                Gidpersonnew = mseekrowdata(1)
                                            End If
                                            mseekrowdata = Nothing
                                        End If
                                        If txtidperson = "" And Trim(txtexperson) <> "" Then
                                            ' When no person has that name, addeditperson is
                                            ' called with the group and kind found at the start.
                                            ' Its return value becomes the @idperson of the
                                            ' invoice header.
                                            Gidpersonnew = addeditperson(txtmsg, Me, gidgroupperson, "", "", "", "", "", "", "", "", gidkindperson, "", Trim(txtexperson), "", "", "", "", "", "", "", "", "", "", 0, False, False, False, False, False, False, False, "", 0, 0, "", "", "", "", "", "-", "", "", "", "", "", "", "", "", "", "", False, False, "", "", False, "", False, "", "", "", "", Nothing, idbranchseek.Text, idprogramitemsseek.Text, "", "", "", "")
                                        End If
                                    End If
                                    ' @faccked is used twice by the insert below, filling both
                                    ' faccked and facckedmanual with the same fixed text.
                                    command.Parameters.AddWithValue("@facckedcode", "")
                                    command.Parameters.AddWithValue("@faccked", "القيد الافتتاحى اول المدة جرد بضاعة")
                                    command.Parameters.AddWithValue("@facckedshort", "القيد الافتتاحى اول المدة جرد بضاعة")
                                    command.Parameters.AddWithValue("@fld", "gard")
                                    command.Parameters.AddWithValue("@autoked", TriState.True)
                                    ' The new idaccked is MAX+1 within the branch and activity, or
                                    ' 1 when there is none (a max of 41 gives 42). OUTPUT INSERTED
                                    ' returns it to the reader.
                                    command.CommandText = "INSERT INTO accked (idbranch,idprogramitems,idaccked,facckedcode,fdate,faccked,facckedmanual,facckedshort,fld,autoked,iduser,dateentry) OUTPUT INSERTED.idaccked values (@idbranch,@idprogramitems,(SELECT IIF(NOT MAX(idaccked) IS NULL,MAX(idaccked)+1,1) FROM accked where idprogramitems=@idprogramitems AND idbranch=@idbranch),@facckedcode,@fdate,@faccked,@faccked,@facckedshort,@fld,@autoked,@iduser,@dateentry)"
                                    ' The reader has to be closed before the command runs again,
                                    ' which is why both branches close it before going on.
                                    Dim readerked As SqlClient.SqlDataReader = command.ExecuteReader
                                    If readerked.HasRows Then
                                        readerked.Read()
                                        idaccked = readerked("idaccked")
                                        readerked.Close()
                                    Else
                                        sw.Close()
                                        readerked.Close()
                                        command.Transaction.Rollback()
                                        txtmsg.Text = "لم يتم تسجيل قيد"
                                        idaccked = ""
                                        GoTo ngard
                                    End If
                                    ' From here on the header and line inserts link to this
                                    ' journal entry through @idaccked.
                                    command.Parameters.AddWithValue("@idaccked", idaccked)
                                    command.Parameters.AddWithValue("@idcurrancyinvo", idcurrancyseek.Text)
                                    ' The rate is 1, and the insert below also copies
                                    ' @idcurrancyinvo and @fprcurrancyinvo into idcurrancy and
                                    ' fprcurrancy, so the document currency and the base currency
                                    ' are the same.
                                    command.Parameters.AddWithValue("@fprcurrancyinvo", 1)
                                    command.Parameters.AddWithValue("@idperson", Gidpersonnew)
                                    command.Parameters.AddWithValue("@idpersonaccount", 1)
                                    ' idno_s and fno_i are each MAX+1 per branch and activity,
                                    ' computed independently, so they can differ when existing
                                    ' invo_gard rows have different maxima.
                                    Dim mysql As String = "INSERT INTO @dbf (idno_s,idaccked,idbranch,idprogramitems,iduser,dateentry,idperson,idpersonaccount, fno_i, fdate,idcurrancyinvo,fprcurrancyinvo,idcurrancy,fprcurrancy) OUTPUT INSERTED.idno_s Values((SELECT IIF(NOT MAX(idno_s) IS NULL,MAX(idno_s)+1,1) FROM @dbf where idprogramitems=@idprogramitems AND idbranch=@idbranch),@idaccked,@idbranch,@idprogramitems,@iduser,@dateentry,@idperson,@idpersonaccount,(SELECT IIF(NOT MAX(fno_i) IS NULL,MAX(fno_i)+1,1) FROM @dbf where idprogramitems=@idprogramitems AND idbranch=@idbranch), @fdate,@idcurrancyinvo,@fprcurrancyinvo,@idcurrancyinvo,@fprcurrancyinvo)"
                                    mysql = mysql.Replace("@dbf", maindbf)
                                    command.CommandText = mysql
                                    Dim readerinvo As SqlClient.SqlDataReader = command.ExecuteReader
                                    If readerinvo.HasRows Then
                                        readerinvo.Read()
                                        idno_s = readerinvo("idno_s")
                                        ' @idno_s is added only when the header insert returned
                                        ' its id. Every gard line inserted later references it.
                                        command.Parameters.AddWithValue("@idno_s", idno_s)
                                    End If
                                    readerinvo.Close()
                                    ' Typed parameters declared once without values. Their values
                                    ' are set for each row just before the gard insert.
                                    command.Parameters.Add("@iddet", SqlDbType.VarChar)
                                    command.Parameters.Add("@fquntity", SqlDbType.Float)
                                    command.Parameters.Add("@fpr_s", SqlDbType.Float)
                                    command.Parameters.Add("@idstor", SqlDbType.VarChar)
                                    command.Parameters.Add("@fbkgun2", SqlDbType.Float)
                                    command.Parameters.Add("@fbkgun3", SqlDbType.Float)
                                    command.Parameters.Add("@idunit", SqlDbType.Int)
                                    command.Parameters.Add("@idexpdate", SqlDbType.VarChar)
                                    ' Constant line values shared by every gard line: no cost
                                    ' center, bonus, discount or tax, and a base unit factor of 1.
                                    command.Parameters.AddWithValue("@idcentercost", DBNull.Value)
                                    command.Parameters.AddWithValue("@fbouns", 0)
                                    command.Parameters.AddWithValue("@fqtow", 0)
                                    command.Parameters.AddWithValue("@fpr_sd", 0)
                                    command.Parameters.AddWithValue("@fpdis", 0)
                                    command.Parameters.AddWithValue("@fpotherdis", 0)
                                    command.Parameters.AddWithValue("@fbkg", 1)
                                    command.Parameters.AddWithValue("@fpvtax", 0)
                                    command.Parameters.AddWithValue("@fvtax", 0)
                                    command.Parameters.AddWithValue("@fpr_s2", 0)
                                    command.Parameters.AddWithValue("@fcomation_mandob", 0)
                                    command.Parameters.AddWithValue("@fp_mandob", 0)
                                    command.Parameters.AddWithValue("@fdet", "")
                                    command.Parameters.AddWithValue("@fbkgun1", 1)
                                    command.Parameters.AddWithValue("@fdateout", DBNull.Value)
                                    command.Parameters.AddWithValue("@fdatein", DBNull.Value)
                                End If
                                rowcount = 2
                                ' Reset for each row so a blank cell does not inherit the previous
                                ' row's value.
                                txtkind = ""
                                txtname = ""
                                txtcolor = "*"
                                txtsize = "*"
                                txtfarz = "*"
                                If IsDBNull(row(enum_gard.kind)) = False Then txtkind = Trim(row(enum_gard.kind).ToString)
                                If IsDBNull(row(enum_gard.name)) = False Then txtname = Trim(row(enum_gard.name).ToString)
                                If IsDBNull(row(enum_gard.color)) = False Then txtcolor = Trim(row(enum_gard.color).ToString)
                                If IsDBNull(row(enum_gard.size)) = False Then txtsize = Trim(row(enum_gard.size).ToString)
                                If IsDBNull(row(enum_gard.farz)) = False Then txtfarz = Trim(row(enum_gard.farz).ToString)
                                ' "لا", an empty string and "0" all become "*". A color of 0 is
                                ' therefore matched against items whose fcolor is "*".
                                If Trim(txtcolor) = "لا" Or Trim(txtcolor) = "" Or Trim(txtcolor) = "0" Then txtcolor = "*"
                                If Trim(txtsize) = "لا" Or Trim(txtsize) = "" Or Trim(txtsize) = "0" Then txtsize = "*"
                                If Trim(txtfarz) = "لا" Or Trim(txtfarz) = "" Or Trim(txtfarz) = "0" Then txtfarz = "*"
                                ' olddet stays "" when the item lookup finds nothing, which later
                                ' sends the row to the text file.
                                olddet = ""
                                oldunit = 1
                                fbkgun2 = 1
                                fbkgun3 = 1
                                txtunit = ""
                                If IsDBNull(row(enum_gard.unit)) = False Then txtunit = row(enum_gard.unit)
                                ' cmditems is reused for every row, so the previous row's
                                ' parameters are removed before new ones are added.
                                cmditems.Parameters.Clear()
                                cmditems.Parameters.AddWithValue("@fkind", txtkind)
                                cmditems.Parameters.AddWithValue("@fname", txtname)
                                cmditems.Parameters.AddWithValue("@fcolor", txtcolor)
                                cmditems.Parameters.AddWithValue("@fsize", txtsize)
                                cmditems.Parameters.AddWithValue("@ffarz", txtfarz)
                                ' Walks kind, name, color, size, farz, det and units with left
                                ' joins and returns one row per unit defined for the matching det.
                                ' idprogramitems is concatenated; the item text goes in as
                                ' parameters.
                                cmditems.CommandText = "Select funit,maindet.iddet,mainunits.idunit,mainunits.fbkg,mainunits.fpreminut,maindet.fexpdate,maindet.ftaxp,maindet.fcombin,maindet.fser
        from main 
        left join kind On kind.idkind=main.idkind
        left join maincolor On maincolor.idname=main.idname
        left join mainsize On mainsize.idcolor=maincolor.idcolor
        left join mainfarz On mainfarz.idsize=mainsize.idsize
        left join maindet On maindet.idfarz=mainfarz.idfarz
        left join mainunits on mainunits.iddet=maindet.iddet where idprogramitems=" & idprogramitemsseek.Text & " and fkind=@fkind and fname=@fname and fcolor=@fcolor and fsize=@fsize and ffarz=@ffarz"
                                Dim readeritems As SqlClient.SqlDataReader = cmditems.ExecuteReader
                                If readeritems.HasRows Then
                                    While readeritems.Read
                                        ' When several rows match, the last one read sets olddet.
                                        ' Units 2 and 3 give their fbkg as conversion factors, and
                                        ' oldunit becomes 2 or 3 only when the sheet unit text
                                        ' equals that unit's funit. For example, with box as unit
                                        ' 2 (fbkg 12) and carton as unit 3 (fbkg 48), a row with
                                        ' unit box gets oldunit 2, fbkgun2 12 and fbkgun3 48.
                                        olddet = readeritems("iddet")
                                        If readeritems("idunit") = 2 Then fbkgun2 = readeritems("fbkg")
                                        If readeritems("idunit") = 2 And txtunit = readeritems("funit") Then oldunit = 2
                                        If readeritems("idunit") = 3 Then fbkgun3 = readeritems("fbkg")
                                        If readeritems("idunit") = 3 And txtunit = readeritems("funit") Then oldunit = 3
                                    End While
                                End If
                                readeritems.Close()
                                '---------------------------------------------------------------------------
                                Dim txt_fquntity As String = ""
                                Dim txt_fpr_s As String = ""
                                ' Only a numeric, non-zero quantity is kept. A quantity of 0 or
                                ' text leaves txt_fquntity blank, and the row is skipped without
                                ' an insert or a log line.
                                If IsDBNull(row(enum_gard.qu_s)) = False Then If IsNumeric(row(enum_gard.qu_s)) Then If Val(row(enum_gard.qu_s)) <> 0 Then txt_fquntity = row(enum_gard.qu_s)
                                ' A non-numeric or null price stays blank here and becomes "0" a
                                ' few lines below.
                                If IsDBNull(row(enum_gard.pr_s)) = False Then If IsNumeric(row(enum_gard.pr_s)) Then txt_fpr_s = row(enum_gard.pr_s)
                                ' When lblshowstor is visible, the store comes from column stor, looked
                                ' up by name or added. oldstor skips the lookup while consecutive rows
                                ' name the same store. A blank stor falls back to the store chosen
                                ' on the form, and the next row naming a store looks it up again.
                                If lblshowstor.Visible = True And IsDBNull(row(enum_gard.stor)) = False Then
                                    If oldstor <> row(enum_gard.stor) Then
                                        Dim lblstor As New Label
                                        lblstor.Text = ""
                                        ' seekid writes the found store id into the temporary
                                        ' label, and a blank label means the store name is not on
                                        ' file.
                                        seekid("stor", "fstor", row(enum_gard.stor).ToString, "", "", lblstor, "idstor", " and idprogramitems=" & idprogramitemsseek.Text & " and idbranch=" & idbranchseek.Text)
                                        If lblstor.Text <> "" Then
                                            txtstor = lblstor.Text
                                        Else
                                            ' A store name that is not found is added, with
                                            ' txtstor passed as the last argument. txtstor is then
                                            ' used as this row's store id.
                                            savenew("stor", "fstor", row(enum_gard.stor), "idbranch", idbranchseek.Text, "idprogramitems", idprogramitemsseek.Text, True, "", "", "idstor", txtstor)
                                        End If
                                        oldstor = row(enum_gard.stor)
                                    End If
                                Else
                                    txtstor = idstorseek.Text
                                    oldstor = ""
                                End If
                                If txt_fpr_s = "" Then txt_fpr_s = "0"
                                ' Rows lacking either a quantity or a store produce nothing at
                                ' all.
                                If txt_fquntity <> "" And txtstor <> "" Then
                                    If olddet <> "" Then
                                        ' With chkenterexdate unchecked, every line gets a null
                                        ' expiry date.
                                        If chkenterexdate.Checked = True Then '------------------------------------------------
                                            txt_day = ""
                                            If IsDBNull(row(enum_gard.da_exp)) = False Then
                                                ' Only a real date in da_exp is kept, formatted
                                                ' yyyy/MM/dd. Any other value leaves txt_day blank,
                                                ' and the blank is still passed to savenew.
                                                If IsDate(row(enum_gard.da_exp)) Then txt_day = Format(row(enum_gard.da_exp), "yyyy/MM/dd")
                                            End If
                                            ' 1900/01/01 is stored as null. A blank txt_day goes
                                            ' to the Else branch like any other date.
                                            If txt_day = "1900/01/01" Then
                                                command.Parameters("@idexpdate").Value = DBNull.Value
                                            Else
                                                Dim idexpd As Long = 0
                                                ' The expiry date text is resolved to an id through
                                                ' the expdate table. idexpd receives that id, and it
                                                ' becomes this line's @idexpdate.
                                                Call savenew("expdate", "fexpdate", txt_day, "", "", "", "", True, "", "", "idexpdate", idexpd)
                                                command.Parameters("@idexpdate").Value = idexpd
                                            End If
                                        Else
                                            command.Parameters("@idexpdate").Value = DBNull.Value
                                        End If
                                        ' The new idgard is MAX+1 per branch and activity,
                                        ' computed inside the transaction, so lines inserted
                                        ' earlier in this run count toward the max.
                                        Dim mysql As String = "INSERT INTO @ms (idcentercost,id@ms,idbranch,idprogramitems,iduser,dateentry,idno_s,idexpdate,idstor,iddet,idunit, fbkg,fquntity,fbouns,fqtow,fpr_sd,fpdis,fpotherdis,fpr_s,fpr_s2,fpvtax,fvtax ,fdet,fp_mandob,fcomation_mandob,fbkgun1,fbkgun2,fbkgun3,fdateout,fdatein) OUTPUT INSERTED.id@ms as id Values(@idcentercost,(SELECT IIF(NOT MAX(id@ms) IS NULL,MAX(id@ms)+1,1) FROM @ms where idprogramitems=@idprogramitems AND idbranch=@idbranch),@idbranch,@idprogramitems,@iduser,@dateentry,@idno_s,@idexpdate,@idstor,@iddet,@idunit,@fbkg,@fquntity,@fbouns,@fqtow,@fpr_sd,@fpdis,@fpotherdis,@fpr_s,@fpr_s2,@fpvtax,@fvtax,@fdet,@fp_mandob,@fcomation_mandob,@fbkgun1,@fbkgun2,@fbkgun3,@fdateout,@fdatein)"
                                        mysql = mysql.Replace("@ms", mainms)
                                        command.CommandText = mysql
                                        ' Quantity comes from the raw cell, not from the trimmed
                                        ' string. The price string is converted by the Float
                                        ' parameter.
                                        command.Parameters("@fquntity").Value = row(enum_gard.qu_s)
                                        command.Parameters("@fpr_s").Value = txt_fpr_s
                                        command.Parameters("@idstor").Value = txtstor
                                        command.Parameters("@iddet").Value = olddet
                                        command.Parameters("@idunit").Value = oldunit
                                        command.Parameters("@fbkgun2").Value = fbkgun2
                                        command.Parameters("@fbkgun3").Value = fbkgun3
                                        ' The OUTPUT id is not read here; ExecuteNonQuery discards
                                        ' it.
                                        command.ExecuteNonQuery()
                                    Else
                                        ' showRewind makes the end of the import report the log
                                        ' file name.
                                        showRewind = True
                                        ' Same column order as the header line, with the
                                        ' normalized color, size and farz values and the price
                                        ' already defaulted to 0.
                                        sw.WriteLine(txtkind & Chr(9) & txtname & Chr(9) & txtcolor & Chr(9) & txtsize & Chr(9) & txtfarz & Chr(9) & txt_fquntity & Chr(9) & txt_fpr_s)
                                    End If
                                End If
                            Next
                            ' Commits only after every row has been handled. Any exception before
                            ' this undoes the journal entry, the header and all lines together.
                            command.Transaction.Commit()
                            oleDbConn.Close()
                            MsgBox("  تمت العملية بنجاح ")
                            ' A second message reminds the user to recalculate item cost prices
                            ' after the import.
                            MsgBox("  يراعى تنفيذ اعادة حساب اسعار تكلفة الاصناف ")
                            sw.Close()
                            ' The log file name is shown only when at least one row had no item
                            ' definition.
                            If showRewind = True Then
                                MsgBox("ملف الاصناف التى لم تسجل ارصدتها لعدم وجود تعريف لها   " & nomfile)
                                txtmsg.Text = "افتح الملف " & nomfile
                            End If
                        Catch ex As Exception
                            sw.Close()
                            Try
                                command.Transaction.Rollback()
                                savrerr("btngard", ex.ToString())
                                MsgBox(ex.Message & " " & ex.Source)
                            Catch ex2 As Exception
                                ' Reached only when the rollback itself throws. On the first
                                ' attempt, if the original error mentions Failure creating file,
                                ' GoTo oo leaves both Using blocks and repeats the loop with ACE.
                                ' Otherwise the original error is saved under btngard2 and the
                                ' rollback error is shown.
                                If InStr(ex.ToString(), "Failure creating file") > 0 And trycount = 0 Then
                                    trycount = 1
                                    GoTo oo
                                Else
                                    savrerr("btngard2", ex.ToString())
                                    MsgBox(ex2.Message & " " & ex2.Source)
                                End If
                            End Try
                        End Try
' Target of the early exits after a rollback. Execution continues through both End Using
' statements to Exit While.
ngard:
                    End Using
                End Using
                ' Ends the loop after one full pass, whether it committed, rolled back or stopped
                ' early.
                Exit While
' Last point of the loop body, so GoTo oo starts the next pass with trycount already 1.
oo:
            End While
        End If
    End Sub
End Class
