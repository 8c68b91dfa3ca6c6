' Saves settings to the database through caller-supplied callbacks run inside serializable
' transactions, and builds the INSERT, UPDATE and DELETE text those callbacks execute. ActionSave
' opens the connection, binds each command to its transaction and runs the callbacks in order. A
' callback that returns False makes it roll back, sleep and retry with a higher retry count.
' ExecuteSql and the UpdateTable methods use that count to decide when a lock error stops being
' retried and becomes an error. The SQL builders read mDbKind, which ActionSave sets, so they give
' correct Unicode quoting only when called from inside a save.
Imports System.Data.Common
Imports System.Data.OleDb

Namespace Mirenia
''' <summary>
''' Base for setting classes: derived classes pass SetPropatyCall or UpdateTableCall delegates to
''' the ActionSave family and use the protected helpers to build and run SQL.
''' </summary>
Public Class SettingBasis

	''' <summary>
	''' Taken from the Database object at the start of each ActionSave; getSqlText checks it for
	''' SqlServer to add the N prefix to Unicode string literals.
	''' </summary>
	Protected mDbKind As DatabaseKind = DatabaseKind.None

#Region "コールバック用デリゲート"

	''' <summary>コールバック用デリゲート(プロパティ設定)</summary>
	''' <param name="strComputerName">コンピュータ名</param>
	''' <param name="dbCommand">コマンドオブジェクト</param>
	''' <param name="intRetryCount">トランザクション内でのリトライ回数</param>
	Protected Delegate Function SetPropatyCall(ByRef strComputerName As String, ByRef dbCommand As DbCommand(), ByRef intRetryCount As Integer) As Boolean

	''' <summary>コールバック用デリゲート(テーブル更新用)</summary>
	''' <param name="dbCommand">コマンドオブジェクト</param>
	''' <param name="intRetryCount">トランザクション内でのリトライ回数</param>
	''' <param name="datUpdate">更新後のデータテーブル(汎用マスタまたはSENCOM)</param>
	''' <param name="datBefore">更新前のデータテーブル(汎用マスタまたはSENCOM)</param>
	Protected Delegate Function UpdateTableCall(ByRef dbCommand As DbCommand(), ByRef intRetryCount As Integer,
											  ByRef datUpdate As DataTable, ByRef datBefore As DataTable) As Boolean

#End Region


#Region "保存処理"

	''' <summary>設定の保存処理</summary>
	''' <param name="dbOperate">DB操作用オブジェクトの参照</param>
	''' <param name="lstCall">コールバック処理を行うメソッドのコレクション</param>
	''' <param name="datUpdate">更新後のデータテーブル(汎用マスタまたはSENCOM)</param>
	''' <param name="datBefore">更新前のデータテーブル(汎用マスタまたはSENCOM)</param>
	Protected Function ActionSave(ByRef dbOperate As Database, ByRef lstCall As ArrayList _
								, ByRef datUpdate As DataTable, ByRef datBefore As DataTable) As MessageDialogErrorException
		' Without a computer name, String.Empty is what reaches each SetPropatyCall.
		Return Me.ActionSave(dbOperate, String.Empty, lstCall, datUpdate, datBefore)
	End Function

	''' <summary>設定の保存処理</summary>
	''' <param name="dbOperate">DB操作用オブジェクトの参照</param>
	''' <param name="lstCall">コールバック処理を行うメソッドのコレクション</param>
	''' <param name="strComputerName">コンピュータ名</param>
	''' <param name="datUpdate">更新後のデータテーブル(汎用マスタまたはSENCOM)</param>
	''' <param name="datBefore">更新前のデータテーブル(汎用マスタまたはSENCOM)</param>
	Protected Function ActionSave(ByRef dbOperate As Database, ByRef strComputerName As String, ByRef lstCall As ArrayList _
								, ByRef datUpdate As DataTable, ByRef datBefore As DataTable) As MessageDialogErrorException
		' Both checks return the error instead of throwing, so callers get every failure the same
		' way, through the return value.
		If dbOperate Is Nothing Then
			Return New ExceptionCommon("データベース接続用クラスが準備されていません。")
		End If
		If Not dbOperate.IsCreated() Then
			Return New ExceptionCommon("データベース接続が行われていません。")
		End If

		' Stored before any callback runs so that SQL built inside the callbacks sees the kind of
		' the database being saved to.
		Me.mDbKind = dbOperate.Kind

		' Holds the first error from the transaction work so that the commit or rollback step can
		' choose rollback; it is replaced only if commit or rollback itself fails.
		Dim exErrBase As MessageDialogErrorException = Nothing	'トランザクション処理部分での原因エラー(ロールバックされたトランザクションに違うエラーが付加されないようにとっておく)
		Dim trnsUpdate As DbTransaction() = Nothing
		Dim cmdUpdate As DbCommand() = Nothing
		' The mode is chosen once for the whole list: if either table is Nothing, every element of
		' lstCall is cast to SetPropatyCall, otherwise to UpdateTableCall. An element of the other
		' type fails the DirectCast, and that failure is caught below as an ExceptionDbUpdate.
		Dim isPropaty As Boolean = datUpdate Is Nothing Or datBefore Is Nothing

		Try
			Dim intRetry As Integer = 0
			Dim blnContinue As Boolean = False
			' Repeats until one full pass of callbacks returns True. The loop has no cap of its
			' own, so the callbacks must end it, either by returning True or by throwing once
			' intRetry is high enough, as ExecuteSql does after three lock retries.
			While Not blnContinue
				dbOperate.OpenConnection(False)
				' Each transaction is matched by index to the command at the same position, so
				' both arrays are expected to have the same order and length.
				trnsUpdate = dbOperate.GetDataTransaction(IsolationLevel.Serializable, -1)
				cmdUpdate = dbOperate.GetDataCommand()
				For intPos As Integer = 0 To trnsUpdate.Length - 1
					cmdUpdate(intPos).Transaction = trnsUpdate(intPos)
				Next
				' Callbacks run in list order on the same commands and transactions, and the first
				' one that returns False skips the rest of the pass.
				For intLstPos As Integer = 0 To lstCall.Count - 1
					If isPropaty Then
						blnContinue = DirectCast(lstCall(intLstPos), Mirenia.SettingBasis.SetPropatyCall).Invoke(strComputerName, cmdUpdate, intRetry)
					Else
						blnContinue = DirectCast(lstCall(intLstPos), Mirenia.SettingBasis.UpdateTableCall).Invoke(cmdUpdate, intRetry, datUpdate, datBefore)
					End If
					If Not blnContinue Then Exit For
				Next intLstPos
				' A False result means retry, not failure: every transaction is rolled back, and
				' the connection, commands and transactions are released. The count is then raised
				' and the thread sleeps before the next pass reopens everything. Setting the
				' arrays to Nothing keeps the cleanup after the loop from disposing them a second
				' time.
				If Not blnContinue Then
					For intPos As Integer = 0 To trnsUpdate.Length - 1
						trnsUpdate(intPos).Rollback()
					Next
					dbOperate.CloseConnection(False)
					For intPos As Integer = 0 To cmdUpdate.Length - 1
						cmdUpdate(intPos).Dispose()
						cmdUpdate(intPos) = Nothing
					Next
					cmdUpdate = Nothing
					For intPos As Integer = 0 To trnsUpdate.Length - 1
						trnsUpdate(intPos).Dispose()
						trnsUpdate(intPos) = Nothing
					Next
					trnsUpdate = Nothing
					intRetry += 1
					Call System.Threading.Thread.Sleep(Database.UPDATE_RETRY_SLEEP)
				End If
			End While
		Catch exDbAc As ExceptionDbUpdate
			exErrBase = exDbAc
		Catch ex As Exception
			exErrBase = New ExceptionDbUpdate(ex.Message, ex)
		End Try
		' Reached after a successful pass or after an exception. With no error every transaction
		' is committed; otherwise every one is rolled back. If an exception happened before
		' GetDataTransaction returned, trnsUpdate is Nothing and nothing is done here.
		Try
			If Not trnsUpdate Is Nothing Then
				For intPos As Integer = 0 To trnsUpdate.Length - 1
					If exErrBase Is Nothing Then
						trnsUpdate(intPos).Commit()
					Else
						trnsUpdate(intPos).Rollback()
					End If
				Next
			End If
		Catch ex As Exception
			' A failure while committing or rolling back replaces any earlier error, so the caller
			' sees the connection-level problem.
			exErrBase = New ExceptionDbConnect(ex.Message, ex)
		End Try
		' The connection and objects are closed and disposed whatever the outcome, so neither a
		' successful save nor a failed one leaves the connection open.
		If dbOperate.IsOpened Then
			dbOperate.CloseConnection(False)
		End If
		If cmdUpdate IsNot Nothing Then
			For intPos As Integer = 0 To cmdUpdate.Length - 1
				cmdUpdate(intPos).Dispose()
				cmdUpdate(intPos) = Nothing
			Next
			cmdUpdate = Nothing
		End If
		If trnsUpdate IsNot Nothing Then
			For intPos As Integer = 0 To trnsUpdate.Length - 1
				trnsUpdate(intPos).Dispose()
				trnsUpdate(intPos) = Nothing
			Next
			trnsUpdate = Nothing
		End If
		' Nothing means every callback succeeded and the transactions were committed.
		Return exErrBase
	End Function

	''' <summary>設定の保存処理</summary>
	''' <param name="dbOperate">DB操作用オブジェクトの参照</param>
	''' <param name="callUpdateTable">コールバック処理を行うメソッド</param>
	''' <param name="datUpdate">更新後のデータテーブル(汎用マスタまたはSENCOM)</param>
	''' <param name="datBefore">更新前のデータテーブル(汎用マスタまたはSENCOM)</param>
	Protected Function ActionSaveTable(ByRef dbOperate As Database, ByRef callUpdateTable As UpdateTableCall _
										, ByRef datUpdate As DataTable, ByRef datBefore As DataTable) As MessageDialogErrorException
		' Wraps a single table callback in a one-element list so that it goes through the same
		' transaction and retry loop as a list of callbacks.
		Dim lstCall As New ArrayList
		lstCall.Add(callUpdateTable)
		Dim exErrBase As MessageDialogErrorException = Me.ActionSave(dbOperate, lstCall, datUpdate, datBefore)
		lstCall.Clear()
		lstCall = Nothing
		Return exErrBase
	End Function

	''' <summary>設定の保存処理</summary>
	''' <param name="dbOperate">DB操作用オブジェクトの参照</param>
	''' <param name="lstSetPropaty">設定を行うメソッド</param>
	Protected Function ActionSavePropaty(ByRef dbOperate As Database, ByRef lstSetPropaty As ArrayList) As MessageDialogErrorException
		' Passing Nothing for both tables puts ActionSave into property mode, so lstSetPropaty
		' must hold only SetPropatyCall delegates.
		Return Me.ActionSave(dbOperate, lstSetPropaty, Nothing, Nothing)
	End Function

	''' <summary>設定の保存処理</summary>
	''' <param name="dbOperate">DB操作用オブジェクトの参照</param>
	''' <param name="strComputerName">コンピュータ名</param>
	''' <param name="lstSetPropaty">設定を行うメソッド</param>
	Protected Function ActionSavePropaty(ByRef dbOperate As Database, ByRef strComputerName As String, ByRef lstSetPropaty As ArrayList) As MessageDialogErrorException
		Return Me.ActionSave(dbOperate, strComputerName, lstSetPropaty, Nothing, Nothing)
	End Function

