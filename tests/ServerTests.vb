''' <summary>The start, the choices, the server box and the close, on the SQL Server stand-in.</summary>
Public Class ServerTests
    Private Const Configured As String = "<db-password>"

    Private Shared Function Databases() As List(Of String)
        Return SqlServerStandIn.Query(Configured, "master", "select name from sys.databases").Select(Function(r) CStr(r(0))).ToList()
    End Function

    <Fact>
    Public Sub Start_attaches_fills_the_choices_and_close_detaches_datachang()
        Using srv As New SqlServerStandIn("SA_PASSWORD_PLACEHOLDER_1"), d As New FormDriver("start")
            d.MakeExample()
            d.Start()
            Assert.Empty(d.Messages)
            Assert.True(d.Form.btnserverok.Visible)
            Assert.True(d.Form.txtalah.Visible)
            ' Start attaches both example files. The program's database is named after
            ' al2026.mdf's path.
            Assert.Equal({"datachang", "master", d.DatabaseName}, Databases().OrderBy(Function(n) n))
            Assert.Equal("النشاط الرئيسى", d.Form.cmbprogramitemsseek.Text)
            Assert.Equal("1", d.Form.idbranchseek.Text)
            Assert.Equal("1", d.Form.idcurrancyseek.Text)
            Assert.Equal("قرش", d.Form.Cmbcurrancyseek.Tag)
            Assert.Equal("1", d.Form.idstorseek.Text)
            d.Form.Close()
            ' Closing the form detaches datachang only; the program's database stays attached.
            Assert.Equal({"master", d.DatabaseName}, Databases().OrderBy(Function(n) n))
        End Using
    End Sub

    <Fact>
    Public Sub A_second_start_finds_the_database_attached()
        Using srv As New SqlServerStandIn(Configured), d As New FormDriver("again")
            d.MakeExample(False)
            d.Start()
            ' Disposed without Close, so the database stays attached for the second Start.
            d.Form.Dispose()
            d.Start()
            ' The second start finds it attached and shows no message.
            Assert.Empty(d.Messages)
            Assert.Equal({"master", d.DatabaseName}, Databases().OrderBy(Function(n) n))
            Assert.True(d.Form.txtalah.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub A_refused_login_is_shown_and_logged()
        Using srv As New SqlServerStandIn("another password"), d As New FormDriver("refused")
            d.MakeExample(False)
            d.Start()
            Assert.Contains(d.Messages, Function(m) m.Contains("Login failed for user 'sa'"))
            ' The refusal is written to exactly one attach log file under Folder's c:/logs.
            Assert.Contains("Login failed", File.ReadAllText(d.LogFiles("attach").Single()))
            ' After a failed login, txtalah stays hidden.
            Assert.False(d.Form.txtalah.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub The_instant_file_names_the_password_and_a_key_in_the_server_box_hides_the_buttons()
        Using srv As New SqlServerStandIn("SA_PASSWORD_PLACEHOLDER_3"), d As New FormDriver("instant")
            d.MakeExample(False)
            ' The instant file holds two lines: an instance name and a password.
            File.WriteAllLines(Path.Combine(d.Folder, "instant"), {"SQLAPPSRV", "own password"})
            d.Start()
            Assert.Equal(1, SqlServerStandIn.Query("own password", "master", "select 1").Count)
            d.Form.btnserverok.PerformClick()
            Assert.True(d.Form.btnrun.Visible)
            ' Any key in txtserver hides btnserverok and btnrun until the server is checked again.
            d.Raise(d.Form.txtserver, "OnKeyPress", New KeyPressEventArgs("x"c))
            Assert.False(d.Form.btnserverok.Visible)
            Assert.False(d.Form.btnrun.Visible)
            d.Form.txtserver.Text = "."
            ' Checking the server "." shows btnserverok again.
            d.Form.btnchkserver.PerformClick()
            Assert.True(d.Form.btnserverok.Visible)
        End Using
    End Sub
End Class
