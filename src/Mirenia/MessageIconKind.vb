Namespace Mirenia
    ''' <summary>
    ''' Underlying type is Byte, so CUSTOM is 255 and the SYS_ members are 1 to 4.
    ''' </summary>
    Public Enum MessageIconKind As Byte
        'アイコン無
        NONE = 0
        'アイコン[ⓘ]
        SYS_INFORMATION
        'アイコン[!]
        SYS_WARNING
        'アイコン[X]
        SYS_ERROR
        'アイコン[?]
        SYS_QUESTION

        'アイコン有り：要更新
        CUSTOM = Byte.MaxValue
    End Enum
End Namespace