#End Region


#Region "SQL実行(プロパティ,テーブル共用)"

	''' <summary>更新・新規登録・削除用SQLを実行</summary>
	''' <param name="dbCommand">コマンドオブジェクト</param>
	''' <param name="intRetryCount">トランザクション内でのリトライ回数</param>
	''' <param name="strUpdate">更新対象のレコードが存在する場合に実行するSQL</param>
	''' <param name="strInsert">新しくレコードを登録する場合に実行するSQL</param>
	''' <param name="strDelete">レコードを削除する場合に実行するSQL</param>
	Protected Function ExecuteSql(ByRef dbCommand As DbCommand(), ByRef intRetryCount As Integer _
								, ByRef strUpdate As String, ByRef strInsert As String _
								, Optional ByRef strDelete As String = Nothing) As Boolean
		Dim blnContinue As Boolean = True
		Dim exErrUpdate As ExceptionDbUpdate = Nothing
		Dim strCommand As String = String.Empty
		Try
			' Only one statement is chosen, in this priority: a non-empty delete first, then
			' update, then insert. For example, ("UPDATE…", "INSERT…", Nothing) starts with the
			' UPDATE.
			If Not String.IsNullOrEmpty(strDelete) Then
				strCommand = strDelete
			ElseIf Not String.IsNullOrEmpty(strUpdate) Then
				strCommand = strUpdate
			Else
				strCommand = strInsert
			End If
			' The same statement is run on every command. Each is expected to affect exactly one
			' row, except a delete, which must affect at least one.
			For intPos As Integer = 0 To dbCommand.Length - 1
				Dim intResult As Integer = AppGlobal.DB.ExecuteCommandSql(dbCommand(intPos), strCommand)
				' When the UPDATE touches no rows and an INSERT was supplied, the INSERT runs on
				' the same command instead, turning the pair into an upsert.
				If intResult = 0 And strCommand.Equals(strUpdate) And Not String.IsNullOrEmpty(strInsert) Then
					'db.ExacuteSqlでのエラーではなく、0ならレコードがないと判断し、新規登録
					strCommand = strInsert
					intResult = AppGlobal.DB.ExecuteCommandSql(dbCommand(intPos), strCommand)
				End If
				Dim isErrForUpdate As Boolean = False
				' Any non-delete result other than one row stops the pass. The message blames
				' another user only when no fallback existed. For example, UpdateTableG sends an
				' update alone with an UpdateUser condition, and if that row was changed by
				' someone else it gets 0 rows, so the conflict message is used.
				If Not strCommand.Equals(strDelete) And intResult <> 1 Then
					blnContinue = False
					isErrForUpdate = String.IsNullOrEmpty(strUpdate) Or String.IsNullOrEmpty(strInsert)
				End If
				' A delete that removes nothing means the row was already gone or its UpdateUser
				' no longer matched, so it is treated as a conflict.
				If strCommand.Equals(strDelete) And intResult = 0 Then
					blnContinue = False
					isErrForUpdate = True
				End If
				If Not blnContinue Then
					Dim strErrTitle As String
					If isErrForUpdate Then
						strErrTitle = "更新しようとしている設定が他のユーザーにより変更されている可能性があります。↓" _
									& My.Resources.Resources.Title _
									& "の再起動を行って状態を確認してください。"
						exErrUpdate = New ExceptionDbUpdate(strErrTitle, Nothing, strCommand)
					Else
						strErrTitle = "設定を更新できませんでした。"
						exErrUpdate = New ExceptionDbUpdate(strErrTitle, Nothing, strCommand)
					End If
					Exit For
				End If
			Next intPos
		Catch exOleDB As OleDbException
			Dim strErrTitle As String
			' Only the first OleDb error's native code is inspected to decide between silent retry
			' and a user-facing message.
			Select Case exOleDB.Errors(0).NativeError
			Case DatabaseOperateJet.NATIVE_ERR_MDBLOCKED			'このレコードは使用できません、問題をフォームから削除ボタンを押して解決してください。
				' With retry counts 0, 1 and 2 this returns False with no exception, which makes
				' ActionSave roll back, sleep and try again. At count 3 the error is thrown, so
				' the statement is tried at most four times.
				If intRetryCount < 3 Then
					blnContinue = False
				Else
					strErrTitle = "他の端末がデータにアクセス中です。↓しばらく待ってから再度実行してください。"
					exErrUpdate = New ExceptionDbUpdate(strErrTitle, exOleDB, strCommand)
					blnContinue = False
				End If
			' A unique-key violation is never retried, because repeating the same insert cannot
			' succeed.
			Case DatabaseOperateJet.NATIVE_ERR_VIOLATE_UNIQ_CONSTRAINT			'同じ名前はすでに登録されています。入力をし直してください。
				strErrTitle = "更新しようとしている設定が変更されている可能性があります。↓" _
							& My.Resources.Resources.Title _
							& "の再起動を行って状態を確認してください。"
				exErrUpdate = New ExceptionDbUpdate(strErrTitle, exOleDB, strCommand)
				blnContinue = False
			' Handled like the locked case: silent retries until the count reaches 3, then the
			' same "try again later" message.
			Case DatabaseOperateJet.NATIVE_ERR_MDBBLOKEN			'ネットワークエラーが発生しました。DB3670:現在ロックされているため、データベース'@@@'を使用できません。
				If intRetryCount < 3 Then
					blnContinue = False
				Else
					strErrTitle = "他の端末がデータにアクセス中です。↓しばらく待ってから再度実行してください。"
					exErrUpdate = New ExceptionDbUpdate(strErrTitle, exOleDB, strCommand)
					blnContinue = False
				End If
			Case Else
				strErrTitle = exOleDB.Message
				exErrUpdate = New ExceptionDbUpdate(strErrTitle, exOleDB, strCommand)
				blnContinue = False
			End Select
		Catch exMsg As MessageDialogErrorException
			Dim strErrTitle As String = exMsg.Message
			exErrUpdate = New ExceptionDbUpdate(strErrTitle, exMsg, strCommand)
			blnContinue = False
		Catch ex As Exception
			Dim strErrTitle As String = ex.Message
			exErrUpdate = New ExceptionDbUpdate(strErrTitle, ex, strCommand)
			blnContinue = False
		End Try
		' Errors are thrown rather than returned. A False return with no exception therefore
		' always means "retry the transaction".
		If Not exErrUpdate Is Nothing Then
			Throw exErrUpdate
		End If
		Return blnContinue
	End Function

