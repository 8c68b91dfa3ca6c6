' Holds the display settings of one configurable message (text, show mode, icon, background flash,
' sound, box title and colours) and moves them between DataRows and the [メッセージマスタ] table. Each
' setting lives in a three-slot array. Slot 0 is the default fixed by the constructor, slot 1 is
' what the getters return, and slot 2 is the edit buffer that setters, row loading and every save
' path use. Loading resets slots 1 and 2 to the defaults, fills slot 2 from the matching row, and
' only then copies slot 2 into slot 1, so the getters see a loaded row only after a load that
' raised no error. The shared query and parameter helpers build SQL whose placeholders, parameter
' names and DataRow column bindings must stay in matching order, and BuildDisplayText turns the
' current text into the string actually shown.
Option Explicit On
Option Strict Off

Imports System.Text
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.Common

Namespace Mirenia
''' <summary>
''' Each per-setting array is indexed 0 = default, 1 = current, 2 = edit, so reset and undo are
''' plain array copies between slots. The non-array fields (ID, kind, name, explanation, edit level
''' and the IsEdit/alert/focus flags) are assigned only in the constructor and stay fixed
''' afterwards.
''' </summary>
Public Class MessageValue

    ''' <summary>
    ''' メッセージID
    ''' </summary>
    Private mID As MessageID
    ''' <summary>
    ''' 画面種別
    ''' </summary>
    Private mKind As MessageTypeCustomKind
    ''' <summary>
    ''' メッセージ項目の名前（一覧用）
    ''' </summary>
    Private mName As String
    ''' <summary>
    ''' メッセージ設定の説明
    ''' </summary>
    Private mExplanation As String
    ''' <summary>
    ''' 編集可能とする権限レベル
    ''' </summary>
    Private mEditLevel As Integer
    ''' <summary>
    ''' 表示状態の選択を編集可能とするか
    ''' </summary>
    Private mIsEditShowKind As Boolean
    ''' <summary>
    ''' メッセージを編集可能とするか
    ''' </summary>
    Private mIsEditText As Boolean
    ''' <summary>
    ''' アイコンを編集可能とするか
    ''' </summary>
    Private mIsEditIcon As Boolean
    ''' <summary>
    ''' フラッシュを編集可能とするか
    ''' </summary>
    Private mIsEditFlash As Boolean
    ''' <summary>
    ''' 音声を編集可能とするか
    ''' </summary>
    Private mIsEditSound As Boolean
    ''' <summary>
    ''' ボックスを編集可能とするか
    ''' </summary>
    Private mIsEditBox As Boolean
    ''' <summary>
    ''' アラートを表示するか
    ''' </summary>
    Private mIsAlert As Boolean
    ''' <summary>
    ''' 表示位置が変わると困る場合True
    ''' </summary>
    Private mFixNoFocus As Boolean
    ''' <summary>
    ''' フォーカス表示をしないメッセージに設定
    ''' </summary>
    Private mIsNoFocus As Boolean
    ''' <summary>
    ''' 変わらないメッセージ
    ''' </summary>
    Private mCanDisable As Boolean = False

    ''' <summary>
    ''' メッセージ
    ''' </summary>
    Private mText() As String
    ''' <summary>
    ''' 表示状態
    ''' </summary>
    Private mShowKind() As MessageShowKind
    ''' <summary>
    ''' アイコン種別
    ''' </summary>
    Private mIconType() As MessageIconKind
    ''' <summary>
    ''' アイコンファイルパス
    ''' </summary>
    Private mIconLocation() As String
    ''' <summary>
    ''' フラッシュ回数
    ''' </summary>
    Private mBackFlashCount() As Byte
    ''' <summary>
    ''' フラッシュ間隔(ミリ秒)
    ''' </summary>
    Private mBackFlashTime() As Short
    ''' <summary>
    ''' フラッシュ色1
    ''' </summary>
    Private mBackFlashColor1() As Integer
    ''' <summary>
    ''' フラッシュ色2
    ''' </summary>
    Private mBackFlashColor2() As Integer
    ''' <summary>
    ''' 音声種別
    ''' </summary>
    Private mSoundKind() As SoundKind
    ''' <summary>
    ''' 音声ファイルパス
    ''' </summary>
    Private mSoundLocation() As String
    ''' <summary>
    ''' ボックスタイトル
    ''' </summary>
    Private mBoxTitle() As String
    ''' <summary>
    ''' ボックス背景色
    ''' </summary>
    Private mBoxBackColor() As Integer
    ''' <summary>
    ''' ボックス文字色
    ''' </summary>
    Private mBoxForeColor() As Integer

    ''' <summary>
    ''' Placeholder strings that BuildDisplayText replaces by position. The field stays Nothing
    ''' until SetReplaceKeys is first called, and until then GetReplaceKeys returns Nothing.
    ''' </summary>
    Private mReplaceKeys As List(Of String) = Nothing

    ''' <summary>
    ''' Only slot 0 is filled from the arguments. The final ResetDefault copies it into slots 1 and
    ''' 2, so the getters and the edit buffer start out equal to the defaults. The ByRef parameters
    ''' are only read, so the caller's variables are never changed.
    ''' </summary>
    Public Sub New(ByRef intID As MessageID, ByRef intKind As MessageTypeCustomKind, ByRef strName As String, ByRef strDefaultText As String _
                   , ByRef intDefaultShowKind As MessageShowKind, ByRef strExplanation As String, ByRef strEditLevel As Integer _
                   , ByRef isEditShowKind As Boolean, ByRef isEditText As Boolean, ByRef isEditIcon As Boolean, ByRef isEditFlash As Boolean _
                   , ByRef isEditSound As Boolean, ByRef isEditBox As Boolean, ByRef isAlert As Boolean _
                   , ByVal IsFixNoFocus As Boolean _
                   , ByVal IsNoFocus As Boolean _
                   , ByVal isCanDisable As Boolean _
                   , Optional defaultIconKind As MessageIconKind = MessageIconKind.NONE _
                   )
        mID = intID
        mKind = intKind
        mName = strName
        mExplanation = strExplanation
        mEditLevel = strEditLevel

        mIsEditShowKind = isEditShowKind
        mIsEditText = isEditText
        mIsEditIcon = isEditIcon
        mIsEditFlash = isEditFlash
        mIsEditSound = isEditSound
        mIsEditBox = isEditBox

        mIsAlert = isAlert

        mFixNoFocus = IsFixNoFocus

        mIsNoFocus = IsNoFocus

        mCanDisable = isCanDisable

        ' An upper bound of 2 gives three elements per setting: default, current and edit. Every
        ' array must have the same size, because copyInnerValue indexes all of them with the same
        ' slot numbers.
        ReDim mText(2)
        ReDim mShowKind(2)
        ReDim mIconType(2)
        ReDim mIconLocation(2)
        ReDim mBackFlashCount(2)
        ReDim mBackFlashTime(2)
        ReDim mBackFlashColor1(2)
        ReDim mBackFlashColor2(2)
        ReDim mSoundKind(2)
        ReDim mSoundLocation(2)
        ReDim mBoxTitle(2)
        ReDim mBoxBackColor(2)
        ReDim mBoxForeColor(2)

        mText(0) = strDefaultText
        mShowKind(0) = intDefaultShowKind
        ' The default icon and sound follow the default show kind. NONE and STATUSBAR get no icon
        ' and no sound, BOX_OK gets the information icon with the asterisk sound, and every other
        ' kind falls to the question icon and sound. For example, BOX_OK with no defaultIconKind
        ' gives SYS_INFORMATION plus SYSTEM_ASTERISK.
        Select Case mShowKind(0)
            Case MessageShowKind.NONE
                mIconType(0) = MessageIconKind.NONE '無し
                mSoundKind(0) = SoundKind.NONE
            Case MessageShowKind.STATUSBAR
                mIconType(0) = MessageIconKind.NONE '無し
                mSoundKind(0) = SoundKind.NONE
            Case MessageShowKind.BOX_OK
                mIconType(0) = MessageIconKind.SYS_INFORMATION '情報
                mSoundKind(0) = SoundKind.SYSTEM_ASTERISK '情報
            Case Else
                mIconType(0) = MessageIconKind.SYS_QUESTION '確認
                mSoundKind(0) = SoundKind.SYSTEM_QUESTION '確認
        End Select
        '個別のデフォルト表示
        If defaultIconKind <> MessageIconKind.NONE Then
            ' defaultIconKind overrides only the icon; the sound picked above is kept. A BOX_OK
            ' message given a custom icon therefore still plays SYSTEM_ASTERISK.
            mIconType(0) = defaultIconKind
        End If
        mIconLocation(0) = String.Empty
        mSoundLocation(0) = String.Empty
        mBackFlashCount(0) = 0 '0は無効
        mBackFlashTime(0) = 0 '0は無効
        ' Integer.MinValue lies outside the 0..&HFFFFFF colour range, which is how inputColorValue
        ' and getIntegerColor keep this unset marker apart from any real RGB value.
        mBackFlashColor1(0) = Integer.MinValue '無効
        mBackFlashColor2(0) = Integer.MinValue '無効
        mBoxTitle(0) = String.Empty
        mBoxBackColor(0) = Integer.MinValue '無効
        mBoxForeColor(0) = Integer.MinValue '無効

        ResetDefault()
    End Sub
    ''' <summary>
    ''' Replaces any earlier keys instead of appending, reusing the same list object. GetReplaceKeys
    ''' hands out a read-only wrapper over this list, so a view obtained earlier also shows the new
    ''' keys. A Nothing argument makes AddRange throw ArgumentNullException, and the list is then
    ''' left empty.
    ''' </summary>
    Public Sub SetReplaceKeys(keys As IEnumerable(Of String))
        If mReplaceKeys Is Nothing Then
            mReplaceKeys = New List(Of String)
        Else
            mReplaceKeys.Clear()
        End If
        mReplaceKeys.AddRange(keys)
    End Sub
    Public Function GetReplaceKeys() As IEnumerable(Of String)
        ' The order of this view is the order BuildDisplayText uses to pair keys with the values
        ' it is given.
        Return mReplaceKeys?.AsReadOnly()
    End Function
    ''' <summary>
    ''' メッセージID
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ID() As MessageID
        Get
            Return mID
        End Get
    End Property
    ''' <summary>
    ''' 画面種別
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Kind() As MessageTypeCustomKind
        Get
            Return mKind
        End Get
    End Property

    ''' <summary>
    ''' メッセージ項目の名前
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Name() As String
        Get
            Return mName
        End Get
    End Property

    ''' <summary>
    ''' メッセージ
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Text() As String
        Get
            ' Line breaks are stored as the ↓ character and become CRLF again only here and in
            ' DefaultText; a stored "A↓B" comes back as A, CRLF, B. Reading slot 1 means a value
            ' just assigned through the setter is not returned here, because the setter writes
            ' slot 2.
            Return mText(1).Replace("↓", vbCrLf)
        End Get
        Set(ByVal Value As String)
            ' This reverses the getter: each CRLF pair becomes ↓ in the edit slot, while a lone CR
            ' or LF is stored unchanged. A Nothing value throws on Replace.
            mText(2) = Value.Replace(vbCrLf, "↓")
        End Set
    End Property

    ''' <summary>
    ''' 表示状態
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ShowKind() As MessageShowKind
        Get
            Return mShowKind(1)
        End Get
        Set(ByVal Value As MessageShowKind)
            ' This is the only setter that checks its IsEdit flag, and it drops the assignment
            ' silently when the show kind is fixed. The other setters write slot 2 whatever their
            ' IsEdit flags say, so callers have to check those flags themselves.
            If mIsEditShowKind Then mShowKind(2) = Value
        End Set
    End Property

    ''' <summary>
    ''' アイコン（イメージは別に取得して行う）
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property IconType() As MessageIconKind
        Get
            Return mIconType(1)
        End Get
        Set(ByVal Value As MessageIconKind)
            mIconType(2) = Value
        End Set
    End Property

    ''' <summary>
    ''' アイコンファイル場所（イメージは別に取得して行う）
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property IconLocation() As String
        Get
            Return mIconLocation(1)
        End Get
        Set(ByVal Value As String)
            mIconLocation(2) = Value
        End Set
    End Property

    ''' <summary>
    ''' フラッシュ回数
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property BackFlashCount() As Byte
        Get
            Return mBackFlashCount(1)
        End Get
        Set(ByVal Value As Byte)
            mBackFlashCount(2) = Value
        End Set
    End Property

    ''' <summary>
    ''' フラッシュ間隔（ミリ秒）
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property BackFlashTime() As Short
        Get
            Return mBackFlashTime(1)
        End Get
        Set(ByVal value As Short)
            ' The interval is kept in 10 ms steps that fit in a byte. The code divides by 10
            ' (truncating toward zero), clamps to 0..255 and multiplies back. For example, 1234
            ' gives 123 and then 1230; 5000 gives 500, is clamped to 255 and becomes 2550; -25
            ' gives -2 and is clamped to 0.
            value = value \ 10
            value = Math.Max(CType(0, Short), value)
            value = Math.Min(CType(255, Short), value)
            mBackFlashTime(2) = CType(value * 10, Short)
        End Set
    End Property

    ''' <summary>
    ''' フラッシュ色1
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property BackFlashColor1() As Integer
        Get
            Return mBackFlashColor1(1)
        End Get
        Set(ByVal value As Integer)
            ' inputColorValue turns any negative value into the Integer.MinValue unset marker and
            ' caps the rest at &HFFFFFF, so the edit slot holds only a 24-bit colour or the
            ' marker. BackFlashColor2, BoxBackColor and BoxForeColor apply the same rule.
            mBackFlashColor1(2) = inputColorValue(value)
        End Set
    End Property

    ''' <summary>
    ''' フラッシュ色2
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property BackFlashColor2() As Integer
        Get
            Return mBackFlashColor2(1)
        End Get
        Set(ByVal value As Integer)
            mBackFlashColor2(2) = inputColorValue(value)
        End Set
    End Property

    ''' <summary>
    ''' 音声種別
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property SoundKind() As SoundKind
        Get
            Return mSoundKind(1)
        End Get
        Set(ByVal Value As SoundKind)
            mSoundKind(2) = Value
        End Set
    End Property


    ''' <summary>
    ''' 音声ファイル場所
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property SoundLocation() As String
        Get
            Return mSoundLocation(1)
        End Get
        Set(ByVal Value As String)
            mSoundLocation(2) = Value
        End Set
    End Property

    ''' <summary>
    ''' ボックスタイトル
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property BoxTitle() As String
        Get
            Return mBoxTitle(1)
        End Get
        Set(ByVal Value As String)
            mBoxTitle(2) = Value
        End Set
    End Property

    ''' <summary>
    ''' ボックス背景色
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property BoxBackColor() As Integer
        Get
            Return mBoxBackColor(1)
        End Get
        Set(ByVal Value As Integer)
            mBoxBackColor(2) = inputColorValue(Value)
        End Set
    End Property

    ''' <summary>
    ''' ボックス文字色
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property BoxForeColor() As Integer
        Get
            Return mBoxForeColor(1)
        End Get
        Set(ByVal Value As Integer)
            mBoxForeColor(2) = inputColorValue(Value)
        End Set
    End Property

    ''' <summary>
    ''' メッセージ設定説明
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Explanation() As String
        Get
            Return mExplanation
        End Get
    End Property

    ''' <summary>
    ''' アラートを表示するか
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property IsAlert() As Boolean
        Get
            Return mIsAlert
        End Get
    End Property

    ''' <summary>
    ''' 編集可能とする権限レベル
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property EditLevel() As Integer
        Get
            Return mEditLevel
        End Get
    End Property

    ''' <summary>
    ''' 表示状態を編集可能とするか
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property IsEditShowKind() As Boolean
        Get
            Return mIsEditShowKind
        End Get
    End Property

    ''' <summary>
    ''' メッセージを編集可能とするか
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property IsEditText() As Boolean
        Get
            Return mIsEditText
        End Get
    End Property

    ''' <summary>
    ''' アイコンを編集可能とするか
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property IsEditIcon() As Boolean
        Get
            Return mIsEditIcon
        End Get
    End Property

    ''' <summary>
    ''' フラッシュを編集可能とするか
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property IsEditFlash() As Boolean
        Get
            Return mIsEditFlash
        End Get
    End Property

    ''' <summary>
    ''' 音声を編集可能とするか
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property IsEditSound() As Boolean
        Get
            Return mIsEditSound
        End Get
    End Property

    ''' <summary>
    ''' ボックスを編集可能とするか
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property IsEditBox() As Boolean
        Get
            Return mIsEditBox
        End Get
    End Property

    ''' <summary>
    ''' デフォルトのメッセージ
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property DefaultText() As String
        Get
            ' Applies the same ↓-to-CRLF conversion as Text, here to the constructor's default
            ' text.
            Return mText(0).Replace("↓", vbCrLf)
        End Get
    End Property

    ''' <summary>
    ''' デフォルトの表示状態
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property DefaultShowKind() As MessageShowKind
        Get
            Return mShowKind(0)
        End Get
    End Property

    ''' <summary>
    ''' デフォルトのアイコン種別
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property DefaultIconType() As MessageIconKind
        Get
            Return mIconType(0)
        End Get
    End Property

    ''' <summary>
    ''' デフォルトのアイコンファイルパス
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property DefaultIconFilePath() As String
        Get
            Return mIconLocation(0)
        End Get
    End Property

    ''' <summary>
    ''' デフォルトのフラッシュ回数
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property DefaultBackFlashCount() As Byte
        Get
            Return mBackFlashCount(0)
        End Get
    End Property

    ''' <summary>
    ''' デフォルトのフラッシュ間隔
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property DefaultBackFlashTime() As Short
        Get
            Return mBackFlashTime(0)
        End Get
    End Property

    ''' <summary>
    ''' デフォルトのフラッシュ色1
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property DefaultBackFlashColor1() As Integer
        Get
            Return mBackFlashColor1(0)
        End Get
    End Property

    ''' <summary>
    ''' デフォルトのフラッシュ色2
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property DefaultBackFlashColor2() As Integer
        Get
            Return mBackFlashColor2(0)
        End Get
    End Property

    ''' <summary>
    ''' デフォルトの音声種別
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property DefaultSoundKind() As SoundKind
        Get
            Return mSoundKind(0)
        End Get
    End Property

    ''' <summary>
    ''' デフォルトの音声ファイル場所
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property DefaultSoundLocation() As String
        Get
            Return mSoundLocation(0)
        End Get
    End Property

    ''' <summary>
    ''' デフォルトのボックスタイトル
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property DefaultBoxTitle() As String
        Get
            Return mBoxTitle(0)
        End Get
    End Property

    ''' <summary>
    ''' デフォルトのボックス背景色
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property DefaultBoxBackColor() As Integer
        Get
            Return mBoxBackColor(0)
        End Get
    End Property

    ''' <summary>
    ''' デフォルトのボックス前景色
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property DefaultBoxForeColor() As Integer
        Get
            Return mBoxForeColor(0)
        End Get
    End Property

    ''' <summary>
    ''' 表示位置が変わると困る場合True
    ''' </summary>
    Public ReadOnly Property FixNoFocus As Boolean
        Get
            Return mFixNoFocus
        End Get
    End Property

    ''' <summary>
    ''' フォーカス表示をしないメッセージに設定
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property IsNoFocus As Boolean
        Get
            Return mIsNoFocus
        End Get
    End Property

    ''' <summary>
    ''' 不変（2017.8.3追加）
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property IsCanDisable As Boolean
        Get
            Return mCanDisable
        End Get
    End Property

    ''' <summary>
    ''' 編集用の値を現在の設定にリセット。
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ClearEdit()
        ' Discards pending edits by copying slot 1 over slot 2. Slot 0 and the values returned by
        ' the getters are not changed.
        copyInnerValue(1, 2)
    End Sub

    ''' <summary>
    ''' 新規の値に初期化
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub GetValue(datTable As IEnumerable(Of DataRow))
        ' Both slot 1 and slot 2 are set back to the defaults first. Every early exit below
        ' therefore leaves the defaults in place rather than any values loaded earlier.
        ResetDefault()

        '編集レベルが256以上の場合は、設定を操作できないので、デフォルトを編集用として返す。
        If mEditLevel > 255 Then
            Exit Sub
        End If

        If datTable Is Nothing Then
            Exit Sub
        End If

        ' Count() walks the sequence once here, and FirstOrDefault walks it again below, so a
        ' lazily built sequence is enumerated more than once.
        If datTable.Count() < 1 Then
            Exit Sub
        End If

        Dim excError As MessageDialogErrorException = Nothing
        Try
            Dim tmpRow As DataRow = Nothing

            ' The first row whose ID and screen kind both match is used. Field(Of Short) and
            ' Field(Of Byte) throw InvalidCastException on a DBNull key column, and the Catch
            ' below turns that into ExceptionDbSelect.
            tmpRow = datTable.FirstOrDefault(Function(r) r.Field(Of Short)("ID") = mID AndAlso r.Field(Of Byte)("画面種別") = mKind)
            ' 当該画面種別の設定が無い場合は共通の設定を使う。
            If tmpRow Is Nothing And mKind <> MessageTypeCustomKind.GENERAL Then
                tmpRow = datTable.FirstOrDefault(Function(r) r.Field(Of Short)("ID") = mID AndAlso r.Field(Of Byte)("画面種別") = MessageTypeCustomKind.GENERAL)
            End If
            ' There is only one fallback level. If neither the specific row nor the GENERAL row
            ' exists, slot 2 keeps the defaults and those are what get published below.
            If tmpRow IsNot Nothing Then
                GetValue(tmpRow)
            End If

        Catch ex As MessageDialogErrorException
            ' MessageDialogErrorException is passed on unchanged. Every other failure is wrapped
            ' in ExceptionDbSelect with the original kept as the inner exception.
            excError = ex
        Catch ex As Exception
            excError = New ExceptionDbSelect(ex.Message, ex)
        End Try

        If excError Is Nothing Then
            ' Slot 2 is copied into slot 1 only when no error occurred. After a failed load the
            ' getters still return the defaults from ResetDefault, while slot 2 may hold a partly
            ' filled row until it is reset or reloaded.
            copyInnerValue(2, 1)
        End If

        If excError IsNot Nothing Then
            Throw excError
        End If
    End Sub

    ''' <summary>
    ''' Fills only the edit slot; slot 1 is not touched here. Each column falls back to its slot-0
    ''' default when the value is DBNull, fails to parse or is out of range. A Nothing row leaves
    ''' slot 2 exactly as it was.
    ''' </summary>
    Public Sub GetValue(wValueRow As DataRow)
        If wValueRow Is Nothing Then Exit Sub

        ' The text is taken as stored, ↓ markers included, which matches what the Text setter
        ' writes into slot 2.
        mText(2) = getString(wValueRow("メッセージ"), mText(0))
        mIconType(2) = getIntegerIconKind(wValueRow("アイコン種別"), mIconType(0))
        mIconLocation(2) = getString(wValueRow("アイコンファイルパス"), mIconLocation(0))
        mBackFlashCount(2) = getByte(wValueRow("フラッシュ回数"), mBackFlashCount(0))
        ' The column holds the interval in 10 ms units. The default is divided by 10 to serve as
        ' the fallback, and the result is multiplied by 10. For example, a stored 25 gives 250 ms,
        ' and DBNull with a default of 0 gives 0.
        mBackFlashTime(2) = CType(getShort(wValueRow("フラッシュ間隔"), CType(mBackFlashTime(0) \ 10, Short)) * 10, Short)
        mBackFlashColor1(2) = getIntegerColor(wValueRow("フラッシュ色1"), mBackFlashColor1(0))
        mBackFlashColor2(2) = getIntegerColor(wValueRow("フラッシュ色2"), mBackFlashColor2(0))
        mSoundKind(2) = getIntegerSoundKind(wValueRow("音声種別"), mSoundKind(0))
        mSoundLocation(2) = getString(wValueRow("音声ファイルパス"), mSoundLocation(0))
        mBoxTitle(2) = getString(wValueRow("ボックスタイトル"), mBoxTitle(0))
        mBoxBackColor(2) = getIntegerColor(wValueRow("ボックス背景色"), mBoxBackColor(0))
        mBoxForeColor(2) = getIntegerColor(wValueRow("ボックス文字色"), mBoxForeColor(0))

        ' When the show kind is fixed, slot 2 keeps its current value. Called from GetValue(rows),
        ' that value is the default put there by ResetDefault.
        If mIsEditShowKind Then
            mShowKind(2) = getIntegerShowKind(wValueRow("表示状態"), mShowKind(0))
        End If
    End Sub

    ''' <summary>
    ''' 初期値を現在の値にする。
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ResetDefault()
        ' Slot 1 is set first and then slot 2, both taken from slot 0, so the edit buffer never
        ' keeps the old current value after a reset.
        copyInnerValue(0, 1)
        copyInnerValue(0, 2) 'デフォルト還元は、Copy元を元にする。
    End Sub

    ''' <summary>
    ''' 編集された値をDBに保存する。
    ''' </summary>
    Public Sub Save(ByRef objCommand As DbCommand)
        ' A user whose level is below the message's edit level turns Save into a silent no-op with
        ' no exception. A successful save does not copy slot 2 into slot 1, so the getters return
        ' the old values until the settings are loaded again.
        If AppGlobal.User.Level < mEditLevel Then
            Exit Sub
        End If
        If objCommand Is Nothing Then
            Throw New ExceptionDbUpdate("保存するための準備ができていません。")
        End If

        If Not mIsEditShowKind Then
            mShowKind(2) = mShowKind(0) '固定の場合リセットする。
        End If

        ' The update SQL is rebuilt from AppGlobal.DB on every call and replaces any CommandText
        ' the caller had set on the command.
        Dim sql As String = UpdateQuery(AppGlobal.DB)

        Try
            With objCommand
                .CommandText = sql
                ' The parameters are declared and then filled from slot 2, with the current user's
                ' ID as UpdateUser. The WHERE key is this message's own ID and screen kind.
                AddUpdateParams(objCommand)
                SetUpdateParams(objCommand, DatabaseKind.None, AppGlobal.User.UserID)
                Dim cnt As Integer = AppGlobal.DB.ExecuteCommandSql(objCommand, "")
                If cnt = 0 Then 'マスタに登録されていなかった場合も考慮する。
                    ' The insert runs on a new command created from the same connection and joins
                    ' the caller's transaction when one is set, so the update-or-insert pair
                    ' commits or rolls back together.
                    Using cmdIns As DbCommand = objCommand.Connection.CreateCommand()
                        sql = InsertQuery(AppGlobal.DB)
                        cmdIns.CommandText = sql
                        AddInsertParams(cmdIns)
                        SetInertParams(cmdIns, DatabaseKind.None, AppGlobal.User.UserID)
                        If .Transaction IsNot Nothing Then
                            cmdIns.Transaction = .Transaction
                        End If
                        cnt = AppGlobal.DB.ExecuteCommandSql(cmdIns, "")
                    End Using
                End If
                ' Exactly one affected row is required from whichever statement ran last. An
                ' update that touches more than one row skips the insert and throws here, and so
                ' does an insert that adds nothing.
                If cnt <> 1 Then
                    Throw New ExceptionDbUpdate("メッセージ設定を更新できませんでした。")
                End If
            End With
        Catch excDB As OleDb.OleDbException
            ' OleDbException propagates as it is. Anything else, including the ExceptionDbUpdate
            ' thrown just above, is wrapped in a new ExceptionDbUpdate that carries the same
            ' message.
            Throw excDB
        Catch ex As Exception
            Throw New ExceptionDbUpdate(ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' 更新用の準備をする。
    ''' </summary>
    ''' <param name="db"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function BuildUpdateCommand(ByVal db As Database) As DbCommand()

        ' Every command returned by GetDataCommand gets the same update text and the same
        ' parameter set for db's kind, with empty values. SetUpdateParams or SetUpdateParamMaps
        ' supply the values later.
        Dim cmd() As DbCommand = db.GetDataCommand()
        For n As Integer = 0 To cmd.Length - 1
            With cmd(n)
                .CommandText = UpdateQuery(db)
                AddUpdateParams(cmd(n), db.Kind)
            End With
        Next

        Return cmd
    End Function
    ''' <summary>
    ''' メッセージマスタの挿入クエリを作成
    ''' </summary>
    ''' <param name="db"></param>
    ''' <returns></returns>
    Public Shared Function BuildInsertCommand(ByVal db As Database) As DbCommand()

        ' Same preparation as BuildUpdateCommand, but with the insert text and only the 16 insert
        ' parameters.
        Dim cmd() As DbCommand = db.GetDataCommand()
        For n As Integer = 0 To cmd.Length - 1
            With cmd(n)
                .CommandText = InsertQuery(db)
                AddInsertParams(cmd(n), db.Kind)
            End With
        Next

        Return cmd
    End Function

    ''' <summary>
    ''' メッセージマスタの更新クエリを作成
    ''' </summary>
    ''' <param name="db"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function UpdateQuery(ByVal db As Database) As String
        ' QuerySetParametors replaces placeholders {0} to {17} with the names in the array below,
        ' matched by position. Adding a column therefore means changing the SQL and the name list
        ' in the same order. UpdateTime comes from the server clock through SQL, not from a
        ' parameter.
        Dim sql As String = "UPDATE [メッセージマスタ] SET " _
         & "[ID] = {0}, " _
         & "[画面種別] = {1}, " _
         & "[表示状態] = {2}, " _
         & "[メッセージ] = {3}, " _
         & "[アイコン種別] = {4}, " _
         & "[アイコンファイルパス] = {5}, " _
         & "[フラッシュ回数] = {6}, " _
         & "[フラッシュ間隔] = {7}, " _
         & "[フラッシュ色1] = {8}, " _
         & "[フラッシュ色2] = {9}, " _
         & "[音声種別] = {10}, " _
         & "[音声ファイルパス] = {11}, " _
         & "[ボックスタイトル] = {12}, " _
         & "[ボックス背景色] = {13}, " _
         & "[ボックス文字色] = {14}, " _
         & "[UpdateTime] = " & db.GetServerNowSql(Database.DateTimeFormat.None) & ", " _
         & "[UpdateUser] = {15} " _
         & " WHERE [ID]={16} AND [画面種別]={17}"

        ' The last two names form the WHERE key. SetUpdateParams gives them the same ID and kind
        ' as the SET values, so Save never changes a row's key.
        Return db.QuerySetParametors(sql _
            , {"@id" _
                , "@画面種別" _
                , "@表示状態" _
                , "@メッセージ" _
                , "@アイコン種別" _
                , "@アイコンファイルパス" _
                , "@フラッシュ回数" _
                , "@フラッシュ間隔" _
                , "@フラッシュ色1" _
                , "@フラッシュ色2" _
                , "@音声種別" _
                , "@音声ファイルパス" _
                , "@ボックスタイトル" _
                , "@ボックス背景色" _
                , "@ボックス文字色" _
                , "@UpdateUser" _
                , "@IDOld" _
                , "@画面種別Old"})

    End Function

    ''' <summary>
    ''' Declares the 16 parameters shared by insert and update, all with Nothing values. String
    ''' parameters have size 255, except the box title and UpdateUser at 20. The interval is
    ''' declared as a byte because it is sent in 10 ms units.
    ''' </summary>
    Public Shared Sub AddInsertParams(ByVal cmd As DbCommand, Optional kind As DatabaseKind = DatabaseKind.None)
        With AppGlobal.DB
            ' DatabaseKind.None means the kind of the global database is used.
            If kind = DatabaseKind.None Then
                kind = .Kind
            End If
            .Command_SetParameter(cmd, "@id", DbType.Int16, Nothing, 0)
            .Command_SetParameter(cmd, "@画面種別", DbType.Byte, Nothing, 0)
            .Command_SetParameter(cmd, "@表示状態", DbType.Byte, Nothing, 0)
            .Command_SetParameter(cmd, "@メッセージ", DbType.String, Nothing, 255)
            .Command_SetParameter(cmd, "@アイコン種別", DbType.Byte, Nothing, 0)
            .Command_SetParameter(cmd, "@アイコンファイルパス", DbType.String, Nothing, 255)
            .Command_SetParameter(cmd, "@フラッシュ回数", DbType.Byte, Nothing, 0)
            .Command_SetParameter(cmd, "@フラッシュ間隔", DbType.Byte, Nothing, 0)
            .Command_SetParameter(cmd, "@フラッシュ色1", DbType.Int32, Nothing, 0)
            .Command_SetParameter(cmd, "@フラッシュ色2", DbType.Int32, Nothing, 0)
            .Command_SetParameter(cmd, "@音声種別", DbType.Byte, Nothing, 0)
            .Command_SetParameter(cmd, "@音声ファイルパス", DbType.String, Nothing, 255)
            .Command_SetParameter(cmd, "@ボックスタイトル", DbType.String, Nothing, 20)
            .Command_SetParameter(cmd, "@ボックス背景色", DbType.Int32, Nothing, 0)
            .Command_SetParameter(cmd, "@ボックス文字色", DbType.Int32, Nothing, 0)
            .Command_SetParameter(cmd, "@UpdateUser", DbType.String, Nothing, 20)
        End With
    End Sub

    Public Shared Sub AddUpdateParams(ByVal cmd As DbCommand, Optional kind As DatabaseKind = DatabaseKind.None)
        With AppGlobal.DB
            If kind = DatabaseKind.None Then
                kind = .Kind
            End If
            ' The insert parameters are added first and the two old-key parameters after them, the
            ' same order as the name list in UpdateQuery.
            AddInsertParams(cmd, kind)
            .Command_SetParameter(cmd, "@IDOld", DbType.Int16, Nothing, 0)
            .Command_SetParameter(cmd, "@画面種別Old", DbType.Byte, Nothing, 0)
        End With
    End Sub

    ''' <summary>
    ''' Binds each parameter to the DataRow column of the same name, the columns FillToDataRow
    ''' writes, for adapter-driven updates. The parameters must already exist on the command, for
    ''' example from BuildInsertCommand.
    ''' </summary>
    Public Shared Sub SetInsertParamMaps(ByVal cmd As DbCommand)
        With cmd
            .Parameters("@id").SourceColumn = "ID" '不変値
            .Parameters("@画面種別").SourceColumn = "画面種別"
            .Parameters("@表示状態").SourceColumn = "表示状態"
            .Parameters("@メッセージ").SourceColumn = "メッセージ"
            .Parameters("@アイコン種別").SourceColumn = "アイコン種別"
            .Parameters("@アイコンファイルパス").SourceColumn = "アイコンファイルパス"
            .Parameters("@フラッシュ回数").SourceColumn = "フラッシュ回数"
            .Parameters("@フラッシュ間隔").SourceColumn = "フラッシュ間隔"
            .Parameters("@フラッシュ色1").SourceColumn = "フラッシュ色1"
            .Parameters("@フラッシュ色2").SourceColumn = "フラッシュ色2"
            .Parameters("@音声種別").SourceColumn = "音声種別"
            .Parameters("@音声ファイルパス").SourceColumn = "音声ファイルパス"
            .Parameters("@ボックスタイトル").SourceColumn = "ボックスタイトル"
            .Parameters("@ボックス背景色").SourceColumn = "ボックス背景色"
            .Parameters("@ボックス文字色").SourceColumn = "ボックス文字色"
            .Parameters("@UpdateUser").SourceColumn = "UpdateUser"
        End With
    End Sub
    Public Shared Sub SetUpdateParamMaps(ByVal cmd As DbCommand)
        SetInsertParamMaps(cmd)
        With cmd
            ' The new-key and old-key parameters read the same columns, so the WHERE clause
            ' matches on the row's ID and screen kind as they appear in the row.
            .Parameters("@IDOld").SourceColumn = "ID"
            .Parameters("@画面種別Old").SourceColumn = "画面種別"
        End With
    End Sub

    Public Sub SetInertParams(ByVal cmd As DbCommand, Optional ByVal kind As DatabaseKind = DatabaseKind.None _
                                      , Optional ByVal userName As String = Nothing)
        ' Parameters are added only when the command has none at all, so a command already
        ' prepared by BuildInsertCommand or BuildUpdateCommand is reused as it is.
        If cmd.Parameters.Count() = 0 Then
            AddInsertParams(cmd, kind)
        End If
        With cmd
            ' Every value comes from edit slot 2. Enum values are sent as bytes and the interval
            ' in 10 ms units, so 1230 ms goes out as 123. Unset colours are sent as
            ' Integer.MinValue.
            .Parameters("@id").Value = CType(mID, Short)
            .Parameters("@画面種別").Value = CType(mKind, Byte)
            .Parameters("@表示状態").Value = CType(mShowKind(2), Byte)
            .Parameters("@メッセージ").Value = mText(2)
            ' @アイコン種別 null allowed
            .Parameters("@アイコン種別").Value = CType(mIconType(2), Byte)
            ' @アイコンファイルパス null allowed
            .Parameters("@アイコンファイルパス").Value = mIconLocation(2)
            ' @フラッシュ回数 null allowed
            .Parameters("@フラッシュ回数").Value = mBackFlashCount(2)
            ' @フラッシュ間隔 null allowed
            .Parameters("@フラッシュ間隔").Value = CType(mBackFlashTime(2) \ 10, Byte)
            ' @フラッシュ色1 null allowed
            .Parameters("@フラッシュ色1").Value = mBackFlashColor1(2)
            ' @フラッシュ色2 null allowed
            .Parameters("@フラッシュ色2").Value = mBackFlashColor2(2)
            ' @音声種別 null allowed
            .Parameters("@音声種別").Value = CType(mSoundKind(2), Byte)
            ' @音声ファイルパス null allowed
            .Parameters("@音声ファイルパス").Value = mSoundLocation(2)
            ' @ボックスタイトル null allowed
            .Parameters("@ボックスタイトル").Value = mBoxTitle(2)
            ' @ボックス背景色 null allowed
            .Parameters("@ボックス背景色").Value = mBoxBackColor(2)
            ' @ボックス文字色 null allowed
            .Parameters("@ボックス文字色").Value = mBoxForeColor(2)


            ' When no user name is given, @UpdateUser keeps whatever value it already had on the
            ' command.
            If String.IsNullOrEmpty(userName) = False Then
                .Parameters("@UpdateUser").Value = userName
            End If
        End With
    End Sub

    Public Sub SetUpdateParams(ByVal cmd As DbCommand, Optional ByVal kind As DatabaseKind = DatabaseKind.None _
                                      , Optional ByVal userName As String = Nothing)
        If cmd.Parameters.Count() = 0 Then
            AddUpdateParams(cmd, kind)
        End If
        With cmd
            ' Because the update parameters already exist at this point, SetInertParams only fills
            ' in values. The old-key parameters then get the same ID and kind as the new ones.
            SetInertParams(cmd, kind, userName)
            .Parameters("@IDOld").Value = CType(mID, Short)
            .Parameters("@画面種別Old").Value = CType(mKind, Byte)
        End With
    End Sub

    ''' <summary>
    ''' メッセージマスタの挿入クエリを作成
    ''' </summary>
    ''' <param name="db"></param>
    ''' <returns></returns>
    Public Shared Function InsertQuery(ByVal db As Database) As String
        ' Uses the same 16 names as AddInsertParams, in column order. UpdateTime is again taken
        ' from the server clock through SQL.
        Dim sql As String = "INSERT INTO [メッセージマスタ]([ID], [画面種別], [表示状態], [メッセージ], [アイコン種別], [アイコンファイルパス]" _
            & ", [フラッシュ回数], [フラッシュ間隔], [フラッシュ色1], [フラッシュ色2], [音声種別], [音声ファイルパス]" _
            & ", [ボックスタイトル], [ボックス背景色], [ボックス文字色], [UpdateTime], [UpdateUser])" _
            & "VALUES({0}, {1}, {2}, {3}, {4}, {5}, {6}, {7}, {8}, {9}" _
            & ", {10}, {11}, {12}, {13}, {14}, " & db.GetServerNowSql(Database.DateTimeFormat.None) & ", {15})"

        Return db.QuerySetParametors(sql _
            , {"@id" _
               , "@画面種別" _
               , "@表示状態" _
               , "@メッセージ" _
               , "@アイコン種別" _
               , "@アイコンファイルパス" _
               , "@フラッシュ回数" _
               , "@フラッシュ間隔" _
               , "@フラッシュ色1" _
               , "@フラッシュ色2" _
               , "@音声種別" _
               , "@音声ファイルパス" _
               , "@ボックスタイトル" _
               , "@ボックス背景色" _
               , "@ボックス文字色" _
               , "@UpdateUser"})
    End Function

    ''' <summary>
    ''' データの追加
    ''' </summary>
    ''' <param name="row">追加する行</param>
    ''' <param name="userName">更新者のユーザー名</param>
    ''' <returns></returns>
    Public Function FillToDataRow(ByVal row As DataRow, Optional ByVal userName As String = Nothing) As DataRow
        ' Writes slot 2 into the row with the same conversions as SetInertParams, so a row saved
        ' through an adapter with SetInsertParamMaps matches a direct Save. UpdateTime is never
        ' set, and UpdateUser is set only when a name is passed. The same row is returned.
        With row
            .SetField(Of Short)("ID", CType(mID, Short))
            .SetField(Of Byte)("画面種別", CType(mKind, Byte))
            .SetField(Of Byte)("表示状態", CType(mShowKind(2), Byte))
            .SetField(Of String)("メッセージ", mText(2))
            .SetField(Of Byte)("アイコン種別", CType(mIconType(2), Byte))
            .SetField(Of String)("アイコンファイルパス", mIconLocation(2))
            .SetField(Of Byte)("フラッシュ回数", mBackFlashCount(2))
            .SetField(Of Byte)("フラッシュ間隔", CType(mBackFlashTime(2) \ 10, Byte))
            .SetField(Of Integer)("フラッシュ色1", mBackFlashColor1(2))
            .SetField(Of Integer)("フラッシュ色2", mBackFlashColor2(2))
            .SetField(Of Byte)("音声種別", CType(mSoundKind(2), Byte))
            .SetField(Of String)("音声ファイルパス", mSoundLocation(2))
            .SetField(Of String)("ボックスタイトル", mBoxTitle(2))
            .SetField(Of Integer)("ボックス背景色", mBoxBackColor(2))
            .SetField(Of Integer)("ボックス文字色", mBoxForeColor(2))
            If String.IsNullOrEmpty(userName) = False Then
                .SetField(Of String)("UpdateUser", userName)
            End If
        End With

        Return row
    End Function

    ''' <summary>
    ''' Starts from Text, which is slot 1 with its line breaks restored, so unsaved edits in slot 2
    ''' never appear in the displayed message.
    ''' </summary>
    Public Function BuildDisplayText(strValues() As String, Optional ByVal strMessageAdd1 As String = Nothing, Optional ByVal strMessageAdd2 As String = Nothing) As String
        'カルテメモは入力されたメモを置き換え
        If ID = MessageID.PERSONINFメモ AndAlso strValues IsNot Nothing AndAlso strValues.Length > 0 Then
            ' For this ID the first value replaces the whole message. Key replacement is skipped,
            ' and so are the prefix and suffix below.
            Return strValues(0)
        End If

        Dim sb As New System.Text.StringBuilder(Me.Text)
        ' keys is Nothing when SetReplaceKeys was never called. In that case keys?.Length > 0
        ' evaluates to Nothing, which If treats as False, so no replacement happens.
        Dim keys As String() = GetReplaceKeys()?.ToArray
        If keys?.Length > 0 Then
            If strValues IsNot Nothing Then
                ' Keys and values are paired by position, and the loop stops at the shorter list.
                ' Each Replace changes every occurrence of the key, a Nothing value removes the
                ' key, and a value that contains a later key is itself replaced in a later pass.
                ' For example, text "%1 of %2" with keys {"%1","%2"} and values {"3"} gives "3 of
                ' %2".
                For i As Integer = 0 To keys.Length - 1
                    If strValues.Length <= i Then
                        Exit For
                    End If
                    sb = sb.Replace(keys(i), strValues(i))
                Next
            End If
        End If

        ' strMessageAdd1 is put in front of the text and strMessageAdd2 after it; Nothing and
        ' empty strings are skipped. Continuing the example, a prefix of "Error: " gives "Error: 3
        ' of %2".
        If strMessageAdd1?.Length > 0 Then
            sb.Insert(0, strMessageAdd1)
        End If
        If strMessageAdd2?.Length > 0 Then
            sb.Append(strMessageAdd2)
        End If

        Return sb.ToString
    End Function

#Region "設定値操作"

    ''' <summary>
    ''' Copies all 13 slot arrays from one slot to another. A new per-slot setting must be added
    ''' here as well as to the ReDim list, GetValue(DataRow), the parameter methods and
    ''' FillToDataRow, or reset, undo and publish would skip it. The ByRef indexes are only read.
    ''' </summary>
    Private Sub copyInnerValue(ByRef idxFrom As Integer, ByRef idxTo As Integer)
        mText(idxTo) = mText(idxFrom)
        mShowKind(idxTo) = mShowKind(idxFrom)
        mIconType(idxTo) = mIconType(idxFrom)
        mIconLocation(idxTo) = mIconLocation(idxFrom)
        mBackFlashCount(idxTo) = mBackFlashCount(idxFrom)
        mBackFlashTime(idxTo) = mBackFlashTime(idxFrom)
        mBackFlashColor1(idxTo) = mBackFlashColor1(idxFrom)
        mBackFlashColor2(idxTo) = mBackFlashColor2(idxFrom)
        mSoundKind(idxTo) = mSoundKind(idxFrom)
        mSoundLocation(idxTo) = mSoundLocation(idxFrom)
        mBoxTitle(idxTo) = mBoxTitle(idxFrom)
        mBoxBackColor(idxTo) = mBoxBackColor(idxFrom)
        mBoxForeColor(idxTo) = mBoxForeColor(idxFrom)
    End Sub

    ''' <summary>
    ''' Any value outside 0..255, such as 300 or -1, gives the fallback. A parse failure already
    ''' returns the fallback through getInteger.
    ''' </summary>
    Private Function getByte(ByVal objValue As Object, ByVal intNull As Byte) As Byte
        Dim intValue As Integer = getInteger(objValue, intNull)
        If intValue = intNull Then Return intNull
        If intValue < 0 Then Return intNull
        If intValue > 255 Then Return intNull
        Return CType(intValue, Byte)
    End Function

    Private Function getInteger(ByVal objValue As Object, ByVal intNull As Integer) As Integer
        ' DBNull gives the fallback before any parsing is tried. Otherwise the value is parsed
        ' from its string form, using AppGlobal.Format when it is set.
        If IsDBNull(objValue) Then Return intNull

        Dim intValue As Integer = intNull
        If AppGlobal.Format Is Nothing Then
            If Not Integer.TryParse(objValue.ToString(), intValue) Then
                ' Integer.TryParse sets its output to 0 on failure, so the fallback has to be
                ' restored here.
                intValue = intNull
            End If

        Else
            If Not AppGlobal.Format.TryParseInteger(objValue.ToString(), intValue) Then
                intValue = intNull
            End If
        End If

        Return intValue
    End Function

    ''' <summary>
    ''' A parsed value equal to the fallback is returned at once, which lets the Integer.MinValue
    ''' unset marker through. Any other negative value, or any value above &amp;HFFFFFF, becomes the
    ''' fallback.
    ''' </summary>
    Private Function getIntegerColor(ByVal objValue As Object, ByRef intDefault As Integer) As Integer
        Dim intValue As Integer = getInteger(objValue, intDefault)
        If intValue = intDefault Then Return intValue
        If intValue < 0 Then
            Return intDefault
        ElseIf intValue > &HFFFFFF Then
            Return intDefault
        End If
        Return intValue
    End Function

    Private Function getIntegerIconKind(ByVal objValue As Object, ByRef intDefault As MessageIconKind) As MessageIconKind
        Dim intValue As Integer = getInteger(objValue, intDefault)
        Dim kindValue As MessageIconKind
        Try
            ' Option Strict Off narrows the Integer to Byte and then converts it to the enum. A
            ' value outside 0..255 raises OverflowException, which is caught and gives the
            ' fallback. A value inside that range but not named in the enum is kept as it is.
            kindValue = CType(intValue, Byte)
        Catch ex As Exception
            kindValue = intDefault
        End Try
        Return kindValue
    End Function

    Private Function getIntegerShowKind(ByVal objValue As Object, ByRef intDefault As MessageShowKind) As MessageShowKind
        Dim intValue As Integer = getInteger(objValue, intDefault)
        Dim kindValue As MessageShowKind
        Try
            ' Applies the same Byte narrowing and overflow fallback as getIntegerIconKind.
            kindValue = CType(intValue, Byte)
        Catch ex As Exception
            kindValue = intDefault
        End Try
        Return kindValue
    End Function

    Private Function getIntegerSoundKind(ByVal objValue As Object, ByRef intDefault As SoundKind) As SoundKind
        Dim intValue As Integer = getInteger(objValue, intDefault)
        Dim kindValue As SoundKind
        Try
            ' Unlike the icon and show kind readers, this one does no Byte narrowing; the Integer
            ' is assigned straight to the enum type.
            kindValue = intValue
        Catch ex As Exception
            kindValue = intDefault
        End Try
        Return kindValue
    End Function

    Private Function getShort(ByVal objValue As Object, ByVal intNull As Short) As Short
        ' Any value outside the Short range gives the fallback.
        Dim intValue As Integer = getInteger(objValue, intNull)
        If intValue = intNull Then Return intNull
        If intValue < Short.MinValue Then Return intNull
        If intValue > Short.MaxValue Then Return intNull
        Return CType(intValue, Short)
    End Function

    Private Function getString(ByVal objValue As Object, ByVal strNull As String) As String
        If IsDBNull(objValue) Then Return strNull

        Dim strResult As String
        Try
            ' Non-string values fall back to their ToString form. A Nothing value, as opposed to
            ' DBNull, passes through DirectCast and comes back as Nothing.
            strResult = DirectCast(objValue, String)
        Catch ex As Exception
            strResult = objValue.ToString()
        End Try
        Return strResult
    End Function

    Private Function inputColorValue(ByVal value As Integer) As Integer
        ' For example, -5 becomes the Integer.MinValue unset marker, &H1234567 is capped to
        ' &HFFFFFF, and &H00FF00 is kept unchanged.
        If value < 0 Then
            value = Integer.MinValue
        Else
            value = Math.Max(0, value)
            value = Math.Min(&HFFFFFF, value)
        End If

        Return value
    End Function

#End Region '設定値操作

End Class
End Namespace
