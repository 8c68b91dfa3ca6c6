' NONE is -1, so a default of 0 is COUNTING, and CONSTITUENCY is 1.
Namespace Mirenia
    Public Enum WayOfNoElectionKind
        NONE = -1
        COUNTING
        CONSTITUENCY
    End Enum
End Namespace
