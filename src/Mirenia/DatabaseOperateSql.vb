' Implements the SQL Server version of the shared database interface by holding one SqlConnection
' and the SqlConnectionStringBuilder it was made from. CreatConnection must run before the other
' data methods, because they throw ExceptionDbConnect while Connetion is Nothing. Callers then
' open the connection, get commands, adapters, tables or transactions, and finally close it or
' call Dispose or DestroyConnection. Failures are rethrown as project exceptions whose message
' ends with ERROR_FOOTER and which carry Index. The remaining methods build SQL text fragments:
' quoted literals, REPLACE calls, named parameter placeholders and LIKE clauses.
Option Explicit On

Imports System.Data.Common
Imports System.Data.SqlClient

Namespace Mirenia
	''-------------------------------------------------------------------------------
	''	データベース基本処理 - SQL
	''-------------------------------------------------------------------------------
	Friend Class DatabaseOperateSql
		Implements IDatabaseOperate

		''エラータイトルの後ろにデータベースの種別を表示する
		Friend Const ERROR_FOOTER As String = "(SqlServer)"

		'------------------
		'パラメータ設定
		'------------------

		'データベース接続
		Friend Connetion As SqlConnection = Nothing

		'接続に使用した接続文字列
		Private mConnectionString As SqlConnectionStringBuilder = Nothing

		'エラー時の表示内容に用いる
		Private mIndex As Integer = 0

		''-------------------------------------------------------------------------------
		''	初期化
		''-------------------------------------------------------------------------------
		Friend Sub New()
			'接続初期化
			Connetion = Nothing
		End Sub

		''-------------------------------------------------------------------------------
		''	接続文字列取得
		''-------------------------------------------------------------------------------
		Friend ReadOnly Property ConnectionString() As DbConnectionStringBuilder
			Get
				' Returns a new, empty builder while no connection has been created, so callers
				' never get Nothing; changes made to that temporary builder are not kept.
				Return If(mConnectionString Is Nothing,
						New SqlConnectionStringBuilder(), mConnectionString)
			End Get
		End Property

		''-------------------------------------------------------------------------------
		''	インデックス
		''-------------------------------------------------------------------------------
		Friend Property Index As Integer
			Get
				' Index is only passed into the exceptions this class throws, so it does not
				' change any database behaviour.
				Return mIndex
			End Get
			Set(value As Integer)
				mIndex = value
			End Set
		End Property

		''-------------------------------------------------------------------------------
		''	終了処理
		''-------------------------------------------------------------------------------
		Friend Sub CloseConnection(Optional isMdb As Boolean = False) Implements IDatabaseOperate.CloseConnection
			'未接続なので何もしない
			If Connetion Is Nothing Then Exit Sub

			'接続済みの場合は接続を解放する
			If Connetion.State = ConnectionState.Closed = True Then Exit Sub

			' Only a connection that is not already Closed reaches this point; a failure while
			' closing is rethrown as ExceptionDbConnect with the original as its inner exception.
			Try
				Connetion.Close()
			Catch ex As Exception
				Throw New ExceptionDbConnect(ex.Message & ERROR_FOOTER, ex, mIndex)
			End Try

		End Sub

		''-------------------------------------------------------------------------------
		''	データベース名を付与 
		''-------------------------------------------------------------------------------
		Friend Function ConcatDatabaseName(ByRef strTableName As String) As String Implements IDatabaseOperate.ConcatDatabaseName

			'返却値を初期化
			Dim strResult As String = strTableName

			'オープンしていない場合は何もしない
			If mConnectionString Is Nothing = True Then Return strResult

			'データソースが無い場合は何もしない
			If String.IsNullOrEmpty(mConnectionString.DataSource) = False Then

				'各接続項目の取得
				Dim strServer As String = mConnectionString.DataSource
				' Values the builder does not hold come back as empty strings, and the
				' IsNullOrEmpty checks below then leave those keys out.
				Dim strName As String = mConnectionString.InitialCatalog
				Dim strUser As String = mConnectionString.UserID
				Dim strPass As String = mConnectionString.Password

				'データベース名の設定
				Dim strCreate As String = "ODBC;DRIVER=SQL Server;"
				' For example, DataSource "srv", InitialCatalog "db" and integrated security
				' produce "[ODBC;DRIVER=SQL
				' Server;SERVER=srv;DATABASE=db;Trusted_Connection=Yes;].tbl" for the table name
				' "tbl".
				If String.IsNullOrEmpty(strServer) = False Then strCreate = strCreate & "SERVER=" & strServer & ";"
				If String.IsNullOrEmpty(strName) = False Then strCreate = strCreate & "DATABASE=" & strName & ";"

				' With Windows authentication, any user ID and password stored in the builder are
				' left out of the prefix.
				If mConnectionString.IntegratedSecurity = True Then
					'ユーザー認証にWindows認証
					strCreate &= "Trusted_Connection=Yes;"
				Else
					'ユーザーIDの設定
					If String.IsNullOrEmpty(strUser) = False Then strCreate = strCreate & "UID=" & strUser & ";"
					'パスワードの設定
					If String.IsNullOrEmpty(strPass) = False Then strCreate = strCreate & "PWD=" & strPass & ";"
				End If

				'設定連結
				strResult = "[" & strCreate & "]" & "." & strResult
			End If

			' Without a stored builder, or with an empty DataSource, the table name comes back
			' unchanged; the ByRef argument itself is never modified.
			Return strResult
		End Function

		''-------------------------------------------------------------------------------
		''	データベース接続文字列の生成
		''-------------------------------------------------------------------------------
		Friend Sub CreatConnection(bldBuilder As DbConnectionStringBuilder) Implements IDatabaseOperate.CreatConnection

			'破棄しないと警告が表示される
			DestroyConnection()

			'データベース接続オブジェクト取得
			Connetion = New SqlConnection(bldBuilder.ConnectionString)

			'接続文字列を設定
			mConnectionString = CType(bldBuilder, SqlConnectionStringBuilder)
		End Sub

		''-------------------------------------------------------------------------------
		''	データベース接続文字列の破棄
		''-------------------------------------------------------------------------------
		Friend Sub DestroyConnection() Implements IDatabaseOperate.DestroyConnection

			' Does nothing when no connection exists, so it can be called repeatedly, as
			' CreatConnection and Dispose do.
			If Connetion Is Nothing = False Then

				' The Finally block clears the pool and disposes the connection even when Close
				' throws.
				Try

					'接続されている場合
					If Connetion.State = ConnectionState.Closed = False Then
						Connetion.Close()
					End If

				Finally
					'接続プールのクリア
					SqlConnection.ClearPool(Connetion)

					' ClearPool runs before Dispose because it needs this connection to find its
					' pool.
					Connetion.Dispose()

				End Try

				' After this line the other methods treat the object as unconnected until
				' CreatConnection runs again.
				Connetion = Nothing

			End If

		End Sub

		''-------------------------------------------------------------------------------
		''	終了処理
		''-------------------------------------------------------------------------------
		Friend Sub Dispose() Implements IDatabaseOperate.Dispose
			' Dispose only releases the connection; a later CreatConnection call makes the object
			' usable again.
			DestroyConnection()
		End Sub

		''-------------------------------------------------------------------------------
		''	データアダプタの取得
		''-------------------------------------------------------------------------------
		Friend Function GetDataAdapter(ByRef strSql As String) As DbDataAdapter
			' Builds a command on the current connection from the SQL text, then lets the
			' DbCommand overload wrap it in an adapter.
			Dim cmdCommand As SqlCommand = CType(GetDataCommand(strSql), SqlCommand)

			Dim adpAdapter As SqlDataAdapter = CType(GetDataAdapter(cmdCommand), SqlDataAdapter)
			cmdCommand.Dispose()
			cmdCommand = Nothing

			Return adpAdapter
		End Function

		''-------------------------------------------------------------------------------
		''	データアダプタの取得
		''-------------------------------------------------------------------------------
		Friend Function GetDataAdapter(cmdCommand As DbCommand) As DbDataAdapter Implements IDatabaseOperate.GetDataAdapter
			' The adapter is only built here, not filled, so the connection does not need to be
			' open yet.
			If Connetion Is Nothing Then
				Throw New ExceptionDbConnect("接続が作成されていません。" & ERROR_FOOTER, mIndex)
			End If

			'該当クエリでデータを取得
			Dim adpAdapter As SqlDataAdapter = Nothing
			' The error is kept and thrown after the Try block, once any partly built adapter has
			' been released.
			Dim errCatch As ExceptionDbConnect = Nothing

			Try
				' The command must be a SqlCommand; any other DbCommand fails the cast and comes
				' back as ExceptionDbConnect.
				adpAdapter = New SqlDataAdapter(CType(cmdCommand, SqlCommand))
			Catch ex As Exception
				'例外発生
				errCatch = New ExceptionDbConnect(ex.Message & ERROR_FOOTER, ex, mIndex)

				'データベースの操作を解放
				If adpAdapter Is Nothing = False Then
					adpAdapter.Dispose()
					adpAdapter = Nothing
				End If
			End Try

			If errCatch Is Nothing = False Then
				'エラーが発生している場合
				Throw errCatch
			End If

			Return adpAdapter
		End Function

		''-------------------------------------------------------------------------------
		''	データコマンドの取得
		''-------------------------------------------------------------------------------
		Friend Function GetDataCommand(ByRef strSql As String) As DbCommand Implements IDatabaseOperate.GetDataCommand
			' The command is bound to Connetion but the connection is not opened here; the caller
			' owns the returned command and must dispose it.
			If Connetion Is Nothing Then
				Throw New ExceptionDbConnect("接続が作成されていません。" & ERROR_FOOTER, mIndex)
			End If

			'プロパティ⇒SqlCommand経由でコマンドを取得する【かなり高速】
			Dim cmdCommand As SqlCommand = Connetion.CreateCommand
			cmdCommand.CommandText = strSql
			Return cmdCommand
		End Function

		''-------------------------------------------------------------------------------
		''	データテーブルの取得
		''-------------------------------------------------------------------------------
		Friend Function GetDataTable(ByRef strSql As String) As DataTable
			' The command is created inside the Try so the Finally block disposes it whether Fill
			' succeeds or throws.
			Dim cmdCommand As SqlCommand = Nothing
			Try
				cmdCommand = CType(GetDataCommand(strSql), SqlCommand)

				'該当クエリでデータを取得
				Return GetDataTable(cmdCommand)
			Finally
				If cmdCommand Is Nothing = False Then
					cmdCommand.Dispose()
					cmdCommand = Nothing
				End If
			End Try
		End Function

		''-------------------------------------------------------------------------------
		''	データテーブルの取得
		''-------------------------------------------------------------------------------
		Friend Function GetDataTable(cmdCommand As DbCommand) As DataTable Implements IDatabaseOperate.GetDataTable
			' Fill opens a closed connection itself and closes it again afterwards, so an explicit
			' OpenConnection call is not needed for a single query.
			If Connetion Is Nothing Then
				Throw New ExceptionDbConnect("接続が作成されていません。" & ERROR_FOOTER, mIndex)
			End If

			'該当クエリでデータを取得
			Dim tblResult As DataTable = Nothing
			Dim adpAdapter As SqlDataAdapter = Nothing
			' Read failures come back as ExceptionDbSelect, unlike the connection errors thrown
			' elsewhere, so callers can tell the two apart.
			Dim errCatch As ExceptionDbSelect = Nothing

			Try
				adpAdapter = New SqlDataAdapter(CType(cmdCommand, SqlCommand))
				tblResult = New DataTable()
				' A query that returns no rows still gives a table with its columns and zero rows.
				adpAdapter.Fill(tblResult)
			Catch ex As Exception
				'例外発生
				errCatch = New ExceptionDbSelect(ex.Message & ERROR_FOOTER, ex, mIndex)

				'データベースから取得したレコードセットを解放
				If tblResult Is Nothing = False Then
					' A partly filled table is disposed so that on failure the caller gets only
					' the exception and never a partial result.
					tblResult.Dispose()
					tblResult = Nothing
				End If
			Finally
				'データベースの操作を解放
				If adpAdapter Is Nothing = False Then
					adpAdapter.Dispose()
					adpAdapter = Nothing
				End If
			End Try

			If errCatch Is Nothing = False Then
				'エラーが発生している場合
				Throw errCatch
			End If

			Return tblResult
		End Function

		''-------------------------------------------------------------------------------
		''	データベーストランザクション生成
		''-------------------------------------------------------------------------------
		Friend Function GetDataTransaction(enmLevel As IsolationLevel) As DbTransaction Implements IDatabaseOperate.GetDataTransaction
			' BeginTransaction needs an open connection, so OpenConnection has to be called first;
			' a closed connection fails and comes back as ExceptionDbUpdate.
			If Connetion Is Nothing Then
				Throw New ExceptionDbConnect("接続が作成されていません。" & ERROR_FOOTER, mIndex)
			End If

			Dim tsnTransaction As SqlTransaction = Nothing
			Dim errCatch As ExceptionDbUpdate = Nothing

			Try
				'トランザクション開始
				tsnTransaction = Connetion.BeginTransaction(enmLevel)
			Catch ex As Exception
				errCatch = New ExceptionDbUpdate(ex.Message & ERROR_FOOTER, ex, mIndex)

				If tsnTransaction Is Nothing = False Then
					tsnTransaction.Dispose()
					tsnTransaction = Nothing
				End If
			End Try

			If errCatch Is Nothing = False Then
				Throw errCatch
			End If

			' The caller owns the transaction and must commit or roll it back and then dispose it.
			Return tsnTransaction
		End Function

		''-------------------------------------------------------------------------------
		''	データベース接続オープン
		''-------------------------------------------------------------------------------
		Friend Sub OpenConnection(Optional isMdb As Boolean = False) Implements IDatabaseOperate.OpenConnection
			' Unlike the other guards, Nothing here means CreatConnection has never run or
			' DestroyConnection has since cleared it.
			If Connetion Is Nothing Then
				Throw New ExceptionDbConnect("有効な接続が作成されていません。" & ERROR_FOOTER, mIndex)
			End If

			'接続済みの場合は何もしない
			If Connetion.State = ConnectionState.Open = True Then Exit Sub

			Try
				'万が一、処理中である場合にはクローズ
				If Connetion.State <> ConnectionState.Closed = True Then
					Connetion.Close()
				End If
				Connetion.Open()
			Catch ex As Exception
				Throw New ExceptionDbConnect(ex.Message & ERROR_FOOTER, ex, mIndex)
			End Try

		End Sub

		''' <summary>指定した表の指定した列を含むインデックスが存在するか確認します。</summary>
		''' <param name="tableName">表の名前</param>
		''' <param name="columnName">列の名前</param>
		''' <returns>存在するならtrue、しないならfalse</returns>
		Public Function HasIndexContainsColumn(tableName As String, columnName As String) As Boolean Implements IDatabaseOperate.HasIndexContainsColumn
			' Nothing and empty names get different messages, and both are wrapped in
			' ExceptionCommon with the matching argument exception as the inner one.
			If tableName Is Nothing Then Throw New ExceptionCommon("テーブル名の指定が無効です。", New ArgumentNullException("tableName"))
			If tableName.Length < 1 Then Throw New ExceptionCommon("テーブル名が指定されていません。", New ArgumentException("tableNameは空文字列にはできません。", "tableName"))
			If columnName Is Nothing Then Throw New ExceptionCommon("列名の指定が無効です。", New ArgumentNullException("columnName"))
			If columnName.Length < 1 Then Throw New ExceptionCommon("列名が指定されていません。", New ArgumentException("columnNameは空文字列にはできません。", "columnName"))

			' True means this call opened the connection and must close it in Finally; a
			' connection the caller already opened stays open.
			Dim closingConnection As Boolean = False
			Try
				If Connetion Is Nothing Then
					CreatConnection(mConnectionString)
					closingConnection = True
				Else
					closingConnection = Connetion.State <> ConnectionState.Open
				End If
				If closingConnection Then OpenConnection()

				' The IndexColumns restriction array holds catalog, owner, table, constraint and
				' column in that order; entries left as Nothing do not filter.
				Dim column As String() = New String(4) {}
				column(2) = tableName
				column(4) = columnName
				Dim schema As DataTable = Connetion.GetSchema("IndexColumns", column)
				' Any returned row means at least one index on the table includes the column.
				Return schema.AsEnumerable().Any()

			Catch dbd As MessageDialogErrorException
				' MessageDialogErrorException is rethrown unchanged, and every other exception is
				' wrapped as ExceptionDbSelect.
				Throw
			Catch ex As Exception
				Throw New ExceptionDbSelect("インデックス情報検索でエラーが発生しました。", ex, mIndex)
			Finally
				If closingConnection Then CloseConnection()
			End Try
		End Function

		''' <summary>渡された値をSQLの文字列として動作する形で囲う</summary>
		''' <param name="value">変換する値</param>
		''' <param name="multiByte">多バイト&Unicodeならtrue、シングルバイト&ANSIならfalse</param>
		''' <returns>値が文字列ならシングルクオートで囲ってあるもの、nullならNULLの文字列</returns>
		Public Function GetSqlString(value As String, multiByte As Boolean) As String Implements IDatabaseOperate.GetSqlString
			' Nothing becomes the unquoted keyword NULL, so it can be used directly as a SQL
			' value.
			If value Is Nothing Then Return "NULL"
			' Doubling each single quote keeps the value inside the literal; for example O'Neil
			' with multiByte True becomes N'O''Neil'.
			Dim replaced As String = value.Replace("'", "''")
			Return If(multiByte,
				"N'" & replaced & "'",
				"'" & replaced & "'")
		End Function

		Public Function QuerySetParametors(queryBody As String, ParamArray params As String()) As String Implements IDatabaseOperate.QuerySetParametors
			' Each name gets an "@" prefix unless it already has one; for example ("WHERE id =
			' {0}", "id") gives "WHERE id = @id".
			Return String.Format(queryBody, params.Select(Function(s) If(s.StartsWith("@"), s, "@" & s)).ToArray)
		End Function

		''' <summary>文字の置換を行うクエリを生成する</summary>
		''' <param name="builder">生成中のクエリ</param>
		''' <param name="replaceFrom">置換前の値</param>
		''' <param name="replaceTo">置換後の値</param>
		''' <param name="multibyte">多バイト&Unicodeならtrue、シングルバイト&ANSIならfalse。値を文字列に変換するのに使う</param>
		''' <param name="collate">SQL Server専用：文字比較方法</param>
		Public Sub WrapQueryReplace(builder As Text.StringBuilder, replaceFrom As String, replaceTo As String, multibyte As Boolean, Optional collate As String = "") Implements IDatabaseOperate.WrapQueryReplace
			' The text already in the builder becomes the first REPLACE argument, and collate is
			' appended right after it.
			builder.Insert(0, "REPLACE(")
			' For example, builder "col", "-" to "_", multiByte False and collate " COLLATE X"
			' give "REPLACE(col COLLATE X,'-','_')"; collate needs its own leading space.
			builder.AppendFormat("{2},{0},{1})", GetSqlString(replaceFrom, multibyte), GetSqlString(replaceTo, multibyte), collate)
		End Sub

		Public Function WrapQueryReplace(item As String, replaceFrom As String, replaceTo As String, multiByte As Boolean) As String Implements IDatabaseOperate.WrapQueryReplace
			' item is inserted as given, so it must already be a valid column name or expression;
			' only the two replacement values are quoted.
			Return "Replace(" & item & "," & GetSqlString(replaceFrom, multiByte) & ", " & GetSqlString(replaceTo, multiByte) & ")"
		End Function

		Public Function LikeHiphenNormalize(column As String, value As String) As String Implements IDatabaseOperate.LikeHiphenNormalize
			' value is appended without quoting, so the caller passes a literal that is already
			' quoted (for example from GetSqlString) or a parameter name.
			Return IDatabaseOperateDefaults.WideRipToQuery(Me, column) & " LIKE " & value
		End Function
	End Class
End Namespace
