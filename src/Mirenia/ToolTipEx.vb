' Shows tooltips in a chosen font by drawing them itself. The constructor turns on owner drawing
' and stores the font. The Popup handler then sizes the tip by measuring its text, and the Draw
' handler paints the background, border and centred text into that size. Both handlers write trace
' lines through innerLog and catch drawing errors rather than let them escape.
Namespace Mirenia
    ''' <summary>フォントを指定できるツールチップです。</summary>
    Public Class ToolTipEx
        Inherits System.Windows.Forms.ToolTip
        ''' <summary>
        ''' Draw paints with this font, while Popup measures with a copy one point larger.
        ''' </summary>
        Private myFont As Font = Nothing

        ''' <summary>
        ''' コンストラクタ
        ''' </summary>
        ''' <param name="pFont">ツールチップに使用するフォント</param>
        Public Sub New(Optional ByVal pFont As Font = Nothing)
            MyBase.New
            Me.InitialDelay = 100       '初期遅れを小さくしとく
            Me.AutoPopDelay = 10000     '表示時間を長めに
            Me.ReshowDelay = 10         'ツールチップ共通に現れる遅延は小さくしとく
            ' Without OwnerDraw the Draw event is not raised, and the stored font would go unused.
            Me.OwnerDraw = True         'OwnerDrawをtrueに
            If pFont Is Nothing Then
                Me.myFont = New Font("MS UI Gothic", 12.0F)
            Else
                Me.myFont = pFont
            End If
        End Sub

        ''' <summary>
        ''' ツールチップ表示前にサイズを計測します
        ''' </summary>
        Private Sub ToolTipEx_Popup(ByVal sender As Object, ByVal e As System.Windows.Forms.PopupEventArgs) Handles Me.Popup
            innerLog("ToolTipEx_Popup")
            ' Measuring one point larger than the drawing font leaves a margin around the text.
            ' For example, a 12-point font is measured at 13 points.
            Using fTmp As New Font(myFont.Name, myFont.Size + 1)
                Try
                    ' If measuring fails, ToolTipSize keeps the size the framework proposed.
                    e.ToolTipSize = TextRenderer.MeasureText(MyBase.GetToolTip(e.AssociatedControl), fTmp)
                Catch ex As Exception
                    Me.innerLog("ToolTipEx_Popup ex:" & ex.Message)
                End Try
            End Using
        End Sub

        ''' <summary>
        ''' ツールチップを描画します
        ''' </summary>
        Private Sub ToolTipEx_Draw(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawToolTipEventArgs) Handles Me.Draw
            innerLog("ToolTipEx_Draw")
            ' 背景色
            e.Graphics.FillRectangle(SystemBrushes.Info, e.Bounds)
            ' 境界線描画
            e.DrawBorder()
            Using sf As New StringFormat()
                sf.Alignment = StringAlignment.Center 'テキスト中央揃え
                sf.LineAlignment = StringAlignment.Center '上下中央に配置
                sf.HotkeyPrefix = System.Drawing.Text.HotkeyPrefix.None 'アルファベットのアンダーバーに従わない
                ' NoWrap keeps the text on the lines that Popup measured instead of wrapping it
                ' inside the bounds.
                sf.FormatFlags = StringFormatFlags.NoWrap '改行しない
                Try
                    ' 文字描画
                    e.Graphics.DrawString(e.ToolTipText, myFont, SystemBrushes.InfoText, e.Bounds, sf)
                Catch ex As Exception
                    Me.innerLog("ToolTipEx_Draw ex:" & ex.Message)
                End Try
            End Using
        End Sub

        ''' <summary>
        ''' ログ作成
        ''' </summary>
        ''' <param name="pLog">ログ</param>
        Private Sub innerLog(ByVal pLog As String)
            ' Debug.WriteLine only emits output in builds with DEBUG defined. Each line is
            ' prefixed with the time down to milliseconds.
            System.Diagnostics.Debug.WriteLine(Now.ToString("HH:mm:ss fff") & " " & pLog)
        End Sub
    End Class
End Namespace
