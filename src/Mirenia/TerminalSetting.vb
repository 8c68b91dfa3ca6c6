' Holds one terminal's settings. Most are loaded from 汎用マスタ rows that belong either to this
' terminal or to all terminals, and are written back as rows for this terminal. A few switches
' (name kind, system kind, check setting, mode) live in the executable's appSettings instead.
' GetSetting fills a staging slot from one query and then commits it to the slot the getters read.
' Setters touch only the staging slot until RefreshSetting or a successful SaveSetting commits it,
' and ResetSaveSetting or a failed load discards it. AppGlobal.SystemModeBefore, read once at
' construction, decides which ID group is queried and which setters run on save.
Imports System.Configuration
Imports System.ComponentModel
Imports System.Windows.Forms
Namespace Mirenia
Public Class TerminalSetting
    Inherits SettingBasis

    'システム名（PC名）取得キー名
    Public Const DEFAULT_NAME_KIND As SystemNameKindKind = SystemNameKindKind.COMPUTER
    'チェック設定取得キー名
    Private Const KEY_CHECK As String = "CheckSetting"
    'モード取得キー名
    Private Const KEY_MODE As String = "TerminalMode"
    'システム名（PC名）取得キー名
    Private Const KEY_NAME_KIND As String = "SystemNameKind"
    '種別キー名
    Private Const KEY_SYSTEM_KIND As String = "SystemKind"
    'チェック設定取得キー値（ALWAYS設定）
    Private Const KEY_CHECK_ALWAYS As String = "ALWAYS"
    'チェック設定値（NEVER設定）
    Private Const KEY_CHECK_NEVER As String = "NEVER"
    'チェック設定取得キー値（FORCE設定）
    Private Const KEY_CHECK_FORCE As String = "FORCE"
    'モード取得キー値（SERVER設定）
    Private Const KEY_MODE_SERVER As String = "SERVER"
    '特定端末取得キー値（特定端末設定）
    Private Const KEY_MODE_SPECIFIC As String = "SPECIFIC"
    'システム名（PC名）取得キー値（COMPUTER設定）
    Private Const KEY_NAME_KIND_COMPUTER As String = "COMPUTER"
    'システム名（PC名）取得キー値（LOGONUSER設定）
    Private Const KEY_NAME_KIND_LOGONUSER As String = "LOGONUSER"
    'システム名（PC名）取得キー値（LOGONDOMAIN設定）
    Private Const KEY_NAME_KIND_LOGONDOMAIN As String = "LOGONDOMAIN"
    'システム名（PC名）取得キー値（SYSTEMID設定）
    Private Const KEY_NAME_KIND_SYSTEMID As String = "SYSTEMID"
    'システム名（PC名）取得キー値（RemoteApp設定）
    Private Const KEY_NAME_KIND_REMOTEAPP As String = "REMOTEAPP"
    '端末共通設定値取得済みか否か
    Private mInitialzed As Boolean
    'システム名（PC名）
    Private mComputerName As String
    '宛先コード設定値
    Private mAcceptPlaceCode() As String
    'プリンター名設定値
    Private mPrinterName() As String
    '端末で複数区使用
    Private mUseTerminalPluralWard() As Boolean
    'BA7N協力設定値
    Private mBA7NCooperation() As Boolean
    '派遣職員
    Private mUseHakenKun() As String
    '不在者鑑ラベル印刷の有無
    Private mPrintLabelAbsent() As Boolean
    '宣誓書印刷種類
    Private mPrintOathLabelAbsent() As OathLabelKind
    '宣誓書代理宣誓人名
    Private mPrintOathLabelRepresentName() As String
    '不在者鑑側の宣誓書ラベル印刷有無
    Private mPrintLabelAbsentS() As Boolean
    '不在者鑑側の宣誓書印刷種類
    Private mPrintOathLabelAbsentS() As OathLabelKind
    '不在者鑑側の宣誓書代理宣誓人名
    Private mPrintOathLabelRepresentNameS() As String
    '不在者鑑レイアウト
    Private mLabelLayoutAbsent() As String
    '前画面宣誓書チェックの有無
    Private mCheckListBefore() As Boolean
    '前画面受付投票の有無
    Private mAcceptVoteBefore() As Boolean
    '前画面受付制限
    Private mAcceptRestrictBefore() As Integer
    '前画面ラベル印刷の有無
    Private mPrintLabelBefore() As Boolean
    '前画面宣誓書印刷種類
    Private mPrintOathLabelBefore() As OathLabelKind
    '前画面宣誓書代理宣誓人名
    Private mPrintOathLabelRepresentBefore() As String
    '前画面ラベルレイアウト
    Private mLabelLayoutBefore() As String
    '前画面ラベルプリンター名
    Private mLabelPrinterName() As String
    '前画面ラベルDBファイル名
    Private mLabelMdbFileName() As String
    '選挙コード
    Private mPollsCode() As String
    '汎用マスタから拾ってきたレコードを識別するための識別子からレコードを取得するためのアクセッサ
    Private bucket As New Dictionary(Of String, DataRow)
    ''' <summary>
    ''' Chooses which DataRow version bucketShort and bucketString read. The bucket setters switch
    ''' it to Original, so getters keep returning the pre-edit value, just as the arrays keep
    ''' returning slot 0. Committing through propertyValuesCopy(1, 0) or SaveCurrentSealType sets it
    ''' back to Current for every bucket row at once.
    ''' </summary>
    Private bucketState As DataRowVersion = DataRowVersion.Current
    ''' <summary>
    ''' Copied from AppGlobal.SystemModeBefore in the constructor and not changed anywhere else
    ''' here. It selects the WKUn1/WKZn1 literals, the fallback values of CheckSetting and ModeKind,
    ''' and which setters SaveSetting queues.
    ''' </summary>
    Private mSystemBefore As Boolean
    ''' <summary>
    ''' Reads a Short from the bucket row stored under key and returns defaultValue when the key is
    ''' absent. A null column is first filled with defaultValue in the row itself, so a plain read
    ''' can change the row. An Unchanged row becomes Modified and an Added row gains data, and
    ''' setToGeneralByRow will then write it on save.
    ''' </summary>
    Public Function bucketShort(ByVal key As String, ByVal col As String, Optional ByVal defaultValue As Short = 0) As Short
        If Not bucket.ContainsKey(key) Then
            Return defaultValue
        Else
            If bucket(key).IsNull(col) Then
                bucket(key)(col) = defaultValue
            End If
            ' While edits are staged, the Original version is returned. An Added row has no
            ' Original version and falls through to its current value. Example: DataI is loaded as
            ' 0 and then set to 1 through UseMyNumberCard; this returns 0 until the row's changes
            ' are accepted.
            If bucketState = DataRowVersion.Original Then
                If bucket(key).HasVersion(DataRowVersion.Original) Then
                    Return CShort(bucket(key)(col, bucketState))
                End If
            End If
            Return CShort(bucket(key)(col))
        End If
    End Function
    ''' <summary>
    ''' String twin of bucketShort with the same rules. A missing key gives defaultValue, a null
    ''' column is filled with defaultValue in the row, and a staged row answers from its Original
    ''' version when it has one.
    ''' </summary>
    Public Function bucketString(ByVal key As String, ByVal col As String, Optional ByVal defaultValue As String = "") As String
        If Not bucket.ContainsKey(key) Then
            Return defaultValue
        Else
            If bucket(key).IsNull(col) Then
                bucket(key)(col) = defaultValue
            End If
            If bucketState = DataRowVersion.Original Then
                If bucket(key).HasVersion(DataRowVersion.Original) Then
                    Return bucket(key)(col, bucketState).ToString()
                End If
            End If
            Return bucket(key)(col).ToString()
        End If

    End Function
    ''' <summary>
    ''' Name kind stored in appSettings under SystemNameKind and matched without regard to case. A
    ''' missing, empty or unrecognised value gives COMPUTER; for example "logonuser" gives LOGONUSER
    ''' and "pc" gives COMPUTER.
    ''' </summary>
    Public Shared Property SystemNameKindConfig() As SystemNameKindKind
        Get
            Dim strSystem As String = ConfigurationManager.AppSettings(KEY_NAME_KIND)
            If Not String.IsNullOrEmpty(strSystem) Then
                Select Case strSystem.ToUpper
                    Case KEY_NAME_KIND_COMPUTER
                        Return SystemNameKindKind.COMPUTER
                    Case KEY_NAME_KIND_LOGONUSER
                        Return SystemNameKindKind.LOGONUSER
                    Case KEY_NAME_KIND_LOGONDOMAIN
                        Return SystemNameKindKind.LOGONDOMAIN
                    Case KEY_NAME_KIND_SYSTEMID
                        Return SystemNameKindKind.SYSTEMID
                    Case KEY_NAME_KIND_REMOTEAPP
                        Return SystemNameKindKind.RemoteApp
                End Select
            End If
            Return SystemNameKindKind.COMPUTER
        End Get
        Set(ByVal value As SystemNameKindKind)
            ' Writes the matching key text back to the executable's own config file. If the config
            ' cannot be opened, the setter returns without saving. The Save call sits outside the
            ' Try, so a failure there propagates.
            Dim strValue As String = String.Empty
            Select Case value
                Case SystemNameKindKind.COMPUTER : strValue = KEY_NAME_KIND_COMPUTER
                Case SystemNameKindKind.LOGONUSER : strValue = KEY_NAME_KIND_LOGONUSER
                Case SystemNameKindKind.LOGONDOMAIN : strValue = KEY_NAME_KIND_LOGONDOMAIN
                Case SystemNameKindKind.SYSTEMID : strValue = KEY_NAME_KIND_SYSTEMID
                Case SystemNameKindKind.RemoteApp : strValue = KEY_NAME_KIND_REMOTEAPP
            End Select
            Dim configuration As System.Configuration.Configuration = Nothing
            Try
                configuration = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)
            Catch ex As Exception
                '失敗
                Return
            End Try
            ' Remove followed by Add replaces any earlier entry, so the key appears only once.
            ' RefreshSection below makes the next AppSettings read see the saved text rather than
            ' the cached section.
            configuration.AppSettings.Settings.Remove(KEY_NAME_KIND)
            configuration.AppSettings.Settings.Add(KEY_NAME_KIND, strValue)
            configuration.Save(ConfigurationSaveMode.Modified)
            '
            ConfigurationManager.RefreshSection("appSettings")
        End Set
    End Property
    ''' <summary>
    ''' Only the text TRK, in any case, selects SystemKindKind.TRK; anything else, a missing key
    ''' included, yields STANDARD. For example "trk" reads as TRK and "abc" as STANDARD.
    ''' </summary>
    Public Shared Property SystemKindConfig As SystemKindKind
        Get
            Dim kind As String = ConfigurationManager.AppSettings(KEY_SYSTEM_KIND)
            If Not String.IsNullOrEmpty(kind) Then
                Select Case kind.ToUpper
                    Case SystemKindKind.TRK.ToString
                        Return SystemKindKind.TRK
                End Select
            End If
            Return SystemKindKind.STANDARD
        End Get
        Set(value As SystemKindKind)
            ' The enum member name is stored, so the written text reads back through the same
            ' upper-case comparison in the getter.
            Dim kindString As String = value.ToString
            Dim configuration As System.Configuration.Configuration = Nothing
            ' As in SystemNameKindConfig, a config that cannot be opened makes the setter return
            ' silently.
            Try
                configuration = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)
            Catch ex As Exception
                '失敗
                Return
            End Try
            configuration.AppSettings.Settings.Remove(KEY_SYSTEM_KIND)
            configuration.AppSettings.Settings.Add(KEY_SYSTEM_KIND, kindString)
            configuration.Save(ConfigurationSaveMode.Modified)
            '
            ConfigurationManager.RefreshSection("appSettings")
        End Set
    End Property
    ''' <summary>
    ''' Takes the name kind from appSettings through SystemNameKindConfig.
    ''' </summary>
    Public Sub New()
        Me.New(SystemNameKindConfig)
    End Sub
    ''' <summary>
    ''' The order of steps matters. mSystemNameKind must be set before propertyValuesSetDefault,
    ''' which reads SystemName into mComputerName, and the arrays must be allocated before defaults
    ''' are written into them. The object starts with defaults in both slots and Initialzed False
    ''' until a GetSetting succeeds.
    ''' </summary>
    Public Sub New(ByVal intSystemName As SystemNameKindKind)
        mSystemNameKind = intSystemName
        mSystemBefore = AppGlobal.SystemModeBefore
        propertyValuesInitialize()
        mInitialzed = False
        propertyValuesSetDefault()
    End Sub
    ''' <summary>
    ''' Computed on every read from the current mSystemNameKind, so changing SystemNameKind also
    ''' changes the name used by the parameterless GetSetting, SaveSetting and SaveCurrentSealType.
    ''' SYSTEMID yields an empty string when AppGlobal.User is Nothing. RemoteApp builds a new
    ''' RemoteApp object on each call, and every other kind, COMPUTER included, yields the machine
    ''' name.
    ''' </summary>
    Public ReadOnly Property SystemName() As String
        Get
            Select Case mSystemNameKind
                Case SystemNameKindKind.LOGONUSER
                    Return Environment.UserName
                Case SystemNameKindKind.LOGONDOMAIN
                    Return Environment.UserDomainName
                Case SystemNameKindKind.SYSTEMID
                    If AppGlobal.User IsNot Nothing Then
                        Return AppGlobal.User.UserID
                    End If
                    Return String.Empty
                Case SystemNameKindKind.RemoteApp
                    Return (New RemoteApp).GetRemoteName
                Case Else
                    Return SystemInformation.ComputerName
            End Select
        End Get
    End Property
    Private mSystemNameKind As SystemNameKindKind
    Public Property SystemNameKind() As SystemNameKindKind
        Get
            Return mSystemNameKind
        End Get
        Set(ByVal value As SystemNameKindKind)
            mSystemNameKind = value
        End Set
    End Property
    ''' <summary>
    ''' Name passed to the last successful GetSetting, kept as given and not upper-cased. Before any
    ''' load it is the SystemName captured at construction.
    ''' </summary>
    Public ReadOnly Property ComputerName() As String
        Get
            Return mComputerName
        End Get
    End Property
    ''' <summary>
    ''' Backed by appSettings, not the database. GetSetting, SaveSetting and the staging slots do
    ''' not affect it, and assigning it rewrites the config file at once.
    ''' </summary>
    Public Property CheckSetting() As CheckSettingKind
        Get
            Return getCheckSettingKind()
        End Get
        Set(ByVal value As CheckSettingKind)
            saveCheckSettingKind(value)
        End Set
    End Property
    ''' <summary>
    ''' Like CheckSetting, read and written straight through appSettings, here under TerminalMode.
    ''' </summary>
    Public Property ModeKind() As TerminalModeKind
        Get
            Return getTerminalModeKind()
        End Get
        Set(ByVal value As TerminalModeKind)
            saveTerminalModeKind(value)
        End Set
    End Property
    ''' <summary>
    ''' True only after a GetSetting whose query returned at least one row. An empty result for this
    ''' machine's own name leaves it False with the defaults in place.
    ''' </summary>
    Public ReadOnly Property Initialzed() As Boolean
        Get
            Return mInitialzed
        End Get
    End Property
    ''' <summary>
    ''' The value is the CodeS of this terminal's WKUn1 row with CodeI 0. The getter reads committed
    ''' slot 0 and the setter writes staging slot 1, as all array-backed properties below do.
    ''' </summary>
    Public Property AcceptPlaceCode() As String
        Get
            Return mAcceptPlaceCode(0)
        End Get
        Set(ByVal value As String)
            mAcceptPlaceCode(1) = value
        End Set
    End Property
    Public Property PrinterName() As String
        Get
            Return mPrinterName(0)
        End Get
        Set(ByVal value As String)
            mPrinterName(1) = value
        End Set
    End Property
    Public Property UseTerminalPluralWard() As Boolean
        Get
            Return mUseTerminalPluralWard(0)
        End Get
        Set(ByVal value As Boolean)
            mUseTerminalPluralWard(1) = value
        End Set
    End Property
    ''' <summary>
    ''' Stored as DataI of the WKUn1 row with CodeI 6, kept in bucket. A value of 1 reads as True;
    ''' anything else, or no loaded row, reads as False.
    ''' </summary>
    Public Property UseMyNumberCard() As Boolean
        Get
            Return bucketShort("UseMyNumberCard", "DataI") = 1
        End Get
        Set(ByVal value As Boolean)
            ' The setter is ignored when no row was loaded. After a set, the getter keeps
            ' returning the old value because bucketState becomes Original.
            If bucket.ContainsKey("UseMyNumberCard") Then
                ' Writes 1 or 0 as a Short, the same encoding the getter tests with = 1.
                bucket("UseMyNumberCard").SetField(Of Short)("DataI", If(value, CShort(1), CShort(0)))
                bucketState = DataRowVersion.Original
            End If

        End Set
    End Property
    Public Property BA7NCooperation() As Boolean
        Get
            Return mBA7NCooperation(0)
        End Get
        Set(ByVal value As Boolean)
            mBA7NCooperation(1) = value
        End Set
    End Property
    ''' <summary>
    ''' DataI of the WKUn1 row with CodeI 4. It defaults to 1 both when no row is loaded and when
    ''' DataI is null, and in the null case the 1 is also written into the row.
    ''' </summary>
    Public Property CooperationElection() As Short
        Get
            Return bucketShort("CooperationElection", "DataI", 1)
        End Get
        Set(ByVal value As Short)
            ' Without a loaded row the assignment is dropped; otherwise the value is staged as
            ' with UseMyNumberCard.
            If bucket.ContainsKey("CooperationElection") Then
                bucket("CooperationElection").SetField(Of Short)("DataI", value)
                bucketState = DataRowVersion.Original
            End If
        End Set
    End Property
    Public Property UseHakkenKun() As String
        Get
            Return mUseHakenKun(0)
        End Get
        Set(ByVal value As String)
            mUseHakenKun(1) = value
        End Set
    End Property
    Public Property PrintLabelAbsent() As Boolean
        Get
            Return mPrintLabelAbsent(0)
        End Get
        Set(ByVal value As Boolean)
            mPrintLabelAbsent(1) = value
        End Set
    End Property
    Public Property PrintOathLabelAbsent() As OathLabelKind
        Get
            Return mPrintOathLabelAbsent(0)
        End Get
        Set(ByVal value As OathLabelKind)
            mPrintOathLabelAbsent(1) = value
        End Set
    End Property
    Public Property PrintOathLabelRepresentName() As String
        Get
            Return mPrintOathLabelRepresentName(0)
        End Get
        Set(ByVal value As String)
            mPrintOathLabelRepresentName(1) = value
        End Set
    End Property
    Public Property PrintLabelAbsentS() As Boolean
        Get
            Return mPrintLabelAbsentS(0)
        End Get
        Set(ByVal value As Boolean)
            mPrintLabelAbsentS(1) = value
        End Set
    End Property
    Public Property PrintOathLabelAbsentS() As OathLabelKind
        Get
            Return mPrintOathLabelAbsentS(0)
        End Get
        Set(ByVal value As OathLabelKind)
            mPrintOathLabelAbsentS(1) = value
        End Set
    End Property
    Public Property PrintOathLabelRepresentNameS() As String
        Get
            Return mPrintOathLabelRepresentNameS(0)
        End Get
        Set(ByVal value As String)
            mPrintOathLabelRepresentNameS(1) = value
        End Set
    End Property
    Public Property LabelLayoutAbsent() As String
        Get
            Return mLabelLayoutAbsent(0)
        End Get
        Set(ByVal value As String)
            mLabelLayoutAbsent(1) = value
        End Set
    End Property
    Public Property CheckListBefore() As Boolean
        Get
            Return mCheckListBefore(0)
        End Get
        Set(ByVal value As Boolean)
            mCheckListBefore(1) = value
        End Set
    End Property
    Public Property AcceptVoteBefore() As Boolean
        Get
            Return mAcceptVoteBefore(0)
        End Get
        Set(ByVal value As Boolean)
            mAcceptVoteBefore(1) = value
        End Set
    End Property
    Public Property AcceptRestrictBefore() As Integer
        Get
            Return mAcceptRestrictBefore(0)
        End Get
        Set(ByVal value As Integer)
            mAcceptRestrictBefore(1) = value
        End Set
    End Property
    Public Property PrintLabelBefore() As Boolean
        Get
            Return mPrintLabelBefore(0)
        End Get
        Set(ByVal value As Boolean)
            mPrintLabelBefore(1) = value
        End Set
    End Property
    Public Property PrintOathLabelBefore() As OathLabelKind
        Get
            Return mPrintOathLabelBefore(0)
        End Get
        Set(ByVal value As OathLabelKind)
            mPrintOathLabelBefore(1) = value
        End Set
    End Property
    Public Property PrintOathLabelRepresentBefore() As String
        Get
            Return mPrintOathLabelRepresentBefore(0)
        End Get
        Set(ByVal value As String)
            mPrintOathLabelRepresentBefore(1) = value
        End Set
    End Property
    Public Property LabelLayoutBefore() As String
        Get
            Return mLabelLayoutBefore(0)
        End Get
        Set(ByVal value As String)
            mLabelLayoutBefore(1) = value
        End Set
    End Property
    Public Property LabelPrinterName() As String
        Get
            Return mLabelPrinterName(0)
        End Get
        Set(ByVal value As String)
            mLabelPrinterName(1) = value
        End Set
    End Property
    Public Property LabelMdbFileName() As String
        Get
            Return mLabelMdbFileName(0)
        End Get
        Set(ByVal value As String)
            mLabelMdbFileName(1) = value
        End Set
    End Property
    ''' <summary>
    ''' Default indexed property holding a Short seal type for each paperID, stored as DataI in a
    ''' bucket row keyed "CurrentSealType" plus the id. For paperID 3 the key is CurrentSealType3,
    ''' backed by a WKU11 row with CodeI 115 and CodeS "3".
    ''' </summary>
    Default Public Property CurrentSealType(ByVal paperID As Short) As Short
        Get
            Return bucketShort("CurrentSealType" & paperID.ToString, "DataI")
        End Get
        Set(ByVal LastSealType As Short)
            ' A missing row is created on the first set, with SystemName as its terminal.
            ' AppendGeneralProperty takes the table from an existing bucket row, so this needs a
            ' GetSetting that loaded data.
            If Not bucket.ContainsKey("CurrentSealType" & paperID.ToString) Then
                AppendGeneralProperty("CurrentSealType" & paperID.ToString, "WKU11", 115, paperID.ToString, SystemName)
            End If
            ' bucketState switches to Original, so for a loaded row CurrentSealType keeps
            ' returning the old value until the change is accepted. A freshly appended row has no
            ' Original version, so its new value is read at once.
            bucket("CurrentSealType" & paperID.ToString).SetField(Of Short)("DataI", LastSealType)
            bucketState = DataRowVersion.Original
        End Set
    End Property
    ''' <summary>
    ''' Uses the same row as CurrentSealType for the same paperID, but its DataS column. Setting
    ''' either property therefore creates the row for both.
    ''' </summary>
    Public Property CurrentSealWard(ByVal paperID As Short) As String
        Get
            Return bucketString("CurrentSealType" & paperID.ToString, "DataS")
        End Get
        Set(ByVal sealWard As String)
            If Not bucket.ContainsKey("CurrentSealType" & paperID.ToString) Then
                AppendGeneralProperty("CurrentSealType" & paperID.ToString, "WKU11", 115, paperID.ToString, SystemName)
            End If
            bucket("CurrentSealType" & paperID.ToString).SetField(Of String)("DataS", sealWard)
            bucketState = DataRowVersion.Original
        End Set
    End Property
    ''' <summary>
    ''' 新しくエントリを登録する。
    ''' </summary>
    ''' <param name="propertyName">プロパティ名</param>
    ''' <param name="partId">パートID</param>
    ''' <param name="CodeI">プライマリキー</param>
    ''' <param name="CodeS">プライマリキー</param>
    Public Sub AppendGeneralProperty(ByVal propertyName As String, ByVal partId As String, ByVal CodeI As Byte, Optional ByVal CodeS As String = "", Optional ByVal tarminal As String = Nothing)
        ' The new row is built from the table of whichever bucket row comes first, so bucket must
        ' not be empty; with no entries, Value is Nothing and the next line fails. The row joins
        ' that table in the Added state and is registered under propertyName, replacing any row
        ' already stored there.
        Dim firstRow = bucket.FirstOrDefault.Value
        Dim tab = firstRow.Table
        Dim newRow = tab.NewRow()
        newRow.SetField(Of String)("ID", partId)
        newRow.SetField(Of String)("設定端末", tarminal)
        newRow.SetField(Of Byte)("CodeI", CodeI)
        newRow.SetField(Of String)("CodeS", CodeS)
        tab.Rows.Add(newRow)
        bucket(propertyName) = newRow
    End Sub
    Public Property PollsCode() As String
        Get
            Return mPollsCode(0)
        End Get
        Set(ByVal value As String)
            mPollsCode(1) = value
        End Set
    End Property
    ''' <summary>
    ''' Loads using the current SystemName.
    ''' </summary>
    Public Sub GetSetting(ByRef dbOperate As Database)
        GetSetting(dbOperate, SystemName)
    End Sub
    ''' <summary>
    ''' Loads every database-backed setting for strComputerName in one query. Terminal names are
    ''' compared upper-cased on both sides, and rows with a null or empty 設定端末 are the all-terminal
    ''' rows. On any failure the committed values stay as they were.
    ''' </summary>
    Public Sub GetSetting(ByRef dbOperate As Database, ByRef strComputerName As String)

        If dbOperate Is Nothing Then
            Throw New ExceptionCommon("データベース接続用クラスが準備されていません。")
        ElseIf Not dbOperate.IsCreated Then
            Throw New ExceptionCommon("データベース接続が行われていません。")
        Else
            'OK
        End If
        '検索条件
        '汎用マスタから、端末ID、または全端末条件で取得
        Dim strComputer As String = strComputerName.Trim.ToUpper
        ' Records whether the query returned rows; it becomes mInitialzed only when the whole load
        ' succeeds.
        Dim init As Boolean = False
        Dim messageCommon As MessageDialogErrorException = Nothing
        ' The staging slots start from the committed values and pending bucket edits are rejected.
        ' A setting with no matching row then keeps its committed value rather than a stale staged
        ' one.
        propertyValuesCopy(0, 1)
        'SQLの作成
        'SELECT * FROM 汎用マスタ WHERE ([設定端末]='端末名' OR [設定端末]IS NULL OR [設定端末]='') AND [ID]IN('WKU01','WKZ01',"WKU11",'WKZ11') ORDER BY [ID] ASC,[CodeI] ASC,[CodeS] ASC,[設定端末] DESC;
        Dim strSql As String = "SELECT * FROM 汎用マスタ WHERE (" & dbOperate.GetUpperSql("[設定端末]") & "=" & GetSqlStringValue(strComputer) & " OR [設定端末]IS NULL OR [設定端末]='') AND [ID]IN('WKU01','WKZ01'," & WKUn1 & "," & WKZn1 & ") ORDER BY [ID] ASC,[CodeI] ASC,[CodeS] ASC, [設定端末]DESC;"
        'データ取得
        Dim tblGeneral As DataTable = Nothing
        ' The query above orders rows by ID, CodeI and CodeS, then by 設定端末 descending.
        ' getRowFromGeneral takes the first match in that order, while the other helpers pick the
        ' terminal-specific row explicitly.
        Try
            tblGeneral = dbOperate.GetDataTable(strSql)
            ' No rows counts as an error only when loading for a name other than this machine's
            ' own SystemName. For the own terminal it just leaves init False and the defaults
            ' untouched. The thrown exception is caught by one of the handlers below and rethrown
            ' after cleanup.
            If tblGeneral.Rows.Count < 1 Then
                If Not strComputer.Equals(SystemName.ToUpper) Then
                    'エラー  該当端末なし
                    Throw New ExceptionCommon("指定された端末名に該当する情報が登録されていません。")
                Else
                    '初期化されなかった
                End If
            Else
                init = True
            End If
            ' Each get* helper fills only staging slot 1 or bucket, and only for rows it finds.
            ' With mSystemBefore True the query fetches WKU11, so the CodeI 100–115 helpers find
            ' data and getPollsCode finds none. With it False, the reverse holds.
            If init Then
                getAcceptPlaceCode(tblGeneral)
                getPrinterName(tblGeneral)
                getUseTerminalPluralWard(tblGeneral)
                getBA7NCooperation(tblGeneral)
                getCooperationElection(tblGeneral)
                getHakkenkun(tblGeneral)
                getUseMyNumberCard(tblGeneral)
                getPrintLabelAbsent(tblGeneral)
                getPrintOathLabelAbsent(tblGeneral)
                getPrintLabelAbsentS(tblGeneral)
                getPrintOathLabelAbsentS(tblGeneral)
                getLabelLayoutAbsent(tblGeneral)
                getAcceptRestrictBefore(tblGeneral)
                getPrintOathLabelBefore(tblGeneral)
                getPrintLabelBefore(tblGeneral)
                getLabelPrinterName(tblGeneral)
                getLabelMdbFileName(tblGeneral)
                getCurrentSealTypes(tblGeneral)
                getPollsCode(tblGeneral)
            End If
        Catch mce As MessageDialogErrorException
            ' Exceptions are captured rather than thrown, so the table can be disposed first.
            ' Exceptions other than MessageDialogErrorException are wrapped in ExceptionDbSelect.
            messageCommon = mce
        Catch tex As Exception
            messageCommon = New ExceptionDbSelect(tex.Message, tex)
        End Try
        If tblGeneral IsNot Nothing Then
            tblGeneral.Dispose()
            tblGeneral = Nothing
        End If
        ' On failure, anything partly loaded into the staging slots or bucket is discarded before
        ' rethrowing, and mInitialzed and mComputerName keep their previous values.
        If messageCommon IsNot Nothing Then
            propertyValuesCopy(0, 1)
            Throw messageCommon
        End If
        '読み取り済みステータス
        mInitialzed = init
        ' On success the loaded values are committed from slot 1 to slot 0 and the bucket changes
        ' are accepted. The name kept is the one passed in, not its upper-cased form.
        mComputerName = strComputerName
        '読み込みOK、編集対象に移動
        propertyValuesCopy(1, 0)
    End Sub
    ''' <summary>
    ''' Commits staged edits to slot 0 without touching the database. Bucket rows keep their
    ''' Modified or Added state, so a later save still writes them.
    ''' </summary>
    Public Sub RefreshSetting()
        propertyValuesCopy(1, 0)
    End Sub
    ''' <summary>
    ''' Discards staged edits. Slot 1 is overwritten from slot 0, and every bucket row is rolled
    ''' back with RejectChanges, which detaches rows that were only Added.
    ''' </summary>
    Public Sub ResetSaveSetting()
        propertyValuesCopy(0, 1)
    End Sub
    ''' <summary>
    ''' Saves under the current SystemName.
    ''' </summary>
    Public Sub SaveSetting(ByRef dbOperate As Database, ByRef userLogin As UserAccount)
        SaveSetting(dbOperate, SystemName, userLogin)
    End Sub
    ''' <summary>
    ''' Queues one delegate per setting and hands the list to ActionSavePropaty together with the
    ''' terminal name. CheckListBefore and AcceptVoteBefore have no setter of their own; they travel
    ''' inside setAcceptRestrictBefore.
    ''' </summary>
    Public Sub SaveSetting(ByRef dbOperate As Database, ByRef strComputerName As String, ByRef userLogin As UserAccount)

        Dim ex As MessageDialogErrorException = Nothing
        Dim al As New ArrayList
        'SAVE ACTION
        al.Add(New SettingBasis.SetPropatyCall(AddressOf setAcceptPlaceCode))
        al.Add(New SettingBasis.SetPropatyCall(AddressOf setPrinterName))
        al.Add(New SettingBasis.SetPropatyCall(AddressOf setUseTerminalPluralWard))
        al.Add(New SettingBasis.SetPropatyCall(AddressOf setBA7NCooperation))
        al.Add(New SettingBasis.SetPropatyCall(AddressOf setHakken))
        al.Add(New SettingBasis.SetPropatyCall(AddressOf setCooperationElection))
        al.Add(New SettingBasis.SetPropatyCall(AddressOf setUseMyNumberCard))
        ' The Absent and Before label settings are saved only under mSystemBefore. This matches
        ' GetSetting, which can only load their WKU11 rows in that mode.
        If mSystemBefore Then
            al.Add(New SettingBasis.SetPropatyCall(AddressOf setPrintLabelAbsent))
            al.Add(New SettingBasis.SetPropatyCall(AddressOf setPrintOathLabelAbsent))
            al.Add(New SettingBasis.SetPropatyCall(AddressOf setPrintLabelAbsentS))
            al.Add(New SettingBasis.SetPropatyCall(AddressOf setPrintOathLabelAbsentS))
            al.Add(New SettingBasis.SetPropatyCall(AddressOf setLabelLayoutAbsent))
            al.Add(New SettingBasis.SetPropatyCall(AddressOf setAcceptRestrictBefore))
            al.Add(New SettingBasis.SetPropatyCall(AddressOf setPrintOathLabelBefore))
            al.Add(New SettingBasis.SetPropatyCall(AddressOf setPrintLabelBefore))
            al.Add(New SettingBasis.SetPropatyCall(AddressOf setLabelPrinterName))
            al.Add(New SettingBasis.SetPropatyCall(AddressOf setLabelMdbFileName))
        End If
        ' PollsCode lives under WKU21, which is queried only when mSystemBefore is False, so it is
        ' saved only then.
        If Not mSystemBefore Then
            al.Add(New SettingBasis.SetPropatyCall(AddressOf setPollsCode))
        End If
        ' Only a save that returns no error commits the staged values to slot 0. On error the
        ' staging slots keep the user's edits, and the exception is thrown after the list is
        ' released.
        ex = ActionSavePropaty(dbOperate, strComputerName, al)
        If ex Is Nothing Then
            propertyValuesCopy(1, 0)
        End If
        al.Clear()
        al = Nothing
        If ex IsNot Nothing Then
            Throw ex
        End If
    End Sub
    ''' <summary>
    ''' Quoted SQL literal including its apostrophes, such as 'WKU11'. It is used both in SQL text
    ''' and in DataTable.Select filters, and getRowFromGeneral strips the apostrophes before
    ''' comparing.
    ''' </summary>
    Private ReadOnly Property WKUn1 As String
        Get
            If mSystemBefore Then
                Return "'WKU11'"
            Else
                Return "'WKU21'"
            End If
        End Get
    End Property
    ''' <summary>
    ''' Counterpart literal for the WKZ group. It only widens the load query; no helper here reads
    ''' those rows.
    ''' </summary>
    Private ReadOnly Property WKZn1 As String
        Get
            If mSystemBefore Then
                Return "'WKZ11'"
            Else
                Return "'WKZ21'"
            End If
        End Get
    End Property
    ''' <summary>
    ''' Matches the CheckSetting key without regard to case. A missing, empty or unknown value falls
    ''' back to ALWAYS when mSystemBefore is True and to FORCE otherwise.
    ''' </summary>
    Private Function getCheckSettingKind() As CheckSettingKind
        Dim strKind As String = ConfigurationManager.AppSettings(KEY_CHECK)
        If strKind IsNot Nothing Then
            Select Case strKind.ToUpper
                Case KEY_CHECK_NEVER
                    Return CheckSettingKind.NEVER
                Case KEY_CHECK_FORCE
                    Return CheckSettingKind.FORCE
                Case KEY_CHECK_ALWAYS
                    Return CheckSettingKind.ALWAYS
            End Select
        End If
        If mSystemBefore Then
            Return CheckSettingKind.ALWAYS
        Else
            Return CheckSettingKind.FORCE
        End If
    End Function
    ''' <summary>
    ''' Same pattern for TerminalMode: SERVER or SPECIFIC by its text, otherwise SERVER under
    ''' mSystemBefore and SPECIFIC without it.
    ''' </summary>
    Private Function getTerminalModeKind() As TerminalModeKind
        Dim strKind As String = ConfigurationManager.AppSettings(KEY_MODE)
        If strKind IsNot Nothing Then
            Select Case strKind.ToUpper
                Case KEY_MODE_SERVER
                    Return TerminalModeKind.SERVER
                Case KEY_MODE_SPECIFIC
                    Return TerminalModeKind.SPECIFIC
            End Select
        End If
        If mSystemBefore Then
            Return TerminalModeKind.SERVER
        Else
            Return TerminalModeKind.SPECIFIC
        End If
    End Function
    ''' <summary>
    ''' Returns the index of the first row whose 設定端末 is non-blank after trimming, or -1.
    ''' All-terminal rows are never picked, so array-backed settings take values only from this
    ''' terminal's own rows. Example: rows [common, PC01] give 1, and rows [common] give -1, leaving
    ''' the staged value unchanged.
    ''' </summary>
    Private Function getIndex(ByRef rowData() As DataRow) As Integer
        Dim intIndex As Integer = -1
        If rowData IsNot Nothing Then
            For intID As Integer = 0 To rowData.Length - 1
                If Not IsDBNull(rowData(intID)("設定端末")) Then
                    Dim strComputer As String = GetString(rowData(intID)("設定端末"))
                    If strComputer.Trim.Length > 0 Then
                        intIndex = intID
                        Exit For
                    End If
                End If
            Next intID
        End If
        Return intIndex
    End Function
    ''' <summary>
    ''' Copies every array-backed setting from slot intCopy to slot intPaste, then aligns the bucket
    ''' rows to match. Only the pairs (0, 1) and (1, 0) are used.
    ''' </summary>
    Private Sub propertyValuesCopy(ByRef intCopy As Integer, ByRef intPaste As Integer)
        mAcceptPlaceCode(intPaste) = mAcceptPlaceCode(intCopy)
        mPrinterName(intPaste) = mPrinterName(intCopy)
        mUseTerminalPluralWard(intPaste) = mUseTerminalPluralWard(intCopy)
        mBA7NCooperation(intPaste) = mBA7NCooperation(intCopy)
        mUseHakenKun(intPaste) = mUseHakenKun(intCopy)
        mPrintLabelAbsent(intPaste) = mPrintLabelAbsent(intCopy)
        mPrintOathLabelAbsent(intPaste) = mPrintOathLabelAbsent(intCopy)
        mPrintOathLabelRepresentName(intPaste) = mPrintOathLabelRepresentName(intCopy)
        mPrintLabelAbsentS(intPaste) = mPrintLabelAbsentS(intCopy)
        mPrintOathLabelAbsentS(intPaste) = mPrintOathLabelAbsentS(intCopy)
        mPrintOathLabelRepresentNameS(intPaste) = mPrintOathLabelRepresentNameS(intCopy)
        mLabelLayoutAbsent(intPaste) = mLabelLayoutAbsent(intCopy)
        mCheckListBefore(intPaste) = mCheckListBefore(intCopy)
        mAcceptVoteBefore(intPaste) = mAcceptVoteBefore(intCopy)
        mAcceptRestrictBefore(intPaste) = mAcceptRestrictBefore(intCopy)
        mPrintLabelBefore(intPaste) = mPrintLabelBefore(intCopy)
        mPrintOathLabelBefore(intPaste) = mPrintOathLabelBefore(intCopy)
        mPrintOathLabelRepresentBefore(intPaste) = mPrintOathLabelRepresentBefore(intCopy)
        mLabelLayoutBefore(intPaste) = mLabelLayoutBefore(intCopy)
        mLabelPrinterName(intPaste) = mLabelPrinterName(intCopy)
        mLabelMdbFileName(intPaste) = mLabelMdbFileName(intCopy)
        mPollsCode(intPaste) = mPollsCode(intCopy)
        Select Case intPaste
            ' Committing: AcceptChanges folds the staged bucket values into each row. The previous
            ' Modified or Added state is then restored so setToGeneralByRow still writes the row,
            ' and bucketState returns to Current.
            Case 0
                For Each kvp In bucket
                    Dim st = kvp.Value.RowState
                    kvp.Value.AcceptChanges()
                    Select Case st
                        Case DataRowState.Modified : kvp.Value.SetModified()
                        Case DataRowState.Added : kvp.Value.SetAdded()
                    End Select

                Next
                bucketState = DataRowVersion.Current
            ' Discarding: RejectChanges returns each row to its Original values, or detaches a row
            ' that was only Added. bucketState is left as it was.
            Case 1
                For Each kvp In bucket
                    kvp.Value.RejectChanges()
                Next
        End Select
    End Sub
    ''' <summary>
    ''' ReDim x(1) gives each array the two slots, 0 and 1, that the committed/staged scheme relies
    ''' on. Any array-backed property used before this would fail on a Nothing array.
    ''' </summary>
    Private Sub propertyValuesInitialize()
        ReDim mAcceptPlaceCode(1)
        ReDim mPrinterName(1)
        ReDim mUseTerminalPluralWard(1)
        ReDim mBA7NCooperation(1)
        ReDim mUseHakenKun(1)
        ReDim mPrintLabelAbsent(1)
        ReDim mPrintOathLabelAbsent(1)
        ReDim mPrintOathLabelRepresentName(1)
        ReDim mPrintLabelAbsentS(1)
        ReDim mPrintOathLabelAbsentS(1)
        ReDim mPrintOathLabelRepresentNameS(1)
        ReDim mLabelLayoutAbsent(1)
        ReDim mCheckListBefore(1)
        ReDim mAcceptVoteBefore(1)
        ReDim mAcceptRestrictBefore(1)
        ReDim mPrintLabelBefore(1)
        ReDim mPrintOathLabelBefore(1)
        ReDim mPrintOathLabelRepresentBefore(1)
        ReDim mLabelLayoutBefore(1)
        ReDim mLabelPrinterName(1)
        ReDim mLabelMdbFileName(1)
        ReDim mPollsCode(1)
    End Sub
    ''' <summary>
    ''' Drops every array. After this, any array-backed property fails until
    ''' propertyValuesInitialize runs again.
    ''' </summary>
    Private Sub propertyValuesRelease()
        mComputerName = Nothing
        mAcceptPlaceCode = Nothing
        mPrinterName = Nothing
        mUseTerminalPluralWard = Nothing
        mBA7NCooperation = Nothing
        mUseHakenKun = Nothing
        mPrintLabelAbsent = Nothing
        mPrintOathLabelAbsent = Nothing
        mPrintOathLabelRepresentName = Nothing
        mPrintLabelAbsentS = Nothing
        mPrintOathLabelAbsentS = Nothing
        mPrintOathLabelRepresentNameS = Nothing
        mLabelLayoutAbsent = Nothing
        mCheckListBefore = Nothing
        mAcceptVoteBefore = Nothing
        mAcceptRestrictBefore = Nothing
        mPrintLabelBefore = Nothing
        mPrintOathLabelBefore = Nothing
        mPrintOathLabelRepresentBefore = Nothing
        mLabelLayoutBefore = Nothing
        mLabelPrinterName = Nothing
        mLabelMdbFileName = Nothing
        mPollsCode = Nothing
    End Sub
    ''' <summary>
    ''' Defaults go into slot 0 and are then mirrored into slot 1. Integer.MinValue in
    ''' mAcceptRestrictBefore marks an unset value and is saved as NULL. Both before-screen
    ''' checkboxes default to True, which is also how a '0' DataS reads back.
    ''' </summary>
    Private Sub propertyValuesSetDefault()
        mComputerName = SystemName
        mAcceptPlaceCode(0) = String.Empty
        mPrinterName(0) = String.Empty
        mUseTerminalPluralWard(0) = False
        mBA7NCooperation(0) = False
        mUseHakenKun(0) = String.Empty
        mPrintLabelAbsent(0) = False
        mPrintOathLabelAbsent(0) = OathLabelKind.NONE
        mPrintOathLabelRepresentName(0) = String.Empty
        mPrintLabelAbsentS(0) = False
        mPrintOathLabelAbsentS(0) = OathLabelKind.NONE
        mPrintOathLabelRepresentNameS(0) = String.Empty
        mLabelLayoutAbsent(0) = String.Empty
        mCheckListBefore(0) = True
        mAcceptVoteBefore(0) = True
        mAcceptRestrictBefore(0) = Integer.MinValue
        mPrintLabelBefore(0) = False
        mPrintOathLabelBefore(0) = OathLabelKind.NONE
        mPrintOathLabelRepresentBefore(0) = String.Empty
        mLabelLayoutBefore(0) = String.Empty
        mLabelPrinterName(0) = String.Empty
        mLabelMdbFileName(0) = "label2000.mdb"
        mPollsCode(0) = String.Empty
        propertyValuesCopy(0, 1)
    End Sub
    ''' <summary>
    ''' Any value other than NEVER or FORCE is written as ALWAYS. Unlike the shared config setters,
    ''' a config that cannot be opened rethrows the original exception here.
    ''' </summary>
    Private Sub saveCheckSettingKind(ByRef enmKind As CheckSettingKind)
        Dim strKind As String = Nothing
        Select Case enmKind
            Case CheckSettingKind.NEVER : strKind = KEY_CHECK_NEVER
            Case CheckSettingKind.FORCE : strKind = KEY_CHECK_FORCE
            Case Else : strKind = KEY_CHECK_ALWAYS
        End Select
        Dim configuration As System.Configuration.Configuration = Nothing
        Try
            configuration = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)
        Catch ex As Exception
            '失敗
            Throw
        End Try
        configuration.AppSettings.Settings.Remove(KEY_CHECK)
        configuration.AppSettings.Settings.Add(KEY_CHECK, strKind)
        configuration.Save(ConfigurationSaveMode.Modified)
        '
        ConfigurationManager.RefreshSection("appSettings")
    End Sub
    ''' <summary>
    ''' For each index up to the transaction count, runs the UPDATE on the matching command and
    ''' falls back to the INSERT when no row was updated. Anything other than exactly one affected
    ''' row, or an exception, stops the loop and raises ExceptionDbUpdate carrying the SQL text.
    ''' dbCommand must be at least as long as dbTransaction.
    ''' </summary>
    Private Sub saveSettingAction(ByRef strSqlUpdate As String, ByRef strSqlInsert As String, ByRef dbTransaction() As System.Data.Common.DbTransaction, ByRef dbCommand() As System.Data.Common.DbCommand)
        Dim ex As MessageDialogErrorException = Nothing
        Dim intResult As Integer
        For intID As Integer = 0 To dbTransaction.Length - 1
            Try
                intResult = AppGlobal.DB.ExecuteCommandSql(dbCommand(intID), strSqlUpdate)
                If intResult < 1 Then
                    intResult = AppGlobal.DB.ExecuteCommandSql(dbCommand(intID), strSqlInsert)
                End If
                If intResult <> 1 Then
                    Dim pString = "端末設定を更新できませんでした。" & ControlChars.NewLine & ControlChars.NewLine & strSqlUpdate & ControlChars.NewLine & strSqlInsert
                    ex = New ExceptionDbUpdate(pString)
                    Exit For
                End If
            Catch extp As Exception
                Dim pString = "端末設定を更新できませんでした。" & ControlChars.NewLine & extp.Message & ControlChars.NewLine & ControlChars.NewLine & dbCommand(intID).CommandText
                ex = New ExceptionDbUpdate(pString, extp)
                Exit For
            End Try
        Next intID
        If ex IsNot Nothing Then
            Throw ex
        End If
    End Sub
    ''' <summary>
    ''' Builds a single UPDATE or INSERT for 汎用マスタ. strSqlValues must hold already-formatted SQL
    ''' literals in the order CodeS, DataI, DataS, DataD, because they are paired with strField by
    ''' position. UpdateTime takes the server clock expression and UpdateUser the login's UserID.
    ''' </summary>
    Private Function saveSettingGetSql(ByRef bolUpdate As Boolean, ByRef strComputerName As String, ByRef strMstID As String, ByRef intCodeI As Integer, ByRef dbOperate As Database, ByRef userLogin As UserAccount, ByRef strSqlValues() As String) As String
        '更新フィールド：CodeI:連番
        Dim strField() As String = {"[CodeS]", "[DataI]", "[DataS]", "[DataD]"}
        Dim strID As String = GetSqlStringValue(strMstID)
        Dim strComputer As String = GetSqlStringValue(strComputerName)
        Dim strCodeI As String = intCodeI.ToString
        Dim strTimeNow As String = dbOperate.GetServerNowSql()
        Dim strUser As String = GetSqlStringValue(userLogin.UserID)
        Dim rtnSql As String = Nothing
        '保存Parm
        If bolUpdate Then
            'UPDATE [汎用マスタ] SET [FIELD1]=VALUE1, ..., [UpdateTime]=now, [UpdateUser]=ユーザーID WHERE [ID]=汎用マスタID;
            rtnSql = "UPDATE [汎用マスタ] SET "
            For ipx As Integer = 0 To strField.Length - 1
                If ipx > 0 Then
                    rtnSql &= "," & strField(ipx) & "=" & strSqlValues(ipx)
                Else
                    rtnSql &= strField(ipx) & "=" & strSqlValues(ipx)
                End If
            Next
            rtnSql &= ",[UpdateTime]=" & strTimeNow
            rtnSql &= ",[UpdateUser]=" & strUser
            ' A terminal literal of NULL or '' targets the all-terminal row. Any other terminal is
            ' matched upper-cased on both sides, as in GetSetting.
            If strComputer.Equals("NULL") Or strComputer.Equals("''") Then
                rtnSql &= " WHERE [ID]=" & strID & " AND ([設定端末]IS NULL OR [設定端末]='') AND [CodeI]=" & strCodeI & ";"
            Else
                rtnSql &= " WHERE [ID]=" & strID & " AND " & dbOperate.GetUpperSql("[設定端末]") & "=" & strComputer.ToUpper & " AND [CodeI]=" & strCodeI & ";"
            End If
        Else
            'INSERT INTO [汎用マスタ]([ID],[CodeI],[DataI],[UpdateTime],[UpdateUser])VALUES(ID名,連番,CODEI,CODES,DATAI,DATAS,DATAD,'更新時間','更新ユーザーID');
            rtnSql = "INSERT INTO [汎用マスタ](" & "[ID],[設定端末],[CodeI]"
            For ipx As Integer = 0 To strField.Length - 1
                rtnSql &= "," & strField(ipx)
            Next
            rtnSql &= ",[UpdateTime],[UpdateUser]" & ")" & "VALUES(" & strID & "," & strComputer & "," & strCodeI
            For ipx As Integer = 0 To strField.Length - 1
                rtnSql &= "," & strSqlValues(ipx)
            Next
            rtnSql &= "," & strTimeNow & "," & strUser & ");"
        End If
        Return rtnSql
    End Function
    ''' <summary>
    ''' An enum value other than SERVER or SPECIFIC falls back to the mode default for
    ''' mSystemBefore. A config that cannot be opened is rethrown as ExceptionCommon wrapping the
    ''' original.
    ''' </summary>
    Private Sub saveTerminalModeKind(ByRef enmKind As TerminalModeKind)
        Dim strKind As String = Nothing
        Select Case enmKind
            Case TerminalModeKind.SERVER : strKind = KEY_MODE_SERVER
            Case TerminalModeKind.SPECIFIC : strKind = KEY_MODE_SPECIFIC
            Case Else
                If mSystemBefore Then
                    strKind = KEY_MODE_SERVER
                Else
                    strKind = KEY_MODE_SPECIFIC
                End If
        End Select
        Dim configuration As System.Configuration.Configuration = Nothing
        Try
            configuration = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)
        Catch ex As Exception
            '失敗
            Throw New ExceptionCommon(ex.Message, ex)
        End Try
        configuration.AppSettings.Settings.Remove(KEY_MODE)
        configuration.AppSettings.Settings.Add(KEY_MODE, strKind)
        configuration.Save(ConfigurationSaveMode.Modified)
        '
        ConfigurationManager.RefreshSection("appSettings")
    End Sub
    ''' <summary>
    ''' Reads CodeS of this terminal's WKUn1 row with CodeI 0 into staging slot 1. With no
    ''' terminal-specific row, the slot keeps the value copied from slot 0.
    ''' </summary>
    Private Sub getAcceptPlaceCode(ByRef tblGeneral As DataTable)
        Dim rowData() As DataRow = tblGeneral.Select("[ID]=" & WKUn1 & " AND [CodeI]=0")
        Dim intIndex As Integer = getIndex(rowData)
        If intIndex >= 0 Then
            mAcceptPlaceCode(1) = GetString(rowData(intIndex)("CodeS"))
        End If
    End Sub
    ''' <summary>
    ''' Writes staging slot 1 to the WKUn1 row with CodeI 0 for strComputerName. ExecuteSql receives
    ''' the retry count, UPDATE text keyed by ID, terminal and CodeI, and matching INSERT text. The
    ''' other fixed-slot setters below share this shape, each with its own CodeI and column.
    ''' </summary>
    Private Function setAcceptPlaceCode(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        '更新条件
        Dim strTerm As String = "[ID]=" & WKUn1 & " AND [設定端末]=" & GetSqlStringValue(strComputerName) & " AND [CodeI]=0"
        'フィールド名
        Dim strField() As String = {"ID", "設定端末", "CodeI", "CodeS"}
        Dim strValue() As String = {WKUn1, GetSqlStringValue(strComputerName), "0", GetSqlStringValue(mAcceptPlaceCode(1))}
        Return ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(strField, strValue, strTerm), GetSqlTextForInsertG(strField, strValue))
    End Function
    ''' <summary>
    ''' CodeI 1 holds the printer name in DataS.
    ''' </summary>
    Private Sub getPrinterName(ByRef tblGeneral As DataTable)
        Dim rowData() As DataRow = tblGeneral.Select("[ID]=" & WKUn1 & " AND [CodeI]=1")
        Dim intIndex As Integer = getIndex(rowData)
        If intIndex >= 0 Then
            mPrinterName(1) = GetString(rowData(intIndex)("DataS"))
        End If
    End Sub
    Private Function setPrinterName(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        '更新条件
        Dim strTerm As String = "[ID]=" & WKUn1 & " AND [設定端末]=" & GetSqlStringValue(strComputerName) & " AND [CodeI]=1"
        'フィールド名
        Dim strField() As String = {"ID", "設定端末", "CodeI", "DataS"}
        Dim strValue() As String = {WKUn1, GetSqlStringValue(strComputerName), "1", GetSqlStringValue(mPrinterName(1))}
        Return ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(strField, strValue, strTerm), GetSqlTextForInsertG(strField, strValue))
    End Function
    ''' <summary>
    ''' DataI of CodeI 2: only 1 reads as True, and 0, null or any other number reads as False.
    ''' </summary>
    Private Sub getUseTerminalPluralWard(ByRef tblGeneral As DataTable)
        Dim rowData() As DataRow = tblGeneral.Select("[ID]=" & WKUn1 & " AND [CodeI]=2")
        Dim intIndex As Integer = getIndex(rowData)
        If intIndex >= 0 Then
            mUseTerminalPluralWard(1) = (GetInteger(rowData(intIndex)("DataI")) = 1)
        End If
    End Sub
    Private Function setUseTerminalPluralWard(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        '更新条件
        Dim strTerm As String = "[ID]=" & WKUn1 & " AND [設定端末]=" & GetSqlStringValue(strComputerName) & " AND [CodeI]=2"
        'フィールド名
        Dim strField() As String = {"ID", "設定端末", "CodeI", "DataI"}
        ' Booleans are saved as 1 or 0, so they survive the = 1 test on the next load.
        Dim strValue() As String = {WKUn1, GetSqlStringValue(strComputerName), "2", (CStr(IIf(mUseTerminalPluralWard(1) = True, "1", "0")))}
        Return ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(strField, strValue, strTerm), GetSqlTextForInsertG(strField, strValue))
    End Function
    ''' <summary>
    ''' Unlike the fixed-slot getters, this keeps the DataRow itself. It may use an all-terminal
    ''' row, or an Added row created in the table when none exists, so bucket always has this key
    ''' after a load that returned rows.
    ''' </summary>
    Private Sub getUseMyNumberCard(ByRef tblGeneral As DataTable)
        bucket("UseMyNumberCard") = getRowFromGeneral(tblGeneral, WKUn1, 6)
    End Sub
    ''' <summary>
    ''' setToGeneralByRow skips unchanged rows. When no row was ever loaded there is nothing to
    ''' write, which counts as success.
    ''' </summary>
    Private Function setUseMyNumberCard(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        If bucket.ContainsKey("UseMyNumberCard") Then
            Return setToGeneralByRow(bucket("UseMyNumberCard"), strComputerName, dbCommand, intRetryCount)
        Else
            Return True
        End If
    End Function
    ''' <summary>
    ''' CodeI 3; DataI 1 means True, as for CodeI 2.
    ''' </summary>
    Private Sub getBA7NCooperation(ByRef tblGeneral As DataTable)
        Dim rowData() As DataRow = tblGeneral.Select("[ID]=" & WKUn1 & " AND [CodeI]=3")

        Dim intIndex As Integer = getIndex(rowData)
        If intIndex >= 0 Then
            mBA7NCooperation(1) = (GetInteger(rowData(intIndex)("DataI")) = 1)
        End If
    End Sub
    Private Function setBA7NCooperation(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        '更新条件
        Dim strTerm As String = "[ID]=" & WKUn1 & " AND [設定端末]=" & GetSqlStringValue(strComputerName) & " AND [CodeI]=3"
        'フィールド名
        Dim strField() As String = {"ID", "設定端末", "CodeI", "DataI"}
        Dim strValue() As String = {WKUn1, GetSqlStringValue(strComputerName), "3", (CStr(IIf(mBA7NCooperation(1) = True, "1", "0")))}
        Return ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(strField, strValue, strTerm), GetSqlTextForInsertG(strField, strValue))
    End Function
    ''' <summary>
    ''' Returns the first row, in the load query's order, with the given ID (apostrophes stripped)
    ''' and CodeI. A non-empty codeS must also match unless the row's CodeS is null. The row found
    ''' may be this terminal's or an all-terminal one. With no match, a new row holding only ID,
    ''' CodeI and any codeS is added to the table as Added.
    ''' </summary>
    Private Function getRowFromGeneral(ByVal table As DataTable, ByVal partId As String, ByVal codeI As Byte, Optional ByVal codeS As String = "") As DataRow
        Dim rtnRow As DataRow = (From row As DataRow In table
                                Where row.Field(Of String)("ID") = partId.Trim("'"c) And row.Field(Of Byte)("CodeI") = codeI And (Not (Not String.IsNullOrEmpty(codeS) AndAlso Not row.IsNull("CodeS")) OrElse row.Field(Of String)("CodeS") = codeS)).FirstOrDefault
        If rtnRow Is Nothing Then
            rtnRow = table.NewRow()
            rtnRow.SetField(Of String)("ID", partId.Trim("'"c))
            rtnRow.SetField(Of Byte)("CodeI", codeI)
            If Not String.IsNullOrEmpty(codeS) Then
                rtnRow.SetField(Of String)("CodeS", codeS)
            End If
            table.Rows.Add(rtnRow)
        End If
        Return rtnRow
    End Function
    ''' <summary>
    ''' Writes one bucket row back to the database. Nothing, an Unchanged row, or an Added row with
    ''' no data count as success without touching the database.
    ''' </summary>
    Private Function setToGeneralByRow(ByVal generalRow As DataRow, ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim rtValue As Boolean
        If generalRow Is Nothing Then
            rtValue = True
        Else
            Select Case generalRow.RowState
                Case DataRowState.Unchanged
                    Return True
                ' An Added row whose DataI, DataS and DataD are all null was created by
                ' getRowFromGeneral and never filled, so nothing is written for it.
                Case DataRowState.Added
                    If generalRow.IsNull("DataI") And generalRow.IsNull("DataS") And generalRow.IsNull("DataD") Then
                        Return True
                    End If
            End Select
            ' A row taken from the all-terminal set (blank 設定端末) is turned into a new Added row
            ' for this terminal, with the name upper-cased, so saving never edits the shared row.
            ' Example: a common row with DataI 1 saved for pc01 produces an UPDATE/INSERT pair for
            ' terminal PC01 with DataI 1.
            If String.IsNullOrEmpty(generalRow.Field(Of String)("設定端末")) And Not String.IsNullOrEmpty(strComputerName) Then
                generalRow.AcceptChanges()
                generalRow.SetAdded()
                generalRow.SetField(Of String)("設定端末", strComputerName.ToUpper)
            End If
            ' The WHERE text keys on ID, terminal and CodeI, plus CodeS when present. This keeps
            ' seal-type rows that differ only by CodeS apart.
            Dim strTerm As String = "[ID]=" & GetSqlStringValue(generalRow.Field(Of String)("ID")) & " AND [設定端末]=" & GetSqlStringValue(generalRow.Field(Of String)("設定端末")) & " AND [CodeI]=" & generalRow.Field(Of Byte)("CodeI")
            If Not generalRow.IsNull("CodeS") AndAlso Not String.IsNullOrEmpty(generalRow.Field(Of String)("CodeS")) Then
                strTerm &= " AND [CodeS]=" & GetSqlStringValue(generalRow.Field(Of String)("CodeS"))
            End If
            Dim strField As New List(Of String)
            Dim strValue As New List(Of String)
            ' Every column that is non-null now, or was non-null in the Original version, is sent,
            ' so a value cleared to null is still written. UpdateTime and UpdateUser are left out.
            ' A DataD whose date equals DateTime.MinValue is flagged to GetSqlDateValue through
            ' its second argument.
            For Each col As DataColumn In generalRow.Table.Columns
                If Not generalRow.IsNull(col) Or (generalRow.HasVersion(DataRowVersion.Original) AndAlso Not generalRow.IsNull(col, DataRowVersion.Original)) Then
                    Dim aas As String = ""
                    Select Case col.ColumnName
                        Case "ID", "設定端末", "CodeS", "DataS"
                            aas = GetSqlStringValue(generalRow.Field(Of String)(col))
                        Case "CodeI", "DataI"
                            aas = generalRow(col).ToString
                        Case "DataD"
                            Dim dm As DateTime = generalRow.Field(Of DateTime)(col)
                            aas = GetSqlDateValue(dm, dm.Date = DateTime.MinValue)
                        Case "UpdateTime", "UpdateUser"
                            Continue For
                    End Select
                    strField.Add(col.ColumnName)
                    strValue.Add(aas)
                End If
            Next
            Dim ssStrField() As String = strField.ToArray
            Dim ssStrValue() As String = strValue.ToArray

            ' Both statement texts go to ExecuteSql together with intRetryCount, and its Boolean
            ' becomes this method's result.
            rtValue = ExecuteSql(dbCommand, intRetryCount,
                                 GetSqlTextForUpdateG(ssStrField, ssStrValue, strTerm),
                                 GetSqlTextForInsertG(ssStrField, ssStrValue))
        End If
        Return rtValue
    End Function

    ''' <summary>
    ''' Keeps the CodeI 4 row in bucket, creating it if absent, as getUseMyNumberCard does for CodeI
    ''' 6.
    ''' </summary>
    Private Sub getCooperationElection(ByRef tblGeneral As DataTable)
        bucket("CooperationElection") = getRowFromGeneral(tblGeneral, WKUn1, 4)
    End Sub
    ''' <summary>
    ''' With no loaded row there is nothing to write, which counts as success.
    ''' </summary>
    Private Function setCooperationElection(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        If bucket.ContainsKey("CooperationElection") Then
            Return setToGeneralByRow(bucket("CooperationElection"), strComputerName, dbCommand, intRetryCount)
        Else
            Return True
        End If

    End Function
    ''' <summary>
    ''' CodeI 5: DataS goes into the UseHakkenKun staging slot, from this terminal's own row only.
    ''' </summary>
    Private Sub getHakkenkun(ByRef tblGeneral As DataTable)
        Dim rowData() As DataRow = tblGeneral.Select("[ID]=" & WKUn1 & " AND [CodeI]=5")
        Dim intIndex As Integer = getIndex(rowData)
        If intIndex >= 0 Then
            mUseHakenKun(1) = GetString(rowData(intIndex)("DataS"))
        End If
    End Sub
    ''' <summary>
    ''' Saves the UseHakkenKun staging slot as DataS of the CodeI 5 row.
    ''' </summary>
    Private Function setHakken(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        '更新条件
        Dim strTerm As String = "[ID]=" & WKUn1 & " AND [設定端末]=" & GetSqlStringValue(strComputerName) & " AND [CodeI]=5"
        'フィールド名
        Dim strField() As String = {"ID", "設定端末", "CodeI", "DataS"}
        Dim strValue() As String = {WKUn1, GetSqlStringValue(strComputerName), "5", GetSqlStringValue(mUseHakenKun(1))}
        Return ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(strField, strValue, strTerm), GetSqlTextForInsertG(strField, strValue))
    End Function
    ''' <summary>
    ''' Hard-coded to WKU11 instead of WKUn1, so these rows are in the table only when mSystemBefore
    ''' is True. Otherwise the staged value stays as copied from slot 0.
    ''' </summary>
    Private Sub getPrintLabelAbsent(ByRef tblGeneral As DataTable)
        Dim rowData() As DataRow = tblGeneral.Select("[ID]='WKU11' AND [CodeI]=100")
        Dim intIndex As Integer = getIndex(rowData)
        If intIndex >= 0 Then
            mPrintLabelAbsent(1) = (GetInteger(rowData(intIndex)("DataI")) = 1)
        End If
    End Sub
    ''' <summary>
    ''' The CodeI 100 flag is saved as 1 or 0 in DataI under the fixed WKU11 ID.
    ''' </summary>
    Private Function setPrintLabelAbsent(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        '更新条件
        Dim strTerm As String = "[ID]='WKU11' AND [設定端末]=" & GetSqlStringValue(strComputerName) & " AND [CodeI]=100"
        'フィールド名
        Dim strField() As String = {"ID", "設定端末", "CodeI", "DataI"}
        Dim strValue() As String = {"'WKU11'", GetSqlStringValue(strComputerName), "100", (CStr(IIf(mPrintLabelAbsent(1) = True, "1", "0")))}
        Return ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(strField, strValue, strTerm), GetSqlTextForInsertG(strField, strValue))
    End Function
    ''' <summary>
    ''' DataI 1 gives ONE_BY_ONE, 2 gives REPRESENT, and anything else gives NONE. The
    ''' representative name comes from DataS of the same row.
    ''' </summary>
    Private Sub getPrintOathLabelAbsent(ByRef tblGeneral As DataTable)
        Dim rowData() As DataRow = tblGeneral.Select("[ID]='WKU11' AND [CodeI]=101")
        Dim intIndex As Integer = getIndex(rowData)
        If intIndex >= 0 Then
            Select Case GetInteger(rowData(intIndex)("DataI"))
                Case 1
                    mPrintOathLabelAbsent(1) = OathLabelKind.ONE_BY_ONE
                Case 2
                    mPrintOathLabelAbsent(1) = OathLabelKind.REPRESENT
                Case Else
                    mPrintOathLabelAbsent(1) = OathLabelKind.NONE
            End Select
            mPrintOathLabelRepresentName(1) = GetString(rowData(intIndex)("DataS"))
        End If
    End Sub
    ''' <summary>
    ''' Inverse of the load mapping: ONE_BY_ONE becomes 1, REPRESENT becomes 2, and anything else 0.
    ''' The representative name is saved in DataS of the same CodeI 101 row.
    ''' </summary>
    Private Function setPrintOathLabelAbsent(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim intKind As Integer
        Select Case mPrintOathLabelAbsent(1)
            Case OathLabelKind.ONE_BY_ONE : intKind = 1
            Case OathLabelKind.REPRESENT : intKind = 2
            Case Else : intKind = 0
        End Select
        '更新条件
        Dim strTerm As String = "[ID]='WKU11' AND [設定端末]=" & GetSqlStringValue(strComputerName) & " AND [CodeI]=101"
        'フィールド名
        Dim strField() As String = {"ID", "設定端末", "CodeI", "DataI", "DataS"}
        Dim strValue() As String = {"'WKU11'", GetSqlStringValue(strComputerName), "101", intKind.ToString, GetSqlStringValue(mPrintOathLabelRepresentName(1))}
        Return ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(strField, strValue, strTerm), GetSqlTextForInsertG(strField, strValue))
    End Function
    ''' <summary>
    ''' CodeI 102 is the S-side twin of CodeI 100, read the same way.
    ''' </summary>
    Private Sub getPrintLabelAbsentS(ByRef tblGeneral As DataTable)
        Dim rowData() As DataRow = tblGeneral.Select("[ID]='WKU11' AND [CodeI]=102")
        Dim intIndex As Integer = getIndex(rowData)
        If intIndex >= 0 Then
            mPrintLabelAbsentS(1) = (GetInteger(rowData(intIndex)("DataI")) = 1)
        End If
    End Sub
    ''' <summary>
    ''' Saves the S-side flag as 1 or 0 in DataI of CodeI 102.
    ''' </summary>
    Private Function setPrintLabelAbsentS(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        '更新条件
        Dim strTerm As String = "[ID]='WKU11' AND [設定端末]=" & GetSqlStringValue(strComputerName) & " AND [CodeI]=102"
        'フィールド名
        Dim strField() As String = {"ID", "設定端末", "CodeI", "DataI"}
        Dim strValue() As String = {"'WKU11'", GetSqlStringValue(strComputerName), "102", (CStr(IIf(mPrintLabelAbsentS(1) = True, "1", "0")))}
        Return ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(strField, strValue, strTerm), GetSqlTextForInsertG(strField, strValue))
    End Function
    ''' <summary>
    ''' CodeI 103 mirrors CodeI 101 for the S-side kind and name.
    ''' </summary>
    Private Sub getPrintOathLabelAbsentS(ByRef tblGeneral As DataTable)
        Dim rowData() As DataRow = tblGeneral.Select("[ID]='WKU11' AND [CodeI]=103")
        Dim intIndex As Integer = getIndex(rowData)
        If intIndex >= 0 Then
            Select Case GetInteger(rowData(intIndex)("DataI"))
                Case 1
                    mPrintOathLabelAbsentS(1) = OathLabelKind.ONE_BY_ONE
                Case 2
                    mPrintOathLabelAbsentS(1) = OathLabelKind.REPRESENT
                Case Else
                    mPrintOathLabelAbsentS(1) = OathLabelKind.NONE
            End Select
            mPrintOathLabelRepresentNameS(1) = GetString(rowData(intIndex)("DataS"))
        End If
    End Sub
    ''' <summary>
    ''' Same 1/2/0 encoding as setPrintOathLabelAbsent, under CodeI 103.
    ''' </summary>
    Private Function setPrintOathLabelAbsentS(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim intKind As Integer
        Select Case mPrintOathLabelAbsentS(1)
            Case OathLabelKind.ONE_BY_ONE : intKind = 1
            Case OathLabelKind.REPRESENT : intKind = 2
            Case Else : intKind = 0
        End Select
        '更新条件
        Dim strTerm As String = "[ID]='WKU11' AND [設定端末]=" & GetSqlStringValue(strComputerName) & " AND [CodeI]=103"
        'フィールド名
        Dim strField() As String = {"ID", "設定端末", "CodeI", "DataI", "DataS"}
        Dim strValue() As String = {"'WKU11'", GetSqlStringValue(strComputerName), "103", intKind.ToString, GetSqlStringValue(mPrintOathLabelRepresentNameS(1))}
        Return ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(strField, strValue, strTerm), GetSqlTextForInsertG(strField, strValue))
    End Function
    ''' <summary>
    ''' CodeI 104 holds the absent layout in DataS.
    ''' </summary>
    Private Sub getLabelLayoutAbsent(ByRef tblGeneral As DataTable)
        Dim rowData() As DataRow = tblGeneral.Select("[ID]='WKU11' AND [CodeI]=104")
        Dim intIndex As Integer = getIndex(rowData)
        If intIndex >= 0 Then
            mLabelLayoutAbsent(1) = GetString(rowData(intIndex)("DataS"))
        End If
    End Sub
    ''' <summary>
    ''' Saves the absent layout as DataS of CodeI 104.
    ''' </summary>
    Private Function setLabelLayoutAbsent(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        '更新条件
        Dim strTerm As String = "[ID]='WKU11' AND [設定端末]=" & GetSqlStringValue(strComputerName) & " AND [CodeI]=104"
        'フィールド名
        Dim strField() As String = {"ID", "設定端末", "CodeI", "DataS"}
        Dim strValue() As String = {"'WKU11'", GetSqlStringValue(strComputerName), "104", GetSqlStringValue(mLabelLayoutAbsent(1))}
        Return ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(strField, strValue, strTerm), GetSqlTextForInsertG(strField, strValue))
    End Function
    ''' <summary>
    ''' CodeI 110 packs three settings: DataI is the restriction number and DataS holds both
    ''' checkbox flags.
    ''' </summary>
    Private Sub getAcceptRestrictBefore(ByRef tblGeneral As DataTable)
        Dim rowData() As DataRow = tblGeneral.Select("[ID]='WKU11' AND [CodeI]=110")
        Dim intIndex As Integer = getIndex(rowData)
        ' DataS holds both checkbox flags: '1' is accept-vote only, '2' is check-list only, and any
        ' other value gives both True.
        If intIndex >= 0 Then
            ' The loaded number replaces the Integer.MinValue marker in the staging slot.
            mAcceptRestrictBefore(1) = GetInteger(rowData(intIndex)("DataI"))
            Dim strWard As String = GetString(rowData(intIndex)("DataS")).Trim
            mCheckListBefore(1) = Not strWard.Equals("1")
            mAcceptVoteBefore(1) = Not strWard.Equals("2")
        End If
    End Sub
    Private Function setAcceptRestrictBefore(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim iRestrict As String
        ' The Integer.MinValue marker is stored as NULL rather than as a number.
        If mAcceptRestrictBefore(1) = Integer.MinValue Then
            iRestrict = "NULL"
        Else
            iRestrict = mAcceptRestrictBefore(1).ToString
        End If
        ' Encodes the two flags into DataS: only AcceptVote gives '1', only CheckList gives '2',
        ' and both True or both False give '0'. On load, '0' sets both flags True.
        Dim iWard As String
        If Not mCheckListBefore(1) And mAcceptVoteBefore(1) Then
            iWard = "'1'"
        ElseIf mCheckListBefore(1) And Not mAcceptVoteBefore(1) Then
            iWard = "'2'"
        Else
            iWard = "'0'"
        End If
        '更新条件
        Dim strTerm As String = "[ID]='WKU11' AND [設定端末]=" & GetSqlStringValue(strComputerName) & " AND [CodeI]=110"
        'フィールド名
        Dim strField() As String = {"ID", "設定端末", "CodeI", "DataI", "DataS"}
        Dim strValue() As String = {"'WKU11'", GetSqlStringValue(strComputerName), "110", iRestrict, iWard}
        Return ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(strField, strValue, strTerm), GetSqlTextForInsertG(strField, strValue))
    End Function
    ''' <summary>
    ''' CodeI 111 uses the same DataI mapping as CodeI 101, with the representative name in DataS.
    ''' </summary>
    Private Sub getPrintOathLabelBefore(ByRef tblGeneral As DataTable)
        Dim rowData() As DataRow = tblGeneral.Select("[ID]='WKU11' AND [CodeI]=111")
        Dim intIndex As Integer = getIndex(rowData)
        If intIndex >= 0 Then
            Select Case GetInteger(rowData(intIndex)("DataI"))
                Case 1
                    mPrintOathLabelBefore(1) = OathLabelKind.ONE_BY_ONE
                Case 2
                    mPrintOathLabelBefore(1) = OathLabelKind.REPRESENT
                Case Else
                    mPrintOathLabelBefore(1) = OathLabelKind.NONE
            End Select
            mPrintOathLabelRepresentBefore(1) = GetString(rowData(intIndex)("DataS"))
        End If
    End Sub
    ''' <summary>
    ''' Same 1/2/0 encoding as the other oath-label setters, under CodeI 111.
    ''' </summary>
    Private Function setPrintOathLabelBefore(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim intKind As Integer
        Select Case mPrintOathLabelBefore(1)
            Case OathLabelKind.ONE_BY_ONE : intKind = 1
            Case OathLabelKind.REPRESENT : intKind = 2
            Case Else : intKind = 0
        End Select
        '更新条件
        Dim strTerm As String = "[ID]='WKU11' AND [設定端末]=" & GetSqlStringValue(strComputerName) & " AND [CodeI]=111"
        'フィールド名
        Dim strField() As String = {"ID", "設定端末", "CodeI", "DataI", "DataS"}
        Dim strValue() As String = {"'WKU11'", GetSqlStringValue(strComputerName), "111", intKind.ToString, GetSqlStringValue(mPrintOathLabelRepresentBefore(1))}
        Return ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(strField, strValue, strTerm), GetSqlTextForInsertG(strField, strValue))
    End Function
    ''' <summary>
    ''' CodeI 112 carries two settings: DataI 1 sets the print flag and DataS holds the
    ''' before-screen layout. setPrintLabelBefore writes both back together.
    ''' </summary>
    Private Sub getPrintLabelBefore(ByRef tblGeneral As DataTable)
        Dim rowData() As DataRow = tblGeneral.Select("[ID]='WKU11' AND [CodeI]=112")
        Dim intIndex As Integer = getIndex(rowData)
        If intIndex >= 0 Then
            mPrintLabelBefore(1) = (GetInteger(rowData(intIndex)("DataI")) = 1)
            mLabelLayoutBefore(1) = GetString(rowData(intIndex)("DataS"))
        End If
    End Sub
    ''' <summary>
    ''' Saves the flag and LabelLayoutBefore into the same CodeI 112 row, so they cannot be saved
    ''' separately.
    ''' </summary>
    Private Function setPrintLabelBefore(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        '更新条件
        Dim strTerm As String = "[ID]='WKU11' AND [設定端末]=" & GetSqlStringValue(strComputerName) & " AND [CodeI]=112"
        'フィールド名
        Dim strField() As String = {"ID", "設定端末", "CodeI", "DataI", "DataS"}
        Dim strValue() As String = {"'WKU11'", GetSqlStringValue(strComputerName), "112", (CStr(IIf(mPrintLabelBefore(1) = True, "1", "0"))), GetSqlStringValue(mLabelLayoutBefore(1))}
        Return ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(strField, strValue, strTerm), GetSqlTextForInsertG(strField, strValue))
    End Function
    ''' <summary>
    ''' CodeI 113 holds the label printer in DataS.
    ''' </summary>
    Private Sub getLabelPrinterName(ByRef tblGeneral As DataTable)
        Dim rowData() As DataRow = tblGeneral.Select("[ID]='WKU11' AND [CodeI]=113")
        Dim intIndex As Integer = getIndex(rowData)
        If intIndex >= 0 Then
            mLabelPrinterName(1) = GetString(rowData(intIndex)("DataS"))
        End If
    End Sub
    ''' <summary>
    ''' Groups the WKU11 rows with CodeI 115 by CodeS and stores one row per group under
    ''' "CurrentSealType" plus that CodeS. A row with a non-blank 設定端末 is preferred, otherwise the
    ''' group's first row. Example: CodeS "2" with a common row and a PC01 row stores the PC01 row
    ''' under CurrentSealType2.
    ''' </summary>
    Private Sub getCurrentSealTypes(ByRef tblGeneral As DataTable)
        Dim gr = From row As DataRow In tblGeneral
                 Where row.Field(Of String)("ID") = "WKU11" And row.Field(Of Byte)("CodeI") = 115
                 Group By key = row.Field(Of String)("CodeS") Into GroupBy1 = Group
        For Each a In gr
            bucket("CurrentSealType" & a.key) = If((From a2 In a.GroupBy1
                                                    Where Not a2.IsNull("設定端末") AndAlso Not String.IsNullOrEmpty(a2.Field(Of String)("設定端末"))).FirstOrDefault,
                                                   a.GroupBy1.FirstOrDefault)
        Next
    End Sub
    ''' <summary>
    ''' Saves each CurrentSealType bucket row in turn and stops at the first one that fails, leaving
    ''' the rest unsaved.
    ''' </summary>
    Private Function setCurrentSealTypes(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        For Each a In From pair In bucket Where pair.Key.StartsWith("CurrentSealType")
            If Not setToGeneralByRow(a.Value, strComputerName, dbCommand, intRetryCount) Then
                Return False
            End If
        Next
        Return True

    End Function
    ''' <summary>
    ''' Stages the seal type, and the ward when one is given, then writes that one row straight to
    ''' the database outside SaveSetting, with SystemName as the terminal. Up to three attempts are
    ''' made with intRetryCount 0, 1 and 2, sleeping Database.UPDATE_RETRY_SLEEP after each failure.
    ''' False means every attempt failed.
    ''' </summary>
    Public Function SaveCurrentSealType(ByVal paperId As Short, ByVal sealType As Short, Optional ByVal wardCode As String = "") As Boolean
        Me.CurrentSealType(paperId) = sealType
        ' An empty wardCode leaves the row's DataS as it was.
        If Not String.IsNullOrEmpty(wardCode) Then
            Me.CurrentSealWard(paperId) = wardCode
        End If
        Dim pgg As String = "CurrentSealType" & paperId.ToString
        If bucket.ContainsKey(pgg) Then
            Dim dbCommand As System.Data.Common.DbCommand() = Nothing
            Try
                AppGlobal.DB.OpenConnection()
                dbCommand = AppGlobal.DB.GetDataCommand
                For intRetryCount As Integer = 0 To 2
                    If setToGeneralByRow(bucket(pgg), SystemName, dbCommand, intRetryCount) Then
                        ' Only this row's changes are accepted, but bucketState returns to Current
                        ' for all keys. Any other staged bucket edit is read at its current value
                        ' from here on.
                        bucket(pgg).AcceptChanges()
                        bucketState = DataRowVersion.Current
                        Return True
                    Else
                        System.Threading.Thread.Sleep(Database.UPDATE_RETRY_SLEEP)
                    End If
                Next


            Catch ex As Exception
                Throw
            Finally
                ' Runs on success, failure and exception alike: disposes each command and closes
                ' the AppGlobal connection opened above.
                If dbCommand IsNot Nothing AndAlso dbCommand.Any Then
                    For Each a In dbCommand
                        a.Dispose()
                    Next
                End If
                AppGlobal.DB.CloseConnection()
            End Try
        End If
        Return False
    End Function
    ''' <summary>
    ''' Saves the label printer as DataS of the WKU11 row with CodeI 113.
    ''' </summary>
    Private Function setLabelPrinterName(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        '更新条件
        Dim strTerm As String = "[ID]='WKU11' AND [設定端末]=" & GetSqlStringValue(strComputerName) & " AND [CodeI]=113"
        'フィールド名
        Dim strField() As String = {"ID", "設定端末", "CodeI", "DataS"}
        Dim strValue() As String = {"'WKU11'", GetSqlStringValue(strComputerName), "113", GetSqlStringValue(mLabelPrinterName(1))}
        Return ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(strField, strValue, strTerm), GetSqlTextForInsertG(strField, strValue))
    End Function
    ''' <summary>
    ''' CodeI 114 holds the label database file name in DataS; its default is label2000.mdb.
    ''' </summary>
    Private Sub getLabelMdbFileName(ByRef tblGeneral As DataTable)
        Dim rowData() As DataRow = tblGeneral.Select("[ID]='WKU11' AND [CodeI]=114")
        Dim intIndex As Integer = getIndex(rowData)
        If intIndex >= 0 Then
            mLabelMdbFileName(1) = GetString(rowData(intIndex)("DataS"))
        End If
    End Sub
    ''' <summary>
    ''' Saves the file name as DataS of CodeI 114.
    ''' </summary>
    Private Function setLabelMdbFileName(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        '更新条件
        Dim strTerm As String = "[ID]='WKU11' AND [設定端末]=" & GetSqlStringValue(strComputerName) & " AND [CodeI]=114"
        'フィールド名
        Dim strField() As String = {"ID", "設定端末", "CodeI", "DataS"}
        Dim strValue() As String = {"'WKU11'", GetSqlStringValue(strComputerName), "114", GetSqlStringValue(mLabelMdbFileName(1))}
        Return ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(strField, strValue, strTerm), GetSqlTextForInsertG(strField, strValue))
    End Function
    ''' <summary>
    ''' Reads the WKU21 row with CodeI 100, whose CodeS is the polls code. It shares CodeI 100 with
    ''' PrintLabelAbsent but sits under a different ID, and it is fetched only when mSystemBefore is
    ''' False.
    ''' </summary>
    Private Sub getPollsCode(ByRef tblGeneral As DataTable)
        Dim rowData() As DataRow = tblGeneral.Select("[ID]='WKU21' AND [CodeI]=100")
        Dim intIndex As Integer = getIndex(rowData)
        If intIndex >= 0 Then
            mPollsCode(1) = GetString(rowData(intIndex)("CodeS"))
        End If
    End Sub
    ''' <summary>
    ''' Saved only when mSystemBefore is False, as SaveSetting queues it.
    ''' </summary>
    Private Function setPollsCode(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        '更新条件
        Dim strTerm As String = "[ID]='WKU21' AND [設定端末]=" & GetSqlStringValue(strComputerName) & " AND [CodeI]=100"
        'フィールド名
        Dim strField() As String = {"ID", "設定端末", "CodeI", "CodeS"}
        Dim strValue() As String = {"'WKU21'", GetSqlStringValue(strComputerName), "100", GetSqlStringValue(mPollsCode(1))}
        Return ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(strField, strValue, strTerm), GetSqlTextForInsertG(strField, strValue))
    End Function
End Class
End Namespace
