' Extends the Windows Forms combo box so that it switches between a normal pair and a focus pair
' of back and fore colours. It also carries the Tab and Enter key switches and the value check
' required by IControlBasis and IControlInputBasis. The four colour fields are the single source
' of truth. The public colour properties store into them, and OnGotFocus and OnLostFocus copy the
' matching pair into the base control. The setters write through at once only when that would not
' undo the current focus look. Selection changes are logged before the base event is raised.
Namespace Mirenia
''' <summary>
''' コンボボックス標準コントロール
''' </summary>
Public Class ControlBasisCombobox
    Inherits System.Windows.Forms.ComboBox
    Implements IControlBasis, IControlInputBasis


    ' ****************************************************************
    ' * メンバー変数
    ' ****************************************************************
    Private mBackFocus As New Color
    Private mBackNormal As New Color
    Private mForeFocus As New Color
    Private mForeNormal As New Color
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
        ' Focus colours start equal to the normal ones (black text on white), so gaining focus
        ' changes nothing visible until BackFocusColor or ForeFocusColor is set.
        mBackNormal = Color.White
        mForeNormal = Color.Black
        mBackFocus = mBackNormal
        mForeFocus = mForeNormal
        MyBase.BackColor = mBackNormal
        MyBase.ForeColor = mForeNormal

    End Sub

    ' ****************************************************************
    ' * プロパティー
    ' ****************************************************************
    ''' <summary>
    ''' フォーカス制御より、通常背景色がこちらにセットされる
    ''' </summary>
    Public Overloads Property BackColor As Color
        Get
            ' Returns the stored normal colour, not necessarily what is painted, because while
            ' focused the base colour holds mBackFocus. Since this is declared Overloads rather
            ' than Overrides, code that holds the control as a ComboBox or Control reaches the
            ' base property and bypasses this field.
            Return mBackNormal

        End Get
        Set(value As Color)
            mBackNormal = value

            ' フォーカスを持たれている場合には、背景色を設定しない
            If Me.FindForm() IsNot Nothing Then
                Dim ctl As Control = Me.FindForm.ActiveControl
                If ctl IsNot Nothing Then
                    If ctl.Equals(Me) Then
                        Return
                    End If
                End If
            End If
            MyBase.BackColor = mBackNormal

        End Set
    End Property
    Public Property BackFocusColor As Color
        Get
            Return mBackFocus

        End Get
        Set(value As Color)
            mBackFocus = value

            ' フォーカスを持たれている場合には、背景色を設定する
            If Me.FindForm() IsNot Nothing Then
                Dim ctl As Control = Me.FindForm.ActiveControl
                If ctl IsNot Nothing Then
                    If ctl.Equals(Me) Then
                        MyBase.BackColor = mBackFocus

                    End If
                End If
            End If

        End Set
    End Property
    ''' <summary>
    ''' フォーカス制御より、通常文字色がこちらにセットされる
    ''' </summary>
    Public Overloads Property ForeColor As Color
        Get
            Return mForeNormal
        End Get
        Set(value As Color)
            mForeNormal = value

            ' フォーカスを持たれている場合には、文字色を設定しない
            If Me.FindForm() IsNot Nothing Then
                Dim ctl As Control = Me.FindForm.ActiveControl
                If ctl IsNot Nothing Then
                    If ctl.Equals(Me) Then
                        Return
                    End If
                End If
            End If
            MyBase.ForeColor = mForeNormal
        End Set
    End Property
    Public Property ForeFocusColor As Color
        Get
            Return mForeFocus

        End Get
        Set(value As Color)
            mForeFocus = value

            ' フォーカスを持たれている場合には、文字色を設定する
            If Me.FindForm() IsNot Nothing Then
                Dim ctl As Control = Me.FindForm.ActiveControl
                If ctl IsNot Nothing Then
                    If ctl.Equals(Me) Then
                        MyBase.ForeColor = mForeFocus

                    End If
                End If
            End If

        End Set
    End Property
    Public ReadOnly Property HasValue As Boolean Implements IControlInputBasis.HasValue
        Get
            '選択されている項目がある場合そのコードを返します
            If String.IsNullOrEmpty(Me.Text) = False Then
                Return True
            Else
                If Me.SelectedItem IsNot Nothing Then
                    ' With empty text, a CodeItemString selection counts only if its Code is
                    ' non-empty; a selection of any other type falls through to False.
                    If TypeOf (Me.SelectedItem) Is CodeItemString Then
                        Return String.IsNullOrEmpty(CType(Me.SelectedItem, CodeItemString).Code) = False
                    ElseIf TypeOf (Me.SelectedItem) Is CodeItemInteger Then
                        Return CType(Me.SelectedItem, CodeItemInteger).Code >= Integer.MinValue
                    End If
                End If
            End If
            Return False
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
    ''' <summary>
    ''' ハイライト時変更
    ''' </summary>
    Protected Overrides Sub OnGotFocus(e As EventArgs)
        MyBase.OnGotFocus(e)
        ' The base handler runs first, then the focus pair replaces the painted colours;
        ' OnLostFocus restores the normal pair the same way.
        MyBase.BackColor = mBackFocus
        MyBase.ForeColor = mForeFocus

    End Sub
    ''' <summary>
    ''' 通常戻し
    ''' </summary>
    Protected Overrides Sub OnLostFocus(e As EventArgs)
        MyBase.OnLostFocus(e)
        MyBase.BackColor = mBackNormal
        MyBase.ForeColor = mForeNormal

    End Sub

    Protected Overrides Sub OnPreviewKeyDown(e As PreviewKeyDownEventArgs)
        MyBase.OnPreviewKeyDown(e)

        ' When UseKeyFocusTab is False, marking Tab as an input key keeps it from being handled as
        ' focus navigation and delivers it to the control's own key events. Ctrl and Alt
        ' combinations are left alone.
        If mUseKeyFocusTab = False And e.KeyCode = Keys.Tab Then
            If e.Control = False And e.Alt = False Then
                e.IsInputKey = True
            End If
        End If

        ' Enter is handled with the opposite switch: it becomes an input key only when
        ' UseKeyFocusEnter is True.
        If mUseKeyFocusEnter = True And e.KeyCode = Keys.Enter Then
            If e.Control = False And e.Alt = False Then
                e.IsInputKey = True
            End If
        End If
    End Sub
    Protected Overrides Sub OnSelectedIndexChanged(e As EventArgs)
        ' The operation is recorded only when a global log exists. The call comes before the base
        ' method, so the entry precedes whatever SelectedIndexChanged handlers do.
        If AppGlobal.OpeLog IsNot Nothing Then
            AppGlobal.OpeLog.AddLog_Operate(Me, Nothing, False, "", Nothing, Nothing)
        End If
        MyBase.OnSelectedIndexChanged(e)
    End Sub
End Class

End Namespace
