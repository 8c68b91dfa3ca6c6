' Holds application-wide shared state: the single-instance mutex, the error manager, the version
' info, ini file names and fixed label tables. It also provides message-box helpers that write the
' message and the button the user pressed to the operation log through clsOpeLog. GlobalInit must
' run before g_VerInfo is read, because the field is Nothing until then. Each dialog helper writes
' the message to the log before showing it and writes the click after the box closes, so the log
' shows both even when the caller ignores the result.
Namespace Mirenia
Public Class clsGlobal

    '/// 多重起動チェック用Mutex
    Public Shared g_AppMutex As New System.Threading.Mutex(False, "BA-7N")

    '/// エラー管理クラス
    Public Shared g_ErrMng As New clsError

    '/// アプリバージョン
    Public Shared g_VerInfo As System.Diagnostics.FileVersionInfo

    ''' <summary>
    ''' Only the file name is stored here; callers decide which folder it is combined with.
    ''' </summary>
    Public Shared g_FuncSetFileName As String = "FuncSetting.ini" ' 機能設定ファイル名
    Public Shared g_ServiceInfoFileName As String = "ServiceInfo.ini" ' サービス状態名

    Public Shared Sub GlobalInit()

        ' Reads the version resource of the running executable's file on disk.
        g_VerInfo = System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location)

    End Sub

    ''' <summary>
    ''' エラーダイアログ表示(OK ボタンのみ)
    ''' </summary>
    ''' <param name="typ">ログタイプ</param>
    ''' <param name="msg">表示メッセージ</param>
    Public Shared Sub ErrDlg(typ As clsOpeLog.LOGTYP, msg As String)

        'ログを残す
        clsOpeLog.PutLog(typ, msg)

        ' Only ERR and WAN show a box. For INF or OPE nothing is shown, but the OK click below is
        ' still logged.
        If typ = clsOpeLog.LOGTYP.ERR Then
            MessageBox.Show(msg, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)

        ElseIf typ = clsOpeLog.LOGTYP.WAN Then
            MessageBox.Show(msg, "警告", MessageBoxButtons.OK, MessageBoxIcon.Warning)

        End If

        clsOpeLog.PutLog(clsOpeLog.LOGTYP.OPE, "【OK】クリック")

    End Sub

    Public Shared Function ErrDlg2(typ As clsOpeLog.LOGTYP, msg As String) As DialogResult

        ' For a type other than ERR or WAN no box is shown and ret stays DialogResult.None, which
        ' is returned and logged as a "No" click.
        Dim ret As DialogResult
        Dim msgtext As String = ""

        'ログを残す
        clsOpeLog.PutLog(typ, msg)

        If typ = clsOpeLog.LOGTYP.ERR Then
            ' Unlike the WAN branch, the error box names Button1 as the default, so Enter answers
            ' Yes.
            ret = MessageBox.Show(msg, "エラー", MessageBoxButtons.YesNo, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)

        ElseIf typ = clsOpeLog.LOGTYP.WAN Then
            ret = MessageBox.Show(msg, "警告", MessageBoxButtons.YesNo, MessageBoxIcon.Warning)

        End If

        If (ret = DialogResult.Yes) Then
            msgtext = "【はい】クリック"
        Else
            msgtext = "【いいえ】クリック"
        End If

        clsOpeLog.PutLog(clsOpeLog.LOGTYP.OPE, msgtext)

        Return ret
    End Function
    ''' <summary>
    ''' 情報ダイアログ表示(OK ボタンのみ)
    ''' </summary>
    ''' <param name="msg">表示メッセージ</param>
    Public Shared Sub ConfDlg(msg As String)

        'ログを残す
        clsOpeLog.PutLog(clsOpeLog.LOGTYP.INF, msg)

        'メッセージボックス
        MessageBox.Show(msg, "確認", MessageBoxButtons.OK, MessageBoxIcon.Information)

        'ログを残す
        clsOpeLog.PutLog(clsOpeLog.LOGTYP.OPE, "【OK】クリック")

    End Sub

    ''' <summary>
    ''' 情報ダイアログ表示(OK-Cancel ボタン)
    ''' </summary>
    ''' <param name="msg">表示メッセージ</param>
    Public Shared Function OkCancelDlg(msg As String) As DialogResult

        Dim ret As DialogResult
        Dim msgtext = ""

        'ログを残す
        clsOpeLog.PutLog(clsOpeLog.LOGTYP.INF, msg)

        'メッセージボックス
        ret = MessageBox.Show(msg, "確認", MessageBoxButtons.OKCancel, MessageBoxIcon.Question)

        ' Cancel covers both the Cancel button and closing the box with Esc or the title-bar
        ' button.
        If (ret = DialogResult.OK) Then
            msgtext = "【OK】クリック"
        Else
            msgtext = "【キャンセル】クリック"
        End If

        'ログを残す
        clsOpeLog.PutLog(clsOpeLog.LOGTYP.OPE, msgtext)

        Return ret

    End Function

    ''' <summary>
    ''' 情報ダイアログ表示(Yes-No ボタン)
    ''' </summary>
    ''' <param name="msg">表示メッセージ</param>
    Public Shared Function YseNoDlg(msg As String) As DialogResult

        Dim ret As DialogResult
        Dim msgtext = ""

        'ログを残す
        clsOpeLog.PutLog(clsOpeLog.LOGTYP.INF, msg)

        'メッセージボックス
        ret = MessageBox.Show(msg, "確認", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
        ' Any result other than Yes is logged as a "No" click.
        If (ret = DialogResult.Yes) Then
            msgtext = "【はい】クリック"
        Else
            msgtext = "【いいえ】クリック"
        End If

        'ログを残す
        clsOpeLog.PutLog(clsOpeLog.LOGTYP.OPE, msgtext)

        Return ret
    End Function

    Public Shared ReadOnly g_StandAlone As Boolean = False
    Public Shared ReadOnly g_BcrTest As Boolean = True

    Public Shared ReadOnly g_BcrTerminateCode As Integer = 13
    Public Shared ReadOnly g_BarCodeNum As Object = 18
    ''' <summary>
    ''' Sixteen entries ordered prefecture kind first (都, 道, 府, 県), with the municipality kind (区,
    ''' 市, 町, 村) varying fastest, so index = prefecture * 4 + municipality; for example 県／市 is 3 * 4
    ''' + 1 = 13.
    ''' </summary>
    Public Shared ReadOnly g_VoteArea() As String = {"都／区", "都／市", "都／町", "都／村", "道／区", "道／市", "道／町", "道／村", "府／区", "府／市", "府／町", "府／村", "県／区", "県／市", "県／町", "県／村"}
    Public Shared ReadOnly g_VoteType() As String = {"衆議院（小選挙区）", "最高裁国民審査", "参議院（選挙区）", "参議院（比例代表）", "知事選挙", "都道府県議会選挙", "区・市・町・村長選挙", "区・市・町・村議会選挙", "衆議院（比例代表）", "住民投票", "国民投票", "音声なし", "投票用紙交付機"}
    ''' <summary>
    ''' Parallel to g_VoteType, with the same 13 entries at the same indices but shorter municipal
    ''' labels. Indices 5 and 7 both read 議会選挙, so a lookup by label cannot tell them apart.
    ''' </summary>
    Public Shared ReadOnly g_VoteType2() As String = {"衆議院（小選挙区）", "最高裁国民審査", "参議院（選挙区）", "参議院（比例代表）", "知事選挙", "議会選挙", "長選挙", "議会選挙", "衆議院（比例代表）", "住民投票", "国民投票", "音声なし", "投票用紙交付機"}

End Class
End Namespace
