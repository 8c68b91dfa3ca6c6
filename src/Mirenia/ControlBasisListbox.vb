' Extends the Windows Forms list box with the same normal and focus colour switching, Tab and
' Enter key handling and selection logging as the combo box. It adds a selection colour pair that
' is used when items are owner-drawn. OnDrawItem reads the same colour fields as the focus
' handlers, so a change to a colour field affects both the control's base colours and item
' painting. HasValue depends only on whether at least one item is selected.
Namespace Mirenia
''' <summary>標準リストボックス操作</summary>
Public Class ControlBasisListbox
    Inherits System.Windows.Forms.ListBox
    Implements IControlBasis, IControlInputBasis

    ' ****************************************************************
    ' * メンバー変数
    ' ****************************************************************
    Private mBackFocus As New Color
    Private mBackNormal As New Color
    Private mForeFocus As New Color
    Private mForeNormal As New Color
    ''' <summary>選択時背景色</summary>
    Private mSelectionBackColor As New Color
    ''' <summary>選択時文字色</summary>
    Private mSelectionForeColor As New Color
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
        ' Normal and focus colours start as black on white, and selected items default to black on
        ' yellow; only OnDrawItem uses the selection pair.
        mBackNormal = Color.White
        mForeNormal = Color.Black
        mBackFocus = mBackNormal
        mForeFocus = mForeNormal

        mSelectionBackColor = Color.Yellow
        mSelectionForeColor = Color.Black

        MyBase.BackColor = mBackNormal
        MyBase.ForeColor = mForeNormal

    End Sub


    ''' <summary>
    ''' Stores the normal colour and writes it to the base only when the control is not the form's
    ''' active control, leaving OnLostFocus to apply it later. As an Overloads member, it is skipped
    ''' by callers that hold a ListBox or Control reference.
    ''' </summary>
    Public Overloads Property BackColor As Color
        Get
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
    ''' <summary>
    ''' Sets the focus colour and paints it at once only while this control is the active control on
    ''' its form.
    ''' </summary>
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
            ' An empty list, or one with nothing selected, reports False.
            Return Me.Items.Count > 0 AndAlso Me.SelectedIndices.Count > 0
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
    ''' <summary>選択時背景色</summary>
    Public Property SelectionBackColor As Color
        Get
            Return mSelectionBackColor
        End Get
        Set(value As Color)
            ' The value is only stored; the new colour appears when items are next drawn, since
            ' nothing here invalidates the control.
            mSelectionBackColor = value
        End Set
    End Property
    ''' <summary>選択時文字色</summary>
    Public Property SelectionForeColor As Color
        Get
            Return mSelectionForeColor
        End Get
        Set(value As Color)
            mSelectionForeColor = value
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
    Protected Overrides Sub OnDrawItem(e As DrawItemEventArgs)
        ' The base ListBox raises this only in an owner-draw mode. The base handler runs first,
        ' then the item is repainted here over its bounds.
        MyBase.OnDrawItem(e)

        ' A negative index means there is no item to paint, and the count check guards the Items
        ' lookup below.
        If e.Index < 0 Then Return
        If Me.Items.Count < 1 Then Return

        Dim rctDraw As Rectangle = e.Bounds

        ' 描画する文字列
        Dim strDraw As String = Me.Items(e.Index).ToString()

        ' 背景色クリア
        Dim CBackColor As New Color

        '選択された項目の背景を描画する
        If (e.State And DrawItemState.Selected) = DrawItemState.Selected Then
            ' Selected takes precedence over Focus. An item that is both selected and focused gets
            ' mSelectionBackColor (yellow by default), and only a focused but unselected item uses
            ' mBackFocus.
            CBackColor = mSelectionBackColor
        ElseIf (e.State And DrawItemState.Focus) = DrawItemState.Focus Then
            CBackColor = mBackFocus
        Else
            CBackColor = mBackNormal
        End If

        ' The brush is disposed right after the fill, and the same variable is reused for the text
        ' brush below.
        Dim TempBrush As Brush = New SolidBrush(CBackColor)
        e.Graphics.FillRectangle(TempBrush, e.Bounds)
        TempBrush.Dispose()
        TempBrush = Nothing

        '文字列を描画する
        If strDraw.Length > 0 Then
            ' 文字列特色クリア
            Dim CForeColor As New Color

            '選択された項目の文字列を描画する
            If (e.State And DrawItemState.Selected) = DrawItemState.Selected Then
                ' Text colour follows the same precedence as the background, so selected text
                ' defaults to black on the yellow selection background.
                CForeColor = mSelectionForeColor
            ElseIf (e.State And DrawItemState.Focus) = DrawItemState.Focus Then
                CForeColor = mForeFocus
            Else
                CForeColor = mForeNormal
            End If

            TempBrush = New SolidBrush(CForeColor)
            ' Text is drawn from the item's top-left corner with the control's font, using a point
            ' rather than a layout rectangle, so it is not wrapped or trimmed to the item bounds.
            e.Graphics.DrawString(strDraw, Me.Font, TempBrush, rctDraw.X, rctDraw.Y)
            TempBrush.Dispose()
            TempBrush = Nothing

        End If
    End Sub
    ''' <summary>
    ''' ハイライト時変更
    ''' </summary>
    Protected Overrides Sub OnGotFocus(e As EventArgs)
        ' Switches the base colours to the focus pair; item rows painted by OnDrawItem make their
        ' own per-item colour choice instead.
        MyBase.OnGotFocus(e)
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

        ' Tab becomes an input key when UseKeyFocusTab is False, and Enter when UseKeyFocusEnter
        ' is True. The key then reaches the list box's own key events instead of moving focus,
        ' while Ctrl and Alt combinations keep their usual handling.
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
    Protected Overrides Sub OnSelectedIndexChanged(e As EventArgs)
        ' Logs the selection change through the global operation log, when one exists, before
        ' SelectedIndexChanged listeners run.
        If AppGlobal.OpeLog IsNot Nothing Then
            AppGlobal.OpeLog.AddLog_Operate(Me, Nothing, False, "", Nothing, Nothing)
        End If
        MyBase.OnSelectedIndexChanged(e)
    End Sub

End Class
End Namespace
