' Stand-in for SQL Server: reads T-SQL into tokens and statements, and rewrites a statement
' into the SQLite dialect that the Engine runs (names, TOP, OUTPUT, UPDATE/DELETE ... FROM,
' CONVERT, + between texts, CREATE/ALTER TABLE types).
Public Enum TokenKind
    Word
    Quoted
    Str
    Num
    Param
    Op
End Enum

Public Class Token
    Public Kind As TokenKind
    Public Text As String

    Public Sub New(kind As TokenKind, text As String)
        Me.Kind = kind
        Me.Text = text
    End Sub

    ''' <summary>The name a word or [quoted] identifier stands for.</summary>
    Public ReadOnly Property Name As String
        Get
            If Kind = TokenKind.Quoted Then Return Text.Substring(1, Text.Length - 2).Replace("]]", "]")
            Return Text
        End Get
    End Property

    Public Function [Is](ParamArray words As String()) As Boolean
        Return Kind = TokenKind.Word AndAlso words.Any(Function(w) String.Equals(w, Text, StringComparison.OrdinalIgnoreCase))
    End Function

    Public ReadOnly Property IsName As Boolean
        Get
            Return Kind = TokenKind.Word OrElse Kind = TokenKind.Quoted
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return Text
    End Function
End Class

Public Module Sql
    Public Function Tokenize(s As String) As List(Of Token)
        Dim list As New List(Of Token)
        Dim i = 0
        While i < s.Length
            Dim c = s(i)
            If Char.IsWhiteSpace(c) Then
                i += 1
            ElseIf c = "-"c AndAlso i + 1 < s.Length AndAlso s(i + 1) = "-"c Then
                While i < s.Length AndAlso s(i) <> vbLf : i += 1 : End While
            ElseIf c = "/"c AndAlso i + 1 < s.Length AndAlso s(i + 1) = "*"c Then
                Dim e = s.IndexOf("*/", i + 2)
                i = If(e < 0, s.Length, e + 2)
            ElseIf c = "'"c OrElse ((c = "N"c OrElse c = "n"c) AndAlso i + 1 < s.Length AndAlso s(i + 1) = "'"c) Then
                ' The N prefix is dropped from the token text, so N'x' and 'x' give the same Str
                ' token, while SQL Server types the first as nvarchar and the second as varchar.
                Dim start = If(c = "'"c, i, i + 1)
                Dim j = start + 1
                Do
                    Dim e = s.IndexOf("'"c, j)
                    If e < 0 Then j = s.Length : Exit Do
                    If e + 1 < s.Length AndAlso s(e + 1) = "'"c Then j = e + 2 Else j = e + 1 : Exit Do
                Loop
                list.Add(New Token(TokenKind.Str, s.Substring(start, j - start)))
                i = j
            ElseIf c = "["c OrElse c = """"c Then
                ' Text in double quotes always becomes an identifier here, while SQL Server reads
                ' it as a string literal when QUOTED_IDENTIFIER is OFF.
                Dim close = If(c = "["c, "]"c, """"c)
                Dim j = i + 1
                Do
                    Dim e = s.IndexOf(close, j)
                    If e < 0 Then j = s.Length : Exit Do
                    If e + 1 < s.Length AndAlso s(e + 1) = close Then j = e + 2 Else j = e + 1 : Exit Do
                Loop
                Dim raw = s.Substring(i + 1, Math.Max(0, j - i - 2)).Replace(close & close, close)
                list.Add(New Token(TokenKind.Quoted, "[" & raw.Replace("]", "]]") & "]"))
                i = j
            ElseIf Char.IsDigit(c) OrElse (c = "."c AndAlso i + 1 < s.Length AndAlso Char.IsDigit(s(i + 1))) Then
                Dim j = i
                While j < s.Length AndAlso (Char.IsDigit(s(j)) OrElse s(j) = "."c OrElse ((s(j) = "e"c OrElse s(j) = "E"c) AndAlso j + 1 < s.Length AndAlso Char.IsDigit(s(j + 1))))
                    j += 1
                End While
                list.Add(New Token(TokenKind.Num, s.Substring(i, j - i)))
                i = j
            ElseIf Char.IsLetter(c) OrElse c = "_"c OrElse c = "@"c OrElse c = "#"c Then
                Dim j = i + 1
                While j < s.Length AndAlso (Char.IsLetterOrDigit(s(j)) OrElse s(j) = "_"c OrElse s(j) = "@"c OrElse s(j) = "#"c OrElse s(j) = "$"c)
                    j += 1
                End While
                list.Add(New Token(If(c = "@"c, TokenKind.Param, TokenKind.Word), s.Substring(i, j - i)))
                i = j
            Else
                Dim two = If(i + 1 < s.Length, s.Substring(i, 2), "")
                If two = "<>" OrElse two = "!=" OrElse two = ">=" OrElse two = "<=" OrElse two = "||" Then
                    list.Add(New Token(TokenKind.Op, two))
                    i += 2
                Else
                    list.Add(New Token(TokenKind.Op, c.ToString()))
                    i += 1
                End If
            End If
        End While
        Return list
    End Function

    Private ReadOnly Starters As String() = {"SELECT", "INSERT", "UPDATE", "DELETE", "SET", "USE", "ALTER", "CREATE", "DROP", "EXEC", "EXECUTE", "IF", "BEGIN", "END", "ELSE", "COMMIT", "ROLLBACK", "TRUNCATE", "DECLARE", "PRINT", "RETURN"}
    Private ReadOnly SetOptions As String() = {"IDENTITY_INSERT", "NOCOUNT", "ANSI_NULLS", "QUOTED_IDENTIFIER", "XACT_ABORT", "DATEFORMAT", "LANGUAGE", "ANSI_PADDING", "ANSI_WARNINGS", "ARITHABORT", "TRANSACTION"}

    ''' <summary>A statement, a BEGIN ... END block or an IF with its branches.</summary>
    Public Class Node
        Public Tokens As List(Of Token)
        Public Block As List(Of Node)
        Public Condition As List(Of Token)
        Public ThenNode As Node
        Public ElseNode As Node
    End Class

    Public Function Parse(tokens As List(Of Token)) As List(Of Node)
        Dim pos = 0
        Dim list As New List(Of Node)
        While pos < tokens.Count
            Dim n = ParseNode(tokens, pos)
            If n IsNot Nothing Then list.Add(n)
        End While
        Return list
    End Function

    Private Function IsTransactionWord(tokens As List(Of Token), pos As Integer) As Boolean
        Return pos + 1 < tokens.Count AndAlso tokens(pos + 1).Is("TRAN", "TRANSACTION", "DISTRIBUTED")
    End Function

    Private Function ParseNode(tokens As List(Of Token), ByRef pos As Integer) As Node
        Dim t = tokens(pos)
        If t.Kind = TokenKind.Op AndAlso t.Text = ";" Then pos += 1 : Return Nothing
        If t.Is("BEGIN") AndAlso Not IsTransactionWord(tokens, pos) Then
            pos += 1
            Dim block As New List(Of Node)
            While pos < tokens.Count AndAlso Not tokens(pos).Is("END")
                Dim n = ParseNode(tokens, pos)
                If n IsNot Nothing Then block.Add(n)
            End While
            pos += 1
            Return New Node With {.Block = block}
        End If
        If t.Is("IF") Then
            pos += 1
            Dim cond As New List(Of Token)
            Dim depth = 0
            While pos < tokens.Count AndAlso (depth > 0 OrElse cond.Count = 0 OrElse Not IsStarter(tokens, pos, Nothing))
                If tokens(pos).Text = "(" Then depth += 1
                If tokens(pos).Text = ")" Then depth -= 1
                cond.Add(tokens(pos))
                pos += 1
            End While
            Dim node As New Node With {.Condition = cond}
            node.ThenNode = ParseNode(tokens, pos)
            While pos < tokens.Count AndAlso tokens(pos).Text = ";" : pos += 1 : End While
            If pos < tokens.Count AndAlso tokens(pos).Is("ELSE") Then
                pos += 1
                node.ElseNode = ParseNode(tokens, pos)
            End If
            Return node
        End If
        Dim stmt As New List(Of Token) From {t}
        pos += 1
        ' CREATE or ALTER of a procedure, view, function or trigger takes every remaining token of
        ' the batch wherever it stands, whereas SQL Server rejects these statements unless they
        ' begin the batch.
        If t.Is("CREATE", "ALTER") AndAlso pos < tokens.Count AndAlso tokens(pos).Is("PROCEDURE", "PROC", "VIEW", "FUNCTION", "TRIGGER") Then
            stmt.AddRange(tokens.Skip(pos))
            pos = tokens.Count
            Return New Node With {.Tokens = stmt}
        End If
        Dim d = 0
        While pos < tokens.Count
            Dim x = tokens(pos)
            If x.Text = "(" Then d += 1
            If x.Text = ")" Then d -= 1
            If d = 0 AndAlso x.Kind = TokenKind.Op AndAlso x.Text = ";" Then Exit While
            If d = 0 AndAlso IsStarter(tokens, pos, stmt) Then Exit While
            stmt.Add(x)
            pos += 1
        End While
        Return New Node With {.Tokens = stmt}
    End Function

    ''' <summary>Whether the token at pos begins a new statement after the statement so far.</summary>
    Private Function IsStarter(tokens As List(Of Token), pos As Integer, stmt As List(Of Token)) As Boolean
        Dim t = tokens(pos)
        If Not t.Is(Starters) Then Return False
        Dim prev = If(pos > 0, tokens(pos - 1), Nothing)
        If prev IsNot Nothing AndAlso prev.Text = "(" Then Return False
        If stmt Is Nothing OrElse stmt.Count = 0 Then Return True
        Dim first = stmt(0)
        If t.Is("SELECT") Then
            If prev.Is("UNION", "ALL", "EXCEPT", "INTERSECT") Then Return False
            If first.Is("INSERT") AndAlso Not stmt.Any(Function(x) x.Is("SELECT", "VALUES")) Then Return False
            If first.Is("IF") Then Return False
        End If
        If t.Is("SET") Then
            Return pos + 1 < tokens.Count AndAlso tokens(pos + 1).Is(SetOptions) AndAlso Not first.Is("ALTER")
        End If
        If t.Is("DELETE", "UPDATE", "INSERT") AndAlso prev.Is("ON", "FOR", "AFTER", "INSTEAD") AndAlso first.Is("CREATE", "ALTER") Then Return False
        If t.Is("ROLLBACK") AndAlso prev.Is("WITH") Then Return False
        ' ALTER TABLE t DROP ... / ALTER COLUMN ...: the action belongs to the ALTER TABLE.
        If t.Is("DROP", "ALTER") AndAlso first.Is("ALTER") AndAlso stmt.Count > 1 AndAlso stmt(1).Is("TABLE") AndAlso Not stmt.Skip(2).Any(Function(x) x.Is("DROP", "ADD", "ALTER")) Then Return False
        If t.Is("ELSE", "END") AndAlso stmt.Any(Function(x) x.Is("CASE")) AndAlso CaseOpen(stmt) Then Return False
        Return True
    End Function

    Private Function CaseOpen(stmt As List(Of Token)) As Boolean
        Dim n = 0
        For Each x In stmt
            If x.Is("CASE") Then n += 1
            If x.Is("END") Then n -= 1
        Next
        Return n > 0
    End Function

    Public Function Join(tokens As IEnumerable(Of Token)) As String
        Dim sb As New StringBuilder()
        Dim prev As Token = Nothing
        For Each t In tokens
            If prev IsNot Nothing AndAlso Not (t.Text = "." OrElse prev.Text = "." OrElse t.Text = "," OrElse t.Text = ")" OrElse prev.Text = "(" OrElse (t.Text = "(" AndAlso prev.IsName)) Then sb.Append(" "c)
            sb.Append(t.Text)
            prev = t
        Next
        Return sb.ToString()
    End Function

    ''' <summary>Splits at the commas of depth 0.</summary>
    Public Function SplitCommas(tokens As List(Of Token)) As List(Of List(Of Token))
        Dim parts As New List(Of List(Of Token)) From {New List(Of Token)}
        Dim d = 0
        For Each t In tokens
            If t.Text = "(" Then d += 1
            If t.Text = ")" Then d -= 1
            If d = 0 AndAlso t.Kind = TokenKind.Op AndAlso t.Text = "," Then
                parts.Add(New List(Of Token))
            Else
                parts(parts.Count - 1).Add(t)
            End If
        Next
        Return parts
    End Function

    ''' <summary>Index of the first depth-0 word among words at or after start, or -1.</summary>
    Public Function FindTop(tokens As List(Of Token), start As Integer, ParamArray words As String()) As Integer
        Dim d = 0
        For i = start To tokens.Count - 1
            If tokens(i).Text = "(" Then d += 1
            If tokens(i).Text = ")" Then d -= 1
            If d = 0 AndAlso tokens(i).Is(words) Then Return i
        Next
        Return -1
    End Function

    ''' <summary>Index of the token that closes the parenthesis opened at open.</summary>
    Public Function CloseOf(tokens As List(Of Token), open As Integer) As Integer
        Dim d = 0
        For i = open To tokens.Count - 1
            If tokens(i).Text = "(" Then d += 1
            If tokens(i).Text = ")" Then d -= 1
            If d = 0 Then Return i
        Next
        Return tokens.Count - 1
    End Function
End Module
