' Stand-in for SQL Server: the network side. It answers the SQL Server Browser request for its
' instance on UDP 127.0.0.1:1434 and speaks TDS 7.4 (no encryption) on a TCP port of 127.0.0.1,
' handing every login, batch, RPC and transaction request to the Engine.
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Public Class Session
    Public Id As Integer
    Public Database As String = "master"
    Public LoginDatabase As String = "master"
    Public InTransaction As Boolean
End Class

Public Class TdsServer
    Private ReadOnly engine As Engine
    Private ReadOnly port As Integer
    Private ReadOnly instance As String
    Private nextSession As Integer = 50
    Private Const PacketSize As Integer = 4096

    Public Sub New(engine As Engine, port As Integer, instance As String)
        Me.engine = engine
        Me.port = port
        Me.instance = instance
    End Sub

    Public Sub Run()
        ' Only the loopback address is listened on, so unlike SQL Server no other host can
        ' connect.
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Dim browser As New Thread(AddressOf AnswerBrowser) With {.IsBackground = True}
        browser.Start()
        Console.WriteLine("listening on 127.0.0.1:" & port & " as instance " & instance)
        Do
            Dim client = listener.AcceptTcpClient()
            Dim t As New Thread(Sub() Serve(client)) With {.IsBackground = True}
            t.Start()
        Loop
    End Sub

    ' SQL Server Browser: 0x04 (or 0x03) and the instance name ask for that instance's port.
    Private Sub AnswerBrowser()
        ' The Browser answer is given only on loopback and only for this one instance, while SQL
        ' Server Browser listens on all addresses and can report every instance.
        Using udp As New UdpClient(New IPEndPoint(IPAddress.Loopback, 1434))
            Do
                Dim from As New IPEndPoint(IPAddress.Any, 0)
                Dim data = udp.Receive(from)
                If data.Length < 1 OrElse data(0) < 2 OrElse data(0) > 4 Then Continue Do
                If data(0) <> 2 Then
                    Dim name = Encoding.ASCII.GetString(data, 1, data.Length - 1).TrimEnd(ChrW(0))
                    If Not String.Equals(name, instance, StringComparison.OrdinalIgnoreCase) Then Continue Do
                End If
                Dim body = Encoding.ASCII.GetBytes("ServerName;" & Dns.GetHostName() & ";InstanceName;" & instance & ";IsClustered;No;Version;15.0.2000.5;tcp;" & port & ";;")
                Dim reply As New List(Of Byte) From {5, CByte(body.Length And 255), CByte(body.Length >> 8)}
                reply.AddRange(body)
                udp.Send(reply.ToArray(), reply.Count, from)
            Loop
        End Using
    End Sub

    Private Sub Serve(client As TcpClient)
        Dim session As New Session With {.Id = Interlocked.Increment(nextSession)}
        Try
            Using client
                Dim s = client.GetStream()
                Do
                    Dim type As Byte, status As Byte
                    Dim msg = ReadMessage(s, type, status)
                    If msg Is Nothing Then Exit Do
                    If (status And &H18) <> 0 Then engine.Reset(session)
                    Dim w As New TokenWriter()
                    Select Case type
                        Case &H12 : SendMessage(s, 4, PreloginReply()) : Continue Do
                        Case &H10 : Login(msg, session, w)
                        Case 1 : RunBatch(Encoding.Unicode.GetString(msg, AllHeaders(msg), msg.Length - AllHeaders(msg)), Nothing, session, w, False)
                        Case 3 : Rpc(msg, session, w)
                        Case &HE : TransactionRequest(msg, session, w)
                        Case 6 : w.Done(&H20, 0)
                        Case Else : Exit Do
                    End Select
                    SendMessage(s, 4, w.ToArray())
                Loop
            End Using
        Catch ex As IOException
        Catch ex As SocketException
        Finally
            engine.Close(session)
        End Try
    End Sub

    Private Shared Function ReadExact(s As Stream, n As Integer) As Byte()
        Dim buf(n - 1) As Byte
        Dim got = 0
        While got < n
            Dim r = s.Read(buf, got, n - got)
            If r <= 0 Then Return Nothing
            got += r
        End While
        Return buf
    End Function

    Private Shared Function ReadMessage(s As Stream, ByRef type As Byte, ByRef status As Byte) As Byte()
        Dim ms As New MemoryStream()
        Dim first = True
        Do
            Dim h = ReadExact(s, 8)
            If h Is Nothing Then Return Nothing
            If first Then type = h(0) : status = h(1) : first = False
            Dim body = ReadExact(s, h(2) * 256 + h(3) - 8)
            If body Is Nothing Then Return Nothing
            ms.Write(body, 0, body.Length)
            If (h(1) And 1) = 1 Then Return ms.ToArray()
        Loop
    End Function

    Private Shared Sub SendMessage(s As Stream, type As Byte, data As Byte())
        Dim off = 0, id = 1
        Do
            Dim n = Math.Min(PacketSize - 8, data.Length - off)
            Dim last = off + n >= data.Length
            Dim h As Byte() = {type, CByte(If(last, 1, 0)), CByte((n + 8) >> 8), CByte((n + 8) And 255), 0, 0, CByte(id And 255), 0}
            s.Write(h, 0, 8)
            s.Write(data, off, n)
            off += n
            id += 1
            If last Then Exit Do
        Loop
        s.Flush()
    End Sub

    Private Shared Function AllHeaders(msg As Byte()) As Integer
        Return BitConverter.ToInt32(msg, 0)
    End Function

    Private Shared Function PreloginReply() As Byte()
        ' VERSION, ENCRYPTION (not supported), INSTOPT, THREADID, MARS, terminator.
        Dim sizes = {6, 1, 1, 4, 1}
        Dim data As New List(Of Byte)
        Dim off = sizes.Length * 5 + 1
        For i = 0 To sizes.Length - 1
            data.AddRange({CByte(i), CByte(off >> 8), CByte(off And 255), 0, CByte(sizes(i))})
            off += sizes(i)
        Next
        data.Add(&HFF)
        data.AddRange({15, 0, 7, &HD0, 0, 0, 2, 0, 0, 0, 0, 0, 0})
        Return data.ToArray()
    End Function

    Private Sub Login(msg As Byte(), session As Session, w As TokenWriter)
        Dim field = Function(at As Integer) As String
                        Dim off = BitConverter.ToUInt16(msg, at), len = BitConverter.ToUInt16(msg, at + 2)
                        Return Encoding.Unicode.GetString(msg, off, len * 2)
                    End Function
        Dim user = field(40)
        Dim pwOff = BitConverter.ToUInt16(msg, 44), pwLen = BitConverter.ToUInt16(msg, 46)
        Dim pw(pwLen * 2 - 1) As Byte
        For i = 0 To pw.Length - 1
            Dim b = msg(pwOff + i) Xor &HA5
            pw(i) = CByte(((b And &HF) << 4) Or (b >> 4))
        Next
        Dim database = field(68)
        If database = "" Then database = "master"
        ' Only the login sa is accepted, checked against the one password the engine holds,
        ' whereas SQL Server checks logins and Windows accounts from its own catalog.
        If Not String.Equals(user, "sa", StringComparison.OrdinalIgnoreCase) OrElse Encoding.Unicode.GetString(pw) <> engine.SaPassword Then
            w.ErrorToken(18456, 1, 14, "Login failed for user '" & user & "'.")
            w.Done(2, 0)
            Return
        End If
        If Not engine.HasDatabase(database) Then
            w.ErrorToken(4060, 1, 11, "Cannot open database """ & database & """ requested by the login. The login failed.")
            w.ErrorToken(18456, 1, 14, "Login failed for user '" & user & "'.")
            w.Done(2, 0)
            Return
        End If
        session.LoginDatabase = engine.CanonicalName(database)
        session.Database = session.LoginDatabase
        w.EnvChange(1, session.Database, "master")
        w.EnvCollation()
        ' The packet size is always reported as 4096, whatever size the client asked for in its
        ' login, whereas SQL Server takes on the requested size.
        w.EnvChange(4, PacketSize.ToString(), PacketSize.ToString())
        w.LoginAck()
        w.Done(0, 0)
    End Sub

    Private Sub Rpc(msg As Byte(), session As Session, w As TokenWriter)
        Dim r As New TdsReader(msg, AllHeaders(msg))
        Dim nameLen = r.U16()
        Dim name As String
        If nameLen = &HFFFF Then
            ' Of the procedures a client names by number, only 10 (sp_executesql) is known and any
            ' other number gives an empty name, while SQL Server also runs its cursor and prepare
            ' procedures this way.
            name = If(r.U16() = 10, "sp_executesql", "")
        Else
            name = r.Chars(nameLen)
        End If
        r.U16()
        Dim values As New List(Of KeyValuePair(Of String, Object))
        While r.Pos < msg.Length
            Dim pname = r.Chars(r.U8())
            ' The parameter status flags are skipped, so output parameters never send values back,
            ' unlike SQL Server, which returns them to the client.
            r.U8()
            values.Add(New KeyValuePair(Of String, Object)(pname, r.Value(r.TypeInfo())))
        End While
        Dim ps As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        If name.ToLowerInvariant() = "sp_executesql" Then
            For Each kv In values.Skip(2)
                ps(kv.Key) = kv.Value
            Next
            RunBatch(CStr(values(0).Value), ps, session, w, True)
        Else
            RunBatch("EXEC " & name & " " & String.Join(",", values.Select(Function(v) v.Key)), values.ToDictionary(Function(v) v.Key, Function(v) v.Value, StringComparer.OrdinalIgnoreCase), session, w, True)
        End If
    End Sub

    Private Sub RunBatch(sql As String, ps As Dictionary(Of String, Object), session As Session, w As TokenWriter, inProc As Boolean)
        Dim oldDb = session.Database
        Dim results = engine.Execute(sql, ps, session)
        If session.Database <> oldDb Then w.EnvChange(1, session.Database, oldDb)
        Dim failed = False
        For Each res In results
            If res.ErrorMessage IsNot Nothing Then
                w.ErrorToken(res.ErrorNumber, 1, 16, res.ErrorMessage)
                w.Done(3, 0, If(inProc, &HFF, &HFD))
                failed = True
                Continue For
            End If
            If res.Columns IsNot Nothing Then w.Table(res)
            w.Done(If(res.RowCount >= 0, &H11, 1), res.RowCount, If(inProc, &HFF, &HFD))
        Next
        If inProc Then
            w.ReturnStatus(If(failed, 1, 0))
            w.Done(If(failed, 2, 0), 0, &HFE)
        Else
            w.Done(If(failed, 2, 0), 0)
        End If
    End Sub

    Private Sub TransactionRequest(msg As Byte(), session As Session, w As TokenWriter)
        Dim r As New TdsReader(msg, AllHeaders(msg))
        ' Only begin, commit and rollback are acted on, and a save point or any other request just
        ' gets a DONE; the session Id is sent as the transaction descriptor, while SQL Server
        ' issues its own.
        Select Case r.U16()
            Case 5
                engine.BeginTransaction(session)
                w.EnvChangeBytes(8, BitConverter.GetBytes(CLng(session.Id)), {})
            Case 7
                engine.EndTransaction(session, True)
                w.EnvChangeBytes(9, {}, BitConverter.GetBytes(CLng(session.Id)))
            Case 8
                engine.EndTransaction(session, False)
                w.EnvChangeBytes(10, {}, BitConverter.GetBytes(CLng(session.Id)))
        End Select
        w.Done(0, 0)
    End Sub
End Class

''' <summary>Reads the parts of a client message: numbers, UCS-2 texts, typed parameter values.</summary>
Public Class TdsReader
    Private ReadOnly b As Byte()
    Public Pos As Integer

    Public Sub New(data As Byte(), start As Integer)
        b = data
        Pos = start
    End Sub

    Public Function U8() As Integer
        Pos += 1
        Return b(Pos - 1)
    End Function
    Public Function U16() As Integer
        Pos += 2
        Return BitConverter.ToUInt16(b, Pos - 2)
    End Function
    Public Function I32() As Integer
        Pos += 4
        Return BitConverter.ToInt32(b, Pos - 4)
    End Function
    Public Function Bytes(n As Integer) As Byte()
        Dim r(n - 1) As Byte
        Array.Copy(b, Pos, r, 0, n)
        Pos += n
        Return r
    End Function
    Public Function Chars(n As Integer) As String
        Return Encoding.Unicode.GetString(Bytes(n * 2))
    End Function

    Public Class TypeDesc
        Public Type As Integer
        Public Size As Integer
        Public Scale As Integer
        Public CodePage As Integer = 1256
    End Class

    Public Function TypeInfo() As TypeDesc
        Dim t As New TypeDesc With {.Type = U8()}
        Select Case t.Type
            Case &H26, &H68, &H6D, &H6E, &H6F, &H24 : t.Size = U8()
            Case &H6A, &H6C : t.Size = U8() : U8() : t.Scale = U8()
            Case &H2A, &H29 : t.Scale = U8()
            Case &H28
            Case &HE7, &HEF, &HA7, &HAF : t.Size = U16() : Collation(t)
            Case &HA5, &HAD : t.Size = U16()
            Case &H22 : t.Size = I32()
            Case &H23, &H63 : t.Size = I32() : Collation(t)
            Case &H30 : t.Size = 1
            Case &H32 : t.Size = 1
            Case &H34 : t.Size = 2
            Case &H38 : t.Size = 4
            Case &H7F, &H3E, &H3D : t.Size = 8
            Case Else : Throw New NotSupportedException("TDS type " & t.Type)
        End Select
        Return t
    End Function

    Private Sub Collation(t As TypeDesc)
        Dim c = Bytes(5)
        Dim lcid = CInt(c(0)) Or (CInt(c(1)) << 8) Or ((CInt(c(2)) And &HF) << 16)
        t.CodePage = If(lcid = 0 OrElse (lcid And &H3FF) = 1, 1256, Globalization.CultureInfo.GetCultureInfo(lcid).TextInfo.ANSICodePage)
    End Sub

    Public Function Value(t As TypeDesc) As Object
        Select Case t.Type
            Case &H30, &H32, &H34, &H38, &H7F, &H3E, &H3D
                Return Fixed(t.Type, Bytes(t.Size))
            Case &H26, &H68, &H6D, &H6E, &H6F, &H24, &H6A, &H6C, &H28, &H29, &H2A
                Dim n = U8()
                If n = 0 Then Return DBNull.Value
                Dim v = Bytes(n)
                Select Case t.Type
                    Case &H26 : Return If(n = 1, CLng(v(0)), If(n = 2, CLng(BitConverter.ToInt16(v, 0)), If(n = 4, CLng(BitConverter.ToInt32(v, 0)), BitConverter.ToInt64(v, 0))))
                    Case &H68 : Return CLng(If(v(0) <> 0, 1, 0))
                    Case &H6D : Return If(n = 4, CDbl(BitConverter.ToSingle(v, 0)), BitConverter.ToDouble(v, 0))
                    Case &H6E : Return If(n = 4, BitConverter.ToInt32(v, 0) / 10000.0, ((CLng(BitConverter.ToInt32(v, 0)) << 32) Or BitConverter.ToUInt32(v, 4)) / 10000.0)
                    Case &H6F : Return Fixed(If(n = 4, &H3A, &H3D), v)
                    Case &H24 : Return New Guid(v).ToString()
                    Case &H6A, &H6C
                        ' Decimal and numeric values come back as Double here, and the date and
                        ' time types as text from Engine.DateText, while SQL Server keeps them as
                        ' exact decimals and typed dates.
                        Dim mag As New Numerics.BigInteger(v.Skip(1).Concat({CByte(0)}).ToArray())
                        Return CDbl(mag) / Math.Pow(10, t.Scale) * If(v(0) = 0, -1, 1)
                    Case Else
                        Dim days = If(t.Type = &H29, 0, CInt(v(n - 3)) Or (CInt(v(n - 2)) << 8) Or (CInt(v(n - 1)) << 16))
                        Dim ticks As Long = 0
                        Dim tl = If(t.Type = &H28, 0, If(t.Type = &H29, n, n - 3))
                        For i = tl - 1 To 0 Step -1
                            ticks = ticks * 256 + v(i)
                        Next
                        ticks = CLng(ticks * Math.Pow(10, 7 - t.Scale))
                        Return Engine.DateText(New DateTime(1, 1, 1).AddDays(days).AddTicks(If(t.Type = &H28, 0, ticks)))
                End Select
            Case &HE7, &HEF, &HA7, &HAF, &HA5, &HAD
                Dim data As Byte()
                If t.Size = &HFFFF Then
                    Dim total = BitConverter.ToUInt64(Bytes(8), 0)
                    If total = &HFFFFFFFFFFFFFFFFUL Then Return DBNull.Value
                    Dim ms As New MemoryStream()
                    Do
                        Dim n = I32()
                        If n = 0 Then Exit Do
                        ms.Write(Bytes(n), 0, n)
                    Loop
                    data = ms.ToArray()
                Else
                    Dim n = U16()
                    If n = &HFFFF Then Return DBNull.Value
                    data = Bytes(n)
                End If
                Return Decode(t, data)
            Case &H22, &H23, &H63
                Dim n = I32()
                If n = -1 Then Return DBNull.Value
                Return Decode(t, Bytes(n))
        End Select
        Throw New NotSupportedException("TDS type " & t.Type)
    End Function

    Private Shared Function Decode(t As TypeDesc, data As Byte()) As Object
        Select Case t.Type
            Case &HE7, &HEF, &H63 : Return Encoding.Unicode.GetString(data)
            Case &HA7, &HAF, &H23 : Return Encoding.GetEncoding(t.CodePage).GetString(data)
            Case Else : Return data
        End Select
    End Function

    Private Shared Function Fixed(type As Integer, v As Byte()) As Object
        Select Case type
            Case &H30 : Return CLng(v(0))
            Case &H32 : Return CLng(If(v(0) <> 0, 1, 0))
            Case &H34 : Return CLng(BitConverter.ToInt16(v, 0))
            Case &H38 : Return CLng(BitConverter.ToInt32(v, 0))
            Case &H7F : Return BitConverter.ToInt64(v, 0)
            Case &H3E : Return BitConverter.ToDouble(v, 0)
            Case &H3A : Return Engine.DateText(New DateTime(1900, 1, 1).AddDays(BitConverter.ToUInt16(v, 0)).AddMinutes(BitConverter.ToUInt16(v, 2)))
            Case Else : Return Engine.DateText(New DateTime(1900, 1, 1).AddDays(BitConverter.ToInt32(v, 0)).AddMilliseconds(Math.Round(BitConverter.ToUInt32(v, 4) * 10 / 3.0)))
        End Select
    End Function
End Class
