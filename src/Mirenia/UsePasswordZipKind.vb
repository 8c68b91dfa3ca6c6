' Storage formats for saved data; MDB is 0 and therefore the default value.
Namespace Mirenia
    Public Enum UsePasswordZipKind
        'デフォルト数年前の保存形式[MDB]
        MDB
        'パスワードZip静的暗号化
        PasswordZip
        '動的暗号化
        Encryption
    End Enum
End Namespace
