' Stand-in for SQL Server (the program's ".\SQLAPPSRV" instance), for running and testing the
' program where SQL Server is not to be had. Server mode:
'   SqlServer --port 14330 --master <folder> --sa-password <first sa password> [--instance SQLAPPSRV]
' keeps its master in <folder> (with errors.log: each failed statement and its error) and each
' attached database as the SQLite file at its .mdf path.
' Script mode, like sqlcmd -i:
'   SqlServer --script <file.sql> [--script <file2.sql>] --database <file.mdf>
' runs the GO-separated batches of each file against that database file (made when missing).
Module Program
    Function Main(args As String()) As Integer
        Dim opts As New Dictionary(Of String, List(Of String))
        For i = 0 To args.Length - 2 Step 2
            If Not opts.ContainsKey(args(i)) Then opts(args(i)) = New List(Of String)
            opts(args(i)).Add(args(i + 1))
        Next
        Dim opt = Function(n As String, d As String) If(opts.ContainsKey(n), opts(n)(0), d)
        If opts.ContainsKey("--script") Then
            Dim file = Path.GetFullPath(opt("--database", ""))
            If Not IO.File.Exists(file) Then IO.File.WriteAllBytes(file, Array.Empty(Of Byte)())
            Dim engine As New Engine(":memory:", "")
            Dim session As New Session With {.Id = 1}
            engine.Execute("EXEC sp_attach_db 'script', @f", New Dictionary(Of String, Object) From {{"@f", file}}, session)
            session.Database = "script"
            For Each script In opts("--script")
                For Each batch In Text.RegularExpressions.Regex.Split(IO.File.ReadAllText(script), "^\s*GO\s*$", Text.RegularExpressions.RegexOptions.Multiline Or Text.RegularExpressions.RegexOptions.IgnoreCase)
                    If batch.Trim() = "" Then Continue For
                    For Each r In engine.Execute(batch, Nothing, session)
                        If r.ErrorMessage IsNot Nothing Then
                            Console.Error.WriteLine(script & ": " & r.ErrorNumber & " " & r.ErrorMessage & Environment.NewLine & batch)
                            Return 1
                        End If
                    Next
                Next
            Next
            Return 0
        End If
        Dim master = opt("--master", "master")
        Directory.CreateDirectory(master)
        Dim engine0 As New Engine(Path.Combine(master, "master.db"), opt("--sa-password", "")) With {.ErrorLog = Path.Combine(master, "errors.log")}
        Dim server As New TdsServer(engine0, CInt(opt("--port", "14330")), opt("--instance", "SQLAPPSRV"))
        server.Run()
        Return 0
    End Function
End Module
