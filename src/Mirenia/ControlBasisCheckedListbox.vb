' Extends CheckedListBox with separate normal and focused colours, which OnGotFocus and
' OnLostFocus swap in. It also provides the Tab and Enter focus rules of IControlBasis and the
' HasValue and NeedValue members of IControlInputBasis. The colour setters check whether this
' control is its form's ActiveControl to decide whether to apply a value immediately. A normal
' colour set while the control is active waits for focus loss, and a focus colour set while
' inactive waits for focus. Each item check is logged to AppGlobal.OpeLog, when it exists, before
' ItemCheck is raised.
Namespace Mirenia
''' <summary>
''' テキスト入力パーツの是正を行います
''' </summary>
Public Class ControlBasisCheckedListbox
    Inherits CheckedListBox
    Implements IControlBasis, IControlInputBasis

    Private mBackFocus As Color = New Color
    Private mBackNormal As Color = New Color
    Private mForeFocus As Color = New Color
    Private mForeNormal As Color = New Color
    Private mUseKeyFocusEnter As Boolean = False
    Private mUseKeyFocusTab As Boolean = True
    ''' <summary>
    ''' Only stored and returned through NeedValue; nothing in this class reads it.
    ''' </summary>
    Private mNeedValue As Boolean = False

    ''' <summary>
    ''' The focus colours start equal to the normal ones, so gaining focus changes nothing until a
    ''' focus colour is set.
    ''' </summary>
    Public Sub New()
        mBackNormal = Color.White
        mForeNormal = Color.Black
        mBackFocus = mBackNormal
        mForeFocus = mForeNormal
        MyBase.BackColor = mBackNormal
        MyBase.ForeColor = mForeNormal
    End Sub

    ''' <summary>
    ''' 背景色の設定または取得を行います
    ''' </summary>
    ''' <value>背景色</value>
    ''' <returns>背景色を返します</returns>
    Public Overloads Property BackColor As Color
        Get
            Return mBackNormal
        End Get
        Set(value As Color)
            mBackNormal = value

            ' Without a form there is no active control to compare, so the colour is applied
            ' immediately.
            If Me.FindForm IsNot Nothing Then
                Dim activeControl As Control = Me.FindForm.ActiveControl
                If activeControl IsNot Nothing Then
                    ' While this control is active, the focus colour is showing. The new normal
                    ' colour is only stored, and OnLostFocus applies it later.
                    If activeControl.Equals(Me) Then Return
                End If
            End If
            MyBase.BackColor = mBackNormal
        End Set
    End Property

    ''' <summary>
    ''' フォーカス時の背景色の設定または取得を行います
    ''' </summary>
    ''' <value>フォーカス時の背景色</value>
    ''' <returns>フォーカス時の背景色を返します</returns>
    Public Overloads Property BackFocusColor As Color
        Get
            Return mBackFocus
        End Get
        Set(value As Color)
            mBackFocus = value

            If Me.FindForm IsNot Nothing Then
                Dim activeControl As Control = Me.FindForm.ActiveControl
                If activeControl IsNot Nothing Then
                    ' Applied only while this control is active. Otherwise OnGotFocus picks up the
                    ' stored value later.
                    If activeControl.Equals(Me) Then MyBase.BackColor = mBackFocus
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' 前景色の設定または取得を行います
    ''' </summary>
    ''' <value>前景色</value>
    ''' <returns>前景色を返します</returns>
    Public Overloads Property ForeColor As Color
        Get
            Return mForeNormal
        End Get
        Set(value As Color)
            mForeNormal = value

            If Me.FindForm IsNot Nothing Then
                Dim activeControl As Control = Me.FindForm.ActiveControl
                If activeControl IsNot Nothing Then
                    ' Same deferral as BackColor: the stored foreground waits for OnLostFocus
                    ' while this control is active.
                    If activeControl.Equals(Me) Then Return
                End If
            End If
            MyBase.ForeColor = mForeNormal
        End Set
    End Property

    ''' <summary>
    ''' フォーカス時の前景色の設定または取得を行います
    ''' </summary>
    ''' <value>フォーカス時の前景色</value>
    ''' <returns>フォーカス時の前景色を返します</returns>
    Public Overloads Property ForeFocusColor As Color
        Get
            Return mForeFocus
        End Get
        Set(value As Color)
            mForeFocus = value

            If Me.FindForm IsNot Nothing Then
                Dim activeControl As Control = Me.FindForm.ActiveControl
                If activeControl IsNot Nothing Then
                    If activeControl.Equals(Me) Then MyBase.ForeColor = mForeFocus
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' 値が保持されているかどうかを取得します
    ''' </summary>
    ''' <value>値が保持されているかどうか</value>
    ''' <returns>値が保持されているかどうかを返します</returns>
    Public ReadOnly Property HasValue As Boolean Implements IControlInputBasis.HasValue
        Get
            ' True once at least one item is checked. An empty list, or one with nothing checked,
            ' gives False.
            Return (Me.Items.Count > 0) AndAlso (CheckedIndices.Count > 0)
        End Get
    End Property

    ''' <summary>
    ''' IControlBasisテーブルの書き込み時に必須かどうか
    ''' (SAVEモードの使わないテーブルなどNothingでも可)
    ''' </summary>
    ''' <value>IControlBasisテーブルの書き込み時に必須かどうか</value>
    ''' <returns>IControlBasisテーブルの書き込み時に必須かどうかを返しま</returns>
    Public Property NeedValue As Boolean Implements IControlInputBasis.NeedValue
        Get
            Return mNeedValue
        End Get
        Set(value As Boolean)
            mNeedValue = value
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
    ''' フォーカスを取得した場合の処理を行います
    ''' </summary>
    ''' <param name="e">フォーカスを取得したイベントデータを含むイベント オブジェクト</param>
    Protected Overrides Sub OnGotFocus(ByVal e As System.EventArgs)
        MyBase.OnGotFocus(e)

        ' Applies the focus colours unconditionally, including any the setters deferred.
        MyBase.BackColor = mBackFocus
        MyBase.ForeColor = mForeFocus
    End Sub

    ''' <summary>
    ''' フォーカスを手放した場合の処理を行います
    ''' </summary>
    ''' <param name="e">フォーカスを手放したイベントデータを含むイベント オブジェクト</param>
    Protected Overrides Sub OnLostFocus(ByVal e As System.EventArgs)
        MyBase.OnLostFocus(e)

        ' Applies the normal colours, including any set while the control was active.
        MyBase.BackColor = mBackNormal
        MyBase.ForeColor = mForeNormal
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
    End Sub

    Protected Overrides Sub OnItemCheck(ByVal ice As System.Windows.Forms.ItemCheckEventArgs)
        ' POSログの出力
        If AppGlobal.OpeLog IsNot Nothing Then AppGlobal.OpeLog.AddLog_Operate(Me, Nothing, False, "", Nothing, Nothing)

        ' Logging comes before the base call, so the entry is written before ItemCheck handlers
        ' run and before the item's check state changes.
        MyBase.OnItemCheck(ice)
    End Sub
End Class
End Namespace
