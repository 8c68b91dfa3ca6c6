Imports System.Configuration
Imports System.Data.SqlClient
Imports System.Diagnostics
Imports System.Net
Imports System.Reflection
Imports System.Net.Sockets
Imports System.Threading
Imports System.Windows.Forms

''' <summary>
''' Test helper: starts the SQL Server stand-in (stubs/SqlServer) on a free 127.0.0.1 port with a
''' fresh SQLite database file in a temp folder and src/Mirenia/Database/schema.sql, waits for its
''' "listening" line, and points the program's ConnectSql at it (the running config file, and a
''' Mirenia.exe.config beside Application.StartupPath, which Login copies). Dispose stops it.
''' </summary>
Friend NotInheritable Class StandIn
    Implements IDisposable

    Public ReadOnly Port As Integer
    Public ReadOnly Folder As String
    ''' <summary>The stand-in's SQLite database file (readable with sqlite3 or Microsoft.Data.Sqlite).</summary>
    Public ReadOnly DbFile As String
    Public ReadOnly ConnectionString As String
    Private ReadOnly proc As Process
    Private ReadOnly errText As New StringBuilder
    Private Shared ReadOnly buildGate As New Object

    Public Shared Function RepoRoot() As String
        Dim d As String = AppDomain.CurrentDomain.BaseDirectory
        While d IsNot Nothing AndAlso Not File.Exists(Path.Combine(d, "All.sln"))
            d = Path.GetDirectoryName(d.TrimEnd("/"c, "\"c))
        End While
        If d Is Nothing Then Throw New InvalidOperationException("All.sln not found above " & AppDomain.CurrentDomain.BaseDirectory)
        Return d
    End Function

    Public Sub New()
        Dim root As String = RepoRoot()
        Dim dll As String = Path.Combine(root, "stubs", "SqlServer", "bin", "Debug", "net10.0", "SqlServer.dll")
        SyncLock buildGate
            If Not File.Exists(dll) Then
                Using b As Process = Process.Start(New ProcessStartInfo("dotnet", "build """ & Path.Combine(root, "stubs", "SqlServer") & """") With {.UseShellExecute = False})
                    b.WaitForExit()
                End Using
            End If
        End SyncLock
        Folder = Path.Combine(Path.GetTempPath(), "standin-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Folder)
        DbFile = Path.Combine(Folder, "mirenia.db")
        Dim schema As String = Path.Combine(root, "src", "Mirenia", "Database", "schema.sql")

        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start() : Port = CType(l.LocalEndpoint, IPEndPoint).Port : l.Stop()

        Dim ready As New ManualResetEvent(False)
        Dim psi As New ProcessStartInfo("dotnet", String.Format("""{0}"" {1} ""{2}"" ""{3}""", dll, Port, DbFile, schema)) With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        proc = New Process With {.StartInfo = psi}
        AddHandler proc.OutputDataReceived, Sub(s, e)
                                                If e.Data IsNot Nothing AndAlso e.Data.StartsWith("listening") Then ready.Set()
                                            End Sub
        AddHandler proc.ErrorDataReceived, Sub(s, e)
                                               If e.Data IsNot Nothing Then SyncLock errText : errText.AppendLine(e.Data) : End SyncLock
                                           End Sub
        proc.Start()
        proc.BeginOutputReadLine() : proc.BeginErrorReadLine()
        For i As Integer = 1 To 600
            If ready.WaitOne(100) OrElse proc.HasExited Then Exit For
        Next
        If Not ready.WaitOne(0) Then
            Dispose()
            Throw New InvalidOperationException("SQL Server stand-in did not start: " & errText.ToString)
        End If

        ConnectionString = "Data Source=127.0.0.1," & Port & ";Initial Catalog=mirenia;User ID=sa;Password=mirenia;"
        PointConfig(ConnectionString)
    End Sub

    ''' <summary>Rewrites ConnectSql in the running config file, refreshes the section, and puts the file beside the program as Mirenia.exe.config.</summary>
    Public Shared Sub PointConfig(cs As String)
        Dim file As String = AppDomain.CurrentDomain.SetupInformation.ConfigurationFile
        Dim cfg As Configuration = ConfigurationManager.OpenMappedExeConfiguration(New ExeConfigurationFileMap With {.ExeConfigFilename = file}, ConfigurationUserLevel.None)
        cfg.ConnectionStrings.ConnectionStrings.Remove("ConnectSql")
        cfg.ConnectionStrings.ConnectionStrings.Add(New ConnectionStringSettings("ConnectSql", cs, "System.Data.SqlClient"))
        cfg.Save(ConfigurationSaveMode.Modified)
        ConfigurationManager.RefreshSection("connectionStrings")
        ' Mono's RefreshSection does nothing (its ClientConfigurationSystem keeps the Configuration it
        ' read first): drop that cached Configuration so the next read loads the rewritten file.
        Dim sys As Object = GetType(ConfigurationManager).GetField("configSystem", BindingFlags.NonPublic Or BindingFlags.Static)?.GetValue(Nothing)
        sys?.GetType().GetField("cfg", BindingFlags.NonPublic Or BindingFlags.Instance)?.SetValue(sys, Nothing)
        Dim beside As String = Path.Combine(Application.StartupPath, "Mirenia.exe.config")
        If Path.GetFullPath(beside) <> Path.GetFullPath(file) Then IO.File.Copy(file, beside, True)
    End Sub

    ''' <summary>Fresh AppGlobal instances (no open connection, default settings, no user).</summary>
    Public Shared Sub ResetAppGlobal()
        Try : AppGlobal.DB.DestroyConnection() : Catch : End Try
        AppGlobal.DB = New Database
        AppGlobal.System = New SystemSetting
        AppGlobal.Terminal = New TerminalSetting
        AppGlobal.User = New UserAccount
        AppGlobal.Election = New ElectionInformation
        AppGlobal.Format = New FormatValue
        AppGlobal.OpeLog = New OperationLog
        AppGlobal.LoginRef = Nothing
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        SqlConnection.ClearAllPools()
        Try
            If Not proc.HasExited Then proc.Kill() : proc.WaitForExit(5000)
        Catch
        End Try
        proc.Dispose()
        Try : Directory.Delete(Folder, True) : Catch : End Try
    End Sub
End Class
