Namespace Mirenia
''' <summary>
''' Menu shown after login (Login and Background open it). One button per import screen, each shown
''' on a Background, which brings this menu back when the screen closes; the end button closes
''' Login, which ends the program.
''' </summary>
Public Class F2Menu
    Inherits FormBasis

    Public Sub New()
        Me.Text = "メニュー"
        addMenu("選挙マスタ取込", Function() New F3Import選挙)
        addMenu("投票区マスタ取込", Function() New F3Import投票区)
        addMenu("投票所マスタ取込", Function() New F3Import投票所)
        addMenu("選挙人名簿情報取込", Function() New F3Import名簿)
        addMenu("投票情報取込", Function() New F3Import投票)

        Dim btnEnd As New ControlBasisButton With {.Name = "BtnEnd", .Text = "終了", .Size = New Size(300, 40), .Location = New Point(18, 18 + Controls.Count * 50)}
        AddHandler btnEnd.Click, Sub() AppGlobal.LoginRef.Close()
        Controls.Add(btnEnd)
        ClientSize = New Size(336, 36 + Controls.Count * 50)
    End Sub

    Private Sub addMenu(caption As String, screen As Func(Of FormBasisContents))
        Dim btn As New ControlButtonMenu With {.Name = "BtnMenu" & (Controls.Count + 1), .Text = caption, .Size = New Size(300, 40), .Location = New Point(18, 18 + Controls.Count * 50)}
        AddHandler btn.Click, Sub()
                                  Dim back As New Background(screen(), FormIndex.管理_投票履歴管理データ取込)
                                  back.Show()
                                  Me.Close()
                              End Sub
        Controls.Add(btn)
    End Sub
End Class
End Namespace
