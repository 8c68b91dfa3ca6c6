' Enumerations and interfaces shared across the namespace, each enumeration with explicit integer
' values so member order does not set the numbers. Several enumerations use NONE =
' Integer.MinValue as a "no value" marker, which keeps 0 free as an ordinary code. The interfaces
' describe control behaviour and database-operation services.
Imports System.Data.Common
Imports System.Text

Namespace Mirenia
    ''' <summary>
    ''' NONE is 0, so a field that was never set reads as NONE.
    ''' </summary>
    Public Enum AcceptClearKind As Integer
        NONE = 0
        KANA = 1
        BIRTHDAY = 2
    End Enum

    Public Enum AcceptExecuteDayKind As Integer
        NONE = 0
        GG = 1000
        JP = 2000
    End Enum

    Public Enum AcceptKanaTextKind As Integer
        KANAHALF = 0
        HIRAGANA = 1
    End Enum

    Public Enum AcceptOverseaKind As Integer
        不可 = 0
        国政 = 1
        国審 = 2
        国政国審 = 3
    End Enum

    ''' <summary>
    ''' NONE is Integer.MinValue because 0 is already 投票区コード. IRREGULAR is placed at 255, well away
    ''' from the item codes.
    ''' </summary>
    Public Enum BarcodeItemKind As Integer
        NONE = Integer.MinValue
        投票区コード = 0
        簿冊番号 = 1
        頁番号 = 2
        行番号 = 3
        性別コード = 4
        個人番号 = 5
        名簿区分 = 6
        執行日西暦 = 7
        執行日和暦 = 8
        自治体コード = 9
        IRREGULAR = 255
    End Enum

    Public Enum CheckSettingKind As Integer
        ALWAYS = 0
        NEVER = 1
        FORCE = 2
    End Enum

    ''' <summary>
    ''' SqlServer is the value that SqlString and SqlSpaceToNULL check before adding the N prefix to
    ''' string literals.
    ''' </summary>
    Public Enum DatabaseKind As Integer
        None = Integer.MinValue
        SqlServer = 0
        MdbJet = 1
        MdbJetDouble = 2
    End Enum

    Public Enum DatabaseOperateState As Integer
        AliveMain = 1
        AliveSub = 2
        Normal = 3
    End Enum

    ''' <summary>
    ''' Codes are grouped rather than contiguous: 1–13, then the 50s, 61 and 99. A new member needs
    ''' an unused number chosen by hand.
    ''' </summary>
    Public Enum ElectionKind As Integer
        NONE = Integer.MinValue
        衆小 = 1
        衆比 = 2
        衆補 = 3
        参選 = 4
        参比 = 5
        参補 = 6
        知事 = 7
        県議 = 8
        県補 = 9
        市長 = 10
        市議 = 11
        市補 = 12
        国審 = 13
        農業 = 50
        海区 = 51
        財産 = 52
        土地 = 53
        住民 = 61
        国民 = 99
    End Enum

    Public Enum ElectionListKind As Integer
        NONE = Integer.MinValue
        通常 = 0
        農業委員会 = 1
        海区 = 2
        財産区 = 3
        土地改良区 = 4
        国民投票 = 9
    End Enum

    Public Enum ElectionWorkKind As Integer
        NONE = Integer.MinValue
        国政 = 1
        県政 = 2
        市政 = 3
    End Enum

    ''' <summary>
    ''' Progress stages run in numeric order from Preparing to Completed.
    ''' </summary>
    Public Enum EncriptionProgressEventType As Integer
        Preparing = 1
        Started = 2
        BytesRead = 3
        Completed = 4
    End Enum

    ''' <summary>
    ''' Values are spaced by tens (0, 1, 10, 11, 20), leaving room beside each group.
    ''' </summary>
    Public Enum EraNameTextKind As Integer
        NORMAL = 0
        ONE_CHAR = 1
        UPPER = 10
        LOWER = 11
        NUMBER = 20
    End Enum

    ''' <summary>
    ''' Error categories, separating database connect, select and update failures from general ones.
    ''' </summary>
    Public Enum ErrorActionKind As Integer
        COMMON = 0
        DB_CONNECT = 1
        DB_SELECT = 2
        DB_UPDATE = 3
        EXECUTE = 4
    End Enum

    Public Enum ErrorSenderKind As Integer
        COMMON = 0
        ACCEPT = 1
        HOST = 2
        PRINT = 3
    End Enum

    Public Enum FormAcceptStateKind As Integer
        UNINITIALIZE = 0
        NODATA = 1
        DATA = 2
        INITIALIZE_ERROR = 3
        PERSONLOCKED = 4
    End Enum

    ''' <summary>
    ''' Screens are numbered by family in hundreds: 100s 期日前, 200s 当日, 300s 返戻, 400s 不在, and so on
    ''' up to 800. Subgroups step by ten, such as 410 交付 and 420 受理, so a new screen should take a
    ''' free number in its own block.
    ''' </summary>
    Public Enum FormIndex As Integer
        期日前_投票 = 100
        期日前_代理 = 101
        期日前_入場 = 102
        期日前_返票 = 103
        期日前_投票状況 = 104
        期日前_日別集計総括表 = 105
        当日_投票 = 200
        当日_代理 = 201
        当日_入場 = 202
        当日_返票 = 203
        当日_前日補正 = 204
        返戻_個人 = 300
        返戻_世帯 = 301
        返戻_一括 = 302
        不在_投票所 = 400
        不在交付_滞在 = 410
        不在交付_施設 = 411
        不在交付_一括 = 412
        不在交付_郵便 = 413
        不在交付_船員船舶名簿 = 414
        不在交付_船員船舶指定 = 415
        不在交付_国外 = 416
        不在交付_郵便特例 = 417
        不在交付_滞在地_一括 = 418
        不在受理_一般 = 420
        不在受理_一括 = 421
        不在受理_船員指定 = 422
        不在受理_船員洋上 = 423
        不在受理_南極 = 424
        不在_返票 = 430
        不在_実施施設 = 440
        帳票_メニュー = 500
        修正_投票情報 = 600
        修正_個人情報 = 601
        修正_二重一括 = 602
        修正_４抹一括 = 603
        修正_属性管理修正 = 604
        登録_選挙 = 610
        登録_管轄区 = 611
        登録_多目的 = 612
        登録_施設 = 613
        連携_名簿取込 = 620
        連携_異動取込 = 621
        連携_ホスト転送 = 622
        連携_当日分割 = 623
        連携_当日取込 = 624
        連携_当日連携 = 625
        管理_バックアップ = 630
        管理_リストア = 631
        管理_初期化 = 632
        管理_汎用入替 = 633
        管理_投票履歴管理データ取込 = 634
        管理_投票履歴管理データ削除 = 635
        設計_バーコード = 700
        設計_ラベル = 701
        設計_メッセージ = 702
        設計_受付制御 = 703
        設計_アカウント = 704
        設計_動作区分 = 705
        設計_詳細 = 706
        設計_端末 = 707
        メモ_メモ = 800
    End Enum

    ''' <summary>
    ''' Whether Enter and Tab move keyboard focus.
    ''' </summary>
    Public Interface IControlBasis
        Property UseKeyFocusEnter As Boolean
        Property UseKeyFocusTab As Boolean
    End Interface

    Public Interface IControlFitFont
        Property UseFitFont As Boolean
    End Interface

    ''' <summary>
    ''' HasValue is read-only, while NeedValue can be set.
    ''' </summary>
    Public Interface IControlInputBasis
        ReadOnly Property HasValue As Boolean
        Property NeedValue As Boolean
    End Interface

    Friend Interface IDataRowParamKey
        Property Name As String
        Property ValueColumn As String
    End Interface

    ''' <summary>
    ''' Database service contract covering connection lifecycle, commands, adapters, transactions
    ''' and query-string helpers. The optional isMdb flag on open and close defaults to False.
    ''' </summary>
    Public Interface IDatabaseOperate
        Sub CloseConnection(Optional ByVal isMdb As Boolean = False)
        Function ConcatDatabaseName(ByRef strTableName As String) As String
        Sub CreatConnection(ByVal bldBuilder As DbConnectionStringBuilder)
        Sub DestroyConnection()
        Sub Dispose()
        Function GetDataAdapter(ByVal cmdCommand As DbCommand) As DbDataAdapter
        Function GetDataCommand(ByRef strSql As String) As DbCommand
        Function GetDataTable(ByVal cmdCommand As DbCommand) As DataTable
        Function GetDataTransaction(ByVal enmLevel As IsolationLevel) As DbTransaction
        Sub OpenConnection(Optional ByVal isMdb As Boolean = False)
        Function HasIndexContainsColumn(ByVal tableName As String, ByVal columnName As String) As Boolean
        Function GetSqlString(ByVal value As String, ByVal multiByte As Boolean) As String
        Function QuerySetParametors(ByVal queryBody As String, ByVal ParamArray params As String()) As String
        Sub WrapQueryReplace(ByVal builder As StringBuilder, ByVal replaceFrom As String, ByVal replaceTo As String, ByVal multiByte As Boolean, Optional ByVal collate As String = "")
        Function WrapQueryReplace(ByVal item As String, ByVal replaceFrom As String, ByVal replaceTo As String, ByVal multiByte As Boolean) As String
        Function LikeHiphenNormalize(ByVal column As String, ByVal value As String) As String
    End Interface

    ''' <summary>
    ''' Values do not follow declaration order: 性別12表記 is 27 although listed after 11, and 自治体コード is
    ''' 28. A new item must take an unused number rather than the next position.
    ''' </summary>
    Public Enum LabelItem As Integer
        NONE = Integer.MinValue
        バーコード = 0
        漢字氏名 = 1
        カナ氏名半角 = 2
        カナ氏名全角 = 3
        生年月日 = 4
        名簿番号 = 5
        選挙名称 = 6
        投票事由 = 7
        投票区名 = 8
        性別漢字 = 9
        性別MW表記 = 10
        性別MF表記 = 11
        性別12表記 = 27
        選挙管理委員会名 = 12
        施設管理番号 = 13
        選挙短縮名 = 14
        施設名 = 15
        発行日時 = 16
        発行場所 = 17
        市区町村名 = 18
        選挙管理委員長名 = 19
        選挙区名 = 20
        半角空白 = 21
        発行日付 = 22
        投票方法 = 23
        人数カウンタ = 24
        請求方法 = 25
        投票所名称 = 26
        自治体コード = 28
    End Enum

    ''' <summary>
    ''' NONE = 0 is the default when no external database link is configured.
    ''' </summary>
    Public Enum LinkOtherDBKind As Integer
        NONE = 0
        ETOS = 1
        ACT = 2
    End Enum
End Namespace
