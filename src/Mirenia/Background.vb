' Hosts a background window that owns one content form at a time and falls back to the menu once
' no owned form is left. The constructor stores the instance in AppGlobal.BackRef, and
' showFormContents uses that as the owner, so the content shows up in OwnedForms, which
' TimCheckChild polls. Closing with mMenuShow set opens F2Menu under the login form. The
' background colour can be set, reset or flashed; while TimFlash runs, plain colour changes wait
' in mFlashStackColor and endFlash applies them. Flashing a hidden window shows it only until the
' flash ends.
Namespace Mirenia
Public Class Background

    ''' <summary>交付機に接続できなかった場合にセットする</summary>
    Public DisconnectedEX As Exception = Nothing

#Region "Private Varlibles"
    ''' <summary>背景を変更してはならない画面番号（範囲）</summary>
    Private INDEX_背景非表示対象範囲() As Integer = _
        New Integer() {500, 800}

    ''' <summary>背景を変更してはならない画面番号（個別）</summary>
    Private INDEX_背景非表示対象対象() As Integer = _
        New Integer() {204}

    ''' <summary>背景に関係なく表示させる画面番号</summary>
    Private INDEX_CHANGEVIEW() As Integer = _
        New Integer() {100, 400}

    ''' <summary>表示出来るフォームコンテンツ</summary>
    Private mFormContentRef As FormBasisContents = Nothing

    ''' <summary>表示出来るフォームコンテンツのインデックス（FORMINFO-VIEWINDEX）</summary>
    Private mFormIndex As Integer = Integer.MinValue

    ''' <summary>メニュー画面表示要求</summary>
    Private mMenuShow As Boolean = False

    ''' <summary>メニュー画面表示対象（インデックス/ VWサービス名）</summary>
    Private mMenuIndex As Integer = Integer.MinValue

    ''' <summary>強制表示（ＵＳＢリモート用  ＵｓｂＲｅｍｏｔｅＳｅｔ）</summary>
    Private mIsForceShow As Boolean = False


    ''' <summary>デフォルトの背景色</summary>
    Private mPrimarilyBackColor As Color = SystemColors.Desktop

    ''' <summary>フラッシュ前の背景色</summary>
    Private mFlashStartColor As Color = Color.Empty

    ''' <summary>フラッシュ回数</summary>
    Private mFlashCount As Integer = Integer.MinValue

    ''' <summary>現在のフラッシュ回数</summary>
    Private mFlashNowCount As Integer = Integer.MinValue

    ''' <summary>フラッシュ色１</summary>
    Private mFlashColor1 As Integer = Integer.MinValue

    ''' <summary>フラッシュ色２</summary>
    Private mFlashColor2 As Integer = Integer.MinValue
    ''' <summary>
    ''' BackChange and BackReset write here instead of BackColor while TimFlash is enabled, and
    ''' endFlash prefers it over mFlashStartColor; Color.Empty means nothing is queued.
    ''' </summary>
    Private mFlashStackColor As Color = Color.Empty  'フラッシュ中に設定された背景色（フラッシュ終了時に反映する）

#End Region

#Region "Events"
    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    ''' <param name="frmContents">表示出来るフォームコンテンツ</param>
    ''' <param name="intIndex">表示出来るフォームコンテンツのインデックス（FORMINFO-VIEWINDEX）</param>
    Public Sub New(ByRef frmContents As FormBasisContents, ByRef intIndex As Integer)
        InitializeComponent()
        ' This must come before any content is shown, because showFormContents passes
        ' AppGlobal.BackRef as the owner and later code finds the content through OwnedForms.
        AppGlobal.BackRef = Me '背景画面を保持する

        '表示出来るフォームコンテンツ
        mFormContentRef = frmContents

        '表示出来るフォームコンテンツのインデックス（FORMINFO-VIEWINDEX）
        mFormIndex = intIndex
        If mFormContentRef IsNot Nothing Then
            ' The index is copied onto the content form as well, so both sides start with the same
            ' index.
            mFormContentRef.Index = intIndex
        End If

        Me.Text = My.Resources.Title

        ' A new instance starts unforced, so Form_Shown goes on to show the content or the menu.
        mIsForceShow = False
    End Sub


    Private Sub Form_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed

        ' Both timers are stopped and disposed before the menu opens, so no tick reaches this
        ' closed form.
        TimFlash.Enabled = False
        TimFlash.Dispose()
        TimCheckChild.Enabled = False
        TimCheckChild.Dispose()
        ' Set only by showMenu, so only a close routed through showMenu opens F2Menu; other closes
        ' just end this window.
        If mMenuShow Then
            Dim frm As New F2Menu
            frm.Show(AppGlobal.LoginRef)
        End If
    End Sub


    Private Sub Form_Activated(sender As Object, e As System.EventArgs) Handles MyBase.Activated
        ' Passes activation to the first visible owned form, so clicking the background brings the
        ' content forward.
        For i As Integer = 0 To OwnedForms.Length - 1
            If OwnedForms(i).Visible Then

                OwnedForms(i).Activate()

                Exit For
            End If
        Next

    End Sub

    Private Sub Form_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        ' Timers stay off until showFormContents or endFlash turns child polling on, and BackFlash
        ' turns flashing on.
        TimCheckChild.Enabled = False
        TimFlash.Enabled = False
        Me.Text = My.Resources.Title

        showSubConnected()

    End Sub


    Private Sub TimCheckChild_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TimCheckChild.Tick
        ' With no owned form left, the content has closed, so showMenu closes this window and
        ' FormClosed opens the menu.
        If OwnedForms.Length < 1 Then
            Me.Cursor = Cursors.WaitCursor
            showMenu(mFormIndex)
        End If
    End Sub

    Private Sub TimFlash_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TimFlash.Tick
        mFlashNowCount += 1
        ' With bytCount 3, BackFlash shows colour 1 at count 0, ticks 1 and 2 show colour 2 and
        ' colour 1, and tick 3 reaches the count and ends the flash.
        If mFlashNowCount >= mFlashCount Then
            endFlash()
        Else
            setFlashColor()
        End If
    End Sub

    Private Sub Form_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' A window made visible only for a flash must not start showing content or the menu.
        If mIsForceShow Then Exit Sub
        ' A stored connection failure closes the window at once; since mMenuShow is still False,
        ' no menu follows.
        If Not IsNothing(DisconnectedEX) Then
            Close()
        Else
            If mFormContentRef IsNot Nothing Then
                Const BYREF_IGNORE As Boolean = True
                ' True here makes showFormContents turn the content's minimize box off.
                showFormContents(mFormContentRef, mFormIndex, BYREF_IGNORE)
            Else
                '表示対象外
                Const BYREF_IGNORE As Integer = Integer.MinValue
                ' Integer.MinValue is only a placeholder for the ByRef argument; showMenu stores
                ' it and closes this window.
                showMenu(BYREF_IGNORE)
            End If
        End If
    End Sub


#End Region

#Region "Publics"
    ''' <summary>
    ''' 背景色を変更する
    ''' </summary>
    ''' <param name="intColor">16進 RGBカラー（Integer）</param>
    Public Sub BackChange(ByRef intColor As Integer)
        ' Only 24-bit RGB values are accepted; anything negative or above &HFFFFFF is ignored
        ' silently.
        If intColor < &H0 Or intColor > &HFFFFFF Then Exit Sub

        ' Adding the alpha mask makes the colour opaque; for example, &H00FF00 becomes an opaque
        ' green.
        Dim colColor As Color = Color.FromArgb(&HFF000000 + intColor)
        BackChange(colColor)
    End Sub

    ''' <summary>
    ''' 背景色を変更する
    ''' </summary>
    ''' <param name="colColor">RGBカラー値（Color）</param>
    Public Sub BackChange(ByRef colColor As Color)
        ' Color.Empty is ignored, so this overload cannot clear the background.
        If colColor.Equals(Color.Empty) Then
            '背景色を元に戻す場合
            Exit Sub
        End If

        If TimFlash.Enabled Then
            mFlashStackColor = colColor
        Else
            Me.BackColor = colColor
        End If
    End Sub

    ''' <summary>
    ''' 背景色を変更する
    ''' </summary>
    ''' <param name="bytCount">変更回数（最小値：0 ～ 255：最大値）</param>
    ''' <param name="intTime">変更間隔（間隔を秒[s]で）</param>
    ''' <param name="intColor1">１色目</param>
    ''' <param name="intColor2">２色目</param>
    Public Sub BackFlash(ByRef bytCount As Byte, ByRef intTime As Short, ByRef intColor1 As Integer, ByRef intColor2 As Integer, ByRef bolForce As Boolean)
        ' Zero counts or intervals start nothing; bytCount is a Byte, so at most 255 steps.
        If bytCount <= &H0 Or intTime <= &H0 Then Exit Sub '負数である下位の処理で請け負う

        ' Without bolForce, a hidden window does not flash at all.
        If bolForce = False Then
            If Me.Visible = False Then
                Exit Sub
            End If
        End If

        If TimFlash.Enabled Then
            ' A running flash is ended first, so its start colour or queued colour is restored
            ' before the new flash reads BackColor.
            endFlash()
        End If
        TimFlash.Enabled = False
        mFlashStackColor = Color.Empty
        If Not Me.Visible Then
            ' The flag tells endFlash to hide the window again, and tells Form_Shown to skip
            ' content handling.
            mIsForceShow = True
            setPrimarilyColor()
            Me.Visible = True
        End If
        ' Saved so that endFlash can restore it, and so that setFlashColor can use it for the
        ' defaults of unset colours.
        mFlashStartColor = Me.BackColor
        mFlashCount = bytCount
        mFlashNowCount = 0

        mFlashColor1 = intColor1
        mFlashColor2 = intColor2
        setFlashColor()

        ' The value goes straight to Timer.Interval, which counts milliseconds.
        TimFlash.Interval = intTime
        TimFlash.Enabled = True

    End Sub

    ''' <summary>背景色を初期化する</summary>
    Public Sub BackReset()
        If TimFlash.Enabled Then
            ' While flashing, the reset is queued, so the flash ends on the default colour instead
            ' of the start colour.
            mFlashStackColor = mPrimarilyBackColor
        Else
            Me.BackColor = mPrimarilyBackColor
        End If
    End Sub

    Public Overloads Sub Show()
        mIsForceShow = False
        Me.Cursor = Cursors.WaitCursor

        Dim blnEnabledFormContent As Boolean = True
        If mFormContentRef IsNot Nothing Then
            ' Indexes from 500 up to 799 hide the background; for example, 650 is hidden and 800
            ' is shown.
            blnEnabledFormContent = (mFormIndex < INDEX_背景非表示対象範囲(0) Or mFormIndex >= INDEX_背景非表示対象範囲(1))
            If blnEnabledFormContent Then
                For i As Integer = 0 To INDEX_背景非表示対象対象.Length - 1
                    If mFormIndex = INDEX_背景非表示対象対象(i) Then
                        blnEnabledFormContent = False
                        Exit For
                    End If
                Next
            End If

            If blnEnabledFormContent Then
                ' If no system settings are loaded, the background stays allowed.
                If AppGlobal.System IsNot Nothing Then
                    If Not AppGlobal.System.AcceptUseBackground Then
                        blnEnabledFormContent = False
                    End If
                End If
            End If
        End If

        If Not blnEnabledFormContent Then
            ' The background is hidden and the content is still shown; False makes its minimize
            ' box available.
            Me.Hide()
            Const BGCHANGE_TIMING As Boolean = False
            showFormContents(mFormContentRef, mFormIndex, BGCHANGE_TIMING)
            Exit Sub
        End If

        ' Resets to the default colour on every show, so a colour set before this call is
        ' replaced.
        setPrimarilyColor()
        MyBase.Show()

    End Sub

    ''' <summary>
    ''' フォーム表示済みの場合にコンテンツを切り替える
    ''' </summary>
    ''' <param name="frmContents">差し替えする画面インスタンス</param>
    ''' <param name="intIndex">差し替えする画面ID</param>
    Public Sub ShowOtherContents(ByRef frmContents As FormBasisContents, ByRef intIndex As Integer)
        If frmContents Is Nothing Then Exit Sub

        If mFormContentRef IsNot Nothing Then
            ' Passing the content already shown does nothing, so the current form is not disposed.
            If frmContents.Equals(mFormContentRef) Then Exit Sub
        End If


        If checkChangeView(intIndex) Then
            ' The minimize-box choice follows whether the background is visible now, and the
            ' visibility is set again afterwards.
            Dim blnIsBgChangeTiming As Boolean = Me.Visible

            showFormContents(frmContents, intIndex, blnIsBgChangeTiming)
            Me.Visible = blnIsBgChangeTiming
        Else
            ' Content the user may not open is disposed, and the caller's ByRef variable is
            ' cleared.
            If Not frmContents.IsDisposed Then frmContents.Dispose()
            frmContents = Nothing
            Exit Sub
        End If


        ' The old content is retired only after the new one is shown, so OwnedForms is never empty
        ' in between; that would otherwise let TimCheckChild open the menu.
        If mFormContentRef IsNot Nothing Then
            mFormContentRef.FlipOut()
            If Not mFormContentRef.IsDisposed Then mFormContentRef.Dispose()
            mFormContentRef = Nothing
        End If

        mFormContentRef = frmContents
        mFormIndex = intIndex

        mFormContentRef.Activate()
        mFormContentRef.Focus()
    End Sub

