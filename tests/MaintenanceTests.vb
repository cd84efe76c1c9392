''' <summary>The maintenance buttons, run from the window on the example database with the rows
''' of tests/data/items.sql and maintenance.sql.</summary>
Public Class MaintenanceTests
    <Fact>
    Public Sub Btnupdatemaindetbranch_registers_the_items_once()
        ' Both extra scripts run before Start, so the form sees their rows from its first load.
        Using srv As New SqlServerStandIn("<db-password>"), d = FormDriver.Maintained("maindetbranch", "items.sql", "maintenance.sql")
            ' Item 11, and item 1 already registered for branch 11: their ids joined read as those of item 11 in branch 1.
            File.WriteAllText(Path.Combine(d.Folder, "branch11.sql"), "SET IDENTITY_INSERT maindet ON" & vbLf & "INSERT INTO maindet (iddet, idfarz) VALUES (11, 1)" & vbLf & "INSERT INTO maindetbranch (idprogramitems, idbranch, iddet) VALUES (1, 11, 1)")
            SqlServerStandIn.Script(Path.Combine(d.Folder, "al2026.mdf"), Path.Combine(d.Folder, "branch11.sql"))
            d.Form.btnupdatemaindetbranch.PerformClick()
            ' A second click checks that nothing is registered twice.
            d.Form.btnupdatemaindetbranch.PerformClick()
            ' One message per click.
            Assert.Equal(2, d.Messages.Count)
            ' Three rows: item 1 and item 11 in branch 1, plus the existing item 1 in branch 11.
            ' The second click added none.
            Assert.Equal({"1|1|1", "1|1|11", "1|11|1"}, d.Table("select idprogramitems, idbranch, iddet from maindetbranch order by idbranch, iddet"))
        End Using
    End Sub

    <Fact>
    Public Sub Btnmainitemtomanfforms_turns_an_assembly_into_a_manufacturing_form()
        Using srv As New SqlServerStandIn("<db-password>"), d = FormDriver.Maintained("manfforms", "items.sql", "maintenance.sql")
            ' A machine whose dates read month/day still sends today as day/month/year.
            Dim culture = Threading.Thread.CurrentThread.CurrentCulture
            ' Only the click runs under en-US. The culture saved above is put back right after it.
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
            d.Form.btnmainitemtomanfforms.PerformClick()
            Threading.Thread.CurrentThread.CurrentCulture = culture
            Assert.Equal({"ok"}, d.Messages)
            ' Table formats dates as yyyy-MM-dd, so today is compared in the same form.
            Dim today = Date.Today.ToString("yyyy-MM-dd")
            Assert.Equal({"1|قلم|" & today}, d.Table("select idno_s, fnote, fdate from invo_manfforms"))
            ' The assembly becomes one manufacturing line for item 1, with quantity 5 and cost 8.
            Assert.Equal({"1|1|5|8"}, d.Table("select idmanfforms, iddet, fquntity, fpr_c from manfforms"))
            Assert.Equal({"1|1|عامة"}, d.Table("select idcoststeps, idcoststepsname, fcoststeps from coststepsmanfforms"))
            ' The two cost items share cost step 1 and today's date.
            Assert.Equal({"1|2|5|" & today, "1|3|10|" & today}, d.Table("select idcoststeps, fquntity, fpr_s, fdate from costitemsmanfforms order by fquntity"))
        End Using
    End Sub

    <Fact>
    Public Sub Button1_marks_the_rows_of_deleted_assets_deleted()
        Using srv As New SqlServerStandIn("<db-password>"), d = FormDriver.Maintained("osol", "items.sql", "maintenance.sql")
            ' Button1 marks rows in three asset tables: osolcurdep, osololdrenew and osolsadr.
            d.Form.Button1.PerformClick()
            Assert.Equal({"ok"}, d.Messages)
            ' Only asset 1 is marked deleted, with user 7 and its date. Asset 2 keeps empty user
            ' and date fields.
            Assert.Equal({"1|True|7|2026-02-01", "2|False||"}, d.Table("select idosol, deleted, iduserdeleted, datedeleted from osolcurdep order by idosol"))
            Assert.Equal({"True|7"}, d.Table("select deleted, iduserdeleted from osololdrenew"))
            Assert.Equal({"True|7"}, d.Table("select deleted, iduserdeleted from osolsadr"))
        End Using
    End Sub

    <Fact>
    Public Sub Btnspical_migrates_expiry_dates_and_btnupprocmohsen_replaces_the_procedure()
        Using srv As New SqlServerStandIn("<db-password>"), d = FormDriver.Maintained("special", "items.sql", "maintenance.sql")
            ' btnserverok followed by a double-click on lblprogramitemsseek is the order that
            ' makes btnspical show.
            d.Form.btnserverok.PerformClick()
            d.Raise(d.Form.lblprogramitemsseek, "OnDoubleClick")
            Assert.True(d.Form.btnspical.Visible)
            d.Form.btnspical.PerformClick()
            Assert.Equal({"ok"}, d.Messages)
            ' The two rows of 2026-05-01 are merged into the one with more stock, and the date is then unique.
            Assert.Equal({"1|2026-05-01|7"}, d.Table("select idexpdate, fexpdate, countexp from expdate"))
            ' Both ward rows now point at the surviving expdate row 1.
            Assert.Equal({1L, 1L}, d.Rows("select idexpdate from ward").Select(Function(r) CLng(r(0))))
            ' A second row with the same date is refused, so the date now carries a uniqueness
            ' rule.
            Assert.Throws(Of System.Data.SqlClient.SqlException)(Function() d.Rows("insert into expdate (fexpdate) values ('2026-05-01')"))
            ' The iddet column is gone from expdate, so selecting it fails.
            Assert.Throws(Of System.Data.SqlClient.SqlException)(Function() d.Rows("select iddet from expdate"))
            d.Form.btnupprocmohsen.PerformClick()
            ' Messages is not cleared between the two clicks, so the second "ok" follows the
            ' first.
            Assert.Equal({"ok", "ok"}, d.Messages)
            ' The replaced procedure's stored definition now names a @uIddet parameter.
            Assert.Contains("@uIddet", CStr(d.Rows("select definition from sys_procedures where name='welnenex'")(0)(0)))
        End Using
    End Sub

    <Fact>
    Public Sub Btncert_makes_the_certificate_and_encrypts_the_database()
        Using srv As New SqlServerStandIn("<db-password>"), d = FormDriver.Maintained("cert", "items.sql", "maintenance.sql")
            d.Form.btnserverok.PerformClick()
            d.Form.btncert.PerformClick()
            ' Two messages in order: key and certificate first, then the database encryption.
            Assert.Equal({"CREATE  MASTER KEY+CERTIFICATE", "CREATE DATABASE ENCRYPTION"}, d.Messages)
            ' The server lists the program's database as encrypted with TDE_Certificate.
            Assert.Equal({"TDE_Certificate|1"}, d.Table("select encryption_certificate, encryption_on from master.dbo.srv_databases where name='" & d.DatabaseName & "'"))
        End Using
    End Sub
End Class
