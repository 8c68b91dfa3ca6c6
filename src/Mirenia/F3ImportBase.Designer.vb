Namespace Mirenia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class F3ImportBase
    Inherits Mirenia.FormBasisContents

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(F3ImportBase))
        Me.cmd参照 = New Mirenia.ControlBasisButton()
        Me.txtデータファイル = New Mirenia.ControlBasisTextbox()
        Me.cmdImport = New Mirenia.ControlBasisButton()
        Me.cmdBack = New Mirenia.ControlBasisButton()
        Me.lblProcess = New System.Windows.Forms.Label()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.SuspendLayout()
        '
        'cmd参照
        '
        Me.cmd参照.BackColor = System.Drawing.Color.FromArgb(CType(CType(51, Byte), Integer), CType(CType(153, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmd参照.BackFocus = System.Drawing.Color.FromArgb(CType(CType(51, Byte), Integer), CType(CType(153, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmd参照.BackFocusImage = Nothing
        Me.cmd参照.DisenabledImage = Nothing
        Me.cmd参照.FocusFont = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.cmd参照.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.cmd参照.ForeFocusColor = System.Drawing.Color.Empty
        Me.cmd参照.Image = CType(resources.GetObject("cmd参照.Image"), System.Drawing.Image)
        Me.cmd参照.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmd参照.IsInvertView = False
        Me.cmd参照.Location = New System.Drawing.Point(12, 47)
        Me.cmd参照.Name = "cmd参照"
        Me.cmd参照.PaintFocusFrame = True
        Me.cmd参照.Size = New System.Drawing.Size(90, 41)
        Me.cmd参照.TabIndex = 106
        Me.cmd参照.Text = " 参照"
        Me.cmd参照.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmd参照.UseKeyFocusArrow = False
        Me.cmd参照.UseKeyFocusEnter = False
        Me.cmd参照.UseKeyFocusTab = True
        Me.cmd参照.UseVisualStyleBackColor = False
        '
        'txtデータファイル
        '
        Me.txtデータファイル.BackColor = System.Drawing.Color.White
        Me.txtデータファイル.BackFocusColor = System.Drawing.Color.Empty
        Me.txtデータファイル.FocusAllSelect = False
        Me.txtデータファイル.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txtデータファイル.ForeColor = System.Drawing.Color.Black
        Me.txtデータファイル.ForeFocusColor = System.Drawing.Color.Empty
        Me.txtデータファイル.ImeModeFixed = System.Windows.Forms.ImeMode.NoControl
        Me.txtデータファイル.Location = New System.Drawing.Point(108, 58)
        Me.txtデータファイル.Name = "txtデータファイル"
        Me.txtデータファイル.NeedValue = False
        Me.txtデータファイル.PermitChars = ""
        Me.txtデータファイル.Size = New System.Drawing.Size(673, 22)
        Me.txtデータファイル.StopEnterBeep = False
        Me.txtデータファイル.TabIndex = 107
        Me.txtデータファイル.Text = "ファイル"
        Me.txtデータファイル.UseFitFont = False
        Me.txtデータファイル.UseKeyFocusEnter = False
        Me.txtデータファイル.UseKeyFocusTab = True
        Me.txtデータファイル.UseReadOnlyColor = True
        '
        'cmdImport
        '
        Me.cmdImport.BackColor = System.Drawing.Color.FromArgb(CType(CType(51, Byte), Integer), CType(CType(153, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdImport.BackFocus = System.Drawing.Color.FromArgb(CType(CType(51, Byte), Integer), CType(CType(153, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdImport.BackFocusImage = Nothing
        Me.cmdImport.DisenabledImage = Nothing
        Me.cmdImport.FocusFont = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.cmdImport.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.cmdImport.ForeFocusColor = System.Drawing.Color.Empty
        Me.cmdImport.Image = CType(resources.GetObject("cmdImport.Image"), System.Drawing.Image)
        Me.cmdImport.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdImport.IsInvertView = False
        Me.cmdImport.Location = New System.Drawing.Point(12, 195)
        Me.cmdImport.Name = "cmdImport"
        Me.cmdImport.PaintFocusFrame = True
        Me.cmdImport.Size = New System.Drawing.Size(217, 63)
        Me.cmdImport.TabIndex = 109
        Me.cmdImport.Text = "連携データ取込"
        Me.cmdImport.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdImport.UseKeyFocusArrow = False
        Me.cmdImport.UseKeyFocusEnter = False
        Me.cmdImport.UseKeyFocusTab = True
        Me.cmdImport.UseVisualStyleBackColor = False
        '
        'cmdBack
        '
        Me.cmdBack.BackColor = System.Drawing.Color.FromArgb(CType(CType(51, Byte), Integer), CType(CType(153, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdBack.BackFocus = System.Drawing.Color.FromArgb(CType(CType(51, Byte), Integer), CType(CType(153, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdBack.BackFocusImage = Nothing
        Me.cmdBack.DisenabledImage = Nothing
        Me.cmdBack.FocusFont = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.cmdBack.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.cmdBack.ForeFocusColor = System.Drawing.Color.Empty
        Me.cmdBack.Image = CType(resources.GetObject("cmdBack.Image"), System.Drawing.Image)
        Me.cmdBack.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdBack.IsInvertView = False
        Me.cmdBack.Location = New System.Drawing.Point(564, 195)
        Me.cmdBack.Name = "cmdBack"
        Me.cmdBack.PaintFocusFrame = True
        Me.cmdBack.Size = New System.Drawing.Size(217, 63)
        Me.cmdBack.TabIndex = 110
        Me.cmdBack.Text = "戻る"
        Me.cmdBack.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdBack.UseKeyFocusArrow = False
        Me.cmdBack.UseKeyFocusEnter = False
        Me.cmdBack.UseKeyFocusTab = True
        Me.cmdBack.UseVisualStyleBackColor = False
        '
        'lblProcess
        '
        Me.lblProcess.BackColor = System.Drawing.Color.Transparent
        Me.lblProcess.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblProcess.Font = New System.Drawing.Font("MS UI Gothic", 32.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblProcess.Location = New System.Drawing.Point(110, 118)
        Me.lblProcess.Name = "lblProcess"
        Me.lblProcess.Size = New System.Drawing.Size(671, 43)
        Me.lblProcess.TabIndex = 111
        Me.lblProcess.Text = "Title"
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(108, 13)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(673, 23)
        Me.ProgressBar1.Style = System.Windows.Forms.ProgressBarStyle.Marquee
        Me.ProgressBar1.TabIndex = 112
        Me.ProgressBar1.Visible = False
        '
        'F3ImportBase
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(793, 270)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.lblProcess)
        Me.Controls.Add(Me.cmdBack)
        Me.Controls.Add(Me.cmdImport)
        Me.Controls.Add(Me.cmd参照)
        Me.Controls.Add(Me.txtデータファイル)
        Me.HelpButton = False
        Me.Name = "F3ImportBase"
        Me.Text = "Inportbase"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents cmd参照 As ControlBasisButton
    Friend WithEvents txtデータファイル As ControlBasisTextbox
    Friend WithEvents cmdImport As ControlBasisButton
    Friend WithEvents cmdBack As ControlBasisButton
    Friend WithEvents lblProcess As Label
    Friend WithEvents ProgressBar1 As ProgressBar
End Class
End Namespace
