' Shared, stateless helpers for moving between text and bytes: parsing hexadecimal text into
' unsigned integers, and encoding or decoding strings with Windows code page 932 (Shift JIS), with
' optional fixed-length padding or NUL trimming. clsBa7nIf uses ByteArryToStrNullTrim to read the
' native error-message buffer.
Imports System.Text
Namespace Mirenia
Public Class clsCommon

    ''' <summary>
    ''' Hex表記の文字列を数値に変換する
    ''' </summary>
    ''' <typeparam name="T">変換した数値</typeparam>
    ''' <param name="str">変換元文字列</param>
    ''' <param name="dt">変換先数値</param>
    ''' <returns>ture：成功,false:失敗</returns>
    Public Shared Function HexStrToBin(Of T)(ByVal str As String, ByRef dt As T) As Boolean
        Dim ret As Boolean = False
        Dim hexValue As String

        Dim startIdx As Integer = 0

        Try
            ' Finds a 0x or &H prefix anywhere in the text, ignoring case, and parses only what
            ' follows it, so 0x1F becomes 1F, which as a Byte is 31.
            startIdx = str.ToUpper().IndexOf("0X")
            If startIdx < 0 Then
                startIdx = str.ToUpper().IndexOf("&H")
            End If
            If startIdx >= 0 Then
                hexValue = str.Substring(startIdx + 2, str.Length - (startIdx + 2))
            Else
                hexValue = str
            End If

            ' Only Byte, UInt16, UInt32 and UInt64 are converted; for any other T, dt is left
            ' untouched.
            If GetType(T) Is GetType(Byte) Then
                dt = Convert.ChangeType(Convert.ToByte(hexValue, 16), GetType(T))
            End If
            If GetType(T) Is GetType(UInt16) Then
                dt = Convert.ChangeType(Convert.ToUInt16(hexValue, 16), GetType(T))
            End If
            If GetType(T) Is GetType(UInt32) Then
                dt = Convert.ChangeType(Convert.ToUInt32(hexValue, 16), GetType(T))
            End If
            If GetType(T) Is GetType(UInt64) Then
                dt = Convert.ChangeType(Convert.ToUInt64(hexValue, 16), GetType(T))
            End If
            ' Reached only if no conversion threw; bad digits, a value too large for T (such as
            ' &H100 for a Byte) or a null str fall into the empty Catch, so False comes back with
            ' dt unchanged.
            ret = True
        Catch ex As Exception
        End Try

        Return ret
    End Function

    ''' <summary>
    ''' 文字列をByte配列に変換する
    ''' </summary>
    ''' <param name="str">文字列</param>
    ''' <returns>変換後Byte配列</returns>
    Public Shared Function StrToByteArry(str As String) As Byte()
        Return System.Text.Encoding.GetEncoding(932).GetBytes(str)

    End Function

    ''' <summary>
    ''' 文字列を’長さ指定を考慮して”Byte配列に変換する
    ''' </summary>
    ''' <param name="str">文字列</param>
    '''  <param name="len">Byte配列長</param>
    ''' <param name="fix">文字列長に足りない場合or文字数が多い場合に指定バイトで補う(ex.&h30)</param>
    ''' <returns>変換後Byte配列</returns>
    Public Shared Function StrToFixedByteArry(str As String, Optional len As Integer = 0, Optional fix As Byte = 0) As Byte()
        Dim byText() As Byte
        Dim byReturn() As Byte

        ' A len of 0 returns the plain encoded bytes, with no padding or truncation.
        If len = 0 Then
            Return System.Text.Encoding.GetEncoding(932).GetBytes(str)
        Else
            byText = System.Text.Encoding.GetEncoding(932).GetBytes(str)
            ReDim byReturn(len - 1)
            ' Copies up to len bytes and fills the rest with fix; AB with len 4 and fix &H30 gives
            ' 41 42 30 30, while a longer string is cut to len bytes.
            For i As Integer = 0 To len - 1
                If i < byText.Length Then
                    byReturn(i) = byText(i)
                Else
                    byReturn(i) = fix
                End If
            Next
            Return byReturn
        End If

    End Function

    ''' <summary>
    ''' Byteデータの文字列を文字列に変換する
    ''' </summary>
    ''' <param name="bytesData">ByteArry配列のByte情報</param>
    ''' <returns></returns>
    Public Shared Function ByteArryToStr(ByRef bytesData() As Byte) As String
        Return System.Text.Encoding.GetEncoding(932).GetString(bytesData)

    End Function

    ''' <summary>
    ''' Byteデータの文字列を文字列に変換する(NULL文字がある場合はNULL文字以降を削除）
    ''' </summary>
    ''' <param name="bytesData">ByteArry配列のByte情報</param>
    ''' <returns></returns>
    Public Shared Function ByteArryToStrNullTrim(ByRef bytesData() As Byte) As String
        Dim strRes As String = ""
        Dim pos As Integer

        strRes = System.Text.Encoding.GetEncoding(932).GetString(bytesData)
        ' Cuts at the first NUL; a NUL at position 0 gives an empty string, and no NUL keeps the
        ' whole decoded text.
        pos = strRes.IndexOf(vbNullChar)
        If pos > 0 Then
            strRes = strRes.Substring(0, pos)
        ElseIf pos = 0 Then
            strRes = ""
        End If

        Return strRes

    End Function

End Class
End Namespace
