' Button column whose cells hold a Color through ControlEditDataGridColorButtonCell.
Namespace Mirenia
Public Class ControlEditDataGridColorButtonColumn
    Inherits DataGridViewButtonColumn

    Public Sub New()
        MyBase.New()
        CellTemplate = New ControlEditDataGridColorButtonCell()
        ValueType = GetType(Color)
    End Sub

End Class
End Namespace
