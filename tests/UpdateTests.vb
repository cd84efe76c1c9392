Imports System.Text.RegularExpressions

''' <summary>The database update: btnserverok, btncreate (structure), btnrun (records), txtalah's
''' automatic update and its version rule, btnment and btngrdcols.</summary>
Public Class UpdateTests
    ''' <summary>
    ''' Table names scraped from structure.sql by its CREATE TABLE [dbo].[name] lines. The tests
    ''' check these tables after a structure update.
    ''' </summary>
    Private Shared ReadOnly StructureTables As String() = Regex.Matches(File.ReadAllText(Path.Combine(SqlServerStandIn.RepoRoot, "src", "structure.sql")), "CREATE TABLE \[dbo\]\.\[(\w+)\]").Cast(Of Match)().Select(Function(m) m.Groups(1).Value).ToArray()

    <Fact>
    Public Sub Btncreate_makes_every_table_of_an_empty_database_and_a_second_run_changes_nothing()
        Using srv As New SqlServerStandIn("<db-password>"), d As New FormDriver("create")
            ' A zero-byte file, so btncreate must build every table from nothing.
            File.WriteAllBytes(Path.Combine(d.Folder, "al2026.mdf"), {})
            d.Start()
            ' Drops whatever the start showed, so only btncreate's message is checked.
            d.Messages.Clear()
            d.Form.btnserverok.PerformClick()
            Assert.True(d.Form.btncreate.Visible)
            d.Form.btncreate.PerformClick()
            Assert.Equal({"تمت العملية تعديل الهيكل"}, d.Messages)
            For Each t In StructureTables
                ' Counting each table proves it exists, since a missing table would make the query
                ' throw, and that it is empty.
                Assert.Equal(0L, d.Count("select count(*) from " & t))
            Next
            d.Form.btncreate.PerformClick()
            ' The second run shows the same message. Messages was not cleared, so it now holds
            ' two.
            Assert.Equal({"تمت العملية تعديل الهيكل", "تمت العملية تعديل الهيكل"}, d.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub The_maintenance_password_runs_the_whole_update_once_and_writes_the_version()
        Using srv As New SqlServerStandIn("<db-password>"), d As New FormDriver("update")
            d.MakeExample()
            d.Start()
            d.Form.chkautoupdate.Checked = True
            ' With chkautoupdate checked, typing the password runs the structure update and then
            ' the record update, in that order.
            d.Form.txtalah.Text = "alah"
            Assert.Equal({"تمت العملية تعديل الهيكل", "تمت العملية تحديث بيانات السجلات"}, d.Messages)
            Assert.True(d.Form.btngard.Visible)
            ' btngard shows after the password is typed, but btncert stays hidden.
            Assert.False(d.Form.btncert.Visible)
            ' The update writes 915 as the version.
            Assert.Equal(915L, d.Count("select numupdatedversion from program"))
            Assert.Equal(2L, d.Count("select count(*) from langmsg"))
            Assert.Equal(2L, d.Count("select count(*) from secmnu where iduser=1"))
            Assert.Equal(1L, d.Count("select count(*) from secbit where iduser=1"))
            ' A row count for every table, taken before the password is typed again.
            Dim before = StructureTables.Select(Function(t) d.Count("select count(*) from " & t)).ToList()
            d.Form.txtalah.Text = ""
            ' Clearing and retyping the password triggers the check again. Each count is paired
            ' with its table name, so a mismatch shows which table changed.
            d.Form.txtalah.Text = "alah"
            Assert.Equal(StructureTables.Zip(before, Function(t, n) t & n), StructureTables.Select(Function(t) t & d.Count("select count(*) from " & t)))
        End Using
    End Sub

    <Fact>
    Public Sub A_database_of_a_newer_version_is_not_updated()
        Using srv As New SqlServerStandIn("<db-password>"), d As New FormDriver("newer")
            d.MakeExample()
            ' GO splits the script into batches so the UPDATE runs after the new column exists.
            File.WriteAllText(Path.Combine(d.Folder, "newer.sql"), "ALTER TABLE program ADD numupdatedversion int NULL" & vbLf & "GO" & vbLf & "UPDATE program SET numupdatedversion = 999")
            SqlServerStandIn.Script(Path.Combine(d.Folder, "al2026.mdf"), Path.Combine(d.Folder, "newer.sql"))
            d.Start()
            d.Form.chkautoupdate.Checked = True
            d.Form.txtalah.Text = "alah"
            ' A stored version of 999 is above 915, so the update refuses and says it is
            ' incomplete.
            Assert.Equal({"Current version 999 is newer than the version to be updated 915", "Update not complete"}, d.Messages)
            ' langmsg stays empty and the version is still 999.
            Assert.Equal(0L, d.Count("select count(*) from langmsg"))
            Assert.Equal(999L, d.Count("select numupdatedversion from program"))
        End Using
    End Sub

    <Fact>
    Public Sub Btnrun_without_datachang_says_so_and_changes_nothing()
        Using srv As New SqlServerStandIn("<db-password>"), d As New FormDriver("nodatachang")
            d.MakeExample(False)
            d.Start()
            d.Form.btnserverok.PerformClick()
            d.Form.btnrun.PerformClick()
            ' Without datachang.mdf, btnrun shows only this message.
            Assert.Equal({"file datachang.mdf not found"}, d.Messages)
            ' No records were added.
            Assert.Equal(0L, d.Count("select count(*) from langmsg"))
        End Using
    End Sub

    <Fact>
    Public Sub Btnment_and_btngrdcols_delete_the_columns_their_rules_name()
        Using srv As New SqlServerStandIn("<db-password>"), d As New FormDriver("grdcols")
            d.MakeExample()
            ' Three grdcols rows under idgrd 191 and one under idgrd 5, inserted with explicit
            ' ids.
            File.WriteAllText(Path.Combine(d.Folder, "cols.sql"), "SET IDENTITY_INSERT grdcols ON" & vbLf &
                "INSERT INTO grdcols (idcol, idgrd, colname) VALUES (12, 5, N'fquntity')" & vbLf &
                "INSERT INTO grdcols (idcol, idgrd, colname) VALUES (13, 191, N'changed')" & vbLf &
                "INSERT INTO grdcols (idcol, idgrd, colname) VALUES (14, 191, N'local')" & vbLf &
                "INSERT INTO grdcols (idcol, idgrd, colname) VALUES (13194, 191, N'high')")
            SqlServerStandIn.Script(Path.Combine(d.Folder, "al2026.mdf"), Path.Combine(d.Folder, "cols.sql"))
            d.Start()
            d.Form.btnserverok.PerformClick()
            d.Form.btnment.PerformClick()
            ' btnment removes all three idgrd 191 rows and keeps idcol 12.
            Assert.Equal({12L}, d.Rows("select idcol from grdcols order by idcol").Select(Function(r) CLng(r(0))))
            ' Adds back idcol 13193 and 13194, both under idgrd 191.
            File.WriteAllText(Path.Combine(d.Folder, "high.sql"), "SET IDENTITY_INSERT grdcols ON" & vbLf & "INSERT INTO grdcols (idcol, idgrd, colname) VALUES (13193, 191, N'last'), (13194, 191, N'high')")
            SqlServerStandIn.Script(Path.Combine(d.Folder, "al2026.mdf"), Path.Combine(d.Folder, "high.sql"))
            ' The double-click comes before btngrdcols is clicked.
            d.Raise(d.Form.lblprogramitemsseek, "OnDoubleClick")
            d.Messages.Clear()
            d.Form.btngrdcols.PerformClick()
            Assert.Equal({"ok"}, d.Messages)
            ' btngrdcols removes 13194 but keeps 13193 and the earlier 12.
            Assert.Equal({12L, 13193L}, d.Rows("select idcol from grdcols order by idcol").Select(Function(r) CLng(r(0))))
        End Using
    End Sub
End Class
