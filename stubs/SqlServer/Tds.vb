' TDS token writing and parameter reading for the SQL Server stand-in.
Imports System.IO
Imports System.Numerics
Imports System.Text

Public Class TdsWriter
    Private ReadOnly ms As New MemoryStream
    ' Japanese_CI_AS: LCID 0x0411 (code page 932)
    Public Shared ReadOnly Collation As Byte() = {&H11, &H4, &HD0, &H0, &H0}
    Public Shared ReadOnly Property Cp932 As Encoding
        Get
            Return Encoding.GetEncoding(932)
        End Get
    End Property

    Public Function ToArray() As Byte()
        Return ms.ToArray()
    End Function
    Public Sub B(v As Byte)
        ms.WriteByte(v)
    End Sub
    Public Sub Bytes(v As Byte())
        ms.Write(v, 0, v.Length)
    End Sub
    Public Sub U16(v As Integer)
        B(CByte(v And &HFF)) : B(CByte((v >> 8) And &HFF))
    End Sub
    Public Sub I32(v As Integer)
        Bytes(BitConverter.GetBytes(v))
    End Sub
    Public Sub I64(v As Long)
        Bytes(BitConverter.GetBytes(v))
    End Sub
    Public Sub BVarchar(s As String)
        B(CByte(s.Length)) : Bytes(Encoding.Unicode.GetBytes(s))
    End Sub
    Public Sub UsVarchar(s As String)
        U16(s.Length) : Bytes(Encoding.Unicode.GetBytes(s))
    End Sub

    Public Sub EnvChangeStr(type As Byte, nv As String, ov As String)
        B(&HE3) : U16(1 + 1 + nv.Length * 2 + 1 + ov.Length * 2)
        B(type) : BVarchar(nv) : BVarchar(ov)
    End Sub

    Public Sub Done(status As Integer, curCmd As Integer, count As Long, final As Boolean, Optional token As Integer = &HFD)
        B(CByte(token))
        U16(If(final, status, status Or 1))
        U16(curCmd)
        I64(count)
    End Sub

    Public Sub ErrorTok(number As Integer, msg As String)
        If msg.Length > 4000 Then msg = msg.Substring(0, 4000)
        Dim server = "SqlServerStub"
        Dim len = 4 + 1 + 1 + 2 + msg.Length * 2 + 1 + server.Length * 2 + 1 + 4
        B(&HAA) : U16(len)
        I32(number) : B(1) : B(16)
        UsVarchar(msg) : BVarchar(server) : B(0) : I32(1)
    End Sub

    ' ---------------- result sets ----------------

    Public Sub ResultSet(r As StmtResult)
        Dim types As New List(Of TypeInfo)
        For i = 0 To r.Names.Count - 1
            Dim t As TypeInfo
            If r.DeclTypes(i) IsNot Nothing Then
                t = TypeInfo.Parse(r.DeclTypes(i))
            Else
                t = TypeInfo.Infer(r.Rows, i)
            End If
            ' long text in a sized column goes as max
            If (t.Kind = TypeKind.NVarChar OrElse t.Kind = TypeKind.VarChar) AndAlso t.Length <> -1 Then
                Dim lim = If(t.Kind = TypeKind.NVarChar, 4000, 8000)
                For Each row In r.Rows
                    Dim s = TryCast(row(i), String)
                    If s IsNot Nothing AndAlso (If(t.Kind = TypeKind.NVarChar, s.Length, Cp932.GetByteCount(s)) > lim) Then t.Length = -1 : Exit For
                Next
            End If
            types.Add(t)
        Next
        B(&H81) : U16(types.Count)
        For i = 0 To types.Count - 1
            Dim t = types(i)
            I32(0) ' user type
            ' Every column is flagged nullable with updatability unknown, even a NOT NULL column,
            ' which SQL Server would report as not nullable.
            U16(&H9) ' nullable, updatable unknown
            ColType(t)
            Dim nm = r.Names(i)
            ' an expression without an alias has no name in SQL Server
            If nm Is Nothing OrElse nm.IndexOfAny("() '+-*/,=<>|""".ToCharArray()) >= 0 OrElse (nm.Length > 0 AndAlso Char.IsDigit(nm(0))) Then nm = ""
            If nm.Length > 128 Then nm = nm.Substring(0, 128)
            BVarchar(nm)
        Next
        For Each row In r.Rows
            B(&HD1)
            For i = 0 To types.Count - 1
                ColValue(types(i), Engine.Nn(row(i)))
            Next
        Next
    End Sub

    Private Shared Function DecLen(prec As Integer) As Integer
        If prec <= 9 Then Return 5
        If prec <= 19 Then Return 9
        If prec <= 28 Then Return 13
        Return 17
    End Function

    Private Sub ColType(t As TypeInfo)
        Select Case t.Kind
            Case TypeKind.Int1 : B(&H26) : B(1)
            Case TypeKind.Int2 : B(&H26) : B(2)
            Case TypeKind.Int4 : B(&H26) : B(4)
            Case TypeKind.Int8 : B(&H26) : B(8)
            Case TypeKind.Bit : B(&H68) : B(1)
            Case TypeKind.Float : B(&H6D) : B(8)
            Case TypeKind.Real : B(&H6D) : B(4)
            Case TypeKind.[Decimal] : B(&H6A) : B(CByte(DecLen(t.Prec))) : B(CByte(t.Prec)) : B(CByte(t.Scale))
            Case TypeKind.DateTime : B(&H6F) : B(8)
            Case TypeKind.VarChar
                B(&HA7)
                U16(If(t.Length = -1, &HFFFF, If(t.Length <= 0, 8000, Math.Min(t.Length, 8000))))
                ' Every varchar column carries this single Japanese_CI_AS collation and is encoded
                ' in code page 932. SQL Server instead reports each column's own collation.
                Bytes(Collation)
            Case TypeKind.VarBinary
                B(&HA5)
                U16(If(t.Length = -1, &HFFFF, If(t.Length <= 0, 8000, Math.Min(t.Length, 8000))))
            ' Time columns are sent as nvarchar text rather than as the time type that SQL Server
            ' uses.
            Case Else ' NVarChar, Time
                B(&HE7)
                U16(If(t.Length = -1, &HFFFF, If(t.Length <= 0, 8000, Math.Min(t.Length, 4000) * 2)))
                Bytes(Collation)
        End Select
    End Sub

    Private Sub ColValue(t As TypeInfo, v As Object)
        Select Case t.Kind
            Case TypeKind.Int1, TypeKind.Int2, TypeKind.Int4, TypeKind.Int8, TypeKind.Bit
                Dim l As Long
                If v Is Nothing OrElse Not ToLong(v, l) Then B(0) : Return
                Select Case t.Kind
                    Case TypeKind.Int1 : B(1) : B(CByte(l And &HFF))
                    Case TypeKind.Int2 : B(2) : U16(CInt(l And &HFFFF))
                    Case TypeKind.Int4 : B(4) : I32(CInt(Math.Max(Integer.MinValue, Math.Min(Integer.MaxValue, l))))
                    Case TypeKind.Int8 : B(8) : I64(l)
                    Case TypeKind.Bit : B(1) : B(If(l <> 0, CByte(1), CByte(0)))
                End Select
            Case TypeKind.Float, TypeKind.Real
                Dim d As Double
                If v Is Nothing OrElse Not ToDouble(v, d) Then B(0) : Return
                If t.Kind = TypeKind.Float Then
                    B(8) : Bytes(BitConverter.GetBytes(d))
                Else
                    B(4) : Bytes(BitConverter.GetBytes(CSng(d)))
                End If
            Case TypeKind.[Decimal]
                Dim d As Double
                If v Is Nothing OrElse Not ToDouble(v, d) Then B(0) : Return
                ' Decimal values pass through Double, so any digits beyond its precision are lost,
                ' whereas SQL Server sends the exact decimal.
                Dim dec As Decimal = Math.Round(CDec(d), t.Scale)
                Dim scaled As BigInteger = New BigInteger(Math.Abs(dec) * CDec(Math.Pow(10, t.Scale)))
                Dim n = DecLen(t.Prec)
                B(CByte(n))
                B(If(dec < 0, CByte(0), CByte(1)))
                Dim mag = scaled.ToByteArray()
                Dim buf(n - 2) As Byte
                Array.Copy(mag, buf, Math.Min(mag.Length, buf.Length))
                Bytes(buf)
            Case TypeKind.DateTime
                Dim d = Conv.ToDate(v)
                If v Is Nothing OrElse Not d.HasValue Then B(0) : Return
                Dim baseD As New DateTime(1900, 1, 1)
                Dim days = CInt((d.Value.Date - baseD).TotalDays)
                Dim ticks = CLng(Math.Round(d.Value.TimeOfDay.TotalMilliseconds * 0.3))
                B(8) : I32(days) : Bytes(BitConverter.GetBytes(CUInt(ticks)))
            Case TypeKind.VarBinary
                Dim bytesV = If(TypeOf v Is Byte(), DirectCast(v, Byte()), If(v Is Nothing, Nothing, Encoding.UTF8.GetBytes(Conv.Str(v))))
                WriteVar(t, bytesV)
            Case TypeKind.VarChar
                WriteVar(t, If(v Is Nothing, Nothing, Cp932.GetBytes(Conv.Str(v))))
            Case Else
                WriteVar(t, If(v Is Nothing, Nothing, Encoding.Unicode.GetBytes(Conv.Str(v))))
        End Select
    End Sub

    Private Sub WriteVar(t As TypeInfo, data As Byte())
        If t.Length = -1 Then
            If data Is Nothing Then I64(-1) : Return
            I64(data.Length)
            If data.Length > 0 Then I32(data.Length) : Bytes(data)
            I32(0)
        Else
            If data Is Nothing Then U16(&HFFFF) : Return
            U16(data.Length) : Bytes(data)
        End If
    End Sub

    Private Shared Function ToLong(v As Object, ByRef l As Long) As Boolean
        If TypeOf v Is Long Then l = DirectCast(v, Long) : Return True
        If TypeOf v Is Double Then l = CLng(Math.Truncate(DirectCast(v, Double))) : Return True
        Dim s = Conv.Str(v).Trim()
        If s.Equals("true", StringComparison.OrdinalIgnoreCase) Then l = 1 : Return True
        If s.Equals("false", StringComparison.OrdinalIgnoreCase) Then l = 0 : Return True
        Dim d As Double
        If Long.TryParse(s, Globalization.NumberStyles.AllowLeadingSign, Conv.Inv, l) Then Return True
        If Double.TryParse(s, Globalization.NumberStyles.Float, Conv.Inv, d) Then l = CLng(Math.Truncate(d)) : Return True
        Return False
    End Function

    Private Shared Function ToDouble(v As Object, ByRef d As Double) As Boolean
        If TypeOf v Is Long OrElse TypeOf v Is Double Then d = System.Convert.ToDouble(v) : Return True
        Return Double.TryParse(Conv.Str(v).Trim(), Globalization.NumberStyles.Float, Conv.Inv, d)
    End Function
