' Event arguments that carry a button text, a perform-click flag and an optional KeyEventArgs. All
' three are fixed at construction and exposed read-only.
Imports System.Windows.Forms

Namespace Mirenia
Public Class PreButtonClickEventArgs
    Inherits EventArgs

    Private mButtonText As String
    Private mIsPerformClick As Boolean
    Private mKeyEvent As KeyEventArgs

    ''' <summary>
    ''' The ByRef parameters are only read; nothing is written back to the caller's variables.
    ''' </summary>
    Public Sub New(ByRef strButtonText As String, ByRef bolPerformClick As Boolean, ByRef evtKey As KeyEventArgs)
        mButtonText = strButtonText
        mIsPerformClick = bolPerformClick
        mKeyEvent = evtKey
    End Sub
    Public ReadOnly Property ButtonText As String
        Get
            Return mButtonText
        End Get
    End Property
    Public ReadOnly Property KeyEvent As KeyEventArgs
        Get
            Return mKeyEvent
        End Get
    End Property
    Public ReadOnly Property IsKeyEvent As Boolean
        Get
            ' True only when a key event was supplied and the perform-click flag is also set.
            ' Without a key event it is False whatever the flag says.
            If mKeyEvent IsNot Nothing Then
                Return mIsPerformClick
            End If
            Return False
        End Get
    End Property
    Public ReadOnly Property IsPerformClick As Boolean
        Get
            Return mIsPerformClick
        End Get
    End Property
End Class
End Namespace
