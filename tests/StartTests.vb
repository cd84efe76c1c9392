''' <summary>
''' Starts the program with an empty al2026.mdf and an instant file naming an instance no server
''' answers. The file path still shows in txtfile, the SqlException reaches both a message box and
''' the single attach log, and txtalah and btnserverok stay hidden.
''' </summary>
Public Class StartTests

    <Fact>
    Public Sub Start_with_no_server_answering_shows_and_logs_the_error()
        Using d As New FormDriver("noserver")
            File.WriteAllText(Path.Combine(d.Folder, "al2026.mdf"), "")
            ' An instance that no server on this machine answers for.
            File.WriteAllLines(Path.Combine(d.Folder, "instant"), {"NOSERVERHERE", "secret"})
            d.Start()
            Assert.Equal(Path.Combine(d.Folder, "al2026.mdf"), d.Form.txtfile.Text)
            Assert.Contains(d.Messages, Function(m) m.Contains("SqlException"))
            Assert.Contains("SqlException", File.ReadAllText(d.LogFiles("attach").Single()))
            Assert.False(d.Form.txtalah.Visible)
            Assert.False(d.Form.btnserverok.Visible)
        End Using
    End Sub

End Class
