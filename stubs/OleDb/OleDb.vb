' Stand-in for the Jet/ACE OLE DB providers (Excel sheets), compiled into the program: Mono's
' System.Data.OleDb is not implemented and the providers are Windows DLLs. VB takes these classes
' over Mono's of the same names. They read the workbook named by the connection string's data
' source with ExcelDataReader (.xls and .xlsx), as the providers do with HDR=Yes and IMEX=1.
Imports System.Data.Common
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports ExcelDataReader

Namespace Global.System.Data.OleDb

    Public Class OleDbConnection
        Friend ReadOnly DataSource As String

        Public Sub New(connectionString As String)
            Dim m = Regex.Match(connectionString, "data source\s*=\s*'?([^';]*)'?", RegexOptions.IgnoreCase)
            DataSource = m.Groups(1).Value
        End Sub

        Public Sub Close()
        End Sub
    End Class

    Public Class OleDbDataAdapter
        Private ReadOnly selectText As String
        Private ReadOnly connection As OleDbConnection
        Public ReadOnly TableMappings As New DataTableMappingCollection()

        Public Sub New(selectText As String, connection As OleDbConnection)
            Me.selectText = selectText
            Me.connection = connection
        End Sub

        Public Function Fill(dataSet As DataSet) As Integer
            Dim name = If(TableMappings.Contains("Table"), TableMappings("Table").DataSetTable, "Table")
            Dim table = If(dataSet.Tables.Contains(name), dataSet.Tables(name), dataSet.Tables.Add(name))
            Return Fill(table)
        End Function

        ''' <summary>The sheet named in "[Sheet1$]": its first row gives the column names (a blank
        ''' one is F and its position), each column is numbers, dates or else text, an empty cell
        ''' is DBNull; "where 1=0" gives the columns with no rows.</summary>
        Public Function Fill(dataTable As DataTable) As Integer
            Dim sheet = Regex.Match(selectText, "\[([^\]]*)\$\]").Groups(1).Value
            Dim rows As New List(Of Object())
            Using stream = IO.File.Open(connection.DataSource, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)
                Using reader = ExcelReaderFactory.CreateReader(stream)
                    Do
                        If String.Equals(reader.Name, sheet, StringComparison.OrdinalIgnoreCase) Then
                            While reader.Read()
                                Dim row(reader.FieldCount - 1) As Object
                                reader.GetValues(row)
                                rows.Add(row)
                            End While
                            Exit Do
                        End If
                        If Not reader.NextResult() Then Throw New InvalidOperationException("The Microsoft Access database engine could not find the object '" & sheet & "$'.")
                    Loop
                End Using
            End Using
            Dim header = If(rows.Count > 0, rows(0), New Object() {})
            Dim data = rows.Skip(1).Where(Function(r) r.Any(Function(v) Not IsEmpty(v))).ToList()
            Dim count = If(rows.Count > 0, rows.Max(Function(r) r.Length), 0)
            If Regex.IsMatch(selectText, "where\s+1\s*=\s*0", RegexOptions.IgnoreCase) Then data.Clear()
            For c = 0 To count - 1
                Dim col = c
                Dim name = If(c < header.Length AndAlso Not IsEmpty(header(c)), Convert.ToString(header(c), CultureInfo.InvariantCulture), "F" & (c + 1))
                Dim values = data.Select(Function(r) If(col < r.Length, r(col), Nothing)).Where(Function(v) Not IsEmpty(v)).ToList()
                Dim type = GetType(String)
                If values.Count > 0 AndAlso values.All(Function(v) TypeOf v Is Double) Then type = GetType(Double)
                If values.Count > 0 AndAlso values.All(Function(v) TypeOf v Is DateTime) Then type = GetType(DateTime)
                dataTable.Columns.Add(name, type)
            Next
            For Each r In data
                Dim values(count - 1) As Object
                For c = 0 To count - 1
                    Dim v = If(c < r.Length, r(c), Nothing)
                    If IsEmpty(v) Then
                        values(c) = DBNull.Value
                    ElseIf dataTable.Columns(c).DataType Is GetType(String) Then
                        values(c) = If(TypeOf v Is DateTime, CDate(v).ToString("d/M/yyyy", CultureInfo.InvariantCulture), Convert.ToString(v, CultureInfo.InvariantCulture))
                    Else
                        values(c) = v
                    End If
                Next
                dataTable.Rows.Add(values)
            Next
            Return data.Count
        End Function

        Private Shared Function IsEmpty(v As Object) As Boolean
            Return v Is Nothing OrElse TypeOf v Is DBNull OrElse (TypeOf v Is String AndAlso CStr(v) = "")
        End Function
    End Class
End Namespace
