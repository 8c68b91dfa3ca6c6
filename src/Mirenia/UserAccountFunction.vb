' Screen access settings; ALL is 0, so an unset value equals ALL.
Namespace Mirenia
    Public Enum UserAccountFunction
        '全て
        ALL = 0
        '検索画面にのみアクセス可能
        検索 = 1
        '受付画面にのみアクセス可能
        受付 = 2
        '取消画面にのみアクセス可能
        取消 = 3
    End Enum
End Namespace
