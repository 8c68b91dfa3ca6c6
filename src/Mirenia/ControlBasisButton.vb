' Extends Button so that it keeps separate normal, focused and disabled looks and applies them
' itself through setView whenever focus, enablement or a look property changes, optionally with
' inverted RGB colours. The shadowed BackColor, ForeColor, BackgroundImage and Font hold the
' normal look. They also seed the focus look the first time a non-empty value is set. A click is
' logged to AppGlobal.OpeLog and announced through PreClick before the base Click runs. PreClick
' reports whether the click came from PerformClick and carries the key event last given to
' SetFormKeyEvent. OnPreviewKeyDown can turn Tab, Enter or arrow keys into input keys so that they
' stop moving focus.
Namespace Mirenia
''' <summary>
''' ボタンパーツの是正を行います
''' </summary>
Public Class ControlBasisButton
    Inherits Button
    Implements IControlBasis

    ''' <summary>
    ''' Raised inside OnClick before the Click event, so its handlers run ahead of Click subscribers
    ''' on every click.
    ''' </summary>
    Public Event PreClick(ByVal sender As Object, ByVal e As PreButtonClickEventArgs)

    ''' <summary>
    ''' The colour fields start empty. The shadowed normal setters copy into the matching focus
    ''' field only while that field is still empty.
    ''' </summary>
    Private mBackFocus As Color = New Color
    Private mBackNormal As Color = New Color
    Private mForeFocus As Color = New Color
    Private mForeNormal As Color = New Color
    Private mBackImageFocus As Image = Nothing
    Private mBackImageNormal As Image = Nothing
    ''' <summary>
    ''' Used only while disabled. When it is Nothing, the background image applied last stays in
    ''' place.
    ''' </summary>
    Private mDisenabledImage As Image = Nothing
    Private mFontNormal As Font = Nothing
    Private mFontFocus As Font = Nothing
    Private mPaintFocusFrame As Boolean = True
    Private mUseKeyFocusEnter As Boolean = False
    Private mUseKeyFocusTab As Boolean = True
    Private mUseKeyFocusArrow As Boolean = False
    Private mIsInvertView As Boolean = False

    ''' <summary>
    ''' True only during this class's PerformClick, which lets OnClick tell programmatic clicks from
    ''' user clicks.
    ''' </summary>
    Private mIsPerformClick As Boolean = False

    ''' <summary>
    ''' This reference is passed into every PreClick until it is replaced. It is Nothing unless
    ''' SetFormKeyEvent was called.
    ''' </summary>
    Private mFormKeyEvent As KeyEventArgs = Nothing

    ''' <summary>
    ''' 背景色の設定または取得を行います
    ''' </summary>
    ''' <value>背景色</value>
    ''' <returns>背景色を返します</returns>
    Public Shadows Property BackColor As Color
        Get
            Return mBackNormal
        End Get
        Set(value As Color)
            mBackNormal = value
            ' Order matters. If BackFocus was set first, it is kept. If BackColor is set first,
            ' the focused look uses the same colour until BackFocus is set. BackgroundImage,
            ' ForeColor and Font follow the same rule.
            If mBackFocus = Nothing And Not value = Nothing Then
                mBackFocus = value
            End If
            setView()
        End Set
    End Property

    ''' <summary>
    ''' フォーカス時の背景色を取得または設定します
    ''' （現在は，コンストラクタの初期値と同じです）
    ''' </summary>
    ''' <value>編集時の背景色</value>
    ''' <returns>編集時の背景色を返します</returns>
    Public Property BackFocus As Color
        Get
            Return mBackFocus
        End Get
        Set(value As Color)
            mBackFocus = value
            setView()
        End Set
    End Property

    ''' <summary>
    ''' コントロールの背景画像を取得または設定します
    ''' </summary>
    ''' <value>コントロールの背景画像</value>
    ''' <returns>コントロールの背景画像を返します</returns>
    Public Shadows Property BackgroundImage As Image
        Get
            Return mBackImageNormal
        End Get
        Set(value As Image)
            mBackImageNormal = value
            If mBackImageFocus Is Nothing And Not value Is Nothing Then
                mBackImageFocus = value
            End If
            setView()
        End Set
    End Property

    ''' <summary>
    ''' フォーカス時の背景画像を取得または設定します
    ''' （現在は，コンストラクタの初期値と同じです）
    ''' </summary>
    ''' <value>編集時の背景画像</value>
    ''' <returns>編集時の背景画像を返します</returns>
    Public Property BackFocusImage As Image
        Get
            Return mBackImageFocus
        End Get
        Set(value As Image)
            mBackImageFocus = value
            setView()
        End Set
    End Property

    ''' <summary>
    ''' 前景色の設定または取得を行います
    ''' </summary>
    ''' <value>前景色</value>
    ''' <returns>前景色を返します</returns>
    Public Shadows Property ForeColor As Color
        Get
            Return mForeNormal
        End Get
        Set(value As Color)
            mForeNormal = value
            If mForeFocus = Nothing And Not value = Nothing Then
                mForeFocus = value
            End If
            setView()
        End Set
    End Property

    ''' <summary>
    ''' 編集時前景色の設定または取得を行います
    ''' </summary>
    ''' <value>編集時前景色</value>
    ''' <returns>編集時前景色を返します</returns>
    Public Shadows Property ForeFocusColor As Color
        Get
            Return mForeFocus
        End Get
        Set(value As Color)
            mForeFocus = value
            setView()
        End Set
    End Property

    ''' <summary>
    ''' 使用不可時の背景画像を取得または設定します
    ''' </summary>
    ''' <value>編集時の背景画像</value>
    ''' <returns>編集時の背景画像を返します</returns>
    Public Property DisenabledImage As Image
        Get
            Return mDisenabledImage
        End Get
        Set(value As Image)
            mDisenabledImage = value
            setView()
        End Set
    End Property

    ''' <summary>
    ''' フォントの設定または取得を行います
    ''' </summary>
    ''' <value>フォント</value>
    ''' <returns>フォントを返します</returns>
    Public Overloads Property Font As Font
        Get
            Return mFontNormal
        End Get
        Set(value As Font)
            mFontNormal = value
            If mFontFocus Is Nothing And Not value Is Nothing Then
                mFontFocus = value
            End If
            setView()
        End Set
    End Property

    ''' <summary>
    ''' 編集時フォントの設定または取得を行います
    ''' </summary>
    ''' <value>編集時フォント</value>
    ''' <returns>編集時フォントを返します</returns>
    Public Overloads Property FocusFont As Font
        Get
            Return mFontFocus
        End Get
        Set(value As Font)
            mFontFocus = value
            setView()
        End Set
    End Property

    ''' <summary>
    ''' 反転表示するかどうかを取得または設定します
    ''' </summary>
    ''' <value>反転表示するかどうか</value>
    ''' <returns>反転表示するかどうかを返します</returns>
    Public Property IsInvertView As Boolean
        Get
            Return mIsInvertView
        End Get
        Set(value As Boolean)
            ' Returns early on an unchanged value, so setView and the repaint are skipped.
            If mIsInvertView = value Then Return

            mIsInvertView = value
            setView()
        End Set
    End Property
    ''' <summary>
    ''' フォーカス枠を描画するかどうかを取得または設定します
    ''' </summary>
    ''' <value>フォーカス枠を描画するかどうか</value>
    ''' <returns>フォーカス枠を描画するかどうかを返します</returns>
    Public Property PaintFocusFrame As Boolean
        Get
            Return mPaintFocusFrame
        End Get
        Set(value As Boolean)
            mPaintFocusFrame = value
        End Set
    End Property

    ''' <summary>
    ''' フォーカスの方向キー移動の状態を取得または設定します
    ''' </summary>
    ''' <value>方向キー移動の状態</value>
    ''' <returns>方向キー移動の状態を返します</returns>
    Public Property UseKeyFocusArrow As Boolean
        Get
            Return mUseKeyFocusArrow
        End Get
        Set(value As Boolean)
            mUseKeyFocusArrow = value
        End Set
    End Property

    ''' <summary>
    ''' フォーカスをEnterキーで移すかどうかの状態を取得または設定します
    ''' </summary>
    ''' <value>Enterキーフォーカス移動の状態</value>
    ''' <returns>Enterキーフォーカス移動の状態を返します</returns>
    Public Property UseKeyFocusEnter As Boolean Implements IControlBasis.UseKeyFocusEnter
        Get
            Return mUseKeyFocusEnter
        End Get
        Set(value As Boolean)
            mUseKeyFocusEnter = value
        End Set
    End Property

    ''' <summary>
    ''' フォーカスをTabキーで移すかどうかの状態を取得または設定します
    ''' </summary>
    ''' <value>Tabキーフォーカス移動の状態</value>
    ''' <returns>Tabキーフォーカス移動の状態を返します</returns>
    Public Property UseKeyFocusTab As Boolean Implements IControlBasis.UseKeyFocusTab
        Get
            Return mUseKeyFocusTab
        End Get
        Set(value As Boolean)
            mUseKeyFocusTab = value
        End Set
    End Property

    ''' <summary>
    ''' プログラムからボタン押下を行います
    ''' </summary>
    Public Overloads Sub PerformClick()
        ' Overloads hides Button.PerformClick rather than overriding it. A call made through a
        ' Button-typed reference runs the base method and leaves this flag False.
        mIsPerformClick = True
        MyBase.PerformClick()
        mIsPerformClick = False
    End Sub

    ''' <summary>
    ''' フォームに存在するKeys.Enterにクリックメソッド登録をする場合のイベントを設定します
    ''' </summary>
    ''' <param name="evtKey">参照するフォーム上のイベント</param>
    Public Sub SetFormKeyEvent(ByRef evtKey As System.Windows.Forms.KeyEventArgs)
        ' Only the reference is stored, so PreClick receives whatever that KeyEventArgs object
        ' holds when the click happens.
        mFormKeyEvent = evtKey
    End Sub

    ''' <summary>
    ''' フォーカス枠の作成を行います
    ''' </summary>
    ''' <returns>作成状態を返します</returns>
    Protected Overrides ReadOnly Property ShowFocusCues As Boolean
        Get
            ' Returning False suppresses the focus rectangle even when the base would draw one.
            If mPaintFocusFrame Then
                Return MyBase.ShowFocusCues
            End If

            Return False
        End Get
    End Property

    ''' <summary>
    ''' POSログ出力を行いながらクリックイベントを発生させます
    ''' </summary>
    ''' <param name="e">クリックイベント発生元データを含むイベント オブジェクト</param>
    ''' <remarks>このため直接MyBase.OnClickを実行しないこと</remarks>
    Protected Overrides Sub OnClick(ByVal e As EventArgs)

        ' POSログの出力
        AppGlobal.OpeLog.AddLog_Operate(Me, Nothing, False, "", Nothing, Nothing)

        ' Each click runs in this order: the operation log, then PreClick, then the base OnClick,
        ' which raises Click.
        RaiseEvent PreClick(Me, New PreButtonClickEventArgs(Me.Text, mIsPerformClick, mFormKeyEvent))

        MyBase.OnClick(e)
    End Sub

    ''' <summary>
    ''' フォーカスを取得した場合の処理を行います
    ''' </summary>
    ''' <param name="e">フォーカスを取得したイベントデータを含むイベント オブジェクト</param>
    Protected Overrides Sub OnGotFocus(ByVal e As System.EventArgs)
        MyBase.OnGotFocus(e)

        ' Reapplies the look so the focused colours, image and font replace the normal ones.
        setView()
    End Sub

    ''' <summary>
    ''' フォーカスを手放した場合の処理を行います
    ''' </summary>
    ''' <param name="e">フォーカスを手放したイベントデータを含むイベント オブジェクト</param>
    Protected Overrides Sub OnLostFocus(ByVal e As System.EventArgs)
        MyBase.OnLostFocus(e)

        ' Restores the normal or disabled look once focus leaves.
        setView()
    End Sub

    ''' <summary>
    ''' 有効・無効の設定を行った場合のイベントです
    ''' </summary>
    ''' <param name="e">イベント データを格納しているEventArgsplainです</param>
    Protected Overrides Sub OnEnabledChanged(ByVal e As EventArgs)
        MyBase.OnEnabledChanged(e)

        ' Rerunning setView here swaps the disabled image in or out as Enabled changes.
        setView()
    End Sub

    ''' <summary>
    ''' プレビューキー押下が行われた場合のイベントです
    ''' </summary>
    ''' <param name="e">イベント データを格納しているEventArgsplainです</param>
    Protected Overrides Sub OnPreviewKeyDown(ByVal e As PreviewKeyDownEventArgs)
        MyBase.OnPreviewKeyDown(e)

        ' タブキーでのフォーカス移動の禁止
        If mUseKeyFocusTab = False And e.KeyCode = Keys.Tab Then
            If Not e.Control And Not e.Alt Then
                e.IsInputKey = True
            End If
        End If

        ' Enterキーでのフォーカス移動の禁止
        If mUseKeyFocusEnter And e.KeyCode = Keys.Return Then
            If Not e.Control And Not e.Alt Then
                e.IsInputKey = True
            End If
        End If

        ' 方向キーのフォーカス移動の禁止
        If mUseKeyFocusArrow Then
            ' Arrows are captured only with no modifier held. Shift, Ctrl or Alt with an arrow
            ' keeps the default handling.
            If Not e.Alt And Not e.Control And Not e.Shift Then
                Select Case e.KeyCode
                    Case Keys.Up, Keys.Down, Keys.Left, Keys.Right
                        e.IsInputKey = True
                End Select
            End If
        End If

    End Sub

    ''' <summary>
    ''' 色反転を行います
    ''' </summary>
    ''' <param name="colColor">変換元色</param>
    ''' <returns>変換後色を返します</returns>
    Private Function getInvertColor(ByRef colColor As Color) As Color
        ' Each channel becomes 255 minus itself, so (30, 144, 255) becomes (225, 111, 0). Math.Max
        ' never changes the result because channels lie between 0 and 255. Alpha is forced to
        ' fully opaque.
        Dim intR As Integer = Math.Max(Byte.MaxValue - colColor.R, 0)
        Dim intG As Integer = Math.Max(Byte.MaxValue - colColor.G, 0)
        Dim intB As Integer = Math.Max(Byte.MaxValue - colColor.B, 0)

        Return Color.FromArgb(Byte.MaxValue, intR, intG, intB)
    End Function

    ''' <summary>
    ''' フォーカス時の表示設定を行います
    ''' </summary>
    Private Sub setView()
        Dim objForeColor As Color
        Dim objBackColor As Color

        ' Focus takes precedence over the disabled state. Without focus, the disabled branch
        ' differs from the enabled one only by the optional disabled image.
        If MyBase.Focused Then
            objForeColor = mForeFocus
            objBackColor = mBackFocus
            MyBase.BackgroundImage = mBackImageFocus
            MyBase.Font = mFontFocus
        Else
            If MyBase.Enabled Then
                objForeColor = mForeNormal
                objBackColor = mBackNormal
                MyBase.BackgroundImage = mBackImageNormal
                MyBase.Font = mFontNormal
            Else
                objForeColor = mForeNormal
                objBackColor = mBackNormal
                If mDisenabledImage IsNot Nothing Then
                    MyBase.BackgroundImage = mDisenabledImage
                End If
                MyBase.Font = mFontNormal
            End If
        End If

        ' Inversion applies to whichever colour pair was chosen above, so focused and normal
        ' colours are both inverted.
        If mIsInvertView Then
            MyBase.ForeColor = getInvertColor(objForeColor)
            MyBase.BackColor = getInvertColor(objBackColor)
        Else
            MyBase.ForeColor = objForeColor
            MyBase.BackColor = objBackColor
        End If
    End Sub

End Class
End Namespace
