Namespace Mirenia
Public Class clsMain

    ''' <summary>
    ''' Initialises, runs the Login screen until it closes, then ends. Login and AppEnd run only
    ''' when AppInit succeeded, since only then does this instance hold g_AppMutex.
    ''' </summary>
    Public Shared Sub Main()

        Application.EnableVisualStyles()

        Dim ret As Boolean

        ret = AppInit()
        If ret Then
            Application.Run(New Login())
            ret = AppEnd()
        End If

    End Sub

    Public Shared Function AppInit() As Boolean

        Dim ret As Boolean = True

        'グローバル初期化
        clsGlobal.GlobalInit()

        'デフォルト設定
        If (ret) Then
            'ログ
            clsOpeLog.DefaultSetting()
            ' DefaultSetting must come before the first PutLog, since it turns logging on and sets
            ' the output folder.
            clsOpeLog.PutLog(clsOpeLog.LOGTYP.INF, "☆☆☆" & clsGlobal.g_VerInfo.Comments & "起動☆☆☆")

            'エラー定義ファイル
            ret = clsGlobal.g_ErrMng.ReadErrorCsv()
            clsOpeLog.PutLog(clsOpeLog.LOGTYP.INF, "エラー定義ファイルリード(" & ret.ToString() & ")")
            ' A failed error-definition read is logged and shown to the user, and False is
            ' returned.
            If Not ret Then
                clsGlobal.ErrDlg(clsOpeLog.LOGTYP.ERR, "エラー定義ファイルが読み込めません。")
            End If
        End If

        '多重起動チェック（取得できたときだけAppEndが開放する）
        If ret Then
            ret = clsGlobal.g_AppMutex.WaitOne(0, False)
            If Not ret Then
                clsOpeLog.PutLog(clsOpeLog.LOGTYP.WAN, "多重起動のため終了します。")
            End If
        End If

        Return ret

    End Function

    Public Shared Function AppEnd() As Boolean

        '戻り値
        Dim ret As Boolean = False

        clsOpeLog.PutLog(clsOpeLog.LOGTYP.INF, "★★★" & clsGlobal.g_VerInfo.Comments & "終了★★★")

        'Mutexを開放する
        clsGlobal.g_AppMutex.ReleaseMutex()

        Return ret

    End Function

    Public Shared Sub Ban7IfTest()

    End Sub


End Class
End Namespace
