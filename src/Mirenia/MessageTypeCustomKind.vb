Namespace Mirenia
    'CustomMessageに特化したタイプ
    Public Enum MessageTypeCustomKind As Byte
        'メッセージタイプ以前から有るタイプのCustomMessage
        GENERAL
        'メッセージタイプ：期日前に特化した
        CUSTOM_期日前
        'メッセージタイプ：当日に特化した
        CUSTOM_当日
        'メッセージタイプ：返戻に特化した
        CUSTOM_返戻
        'メッセージタイプ：不在投票に特化した
        CUSTOM_不在
    End Enum
End Namespace
