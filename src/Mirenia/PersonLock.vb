' Holds the result of a lock attempt: the count from the attempt and a table of existing lock rows
' keyed by machine name in e_mcn. The lookups read that table to tell another machine's lock from
' this machine's own, and HasLockSelf combines them.
Namespace Mirenia
''' <summary>
''' ロック状況を示す
''' 情報だけを持つエンティティです
''' </summary>
Public Class PersonLock
    ''' <summary>
    ''' 初期状態で 0 以下のとき、別のロックがある事を示す
    ''' </summary>
    Public nowLockResult As Integer
    ''' <summary>
    ''' すでにロック状況受付に特定データがmacineNameをKeyに映し出されてる（各macineごとロックは１つしか）
    ''' </summary>
    Public alreadyLockes As DataTable
    Public Sub New(inserted As Integer, already As DataTable)
        Me.nowLockResult = inserted
        Me.alreadyLockes = already
    End Sub

    ''' <summary>
    ''' Returns the first row whose e_mcn differs from the given name, or Nothing when the table is
    ''' Nothing or has no such row.
    ''' </summary>
    Default Public ReadOnly Property OthersLock(myMacineName As String) As DataRow
        Get
            Return Me.alreadyLockes?.AsEnumerable.FirstOrDefault(
                Function(r) r.Field(Of String)("e_mcn") <> myMacineName)
        End Get
    End Property
    Public ReadOnly Property SelfLock(macineName As String) As DataRow
        Get
            Return Me.alreadyLockes?.AsEnumerable.FirstOrDefault(
                Function(r) r.Field(Of String)("e_mcn") = macineName)
        End Get
    End Property

    ''' <summary>
    ''' 自身のロックはあるか
    ''' </summary>
    ''' <param name="machineName">macineName</param>
    ''' <returns>true:ある、他のマシンにロックがある場合は結果は常に[false]</returns>
    Public Function HasLockSelf(machineName As String) As Boolean
        ' A positive result wins at once. Otherwise another machine's row means False; for
        ' example, a result of 0 with only this machine's row gives True.
        If CDbl(Me.nowLockResult) > 0 Then Return True
        ' すでに誰かにロックされている場合
        If Not OthersLock(machineName) Is Nothing Then Return False

        ' 自分のロック
        Dim self = SelfLock(machineName)
        Return self IsNot Nothing
    End Function
End Class
End Namespace
