' Stand-in for SQL Server: rewrites one T-SQL statement for SQLite, in the session's database.
Partial Public Class Engine

    Private Shared Function W(text As String) As Token
        Return New Token(TokenKind.Word, text)
    End Function

    Private Shared Function O(text As String) As Token
        Return New Token(TokenKind.Op, text)
    End Function

    Public Function Translate(tokens As List(Of Token), session As Session) As String
        Dim t = ResolveNames(tokens, session)
        ' Only the first token picks these rewrites. A statement that opens with WITH keeps its
        ' T-SQL form, unlike SQL Server, which accepts common table expressions ahead of INSERT,
        ' UPDATE and DELETE.
        If t(0).Is("INSERT") Then t = InsertOutput(t)
        If t(0).Is("UPDATE") Then t = UpdateFrom(t)
        If t(0).Is("DELETE") Then t = DeleteFrom(t)
        t = CompoundParens(t)
        t = TopToLimit(t)
        t = ConvertCalls(t)
        t = Concatenation(t)
        Return Sql.Join(t)
    End Function

    ''' <summary>db.dbo.t names the database's schema, dbo. goes, sys.x are the server's views,
    ''' and a table of the session's database is named with its schema.</summary>
    Private Function ResolveNames(tokens As List(Of Token), session As Session) As List(Of Token)
        Dim r As New List(Of Token)
        Dim i = 0
        While i < tokens.Count
            Dim t = tokens(i)
            Dim dotNext = i + 1 < tokens.Count AndAlso tokens(i + 1).Text = "."
            Dim afterDot = r.Count > 0 AndAlso r(r.Count - 1).Text = "."
            ' Only the schema dbo is recognized in a three-part name, so db.other.t passes through
            ' as written, whereas SQL Server resolves any schema of the named database.
            If t.IsName AndAlso dotNext AndAlso Not afterDot AndAlso i + 3 < tokens.Count AndAlso tokens(i + 2).Name.ToLowerInvariant() = "dbo" AndAlso tokens(i + 3).Text = "." AndAlso HasDatabase(t.Name) Then
                r.Add(W(schemas(t.Name)))
                r.Add(O("."))
                i += 4
                Continue While
            End If
            If t.IsName AndAlso dotNext AndAlso Not afterDot AndAlso t.Name.ToLowerInvariant() = "dbo" Then
                i += 2
                Continue While
            End If
            If t.IsName AndAlso dotNext AndAlso Not afterDot AndAlso t.Name.ToLowerInvariant() = "sys" AndAlso i + 2 < tokens.Count Then
                r.Add(W("sys_" & tokens(i + 2).Name))
                i += 3
                Continue While
            End If
            r.Add(t)
            i += 1
        End While
        Dim schema = SchemaOf(session.Database)
        If schema = "main" Then Return r
        Dim tbls = Tables(schema)
        ' A table of the session's database is named with its schema where a table stands: after
        ' FROM, JOIN, INTO, UPDATE, TABLE, DELETE, or a comma of a FROM list.
        Dim q As New List(Of Token)
        Dim fromList As New Stack(Of Boolean)
        fromList.Push(False)
        For i = 0 To r.Count - 1
            Dim t = r(i)
            Dim prev = If(i > 0, r(i - 1), O(""))
            Dim nextTok = If(i + 1 < r.Count, r(i + 1), O(""))
            If t.Text = "(" Then fromList.Push(False)
            If t.Text = ")" AndAlso fromList.Count > 1 Then fromList.Pop()
            If t.Is("FROM") Then
                fromList.Pop() : fromList.Push(True)
            ElseIf t.Is("WHERE", "GROUP", "ORDER", "HAVING", "UNION", "EXCEPT", "INTERSECT", "ON", "SET", "JOIN", "VALUES", "SELECT", "OUTPUT") Then
                fromList.Pop() : fromList.Push(False)
            End If
            Dim tablePlace = prev.Is("FROM", "JOIN", "INTO", "UPDATE", "TABLE", "DELETE") OrElse (prev.Text = "," AndAlso fromList.Peek())
            If t.IsName AndAlso tablePlace AndAlso nextTok.Text <> "." AndAlso tbls.Contains(t.Name) Then
                q.Add(W(schema))
                q.Add(O("."))
            End If
            q.Add(t)
        Next
        Return q
    End Function

    ''' <summary>INSERT ... OUTPUT INSERTED.c [AS n] VALUES|SELECT ... becomes ... RETURNING c [AS n].</summary>
    Private Shared Function InsertOutput(t As List(Of Token)) As List(Of Token)
        ' The column list names its columns without their table.
        Dim open = t.FindIndex(Function(x) x.Text = "(")
        If open > 0 AndAlso Not t.Take(open).Any(Function(x) x.Is("SELECT", "VALUES")) Then
            Dim close = Sql.CloseOf(t, open)
            Dim cols = t.GetRange(open, close - open + 1)
            For k = cols.Count - 2 To 1 Step -1
                If cols(k).Text = "." Then cols.RemoveRange(k - 1, 2)
            Next
            t = t.Take(open).Concat(cols).Concat(t.Skip(close + 1)).ToList()
        End If
        Dim o = Sql.FindTop(t, 0, "OUTPUT")
        If o < 0 Then Return t
        Dim e = Sql.FindTop(t, o, "VALUES", "SELECT")
        Dim output = t.GetRange(o + 1, e - o - 1)
        Dim r = t.Take(o).Concat(t.Skip(e)).ToList()
        r.Add(W("RETURNING"))
        For k = 0 To output.Count - 1
            If output(k).Is("INSERTED") AndAlso k + 1 < output.Count AndAlso output(k + 1).Text = "." Then k += 1 : Continue For
            r.Add(output(k))
        Next
        Return r
    End Function

    ''' <summary>Finds the FROM item that is the target (by name or aliasName): its table tokens and
    ''' the name that stands for it in the FROM.</summary>
    Private Shared Function FindTarget(sources As List(Of Token), targetTokens As List(Of Token), ByRef table As List(Of Token), ByRef aliasName As String) As Boolean
        Dim target = targetTokens.Last().Name
        Dim targetSchema = If(targetTokens.Count > 2, targetTokens(0).Name, "")
        Dim d = 0
        For i = 0 To sources.Count - 1
            Dim s = sources(i)
            If s.Text = "(" Then d += 1
            If s.Text = ")" Then d -= 1
            If d <> 0 OrElse Not s.IsName OrElse (i + 1 < sources.Count AndAlso sources(i + 1).Text = ".") Then Continue For
            Dim startI = i
            If i >= 2 AndAlso sources(i - 1).Text = "." Then startI = i - 2
            Dim j = i + 1
            If j < sources.Count AndAlso sources(j).Is("AS") Then j += 1
            Dim aliasTok = If(j < sources.Count AndAlso sources(j).IsName AndAlso Not sources(j).Is("JOIN", "LEFT", "RIGHT", "INNER", "OUTER", "CROSS", "FULL", "ON", "WHERE", "GROUP", "ORDER"), sources(j).Name, Nothing)
            Dim sameSchema = String.Equals(If(startI < i, sources(startI).Name, ""), targetSchema, StringComparison.OrdinalIgnoreCase)
            If (sameSchema AndAlso String.Equals(s.Name, target, StringComparison.OrdinalIgnoreCase)) OrElse String.Equals(aliasTok, target, StringComparison.OrdinalIgnoreCase) Then
                If startI > 0 AndAlso sources(startI - 1).Is("AS") Then Continue For
                table = sources.GetRange(startI, i - startI + 1)
                aliasName = If(aliasTok, s.Name)
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>UPDATE t SET c = e FROM sources WHERE w, with t among the sources, becomes
    ''' UPDATE t AS __u SET c = (SELECT e FROM sources WHERE w AND a.rowid = __u.rowid) WHERE
    ''' __u.rowid IN (SELECT a.rowid FROM sources WHERE w).</summary>
    Private Shared Function UpdateFrom(t As List(Of Token)) As List(Of Token)
        Dim setI = Sql.FindTop(t, 1, "SET")
        Dim fromI = Sql.FindTop(t, setI, "FROM")
        Dim whereI = Sql.FindTop(t, setI, "WHERE")
        Dim assignEnd = If(fromI >= 0, fromI, If(whereI >= 0, whereI, t.Count))
        Dim target = t.GetRange(1, setI - 1)
        Dim assigns = Sql.SplitCommas(t.GetRange(setI + 1, assignEnd - setI - 1)).Select(Function(a)
                                                                                            Dim eq = a.FindIndex(Function(x) x.Text = "=")
                                                                                            Return New KeyValuePair(Of Token, List(Of Token))(a(eq - 1), a.Skip(eq + 1).ToList())
                                                                                        End Function).ToList()
        Dim r As New List(Of Token) From {W("UPDATE")}
        If fromI < 0 Then
            r.AddRange(target)
            r.Add(W("SET"))
            For Each a In assigns
                If r.Last().Text <> "SET" Then r.Add(O(","))
                r.Add(a.Key)
                r.Add(O("="))
                r.AddRange(a.Value)
            Next
            r.AddRange(t.Skip(assignEnd))
            Return r
        End If
        Dim sources = t.GetRange(fromI + 1, If(whereI >= 0, whereI, t.Count) - fromI - 1)
        Dim cond = If(whereI >= 0, t.Skip(whereI + 1).ToList(), New List(Of Token) From {New Token(TokenKind.Num, "1")})
        Dim table As List(Of Token) = Nothing, aliasName As String = Nothing
        If Not FindTarget(sources, target, table, aliasName) Then
            ' The target is not among the sources: SQLite's own UPDATE ... FROM does it.
            Return t
        End If
        Dim a2 = W("[" & aliasName & "]")
        r.AddRange(table)
        r.AddRange({W("AS"), W("__u"), W("SET")})
        For Each a In assigns
            If r.Last().Text <> "SET" Then r.Add(O(","))
            r.AddRange({a.Key, O("="), O("("), W("SELECT")})
            r.AddRange(a.Value)
            r.Add(W("FROM"))
            r.AddRange(sources)
            r.AddRange({W("WHERE"), O("(")})
            r.AddRange(cond)
            r.AddRange({O(")"), W("AND"), a2, O("."), W("rowid"), O("="), W("__u"), O("."), W("rowid"), W("LIMIT"), New Token(TokenKind.Num, "1"), O(")")})
        Next
        r.AddRange({W("WHERE"), W("__u"), O("."), W("rowid"), W("IN"), O("("), W("SELECT"), a2, O("."), W("rowid"), W("FROM")})
        r.AddRange(sources)
        r.Add(W("WHERE"))
        r.AddRange(cond)
        r.Add(O(")"))
        Return r
    End Function

    ''' <summary>DELETE t WHERE ... gets its FROM; DELETE a FROM sources WHERE w deletes the rows of
    ''' a's table whose rowid the sources give.</summary>
    Private Shared Function DeleteFrom(t As List(Of Token)) As List(Of Token)
        Dim i = If(t(1).Is("FROM"), 2, 1)
        Dim fromI = Sql.FindTop(t, i, "FROM")
        If fromI < 0 Then
            If i = 2 Then Return t
            Return {W("DELETE"), W("FROM")}.Concat(t.Skip(1)).ToList()
        End If
        Dim whereI = Sql.FindTop(t, fromI, "WHERE")
        Dim sources = t.GetRange(fromI + 1, If(whereI >= 0, whereI, t.Count) - fromI - 1)
        Dim cond = If(whereI >= 0, t.Skip(whereI + 1).ToList(), New List(Of Token) From {New Token(TokenKind.Num, "1")})
        Dim table As List(Of Token) = Nothing, aliasName As String = Nothing
        If Not FindTarget(sources, t.GetRange(i, fromI - i), table, aliasName) Then Return t
        Dim r As New List(Of Token) From {W("DELETE"), W("FROM")}
        r.AddRange(table)
        r.AddRange({W("WHERE"), W("rowid"), W("IN"), O("("), W("SELECT"), W("[" & aliasName & "]"), O("."), W("rowid"), W("FROM")})
        r.AddRange(sources)
        r.Add(W("WHERE"))
        r.AddRange(cond)
        r.Add(O(")"))
        Return r
    End Function

    ''' <summary>A parenthesized SELECT that is a member of UNION/EXCEPT/INTERSECT becomes
    ''' SELECT * FROM (...), and doubled parentheses around a query lose one pair.</summary>
    Private Shared Function CompoundParens(t As List(Of Token)) As List(Of Token)
        Dim changed = True
        While changed
            changed = False
            For p = 1 To t.Count - 2
                If t(p).Text <> "(" OrElse Not (t(p + 1).Is("SELECT") OrElse t(p + 1).Text = "(") Then Continue For
                Dim c = Sql.CloseOf(t, p)
                Dim nextTok = If(c + 1 < t.Count, t(c + 1), O(""))
                If t(p - 1).Is("UNION", "ALL", "EXCEPT", "INTERSECT") OrElse (t(p - 1).Text = "(" AndAlso nextTok.Is("UNION", "EXCEPT", "INTERSECT")) Then
                    t.InsertRange(p, {W("SELECT"), O("*"), W("FROM")})
                    changed = True
                    Exit For
                End If
                If t(p + 1).Text = "(" AndAlso Sql.CloseOf(t, p + 1) = c - 1 Then
                    t.RemoveAt(c)
                    t.RemoveAt(p)
                    changed = True
                    Exit For
                End If
            Next
        End While
        Return t
    End Function

    ''' <summary>SELECT [DISTINCT] TOP n ... becomes SELECT ... LIMIT n at the end of that SELECT.</summary>
    Private Shared Function TopToLimit(t As List(Of Token)) As List(Of Token)
        Do
            Dim i = t.FindIndex(Function(x) x.Is("TOP"))
            ' TOP is rewritten only after SELECT or DISTINCT, and the search stops at the first
            ' TOP that is neither. UPDATE TOP (n), DELETE TOP (n) and INSERT TOP (n), which SQL
            ' Server accepts, keep their TOP, and so does any SELECT TOP after them.
            If i < 1 OrElse Not t(i - 1).Is("SELECT", "DISTINCT") Then Return t
            Dim n As List(Of Token)
            Dim after As Integer
            If t(i + 1).Text = "(" Then
                Dim c = Sql.CloseOf(t, i + 1)
                n = t.GetRange(i + 1, c - i)
                after = c + 1
            Else
                ' A bare count takes one token, so TOP n PERCENT and TOP n WITH TIES leave PERCENT
                ' or WITH TIES in the select list, whereas SQL Server reads them as part of the
                ' TOP clause.
                n = New List(Of Token) From {t(i + 1)}
                after = i + 2
            End If
            Dim d = 0, e = after
            While e < t.Count
                If t(e).Text = "(" Then d += 1
                If t(e).Text = ")" Then d -= 1
                If d < 0 OrElse (d = 0 AndAlso t(e).Text = ";") Then Exit While
                e += 1
            End While
            Dim r = t.Take(i).Concat(t.GetRange(after, e - after)).ToList()
            r.Add(W("LIMIT"))
            r.AddRange(n)
            r.AddRange(t.Skip(e))
            t = r
        Loop
    End Function

    ''' <summary>CONVERT(type, x[, style]) becomes CAST(x AS type), or tsql_datetime(x, style) for dates.</summary>
    Private Shared Function ConvertCalls(t As List(Of Token)) As List(Of Token)
        Do
            Dim i = t.FindIndex(Function(x) x.Is("CONVERT"))
            If i < 0 OrElse i + 1 >= t.Count OrElse t(i + 1).Text <> "(" Then Return t
            Dim c = Sql.CloseOf(t, i + 1)
            Dim args = Sql.SplitCommas(t.GetRange(i + 2, c - i - 2))
            Dim r = t.Take(i).ToList()
            ' The type is judged only by whether its first token contains date, and only that
            ' branch keeps the style. For other types the style is dropped, whereas SQL Server
            ' also applies it, for example to float, money and binary conversions.
            If args(0)(0).Name.ToLowerInvariant().Contains("date") Then
                r.AddRange({W("tsql_datetime"), O("(")})
                r.AddRange(args(1))
                r.Add(O(","))
                r.AddRange(If(args.Count > 2, args(2), New List(Of Token) From {W("NULL")}))
            Else
                r.AddRange({W("CAST"), O("(")})
                r.AddRange(args(1))
                r.Add(W("AS"))
                r.AddRange(args(0))
            End If
            r.Add(O(")"))
            r.AddRange(t.Skip(c + 1))
            t = r
        Loop
    End Function

    Private Shared ReadOnly TextFunctions As String() = {"char", "nchar", "lower", "upper", "replace", "ltrim", "rtrim", "substring", "left", "right", "trim"}

    ''' <summary>A + that joins texts (a literal, CAST(.. AS varchar), a text function, or another
    ''' operand of such a chain) becomes ||.</summary>
    Private Shared Function Concatenation(t As List(Of Token)) As List(Of Token)
        Dim pluses As New List(Of Integer)
        For i = 1 To t.Count - 2
            If t(i).Kind = TokenKind.Op AndAlso t(i).Text = "+" AndAlso (t(i - 1).IsName OrElse t(i - 1).Kind = TokenKind.Str OrElse t(i - 1).Kind = TokenKind.Num OrElse t(i - 1).Kind = TokenKind.Param OrElse t(i - 1).Text = ")") Then pluses.Add(i)
        Next
        If pluses.Count = 0 Then Return t
        Dim leftStart As New Dictionary(Of Integer, Integer), rightEnd As New Dictionary(Of Integer, Integer)
        Dim texty As New HashSet(Of Integer)
        For Each p In pluses
            Dim ls = p - 1
            If t(ls).Text = ")" Then
                Dim d = 0
                For k = ls To 0 Step -1
                    If t(k).Text = ")" Then d += 1
                    If t(k).Text = "(" Then d -= 1
                    If d = 0 Then ls = k : Exit For
                Next
                If ls > 0 AndAlso t(ls - 1).IsName Then ls -= 1
            End If
            While ls >= 2 AndAlso t(ls - 1).Text = "." : ls -= 2 : End While
            Dim re = p + 1
            While re + 2 < t.Count AndAlso t(re + 1).Text = "." : re += 2 : End While
            If re + 1 < t.Count AndAlso t(re + 1).Text = "(" AndAlso t(re).IsName Then re = Sql.CloseOf(t, re + 1)
            If t(p + 1).Text = "(" Then re = Sql.CloseOf(t, p + 1)
            leftStart(p) = ls
            rightEnd(p) = re
            ' A + becomes || only when an operand starts with a string literal, a text function or
            ' a CAST to a character type, or when it joins such a chain. A + between column names
            ' or parameters that hold text stays +, which SQLite treats as numeric addition,
            ' whereas SQL Server concatenates by the operands' types.
            If IsText(t, ls, p - 1) OrElse IsText(t, p + 1, re) Then texty.Add(p)
        Next
        Dim changed = True
        While changed
            changed = False
            For Each p In pluses
                If texty.Contains(p) Then Continue For
                If texty.Contains(leftStart(p) - 1) OrElse texty.Contains(rightEnd(p) + 1) Then texty.Add(p) : changed = True
            Next
        End While
        Return t.Select(Function(x, k) If(texty.Contains(k), O("||"), x)).ToList()
    End Function

    Private Shared Function IsText(t As List(Of Token), a As Integer, b As Integer) As Boolean
        If a < 0 OrElse b >= t.Count OrElse a > b Then Return False
        If t(a).Kind = TokenKind.Str Then Return True
        If t(a).Is(TextFunctions) Then Return True
        If t(a).Is("CAST") Then
            Dim asI = Sql.FindTop(t.GetRange(a + 2, b - a - 2), 0, "AS")
            If asI >= 0 Then
                Dim typeName = t(a + 2 + asI + 1).Name.ToLowerInvariant()
                Return typeName.Contains("char") OrElse typeName.Contains("text")
            End If
        End If
        Return False
    End Function
End Class
