' Values start at 1, so a default-initialized SexKind value (0) matches no member.
Namespace Mirenia
    Public Enum SexKind
        男 = 1
        女 = 2
    End Enum
End Namespace
