' Value conversions (T-SQL CONVERT/CAST semantics on SQLite values) and the T-SQL column types the
' SQL Server stand-in reports in its result sets.
Imports System.Globalization
Imports System.Text.RegularExpressions

Public Module Conv
    Public ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture
    Public Const DateFmt As String = "yyyy-MM-dd HH:mm:ss.fff"
    Private ReadOnly DateFormats As String() = {
        "yyyy-MM-dd HH:mm:ss.FFFFFFF", "yyyy-MM-dd HH:mm:ss", "yyyy-MM-dd HH:mm", "yyyy-MM-dd", "yyyy-MM-ddTHH:mm:ss.FFFFFFF", "yyyy-MM-ddTHH:mm:ss",
        "yyyy/M/d H:m:s.FFFFFFF", "yyyy/M/d H:m:s", "yyyy/M/d H:m", "yyyy/M/d", "yyyy-M-d", "yyyy-M-d H:m:s", "yyyyMMdd", "yyyyMMdd H:m:s", "yyyy.M.d"}
    Public ReadOnly DateText As New Regex("^\d{4}-\d{2}-\d{2}( \d{2}:\d{2}:\d{2}(\.\d{1,7})?)?$")

    Public Function Str(v As Object) As String
        If v Is Nothing OrElse TypeOf v Is DBNull Then Return Nothing
        If TypeOf v Is String Then Return DirectCast(v, String)
        If TypeOf v Is Double Then Return DirectCast(v, Double).ToString("R", Inv)
        If TypeOf v Is Byte() Then Return BitConverter.ToString(DirectCast(v, Byte())).Replace("-", "")
        Return System.Convert.ToString(v, Inv)
    End Function

    Public Function ToDate(v As Object) As DateTime?
        If v Is Nothing OrElse TypeOf v Is DBNull Then Return Nothing
        If TypeOf v Is DateTime Then Return DirectCast(v, DateTime)
        Dim s = Str(v).Trim()
        Dim d As DateTime
        If DateTime.TryParseExact(s, DateFormats, Inv, DateTimeStyles.AllowWhiteSpaces, d) Then Return d
        Return Nothing
    End Function

    Public Function DateToText(d As DateTime) As String
        Return d.ToString(DateFmt, Inv)
    End Function

    Private Function Fail(v As Object, ty As String, tryMode As Boolean) As Object
        If tryMode Then Return Nothing
        Throw New Exception("Conversion failed when converting the value '" & Str(v) & "' to data type " & ty & ".")
    End Function

    Public Function Convert(ty As String, v As Object, style As Object, tryMode As Boolean) As Object
        If v Is Nothing Then Return Nothing
        Dim t = TypeInfo.Parse(ty)
        Select Case t.Kind
            Case TypeKind.Int1, TypeKind.Int2, TypeKind.Int4, TypeKind.Int8, TypeKind.Bit
                Dim l As Long
                If TypeOf v Is Long Then
                    l = DirectCast(v, Long)
                ElseIf TypeOf v Is Double Then
                    l = CLng(Math.Truncate(DirectCast(v, Double)))
                Else
                    Dim s = Str(v).Trim()
                    If s = "" Then
                        l = 0
                    ElseIf t.Kind = TypeKind.Bit AndAlso (s.Equals("true", StringComparison.OrdinalIgnoreCase) OrElse s.Equals("false", StringComparison.OrdinalIgnoreCase)) Then
                        l = If(s.Equals("true", StringComparison.OrdinalIgnoreCase), 1, 0)
                    ElseIf Not Long.TryParse(s, NumberStyles.AllowLeadingSign, Inv, l) Then
                        Return Fail(v, t.SqlName, tryMode)
                    End If
                End If
                If t.Kind = TypeKind.Bit Then Return If(l <> 0, 1L, 0L)
                Dim lo, hi As Long
                Select Case t.Kind
                    Case TypeKind.Int1 : lo = 0 : hi = 255
                    Case TypeKind.Int2 : lo = Short.MinValue : hi = Short.MaxValue
                    Case TypeKind.Int4 : lo = Integer.MinValue : hi = Integer.MaxValue
                    Case Else : lo = Long.MinValue : hi = Long.MaxValue
                End Select
                If l < lo OrElse l > hi Then Return Fail(v, t.SqlName, tryMode)
                Return l
            Case TypeKind.Float, TypeKind.Real, TypeKind.[Decimal]
                ' Long and Double inputs come back unrounded even for decimal, unlike SQL Server,
                ' which rounds to the declared scale (1.2345 to decimal(10,2) gives 1.23 there);
                ' only text input reaches the rounding below.
                If TypeOf v Is Long OrElse TypeOf v Is Double Then Return System.Convert.ToDouble(v)
                Dim d As Double
                If Double.TryParse(Str(v).Trim(), NumberStyles.Float, Inv, d) Then
                    If t.Kind = TypeKind.[Decimal] Then d = Math.Round(d, t.NumScale)
                    Return d
                End If
                Return Fail(v, t.SqlName, tryMode)
            Case TypeKind.DateTime
                Dim d = ToDate(v)
                If Not d.HasValue Then Return Fail(v, t.SqlName, tryMode)
                If t.SqlName = "date" Then d = d.Value.Date
                Return DateToText(d.Value)
            Case TypeKind.Time
                Dim s = Str(v).Trim()
                Dim ts As TimeSpan
                If DateText.IsMatch(s) Then
                    Return ToDate(s).Value.ToString("HH:mm:ss", Inv)
                ElseIf TimeSpan.TryParseExact(s, {"h\:m", "h\:m\:s", "h\:m\:s\.FFFFFFF"}, Inv, ts) AndAlso ts < TimeSpan.FromDays(1) Then
                    Return ts.ToString("hh\:mm\:ss", Inv)
                End If
                Return Fail(v, "time", tryMode)
            Case TypeKind.VarChar, TypeKind.NVarChar
                Dim s As String
                Dim st = If(style Is Nothing, -1, CInt(style))
                If TypeOf v Is String AndAlso st >= 0 AndAlso DateText.IsMatch(DirectCast(v, String)) Then
                    Dim d = ToDate(v).Value
                    Select Case st
                        Case 112 : s = d.ToString("yyyyMMdd", Inv)
                        Case 111 : s = d.ToString("yyyy/MM/dd", Inv)
                        Case 108 : s = d.ToString("HH:mm:ss", Inv)
                        Case 102 : s = d.ToString("yyyy.MM.dd", Inv)
                        Case 120, 20 : s = d.ToString("yyyy-MM-dd HH:mm:ss", Inv)
                        Case 121, 21, 23 : s = If(st = 23, d.ToString("yyyy-MM-dd", Inv), d.ToString(DateFmt, Inv))
                        ' Any other style leaves the stored text unchanged, so style 101 or 103
                        ' does nothing here, while SQL Server reformats the date (101 gives
                        ' mm/dd/yyyy).
                        Case Else : s = DirectCast(v, String)
                    End Select
                Else
                    ' Floats take their round-trip text from Str, so 0.1e0 + 0.2e0 gives
                    ' 0.30000000000000004 here, whereas SQL Server's default float-to-varchar
                    ' style keeps at most six significant digits and gives 0.3.
                    s = Str(v)
                End If
                Dim n = If(t.Length = 0, 30, t.Length)
                If n > 0 AndAlso s.Length > n Then s = s.Substring(0, n)
                Return s
            Case Else
                Return v
        End Select
    End Function

    ' a + b: concatenation when both are strings, otherwise addition
    Public Function Plus(a As Object, b As Object) As Object
        If a Is Nothing OrElse b Is Nothing Then Return Nothing
        If TypeOf a Is String AndAlso TypeOf b Is String Then Return DirectCast(a, String) & DirectCast(b, String)
        ' datetime + n: n days later
        If TypeOf a Is String AndAlso DateText.IsMatch(DirectCast(a, String)) AndAlso Not TypeOf b Is String Then Return DateToText(ToDate(a).Value.AddDays(System.Convert.ToDouble(b)))
        Dim x = Num(a), y = Num(b)
        If TypeOf x Is Long AndAlso TypeOf y Is Long Then Return DirectCast(x, Long) + DirectCast(y, Long)
        Return System.Convert.ToDouble(x) + System.Convert.ToDouble(y)
    End Function

    Private Function Num(v As Object) As Object
        If TypeOf v Is Long OrElse TypeOf v Is Double Then Return v
        Dim s = Str(v).Trim()
        Dim l As Long
        If Long.TryParse(s, NumberStyles.AllowLeadingSign, Inv, l) Then Return l
        Dim d As Double
        ' Text that is not a whole number falls through to a double, so '1.5' + 1 gives 2.5 here,
        ' whereas SQL Server converts the varchar to int and fails.
        If Double.TryParse(s, NumberStyles.Float, Inv, d) Then Return d
        Throw New Exception("Conversion failed when converting the varchar value '" & s & "' to data type int.")
    End Function
