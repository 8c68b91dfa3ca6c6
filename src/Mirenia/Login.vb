' Implements the login window: it prepares configuration and start-up options, connects to the
' database once, then signs the user in and opens the main menu. The constructor copies the
' application config over the import tool's config and reads command-line switches into fields and
' AppGlobal. Form_Load creates the shared AppGlobal objects and hides the inputs. Form_Shown then
' runs startConnect, which probes the database, loads settings and reveals the inputs, and may
' trigger an automatic login through SetSingleSignOn. LoginAction counts failed attempts and
' closes the form after too many, or hides it and shows F2Menu on success. The sqlExecuteUpdate
' overloads run statements inside transactions that are committed or rolled back together.
Imports System.IO
Imports System.Configuration
Imports System.Drawing

Namespace Mirenia
Public Class Login : Inherits FormBasis

    ' Constantコード
    Private Const LOGIN_ERROR_RETRY_MAX As Integer = 3  ' ログイン再試行回数
    ''' <summary>
    ''' This width and the height below are passed to SetWindowSize in the constructor.
    ''' </summary>
    Private Const CLIANT_WIDTH As Integer = 560          'クライアント幅
    Private Const CLIANT_HEIGHT As Integer = 380         'クライアント高さ
    ''' <summary>
    ''' The appSettings value under this key is shown in LblConfig; a missing key shows an empty
    ''' label.
    ''' </summary>
    Private Const KEY_CONFIG As String = "ConfigStr"
    ''' <summary>
    ''' This value is converted to Boolean in Form_Load; when it is true, mProcessCheck is set and
    ''' the OyaIPAddress key is also read.
    ''' </summary>
    Private Const KEY_PROCESS As String = "ProcessCheck"
    Private Const KEY_OYAIP As String = "OyaIPAddress"

    Private Const KEY_USE_BA7N As String = "UseBA7N"
    Private Const KEY_USE_HAKKENNKUBNN As String = "UseHakkennkun"

    ''' <summary>
    ''' Combined under the start-up folder as Image\Menu to find the background image.
    ''' </summary>
    Private Const IMAGE_DIRECTORY As String = "Image"
    Private Const IMAGE_DIRECTORY_SUB As String = "Menu"

    '読み込む画像ファイルのパスを指定する
    Private Const IMAGE_FILE_NAME As String = "LoginBack.png"
    Private Const IMAGE_FILE_NAME_投票履歴管理 As String = "LoginBackTRK.png"


    ' クラス変数
    Private mInitialized As Boolean = False         ' 初期化済みフラグ
    ''' <summary>
    ''' Counts consecutive failed logins. LoginAction increments it on each failure and resets it to
    ''' zero after a successful login.
    ''' </summary>
    Private mLoginErrorCount As Integer = 0         ' ログインエラー
    ''' <summary>
    ''' Holds the default set in the constructor or the value of the LOGINID argument;
    ''' SetSingleSignOn fills in the ID and clicks Login automatically when this is not empty.
    ''' </summary>
    Private mLoginID As String = String.Empty
    ''' <summary>
    ''' Filled only from the LOGINPSWD argument; when empty, the automatic login leaves the password
    ''' box as it is.
    ''' </summary>
    Private mLoginPSWD As String = String.Empty
    Private mReadOnlyFlg As Boolean = False
    Private mProcessCheck As Boolean = False
    Private mOyaIPAddress As String = String.Empty
    ''' <summary>
    ''' Set while Ctrl is held, and only when SystemBefore is False and UsePasswordZip is on;
    ''' cleared again in Form_KeyUp.
    ''' </summary>
    Public gExitFlg As Boolean = False
    ''' <summary>
    ''' Set while Shift is held, and only when SystemBefore is False and OptimizeDB is on; cleared
    ''' again in Form_KeyUp.
    ''' </summary>
    Public gOptimizeFlg As Boolean = False
    ''' <summary>
    ''' When set, Form_Shown returns at once and neither connects nor logs in.
    ''' </summary>
    Public mCloseFlg As Boolean = False
    Private mCtrlDown As Boolean = False

    ''' <summary>
    ''' The config copy and refresh must come before any other settings are read. Command-line
    ''' switches are parsed before InitializeComponent, and the controls are configured after it.
    ''' </summary>
    Public Sub New()

        ' Both config files are expected in the application start-up folder.
        Dim Config As String = System.IO.Path.Combine(Application.StartupPath, "Mirenia.exe.config")
        Dim Config1 As String = System.IO.Path.Combine(Application.StartupPath, "DataImport.exe.config")

        Dim db1 As String = ConfigurationManager.AppSettings.Item("DBKIND")

        ' This overwrites DataImport.exe.config with the shared Mirenia.exe.config. AppSettings
        ' was already read at the line above and is cached, so the sections must be refreshed
        ' before later reads see the copied values.
        FileCopy(Config, Config1)

        '上書き後の設定再読み込み
        ConfigurationManager.RefreshSection("appSettings")
        ConfigurationManager.RefreshSection("connectionStrings")

        Dim db As String = ConfigurationManager.AppSettings.Item("DBKIND")

        'ログインIDパスワード引数有り
        mLoginID = "634"
        AppGlobal.RunDebug = False
        Dim i As Integer

        ' 起動パラメータでMDB自動バックアップ※1項目のみ
        For i = 0 To My.Application.CommandLineArgs.Count - 1
            If My.Application.CommandLineArgs(i).Equals("DEBUG") Then
                AppGlobal.RunDebug = True
            ElseIf My.Application.CommandLineArgs(i).Equals("LOGINID") AndAlso i + 1 < My.Application.CommandLineArgs.Count Then
                mLoginID = My.Application.CommandLineArgs(i + 1).ToString
            ElseIf My.Application.CommandLineArgs(i).Equals("LOGINPSWD") AndAlso i + 1 < My.Application.CommandLineArgs.Count Then
                mLoginPSWD = My.Application.CommandLineArgs(i + 1).ToString
            ElseIf My.Application.CommandLineArgs(i).Equals("BACKUP_MDB") Then
                ' Each backup switch appends two entries: the numeric value of the 管理_バックアップ form
                ' index (from the "d" format), then the mode. Giving both switches appends four
                ' entries in argument order.
                AppGlobal.AutoExecInfo.Add(FormIndex.管理_バックアップ.ToString("d"))
                AppGlobal.AutoExecInfo.Add("MDB")
            ElseIf My.Application.CommandLineArgs(i).Equals("BACKUP_ZIP") Then
                AppGlobal.AutoExecInfo.Add(FormIndex.管理_バックアップ.ToString("d"))
                AppGlobal.AutoExecInfo.Add("ZIP")
            End If
        Next


        mLoginErrorCount = 0

        ' この呼び出しはデザイナーによって必要です。
        InitializeComponent()

        ' フォームサイズの設定
        Dim width As Integer = CLIANT_WIDTH
        Dim height As Integer = CLIANT_HEIGHT
        SetWindowSize(width, height)

        'イメージをフォルダから読み込む
        Dim directoryPath As String = System.IO.Path.Combine(Application.StartupPath,
                                    System.IO.Path.Combine(IMAGE_DIRECTORY, IMAGE_DIRECTORY_SUB))
        ' A missing or unreadable image file is caught and leaves BackgroundImage as Nothing. This
        ' then makes the text title visible below.
        Try
            Dim fl As String = IMAGE_FILE_NAME

            Select Case AppGlobal.System.SystemKind
                Case Else
                    fl = IMAGE_FILE_NAME
            End Select

            BackgroundImage =
                System.Drawing.Image.FromFile(System.IO.Path.Combine(directoryPath, fl))
            BackgroundImageLayout = ImageLayout.Stretch
        Catch ex As Exception
            BackgroundImage = Nothing
        End Try

        LblTitle.Text = getSystemName()
        ' The text title acts as a fallback and is shown only when no background image was loaded.
        LblTitle.Visible = (Me.BackgroundImage Is Nothing)
        ' BtnSetting sits exactly over BtnLogin, and only one of the two is visible at a time.
        ' TxtInput_KeyDown presses whichever one is visible.
        BtnSetting.Left = BtnLogin.Left
        BtnSetting.Top = BtnLogin.Top
        BtnSetting.Visible = False
        ' Stores this instance in the shared AppGlobal.LoginRef.
        AppGlobal.LoginRef = Me
        mInitialized = False
        Me.Left = -1000
    End Sub

    ''' <summary>
    ''' The normal End button and its Ctrl and Shift variants all close the form. gExitFlg and
    ''' gOptimizeFlg keep the values set by the key handlers.
    ''' </summary>
    Private Sub BtnEnd_Click(sender As Object, e As EventArgs) Handles BtnEnd.Click, BtnCEnd.Click, BtnOEnd.Click

        Me.Close()

    End Sub

    ''' <summary>
    ''' Closing this form disposes the shared AppGlobal.DB, so the database object does not outlive
    ''' the login window.
    ''' </summary>
    Private Sub Form_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        ' フォームクローズイベントの発生したフォーム
        TimNow.Enabled = False
        AppGlobal.DB.Dispose()
    End Sub

    Private Sub Form_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
    End Sub

    ' フォームの初期化(本メソッドは一度だけ実行)
    Private Sub Form_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' 操作ログ
        AppGlobal.OpeLog = New OperationLog

        TxtLoginID.Text = String.Empty
        TxtPassword.Text = String.Empty
        TxtLoginID.Enabled = False
        TxtPassword.Enabled = False
        BtnLogin.Enabled = False
        BtnSetting.Enabled = False
        BtnEnd.Enabled = True

        If AppGlobal.DB Is Nothing Then
            AppGlobal.DB = New Database()
        End If
        If AppGlobal.Format Is Nothing Then
            AppGlobal.Format = New FormatValue()
        End If
        If AppGlobal.System Is Nothing Then
            AppGlobal.System = New SystemSetting()
        End If

        If AppGlobal.User Is Nothing Then
            AppGlobal.User = New UserAccount()
        End If

        If AppGlobal.Election Is Nothing Then
            AppGlobal.Election = New ElectionInformation()
        End If

        Dim sprocess As String = ConfigurationManager.AppSettings.Item(KEY_PROCESS)
        ' A missing key gives Nothing, which VB treats as equal to "", so the block is skipped. A
        ' present value is converted implicitly, so "True" or "False" is accepted and any other
        ' text throws.
        If sprocess <> "" Then
            Dim bln As Boolean = sprocess

            If bln = True Then
                mProcessCheck = bln
                mOyaIPAddress = ConfigurationManager.AppSettings.Item(KEY_OYAIP)
            End If
        End If

        TxtLoginID.Visible = False
        TxtPassword.Visible = False
        LblLoginID.Visible = False
        LblPassword.Visible = False
        BtnLogin.Visible = False
        BtnSetting.Visible = False
        BtnEnd.Visible = False
        LblLoading.Visible = True

    End Sub

    Private Function SetupMasterMachene() As Boolean

    End Function


    ''' <summary>
    ''' Returns True when the main MDB path (index 0) is a UNC path. For example,
    ''' "\\host\share\a.mdb" gives True and "C:\data\a.mdb" gives False. An empty or blank path
    ''' gives False.
    ''' </summary>
    Public Function Is子機() As Boolean
        Dim tmp As String = String.Empty

        tmp = getMdbPath(0).PathMdb

        If String.IsNullOrWhiteSpace(tmp) Then Return False

        Return (tmp.Substring(0, 2) = "\\")
    End Function


    ''' <summary>
    ''' Runs when the form is shown again after initialization. It logs out the current user and
    ''' re-enables the ID and password boxes only when SingleSignOn is on.
    ''' </summary>
    Private Sub SetLogout()

        AppGlobal.User.Logout()

        If AppGlobal.System.SingleSignOn = True Then
            ' ログインＩＤ操作
            TxtLoginID.Enabled = True
            ' パスワード操作
            TxtPassword.Enabled = True
        End If
        ' プログレス表示
        LblLoading.Visible = False
        BtnEnd.Visible = True
    End Sub

    ''' <summary>
    ''' Shows a database connection error and returns False. Form_Shown then closes the form.
    ''' </summary>
    Private Function RecoveryConnect() As Boolean
        Dim msg As String = ""
        msg = "データベース接続でエラーが発生しました。接続情報を確認してください。"
        ShowErrorBox(Nothing, msg)
        Return False
    End Function


    ''' <summary>
    ''' Hiding the form stops the clock and disposes the error box. Showing it clears the operation
    ''' log, rebuilds the error box and restarts the clock. The password box is cleared and focused,
    ''' or the Login button is focused when LoginPasswordOmit is set.
    ''' </summary>
    Private Sub Form_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged

        If Not Me.Visible Then
            ' 非表示
            TimNow.Enabled = False      ' 時刻表示の更新

            DisposeErrorBox()
        Else
            ' 画面表示
            AppGlobal.OpeLog.Clear()

            If AppGlobal.System.SingleSignOn Then
                ' ログインＩＤ操作
                TxtLoginID.Enabled = True
                ' パスワード操作
                TxtPassword.Enabled = True
            End If

            If Not AppGlobal.System.LoginPasswordOmit Then
                TxtPassword.Text = String.Empty
                TxtPassword.Focus()
            Else
                BtnLogin.Focus()
            End If

            InitializeErrorBox(Me, AppGlobal.System)
            showSystemInformation()

            TimNow.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' Pressing Enter in either text box presses the visible one of the two overlapping buttons.
    ''' </summary>
    Private Sub TxtInput_KeyDown(sender As Object, e As KeyEventArgs) Handles TxtPassword.KeyDown, TxtLoginID.KeyDown
        If (e.KeyData = Keys.Enter) Then
            If BtnLogin.Visible Then
                BtnLogin.PerformClick()
            Else
                BtnSetting.PerformClick()
            End If
        End If
    End Sub

    Private Sub TimNow_Tick(sender As Object, e As EventArgs) Handles TimNow.Tick
        ' システム時刻の表示
        showSystemInformation()
    End Sub


    ''' <summary>
    ''' Holding Ctrl swaps the End button for BtnCEnd, and holding Shift swaps it for BtnOEnd, each
    ''' only under its own settings. Form_KeyUp reverses the swap.
    ''' </summary>
    Private Sub Form_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.Control = True Then
            If AppGlobal.System.SystemBefore = False And AppGlobal.System.UsePasswordZip Then
                gExitFlg = True
                BtnCEnd.Visible = True
                BtnEnd.Visible = False
            End If
        End If

        If e.Shift = True Then
            If AppGlobal.System.SystemBefore = False AndAlso AppGlobal.System.OptimizeDB = True Then
                gOptimizeFlg = True
                BtnOEnd.Visible = True
                BtnEnd.Visible = False
            End If
        End If

    End Sub

    ''' <summary>
    ''' Each flag is cleared when its modifier is released, whatever the settings. The buttons are
    ''' swapped back only under the same settings that swapped them.
    ''' </summary>
    Private Sub Form_KeyUp(sender As Object, e As KeyEventArgs) Handles Me.KeyUp
        If Not e.Control Then
            gExitFlg = False
            If AppGlobal.System.SystemBefore = False And AppGlobal.System.UsePasswordZip Then
                BtnCEnd.Visible = False
                BtnEnd.Visible = True
            End If
        End If
        If Not e.Shift Then
            gOptimizeFlg = False
            If AppGlobal.System.SystemBefore = False AndAlso AppGlobal.System.OptimizeDB = True Then
                BtnOEnd.Visible = False
                BtnEnd.Visible = True
            End If
        End If


    End Sub

    ''' <summary>
    ''' Called on show, on each timer tick and after connecting. The date uses Japanese era format
    ''' through Format.ToJP, and the version is shown as four parts, such as 1.2.3.4.
    ''' </summary>
    Private Sub showSystemInformation()
        Dim N_DateTime As DateTime = DateTime.Now

        LblSystemNow.Text = AppGlobal.Format.ToJP(N_DateTime, "gy年M月d日 HH:mm")
        LblNum.Text = My.Application.Info.Version.Major.ToString _
                 & "." & My.Application.Info.Version.Minor.ToString _
                 & "." & My.Application.Info.Version.Build.ToString _
                 & "." & My.Application.Info.Version.Revision.ToString

        ' Configメモ
        Dim conf As String = ConfigurationManager.AppSettings.Item(KEY_CONFIG)
        If conf IsNot Nothing Then
            LblConfig.Text = conf
        Else
            LblConfig.Text = String.Empty
        End If

    End Sub

    ''' <summary>
    ''' Loads System, Terminal and Format settings from the database in that order. startConnect
    ''' calls it only after the probe query succeeded.
    ''' </summary>
    Private Sub valueInitializeSetting()
        AppGlobal.System.GetSetting(AppGlobal.DB)
        AppGlobal.Terminal.GetSetting(AppGlobal.DB)
        AppGlobal.Format.GetFormatData(AppGlobal.DB)
    End Sub

    Private Sub dummy2()

    End Sub

    Private Sub sqlExecuteUpdate(ByRef strSql As String)
        ' Runs a single statement through the transactional overload with no second statement or
        ' list and the default timeout, and discards the result.
        Call sqlExecuteUpdate(strSql, Nothing, Nothing, -1)
    End Sub

    ''' <summary>
    ''' Splits the list to fit the three-part overload. For example, five statements become sql1,
    ''' sql2 and a list of the remaining three. An empty list returns Nothing without touching the
    ''' database.
    ''' </summary>
    Private Function sqlExecuteUpdate(lstSql As List(Of String)) As List(Of Integer())
        Dim sql1 As String = Nothing, sql2 As String = Nothing
        Dim lis3 As List(Of String) = Nothing
        Select Case lstSql.Count
            Case 0
                Return Nothing
            Case 1
                sql1 = lstSql(0)
            Case 2
                sql1 = lstSql(0)
                sql2 = lstSql(1)
            Case Else
                sql1 = lstSql(0)
                sql2 = lstSql(1)
                lis3 = New List(Of String)
                For i As Integer = 2 To lstSql.Count - 1
                    lis3.Add(lstSql(i))
                Next
        End Select
        Return sqlExecuteUpdate(sql1, sql2, lis3)
    End Function

    ''' <summary>
    ''' Pairs each transaction with the command of the same index and runs every statement on the
    ''' commands at Snapshot isolation. One result array is collected per statement. The first
    ''' statement always runs, while empty later statements are skipped. If any statement fails, the
    ''' error is logged with that statement's SQL, every transaction is rolled back and the result
    ''' list is emptied, so callers get either all results or none.
    ''' </summary>
    Private Function sqlExecuteUpdate(strSql1 As String, strSql2 As String,
                                      Optional lstSql As List(Of String) = Nothing,
                                      Optional pCommandTimeOut As Integer = -1) As List(Of Integer())

        Dim ts As Common.DbTransaction() = Nothing
        Dim cmds As Common.DbCommand() = Nothing
        Dim success As Boolean = True
        ' Tracks the statement currently running so that the error log names the one that failed.
        Dim strLocSql As String = String.Empty
        Dim lis As New List(Of Integer())

        ' The Finally block runs after the Return below. It disposes all commands and transactions
        ' and closes the connection if it is still open.
        Try
            Try
                AppGlobal.DB.OpenConnection(False)

                ts = AppGlobal.DB.GetDataTransaction(IsolationLevel.Snapshot, -1)
                cmds = AppGlobal.DB.GetDataCommand()
                For i As Integer = 0 To ts.Length - 1
                    cmds(i).Transaction = ts(i)
                    ' A negative timeout, the default -1, keeps each command's existing
                    ' CommandTimeout.
                    If pCommandTimeOut >= 0 Then
                        cmds(i).CommandTimeout = pCommandTimeOut
                    End If
                Next
                strLocSql = strSql1
                lis.Add(AppGlobal.DB.ExecuteCommandSql(cmds, strLocSql))

                If strSql2 IsNot Nothing Then
                    If strSql2.Length > 0 Then
                        strLocSql = strSql2
                        lis.Add(AppGlobal.DB.ExecuteCommandSql(cmds, strLocSql))
                    End If
                End If
                If lstSql IsNot Nothing Then
                    For Each itm As String In lstSql
                        If itm.Length > 0 Then
                            strLocSql = itm
                            lis.Add(AppGlobal.DB.ExecuteCommandSql(cmds, strLocSql))
                        End If
                    Next
                End If
            Catch ex As Exception
                OnlyOutputError(AppGlobal.User, Nothing, ex, strLocSql)
                success = False
            End Try
            ' Commit or rollback errors are only logged, and the list collected so far is still
            ' returned.
            Try
                If ts IsNot Nothing Then
                    For i As Integer = 0 To ts.Length - 1
                        If success Then
                            ts(i).Commit()
                        Else
                            ts(i).Rollback()
                            lis.Clear()
                        End If
                    Next
                End If
            Catch ex As Exception
                OnlyOutputError(AppGlobal.User, Nothing, ex, String.Empty)
                success = False
            End Try
            Return lis
        Finally
            If cmds IsNot Nothing Then
                For i As Integer = 0 To cmds.Length - 1
                    cmds(i).Dispose()
                    cmds(i) = Nothing
                Next
                cmds = Nothing
            End If
            If ts IsNot Nothing Then
                For i As Integer = 0 To ts.Length - 1
                    ts(i).Dispose()
                    ts(i) = Nothing
                Next
                ts = Nothing
            End If

            If AppGlobal.DB.IsOpened Then
                AppGlobal.DB.CloseConnection(False)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Returns True only when the query yields at least one row. Any exception is logged with the
    ''' SQL and treated as no data. The table is always disposed.
    ''' </summary>
    Private Function sqlHasData(ByRef strSql As String) As Boolean
        Dim tblData As DataTable = Nothing
        Dim dbHasData As Boolean = False
        Try
            tblData = AppGlobal.DB.GetDataTable(strSql, Nothing)
            dbHasData = (tblData.Rows.Count > 0)
        Catch ex As Exception
            OnlyOutputError(AppGlobal.User, Nothing, ex, strSql)
            dbHasData = False
        Finally
            If tblData IsNot Nothing Then
                tblData.Dispose()
                tblData = Nothing
            End If
        End Try
        Return dbHasData
    End Function

    ''' <summary>
    ''' Both exception kinds are logged, the dialog exception with its own SQL text, and both give
    ''' False.
    ''' </summary>
    Private Function sqlHasTable(ByRef strTableName As String) As Boolean
        Dim hasTbl As Boolean = False
        Try
            hasTbl = AppGlobal.DB.HasTable(strTableName, False)
        Catch ex2 As MessageDialogErrorException
            OnlyOutputError(AppGlobal.User, Nothing, ex2, ex2.SqlString)
            hasTbl = False
        Catch ex As Exception
            OnlyOutputError(AppGlobal.User, Nothing, ex, String.Empty)
            hasTbl = False
        End Try
        Return hasTbl
    End Function

    ''' <summary>
    ''' Resolves ErrorLogDirPath for MDB databases. "1" puts the log folder next to the database
    ''' file, "0" puts it in the application folder, and any other value is kept as a literal path.
    ''' For example, a DataSource of "D:\db\main.mdb" with "1" gives "D:\db\log". With no database
    ''' kind, the application folder is used; SQL Server leaves the setting unchanged. Settings are
    ''' refreshed afterwards in every case.
    ''' </summary>
    Private Function setOutPutPath(ByRef dbKind As DatabaseKind) As Boolean
        Dim ret As Boolean = True
        Select Case dbKind
            Case DatabaseKind.None
                AppGlobal.System.ErrorLogDirPath = My.Application.Info.DirectoryPath & "\log"
            Case DatabaseKind.MdbJet, DatabaseKind.MdbJetDouble
                Dim dbck As System.Data.OleDb.OleDbConnectionStringBuilder = AppGlobal.DB.GetConnectionStringMdb(0, False)
                Dim locatDatabasePath As String = dbck.DataSource
                If AppGlobal.System.ErrorLogDirPath.Equals("1") And locatDatabasePath.Length > 0 Then
                    AppGlobal.System.ErrorLogDirPath = System.IO.Path.GetDirectoryName(dbck.DataSource) & "\log"
                ElseIf AppGlobal.System.ErrorLogDirPath.Equals("0") Then
                    AppGlobal.System.ErrorLogDirPath = My.Application.Info.DirectoryPath & "\log"
                Else
                    AppGlobal.System.ErrorLogDirPath = AppGlobal.System.ErrorLogDirPath
                End If
            Case DatabaseKind.SqlServer
        End Select

        AppGlobal.System.RefreshSetting()

        Return ret
    End Function

    ''' <summary>
    ''' Reads the DataSource of the MDB connection at the given index (0 is used for the main
    ''' database) and wraps it for path derivation.
    ''' </summary>
    Private Function getMdbPath(pDbMainSub As Integer) As stMdbPath
        Dim dbck As System.Data.OleDb.OleDbConnectionStringBuilder = AppGlobal.DB.GetConnectionStringMdb(pDbMainSub, False)
        Return New stMdbPath(dbck.DataSource)
    End Function

    ''' <summary>
    ''' Ensures the SCHR4 code set exists. On SQL Server, a view over 汎用マスタ filtered to ID SCHR4 is
    ''' created if missing. If the SET00 header row for SCHR4 is absent, it is inserted with three
    ''' SCHR4 rows, CodeS 0, 1 and 2 with DataS '1', '2' and '3'. All statements run in one
    ''' transaction, and a second run adds nothing.
    ''' </summary>
    Private Sub valueInitializeHostHenkanFuzaiSeikyuKubun()
        Dim lstSql As New List(Of String)
        Dim strSql As String
        If AppGlobal.DB.Kind = DatabaseKind.SqlServer Then
            strSql = "ホスト変換不在請求区分マスタ"
            If Not sqlHasTable(strSql) Then
                lstSql.Add("CREATE VIEW ホスト変換不在請求区分マスタ AS (SELECT * FROM 汎用マスタ WHERE [ID]='SCHR4');")
            End If
        End If
        strSql = "SELECT TOP 1 * FROM [汎用マスタ] WHERE [ID]= 'SET00' AND [CodeS] = 'SCHR4';"
        If Not sqlHasData(strSql) Then
            lstSql.Add("INSERT INTO 汎用マスタ([ID],[設定端末],[CodeS],[DataI],[DataS],[UpdateTime],[UpdateUser])" &
                       " VALUES ('SET00',null,'SCHR4',-1,'不在請求区分ホスト変換'," & AppGlobal.DB.GetServerNowSql(Database.DateTimeFormat.None) & ",'634');")
            lstSql.Add("INSERT INTO 汎用マスタ([ID],[CodeS],[DataS],[UpdateTime],[UpdateUser])" &
                       " VALUES ('SCHR4',0,'1'," & AppGlobal.DB.GetServerNowSql(Database.DateTimeFormat.None) & ",'634');")
            lstSql.Add("INSERT INTO 汎用マスタ([ID],[CodeS],[DataS],[UpdateTime],[UpdateUser])" &
                       " VALUES ('SCHR4',1,'2'," & AppGlobal.DB.GetServerNowSql(Database.DateTimeFormat.None) & ",'634');")
            lstSql.Add("INSERT INTO 汎用マスタ([ID],[CodeS],[DataS],[UpdateTime],[UpdateUser])" &
                       " VALUES ('SCHR4',2,'3'," & AppGlobal.DB.GetServerNowSql(Database.DateTimeFormat.None) & ",'634');")
        End If
        If Not (lstSql.Count < 1) Then
            sqlExecuteUpdate(lstSql)
        End If
    End Sub

    ''' <summary>
    ''' Derives sibling file names from an MDB path. For example, "C:\d\a.mdb" gives Dir "C:\d",
    ''' FileNameZip "a.zip", PathZip "C:\d\a.zip" and PathEnc "C:\d\a.tlc".
    ''' </summary>
    Private Structure stMdbPath
        Private _PathMdb As String
        Private _FileNameMdb As String
        Friend ReadOnly Property FileNameMdb As String
            Get
                Return _FileNameMdb
            End Get
        End Property
        Friend ReadOnly Property FileNameZip As String
            Get
                Return System.IO.Path.ChangeExtension(_FileNameMdb, "zip")
            End Get
        End Property
        Friend ReadOnly Property FileNameEnc As String
            Get
                Return System.IO.Path.ChangeExtension(_FileNameMdb, "tlc")
            End Get
        End Property
        Friend ReadOnly Property PathMdb As String
            Get
                Return _PathMdb
            End Get
        End Property
        Friend ReadOnly Property PathZip As String
            Get
                Return System.IO.Path.Combine(Dir, FileNameZip)
            End Get
        End Property
        Friend ReadOnly Property PathEnc As String
            Get
                Return System.IO.Path.Combine(Dir, FileNameEnc)
            End Get
        End Property
        Friend ReadOnly Property Dir As String
            Get
                Return System.IO.Path.GetDirectoryName(_PathMdb)
            End Get
        End Property

        Friend Sub New(pPathMdb As String)
            _PathMdb = pPathMdb
            _FileNameMdb = System.IO.Path.GetFileName(_PathMdb)
        End Sub
    End Structure

    ''' <summary>
    ''' Both overlapping buttons start the same login, and the sender is passed on to the operation
    ''' log.
    ''' </summary>
    Private Async Sub BtnLogin_Click(sender As Object, e As EventArgs) Handles BtnLogin.Click, BtnSetting.Click
        Await LoginAction(sender)
    End Sub

    ''' <summary>
    ''' Rejects an empty trimmed ID, then tries to log in, retrying on another database while
    ''' SwitchAliveDatabase answers Yes. A failure increments the counter and is logged. A success
    ''' sets the log path, hides this form and opens F2Menu with this form as owner.
    ''' </summary>
    Private Async Function LoginAction(sender As Object) As Task
        Dim id As String = TxtLoginID.Text.Trim()
        If id.Length < 1 Then
            ShowErrorBox(Nothing, MessageID.OTHERINF項目未入力, "ログインＩＤ", Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            TxtLoginID.Focus()
            Return
        End If
        Dim pw As String = TxtPassword.Text.Trim()
        Dim exResult As MessageDialogErrorException
        Do
            exResult = Nothing
            Try
                ' The last argument makes the password required unless LoginPasswordOmit is set.
                AppGlobal.User.Login(id, pw, AppGlobal.DB, Not AppGlobal.System.LoginPasswordOmit)

                With AppGlobal.OpeLog
                    .Init(getSystemName(), "")
                    If AppGlobal.DB.IsCreated Then
                        .AddLog_Operate(sender, Nothing, True, "", Nothing, Nothing)
                        If AppGlobal.User.SqlLogin <> "" Then
                            If AppGlobal.OpeLog.AddLog_Select(AppGlobal.User.SqlLogin, Nothing) Then
                            End If
                        End If
                    End If
                End With

            Catch myex As MessageDialogErrorException
                exResult = myex
            Catch ex As Exception
                ' Other exceptions are wrapped so that DatabaseIndex can be tested the same way as
                ' for dialog exceptions.
                exResult = New ExceptionCommon(ex.Message, ex)
            End Try
            ' Integer.MinValue means the error is not tied to a particular database, so no switch
            ' is offered and the loop ends.
            If (exResult IsNot Nothing) AndAlso (Not exResult.DatabaseIndex = Integer.MinValue) Then
                Dim idx As Integer = exResult.DatabaseIndex
                Dim rs As DialogResult = SwitchAliveDatabase(idx)
                exResult.DatabaseIndex = idx
                If rs = Windows.Forms.DialogResult.Yes Then
                    Continue Do
                End If
            End If

            Exit Do
        Loop

        ' With the maximum of 3, failures one to three show the error and let the user try again.
        ' The fourth shows the shutdown message, then hides and closes the form.
        If exResult IsNot Nothing Then
            mLoginErrorCount += 1
            AppGlobal.OpeLog.AddLog_Login(New OpeLogInfo(False, pw, mLoginErrorCount), id, Me)
            If mLoginErrorCount <= LOGIN_ERROR_RETRY_MAX Then
                ShowErrorBox(Nothing, exResult)
                TxtLoginID.Enabled = True
                TxtPassword.Enabled = True
                TxtLoginID.Focus()
            Else
                ShowErrorBox(Nothing, MessageID.OTHERINFシステム終了, getSystemName(), Nothing, exResult, Nothing, Nothing, exResult.Message & "↓", Nothing)
                Me.Hide()
                Me.Close()
            End If
            Return
        End If

        ' The log path is resolved only for non-legacy systems, and a False result closes the form
        ' instead of opening the menu.
        If Not AppGlobal.System.SystemBefore Then
            If Not setOutPutPath(AppGlobal.DB.Kind) Then
                Me.Close()
                Return
            End If
        End If

        AppGlobal.OpeLog.AddLog_Login(New OpeLogInfo(True, pw, mLoginErrorCount), "", Nothing)
        Me.Hide()
        mLoginErrorCount = 0
        ' Logging is turned off only while F2Menu is created and shown, and turned back on
        ' afterwards.
        AppGlobal.OpeLog.Enabled = False
        Dim f As FormBasis = New F2Menu
        f.Show(Me)
        AppGlobal.OpeLog.Enabled = True
    End Function
    ''' <summary>
    ''' On the first show this connects, reveals the inputs and may log in automatically. Later
    ''' shows only log out the previous user. A failed connection shows a message and closes the
    ''' form.
    ''' </summary>
    Private Async Sub Form_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown

        ' 終了指示があればコントロールしない
        If mCloseFlg Then
            Return
        End If

        If Not AppGlobal.System.SystemBefore Then
            If Not SetupMasterMachene() Then
                mReadOnlyFlg = True
                Me.Close()
                Return
            End If
        End If

        If mInitialized Then
            SetLogout()
        Else
            ' The loading label is hidden and End is shown whether or not the connection
            ' succeeded, so the user can still quit.
            Dim flg As Boolean = Await InitializeConnect()
            LblLoading.Visible = False
            BtnEnd.Visible = True
            If Not flg Then
                flg = RecoveryConnect()
            End If

            If flg Then
                Await SetSingleSignOn()
            Else
                Me.Close()
            End If
        End If
    End Sub

    Private Enum ConnectResult
        正常
        エラー接続
        エラーその他
    End Enum

    ''' <summary>
    ''' Connects to database index 0 only when connection settings exist, and succeeds only on a 正常
    ''' result.
    ''' </summary>
    Private Async Function InitializeConnect() As Task(Of Boolean)
        Dim success As Boolean = False
        If AppGlobal.DB.IsSetting Then
            success = (Await startConnect(0) = ConnectResult.正常)
        End If
        Return success
    End Function

    ''' <summary>
    ''' When a login ID is preset, fills in the ID and any preset password, locks both boxes and
    ''' presses Login. This runs LoginAction through BtnLogin_Click without user input.
    ''' </summary>
    Private Async Function SetSingleSignOn() As Task

        If Not mLoginID = String.Empty Then
            ' ログインＩＤとパスワードが共に渡ってきた場合、即実行
            TxtLoginID.Text = mLoginID

            If Not mLoginPSWD = String.Empty Then
                TxtPassword.Text = mLoginPSWD
            End If

            TxtLoginID.Enabled = False
            TxtPassword.Enabled = False

            BtnLogin.Visible = True
            BtnLogin.Enabled = True

            BtnSetting.Visible = False
            BtnSetting.Enabled = False

            BtnLogin.PerformClick()
        End If

    End Function

    ''' <summary>
    ''' Connects, checks the connection with DummyRead, then loads settings and data. The form is
    ''' disabled with a wait cursor while this runs. On success it marks the form initialized and
    ''' reveals the inputs. Once initialized it returns 正常 at once, and it returns エラーその他 when no
    ''' connection settings exist.
    ''' </summary>
    Private Async Function startConnect(Optional intMainSub As Integer = -1) As Task(Of ConnectResult)
        If mInitialized Then Return ConnectResult.正常
        If Not AppGlobal.DB.IsSetting Then Return ConnectResult.エラーその他

        Dim result As ConnectResult = ConnectResult.正常
        Dim success As Boolean = True
        Dim exResult As Exception = Nothing
        Dim dbIndex As Integer = Integer.MinValue
        Me.Enabled = False
        Me.Cursor = Cursors.WaitCursor
        Me.UseWaitCursor = True

        Try
            AppGlobal.DB.CreatConnection(intMainSub)
            Dim returnValue = Await DummyRead()
            result = returnValue.Item1
            exResult = returnValue.Item2

            Dim t4 As Task = Nothing

            If result = ConnectResult.正常 Then
                valueInitializeSetting()

            Else
                ' When a sub server is available, the failure is only logged and the probe's own
                ' result is kept. Otherwise a message is shown and the result becomes エラーその他. The
                ' connection is destroyed in both cases.
                If AppGlobal.DB.CanChangeToSubServer Then
                    OnlyOutputError(AppGlobal.User, Nothing, exResult, Nothing)
                Else
                    ShowErrorBox(AppGlobal.User, exResult)
                    result = ConnectResult.エラーその他
                    If (exResult IsNot Nothing) AndAlso (TypeOf exResult Is MessageDialogErrorException) Then
                        dbIndex = DirectCast(exResult, MessageDialogErrorException).DatabaseIndex
                    End If
                End If

                AppGlobal.DB.DestroyConnection()
                success = False
            End If
        Catch ex As Exception
            ShowErrorBox(Nothing, ex)
            success = False
            result = ConnectResult.エラーその他
            If TypeOf ex Is MessageDialogErrorException Then
                dbIndex = DirectCast(ex, MessageDialogErrorException).DatabaseIndex
            End If
        End Try

        Dim t1 As Task = Nothing

        If success Then
            ' MDB connections are opened here and kept open before data loading; SQL Server
            ' connections are not.
            If AppGlobal.DB.Kind = DatabaseKind.MdbJet Or
                AppGlobal.DB.Kind = DatabaseKind.MdbJetDouble Then
                Try
                    AppGlobal.DB.OpenConnection(True)
                Catch ex As Exception
                    ShowErrorBox(Nothing, ex)
                    success = False
                    result = ConnectResult.エラーその他
                    If TypeOf ex Is MessageDialogErrorException Then
                        dbIndex = DirectCast(ex, MessageDialogErrorException).DatabaseIndex
                    End If
                End Try
            End If
        End If

        If success Then
            Try
                t1 = valueInitialize()
                If t1 IsNot Nothing Then
                    Await t1
                End If
            Catch ex As Exception
                Return ConnectResult.エラーその他
            End Try
        End If

        LblLoading.Visible = False
        Me.UseWaitCursor = False
        Me.Cursor = Cursors.Default
        Me.Enabled = True
        If Not success Then Return result
        mInitialized = True
        InitializeErrorBox(Me, AppGlobal.System)
        TxtLoginID.Text = String.Empty
        TxtPassword.Text = String.Empty
        LblLoginID.Visible = True
        TxtLoginID.Visible = True
        ' With LoginPasswordOmit, the password label and box stay hidden and only the ID is asked
        ' for.
        If AppGlobal.System.LoginPasswordOmit Then
            LblPassword.Visible = False
            TxtPassword.Visible = False
        Else
            LblPassword.Visible = True
            TxtPassword.Visible = True
        End If

        ' With SingleSignOn on, the inputs stay disabled here and are handled by SetSingleSignOn
        ' or SetLogout instead.
        If Not AppGlobal.System.SingleSignOn Then

            ' ログインＩＤ操作
            TxtLoginID.Enabled = True
            ' パスワード操作
            TxtPassword.Enabled = True

            BtnLogin.Visible = True
            BtnLogin.Enabled = True

            BtnSetting.Visible = False
            BtnSetting.Enabled = False

            TxtLoginID.Focus()
        End If
        showSystemInformation()
        Return result
    End Function

    ''' <summary>
    ''' Does nothing unless the connection was created. Otherwise it loads election data and gives
    ''' OperationLog the query and update helpers of this form.
    ''' </summary>
    Private Async Function valueInitialize() As Task
        If Not AppGlobal.DB.IsCreated Then
            Return
        End If
        AppGlobal.Election.GetData(AppGlobal.DB)
        AppGlobal.OpeLog.ValueInitialize(AddressOf sqlHasData, AddressOf sqlExecuteUpdate)
    End Function

    ''' <summary>
    ''' Runs a one-row query on SENCOM to test the connection. The result is classified by the
    ''' exception message: the server-not-found text gives エラー接続 and any other error gives エラーその他.
    ''' The tuple holds the result and the exception, or Nothing on success.
    ''' </summary>
    Private Async Function DummyRead() As Task(Of Tuple(Of ConnectResult, Exception))
        Dim ex As Exception = Nothing
        Dim sql As String = "SELECT TOP 1 * FROM SENCOM;"
        Dim locTblData As DataTable = Nothing
        Dim result As ConnectResult = ConnectResult.正常
        Dim exTS As ExceptionDbSelect = Nothing
        Dim isTimeout As Boolean = False
        Try
            locTblData = AppGlobal.DB.GetDataTable(sql, Nothing)
        Catch ex1 As Exception
            ex = ex1
            If ex1.Message.Contains("サーバーが見つからないかアクセスできません。") Then
                'SQLServerが見つからない場合
                result = ConnectResult.エラー接続
            ElseIf ex1.Message.Contains("データベースに障害が発生しました。↓速やかにシステムを終了してください。") Then
                '接続文字列が不正の場合、MDBファイルに不備がある場合
                If Not isTimeout Then
                    result = ConnectResult.エラーその他
                End If
            Else
                '接続文字列が不正の場合、MDBファイルに不備がある場合
                result = ConnectResult.エラーその他
            End If
        Finally
            If locTblData IsNot Nothing Then
                locTblData.Dispose()
                locTblData = Nothing
            End If
        End Try
        Return Tuple.Create(result, ex)

    End Function

    ''' <summary>
    ''' Sends one ping with a 3000 ms timeout and returns True only on an IPStatus.Success reply. A
    ''' failure or exception is logged.
    ''' </summary>
    Private Async Function Ping(pHost As String) As Task(Of Boolean)
        Dim success As Boolean = False
        Dim lp As New Net.NetworkInformation.Ping
        Dim res As Net.NetworkInformation.PingReply = Nothing
        Dim exTmp As Exception = Nothing
        Dim strMessage As String = ""
        Try
            res = Await lp.SendPingAsync(pHost, 3000)
        Catch ex As Exception
            exTmp = ex
        End Try

        If Not IsNothing(res) Then
            If res.Status = Net.NetworkInformation.IPStatus.Success Then
                success = True
            End If
        End If
        lp.Dispose()

        If Not success Then
            OnlyOutputError(AppGlobal.User, strMessage, exTmp, "")
        End If
        Return success
    End Function
End Class

End Namespace
