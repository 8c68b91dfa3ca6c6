Namespace Mirenia
    ''' <summary>
    ''' 対応を行う事のできる端末を制限を掛けるか確認する為の定数
    ''' </summary>
    Public Enum TerminalModeKind
        ''' <summary>
        ''' サーバーでの設定を使用
        ''' </summary>
        SERVER = 0
        ''' <summary>
        ''' 使用する端末を指定する
        ''' </summary>
        SPECIFIC
    End Enum
End Namespace