End Module

Public Enum TypeKind
    Int1
    Int2
    Int4
    Int8
    Bit
    Float
    Real
    [Decimal]
    DateTime
    Time
    VarChar
    NVarChar
    VarBinary
End Enum

Public Class TypeInfo
    Public Kind As TypeKind
    Public SqlName As String
    Public Length As Integer   ' characters (or bytes); -1 = max; 0 = not given
    Public Prec As Integer = 18
    Public Scale As Integer = 0

    Public Shared Function Parse(decl As String) As TypeInfo
        Dim t As New TypeInfo With {.Kind = TypeKind.NVarChar, .SqlName = "nvarchar", .Length = 0}
        If decl Is Nothing Then Return t
        Dim s = decl.Replace("""", "").Replace("[", "").Replace("]", "").Trim().ToLowerInvariant()
        Dim args As String() = {}
        Dim p = s.IndexOf("("c)
        If p >= 0 Then
            Dim e = s.IndexOf(")"c, p)
            args = s.Substring(p + 1, If(e < 0, s.Length, e) - p - 1).Split(","c).Select(Function(a) a.Trim()).ToArray()
            s = s.Substring(0, p).Trim()
        End If
        s = s.Replace("unsigned", "").Trim()
        t.SqlName = s
        Dim arg0 = -2
        If args.Length > 0 Then
            If args(0) = "max" Then arg0 = -1 Else Integer.TryParse(args(0), arg0)
        End If
        Select Case s
            Case "tinyint" : t.Kind = TypeKind.Int1
            Case "smallint" : t.Kind = TypeKind.Int2
            Case "int", "integer" : t.Kind = TypeKind.Int4 : t.SqlName = "int"
            Case "bigint" : t.Kind = TypeKind.Int8
            Case "bit", "boolean" : t.Kind = TypeKind.Bit : t.SqlName = "bit"
            Case "float", "double" : t.Kind = TypeKind.Float : t.SqlName = "float"
            Case "real" : t.Kind = TypeKind.Real
            Case "decimal", "numeric", "money", "smallmoney"
                t.Kind = TypeKind.[Decimal]
                If s.EndsWith("money") Then
                    t.Prec = 19 : t.Scale = 4
                Else
                    If arg0 > 0 Then t.Prec = arg0
                    If args.Length > 1 Then Integer.TryParse(args(1), t.Scale)
                End If
            Case "datetime", "datetime2", "smalldatetime", "date", "datetimeoffset" : t.Kind = TypeKind.DateTime
            Case "time" : t.Kind = TypeKind.Time
            Case "varchar", "char", "text"
                t.Kind = TypeKind.VarChar
                t.Length = If(s = "text", -1, If(arg0 = -2, If(args.Length = 0, 1, 0), arg0))
                ' A char or varchar declared without a length keeps Length 0, so CharLen reports
                ' 8000 for it, while SQL Server gives such a column a length of 1.
                If s <> "text" AndAlso args.Length = 0 Then t.Length = 0
            Case "nvarchar", "nchar", "ntext", "uniqueidentifier", "xml"
                t.Kind = TypeKind.NVarChar
                t.Length = If(s = "ntext" OrElse s = "xml", -1, If(s = "uniqueidentifier", 36, If(arg0 = -2, 0, arg0)))
            Case "varbinary", "binary", "image", "blob", "timestamp", "rowversion"
                t.Kind = TypeKind.VarBinary
                t.Length = If(s = "image" OrElse s = "blob", -1, If(arg0 = -2, 0, arg0))
            Case Else
                t.Kind = TypeKind.NVarChar : t.Length = 0
        End Select
        Return t
    End Function

    Public ReadOnly Property CharLen As Object
        Get
            If Kind = TypeKind.VarChar OrElse Kind = TypeKind.NVarChar OrElse Kind = TypeKind.VarBinary Then
                Return CLng(If(Length = 0, If(SqlName.StartsWith("n"), 4000, 8000), Length))
            End If
            Return Nothing
        End Get
    End Property
    Public ReadOnly Property OctetLen As Object
        Get
            Dim c = CharLen
            If c Is Nothing Then Return Nothing
            If CLng(c) = -1 Then Return -1L
            Return CLng(c) * If(Kind = TypeKind.NVarChar, 2, 1)
        End Get
    End Property
    Public ReadOnly Property NumPrec As Object
        Get
            Select Case Kind
                Case TypeKind.Int1 : Return 3L
                Case TypeKind.Int2 : Return 5L
                Case TypeKind.Int4 : Return 10L
                Case TypeKind.Int8 : Return 19L
                Case TypeKind.Float : Return 53L
                Case TypeKind.Real : Return 24L
                Case TypeKind.[Decimal] : Return CLng(Prec)
            End Select
            Return Nothing
        End Get
    End Property
    Public ReadOnly Property NumScale As Object
        Get
            Select Case Kind
                Case TypeKind.Int1, TypeKind.Int2, TypeKind.Int4, TypeKind.Int8 : Return 0L
                Case TypeKind.[Decimal] : Return CLng(Scale)
            End Select
            Return Nothing
        End Get
    End Property

    ' The type of a column without a declared type, from its values
    Public Shared Function Infer(rows As List(Of Object()), col As Integer) As TypeInfo
        Dim allLong = True, anyVal = False, fitsInt = True, allDate = True, anyDouble = False, anyBlob = False, maxLen = 0
        For Each r In rows
            Dim v = r(col)
            If v Is Nothing OrElse TypeOf v Is DBNull Then Continue For
            anyVal = True
            If TypeOf v Is Long Then
                Dim l = DirectCast(v, Long)
                If l < Integer.MinValue OrElse l > Integer.MaxValue Then fitsInt = False
                allDate = False
            ElseIf TypeOf v Is Double Then
                anyDouble = True : allLong = False : allDate = False
            ElseIf TypeOf v Is Byte() Then
                anyBlob = True : allLong = False : allDate = False
            Else
                allLong = False
                Dim s = Conv.Str(v)
                maxLen = Math.Max(maxLen, s.Length)
                If Not Conv.DateText.IsMatch(s) Then allDate = False
            End If
        Next
        If Not anyVal Then Return Parse("nvarchar(4000)")
        If allLong Then Return Parse(If(fitsInt, "int", "bigint"))
        If anyBlob Then Return Parse("varbinary(max)")
        If allDate AndAlso maxLen > 0 AndAlso Not anyDouble Then Return Parse("datetime")
        If anyDouble AndAlso maxLen = 0 Then Return Parse("float")
        Return Parse(If(maxLen > 4000, "nvarchar(max)", "nvarchar(4000)"))
    End Function
End Class
