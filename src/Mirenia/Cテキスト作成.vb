' Writes text files line by line, including CSV rows. Open creates an appending StreamWriter in
' the chosen encoding, the output methods write through it, and Close releases it. A CSV row is
' built by quoting each element where needed and joining with commas, then written as one line.
' Failures return False with the message in エラー内容, and write failures also keep the exception in
' ex.
Option Explicit On
Option Compare Binary

Imports System.Text
Imports System.IO

Namespace Mirenia
Public Class Cテキスト作成
    Inherits Cテキストベース

    ''' <summary>
    ''' Nothing until Open succeeds and again after Close.
    ''' </summary>
    Private mswテキストファイル As StreamWriter

    Private mFilePath As String

    ''' <summary>
    ''' Appends to an existing file or creates it. The path is recorded before the attempt, so
    ''' FilePath is set even when opening fails.
    ''' </summary>
    Friend Overrides Function Open(ByVal strFileName As String, Optional ByVal enmEncoding As Cテキストベース.EncodingEnum = EncodingEnum.ShiftJis) As Boolean
        Dim blnReturn As Boolean

        Debug.WriteLine("Open:" & strFileName)
        mFilePath = strFileName

        blnReturn = True
        Try
            mswテキストファイル = New StreamWriter(strFileName, True, GetEncoding(enmEncoding))
        Catch ex As Exception
            blnReturn = False
            mstrエラー内容 = ex.Message
        End Try

        Return blnReturn
    End Function

    Friend Overrides Function Read(ByRef str項目別データ() As String, ByRef blnEOF As Boolean) As Boolean
        '書き込み専用のため読み込みは行わない
    End Function

    ''' <summary>
    ''' After the first call the writer is Nothing, so later calls do nothing.
    ''' </summary>
    Friend Overrides Sub Close()
        If mswテキストファイル IsNot Nothing Then
            mswテキストファイル.Close()
            mswテキストファイル = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Does not flush, so the row may stay buffered until Close or a later flushing write.
    ''' </summary>
    Friend Function テキスト１行出力ＣＳＶ形式(ByRef str文字列配列() As String, Optional ByVal bln改行付加 As Boolean = True) As Boolean
        Dim blnReturn As Boolean
        Dim str行文字列 As String = ""

        blnReturn = True
        str行文字列 = テキスト１行ＣＳＶ形式編集(str文字列配列)
        blnReturn = テキスト１行出力(str行文字列, bln改行付加, False)

        Return blnReturn

    End Function

    ''' <summary>
    ''' {"a", "b,c"} becomes a,"b,c". An empty array has upper bound -1, so the loop never runs and
    ''' the result is "".
    ''' </summary>
    Friend Function テキスト１行ＣＳＶ形式編集(ByRef str文字列配列() As String) As String
        Dim blnReturn As Boolean
        Dim sb As New StringBuilder

        blnReturn = True

        For i As Integer = 0 To str文字列配列.GetUpperBound(0)
            sb.Append(文字列置き換え(str文字列配列(i)))
            If i < str文字列配列.GetUpperBound(0) Then
                sb.Append(",")
            End If
        Next
        Return sb.ToString
    End Function

    ''' <summary>
    ''' Doubles embedded quotes and wraps the field in quotes when it contains a quote, a comma or a line break,
    ''' e.g. 5"x becomes "5""x". A Nothing element throws here, outside any Try.
    ''' </summary>
    Private Function 文字列置き換え(ByVal str文字列 As String) As String
        Dim str行文字列 As String = ""

        str行文字列 = str文字列.Replace("""", """""")

        If str行文字列.IndexOf("""") >= 0 OrElse str行文字列.IndexOf(",") >= 0 OrElse str行文字列.IndexOf(vbCr) >= 0 OrElse str行文字列.IndexOf(vbLf) >= 0 Then
            str行文字列 = """" & str行文字列 & """"
        End If

        Return (str行文字列)

    End Function

    ''' <summary>
    ''' Without blnFlush the text waits in the writer's buffer. Before Open the writer is Nothing,
    ''' and the Try turns that into a False result.
    ''' </summary>
    Friend Function テキスト１行出力(ByVal str文字列 As String, Optional ByVal bln改行付加 As Boolean = True, Optional ByVal blnFlush As Boolean = False) As Boolean
        Dim blnReturn As Boolean

        blnReturn = True
        Try
            If bln改行付加 Then
                str文字列 &= vbCrLf
            End If
            mswテキストファイル.Write(str文字列)
            If blnFlush Then mswテキストファイル.Flush()
        Catch ex As Exception
            blnReturn = False
            mstrエラー内容 = ex.Message
            mEx = ex
        End Try

        Return blnReturn
    End Function

    ''' <summary>
    ''' Path given to the last Open call.
    ''' </summary>
    Friend ReadOnly Property FilePath As String
        Get
            Return mFilePath
        End Get
    End Property


End Class
End Namespace
