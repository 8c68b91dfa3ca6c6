Namespace Mirenia
' One import screen per link-data class. The base Shown handler connects mobjAdoDB first; these
' handlers run after it (registered later) and create the data class on that connection.

Public Class F3Import選挙
    Inherits F3ImportBase
    Private Sub Form_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        mData = New C連携ツールデータm選挙(mobjAdoDB, mBulkPath)
        Me.Text = mData.mDataName & "取込"
    End Sub
End Class

Public Class F3Import投票区
    Inherits F3ImportBase
    Private Sub Form_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        mData = New C連携ツールデータm投票区(mobjAdoDB, mBulkPath)
        Me.Text = mData.mDataName & "取込"
    End Sub
End Class

Public Class F3Import投票所
    Inherits F3ImportBase
    Private Sub Form_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        mData = New C連携ツールデータm投票所(mobjAdoDB, mBulkPath)
        Me.Text = mData.mDataName & "取込"
    End Sub
End Class

Public Class F3Import名簿
    Inherits F3ImportBase
    Private Sub Form_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        mData = New C連携ツールデータt名簿(mobjAdoDB, mBulkPath)
        Me.Text = mData.mDataName & "取込"
    End Sub
End Class

Public Class F3Import投票
    Inherits F3ImportBase
    Private Sub Form_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        mData = New C連携ツールデータt投票(mobjAdoDB, mBulkPath)
        Me.Text = mData.mDataName & "取込"
    End Sub
End Class
End Namespace
