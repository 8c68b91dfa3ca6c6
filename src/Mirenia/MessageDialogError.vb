' Shows error dialogs and appends matching records to per-day, per-computer log files. Callers
' either call ActionFormat with an exception, which picks the sound, icon and whether to log, or
' fill the message fields directly; then they call a Show overload. Show first passes the message,
' exception, source and database command to Output, which builds an ErrorLogText and hands it to
' writeLogText. Records that cannot be written are queued and written first on the next successful
' write. Show then builds the visible text and clears the message state, disposing any held
' command. MessageDialogErrorException carries an action kind, SQL text and database index, and
' MessageEffector plays sounds and forwards background flashes.
Imports System.Media
Imports System.Data.Common
Imports System.Text
Imports System.IO
Imports Mirenia

Namespace Mirenia
Public Class MessageDialogError
    Inherits MessageDialog

    ''' <summary>
    ''' Log file name prefixes, chosen by sender in getLogHeader; PRINT has its own constant but
    ''' getLogHeader sends PRINT to the common prefix.
    ''' </summary>
    Private Const LOG_HEADER_COMMON As String = "comm"
    Private Const LOG_HEADER_ACCEPT As String = "acpt"
    Private Const LOG_HEADER_HOST As String = "host"
    Private Const LOG_HEADER_PRINT As String = "comm"

    ''' <summary>
    ''' Sender labels that getLogErrorName puts in front of an action label to form the logged error
    ''' kind.
    ''' </summary>
    Private Const LOG_SENDER_COMMON As String = "一般"
    Private Const LOG_SENDER_ACCEPT As String = "受付画面"
    Private Const LOG_SENDER_HOST As String = "ホストデータ操作"
    Private Const LOG_SENDER_PRINT As String = "帳票印刷"

    ''' <summary>
    ''' Action labels appended after the sender label, one per ErrorActionKind, with the common
    ''' label for any other value.
    ''' </summary>
    Private Const LOG_ACTION_COMMON As String = "(一般不正)"
    Private Const LOG_ACTION_DB_CONNECT As String = "(データベース接続時エラー)"
    Private Const LOG_ACTION_DB_SELECT As String = "(データ取得時エラー)"
    Private Const LOG_ACTION_DB_UPDATE As String = "(データ更新時エラー)"
    Private Const LOG_ACTION_EXECUTE As String = "(その他のエラー)"

    Private Const MESSAGE_TRACE_PAUSE As String = "----------"
    
    ''' <summary>
    ''' Written as the operator ID when no account is given or its UserID is empty.
    ''' </summary>
    Private Const LOG_USERID_EMPTY As String = "(未設定)"
    ''' <summary>
    ''' Used only to format the date in the log file name, so the date is written with the en-US
    ''' culture's calendar whatever the machine culture is.
    ''' </summary>
    Private LOG_DATEFORMAT As New System.Globalization.CultureInfo("en-US", False)

    ''' <summary>
    ''' Current message state. Output reads it, Show displays it, and ClearMessage resets it after
    ''' every Show.
    ''' </summary>
    Private mMessageText As String = Nothing
    Private mMessageException As Exception = Nothing
    Private mMessageSource As String = Nothing
    Private mMessageDbCommand As DbCommand = Nothing

    Private mLogDirectoryPath As String = Nothing
    ''' <summary>
    ''' Only when True does Output write anything. ActionFormat overwrites it, so a caller who wants
    ''' another value must set it after ActionFormat.
    ''' </summary>
    Private mLogOutput As Boolean = False
    Private mLogErrorSender As ErrorSenderKind = ErrorSenderKind.COMMON
    Private mLogErrorAction As ErrorActionKind = ErrorActionKind.COMMON
    Private mUserID As String = String.Empty

    ''' <summary>
    ''' ErrorLogText records whose write failed. writeLogText writes them in their original order
    ''' before the next record and removes each one once it is written.
    ''' </summary>
    Private mUnWriteLog As ArrayList = Nothing

    ''' <summary>
    ''' Format runs with the default COMMON sender so the title, colours and cleared state are set
    ''' even if the caller never calls Format. With no Owner yet, the title falls back to the system
    ''' name.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        Me.mUnWriteLog = New ArrayList
        Me.Format(Me.mLogErrorSender)
    End Sub


    Public Property LogErrorAction() As ErrorActionKind
        Get
            Return Me.mLogErrorAction
        End Get
        Set(ByVal value As ErrorActionKind)
            Me.mLogErrorAction = value
        End Set
    End Property
    Public Property LogErrorSender() As ErrorSenderKind
        Get
            Return Me.mLogErrorSender
        End Get
        Set(ByVal value As ErrorSenderKind)
            Me.mLogErrorSender = value
        End Set
    End Property
    Public Property LogDirectoryPath() As String
        Get
            Return Me.mLogDirectoryPath
        End Get
        Set(ByVal value As String)
            Me.mLogDirectoryPath = value
        End Set
    End Property
    Public Property LogOutput() As Boolean
        Get
            Return Me.mLogOutput
        End Get
        Set(ByVal value As Boolean)
            Me.mLogOutput = value
        End Set
    End Property
    ''' <summary>
    ''' The dialog owns this command. ClearMessage disposes it, so a command passed in must not be
    ''' used again after Show returns.
    ''' </summary>
    Public Property MessageCommand() As DbCommand
        Get
            Return Me.mMessageDbCommand
        End Get
        Set(ByVal value As DbCommand)
            Me.mMessageDbCommand = value
        End Set
    End Property
    Public Property MessageException() As Exception
        Get
            Return Me.mMessageException
        End Get
        Set(ByVal value As Exception)
            Me.mMessageException = value
        End Set
    End Property
    Public Property MessageSource() As String
        Get
            Return Me.mMessageSource
        End Get
        Set(ByVal value As String)
            Me.mMessageSource = value
        End Set
    End Property
    Public Property MessageText() As String
        Get
            Return Me.mMessageText
        End Get
        Set(ByVal value As String)
            Me.mMessageText = value
        End Set
    End Property

    ''' <summary>
    ''' Returns an absolute, existing directory path, or Nothing if it cannot be created. Nothing or
    ''' empty input means the startup path. The ByRef argument is read but never changed.
    ''' </summary>
    Public Shared Function ReadyLogDirectory(ByRef strDirectoryPath As String) As String
        Dim strPath As String = strDirectoryPath
        If CObj(strPath) Is Nothing Then strPath = String.Empty
        If strPath.Length < 1 Then strPath = Application.StartupPath

        ' A relative path such as "logs" is resolved against Application.StartupPath, giving
        ' StartupPath\logs, and not against whatever the process's current directory is. The
        ' current directory is shared by the whole process, so it is put back straight after.
        If Not Path.IsPathRooted(strPath) Then
            Dim strCurrent As String = Directory.GetCurrentDirectory
            Directory.SetCurrentDirectory(Application.StartupPath)
            strPath = Path.GetFullPath(strPath)
            Directory.SetCurrentDirectory(strCurrent)
        End If

        Dim dirInfo As New DirectoryInfo(strPath)

        Try
            ' A failed Create is reported as a Nothing result instead of an exception, and
            ' writeLogText treats that as a failed write.
            If Not dirInfo.Exists Then dirInfo.Create()
        Catch ex As Exception
            strPath = Nothing
        Finally
            dirInfo = Nothing
        End Try

        Return strPath
    End Function

    ''' <summary>
    ''' Clears the previous message first, which also disposes any held command, and then stores the
    ''' exception. The kind from GetErrorActionKind decides the presentation: the four error kinds
    ''' all get the exclamation sound and icon, logging and a visible source, and COMMON gets the
    ''' asterisk with no logging and no source.
    ''' </summary>
    Public Sub ActionFormat(ByVal expError As Exception)
        Me.ClearMessage()
        Me.mLogErrorAction = Me.GetErrorActionKind(expError)
        Me.mMessageException = expError

        Select Case Me.mLogErrorAction
            Case ErrorActionKind.DB_CONNECT
                Me.SoundKind = SoundKind.SYSTEM_EXCLAMATION
                Me.MessageIcon = SystemIcons.Exclamation
                Me.LogOutput = True
                Me.MessageSourceVisible = True

            Case ErrorActionKind.DB_SELECT
                Me.SoundKind = SoundKind.SYSTEM_EXCLAMATION
                Me.MessageIcon = SystemIcons.Exclamation
                Me.LogOutput = True
                Me.MessageSourceVisible = True

            Case ErrorActionKind.DB_UPDATE
                Me.SoundKind = SoundKind.SYSTEM_EXCLAMATION
                Me.MessageIcon = SystemIcons.Exclamation
                Me.LogOutput = True
                Me.MessageSourceVisible = True

            Case ErrorActionKind.EXECUTE
                Me.SoundKind = SoundKind.SYSTEM_EXCLAMATION
                Me.MessageIcon = SystemIcons.Exclamation
                Me.LogOutput = True
                Me.MessageSourceVisible = True

            Case Else
                Me.SoundKind = SoundKind.SYSTEM_ASTERISK
                Me.MessageIcon = SystemIcons.Asterisk
                Me.LogOutput = False
                Me.MessageSourceVisible = False

        End Select
    End Sub

    Public Sub ClearMessage()
        Me.mMessageText = Nothing
        Me.mMessageException = Nothing
        Me.mMessageSource = Nothing
        If Me.mMessageDbCommand IsNot Nothing Then Me.mMessageDbCommand.Dispose()
        Me.mMessageDbCommand = Nothing
    End Sub

    ''' <summary>
    ''' Takes the title from the owner form, or from the system name when there is no owner or its
    ''' text is empty. It then records the sender, which later picks the log file prefix and
    ''' error-kind label, and drops any pending message.
    ''' </summary>
    Public Sub Format(ByRef enmSender As ErrorSenderKind)
        Me.SetFormColor(Me.Owner)

        Me.Text = String.Empty
        If Me.Owner IsNot Nothing Then
            If TypeOf Me.Owner Is FormBasis Then
                Me.Text = CType(Me.Owner, FormBasis).Text
            Else
                Me.Text = Me.Owner.Text
            End If
        End If
        If Me.Text.Length < 1 Then Me.Text = My.Forms.FormBasis.getSystemName()

        Me.mLogErrorSender = enmSender
        Me.ClearMessage()
    End Sub

    ''' <summary>
    ''' Nothing gives COMMON, so nothing is logged. A MessageDialogErrorException supplies its own
    ''' kind, and any other exception counts as EXECUTE, so an IOException, for example, is logged
    ''' with the other-error label.
    ''' </summary>
    Public Function GetErrorActionKind(ByVal expError As Exception) As ErrorActionKind
        Dim enmErrorAction As ErrorActionKind = ErrorActionKind.COMMON
        If expError IsNot Nothing Then
            If TypeOf expError Is MessageDialogErrorException Then
                enmErrorAction = CType(expError, MessageDialogErrorException).ActionKind
            Else
                enmErrorAction = ErrorActionKind.EXECUTE
            End If
        End If
        Return enmErrorAction
    End Function

    ''' <summary>
    ''' Returns True without writing when logging is off. Otherwise it returns whether the record
    ''' reached the file; a failed record is kept in mUnWriteLog and not lost.
    ''' </summary>
    Public Function Output(ByRef usrAccount As UserAccount) As Boolean
        If Not Me.mLogOutput Then Return True

        Dim clgText As ErrorLogText = New ErrorLogText
        clgText.OccurTime = Date.Now.ToString("yyyy/MM/dd HH:mm:ss")
        clgText.OperateID = LOG_USERID_EMPTY
        ' The account is optional: Nothing or an empty UserID keeps the placeholder ID.
        If usrAccount IsNot Nothing Then If usrAccount.UserID.Length > 0 Then clgText.OperateID = usrAccount.UserID
        clgText.ErrorKind = Me.getLogErrorName(Me.mLogErrorSender, Me.mLogErrorAction)
        clgText.MessageTitle = Text
        clgText.MessageText = Me.mMessageText
        If Me.mMessageException IsNot Nothing Then
            clgText.ExMessage = Me.mMessageException.Message
            clgText.ExStackTrace = Me.mMessageException.StackTrace
        End If
        If Me.mMessageDbCommand IsNot Nothing Then
            clgText.SqlCmdText = Me.mMessageDbCommand.CommandText
            If Me.mMessageDbCommand.Parameters.Count > 0 Then
                ' Parameter names and values go into parallel arrays of the same length. A command
                ' with 2 parameters fills indexes 0 and 1 of each, and Convert.ToString turns a
                ' Nothing value into an empty string.
                ReDim clgText.SqlCmdParameterName((Me.mMessageDbCommand.Parameters.Count - 1))
                ReDim clgText.SqlCmdParameterValue((Me.mMessageDbCommand.Parameters.Count - 1))

                For i As Integer = 0 To (Me.mMessageDbCommand.Parameters.Count - 1)
                    clgText.SqlCmdParameterName(i) = Me.mMessageDbCommand.Parameters.Item(i).ParameterName
                    clgText.SqlCmdParameterValue(i) = Convert.ToString(Me.mMessageDbCommand.Parameters.Item(i).Value)
                Next
            End If
        End If
        clgText.MessageSource = Me.mMessageSource

        Dim bolOutputed As Boolean = Me.writeLogText(clgText)
        If Not bolOutputed Then Me.mUnWriteLog.Add(clgText)

        Return bolOutputed
    End Function

    Public Overloads Sub Show()
        Dim usrAccount As UserAccount = Nothing
        Me.Show(usrAccount)
    End Sub
    ''' <summary>
    ''' Logs before showing, so the record is written even if displaying fails. The shown text is
    ''' the message text, then a newline, then the exception message; for example "保存失敗" and an
    ''' exception message "timeout" show as two lines, and either part alone shows with no blank
    ''' line.
    ''' </summary>
    Public Overloads Sub Show(ByRef usrAccount As UserAccount)
        Me.Output(usrAccount)
        Dim strMessage As String = Me.mMessageText
        If CObj(strMessage) Is Nothing Then strMessage = String.Empty
        If Me.mMessageException IsNot Nothing Then
            If Me.mMessageException.Message.Length > 0 Then
                If strMessage.Length > 0 Then strMessage &= vbNewLine
                strMessage &= Me.mMessageException.Message
            End If
        End If
        ' When the exception shows a lost database connection, a fixed server-not-found and
        ' restart message replaces the built text. The log still keeps the original details.
        If AppGlobal.DB.IsDisconnected(Me.mMessageException) Then
            MyBase.MessageText = "指定のサーバーが見つかりません。"
            MyBase.MessageText &= vbNewLine
            MyBase.MessageText &= vbNewLine
            MyBase.MessageText &= "　システムを再起動して　やり直して下さい。"
        Else
            MyBase.MessageText = strMessage
        End If
        Me.FocusSetOk = True
        Me.CancelVisible = False
        Me.ResultButtonOK = DialogResult.OK
        Me.ButtonOK.Text = "閉じる"

        Me.ShowIcon = True
        Me.Icon = Me.MessageIcon
        MyBase.Show()

        ' Resets the message state after showing so the next call starts empty. This also disposes
        ' the command supplied through an overload.
        Me.ClearMessage()
    End Sub
    ''' <summary>
    ''' Each overload below sets the owner, replaces all four message fields so nothing from an
    ''' earlier call is carried over, and then defers to Show(usrAccount). The overloads that take
    ''' strTitle set the title directly.
    ''' </summary>
    Public Overloads Sub Show(ByVal frmOwner As Form, ByRef usrAccount As UserAccount)
        Me.Owner = frmOwner
        Me.Show(usrAccount)
    End Sub
    Public Overloads Sub Show(ByVal frmOwner As Form, ByRef usrAccount As UserAccount, ByVal strMessage As String)
        Me.Owner = frmOwner
        Me.mMessageText = strMessage
        Me.mMessageSource = String.Empty
        Me.mMessageDbCommand = Nothing
        Me.mMessageException = Nothing
        Me.Show(usrAccount)
    End Sub
    Public Overloads Sub Show(ByVal frmOwner As Form, ByRef usrAccount As UserAccount, ByVal strMessage As String, ByVal strTitle As String)
        Me.Owner = frmOwner
        Me.Text = strTitle
        Me.mMessageText = strMessage
        Me.mMessageSource = String.Empty
        Me.mMessageDbCommand = Nothing
        Me.mMessageException = Nothing
        Me.Show(usrAccount)
    End Sub
    Public Overloads Sub Show(ByVal frmOwner As Form, ByRef usrAccount As UserAccount, ByVal strMessage As String, ByVal exError As Exception)
        Me.Owner = frmOwner
        Me.mMessageText = strMessage
        Me.mMessageSource = String.Empty
        Me.mMessageDbCommand = Nothing
        Me.mMessageException = exError
        Me.Show(usrAccount)
    End Sub
    Public Overloads Sub Show(ByVal frmOwner As Form, ByRef usrAccount As UserAccount, ByVal strMessage As String, ByVal exError As Exception, ByVal strTitle As String)
        Me.Owner = frmOwner
        Me.Text = strTitle
        Me.mMessageText = strMessage
        Me.mMessageSource = String.Empty
        Me.mMessageDbCommand = Nothing
        Me.mMessageException = exError
        Me.Show(usrAccount)
    End Sub
    Public Overloads Sub Show(ByVal frmOwner As Form, ByRef usrAccount As UserAccount, ByVal strMessage As String, ByVal strSource As String, ByVal exError As Exception)
        Me.Owner = frmOwner
        Me.mMessageText = strMessage
        Me.mMessageSource = strSource
        Me.mMessageDbCommand = Nothing
        Me.mMessageException = exError
        Me.Show(usrAccount)
    End Sub
    Public Overloads Sub Show(ByVal frmOwner As Form, ByRef usrAccount As UserAccount, ByVal strMessage As String, ByVal strSource As String, ByVal exError As Exception, ByVal strTitle As String)
        Me.Owner = frmOwner
        Me.Text = strTitle
        Me.mMessageText = strMessage
        Me.mMessageSource = strSource
        Me.mMessageDbCommand = Nothing
        Me.mMessageException = exError
        Me.Show(usrAccount)
    End Sub

    Public Overloads Sub Show(ByVal frmOwner As Form, ByRef usrAccount As UserAccount, ByVal strMessage As String, ByVal cmdCommand As DbCommand, ByVal exError As Exception)
        Me.Owner = frmOwner
        Me.mMessageText = strMessage
        Me.mMessageSource = String.Empty
        Me.mMessageDbCommand = cmdCommand
        Me.mMessageException = exError
        Me.Show(usrAccount)
    End Sub
    Public Overloads Sub Show(ByVal frmOwner As Form, ByRef usrAccount As UserAccount, ByVal strMessage As String, ByVal cmdCommand As DbCommand, ByVal exError As Exception, ByVal strTitle As String)
        Me.Owner = frmOwner
        Me.Text = strTitle
        Me.mMessageText = strMessage
        Me.mMessageSource = String.Empty
        Me.mMessageDbCommand = cmdCommand
        Me.mMessageException = exError
        Me.Show(usrAccount)
    End Sub


    ''' <summary>
    ''' Joins a sender label and an action label. For example, ACCEPT with DB_SELECT gives
    ''' "受付画面(データ取得時エラー)", and unknown values fall back to the common labels.
    ''' </summary>
    Private Function getLogErrorName(ByRef enmSender As ErrorSenderKind, ByRef enmAction As ErrorActionKind) As String
        Dim strLogName As String

        Select Case enmSender
            Case ErrorSenderKind.ACCEPT
                strLogName = LOG_SENDER_ACCEPT
            Case ErrorSenderKind.HOST
                strLogName = LOG_SENDER_HOST
            Case ErrorSenderKind.PRINT
                strLogName = LOG_SENDER_PRINT
            Case Else
                strLogName = LOG_SENDER_COMMON
        End Select

        Select Case enmAction
            Case ErrorActionKind.DB_CONNECT
                strLogName &= LOG_ACTION_DB_CONNECT
            Case ErrorActionKind.DB_SELECT
                strLogName &= LOG_ACTION_DB_SELECT
            Case ErrorActionKind.DB_UPDATE
                strLogName &= LOG_ACTION_DB_UPDATE
            Case ErrorActionKind.EXECUTE
                strLogName &= LOG_ACTION_EXECUTE
            Case Else
                strLogName &= LOG_ACTION_COMMON
        End Select

        Return strLogName
    End Function

    ''' <summary>
    ''' HOST maps to "host", ACCEPT to "acpt", and every other sender, PRINT included, to the common
    ''' prefix.
    ''' </summary>
    Private Function getLogHeader(ByRef enmSender As ErrorSenderKind) As String
        Select Case enmSender
            Case ErrorSenderKind.HOST
                Return LOG_HEADER_HOST
            Case ErrorSenderKind.ACCEPT
                Return LOG_HEADER_ACCEPT
            Case Else
                Return LOG_HEADER_COMMON
        End Select
    End Function

    ''' <summary>
    ''' Opens the log in append mode, writes the queued records first and then this one, and closes
    ''' the file even on failure. Nothing with an empty queue returns True without touching the
    ''' disk. A False result from a missing directory or file means nothing was written.
    ''' </summary>
    Private Function writeLogText(ByRef logText As ErrorLogText) As Boolean
        If logText Is Nothing Then If Me.mUnWriteLog.Count < 1 Then Return True

        Dim strDirectoryPath As String = Me.writeLogText_ReadyDirectory
        If CObj(strDirectoryPath) Is Nothing Then Return False
        Dim strFilePath As String = Me.writeLogText_ReadyFile(strDirectoryPath)
        If CObj(strFilePath) Is Nothing Then Return False

        Dim bolResult As Boolean = True
        Dim strmLog As StreamWriter = Nothing
        Try
            strmLog = New StreamWriter(strFilePath, True, Encoding.UTF8)

            ' Each queued record is removed only after its line is written. If the writer fails
            ' partway, the records already written are not queued again and the rest stay queued.
            Do While Me.mUnWriteLog.Count > 0
                strmLog.WriteLine(CType(Me.mUnWriteLog.Item(0), ErrorLogText).ToLogText)
                Me.mUnWriteLog.RemoveAt(0)
            Loop

            strmLog.WriteLine(logText.ToLogText)
        Catch ex As Exception
            bolResult = False
        Finally
            If strmLog IsNot Nothing Then
                strmLog.Close()
                strmLog = Nothing
            End If
        End Try

        Return bolResult
    End Function

    Private Function writeLogText_ReadyDirectory() As String
        ' Turns Nothing into an empty string, so ReadyLogDirectory falls back to the startup path.
        If Me.mLogDirectoryPath = Nothing Then Me.mLogDirectoryPath = String.Empty
        Return Mirenia.MessageDialogError.ReadyLogDirectory(Me.mLogDirectoryPath)
    End Function

    ''' <summary>
    ''' Builds the name from the prefix, an 8-digit yyyyMMdd date and the trimmed, upper-cased
    ''' computer name. For example, a HOST sender on computer " pc01 " gives host, the date, PC01
    ''' and ".log". This gives one file per prefix, day and machine.
    ''' </summary>
    Private Function writeLogText_ReadyFile(ByRef strDirPath As String) As String
        Dim strComputerName As String = AppGlobal.Terminal.ComputerName.Trim.ToUpper
        Dim strFileName As String = Me.getLogHeader(Me.mLogErrorSender) _
            & Date.Now.ToString("yyyyMMdd", Me.LOG_DATEFORMAT) & strComputerName & ".log"
        Dim strFilePath As String = Path.Combine(strDirPath, strFileName)
        Dim infoFile As FileInfo = New FileInfo(strFilePath)
        Dim fsFile As FileStream = Nothing
        Try
            ' Creates an empty file when it is missing and disposes the stream at once, so the
            ' StreamWriter can open it afterwards. A failure gives Nothing.
            If Not infoFile.Exists Then fsFile = infoFile.Create
        Catch ex As Exception
            strFilePath = Nothing
        Finally
            If fsFile IsNot Nothing Then fsFile.Dispose()
            fsFile = Nothing
            infoFile = Nothing
        End Try

        Return strFilePath
    End Function
