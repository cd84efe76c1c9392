Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.IO

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Imports persons from Sheet1, whose columns are those of enum_person in that order. The group
    ''' and kind named on a row are found or added in this branch and activity (an empty one takes
    ''' the first group or the customer kind), the representative is the person of that name, and a
    ''' person already there by name is not added again.
    ''' </summary>
    Private Sub Btnperson_Click(sender As Object, e As EventArgs) Handles Btnperson.Click
        ' Both ids are pasted into the SQL text of the lookups below, so the handler stops here,
        ' focusing the matching combo box, until an activity and a branch are chosen.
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
        Dim gidkindperson As String = ""
        Dim gidgroupperson As String = ""
        Dim OpenFileDialog1 As New OpenFileDialog()
        Try
            ' seekdatarows leaves its row in mseekrowdata, and element 1 of that row is taken as
            ' the id. A missing row or a DBNull id leaves the default empty, which the checks
            ' below turn into a message. Clearing mseekrowdata keeps this row from being read as
            ' the result of the next lookup.
            seekdatarows(gmysqlkindperson & " where fkindperson='عميل' and idbranch=" & idbranchseek.Text & " and idprogramitems=" & idprogramitemsseek.Text, 2)
            If Not IsNothing(mseekrowdata) Then
                If Not IsDBNull(mseekrowdata(1)) Then
                    gidkindperson = mseekrowdata(1)
                End If
                mseekrowdata = Nothing
            End If
            ' The order by id decides which group of this branch and activity becomes the default
            ' for rows whose group cell is blank.
            seekdatarows(gmysqlgroupperson & " where idbranch=" & idbranchseek.Text & " and idprogramitems=" & idprogramitemsseek.Text & " order by idgroupperson ", 2)
            If Not IsNothing(mseekrowdata) Then
                If Not IsDBNull(mseekrowdata(1)) Then
                    gidgroupperson = mseekrowdata(1)
                End If
                mseekrowdata = Nothing
            End If
            ' The user, the default group and the customer kind are checked in that order, and the
            ' first one missing stops the import before any file is chosen.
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
                ' The .xls filter is preselected; readsheet1 picks the OLE DB provider from the
                ' extension of the file actually chosen.
                .Filter = "Excel files(*.xls)|*.xls|files(*.xlsx)|*.xlsx|All files (*.*)|*.*"
                .FilterIndex = 1
                .Title = "Import data from Excel file"
            End With
            If OpenFileDialog1.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                ' Nothing means the header check failed and readsheet1 has already shown its
                ' message, so nothing is imported. Any other read error is thrown and ends in the
                ' Catch below.
                Dim mtable As DataTable = readsheet1(OpenFileDialog1.FileName, [Enum].GetNames(GetType(enum_person)))
                If IsNothing(mtable) Then Exit Sub
                ' One connection and one command serve every row. The branch and activity
                ' parameters are bound once, and only @fperson changes, first for the duplicate
                ' check and then for the representative.
                Using conn As New SqlConnection(conectstr)
                    conn.Open()
                    Dim command As SqlCommand = conn.CreateCommand()
                    command.CommandTimeout = 300
                    command.CommandText = "Select idperson from person where fperson=@fperson and idbranch=@idbranch and idprogramitems=@idprogramitems"
                    command.Parameters.AddWithValue("@idbranch", idbranchseek.Text)
                    command.Parameters.AddWithValue("@idprogramitems", idprogramitemsseek.Text)
                    command.Parameters.Add("@fperson", SqlDbType.NVarChar)
                    For Each r As DataRow In mtable.Rows
                        ' A cell is picked by the enum's numeric value used as the column index,
                        ' the order readsheet1 matched against the headers. DBNull reads as an
                        ' empty string and any other value as its trimmed text, so " abc " gives
                        ' "abc".
                        Dim mcell = Function(mcol As enum_person) If(IsDBNull(r(mcol)), "", Trim(r(mcol).ToString))
                        Dim mperson As String = mcell(enum_person.fperson)
                        ' A row without a name is skipped without a message.
                        If mperson = "" Then Continue For
                        command.Parameters("@fperson").Value = mperson
                        ' ExecuteScalar gives Nothing when no person of that name exists in this
                        ' branch and activity, so any returned value, even DBNull for a null id,
                        ' skips the row.
                        If Not IsNothing(command.ExecuteScalar()) Then Continue For
                        ' The default group is kept when the group cell is blank. Otherwise
                        ' savenew is called with the group name, this branch and activity, and
                        ' midgroup as its last argument. The kind below follows the same pattern,
                        ' with the customer-kind default.
                        Dim midgroup As String = gidgroupperson
                        If mcell(enum_person.fgroupperson) <> "" Then
                            savenew("groupperson", "fgroupperson", mcell(enum_person.fgroupperson), "idbranch", idbranchseek.Text, "", "", True, "idprogramitems", idprogramitemsseek.Text, "idgroupperson", midgroup)
                        End If
                        Dim midkind As String = gidkindperson
                        If mcell(enum_person.fkindperson) <> "" Then
                            savenew("kindperson", "fkindperson", mcell(enum_person.fkindperson), "idbranch", idbranchseek.Text, "", "", True, "idprogramitems", idprogramitemsseek.Text, "idkindperson", midkind)
                        End If
                        ' The representative is found by name with the same command.
                        ' Convert.ToString turns Nothing or DBNull into an empty string, so an
                        ' unknown representative is stored as none and is not added. The next row
                        ' sets @fperson again before its own duplicate check.
                        Dim midmandob As String = ""
                        If mcell(enum_person.fmandob) <> "" Then
                            command.Parameters("@fperson").Value = mcell(enum_person.fmandob)
                            midmandob = Convert.ToString(command.ExecuteScalar())
                        End If
                        ' Val reads the leading number of the price-list cell, so "" gives 0 and
                        ' "3x" gives 3. The returned id is also left in the shared Gidpersonnew.
                        Gidpersonnew = addeditperson(txtmsg, Me, midgroup, midmandob, mcell(enum_person.fcodeperson), "", "", "", "", "", "", midkind, "", mperson,
                            "", mcell(enum_person.fgov), mcell(enum_person.fcity), mcell(enum_person.fadres), mcell(enum_person.ftel1), mcell(enum_person.ftel2), mcell(enum_person.ftel3), mcell(enum_person.ftel4), mcell(enum_person.femail), "", 0,
                            False, False, False, False, False, False, False, mcell(enum_person.fnote), Val(mcell(enum_person.fpr_rlist)), 0,
                            "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "",
                            False, "", "", "", False, "", False, "", "", "", "", Nothing,
                            idbranchseek.Text, idprogramitemsseek.Text, mcell(enum_person.ftaxcard), mcell(enum_person.ftaxnofile), mcell(enum_person.finsuranceno), "")
                        ' A non-numeric result counts as a failure for this one row only: the
                        ' message names the person, and the loop goes on with the next row.
                        If Not IsNumeric(Gidpersonnew) Then
                            MsgBox("لم يسجل " & mperson)
                        End If
                    Next
                End Using
                ' Shown once after the loop, even when some rows reported a failure.
                MsgBox("تمت العملية بنجاح")
            End If
        Catch ex As Exception
            ' Rows added before an exception are not undone by this handler. The full exception
            ' text is logged under Btnperson and then shown.
            savrerr("Btnperson", ex.ToString)
            MessageBox.Show(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Imports items from Sheet1, whose columns are those of enum_defsanf in that order. For each
    ''' row with a name the kind, name, colour, size and farz are found or added ("*" for an absent
    ''' colour, size or farz, as btngard looks them up), the companies are persons of the supplier
    ''' kind, insertintomain_det_units stores the item with its units, prices and the G settings of
    ''' the row, and savecodes stores its codes.
    ''' </summary>
    Private Sub btnimportfromexcel_Click(sender As Object, e As EventArgs) Handles btnimportfromexcel.Click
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
        Dim gidkindperson As String = ""
        ' Unlike the person import, the default kind here is the supplier kind, because it is
        ' given to the companies added below. These lookups and checks run before the Try, so an
        ' exception in them is not handled by this method's Catch.
        seekdatarows(gmysqlkindperson & " where fkindperson='مورد' and idbranch=" & idbranchseek.Text & " and idprogramitems=" & idprogramitemsseek.Text, 2)
        ' Nested on one line: the id is taken only when a row came back and its element 1 is not
        ' DBNull.
        If IsNothing(mseekrowdata) = False Then If IsDBNull(mseekrowdata(1)) = False Then gidkindperson = mseekrowdata(1)
        mseekrowdata = Nothing
        Dim gidgroupperson As String = ""
        seekdatarows(gmysqlgroupperson & " where idbranch=" & idbranchseek.Text & " and idprogramitems=" & idprogramitemsseek.Text & " order by idgroupperson ", 2)
        If IsNothing(mseekrowdata) = False Then If IsDBNull(mseekrowdata(1)) = False Then gidgroupperson = mseekrowdata(1)
        mseekrowdata = Nothing
        ' The same three prerequisites as the person import, checked in the same order.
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
        Dim OpenFileDialog1 As New OpenFileDialog()
        With OpenFileDialog1
            .Filter = "Excel files(*.xls)|*.xls|files(*.xlsx)|*.xlsx|All files (*.*)|*.*"
            .FilterIndex = 1
            .Title = "Import data from Excel file"
        End With
        Try
            If OpenFileDialog1.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                ' The sheet is checked against every enum_defsanf name except fcount, so the
                ' expected headers are the remaining names in enum order.
                Dim mtable As DataTable = readsheet1(OpenFileDialog1.FileName, [Enum].GetNames(GetType(enum_defsanf)).Where(Function(n) n <> "fcount").ToArray())
                If IsNothing(mtable) Then Exit Sub
                For Each r As DataRow In mtable.Rows
                    Dim mcell = Function(mcol As enum_defsanf) If(IsDBNull(r(mcol)), "", Trim(r(mcol).ToString))
                    ' mnum reads the leading number of a cell with Val, so "" gives 0 and "12.5
                    ' kg" gives 12.5. mflag is true only for "1" or "true" in any letter case, so
                    ' "yes" counts as false.
                    Dim mnum = Function(mcol As enum_defsanf) Val(mcell(mcol))
                    Dim mflag = Function(mcol As enum_defsanf) mcell(mcol) = "1" Or LCase(mcell(mcol)) = "true"
                    ' Rows without an item name are skipped before any shared field is touched.
                    If mcell(enum_defsanf.name) = "" Then Continue For
                    ' The settings and prices of this row only.
                    Gfmodel = mcell(enum_defsanf.nomodel)
                    Gtaxp = mnum(enum_defsanf.taxprcent)
                    Gfqunit1_max = mnum(enum_defsanf.qu_max)
                    Gfqunit1_min = mnum(enum_defsanf.qu_min)
                    Galarm_s = mflag(enum_defsanf.alarm)
                    Gftxtalarm_s = mcell(enum_defsanf.txtalarm)
                    Gpdis_w = mnum(enum_defsanf.vaw)
                    Gefect_w = mcell(enum_defsanf.efectw)
                    Gpdis_s1 = mnum(enum_defsanf.vas)
                    Gefect_s = mcell(enum_defsanf.efects)
                    Gfnote = mcell(enum_defsanf.REMm)
                    Gexpdate = mflag(enum_defsanf.da_expopt)
                    ' Unit 1 has five price lists plus a market price, unit 2 the same, and unit 3
                    ' only its first price list. Every field is assigned on each row, so a blank
                    ' cell resets it to 0 or "" instead of keeping the previous item's value.
                    mpr_r1un1 = mnum(enum_defsanf.pr_run1)
                    mpr_r2un1 = mnum(enum_defsanf.pr_r2un1)
                    mpr_r3un1 = mnum(enum_defsanf.pr_r3un1)
                    mpr_r4un1 = mnum(enum_defsanf.pr_r4un1)
                    mpr_r5un1 = mnum(enum_defsanf.pr_r5un1)
                    mpr_marketun1 = mnum(enum_defsanf.pr_s)
                    mpr_r1un2 = mnum(enum_defsanf.pr_run2)
                    mpr_r2un2 = mnum(enum_defsanf.pr_r2un2)
                    mpr_r3un2 = mnum(enum_defsanf.pr_r3un2)
                    mpr_r4un2 = mnum(enum_defsanf.pr_r4un2)
                    mpr_r5un2 = mnum(enum_defsanf.pr_r5un2)
                    mpr_marketun2 = mnum(enum_defsanf.pr_s2)
                    mpr_r1un3 = mnum(enum_defsanf.pr_run3)
                    ' The companies are persons of the supplier kind, added when missing.
                    Dim mcompanies(2) As String
                    Dim mcompanycols() As enum_defsanf = {enum_defsanf.company, enum_defsanf.company2, enum_defsanf.company3}
                    For i As Integer = 0 To 2
                        mcompanies(i) = ""
                        Dim mcompany As String = mcell(mcompanycols(i))
                        If mcompany = "" Then Continue For
                        ' A new Label per company starts empty, so a failed seekid leaves the id
                        ' blank rather than carrying the previous company's id. The extra clause
                        ' limits the search to this activity and branch.
                        Dim lblperson As New Label
                        seekid("person", "fperson", mcompany, "", "", lblperson, "idperson", " and idprogramitems=" & idprogramitemsseek.Text & " and idbranch=" & idbranchseek.Text)
                        mcompanies(i) = lblperson.Text
                        ' A company that is not found is added as a person with the default group
                        ' and the supplier kind, and the returned id is used in its place.
                        If mcompanies(i) = "" Then
                            mcompanies(i) = addeditperson(txtmsg, Me, gidgroupperson, "", "", "", "", "", "", "", "", gidkindperson, "", mcompany, "", "", "", "", "", "", "", "", "", "", 0, False, False, False, False, False, False, False, "", 0, 0, "", "", "", "", "", "-", "", "", "", "", "", "", "", "", "", "", False, False, "", "", False, "", False, "", "", "", "", Nothing, idbranchseek.Text, idprogramitemsseek.Text, "", "", "", "")
                        End If
                    Next
                    ' The three company ids, blank where the column was empty, are handed on
                    ' through these shared fields.
                    Gidpersonnew = mcompanies(0)
                    Gidpersonnew2 = mcompanies(1)
                    Gidpersonnew3 = mcompanies(2)
                    ' "لا", blank or "0" means the attribute is absent and is stored as "*".
                    Dim mparts() As String = {mcell(enum_defsanf.color), mcell(enum_defsanf.size), mcell(enum_defsanf.farz)}
                    For i As Integer = 0 To 2
                        ' For example, a size of "0" or a blank farz becomes "*", so an item
                        ' without them still gets a colour, size and farz row.
                        If mparts(i) = "لا" Or mparts(i) = "" Or mparts(i) = "0" Then mparts(i) = "*"
                    Next
                    ' Each level is found or added under the id of the level above: kind under the
                    ' activity, name under the kind, colour under the name, size under the colour,
                    ' and farz under the size. When a level yields no id the chain stops, idfarz
                    ' stays empty, and the insert below gets no farz id.
                    Dim idkind As String = "", idname As String = "", idcolor As String = "", idsize As String = "", idfarz As String = ""
                    savenew("kind", "fkind", mcell(enum_defsanf.kind), "idprogramitems", idprogramitemsseek.Text, "", "", True, "", "", "idkind", idkind)
                    If idkind <> "" Then savenew("main", "fname", mcell(enum_defsanf.name), "idkind", idkind, "", "", True, "", "", "idname", idname)
                    If idname <> "" Then savenew("maincolor", "fcolor", mparts(0), "idname", idname, "", "", True, "", "", "idcolor", idcolor)
                    If idcolor <> "" Then savenew("mainsize", "fsize", mparts(1), "idcolor", idcolor, "", "", True, "", "", "idsize", idsize)
                    If idsize <> "" Then savenew("mainfarz", "ffarz", mparts(2), "idsize", idsize, "", "", True, "", "", "idfarz", idfarz)
                    ' The highest filled unit column decides the count. A unit-3 name gives 3 even
                    ' when unit 2 is blank, and neither gives 1.
                    Dim moreunit As Integer = 1
                    If mcell(enum_defsanf.un2) <> "" Then moreunit = 2
                    If mcell(enum_defsanf.un3) <> "" Then moreunit = 3
                    Dim iddet As String = ""
                    ' Unit 1 has factor 1, while qu2 and qu3 are the cells' factors for units 2
                    ' and 3, 0 when blank. iddet is passed in empty and is tested afterwards as
                    ' the new detail id.
                    insertintomain_det_units(idfarz, iddet, 1, moreunit, idbranchseek.Text, mcell(enum_defsanf.un1), 1, mcell(enum_defsanf.un2), mnum(enum_defsanf.qu2),
                                             mcell(enum_defsanf.un3), mnum(enum_defsanf.qu3), idprogramitemsseek.Text, mcell(enum_defsanf.code), "", "", "")
                    ' An empty iddet means the item was not stored, so its codes are skipped and
                    ' the next row continues.
                    If iddet = "" Then
                        MsgBox("لم يسجل " & mcell(enum_defsanf.name))
                        Continue For
                    End If
                    ' The main and second codes belong to unit 1 and the other two to units 2 and
                    ' 3. i + 1 numbers them 1 to 4 by column, and blank code cells are not saved.
                    Dim mcodes() As enum_defsanf = {enum_defsanf.code, enum_defsanf.code2, enum_defsanf.codeun2, enum_defsanf.codeun3}
                    Dim mcodeunits() As String = {"1", "1", "2", "3"}
                    For i As Integer = 0 To 3
                        If mcell(mcodes(i)) <> "" Then savecodes(iddet, mcodeunits(i), i + 1, mcell(mcodes(i)))
                    Next
                Next
                ' Shown once after all rows, including when single rows were reported as not
                ' stored.
                MsgBox("تمت العملية بنجاح")
            End If
        Catch ex As Exception
            ' Earlier rows stay stored. The full exception text is logged under btnimportfromexcel
            ' and shown.
            savrerr("btnimportfromexcel", ex.ToString)
            MessageBox.Show(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Reads Sheet1 of the file as the other imports do: Jet for an .xls file on the first try,
    ''' ACE otherwise and for an .xls file that Jet cannot open. Returns Nothing, after the
    ''' message, when the sheet's columns are not mcolumns in that order.
    ''' </summary>
    Private Function readsheet1(filepath1 As String, mcolumns As String()) As DataTable
        ' trycount is 0 on the first attempt and 1 on the single retry with the ACE provider.
        Dim trycount As Integer = 0
        While True
            Dim ocn As OleDbConnection
            ' An .xls file is first opened with Jet; an .xlsx file, any other extension, or the
            ' retry after a Jet failure uses ACE. HDR=Yes makes the first row the column names,
            ' and IMEX=1 reads columns of mixed types as text.
            If Path.GetExtension(filepath1).ToUpper = ".XLS" And trycount = 0 Then
                ocn = New OleDbConnection("provider=Microsoft.Jet.OLEDB.4.0;data source='" & filepath1 & "';Extended Properties='Excel 8.0; HDR=Yes; IMEX=1'")
            Else
                ocn = New OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;data source='" & filepath1 & "';Extended Properties='Excel 12.0; HDR=Yes; IMEX=1'")
            End If
            Try
                ' The WHERE 1=0 query returns only the columns, so the headers are checked before
                ' any data is loaded.
                Dim oda As New OleDbDataAdapter("select * from [Sheet1$] where 1=0 ", ocn)
                oda.TableMappings.Add("Table", "Test")
                Dim dsxcel As New DataTable()
                oda.Fill(dsxcel)
                For i As Integer = 0 To mcolumns.Length - 1
                    ' Headers are compared by position, ignoring case. Extra columns after the
                    ' expected ones are allowed, but a sheet with fewer columns fails: 3 columns
                    ' against 4 names fails at i = 3.
                    If dsxcel.Columns.Count <= i OrElse LCase(dsxcel.Columns(i).ColumnName) <> LCase(mcolumns(i)) Then
                        MsgBox("اعمدة جدول الاكسل غير مطابقة مع النماذج القياسى")
                        Return Nothing
                    End If
                Next
                ' The same connection is read again in full; the mapping renames the filled table,
                ' and the single table of the DataSet is returned.
                oda = New OleDbDataAdapter("select * from [Sheet1$]", ocn)
                oda.TableMappings.Add("Table", "Test")
                Dim ds As New DataSet()
                oda.Fill(ds)
                Return ds.Tables(0)
            Catch ex As Exception When InStr(ex.ToString, "Failure creating file") > 0 And trycount = 0
                trycount = 1
            Finally
                ' Runs on every exit from the Try, including the returns and the retry, so no
                ' attempt leaves its connection open.
                ocn.Close()
            End Try
        End While
        Return Nothing
    End Function
End Class
