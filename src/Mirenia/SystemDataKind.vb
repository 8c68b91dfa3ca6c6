' Data-kind codes use explicit, non-contiguous values (0, 2, 3, 4, 5, 8), so any stored or
' compared number must match one exactly.
Namespace Mirenia
    Public Enum SystemDataKind As Integer
        一般 = 0
        農業委員会 = 2
#If True Then   '## 2013/02/05 追加 --------------------------------------------------
        海区 = 3
#End If         '## 2013/02/05 これまで ----------------------------------------------
        財産区 = 4
        土地改良区 = 5
        署名簿 = 8
    End Enum
End Namespace
