' Carries one progress report for an encryption or decryption run: the event type, the encrypted
' and decrypted file names, the total and processed byte counts, and a Cancel field a handler can
' set.
Option Explicit On
Option Strict On

Namespace Mirenia
    Public Class EncryptProgressEventArgs
        Public EventType As EncriptionProgressEventType         'イベント種別
        Public EncryptedFile As String                          '暗号化ファイル名
        Public DecryptedFile As String                          '復号化ファイル名
        Public Cancel As Boolean                                'キャンセル
        Public TotalBytesToTransfer As Long                     '総バイト数
        Public BytesTransferred As Long                         '処理バイト

        Public Sub New()
        End Sub
    End Class
End Namespace