#End Region


#Region "文字列Utility"

	''' <summary>色情報を取得</summary>
	Protected Function GetColor(ByRef objValue As Object) As Color
		' DBNull gives Color.Empty, which GetSqlColorValue later turns back into SQL NULL.
		If IsDBNull(objValue) Then
			Return Color.Empty
		End If
		Dim intValue As Integer = Integer.MinValue
		' AppGlobal.Format, when set, parses the text instead of Integer.TryParse; a failed parse
		' in either case gives Color.Empty.
		If AppGlobal.Format Is Nothing Then
			If Not Integer.TryParse(objValue.ToString, intValue) Then
				Return Color.Empty
			End If
		Else
			If Not AppGlobal.Format.TryParseInteger(objValue.ToString, intValue) Then
				Return Color.Empty
			End If
		End If
		' Only 24-bit RGB values are accepted. Adding -16777216 sets the alpha byte to 255, making
		' the colour opaque. For example, 255 becomes FromArgb(-16777216 + 255), opaque blue.
		If intValue >= 0 And intValue <= 16777215 Then
			'0以上0xffffff以下を、色の補正モードに
			Return Color.FromArgb(-16777216 + intValue)
		Else
			Return Color.Empty
		End If
	End Function

	''' <summary>日付情報を取得</summary>
	Protected Function GetDate(ByRef objValue As Object) As DateTime
		' DateTime.MinValue stands for "no date", here for Nothing, DBNull and anything CDate
		' cannot convert; GetSqlDateValue turns it into NULL.
		If objValue Is Nothing OrElse IsDBNull(objValue) Then
			Return DateTime.MinValue
		Else
			Dim blt As DateTime
			Try
				blt = CDate(objValue)
			Catch ex As Exception
				blt = DateTime.MinValue
			End Try
			Return blt
		End If
	End Function

	''' <summary>フルパスを取得</summary>
	''' <param name="strCheckPath">チェック対象のパス</param>
	Protected Function GetFullPath(ByRef strCheckPath As String) As String
		' Relative paths are resolved against the application's startup folder, not the current
		' directory.
		If IO.Path.IsPathRooted(strCheckPath) Then
			Return strCheckPath
		Else
			Return IO.Path.Combine(Application.StartupPath, strCheckPath)
		End If
	End Function

	''' <summary>整数情報を取得</summary>
	Protected Function GetInteger(ByRef objValue As Object) As Integer
		' Integer.MinValue marks a value that is missing or could not be parsed.
		Return Me.GetInteger(objValue, Integer.MinValue)
	End Function

	''' <summary>整数情報を取得</summary>
	Protected Function GetInteger(ByRef objValue As Object, ByRef intErrorValue As Integer) As Integer
		If IsDBNull(objValue) Then
			Return intErrorValue
		Else
			' TryParse sets the output to 0 on failure, so the error value is restored explicitly
			' after a failed parse.
			Dim intValue As Integer = intErrorValue
			If AppGlobal.Format Is Nothing Then
				If Not Integer.TryParse(objValue.ToString, intValue) Then
					intValue = intErrorValue
				End If
			Else
				If Not AppGlobal.Format.TryParseInteger(objValue.ToString, intValue) Then
					intValue = intErrorValue
				End If
			End If
			Return intValue
		End If
	End Function

	''' <summary>SQL用の色情報を取得</summary>
	Protected Function GetSqlColorValue(ByRef objColor As Color) As String
		If objColor.Equals(Color.Empty) Then
			Return "NULL"
		Else
			' The reverse of GetColor: adding 16777216 cancels the 255 alpha byte of an opaque
			' colour. For example, opaque blue (ToArgb -16776961) is stored as "255".
			Return (objColor.ToArgb() + 16777216).ToString
		End If
	End Function

	''' <summary>SQL用の日時情報を取得</summary>
	Protected Function GetSqlDateValue(ByVal datValue As DateTime, ByRef isOnlyTime As Boolean) As String
		' MinValue, the "no date" marker from GetDate, is written as SQL NULL; any other value is
		' formatted by the database object.
		If datValue = DateTime.MinValue Then
			Return "NULL"
		End If
		Return AppGlobal.DB.GetSqlTimeValue(datValue, isOnlyTime)
	End Function

	''' <summary>SQL用の文字情報を取得</summary>
	''' <remarks>シングルクォーテーションで囲われた文字列をデータベースに登録する場合は「N」を文字の前に設定する必要があります</remarks>
	Protected Function GetSqlStringValue(ByVal strWord As String) As String
		' Nothing becomes the bare keyword NULL, without quotes, while an empty string becomes ''.
		If strWord Is Nothing Then
			strWord = "NULL"
		Else
			'入力文字列にシングルクォーテーションが存在する場合、連続2回のシングルクォーテーションに置換
			If strWord.IndexOf("'"c) >= 0 Then
				' Doubling quotes keeps the text inside the literal. For example, O'Neil becomes
				' 'O''Neil'.
				strWord = strWord.Replace("'", "''")
			End If
			strWord = "'" & strWord & "'"
		End If
		Return strWord
	End Function