End Class

''' <summary>
''' Base class for errors that carry their own ErrorActionKind, which GetErrorActionKind reads to
''' choose the dialog's presentation and logging. It also carries optional SQL text and a database
''' index, where Integer.MinValue stands for no index.
''' </summary>
Public MustInherit Class MessageDialogErrorException
    Inherits Exception

    Private mSqlString As String
    Private mDatabaseIndex As Integer

    Public MustOverride ReadOnly Property ActionKind() As ErrorActionKind

    Public Sub New(ByRef strMessage As String)
        MyBase.New(strMessage)
        Me.mSqlString = String.Empty
        Me.mDatabaseIndex = Integer.MinValue
    End Sub
    ''' <summary>
    ''' When the inner exception belongs to the same family, its SQL text and database index are
    ''' carried over, so wrapping keeps that context. Any other inner exception gives empty SQL and
    ''' no index.
    ''' </summary>
    Public Sub New(ByRef strMessage As String, ByRef expError As Exception)
        MyBase.New(strMessage, expError)

        If TypeOf expError Is MessageDialogErrorException Then
            Me.mSqlString = CType(expError, MessageDialogErrorException).SqlString
            Me.mDatabaseIndex = CType(expError, MessageDialogErrorException).DatabaseIndex
        Else
            Me.mSqlString = String.Empty
            Me.mDatabaseIndex = Integer.MinValue
        End If
    End Sub
    Public Sub New(ByRef strMessage As String, ByRef expError As Exception, ByRef strSQL As String)
        MyBase.New(strMessage, expError)

        Me.mSqlString = strSQL
        Me.mDatabaseIndex = Integer.MinValue
    End Sub
    ''' <summary>
    ''' These overloads run the matching base constructor and then overwrite the database index with
    ''' the given one.
    ''' </summary>
    Public Sub New(ByRef strMessage As String, ByRef intDatabaseIndex As Integer)
        Me.New(strMessage)
        Me.mDatabaseIndex = intDatabaseIndex
    End Sub
    Public Sub New(ByRef strMessage As String, ByRef expError As Exception, ByRef intDatabaseIndex As Integer)
        Me.New(strMessage, expError)
        Me.mDatabaseIndex = intDatabaseIndex
    End Sub
    Public Sub New(ByRef strMessage As String, ByRef expError As Exception, ByRef strSQL As String, ByRef intDatabaseIndex As Integer)
        Me.New(strMessage, expError, strSQL)
        Me.mDatabaseIndex = intDatabaseIndex
    End Sub

    Public Property DatabaseIndex() As Integer
        Get
            Return Me.mDatabaseIndex
        End Get
        Set(ByVal value As Integer)
            Me.mDatabaseIndex = value
        End Set
    End Property
    Public ReadOnly Property SqlString() As String
        Get
            Return Me.mSqlString
        End Get
    End Property
