' Sound choices where CUSTOM is Byte.MaxValue, stored as 255 in this Integer enum.
Namespace Mirenia
    Public Enum SoundKind
        NONE
        CONSOLE_BEEP
        SYSTEM_BEEP = 10
        ''' <summary>
        ''' Numbering continues from SYSTEM_BEEP = 10, so these members are 11 through 14.
        ''' </summary>
        SYSTEM_EXCLAMATION
        SYSTEM_ASTERISK
        SYSTEM_HAND
        SYSTEM_QUESTION
        CUSTOM = Byte.MaxValue
    End Enum
End Namespace
