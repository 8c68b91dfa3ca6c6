' Runs T-SQL statements of the SQL Server stand-in for real on SQLite (Microsoft.Data.Sqlite):
' special statements (TRUNCATE, ALTER COLUMN, BULK INSERT, sp_columns_managed, SET), CREATE TABLE
' with IDENTITY, UPDATE ... FROM, and the SQL functions the rewritten SQL calls.
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports Microsoft.Data.Sqlite

''' <summary>
''' Runs T-SQL text on a SQLite database. Execute takes one tokenized statement and handles some
''' kinds itself. It rewrites the rest through TSql, runs it, and fills a StmtResult with column
''' names, declared types, rows and an affected-row count. RunScript splits text at GO lines and
''' passes each statement to Execute. ExecProc and BulkInsert build their own results. CREATE TABLE
''' also adds triggers that rewrite datetime values into one text form.
''' </summary>
Public Class StmtResult
    Public Names As New List(Of String)
    Public DeclTypes As New List(Of String)
    Public Rows As New List(Of Object())
    Public HasRows As Boolean      ' a result set (even empty) is sent
    Public Count As Long = -1      ' affected rows for DONE_COUNT; -1: none
    Public CurCmd As Integer = 0
End Class

Public Class SqlError
    Inherits Exception
    Public Number As Integer
    ''' <summary>
    ''' Every SQLite failure that Execute wraps gets the default number 50000, so callers never see
    ''' the error number SQL Server would raise for the same fault, such as a duplicate key.
    ''' </summary>
    Public Sub New(msg As String, Optional num As Integer = 50000)
        MyBase.New(msg)
        Number = num
    End Sub
End Class

Public Class Engine
    Public Db As SqliteConnection
    Public FmtOnly As Boolean

    Public Sub New(path As String)
        Db = New SqliteConnection(New SqliteConnectionStringBuilder With {.DataSource = path, .Pooling = False, .DefaultTimeout = 60}.ToString)
        Db.Open()
        Exec("PRAGMA busy_timeout=30000")
        Exec("PRAGMA journal_mode=WAL")
        RegisterFunctions(Db)
        ' TABLE_CATALOG is always 'main' and TABLE_SCHEMA always 'dbo' here, whereas SQL Server
        ' reports the database name and each object's own schema.
        Exec("CREATE TEMP VIEW IF NOT EXISTS INFORMATION_SCHEMA_TABLES AS SELECT 'main' TABLE_CATALOG, 'dbo' TABLE_SCHEMA, name TABLE_NAME, CASE type WHEN 'view' THEN 'VIEW' ELSE 'BASE TABLE' END TABLE_TYPE FROM main.sqlite_master WHERE type IN ('table','view') AND substr(name,1,7) <> 'sqlite_'")
        ' DATETIME_PRECISION is 3 for every type whose name contains "date", while SQL Server
        ' gives 0 for date and up to 7 for datetime2.
        Exec("CREATE TEMP VIEW IF NOT EXISTS INFORMATION_SCHEMA_COLUMNS AS SELECT 'main' TABLE_CATALOG, 'dbo' TABLE_SCHEMA, m.name TABLE_NAME, p.name COLUMN_NAME, p.cid + 1 ORDINAL_POSITION, p.dflt_value COLUMN_DEFAULT, CASE WHEN p.""notnull"" THEN 'NO' ELSE 'YES' END IS_NULLABLE, TSQL_TYPENAME(p.type) DATA_TYPE, TSQL_CHARLEN(p.type) CHARACTER_MAXIMUM_LENGTH, TSQL_OCTETLEN(p.type) CHARACTER_OCTET_LENGTH, TSQL_PREC(p.type) NUMERIC_PRECISION, CASE WHEN TSQL_PREC(p.type) IS NULL THEN NULL ELSE 10 END NUMERIC_PRECISION_RADIX, TSQL_SCALE(p.type) NUMERIC_SCALE, CASE WHEN TSQL_TYPENAME(p.type) LIKE '%date%' THEN 3 ELSE NULL END DATETIME_PRECISION, NULL CHARACTER_SET_CATALOG, NULL CHARACTER_SET_SCHEMA, NULL CHARACTER_SET_NAME, NULL COLLATION_CATALOG, 0 IS_SPARSE, 0 IS_COLUMN_SET, 0 IS_FILESTREAM FROM main.sqlite_master m JOIN pragma_table_info(m.name) p WHERE m.type IN ('table','view') AND substr(m.name,1,7) <> 'sqlite_'")
        Exec("CREATE TEMP VIEW IF NOT EXISTS SYS_OBJECTS AS SELECT name, rowid object_id, CASE type WHEN 'view' THEN 'V' ELSE 'U' END type, CASE type WHEN 'view' THEN 'VIEW' ELSE 'USER_TABLE' END type_desc FROM main.sqlite_master WHERE type IN ('table','view')")
        Exec("CREATE TEMP VIEW IF NOT EXISTS SYS_TABLES AS SELECT name, rowid object_id FROM main.sqlite_master WHERE type = 'table'")
        Exec("CREATE TEMP VIEW IF NOT EXISTS SYS_COLUMNS AS SELECT m.rowid object_id, p.name name, p.cid + 1 column_id FROM main.sqlite_master m JOIN pragma_table_info(m.name) p WHERE m.type IN ('table','view')")
    End Sub

    Public Sub Exec(sql As String)
        Using c = Db.CreateCommand()
            c.CommandText = sql
            c.ExecuteNonQuery()
        End Using
    End Sub

    Public ReadOnly Property IsEmpty As Boolean
        Get
            Using c = Db.CreateCommand()
                c.CommandText = "SELECT COUNT(*) FROM main.sqlite_master WHERE type IN ('table','view')"
                Return CLng(c.ExecuteScalar()) = 0
            End Using
        End Get
    End Property

    ' A script with GO lines (the schema file)
    Public Sub RunScript(text As String)
        Dim batch As New StringBuilder
        For Each line In text.Replace(vbCr, "").Split(vbLf)
            If line.Trim().Equals("GO", StringComparison.OrdinalIgnoreCase) Then
                RunBatchLocal(batch.ToString) : batch.Clear()
            Else
                batch.AppendLine(line)
            End If
        Next
        RunBatchLocal(batch.ToString)
    End Sub

    Private Sub RunBatchLocal(s As String)
        For Each st In TSql.SplitStatements(TSql.Tokenize(s))
            Execute(st, Nothing)
        Next
    End Sub

    ' ---------------- statements ----------------

    Public Function Execute(t As List(Of Tok), prms As Dictionary(Of String, Object)) As StmtResult
        Dim r As New StmtResult
        Dim f = t(0)
        If f.IsW("SET") Then
            ' Only FMTONLY takes effect. Every other SET option, such as NOCOUNT or
            ' IDENTITY_INSERT, is accepted and ignored, unlike SQL Server, which applies it.
            If t.Count >= 3 AndAlso t(1).IsW("FMTONLY") Then FmtOnly = t(2).IsW("ON")
            Return r
        End If
        ' PRINT sends no message and DECLARE creates no variable here, unlike SQL Server.
        If f.IsW("PRINT", "DECLARE") Then Return r
        ' SQL Server accepts these statements in batch text, but here they raise an error, so
        ' transactions must go through the client transaction object.
        If f.IsW("BEGIN", "COMMIT", "ROLLBACK") OrElse (f.IsW("SAVE")) Then
            Throw New SqlError("Transaction statements in SQL text are not supported by the stand-in; use SqlTransaction.")
        End If
        If f.IsW("TRUNCATE") Then
            Dim tbl = t(2).Text
            Exec("DELETE FROM " & Q(tbl))
            If HasSeq() Then
                Using c = Db.CreateCommand()
                    c.CommandText = "DELETE FROM sqlite_sequence WHERE name = @n"
                    c.Parameters.AddWithValue("@n", tbl)
                    c.ExecuteNonQuery()
                End Using
            End If
            Return r
        End If
        If f.IsW("BULK") Then Return BulkInsert(t)
        If f.IsW("EXEC", "EXECUTE") Then Return ExecProc(t, prms)
        If f.IsW("ALTER") AndAlso t.Count > 4 AndAlso t(1).IsW("TABLE") Then
            TSql.Rewrite(t)
            If t(3).IsW("ALTER") Then Return AlterColumn(t)
            ' Added and dropped constraints are ignored, so the checks, keys and references that
            ' SQL Server would enforce after such a statement are not enforced.
            If t(3).IsW("ADD") AndAlso t(4).IsW("CONSTRAINT", "PRIMARY", "UNIQUE", "FOREIGN", "CHECK") Then Return r
            If t(3).IsW("DROP") AndAlso t(4).IsW("CONSTRAINT") Then Return r
        ElseIf f.IsW("CREATE") AndAlso t.Count > 2 AndAlso t(1).IsW("TABLE") Then
            TSql.Rewrite(t)
            CreateTable(t)
            Using c = Db.CreateCommand()
                c.CommandText = TSql.Emit(t)
                Try
                    c.ExecuteNonQuery()
                Catch ex As SqliteException
                    Throw New SqlError(ex.Message & " [" & c.CommandText & "]")
                End Try
            End Using
            DateTriggers(t(2).Text)
            Return r
        ElseIf f.IsW("CREATE") AndAlso t.Count > 2 AndAlso t(1).IsW("INDEX", "UNIQUE", "NONCLUSTERED", "CLUSTERED") Then
            TSql.Rewrite(t)
        Else
            TSql.Rewrite(t)
            UpdateFrom(t)
            If f.IsW("CREATE") AndAlso t.Count > 3 AndAlso t(1).IsW("VIEW") Then
                ' CREATE VIEW v AS (SELECT ...): SQLite takes no parentheses around the body
                Dim a = t.FindIndex(Function(x) x.IsW("AS"))
                If a > 0 AndAlso a + 1 < t.Count AndAlso t(a + 1).IsOp("(") AndAlso CloseOf(t, a + 1) = t.Count - 1 Then
                    t.RemoveAt(t.Count - 1) : t.RemoveAt(a + 1)
                End If
            End If
        End If

        DateLiterals(t)
        IdentityInsert(t)
        Dim verb = MainVerb(t)
        If FmtOnly AndAlso Not verb = "SELECT" Then Return r
        Using c = Db.CreateCommand()
            c.CommandText = TSql.Emit(t)
            c.CommandTimeout = 0
            If prms IsNot Nothing Then
                ' T-SQL parameter names are case-insensitive: bind under the spelling the statement uses
                For Each pn In t.Where(Function(x) x.Kind = TK.Param).Select(Function(x) x.Text).Distinct()
                    Dim v As Object = Nothing
                    If prms.TryGetValue(pn, v) Then c.Parameters.AddWithValue(pn, If(v, DBNull.Value))
                Next
            End If
            Try
                Using rd = c.ExecuteReader()
                    If rd.FieldCount > 0 Then
                        r.HasRows = True
                        r.CurCmd = &HC1
                        Dim origin = Origins(rd)
                        For i = 0 To rd.FieldCount - 1
                            r.Names.Add(rd.GetName(i))
                            r.DeclTypes.Add(origin(i))
                        Next
                        Dim first = True
                        While Not FmtOnly AndAlso rd.Read()
                            Dim row(rd.FieldCount - 1) As Object
                            For i = 0 To rd.FieldCount - 1
                                row(i) = rd.GetValue(i)
                                If first AndAlso origin(i) Is Nothing Then r.DeclTypes(i) = SafeType(rd, i)
                            Next
                            first = False
                            r.Rows.Add(row)
                        End While
                        If first Then
                            For i = 0 To rd.FieldCount - 1
                                If origin(i) Is Nothing Then r.DeclTypes(i) = SafeType(rd, i)
                            Next
                        End If
                        r.Count = r.Rows.Count
                    End If
                    While rd.NextResult() : End While
                    If Not r.HasRows AndAlso (verb = "INSERT" OrElse verb = "UPDATE" OrElse verb = "DELETE") Then
                        r.Count = Math.Max(0, rd.RecordsAffected)
                        r.CurCmd = If(verb = "INSERT", &HC3, If(verb = "DELETE", &HC4, &HC5))
                    End If
                End Using
            Catch ex As SqliteException
                Throw New SqlError(ex.Message & " [" & c.CommandText & "]")
            End Try
        End Using
        Return r
    End Function

    ' The declared T-SQL type (with its length) of each result column that comes from a table column
    Private Function Origins(rd As SqliteDataReader) As String()
        Dim res(rd.FieldCount - 1) As String
        Try
            Dim st = rd.GetSchemaTable()
            Dim cache As New Dictionary(Of String, Dictionary(Of String, String))(StringComparer.OrdinalIgnoreCase)
            For i = 0 To rd.FieldCount - 1
                Dim bt = TryCast(st.Rows(i)("BaseTableName"), String)
                Dim bc = TryCast(st.Rows(i)("BaseColumnName"), String)
                If String.IsNullOrEmpty(bt) OrElse String.IsNullOrEmpty(bc) Then Continue For
                If Not cache.ContainsKey(bt) Then
                    Dim m As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                    Using c = Db.CreateCommand()
                        c.CommandText = "SELECT name, type FROM pragma_table_info(@t)"
                        c.Parameters.AddWithValue("@t", bt)
                        Using r2 = c.ExecuteReader()
                            While r2.Read() : m(r2.GetString(0)) = r2.GetString(1) : End While
                        End Using
                    End Using
                    cache(bt) = m
                End If
                Dim ty As String = Nothing
                If cache(bt).TryGetValue(bc, ty) AndAlso ty <> "" Then res(i) = ty
            Next
        Catch
        End Try
        Return res
    End Function

    ' col = 'yyyy/MM/dd ...' against a datetime column compares as datetime in SQL Server: the
    ' literal is put in the stored form.
    Private Shared ReadOnly DateLit As New Regex("^\d{4}[/-]\d{1,2}[/-]\d{1,2}( \d{1,2}:\d{1,2}(:\d{1,2}(\.\d{1,7})?)?)?$")
    Private Sub DateLiterals(t As List(Of Tok))
        Dim cols As HashSet(Of String) = Nothing
        For i = 0 To t.Count - 1
            If t(i).Kind <> TK.Str OrElse Not DateLit.IsMatch(t(i).Text) Then Continue For
            Dim other As Tok = Nothing
            If i >= 2 AndAlso IsCmp(t(i - 1)) Then other = t(i - 2)
            If other Is Nothing AndAlso i + 2 < t.Count AndAlso IsCmp(t(i + 1)) AndAlso Not (i + 3 < t.Count AndAlso t(i + 3).IsOp(".")) Then other = t(i + 2)
            If other Is Nothing AndAlso i + 4 < t.Count AndAlso IsCmp(t(i + 1)) AndAlso t(i + 3).IsOp(".") Then other = t(i + 4)
            If other Is Nothing OrElse Not (other.Kind = TK.Word OrElse other.Kind = TK.Ident) Then Continue For
            If cols Is Nothing Then cols = DateColumns()
            If cols.Contains(other.Text) Then
                Dim d = Conv.ToDate(t(i).Text)
                If d.HasValue Then t(i) = New Tok(TK.Str, Conv.DateToText(d.Value), t(i).Sp)
            End If
        Next
    End Sub

    ' INSERT INTO t SELECT/VALUES without a column list skips the IDENTITY column, as SQL Server does
    Private Sub IdentityInsert(t As List(Of Tok))
        Dim i = t.FindIndex(Function(x) x.IsW("INSERT"))
        If i < 0 OrElse i + 3 >= t.Count Then Return
        Dim n = i + 1
        If t(n).IsW("INTO") Then n += 1
        If n + 1 >= t.Count OrElse t(n + 1).IsOp("(") OrElse Not t(n + 1).IsW("SELECT", "VALUES", "WITH") Then Return
        Dim tbl = t(n).Text
        Dim sql As String
        Using c = Db.CreateCommand()
            c.CommandText = "SELECT sql FROM main.sqlite_master WHERE type='table' AND name=@n"
            c.Parameters.AddWithValue("@n", tbl)
            sql = TryCast(c.ExecuteScalar(), String)
        End Using
        If sql Is Nothing OrElse sql.IndexOf("AUTOINCREMENT", StringComparison.OrdinalIgnoreCase) < 0 Then Return
        Dim cols As New List(Of Tok)
        Using c = Db.CreateCommand()
            c.CommandText = "SELECT name FROM pragma_table_info(@n) WHERE NOT (pk = 1 AND upper(type) = 'INTEGER') ORDER BY cid"
            c.Parameters.AddWithValue("@n", tbl)
            Using rd = c.ExecuteReader()
                While rd.Read()
                    If cols.Count > 0 Then cols.Add(New Tok(TK.Op, ",", False))
                    cols.Add(New Tok(TK.Ident, rd.GetString(0)))
                End While
            End Using
        End Using
        cols.Insert(0, New Tok(TK.Op, "(", True))
        cols.Add(New Tok(TK.Op, ")", False))
        t.InsertRange(n + 1, cols)
    End Sub

    Private Shared Function IsCmp(x As Tok) As Boolean
        Return x.Kind = TK.Op AndAlso (x.Text = "=" OrElse x.Text = "<" OrElse x.Text = ">" OrElse x.Text = "<=" OrElse x.Text = ">=" OrElse x.Text = "<>" OrElse x.Text = "!=")
    End Function

    Private Function DateColumns() As HashSet(Of String)
        Dim res As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Using c = Db.CreateCommand()
            c.CommandText = "SELECT p.name, p.type FROM main.sqlite_master m JOIN pragma_table_info(m.name) p WHERE m.type = 'table'"
            Using rd = c.ExecuteReader()
                While rd.Read()
                    If TypeInfo.Parse(rd.GetString(1)).Kind = TypeKind.DateTime Then res.Add(rd.GetString(0))
                End While
            End Using
        End Using
        Return res
    End Function

    Private Shared Function SafeType(rd As SqliteDataReader, i As Integer) As String
        Try
            Dim n = rd.GetDataTypeName(i)
            If n = "INTEGER" OrElse n = "REAL" OrElse n = "TEXT" OrElse n = "BLOB" Then Return Nothing
            Return n
        Catch
            Return Nothing
        End Try
    End Function

    Private Shared Function MainVerb(t As List(Of Tok)) As String
        Dim d = 0
        For Each x In t
            If x.IsOp("(") Then d += 1
            If x.IsOp(")") Then d -= 1
            If d = 0 AndAlso x.IsW("SELECT", "INSERT", "UPDATE", "DELETE", "VALUES") Then Return x.Text.ToUpperInvariant
        Next
        Return ""
    End Function

    Private Function HasSeq() As Boolean
        Using c = Db.CreateCommand()
            c.CommandText = "SELECT COUNT(*) FROM main.sqlite_master WHERE name = 'sqlite_sequence'"
            Return CLng(c.ExecuteScalar()) > 0
        End Using
    End Function

    Private Shared Function Q(n As String) As String
        Return """" & n.Replace("""", """""") & """"
    End Function

    ' CREATE TABLE: IDENTITY column -> INTEGER PRIMARY KEY AUTOINCREMENT, other PRIMARY KEY -> UNIQUE,
    ' (max) lengths -> (-1) so SQLite takes the declared type.
    Private Sub CreateTable(t As List(Of Tok))
        For i = t.Count - 2 To 1 Step -1
            If t(i).IsOp("(") AndAlso t(i + 1).IsW("MAX") Then t(i + 1) = New Tok(TK.Num, "-1", False)
        Next
        ' text columns compare case-insensitively, as under a _CI_ collation
        Dim open = t.FindIndex(Function(x) x.IsOp("("))
        Dim p = open + 1
        While open > 0 AndAlso p < t.Count - 1
            If (t(p).Kind = TK.Ident OrElse t(p).Kind = TK.Word) AndAlso Not t(p).IsW("CONSTRAINT", "PRIMARY", "UNIQUE", "CHECK", "FOREIGN", "INDEX") AndAlso p + 1 < t.Count AndAlso (t(p + 1).Kind = TK.Word OrElse t(p + 1).Kind = TK.Ident) Then
                Dim tyEnd = p + 1
                If tyEnd + 1 < t.Count AndAlso t(tyEnd + 1).IsOp("(") Then tyEnd = CloseOf(t, tyEnd + 1)
                If t(p + 1).Kind = TK.Ident Then t(p + 1) = New Tok(TK.Word, t(p + 1).Text, True)
                Dim k = TypeInfo.Parse(t(p + 1).Text).Kind
                If k = TypeKind.VarChar OrElse k = TypeKind.NVarChar Then
                    ' SQLite's NOCASE folds only ASCII letters, so accented and other non-ASCII
                    ' letters still compare case-sensitively, unlike SQL Server's case-insensitive
                    ' collations.
                    t.InsertRange(tyEnd + 1, {New Tok(TK.Word, "COLLATE"), New Tok(TK.Word, "NOCASE")})
                End If
            End If
            ' next definition
            Dim d = 0
            While p < t.Count
                If t(p).IsOp("(") Then d += 1
                If t(p).IsOp(")") Then
                    If d = 0 Then Exit While
                    d -= 1
                End If
                If d = 0 AndAlso t(p).IsOp(",") Then Exit While
                p += 1
            End While
            p += 1
        End While
        Dim idIx = t.FindIndex(Function(x) x.IsW("IDENTITY"))
        If idIx < 0 Then Return
        ' the type before IDENTITY becomes INTEGER
        Dim ty = idIx - 1
        If t(ty).IsOp(")") Then
            ty -= 1
            While Not t(ty).IsOp("(") : ty -= 1 : End While
            ty -= 1
        End If
        Dim idEnd = idIx
        If idIx + 1 < t.Count AndAlso t(idIx + 1).IsOp("(") Then idEnd = CloseOf(t, idIx + 1)
        For i = 0 To t.Count - 2
            If i <> idIx AndAlso t(i).IsW("PRIMARY") AndAlso t(i + 1).IsW("KEY") Then
                ' A UNIQUE column in SQLite accepts several NULLs and no NOT NULL is added, while
                ' a SQL Server primary key rejects NULL.
                t(i) = New Tok(TK.Word, "UNIQUE", t(i).Sp) : t.RemoveAt(i + 1)
            End If
        Next
        idIx = t.FindIndex(Function(x) x.IsW("IDENTITY"))
        idEnd = idIx
        If idIx + 1 < t.Count AndAlso t(idIx + 1).IsOp("(") Then idEnd = CloseOf(t, idIx + 1)
        t.RemoveRange(idIx, idEnd - idIx + 1)
        t.InsertRange(idIx, {New Tok(TK.Word, "PRIMARY"), New Tok(TK.Word, "KEY"), New Tok(TK.Word, "AUTOINCREMENT")})
        ty = idIx - 1
        Dim tyStart = ty
        If t(ty).IsOp(")") Then
            While Not t(tyStart).IsOp("(") : tyStart -= 1 : End While
            tyStart -= 1
        End If
        t.RemoveRange(tyStart, ty - tyStart + 1)
        t.Insert(tyStart, New Tok(TK.Word, "INTEGER"))
    End Sub

    ' Values put into datetime columns are stored as 'yyyy-MM-dd HH:mm:ss.fff', as SQL Server converts them.
    Private Sub DateTriggers(tbl As String)
        Dim cols As New List(Of String)
        Using c = Db.CreateCommand()
            c.CommandText = "SELECT name, type FROM pragma_table_info(@t)"
            c.Parameters.AddWithValue("@t", tbl)
            Using rd = c.ExecuteReader()
                While rd.Read()
                    If TypeInfo.Parse(rd.GetString(1)).Kind = TypeKind.DateTime Then cols.Add(rd.GetString(0))
                End While
            End Using
        End Using
        Dim k = 0
        For Each col In cols
            k += 1
            Dim body = " BEGIN UPDATE " & Q(tbl) & " SET " & Q(col) & " = TSQL_CONVERT('datetime', " & Q(col) & ") WHERE rowid = NEW.rowid AND " & Q(col) & " IS NOT NULL AND " & Q(col) & " NOT GLOB '[0-9][0-9][0-9][0-9]-[0-9][0-9]-[0-9][0-9] [0-9][0-9]:[0-9][0-9]:[0-9][0-9].[0-9][0-9][0-9]'; END"
            Exec("CREATE TRIGGER " & Q("tsql_dt_i_" & tbl & "_" & k.ToString) & " AFTER INSERT ON " & Q(tbl) & body)
            Exec("CREATE TRIGGER " & Q("tsql_dt_u_" & tbl & "_" & k.ToString) & " AFTER UPDATE OF " & Q(col) & " ON " & Q(tbl) & body)
        Next
    End Sub

    ' ALTER TABLE t ALTER COLUMN c type [NULL|NOT NULL]: the declared type is replaced in the schema text.
    Private Function AlterColumn(t As List(Of Tok)) As StmtResult
        Dim tbl = t(2).Text
        Dim col = t(5).Text
        Dim typeToks = t.GetRange(6, t.Count - 6)
        Dim nn = typeToks.FindIndex(Function(x) x.IsW("NOT", "NULL"))
        ' The NULL or NOT NULL part is cut off and never applied, so the column keeps its declared
        ' nullability, whereas SQL Server changes it.
        If nn >= 0 Then typeToks = typeToks.GetRange(0, nn)
        Dim newType = String.Concat(typeToks.Select(Function(x) x.Text)).Replace("(max)", "(-1)").Replace("(MAX)", "(-1)")
        Dim sql As String
        Using c = Db.CreateCommand()
            c.CommandText = "SELECT sql FROM main.sqlite_master WHERE type='table' AND name=@n"
            c.Parameters.AddWithValue("@n", tbl)
            sql = TryCast(c.ExecuteScalar(), String)
        End Using
        If sql Is Nothing Then Throw New SqlError("Cannot find the object """ & tbl & """.", 4902)
        Dim toks = TSql.Tokenize(sql)
        Dim open = toks.FindIndex(Function(x) x.IsOp("("))
        Dim d = 0, i = open + 1, atStart = True
        While i < toks.Count
            Dim x = toks(i)
            If d = 0 AndAlso atStart AndAlso (x.Kind = TK.Word OrElse x.Kind = TK.Ident) AndAlso String.Equals(x.Text, col, StringComparison.OrdinalIgnoreCase) Then
                ' the type: words up to '(' group or the next constraint keyword
                Dim s = i + 1, e = s
                While e < toks.Count AndAlso toks(e).Kind = TK.Word AndAlso Not toks(e).IsW("NOT", "NULL", "PRIMARY", "UNIQUE", "DEFAULT", "CHECK", "REFERENCES", "COLLATE", "CONSTRAINT", "GENERATED", "AS")
                    e += 1
                End While
                If e < toks.Count AndAlso toks(e).IsOp("(") Then e = CloseOf(toks, e) + 1
                toks.RemoveRange(s, e - s)
                toks.Insert(s, New Tok(TK.Word, newType))
                Exit While
            End If
            atStart = False
            If x.IsOp("(") Then d += 1
            If x.IsOp(")") Then d -= 1
            If d = 0 AndAlso x.IsOp(",") Then atStart = True
            i += 1
        End While
        Dim newSql = TSql.Emit(toks)
        Dim ver As Long
        Using c = Db.CreateCommand()
            c.CommandText = "PRAGMA schema_version"
            ver = CLng(c.ExecuteScalar())
        End Using
        Exec("PRAGMA writable_schema=ON")
        Using c = Db.CreateCommand()
            c.CommandText = "UPDATE main.sqlite_master SET sql=@s WHERE type='table' AND name=@n"
            c.Parameters.AddWithValue("@s", newSql)
            c.Parameters.AddWithValue("@n", tbl)
            c.ExecuteNonQuery()
        End Using
        Exec("PRAGMA schema_version=" & (ver + 1).ToString)
        Exec("PRAGMA writable_schema=OFF")
        Return New StmtResult
    End Function

    ' Index of the first of words outside parentheses, from start on; -1 when there is none.
    Private Shared Function TopLevelWord(t As List(Of Tok), start As Integer, ParamArray words() As String) As Integer
        Dim d = 0
        For i = start To t.Count - 1
            If t(i).IsOp("(") Then d += 1
            If t(i).IsOp(")") Then d -= 1
            If d = 0 AndAlso t(i).IsW(words) Then Return i
        Next
        Return -1
    End Function

    ' UPDATE a SET ... FROM T a JOIN U b ON cond [WHERE w]  ->  UPDATE T AS a SET ... FROM U b WHERE cond AND w
    Private Sub UpdateFrom(t As List(Of Tok))
        Dim u = TopLevelWord(t, 0, "UPDATE")
        If u < 0 OrElse u + 2 >= t.Count OrElse Not t(u + 2).IsW("SET") Then Return
        Dim target = t(u + 1).Text
        Dim fromIx = TopLevelWord(t, u + 2, "FROM")
        If fromIx < 0 Then Return
        ' SET a.col = -> SET col =
        For i = fromIx - 1 To u + 3 Step -1
            If t(i).IsOp(".") AndAlso i + 2 < t.Count AndAlso t(i + 2).IsOp("=") AndAlso String.Equals(t(i - 1).Text, target, StringComparison.OrdinalIgnoreCase) AndAlso (t(i - 2).IsW("SET") OrElse t(i - 2).IsOp(",")) Then
                t.RemoveRange(i - 1, 2) : fromIx -= 2
            End If
        Next
        ' first FROM item: name [AS] aliasName
        Dim p = fromIx + 1
        Dim tbl = t(p).Text
        Dim aliasName = tbl
        Dim itemEnd = p
        If p + 2 < t.Count AndAlso t(p + 1).IsW("AS") Then
            aliasName = t(p + 2).Text : itemEnd = p + 2
        ElseIf p + 1 < t.Count AndAlso (t(p + 1).Kind = TK.Ident OrElse (t(p + 1).Kind = TK.Word AndAlso Not t(p + 1).IsW("INNER", "LEFT", "JOIN", "WHERE", "CROSS", "RIGHT", "FULL"))) Then
            aliasName = t(p + 1).Text : itemEnd = p + 1
        End If
        If Not String.Equals(aliasName, target, StringComparison.OrdinalIgnoreCase) AndAlso Not String.Equals(tbl, target, StringComparison.OrdinalIgnoreCase) Then Return
        ' the JOIN that follows
        Dim j = itemEnd + 1
        If j < t.Count AndAlso t(j).IsW("INNER") Then j += 1
        If j >= t.Count OrElse Not t(j).IsW("JOIN") Then
            ' only the target in FROM
            t.RemoveRange(fromIx, itemEnd - fromIx + 1)
        Else
            Dim onIx = TopLevelWord(t, j + 1, "ON")
            Dim condEnd = TopLevelWord(t, onIx + 1, "WHERE", "INNER", "LEFT", "JOIN", "CROSS", "ORDER", "GROUP")
            If condEnd < 0 Then condEnd = t.Count
            Dim cond = t.GetRange(onIx + 1, condEnd - onIx - 1)
            Dim whereIx = t.FindIndex(condEnd, Function(x) x.IsW("WHERE"))
            If whereIx >= 0 Then
                t.InsertRange(whereIx + 1, New List(Of Tok)({New Tok(TK.Op, "(", True)}).Concat(cond).Concat({New Tok(TK.Op, ")"), New Tok(TK.Word, "AND")}))
            End If
            t.RemoveRange(onIx, condEnd - onIx)
            If whereIx < 0 Then
                Dim ins = onIx
                t.InsertRange(ins, New List(Of Tok)({New Tok(TK.Word, "WHERE")}).Concat(cond))
            End If
            t.RemoveRange(fromIx + 1, j - fromIx)
        End If
        ' UPDATE T AS aliasName
        t(u + 1) = New Tok(TK.Ident, tbl, True)
        If Not String.Equals(aliasName, tbl, StringComparison.OrdinalIgnoreCase) Then
            t.InsertRange(u + 2, {New Tok(TK.Word, "AS"), New Tok(TK.Ident, aliasName)})
        End If
    End Sub

    ' ---------------- EXEC ----------------

    Private Function ExecProc(t As List(Of Tok), prms As Dictionary(Of String, Object)) As StmtResult
        Dim name = ""
        Dim i = 1
        While i < t.Count AndAlso (t(i).Kind = TK.Word OrElse t(i).Kind = TK.Ident OrElse t(i).IsOp("."))
            name &= t(i).Text : i += 1
        End While
        Dim args As New List(Of Object)
        While i < t.Count
            Dim x = t(i)
            If x.Kind = TK.Param Then
                Dim v As Object = Nothing
                If prms IsNot Nothing Then prms.TryGetValue(x.Text, v)
                args.Add(If(TypeOf v Is DBNull, Nothing, v))
            ElseIf x.Kind = TK.Str OrElse x.Kind = TK.Num Then
                args.Add(x.Text)
            ElseIf x.IsW("NULL") Then
                args.Add(Nothing)
            End If
            i += 1
        End While
        If name.EndsWith("sp_columns_managed", StringComparison.OrdinalIgnoreCase) Then
            Dim tbl = If(args.Count > 2, args(2), Nothing)
            Dim col = If(args.Count > 3, args(3), Nothing)
            Dim q = TSql.Tokenize("SELECT * FROM INFORMATION_SCHEMA_COLUMNS WHERE (@T IS NULL OR TABLE_NAME = @T) AND (@C IS NULL OR COLUMN_NAME = @C) ORDER BY TABLE_NAME, ORDINAL_POSITION")
            Return Execute(q, New Dictionary(Of String, Object) From {{"@T", tbl}, {"@C", col}})
        End If
        ' Any other procedure name raises error 2812, including system procedures that exist in
        ' SQL Server.
        Throw New SqlError("Could not find stored procedure '" & name & "'.", 2812)
    End Function

    ' ---------------- BULK INSERT ----------------

    Private Function BulkInsert(t As List(Of Tok)) As StmtResult
        Dim fromIx = t.FindIndex(Function(x) x.IsW("FROM"))
        Dim table = t(fromIx - 1).Text
        Dim file = t(fromIx + 1).Text.Replace("\", "/")
        Dim opts As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Dim wi = t.FindIndex(fromIx, Function(x) x.IsW("WITH"))
        If wi >= 0 Then
            Dim i = wi + 2
            While i < t.Count - 1
                If (t(i).Kind = TK.Word) AndAlso t(i + 1).IsOp("=") AndAlso i + 2 < t.Count Then
                    opts(t(i).Text) = t(i + 2).Text : i += 3
                Else
                    i += 1
                End If
            End While
        End If
        Dim firstRow = If(opts.ContainsKey("FIRSTROW"), Integer.Parse(opts("FIRSTROW")), 1)
        ' The field terminator defaults to a comma, while SQL Server's BULK INSERT defaults to a
        ' tab. No ROWTERMINATOR option is read: a row ends at any CR, LF or CRLF.
        Dim fieldTerm = If(opts.ContainsKey("FIELDTERMINATOR"), Unescape(opts("FIELDTERMINATOR")), ",")
        Dim enc As Encoding = Encoding.UTF8
        If opts.ContainsKey("CODEPAGE") Then
            Dim cp = opts("CODEPAGE").ToUpperInvariant
            If cp = "65001" Then
                enc = New UTF8Encoding(False)
            ElseIf cp <> "RAW" AndAlso cp <> "ACP" AndAlso cp <> "OEM" Then
                enc = Encoding.GetEncoding(Integer.Parse(cp))
            End If
        End If
        ' columns: by the format file or all table columns in order
        Dim cols As New List(Of String)
        Dim tableCols As New List(Of String)
        Using c = Db.CreateCommand()
            c.CommandText = "SELECT name FROM pragma_table_info(@t) ORDER BY cid"
            c.Parameters.AddWithValue("@t", table)
            Using rd = c.ExecuteReader()
                While rd.Read() : tableCols.Add(rd.GetString(0)) : End While
            End Using
        End Using
        If tableCols.Count = 0 Then Throw New SqlError("Invalid object name '" & table & "'.", 208)
        Dim fieldCount As Integer
        If opts.ContainsKey("FORMATFILE") Then
            Dim fmtPath = opts("FORMATFILE").Replace("\", "/")
            If Not IO.File.Exists(fmtPath) Then Throw New SqlError("Cannot bulk load because the file """ & opts("FORMATFILE") & """ could not be opened.", 4861)
            Dim x = XDocument.Load(fmtPath)
            Dim fields = x.Descendants().Where(Function(e) e.Name.LocalName = "FIELD").Select(Function(e) e.Attribute("ID").Value).ToList()
            Dim map As New Dictionary(Of String, String)
            For Each e In x.Descendants().Where(Function(q) q.Name.LocalName = "COLUMN")
                map(e.Attribute("SOURCE").Value) = e.Attribute("NAME").Value
            Next
            fieldCount = fields.Count
            For Each f In fields
                cols.Add(If(map.ContainsKey(f), map(f), Nothing))
            Next
        Else
            cols.AddRange(tableCols)
            fieldCount = cols.Count
        End If
        If Not IO.File.Exists(file) Then Throw New SqlError("Cannot bulk load because the file """ & file & """ could not be opened. Operating system error code 2(The system cannot find the file specified.).", 4861)
        Dim text = IO.File.ReadAllText(file, enc)
        If text.Length > 0 AndAlso text(0) = ChrW(&HFEFF) Then text = text.Substring(1)
        ' Quoted fields are always parsed as CSV, while SQL Server treats quotes as field
        ' delimiters only when FORMAT = 'CSV' is given.
        Dim records = ParseCsv(text, fieldTerm)
        Dim used = Enumerable.Range(0, cols.Count).Where(Function(k) cols(k) IsNot Nothing).ToList()
        Dim sql = "INSERT INTO " & Q(table) & " (" & String.Join(", ", used.Select(Function(k) Q(cols(k)))) & ") VALUES (" & String.Join(", ", used.Select(Function(k) "@p" & k.ToString)) & ")"
        Dim n As Long = 0
        Dim ownTran = Db.CreateCommand()
        ownTran.CommandText = "SAVEPOINT bulk"
        ownTran.ExecuteNonQuery()
        Try
            Using c = Db.CreateCommand()
                c.CommandText = sql
                For Each k In used : c.Parameters.Add("@p" & k.ToString, SqliteType.Text) : Next
                For r = firstRow - 1 To records.Count - 1
                    Dim rec = records(r)
                    If rec.Count = 1 AndAlso rec(0) Is Nothing Then Continue For
                    If rec.Count <> fieldCount Then
                        Throw New SqlError(String.Format("Bulk load data conversion error: row {0} has {1} fields, the format file has {2}.", r + 1, rec.Count, fieldCount), 4864)
                    End If
                    For Each k In used
                        c.Parameters("@p" & k.ToString).Value = If(CObj(rec(k)), DBNull.Value)
                    Next
                    c.ExecuteNonQuery()
                    n += 1
                Next
            End Using
            Exec("RELEASE bulk")
        Catch ex As Exception
            Exec("ROLLBACK TO bulk")
            Exec("RELEASE bulk")
            If TypeOf ex Is SqlError Then Throw
            Throw New SqlError(ex.Message, 4864)
        End Try
        Return New StmtResult With {.Count = n, .CurCmd = &HC3}
    End Function

    Private Shared Function Unescape(s As String) As String
        Return s.Replace("\t", vbTab).Replace("\n", vbLf).Replace("\r", vbCr)
    End Function

    ' RFC 4180: quoted fields, "" inside quotes; an unquoted empty field is Nothing (NULL)
    Public Shared Function ParseCsv(text As String, sep As String) As List(Of List(Of String))
        Dim res As New List(Of List(Of String))
        Dim rec As New List(Of String)
        Dim i = 0
        Dim n = text.Length
        While i < n
            ' one field
            Dim val As String
            If text(i) = """"c Then
                Dim sb As New StringBuilder
                i += 1
                While i < n
                    If text(i) = """"c Then
                        If i + 1 < n AndAlso text(i + 1) = """"c Then
                            sb.Append(""""c) : i += 2 : Continue While
                        End If
                        i += 1 : Exit While
                    End If
                    sb.Append(text(i)) : i += 1
                End While
                val = sb.ToString
                While i < n AndAlso text(i) <> sep(0) AndAlso text(i) <> vbLf AndAlso text(i) <> vbCr : i += 1 : End While
            Else
                Dim s = i
                While i < n AndAlso Not (String.CompareOrdinal(text, i, sep, 0, sep.Length) = 0) AndAlso text(i) <> vbLf AndAlso text(i) <> vbCr : i += 1 : End While
                val = text.Substring(s, i - s)
                If val.Length = 0 Then val = Nothing
            End If
            rec.Add(val)
            If i < n AndAlso String.CompareOrdinal(text, i, sep, 0, sep.Length) = 0 Then
                i += sep.Length
                If i = n Then rec.Add(Nothing)
                Continue While
            End If
            If i < n AndAlso text(i) = vbCr Then i += 1
            If i < n AndAlso text(i) = vbLf Then i += 1
            res.Add(rec) : rec = New List(Of String)
        End While
        If rec.Count > 0 Then res.Add(rec)
        Return res
    End Function

    ' ---------------- functions ----------------

    Private Shared ReadOnly LikeCache As New Concurrent.ConcurrentDictionary(Of String, Regex)

    Public Shared Sub RegisterFunctions(db As SqliteConnection)
        db.CreateFunction(Of Object, Object, Object)("TSQL_CONVERT", Function(ty, v) Conv.Convert(CStr(ty), Nn(v), Nothing, False), True)
        db.CreateFunction(Of Object, Object, Object, Object)("TSQL_CONVERT", Function(ty, v, st) Conv.Convert(CStr(ty), Nn(v), Nn(st), False), True)
        db.CreateFunction(Of Object, Object, Object)("TSQL_TRYCONVERT", Function(ty, v) Conv.Convert(CStr(ty), Nn(v), Nothing, True), True)
        db.CreateFunction(Of Object, Object, Object, Object)("TSQL_TRYCONVERT", Function(ty, v, st) Conv.Convert(CStr(ty), Nn(v), Nn(st), True), True)
        db.CreateFunction(Of Object, Object, Object)("TSQL_CAST", Function(v, ty) Conv.Convert(CStr(ty), Nn(v), Nothing, False), True)
        db.CreateFunction(Of Object, Object, Object)("TSQL_TRYCAST", Function(v, ty) Conv.Convert(CStr(ty), Nn(v), Nothing, True), True)
        db.CreateFunction(Of Object, Object, Object)("TSQL_PLUS", Function(a, b) Conv.Plus(Nn(a), Nn(b)), True)
        db.CreateFunction(Of Object, Object)("LEN", Function(a) If(Nn(a) Is Nothing, Nothing, CObj(CLng(Conv.Str(Nn(a)).TrimEnd(" "c).Length))), True)
        ' Every string counts two bytes per character here, so a varchar value gives twice the
        ' length SQL Server reports for it.
        db.CreateFunction(Of Object, Object)("DATALENGTH", Function(a) If(Nn(a) Is Nothing, Nothing, CObj(CLng(If(TypeOf a Is Byte(), DirectCast(a, Byte()).Length, Conv.Str(a).Length * 2)))), True)
        ' A negative length gives an empty string here, for both TSQL_RIGHT and TSQL_LEFT, while
        ' SQL Server's RIGHT and LEFT raise an invalid-length error.
        db.CreateFunction(Of Object, Object, Object)("TSQL_RIGHT", Function(a, n) If(Nn(a) Is Nothing OrElse Nn(n) Is Nothing, Nothing, CObj(RightS(Conv.Str(a), CInt(n)))), True)
        db.CreateFunction(Of Object, Object, Object)("TSQL_LEFT", Function(a, n) If(Nn(a) Is Nothing OrElse Nn(n) Is Nothing, Nothing, CObj(LeftS(Conv.Str(a), CInt(n)))), True)
        ' A negative count gives an empty string here, for both REPLICATE and SPACE, while SQL
        ' Server returns NULL for it.
        db.CreateFunction(Of Object, Object, Object)("REPLICATE", Function(a, n) If(Nn(a) Is Nothing OrElse Nn(n) Is Nothing, Nothing, CObj(String.Concat(Enumerable.Repeat(Conv.Str(a), Math.Max(0, CInt(n)))))), True)
        db.CreateFunction(Of Object, Object)("SPACE", Function(n) If(Nn(n) Is Nothing, Nothing, CObj(New String(" "c, Math.Max(0, CInt(n))))), True)
        db.CreateFunction(Of Object, Object, Object)("CHARINDEX", Function(f, s) If(Nn(f) Is Nothing OrElse Nn(s) Is Nothing, Nothing, CObj(CLng(Conv.Str(s).IndexOf(Conv.Str(f), StringComparison.OrdinalIgnoreCase) + 1))), True)
        db.CreateFunction(Of Object, Object)("ISDATE", Function(a) CObj(If(Conv.Convert("datetime", Nn(a), Nothing, True) Is Nothing, 0L, 1L)), True)
        ' Only text that Double.TryParse accepts counts as numeric, so ISNUMERIC('$') gives 0 here
        ' but 1 in SQL Server, which also accepts currency symbols.
        db.CreateFunction(Of Object, Object)("ISNUMERIC", Function(a) CObj(If(Nn(a) IsNot Nothing AndAlso Double.TryParse(Conv.Str(a), NumberStyles.Float, CultureInfo.InvariantCulture, Nothing), 1L, 0L)), True)
        db.CreateFunction(Of Object, Object)("YEAR", Function(a) DatePart(a, "y"), True)
        db.CreateFunction(Of Object, Object)("MONTH", Function(a) DatePart(a, "m"), True)
        db.CreateFunction(Of Object, Object)("DAY", Function(a) DatePart(a, "d"), True)
        db.CreateFunction(Of Object, Object, Object)("like", Function(p, v) TLike(Nn(p), Nn(v)), True)
        ' The ESCAPE character arrives as e and is ignored, so an escaped % or _ still acts as a
        ' wildcard, unlike SQL Server.
        db.CreateFunction(Of Object, Object, Object, Object)("like", Function(p, v, e) TLike(Nn(p), Nn(v)), True)
        db.CreateFunction(Of Object, Object)("TSQL_TYPENAME", Function(a) CObj(TypeInfo.Parse(Conv.Str(a)).SqlName), True)
        db.CreateFunction(Of Object, Object)("TSQL_CHARLEN", Function(a) TypeInfo.Parse(Conv.Str(a)).CharLen, True)
        db.CreateFunction(Of Object, Object)("TSQL_OCTETLEN", Function(a) TypeInfo.Parse(Conv.Str(a)).OctetLen, True)
        db.CreateFunction(Of Object, Object)("TSQL_PREC", Function(a) TypeInfo.Parse(Conv.Str(a)).NumPrec, True)
        db.CreateFunction(Of Object, Object)("TSQL_SCALE", Function(a) TypeInfo.Parse(Conv.Str(a)).NumScale, True)
    End Sub

    Private Shared Function DatePart(a As Object, p As String) As Object
        Dim d = Conv.ToDate(Nn(a))
        If Not d.HasValue Then Return Nothing
        Return CLng(If(p = "y", d.Value.Year, If(p = "m", d.Value.Month, d.Value.Day)))
    End Function

    Private Shared Function RightS(s As String, n As Integer) As String
        If n <= 0 Then Return ""
        Return If(n >= s.Length, s, s.Substring(s.Length - n))
    End Function
    Private Shared Function LeftS(s As String, n As Integer) As String
        If n <= 0 Then Return ""
        Return If(n >= s.Length, s, s.Substring(0, n))
    End Function

    Public Shared Function Nn(v As Object) As Object
        If v Is Nothing OrElse TypeOf v Is DBNull Then Return Nothing
        Return v
    End Function

    ' T-SQL LIKE: % _ [abc] [a-z] [^x], case-insensitive
    Private Shared Function TLike(p As Object, v As Object) As Object
        If p Is Nothing OrElse v Is Nothing Then Return Nothing
        Dim pat = Conv.Str(p)
        Dim re = LikeCache.GetOrAdd(pat, Function(k)
                                               Dim sb As New StringBuilder("^")
                                               Dim i = 0
                                               While i < k.Length
                                                   Dim c = k(i)
                                                   If c = "%"c Then
                                                       sb.Append(".*")
                                                   ElseIf c = "_"c Then
                                                       sb.Append(".")
                                                   ElseIf c = "["c AndAlso k.IndexOf("]"c, i + 1) > i Then
                                                       Dim e = k.IndexOf("]"c, i + 1)
                                                       If e = i + 1 Then e = k.IndexOf("]"c, i + 2)
                                                       If e < 0 Then
                                                           sb.Append(Regex.Escape(c.ToString))
                                                       Else
                                                           Dim body = k.Substring(i + 1, e - i - 1)
                                                           Dim neg = body.StartsWith("^")
                                                           If neg Then body = body.Substring(1)
                                                           Dim cls As New StringBuilder(If(neg, "[^", "["))
                                                           For Each ch In body
                                                               If ch = "-"c Then
                                                                   cls.Append("-"c)
                                                               Else
                                                                   cls.Append(Regex.Escape(ch.ToString).Replace("]", "\]"))
                                                               End If
                                                           Next
                                                           cls.Append("]"c)
                                                           sb.Append(cls)
                                                           i = e
                                                       End If
                                                   Else
                                                       sb.Append(Regex.Escape(c.ToString))
                                                   End If
                                                   i += 1
                                               End While
                                               sb.Append("$")
                                               Return New Regex(sb.ToString, RegexOptions.IgnoreCase Or RegexOptions.Singleline Or RegexOptions.CultureInvariant)
                                           End Function)
        Return If(re.IsMatch(Conv.Str(v)), 1L, 0L)
    End Function
End Class