#End Region


#Region "SQL実行用文字列の生成"

	''' <summary>DELETE文を生成</summary>
	''' <param name="strTable">対象とするテーブル</param>
	''' <param name="strWheres">条件文(WHERE句より後の部分)</param>
	Protected Function GetSqlTextForDelete(ByRef strTable As String, ByRef strWheres As String) As String
		' With no fields and a condition, getSqlText builds a DELETE.
		Return Me.getSqlText(strTable, Nothing, Nothing, Nothing, Nothing, strWheres)
	End Function

	''' <summary>汎用マスタのINSERT文を生成</summary>
	''' <param name="strFields">汎用マスタのフィールド一覧</param>
	''' <param name="strValues">フィールド一覧に対応した値一覧</param>
	Protected Function GetSqlTextForInsertG(ByRef strFields As String(), ByRef strValues As String()) As String
		' The database and user are passed so that the generic master table also gets UpdateTime
		' and UpdateUser columns.
		Return Me.getSqlTextForInsert("汎用マスタ", AppGlobal.DB, AppGlobal.User, strFields, strValues)
	End Function

	''' <summary>SENCOMのINSERT文を生成</summary>
	''' <param name="strFields">SENCOMのフィールド一覧</param>
	''' <param name="strValues">フィールド一覧に対応した値一覧</param>
	Protected Function GetSqlTextForInsertS(ByRef strFields As String(), ByRef strValues As String()) As String
		' Passing Nothing for the database and user leaves out the UpdateTime and UpdateUser
		' columns for SENCOM.
		Return Me.getSqlTextForInsert("SENCOM", Nothing, Nothing, strFields, strValues)
	End Function

	''' <summary>汎用マスタのUPDATE文を生成</summary>
	''' <param name="strFields">汎用マスタのフィールド一覧</param>
	''' <param name="strValues">フィールド一覧に対応した値一覧</param>
	''' <param name="strWhere">絞り込み条件</param>
	Protected Function GetSqlTextForUpdateG(ByRef strFields As String(), ByRef strValues As String(), ByRef strWhere As String) As String
		Return Me.getSqlTextForUpdate("汎用マスタ", AppGlobal.DB, AppGlobal.User, strFields, strValues, strWhere)
	End Function

	''' <summary>SENCOMのUPDATE文を生成</summary>
	''' <param name="strFields">SENCOMのフィールド一覧</param>
	''' <param name="strValues">フィールド一覧に対応した値一覧</param>
	''' <param name="strWhere">絞り込み条件</param>
	Protected Function GetSqlTextForUpdateS(ByRef strFields As String(), ByRef strValues As String(), ByRef strWhere As String) As String
		Return Me.getSqlTextForUpdate("SENCOM", Nothing, Nothing, strFields, strValues, strWhere)
	End Function

#End Region


#Region "文字列Utility"

	''' <summary>データベースの入力情報から文字列を抽出</summary>
	''' <param name="objValue">データベースの入力情報</param>
	Protected Function GetString(ByRef objValue As Object) As String
		' A DBNull value gives String.Empty here; the other overload lets callers choose, for
		' example Nothing so that GetSqlStringValue writes NULL.
		Return Me.GetString(objValue, String.Empty)
	End Function

	''' <summary>データベースの入力情報から文字列を抽出</summary>
	''' <param name="objValue">データベースの入力情報</param>
	''' <param name="strNullValue">データベースの入力情報がNULLだった場合の設定する文字</param>
	Protected Function GetString(ByRef objValue As Object, ByRef strNullValue As String) As String
		If IsDBNull(objValue) Then
			Return strNullValue
		Else
			Dim strMemo As String
			Try
				' If the value is not a String, the cast throws and ToString is used instead, so
				' numbers and dates still become text.
				strMemo = DirectCast(objValue, String)
			Catch ex As Exception
				strMemo = objValue.ToString
			End Try
			Return strMemo
		End If
	End Function

	''' <summary>SQL用の整数情報を取得</summary>
	''' <param name="strValue">整数を表す文字列</param>
	Private Function getSqlIntegerValue(ByVal strValue As String) As String
		Dim lngValue As Long
		' Text is read as an integer in the current culture and written in invariant form. For
		' example, " 42 " becomes 42, while "abc" cannot be parsed and is written as the quoted
		' literal 'abc'.
		If Long.TryParse(strValue, Globalization.NumberStyles.Integer, Globalization.CultureInfo.CurrentCulture, lngValue) Then
			Return lngValue.ToString(Globalization.CultureInfo.InvariantCulture)
		End If
		Return Me.GetSqlStringValue(strValue)
	End Function

	''' <summary>文字列の配列の要素が存在するか</summary>
	''' <param name="strArray">文字列の配列</param>
	Private Function IsNullOrEmptyArray(ByRef strArray As String()) As Boolean
		' Nothing and a zero-length array both count as "no fields", which is how getSqlText tells
		' DELETE apart from INSERT and UPDATE.
		If strArray Is Nothing Then
			Return True
		Else
			Return strArray.Length < 1
		End If
	End Function
