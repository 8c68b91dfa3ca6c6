Namespace Mirenia
Partial Class MessageDialog
    Inherits System.Windows.Forms.Form

    '================================================================================
    '   Form Component
    '================================================================================
    Protected ButtonOK As ControlBasisButton = Nothing
    Protected ButtonCancel As ControlBasisButton = Nothing
    Protected TextDetails As TextBox = Nothing

End Class
End Namespace
