' T-SQL to SQLite rewriting for the SQL Server stand-in: tokenizer, statement splitter and the
' rewrites of the T-SQL forms the Visual Basic program sends.
Imports System.Text

Public Enum TK
    Word
    Ident
    Str
    Num
    Param
    Op
End Enum

Public Class Tok
    Public Kind As TK
    Public Text As String   ' Word/Num/Param/Op: as written; Ident: the name; Str: the content
    Public Sp As Boolean
    Public Sub New(k As TK, t As String, Optional sp As Boolean = True)
        Kind = k : Text = t : Me.Sp = sp
    End Sub
    Public Function IsW(ParamArray words() As String) As Boolean
        If Kind <> TK.Word Then Return False
        For Each w In words
            If String.Equals(Text, w, StringComparison.OrdinalIgnoreCase) Then Return True
        Next
        Return False
    End Function
    Public Function IsOp(s As String) As Boolean
        Return Kind = TK.Op AndAlso Text = s
    End Function
    ' A name as an identifier (word or bracketed)
    Public ReadOnly Property Name As String
        Get
            Return Text
        End Get
    End Property
    Public Function Emit() As String
        Select Case Kind
            Case TK.Str : Return "'" & Text.Replace("'", "''") & "'"
            Case TK.Ident : Return """" & Text.Replace("""", """""") & """"
            Case Else : Return Text
        End Select
    End Function
End Class

