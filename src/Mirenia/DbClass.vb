' Writes import logs for host data and gives database managers a shared base. The log class
' creates its timestamped log files the first time something is written to them. There is a main
' import log and two error logs, A and B. Logical-error text for a row is collected in a buffer
' and written later by a separate call, and ファイルClose releases the writers. The base class wraps a
' CDB object and runs all queries through one shared command and one optional transaction. After
' each query it records the SQL, and on failure it keeps the error text and exception instead of
' throwing.
Imports System.Data.Common


Namespace Mirenia
    ''' <summary>
    ''' ホストデータ取込ログ生成クラス
    ''' </summary>
    ''' <remarks></remarks>
    Public Class Cホストデータ取り込みログ
        ''' <summary>
        ''' Main import-log writer, shared by 単純ログ出力, 異動更新ログ出力, ログ出力 and both 論理エラーログ出力 overloads.
        ''' It stays Nothing until 初期設定 or ファイル名指定初期設定 creates and opens it.
        ''' </summary>
        Private mobjログ As Cテキスト作成
        ''' <summary>
        ''' Error log A receives each failed row's header plus its comma-joined data, and error log
        ''' B receives the same header plus the SQL that ran. Both are opened only when 登録エラーログ出力
        ''' first needs them.
        ''' </summary>
        Private mobjエラーログA As Cテキスト作成
        Private mobjエラーログB As Cテキスト作成
        Private mobj異動更新ログ As Cテキスト作成
        ''' <summary>
        ''' Pending logical-error text for the current row. The seven-argument 論理エラーログ出力 builds it,
        ''' and the parameterless overload writes and empties it, so an empty string means nothing
        ''' is pending.
        ''' </summary>
        Private mstr論理ログデータ As String

        ''' <summary>
        ''' Full log-file paths, each assigned when the matching writer is opened.
        ''' </summary>
        Friend パス_取込ログ As String
        Friend パス_異動更新ログ As String
        Friend パス_登録エラーログA As String
        Friend パス_登録エラーログB As String

        ''' <summary>
        ''' When this is non-empty, 読み込みファイル名 writes it as the first line of every log file opened
        ''' afterwards.
        ''' </summary>
        Friend ホストデータファイル As String
        ''' <summary>
        ''' Passed to Open for every log file, so it must be set before the first write, because
        ''' files are opened lazily.
        ''' </summary>
        Friend 文字エンコーディング As Cテキストベース.EncodingEnum

        ''' <summary>
        ''' When False, calls flagged as logical errors are skipped and reported as success.
        ''' </summary>
        Friend Is論理エラーログ出力 As Boolean

        ''' <summary>
        ''' エラー内容
        ''' </summary>
        ''' <remarks></remarks>
        Private mstrエラー内容 As String

        ''' <summary>
        ''' エラー内容プロパティ
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property エラー内容() As String
            Get
                Return mstrエラー内容
            End Get
        End Property
        ''' <summary>
        ''' Makes sure the main log is open and writes one line to it, optionally prefixed with
        ''' Now.ToString() and a space. pFlush is passed through to the writer. It returns False
        ''' with エラー内容 set if opening or writing fails.
        ''' </summary>
        Friend Function 単純ログ出力(ByVal strログデータ As String, _
                            Optional ByVal pWithTime As Boolean = False, _
                                    Optional ByVal pFlush As Boolean = False) As Boolean

            Dim blnRet As Boolean = True
            Dim str時刻 As String = If(pWithTime, Now.ToString() & " ", "")

            blnRet = 初期設定()
            If blnRet = True Then
                With mobjログ
                    blnRet = .テキスト１行出力(str時刻 & strログデータ, True, pFlush)
                    If (blnRet = False) Then
                        mstrエラー内容 = .エラー内容
                    End If
                End With
            End If

            If (blnRet = False) Then
            End If
            Return blnRet

        End Function

        ''' <summary>
        ''' 異動更新結果ログ出力
        ''' </summary>
        ''' <param name="int行番号"> ログに書き込む行番号</param>
        ''' <param name="blnＤＢ登録結果">DB登録結果 True:正常 False:エラー</param>
        ''' <param name="blnデータ識別結果">論理エラー(False)の場合にはエラーログ出力</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Function 異動更新ログ出力(ByVal int行番号 As Integer, _
                                 ByVal blnＤＢ登録結果 As Boolean, _
                                 ByVal blnデータ識別結果 As Boolean, _
                                 ByVal str実行SQL As String) As Boolean

            ' Logs one row result to the main log, not to a separate file. The entry holds the row
            ' number, the outcome and the SQL that ran.
            Dim blnRet As Boolean = True
            Dim str結果エラー名 As String
            Dim strLogMsg As String

            blnRet = 初期設定()

            If blnRet = True Then
                ' A failed DB registration takes precedence over the identification flag. Both
                ' False gives 登録エラー, DB True with identification False gives 論理エラー, and both True
                ' gives 正常登録.
                str結果エラー名 = "正常登録"
                If Not blnＤＢ登録結果 Then
                    str結果エラー名 = "登録エラー"
                ElseIf Not blnデータ識別結果 Then
                    str結果エラー名 = "論理エラー"
                End If

                ' Each entry starts with CRLF and a tab, so it begins on a new indented line. Row
                ' 12 with a logical error becomes CRLF, TAB, 行12, TAB, 論理エラー, TAB, 実行SQL「…」.
                strLogMsg = vbCrLf & vbTab & "行" & int行番号.ToString()
                strLogMsg &= vbTab & str結果エラー名
                strLogMsg &= vbTab & "実行SQL「" & str実行SQL & "」"

                With mobjログ
                    blnRet = .テキスト１行出力(strLogMsg, True)
                    If (blnRet = False) Then
                        mstrエラー内容 = .エラー内容
                    End If
                End With
            End If

            If (blnRet = False) Then
            End If
            Return blnRet

        End Function

        ''' <summary>
        ''' Records a registration failure in both error logs, each opened through the
        ''' three-argument 初期設定 with its own file prefix. B is still written when A fails, and the
        ''' method returns True only when both succeed. If both fail, エラー内容 holds B's error.
        ''' </summary>
        Friend Function 登録エラーログ出力(ByVal int行番号 As Integer, _
                                           ByRef str項目別データ() As String, _
                                           ByVal strエラー内容 As String, _
                                           ByVal str実行SQL As String, _
                                           Optional ByVal obj異動取消 As C選挙人台帳管理.st異動取消 = Nothing) As Boolean

            Dim blnRet As Boolean = True
            Dim strLogMsg As String
            Dim strData As String


            ' Log B is opened only after log A opened successfully.
            blnRet = 初期設定(mobjエラーログA, "取込エラーＡ", パス_登録エラーログA)
            If blnRet = True Then
                blnRet = 初期設定(mobjエラーログB, "取込エラーＢ", パス_登録エラーログB)
            End If
            If blnRet = True Then
                strLogMsg = vbCrLf & vbTab & "行" & int行番号.ToString() _
                        & vbTab & "エラー内容「" & strエラー内容 & "」"
                strData = vbCrLf & vbTab & "データ「" & 項目結合(str項目別データ) & "」"

                ' The cancellation notice is added only when the optional record carries a 個人番号.
                If obj異動取消.個人番号 IsNot Nothing Then
                    strData &= vbCrLf & vbTab & "★「異動の取消（増）」の異動情報（異動日:" & obj異動取消.異動日 & " 異動届出日:" & obj異動取消.異動届出日 & "）を含む。"
                End If

                Dim strSql As String = vbCrLf & vbTab & "実行SQL「" & str実行SQL & "」"

                With mobjエラーログA
                    blnRet = .テキスト１行出力(strLogMsg, True)
                    If (blnRet = True) Then
                        blnRet = .テキスト１行出力(strData, True)
                    End If

                    If (blnRet = False) Then
                        mstrエラー内容 = .エラー内容
                    End If
                End With
                ' Keeps A's outcome, because blnRet is reused for log B.
                Dim blnRetA As Boolean = blnRet

                With mobjエラーログB
                    blnRet = .テキスト１行出力(strLogMsg, True)
                    If (blnRet = True) Then
                        blnRet = .テキスト１行出力(strSql, True)
                    End If

                    If (blnRet = False) Then
                        mstrエラー内容 = .エラー内容
                    End If
                End With
                ' The combined result is True only when both logs were written.
                blnRet = blnRet AndAlso blnRetA
            End If

            If (blnRet = False) Then
            End If
            Return blnRet

        End Function

        ''' <summary>
        ''' Joins items with commas and no quoting, so {"A","","C"} gives "A,,C". An empty array has
        ''' upper bound -1, so the loop does not run and "" is returned.
        ''' </summary>
        Private Function 項目結合(ByRef str文字列配列() As String) As String
            Dim blnRet As Boolean = True
            Dim strRet As String = ""
            Dim i As Integer

            For i = 0 To str文字列配列.GetUpperBound(0)
                strRet &= str文字列配列(i)
                If (i < str文字列配列.GetUpperBound(0)) Then
                    strRet &= ","
                End If
            Next
            Return strRet
        End Function

        ''' <summary>
        ''' ログ出力
        ''' </summary>
        ''' <param name="strログデータ"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Function ログ出力(ByVal strログデータ As String, Optional ByVal bln論理エラー As Boolean = False) As Boolean

            ' Writes one error entry to the main log as a new indented line wrapped in エラー内容「…」.
            Dim blnRet As Boolean = True

            ' A skipped logical error returns True so callers do not treat suppression as a write
            ' failure.
            If (Is論理エラーログ出力 = False AndAlso bln論理エラー = True) Then
                Return True
            End If

            blnRet = 初期設定()
            If blnRet = True Then
                With mobjログ
                    blnRet = .テキスト１行出力(vbCrLf & vbTab & "エラー内容「" & strログデータ & "」", True)
                    If (blnRet = False) Then
                        mstrエラー内容 = .エラー内容
                    End If
                End With
            End If

            If (blnRet = False) Then
            End If
            Return blnRet
        End Function

        ''' <summary>
        ''' 論理エラーログを出力する。
        ''' </summary>
        ''' <returns></returns>
        Friend Function 論理エラーログ出力() As Boolean

            ' Writes any pending logical-error text as a single write and then empties the buffer.
            ' With nothing pending it writes nothing and returns True. It does not open the log,
            ' but the buffer is only filled after the other overload has opened it.
            Dim blnRet As Boolean = True

            If mstr論理ログデータ <> "" Then
                With mobjログ
                    blnRet = .テキスト１行出力(mstr論理ログデータ, True)
                    ' The buffer is emptied even when the write fails, so the same text is not
                    ' written again on the next flush.
                    mstr論理ログデータ = ""
                    If (blnRet = False) Then
                        mstrエラー内容 = .エラー内容
                    End If
                End With
            End If


            Return blnRet
        End Function

        ''' <summary>
        ''' 論理エラー発生時にCSV形式のログを出力する。
        ''' </summary>
        ''' <returns></returns>
        Friend Function 論理エラーログ出力(ByVal int行番号 As Integer, _
                                            ByVal int列番号 As Integer, _
                                            ByVal str列名 As String, _
                                            ByRef str項目別データ() As String, _
                                            ByVal str項目別エラー As String, _
                                            Optional ByVal bln論理エラー As Boolean = False, _
                                            Optional ByVal bln強制登録可 As Boolean = False) As Boolean
            ' Builds logical-error text in the buffer without writing it; the parameterless
            ' overload writes it. The first call while the buffer is empty adds the row header
            ' with the whole row in CSV form. Each call with a column index adds one column detail
            ' line. Callers must flush between rows, or a later row's details land under the
            ' earlier row's header.
            Dim blnRet As Boolean = True
            If (Is論理エラーログ出力 = False AndAlso bln論理エラー = True) Then
                Return True
            End If

            blnRet = 初期設定()

            If blnRet = True Then
                If mstr論理ログデータ = "" Then
                    'CSVデータ出力
                    With mobjログ
                        mstr論理ログデータ = vbCrLf
                        ' Row 5 that cannot be force-registered gives 行5 強制登録不可, and row 5 that
                        ' can gives 行5 followed by a single space.
                        mstr論理ログデータ &= vbTab & "行" & CStr(int行番号) & IIf(bln強制登録可, " ", " 強制登録不可").ToString()
                        mstr論理ログデータ &= vbTab & "データ「"
                        mstr論理ログデータ &= .テキスト１行ＣＳＶ形式編集(str項目別データ)
                        mstr論理ログデータ &= "」"
                    End With
                End If
                'データ出力
                If int列番号 >= 0 Then
                    mstr論理ログデータ &= vbCrLf
                    mstr論理ログデータ &= vbTab & "列:" & CStr(int列番号 + 1)
                    mstr論理ログデータ &= vbTab & str列名
                    mstr論理ログデータ &= vbTab & "データ「" & str項目別データ(int列番号) & "」"
                    mstr論理ログデータ &= vbTab & "エラー内容「" & str項目別エラー & "」"
                End If

            End If

            Return blnRet
        End Function
        ''' <summary>
        ''' Returns the header line written first into every newly opened log, or "" when no host
        ''' file name is set.
        ''' </summary>
        Friend Function 読み込みファイル名() As String
            Dim strRet As String = ""
            If (ホストデータファイル <> "") Then
                strRet = "読み込みファイル名" & vbTab & ホストデータファイル
            End If
            Return strRet
        End Function
        ''' <summary>
        ''' Opens the main log once, in the log folder, named 取込 plus a timestamp from
        ''' AppGlobal.Format.ToGG in yyyyMMdd_HHmmss form plus .log, and writes the header line.
        ''' Later calls return True without reopening, so the first write fixes the file name.
        ''' </summary>
        Private Function 初期設定() As Boolean
            Dim blnRet As Boolean = True

            If mobjログ Is Nothing Then
                mobjログ = New Cテキスト作成
                Dim strFilePath As String = "取込" & AppGlobal.Format.ToGG(Now, "yyyyMMdd_HHmmss") & ".log"

                With mobjログ
                    パス_取込ログ = ログ出力フォルダ() & strFilePath
                    blnRet = .Open(パス_取込ログ, 文字エンコーディング)
                    If blnRet = True Then
                        blnRet = .テキスト１行出力(読み込みファイル名())
                    End If

                    If (blnRet = False) Then
                        mstrエラー内容 = .エラー内容
                    End If
                End With
            End If
            Return blnRet
        End Function
        ''' <summary>
        ''' Same lazy open for the error logs. The writer and path are passed ByRef, so the caller's
        ''' field and path variable receive the new object and the full path.
        ''' </summary>
        Private Function 初期設定(ByRef objログ As Cテキスト作成, ByVal strログファイル名 As String, ByRef strフルパス As String) As Boolean
            Dim blnRet As Boolean = True
            If objログ Is Nothing Then
                objログ = New Cテキスト作成
                strフルパス = ログ出力フォルダ() & strログファイル名 & AppGlobal.Format.ToGG(Now, "yyyyMMdd_HHmmss") & ".log"

                With objログ
                    blnRet = .Open(strフルパス, 文字エンコーディング)
                    If blnRet = True Then
                        blnRet = .テキスト１行出力(読み込みファイル名())
                    End If

                    If (blnRet = False) Then
                        mstrエラー内容 = .エラー内容
                    End If
                End With
            End If
            Return blnRet
        End Function
        ''' <summary>
        ''' Lets the caller choose the main log's name prefix and folder. It only takes effect if
        ''' called before any write opens the main log, because it does nothing once mobjログ exists.
        ''' Unlike 初期設定, it writes no file-name header line. A folder without a trailing backslash,
        ''' such as C:\log, becomes C:\log\.
        ''' </summary>
        Friend Function ファイル名指定初期設定(ByVal strログファイル名 As String, Optional ByVal strパス As String = "") As Boolean
            Dim blnRet As Boolean = True

            If mobjログ Is Nothing Then
                Dim strFilePath As String
                mobjログ = New Cテキスト作成

                strFilePath = strログファイル名 & AppGlobal.Format.ToGG(Now, "yyyyMMdd_HHmmss") & ".log"

                With mobjログ
                    If strパス <> "" Then
                        If Not (strパス).EndsWith("\") Then
                            strパス &= "\"
                        End If
                        パス_取込ログ = strパス & strFilePath
                    Else
                        パス_取込ログ = ログ出力フォルダ() & strFilePath
                    End If

                    blnRet = .Open(パス_取込ログ, 文字エンコーディング)

                    If (blnRet = False) Then
                        mstrエラー内容 = .エラー内容
                    End If
                End With
            End If
            Return blnRet
        End Function
        ''' <summary>
        ''' The added backslash lets callers append a file name directly.
        ''' </summary>
        Private Function ログ出力フォルダ() As String
            ' ReadyLogDirectory creates the folder when it is missing (StreamWriter would not).
            Return MessageDialogError.ReadyLogDirectory(AppGlobal.System.ErrorLogDirFullPath) & "\"
        End Function

        ''' <summary>
        ''' ファイルClose
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub ファイルClose()

            ' Closing and resetting each writer to Nothing makes the next write open a new file
            ' with a new timestamp. The Nothing checks make repeated calls harmless.
            If mobjログ IsNot Nothing Then
                mobjログ.Close()
                mobjログ = Nothing
            End If

            If mobjエラーログA IsNot Nothing Then
                mobjエラーログA.Close()
                mobjエラーログA = Nothing
            End If

            If mobjエラーログB IsNot Nothing Then
                mobjエラーログB.Close()
                mobjエラーログB = Nothing
            End If

        End Sub

        ''' <summary>
        ''' コンストラクタ
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New()
            ' No file is opened here. Every log is created on first use.
            mobjログ = Nothing
            mobjエラーログA = Nothing
            mobjエラーログB = Nothing
            mobj異動更新ログ = Nothing
            mstr論理ログデータ = ""
            パス_取込ログ = ""
            パス_異動更新ログ = ""
            パス_登録エラーログA = ""
            パス_登録エラーログB = ""
            ホストデータファイル = ""
            Debug.WriteLine("Cホストデータ取り込みログ New " & Now.ToString())
        End Sub
    End Class

    ''' <summary>
    ''' 管理ベースクラス
    ''' </summary>
    ''' <remarks></remarks>
    Public Class C管理ベース
        ''' <summary>
        ''' Holds the last failure's text, and 発生例外 holds its exception. Neither is cleared by a
        ''' later success, so check the return value before reading them.
        ''' </summary>
        Protected mstrエラー内容 As String
        ''' <summary>
        ''' Supplied by the constructor. It owns the connection, provides the default command and
        ''' runs every query.
        ''' </summary>
        Protected mobjAdoDB As CDB
        Protected mobjDR As DbDataReader
        ''' <summary>
        ''' One command is reused for every query, so each call overwrites CommandText. A
        ''' transaction attached by BeginTransC also applies to the queries that follow. The command
        ''' is taken from mobjAdoDB.MyCommand on first use unless SetDbCommand supplied one.
        ''' </summary>
        Protected mobjCmd As DbCommand
        ''' <summary>
        ''' Set by BeginTransC and used by CommitTransC and RollbackTransC.
        ''' </summary>
        Protected mobjTran As DbTransaction
        Protected mobjValue As Object
        ''' <summary>
        ''' Rows affected by the last SQL実行C call, filled ByRef by CDB.Sql実行.
        ''' </summary>
        Private mintSQL処理件数 As Integer

        Friend 発生例外 As MessageDialogErrorException

        ''' <summary>
        ''' Holds the last SQL passed to any query method, whatever the outcome.
        ''' </summary>
        Friend 実行SQL As String '出力専用 ポストイベントを用意する
        ''' <summary>
        ''' Failed SELECT and update SQL texts are collected here by SQL保存, one per line. Only the
        ''' constructor resets them.
        ''' </summary>
        Friend 実行エラー参照SQL As String '出力専用 ポストイベントを用意する
        Friend 実行エラー更新SQL As String '出力専用 ポストイベントを用意する

        Public ReadOnly Property エラー内容() As String
            Get
                エラー内容 = mstrエラー内容
            End Get
        End Property

        Public ReadOnly Property SQL処理件数() As Integer
            Get
                Return mintSQL処理件数
            End Get
        End Property

        Public ReadOnly Property ValueUpdateTime() As String
            Get
                Return mobjAdoDB.ValueUpdateTime
            End Get
        End Property

        Public ReadOnly Property ValueServerDate() As String
            Get
                Return mobjAdoDB.ValueServerDate
            End Get
        End Property

        ''' <summary>
        ''' Comes from the application's logged-in user, not from the database.
        ''' </summary>
        Public ReadOnly Property ValueUpdateUser() As String
            Get
                Return AppGlobal.User.UserID
            End Get
        End Property

        ''' <summary>
        ''' DbCommandを外部から代入
        ''' </summary>
        ''' <param name="objCmd"></param>
        ''' <remarks></remarks>
        Friend Sub SetDbCommand(ByRef objCmd As DbCommand)
            ' Replaces the shared command. Later queries and BeginTransC then use it, which lets
            ' several managers share one command and its transaction.
            mobjCmd = objCmd
        End Sub

        ''' <summary>
        ''' Opens the CDB connection. On failure it returns False and stores the error text and an
        ''' ExceptionDbConnect instead of throwing.
        ''' </summary>
        Friend Function DbOpenC() As Boolean
            Dim blnRet As Boolean = False

            With mobjAdoDB
                Try
                    .MyConnection.Open()
                    blnRet = True
                Catch ex As Exception
                    mstrエラー内容 = ex.ToString()
                    発生例外 = New ExceptionDbConnect(ex.Message, ex)
                End Try
            End With

            Return blnRet
        End Function

        ''' <summary>
        ''' Closes the connection, reporting failure the same way as DbOpenC.
        ''' </summary>
        Friend Function DbCloseC() As Boolean
            Dim blnRet As Boolean = False

            With mobjAdoDB
                Try
                    .MyConnection.Close()
                    blnRet = True
                Catch ex As Exception
                    mstrエラー内容 = ex.ToString()
                    発生例外 = New ExceptionDbConnect(ex.Message, ex)
                End Try
            End With

            Return blnRet
        End Function

        ''' <summary>
        ''' Ensures the shared command exists, then starts a transaction at CDB's isolation level
        ''' and attaches it to that command. The connection must already be open. Errors are wrapped
        ''' as ExceptionDbUpdate.
        ''' </summary>
        Friend Function BeginTransC() As Boolean
            Dim blnRet As Boolean = False

            If mobjCmd Is Nothing Then
                mobjCmd = mobjAdoDB.MyCommand
            End If

            With mobjAdoDB
                Try
                    mobjTran = .MyConnection.BeginTransaction(.IsolationLevel())
                    mobjCmd.Transaction = mobjTran
                    blnRet = True
                Catch ex As Exception
                    mstrエラー内容 = ex.ToString()
                    発生例外 = New ExceptionDbUpdate(ex.Message, ex)
                End Try
            End With

            Return blnRet
        End Function

        ''' <summary>
        ''' Needs a prior successful BeginTransC. Any exception, including one from a missing
        ''' transaction, is caught and reported as False.
        ''' </summary>
        Friend Function CommitTransC() As Boolean
            Dim blnRet As Boolean = False

            Try
                mobjTran.Commit()
                blnRet = True
            Catch ex As Exception
                mstrエラー内容 = ex.ToString()
                発生例外 = New ExceptionDbUpdate(ex.Message, ex)
            End Try

            Return blnRet
        End Function

        Friend Function RollbackTransC() As Boolean
            Dim blnRet As Boolean = False

            Try
                mobjTran.Rollback()
                blnRet = True
            Catch ex As Exception
                mstrエラー内容 = ex.ToString()
                発生例外 = New ExceptionDbUpdate(ex.Message, ex)
            End Try

            Return blnRet
        End Function

        ''' <summary>
        ''' Appends SQL with a CRLF separator only when text is already present. An empty target
        ''' plus A gives A, and adding B then gives A, CRLF, B.
        ''' </summary>
        Friend Sub SQL保存(ByVal strSql As String, ByRef strSql保存先 As String)
            If (strSql保存先 <> "") Then
                strSql保存先 &= vbCrLf
            End If
            strSql保存先 &= strSql
        End Sub

        ''' <summary>
        ''' Sets text and timeout (in seconds) on the shared command and records 実行SQL. CDB.抽出実行
        ''' then fills objDR. On failure the SQL is appended to 実行エラー参照SQL and CDB's error text and
        ''' exception are copied.
        ''' </summary>
        Friend Function データ抽出C(ByVal strSql As String, ByRef objDR As DbDataReader, Optional ByVal intCommandTimeout As Integer = 30) As Boolean
            Dim blnRet As Boolean = False
            Dim blnコマンドGenerate As Boolean = False

            If mobjCmd Is Nothing Then
                mobjCmd = mobjAdoDB.MyCommand
            End If
            mobjCmd.CommandText = strSql
            mobjCmd.CommandTimeout = intCommandTimeout

            実行SQL = strSql

            With mobjAdoDB
                blnRet = .抽出実行(mobjCmd, objDR, intCommandTimeout)
                If (blnRet = False) Then
                    SQL保存(strSql, 実行エラー参照SQL)
                    mstrエラー内容 = .エラー内容
                    発生例外 = .発生例外
                End If
            End With

            Return blnRet
        End Function

        ''' <summary>
        ''' Like データ抽出C but returns one value through objValue. The timeout is passed to CDB rather
        ''' than set on the command here.
        ''' </summary>
        Friend Function データ抽出Scalar(ByVal strSql As String, ByRef objValue As Object, Optional ByVal intCommandTimeout As Integer = 30) As Boolean
            Dim blnRet As Boolean = False

            If mobjCmd Is Nothing Then
                mobjCmd = mobjAdoDB.MyCommand
            End If
            mobjCmd.CommandText = strSql

            実行SQL = strSql

            With mobjAdoDB
                blnRet = .抽出Scalar実行(mobjCmd, objValue, intCommandTimeout)
                If (blnRet = False) Then
                    SQL保存(strSql, 実行エラー参照SQL)
                    mstrエラー内容 = .エラー内容
                    発生例外 = .発生例外
                End If
            End With

            Return blnRet
        End Function

        ''' <summary>
        ''' Runs a non-query and stores the affected-row count in SQL処理件数. A failed statement is
        ''' appended to 実行エラー更新SQL.
        ''' </summary>
        Friend Function SQL実行C(ByVal strSql As String, Optional ByVal intCommandTimeout As Integer = 30) As Boolean
            Dim blnRet As Boolean = False
            If mobjCmd Is Nothing Then
                mobjCmd = mobjAdoDB.MyCommand
            End If

            mobjCmd.CommandText = strSql

            実行SQL = strSql

            With mobjAdoDB
                blnRet = .Sql実行(mobjCmd, mintSQL処理件数, intCommandTimeout)
                If (blnRet = False) Then
                    SQL保存(strSql, 実行エラー更新SQL)
                    mstrエラー内容 = .エラー内容
                    発生例外 = .発生例外
                Else
                    blnRet = True
                End If
            End With

            Return blnRet
        End Function

        ''' <summary>
        ''' Returns the text unquoted, or the NULL literal when it is empty. "12" gives 12 and ""
        ''' gives NULL.
        ''' </summary>
        Friend Function SqlNumeric(ByVal strValue As String) As String
            Dim strRet As String = ""

            If (strValue = "") Then
                strRet = "NULL"
            Else
                strRet = strValue
            End If
            Return strRet
        End Function

        ''' <summary>
        ''' SQL文用文字列変換
        ''' </summary>
        ''' <param name="strValue">文字列</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Function SqlString(ByVal strValue As String, Optional ByVal blnユニコード対応 As Boolean = False) As String

            ' Doubles embedded quotes before wrapping, so O'Neil becomes 'O''Neil'.
            strValue = Replace(strValue, "'", "''")
            strValue = "'" & strValue & "'"

            ' The N prefix is added only for SQL Server and only when the value is not the empty
            ' literal '', which is left unprefixed.
            If (blnユニコード対応 = True) Then
                If (strValue <> "''") Then
                    If (AppGlobal.DB.Kind = DatabaseKind.SqlServer) Then
                        strValue = "N" & strValue
                    End If
                End If
            End If
            Return strValue
        End Function

        ''' <summary>
        ''' SQL文用文字列変換(空文字 => NULL)
        ''' </summary>
        ''' <param name="strValue">文字列</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Function SqlSpaceToNULL(ByVal strValue As String, Optional ByVal blnユニコード対応 As Boolean = False) As String
            ' Empty input gives NULL. Otherwise the value is quoted, and for SQL Server with the
            ' flag set, abc becomes N'abc'.
            Dim strRet As String = "NULL"

            If (strValue <> "") Then
                strRet = SqlString(strValue, False)
                If (blnユニコード対応 = True) Then
                    If (AppGlobal.DB.Kind = DatabaseKind.SqlServer) Then
                        strRet = "N" & strRet
                    End If
                End If
            End If
            Return strRet
        End Function

        ''' <summary>
        ''' 抽出日付をSQL文用西暦文字列に変換
        ''' </summary>
        ''' <param name="obj日付"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Function 抽出日付西暦変換(ByVal obj日付 As Object) As String
            ' A null value is first turned into text by CDB.NullToSpace. The yyyyMMdd text is then
            ' reformatted as yyyy/MM/dd.
            Return AppGlobal.Format.Convert(CDB.NullToSpace(obj日付).ToString(), "yyyyMMdd", "yyyy/MM/dd")
        End Function

        ''' <summary>
        ''' コンストラクタ
        ''' </summary>
        ''' <param name="objAdoDB">ADOデータベース</param>
        ''' <remarks></remarks>
        Public Sub New(ByRef objAdoDB As CDB)
            ' The fields are reset before the CDB is stored. Only the reference is kept, and the
            ' caller's variable is not changed.
            mobjAdoDB = Nothing
            mobjDR = Nothing
            mobjCmd = Nothing
            mobjTran = Nothing
            mobjValue = Nothing
            発生例外 = Nothing
            実行SQL = ""
            実行エラー参照SQL = ""
            実行エラー更新SQL = ""
            mobjAdoDB = objAdoDB
        End Sub

        ''' <summary>
        ''' Async form of データ抽出C. It returns the reader, or Nothing on failure after recording the
        ''' failed SQL, error text and exception the same way.
        ''' </summary>
        Friend Async Function データ抽出CAsync(ByVal strSql As String, Optional ByVal intCommandTimeout As Integer = 30) As Task(Of DbDataReader)
            Dim blnRet As Boolean = False
            Dim varValue As Object
            Dim blnコマンドGenerate As Boolean = False

            If mobjCmd Is Nothing Then
                mobjCmd = mobjAdoDB.MyCommand
            End If
            mobjCmd.CommandText = strSql
            mobjCmd.CommandTimeout = intCommandTimeout

            実行SQL = strSql

            With mobjAdoDB
                varValue = Await .抽出実行Async(mobjCmd, intCommandTimeout)
                If (varValue Is Nothing) Then
                    SQL保存(strSql, 実行エラー参照SQL)
                    mstrエラー内容 = .エラー内容
                    発生例外 = .発生例外
                End If
            End With

            Return varValue
        End Function

    End Class
End Namespace
