''' <summary>The four Excel imports that the first commit holds, run from the window on sheets
''' under tests/data/sheets, read through the OleDb stand-in.</summary>
Public Class ImportTests
    <Fact>
    Public Sub Btndbcr_imports_opening_balances_and_adds_missing_persons()
        Using srv As New SqlServerStandIn("<db-password>"), d = FormDriver.Maintained("dbcr")
            d.Import(d.Form.btndbcr, "dbcr.xls")
            Assert.Equal({"تمت العملية بنجاح"}, d.Messages)
            ' A single accked row with fld 'dbcr' stands for the whole sheet, not one per line.
            Assert.Equal(1L, d.Count("select count(*) from accked where fld='dbcr'"))
            ' The two persons the sheet names are not in the example database, so the import added
            ' them in sheet order.
            Assert.Equal({"محمد علي", "شركة النور"}, d.Rows("select fperson from person order by idperson").Select(Function(r) CStr(r(0))))
            ' The seven per-person account tables are counted as one sum: 14 rows for the two
            ' persons above.
            Assert.Equal(14L, d.Count("select (select count(*) from persondb)+(select count(*) from personemp)+(select count(*) from persondbother)+(select count(*) from personpartners)+(select count(*) from personcr)+(select count(*) from personcrother)+(select count(*) from personcurrent)"))
            ' The zero amount is skipped; a negative amount is a credit of its absolute value.
            Assert.Equal({"250|-1|5", "300|1|1", "1500|1|1"}, d.Rows("select famount, fdbcr, idpersonaccount from dbcr order by famount").Select(Function(r) String.Join("|", r)))
        End Using
    End Sub

    <Fact>
    Public Sub A_bad_date_rolls_the_import_back_and_wrong_headers_are_refused()
        Using srv As New SqlServerStandIn("<db-password>"), d = FormDriver.Maintained("baddate")
            ' A sheet with a bad date reports through txtmsg, not a message box. No accked header
            ' is left afterwards.
            d.Import(d.Form.btndbcr, "dbcr_baddate.xls")
            Assert.Equal("التاريخ غير صحيح fdate", d.Form.txtmsg.Text)
            Assert.Equal(0L, d.Count("select count(*) from accked"))
            ' Import clears Messages before each click, so the one message checked is the refusal
            ' of wrongheaders.xlsx, and dbcr stays empty.
            d.Import(d.Form.btndbcr, "wrongheaders.xlsx")
            Assert.Equal({"اعمدة جدول الاكسل غير مطابقة مع النماذج القياسى"}, d.Messages)
            Assert.Equal(0L, d.Count("select count(*) from dbcr"))
        End Using
    End Sub

    <Fact>
    Public Sub Btngard_counts_stock_per_store_and_writes_unknown_items_to_a_file()
        ' items.sql adds item rows on top of the example database so that some lines of gard.xlsx
        ' match items.
        Using srv As New SqlServerStandIn("<db-password>"), d = FormDriver.Maintained("gard", "items.sql")
            d.Import(d.Form.btngard, "gard.xlsx")
            Assert.Equal("تمت العملية بنجاح", d.Messages(0).Trim())
            ' The last message names a file of the lines whose item was not found.
            Assert.StartsWith("ملف الاصناف التى لم تسجل ارصدتها", d.Messages.Last())
            ' txtmsg holds that file name after a fixed prefix. It is relative, and resolves
            ' against Folder because Start made Folder the current directory.
            Dim file = d.Form.txtmsg.Text.Replace("افتح الملف ", "")
            Assert.Contains("مسطرة", IO.File.ReadAllText(Path.Combine(d.Folder, file)))
            Assert.Equal(1L, d.Count("select count(*) from invo_gard"))
            ' A row with no store goes to the form's store; the next row naming مخزن فرعى goes there again.
            Assert.Equal({"1|2|5|60|12", "2|1|7|5|12", "2|1|4|5|12", "1|1|6|5|12", "2|1|8|5|12"}, d.Rows("select idstor, idunit, fquntity, fpr_s, fbkgun2 from gard order by idgard").Select(Function(r) String.Join("|", r)))
            ' The store named in the sheet was created as store 2, and a supplier person was made
            ' for the count.
            Assert.Equal("مخزن فرعى", CStr(d.Rows("select fstor from stor where idstor=2")(0)(0)))
            Assert.Equal("مورد الجرد", CStr(d.Rows("select fperson from person p join kindperson k on k.idkindperson=p.idkindperson where fkindperson='مورد'")(0)(0)))
            ' A click on lblshowstor hides it: every row then goes to the store chosen on the form.
            d.Raise(d.Form.lblshowstor, "OnClick")
            Assert.False(d.Form.lblshowstor.Visible)
            ' A second import of the same sheet becomes invoice idno_s 2, so its rows can be
            ' picked out from the first import's rows.
            d.Import(d.Form.btngard, "gard.xlsx")
            Assert.Equal({1L, 1L, 1L, 1L, 1L}, d.Rows("select idstor from gard where idno_s=2").Select(Function(r) CLng(r(0))))
        End Using
    End Sub

    <Fact>
    Public Sub Btnchek_imports_papers_adds_banks_and_writes_what_it_cannot_store()
        Using srv As New SqlServerStandIn("<db-password>"), d = FormDriver.Maintained("chek")
            ' optdbcr2 is set before the click, and both papers below come out with fdbcr 1.
            d.Form.optdbcr2.Checked = True
            d.Import(d.Form.btnchek, "chek.xls")
            Assert.Equal("تمت العملية بنجاح", d.Messages(0))
            Assert.StartsWith("ملف الاوراق التى لم تسجل", d.Messages(1))
            ' Only one bank was added. The second paper keeps an empty idbank, which is DBNull
            ' joined as an empty string.
            Assert.Equal({"BNK-1"}, d.Rows("select fno_bank from bank").Select(Function(r) CStr(r(0))))
            Assert.Equal({"1001|1|1000|1|5|1", "1002|2|500|1|5|"}, d.Rows("select fnocb, idkindcb, famount, fdbcr, idpersonaccount, idbank from chek order by idno_cb").Select(Function(r) String.Join("|", r)))
            ' Both papers are flagged firstked=1.
            Assert.Equal(2L, d.Count("select count(*) from chek where firstked=1"))
        End Using
    End Sub

    <Fact>
    Public Sub Btndbdueamana_imports_trust_receipts()
        Using srv As New SqlServerStandIn("<db-password>"), d = FormDriver.Maintained("dbcrdue")
            d.Import(d.Form.btndbdueamana, "dbcrdue.xlsx")
            Assert.Equal({"تمت العملية بنجاح"}, d.Messages)
            ' Both trust rows come out with fdbcr -1 against account 1, kept in iddue order.
            Assert.Equal({"800|-1|1", "300|-1|1"}, d.Rows("select famountdue, fdbcr, idpersonaccount from dbcrdue order by iddue").Select(Function(r) String.Join("|", r)))
            ' Table keeps the sheet's text for fterm and fnote. An empty note reads as an empty
            ' last field.
            Assert.Equal({"501|800-(0)|امانة الفاتورة 7", "502|400-(100)|"}, d.Table("select fnocb, fterm, fnote from dbcrdue order by iddue"))
            ' The person count stays at 2 after the import.
            Assert.Equal(2L, d.Count("select count(*) from person"))
        End Using
    End Sub
End Class
