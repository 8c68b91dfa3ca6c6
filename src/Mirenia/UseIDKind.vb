' NONE is -1, so a default value of 0 is SELECTALL, not NONE.
Namespace Mirenia
    Public Enum UseIDKind
        NONE = -1
        SELECTALL = 0
        ALWAYS = 1
    End Enum
End Namespace
