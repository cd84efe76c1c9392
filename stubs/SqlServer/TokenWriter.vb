' Stand-in for SQL Server: writes the TDS tokens of a reply (login, results, counts, errors).
Public Enum ColumnKind
    Int64
    Float
    Bit
    DateTime
    Text
    Binary
End Enum

''' <summary>What one statement gave: a table of typed columns, a row count, or an error.</summary>
Public Class StatementResult
    Public Columns As List(Of String)
    Public Kinds As List(Of ColumnKind)
    Public Rows As New List(Of Object())
    Public RowCount As Long = -1
    Public ErrorNumber As Integer
    Public ErrorMessage As String
End Class

Public Class TokenWriter
    Private ReadOnly ms As New MemoryStream()
    ' Arabic_CI_AS: LCID 0x0401 with IgnoreCase, IgnoreKana and IgnoreWidth.
    Public Shared ReadOnly CollationBytes As Byte() = {1, 4, &HD0, 0, 0}

    Public Function ToArray() As Byte()
        Return ms.ToArray()
    End Function

    Private Sub B(ParamArray v As Byte())
        ms.Write(v, 0, v.Length)
    End Sub
    Private Sub U16(v As Integer)
        B(CByte(v And 255), CByte((v >> 8) And 255))
    End Sub
    Private Sub I32(v As Integer)
        B(BitConverter.GetBytes(v))
    End Sub
    Private Sub I64(v As Long)
        B(BitConverter.GetBytes(v))
    End Sub
    Private Sub BVarChar(s As String)
        B(CByte(s.Length))
        B(Encoding.Unicode.GetBytes(s))
    End Sub
    Private Sub USVarChar(s As String)
        U16(s.Length)
        B(Encoding.Unicode.GetBytes(s))
    End Sub

    Public Sub Done(status As Integer, count As Long, Optional token As Integer = &HFD)
        B(CByte(token))
        U16(status)
        U16(&HC1)
        I64(Math.Max(count, 0))
    End Sub

    Public Sub ReturnStatus(v As Integer)
        B(&H79)
        I32(v)
    End Sub

    Public Sub ErrorToken(number As Integer, state As Integer, severity As Integer, message As String)
        ' Every message goes out as an ERROR token with a fixed server name, an empty procedure
        ' name and line number 1. SQL Server sends messages of severity 10 or lower as INFO
        ' tokens, and it reports its own server name and the line of the batch.
        B(&HAA)
        U16(4 + 1 + 1 + 2 + message.Length * 2 + 1 + 28 + 1 + 4)
        I32(number)
        B(CByte(state), CByte(severity))
        USVarChar(message)
        BVarChar("SQLAPPSRV_STUB")
        BVarChar("")
        I32(1)
    End Sub

    Public Sub EnvChange(type As Integer, newValue As String, oldValue As String)
        B(&HE3)
        U16(1 + 1 + newValue.Length * 2 + 1 + oldValue.Length * 2)
        B(CByte(type))
        BVarChar(newValue)
        BVarChar(oldValue)
    End Sub

    Public Sub EnvChangeBytes(type As Integer, newValue As Byte(), oldValue As Byte())
        B(&HE3)
        U16(1 + 1 + newValue.Length + 1 + oldValue.Length)
        B(CByte(type), CByte(newValue.Length))
        B(newValue)
        B(CByte(oldValue.Length))
        B(oldValue)
    End Sub

    Public Sub EnvCollation()
        EnvChangeBytes(7, CollationBytes, {})
    End Sub

    Public Sub LoginAck()
        Dim prog = "SQL Server stand-in"
        ' The interface, protocol version, program name and version bytes are all fixed here,
        ' whereas SQL Server reports the version it actually runs.
        B(&HAD)
        U16(1 + 4 + 1 + prog.Length * 2 + 4)
        B(1, &H74, 0, 0, 4)
        BVarChar(prog)
        B(15, 0, 7, &HD0)
    End Sub

    ''' <summary>COLMETADATA and one ROW token a row; a text longer than 4000 characters or a
    ''' binary longer than 8000 bytes makes its column a (max) column.</summary>
    Public Sub Table(res As StatementResult)
        B(&H81)
        U16(res.Columns.Count)
        Dim isMax(res.Columns.Count - 1) As Boolean
        For i = 0 To res.Columns.Count - 1
            I32(0)
            ' Every column goes out with user type 0 and the same flags, whereas SQL Server takes
            ' these from each column's definition, such as whether it allows nulls.
            U16(1)
            Select Case res.Kinds(i)
                Case ColumnKind.Int64 : B(&H26, 8)
                Case ColumnKind.Float : B(&H6D, 8)
                Case ColumnKind.Bit : B(&H68, 1)
                Case ColumnKind.DateTime : B(&H6F, 8)
                Case ColumnKind.Text
                    isMax(i) = res.Rows.Any(Function(r) TypeOf r(i) Is String AndAlso CStr(r(i)).Length > 4000)
                    B(&HE7)
                    U16(If(isMax(i), &HFFFF, 8000))
                    B(CollationBytes)
                Case ColumnKind.Binary
                    isMax(i) = res.Rows.Any(Function(r) TypeOf r(i) Is Byte() AndAlso CType(r(i), Byte()).Length > 8000)
                    B(&HA5)
                    U16(If(isMax(i), &HFFFF, 8000))
            End Select
            BVarChar(res.Columns(i))
        Next
        For Each row In res.Rows
            B(&HD1)
            For i = 0 To row.Length - 1
                Dim v = row(i)
                Dim isNull = v Is Nothing OrElse TypeOf v Is DBNull
                Select Case res.Kinds(i)
                    Case ColumnKind.Int64
                        If isNull Then B(0) Else B(8) : I64(CLng(v))
                    Case ColumnKind.Float
                        If isNull Then B(0) Else B(8) : B(BitConverter.GetBytes(CDbl(v)))
                    Case ColumnKind.Bit
                        If isNull Then B(0) Else B(1, CByte(If(CLng(v) <> 0, 1, 0)))
                    Case ColumnKind.DateTime
                        If isNull Then
                            B(0)
                        Else
                            Dim d = CDate(v)
                            Dim days = (d.Date - New DateTime(1900, 1, 1)).Days
                            B(8)
                            I32(days)
                            I32(CInt(Math.Round(d.TimeOfDay.TotalMilliseconds * 0.3)))
                        End If
                    Case Else
                        Dim data = If(isNull, Nothing, If(TypeOf v Is Byte(), CType(v, Byte()), Encoding.Unicode.GetBytes(Convert.ToString(v, Globalization.CultureInfo.InvariantCulture))))
                        If isMax(i) Then
                            If isNull Then
                                I64(-1)
                            Else
                                I64(data.Length)
                                If data.Length > 0 Then I32(data.Length) : B(data)
                                I32(0)
                            End If
                        ElseIf isNull Then
                            U16(&HFFFF)
                        Else
                            U16(data.Length)
                            B(data)
                        End If
                End Select
            Next
        Next
    End Sub
End Class
