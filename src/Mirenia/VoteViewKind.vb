Namespace Mirenia
    '投票実績の表示タイプ
    Public Enum VoteViewKind
        投票率
        投票数
    End Enum
End Namespace