#End Region

#Region "Privates"

    ''' <summary>
    ''' The screen is allowed when the user is enabled for it, or when the system setting lets
    ''' indexes 100 and 400 ignore the user level.
    ''' </summary>
    Private Function checkChangeView(ByRef intIndex As Integer) As Boolean
        Dim bytUserLevel As Boolean
        bytUserLevel = AppGlobal.User.IsEnabled(intIndex)
        If Not bytUserLevel Then
            If AppGlobal.System IsNot Nothing Then
                If AppGlobal.System.AcceptChangeViewIgnoreLevel Then
                    For i As Integer = 0 To INDEX_CHANGEVIEW.Length - 1
                        bytUserLevel = intIndex = INDEX_CHANGEVIEW(i)
                        If bytUserLevel Then
                            Exit For
                        End If
                    Next
                End If
            End If
        End If
        checkChangeView = bytUserLevel
    End Function

    ''' <summary>背景色のフラッシュを停止する</summary>
    Private Sub endFlash()
        TimFlash.Enabled = False

        ' A window that was shown only for the flash is hidden again, and child polling resumes.
        If mIsForceShow Then
            Me.Visible = False
            TimCheckChild.Enabled = True
            mIsForceShow = False
        End If

        ' A colour queued during the flash wins; otherwise the colour from before the flash comes
        ' back.
        If mFlashStackColor <> Color.Empty Then
            Me.BackColor = mFlashStackColor
        Else
            Me.BackColor = mFlashStartColor
        End If

        mFlashStackColor = Color.Empty
        mFlashStartColor = Color.Empty
        mFlashCount = Integer.MinValue
        mFlashNowCount = 0
        mFlashColor1 = Integer.MinValue
        mFlashColor2 = Integer.MinValue
    End Sub


    ''' <summary>デフォルトの背景色を取得する</summary>
    Private Sub setPrimarilyColor()
        ' The default is always the desktop colour; the place-code check leaves it unchanged.
        mPrimarilyBackColor = SystemColors.Desktop
        If AppGlobal.Terminal IsNot Nothing Then
            If AppGlobal.Terminal.AcceptPlaceCode.Length > 0 Then

            End If
        End If

        Me.BackColor = mPrimarilyBackColor
    End Sub

    ''' <summary>背景色のフラッシュ</summary>
    Private Sub setFlashColor()
        ' An even count picks colour 1 and an odd count picks colour 2.
        Dim bytMod As Integer = mFlashNowCount Mod 2
        Dim intColor As Integer
        If bytMod = 0 Then
            intColor = mFlashColor1
        Else
            intColor = mFlashColor2
        End If

        ' An unset colour 2 restores the start colour on odd counts.
        If bytMod = 1 And intColor = Integer.MinValue Then
            '偶数かつ２色目が設定されていなかったら
            Me.BackColor = mFlashStartColor
        End If

        ' An unset colour 1 shows the inverse of the start colour; for example, (10,20,30) becomes
        ' (245,235,225).
        If bytMod = 0 And intColor = Integer.MinValue Then
            '奇数かつ１色目が設定されていなかったら
            'フラッシュ前背景色の逆色
            Dim bytR As Byte = mFlashStartColor.R
            Dim bytG As Byte = mFlashStartColor.G
            Dim bytB As Byte = mFlashStartColor.B

            bytR = 255 - bytR
            bytG = 255 - bytG
            bytB = 255 - bytB

            Me.BackColor = Color.FromArgb(255, bytR, bytG, bytB)
        End If

        ' Only valid RGB values are applied; any other value leaves the current colour.
        If intColor >= &H0 And intColor <= &HFFFFFF Then
            Me.BackColor = Color.FromArgb(&HFF000000 + intColor)
        End If
    End Sub

    ''' <summary>フォームコンテンツを表示する</summary>
    ''' <param name="frmContents">フォームコンテンツオブジェクト</param>
    ''' <param name="intIndex">表示対象のフォームコンテンツインデックス</param>
    ''' <param name="bolShowBG">表示対象を分割して表示する場合其のウィンドウ状態（背景用ウィンドウは隠す場合はTrue）</param>
    Public Sub showFormContents(ByRef frmContents As FormBasisContents, ByRef intIndex As Integer, ByRef bolShowBG As Boolean)
        'フォームコンテンツオブジェクト
        frmContents.Index = intIndex

        ' True turns the content's minimize box off, while False allows minimizing.
        frmContents.MinimizeBox = Not bolShowBG

        'Modalless
        frmContents.Show(AppGlobal.BackRef)

        ' Pending messages are processed so the new owned form is fully shown before it is
        ' activated.
        Application.DoEvents()
        frmContents.Activate()
        frmContents.Focus()
        Me.Cursor = Cursors.Default
        ' Polling starts only after the content is owned, so the first tick already sees it in
        ' OwnedForms.
        TimCheckChild.Enabled = True
    End Sub

    Private Sub showMenu(ByRef intIndex As Integer)
        mMenuShow = True
        mMenuIndex = intIndex
        ' Closing hands control to Form_FormClosed, which opens the menu because mMenuShow is now
        ' True.
        Me.Close()
    End Sub

    Private Sub showSubConnected()

        ' The same text is shown at the top-left and top-right corners only when MainSub is 1.
        If AppGlobal.DB.MainSub = 1 Then
            Dim strWord As String = AppGlobal.DB.GetSettingSubConnectingShowing()
            With Me.LblSubConnectedL
                .Top = 0
                .Left = 0
                .Text = strWord
                .Visible = True
            End With

            With Me.LblSubConnectedR
                .Top = 0
                ' The label is right-aligned using the form width at load time.
                .Left = Me.Width - .Width
                .Text = strWord
                .Visible = True
            End With
        End If

    End Sub
#End Region

End Class
End Namespace
