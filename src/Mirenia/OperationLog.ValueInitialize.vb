' Inserts one marker row into 汎用マスタ when it is absent, and turns on database output of operation
' logs when that insert happens. Errors from writing log rows are reported through an error dialog
' that also writes to the error log directory. ValueInitialize works only through the two
' callbacks it receives, so the caller decides how the query and the update are run.
Namespace Mirenia
Partial Public Class OperationLog
    ''' <summary>
    ''' 仮値登録の定義
    ''' </summary>
    Friend Delegate Function _sqlHasData(ByRef x As String) As Boolean
    Friend Delegate Function _sqlExecuteUpdate(lstSql As List(Of String)) As List(Of Integer())

    ''' <summary>
    ''' 操作ログのSQL文
    ''' </summary>
    ''' <param name="callback_sqlHasData"></param>
    ''' <param name="callback_sqlExecuteUpdate"></param>
    Friend Sub ValueInitialize(callback_sqlHasData As _sqlHasData, callback_sqlExecuteUpdate As _sqlExecuteUpdate)

        Dim lstSql As New List(Of String)

        ' The ID literal comes from WKUn0 already quoted. When a row with that ID and CodeI 40 is
        ' found, nothing is inserted and the output flag is left unchanged.
        If callback_sqlHasData("SELECT TOP 1 * FROM [汎用マスタ] WHERE [ID]= @ID AND [CodeI] = 40;".Replace("@ID", WKUn0)) Then
        Else
            Dim sql = "INSERT INTO 汎用マスタ([ID],[CodeI],[DataI],[UpdateTime],[UpdateUser]) VALUES"
            ' The update time is a server-side clock expression rather than a client value.
            sql &= ("(@ID, 40 , 1, " & AppGlobal.DB.GetServerNowSql(Database.DateTimeFormat.None) & ", '634');").Replace("@ID", WKUn0)
            lstSql.Add(sql)
            callback_sqlExecuteUpdate(lstSql)

            ' The flag is only switched on here, right after the insert; Init and AddLog_Login do
            ' nothing while it is off.
            AppGlobal.System.OutputOpeLogToDB = True

        End If

    End Sub
#Region "エラー"
    ''' <summary>
    ''' Common error sink for log writes. pSql, when given, becomes the message source, so the
    ''' failing INSERT text is kept with the error.
    ''' </summary>
    Private Sub loggingErr(pEx As Exception, Optional pSql As String = Nothing)
        Using m As New MessageDialogError
            m.LogDirectoryPath = AppGlobal.System.ErrorLogDirFullPath
            m.Format(ErrorSenderKind.COMMON)
            m.Text = "outputOperationLog"
            m.ActionFormat(pEx)
            m.MessageText = "ＤＢへの操作ログの出力でエラーが発生しました。"
            m.MessageSource = pSql
            m.LogOutput = True
            m.Output(AppGlobal.User)
        End Using
    End Sub

#End Region

End Class
End Namespace
