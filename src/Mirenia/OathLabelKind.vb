' NONE is 0, so an uninitialized OathLabelKind value reads as NONE.
Namespace Mirenia

    Public Enum OathLabelKind
        '未設定
        NONE
        '都度発行
        ONE_BY_ONE
        'インスタント発行
        REPRESENT
    End Enum

End Namespace
