' Shows a Color as a solid button swatch in a grid cell, while the grid reads the value back as
' six-digit hex text. The Value and Color setters and the grid's SetValue all go through
' setColorValue. It turns Color, hex-string or Integer input into mColor and then recolours the
' cell style. GetValue and ColorText read only mColor.
Namespace Mirenia
Public Class ControlEditDataGridColorButtonCell
    Inherits DataGridViewButtonCell

    ' グリッド表示用文字列
    Private Const COLOR_EMPTY_TEXT As String = "(未設定)"

    ''' <summary>
    ''' Holds the only colour state. It is either Color.Empty or fully opaque, and ColorText depends
    ''' on that.
    ''' </summary>
    Private mColor As Color = Color.Empty

    Public Sub New()
        MyBase.New()
        MyBase.Value = COLOR_EMPTY_TEXT
    End Sub

    ''' <summary>
    ''' This property shadows rather than overrides Value, so code holding the cell as a
    ''' DataGridViewCell reaches the base Value, which applies this conversion through SetValue.
    ''' </summary>
    Public Shadows Property Value As Object
        Get
            Return mColor
        End Get
        Set(value As Object)
            setColorValue(value)
        End Set
    End Property

    Public Property Color As Color
        Get
            Return mColor
        End Get
        Set(value As Color)
            setColorValue(value)
        End Set
    End Property

    Public ReadOnly Property ColorText As String
        Get
            If Not mColor.Equals(Color.Empty) Then
                ' With alpha 255, ToArgb is negative, so adding &H1000000 leaves the RGB bits:
                ' opaque red gives -65536 + 16777216 = 16711680, written "ff0000"; blue gives
                ' "ff", padded to "0000ff".
                Return Convert.ToString(mColor.ToArgb + &H1000000, 16).PadLeft(6, "0"c)
            End If
            Return String.Empty
        End Get
    End Property

    Protected Overrides Function GetValue(rowIndex As Integer) As Object
        ' The grid gets hex text here rather than the Color, or the placeholder when no colour is
        ' set.
        Dim val As String = ColorText
        If String.IsNullOrEmpty(val) Then
            val = COLOR_EMPTY_TEXT
        End If
        Return val
    End Function

    Protected Overrides Function SetValue(rowIndex As Integer, value As Object) As Boolean
        setColorValue(value)
        ' The raw value still reaches the base store, but reads answer from mColor, so they come
        ' back normalised.
        Return MyBase.SetValue(rowIndex, value)
    End Function

    Private Sub setColorValue(value As Object)
        If value Is Nothing Then
            mColor = Color.Empty
            setCellDisplay()
        Else
            If TypeOf value Is Color Then
                mColor = CType(value, Color)
                ' Any set colour is made opaque, so Transparent (alpha 0, RGB FFFFFF) becomes
                ' opaque white; Empty is left unchanged.
                If mColor.A < 255 And Not mColor.Equals(Color.Empty) Then
                    mColor = Color.FromArgb(255, mColor.R, mColor.G, mColor.B)
                End If
                setCellDisplay()
            Else
                Dim num As Integer = -1
                If TypeOf value Is String Then
                    Dim str As String = CType(value, String)
                    If str.Equals(COLOR_EMPTY_TEXT) = False Then
                        Try
                            num = Convert.ToInt32(str, 16)
                        Catch ex As Exception
                            num = -1
                        End Try
                    End If
                Else
                    If TypeOf value Is Integer Then
                        num = CInt(value)
                    End If
                End If

                ' The placeholder, unparsable text, other types and values outside 0 to FFFFFF all
                ' clear the colour. In range, subtracting &H1000000 sets alpha FF: "ff0000" gives
                ' 16711680 - 16777216 = -65536, opaque red.
                If num >= 0 And num <= &HFFFFFF Then
                    mColor = Color.FromArgb(-&H1000000 + num)
                Else
                    mColor = Color.Empty
                End If

                setCellDisplay()
            End If
        End If
    End Sub

    Private Sub setCellDisplay()
        If Not mColor.Equals(Color.Empty) Then
            ' Text and background share the colour, so the hex label is hidden and the button
            ' shows as a plain swatch, selected or not.
            Me.Style.BackColor = mColor
            Me.Style.SelectionBackColor = mColor
            Me.Style.ForeColor = mColor
            Me.Style.SelectionForeColor = mColor
        Else
            ' A cell not yet in a grid, such as the template, falls back to the system window
            ' colours.
            If Me.DataGridView IsNot Nothing Then
                Me.Style.BackColor = Me.DataGridView.DefaultCellStyle.BackColor
                Me.Style.SelectionBackColor = Me.DataGridView.DefaultCellStyle.SelectionBackColor
                Me.Style.ForeColor = Me.DataGridView.DefaultCellStyle.ForeColor
                Me.Style.SelectionForeColor = Me.DataGridView.DefaultCellStyle.SelectionForeColor
            Else
                Me.Style.BackColor = SystemColors.Window
                Me.Style.ForeColor = SystemColors.WindowText
                Me.Style.SelectionBackColor = SystemColors.Highlight
                Me.Style.SelectionForeColor = SystemColors.HighlightText
            End If
        End If
    End Sub

End Class
End Namespace
