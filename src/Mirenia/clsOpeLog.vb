' Appends timestamped lines to one Shift_JIS CSV file per day and keeps the newest KeepCnt files.
' DefaultSetting must be called before logging is wanted: until then m_Enabled is 0, so PutLog
' returns True without writing. PutLog deletes old files the first time it writes on a new
' calendar day, including the first write after startup, because m_PrevDateTime starts far in the
' past. All state is shared, so the settings apply to every caller in the process.
Imports System.IO
Imports System.Text

Namespace Mirenia
Public Class clsOpeLog

    Public Enum LOGTYP
        INF
        OPE
        WAN
        ERR
    End Enum

    '/// 操作ログON/OFF
    Private Shared m_Enabled As Integer

    '/// 操作ログ出力先
    Private Shared m_OutputDir As String

    '/// 操作ログ保存数(日数)
    Private Shared m_KeepCnt As Integer

    '/// 操作ログ日付(初期化、日付が変わったらログファイルを削除するため)
    Private Shared m_PrevDateTime As DateTime

    ''' <summary>
    ''' デフォルト設定
    ''' </summary>
    Public Shared Sub DefaultSetting()
        m_Enabled = 1
        m_OutputDir = Path.Combine(Application.StartupPath, "OPELOG")
        m_KeepCnt = 31
        ' A past sentinel date, so the first PutLog sees a date change and prunes old files.
        m_PrevDateTime = New DateTime(2000, 1, 1, 0, 0, 0)
    End Sub

    ''' <summary>
    ''' ON/OFF
    ''' </summary>
    ''' <value>ON：１,OFF：０</value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Property Enabled() As Integer
        Get
            Return m_Enabled
        End Get
        Set(value As Integer)
            m_Enabled = value
        End Set
    End Property

    ''' <summary>
    ''' ログファイル出力先
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Property OutputDir() As String
        Get
            Return m_OutputDir
        End Get
        Set(value As String)
            m_OutputDir = value
        End Set
    End Property

    ''' <summary>
    ''' ログ保存期間(日数)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Property KeepCnt() As Integer
        Get
            Return m_KeepCnt
        End Get
        Set(value As Integer)
            m_KeepCnt = value
        End Set
    End Property

    ''' <summary>
    ''' ログ出力
    ''' </summary>
    ''' <param name="typ"></param>ログ種類(INF, OPE, WAN, ERR)
    ''' <param name="logmsg"></param>出力するログメッセージ
    ''' <returns>True(書き込み成功) False（書き込み失敗）</returns>
    ''' <remarks></remarks>
    Public Shared Function PutLog(typ As LOGTYP, logmsg As String) As Boolean

        Dim ret As Boolean = False

        ' Only 0 turns logging off, and any other value leaves it on. When off, the method returns
        ' True, so callers see success.
        If (Enabled = 0) Then
            Return True
        End If

        'ログファイル名
        Dim nowdt As DateTime = DateTime.Now
        Dim FileName As String
        ' The name has the form LOGyyyyMMdd.csv. The fixed-width date makes alphabetical order
        ' match date order, which DeleteOldLogFiles relies on when it sorts.
        FileName = "LOG" & nowdt.ToString("yyyyMMdd") & ".csv"
        Dim wrtfile As String = Path.Combine(m_OutputDir, FileName)

        'ログ内容（日時,区分,ログメッセージ）
        Dim textLine As String = ""
        ' Each line reads date,time,type,message. The message is not escaped, so any commas in it
        ' add extra fields.
        textLine = textLine & nowdt.ToString("yyyy/MM/dd") & ","
        textLine = textLine & nowdt.ToString("HH:mm:ss") & ","

        Select Case (typ)
            Case LOGTYP.INF
                textLine = textLine & "INF"
            Case LOGTYP.OPE
                textLine = textLine & "OPE"
            Case LOGTYP.WAN
                textLine = textLine & "WAN"
            Case LOGTYP.ERR
                textLine = textLine & "ERR"
        End Select
        textLine = textLine & ","
        textLine = textLine & logmsg
        textLine = textLine & vbCrLf

        Dim sjisEnc As Encoding
        Dim sw As StreamWriter = Nothing
        Try
            'ディレクトリ
            If (Directory.Exists(m_OutputDir) = False) Then
                Directory.CreateDirectory(m_OutputDir)
            End If

            'ファイルへの書き込み
            sjisEnc = System.Text.Encoding.GetEncoding("Shift_JIS")
            ' True opens the file for appending, so every call adds one line to that day's file.
            sw = New StreamWriter(wrtfile, True, sjisEnc)
            sw.Write(textLine)
            ret = True
        Catch ex As Exception
            Debug.Fail(ex.Message)
            ret = False
        Finally
            If sw IsNot Nothing Then
                sw.Close()
                sw.Dispose()
            End If
        End Try

        '日付が変わった時に古いログファイル削除
        If (m_PrevDateTime.Year <> nowdt.Year) Or (m_PrevDateTime.Month <> nowdt.Month) Or (m_PrevDateTime.Day <> nowdt.Day) Then
            clsOpeLog.DeleteOldLogFiles(nowdt)
        End If
        m_PrevDateTime = nowdt

        Return ret

    End Function

    ''' <summary>
    ''' 古いログファイル削除
    ''' </summary>
    ''' <param name="dt"></param>現在の日付
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function DeleteOldLogFiles(dt As DateTime) As Boolean
        ' KeepCnt limits the number of files, not a span of days, so days with no logging do not
        ' use up the limit. For example, with 35 files and KeepCnt 31, the loop deletes indices 0
        ' to 3, which are the four oldest.
        Dim ret As Boolean = True

        Dim files As String()
        ' ファイルの数が保存期間を超えていないか調べる
        files = Directory.GetFiles(m_OutputDir, "LOG*.csv")
        If (files IsNot Nothing) Then
            If (files.Count > m_KeepCnt) Then
                ' ファイルの数が保存期間を超えていたら古いファイルを削除する
                Array.Sort(Of String)(files)
                For n As Integer = 0 To files.Count - m_KeepCnt - 1 Step 1
                    ' Each delete is caught separately, so one locked file does not stop the rest
                    ' from being removed; ret becomes False if any delete fails.
                    Try
                        File.Delete(files(n))
                    Catch ex As Exception
                        Debug.Fail(ex.Message)
                        ret = False
                    End Try
                Next
            End If
        End If

        Return ret

    End Function


End Class
End Namespace