#End Region


#Region "テーブル更新(共用)"

	''' <summary>汎用マスタ更新処理</summary>
	''' <param name="dbCommand">コマンドオブジェクト</param>
	''' <param name="intRetryCount">トランザクション内でのリトライ回数</param>
	''' <param name="datUpdate">更新後のデータテーブル(汎用マスタまたはSENCOM)</param>
	''' <param name="datBefore">更新前のデータテーブル(汎用マスタまたはSENCOM)</param>
	Protected Function UpdateTableG(ByRef dbCommand As DbCommand(), ByRef intRetryCount As Integer, ByRef datUpdate As DataTable, ByRef datBefore As DataTable) As Boolean
		Dim blnContinue As Boolean = True
		Dim exErrUpdate As ExceptionDbUpdate = Nothing
		Try
			For iRow As Integer = 0 To datUpdate.Rows.Count - 1
				Dim strFields As String() = New String() {"ID", "CodeI", "CodeS", "DataI", "DataS", "DataD"}
				Dim strValues As String() = New String(strFields.Length - 1) {}
				For iColumn As Integer = 0 To strFields.Length - 1
					Select Case strFields(iColumn).Chars(strFields(iColumn).Length - 1)
						Case "I"c		'Integer
							' An integer column that is DBNull or empty is written as NULL. Other
							' text goes through getSqlIntegerValue, which quotes it if it is not a
							' number.
							strValues(iColumn) = Me.GetString(datUpdate.Rows(iRow)(strFields(iColumn)))
							If String.IsNullOrEmpty(strValues(iColumn)) Then
								strValues(iColumn) = "NULL"
							Else
								strValues(iColumn) = Me.getSqlIntegerValue(strValues(iColumn))
							End If
						Case "D"c		'DateTime
							' "ID" also ends in D but holds text, so it is quoted as a string
							' instead of being read as a date.
							If strFields(iColumn).Equals("ID") Then
								strValues(iColumn) = Me.GetSqlStringValue(Me.GetString(datUpdate.Rows(iRow)(strFields(iColumn)), Nothing))
							Else
								Dim datValue As DateTime = Me.GetDate(datUpdate.Rows(iRow)(strFields(iColumn)))
								' Subtracting TimeOfDay leaves only the date part. If that equals
								' DateTime.MinValue, the value has no date and is sent as a time
								' only. For example, 0001-01-01 09:30 is written as a time.
								strValues(iColumn) = Me.GetSqlDateValue(datValue, (datValue.Subtract(datValue.TimeOfDay) = DateTime.MinValue))
							End If
						Case Else
							strValues(iColumn) = Me.GetSqlStringValue(Me.GetString(datUpdate.Rows(iRow)(strFields(iColumn)), Nothing))
					End Select
				Next
				' The same key condition is used in DataTable.Select, to find the row before
				' editing, and in the SQL WHERE clause.
				Dim strKeyFields As String() = New String() {"ID", "CodeI", "CodeS"}
				Dim strWhere As String = Me.getSqlWhereFromDataRow(strKeyFields, datUpdate.Rows(iRow))
				Dim rowFinds As DataRow() = datBefore.Select(strWhere)
				' A row that existed before is updated only if UpdateUser still matches the value
				' read earlier, so a change by another user affects 0 rows and raises the conflict
				' error. A row with no earlier match is inserted.
				If rowFinds.Length > 0 Then
					strWhere &= " AND UpdateUser=" _
								& Me.GetSqlStringValue(Me.GetString(rowFinds(0).Item("UpdateUser")))
					blnContinue = Me.ExecuteSql(dbCommand, intRetryCount _
												, Me.GetSqlTextForUpdateG(strFields, strValues, strWhere), Nothing, Nothing)
				Else
					blnContinue = Me.ExecuteSql(dbCommand, intRetryCount _
												, Nothing, Me.GetSqlTextForInsertG(strFields, strValues), Nothing)
				End If
				If Not blnContinue Then
					Exit For
				End If
			Next

			If blnContinue Then
				' Runs only after every update or insert succeeded. Any earlier row whose key is
				' missing from the edited table is deleted, with the same UpdateUser guard.
				For iRow As Integer = 0 To datBefore.Rows.Count - 1
					Dim strKeyFields As String() = New String() {"ID", "CodeI", "CodeS"}
					Dim strWhere As String = Me.getSqlWhereFromDataRow(strKeyFields, datBefore.Rows(iRow))
					If datUpdate.Select(strWhere).Length < 1 Then
						strWhere &= " AND UpdateUser=" _
									& Me.GetSqlStringValue(Me.GetString(datBefore.Rows(iRow).Item("UpdateUser")))
						blnContinue = Me.ExecuteSql(dbCommand, intRetryCount, Nothing, Nothing _
													, Me.GetSqlTextForDelete("汎用マスタ", strWhere))
					End If
					If Not blnContinue Then
						Exit For
					End If
				Next
			End If
		Catch exErr As ExceptionDbUpdate
			exErrUpdate = exErr
		Catch ex As Exception
			exErrUpdate = New ExceptionDbUpdate(ex.Message, ex)
		End Try
		If Not exErrUpdate Is Nothing Then
			blnContinue = False
			Throw exErrUpdate
		End If
		Return blnContinue
	End Function

	''' <summary>SENCOM更新処理</summary>
	''' <param name="dbCommand">コマンドオブジェクト</param>
	''' <param name="intRetryCount">トランザクション内でのリトライ回数</param>
	''' <param name="datUpdate">更新後のデータテーブル(汎用マスタまたはSENCOM)</param>
	''' <param name="datBefore">更新前のデータテーブル(汎用マスタまたはSENCOM)</param>
	Protected Function UpdateTableS(ByRef dbCommand As DbCommand(), ByRef intRetryCount As Integer, ByRef datUpdate As DataTable, ByRef datBefore As DataTable) As Boolean
		Dim blnContinue As Boolean = True
		Dim exErrUpdate As ExceptionDbUpdate = Nothing
		Try
			For intRow As Integer = 0 To datUpdate.Rows.Count - 1
				' Every SENCOM column, the key columns included, is written as a quoted string or
				' NULL, whatever type the DataTable holds.
				Dim strFields As String() = {
					"c_id", "c_key", "c_skey", "c_data",		'ユーザーID, KEY, Hcd, その他データ
					"c_wk", "c_swk", "c_ad", "c_seki",		'日付(Date), 日付(String), 座席数予約可, 拡張座席設定(マルチディスプレイ)
					"c_scd", "c_ad1", "c_ad2"				'区分, 拡張アダプター, 拡張アダプター
				}
				Dim strValue As String() = New String(strFields.Length - 1) {}
				For intColumn As Integer = 0 To strFields.Length - 1
					strValue(intColumn) = Me.GetSqlStringValue(Me.GetString(datUpdate.Rows(intRow)(strFields(intColumn)), Nothing))
				Next
				Dim strKeyFields As String() = {"c_id", "c_key", "c_skey"}	'ユーザーID, KEY, Hcd
				Dim strWhere As String = Me.getSqlWhereFromDataRow(strKeyFields, datUpdate.Rows(intRow))
				Dim rowFinds As DataRow()
				rowFinds = datBefore.Select(strWhere)
				' Unlike UpdateTableG, there is no UpdateUser condition here, so a SENCOM row is
				' updated or deleted even if another user has changed it since it was read.
				If rowFinds.Length > 0 Then
					blnContinue = Me.ExecuteSql(dbCommand, intRetryCount, Me.GetSqlTextForUpdateS(strFields, strValue, strWhere), Nothing, Nothing)
				Else
					blnContinue = Me.ExecuteSql(dbCommand, intRetryCount, Nothing, Me.GetSqlTextForInsertS(strFields, strValue), Nothing)
				End If
				If Not blnContinue Then
					Exit For
				End If
			Next

			If blnContinue Then
				' Earlier rows whose keys are no longer in the edited table are deleted, but only
				' after all updates and inserts succeeded.
				For intRow As Integer = 0 To datBefore.Rows.Count - 1
					Dim strKeyFields As String() = {"c_id", "c_key", "c_skey"}	'ユーザーID, KEY, Hcd
					Dim strWhere As String = Me.getSqlWhereFromDataRow(strKeyFields, datBefore.Rows(intRow))
					If datUpdate.Select(strWhere).Length < 1 Then
						blnContinue = Me.ExecuteSql(dbCommand, intRetryCount, Nothing, Nothing, Me.GetSqlTextForDelete("SENCOM", strWhere))
					End If
					If Not blnContinue Then
						Exit For
					End If
				Next
			End If
		Catch exErr As ExceptionDbUpdate
			exErrUpdate = exErr
		Catch ex As Exception
			Dim strErrText As String = ex.Message
			exErrUpdate = New ExceptionDbUpdate(strErrText, ex)
		End Try
		If Not exErrUpdate Is Nothing Then
			blnContinue = False
			Throw exErrUpdate
		End If
		Return blnContinue
	End Function