Public Module TSql

    Private Function IsWordChar(c As Char) As Boolean
        Return Char.IsLetterOrDigit(c) OrElse c = "_"c OrElse c = "#"c OrElse c = "$"c OrElse AscW(c) >= &H80
    End Function

    Public Function Tokenize(s As String) As List(Of Tok)
        Dim r As New List(Of Tok)
        Dim i As Integer = 0
        Dim sp As Boolean = False
        While i < s.Length
            Dim c As Char = s(i)
            If Char.IsWhiteSpace(c) Then
                sp = True : i += 1 : Continue While
            End If
            If c = "-"c AndAlso i + 1 < s.Length AndAlso s(i + 1) = "-"c Then
                While i < s.Length AndAlso s(i) <> vbLf : i += 1 : End While
                sp = True : Continue While
            End If
            If c = "/"c AndAlso i + 1 < s.Length AndAlso s(i + 1) = "*"c Then
                Dim e = s.IndexOf("*/", i + 2)
                i = If(e < 0, s.Length, e + 2) : sp = True : Continue While
            End If
            Dim start = i
            If (c = "N"c OrElse c = "n"c) AndAlso i + 1 < s.Length AndAlso s(i + 1) = "'"c Then
                i += 1 : c = "'"c
            End If
            If c = "'"c Then
                Dim sb As New StringBuilder
                i += 1
                While i < s.Length
                    If s(i) = "'"c Then
                        If i + 1 < s.Length AndAlso s(i + 1) = "'"c Then
                            sb.Append("'"c) : i += 2 : Continue While
                        End If
                        Exit While
                    End If
                    sb.Append(s(i)) : i += 1
                End While
                i += 1
                r.Add(New Tok(TK.Str, sb.ToString, sp))
            ElseIf c = "["c OrElse c = """"c Then
                Dim close As Char = If(c = "["c, "]"c, """"c)
                Dim sb As New StringBuilder
                i += 1
                While i < s.Length
                    If s(i) = close Then
                        If i + 1 < s.Length AndAlso s(i + 1) = close Then
                            sb.Append(close) : i += 2 : Continue While
                        End If
                        Exit While
                    End If
                    sb.Append(s(i)) : i += 1
                End While
                i += 1
                r.Add(New Tok(TK.Ident, sb.ToString, sp))
            ElseIf c = "@"c Then
                i += 1
                While i < s.Length AndAlso (IsWordChar(s(i)) OrElse s(i) = "@"c) : i += 1 : End While
                r.Add(New Tok(TK.Param, s.Substring(start, i - start), sp))
            ElseIf Char.IsDigit(c) OrElse (c = "."c AndAlso i + 1 < s.Length AndAlso Char.IsDigit(s(i + 1))) Then
                If c = "0"c AndAlso i + 1 < s.Length AndAlso (s(i + 1) = "x"c OrElse s(i + 1) = "X"c) Then
                    i += 2
                    While i < s.Length AndAlso Uri.IsHexDigit(s(i)) : i += 1 : End While
                Else
                    While i < s.Length AndAlso (Char.IsDigit(s(i)) OrElse s(i) = "."c) : i += 1 : End While
                    If i < s.Length AndAlso (s(i) = "e"c OrElse s(i) = "E"c) AndAlso i + 1 < s.Length AndAlso (Char.IsDigit(s(i + 1)) OrElse ((s(i + 1) = "-"c OrElse s(i + 1) = "+"c) AndAlso i + 2 < s.Length AndAlso Char.IsDigit(s(i + 2)))) Then
                        i += 2
                        While i < s.Length AndAlso Char.IsDigit(s(i)) : i += 1 : End While
                    End If
                End If
                r.Add(New Tok(TK.Num, s.Substring(start, i - start), sp))
            ElseIf IsWordChar(c) Then
                While i < s.Length AndAlso IsWordChar(s(i)) : i += 1 : End While
                r.Add(New Tok(TK.Word, s.Substring(start, i - start), sp))
            Else
                Dim two = If(i + 1 < s.Length, s.Substring(i, 2), "")
                If two = "<>" OrElse two = "!=" OrElse two = "<=" OrElse two = ">=" OrElse two = "||" OrElse two = "!<" OrElse two = "!>" Then
                    If two = "!<" Then two = ">="
                    If two = "!>" Then two = "<="
                    r.Add(New Tok(TK.Op, two, sp)) : i += 2
                Else
                    r.Add(New Tok(TK.Op, c.ToString, sp)) : i += 1
                End If
            End If
            sp = False
        End While
        Return r
    End Function

    Public Function Emit(toks As List(Of Tok)) As String
        Dim sb As New StringBuilder
        Dim prev As Tok = Nothing
        For Each t In toks
            If sb.Length > 0 AndAlso (t.Sp OrElse (prev.Kind <> TK.Op AndAlso t.Kind <> TK.Op)) Then sb.Append(" "c)
            sb.Append(t.Emit())
            prev = t
        Next
        Return sb.ToString
    End Function

    ' Index of the ')' that closes the '(' at i
    Public Function CloseOf(t As List(Of Tok), i As Integer) As Integer
        Dim d = 0
        For j = i To t.Count - 1
            If t(j).IsOp("(") Then d += 1
            If t(j).IsOp(")") Then
                d -= 1
                If d = 0 Then Return j
            End If
        Next
        Return t.Count - 1
    End Function

    Private ReadOnly AlwaysStart As String() = {"CREATE", "ALTER", "DROP", "TRUNCATE", "BULK", "EXEC", "EXECUTE", "DECLARE", "PRINT"}

    ' Splits a batch into statements: at ';', and where a new statement plainly begins.
    Public Function SplitStatements(all As List(Of Tok)) As List(Of List(Of Tok))
        Dim res As New List(Of List(Of Tok))
        Dim cur As New List(Of Tok)
        Dim depth = 0
        For ti = 0 To all.Count - 1
            Dim t = all(ti)
            If t.IsOp("(") Then depth += 1
            If t.IsOp(")") Then depth -= 1
            If depth = 0 AndAlso t.IsOp(";") Then
                If cur.Count > 0 Then res.Add(cur)
                cur = New List(Of Tok) : Continue For
            End If
            If depth = 0 AndAlso cur.Count > 0 AndAlso t.Kind = TK.Word AndAlso StartsNew(cur, t, If(ti + 1 < all.Count, all(ti + 1), Nothing)) Then
                res.Add(cur) : cur = New List(Of Tok)
            End If
            cur.Add(t)
        Next
        If cur.Count > 0 Then res.Add(cur)
        Return res
    End Function

    Private Function StartsNew(cur As List(Of Tok), t As Tok, nxt As Tok) As Boolean
        Dim first = cur(0)
        Dim prev = cur(cur.Count - 1)
        If prev.IsW("BULK") Then Return False
        If first.IsW("CREATE") AndAlso cur.Count > 1 AndAlso (cur(1).IsW("VIEW", "PROCEDURE", "PROC", "FUNCTION", "TRIGGER")) Then
            ' a view body runs to the next statement keyword that cannot be part of a SELECT
            Return t.IsW(AlwaysStart) OrElse t.IsW("INSERT", "UPDATE", "DELETE", "SET")
        End If
        If t.IsW("ALTER", "DROP", "CREATE") AndAlso (nxt Is Nothing OrElse Not nxt.IsW("TABLE", "VIEW", "INDEX", "PROCEDURE", "PROC", "FUNCTION", "TRIGGER", "UNIQUE", "NONCLUSTERED", "CLUSTERED", "DATABASE", "SCHEMA")) Then Return False
        If first.IsW("ALTER") Then Return t.IsW("ALTER", "CREATE", "DROP", "TRUNCATE", "BULK", "EXEC", "EXECUTE", "DECLARE", "INSERT", "UPDATE", "DELETE", "SELECT", "SET")
        If t.IsW(AlwaysStart) Then Return True
        If first.IsW("SET") Then Return t.IsW("SET", "SELECT", "INSERT", "UPDATE", "DELETE", "WITH", "IF", "BEGIN", "COMMIT", "ROLLBACK")
        If t.IsW("INSERT") Then Return Not (first.IsW("WITH") AndAlso prev.IsOp(")"))
        If t.IsW("UPDATE", "DELETE") Then Return Not prev.IsW("ON") AndAlso Not (first.IsW("WITH") AndAlso prev.IsOp(")"))
        If t.IsW("BEGIN", "COMMIT", "ROLLBACK") Then Return True
        If t.IsW("SELECT") Then
            If prev.IsW("UNION", "ALL", "EXCEPT", "INTERSECT", "AS", "DISTINCT") Then Return False
            If first.IsW("INSERT") Then Return cur.Exists(Function(x) x.IsW("VALUES")) OrElse cur.Exists(Function(x) x.IsW("SELECT"))
            If first.IsW("WITH") Then Return False
            If first.IsW("SELECT", "UPDATE", "DELETE") Then Return True
            Return True
        End If
        Return False
    End Function

    Private Function W(s As String) As Tok
        Return New Tok(TK.Word, s)
    End Function
    Private Function O(s As String, Optional sp As Boolean = False) As Tok
        Return New Tok(TK.Op, s, sp)
    End Function

    Private Function NowToks() As List(Of Tok)
        Return Tokenize(" strftime('%Y-%m-%d %H:%M:%f','now','localtime')")
    End Function

    ' The rewrites that apply to any statement.
    Public Sub Rewrite(t As List(Of Tok))
        ' schema prefixes and catalog views
        Dim i = 0
        While i < t.Count - 2
            If t(i + 1).IsOp(".") AndAlso (t(i).Kind = TK.Word OrElse t(i).Kind = TK.Ident) Then
                Dim n = t(i).Text.ToLowerInvariant
                If n = "dbo" Then
                    t.RemoveRange(i, 2) : Continue While
                ElseIf n = "sys" OrElse n = "information_schema" Then
                    t(i) = New Tok(TK.Ident, t(i).Text.ToUpperInvariant & "_" & t(i + 2).Text.ToUpperInvariant, t(i).Sp)
                    t.RemoveRange(i + 1, 2) : Continue While
                End If
            End If
            i += 1
        End While

        i = 0
        While i < t.Count
            Dim k = t(i)
            Dim nextIsParen = i + 1 < t.Count AndAlso t(i + 1).IsOp("(")
            ' The COLLATE keyword and the collation name are both dropped. The comparison then
            ' uses the SQLite default instead of the named collation that SQL Server would apply.
            If k.IsW("COLLATE") AndAlso i + 1 < t.Count Then
                t.RemoveRange(i, 2) : Continue While
            End If
            ' Table hints such as WITH (NOLOCK) and index options in WITH (...) are removed, so
            ' locking hints have no effect here, unlike in SQL Server.
            If k.IsW("WITH") AndAlso nextIsParen AndAlso i > 0 Then
                ' table hint such as WITH (UPDLOCK), or index options
                Dim c = CloseOf(t, i + 1)
                t.RemoveRange(i, c - i + 1) : Continue While
            End If
            If k.IsW("NOLOCK", "UPDLOCK", "HOLDLOCK", "ROWLOCK") AndAlso i > 0 AndAlso t(i - 1).IsOp("(") AndAlso i + 1 < t.Count AndAlso t(i + 1).IsOp(")") Then
                t.RemoveRange(i - 1, 3) : i -= 1 : Continue While
            End If
            If k.IsW("CLUSTERED", "NONCLUSTERED") Then
                t.RemoveAt(i) : Continue While
            End If
            If k.IsW("ON", "TEXTIMAGE_ON") AndAlso i + 1 < t.Count AndAlso (t(i + 1).Kind = TK.Ident OrElse t(i + 1).Kind = TK.Word) AndAlso t(i + 1).Text.ToUpperInvariant = "PRIMARY" AndAlso (i + 2 >= t.Count OrElse Not t(i + 2).IsW("KEY")) Then
                t.RemoveRange(i, 2) : Continue While
            End If
            If k.IsW("ISNULL") AndAlso nextIsParen Then
                t(i) = New Tok(TK.Word, "IFNULL", k.Sp)
            ElseIf k.IsW("LEFT", "RIGHT") AndAlso nextIsParen Then
                t(i) = New Tok(TK.Word, "TSQL_" & k.Text.ToUpperInvariant, k.Sp)
            ElseIf (k.IsW("GETDATE", "SYSDATETIME", "GETUTCDATE")) AndAlso nextIsParen AndAlso i + 2 < t.Count AndAlso t(i + 2).IsOp(")") Then
                t.RemoveRange(i, 3)
                Dim nt = NowToks()
                nt(0).Sp = k.Sp
                t.InsertRange(i, nt) : i += nt.Count : Continue While
            ElseIf k.IsW("CURRENT_TIMESTAMP") Then
                t.RemoveAt(i)
                Dim nt = NowToks() : nt(0).Sp = k.Sp
                t.InsertRange(i, nt) : i += nt.Count : Continue While
            ElseIf k.IsW("CONVERT", "TRY_CONVERT") AndAlso nextIsParen Then
                ' CONVERT(type, x[, style]) -> TSQL_CONVERT('type', x[, style])
                Dim j = i + 2
                Dim d = 0
                Dim sb As New StringBuilder
                While j < t.Count
                    If t(j).IsOp("(") Then d += 1
                    If t(j).IsOp(")") Then d -= 1
                    If d = 0 AndAlso t(j).IsOp(",") Then Exit While
                    sb.Append(t(j).Text)
                    j += 1
                End While
                t.RemoveRange(i + 2, j - (i + 2))
                t.Insert(i + 2, New Tok(TK.Str, sb.ToString, False))
                t(i) = New Tok(TK.Word, If(k.IsW("CONVERT"), "TSQL_CONVERT", "TSQL_TRYCONVERT"), k.Sp)
            ElseIf k.IsW("CAST", "TRY_CAST") AndAlso nextIsParen Then
                Dim c = CloseOf(t, i + 1)
                Dim d = 0
                For j = i + 2 To c - 1
                    If t(j).IsOp("(") Then d += 1
                    If t(j).IsOp(")") Then d -= 1
                    If d = 0 AndAlso t(j).IsW("AS") Then
                        Dim sb As New StringBuilder
                        For q = j + 1 To c - 1 : sb.Append(t(q).Text) : Next
                        t.RemoveRange(j, c - j)
                        t.Insert(j, O(",")) : t.Insert(j + 1, New Tok(TK.Str, sb.ToString, True))
                        t(i) = New Tok(TK.Word, If(k.IsW("CAST"), "TSQL_CAST", "TSQL_TRYCAST"), k.Sp)
                        Exit For
                    End If
                Next
            ElseIf k.IsW("TOP") AndAlso i > 0 AndAlso t(i - 1).IsW("SELECT", "DISTINCT", "ALL") Then
                Dim nToks As New List(Of Tok)
                Dim len = 2
                If nextIsParen Then
                    Dim c = CloseOf(t, i + 1)
                    nToks.AddRange(t.GetRange(i + 1, c - i))
                    len = c - i + 1
                Else
                    nToks.Add(t(i + 1))
                End If
                t.RemoveRange(i, len)
                ' find the end of this SELECT
                Dim d = 0, j = i
                While j < t.Count
                    If t(j).IsOp("(") Then d += 1
                    If t(j).IsOp(")") Then
                        If d = 0 Then Exit While
                        d -= 1
                    End If
                    If d = 0 AndAlso t(j).IsW("UNION", "EXCEPT", "INTERSECT") Then Exit While
                    j += 1
                End While
                nToks(0).Sp = True
                t.Insert(j, W("LIMIT"))
                t.InsertRange(j + 1, nToks)
                Continue While
            End If
            i += 1
        End While
        RewritePlus(t)
    End Sub

    Private ReadOnly Boundary As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
        "SELECT", "WHERE", "AND", "OR", "NOT", "THEN", "ELSE", "WHEN", "CASE", "SET", "ON", "FROM", "BY", "HAVING",
        "AS", "IN", "IS", "LIKE", "BETWEEN", "RETURN", "VALUES", "DISTINCT", "TOP", "LIMIT", "JOIN", "UNION", "ALL",
        "EXISTS", "INTO", "ORDER", "GROUP", "DEFAULT", "ESCAPE", "OVER", "PARTITION"}

    Private Function IsOperand(x As Tok) As Boolean
        If x.Kind = TK.Op Then Return False
        If x.Kind = TK.Word AndAlso Boundary.Contains(x.Text) Then Return False
        Return True
    End Function

    ' a + b -> TSQL_PLUS(a, b): string concatenation or addition, decided on the values
    Private Sub RewritePlus(t As List(Of Tok))
        Dim i = 0
        While i < t.Count
            If t(i).IsOp("+") AndAlso i > 0 Then
                Dim p = t(i - 1)
                Dim binary = IsOperand(p) OrElse p.IsOp(")") OrElse p.IsW("END")
                If binary Then
                    Dim ls = LeftStart(t, i - 1)
                    Dim re = RightEnd(t, i + 1)
                    If ls >= 0 AndAlso re > i Then
                        Dim left = t.GetRange(ls, i - ls)
                        Dim right = t.GetRange(i + 1, re - i)
                        Dim sp = t(ls).Sp
                        t.RemoveRange(ls, re - ls + 1)
                        Dim nw As New List(Of Tok) From {New Tok(TK.Word, "TSQL_PLUS", sp), O("(")}
                        left(0).Sp = False
                        nw.AddRange(left) : nw.Add(O(",")) : nw.AddRange(right) : nw.Add(O(")"))
                        t.InsertRange(ls, nw)
                        i = ls + 1
                        Continue While
                    End If
                End If
            End If
            i += 1
        End While
    End Sub

    ' start index of the operand (a multiplicative/additive chain) ending at j
    Private Function LeftStart(t As List(Of Tok), j As Integer) As Integer
        Dim s = j
        While s >= 0
            Dim x = t(s)
            If x.IsOp(")") Then
                Dim d = 0, q = s
                While q >= 0
                    If t(q).IsOp(")") Then d += 1
                    If t(q).IsOp("(") Then
                        d -= 1
                        If d = 0 Then Exit While
                    End If
                    q -= 1
                End While
                s = q
                If s > 0 AndAlso (t(s - 1).Kind = TK.Word OrElse t(s - 1).Kind = TK.Ident) AndAlso Not Boundary.Contains(t(s - 1).Text) Then s -= 1
            ElseIf x.IsW("END") Then
                Dim d = 0, q = s
                While q >= 0
                    If t(q).IsW("END") Then d += 1
                    If t(q).IsW("CASE") Then
                        d -= 1
                        If d = 0 Then Exit While
                    End If
                    q -= 1
                End While
                s = q
            ElseIf Not IsOperand(x) Then
                Return -1
            End If
            ' what precedes the operand
            If s - 1 < 0 Then Return s
            Dim p = t(s - 1)
            If p.IsOp(".") Then
                s -= 2 : Continue While
            ElseIf p.IsOp("*") OrElse p.IsOp("/") OrElse p.IsOp("%") Then
                s -= 2 : Continue While
            ElseIf p.IsOp("-") AndAlso s - 2 >= 0 AndAlso (IsOperand(t(s - 2)) OrElse t(s - 2).IsOp(")") OrElse t(s - 2).IsW("END")) Then
                s -= 2 : Continue While
            ElseIf p.IsOp("-") Then
                Return s - 1
            Else
                Return s
            End If
        End While
        Return -1
    End Function

    ' end index of the multiplicative term starting at j
    Private Function RightEnd(t As List(Of Tok), j As Integer) As Integer
        Dim e = j
        While e < t.Count
            If t(e).IsOp("-") OrElse t(e).IsOp("+") Then e += 1 : Continue While ' unary
            Dim x = t(e)
            If x.IsOp("(") Then
                e = CloseOf(t, e)
            ElseIf x.IsW("CASE") Then
                Dim d = 0, q = e
                While q < t.Count
                    If t(q).IsW("CASE") Then d += 1
                    If t(q).IsW("END") Then
                        d -= 1
                        If d = 0 Then Exit While
                    End If
                    q += 1
                End While
                e = q
            ElseIf IsOperand(x) Then
                If e + 1 < t.Count AndAlso t(e + 1).IsOp("(") Then e = CloseOf(t, e + 1)
            Else
                Return -1
            End If
            If e + 1 < t.Count Then
                Dim n = t(e + 1)
                If n.IsOp(".") OrElse n.IsOp("*") OrElse n.IsOp("/") OrElse n.IsOp("%") Then
                    e += 2 : Continue While
                End If
            End If
            Return e
        End While
        Return -1
    End Function
End Module
