' Shared base for fixed-width text files. Subclasses open, read and close the file, while this
' class splits a line into trimmed fields by the widths in 項目別文字数, either by character count
' (Divide) or by encoded byte count (DivideByte). GetEncoding maps the enum to an encoding and
' also records the byte length of CRLF in mlng改行サイズ. When Is行別データ保存 is set, lines kept in 行別データ
' can be split later by index through GetData.
Option Explicit On
Option Compare Binary

Namespace Mirenia
Public MustInherit Class Cテキストベース
    Protected mstrエラー内容 As String
    Protected mEx As Exception
    ''' <summary>
    ''' バイト数取得 and DivideByte need this set before use.
    ''' </summary>
    Protected mEncoding As System.Text.Encoding
    ''' <summary>
    ''' Each field's width, in characters for Divide and in bytes for DivideByte; its upper bound
    ''' fixes how many fields every split produces.
    ''' </summary>
    Friend 項目別文字数() As Integer
    Friend 一行文字数 As Integer
    Friend Is行別データ保存 As Boolean = False
    ''' <summary>
    ''' Starts empty so 行別データ保存 can grow it from length zero.
    ''' </summary>
    Friend 行別データ() As String = New String() {}

    Friend ファイルサイズ As Long
    Friend 読込開始行番号 As Long = 1
    Friend Isランダム読込済 As Boolean = False
    Friend DoDivide As Boolean = True

    Friend Enum EncodingEnum
        ShiftJis
        Unicode
        UnicodeBigEndian
        UTF8
        Unicode_WithoutBOM
        UnicodeBigEndian_WithoutBOM
        UTF8_WithoutBOM
    End Enum

    ''' <summary>
    ''' Example: "AあB" is 4 bytes in shift_jis and 5 in UTF-8.
    ''' </summary>
    Friend Function バイト数取得(ByVal str文字列 As String) As Integer
        Return mEncoding.GetByteCount(str文字列)
    End Function

    Protected mlng行サイズ As Long
    Protected mlng改行サイズ As Long
    Friend ReadOnly Property 行サイズ() As Long
        Get
            Return mlng行サイズ
        End Get
    End Property

    Friend MustOverride Function Open(ByVal strFileName As String, Optional ByVal enmEncoding As Cテキストベース.EncodingEnum = EncodingEnum.ShiftJis) As Boolean
    Friend MustOverride Function Read(ByRef str項目別データ() As String, ByRef blnEOF As Boolean) As Boolean
    Friend MustOverride Sub Close()

    Friend ReadOnly Property エラー内容() As String
        Get
            Return mstrエラー内容
        End Get
    End Property

    Friend ReadOnly Property ex() As Exception
        Get
            Return mEx
        End Get
    End Property

    ''' <summary>
    ''' int行Index is zero-based into 行別データ, which is filled only when Is行別データ保存 is True.
    ''' </summary>
    Friend Overridable Sub GetData(ByVal int行Index As Integer, ByRef str項目別データ() As String)
        Divide(行別データ(int行Index), str項目別データ)
    End Sub

    ''' <summary>
    ''' Widths {3,2,4} on "ABC12xy" give "ABC", "12" and "xy". The last field is short, so it takes
    ''' the rest of the line, and a field starting past the end becomes "".
    ''' </summary>
    Protected Sub Divide(ByRef str行データ As String, ByRef str項目別データ() As String)
        Dim lngPos As Integer = 0

        ReDim str項目別データ(UBound(項目別文字数))
        For i As Integer = 0 To UBound(項目別文字数)

            If str行データ.Length >= lngPos + 項目別文字数(i) Then
                str項目別データ(i) = str行データ.Substring(lngPos, 項目別文字数(i)).Trim
            ElseIf str行データ.Length >= lngPos Then
                str項目別データ(i) = str行データ.Substring(lngPos).Trim
            Else
                str項目別データ(i) = ""
            End If

            lngPos += 項目別文字数(i)

        Next
    End Sub

    ''' <summary>
    ''' Width {3,2,4} over 7 bytes decodes only the 2 remaining bytes for the third field. A field
    ''' starting beyond the data gets "" because lngPosLen turns zero or negative.
    ''' </summary>
    Protected Sub DivideByte(ByRef byt１行データ() As Byte, ByRef str項目別データ() As String)
        Dim lngPos As Integer = 0
        Dim lngPosLen As Integer = 0

        ReDim str項目別データ(UBound(項目別文字数))
        For i As Integer = 0 To UBound(項目別文字数)

            lngPosLen = 項目別文字数(i)

            If byt１行データ.Length < lngPos + lngPosLen Then
                lngPosLen = byt１行データ.Length - lngPos
            End If

            If lngPosLen > 0 Then
                str項目別データ(i) = mEncoding.GetString(byt１行データ, lngPos, lngPosLen).Trim
            Else
                str項目別データ(i) = ""
            End If

            ' Advances by the full width, not the clipped length, so later fields keep their fixed
            ' offsets.
            lngPos += 項目別文字数(i)

        Next
    End Sub


    ''' <summary>
    ''' Appends one line by growing the array one slot; ReDim Preserve copies the whole array each
    ''' time.
    ''' </summary>
    Protected Sub 行別データ保存(ByRef str行データ As String)
        If Is行別データ保存 Then
            ReDim Preserve 行別データ(行別データ.GetLength(0))
            行別データ(行別データ.GetLength(0) - 1) = str行データ

        End If
    End Sub

    ''' <summary>
    ''' Pre-sizes the store to lng行数 empty slots and discards anything stored before; it does
    ''' nothing unless Is行別データ保存 is set.
    ''' </summary>
    Protected Sub 空読み行データ確保(ByVal lng行数 As Long)
        If Is行別データ保存 Then
            ReDim 行別データ(lng行数 - 1)
        End If
    End Sub

    ''' <summary>
    ''' Also stores the CRLF size in bytes: 2 for shift_jis and UTF-8, 4 for the UTF-16 forms. The
    ''' WithoutBOM choices differ only in emitting no byte order mark. An unknown value returns
    ''' Nothing and leaves mlng改行サイズ unchanged.
    ''' </summary>
    Friend Function GetEncoding(ByVal enmEncoding As Cテキストベース.EncodingEnum) As System.Text.Encoding
        Select Case enmEncoding
            Case Cテキストベース.EncodingEnum.ShiftJis
                mlng改行サイズ = 2
                Return System.Text.Encoding.GetEncoding("shift_jis")

            Case Cテキストベース.EncodingEnum.Unicode
                mlng改行サイズ = 4
                Return System.Text.Encoding.Unicode

            Case Cテキストベース.EncodingEnum.UnicodeBigEndian
                mlng改行サイズ = 4
                Return System.Text.Encoding.BigEndianUnicode

            Case Cテキストベース.EncodingEnum.UTF8
                mlng改行サイズ = 2
                Return System.Text.Encoding.UTF8

            Case Cテキストベース.EncodingEnum.Unicode_WithoutBOM
                mlng改行サイズ = 4
                Return New System.Text.UnicodeEncoding(False, False)

            Case Cテキストベース.EncodingEnum.UnicodeBigEndian_WithoutBOM
                mlng改行サイズ = 4
                Return New System.Text.UnicodeEncoding(True, False)

            Case Cテキストベース.EncodingEnum.UTF8_WithoutBOM
                mlng改行サイズ = 2
                Return New System.Text.UTF8Encoding(False)

            Case Else
#If DEBUG Then
                Debug.Assert(False)
#End If
                Return Nothing
        End Select
    End Function

End Class
End Namespace
