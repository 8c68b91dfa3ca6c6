' Wraps SQL Server and Jet (.mdb) data access behind one object, routing each call to one SQL
' Server operator or to one of two Jet operators. Routing depends on the database kind read from
' the application configuration and, in dual-Jet mode, on the operate-state flags. Connections
' follow a create, open, use, close, destroy order: CreatConnection builds connection objects from
' the connectionStrings section, OpenConnection and CloseConnection open and close them, and the
' array-returning helpers (GetDataCommand, GetDataAdapter, GetDataTransaction) return two elements
' in dual-Jet mode unless the state picks one side. The shared fields mKind, mMainSub,
' mIsSubServerMDB and mOperateState decide routing; asking for the SQL sub side can switch the
' whole object to a Jet sub-server file until DestroyConnection switches it back. Other members
' build dialect-specific SQL fragments, read and write app settings, detect a lost SQL Server
' connection and manage person lock rows in the Exclusion table.
Option Strict On

Imports System
Imports System.Collections.Generic
Imports System.Configuration
Imports System.Data
Imports System.Data.Common
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Text
Imports Mirenia.DatabaseOperateJet
Imports Mirenia.DatabaseOperateSql

Namespace Mirenia
    ''' <summary>
    ''' Keeps one DatabaseOperateSql and a two-slot DatabaseOperateJet array for the object's
    ''' lifetime. Overloads that take an explicit DatabaseKind let a caller route to a kind other
    ''' than mKind. The parameterless overloads use mKind, except the schema and column checks,
    ''' which read the configured kind.
    ''' </summary>
    Public Class Database

        ''' <summary>
        ''' この配列インデックスはFinalize_dbに作用するため、変更しないこと(設定係)
        ''' </summary>
        Public Const DB_MAIN As Integer = 0 '正常時、非常時にかかわらず、通常の接続に使われる配列インデックス。

        ''' <summary>
        ''' この配列インデックスはFinalize_dbに作用するため、変更しないこと(設定係)
        ''' </summary>
        Public Const DB_SUB As Integer = 1 'パラレル環境の場合、非常時にDB_MAIN役を担う配列インデックス。


        ''' <summary>
        ''' DBがサブサーバーMDBの時に接続を行う配列インデックス
        ''' </summary>
        ''' <remarks></remarks>
        Public Const DB_MDB_SUBSERVER As Integer = 2

        ''' <summary>
        ''' SQL以外の通常トランザクション制御分離レベル
        ''' </summary>
        Public Const SQL_ISOLATIONLEVEL As Data.IsolationLevel = IsolationLevel.Serializable

        ''' <summary>
        ''' Master以外の通常トランザクション制御分離レベル
        ''' </summary>
        Public Const JET_ISOLATIONLEVEL As Data.IsolationLevel = IsolationLevel.ReadCommitted

        ''' <summary>
        ''' リトライ時の最大試行回数。
        ''' </summary>
        Public Const UPDATE_RETRY_COUNT As Integer = 3

        ''' <summary>
        ''' リトライ時のスリープ(ms)
        ''' </summary>
        Public Const UPDATE_RETRY_SLEEP As Integer = 500

        ''' <summary>
        ''' These keys and the value constants below belong to the appSettings section. Incoming
        ''' values are compared after ToUpper, so a stored "sql" or "Mdb_Double" parses as well.
        ''' </summary>
        Private Const KEY_DB_KIND As String = "DbKind" '設定ファイル内のキー名(KEY_CONNECT_〜はmy.settings内のキー)
        Private Const KEY_USE_SUBSERVER As String = "UseSubServer"
        Private Const KEY_SWITCHING_SUB_PWD As String = "SwitchingSubPWD"
        Private Const KEY_SUB_CONNECTING_SHOWING As String = "SubConnectingShowing"
        Private Const KEY_MAIN_MDB_SAVE_PATH As String = "MainMdbSavePath"
        Private Const KEY_SUBSERVER_DB_KIND As String = "SubServerDbKind"
        ''' <summary>
        ''' SaveSettingDatabaseKind writes exactly these strings, and GetSettingDatabaseKind and
        ''' GetSettingSubServerDbKind read them back.
        ''' </summary>
        Private Const VALUE_KIND_SQL As String = "SQL" '設定ファイル内の値(Enum DatabaseKind値と一致すること)
        Private Const VALUE_KIND_JET As String = "MDB"
        Private Const VALUE_KIND_JET_DOUBLE As String = "MDB_DOUBLE"
        ''' <summary>
        ''' Only this text, in any case, counts as enabled for GetSettingUseSubServer.
        ''' SaveSettingUseSubServer writes either it or an empty value.
        ''' </summary>
        Private Const VALUE_USE_SUBSERVER As String = "USE"
        ''' <summary>
        ''' Connection-string keys. The Sub suffix is appended for index DB_SUB, giving
        ''' ConnectSqlSub and ConnectMdbSub. ConnectSubserverMdb replaces ConnectMdb for index
        ''' DB_MDB_SUBSERVER, and for index 0 while the Jet sub-server switch is on.
        ''' </summary>
        Private Const KEY_CONNECT_SQL As String = "ConnectSql"
        Private Const KEY_CONNECT_JET As String = "ConnectMdb"
        Private Const KEY_CONNECT_ADD_SUB As String = "Sub"
        Private Const KEY_CONNECT_SUBSERVER_JET As String = "ConnectSubserverMdb"
        ''' <summary>
        ''' These SQL Server expressions are spliced into query text as they stand. The date form
        ''' turns GETDATE() into yyyy/mm/dd text with style 111 and converts it back to datetime,
        ''' which drops the time part.
        ''' </summary>
        Private Const SQL_SERVER_NOW As String = "GETDATE()" 'SQLServerにおける現在時刻取得
        Private Const SQL_SERVER_DATE As String = "CONVERT(datetime,CONVERT(nvarchar,GETDATE(),111),111)" 'SQLServerにおける当日取得
        ''' <summary>
        ''' Kind currently in use. CreatConnection sets it from configuration, changes it to MdbJet
        ''' when the SQL sub side is a Jet file, and DestroyConnection(MdbJet) changes it back to
        ''' SqlServer.
        ''' </summary>
        Private mKind As DatabaseKind = DatabaseKind.None
        Private mSql As DatabaseOperateSql = Nothing
        ''' <summary>
        ''' The constructor sizes this array to two slots, DB_MAIN and DB_SUB. DB_MDB_SUBSERVER
        ''' never indexes it; that constant only selects a connection-string key, and the sub-server
        ''' Jet file is opened in slot 0.
        ''' </summary>
        Private mMdb() As DatabaseOperateJet = Nothing
        ''' <summary>
        ''' Selects which SQL Server connection string is in use, DB_MAIN or DB_SUB.
        ''' GetConnectionStringSql reads it when called with -1, and CanChangeToSubServer and
        ''' IsDisconnected require it to be DB_MAIN.
        ''' </summary>
        Private mMainSub As Integer = 0
        ''' <summary>
        ''' When non-empty, this path replaces the DataSource of the Jet connection string for slots
        ''' 0 and 2, never DB_SUB, unless a settings read is requested; see GetConnectionStringMdb.
        ''' </summary>
        Private mMainMdbHddPath As String = ""
        Private mMainMdbPathSetting As String = ""
        ''' <summary>
        ''' サブサーバーのMDBに接続してる最中かをあらわすフラグ
        ''' </summary>
        ''' <remarks></remarks>
        Private mIsSubServerMDB As Boolean = False
        ''' <summary>
        ''' Flags for dual-Jet mode. Most members test AliveMain and AliveSub with bitwise And, so a
        ''' state carrying both flags uses both files. GetDataAdapter, GetDataCommand and
        ''' GetDataTransaction compare for equality instead and treat any other value, Normal
        ''' included, as both sides.
        ''' </summary>
        Private mOperateState As DatabaseOperateState = DatabaseOperateState.Normal

        ''' <summary>
        ''' Selects a compact text form for GetServerNowSql: yyyyMMdd gives eight date digits and
        ''' HH24mmss gives six time digits, both without separators. None keeps a full date-time
        ''' value.
        ''' </summary>
        Public Enum DateTimeFormat
            None
            yyyyMMdd
            HH24mmss
        End Enum

        Public ReadOnly Property Kind() As DatabaseKind
            Get
                Return mKind
            End Get
        End Property
        Public ReadOnly Property MainSub() As Integer
            Get
                Return mMainSub
            End Get
        End Property

        ''' <summary>
        ''' Main環境でサブサーバーへの切り替えができるかを返す
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property CanChangeToSubServer() As Boolean
            Get
                ' True only when connected to SQL Server on the main connection string and
                ' UseSubServer is set to USE. A Jet kind, or a session already on the Sub string,
                ' gives False.
                Dim pCan As Boolean = False

                If Kind = DatabaseKind.SqlServer AndAlso _
                    MainSub = DB_MAIN Then

                    If GetSettingUseSubServer() Then
                        pCan = True
                    End If
                End If

                Return pCan

            End Get
        End Property


        Public Property MainMdbHddPath() As String
            Get
                Return mMainMdbHddPath
            End Get
            Set(ByVal value As String)
                mMainMdbHddPath = value
            End Set
        End Property
        Public Property MainMdbPathSetting() As String
            Get
                Return mMainMdbPathSetting
            End Get
            Set(value As String)
                mMainMdbPathSetting = value
            End Set
        End Property
        ''' <summary>
        ''' In dual-Jet mode, CreatConnection, OpenConnection and CloseConnection act only on the
        ''' sides whose flags are set here. The state therefore has to be set before those calls.
        ''' </summary>
        Public Property OperateState() As DatabaseOperateState
            Get
                Return mOperateState
            End Get
            Set(ByVal value As DatabaseOperateState)
                mOperateState = value
            End Set
        End Property
        ''' <summary>
        ''' Returns the operator used by the dialect helpers (GetSqlString, WrapQueryReplace,
        ''' LikeHiphenNormalize, QuerySetParametors, HasIndexContainsColumn). For dual Jet it picks
        ''' by exact state value and falls back to main. An unrecognised kind gets mSql, which in
        ''' the shown code is assigned only by the constructor, or main Jet if mSql is Nothing.
        ''' </summary>
        Private ReadOnly Property DbOperator(ByVal kind As DatabaseKind) As IDatabaseOperate
            Get
                Select Case kind
                    Case DatabaseKind.SqlServer
                        '---SQLServer-----------------------------------------------'
                        Return mSql

                    Case DatabaseKind.MdbJet
                        '---Jet(*.mdb)---------------------------------------------'
                        Return mMdb(0)

                    Case DatabaseKind.MdbJetDouble
                        '---Jet(*.mdb)Double---------------------------------------'
                        Select Case mOperateState
                            Case DatabaseOperateState.AliveMain
                                Return mMdb(DB_MAIN)
                            Case DatabaseOperateState.AliveSub
                                Return mMdb(DB_SUB)
                            Case Else
                                Return mMdb(DB_MAIN)
                        End Select

                    Case Else
                        If mSql Is Nothing Then
                            Return mMdb(DB_MAIN)
                        Else
                            Return mSql
                        End If
                End Select
            End Get
        End Property
        ''' <summary>
        ''' Chooses the configuration file before any operator exists. If the DefaultConfigUse
        ''' resource is missing or is not Boolean text, isDefaultUse stays False and the named
        ''' config files next to the executable are searched.
        ''' </summary>
        Public Sub New()
            Dim isDefaultUse As Boolean = False '設定ファイルの読み込み

            If Not My.Resources.DefaultConfigUse Is Nothing AndAlso _
                Not Boolean.TryParse(My.Resources.DefaultConfigUse, isDefaultUse) Then
                isDefaultUse = False
            End If

            Dim IniFile As String = String.Empty
            If isDefaultUse = False Then
                ' Mirenia.exe.config is tried first, then MireniaT.exe.config. If neither
                ' exists, the default application config stays in use.
                IniFile = My.Application.Info.DirectoryPath & "\Mirenia.exe.config"

                If IO.File.Exists(IniFile) = False Then
                    IniFile = My.Application.Info.DirectoryPath & "\MireniaT.exe.config"
                    If IO.File.Exists(IniFile) = False Then
                        IniFile = String.Empty
                    End If
                End If
            End If

            If isDefaultUse = False And IniFile.Length > 0 Then
                ' Points ConfigurationManager at the chosen file for the whole AppDomain.
                ' ConfigurationManager keeps configuration it has already loaded, so the
                ' redirection only affects reads that have not yet happened.
                AppDomain.CurrentDomain.SetData("APP_CONFIG_FILE", IniFile)
            End If


            mKind = DatabaseKind.None
            mSql = New DatabaseOperateSql
            ' DB_MDB_SUBSERVER - 1 is 1, so the array gets slots 0 and 1 only.
            ReDim mMdb(DB_MDB_SUBSERVER - 1)
            mMdb(DB_MAIN) = New DatabaseOperateJet
            mMdb(DB_SUB) = New DatabaseOperateJet
            ' Index tells each operator which slot it serves. The constructor gives mSql slot
            ' DB_MAIN even though it may later connect with the Sub string.
            mSql.Index = DB_MAIN
            mMdb(DB_MAIN).Index = DB_MAIN
            mMdb(DB_SUB).Index = DB_SUB

        End Sub
        Public Sub CloseConnection(Optional ByVal isMdb As Boolean = False)
            CloseConnection(mKind, isMdb)
        End Sub
        ''' <summary>
        ''' Closes the connections that mKind marks as live; in dual Jet, only the sides whose alive
        ''' flag is set. isMdb reaches the Jet operators only, and SQL Server always receives False.
        ''' A MessageDialogErrorException passes through unchanged, any other exception becomes
        ''' ExceptionDbConnect with the original as inner exception, and the result is thrown after
        ''' the Try.
        ''' </summary>
        Public Sub CloseConnection(ByRef enmKind As DatabaseKind, Optional ByVal isMdb As Boolean = False)
            Dim exReturn As MessageDialogErrorException = Nothing

            Try

                Select Case mKind

                    Case DatabaseKind.SqlServer
                        '---SQLServer-----------------------------------------------'
                        mSql.CloseConnection(False)

                    Case DatabaseKind.MdbJet
                        '---Jet(*.mdb)---------------------------------------------'
                        mMdb(DB_MAIN).CloseConnection(isMdb)

                    Case DatabaseKind.MdbJetDouble
                        '---Jet(*.mdb)Double---------------------------------------'
                        If (mOperateState And DatabaseOperateState.AliveMain) = DatabaseOperateState.AliveMain Then mMdb(DB_MAIN).CloseConnection(isMdb)
                        If (mOperateState And DatabaseOperateState.AliveSub) = DatabaseOperateState.AliveSub Then mMdb(DB_SUB).CloseConnection(isMdb)

                End Select


            Catch ex As MessageDialogErrorException
                exReturn = ex

            Catch ex As Exception
                exReturn = New ExceptionDbConnect(ex.Message, ex)
            End Try

            If exReturn IsNot Nothing Then Throw exReturn

        End Sub

        ''' <summary>
        ''' テーブル名にデータベース名を結合したものを返す
        ''' </summary>
        ''' <param name="strTableName"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function ConcatDatabaseName(ByRef strTableName As String) As String

            ' Delegates to the live operator; dual Jet prefers main when its AliveMain flag is
            ' set. With no recognised kind, the table name comes back unchanged.
            Select Case mKind
                Case DatabaseKind.SqlServer
                    Return mSql.ConcatDatabaseName(strTableName)

                Case DatabaseKind.MdbJet
                    Return mMdb(DB_MAIN).ConcatDatabaseName(strTableName)

                Case DatabaseKind.MdbJetDouble
                    If (mOperateState And DatabaseOperateState.AliveMain) = DatabaseOperateState.AliveMain Then
                        Return mMdb(DB_MAIN).ConcatDatabaseName(strTableName)
                    Else
                        Return mMdb(DB_SUB).ConcatDatabaseName(strTableName)
                    End If

            End Select

            Return strTableName

        End Function
        ''' <summary>
        ''' Reads the kind from configuration, or MdbJet while the Jet sub-server switch is on, and
        ''' stores it in mKind. A missing or unknown setting throws ExceptionDbConnect before
        ''' anything is destroyed. intMainSub -1 leaves the choice of SQL connection string to the
        ''' default.
        ''' </summary>
        Public Sub CreatConnection(Optional ByVal intMainSub As Integer = -1)

            Dim enmKind As DatabaseKind = GetSettingDatabaseKind(False)

            If enmKind = DatabaseKind.None Then
                Throw New ExceptionDbConnect("使用するデータベースの種類が指定されていません。")
            End If

            mKind = enmKind
            CreatConnection(mKind, intMainSub)

        End Sub
        ''' <summary>
        ''' Always destroys the existing connection of that kind first. For SQL Server this resets
        ''' mMainSub to DB_MAIN, and for MdbJet it clears the sub-server switch. It then builds a
        ''' new connection object; opening it is left to OpenConnection.
        ''' </summary>
        Public Sub CreatConnection(ByRef enmKind As DatabaseKind, Optional ByVal intMainSub As Integer = -1)
            DestroyConnection(enmKind)

            Select Case enmKind

                Case DatabaseKind.SqlServer
                    '---SQLServer-----------------------------------------------'
                    '分割環境は排他処理に依存する為、DBロック可能なJetが必要。
                    Dim pNeedSwitch As Boolean = False
                    ' Only a request for DB_SUB can switch to Jet, and only when SubServerDbKind
                    ' is MDB. Otherwise the SQL Sub connection string is used.
                    If intMainSub = DB_SUB Then
                        pNeedSwitch = (GetSettingSubServerDbKind() = DatabaseKind.MdbJet)
                    End If

                    If pNeedSwitch Then
                        'サブサーバーがJetの場合
                        mMainSub = DB_SUB
                        mKind = DatabaseKind.MdbJet
                        mMdb(0).CreatConnection(GetConnectionStringMdb(DB_MDB_SUBSERVER))
                        mIsSubServerMDB = True

                    Else
                        ' With -1, GetConnectionStringSql falls back to mMainSub, which
                        ' DestroyConnection has just reset to DB_MAIN, so the ConnectSql key is
                        ' read. With intMainSub 1, ConnectSqlSub is read and mMainSub becomes 1,
                        ' after which CanChangeToSubServer returns False.
                        mSql.CreatConnection(GetConnectionStringSql(intMainSub))
                        If intMainSub <> -1 Then mMainSub = intMainSub

                    End If

                Case DatabaseKind.MdbJet
                    '---Jet(*.mdb)---------------------------------------------'
                    mMdb(DB_MAIN).CreatConnection(GetConnectionStringMdb(DB_MAIN))

                Case DatabaseKind.MdbJetDouble
                    '---Jet(*.mdb)Double---------------------------------------'
                    If (mOperateState And DatabaseOperateState.AliveMain) = DatabaseOperateState.AliveMain Then
                        mMdb(DB_MAIN).CreatConnection(GetConnectionStringMdb(DB_MAIN))
                    End If
                    If (mOperateState And DatabaseOperateState.AliveSub) = DatabaseOperateState.AliveSub Then
                        mMdb(DB_SUB).CreatConnection(GetConnectionStringMdb(DB_SUB))
                    End If

            End Select

        End Sub
        ''' <summary>
        ''' Builds a SQL Server connection from the given values instead of the config file. mKind
        ''' is set and the old connection destroyed before the kind is checked, so any other kind
        ''' ends with no connection built.
        ''' </summary>
        Public Sub CreatConnectionSpecifiedSettings(ByVal enmKind As DatabaseKind, ByRef strServer As String, ByVal intPort As Integer, ByRef strDataBase As String, ByRef bolLoginWindows As Boolean, ByRef strUser As String, ByRef strPassword As String)
            'DBの変更を保存する時に必ず呼ばれる 終了(Finalize)時の二重確認
            mKind = enmKind
            DestroyConnection(enmKind)

            Select Case enmKind

                Case DatabaseKind.SqlServer
                    '---SQLServer-----------------------------------------------'
                    If -1 < intPort Then
                        strServer = strServer & "," & intPort.ToString
                    End If

                    mSql.CreatConnection(createSqlConnectionStringBuilder(strServer, strDataBase, bolLoginWindows, strUser, strPassword))

                Case Else
                    Return

            End Select

        End Sub
        Public Sub DestroyConnection()
            DestroyConnection(mKind)
        End Sub
        ''' <summary>
        ''' Drops the connection objects for the given kind. For MdbJet it also ends the Jet
        ''' sub-server switch by setting mMainSub to DB_MAIN, setting mKind to SqlServer and
        ''' clearing the flag. Dual Jet destroys both sides whatever the state, and kind None does
        ''' nothing.
        ''' </summary>
        Public Sub DestroyConnection(ByRef enmKind As DatabaseKind)

            Select Case enmKind

                Case DatabaseKind.SqlServer
                    '---SQLServer-----------------------------------------------'
                    mMainSub = DB_MAIN
                    mSql.DestroyConnection()

                Case DatabaseKind.MdbJet
                    '---Jet(*.mdb)---------------------------------------------'
                    mMdb(DB_MAIN).DestroyConnection()

                    If mIsSubServerMDB Then
                        mMainSub = DB_MAIN
                        mKind = DatabaseKind.SqlServer
                        mIsSubServerMDB = False
                    End If

                Case DatabaseKind.MdbJetDouble
                    '---Jet(*.mdb)Double---------------------------------------'
                    Call mMdb(DB_MAIN).DestroyConnection()
                    Call mMdb(DB_SUB).DestroyConnection()

                Case Else
            End Select
        End Sub
        ''' <summary>
        ''' Disposes all three operators and sets mKind to None, so the overloads that route by
        ''' mKind fall into their no-kind branches afterwards.
        ''' </summary>
        Public Sub Dispose()
            mSql.Dispose()
            mMdb(DB_MAIN).Dispose()
            mMdb(DB_SUB).Dispose()
            mKind = DatabaseKind.None
        End Sub

        ''' <summary>
        ''' 戻り値は影響を受けた行数
        ''' </summary>
        ''' <param name="cmdCommand"></param>
        ''' <param name="strSql"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function ExecuteCommandSql(ByRef cmdCommand As DbCommand, ByRef strSql As String, Optional pDbIx As Integer = -1, Optional pOpeLogInfo As OpeLogInfo = Nothing) As Integer
            Dim intRows As Integer = Integer.MinValue

            If Not String.IsNullOrEmpty(strSql) Then cmdCommand.CommandText = strSql

            intRows = cmdCommand.ExecuteNonQuery

            If pOpeLogInfo Is Nothing Then pOpeLogInfo = New OpeLogInfo(False, "", False, "", False)
            pOpeLogInfo.Count = intRows

            AppGlobal.OpeLog.AddLog_Update(cmdCommand.CommandText, cmdCommand, pDbIx, pOpeLogInfo)

            Return intRows
        End Function

        ''' <summary>
        ''' Builds an OpeLogInfo from the election ID with the four-argument constructor and runs
        ''' the main overload.
        ''' </summary>
        Public Function ExecuteCommandSql(ByRef cmdCommand As DbCommand, ByRef strSql As String, pDbIx As Integer, pElectionID As Integer) As Integer
            Return Me.ExecuteCommandSql(cmdCommand, strSql, pDbIx, New OpeLogInfo(pElectionID, "", False, ""))
        End Function



        ''' <summary>
        ''' 戻り値は影響を受けた行数
        ''' </summary>
        ''' <param name="cmdCommands"></param>
        ''' <param name="strSql"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function ExecuteCommandSql(ByRef cmdCommands() As DbCommand, ByRef strSql As String) As Integer()
            ' Runs each command once with the same strSql, passing its array position as pDbIx so
            ' the log records the database slot. The result is parallel to cmdCommands: two Jet
            ' commands {main, sub} give {rowsMain, rowsSub}. A failure stops the loop, and the
            ' commands before it have already run.
            Dim intRows() As Integer

            ReDim intRows(cmdCommands.Count - 1)

            For i As Integer = 0 To cmdCommands.Count - 1
                intRows(i) = ExecuteCommandSql(cmdCommands(i), strSql, i)
            Next

            Return intRows
        End Function

        ''' <summary>
        ''' 戻り値は影響を受けた行数
        ''' </summary>
        ''' <param name="cmdCommands"></param>
        ''' <param name="strSqls"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function ExecuteCommandSql(ByRef cmdCommands() As DbCommand, ByVal ParamArray strSqls() As String) As Integer(,)
            ' Runs every SQL text on every command, with commands in the outer loop and texts in
            ' the inner one. Two commands and three texts give six executions, and intRows(1, 2)
            ' holds the rows of the third text on the second command. Each command ends with the
            ' last text as its CommandText, and an empty text list returns Nothing rather than an
            ' empty array.
            If strSqls Is Nothing OrElse strSqls.Count < 1 Then Return Nothing

            Dim intRows(cmdCommands.Count - 1, strSqls.Count - 1) As Integer

            For i1 As Integer = 0 To cmdCommands.Count - 1
                For i2 As Integer = 0 To strSqls.Count - 1
                    intRows(i1, i2) = ExecuteCommandSql(cmdCommands(i1), strSqls(i2), i1)
                Next
            Next

            Return intRows
        End Function

        ''' <summary>
        ''' Maps a requested slot to the live one. SqlServer, MdbJet and dual-Jet AliveMain give 0,
        ''' AliveSub gives 1, any other dual-Jet state returns the caller's index unchanged, and
        ''' unknown kinds give 0.
        ''' </summary>
        Public Function GetAliveIndex(ByRef intIndex As Integer) As Integer
            Select Case mKind
                Case DatabaseKind.SqlServer
                    Return 0

                Case DatabaseKind.MdbJet
                    Return 0

                Case DatabaseKind.MdbJetDouble
                    Select Case mOperateState
                        Case DatabaseOperateState.AliveMain
                            Return 0
                        Case DatabaseOperateState.AliveSub
                            Return 1
                        Case Else
                            Return intIndex
                    End Select

            End Select
            Return 0
        End Function
        Public Function GetConnection() As DbConnection
            Return GetConnection(mKind, 0)
        End Function
        Public Function GetConnection(ByRef intIndex As Integer) As DbConnection
            Return GetConnection(mKind, intIndex)
        End Function
        ''' <summary>
        ''' Returns the connection of the routed operator. In dual Jet, index 0 or 1 falls back to
        ''' the other side when its own alive flag is missing; for example, state AliveSub with
        ''' index 0 returns the sub connection. Any other index, or an unknown kind, returns
        ''' Nothing.
        ''' </summary>
        Public Function GetConnection(ByRef enmKind As DatabaseKind, ByRef intIndex As Integer) As DbConnection
            '使っていたmain.mdbへの接続がハードエラーで中断されたときにdb.Close()で生成されたconnpectionを再生成の為重要
            Select Case enmKind

                Case DatabaseKind.SqlServer
                    '---SQLServer-----------------------------------------------'
                    Return mSql.Connetion

                Case DatabaseKind.MdbJet
                    '---Jet(*.mdb)---------------------------------------------'
                    Return mMdb(DB_MAIN).Connetion

                Case DatabaseKind.MdbJetDouble
                    '---Jet(*.mdb)Double---------------------------------------'
                    Select Case intIndex
                        Case DB_MAIN
                            If (mOperateState And DatabaseOperateState.AliveMain) = DatabaseOperateState.AliveMain Then
                                Return mMdb(intIndex).Connetion
                            Else
                                Return mMdb(DB_SUB).Connetion
                            End If

                        Case DB_SUB
                            If (mOperateState And DatabaseOperateState.AliveSub) = DatabaseOperateState.AliveSub Then
                                Return mMdb(intIndex).Connetion
                            Else
                                Return mMdb(DB_MAIN).Connetion
                            End If

                    End Select
            End Select

            Return Nothing

        End Function


        ''' <summary>
        ''' Picks the connectionStrings key from the slot: 0 gives ConnectMdb, 1 gives ConnectMdbSub
        ''' and 2 gives ConnectSubserverMdb. Slot 0 also gives ConnectSubserverMdb while the
        ''' sub-server switch is on, unless pSetting asks for the stored main setting. A missing key
        ''' yields an empty builder, so the failure only shows when connecting.
        ''' </summary>
        Public Function GetConnectionStringMdb(ByRef intIndex As Integer, Optional ByVal pSetting As Boolean = False) As OleDb.OleDbConnectionStringBuilder
            Dim pKey As String = KEY_CONNECT_JET '設定ファイル内のキー名(KEY_CONNECT_〜はmy.settings内のキー)
            If intIndex = 1 Then pKey &= KEY_CONNECT_ADD_SUB
            If intIndex = 2 OrElse (Not pSetting AndAlso mIsSubServerMDB AndAlso intIndex = 0) Then pKey = KEY_CONNECT_SUBSERVER_JET

            Dim objSection As ConnectionStringSettings = System.Configuration.ConfigurationManager.ConnectionStrings(pKey)


            If Not objSection Is Nothing Then
                ' MainMdbHddPath replaces only the DataSource and keeps every other entry of the
                ' stored string; it never applies to DB_SUB or to settings reads. For example,
                ' slot 2 with MainMdbHddPath set gets the ConnectSubserverMdb string but the
                ' override path.
                If Me.MainMdbHddPath <> "" AndAlso Not intIndex = DB_SUB AndAlso Not pSetting Then
                    Dim bBuilder As New OleDb.OleDbConnectionStringBuilder(objSection.ConnectionString)
                    bBuilder.DataSource = Me.MainMdbHddPath
                    Return bBuilder
                End If

                Return New OleDb.OleDbConnectionStringBuilder(objSection.ConnectionString)
            Else
                Return New OleDb.OleDbConnectionStringBuilder
            End If

        End Function
        ''' <summary>
        ''' -1 means the slot currently in use (mMainSub). DB_SUB selects ConnectSqlSub, any other
        ''' value selects ConnectSql, and a missing key returns an empty builder.
        ''' </summary>
        Public Function GetConnectionStringSql(Optional ByVal intMainSub As Integer = -1) As SqlConnectionStringBuilder

            If intMainSub = -1 Then
                '---指定なしの場合は現在接続中のデータベースより---------'
                intMainSub = mMainSub
            End If

            Dim strKey As String = KEY_CONNECT_SQL           '設定ファイル内のキー名

            If intMainSub = DB_SUB Then strKey = strKey & KEY_CONNECT_ADD_SUB


            Dim objSection As ConnectionStringSettings = System.Configuration.ConfigurationManager.ConnectionStrings(strKey)

            If Not objSection Is Nothing Then
                Return New SqlConnectionStringBuilder(objSection.ConnectionString)
            Else
                Return New SqlConnectionStringBuilder
            End If
        End Function
        Public Function GetDataAdapter(ByRef strSql As String) As DbDataAdapter()
            Return GetDataAdapter(mKind, strSql)
        End Function
        ''' <summary>
        ''' Returns one adapter per database the query should reach. SQL Server, plain Jet and the
        ''' two single-alive dual states give one element; any other dual state gives two, main then
        ''' sub. An unknown kind returns Nothing.
        ''' </summary>
        Public Function GetDataAdapter(ByRef enmKind As DatabaseKind, ByRef strSql As String) As DbDataAdapter()
            Dim daAdapters() As DbDataAdapter = Nothing
            Select Case enmKind

                Case DatabaseKind.SqlServer
                    '---SQLServer-----------------------------------------------'
                    ReDim daAdapters(0)
                    daAdapters(0) = mSql.GetDataAdapter(strSql)

                Case DatabaseKind.MdbJet
                    '---Jet(*.mdb)---------------------------------------------'
                    ReDim daAdapters(0)
                    daAdapters(0) = mMdb(DB_MAIN).GetDataAdapter(strSql)

                Case DatabaseKind.MdbJetDouble
                    '---Jet(*.mdb)Double---------------------------------------'
                    Select Case mOperateState
                        Case DatabaseOperateState.AliveMain
                            ReDim daAdapters(0)
                            daAdapters(0) = mMdb(DB_MAIN).GetDataAdapter(strSql)

                        Case DatabaseOperateState.AliveSub
                            ReDim daAdapters(0)
                            daAdapters(0) = mMdb(DB_SUB).GetDataAdapter(strSql)

                        Case Else
                            ReDim daAdapters(1)
                            daAdapters(0) = mMdb(DB_MAIN).GetDataAdapter(strSql)
                            daAdapters(1) = mMdb(DB_SUB).GetDataAdapter(strSql)
                    End Select

            End Select

            Return daAdapters
        End Function
        Public Function GetDataAdapter(ByRef cmdCommand As DbCommand) As DbDataAdapter()
            Return GetDataAdapter(mKind, cmdCommand)
        End Function
        ''' <summary>
        ''' The command's runtime type must be exactly SqlCommand or OleDbCommand, because GetType
        ''' compares types exactly, so a derived command type is rejected as well. In the two-side
        ''' case the same command object is passed to both adapters.
        ''' </summary>
        Public Function GetDataAdapter(ByRef enmKind As DatabaseKind, ByRef cmdCommand As DbCommand) As DbDataAdapter()
            Select Case enmKind
                Case DatabaseKind.SqlServer
                    If cmdCommand.GetType IsNot GetType(SqlClient.SqlCommand) Then Throw New ExceptionDbSelect("指定された種別とコマンドの型が一致しません。" & "(SqlServer)")
                Case DatabaseKind.MdbJet, _
                     DatabaseKind.MdbJetDouble
                    If cmdCommand.GetType IsNot GetType(OleDb.OleDbCommand) Then Throw New ExceptionDbSelect("指定された種別とコマンドの型が一致しません。" & "(Jet *.mdb)")
            End Select

            Dim daAdapters() As DbDataAdapter = Nothing
            Select Case enmKind

                Case DatabaseKind.SqlServer
                    '---SQLServer-----------------------------------------------'
                    ReDim daAdapters(0)
                    daAdapters(0) = mSql.GetDataAdapter(CType(cmdCommand, SqlCommand))

                Case DatabaseKind.MdbJet
                    '---Jet(*.mdb)---------------------------------------------'
                    ReDim daAdapters(0)
                    daAdapters(0) = mMdb(DB_MAIN).GetDataAdapter(CType(cmdCommand, OleDbCommand))

                Case DatabaseKind.MdbJetDouble
                    '---Jet(*.mdb)Double---------------------------------------'
                    Select Case mOperateState
                        Case DatabaseOperateState.AliveMain
                            ReDim daAdapters(0)
                            daAdapters(0) = mMdb(DB_MAIN).GetDataAdapter(CType(cmdCommand, OleDbCommand))

                        Case DatabaseOperateState.AliveSub
                            ReDim daAdapters(0)
                            daAdapters(0) = mMdb(DB_SUB).GetDataAdapter(CType(cmdCommand, OleDbCommand))

                        Case Else
                            ReDim daAdapters(1)
                            daAdapters(0) = mMdb(DB_MAIN).GetDataAdapter(CType(cmdCommand, OleDbCommand))
                            daAdapters(1) = mMdb(DB_SUB).GetDataAdapter(CType(cmdCommand, OleDbCommand))
                    End Select

            End Select

            Return daAdapters
        End Function
        Public Function GetDataCommand() As DbCommand()
            Return GetDataCommand(mKind)
        End Function
        ''' <summary>
        ''' Creates new commands on the routed connections in the same shape as GetDataAdapter and
        ''' GetDataTransaction, so index i in each array refers to the same database. The connection
        ''' objects must already exist (see CreatConnection); otherwise CreateCommand is called on
        ''' Nothing.
        ''' </summary>
        Public Function GetDataCommand(ByRef enmKind As DatabaseKind) As DbCommand()
            Dim cmdCommand() As DbCommand = Nothing
            Select Case enmKind

                Case DatabaseKind.SqlServer
                    '---SQLServer-----------------------------------------------'
                    ReDim cmdCommand(0)
                    cmdCommand(0) = mSql.Connetion.CreateCommand()

                Case DatabaseKind.MdbJet
                    '---Jet(*.mdb)---------------------------------------------'
                    ReDim cmdCommand(0)
                    cmdCommand(0) = mMdb(DB_MAIN).Connetion.CreateCommand()

                Case DatabaseKind.MdbJetDouble
                    '---Jet(*.mdb)Double---------------------------------------'
                    Select Case mOperateState
                        Case DatabaseOperateState.AliveMain
                            ReDim cmdCommand(0)
                            cmdCommand(0) = mMdb(DB_MAIN).Connetion.CreateCommand()

                        Case DatabaseOperateState.AliveSub
                            ReDim cmdCommand(0)
                            cmdCommand(0) = mMdb(DB_SUB).Connetion.CreateCommand()

                        Case Else
                            ReDim cmdCommand(1)
                            cmdCommand(0) = mMdb(DB_MAIN).Connetion.CreateCommand()
                            cmdCommand(1) = mMdb(DB_SUB).Connetion.CreateCommand()
                    End Select

            End Select

            Return cmdCommand

        End Function
        ''' <summary> 
        ''' entアクセス例外対応
        ''' </summary>
        ''' <param name="strSql"></param>
        ''' <returns></returns> 
        Public Function GetDataTable(ByRef strSql As String, Optional pOpeLogInfo As OpeLogInfo = Nothing) As DataTable
            Return GetDataTable(mKind, strSql, pOpeLogInfo)
        End Function
        ''' <summary> 
        ''' entアクセス例外対応
        ''' </summary>
        ''' <param name="enmKind"></param>
        ''' <param name="strSql"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetDataTable(ByRef enmKind As DatabaseKind, ByRef strSql As String, Optional pOpeLogInfo As OpeLogInfo = Nothing) As DataTable
            Dim dtbTable As DataTable = Nothing

            Select Case enmKind

                Case DatabaseKind.SqlServer
                    '---SQLServer-----------------------------------------------'
                    dtbTable = mSql.GetDataTable(strSql)

                Case DatabaseKind.MdbJet
                    '---Jet(*.mdb)---------------------------------------------'
                    dtbTable = mMdb(DB_MAIN).GetDataTable(strSql)

                Case DatabaseKind.MdbJetDouble
                    '---Jet(*.mdb)Double---------------------------------------'
                    If (mOperateState And DatabaseOperateState.AliveMain) = DatabaseOperateState.AliveMain Then
                        dtbTable = mMdb(DB_MAIN).GetDataTable(strSql)
                    Else
                        dtbTable = mMdb(DB_SUB).GetDataTable(strSql)
                    End If

            End Select

            Me.addOpeLogSelect(dtbTable, strSql, Nothing, pOpeLogInfo)

            Return dtbTable
        End Function

        ''' <summary>
        ''' Logs a select only when a table came back, and overwrites the OpeLogInfo's Count with
        ''' the row count. When a command is given, the command form of AddLog_Select is used;
        ''' otherwise the SQL text form is.
        ''' </summary>
        Private Sub addOpeLogSelect(wDt As DataTable, pSql As String, pCommand As DbCommand, ByVal pOpeLogInfo As OpeLogInfo)
            If wDt IsNot Nothing Then
                If pOpeLogInfo Is Nothing Then pOpeLogInfo = New OpeLogInfo(False, "", False, "", False)
                pOpeLogInfo.Count = wDt.Rows.Count

                If pCommand IsNot Nothing Then
                    AppGlobal.OpeLog.AddLog_Select(pCommand, pOpeLogInfo)
                Else
                    AppGlobal.OpeLog.AddLog_Select(pSql, pOpeLogInfo)
                End If
            End If
        End Sub

        Public Function GetDataTable(ByRef cmdCommand As DbCommand, Optional pOpeLogInfo As OpeLogInfo = Nothing) As DataTable
            Return GetDataTable(mKind, cmdCommand, pOpeLogInfo)
        End Function
        ''' <summary>
        ''' Applies the same exact-type check as the adapter overload, then reads from a single
        ''' database chosen the same way as the text overload.
        ''' </summary>
        Public Function GetDataTable(ByRef enmKind As DatabaseKind, ByRef cmdCommand As DbCommand, Optional pOpeLogInfo As OpeLogInfo = Nothing) As DataTable
            Select Case enmKind
                Case DatabaseKind.SqlServer
                    If cmdCommand.GetType IsNot GetType(SqlClient.SqlCommand) Then
                        Throw New ExceptionDbSelect("指定された種別とコマンドの型が一致しません。" & "(SqlServer)")
                    End If
                Case DatabaseKind.MdbJet, _
                     DatabaseKind.MdbJetDouble
                    If cmdCommand.GetType IsNot GetType(OleDb.OleDbCommand) Then
                        Throw New ExceptionDbSelect("指定された種別とコマンドの型が一致しません。" & "(Jet *.mdb)")
                    End If
            End Select

            Dim dtbTable As DataTable = Nothing

            Select Case enmKind

                Case DatabaseKind.SqlServer
                    '---SQLServer-----------------------------------------------'
                    dtbTable = mSql.GetDataTable(CType(cmdCommand, SqlClient.SqlCommand))

                Case DatabaseKind.MdbJet
                    '---Jet(*.mdb)---------------------------------------------'
                    dtbTable = mMdb(DB_MAIN).GetDataTable(CType(cmdCommand, OleDb.OleDbCommand))

                Case DatabaseKind.MdbJetDouble
                    '---Jet(*.mdb)Double---------------------------------------'
                    If (mOperateState And DatabaseOperateState.AliveMain) = DatabaseOperateState.AliveMain Then
                        dtbTable = mMdb(DB_MAIN).GetDataTable(CType(cmdCommand, OleDb.OleDbCommand))
                    Else
                        dtbTable = mMdb(DB_SUB).GetDataTable(CType(cmdCommand, OleDb.OleDbCommand))
                    End If

            End Select

            Me.addOpeLogSelect(dtbTable, "", cmdCommand, pOpeLogInfo)

            Return dtbTable

        End Function
        Public Function GetDataTransaction(ByRef enmLevel As IsolationLevel, Optional pDbIx As Integer = -1) As DbTransaction()
            Return GetDataTransaction(mKind, enmLevel, pDbIx)
        End Function
        ''' <summary>
        ''' Begins transactions on the routed connections, at SQL_ISOLATIONLEVEL (Serializable) for
        ''' SQL Server and JET_ISOLATIONLEVEL (ReadCommitted) for Jet. In dual Jet with both sides,
        ''' the array always has two slots; pDbIx 0 or 1 fills only that slot and leaves the other
        ''' Nothing, so such callers need to check for Nothing before Commit.
        ''' </summary>
        Public Function GetDataTransaction(ByRef enmKind As DatabaseKind, ByRef enmLevel As IsolationLevel, Optional pDbIx As Integer = -1) As DbTransaction()
            Dim dbTran() As DbTransaction = Nothing

            Select Case enmKind

                Case DatabaseKind.SqlServer
                    '---SQLServer-----------------------------------------------'
                    ReDim dbTran(0)
                    dbTran(0) = mSql.GetDataTransaction(SQL_ISOLATIONLEVEL)

                Case DatabaseKind.MdbJet
                    ReDim dbTran(0)
                    dbTran(0) = mMdb(DB_MAIN).GetDataTransaction(JET_ISOLATIONLEVEL)

                Case DatabaseKind.MdbJetDouble
                    '---Jet(*.mdb)Double---------------------------------------'
                    Select Case mOperateState
                        Case DatabaseOperateState.AliveMain
                            ReDim dbTran(0)
                            dbTran(0) = mMdb(DB_MAIN).GetDataTransaction(JET_ISOLATIONLEVEL)

                        Case DatabaseOperateState.AliveSub
                            ReDim dbTran(0)
                            dbTran(0) = mMdb(DB_SUB).GetDataTransaction(JET_ISOLATIONLEVEL)

                        Case Else
                            ReDim dbTran(1)
                            Select Case pDbIx
                                Case DB_MAIN
                                    dbTran(0) = mMdb(DB_MAIN).GetDataTransaction(JET_ISOLATIONLEVEL)
                                Case DB_SUB
                                    dbTran(1) = mMdb(DB_SUB).GetDataTransaction(JET_ISOLATIONLEVEL)
                                Case Else
                                    dbTran(0) = mMdb(DB_MAIN).GetDataTransaction(JET_ISOLATIONLEVEL)
                                    dbTran(1) = mMdb(DB_SUB).GetDataTransaction(JET_ISOLATIONLEVEL)
                            End Select
                    End Select

            End Select

            Return dbTran
        End Function
        ''' <summary>
        ''' JETのパスワードを取得(複合化して返す)
        ''' </summary>
        ''' <param name="bldBuilder">OleDbConnectionStringBuilder</param>
        ''' <returns>パスワード</returns>
        ''' <remarks>@@@0050</remarks>
        Friend Function GetMdbPassword(ByRef bldBuilder As OleDb.OleDbConnectionStringBuilder) As String
            Return DatabaseOperateJet.GetPassword(bldBuilder)
        End Function

        ''' <summary>
        ''' Uses the configured kind rather than mKind. A missing table returns an empty string, and
        ''' so does one whose TABLE_SCHEMA is DBNull.
        ''' </summary>
        Public Function GetSchemaName(ByRef strTableName As String) As String
            Dim strTableNames() As String = GetSchemaName(GetSettingDatabaseKind, {strTableName})
            If strTableNames Is Nothing Then
                Return String.Empty
            Else
                Return strTableNames(0)
            End If
        End Function
        Public Function GetSchemaName(ByRef strTableNames() As String) As String()
            Return GetSchemaName(GetSettingDatabaseKind, strTableNames)
        End Function
        Public Function GetSchemaName(ByRef enmKind As DatabaseKind, ByRef strTableNames() As String) As String()
            Dim strSchemaNames() As String = Nothing

            ' getDatabaseTableSchema returns its errors instead of throwing them, so they are
            ' thrown here.
            Dim exReturn As MessageDialogErrorException = Me.getDatabaseTableSchema(enmKind, strTableNames, strSchemaNames, Nothing)

            If exReturn IsNot Nothing Then Throw exReturn

            Return strSchemaNames
        End Function
        Public Function GetServerDateSql() As String
            Return GetServerDateSql(mKind)
        End Function
        ''' <summary>
        ''' SQL Server evaluates the date on the server when the query runs. Jet gets a literal of
        ''' the client's date, fixed when the text is built, so text built before midnight keeps the
        ''' earlier day.
        ''' </summary>
        Public Function GetServerDateSql(ByRef enmKind As DatabaseKind) As String

            Select Case enmKind
                Case DatabaseKind.SqlServer
                    '---SQLServer-----------------------------------------------'
                    Return "(" & SQL_SERVER_DATE & ")"
                Case DatabaseKind.MdbJet, _
                     DatabaseKind.MdbJetDouble
                    '---Jet(*.mdb)---------------------------------------------'
                    Return "(#" & AppGlobal.Format.ToGG(Now, "yyyy/MM/dd") & "#)"
            End Select

            Return String.Empty
        End Function

        ''' <summary>
        ''' データベース判定を行うように修正、暦上日付取得
        ''' </summary>
        ''' <param name="pFormat"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetServerNowSql(Optional pFormat As DateTimeFormat = DateTimeFormat.None) As String
            Return GetServerNowSql(mKind, pFormat)
        End Function


        ''' <summary>
        ''' データベース判定を行うように修正、暦上日付取得
        ''' </summary>
        ''' <param name="enmKind"></param>
        ''' <param name="pFormat"></param>
        ''' <returns></returns>
        Public Function GetServerNowSql(ByRef enmKind As DatabaseKind, Optional pFormat As DateTimeFormat = DateTimeFormat.None) As String

            Select Case enmKind
                Case DatabaseKind.SqlServer
                    '---SQLServer-----------------------------------------------'
                    If pFormat = DateTimeFormat.None Then
                        Return "(" & SQL_SERVER_NOW & ")"
                    Else
                        Return "(" & sqlNowFormatted(pFormat) & ")"
                    End If

                Case DatabaseKind.MdbJet, _
                     DatabaseKind.MdbJetDouble
                    '---Jet(*.mdb)---------------------------------------------'

                    If pFormat = DateTimeFormat.None Then
                        Return "(#" & AppGlobal.Format.ToGG(Now, "yyyy/MM/dd HH:mm:ss") & "#)"
                    Else
                        Return "('" & AppGlobal.Format.ToGG(Now, dotNetdateTimeFormatString(pFormat)) & "')"
                    End If

            End Select
            Return String.Empty
        End Function

        ''' <summary>
        ''' Style 112 yields eight digits yyyymmdd. Style 108 yields hh:mi:ss, whose colons REPLACE
        ''' removes, so 14:05:09 becomes 140509.
        ''' </summary>
        Private Function sqlNowFormatted(pFormat As DateTimeFormat) As String
            Dim pResult As String = "''"

            Select Case pFormat
                Case DateTimeFormat.yyyyMMdd
                    pResult = "CONVERT(varchar, GETDATE(),112)"

                Case DateTimeFormat.HH24mmss
                    pResult = "REPLACE(CONVERT(varchar, GETDATE(),108), ':', '')"
            End Select

            Return pResult
        End Function
        ''' <summary>
        ''' The .NET patterns here match the digits produced by sqlNowFormatted, so Jet and SQL
        ''' Server return the same text shape.
        ''' </summary>
        Private Function dotNetdateTimeFormatString(pFormat As DateTimeFormat) As String
            Dim pResult As String = "''"

            Select Case pFormat
                Case DateTimeFormat.yyyyMMdd
                    pResult = "yyyyMMdd"

                Case DateTimeFormat.HH24mmss
                    pResult = "HHmmss"
            End Select

            Return pResult
        End Function
        ''' <summary>
        ''' pSetting True reads the stored setting; False reports MdbJet while the Jet sub-server
        ''' switch is on. Values compare case-insensitively, so "mdb_double" gives MdbJetDouble, and
        ''' a missing or unknown value gives None.
        ''' </summary>
        Public Function GetSettingDatabaseKind(Optional ByVal pSetting As Boolean = False) As DatabaseKind

            If Not pSetting AndAlso mIsSubServerMDB Then Return DatabaseKind.MdbJet

            Dim strDbKind As String = System.Configuration.ConfigurationManager.AppSettings(KEY_DB_KIND)
            If Not strDbKind Is Nothing Then
                Select Case strDbKind.ToUpper
                    Case VALUE_KIND_SQL
                        Return DatabaseKind.SqlServer

                    Case VALUE_KIND_JET
                        Return DatabaseKind.MdbJet

                    Case VALUE_KIND_JET_DOUBLE
                        Return DatabaseKind.MdbJetDouble

                    Case Else
                End Select
            End If

            Return DatabaseKind.None

        End Function


        ''' <summary>
        ''' 日付データをSqlServer/Jetに対応した形式で返す。
        ''' </summary>
        ''' <param name="datDate">yyyy/MM/dd形式で出力する日付データ。</param>
        ''' <returns>Jetであれば#yyyy/MM/dd#形式、SqlServerであれば'yyyy/MM/dd'形式の文字列。また接続先DBにより冗長な正規表現を削っている。</returns>
        ''' <remarks></remarks>
        Public Function GetSqlDateTimeValue(ByRef datDate As Date) As String
            ' Only MdbJet and MdbJetDouble use the Jet form; SqlServer and None both get the
            ' quoted SQL Server form.
            Select Case mKind
                Case DatabaseKind.MdbJet, DatabaseKind.MdbJetDouble
                    Return GetSqlDateTimeValue(datDate, False)
                Case Else
                    Return GetSqlDateTimeValue(datDate, True)
            End Select
        End Function

        ''' <summary>
        ''' Date.MinValue stands for no value and becomes NULL. SQL Server keeps milliseconds inside
        ''' quotes, while Jet gets whole seconds between # marks; 09:05:07.250 ends as
        ''' "09:05:07.250'" or "09:05:07#" at the end of the literal.
        ''' </summary>
        Public Function GetSqlDateTimeValue(ByRef datDate As Date, ByRef isSqlServer As Boolean) As String
            If datDate = Date.MinValue Then
                Return "NULL"
            Else
                If isSqlServer Then
                    Return "'" & AppGlobal.Format.ToGG(datDate, "yyyy/MM/dd HH:mm:ss.fff") & "'"
                Else
                    Return "#" & AppGlobal.Format.ToGG(datDate, "yyyy/MM/dd HH:mm:ss") & "#"
                End If
            End If
        End Function

        Public Function GetSqlTimeValue(ByRef datDate As Date) As String

            Return GetSqlTimeValue(datDate, False)

        End Function
        ''' <summary>
        ''' isOnlyTime drops the date part, giving #09:05:07# on Jet or '09:05:07' elsewhere.
        ''' Date.MinValue still becomes NULL, and the delimiter follows mKind.
        ''' </summary>
        Public Function GetSqlTimeValue(ByRef datDate As Date, ByRef isOnlyTime As Boolean) As String
            If datDate = Date.MinValue Then
                Return "NULL"
            Else
                Dim s As String

                If isOnlyTime Then
                    s = AppGlobal.Format.ToGG(datDate, "HH:mm:ss")
                Else
                    s = AppGlobal.Format.ToGG(datDate, "yyyy/MM/dd HH:mm:ss")
                End If

                Select Case mKind
                    Case DatabaseKind.MdbJet, _
                    DatabaseKind.MdbJetDouble

                        Return "#" & s & "#"

                    Case Else
                        Return "'" & s & "'"
                End Select

            End If

        End Function
        Public Function GetSqlDayValue(ByRef datDate As Date) As String
            Return GetSqlDayValue(datDate, True)
        End Function
        ''' <summary>
        ''' Only the date part is formatted. With bolMinValueNull False, Date.MinValue is formatted
        ''' like any other date instead of becoming NULL.
        ''' </summary>
        Public Function GetSqlDayValue(ByRef datDate As Date, ByRef bolMinValueNull As Boolean) As String
            If datDate = Date.MinValue And bolMinValueNull Then
                Return "NULL"
            Else
                Dim s As String = AppGlobal.Format.ToGG(datDate, "yyyy/MM/dd")

                Select Case mKind
                    Case DatabaseKind.MdbJet, _
                         DatabaseKind.MdbJetDouble
                        Return "#" & s & "#"

                    Case Else
                        Return "'" & s & "'"
                End Select
            End If
        End Function
        Public Function GetUpperSql(ByRef strItem As String) As String
            Return GetUpperSql(strItem, mKind)
        End Function
        ''' <summary>
        ''' Jet has no Upper function, so StrConv with conversion 1 (upper case) is used. An unknown
        ''' kind gives an empty string.
        ''' </summary>
        Public Function GetUpperSql(ByRef strItem As String, ByRef enmKind As DatabaseKind) As String
            Select Case enmKind

                Case DatabaseKind.SqlServer
                    '--SQLServer------------------------------------------------'
                    Return "(Upper(" & strItem & "))"

                Case DatabaseKind.MdbJet, _
                    DatabaseKind.MdbJetDouble
                    '--Jet(*,mdb)-----------------------------------------------'
                    Return "(StrConv(" & strItem & ",1))"

            End Select
            Return String.Empty
        End Function

        ''' <summary>
        ''' SQL Server and unknown kinds use COALESCE. Jet builds a Switch that takes each column
        ''' except the last when it is neither Null nor an empty string, with the last column as the
        ''' 1 = 1 fallback, so on Jet empty strings are skipped as well as Nulls. For example, a, b,
        ''' c gives Switch(Not IsNull(a) And a &lt;&gt; '', a, Not IsNull(b) And b &lt;&gt; '', b, 1
        ''' = 1, c), and a single column gives Switch(1 = 1, a).
        ''' </summary>
        Public Function QueryCoalesce(ByVal enmKind As DatabaseKind, ByVal ParamArray cols() As String) As String
            Select Case enmKind

                Case DatabaseKind.SqlServer
                    '--SQLServer------------------------------------------------'
                    Return "COALESCE(" & String.Join(", ", cols) & ")"

                Case DatabaseKind.MdbJet, _
                    DatabaseKind.MdbJetDouble
                    '--Jet(*,mdb)-----------------------------------------------'

                    Dim Sql As String = "Switch("
                    Dim sw As Integer = cols.Length - 1
                    For i As Integer = 0 To sw - 1
                        Sql &= "Not IsNull(" & cols(i) & ") And " & cols(i) & " <> '', " & _
                            cols(i) & ", "
                    Next

                    Sql &= "1 = 1, " & cols(sw) & ")"

                    Return Sql

                Case Else
                    Return "COALESCE(" & String.Join(", ", cols) & ")"
            End Select

        End Function

        Public Function QueryCoalesce(ByVal ParamArray cols() As String) As String

            Return Me.QueryCoalesce(Me.Kind, cols)

        End Function

        ''' <summary>
        ''' 条件をCaseステートメントで表現するクエリを作成
        ''' </summary>
        ''' <param name="cond_value"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function QueryCaseWhen(ByVal ParamArray cond_value() As String) As String
            ' Arguments are condition/value pairs, and an odd last argument is the else value. ("x
            ' = 1", "'A'", "'B'") gives Switch((x = 1), ('A'), (1=1), ('B')) on Jet and (CASE WHEN
            ' (x = 1) THEN ('A') ELSE ('B') END) elsewhere. The kind comes from mKind.
            Dim Sql As String = ""

            Select Case Me.Kind
                Case DatabaseKind.MdbJet, DatabaseKind.MdbJetDouble
                    Sql = "Switch("
                    For i As Integer = 0 To cond_value.Length - 2 Step 2
                        If i > 0 Then Sql &= ", "
                        Sql &= "(" & cond_value(i) & "), (" & cond_value(i + 1) & ")"
                    Next

                    If cond_value.Length Mod 2 = 1 Then
                        ' Only a lone argument arrives here with no pair written before it, so no
                        ' comma is added: one argument gives Switch((1=1), (v)).
                        If cond_value.Length > 1 Then Sql &= ", "
                        Sql &= "(1=1), (" & cond_value.Last() & ")"
                    End If

                    Sql &= ")"

                Case Else
                    Sql = "(CASE "
                    For i As Integer = 0 To cond_value.Length - 2 Step 2
                        Sql &= "WHEN (" & cond_value(i) & ") THEN (" & cond_value(i + 1) & ") "
                    Next

                    If cond_value.Length Mod 2 = 1 Then
                        Sql &= "ELSE (" & cond_value.Last() & ") "
                    End If

                    Sql &= "END)"
            End Select

            Return Sql
        End Function

        Public Function GetSqlString(ByVal value As String, ByVal multiByte As Boolean) As String
            Return Me.GetSqlString(Me.Kind, value, multiByte)
        End Function
        ''' <summary>
        ''' Quoting rules differ per dialect, so the work goes to the operator that DbOperator picks
        ''' for the kind.
        ''' </summary>
        Public Function GetSqlString(ByVal kind As DatabaseKind, ByVal value As String, ByVal multiByte As Boolean) As String
            Return Me.DbOperator(kind).GetSqlString(value, multiByte)
        End Function
        ''' <summary>
        ''' Single-column form; it also returns False when the array result is Nothing.
        ''' </summary>
        Public Function HasColumn(ByRef strTableName As String, ByRef strColName As String) As Boolean
            Dim bolContains() As Boolean
            bolContains = HasColumn(GetSettingDatabaseKind, strTableName, {strColName})

            If bolContains Is Nothing Then
                Return False
            Else
                Return bolContains(0)
            End If
        End Function
        Public Function HasColumn(ByRef strTableName As String, ByRef strColNames() As String) As Boolean()
            Return HasColumn(GetSettingDatabaseKind, strTableName, strColNames)
        End Function
        ''' <summary>
        ''' データベースに列が設定されているかを調査します。
        ''' </summary>
        ''' <param name="enmKind">接続先のデータベースの種類。</param>
        ''' <param name="strTableName">存在を確認するテーブル名。</param>
        ''' <param name="strColNames">存在を確認する列名配列。</param>
        ''' <returns>存在した場合、{strColNames}と同じ長さの配列が返り、各要素にはtrueが設定されます。存在しない場合falseが設定されます。</returns>
        ''' <remarks></remarks>
        Public Function HasColumn(ByRef enmKind As DatabaseKind, ByRef strTableName As String, ByRef strColNames() As String) As Boolean()
            ' Arguments are validated before any query. Columns are then found by reading one row
            ' with SELECT TOP 1 * through AppGlobal.DB, not through this instance, and looking
            ' each name up in the result's Columns; a DataColumnCollection name lookup returns
            ' Nothing for a missing column. Errors of other types are rethrown as
            ' ExceptionDbSelect carrying the SQL text.
            If strColNames Is Nothing Then Throw New ExceptionCommon("列名の指定が無効です。")
            If strColNames.Length < 1 Then Throw New ExceptionCommon("列名が指定されていません。")
            If String.IsNullOrEmpty(strTableName) Then Throw New ExceptionCommon("テーブル名が指定されていません。")

            Dim bolContains(strColNames.Length - 1) As Boolean
            Dim exReturn As MessageDialogErrorException = Nothing
            Dim strSql As String = Nothing
            Dim dt As DataTable = Nothing
            Try
                strSql = "SELECT TOP 1 * FROM " & strTableName & ";"
                dt = AppGlobal.DB.GetDataTable(strSql, Nothing)

                For i As Integer = 0 To strColNames.Length - 1
                    bolContains(i) = (dt.Columns.Item(strColNames(i)) IsNot Nothing)
                Next
            Catch ex As MessageDialogErrorException
                exReturn = ex
            Catch ex As Exception
                exReturn = New ExceptionDbSelect("列の確認中にエラーが発生しました。", ex, strSql)

            Finally
                If dt IsNot Nothing Then
                    dt.Dispose()
                    dt = Nothing
                End If
            End Try

            If exReturn IsNot Nothing Then
                bolContains = Nothing
                Throw exReturn
            End If


            Return bolContains
        End Function
        ''' <summary>
        ''' Uses the configured kind. isDB_SUB makes dual Jet check the sub file even when main is
        ''' alive.
        ''' </summary>
        Public Function HasTable(ByRef strTableName As String, Optional ByVal isDB_SUB As Boolean = False) As Boolean
            Dim bolContains() As Boolean
            bolContains = HasTable(GetSettingDatabaseKind(), {strTableName}, isDB_SUB)

            If bolContains Is Nothing Then
                Return False
            Else
                Return bolContains(0)
            End If
        End Function
        Public Function HasTable(ByRef strTableNames() As String) As Boolean()
            Return HasTable(GetSettingDatabaseKind(), strTableNames, False)
        End Function
        Public Function HasTable(ByRef enmKind As DatabaseKind, ByRef strTableNames() As String, Optional ByVal isDB_SUB As Boolean = False) As Boolean()
            Dim bolHasTables() As Boolean = Nothing

            Dim exReturn As MessageDialogErrorException = Me.getDatabaseTableSchema(enmKind, strTableNames, Nothing, bolHasTables, isDB_SUB)

            If exReturn IsNot Nothing Then Throw exReturn

            Return bolHasTables
        End Function

        ''' <summary>
        ''' テーブルのインデックス情報に主キー以外で指定されたカラムを含む場合True
        ''' </summary>
        ''' <param name="tableName"></param>
        ''' <param name="columnName"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function HasIndexContainsColumn(ByVal tableName As String, ByVal columnName As String) As Boolean
            ' Nothing or empty arguments throw ExceptionCommon, wrapping the matching
            ' ArgumentException, before any database access; the check itself runs on the operator
            ' chosen by mKind.
            If tableName Is Nothing Then Throw New ExceptionCommon("テーブル名の指定が無効です。", New ArgumentNullException("tableName"))
            If tableName.Length < 1 Then Throw New ExceptionCommon("テーブル名が指定されていません。", New ArgumentException("tableNameは空文字列にはできません。", "tableName"))

            If columnName Is Nothing Then Throw New ExceptionCommon("列名の指定が無効です。", New ArgumentNullException("columnName"))
            If columnName.Length < 1 Then Throw New ExceptionCommon("列名が指定されていません。", New ArgumentException("columnNameは空文字列にはできません。", "columnName"))

            Return Me.DbOperator(Kind).HasIndexContainsColumn(tableName, columnName)
        End Function
        Public Function IsCreated() As Boolean
            Return IsCreated(GetSettingDatabaseKind)
        End Function
        ''' <summary>
        ''' True when the connection object exists, whether or not it is open. In Normal state dual
        ''' Jet needs both objects, while AliveMain and AliveSub need only their own side; any other
        ''' state value gives False.
        ''' </summary>
        Public Function IsCreated(ByRef enmKind As DatabaseKind) As Boolean

            Select Case enmKind

                Case DatabaseKind.SqlServer
                    '---SQLServer-----------------------------------------------'
                    Return (Not mSql.Connetion Is Nothing)

                Case DatabaseKind.MdbJet
                    '---Jet(*.mdb)---------------------------------------------'
                    Return (Not mMdb(DB_MAIN).Connetion Is Nothing)

                Case DatabaseKind.MdbJetDouble
                    '---Jet(*.mdb)Double---------------------------------------'
                    Select Case mOperateState

                        Case DatabaseOperateState.Normal
                            Return (Not mMdb(DB_MAIN).Connetion Is Nothing And Not mMdb(DB_SUB).Connetion Is Nothing)

                        Case DatabaseOperateState.AliveMain
                            Return (Not mMdb(DB_MAIN).Connetion Is Nothing)

                        Case DatabaseOperateState.AliveSub
                            Return (Not mMdb(DB_SUB).Connetion Is Nothing)

                    End Select

            End Select

            Return False
        End Function
        Public Function IsOpened() As Boolean
            Return IsOpened(mKind)
        End Function
        ''' <summary>
        ''' State &gt; 0 means anything but Closed, since ConnectionState.Closed is 0, so a Broken
        ''' or Connecting connection also counts as opened. Normal dual Jet needs both sides open,
        ''' and a missing connection object gives False.
        ''' </summary>
        Public Function IsOpened(ByRef enmKind As DatabaseKind) As Boolean

            Select Case enmKind

                Case DatabaseKind.SqlServer
                    '---SQLServer-----------------------------------------------'
                    If Not mSql.Connetion Is Nothing Then
                        Return (mSql.Connetion.State > 0)
                    End If

                Case DatabaseKind.MdbJet
                    '---Jet(*.mdb)---------------------------------------------'
                    If Not mMdb(DB_MAIN).Connetion Is Nothing Then
                        Return (mMdb(DB_MAIN).Connetion.State > 0)
                    End If

                Case DatabaseKind.MdbJetDouble
                    '---Jet(*.mdb)Double---------------------------------------'
                    Select Case mOperateState

                        Case DatabaseOperateState.Normal
                            If Not mMdb(DB_MAIN).Connetion Is Nothing And Not mMdb(DB_SUB).Connetion Is Nothing Then
                                Return (mMdb(DB_MAIN).Connetion.State > 0 And mMdb(DB_SUB).Connetion.State > 0)
                            End If

                        Case DatabaseOperateState.AliveMain
                            If Not mMdb(DB_MAIN).Connetion Is Nothing Then
                                Return (mMdb(DB_MAIN).Connetion.State > 0)
                            End If

                        Case DatabaseOperateState.AliveSub
                            If Not mMdb(DB_SUB).Connetion Is Nothing Then
                                Return (mMdb(DB_SUB).Connetion.State > 0)
                            End If

                    End Select

            End Select

            Return False
        End Function

        ''' <summary>
        ''' True for any non-empty DbKind text, even a value that GetSettingDatabaseKind would map
        ''' to None.
        ''' </summary>
        Public Function IsSetting() As Boolean
            Dim Value As String = System.Configuration.ConfigurationManager.AppSettings(KEY_DB_KIND)
            If Not Value Is Nothing Then
                Return 0 < Value.Length
            End If

            Return False

        End Function

        ''' <summary>
        ''' 設定ファイルValueの取得
        ''' </summary>
        ''' <param name="key">設定ファイル内のキー名</param>
        ''' <returns>設定ファイル内の値</returns>
        ''' <remarks></remarks>
        Private Function GetSetting(ByVal key As String) As String
            ' Always reads Mirenia.exe.config in the startup folder, regardless of which file the
            ' constructor redirected to. A missing key returns Nothing.
            Dim cnfMap As ExeConfigurationFileMap

            ' The file is opened again on every call, so values saved since the last read are seen
            ' without RefreshSection.
            cnfMap = New ExeConfigurationFileMap
            cnfMap.ExeConfigFilename = System.IO.Path.Combine(System.Windows.Forms.Application.StartupPath, "Mirenia.exe.config")
            Dim cnfEx As System.Configuration.Configuration = System.Configuration.ConfigurationManager.OpenMappedExeConfiguration(cnfMap, ConfigurationUserLevel.None)
            Dim objSettings As KeyValueConfigurationElement = cnfEx.AppSettings.Settings(key)

            If Not Nothing Is objSettings Then
                Return objSettings.Value
            End If

            Return Nothing

        End Function

        ''' <summary>
        ''' Any exception from the COUNT(*) query, including a connection problem, makes the answer
        ''' False. The query goes through GetDataTable and is logged like other selects.
        ''' </summary>
        Public Function IsTable(ByVal strTable As String) As Boolean
            Dim strSql As String = "SELECT COUNT(*) FROM " & strTable
            Dim blnRet As Boolean = False

            Try
                Dim dt As DataTable = Me.GetDataTable(strSql, Nothing)
                blnRet = True
            Catch
                '実体がテーブルではない
            End Try

            Return blnRet
        End Function

        ''' <summary>
        ''' ビューオブジェクト内を探索して実テーブルを指定する
        ''' </summary>
        ''' <param name="strTable">テーブル名</param>
        ''' <returns></returns>
        Public Function FromViewToSQL(ByVal strTable As String) As String
            'ビューオブジェクト内にマスタを定義している場合 
            '書式：「(SELECT * FROM <TABLE> WHERE <FIELD>='<DISTINCT_STRING>') As <TABLE>」 
            Dim strResult As String = ""
            ' Only this one table name is mapped, to a derived table over another table filtered
            ' by a fixed ID and aliased a. Every other name returns an empty string, which means
            ' no mapping.
            If strTable.Equals("速報集計時刻当日マスタ") Then
                strResult = "(SELECT * FROM 汎用マスタ WHERE ([ID]='TIM20')) As a"
            End If
            Return strResult
        End Function
        Public Sub OpenConnection(Optional ByVal isMdb As Boolean = False)
            OpenConnection(mKind, isMdb)
        End Sub
        ''' <summary>
        ''' Opens the connection objects built by CreatConnection. Dual Jet opens only the flagged
        ''' sides, and an unknown kind throws ExceptionDbConnect. isMdb reaches Jet only, and other
        ''' exceptions are wrapped as in CloseConnection.
        ''' </summary>
        Public Sub OpenConnection(ByRef enmKind As DatabaseKind, Optional ByVal isMdb As Boolean = False)
            Dim exReturn As MessageDialogErrorException = Nothing

            Try
                Select Case enmKind
                    Case DatabaseKind.SqlServer
                        '---SQLServer-----------------------------------------------'
                        mSql.OpenConnection(False)

                    Case DatabaseKind.MdbJet
                        '---Jet(*.mdb)---------------------------------------------'
                        mMdb(DB_MAIN).OpenConnection(isMdb)

                    Case DatabaseKind.MdbJetDouble
                        '---Jet(*.mdb)Double---------------------------------------'
                        If (mOperateState And DatabaseOperateState.AliveMain) = DatabaseOperateState.AliveMain Then mMdb(DB_MAIN).OpenConnection(isMdb)
                        If (mOperateState And DatabaseOperateState.AliveSub) = DatabaseOperateState.AliveSub Then mMdb(DB_SUB).OpenConnection(isMdb)

                    Case Else
                        exReturn = New ExceptionDbConnect("使用できないデータベース種別が指定されています。")
                End Select

            Catch ex As MessageDialogErrorException
                exReturn = ex

            Catch ex As Exception
                exReturn = New ExceptionDbConnect(ex.Message, ex)

            End Try

            If exReturn IsNot Nothing Then Throw exReturn

        End Sub
        ''' <summary>
        ''' Writes a Jet connection string to the executable's config under ConnectMdb (slot 0),
        ''' ConnectMdbSub (1) or ConnectSubserverMdb (2). The entry is removed and re-added, the
        ''' file is saved with modified sections only, and RefreshSection makes the next
        ''' ConfigurationManager read see the new string. Connections already built are not rebuilt.
        ''' </summary>
        Public Sub SaveConnectionStringMdb(ByRef intIndex As Integer, ByRef strDataSourcePath As String, ByRef strDbPassword As String)

            Dim bBuilder As OleDb.OleDbConnectionStringBuilder = createMdbConnectionStringBuilder(strDataSourcePath, strDbPassword)


            Dim objConfig As Configuration = Nothing
            Try
                objConfig = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)
            Catch ex As Exception
                Throw New ExceptionCommon(ex.Message, ex)
            End Try

            Dim strKey As String   '設定ファイル内のキー名
            strKey = KEY_CONNECT_JET
            If intIndex = 1 Then strKey &= KEY_CONNECT_ADD_SUB
            If intIndex = 2 Then strKey = KEY_CONNECT_SUBSERVER_JET
            objConfig.ConnectionStrings.ConnectionStrings.Remove(strKey)

            Dim objSection As New ConnectionStringSettings
            objSection.Name = strKey
            objSection.ProviderName = "System.Data.OleDbClient"
            objSection.ConnectionString = bBuilder.ConnectionString
            objConfig.ConnectionStrings.ConnectionStrings.Add(objSection)


            objConfig.Save(ConfigurationSaveMode.Modified)
            ConfigurationManager.RefreshSection("connectionStrings")


        End Sub
        ''' <summary>
        ''' intMainSub DB_SUB writes ConnectSqlSub, and any other value writes ConnectSql. The
        ''' stored string carries the builder's PersistSecurityInfo False and Pooling True.
        ''' </summary>
        Public Sub SaveConnectionStringSql(ByRef strServer As String, ByRef strDataBase As String, ByRef bolLoginWindows As Boolean, ByRef strUser As String, ByRef strPassword As String, Optional ByVal intMainSub As Integer = 0)

            Dim strKey As String = KEY_CONNECT_SQL           '設定ファイル内のキー名

            If intMainSub = DB_SUB Then strKey = strKey & KEY_CONNECT_ADD_SUB

            Dim bBuilder As SqlConnectionStringBuilder = createSqlConnectionStringBuilder(strServer, strDataBase, bolLoginWindows, strUser, strPassword)

            Dim objConfig As Configuration = Nothing

            Try
                objConfig = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)
            Catch ex As Exception
                Throw New ExceptionCommon(ex.Message, ex)
            End Try

            objConfig.ConnectionStrings.ConnectionStrings.Remove(strKey)

            Dim objSection As New ConnectionStringSettings
            objSection.Name = strKey
            objSection.ProviderName = "System.Data.SqlClient"
            objSection.ConnectionString = bBuilder.ConnectionString
            objConfig.ConnectionStrings.ConnectionStrings.Add(objSection)


            objConfig.Save(ConfigurationSaveMode.Modified)

            ConfigurationManager.RefreshSection("connectionStrings")

        End Sub
        ''' <summary>
        ''' None or an unknown kind throws before the file is opened. The stored text is the
        ''' upper-case constant that GetSettingDatabaseKind reads back.
        ''' </summary>
        Public Sub SaveSettingDatabaseKind(ByRef enmKind As DatabaseKind)

            Dim strDbKind As String = Nothing

            Select Case enmKind

                Case DatabaseKind.SqlServer
                    strDbKind = VALUE_KIND_SQL

                Case DatabaseKind.MdbJet
                    strDbKind = VALUE_KIND_JET

                Case DatabaseKind.MdbJetDouble
                    strDbKind = VALUE_KIND_JET_DOUBLE
            End Select

            If strDbKind Is Nothing Then
                Throw New ExceptionCommon("使用できないデータベース種別が指定されています。")
            End If

            Dim objConfig As Configuration = Nothing

            Try
                objConfig = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)
            Catch ex As Exception
                Throw New ExceptionCommon(ex.Message, ex)
            End Try


            objConfig.AppSettings.Settings.Remove(KEY_DB_KIND)

            objConfig.AppSettings.Settings.Add(KEY_DB_KIND, strDbKind)

            objConfig.Save(ConfigurationSaveMode.Modified)
            ConfigurationManager.RefreshSection("appSettings")

        End Sub
        Public Sub SaveSettingUseSubServer(pUse As Boolean)
            ' Writes USE or an empty value; GetSettingUseSubServer treats anything other than USE
            ' as off.
            SaveAppSettings(KEY_USE_SUBSERVER, IIf(pUse, VALUE_USE_SUBSERVER, "").ToString())
        End Sub
        Public Sub SaveSettingSubConnectingShowing(ByVal pShowing As String)
            SaveAppSettings(KEY_SUB_CONNECTING_SHOWING, pShowing)
        End Sub
        Public Sub SaveSettingSwitchingSubPWD(ByVal pPWD As String)
            SaveAppSettings(KEY_SWITCHING_SUB_PWD, pPWD)
        End Sub
        Public Sub SaveSettingMainMdbSavePath(ByVal pPath As String)
            SaveAppSettings(KEY_MAIN_MDB_SAVE_PATH, pPath)
        End Sub
        ''' <summary>
        ''' Only SqlServer and MdbJet map to text; any other kind passes Nothing as the value.
        ''' </summary>
        Public Sub SaveSettingSubServerDbKind(pSubServerDbKind As DatabaseKind)
            Dim pStr As String = Nothing
            Select Case pSubServerDbKind
                Case DatabaseKind.SqlServer
                    pStr = VALUE_KIND_SQL

                Case DatabaseKind.MdbJet
                    pStr = VALUE_KIND_JET

            End Select

            SaveAppSettings(KEY_SUBSERVER_DB_KIND, pStr)
        End Sub

        ''' <summary>
        ''' A missing key counts as off, and the comparison ignores case.
        ''' </summary>
        Public Function GetSettingUseSubServer() As Boolean
            Dim pStr As String = ConfigurationManager.AppSettings(KEY_USE_SUBSERVER)
            Return (IIf(IsNothing(pStr), "", pStr).ToString().ToUpper() = VALUE_USE_SUBSERVER)
        End Function

        ''' <summary>
        ''' A missing key comes back as an empty string instead of Nothing;
        ''' GetSettingSwitchingSubPWD and GetSettingMainMdbSavePath do the same.
        ''' </summary>
        Public Function GetSettingSubConnectingShowing() As String
            Dim pStr As String = ConfigurationManager.AppSettings(KEY_SUB_CONNECTING_SHOWING)
            Return IIf(IsNothing(pStr), "", pStr).ToString()
        End Function
        Public Function GetSettingSwitchingSubPWD() As String
            Dim pStr As String = ConfigurationManager.AppSettings(KEY_SWITCHING_SUB_PWD)
            Return IIf(IsNothing(pStr), "", pStr).ToString()
        End Function

        ''' <summary>
        ''' Takes the host part of the main SQL data source for Ping. Leading backslashes are
        ''' trimmed and everything from the first backslash is cut, so "\srv\INST" gives "srv". A
        ''' comma port suffix is kept, so "srv,1433" is returned as it stands.
        ''' </summary>
        Public Function GetSettingServerName() As String
            Dim pResult As String = ""

            Dim str As String = Me.GetConnectionStringSql(DB_MAIN).DataSource

            '環境によっては、先頭に不要ないバックスラッシュが入るためカット対応
            str = str.TrimStart("\"c)

            Dim pIx As Integer = str.IndexOf("\")
            If pIx < 0 Then
                pResult = str
            Else
                pResult = str.Substring(0, pIx)
            End If

            Return pResult
        End Function

        Public Function GetSettingMainMdbSavePath() As String
            Dim pStr As String = ConfigurationManager.AppSettings(KEY_MAIN_MDB_SAVE_PATH)
            Return IIf(IsNothing(pStr), "", pStr).ToString()
        End Function
        Public Function GetSettingSubServerDbKind() As DatabaseKind
            Dim pStr As String = ConfigurationManager.AppSettings(KEY_SUBSERVER_DB_KIND)
            Dim pDB As DatabaseKind = DatabaseKind.None
            If Not pStr Is Nothing Then
                Select Case pStr.ToUpper()
                    Case VALUE_KIND_SQL
                        pDB = DatabaseKind.SqlServer

                    Case VALUE_KIND_JET
                        pDB = DatabaseKind.MdbJet

                End Select
            End If

            Return pDB
        End Function

        'Mainサーバーへの接続が可能かどうか検証する
        Public Function Ping(ByVal pHost As String, ByRef pEx As Exception) As Boolean
            Dim pResult As Boolean = False


            Dim pp As Net.NetworkInformation.Ping = New System.Net.NetworkInformation.Ping()
            Dim pr As System.Net.NetworkInformation.PingReply = Nothing

            Dim msg As String = ""

            Try
                pr = pp.Send((pHost), 3000)
                If pr.Status = System.Net.NetworkInformation.IPStatus.Success Then
                    pResult = True

                End If
            Catch ex As Exception
                pEx = ex
            End Try

            If Not IsNothing(pr) Then
                If pr.Status = System.Net.NetworkInformation.IPStatus.Success Then
                    pResult = True
                End If
            End If

            pp.Dispose()

            Return pResult

        End Function

        ''' <summary>
        ''' Treats an exception as a lost main SQL Server connection only under the same conditions
        ''' as CanChangeToSubServer. The innermost exception must be named SqlException, and its
        ''' message is matched against Japanese-localized wording, so messages in other UI languages
        ''' do not match. A transport-level error counts at once; a timeout counts only when the
        ''' server host also does not answer Ping.
        ''' </summary>
        Public Function IsDisconnected(ByRef pException As Exception) As Boolean
            Dim pResult As Boolean = False


            If Me.Kind = DatabaseKind.SqlServer AndAlso _
                Me.MainSub = DB_MAIN Then

                If Me.GetSettingUseSubServer Then

                    If Not IsNothing(pException) Then
                        Dim ebase As Exception = pException.GetBaseException()
                        If (ebase.GetType().Name = "SqlException") Then

                            Dim msg As String = ebase.Message

                            If msg.Contains("トランスポート レベルのエラー") Then
                                pResult = True

                            ElseIf msg.Contains("タイムアウトに達しました") Then

                                '対称サーバーかどうか
                                Dim pex As Exception = Nothing
                                If Not Me.Ping(Me.GetSettingServerName(), pex) Then

                                    pResult = True

                                End If
                            End If

                            msg = Nothing
                        End If

                        ebase = Nothing
                    End If

                End If

            End If

            Return pResult
        End Function

        ''' <summary>
        ''' Remove then Add replaces any existing value under the key. After saving, RefreshSection
        ''' makes ConfigurationManager.AppSettings return the new value.
        ''' </summary>
        Public Sub SaveAppSettings(ByVal pKey As String, ByVal pValue As String)

            Dim objConfig As Configuration = Nothing

            Try
                objConfig = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)
            Catch ex As Exception
                Throw New ExceptionCommon(ex.Message, ex)
            End Try

            objConfig.AppSettings.Settings.Remove(pKey)
            objConfig.AppSettings.Settings.Add(pKey, pValue)
            objConfig.Save(ConfigurationSaveMode.Modified)
            ConfigurationManager.RefreshSection("appSettings")

        End Sub

        ''' <summary>
        ''' Returns True even for a missing key, with pValue Nothing; it returns False only when
        ''' reading the configuration throws.
        ''' </summary>
        Public Function GetAppSettings(ByVal pKey As String, ByRef pValue As String) As Boolean

            Try
                pValue = ConfigurationManager.AppSettings(pKey)
            Catch ex As Exception
                pValue = ""
                Return False
            End Try

            Return True
        End Function

        ''' <summary>
        ''' User ID and password are set even with integrated security; when IntegratedSecurity is
        ''' True, SqlClient uses Windows credentials instead.
        ''' </summary>
        Private Function createSqlConnectionStringBuilder(ByRef strServer As String, ByRef strDataBase As String, ByRef bolLoginWindows As Boolean, ByRef strUser As String, ByRef strPassword As String) As SqlConnectionStringBuilder
            Dim bBuilder As New SqlConnectionStringBuilder

            bBuilder.DataSource = strServer
            bBuilder.InitialCatalog = strDataBase
            bBuilder.IntegratedSecurity = bolLoginWindows
            bBuilder.UserID = strUser
            bBuilder.Password = strPassword
            bBuilder.PersistSecurityInfo = False
            bBuilder.Pooling = True

            Return bBuilder
        End Function

        ''' <summary>
        ''' The password entry is added only when it is non-empty, and the provider is fixed to Jet
        ''' OLE DB 4.0.
        ''' </summary>
        Private Function createMdbConnectionStringBuilder(ByRef strDataSourcePath As String, ByRef strDbPassword As String) As OleDb.OleDbConnectionStringBuilder
            Dim bBuilder As New OleDb.OleDbConnectionStringBuilder

            bBuilder.DataSource = strDataSourcePath
            If Not String.IsNullOrEmpty(strDbPassword) Then
                bBuilder.Add("Jet OLEDB:Database Password", strDbPassword)
            End If
            bBuilder.Provider = "Microsoft.Jet.OLEDB.4.0"
            bBuilder.PersistSecurityInfo = False

            Return bBuilder
        End Function

        ''' <summary>
        ''' 指定された種別のデータベースに、1つないし複数のテーブルが存在するかを調べます。
        ''' </summary>
        ''' <param name="enmKind">データベース種別を設定します。</param>
        ''' <param name="strTableNames">存在を確認するテーブル名配列を設定します。</param>
        ''' <param name="strSchemaNames">返されるテーブルのスキーマ名が設定されるPseudoウインドウパラメータ変数参照を設定します。{strTableNames}と同じ要素数が設定されます。</param>
        ''' <param name="bolHasTables">返される各テーブルの存在確認結果が設定されるPseudoウインドウパラメータ変数参照を設定します。{strTableNames}と同じ要素数が設定されます。</param>
        ''' <returns>正常終了した場合、Nothingを返します。
        ''' 異常終了した場合Exceptionではなく、MessageDialogErrorExceptionから派生したクラスがthrowされます。(呼び出し方法に注意してください。)</returns>
        ''' <remarks>データベースの種類</remarks>
        Private Function getDatabaseTableSchema(ByRef enmKind As DatabaseKind, ByRef strTableNames() As String, ByRef strSchemaNames() As String, ByRef bolHasTables() As Boolean, Optional ByVal isDB_SUB As Boolean = False) As MessageDialogErrorException

            ' Validation failures are returned, not thrown, as are all later errors, so the public
            ' callers decide when to throw.
            Select Case enmKind
                Case DatabaseKind.SqlServer, DatabaseKind.MdbJet, DatabaseKind.MdbJetDouble
                Case Else
                    Return New ExceptionDbConnect("使用できないデータベース種別が指定されています。")
            End Select

            If strTableNames Is Nothing Then Return New ExceptionDbConnect("確認対象のテーブル名に無効な値が設定されています。")
            If strTableNames.Length < 1 Then Return New ExceptionDbConnect("確認対象のテーブル名が指定されていません。")

            If Not Me.IsCreated(enmKind) Then Return New ExceptionDbConnect("接続が作成されていません。")


            'dtbSchemaにテーブルスキーマ情報が格納されます。
            Dim dtbSchema As DataTable = Nothing
            Dim cnnSchema As DbConnection = Nothing
            ' Jet connections are opened for the schema read with isMdb True, and SQL Server with
            ' False.
            Dim bolSchemaOpenRequired As Boolean = False
            Select Case enmKind
                Case DatabaseKind.SqlServer
                    cnnSchema = mSql.Connetion
                Case DatabaseKind.MdbJet
                    cnnSchema = mMdb(DB_MAIN).Connetion
                    bolSchemaOpenRequired = True
                Case DatabaseKind.MdbJetDouble
                    If (mOperateState And DatabaseOperateState.AliveMain) = DatabaseOperateState.AliveMain AndAlso Not isDB_SUB Then
                        cnnSchema = mMdb(DB_MAIN).Connetion
                    Else
                        cnnSchema = mMdb(DB_SUB).Connetion
                    End If
                    bolSchemaOpenRequired = True
            End Select

            ' Both output arrays are sized and filled with empty and False before any lookup, so
            ' an empty name, a missing table or a name after a failure keeps those defaults.
            ReDim strSchemaNames(strTableNames.Length - 1)
            ReDim bolHasTables(strTableNames.Length - 1)
            For i As Integer = 0 To strTableNames.Length - 1
                strSchemaNames(i) = String.Empty
                bolHasTables(i) = False
            Next

            Dim exReturn As MessageDialogErrorException = Nothing
            Dim pOpened As Boolean = False
            ' A connection opened here is closed again afterwards; one that was already open stays
            ' open.
            If cnnSchema.State <> ConnectionState.Open Then
                Try
                    Me.OpenConnection(enmKind, bolSchemaOpenRequired)
                    pOpened = True
                Catch ex As MessageDialogErrorException
                    exReturn = ex
                End Try
            End If

            If exReturn Is Nothing Then
                Try
                    dtbSchema = cnnSchema.GetSchema("Tables")

                    For i As Integer = 0 To strTableNames.Length - 1
                        If String.IsNullOrEmpty(strTableNames(i)) Then
                            Continue For
                        End If

                        ' Single quotes are doubled for DataTable filter syntax, so a'b becomes
                        ' [TABLE_NAME]='a''b'.
                        Dim strFilter As String = "[TABLE_NAME]='" & strTableNames(i).Replace("'", "''") & "'"
                        Dim dtrTable() As DataRow = dtbSchema.Select(strFilter)
                        bolHasTables(i) = (dtrTable.Length > 0)

                        If bolHasTables(i) Then
                            '第一引数がDBNullの時、第二引数に代入される値は不定。
                            Dim varSchema As Object = dtrTable(0).Item("TABLE_SCHEMA")
                            If Not Information.IsDBNull(varSchema) Then strSchemaNames(i) = CStr(varSchema)
                        End If
                    Next

                    'tryブロック内でエラーが発生した場合dtbSchemaコレクションは
                    'Finallyブロック内でDispose/Nothing設定されます。
                Catch ex As Exception
                    Dim strMessage As String = "データベースの情報を取得中にエラーが発生しました。"
                    Select Case enmKind
                        Case DatabaseKind.SqlServer
                            strMessage &= "(SqlServer)"
                        Case DatabaseKind.MdbJet, DatabaseKind.MdbJetDouble
                            strMessage &= "(Jet *.mdb)"
                    End Select
                    exReturn = New ExceptionDbSelect(strMessage & vbCrLf & ex.Message, ex)
                Finally
                    If dtbSchema IsNot Nothing Then dtbSchema.Dispose()
                    dtbSchema = Nothing
                End Try
            End If


            ' Closing uses the mKind overload. A close error is reported only when no earlier
            ' error exists, so the first failure is the one returned.
            If pOpened Then
                Try
                    Me.CloseConnection(False)
                Catch ex As MessageDialogErrorException
                    If exReturn Is Nothing Then exReturn = ex
                End Try
            End If

            Return exReturn
        End Function

        Public Sub WrapQueryReplace(builder As StringBuilder, replaceFrom As String, replaceTo As String, multibyte As Boolean, Optional collate As String = "")
            Me.WrapQueryReplace(Me.Kind, builder, replaceFrom, replaceTo, multibyte, collate)
        End Sub

        ''' <summary>
        ''' Dialect-specific; the operator that DbOperator picks for the kind does the work. The
        ''' StringBuilder overload edits the builder in place, and the string overloads return new
        ''' text.
        ''' </summary>
        Public Sub WrapQueryReplace(kind As DatabaseKind, builder As StringBuilder, replaceFrom As String, replaceTo As String, multibyte As Boolean, Optional collate As String = "")
            Me.DbOperator(kind).WrapQueryReplace(builder, replaceFrom, replaceTo, multibyte, collate)
        End Sub

        Public Function WrapQueryReplace(item As String, replaceFrom As String, replaceTo As String, multibyte As Boolean) As String
            Return Me.WrapQueryReplace(Me.Kind, item, replaceFrom, replaceTo, multibyte)
        End Function

        Public Function WrapQueryReplace(kind As DatabaseKind, item As String, replaceFrom As String, replaceTo As String, multibyte As Boolean) As String
            Return Me.DbOperator(kind).WrapQueryReplace(item, replaceFrom, replaceTo, multibyte)
        End Function

        Public Function LikeHiphenNormalize(ByVal Column As String, ByVal value As String) As String
            Return Me.LikeHiphenNormalize(Me.Kind, Column, value)
        End Function
        Public Function LikeHiphenNormalize(ByVal kind As DatabaseKind, ByVal Column As String, ByVal value As String) As String
            ' The operator for the kind builds the LIKE expression, so the same call works on SQL
            ' Server and Jet.
            Return Me.DbOperator(kind).LikeHiphenNormalize(Column, value)
        End Function

        Public Function QuerySetParametors(ByVal queryBody As String, ByVal ParamArray params() As String) As String
            Return Me.QuerySetParametors(Me.Kind, queryBody, params)
        End Function
        ''' <summary>
        ''' The query text with {n} slots and the parameter names go to the operator for the kind,
        ''' which produces the text the commands run.
        ''' </summary>
        Public Function QuerySetParametors(ByVal kind As DatabaseKind, ByVal queryBody As String, ByVal ParamArray params() As String) As String
            Return Me.DbOperator(kind).QuerySetParametors(queryBody, params)
        End Function

        ''' <summary>
        ''' Takes a per-person lock by inserting an Exclusion row on each routed database unless a
        ''' matching row already exists. It returns one PersonLock per database, holding the rows
        ''' inserted and the selected table. Without pTransactions it opens the connection if
        ''' needed, returns Nothing when Exclusion is missing and commits each database in its own
        ''' transaction; with pTransactions, the caller commits.
        ''' </summary>
        Public Function PersonExclude_GetLock(ByVal systemName As String, _
                                              ByVal machineName As String, _
                                              ByVal userName As String, _
                                              ByVal formIndex As Integer, _
                                              ByVal p宛名番号 As Long, _
                                              Optional ByVal pTransactions() As DbTransaction = Nothing) As IEnumerable(Of PersonLock)
            Dim transactions() As DbTransaction = pTransactions
            Dim cmdSelect() As DbCommand = Nothing
            Dim cmdInsert() As DbCommand = Nothing
            Dim pOpening As Boolean = False

            'キーロックテーブルに宛名番号が無ければ挿入
            Dim prslt As New List(Of PersonLock)

            Try
                ' The person number is zero-padded to AppGlobal.System.PlacePersonNumber digits;
                ' with 8 digits, 4512 becomes 00004512.
                Dim jiken As String = p宛名番号.ToString("d" & AppGlobal.System.PlacePersonNumber)
                pOpening = Me.IsOpened()

                If pTransactions Is Nothing Then
                    If Not pOpening Then Me.OpenConnection(False)
                    Dim exclusion As String = "Exclusion"
                    If Not Me.HasTable(exclusion, False) Then Return Nothing
                    ' With the default pDbIx every slot is filled, and GetDataCommand below
                    ' branches on the same kind and state. transactions(i), cmdSelect(i) and
                    ' cmdInsert(i) therefore refer to the same database; a caller's pTransactions
                    ' needs that same shape.
                    transactions = Me.GetDataTransaction(SQL_ISOLATIONLEVEL)
                End If

                Dim select_sql As String = "SELECT * FROM [Exclusion]"
                ' For a nonzero number, the select matches either the person's value or zero
                ' padded to the same width, and an existing row of either kind suppresses the
                ' insert. Number 0 selects the whole table, so any row at all suppresses it.
                If p宛名番号 <> 0 Then
                    select_sql &= " WHERE [e_kojin] IN ('" & CInt(0).ToString("d" & AppGlobal.System.PlacePersonNumber) & "', {0})"
                End If

                cmdSelect = Me.GetDataCommand()

                ' e_hd is fixed to '00', and e_kbn and e_yobi1 to e_yobi5 are empty; the six {n}
                ' slots become parameters.
                Dim insert_sql As String = "INSERT INTO [Exclusion] ([e_hd],[e_mcn],[e_kojin],[e_sys],[e_uid],[e_day],[e_id],[e_kbn],[e_yobi1],[e_yobi2],[e_yobi3],[e_yobi4],[e_yobi5]) VALUES ('00', {0}, {1}, {2}, {3},{4}, {5}, '','','','','','')"
                cmdInsert = Me.GetDataCommand()

                ' Each database is handled in its own transaction and its own try block. A failure
                ' rolls back that database and ends the call with its exception; the databases
                ' before it have already committed. Commands, transactions and results share the
                ' same index i.
                For i As Integer = 0 To transactions.Length - 1
                    Dim dt As DataTable = Nothing
                    Dim tran_affected As Integer = 0

                    Try

                        Dim sqlStr As String = select_sql
                        If p宛名番号 <> 0 Then
                            sqlStr = Me.QuerySetParametors(select_sql, "@e_kojin")
                        End If

                        cmdSelect(i).CommandText = sqlStr
                        If p宛名番号 <> 0 Then
                            Me.Command_SetParameter(cmdSelect(i), "@e_kojin", DbType.AnsiString, jiken)
                        End If
                        cmdSelect(i).Transaction = transactions(i)
                        dt = Me.GetDataTable(cmdSelect(i))

                        If dt.Rows.Count <= 0 Then
                            ' レコードが存在しない場合のみキーロックテーブルに挿入

                            cmdInsert(i).CommandText = Me.QuerySetParametors(insert_sql, _
                                                                             "@e_mcn", _
                                                                             "@e_kojin", _
                                                                             "@e_sys", _
                                                                             "@e_uid", _
                                                                             "@e_day", _
                                                                             "@e_id")

                            ' Parameters are added in the same order as the {0} to {5} slots,
                            ' which matters for OleDb because it binds parameters by position.
                            Me.Command_SetParameter(cmdInsert(i), "@e_mcn", DbType.AnsiString, machineName)
                            Me.Command_SetParameter(cmdInsert(i), "@e_kojin", DbType.AnsiString, jiken)
                            Me.Command_SetParameter(cmdInsert(i), "@e_sys", DbType.AnsiString, systemName)
                            Me.Command_SetParameter(cmdInsert(i), "@e_uid", DbType.AnsiString, userName)
                            ' e_day holds the client time as 14 digits, yyyyMMddHHmmss, and e_id
                            ' holds formIndex as three digits, so 7 gives 007.
                            Me.Command_SetParameter(cmdInsert(i), "@e_day", DbType.AnsiString, AppGlobal.Format.ToGG(Now, "yyyyMMddHHmmss"))
                            Me.Command_SetParameter(cmdInsert(i), "@e_id", DbType.AnsiString, formIndex.ToString("d3"))
                            cmdInsert(i).Transaction = transactions(i)

                            ' tran_affected stays 0 when a row already existed, so the PersonLock
                            ' count shows whether this call inserted a row.
                            tran_affected = Me.ExecuteCommandSql(cmdInsert(i), "", i)
                        End If

                        If pTransactions Is Nothing Then transactions(i).Commit()

                    Catch ex As Exception
                        ' Only a transaction made here is rolled back; the caller's is left to the
                        ' caller, who gets the exception.
                        If pTransactions Is Nothing Then transactions(i).Rollback()
                        Throw
                    Finally
                        ' The result is added and this database's commands are disposed here even
                        ' when the loop is leaving with an exception.
                        prslt.Add(New PersonLock(tran_affected, dt))
                        If cmdSelect IsNot Nothing Then cmdSelect(i).Dispose()
                        If cmdInsert IsNot Nothing Then cmdInsert(i).Dispose()
                    End Try
                Next

                Return prslt

            Finally
                ' Own transactions are disposed, and the connection is closed only when this call
                ' opened it. The early Return Nothing for a missing table passes through here too,
                ' with transactions still Nothing.
                If pTransactions Is Nothing Then
                    If transactions IsNot Nothing Then
                        For Each tran In transactions
                            tran.Dispose()
                        Next
                    End If

                    If Not pOpening Then Me.CloseConnection(False)
                End If
            End Try
        End Function

        ''' <summary>
        ''' A value of Nothing leaves the parameter's Value unset, and Size is set only for a
        ''' positive len. Parameters are appended in call order.
        ''' </summary>
        Public Sub Command_SetParameter(ByVal cmd As System.Data.Common.DbCommand, ByVal name As String, ByVal type As System.Data.DbType, Optional ByVal value As Object = Nothing, Optional len As Integer = 0)
            Dim param As Common.DbParameter = cmd.CreateParameter()

            param.ParameterName = name
            param.DbType = type
            If value IsNot Nothing Then
                param.Value = value
            End If
            If len > 0 Then
                param.Size = len
            End If
            cmd.Parameters.Add(param)
        End Sub

        ''' <summary>
        ''' Deletes lock rows on every routed database by machine name and system name, so rows with
        ''' that pair for other persons or forms are deleted too. Without transactions it opens the
        ''' connection, returns Nothing if Exclusion is missing, and closes the connection
        ''' afterwards even if it was open before the call.
        ''' </summary>
        Public Function PersonExclude_ReleaseLock(ByVal systemName As String, _
                                                  ByVal machineName As String, _
                                                  ByVal formIndex As Integer, _
                                                  ByVal p宛名番号 As Long, _
                                                  Optional ByVal transactions() As DbTransaction = Nothing) As IEnumerable(Of Integer)
            Dim cmdDeletes() As DbCommand = Nothing  'キーロックテーブルの削除のみ実行用Commandオブジェクト

            Try
                If transactions Is Nothing Then
                    Me.OpenConnection(False)
                    Dim exclusion As String = "Exclusion"
                    If Not Me.HasTable(exclusion, False) Then Return Nothing
                End If

                cmdDeletes = Me.GetDataCommand    'キーロックテーブルの削除のみ実行用

                If Not transactions Is Nothing AndAlso transactions.Any Then
                    'トランザクションの指定がある場合、トランザクション制御を行う
                    For i As Integer = 0 To If(cmdDeletes.Length < transactions.Length, cmdDeletes.Length, transactions.Length) - 1
                        cmdDeletes(i).Transaction = transactions(i)
                    Next
                End If

                For Each cmd As DbCommand In cmdDeletes

                    'キーロックテーブルから宛名番号のレコードを削除
                    Dim sqlStr As String = Me.QuerySetParametors(Me.Kind, "DELETE FROM [Exclusion] WHERE [e_mcn]={0} AND [e_sys]={1}", "@e_mcn", "@e_sys")

                    'キーロックを生成した時のマシン名・システム名と同じ場合のみ削除対象
                    cmd.CommandText = sqlStr
                    Me.Command_SetParameter(cmd, "@e_mcn", DbType.AnsiString, machineName)
                    Me.Command_SetParameter(cmd, "@e_sys", DbType.AnsiString, systemName)
                Next

                ' The empty SQL keeps each command's prepared text; the result holds one
                ' affected-row count per database.
                Return Me.ExecuteCommandSql(cmdDeletes, "")

            Finally
                If cmdDeletes IsNot Nothing Then
                    For Each cmd In cmdDeletes
                        cmd.Dispose()
                    Next
                End If

                If transactions Is Nothing Then Me.CloseConnection(False)
            End Try

        End Function

        ''' <summary>
        ''' Returns the CREATE script stored in resources for the current kind; None gives Nothing.
        ''' </summary>
        Public Function PersonExclude_GetCreateTableQuery() As String
            Dim queryBody As String = Nothing
            Select Case Me.Kind
                Case DatabaseKind.SqlServer
                    queryBody = My.Resources.CreateExclusion_SQL
                Case DatabaseKind.MdbJet, DatabaseKind.MdbJetDouble
                    queryBody = My.Resources.CreateExclusion_MDB
            End Select

            Return queryBody
        End Function

    End Class

End Namespace
