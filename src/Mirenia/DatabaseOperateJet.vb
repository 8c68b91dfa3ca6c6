' Wraps one OleDb connection to a Jet .mdb file behind IDatabaseOperate and adds SQL text helpers
' for that dialect. CreatConnection builds the connection and keeps its builder, and later calls
' reuse both. Those calls are ConcatDatabaseName, GetDataCommand, GetDataAdapter, GetDataTable,
' GetDataTransaction and HasIndexContainsColumn. OpenConnection and CloseConnection act only when
' called with True, and DestroyConnection/Dispose release the connection. Failures are rethrown as
' ExceptionDbConnect, ExceptionDbSelect or ExceptionDbUpdate, each carrying Index. GetDataTable
' retries a fixed set of native error codes before giving up.
Imports System.Data.OleDb
Namespace Mirenia
Friend Class DatabaseOperateJet :Implements IDatabaseOperate
	''' <summary>
	''' Appended to most connection and adapter error messages so the text shows which database kind
	''' raised it.
	''' </summary>
	Friend Const ERROR_FOOTER As String = "(Jet *.mdb)"
	
	'SELECT文が、編集中のため実行されませんでした
	Friend Const NATIVE_ERR_MDBLOCKED As Long = -544083682
	
	'JETでファイルが開かれていないデータベース エラー
	Friend Const NATIVE_ERR_MDBBLOKEN As Long = -67306500
	
	'別の操作が競合中なので完了できません
	Friend Const NATIVE_ERR_MDBBUSY As Long = -67044352
	
	'レコードの編集中にエラー が発生し、編集が取り消されました
	Friend Const NATIVE_ERR_MDBLOCK As Long = -72156238
	
	'JETエンジンに障害がありました）
	Friend Const NATIVE_ERR_MDBBREAK As Long = -536544438
	Friend Const NATIVE_ERR_MDBBREAK2 As Long = -78972086
	
	'アクセス許可が不十分なため、データベース エンジンは指定の操作を実行できません
	Friend Const NATIVE_ERR_MDBADMIN As Long = -536937472
	
	'JET が不明なファイル形式を読み込みました
	Friend Const NATIVE_ERR_MDBUNKNOWN As Long = -536544260
	Friend Const NATIVE_ERR_MDBUNKNOWN2 As Long = -534578963
	
	'インストール ファイルが削除されたかファイルの内容が異常
	Friend Const NATIVE_ERR_MDBREMOVE As Long = -534774783
	
	'ファイルのテーブルを探します。ファイル名を正しく入力してください
	Friend Const NATIVE_ERR_MDBTABLEUNKNOWN As Long = -524420377
	
	'対象のファイルは、ネットワーク上に存在しているか？
	Friend Const NATIVE_ERR_NETWORK As Long = -66913278
	
	'メモ帳で開いてpsi-ns部のキーワードを編集していた場合は、閉じてください。
	Friend Const NATIVE_ERR_ACCDBACTIVE As Long = -69338147
	
	' 統計処理で本稼働をコピーしようとしたとき
	' {0}'に対するアクセス許可がありません
	Friend Const NATIVE_ERR_ACCDBWRITE As Long = -198839259
	Friend Const NATIVE_ERR_ACCDBSERCH As Long = -534643712
	Friend Const NATIVE_ERR_ACCDBADMIN As Long = -579929088

    Friend Const NATIVE_ERR_VIOLATE_UNIQ_CONSTRAINT As Long =
         -105121349
    
    Friend Const FILE_EXT As String = "mdb"

	''' <summary>
	''' The live connection; Nothing until CreatConnection runs and again after DestroyConnection.
	''' Every method that needs it checks for Nothing first.
	''' </summary>
	Friend Connetion As OleDbConnection = Nothing
    ''' <summary>
    ''' The builder given to CreatConnection, kept so ConcatDatabaseName can read the file and
    ''' password and HasIndexContainsColumn can rebuild the connection.
    ''' </summary>
    Private mConnectionString As OleDbConnectionStringBuilder = Nothing
    ''' <summary>
    ''' Passed into every exception this class throws, so a caller can tell which database instance
    ''' failed.
    ''' </summary>
    Private mIndex As Integer = 0

    Friend Sub New()
        Connetion = Nothing
        mConnectionString = Nothing
    End Sub

    ''' <summary>
    ''' Returns the builder's Jet database password entry, or an empty string when the key is
    ''' absent.
    ''' </summary>
    Friend Shared Function GetPassword(ByRef bldBuilder As OleDbConnectionStringBuilder) As String
        Dim pass As Object = Nothing
        If bldBuilder.TryGetValue("Jet OLEDB:Database Password", pass) Then
            Return pass
        Else
            Return String.Empty
        End If
    End Function
    '■インスタンスプロパティ■
    Friend Property Index As Integer
        Get
            Return mIndex
        End Get
        Set(ByVal Value As Integer)
            mIndex = Value
        End Set
    End Property
    ''' <summary>
    ''' When no builder has been stored yet, a new empty builder is returned instead of Nothing, and
    ''' changes made to it are not kept by this object.
    ''' </summary>
    Friend ReadOnly Property ConnectionString() As System.Data.Common.DbConnectionStringBuilder
        Get
            If mConnectionString Is Nothing Then
                Return New OleDbConnectionStringBuilder
            Else
                Return mConnectionString
            End If
        End Get
    End Property

	'■メソッド■
	Friend Sub CloseConnection(Optional ByVal isMdb As Boolean = False) _
        Implements IDatabaseOperate.CloseConnection

		'MDBデータベース以外は接続しない
        If Not isMdb Then Exit Sub

        '■既に接続が開放されている場合■
        If Connetion Is Nothing Then Exit Sub
        '■実際にConnectionStateを求める■
        If Connetion.State = ConnectionState.Closed Then Exit Sub

        '■接続をクローズする■
        Try
            Connetion.Close()
        Catch ex As Exception
            Dim strMsg As String = ex.Message & ERROR_FOOTER
            Throw New ExceptionDbConnect(strMsg, ex, mIndex)
        End Try
	End Sub

    ''' <summary>
    ''' Turns a bare table name into a Jet external-database reference to the stored file. For
    ''' example, DataSource x.mdb and table T give [x.mdb].T, or [MS Access;DATABASE=x.mdb;PWD=p].T
    ''' when password p is set. With no builder or an empty DataSource, the name comes back
    ''' unchanged.
    ''' </summary>
    Friend Function ConcatDatabaseName(ByRef strTableName As String) As String Implements IDatabaseOperate.ConcatDatabaseName
        Dim strSql As String = strTableName
        If mConnectionString IsNot Nothing Then
            If Not String.IsNullOrEmpty(mConnectionString.DataSource) Then
                Dim dir = mConnectionString.DataSource
                Dim pass = GetPassword(mConnectionString)
                If String.IsNullOrEmpty(pass) Then
                    strSql = "[" & dir & "]." & strSql
                Else
                    strSql = "[MS Access;DATABASE=" & dir & ";PWD=" & pass & "]." & strSql
                End If
            End If
        End If
        Return strSql
    End Function

	Friend Sub CreatConnection(ByVal bldBuilder As System.Data.Common.DbConnectionStringBuilder) _
        Implements IDatabaseOperate.CreatConnection
		'事前に解放
        DestroyConnection()
		'接続オブジェクトを作成
		Connetion = New System.Data.OleDb.OleDbConnection(bldBuilder.ConnectionString)
        ' The connection is created but not opened here; the builder is kept for the later calls
        ' that read it.
        mConnectionString = bldBuilder
	End Sub
	
	Friend Sub DestroyConnection() _
        Implements IDatabaseOperate.DestroyConnection
        ' Calling this again after the connection is gone does nothing.
        If Connetion Is Nothing Then Exit Sub
		Try
			' The object pool is released only when the connection was actually open.
			If Connetion.State <> ConnectionState.Closed Then
				Connetion.Close()
                ' ObjectPoolingをTrueにしていても明示的に開放したいケースがあるのだろうか？→有るっぽい
				System.Data.OleDb.OleDbConnection.ReleaseObjectPool()
			End If
		Finally
			' Runs even when Close throws, so the field is always cleared and CreatConnection can
			' start fresh.
			Connetion.Dispose()
			Connetion = Nothing
		End Try
	End Sub
	
	Friend Sub Dispose() _
        Implements IDatabaseOperate.Dispose
        '実体の接続先リソース開放
        DestroyConnection()
	End Sub
	
	''' <summary>
	''' Builds a command for the text and wraps it in an adapter. The command is not disposed here
	''' because the adapter uses it as its select command.
	''' </summary>
	Friend Function GetDataAdapter(ByRef strSql As String) As System.Data.Common.DbDataAdapter
		Dim cmdCommand As OleDbCommand = GetDataCommand(strSql)
		Dim adpAdapter As OleDbDataAdapter = GetDataAdapter(cmdCommand)
		cmdCommand = Nothing
		
		GetDataAdapter = adpAdapter
	End Function
	
	''' <summary>
	''' Requires CreatConnection to have run first; otherwise it throws ExceptionDbConnect. Any
	''' failure while constructing the adapter is held and rethrown after the Try with ERROR_FOOTER
	''' appended.
	''' </summary>
	Friend Function GetDataAdapter(ByVal cmdCommand As System.Data.Common.DbCommand) As System.Data.Common.DbDataAdapter _
        Implements IDatabaseOperate.GetDataAdapter
		Dim daAdapter As OleDbDataAdapter
		Dim exErr As ExceptionDbConnect
		Dim strMsg As String
		
		'■事前チェック■
		If (Connetion Is Nothing) Then
			'接続が作成されていません
			strMsg = "接続が作成されていません。" & ERROR_FOOTER
			Throw New ExceptionDbConnect(strMsg, mIndex)
		End If
		
		'■変数定義■
		daAdapter = Nothing
		exErr = Nothing
		
		'■SQL実行オブジェクトを取得する■
		Try
			daAdapter = New System.Data.OleDb.OleDbDataAdapter(cmdCommand)
		Catch ex As Exception
			strMsg = ex.Message & ERROR_FOOTER
			exErr = New ExceptionDbConnect(strMsg, ex, mIndex)
			If (Not daAdapter Is Nothing) Then
				daAdapter.Dispose()
				daAdapter = Nothing
			End If
		End Try
		If (Not exErr Is Nothing) Then Throw exErr
		
		GetDataAdapter = daAdapter
	End Function
	
	''' <summary>
	''' The command is bound to the current connection but the connection is not opened; the caller
	''' owns and disposes the returned command.
	''' </summary>
	Friend Function GetDataCommand(ByRef strSql As String) As System.Data.Common.DbCommand _
        Implements IDatabaseOperate.GetDataCommand
		Dim cmdCommand As OleDbCommand
		Dim strMsg As String
		
		'■事前チェック■
		If (Connetion Is Nothing) Then
			'接続が作成されていません
			strMsg = "接続が作成されていません。" & ERROR_FOOTER
			Throw New ExceptionDbConnect(strMsg, mIndex)
		End If
		
		'■SQL実行オブジェクトを取得する■
		cmdCommand = Connetion.CreateCommand
		cmdCommand.CommandText = strSql
		
		GetDataCommand = cmdCommand
	End Function
	
	''' <summary>
	''' The temporary command is disposed as soon as the table is filled, since nothing else keeps
	''' it.
	''' </summary>
	Friend Function GetDataTable(ByRef strSql As String) As System.Data.DataTable
		Dim cmdCommand As OleDbCommand = GetDataCommand(strSql)
		Dim dtbDataTable As DataTable = GetDataTable(cmdCommand)
		cmdCommand.Dispose()
		cmdCommand = Nothing
		
		GetDataTable = dtbDataTable
	End Function
	
	''' <summary>
	''' Fills a new DataTable through a fresh adapter each attempt; the adapter is disposed in
	''' Finally on every path. Errors are collected in dbDbSelect and thrown after the loop, and the
	''' partly filled table is disposed.
	''' </summary>
	Friend Function GetDataTable(ByVal cmdCommand As System.Data.Common.DbCommand) As DataTable _
        Implements IDatabaseOperate.GetDataTable
		Dim dtbDataTable As DataTable
		Dim adpAdapter As OleDbDataAdapter
		Dim dbDbSelect As ExceptionDbSelect
		Dim intCnt As Integer
		Dim strMsg As String

        '■事前チェック■
        If (Connetion Is Nothing) Then
            '接続が作成されていません
            strMsg = "接続が作成されていません。"
            Throw New ExceptionDbConnect(strMsg, mIndex)
        End If

        '■変数定義■
        dtbDataTable = Nothing
        adpAdapter = Nothing
        dbDbSelect = Nothing
        intCnt = 0

        '■処理ループ開始■
        Do
            Try
                '■データアダプタの生成■
                adpAdapter = New OleDbDataAdapter(cmdCommand)
                dtbDataTable = New DataTable
                '■データテーブルの生成■
                adpAdapter.Fill(dtbDataTable)

            Catch oleEx As OleDbException
                ' Only the first provider error's native code is used to choose the case.
                Select Case oleEx.Errors(0).NativeError
                    '以下の場合、リトライ指定とする
                    '・該当ファイルが編集中のため実行されませんでした
                    '・別の操作が競合中なので完了できません
                    Case NATIVE_ERR_MDBLOCKED, NATIVE_ERR_MDBBUSY, NATIVE_ERR_MDBBLOKEN, NATIVE_ERR_MDBADMIN, NATIVE_ERR_MDBUNKNOWN, NATIVE_ERR_ACCDBACTIVE, NATIVE_ERR_ACCDBSERCH, NATIVE_ERR_ACCDBADMIN
                        ' Up to three retries, for four attempts in all. If the first through
                        ' third attempts fail with a listed code, intCnt goes 0→1→2→3 with a sleep
                        ' each time. A fourth failure then falls through and is wrapped in
                        ' ExceptionDbSelect.
                        If (intCnt < 3) Then
                            Threading.Thread.Sleep(Database.UPDATE_RETRY_SLEEP)
                            intCnt = intCnt + 1
                            ' Jumps back to Do after Finally has disposed the adapter, so the next
                            ' attempt builds a new one.
                            Continue Do
                        End If

                        strMsg = oleEx.Message
                        dbDbSelect = New ExceptionDbSelect(strMsg, oleEx, mIndex)
                        If (Not dtbDataTable Is Nothing) Then
                            dtbDataTable.Dispose()
                            dtbDataTable = Nothing
                        End If
                    Case NATIVE_ERR_MDBBREAK, NATIVE_ERR_MDBBREAK2
                        'データベースに障害が発生しました。
                        '最新データのバックアップが取得されていれば、そのデータに差し替えてください。
                        '最新データのバックアップが取得されていない場合、またはバックアップデータを差し替えても
                        '問題が解決しない場合は、バックアップからデータをリストアしてください。
                        strMsg = "データベースに障害が発生しました。↓速やかに全てのシステムを終了してください。"
                        dbDbSelect = New ExceptionDbSelect(strMsg, oleEx, mIndex)
                    Case NATIVE_ERR_MDBTABLEUNKNOWN, NATIVE_ERR_NETWORK
                        'ネットワークエラー
                        strMsg = "システムの状態を確認して、再起動してください。"
                        dbDbSelect = New ExceptionDbSelect(strMsg, oleEx, mIndex)
                    Case NATIVE_ERR_MDBREMOVE, NATIVE_ERR_MDBUNKNOWN2
                        '解説
                        '存在しない選挙データを開こうとした場合に表示されます。
                        '該当の選挙が削除されたか、またはデータが壊れている可能性が御座います。
                        strMsg = "指定の選挙台帳が見つかりませんでした。"
                        dbDbSelect = New ExceptionDbSelect(strMsg, oleEx, mIndex)
                    Case Else
                        ' Unlisted codes keep the provider text with the native code appended
                        ' directly after it.
                        strMsg = oleEx.Message & oleEx.Errors(0).NativeError
                        dbDbSelect = New ExceptionDbSelect(strMsg, oleEx, mIndex)
                End Select
                If (Not dtbDataTable Is Nothing) Then
                    dtbDataTable.Dispose()
                    dtbDataTable = Nothing
                End If
            Catch ex As Exception
                strMsg = ex.Message
                dbDbSelect = New ExceptionDbSelect(strMsg, ex, mIndex)
                If (Not dtbDataTable Is Nothing) Then
                    dtbDataTable.Dispose()
                    dtbDataTable = Nothing
                End If
            Finally
                If (Not adpAdapter Is Nothing) Then
                    adpAdapter.Dispose()
                    adpAdapter = Nothing
                End If
            End Try

            ' Reached after success or a non-retried error; only Continue Do in the retry case
            ' loops again.
            Exit Do
        Loop

        If (Not dbDbSelect Is Nothing) Then Throw dbDbSelect

        GetDataTable = dtbDataTable
    End Function
	
	''' <summary>
	''' Opens the connection itself whenever it is Closed, without the isMdb check OpenConnection
	''' uses. The loop keeps polling until the state reads Open, then begins a transaction at the
	''' requested isolation level. A BeginTransaction failure is rethrown as ExceptionDbUpdate.
	''' </summary>
	Friend Function GetDataTransaction(ByVal enmLevel As System.Data.IsolationLevel) As System.Data.Common.DbTransaction _
        Implements IDatabaseOperate.GetDataTransaction
		Dim trxAction As OleDbTransaction
		Dim exErr As ExceptionDbUpdate
		Dim strMsg As String
		
		'■事前チェック■
		If (Connetion Is Nothing) Then
			'接続が作成されていません
			strMsg = "接続が作成されていません。" & ERROR_FOOTER
			Throw New ExceptionDbConnect(strMsg, mIndex)
		End If
		
		'■コネクションが有効になるまで待つ■
		Do Until (Connetion.State = ConnectionState.Open)
			If (Connetion.State = ConnectionState.Closed) Then
				Connetion.Open()
			End If
		Loop
		
		'■変数定義■
		trxAction = Nothing
		exErr = Nothing
		
		'■トランザクションの生成■
		Try
			trxAction = Connetion.BeginTransaction(enmLevel)
		Catch ex As Exception
			strMsg = ex.Message
			exErr = New ExceptionDbUpdate(strMsg, ex, mIndex)
			If (Not trxAction Is Nothing) Then
				trxAction.Dispose()
				trxAction = Nothing
			End If
		End Try
		
		If (Not exErr Is Nothing) Then Throw exErr
		
		GetDataTransaction = trxAction
	End Function
	
	''' <summary>
	''' Unless isMdb is True, this returns without touching the connection.
	''' </summary>
	Friend Sub OpenConnection(Optional ByVal isMdb As Boolean = False) _
        Implements IDatabaseOperate.OpenConnection
		'MDBデータベース以外は接続しない
        If Not isMdb Then Exit Sub

		Dim strMsg As String

		'■事前チェック■
		If (Connetion Is Nothing) Then
			strMsg = "有効な接続が作成されていません。" & ERROR_FOOTER
			Throw New ExceptionDbConnect(strMsg, mIndex)
		End If
		
		'■オープン済みの場合■
		If (Connetion.State = ConnectionState.Open) Then Exit Sub
		
		'■オープンされていない場合（もしくは状態が不定の場合）■
		Try
			' A state that is neither Open nor Closed is first closed so that Open starts from
			' Closed.
			If (Connetion.State <> ConnectionState.Closed) Then Connetion.Close()
			Connetion.Open()
		Catch oleEx As Exception
			strMsg = "指定の選挙台帳が見つかりませんでした。"
			' Every open failure raises the same fixed message, and the caught exception is not
			' passed along as the inner exception.
			Throw New ExceptionDbConnect(strMsg, mIndex)
		End Try
	End Sub

    ''' <summary>
    ''' Looks up the provider's restriction layout for the Indexes collection and filters the index
    ''' schema by table name only. It then reports whether any index row names the column. A
    ''' connection it had to create or open is closed again in Finally; one that was already open is
    ''' left open.
    ''' </summary>
    Public Function HasIndexContainsColumn(tableName As String, columnName As String) As Boolean _
        Implements IDatabaseOperate.HasIndexContainsColumn
		'■事前チェック■
        If (tableName Is Nothing) Then
            Dim strMsgA As String = "テーブル名の指定が無効です。"
            Throw New ExceptionCommon(strMsgA, New ArgumentNullException("tableName"))
        End If
        If (tableName.Length < 1) Then
            Dim strMsgA As String = "テーブル名が指定されていません。"
            Throw New ExceptionCommon(strMsgA, New ArgumentException("tableNameは空文字列にはできません。", "tableName"))
        End If

        If (columnName Is Nothing) Then
            Dim strMsgA As String = "列名の指定が無効です。"
            Throw New ExceptionCommon(strMsgA, New ArgumentNullException("columnName"))
        End If
        If (columnName.Length < 1) Then
            Dim strMsgA As String = "列名が指定されていません。"
            Throw New ExceptionCommon(strMsgA, New ArgumentException("columnNameは空文字列にはできません。", "columnName"))
        End If

		Dim res As Boolean
		Dim blnConnect As Boolean
				
		'■事前処理■
		blnConnect = False
		Try
			If (Me.Connetion Is Nothing) Then
				Me.CreatConnection(Me.mConnectionString)
				blnConnect = True
				
			Else
				'■値セット■
				blnConnect = Not (Me.Connetion.State = ConnectionState.Open)
			End If
			If (blnConnect) Then
				Me.OpenConnection(True)
			End If
			
			'■スキーマからTableコレクションを取得■
            Dim tblRestrictions As DataTable = Me.Connetion.GetSchema("Restrictions")

            Dim drwTableNames As DataRow() = tblRestrictions.Select("[CollectionName]='Indexes'", "RestrictionNumber")

            ' Maps each restriction name to its zero-based slot. For example, a TABLE_NAME row
            ' with RestrictionNumber 5 gives slot 4.
            Dim dicColumnState As Generic.Dictionary(Of String, Integer) = drwTableNames.ToDictionary(Function(r) r.Field(Of String)("RestrictionName"), Function(r) r.Field(Of Integer)("RestrictionNumber") - 1)

            '■インデクスを取得■
            Dim restrictions(dicColumnState.Count - 1) As String
            restrictions(dicColumnState("TABLE_NAME")) = tableName
            Dim res2 As DataTable = Me.Connetion.GetSchema("Indexes", restrictions)
            res = res2.AsEnumerable.Any(Function(r) r.Field(Of String)("COLUMN_NAME") = columnName)

		Catch ex As MessageDialogErrorException
			'ユーザー操作で中止された場合
			Throw

        Catch ex As Exception
            Dim strMsgA As String = "インデックス情報検索でエラーが発生しました。"
            Throw New ExceptionDbSelect(strMsgA, ex, mIndex)

        Finally
			If (blnConnect) Then
				Me.CloseConnection(True)
			End If
		End Try
		
		'■正常返答■
		HasIndexContainsColumn = res
	End Function
	
	''' <summary>
	''' Chooses the saved-file extension from AppGlobal.System.UsePasswordZip. MDB and any value not
	''' listed keep mdb, PasswordZip gives zip and Encryption gives tlc. With withPeriod True, a dot
	''' is prepended, as in .zip.
	''' </summary>
	Friend Shared Function SavingExt(Optional ByVal withPeriod As Boolean = True) As String
		Dim stf As String
		
		stf = DatabaseOperateJet.FILE_EXT
		
		Select Case AppGlobal.System.UsePasswordZip
			Case UsePasswordZipKind.MDB
			Case UsePasswordZipKind.PasswordZip
				stf = "zip"
			Case UsePasswordZipKind.Encryption
				stf = "tlc"
		End Select
		
		If (withPeriod) Then stf = "." & stf
		
		Return stf
	End Function
	
	''' <summary>
	''' Nothing becomes the unquoted NULL keyword. Any other value is wrapped in single quotes with
	''' inner quotes doubled, so it's becomes 'it''s'. multiByte does not change the result.
	''' </summary>
	Public Function GetSqlString(ByVal value As String, ByVal multiByte As Boolean) As String Implements IDatabaseOperate.GetSqlString
		'クォートの場合は２重にする
		If value Is Nothing Then
			Return "NULL"
		Else
			Return "'" & value.Replace("'", "''") & "'"
		End If
	End Function
	
	''' <summary>
	''' Only the count of params matters. Each {n} placeholder becomes a positional ? marker, so
	''' "a={0} AND b={1}" with two params gives "a=? AND b=?". A placeholder index beyond the count
	''' makes String.Format throw FormatException.
	''' </summary>
	Public Function QuerySetParametors(ByVal queryBody As String, ByVal ParamArray params() As String) As String Implements IDatabaseOperate.QuerySetParametors
		Return String.Format(queryBody, (From s As String In params Select "?").ToArray)
	End Function
	
    Public Sub WrapQueryReplace(ByVal builder As System.Text.StringBuilder, ByVal replaceFrom As String, ByVal replaceTo As String, ByVal multiByte As Boolean, Optional ByVal collate As String = "") Implements IDatabaseOperate.WrapQueryReplace
		'単純変換
	End Sub
	
	Public Function WrapQueryReplace(ByVal item As String, ByVal replaceFrom As String, ByVal replaceTo As String, ByVal multiByte As Boolean) As String Implements IDatabaseOperate.WrapQueryReplace
		'単純変換
		Return item
	End Function

    ''' <summary>
    ''' The pattern is appended as-is, so value must already carry whatever quoting and wildcards
    ''' the SQL needs.
    ''' </summary>
    Public Function LikeHiphenNormalize(ByVal column As String, ByVal value As String) As String Implements IDatabaseOperate.LikeHiphenNormalize
        Dim cPatten As String = LikeHiphenNormalize(value)
        Return column & " LIKE " & cPatten
    End Function

    ''' <summary>
    ''' Makes any of the five dash-like characters match all of them in a Jet LIKE pattern. Each one
    ''' found is first marked as [－], and every mark is then widened to the class [－―ー～‐]; for
    ''' example 1ー2 becomes 1[－―ー～‐]2. value must not be Nothing, since Contains is called on it.
    ''' </summary>
    Public Shared Function LikeHiphenNormalize(ByVal value As String) As String
        Dim s = value
        Dim hyphenChars() As String =
            {ChrW(65293),  ChrW(8213),  ChrW(8208), ChrW(12540),  ChrW(65374)}
 '全角マイナス[－]  ダッシュ[―]  ハイフン[‐]     長音[ー]   チルダ[～]
        If hyphenChars.Any(Function(h) value.Contains(h)) Then
            For Each bfc In hyphenChars.Where(Function(h) value.Contains(h))
                s = s.Replace(bfc, "[－]")
            Next
            s = s.Replace("[－]", "[－―ー～‐]")
        End If
        Return s

    End Function
End Class
End Namespace