End Class

Public Class MessageEffector

    ''' <summary>
    ''' Plays the sound for the given kind, and CUSTOM plays the file or stream named by
    ''' strLocation. Kinds not listed make no sound. Any failure is swallowed so sound never stops
    ''' the caller, and a created player is always disposed.
    ''' </summary>
    Public Shared Sub PlaySound(ByRef intKind As SoundKind, ByRef strLocation As String)
        Dim ssdPlayer As SoundPlayer = Nothing
        Try
            Select Case intKind
                Case SoundKind.CONSOLE_BEEP
                    Console.Beep()

                Case SoundKind.SYSTEM_BEEP
                    SystemSounds.Beep.Play()

                Case SoundKind.SYSTEM_EXCLAMATION
                    SystemSounds.Exclamation.Play()

                Case SoundKind.SYSTEM_ASTERISK
                    SystemSounds.Asterisk.Play()

                Case SoundKind.SYSTEM_QUESTION
                    SystemSounds.Question.Play()

                Case SoundKind.SYSTEM_HAND
                    SystemSounds.Hand.Play()

                Case SoundKind.CUSTOM
                    ssdPlayer = New SoundPlayer(strLocation)
                    ssdPlayer.Play()
            End Select
        Catch ex As Exception

        Finally

            If ssdPlayer IsNot Nothing Then
                ssdPlayer.Dispose()
                ssdPlayer = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Forwards to AppGlobal.BackRef. It does nothing when the time is negative or there is no
    ''' BackRef, or when BackRef is hidden and bolForce is False.
    ''' </summary>
    Public Shared Sub BackFlash(ByRef bytCount As Byte, ByRef intTime As Short, ByRef intColor1 As Integer, ByRef intColor2 As Integer, ByRef bolForce As Boolean)
        If bytCount < 0 Or intTime < 0 Then Exit Sub
        If AppGlobal.BackRef Is Nothing Then Exit Sub
        If Not bolForce And Not AppGlobal.BackRef.Visible Then Exit Sub

        AppGlobal.BackRef.BackFlash(bytCount, intTime, intColor1, intColor2, bolForce)
    End Sub

End Class
End Namespace
