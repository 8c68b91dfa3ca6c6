Namespace Mirenia
    '投票率の表示タイプ
    Public Enum RateShowKind
        '表示しない
        NONE
        '個人のみの数
        INDIVIDUAL
        '列挙人名簿から除外された人以外
        EXCLUSION
    End Enum
End Namespace
