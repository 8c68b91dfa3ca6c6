
Namespace Mirenia
''' <summary>
''' Holds the signed-in user's identity, numeric level and per-content permission tables. Login
''' fills these either from a built-in fixed account or from a joined user and group row, Logout
''' resets them, and IsEnabled answers access checks against them.
''' </summary>
Public Class UserAccount

    ' レベル定義
    Public Const LEVEL_READER As Integer = 20
    ''' <summary>
    ''' Levels are compared numerically. LEVEL_READER (20) sits between guest (0) and power user
    ''' (50), and IsReader, IsGuestUser and setRestrictValues each treat exactly 20 as a special
    ''' case rather than as a point on the scale.
    ''' </summary>
    Public Const LEVEL_GUESTUSER As Integer = 0
    Public Const LEVEL_POWERUSER As Integer = 50
    Public Const LEVEL_MASTER As Integer = 90
    ''' <summary>
    ''' Fixed accounts are given this level, and IsAdministrator requires at least this value.
    ''' CheckUser reads a group level as a Byte, so 255 is also the highest level it can compare.
    ''' </summary>
    Public Const LEVEL_ADMINISTRATOR As Integer = 255

    ' 固定値
    Private Const FIX_USER_00_ID As String = "634"
    ''' <summary>
    ''' The three fixed ID and password pairs are matched in Login by position in the arrays that
    ''' New builds, so a fixed login never touches the database.
    ''' </summary>
    Private Const FIX_USER_00_PASSWORD As String = ""
    Private Const FIX_USER_01_ID As String = "plans1"
    Private Const FIX_USER_01_PASSWORD As String = ""
    Private Const FIX_USER_SEARCH_ONLY_ID As String = "147"
    Private Const FIX_USER_SEARCH_ONLY_PASSWORD As String = ""
    ''' <summary>
    ''' Assigned as the group of every fixed-account login and used as the comparison target in
    ''' IsFixGroup.
    ''' </summary>
    Private Const FIX_GROUP_ID As String = "Initializer"
    ''' <summary>
    ''' These identity values are copied into the account fields when a fixed account logs in, in
    ''' place of the database columns.
    ''' </summary>
    Private Const FIX_USER_PERSONAL_CODE As String = ""
    Private Const FIX_USER_PERSONAL_NAME As String = ""
    Private Const FIX_USER_ORGANIZATION_CODE As String = ""
    Private Const FIX_USER_ORGANIZATION_NAME As String = ""
    Private Const FIX_USER_POST_CODE As String = ""
    Private Const FIX_USER_POST_NAME As String = ""

    ' 権限を示すビットの意味
    '　０ビット目：　不明
    '　１ビット目：　参照
    '　２ビット目：　追加
    '　３ビット目：　更新
    '　４ビット目：　⇒　表コントロールのインデックスでは　９　をセット

    ' コンテンツインデックス係数
    Private Const CONTENTS_INDEX_GUESTUSER As Integer = 100
    ''' <summary>
    ''' Content numbers fall into bands by these thresholds: 600 and above is master, 400 to 599 is
    ''' power user, 100 to 399 is guest, and 0 to 99 is menu. IsEnabled picks the band with these
    ''' values, and clearValues builds each index table as offsets from them.
    ''' </summary>
    Private Const CONTENTS_INDEX_POWERUSER As Integer = 400
    Private Const CONTENTS_INDEX_MASTER As Integer = 600

    ' 制御状態
    Private Const RESTRICT_NONE As Integer = 0
    ''' <summary>
    ''' Values 0 and 1 are whole-content deny and allow in the guest, power-user and print tables.
    ''' Values 2, 4 and 8 are used as bit masks on master columns, and bits 16 and 32 appear there
    ''' as literals.
    ''' </summary>
    Private Const RESTRICT_ALL As Integer = 1
    Private Const RESTRICT_SEARCH As Integer = 2
    Private Const RESTRICT_ACCEPT As Integer = 4
    Private Const RESTRICT_CANCEL As Integer = 8


    '**********************************
    '* 変数宣言
    '**********************************
    Private FIX_USER_ID() As String = Nothing
    Private FIX_USER_PASSWORD() As String = Nothing
    Private mUserID As String = Nothing                         ' ユーザーID
    Private mUserPersonalCode As String = Nothing               ' 担当者コード
    Private mUserPersonalName As String = Nothing               ' 担当者名
    Private mUserOrganizationCode As String = Nothing           ' 組織コード
    Private mUserOrganizationName As String = Nothing           ' 組織名
    Private mUserPostCode As String = Nothing                   ' 役職コード
    Private mUserPostName As String = Nothing                   ' 役職名
    Private mGroupID As String = Nothing                        ' グループID
    ''' <summary>
    ''' A fresh or logged-out account is at guest level, which still passes IsGuestUser.
    ''' </summary>
    Private mLevel As Integer = LEVEL_GUESTUSER                 ' レベル
    ''' <summary>
    ''' Each permission array is parallel to its Index array: element n holds the permission for the
    ''' content number stored at Index(n). The arrays are allocated once in clearValues and then
    ''' reused.
    ''' </summary>
    Private mRestrictGuestUser() As Integer = Nothing           ' ゲストユーザーの制限情報
    Private mRestrictGuestUserIndex() As Integer = Nothing      ' インデックス
    Private mRestrictPowerUser() As Integer = Nothing           ' パワーユーザーの制限情報
    Private mRestrictPowerUserIndex() As Integer = Nothing      ' インデックス
    ''' <summary>
    ''' Master permissions are Booleans rather than RESTRICT codes; False means denied.
    ''' </summary>
    Private mRestrictMaster() As Boolean = Nothing              ' マスタの制限情報
    Private mRestrictMasterIndex() As Integer = Nothing         ' インデックス
    ''' <summary>
    ''' A single element that setRestrictValues fills from the R帳票 column.
    ''' </summary>
    Private mRestrictPrint() As Integer = Nothing               ' 帳票の制限情報
    ''' <summary>
    ''' Set only by a successful database login. It stays empty after Logout or after a
    ''' fixed-account login.
    ''' </summary>
    Private mSqlLogin As String = Nothing                       ' ログインに使用したＳＱＬ
    Private groupTable As DataTable = Nothing

    ''' <summary>
    ''' Builds the fixed-account tables used by Login and IsFixUserID. clearValues then allocates
    ''' every permission array, so the properties and IsEnabled do not see Nothing before the first
    ''' Login.
    ''' </summary>
    Public Sub New()
        FIX_USER_ID = New String() {FIX_USER_00_ID, FIX_USER_01_ID, FIX_USER_SEARCH_ONLY_ID}
        FIX_USER_PASSWORD = New String() {FIX_USER_00_PASSWORD, FIX_USER_01_PASSWORD, FIX_USER_SEARCH_ONLY_PASSWORD}
        clearValues()
    End Sub

    '**********************************
    '* プロパティ
    '**********************************

    ' レベル取得
    Public ReadOnly Property Level() As Integer
        Get
            ' Returns the level set by the last Login, or guest after Logout.
            Level = mLevel
        End Get
    End Property

    ' グループID取得
    Public ReadOnly Property GroupID() As String
        Get
            GroupID = mGroupID
        End Get
    End Property
    ' ユーザーID取得
    Public ReadOnly Property UserID() As String
        Get
            UserID = mUserID
        End Get
    End Property
    ' ユーザー組織コード取得
    Public ReadOnly Property UserOrganizationCode() As String
        Get
            UserOrganizationCode = mUserOrganizationCode
        End Get
    End Property
    ' ユーザー組織名取得
    Public ReadOnly Property UserOrganizationName() As String
        Get
            UserOrganizationName = mUserOrganizationName
        End Get
    End Property
    ' ユーザー個人コード取得
    Public ReadOnly Property UserPersonalCode() As String
        Get
            UserPersonalCode = mUserPersonalCode
        End Get
    End Property
    ' ユーザー個人名取得
    Public ReadOnly Property UserPersonalName() As String
        Get
            UserPersonalName = mUserPersonalName
        End Get
    End Property
    ' ユーザー職位コード取得
    Public ReadOnly Property UserPostCode() As String
        Get
            UserPostCode = mUserPostCode
        End Get
    End Property
    ' ユーザー職位名取得
    Public ReadOnly Property UserPostName() As String
        Get
            UserPostName = mUserPostName
        End Get
    End Property

    ' ゲストユーザーの制限状況
    Public ReadOnly Property RestrictGuestUser() As Integer()
        Get
            ' Returns the internal array itself, because arrays are reference types. A caller's
            ' writes change this account's permissions, and a held reference also sees later
            ' resets, since clearValues reuses the same array.
            RestrictGuestUser = mRestrictGuestUser
        End Get
    End Property
    ' ゲストユーザーの制限状況（インデックス）
    Public ReadOnly Property RestrictGuestUserIndex() As Integer()
        Get
            RestrictGuestUserIndex = mRestrictGuestUserIndex
        End Get
    End Property
    ' パワーユーザーの制限状況
    Public ReadOnly Property RestrictPowerUser() As Integer()
        Get
            RestrictPowerUser = mRestrictPowerUser
        End Get
    End Property
    ' パワーユーザーの制限状況（インデックス）
    Public ReadOnly Property RestrictPowerUserIndex() As Integer()
        Get
            RestrictPowerUserIndex = mRestrictPowerUserIndex
        End Get
    End Property
    ' マスタの制限状況
    Public ReadOnly Property RestrictMaster() As Boolean()
        Get
            RestrictMaster = mRestrictMaster
        End Get
    End Property
    ' マスタの制限状況（インデックス）
    Public ReadOnly Property RestrictMasterIndex() As Integer()
        Get
            RestrictMasterIndex = mRestrictMasterIndex
        End Get
    End Property
    ' 帳票の制限状況
    Public ReadOnly Property RestrictPrint() As Integer()
        Get
            RestrictPrint = mRestrictPrint
        End Get
    End Property
    ''' <summary>
    ''' Text of the query used by the last successful database login, kept for callers that need to
    ''' repeat or show it.
    ''' </summary>
    Public ReadOnly Property SqlLogin() As String
        Get
            SqlLogin = mSqlLogin
        End Get
    End Property

    ''' <summary>
    ''' Verifies credentials without changing any field of this object. Fixed accounts pass without
    ''' a database or a level test. Other IDs are looked up through the user and group join and pass
    ''' only if the ID matches exactly, the password matches, and the group level is at least
    ''' intLevel. An unknown ID or a wrong password returns False, while database failures are
    ''' thrown.
    ''' </summary>
    Public Function CheckUser( _
            ByRef strUserID As String, _
            ByRef strPassword As String, _
            ByRef dbOperate As Database, _
            ByRef intLevel As Integer _
    ) As Boolean

        Dim strMessage As String

        ' Both arguments must not be Nothing, because Equals is called on them. The fixed accounts
        ' are tested first, so they bypass the intLevel requirement and pass any requested level.
        If strUserID.Equals(FIX_USER_00_ID) And strPassword.Equals(FIX_USER_00_PASSWORD) Then
            CheckUser = True
            Exit Function
        End If
        If strUserID.Equals(FIX_USER_01_ID) And strPassword.Equals(FIX_USER_01_PASSWORD) Then
            CheckUser = True
            Exit Function
        End If
        If strUserID.Equals(FIX_USER_SEARCH_ONLY_ID) And strPassword.Equals(FIX_USER_SEARCH_ONLY_PASSWORD) Then
            CheckUser = True
            Exit Function
        End If

        ' Unlike Login, CheckUser never opens a connection itself, so the caller must already have
        ' created one.
        If dbOperate Is Nothing Then
            strMessage = "データベース接続用クラスが準備されていません。"
            Throw New ExceptionCommon(strMessage)
        End If

        If dbOperate.IsCreated = False Then
            strMessage = "データベース接続が行われていません。"
            Throw New ExceptionCommon(strMessage)
        End If

        Dim ex As MessageDialogErrorException = Nothing
        Dim bolReturn As Boolean = True
        Dim strSql As String
        ' The ID is embedded as a literal with each single quote doubled, so an ID such as a'b
        ' becomes 'a''b' and stays one string value.
        strSql = "SELECT u.[ID],u.[パスワード],g.[レベル] FROM [ユーザー情報] u INNER JOIN [グループ情報] g ON u.[グループ]=g.[グループ]"
        strSql &= " WHERE u.[ID]='" & strUserID.Replace("'", "''") & "';"
        Dim dt As DataTable = Nothing
        Try
            dt = dbOperate.GetDataTable(strSql, Nothing)
            Dim i As Integer = -1
            ' Each returned row is re-checked with ordinal String.Equals, and the first exact
            ' match is used. A row the WHERE clause matched under a looser comparison is therefore
            ' treated as no match.
            For n As Integer = 0 To dt.Rows.Count - 1
                If DirectCast(dt.Rows(n)("ID"), String).Equals(strUserID) Then
                    i = n
                    Exit For
                End If
            Next
            If i < 0 Then
                bolReturn = False
            ElseIf DirectCast(dt.Rows(i)("パスワード"), String).Equals(strPassword) = False Then
                bolReturn = False
            Else
                ' The level is converted to Byte, so a stored value outside 0 to 255 makes CType
                ' throw, and that error is re-raised as ExceptionDbSelect. For example, group
                ' level 50 against intLevel 90 gives False.
                Dim pLevel As Byte = CType(dt.Rows(i)("レベル"), Byte)
                bolReturn = pLevel >= intLevel
            End If
        Catch e1 As MessageDialogErrorException
            ex = e1
            bolReturn = False
        Catch e1 As Exception
            strMessage = e1.Message
            ex = New ExceptionDbSelect(strMessage, e1)
            bolReturn = False
        End Try
        If dt IsNot Nothing Then
            dt.Dispose()
            dt = Nothing
        End If
        If ex IsNot Nothing Then
            Throw ex
        End If

        Return bolReturn

    End Function

    ' 管理者？
    Public Function IsAdministrator() As Boolean
        ' True only for level 255 or above. Every fixed-account login reaches this level.
        IsAdministrator = mLevel >= LEVEL_ADMINISTRATOR
    End Function

    '**********************************
    ' 実行可能かどうか
    '**********************************
    Public Function IsEnabled(ByRef intTargetIndex As Integer) As Boolean
        ' Checks a content number with the function argument set to ALL.
        Return IsEnabled(intTargetIndex, UserAccountFunction.ALL)
    End Function

    ''' <summary>
    ''' Select Case takes the first band whose threshold the index reaches, so the order from
    ''' highest threshold down decides the band. For example, 612 is a master content, 450 is a
    ''' power-user content, and a negative index matches no case and returns False.
    ''' </summary>
    Public Function IsEnabled(ByRef intTargetIndex As Integer, ByRef enmFunction As UserAccountFunction) As Boolean

        Dim bolReturn As Boolean = False

        Select Case intTargetIndex
            ' The user must pass IsMaster or IsReader, and then the stored entry replaces the
            ' result. A number absent from mRestrictMasterIndex, such as 604, keeps True for a
            ' user who passed the level gate.
            Case Is >= CONTENTS_INDEX_MASTER
                '******************************
                ' マスタ指定
                '******************************
                bolReturn = IsMaster() OrElse IsReader()
                If bolReturn = True Then
                    For n As Integer = 0 To mRestrictMaster.Length - 1
                        If mRestrictMasterIndex(n) = intTargetIndex Then
                            bolReturn = mRestrictMaster(n)
                            Exit For
                        End If
                    Next
                End If

            ' In this band a content number absent from the table returns False, because
            ' getRestrictContentsFunction starts from False. This differs from the master band.
            Case Is >= CONTENTS_INDEX_POWERUSER
                '******************************
                ' パワーユーザー
                '******************************
                bolReturn = IsPowerUser() OrElse IsReader()
                If bolReturn = True Then
                    bolReturn = getRestrictContentsFunction(intTargetIndex, enmFunction, mRestrictPowerUserIndex, mRestrictPowerUser)
                End If

            ' IsGuestUser covers every non-negative level except 20, and IsReader covers 20, so
            ' any non-negative level passes this gate and the table alone decides.
            Case Is >= CONTENTS_INDEX_GUESTUSER
                '******************************
                ' ゲストのコンテンツ指定
                '******************************
                bolReturn = IsGuestUser() OrElse IsReader()
                If bolReturn = True Then
                    bolReturn = getRestrictContentsFunction(intTargetIndex, enmFunction, mRestrictGuestUserIndex, mRestrictGuestUser)
                End If

            ' Numbers 0 to 99 have no table and depend only on master level or above.
            Case Is >= 0
                ' メニューまたは未定義なコンテンツ
                bolReturn = IsMaster()

        End Select

        Return bolReturn

    End Function

    '**********************************
    ' 固定ユーザーIDと一致しているか
    '**********************************
    Public Function IsFixUserID(ByRef strUserID As String) As Boolean

        IsFixUserID = False
        ' Both sides are narrowed from full-width to half-width, trimmed and upper-cased before
        ' comparison. A full-width or lower-case spelling of a fixed ID therefore matches here,
        ' even though Login compares IDs exactly.
        Dim strTarget As String = StrConv(strUserID, VbStrConv.Narrow).Trim.ToUpper
        If FIX_USER_ID Is Nothing Then Exit Function
        For n As Integer = 0 To FIX_USER_ID.Length - 1
            ' The result is overwritten on each pass, but the loop exits on the first True, so the
            ' function returns True if any fixed ID matches.
            IsFixUserID = strTarget.Equals(StrConv(FIX_USER_ID(n), VbStrConv.Narrow).Trim.ToUpper)
            If IsFixUserID Then Exit For
        Next

    End Function

    '*************************************
    ' 固定グループと一致しているか
    '*************************************
    Public Function IsFixGroup(ByRef strGroup As String) As Boolean

        ' Applies the same narrow, trim and upper-case normalization as IsFixUserID, against
        ' FIX_GROUP_ID.
        Return StrConv(strGroup, VbStrConv.Narrow).Trim.ToUpper.Equals(StrConv(FIX_GROUP_ID, VbStrConv.Narrow).Trim.ToUpper)

    End Function

    '*************************************
    ' レベルチェック
    '*************************************
    Public Function IsLevelReader(Optional ByVal pLevel As Boolean = False) As Boolean

        ' True only when the level is exactly LEVEL_READER.
        IsLevelReader = mLevel = LEVEL_READER

    End Function
    Public Function IsReader() As Boolean

        ' True for level 20 or above except exactly 50; the test against 0 can never fail once the
        ' level is at least 20. For example, levels 20, 60, 90 and 255 give True, and 50 gives
        ' False.
        IsReader = (mLevel >= LEVEL_READER) AndAlso (mLevel <> LEVEL_POWERUSER) AndAlso (mLevel <> LEVEL_GUESTUSER)

    End Function
    Public Function IsGuestUser() As Boolean

        ' True for every non-negative level except exactly 20, so power users, masters and
        ' administrators also count here.
        IsGuestUser = (mLevel >= LEVEL_GUESTUSER) AndAlso Not (mLevel = LEVEL_READER)

    End Function
    Public Function IsMaster() As Boolean

        ' Level 90 or above, which includes administrators.
        IsMaster = mLevel >= LEVEL_MASTER

    End Function
    Public Function IsPowerUser() As Boolean

        ' Level 50 or above, which includes masters and administrators.
        IsPowerUser = mLevel >= LEVEL_POWERUSER

    End Function

    ' 検索オンリーユーザー？
    Public Function IsSearchOnly() As Boolean
        ' 固定値で判断
        IsSearchOnly = mUserID.Equals(FIX_USER_SEARCH_ONLY_ID)
    End Function

    ' 自動受付対象になるユーザーか？
    Public Function IsAutoAccept() As Boolean
        ' 固定値で判断
        IsAutoAccept = mUserID.Equals(FIX_USER_01_ID)
    End Function

    '**********************************
    ' ログイン処理
    '**********************************
    Public Sub Login(ByRef strUserID As String, ByRef strPassword As String, ByRef dbOperate As Database, ByRef bolPasswordCheck As Boolean)

        ' State is cleared first, so any failure below leaves the account logged out instead of
        ' keeping the previous user's data.
        Logout()

        Dim exDb As MessageDialogErrorException = Nothing
        Dim strMessage As String

        Dim n As Integer
        ' Fixed IDs are compared exactly and checked before the database. A matching ID with the
        ' wrong password throws at once. bolPasswordCheck is not consulted here, so fixed accounts
        ' always need their password.
        For n = 0 To FIX_USER_ID.Length - 1
            If strUserID.Equals(FIX_USER_ID(n)) = True Then
                If strPassword.Equals(FIX_USER_PASSWORD(n)) = True Then
                    mUserID = FIX_USER_ID(n)
                    mUserPersonalCode = FIX_USER_PERSONAL_CODE
                    mUserPersonalName = FIX_USER_PERSONAL_NAME
                    mUserOrganizationCode = FIX_USER_ORGANIZATION_CODE
                    mUserOrganizationName = FIX_USER_ORGANIZATION_NAME
                    mUserPostCode = FIX_USER_POST_CODE
                    mUserPostName = FIX_USER_POST_NAME
                    mGroupID = FIX_GROUP_ID
                    ' A fixed account gets administrator level and no data row, so every table
                    ' takes its level default. At level 255 that default is allow for all entries,
                    ' and mSqlLogin stays empty.
                    mLevel = LEVEL_ADMINISTRATOR
                    setRestrictValues(mLevel, Nothing)
                Else
                    strMessage = "パスワードが違います。"
                    Throw New ExceptionCommon(strMessage)
                End If
                Exit Sub
            End If
        Next

        ' Without a database object, only fixed accounts can be resolved, so any other ID is
        ' reported as unregistered.
        If dbOperate Is Nothing Then
            strMessage = "指定されたユーザーIDは登録されていません。"
            Throw New ExceptionCommon(strMessage)
        End If
        ' bolCreated records whether the caller already had a connection. Login opens one only
        ' when needed and destroys it at the end only in that case, leaving a connection the
        ' caller owns open.
        Dim bolCreated As Boolean = dbOperate.IsCreated
        If bolCreated = False Then
            Try
                ' ExceptionDbConnect is re-thrown unchanged. At this point no table exists yet and
                ' state is already cleared.
                dbOperate.CreatConnection(-1)
            Catch ex As ExceptionDbConnect
                Throw
            End Try
        End If

        Dim strSql As String
        ' g.* brings in the group's レベル and グループ values and every R permission column that
        ' setRestrictValues reads by name. A group table lacking one of those columns makes the
        ' indexer throw, and the error surfaces as ExceptionDbSelect.
        strSql = "SELECT u.[ID],u.[パスワード],u.[担当者コード],u.[担当者名],u.[組織コード],u.[組織名],u.[役職コード],u.[役職名],g.*" & _
          " FROM [ユーザー情報] u INNER JOIN [グループ情報] g ON u.[グループ]=g.[グループ]"
        strSql &= " WHERE u.[ID]='" & strUserID.Replace("'", "''") & "';"
        Dim dt As DataTable = Nothing
        Try
            dt = dbOperate.GetDataTable(strSql, Nothing)
            Dim i As Integer = -1
            ' Applies the same exact ordinal re-check of the ID as CheckUser.
            For n = 0 To dt.Rows.Count - 1
                If DirectCast(dt.Rows(n)("ID"), String).Equals(strUserID) Then
                    i = n
                    Exit For
                End If
            Next
            If i < 0 Then
                strMessage = "指定されたユーザーIDは登録されていません。"
                exDb = New ExceptionCommon(strMessage)
            ElseIf bolPasswordCheck = True And DirectCast(dt.Rows(i)("パスワード"), String).Equals(strPassword) = False Then
                strMessage = "パスワードが違います。"
                exDb = New ExceptionCommon(strMessage)
            Else
                ' Nullable text columns pass through getDBString, which turns DBNull into an empty
                ' string. グループ is cast directly, and レベル is converted to Integer without the Byte
                ' range limit that CheckUser applies.
                mUserID = strUserID
                mUserPersonalCode = getDBString(dt.Rows(i)("担当者コード"))
                mUserPersonalName = getDBString(dt.Rows(i)("担当者名"))
                mUserOrganizationCode = getDBString(dt.Rows(i)("組織コード"))
                mUserOrganizationName = getDBString(dt.Rows(i)("組織名"))
                mUserPostCode = getDBString(dt.Rows(i)("役職コード"))
                mUserPostName = getDBString(dt.Rows(i)("役職名"))
                mGroupID = DirectCast(dt.Rows(i)("グループ"), String)
                mLevel = CType(dt.Rows(i)("レベル"), Integer)
                setRestrictValues(mLevel, dt.Rows(i))
                ' The query text is recorded only after all fields and permissions have been set.
                mSqlLogin = strSql
            End If
        Catch ex1 As MessageDialogErrorException
            exDb = ex1
        Catch ex2 As Exception
            strMessage = ex2.Message
            exDb = New ExceptionDbSelect(strMessage, ex2)
        End Try
        ' Logout runs again on error, because setRestrictValues may have thrown after some fields
        ' were already filled. The table is then disposed and a connection Login opened is
        ' destroyed before the held exception is thrown, so cleanup happens on failure too.
        If exDb IsNot Nothing Then
            Logout()
        End If
        If dt IsNot Nothing Then
            dt.Dispose()
            dt = Nothing
        End If
        If bolCreated = False Then dbOperate.DestroyConnection()
        If exDb IsNot Nothing Then Throw exDb

    End Sub

    '**********************************
    ' ログアウト処理
    '**********************************
    Public Sub Logout()

        ' Clears identity and zeroes the existing permission arrays without reallocating them.
        clearValues()

    End Sub

    ' グループの表コントロール用のフィールド名称を取得
    Public Function getGroupTableControlFieldNames() As String()

        ' Returns the group-table column names that setRestrictValues reads by name, as a new
        ' array on each call.
        Return New String() { _
            "R期日前受付", "R期日前代理登録", "R期日前入場券再発行", "R期日前返票", "R期日前投票状況", "R期日前日別集計総括表", _
            "R当日投票受付", "R当日代理登録", "R当日入場券再発行", "R当日返票", _
            "R入場券返戻", "R入場券返戻世帯", "R入場券返戻一括", _
            "R不在受付", "R不在交付滞在地", "R不在交付施設", "R不在交付施設一括", "R不在交付郵便", "R不在交付船員（登録地）", "R不在交付船員（指定港）", "R不在交付国外", _
            "R不在一般受理", "R不在受理施設一括", "R不在受理船員（指定港）", "R不在受理船員（洋上）", "R不在受理南極", "R不在返票", _
            "R情報修正", _
            "Rマスタ登録", _
            "Rホスト連携", _
            "Rサーバー管理", _
            "R帳票", _
            "Rバーコード設計", "Rラベル設計", _
            "Rメッセージ設定", _
            "R受付画面制御", _
            "Rアカウント設定", _
            "R動作区分", _
            "R詳細設定", _
            "R端末情報登録", _
            "R不在交付特例郵便", _
            "Rメモ", _
            "R不在交付滞在地一括" _
        }

    End Function

    Public Function getGroupTableControlFieldDefaultValue(ByRef strFieldName As String) As String
        ' Every field gets the same default, RESTRICT_ALL as text ("1"), regardless of
        ' strFieldName.
        Return RESTRICT_ALL.ToString
    End Function

    '**********************************
    ' クラス内変数値クリア
    '**********************************
    Private Sub clearValues()

        ' Resets identity fields to empty strings rather than Nothing, so Equals can still be
        ' called on mUserID after Logout.
        mUserID = String.Empty                                      ' ユーザーID
        mUserPersonalCode = String.Empty                            ' 担当者コード
        mUserPersonalName = String.Empty                            ' 担当者名
        mUserOrganizationCode = String.Empty                        ' 組織コード
        mUserOrganizationName = String.Empty                        ' 組織名
        mUserPostCode = String.Empty                                ' 役職コード
        mUserPostName = String.Empty                                ' 役職名
        mGroupID = String.Empty                                     ' グループID
        mLevel = LEVEL_GUESTUSER                                    ' レベル

        ' Index tables are built only on the first call, while the arrays are still Nothing. Each
        ' value array is sized from its index table, which keeps element n parallel. The guest
        ' numbers are 100 to 105, 200 to 203 and 300 to 302.
        If mRestrictGuestUser Is Nothing Then
            mRestrictGuestUserIndex = {CONTENTS_INDEX_GUESTUSER, CONTENTS_INDEX_GUESTUSER + 1, CONTENTS_INDEX_GUESTUSER + 2, CONTENTS_INDEX_GUESTUSER + 3, CONTENTS_INDEX_GUESTUSER + 4, CONTENTS_INDEX_GUESTUSER + 5, _
                                       CONTENTS_INDEX_GUESTUSER + 100, CONTENTS_INDEX_GUESTUSER + 101, CONTENTS_INDEX_GUESTUSER + 102, CONTENTS_INDEX_GUESTUSER + 103, _
                                       CONTENTS_INDEX_GUESTUSER + 200, CONTENTS_INDEX_GUESTUSER + 201, CONTENTS_INDEX_GUESTUSER + 202}
            ReDim mRestrictGuestUser(mRestrictGuestUserIndex.Length - 1)                 ' ゲストユーザーの制限情報
        End If
        For n As Integer = 0 To mRestrictGuestUser.Length - 1
            mRestrictGuestUser(n) = RESTRICT_NONE
        Next

        If mRestrictPowerUser Is Nothing Then
            ' This table is not in ascending order, for example 418 follows 410 and 417 comes
            ' last. Lookups and setRestrictValues both match on the stored number, not on the
            ' position, so the order does not change any result.
            mRestrictPowerUserIndex = {CONTENTS_INDEX_POWERUSER, CONTENTS_INDEX_POWERUSER + 10, CONTENTS_INDEX_POWERUSER + 18, CONTENTS_INDEX_POWERUSER + 11, CONTENTS_INDEX_POWERUSER + 12, CONTENTS_INDEX_POWERUSER + 13, CONTENTS_INDEX_POWERUSER + 14, CONTENTS_INDEX_POWERUSER + 15, CONTENTS_INDEX_POWERUSER + 16, CONTENTS_INDEX_POWERUSER + 20, CONTENTS_INDEX_POWERUSER + 21, CONTENTS_INDEX_POWERUSER + 22, CONTENTS_INDEX_POWERUSER + 23, CONTENTS_INDEX_POWERUSER + 24, CONTENTS_INDEX_POWERUSER + 30, CONTENTS_INDEX_POWERUSER + 17}
            ReDim mRestrictPowerUser(mRestrictPowerUserIndex.Length - 1)                 ' パワーユーザーの制限情報
        End If
        For n As Integer = 0 To mRestrictPowerUser.Length - 1
            mRestrictPowerUser(n) = RESTRICT_NONE
        Next

        If mRestrictMaster Is Nothing Then
            ' The master numbers are 600 to 603, 610 to 613, 620 to 624, 630 to 633, 700 to 707
            ' and 800.
            mRestrictMasterIndex = {CONTENTS_INDEX_MASTER, CONTENTS_INDEX_MASTER + 1, CONTENTS_INDEX_MASTER + 2, CONTENTS_INDEX_MASTER + 3, _
                                     CONTENTS_INDEX_MASTER + 10, CONTENTS_INDEX_MASTER + 11, CONTENTS_INDEX_MASTER + 12, CONTENTS_INDEX_MASTER + 13, _
                                     CONTENTS_INDEX_MASTER + 20, CONTENTS_INDEX_MASTER + 21, CONTENTS_INDEX_MASTER + 22, CONTENTS_INDEX_MASTER + 23, CONTENTS_INDEX_MASTER + 24, _
                                     CONTENTS_INDEX_MASTER + 30, CONTENTS_INDEX_MASTER + 31, CONTENTS_INDEX_MASTER + 32, CONTENTS_INDEX_MASTER + 33, _
                                     CONTENTS_INDEX_MASTER + 100, CONTENTS_INDEX_MASTER + 101, CONTENTS_INDEX_MASTER + 102, CONTENTS_INDEX_MASTER + 103, CONTENTS_INDEX_MASTER + 104, CONTENTS_INDEX_MASTER + 105, CONTENTS_INDEX_MASTER + 106, _
                                     CONTENTS_INDEX_MASTER + 107, CONTENTS_INDEX_MASTER + 200}
            ReDim mRestrictMaster(mRestrictMasterIndex.Length - 1)                      ' マスタの制限情報
        End If
        For n As Integer = 0 To mRestrictMaster.Length - 1
            ' False denies every master entry until setRestrictValues runs.
            mRestrictMaster(n) = False
        Next

        ' The print table has a single element.
        If mRestrictPrint Is Nothing Then ReDim mRestrictPrint(0)                       ' 帳票の制限情報
        For n As Integer = 0 To mRestrictPrint.Length - 1
            mRestrictPrint(n) = RESTRICT_NONE
        Next

        mSqlLogin = String.Empty                                    ' ログインに使用したＳＱＬ

    End Sub

    Private Function getAbsenteeRestrictBit(ByRef intValue As Integer) As Integer

        ' Both branches return intValue, so the column value passes through unchanged.
        If intValue = 0 Or intValue = 1 Then
            Return intValue
        Else
            Return intValue
        End If

    End Function

    Private Function getDBString(ByRef objValue As Object) As String

        ' DBNull becomes an empty string. Any other non-string value makes DirectCast throw
        ' InvalidCastException.
        If IsDBNull(objValue) Then
            Return String.Empty
        Else
            Return DirectCast(objValue, String)
        End If

    End Function

    '*******************************************
    ' 制限コンテンツの権限情報取得
    '*******************************************
    Private Function getRestrictContentsFunction(ByRef intContentIndex As Integer, ByRef enmFunction As UserAccountFunction, ByRef intIndexs As Integer(), ByRef intValues As Integer()) As Boolean

        ' インデックスの並び順は同じ

        Dim bolReturn As Boolean = False

        ' The loop runs over intValues but indexes intIndexs with the same n, so both arrays must
        ' be the same length and parallel. The first entry whose number matches decides the
        ' result.
        For n As Integer = 0 To intValues.Length - 1
            If intIndexs(n) = intContentIndex Then
                ' Only codes 0 and 1 are recognized. Any other stored value, such as 2, and any
                ' number absent from the table give False.
                Select Case intValues(n)
                    Case RESTRICT_NONE
                        bolReturn = False
                    Case RESTRICT_ALL
                        bolReturn = True
                End Select
                Exit For
            End If
        Next

        Return bolReturn

    End Function


    '*******************************************
    ' 制限値（＝権限）設定
    '   DBから取り出したDataRowを使用する
    '*******************************************
    Private Sub setRestrictValues(ByRef intLevel As Integer, ByRef datRow As DataRow)

        ' Each table first takes a default from the level. Only when that default allows access
        ' and a row is present is each entry overwritten from its column. A column can therefore
        ' narrow a user's access but cannot grant more than the level default.
        Dim byInit As Byte
        ' Any non-negative level gets allow as the guest default; only a negative level gets deny.
        If intLevel < LEVEL_GUESTUSER Then
            byInit = RESTRICT_NONE
        Else
            byInit = RESTRICT_ALL
        End If
        Dim bolInit As Boolean

        ' ゲストユーザーの制限情報
        For n As Integer = 0 To mRestrictGuestUser.Length - 1
            mRestrictGuestUser(n) = byInit
            If byInit = RESTRICT_ALL And datRow IsNot Nothing Then
                ' 初期値が制限なしの時のみ制御
                Select Case mRestrictGuestUserIndex(n)
                    Case CONTENTS_INDEX_GUESTUSER
                        ' The stored value is the column as an Integer, and IsEnabled later treats
                        ' only 0 and 1 as meaningful.
                        mRestrictGuestUser(n) = CType(datRow("R期日前受付"), Integer)
                    Case CONTENTS_INDEX_GUESTUSER + 1
                        mRestrictGuestUser(n) = CType(datRow("R期日前代理登録"), Integer)
                    Case CONTENTS_INDEX_GUESTUSER + 2
                        mRestrictGuestUser(n) = CType(datRow("R期日前入場券再発行"), Integer)
                    Case CONTENTS_INDEX_GUESTUSER + 3
                        mRestrictGuestUser(n) = CType(datRow("R期日前返票"), Integer)
                    Case CONTENTS_INDEX_GUESTUSER + 4
                        mRestrictGuestUser(n) = CType(datRow("R期日前投票状況"), Integer)
                    Case CONTENTS_INDEX_GUESTUSER + 5
                        mRestrictGuestUser(n) = CType(datRow("R期日前日別集計総括表"), Integer)

                    Case CONTENTS_INDEX_GUESTUSER + 100
                        mRestrictGuestUser(n) = CType(datRow("R当日投票受付"), Integer)
                    Case CONTENTS_INDEX_GUESTUSER + 101
                        mRestrictGuestUser(n) = CType(datRow("R当日代理登録"), Integer)
                    Case CONTENTS_INDEX_GUESTUSER + 102
                        mRestrictGuestUser(n) = CType(datRow("R当日入場券再発行"), Integer)
                    Case CONTENTS_INDEX_GUESTUSER + 103
                        mRestrictGuestUser(n) = CType(datRow("R当日返票"), Integer)

                    Case CONTENTS_INDEX_GUESTUSER + 200
                        mRestrictGuestUser(n) = CType(datRow("R入場券返戻"), Integer)
                    Case CONTENTS_INDEX_GUESTUSER + 201
                        mRestrictGuestUser(n) = CType(datRow("R入場券返戻世帯"), Integer)
                    Case CONTENTS_INDEX_GUESTUSER + 202
                        mRestrictGuestUser(n) = CType(datRow("R入場券返戻一括"), Integer)

                End Select
            End If
        Next

        ' The power-user default is allow for level 50 and above or exactly 20. For example, level
        ' 20 gives allow, while levels 10 and 30 give deny.
        If intLevel < LEVEL_POWERUSER AndAlso Not (intLevel = LEVEL_READER) Then
            byInit = RESTRICT_NONE
        Else
            byInit = RESTRICT_ALL
        End If

        ' パワーユーザーの制限情報
        For n As Integer = 0 To mRestrictPowerUser.Length - 1
            mRestrictPowerUser(n) = byInit
            If byInit = RESTRICT_ALL And datRow IsNot Nothing Then
                ' 初期値が制限なしの時のみ制御
                Select Case mRestrictPowerUserIndex(n)
                    Case CONTENTS_INDEX_POWERUSER
                        mRestrictPowerUser(n) = CType(datRow("R不在受付"), Integer)
                    Case CONTENTS_INDEX_POWERUSER + 10
                        ' Absentee columns are routed through getAbsenteeRestrictBit, unlike R不在受付
                        ' and R不在返票.
                        mRestrictPowerUser(n) = getAbsenteeRestrictBit(CType(datRow("R不在交付滞在地"), Integer))
                    Case CONTENTS_INDEX_POWERUSER + 18
                        mRestrictPowerUser(n) = getAbsenteeRestrictBit(CType(datRow("R不在交付滞在地一括"), Integer))
                    Case CONTENTS_INDEX_POWERUSER + 11
                        mRestrictPowerUser(n) = getAbsenteeRestrictBit(CType(datRow("R不在交付施設"), Integer))
                    Case CONTENTS_INDEX_POWERUSER + 12
                        mRestrictPowerUser(n) = getAbsenteeRestrictBit(CType(datRow("R不在交付施設一括"), Integer))
                    Case CONTENTS_INDEX_POWERUSER + 13
                        mRestrictPowerUser(n) = getAbsenteeRestrictBit(CType(datRow("R不在交付郵便"), Integer))
                    Case CONTENTS_INDEX_POWERUSER + 17
                        mRestrictPowerUser(n) = getAbsenteeRestrictBit(CType(datRow("R不在交付特例郵便"), Integer))
                    Case CONTENTS_INDEX_POWERUSER + 14
                        mRestrictPowerUser(n) = getAbsenteeRestrictBit(CType(datRow("R不在交付船員（登録地）"), Integer))
                    Case CONTENTS_INDEX_POWERUSER + 15
                        mRestrictPowerUser(n) = getAbsenteeRestrictBit(CType(datRow("R不在交付船員（指定港）"), Integer))
                    Case CONTENTS_INDEX_POWERUSER + 16
                        mRestrictPowerUser(n) = getAbsenteeRestrictBit(CType(datRow("R不在交付国外"), Integer))

                    Case CONTENTS_INDEX_POWERUSER + 20
                        mRestrictPowerUser(n) = getAbsenteeRestrictBit(CType(datRow("R不在一般受理"), Integer))
                    Case CONTENTS_INDEX_POWERUSER + 21
                        mRestrictPowerUser(n) = getAbsenteeRestrictBit(CType(datRow("R不在受理施設一括"), Integer))
                    Case CONTENTS_INDEX_POWERUSER + 22
                        mRestrictPowerUser(n) = getAbsenteeRestrictBit(CType(datRow("R不在受理船員（指定港）"), Integer))
                    Case CONTENTS_INDEX_POWERUSER + 23
                        mRestrictPowerUser(n) = getAbsenteeRestrictBit(CType(datRow("R不在受理船員（洋上）"), Integer))
                    Case CONTENTS_INDEX_POWERUSER + 24
                        mRestrictPowerUser(n) = getAbsenteeRestrictBit(CType(datRow("R不在受理南極"), Integer))
                    Case CONTENTS_INDEX_POWERUSER + 30
                        mRestrictPowerUser(n) = CType(datRow("R不在返票"), Integer)

                End Select
            End If
        Next

        ' The flag is also recomputed inside the loop, because the reader case below changes it
        ' for some entries only.
        bolInit = intLevel >= LEVEL_MASTER

        ' マスタの制限情報
        For n As Integer = 0 To mRestrictMaster.Length - 1
            bolInit = intLevel >= LEVEL_MASTER
            ' For level 20, which is below master, entries 600 to 603 and 610 to 613 default to
            ' True so they read their columns. Every other master entry stays False for readers.
            If intLevel = LEVEL_READER Then
                Select Case mRestrictMasterIndex(n)
                    Case CONTENTS_INDEX_MASTER, _
                         CONTENTS_INDEX_MASTER + 1, _
                         CONTENTS_INDEX_MASTER + 2, _
                         CONTENTS_INDEX_MASTER + 3

                        ' 表示系のみデフォルト有効
                        bolInit = True

                    Case CONTENTS_INDEX_MASTER + 10, _
                        CONTENTS_INDEX_MASTER + 11, _
                        CONTENTS_INDEX_MASTER + 12, _
                        CONTENTS_INDEX_MASTER + 13

                        ' マスタ登録
                        bolInit = True
                End Select
            End If
            mRestrictMaster(n) = bolInit
            If bolInit And datRow IsNot Nothing Then
                ' 初期値が制限なしの時のみ制御
                Select Case mRestrictMasterIndex(n)
                    Case CONTENTS_INDEX_MASTER
                        ' R情報修正 is a bit set in which 600, 601, 602 and 603 test bits 2, 4, 8 and
                        ' 16. For example, a value of 6 gives True, True, False, False.
                        mRestrictMaster(n) = ((CType(datRow("R情報修正"), Integer) And RESTRICT_SEARCH) = RESTRICT_SEARCH)
                    Case CONTENTS_INDEX_MASTER + 1
                        mRestrictMaster(n) = ((CType(datRow("R情報修正"), Integer) And RESTRICT_ACCEPT) = RESTRICT_ACCEPT)
                    Case CONTENTS_INDEX_MASTER + 2
                        mRestrictMaster(n) = ((CType(datRow("R情報修正"), Integer) And RESTRICT_CANCEL) = RESTRICT_CANCEL)
                    Case CONTENTS_INDEX_MASTER + 3
                        mRestrictMaster(n) = ((CType(datRow("R情報修正"), Integer) And 16) = 16)

                    Case CONTENTS_INDEX_MASTER + 4
                    Case CONTENTS_INDEX_MASTER + 5
                    Case CONTENTS_INDEX_MASTER + 6
                    Case CONTENTS_INDEX_MASTER + 7
                    Case CONTENTS_INDEX_MASTER + 8
                    Case CONTENTS_INDEX_MASTER + 9

                    Case CONTENTS_INDEX_MASTER + 10
                        ' Rマスタ登録 uses the same bit layout for 610 to 613.
                        mRestrictMaster(n) = ((CType(datRow("Rマスタ登録"), Integer) And RESTRICT_SEARCH) = RESTRICT_SEARCH)
                    Case CONTENTS_INDEX_MASTER + 11
                        mRestrictMaster(n) = ((CType(datRow("Rマスタ登録"), Integer) And RESTRICT_ACCEPT) = RESTRICT_ACCEPT)
                    Case CONTENTS_INDEX_MASTER + 12
                        mRestrictMaster(n) = ((CType(datRow("Rマスタ登録"), Integer) And RESTRICT_CANCEL) = RESTRICT_CANCEL)
                    Case CONTENTS_INDEX_MASTER + 13
                        mRestrictMaster(n) = ((CType(datRow("Rマスタ登録"), Integer) And 16) = 16)

                    Case CONTENTS_INDEX_MASTER + 14
                    Case CONTENTS_INDEX_MASTER + 15
                    Case CONTENTS_INDEX_MASTER + 16
                    Case CONTENTS_INDEX_MASTER + 17
                    Case CONTENTS_INDEX_MASTER + 18
                    Case CONTENTS_INDEX_MASTER + 19

                    Case CONTENTS_INDEX_MASTER + 20
                        ' Rホスト連携 uses the same layout for 620 to 623, with bit 32 added for 624.
                        mRestrictMaster(n) = ((CType(datRow("Rホスト連携"), Integer) And RESTRICT_SEARCH) = RESTRICT_SEARCH)
                    Case CONTENTS_INDEX_MASTER + 21
                        mRestrictMaster(n) = ((CType(datRow("Rホスト連携"), Integer) And RESTRICT_ACCEPT) = RESTRICT_ACCEPT)
                    Case CONTENTS_INDEX_MASTER + 22
                        mRestrictMaster(n) = ((CType(datRow("Rホスト連携"), Integer) And RESTRICT_CANCEL) = RESTRICT_CANCEL)
                    Case CONTENTS_INDEX_MASTER + 23
                        mRestrictMaster(n) = ((CType(datRow("Rホスト連携"), Integer) And 16) = 16)
                    Case CONTENTS_INDEX_MASTER + 24
                        mRestrictMaster(n) = ((CType(datRow("Rホスト連携"), Integer) And 32) = 32)

                    Case CONTENTS_INDEX_MASTER + 30
                        ' Rサーバー管理 uses the same bit layout for 630 to 633.
                        mRestrictMaster(n) = ((CType(datRow("Rサーバー管理"), Integer) And RESTRICT_SEARCH) = RESTRICT_SEARCH)
                    Case CONTENTS_INDEX_MASTER + 31
                        mRestrictMaster(n) = ((CType(datRow("Rサーバー管理"), Integer) And RESTRICT_ACCEPT) = RESTRICT_ACCEPT)
                    Case CONTENTS_INDEX_MASTER + 32
                        mRestrictMaster(n) = ((CType(datRow("Rサーバー管理"), Integer) And RESTRICT_CANCEL) = RESTRICT_CANCEL)
                    Case CONTENTS_INDEX_MASTER + 33
                        mRestrictMaster(n) = ((CType(datRow("Rサーバー管理"), Integer) And 16) = 16)

                    Case CONTENTS_INDEX_MASTER + 100
                        ' From here on, each column is converted whole to Boolean with CType, so a
                        ' numeric column grants access for any nonzero value.
                        mRestrictMaster(n) = CType(datRow("Rバーコード設計"), Boolean)
                    Case CONTENTS_INDEX_MASTER + 101
                        mRestrictMaster(n) = CType(datRow("Rラベル設計"), Boolean)

                    Case CONTENTS_INDEX_MASTER + 102
                        mRestrictMaster(n) = CType(datRow("Rメッセージ設定"), Boolean)

                    Case CONTENTS_INDEX_MASTER + 103
                        mRestrictMaster(n) = CType(datRow("R受付画面制御"), Boolean)

                    Case CONTENTS_INDEX_MASTER + 104
                        mRestrictMaster(n) = CType(datRow("Rアカウント設定"), Boolean)

                    Case CONTENTS_INDEX_MASTER + 105
                        mRestrictMaster(n) = CType(datRow("R動作区分"), Boolean)

                    Case CONTENTS_INDEX_MASTER + 106
                        mRestrictMaster(n) = CType(datRow("R詳細設定"), Boolean)

                    Case CONTENTS_INDEX_MASTER + 107
                        mRestrictMaster(n) = CType(datRow("R端末情報登録"), Boolean)

                    Case CONTENTS_INDEX_MASTER + 200
                        mRestrictMaster(n) = CType(datRow("Rメモ"), Boolean)

                End Select
            End If
        Next

        ' The print default is allow only at level 50 or above, so readers at level 20 get deny
        ' here, unlike in the power-user table.
        If intLevel < LEVEL_POWERUSER Then
            ' 帳票
            byInit = RESTRICT_NONE
        Else
            ' 帳票
            byInit = RESTRICT_ALL
        End If

        ' 帳票／雑の制限情報
        For n As Integer = 0 To mRestrictPrint.Length - 1
            mRestrictPrint(n) = byInit
            ' When the default allows access and a row is present, the R帳票 value is stored as is.
            If byInit = RESTRICT_ALL And datRow IsNot Nothing Then
                ' 初期値が制限なしの時のみ制御
                mRestrictPrint(n) = CType(datRow("R帳票"), Integer)
            End If
        Next

    End Sub

End Class
End Namespace
