' Background worker that prepares a log folder beside the executable. SaveReport stores the given
' worker in the WithEvents ProcessThread field, then starts it with the path. The DoWork handler
' is bound through that field, so it only fires for the worker that was passed in.
Imports System.ComponentModel
Imports System.IO
Imports System.Reflection

Namespace Mirenia
Public Class CustomBackgroundWorker
    Inherits BackgroundWorker

    Private WithEvents ProcessThread As CustomBackgroundWorker

    Public Sub New()
        Me.WorkerReportsProgress = True
        Me.WorkerSupportsCancellation = True
    End Sub

    Public Sub SaveReport(bg As CustomBackgroundWorker, path As String)
        Dim args As String() = New String(0) {path}

        Me.ProcessThread = bg
        ProcessThread.RunWorkerAsync(args)
    End Sub

    Private Sub ProcessThread_DoWork(sender As Object,
                                    e As System.ComponentModel.DoWorkEventArgs) Handles ProcessThread.DoWork
        Dim param As String() = CType(e.Argument, String())

        Dim filelist As String() = New String(0) {Path.GetFileName(param(0))}

        Dim saveDir = AppGlobal.System.BackgroundLogDirPath
        Dim applocalpath As String = Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location)
        Dim uploaddir As String = Path.Combine(applocalpath, saveDir)

        ' If a file has the folder's name, the job ends with no Result. Otherwise the folder is
        ' created.
        If File.Exists(uploaddir) Then
            Exit Sub
        Else
            Directory.CreateDirectory(uploaddir)
        End If

        '出力先パス
        Dim uploadpath As String = Path.Combine(uploaddir, DateTime.Now.ToString("yyyyMMddHHmmss") & "_期日前当日投票システム_" & AppGlobal.User.UserID & ".zip")

        e.Result = "処理完了"
    End Sub

End Class
End Namespace
