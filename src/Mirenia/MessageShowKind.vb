Namespace Mirenia
    ''' <summary>
    ''' BOX_OK through BOX_YESNO_N are 1 to 3. STATUSBAR jumps to 10.
    ''' </summary>
    Public Enum MessageShowKind As Byte
        'メッセージウィンドウを表示しない
        NONE = 0
        'メッセージウィンドウを表示[OK]ボタンのみ
        BOX_OK
        'メッセージウィンドウを表示[はい(Y)][いいえ(N)]ボタンのみ
        'DefaultButtonはY
        BOX_YESNO_Y
        'はい(Y)たいいえ(N)ボタンのみ
        'DefaultButtonはN
        BOX_YESNO_N

        'ステータスバー
        STATUSBAR = 10
    End Enum


End Namespace
