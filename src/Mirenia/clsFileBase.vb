' Groups file helpers for the UI: open and save dialogs, Shift_JIS CSV reading and writing,
' free-space lookup for a drive, and a copy that can create the target folder and ask before
' overwriting. The methods share no state and can be called in any order. The CSV, disk and copy
' methods catch exceptions inside their Try blocks, report them through Debug.Fail and turn them
' into a return value (False or -1). Rows written by WriteCSV come back from ReadCsv as the same
' fields as long as no field holds a comma or line break and no row starts with #.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Runtime.CompilerServices
Imports System.Text

Namespace Mirenia
Public Class clsFileBase

    Private Const MAX_PATH As Integer = 260

#Region "ファイルダイアログ"
    ''' <summary>
    ''' ファイルを開く共通ダイアログを表示する
    ''' </summary>
    ''' <param name="filename">選択されたファイル名(out)</param>
    ''' <param name="filter">フィルダー文字列</param>
    ''' <returns>True(ファイル選択された) False(キャンセル)</returns>
    ''' <remarks></remarks>
    Public Function OpenFileDlg(ByRef filename As String, ByVal filter As String, Optional ByVal inidir As String = "") As Boolean
        ' filename is both the name shown when the dialog opens and the result; it is overwritten
        ' only on OK, so after Cancel the caller still holds the value it passed in.
        Dim ret As Boolean = False

        Dim dlg As New OpenFileDialog()

        dlg.FileName = filename                         ' 開始時の表示ファイル

        ' An empty inidir falls back to the process's current working directory.
        If inidir <> "" Then
            dlg.InitialDirectory = inidir               ' 開始時の表示ディレクトリを指定
        Else
            dlg.InitialDirectory = Directory.GetCurrentDirectory()      ' 開始時の表示ディレクトリを指定
        End If

        dlg.Filter = filter                                             ' フィルタ
        dlg.FilterIndex = 0                                             ' フィルタの検索インデックス
        dlg.Title = "開くファイルを選択してください"                   ' ダイアログのタイトル
        ' Restoring the directory on close keeps the user's browsing from changing the working
        ' directory, which later dialogs fall back to and relative paths resolve against.
        dlg.RestoreDirectory = True                                     ' ダイアログを閉じる前に現在のディレクトリを復元する

        ' ShowDialog blocks until the user closes the dialog; any result other than OK, including
        ' closing the window, counts as cancel.
        If dlg.ShowDialog() = DialogResult.OK Then
            filename = dlg.FileName
            ret = True
        End If

        Return ret
    End Function

    ''' <summary>
    ''' 名前を付けて保存共通ダイアログを表示する
    ''' </summary>
    ''' <param name="filename">選択されたファイル名(out)</param>
    ''' <returns>True(ファイル選択された) False(キャンセル)</returns>
    ''' <remarks></remarks>
    Public Function SaveAsDlg(ByRef filename As String, ByVal filter As String, Optional ByVal inidir As String = "") As Boolean
        ' Same contract as OpenFileDlg. The only differences are the dialog type and the title.
        Dim ret As Boolean = False

        Dim dlg As New SaveFileDialog()

        dlg.FileName = filename                         ' 開始時の表示ファイル

        If inidir <> "" Then
            dlg.InitialDirectory = inidir               ' 開始時の表示ディレクトリを指定
        Else
            dlg.InitialDirectory = Directory.GetCurrentDirectory()      ' 開始時の表示ディレクトリを指定
        End If


        dlg.Filter = filter                             ' フィルタ
        dlg.FilterIndex = 0                             ' フィルタの検索インデックス

        dlg.Title = "保存先のファイルを選択してください"   ' ダイアログのタイトル

        dlg.RestoreDirectory = True                         ' ダイアログを閉じる前に現在のディレクトリを復元する

        If dlg.ShowDialog() = DialogResult.OK Then
            filename = dlg.FileName
            ret = True
        End If

        Return ret
    End Function

#End Region

#Region "CSVファイル"
    ''' <summary>
    ''' CSVファイルの読み込み
    ''' </summary>
    ''' <param name="fullpath"></param> ファイルフルパス
    ''' <param name="csvrecord"></param> CSV文字列(カンマ分割された配列, out)
    ''' <returns>True(OK) False(NG)</returns>
    ''' <remarks></remarks>
    Public Function ReadCsv(fullpath As String, ByRef csvrecord As List(Of String())) As Boolean
        ' Returns True with an empty list when the file does not exist. Returns False when reading
        ' fails, and also when the file exists but holds no data rows, because ret is reset to
        ' False below and set to True only when a row is added.
        Dim ret As Boolean = True

        Dim sjisEnc As Encoding
        Dim fs As System.IO.FileStream
        Dim sr As System.IO.StreamReader
        Dim filedata As String = ""

        ' The caller's list is emptied first, so on any failure it holds nothing, or only the rows
        ' parsed before the error.
        csvrecord.Clear()

        'ファイルがない場合は正常終了とする
        If Not System.IO.File.Exists(fullpath) Then
            Return True
        End If

        '１行(1レコード)ずつ読み込む
        Dim strs() As String

        'ファイル読み込み
        If ret Then
            Try
                sjisEnc = System.Text.Encoding.GetEncoding("Shift_JIS")
                ' ファイルを開く
                fs = New System.IO.FileStream(fullpath, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.ReadWrite)
                sr = New System.IO.StreamReader(fs, sjisEnc)
                'ファイルを最後まで読み取る
                filedata = sr.ReadToEnd()
                'ファイルを閉じる
                sr.Close()
                sr.Dispose()
                fs.Close()

            Catch ex As Exception
                Debug.Fail(ex.Message)
                ret = False
            End Try
        End If


        If ret Then
            Try
                ret = False
                ' \n,\r を \n に統一する
                filedata = filedata.Replace(ControlChars.Cr, ControlChars.Lf)
                filedata = filedata.Replace(vbLf & vbLf, vbLf)
                strs = filedata.Split(ControlChars.Lf)

                Dim metrix() As String

                For Each smr As String In strs
                    If smr.Trim.Length() > 0 Then
                        ' A line is a comment only when # is its very first character; the check
                        ' runs on the untrimmed line, so " #x" is still read as data.
                        If smr.Substring(0, 1) <> "#" Then
                            ' Splits on every comma with no quote handling, so a quoted field that
                            ' contains a comma becomes two entries.
                            metrix = smr.Split(","c)
                            If metrix.Count() > 0 Then
                                csvrecord.Add(metrix)
                                ret = True
                            End If
                        End If

                    End If
                Next
            Catch ex As Exception
                Debug.Fail((ex.Message))
            End Try
        End If

        Return ret
    End Function

    ''' <summary>
    ''' CSVファイルを書き込む
    ''' </summary>
    ''' <param name="fullpath"></param> ファイルフルパス
    ''' <param name="csvrecord"></param> CSV文字列(縦横)
    ''' <returns>True(OK) False(NG)</returns>
    ''' <remarks></remarks>
    Public Function WriteCSV(fullpath As String, ByRef csvrecord As List(Of String())) As Boolean
        ' ret starts as False. A non-empty list whose rows are all zero-length arrays writes
        ' nothing and returns False.
        Dim ret As Boolean
        Dim sjisEnc As Encoding
        Dim sw As StreamWriter = Nothing
        Dim writetext As String

        Try
            'ファイルへの書き込み
            sjisEnc = System.Text.Encoding.GetEncoding("Shift_JIS")
            ' False means any existing file is replaced rather than appended to.
            sw = New StreamWriter(fullpath, False, sjisEnc)

            If csvrecord.Count > 0 Then
                For Each rec As String() In csvrecord
                    If (rec.Count > 0) Then
                        ' Fields are joined without quoting and each row ends in CRLF, which
                        ' ReadCsv's newline handling accepts.
                        writetext = String.Join(",", rec)
                        writetext = writetext + vbCrLf
                        sw.Write(writetext)
                        ret = True
                    End If
                Next
            Else
                ' An empty list still creates or truncates the file, and counts as success.
                sw.Write("")
                ret = True
            End If
        Catch ex As Exception
            Debug.Fail(ex.Message)
            ret = False
        Finally
            ' Runs on both success and failure, so the file handle is released even when a write
            ' throws.
            If sw IsNot Nothing Then
                sw.Close()
                sw.Dispose()
            End If
        End Try

        Return ret
    End Function
#End Region

#Region "ディスク"

    ''' <summary>
    ''' Returns the drive's total free bytes from DriveInfo.TotalFreeSpace, or -1 when the drive
    ''' name is invalid or the query fails.
    ''' </summary>
    Public Function GetDiskFreeSpace(drv As String) As Long

        Dim fsize As Long

        Try

            Dim di As New System.IO.DriveInfo(drv)
            fsize = di.TotalFreeSpace

        Catch ex As Exception
            Debug.Fail(ex.Message)
            fsize = -1
        End Try


        Return fsize

    End Function


#End Region

    ''' <summary>
    ''' Returns 1 when the file was copied, 0 when the user declined to overwrite, and -1 when any
    ''' step throws.
    ''' </summary>
    Public Function FileCopy(src As String, dst As String, create As Boolean, chk As Boolean) As Integer

        Dim ret As Integer = 0
        Dim msgret As DialogResult
        Dim bCopy As Boolean = True

        Try

            'フォルダなかったら作る
            If (create) Then
                ' CreateDirectory also builds any missing parent folders, so a deep target path
                ' needs only this one call.
                Dim dir As String = IO.Path.GetDirectoryName(dst)
                If Not IO.Directory.Exists(dir) Then
                    IO.Directory.CreateDirectory(dir)
                End If
            End If

            '同名ファイルがあったら上書きするか選択
            If (chk) Then
                If (File.Exists(dst)) Then
                    '上書きするかどうか
                    msgret = MessageBox.Show(dst & "は既に存在します。上書きしてもよろしいですか？", "確認", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
                    If (msgret <> DialogResult.Yes) Then
                        bCopy = False
                    End If
                End If
            End If

            'フォルダ作る、上書きチェック後にコピー実行
            If (bCopy) Then
                ' Overwrite is passed as True because the user has already agreed, or, when chk is
                ' False, an existing file is meant to be replaced silently.
                System.IO.File.Copy(src, dst, True)
                ret = 1
            Else
                ret = 0
            End If

        Catch ex As Exception
            Debug.Fail(ex.Message)
            ret = -1
        End Try

        Return ret
    End Function


End Class
End Namespace
