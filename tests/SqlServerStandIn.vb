Imports System.Diagnostics

''' <summary>
''' Starts stubs/SqlServer (the SQL Server stand-in) with a master folder of its own, and runs its
''' script mode to make the example databases from the T-SQL files under tests/data.
''' </summary>
Public Class SqlServerStandIn
    Implements IDisposable

    Public Shared ReadOnly RepoRoot As String = FindRoot()
    Private Shared ReadOnly Dll As String = Path.Combine(RepoRoot, "stubs", "SqlServer", "bin", "Debug", "net10.0", "SqlServer.dll")
    Public ReadOnly MasterFolder As String
    Private ReadOnly proc As Process

    Public Sub New(firstSaPassword As String)
        System.Data.SqlClient.SqlConnection.ClearAllPools()
        ' Each instance gets its own master folder, so no state carries over between tests.
        MasterFolder = Path.Combine(Path.GetTempPath(), "wa1tests", "master_" & Guid.NewGuid().ToString("N").Substring(0, 8))
        proc = Start("--port 14330 --master """ & MasterFolder & """ --sa-password """ & firstSaPassword & """")
        Dim line = proc.StandardOutput.ReadLine()
        If line Is Nothing OrElse Not line.StartsWith("listening") Then Throw New Exception("stand-in did not start: " & proc.StandardError.ReadToEnd())
    End Sub

    Private Shared Function FindRoot() As String
        Dim d = New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        While Not Directory.Exists(Path.Combine(d.FullName, "stubs"))
            d = d.Parent
        End While
        Return d.FullName
    End Function

    Private Shared Function Start(args As String) As Process
        Dim psi As New ProcessStartInfo("dotnet", """" & Dll & """ " & args) With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        Return Process.Start(psi)
    End Function

    ''' <summary>Runs the named files of tests/data against the database file (made when missing).</summary>
    Public Shared Sub Script(databaseFile As String, ParamArray files As String())
        ' Script mode takes one --database and any number of --script files, which are run in the
        ' order given.
        Dim args = "--database """ & databaseFile & """"
        For Each f In files
            ' A bare .sql name is looked up in tests/data. A path, such as a file written under
            ' Folder, is passed unchanged.
            args &= " --script """ & If(f.EndsWith(".sql") AndAlso Not f.Contains("/"), Path.Combine(RepoRoot, "tests", "data", f), f) & """"
        Next
        Using p = Start(args)
            ' stderr is read to the end before WaitForExit, so a full pipe cannot block the child.
            ' A nonzero exit code raises it.
            Dim err = p.StandardError.ReadToEnd()
            p.WaitForExit()
            If p.ExitCode <> 0 Then Throw New Exception("script failed: " & err)
        End Using
    End Sub

    ''' <summary>Rows of a query sent as the program sends it, through SqlClient.</summary>
    Public Shared Function Query(password As String, database As String, sqlText As String) As List(Of Object())
        Dim rows As New List(Of Object())
        ' Connects as the program does, to .\SQLAPPSRV as sa. Pooling is off so each query opens a
        ' fresh connection.
        Using cn As New System.Data.SqlClient.SqlConnection("server=.\SQLAPPSRV;database=" & database & ";User ID=sa;Password=" & password & ";Connect Timeout=20;Pooling=false")
            cn.Open()
            Using cmd As New System.Data.SqlClient.SqlCommand(sqlText, cn), r = cmd.ExecuteReader()
                While r.Read()
                    ' Each row is sized to FieldCount and filled by GetValues. NULLs stay DBNull,
                    ' which Table then shows as empty.
                    Dim row(r.FieldCount - 1) As Object
                    r.GetValues(row)
                    rows.Add(row)
                End While
            End Using
        End Using
        Return rows
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Kills the server if it is still running, then waits so the port and files are freed
        ' before the next test.
        If Not proc.HasExited Then proc.Kill()
        proc.WaitForExit()
    End Sub
End Class
