Imports System.Collections.ObjectModel
Imports System.Data.SqlClient
Imports System.Reflection
Imports System.Threading
Imports System.Threading.Tasks
Imports System.Windows.Forms
Imports Microsoft.VisualBasic.ApplicationServices

''' <summary>The Login job on the SQL Server stand-in: connect, settings, messages, sign-on, operation log.</summary>
Public Class LoginTests
    Implements IDisposable

    ''' <summary>
    ''' One StandIn server per test instance: xUnit builds a new class instance for each test, so
    ''' every test starts on a fresh database file, and Dispose removes it.
    ''' </summary>
    Private ReadOnly sql As StandIn
    ''' <summary>
    ''' Holds the text of each message box the timer answered, in order. Tests compare it with
    ''' expected messages and join it into assertion messages, so a failure shows what the program
    ''' reported.
    ''' </summary>
    Private ReadOnly boxes As New List(Of String)
    ''' <summary>
    ''' A Windows Forms timer ticks on the UI thread, so it fires only while messages are being
    ''' processed (Pump, DoEvents, a dialog's loop). StartLogin starts it and Dispose stops it.
    ''' </summary>
    Private ReadOnly answer As New Windows.Forms.Timer With {.Interval = 100}

    ''' <summary>
    ''' Prepare copies the program files before the StandIn constructor rewrites the config.
    ''' ResetAppGlobal runs afterwards, so no connection or user left by an earlier test reaches
    ''' this one.
    ''' </summary>
    Public Sub New()
        ProgramFolder.Prepare()
        sql = New StandIn()
        StandIn.ResetAppGlobal()
        ' Message boxes are answered with OK; their text is kept.
        AddHandler answer.Tick, Sub()
                                    ' Only a visible dialog is answered, so a dialog that is
                                    ' closing but still listed in OpenForms is skipped.
                                    Dim q = Application.OpenForms.OfType(Of MessageDialog).FirstOrDefault(Function(f) f.Visible)
                                    If q Is Nothing Then Return
                                    boxes.Add(q.MessageText)
                                    ' Find searches child controls recursively; index 0 throws if
                                    ' the dialog has no ButtonOK.
                                    DirectCast(q.Controls.Find("ButtonOK", True)(0), Button).PerformClick()
                                End Sub
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        answer.Stop()
        ' OpenForms is copied to a list first because closing a form removes it from that
        ' collection during enumeration.
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            f.Close()
        Next
        ' Lets the close messages run before the globals are reset and the server process is
        ' killed.
        Application.DoEvents()
        StandIn.ResetAppGlobal()
        sql.Dispose()
    End Sub

    ''' <summary>Login reads My.Application.CommandLineArgs; under the test host they are set here.</summary>
    Private Shared Sub SetCommandLine(ParamArray args As String())
        ' Gets the My.Application instance through the non-public Application property of the
        ' program assembly's My.MyProject type.
        Dim app As Object = GetType(Login).Assembly.GetType("My.MyProject").GetProperty("Application", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
        ' CommandLineArgs returns this non-public collection, so setting it replaces the test
        ' host's own arguments.
        GetType(ConsoleApplicationBase).GetProperty("InternalCommandLine", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(app, New ReadOnlyCollection(Of String)(args))
    End Sub

    ''' <summary>
    ''' Processes Windows messages every 10 ms until done is true. It returns False after 30
    ''' seconds, so the caller's assertion fails instead of hanging.
    ''' </summary>
    Private Shared Function Pump(done As Func(Of Boolean)) As Boolean
        Dim sw As Stopwatch = Stopwatch.StartNew()
        While Not done()
            If sw.Elapsed.TotalSeconds > 30 Then Return False
            Application.DoEvents() : Thread.Sleep(10)
        End While
        Return True
    End Function

    Private Shared Function Menu() As F2Menu
        ' Only a visible F2Menu counts, so the menu must actually have been shown.
        Return Application.OpenForms.OfType(Of F2Menu).FirstOrDefault(Function(f) f.Visible)
    End Function

    ''' <summary>Shows Login with the given command line; message boxes are answered from now on.</summary>
    Private Function StartLogin(ParamArray args As String()) As Login
        ' The arguments and the answering timer must be in place before New Login, because Login
        ' reads the command line and may raise message boxes as soon as it loads.
        SetCommandLine(args)
        answer.Start()
        Dim f As New Login
        f.Show()
        Return f
    End Function

    Private Shared Sub SignOn(f As Login, id As String, pw As String)
        ' Waits until the ID box is enabled before typing into it.
        Assert.True(Pump(Function() f.Controls.Find("TxtLoginID", True)(0).Enabled))
        f.Controls.Find("TxtLoginID", True)(0).Text = id
        f.Controls.Find("TxtPassword", True)(0).Text = pw
        DirectCast(f.Controls.Find("BtnLogin", True)(0), Button).PerformClick()
        Application.DoEvents()
    End Sub

    Private Function Scalar(query As String) As Object
        ' Queries go straight to the StandIn server through its own connection, apart from the
        ' program's AppGlobal.DB.
        Using c As New SqlConnection(sql.ConnectionString), cmd As New SqlCommand(query, c)
            c.Open()
            Return cmd.ExecuteScalar()
        End Using
    End Function

    <Fact>
    Public Sub AutoSignOn_OpensF2Menu()
        Dim f As Login = StartLogin()
        ' With no arguments, Login signs on by itself. If no menu appears, the collected messages
        ' explain why.
        Assert.True(Pump(Function() Menu() IsNot Nothing), String.Join("; ", boxes))
        Assert.Equal("634", AppGlobal.User.UserID)
        Assert.False(f.Visible)
        ' Login loaded the settings (SENCOM) and the era table (和暦マスタ).
        Assert.Equal("東京都", AppGlobal.System.PrefectureName)
        Assert.Equal("令和2年5月6日", AppGlobal.Format.ToJP(New Date(2020, 5, 6)))
    End Sub

    <Fact>
    Public Sub SeededUser_WithPassword_OpensF2Menu()
        ' Here the credentials are typed in through SignOn instead of arriving on the command
        ' line.
        Dim f As Login = StartLogin("LOGINID", "")
        SignOn(f, "user01", "pass01")
        Assert.True(Pump(Function() Menu() IsNot Nothing), String.Join("; ", boxes))
        Assert.Equal("user01", AppGlobal.User.UserID)
    End Sub

    <Fact>
    Public Sub EmptyIdIsNotCounted_WrongPasswordIs_FourthClosesLogin()
        Dim f As Login = StartLogin("LOGINID", "")
        ' An empty ID gives only the prompt to enter an ID and does not count as a failure.
        SignOn(f, "", "")
        For i As Integer = 1 To 3
            SignOn(f, "user01", "wrong")
        Next
        ' After three wrong passwords, Login is still open.
        Assert.True(f.Visible)
        Assert.Equal({"ログインＩＤを入力してください。", "パスワードが違います。", "パスワードが違います。", "パスワードが違います。"}, boxes.Take(4).ToArray())
        ' The fourth wrong password disposes Login after a fifth message, and no menu opens.
        SignOn(f, "user01", "wrong")
        Assert.True(Pump(Function() f.IsDisposed))
        Assert.Equal(5, boxes.Count)
        Assert.Null(Menu())
    End Sub

    <Fact>
    Public Sub Setting_SavedInto汎用マスタ_ReadsBackThroughGetSetting()
        AppGlobal.DB.CreatConnection(0)
        Dim s As New SystemSetting
        s.GetSetting(AppGlobal.DB)
        s.OutputOpeLogToDB = True
        s.HasYubinDeliveryEnd = True
        s.SaveSetting(AppGlobal.DB)
        ' The execute-day setting is saved by an administrator only: JP (2000) plus place 15.
        Scalar("INSERT INTO [汎用マスタ] ([ID], [CodeI], [DataI], [DataS]) VALUES ('WKZ00', 7, 2015, '日前')")
        ' A fresh SystemSetting shows that the values come back from 汎用マスタ and not from s.
        Dim r As New SystemSetting
        r.GetSetting(AppGlobal.DB)
        Assert.True(r.OutputOpeLogToDB)
        Assert.True(r.HasYubinDeliveryEnd)
        Assert.Equal(AcceptExecuteDayKind.JP, r.AcceptExecuteDay)
        Assert.Equal(15, r.AcceptPlaceExecuteDay)
        ' OutputOpeLogToDB = True is stored as DataI 1 in the WKU00/37 row.
        Assert.Equal(1, CInt(Scalar("SELECT [DataI] FROM [汎用マスタ] WHERE [ID]='WKU00' AND [CodeI]=37")))
    End Sub

    <Fact>
    Public Sub CreateData_InsertsDefaultMessagesOnce()
        AppGlobal.DB.CreatConnection(0)
        Dim t As Task = New MessageSetting().CreateData()
        Assert.True(Pump(Function() t.IsCompleted))
        Dim n As Integer = CInt(Scalar("SELECT COUNT(*) FROM [メッセージマスタ]"))
        ' The table receives one row per MessageID member except one: a count of n members gives n
        ' − 1 rows.
        Assert.Equal([Enum].GetValues(GetType(MessageID)).Length - 1, n)
        ' A second run inserts nothing, so the row count stays n.
        t = New MessageSetting().CreateData()
        Assert.True(Pump(Function() t.IsCompleted))
        Assert.Equal(n, CInt(Scalar("SELECT COUNT(*) FROM [メッセージマスタ]")))
    End Sub

    <Fact>
    Public Sub FirstStart_TurnsOutputOpeLogToDBOn_LoginWritesSenacclog()
        ' Credentials on the command line let Login sign on without typing.
        StartLogin("LOGINID", "user01", "LOGINPSWD", "pass01")
        Assert.True(Pump(Function() Menu() IsNot Nothing), String.Join("; ", boxes))
        Assert.Equal(1, CInt(Scalar("SELECT [DataI] FROM [汎用マスタ] WHERE [ID]='WKU10' AND [CodeI]=40")))
        ' The password is logged as eight asterisks whatever its length: pass01 has six
        ' characters. The error count is 0.
        Assert.Equal("ログイン成功【パスワード】********【エラー回数】0", Scalar("SELECT [a_process] FROM [senacclog] WHERE [a_jcd]='user01' AND [a_operation]='認証'"))
    End Sub
End Class
