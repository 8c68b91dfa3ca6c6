' Groups, per input row, its line number, personal number, two dates, executed SQL and exception.
Namespace Mirenia
Public Class C選挙人台帳管理
    Friend Structure st異動取消
        Public 読み込み行番号 As Integer
        Public 個人番号 As String
        Public 異動日 As String
        Public 異動届出日 As String
        Public 実行SQL As String
        Public ex As Exception
    End Structure
End Class
End Namespace
