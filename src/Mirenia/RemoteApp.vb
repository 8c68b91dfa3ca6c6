' Looks up the client computer name of the current user's remote session. GetRemoteName runs a
' session query through DoDos and captures its text output. It keeps the text after the '>' marker
' of the current session, collapses runs of spaces and takes the third field as the session id. It
' then reads CLIENTNAME from that session's subkey under the current user's volatile environment
' registry key. Each failure shows an error box and returns an empty string.
Namespace Mirenia
''' <summary>
''' セッションID 一覧を返す
''' </summary>
Public Class RemoteApp

    Private Enum EnumSessionId
        sessionname
        username
        id
        state
        kind
        device
    End Enum

    Private Const REGISTRY_VOLATILE_ENVIRONMENT As String = "HKEY_CURRENT_USER\Volatile Environment"
    Private Const CONST_CLIENTNAME As String = "CLIENTNAME"

    Private Const CONST_COMMAND_32 As String = "qwinsta %username%"
    Private Const CONST_COMMAND_64 As String = "query session %username%"

    ''' <summary>
    ''' 呼出し元のリモートの「ユーザー名」を返します
    ''' </summary>
    Public Function GetRemoteName() As String

        Dim _value As String = String.Empty
        Dim _SessionID As String = String.Empty
        Dim _ary_SessionID As String()
        Dim i As Integer

        ' 呼出し元のSessionID を取得
        Try
            _SessionID = DoDos()

        Catch ex As Exception
            MessageBox.Show("【セッションID の取得】に失敗しました。", "システムエラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return _value
        End Try

        ' はじめにクエリーが入っているので、それを取り除く
        ' クエリーの末尾が「ログオン時刻」
        _SessionID = Mid(_SessionID, _SessionID.IndexOf(">") + 2)

        ' SessionIDを分割しやすい形に変換
        For i = 0 To 5
            ' Each pass roughly halves every run of spaces, so six passes reduce runs of up to 64
            ' spaces to one, for example 64, 32, 16, 8, 4, 2, 1.
            _SessionID = _SessionID.Replace("  ", " ")
        Next

        ' SessionIDを、半角スペース区切りの配列にする
        _ary_SessionID = _SessionID.Split(Char.Parse(" "))

        ' The id sits at index 2, so at least three fields are needed. With fewer, the empty
        ' string is returned without reading the registry.
        If _ary_SessionID.Count < EnumSessionId.id + 1 Then Return _value

        ' 呼出し元のリモート端末名を取得
        Try
            ' Path.Combine adds a backslash, so session 2 reads "...\Volatile Environment\2".
            ' Registry.GetValue returns "default" when the value name is missing and Nothing when
            ' the key itself does not exist.
            _value = DirectCast(Microsoft.Win32.Registry.GetValue(System.IO.Path.Combine(REGISTRY_VOLATILE_ENVIRONMENT, _ary_SessionID(EnumSessionId.id)), CONST_CLIENTNAME, "default"), String)

        Catch ex As Exception
            MessageBox.Show("【リモート端末名の取得】に失敗しました。", "システムエラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return _value
        End Try
        Return _value

    End Function

    ''' <summary>
    ''' SessionIDの取得
    ''' </summary>
    Private Function DoDos() As String

        ' 実行コマンド・・32ビット用の「qwinsta」でもいいとは思いますが、区別をつけるために分けました。
        Const _command_32 As String = CONST_COMMAND_32
        Const _command_64 As String = CONST_COMMAND_64

        Dim _command As String
        ' IntPtr.Size is 4 only in a 32-bit process, which selects qwinsta. cmd expands %username%
        ' when it runs the command.
        If IntPtr.Size = 4 Then
            ' 32bitアプリケーションの場合
            _command = _command_32
        Else
            ' 64bitアプリケーションの場合
            _command = _command_64
        End If

        Dim p As Process = New Process()
        ' ComSpec holds the command interpreter's path, which is run with /c so it exits after the
        ' one command.
        p.StartInfo.FileName = Environment.GetEnvironmentVariable("ComSpec")

        ' 必要的にシェルは実行しないように
        p.StartInfo.UseShellExecute = False
        ' 標準出力を読み取れるように
        p.StartInfo.RedirectStandardOutput = True
        ' 標準入力を読み取らない
        p.StartInfo.RedirectStandardInput = False
        ' 窓を出さない
        p.StartInfo.CreateNoWindow = True
        ' シェルを経由してコマンドを実行
        p.StartInfo.Arguments = "/c " + _command
        p.Start()

        ' 標準出力を読み取る
        Dim b As String = p.StandardOutput.ReadToEnd

        ' The output is read to the end before WaitForExit, so the child process cannot stall on a
        ' full output pipe while this code waits for it.
        p.WaitForExit()
        p.Close()

        Return b

    End Function
End Class
End Namespace
