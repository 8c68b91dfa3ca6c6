' Shows an error dialog for an integer error code: on load, the code is logged, its message and
' description are fetched from the global error manager, and all three are shown. A second button
' lets the user turn off the external device link for the session after confirming.
Namespace Mirenia
Public Class frmError
    ''' <summary>エラーコード（１バイト）</summary>
    Public m_Code As Integer

    Private Sub frmError_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        'フォームタイトル
        Me.Text = clsGlobal.g_VerInfo.Comments & " " & "エラーダイアログ"

        'ログに出力する
        clsOpeLog.PutLog(clsOpeLog.LOGTYP.OPE, Me.Text & "(" & m_Code.ToString("X4") & ")" & "フォームロード")

        'エラーコードよりメッセージを取得する
        Dim outMsg As String = ""
        Dim outDiscreption As String = ""
        clsGlobal.g_ErrMng.GetErrorMsg(m_Code, outMsg, outDiscreption)

        ' The code is shown as four hex digits; for example, 26 is shown as 001A.
        lblCode.Text = m_Code.ToString("X4")
        lblMsg.Text = outMsg
        lblDiscreption.Text = outDiscreption

    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Dim objBtn As Button = DirectCast(sender, Button)

        'ログに出力する
        clsOpeLog.PutLog(clsOpeLog.LOGTYP.OPE, objBtn.Text & "ボタンクリック")

        Me.Close()
    End Sub '==========================================================================================

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ' The button does nothing unless the link is currently on.
        If AppGlobal.Terminal.BA7NCooperation Then
            ' The dialog is hidden while the question box is open, and shown again if the user
            ' declines.
            Hide()

            Dim m As String = "一時的に交付機連携機能を無効にしますか？↓改めて交付機連携機能を有効にする場合は↓システムの再起動をしてください"
            If Me.ShowQuestionBox(Me, m, True, MessageIconKind.SYS_QUESTION, True) Then
                ' The interface close result is kept only for the log entry below.
                Dim inRet As Integer = New clsBa7nIf().IfClose()

                ' The flag is cleared and the settings are refreshed; the text shown to the user
                ' asks for a restart to turn the link back on.
                AppGlobal.Terminal.BA7NCooperation = False

                '設定リフレッシュ
                AppGlobal.Terminal.RefreshSetting()

                'ログに出力する
                clsOpeLog.PutLog(clsOpeLog.LOGTYP.INF, "BA-7N USB I/Fクローズ処理=" & inRet.ToString())

                Me.Close()
            Else
                Show()
            End If
        End If
    End Sub

End Class
End Namespace
