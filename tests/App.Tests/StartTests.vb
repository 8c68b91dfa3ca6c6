Imports System.Threading
Imports System.Windows.Forms

''' <summary>The start job: clsMain.AppInit / AppEnd, the operation log and ErrorDef.csv.</summary>
Public Class StartTests

    ''' <summary>
    ''' Only the program files are copied; these tests start no database server.
    ''' </summary>
    Public Sub New()
        ProgramFolder.Prepare()
    End Sub

    Private Shared Function LogLines() As String()
        ' Reads today's log, OPELOG\LOG followed by yyyyMMdd and .csv under StartupPath, in
        ' Shift_JIS.
        Dim path As String = IO.Path.Combine(Application.StartupPath, "OPELOG", "LOG" & Date.Now.ToString("yyyyMMdd") & ".csv")
        Return File.ReadAllLines(path, Encoding.GetEncoding("Shift_JIS"))
    End Function

    <Fact>
    Public Sub AppInitAndAppEnd_LogStartAndEnd_ReadErrorDef_ReleaseMutex()
        Assert.True(clsMain.AppInit())
        ' Takes the last matching line because today's file may already hold lines from earlier
        ' runs.
        Assert.EndsWith(",INF,☆☆☆" & clsGlobal.g_VerInfo.Comments & "起動☆☆☆", LogLines().Last(Function(l) l.Contains("起動☆☆☆")))

        Dim msg As String = Nothing, desc As String = Nothing
        Assert.True(clsGlobal.g_ErrMng.GetErrorMsg(clsBa7nIf.IFERR_ERR_BUSYTIMEOUT, msg, desc))
        Assert.Equal("BUSYタイムアウト", msg)

        clsMain.AppEnd()
        Assert.EndsWith(",INF,★★★" & clsGlobal.g_VerInfo.Comments & "終了★★★", LogLines().Last())

        ' Released: another thread can take the mutex now.
        Dim taken As Boolean = False
        ' A mutex belongs to the thread that holds it, so the check runs on a new thread.
        ' WaitOne(0) succeeds only if AppEnd released the mutex, and the thread then releases it
        ' again.
        Dim t As New Thread(Sub()
                                taken = clsGlobal.g_AppMutex.WaitOne(0, False)
                                If taken Then clsGlobal.g_AppMutex.ReleaseMutex()
                            End Sub)
        t.Start() : t.Join()
        Assert.True(taken)
    End Sub

    <Fact>
    Public Sub GetErrorMsg_UnlistedCode_IsUndefined()
        Assert.True(clsGlobal.g_ErrMng.ReadErrorCsv())
        Dim msg As String = Nothing, desc As String = Nothing
        ' For a code absent from ErrorDef.csv, GetErrorMsg returns False and still fills msg.
        Assert.False(clsGlobal.g_ErrMng.GetErrorMsg(&H7FFF, msg, desc))
        Assert.Equal("未定義エラー", msg)
    End Sub
End Class
