Namespace Mirenia
''' <summary>
''' Process-wide shared instances, created when the class is first used.
''' </summary>
Public Class AppGlobal
    ''' <summary>
    ''' Unlike the instances below, this one is not created here, so it stays Nothing until some
    ''' code assigns it.
    ''' </summary>
    Public Shared OpeLog As OperationLog

    Public Shared RunDebug As Boolean = False

    ''' <summary>
    ''' Both references start as Nothing, so callers must check them before use.
    ''' </summary>
    Public Shared LoginRef As Login = Nothing
    Public Shared BackRef As Background = Nothing

    Public Shared DB As New Database
    Public Shared Format As New FormatValue
    Public Shared System As New SystemSetting
    Public Shared Terminal As New TerminalSetting
    Public Shared User As New UserAccount


    ''' <summary>
    ''' Marked Obsolete, so any use draws a compiler warning.
    ''' </summary>
    <Obsolete> Public Shared Msg As New MessageSetting

    Public Shared Election As New ElectionInformation

    ''' <summary>
    ''' Holds a one-character marker string, not an actual carriage return and line feed.
    ''' </summary>
    Public Const TEXT_CRLF As String = "↓"

    ''' <summary>
    ''' Starts empty; callers all share this one list.
    ''' </summary>
    Public Shared AutoExecInfo As New List(Of String)

    ''' <summary>
    ''' Always returns True.
    ''' </summary>
    Public Shared ReadOnly Property SystemModeBefore As Boolean
        Get
            Dim result As Boolean = False
            result = True

            Return result
        End Get
    End Property
End Class

Public Class TerminalSetting_

End Class

End Namespace