#End Region


#Region "SQL作成共用"

	''' <summary>DELETE文を生成</summary>
	''' <param name="strTable">対象とするテーブル</param>
	''' <param name="dbOperate">データベース操作オブジェクト</param>
	''' <param name="usrAccount">ユーザーアカウントオブジェクト</param>
	''' <param name="strFields">対象とするフィールド一覧</param>
	''' <param name="strValues">フィールド一覧に対応した値一覧</param>
	''' <param name="strWheres">条件文(WHERE句より後の部分)</param>
	''' <remarks>データベースとユーザーの情報があればUPDATE文とINSERT文、なければDELETE文とUPDATE文に使用できる</remarks>
	Private Function getSqlText(ByRef strTable As String, ByRef dbOperate As Database, ByRef usrAccount As UserAccount _
								, ByRef strFields As String(), ByRef strValues As String() _
								, ByRef strWheres As String) As String
		' The UpdateTime and UpdateUser columns are added only when both the database and the user
		' are given.
		Dim blnUpdateTime As Boolean = (dbOperate IsNot Nothing) And (usrAccount IsNot Nothing)

		Dim strWhere As String = Nothing
		If Not String.IsNullOrEmpty(strWheres) Then
			strWhere = " WHERE " & strWheres
		End If

		Dim intFieldsCount As Integer = 0
		If Not strFields Is Nothing Then
			' UBound gives the highest index, so the array below has one slot per field. With no
			' fields it still has a single unused slot.
			intFieldsCount = UBound(strFields)
		End If
		Dim strFormat As String() = New String(intFieldsCount) {}
		If Not strFields Is Nothing Then
			For intPos As Integer = 0 To UBound(strFields)
				strFormat(intPos) = strValues(intPos)
			Next
			' On SQL Server, quoted values in the listed Unicode columns get an N prefix. For
			' example, 'abc' in DataS becomes N'abc', while an unquoted NULL or number is left as
			' it is.
			If Me.mDbKind = DatabaseKind.SqlServer Then
				'Unicodeデータ列にはN'文字列'で認識させる必要あり
				Dim strUnicodeFields As String = ""
				If strTable = "SENCOM" Then
					strUnicodeFields = "c_data,c_wk,c_swk,c_ad,c_seki,c_scd,c_ad1,c_ad2"
				End If
				If strTable = "汎用マスタ" Then
					strUnicodeFields = "DataS"
				End If
				For intFlds As Integer = 0 To UBound(strFields)
					' The check is a substring search in the comma-separated list, so a field
					' matches if its name appears anywhere in that text.
					If strUnicodeFields.IndexOf(strFields(intFlds)) >= 0 Then
						Dim intLen As Integer = Len(strFormat(intFlds))
						If intLen >= 2 And Right$(strFormat(intFlds), 1) = "'" And Left$(strFormat(intFlds), 1) = "'" Then
							strFormat(intFlds) = "N" & strFormat(intFlds)
						End If
					End If
				Next
			End If
		End If

		Dim strQuery As String = Nothing
		' The statement depends on which inputs are present: fields without a condition give
		' INSERT, fields with a condition give UPDATE, and a condition alone gives DELETE. With
		' neither, the result is Nothing.
		If Not Me.IsNullOrEmptyArray(strFields) And String.IsNullOrEmpty(strWhere) Then
			strQuery = "INSERT INTO " & strTable & "(" & strFields(0)
			For iPos As Integer = 1 To strFields.Length - 1
				strQuery &= "," & strFields(iPos)
			Next
			If blnUpdateTime Then
				strQuery &= ",UpdateTime,UpdateUser"
			End If
			strQuery &= ")VALUES(" & strFormat(0)
			For iPos As Integer = 1 To strFields.Length - 1
				strQuery &= "," & strFormat(iPos)
			Next
			If blnUpdateTime Then
				' The time comes from the server's own clock expression and the user is written as
				' a quoted ID. For example, the statement ends with ",<server now>,'user1');".
				strQuery &= "," & dbOperate.GetServerNowSql(Database.DateTimeFormat.None) & "," & Me.GetSqlStringValue(usrAccount.UserID)
			End If
			strQuery &= ");"
		End If
		If Not Me.IsNullOrEmptyArray(strFields) And Not String.IsNullOrEmpty(strWhere) Then
			strQuery = "UPDATE " & strTable & " SET " & strFields(0) & "=" & strFormat(0)
			For iPos As Integer = 1 To strFields.Length - 1
				strQuery &= "," & strFields(iPos) & "=" & strFormat(iPos)
			Next
			If blnUpdateTime Then
				' An UPDATE also refreshes UpdateTime and UpdateUser, so a later save guarded on
				' the old UpdateUser will find no match.
				strQuery &= ",UpdateTime=" & dbOperate.GetServerNowSql(Database.DateTimeFormat.None) & ",UpdateUser=" & Me.GetSqlStringValue(usrAccount.UserID)
			End If
			strQuery &= strWhere & ";"
		End If
		If Me.IsNullOrEmptyArray(strFields) And Not String.IsNullOrEmpty(strWhere) Then
			strQuery = "DELETE FROM " & strTable & strWhere & ";"
		End If
		Return strQuery
	End Function

	''' <summary>INSERT文を生成</summary>
	''' <param name="strTable">対象とするテーブル</param>
	''' <param name="dbOperate">データベース操作オブジェクト</param>
	''' <param name="usrAccount">ユーザーアカウントオブジェクト</param>
	''' <param name="strFields">対象とするフィールド一覧</param>
	''' <param name="strValues">フィールド一覧に対応した値一覧</param>
	Private Function getSqlTextForInsert(ByRef strTable As String, ByRef dbOperate As Database, ByRef usrAccount As UserAccount _
								, ByRef strFields As String(), ByRef strValues As String()) As String
		Return Me.getSqlText(strTable, dbOperate, usrAccount, strFields, strValues, Nothing)
	End Function

	''' <summary>UPDATE文を生成</summary>
	''' <param name="strTable">対象とするテーブル</param>
	''' <param name="dbOperate">データベース操作オブジェクト</param>
	''' <param name="usrAccount">ユーザーアカウントオブジェクト</param>
	''' <param name="strFields">対象とするフィールド一覧</param>
	''' <param name="strValues">フィールド一覧に対応した値一覧</param>
	''' <param name="strWhere">条件文(WHERE句より後の部分)</param>
	Private Function getSqlTextForUpdate(ByRef strTable As String, ByRef dbOperate As Database, ByRef usrAccount As UserAccount _
										, ByRef strFields As String(), ByRef strValues As String() _
										, ByRef strWhere As String) As String
		Return Me.getSqlText(strTable, dbOperate, usrAccount, strFields, strValues, strWhere)
	End Function

	''' <summary>WHERE条件に含まれる文字列を生成</summary>
	''' <param name="strFields">選定する条件に使用するフィールド一覧</param>
	''' <param name="datRow">選定する対象のデータ行</param>
	''' <remarks>戻り値は「WHERE」は含まないので、SELECT文を生成する場合は手動で「WHERE」を追加する必要がある</remarks>
	Private Function getSqlWhereFromDataRow(ByRef strFields As String(), ByRef datRow As DataRow) As String
		Dim strWhere As String = String.Empty
		For iField As Integer = 0 To strFields.Length - 1
			Dim strFieldValue As String
			' The form of each condition depends on the runtime type of the value. For example, ID
			' "A", CodeI 3 and a null CodeS give "ID='A' AND CodeI=3 AND CodeS IS NULL".
			If IsDBNull(datRow.Item(strFields(iField))) Then
				strFieldValue = " IS NULL"
			ElseIf TypeOf datRow.Item(strFields(iField)) Is String Then
				strFieldValue = "=" & Me.GetSqlStringValue(DirectCast(datRow.Item(strFields(iField)), String))
			ElseIf TypeOf datRow.Item(strFields(iField)) Is DateTime Then
				' DateTime keys are written as full date and time through the database formatter.
				strFieldValue = "=" & Me.GetSqlDateValue(DirectCast(datRow.Item(strFields(iField)), DateTime), False)
			Else
				' Any other type is turned into text and then into an integer literal, or into a
				' quoted string if it cannot be parsed.
				strFieldValue = "=" & Me.getSqlIntegerValue(Me.GetString(datRow.Item(strFields(iField))))
			End If
			If String.IsNullOrEmpty(strWhere) Then
				strWhere = strFields(iField) & strFieldValue
			Else
				strWhere &= " AND " & strFields(iField) & strFieldValue
			End If
		Next
		Return strWhere
	End Function

#End Region

End Class
End Namespace
