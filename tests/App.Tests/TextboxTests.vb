Imports System.Windows.Forms

''' <summary>ControlBasisTextbox as the screens use it: typed kana in a fixed IME mode, paste, and font fitting.</summary>
Public Class TextboxTests

    ''' <summary>Typing and paste go through the text box's own message handling (WM_CHAR, WM_PASTE).</summary>
    Private Class Box
        Inherits ControlBasisTextbox
        ''' <summary>
        ''' Sends WM_CHAR (&amp;H102) straight to WndProc, one message per character. This runs the
        ''' box's own character handling synchronously, without the Windows input queue.
        ''' </summary>
        Public Sub Type(text As String)
            For Each c As Char In text
                WndProc(Message.Create(Handle, &H102, New IntPtr(AscW(c)), IntPtr.Zero))
            Next
        End Sub
    End Class

    Private Class CodeBox
        Inherits ControlBasisTextboxCodeOnly
        Public Sub SendPaste()
            ' Sends WM_PASTE (&H302) straight to WndProc.
            WndProc(Message.Create(Handle, &H302, IntPtr.Zero, IntPtr.Zero))
        End Sub
    End Class

    <Fact>
    Public Sub KatakanaBox_MergesVoicingMarks_DropsOneWithNoVoicedForm_KeepsWidenedVoicedKana()
        Using host As New Form, box As New Box With {.ImeModeFixed = ImeMode.Katakana}
            host.Controls.Add(box)
            host.Show()
            ' Half-width ｶ followed by a half-width voicing mark becomes the single full-width ガ.
            box.Type("ｶﾞ")
            Assert.Equal("ガ", box.Text)
            ' ア has no voiced form, so the mark is dropped and only ア is added.
            box.Type("アﾞ")
            Assert.Equal("ガア", box.Text)
            ' Hiragana が is added as katakana ガ.
            box.Type("が")
            Assert.Equal("ガアガ", box.Text)
        End Using
    End Sub

    <Fact>
    Public Sub ReadOnlyCodeBox_RefusesPaste()
        Using host As New Form, box As New CodeBox With {.Text = "A1", .ReadOnly = True}
            host.Controls.Add(box)
            host.Show()
            ' The clipboard holds different text, so a changed value would show that the paste got
            ' through.
            Clipboard.SetText("B2")
            box.SendPaste()
            Assert.Equal("A1", box.Text)
        End Using
    End Sub

    <Fact>
    Public Sub FittedFont_ReturnsToBaseFont_WhenTextShortens()
        Using host As New Form, box As New Box With {.Width = 40}
            host.Controls.Add(box)
            host.Show()
            Dim size As Single = box.Font.Size
            ' At width 40, twenty-six letters do not fit at the base size, so the font shrinks.
            ' Going back to one letter must restore the original size, not keep the smaller one.
            box.Text = "ABCDEFGHIJKLMNOPQRSTUVWXYZ"
            Assert.True(box.Font.Size < size)
            box.Text = "A"
            Assert.Equal(size, box.Font.Size)
        End Using
    End Sub
End Class
