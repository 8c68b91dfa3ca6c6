' Declares the bracket styles GetItemValue puts around item names.
Namespace Mirenia
Partial Public Class OperationLog


    Public Enum eSeparationKind
        Normal
        None
        Number
    End Enum

End Class
End Namespace
