' Two system variants: STANDARD is 0 and so the default, TRK is 1.
Namespace Mirenia
    Public Enum SystemKindKind
        STANDARD
        '## 2013/02/16 追加(S) ------------------------
        TRK
        '## 2013/02/16 追加(E) ------------------------
    End Enum
End Namespace
