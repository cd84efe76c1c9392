Imports System.Reflection
Imports WindowsApplication1

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Starts Form1 as the program does, from a lowercase start folder of the test's own (with the
''' c:/logs folder savrerr writes to), and answers the modal dialogs that Mono opens while a
''' handler waits: each message box is read into Messages and closed, and the file dialog is given
''' the next path of FilesToOpen.
''' </summary>
Public Class FormDriver
    Implements IDisposable

    Public ReadOnly Folder As String
    Public ReadOnly Messages As New List(Of String)
    Public ReadOnly FilesToOpen As New Queue(Of String)
    Public Form As Form1
    Private WithEvents answerer As New Timer With {.Interval = 100}

    Public Sub New(name As String)
        Folder = Path.Combine(Path.GetTempPath(), "wa1tests", LCase(name) & "_" & Guid.NewGuid().ToString("N").Substring(0, 8))
        Directory.CreateDirectory(Path.Combine(Folder, "c:", "logs"))
    End Sub

    ''' <summary>Shows a new Form1 started in Folder; its Load runs before this returns.</summary>
    Public Sub Start()
        Environment.CurrentDirectory = Folder
        answerer.Start()
        Form = New Form1()
        Form.Show()
        Application.DoEvents()
    End Sub

    Public Function LogFiles(tag As String) As String()
        Return Directory.GetFiles(Path.Combine(Folder, "c:", "logs"), tag & " *.txt")
    End Function

    Private Sub answerer_Tick(sender As Object, e As EventArgs) Handles answerer.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If f.GetType().Name = "MessageBoxForm" Then
                Messages.Add(CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)))
                f.Close()
            ElseIf f.Text = "Open" AndAlso f.GetType().Name = "DialogForm" Then
                Dim box = AllControls(f).OfType(Of ComboBox)().First(Function(c) c.Visible)
                box.Text = If(FilesToOpen.Count > 0, FilesToOpen.Dequeue(), "")
                AllControls(f).OfType(Of Button)().First(Function(b) b.Text = "Open").PerformClick()
            End If
        Next
    End Sub

    Private Shared Function AllControls(c As Control) As IEnumerable(Of Control)
        Return c.Controls.Cast(Of Control)().SelectMany(Function(x) {x}.Concat(AllControls(x)))
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        answerer.Stop()
        If Form IsNot Nothing Then Form.Dispose()
    End Sub
End Class
