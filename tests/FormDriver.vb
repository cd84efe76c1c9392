Imports System.Reflection
Imports WindowsApplication1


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

    ''' <summary>Makes the example databases in Folder: al2026.mdf and datachang.mdf, each the
    ''' structure with the rows of tests/data/customer.sql or datachang.sql.</summary>
    Public Sub MakeExample(Optional withDatachang As Boolean = True)
        Dim structureFile = Path.Combine(SqlServerStandIn.RepoRoot, "src", "structure.sql")
        SqlServerStandIn.Script(Path.Combine(Folder, "al2026.mdf"), structureFile, "customer.sql")
        If withDatachang Then SqlServerStandIn.Script(Path.Combine(Folder, "datachang.mdf"), structureFile, "datachang.sql")
    End Sub

    ''' <summary>The name the program gives the database of Folder's al2026.mdf.</summary>
    Public ReadOnly Property DatabaseName As String
        Get
            Return Path.Combine(Folder, "al2026").Substring(1)
        End Get
    End Property

    ''' <summary>Rows of a query on the database of the started program.</summary>
    Public Function Rows(sqlText As String) As List(Of Object())
        Return SqlServerStandIn.Query(Form.Gserverinstantpass, DatabaseName, sqlText)
    End Function

    ''' <summary>Shows a new Form1 started in Folder; its Load runs before this returns.</summary>
    Public Sub Start()
        Environment.CurrentDirectory = Folder
        answerer.Start()
        Form = New Form1()
        Form.Show()
        Application.DoEvents()
    End Sub

    ''' <summary>A Form1 started on the example database (al2026.mdf only, with the rows of the
    ''' named files of tests/data), its automatic update off and the maintenance password typed,
    ''' so that the import and maintenance buttons show.</summary>
    Public Shared Function Maintained(name As String, ParamArray scripts As String()) As FormDriver
        Dim d As New FormDriver(name)
        d.MakeExample(False)
        If scripts.Length > 0 Then SqlServerStandIn.Script(Path.Combine(d.Folder, "al2026.mdf"), scripts)
        d.Start()
        d.Form.chkautoupdate.Checked = False
        d.Form.txtalah.Text = "alah"
        d.Messages.Clear()
        Return d
    End Function

    ''' <summary>An import button clicked with a sheet of tests/data/sheets for its file dialog.</summary>
    Public Sub Import(button As Button, sheetName As String)
        Messages.Clear()
        FilesToOpen.Enqueue(Path.Combine(SqlServerStandIn.RepoRoot, "tests", "data", "sheets", sheetName))
        button.PerformClick()
    End Sub

    ''' <summary>The rows of a query, each as its values joined by "|" (dates as yyyy-MM-dd).</summary>
    Public Function Table(sqlText As String) As String()
        Return Rows(sqlText).Select(Function(r) String.Join("|", r.Select(Function(v) If(TypeOf v Is Date, CDate(v).ToString("yyyy-MM-dd"), Convert.ToString(v))))).ToArray()
    End Function

    Public Function Count(sqlText As String) As Long
        Return CLng(Rows(sqlText)(0)(0))
    End Function

    ''' <summary>A control's event as Windows Forms raises it, through its protected On... method
    ''' (for example "OnClick", or "OnKeyPress" with its KeyPressEventArgs).</summary>
    Public Sub Raise(c As Control, handler As String, Optional args As EventArgs = Nothing)
        c.GetType().GetMethod(handler, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(c, {If(args, EventArgs.Empty)})
    End Sub

    Public Function LogFiles(tag As String) As String()
        Return Directory.GetFiles(Path.Combine(Folder, "c:", "logs"), tag & " *.txt")
    End Function

    Private Sub answerer_Tick(sender As Object, e As EventArgs) Handles answerer.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If f.GetType().Name = "MessageBoxForm" Then
                Messages.Add(CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)))
                f.Close()
            ElseIf f.GetType().Name = "DialogForm" Then
                Dim box = AllControls(f).OfType(Of ComboBox)().Where(Function(c) c.Visible AndAlso c.GetType() Is GetType(ComboBox)).OrderBy(Function(c) c.Top).First()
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
