' Turns an error's details into a plain-text log block. Code in the same assembly fills the Friend
' fields, then calls ToLogText to get one record. Each record opens with a dash separator and
' holds one label-tab-value line per field, so records appended one after another read as separate
' blocks.
Namespace Mirenia
    Public Class ErrorLogText
        ''' <summary>エラー発生種別名称</summary>
        Friend ErrorKind As String = Nothing
        ''' <summary>エラー発生日時シーケンス</summary>
        Friend OccurTime As String = Nothing
        ''' <summary>操作ユーザーＩＤ</summary>
        Friend OperateID As String = Nothing
        ''' <summary>エラー表示メッセージタイトル</summary>
        Friend MessageTitle As String = Nothing
        ''' <summary>エラー表示メッセージ本文</summary>
        Friend MessageText As String = Nothing
        ''' <summary>.NET Framework Exceptionメッセージ</summary>
        Friend ExMessage As String = Nothing
        ''' <summary>.NET Framework Exceptionスタックトレース</summary>
        Friend ExStackTrace As String = Nothing
        ''' <summary>データベース発生SQLコマンドテキスト</summary>
        Friend SqlCmdText As String = Nothing
        ''' <summary>データベース発生SQLコマンドパラメータ名配列</summary>
        Friend SqlCmdParameterName() As String = Nothing
        ''' <summary>データベース発生SQLコマンドパラメータ値配列</summary>
        Friend SqlCmdParameterValue() As String = Nothing
        ''' <summary>ソース</summary>
        Friend MessageSource As String = Nothing

        ''' <summary>
        ''' 文字列に変換します
        ''' </summary>
        Public Function ToLogText() As String
            ' The separator opens every record so that consecutive entries in a log can be told
            ' apart.
            Dim ret As String = "----------------------------------------"
            ' The kind, time and operator lines are always written. When a field is Nothing, only
            ' its label and tab appear.
            ret &= ControlChars.NewLine & "発生種別" & ControlChars.Tab & Me.ErrorKind
            ret &= ControlChars.NewLine & "発生日時" & ControlChars.Tab & Me.OccurTime
            ret &= ControlChars.NewLine & "操作ユーザー" & ControlChars.Tab & Me.OperateID
            ' Line breaks in the title, text and source become spaces so each stays on one line.
            ' The exception message and stack trace keep their line breaks.
            If Me.MessageTitle IsNot Nothing Then ret &= ControlChars.NewLine & "表示タイトル" & ControlChars.Tab & Me.MessageTitle.Replace(ControlChars.NewLine, " ")
            If Me.MessageText IsNot Nothing Then ret &= ControlChars.NewLine & "表示本文" & ControlChars.Tab & Me.MessageText.Replace(ControlChars.NewLine, " ")
            If Me.ExMessage IsNot Nothing Then ret &= ControlChars.NewLine & "実行時エラー内容" & ControlChars.Tab & Me.ExMessage
            If Me.ExStackTrace IsNot Nothing Then ret &= ControlChars.NewLine & "実行時エラー発生個所" & ControlChars.Tab & Me.ExStackTrace
            If Me.SqlCmdText IsNot Nothing Then ret &= ControlChars.NewLine & "SQLコマンド" & ControlChars.Tab & Me.SqlCmdText
            If Me.SqlCmdParameterName IsNot Nothing Then
                ' An empty name array adds no heading and no parameter lines.
                If Me.SqlCmdParameterName.Length > 0 Then
                    ret &= ControlChars.NewLine & "SQLコマンドパラメータ"
                    For idx As Integer = 0 To Me.SqlCmdParameterName.Length - 1
                        ' Each value is read at the same index as its name, so the value array
                        ' needs at least as many entries as the name array. For example, names
                        ' {"@id"} and values {"5"} give the tab-indented line "@id = 5".
                        ret &= ControlChars.NewLine & ControlChars.Tab & Me.SqlCmdParameterName(idx) & " = " & Me.SqlCmdParameterValue(idx)
                    Next idx
                End If
            End If
            If Me.MessageSource IsNot Nothing Then ret &= ControlChars.NewLine & "ソース" & ControlChars.Tab & Me.MessageSource.Replace(ControlChars.NewLine, " ")

            Return (ret)
        End Function
    End Class
End Namespace
