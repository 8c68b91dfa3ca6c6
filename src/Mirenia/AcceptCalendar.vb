' Lets the user pick a date on a calendar and writes it, formatted by AppGlobal.Format.ToJP, into
' the text box or grid cell given at construction, then closes with OK. Cancel closes without
' writing anything. Set is enabled only when an owner form and a target were passed, so the
' parameterless constructor gives a view-only calendar. Double-clicking a date is detected by
' hand: MouseDown and DateSelected advance a shared stage counter, and any other event or a
' timeout resets it through clearCalenderDoubleClick.
Namespace Mirenia
Public Class AcceptCalendar
    Inherits FormBasis

    Private mTextbox As ControlBasisTextbox
    Private mGridCell As DataGridViewCell
    ''' <summary>
    ''' True only when an owner form and a text box or grid cell target exist; it mirrors
    ''' BtnSet.Enabled.
    ''' </summary>
    Private mEnabled As Boolean
    ''' <summary>
    ''' An empty format selects the default ToJP overload; otherwise the format and the era kind are
    ''' both passed to ToJP.
    ''' </summary>
    Private mFormat As String
    Private mFormatEra As EraNameTextKind
    ''' <summary>
    ''' Double-click stage: 0 is idle, 1 is first press, 2 is first date selected, 3 is second
    ''' press. A selection while at stage 3 sets the date.
    ''' </summary>
    Private mClickJudgmentCount As Integer
    ''' <summary>
    ''' Ticks of the first press. Clearing sets it to Date.MinValue.Ticks, which is 0, so the time
    ''' check fails until a new first press.
    ''' </summary>
    Private mFirstMouseDownTime As Long
    Private mFirstMouseDownPointX As Integer
    Private mFirstMouseDownPointY As Integer


    Public Sub New()

        Call initializeFormView(Nothing)

    End Sub

    ''' <summary>
    ''' Each data constructor stores one target and sets the other to Nothing, so BtnSet_Click
    ''' writes to that one place.
    ''' </summary>
    Public Sub New(ByRef txtDateInput As ControlBasisTextbox _
                 , ByRef frmOwner As FormBasis _
                 , Optional ByRef strFormatJP As String = "" _
                 , Optional ByRef enmFormatJPEra As EraNameTextKind = EraNameTextKind.NORMAL _
            )
        mTextbox = txtDateInput
        mGridCell = Nothing
        mFormat = strFormatJP
        mFormatEra = enmFormatJPEra

        Call initializeFormView(frmOwner)
    End Sub
    Public Sub New(ByRef celDateInput As DataGridViewCell _
                 , ByRef frmOwner As FormBasis _
                 , Optional ByRef strFormatJP As String = "" _
                 , Optional ByRef enmFormatJPEra As EraNameTextKind = EraNameTextKind.NORMAL _
            )
        mTextbox = Nothing
        mGridCell = celDateInput
        mFormat = strFormatJP
        mFormatEra = enmFormatJPEra

        Call initializeFormView(frmOwner)
    End Sub


#Region "イベント定義"
    Private Sub BtnCancel_Click(sender As Object, e As EventArgs) Handles BtnCancel.Click
        DialogResult = Windows.Forms.DialogResult.Cancel
        Close()
    End Sub
    Private Sub BtnSet_Click(sender As Object, e As EventArgs) Handles BtnSet.Click
        Dim strResult As String

        If mFormat.Length < 1 Then
            strResult = AppGlobal.Format.ToJP(Calender.SelectionStart)
        Else
            strResult = AppGlobal.Format.ToJP(Calender.SelectionStart, mFormat, mFormatEra)
        End If

        If mTextbox IsNot Nothing Then mTextbox.Text = strResult
        If mGridCell IsNot Nothing Then mGridCell.Value = strResult

        DialogResult = Windows.Forms.DialogResult.OK
        Close()
    End Sub
    ''' <summary>
    ''' Any change of the selected date restarts double-click detection.
    ''' </summary>
    Private Sub Calender_DateChanged(sender As Object, e As DateRangeEventArgs) Handles Calender.DateChanged
        Call clearCalenderDoubleClick()
    End Sub
    Private Sub Calender_DateSelected(sender As Object, e As DateRangeEventArgs) Handles Calender.DateSelected
        ' A selection soon after the first press, within the double-click time, moves to stage 2
        ' and keeps the recorded press.
        If mClickJudgmentCount = 1 Then
            If checkCalenderDoubleClickTime() Then
                mClickJudgmentCount = 2
                Return
            End If
        End If

        If mClickJudgmentCount = 3 Then
            If checkCalenderDoubleClickTime() Then
                ' Clearing before PerformClick leaves the counter idle for any later use of the
                ' calendar.
                Call clearCalenderDoubleClick()
                BtnSet.PerformClick()
                Return
            End If
        End If

        ' Any other selection, including one that arrives too late, restarts detection.
        Call clearCalenderDoubleClick()
    End Sub
    Private Sub Calender_GotFocus(sender As Object, e As EventArgs) Handles Calender.GotFocus
        Call clearCalenderDoubleClick()
    End Sub
    Private Sub Calender_MouseDown(sender As Object, e As MouseEventArgs) Handles Calender.MouseDown
        If e.Button <> Windows.Forms.MouseButtons.Left Then Return

        If mClickJudgmentCount <= 0 Then
            mClickJudgmentCount = 1
            mFirstMouseDownTime = Now.Ticks
            mFirstMouseDownPointX = e.X
            mFirstMouseDownPointY = e.Y
        Else
            If mClickJudgmentCount = 2 Then
                If checkCalenderDoubleClickTime() Then
                    ' Each axis is checked separately against the system double-click rectangle.
                    ' For example, with a width of 4, a first X of 100 and a second X of 103
                    ' passes, but 105 fails.
                    If Math.Abs(e.X - mFirstMouseDownPointX) <= SystemInformation.DoubleClickSize.Width Then
                        If Math.Abs(e.Y - mFirstMouseDownPointY) <= SystemInformation.DoubleClickSize.Height Then
                            mClickJudgmentCount = 3
                            Return
                        End If
                    End If
                End If
            End If

            Call clearCalenderDoubleClick()
        End If
    End Sub
    Private Function checkCalenderDoubleClickTime() As Boolean
        ' Ticks are 100 ns, so milliseconds times 10000 gives ticks. A 500 ms setting allows
        ' 5,000,000 ticks.
        Return Now.Ticks - mFirstMouseDownTime <= SystemInformation.DoubleClickTime * 10000
    End Function
    Private Sub clearCalenderDoubleClick()
        mClickJudgmentCount = 0
        Me.mFirstMouseDownTime = Date.MinValue.Ticks
        mFirstMouseDownPointX = Integer.MinValue
        mFirstMouseDownPointY = Integer.MinValue
    End Sub
#End Region

    Private Sub initializeFormView(ByRef frmOwner As FormBasis)

        ' この呼び出しはデザイナーで必要です。
        InitializeComponent()

        ' 編集可能とする
        mEnabled = frmOwner IsNot Nothing
        ' Or is used rather than OrElse, but both operands are simple null checks, so the result
        ' is the same.
        If mEnabled Then mEnabled = _
            (mTextbox IsNot Nothing) Or (mGridCell IsNot Nothing)
        BtnSet.Enabled = mEnabled

        ' 日付ダブルクリックのカウンタをクリア
        Call clearCalenderDoubleClick()

    End Sub


End Class
End Namespace
