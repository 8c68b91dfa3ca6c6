' Extends the Windows Forms radio button so that its back colour, fore colour and font follow four
' states: focused or not, combined with checked or not. Every setter stores into its field and
' calls setView. The checked, focus and lost-focus events also call setView, so it is the one
' place that copies the current state's values into the base control. The normal BackColor,
' ForeColor and Font setters fill any still-empty focus or checked slot with the same value.
' Clicks are logged, and HasValue checks the sibling buttons in the parent.
Namespace Mirenia
''' <summary>RadioButton</summary>
Public Class ControlBasisRadioButton
    Inherits System.Windows.Forms.RadioButton
    Implements IControlBasis, IControlInputBasis

    ' ****************************************************************
    ' * メンバー変数
    ' ****************************************************************
    Private mBackFocus As New Color
    Private mBackNormal As New Color
    Private mForeFocus As New Color
    Private mForeNormal As New Color

    Private mFontNormal As Font = Nothing
    Private mFontFocus As Font = Nothing

    Private mCheckedBackFocus As New Color
    Private mCheckedBackNormal As New Color
    Private mCheckedForeFocus As New Color
    Private mCheckedForeNormal As New Color

    Private mCheckedFontNormal As Font = Nothing
    Private mCheckedFontFocus As Font = Nothing

    Private mUseKeyFocusEnter As Boolean = False
    Private mUseKeyFocusTab As Boolean = True
    Private mNeedValue As Boolean = False


    ' ****************************************************************
    ' * コンストラクタ
    ' ****************************************************************
    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    Public Sub New()

        ' Both normal fonts share one Font instance and both focus fonts share another. Until the
        ' checked fonts are set separately, checking the button changes no font, while focus
        ' switches the face to bold.
        mFontNormal = New Font("MS UI Gothic", 11.25!, FontStyle.Regular, GraphicsUnit.Point)
        mFontFocus = New Font("MS UI Gothic", 11.25!, FontStyle.Bold, GraphicsUnit.Point)

        mCheckedFontNormal = mFontNormal
        mCheckedFontFocus = mFontFocus

        ' The colour fields are still empty here, so the base colours are set to Color.Empty,
        ' which makes the control take its colours from its parent.
        Call setView()
    End Sub

    ' ****************************************************************
    ' * プロパティー
    ' ****************************************************************
#Region "Color"
    ''' <summary>フォーカス制御より、通常背景色がこちらにセットされる</summary>
    Public Property CheckedBackColor As Color
        Get
            Return mCheckedBackNormal
        End Get
        Set(value As Color)
            ' This is the colour for the unfocused checked state; setView repaints at once whether
            ' or not that state is current.
            mCheckedBackNormal = value
            Call setView()
        End Set
    End Property
    Public Property CheckedBackFocus As Color
        Get
            Return mCheckedBackFocus

        End Get
        Set(value As Color)
            mCheckedBackFocus = value
            Call setView()
        End Set
    End Property
    ''' <summary>フォーカス制御より、通常文字色がこちらにセットされる</summary>
    Public Property CheckedForeColor As Color
        Get
            Return mCheckedForeNormal
        End Get
        Set(value As Color)
            mCheckedForeNormal = value
            Call setView()
        End Set
    End Property
    Public Property CheckedForeFocusColor As Color
        Get
            Return mCheckedForeFocus

        End Get
        Set(value As Color)
            mCheckedForeFocus = value
            Call setView()
        End Set
    End Property

    Public Property CheckedFont As Font
        Get
            Return mCheckedFontNormal

        End Get
        Set(value As Font)
            ' Replacing the checked font stops it from sharing the normal font instance, so the
            ' checked and unchecked looks can then differ.
            mCheckedFontNormal = value
            Call setView()

        End Set
    End Property
    Public Property CheckedFocusFont As Font
        Get
            Return mCheckedFontFocus

        End Get
        Set(value As Font)
            mCheckedFontFocus = value
            Call setView()

        End Set
    End Property

#End Region
#Region "Color"
    ''' <summary>フォーカス制御より、通常背景色がこちらにセットされる</summary>
    Public Overloads Property BackColor As Color
        Get
            Return mBackNormal
        End Get
        Set(value As Color)
            ' フォーカスを持たれて居ない時は、こちらの色にする
            mBackNormal = value
            ' フォーカスあり/なしどちらがnullの場合には、同じものを設定する
            If value <> Nothing Then
                If mBackFocus = Nothing Then
                    mBackFocus = value
                End If

                If mCheckedBackNormal = Nothing Then
                    mCheckedBackNormal = value
                End If

                If mCheckedBackFocus = Nothing Then
                    mCheckedBackFocus = value
                End If
            End If

            Call setView()
        End Set
    End Property
    Public Property BackFocus As Color
        Get
            Return mBackFocus

        End Get
        Set(value As Color)
            mBackFocus = value
            Call setView()
        End Set
    End Property
    ''' <summary>フォーカス制御より、通常文字色がこちらにセットされる</summary>
    Public Overloads Property ForeColor As Color
        Get
            Return mForeNormal
        End Get
        Set(value As Color)
            ' フォーカスを持たれて居ない時は、こちらの色にする
            mForeNormal = value

            ' フォーカスあり/なしどちらがnullの場合には、同じものを設定する
            If value <> Nothing Then
                ' Text colours follow the same fill rule: only slots that are still empty take the
                ' new value, so a later ForeColor change leaves slots filled earlier untouched.
                If mForeFocus = Nothing Then
                    mForeFocus = value
                End If

                If mCheckedForeNormal = Nothing Then
                    mCheckedForeNormal = value
                End If

                If mCheckedForeFocus = Nothing Then
                    mCheckedForeFocus = value
                End If
            End If

            Call setView()
        End Set
    End Property

    Public Property ForeFocusColor As Color
        Get
            Return mForeFocus
        End Get
        Set(value As Color)
            mForeFocus = value
            Call setView()
        End Set
    End Property

    Public Overloads Property Font As Font
        Get
            Return mFontNormal
        End Get
        Set(value As Font)
            mFontNormal = value
            ' The constructor already fills all four font slots, so these fill-ins act only for a
            ' slot later set to Nothing. Otherwise, setting Font changes only the unchecked,
            ' unfocused font.
            If value IsNot Nothing Then
                If mFontFocus Is Nothing Then
                    mFontFocus = value
                End If

                If mCheckedFontNormal Is Nothing Then
                    mCheckedFontNormal = value
                End If

                If mCheckedFontFocus Is Nothing Then
                    mCheckedFontFocus = value
                End If
            End If
            Call setView()
        End Set
    End Property

    Public Property FocusFont As Font
        Get
            Return mFontFocus
        End Get
        Set(value As Font)
            mFontFocus = value
            Call setView()
        End Set
    End Property

#End Region
    ' ****************************************************************
    ' * プロパティー
    ' ****************************************************************
    Public ReadOnly Property HasValue As Boolean Implements IControlInputBasis.HasValue
        Get
            ' 親コンテナからRadioButtonを取得して、どれか選択されているか確認する
            If Me.Parent IsNot Nothing Then
                ' Any checked RadioButton among the parent's direct children, including buttons of
                ' other classes, makes this return True.
                For Each ctl As Control In Me.Parent.Controls
                    If TypeOf ctl Is RadioButton Then
                        If CType(ctl, RadioButton).Checked = True Then
                            Return True
                        End If
                    End If
                Next
            End If

            ' 自分がチェックされているか
            Return Me.Checked

        End Get
    End Property
    Public Property NeedValue As Boolean Implements IControlInputBasis.NeedValue
        Get
            Return mNeedValue
        End Get
        Set(value As Boolean)
            mNeedValue = value
        End Set
    End Property
    Public Property UseKeyFocusEnter As Boolean Implements IControlBasis.UseKeyFocusEnter
        Get
            Return mUseKeyFocusEnter

        End Get
        Set(value As Boolean)
            mUseKeyFocusEnter = value

        End Set
    End Property

    Public Property UseKeyFocusTab As Boolean Implements IControlBasis.UseKeyFocusTab
        Get
            Return mUseKeyFocusTab

        End Get
        Set(value As Boolean)
            mUseKeyFocusTab = value

        End Set
    End Property


    ' ****************************************************************
    ' * イベント
    ' ****************************************************************
    Protected Overrides Sub OnCheckedChanged(e As EventArgs)
        ' Checked changes, focus gain and focus loss each repaint through setView after the base
        ' handler, so the Checked and Focused values it reads are already updated.
        MyBase.OnCheckedChanged(e)
        Call setView()
    End Sub
    Protected Overrides Sub OnGotFocus(e As EventArgs)
        MyBase.OnGotFocus(e)
        Call setView()
    End Sub
    Protected Overrides Sub OnLostFocus(e As EventArgs)
        MyBase.OnLostFocus(e)
        Call setView()
    End Sub

    Protected Overrides Sub OnPreviewKeyDown(e As PreviewKeyDownEventArgs)
        MyBase.OnPreviewKeyDown(e)

        ' Tab becomes an input key when UseKeyFocusTab is False, and Enter when UseKeyFocusEnter
        ' is True. The key then goes to the button's key events instead of moving focus, and Ctrl
        ' and Alt combinations are untouched.
        If mUseKeyFocusTab = False And e.KeyCode = Keys.Tab Then
            If e.Control = False And e.Alt = False Then
                e.IsInputKey = True
            End If
        End If

        If mUseKeyFocusEnter = True And e.KeyCode = Keys.Enter Then
            If e.Control = False And e.Alt = False Then
                e.IsInputKey = True
            End If
        End If
    End Sub
    Protected Overrides Sub OnClick(e As EventArgs)
        ' Logging happens before the base OnClick, which for a radio button with AutoCheck may set
        ' Checked. The entry therefore precedes the check change and its handlers.
        If AppGlobal.OpeLog IsNot Nothing Then
            AppGlobal.OpeLog.AddLog_Operate(Me, Nothing, False, "", Nothing, Nothing)
        End If
        MyBase.OnClick(e)
    End Sub

    ''' <summary>
    ''' 自分のコンテナのフォント色を取得
    ''' </summary>
    Private Function getContainerFont() As Font
        If Me.Container Is Nothing = False Then
            If TypeOf (Me.Container) Is Control Then
                Return CType(Me.Container, Control).Font
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>表示を行う</summary>
    Private Sub setView()
        ' フォーカスがある時
        If Me.Focused = True Then
            ' チェックされている場合
            If Me.Checked = True Then
                ' Focused and checked uses the checked focus trio. The other three branches map
                ' focused and unchecked, unfocused and checked, and unfocused and unchecked to
                ' their own fields with no fallback, so an empty colour slot shows the ambient
                ' colour.
                MyBase.ForeColor = mCheckedForeFocus
                MyBase.BackColor = mCheckedBackFocus

                MyBase.Font = mCheckedFontFocus
            Else
                ' チェックされていない場合
                MyBase.ForeColor = mForeFocus
                MyBase.BackColor = mBackFocus

                MyBase.Font = mFontFocus
            End If
            ' フォーカスがない時
        Else

            ' チェックされている場合
            If Me.Checked = True Then
                MyBase.ForeColor = mCheckedForeNormal
                MyBase.BackColor = mCheckedBackNormal

                MyBase.Font = mCheckedFontNormal
            Else
                ' チェックされていない場合
                MyBase.ForeColor = mForeNormal
                MyBase.BackColor = mBackNormal

                MyBase.Font = mFontNormal
            End If


        End If
    End Sub
End Class

End Namespace
