' Kinds of system or session names, numbered from COMPUTER = 0 to RemoteApp = 4.
Namespace Mirenia
    Public Enum SystemNameKindKind
        COMPUTER
        LOGONUSER
        LOGONDOMAIN
        SYSTEMID
        'リモートアプリケーションかを調整
        RemoteApp
    End Enum
End Namespace