End Class

Public Class TdsReader
    Private ReadOnly d As Byte()
    Public Pos As Integer
    Public Sub New(data As Byte(), start As Integer)
        d = data : Pos = start
    End Sub
    Public Function U8() As Integer
        Pos += 1 : Return d(Pos - 1)
    End Function
    Public Function U16() As Integer
        Pos += 2 : Return d(Pos - 2) Or (CInt(d(Pos - 1)) << 8)
    End Function
    Public Function I32() As Integer
        Pos += 4 : Return BitConverter.ToInt32(d, Pos - 4)
    End Function
    Public Function Take(n As Integer) As Byte()
        Dim b(n - 1) As Byte
        Array.Copy(d, Pos, b, 0, n)
        Pos += n
        Return b
    End Function
    Public Function Str(chars As Integer) As String
        Dim s = Encoding.Unicode.GetString(d, Pos, chars * 2)
        Pos += chars * 2
        Return s
    End Function

    Private Function Plp() As Byte()
        Dim total = BitConverter.ToUInt64(d, Pos) : Pos += 8
        If total = &HFFFFFFFFFFFFFFFFUL Then Return Nothing
        Dim ms As New MemoryStream
        Do
            Dim n = I32()
            If n = 0 Then Exit Do
            ms.Write(d, Pos, n) : Pos += n
        Loop
        Return ms.ToArray()
    End Function

    ' One RPC parameter: TYPE_INFO then the value, as a value SQLite can bind
    Public Function Value() As Object
        Dim ty = U8()
        Select Case ty
            Case &H1F : Return Nothing
            Case &H30 : Return CLng(U8())
            Case &H32 : Return CLng(U8())
            Case &H34 : Return CLng(BitConverter.ToInt16(Take(2), 0))
            Case &H38 : Return CLng(I32())
            Case &H7F : Return BitConverter.ToInt64(Take(8), 0)
            Case &H3B : Return CDbl(BitConverter.ToSingle(Take(4), 0))
            Case &H3E : Return BitConverter.ToDouble(Take(8), 0)
            Case &H3D : Return DateTimeVal(Take(8))
            Case &H3A : Return SmallDt(Take(4))
            Case &H3C : Return Money(Take(8))
            Case &H7A : Return I32() / 10000.0
            Case &H26, &H68, &H6D, &H6F, &H6E, &H24
                U8() ' max length
                Dim n = U8()
                If n = 0 Then Return Nothing
                Dim b = Take(n)
                Select Case ty
                    Case &H26
                        Select Case n
                            Case 1 : Return CLng(b(0))
                            Case 2 : Return CLng(BitConverter.ToInt16(b, 0))
                            Case 4 : Return CLng(BitConverter.ToInt32(b, 0))
                            Case Else : Return BitConverter.ToInt64(b, 0)
                        End Select
                    Case &H68 : Return If(b(0) <> 0, 1L, 0L)
                    Case &H6D : Return If(n = 4, CDbl(BitConverter.ToSingle(b, 0)), BitConverter.ToDouble(b, 0))
                    Case &H6F : Return If(n = 8, DateTimeVal(b), SmallDt(b))
                    Case &H6E : Return If(n = 8, Money(b), BitConverter.ToInt32(b, 0) / 10000.0)
                    Case Else : Return New Guid(b).ToString()
                End Select
            Case &H6A, &H6C
                U8() : U8()
                Dim scale = U8()
                Dim n = U8()
                If n = 0 Then Return Nothing
                Dim sign = U8()
                Dim mag = Take(n - 1)
                Dim bi As New BigInteger(mag.Concat({CByte(0)}).ToArray())
                ' Incoming decimal and numeric parameters become Double, so digits beyond Double
                ' precision are lost. SQL Server keeps them exact.
                Dim v = CDbl(bi) / Math.Pow(10, scale)
                Return If(sign = 0, -v, v)
            Case &H28
                Dim n = U8()
                If n = 0 Then Return Nothing
                ' Date and datetime parameters are turned into text by Conv.DateToText rather than
                ' being kept as date values.
                Return Conv.DateToText(New DateTime(1, 1, 1).AddDays(Days3(Take(3))))
            Case &H29, &H2A, &H2B
                Dim scale = U8()
                Dim n = U8()
                If n = 0 Then Return Nothing
                Dim b = Take(n)
                Dim tlen = If(scale <= 2, 3, If(scale <= 4, 4, 5))
                Dim tb(7) As Byte
                Array.Copy(b, tb, tlen)
                Dim t = BitConverter.ToInt64(tb, 0) * CLng(Math.Pow(10, 7 - scale))
                If ty = &H29 Then Return New TimeSpan(t).ToString("hh\:mm\:ss")
                Dim dd = New DateTime(1, 1, 1).AddDays(Days3(b.Skip(tlen).Take(3).ToArray())).AddTicks(t)
                Return Conv.DateToText(dd)
            Case &HA7, &HAF, &HE7, &HEF, &HA5, &HAD
                Dim maxLen = U16()
                If ty <> &HA5 AndAlso ty <> &HAD Then Take(5)
                Dim data As Byte()
                If maxLen = &HFFFF Then
                    data = Plp()
                Else
                    Dim n = U16()
                    data = If(n = &HFFFF, Nothing, Take(n))
                End If
                If data Is Nothing Then Return Nothing
                Select Case ty
                    Case &HE7, &HEF : Return Encoding.Unicode.GetString(data)
                    Case &HA7, &HAF : Return TdsWriter.Cp932.GetString(data)
                    Case Else : Return data
                End Select
            Case &H23, &H63, &H22
                I32()
                If ty <> &H22 Then Take(5)
                Dim n = I32()
                If n = -1 Then Return Nothing
                Dim data = Take(n)
                Return If(ty = &H63, Encoding.Unicode.GetString(data), If(ty = &H23, TdsWriter.Cp932.GetString(data), CObj(data)))
            Case Else
                Throw New SqlError("Parameter type 0x" & ty.ToString("X2") & " is not supported by the stand-in.")
        End Select
    End Function

    Private Shared Function Days3(b As Byte()) As Integer
        Return b(0) Or (CInt(b(1)) << 8) Or (CInt(b(2)) << 16)
    End Function
    Private Shared Function DateTimeVal(b As Byte()) As String
        Dim days = BitConverter.ToInt32(b, 0)
        Dim t = BitConverter.ToUInt32(b, 4)
        Dim d = New DateTime(1900, 1, 1).AddDays(days).AddMilliseconds(Math.Round(t / 0.3))
        Return Conv.DateToText(d)
    End Function
    Private Shared Function SmallDt(b As Byte()) As String
        Return Conv.DateToText(New DateTime(1900, 1, 1).AddDays(BitConverter.ToUInt16(b, 0)).AddMinutes(BitConverter.ToUInt16(b, 2)))
    End Function
    Private Shared Function Money(b As Byte()) As Double
        Dim hi = BitConverter.ToInt32(b, 0)
        Dim lo = BitConverter.ToUInt32(b, 4)
        Return ((CLng(hi) << 32) Or lo) / 10000.0
    End Function
End Class
