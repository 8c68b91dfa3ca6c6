Namespace Mirenia
''' <summary>
''' ラベルの表示の文字列が、幅をオーバーする場合に一行で書ききれるものはフォントの詰めを行う
''' </summary>
Public Class ControlBasisLabel
    Inherits System.Windows.Forms.Label
    Implements IControlFitFont

    ' ****************************************************************
    ' * メンバー変数
    ' ****************************************************************
    ''' <summary>一行で書ききれるものはフォントの詰めを行うか</summary>
    Private mUseFitFont As Boolean = True
    ''' <summary>フォント詰めする場合の基準になるフォント</summary>
    Private mFontBasis As Font = Nothing
    ''' <summary>詰めのために作成したフォント</summary>
    Private mFitFont As Font = Nothing


    ' ****************************************************************
    ' * プロパティー
    ' ****************************************************************
    ''' <summary>文字列セット時、フォントの詰めを行う</summary>
    Public Overloads Property Text As String
        Get
            Return MyBase.Text
        End Get
        Set(value As String)
            ' Overloads hides the base property. Text set through a Label-typed reference does not
            ' refit the font.
            MyBase.Text = value
            setFont()

        End Set
    End Property
    ''' <summary>一行で書ききれるものはフォントの詰めを行うか</summary>
    Public Property UseFitFont As Boolean Implements IControlFitFont.UseFitFont
        Get
            Return mUseFitFont
        End Get
        Set(value As Boolean)
            mUseFitFont = value
            ' Refit at once, so turning fitting off restores the base font immediately.
            setFont()

        End Set
    End Property
    ''' <summary>フォント取得（最大まで確認します）</summary>
    Private Function getFitBaseFont() As Font
        ' Walk up the parents until a font differs from Control.DefaultFont and is not the fitted
        ' font. If the top is reached without one, the default is used.
        Dim fo As Font = Nothing
        Dim ctl As Control = Me

        Do While fo Is Nothing
            If ctl.Font.Equals(Control.DefaultFont) = True OrElse ctl.Font Is mFitFont Then
                If ctl.Parent Is Nothing Then
                    ' DefaultFont のままだった場合
                    fo = Control.DefaultFont
                    Exit Do
                Else
                    ctl = ctl.Parent
                End If
            Else
                fo = ctl.Font
            End If
        Loop
        Return fo
    End Function
    ''' <summary>フォント設定</summary>
    Private Sub setFont()

        ' フォント取得（最大まで確認します）
        mFontBasis = getFitBaseFont()

        ' 初期値は、親コントロールのフォントがセットされます
        If mUseFitFont = False OrElse String.IsNullOrEmpty(Me.Text) OrElse Me.Text.Trim.Length < 1 Then
            ' With fitting off, or text empty or only whitespace, the base font is used unchanged.
            MyBase.Font = mFontBasis
            Exit Sub
        End If

        ' Measure with the base font rather than the current one, so repeated refits never shrink
        ' cumulatively.
        Dim g As Graphics = Me.CreateGraphics '描画用グラフィック
        Dim sz As SizeF = g.MeasureString(Me.Text, mFontBasis)
        g.Dispose()
        g = Nothing

        ' 表示文字列のサイズが、Label（Me）のサイズをオーバーする場合、フォントを小さくする
        If sz.Width <= Me.ClientRectangle.Width Then
            ' 表示のエリアの方が広い場合は、大きいフォントにしない
            MyBase.Font = mFontBasis
        Else
            ' Scale in proportion to the overflow. A 12pt base, text measuring 200px and a client
            ' width of 150px give 12 × 150 / 200 = 9pt. Fonts are only ever shrunk, never
            ' enlarged.
            Dim newFont As New Font(mFontBasis.FontFamily, mFontBasis.Size * (Me.ClientRectangle.Width / sz.Width), mFontBasis.Unit)
            MyBase.Font = newFont
            ' Font keeps its current object when the new one is equal, so only a font in use is kept.
            If MyBase.Font Is newFont Then
                If mFitFont IsNot Nothing Then mFitFont.Dispose()
                mFitFont = newFont
            Else
                newFont.Dispose()
            End If
        End If

    End Sub

End Class
End Namespace
