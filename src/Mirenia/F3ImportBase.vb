' A Windows Forms base screen that imports a data file into the database through the tool-data
' object held in mData. The user picks a file and confirms the replacement. cmdImport_Click then
' disables the controls, opens a log and hands the log and debug flag to mData. It awaits
' read_main2, which runs the read, required-item check, duplicate check, logical check and
' registration in that order, and stops at the first step that reports an error. read2_ writes
' every item error of each logical-error row to the log. The log object mobjログ and the timing text
' str処理時間 are shared state that only exist for the length of one import.
Imports System
Imports System.Threading.Tasks
Imports System.Windows.Forms
Imports System.Data.Common
Imports System.Collections.Concurrent
Imports System.IO

Namespace Mirenia
Public Class F3ImportBase
    ''' <summary>
    ''' Copied into mData at import; when True, the collected timing text is shown in a message box
    ''' after the import ends.
    ''' </summary>
    Protected mDebug As Boolean = False

    ''' <summary>
    ''' 処理中に発生した例外
    ''' </summary>
    ''' <remarks></remarks>
    Private 発生例外 As MessageDialogErrorException = Nothing

    ''' <summary>
    ''' 項目別エラー保持
    ''' </summary>
    ''' <remarks></remarks>
    Private mobj項目別エラー As C連携ツールデータbase.st取込エラー

    ''' <summary>
    ''' DBアクセス
    ''' </summary>
    ''' <remarks></remarks>
    Protected mobjAdoDB As CDB

    ''' <summary>
    ''' 処理時間
    ''' </summary>
    ''' <remarks></remarks>
    Private str処理時間 As String = ""

    '取り込みツール
    Protected mData As C連携ツールデータbase = Nothing

    Protected mBulkPath As String = System.IO.Path.Combine(Application.StartupPath, "bulk")

    ''' <summary>
    ''' Created by ログ開始 and cleared by ログ終了 for each import, so 処理時間 and 論理エラーログ出力 may only run
    ''' between those two calls.
    ''' </summary>
    Private mobjログ As Cホストデータ取り込みログ

    'データテーブルに追加時、このDataTable内のデータをバインドしたDataTable内のデータに置き換える必要がある項目の一時格納領域
    Private str項目別データ() As String = Nothing

    ''' <summary>
    ''' コントロールの有効/無効設定
    ''' </summary>
    ''' <param name="pEnabled">True:有効、False:無効</param>
    ''' <remarks></remarks>
    Private Sub setControls(ByVal pEnabled As Boolean)
        ' Called with False before an import starts and with True after it ends, so the buttons
        ' cannot start a second import while one is awaited.
        Me.cmdImport.Enabled = pEnabled
        Me.cmdBack.Enabled = pEnabled
        Me.cmd参照.Enabled = pEnabled
        Me.txtデータファイル.Enabled = pEnabled
    End Sub

    ''' <summary>
    ''' ファイル選択ボタンクリック
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub cmd参照_Click(sender As System.Object, e As System.EventArgs) Handles cmd参照.Click

        Dim dlgfilePath As String = ""

        Dim objFileDialog As New Cファイルダイアログ

        Dim strインポートファイルの場所 As String = ""
        Dim strImportPath = Me.txtデータファイル.Text
        ' The folder part of the current path becomes the dialog's start folder; e.g.
        ' "C:\data\a.csv" gives index 7 and folder "C:\data". With no backslash, or one only at
        ' position 0, an empty folder is passed.
        Dim index = strImportPath.LastIndexOf("\")

        If (index > 0) Then
            strインポートファイルの場所 = strImportPath.Substring(0, index)
        End If

        strImportPath = Nothing

        'ファイルオープンダイアログを表示
        With objFileDialog

            ' On True the chosen path replaces the text box.
            If .ファイル選択(strインポートファイルの場所, dlgfilePath) = True Then

                Me.txtデータファイル.Text = dlgfilePath

            Else

                'エラー情報が存在している場合は、エラーとしてメッセージを表示する
                If .strエラー情報 <> "" Then

                    ' Cancelling with no error information shows nothing; only a non-empty
                    ' strエラー情報 produces an error box.
                    Me.ShowErrorBox(AppGlobal.User, MessageID.DATAINF項目処理名エラー, "ファイル", "指定", Nothing, Nothing, Nothing, Nothing, "↓(" & .strエラー情報 & ")")

                End If

            End If

        End With

    End Sub

    ''' <summary>
    ''' 戻るボタンクリック
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub cmdBack_Click(sender As System.Object, e As System.EventArgs) Handles cmdBack.Click

        Me.Close()

    End Sub

    ''' <summary>
    ''' 処理時間設定
    ''' </summary>
    ''' <param name="str処理"></param>
    ''' <remarks></remarks>
    Private Sub 処理時間(ByVal str処理 As String, Optional ByVal pFlush As Boolean = True)
        ' Writes the step to the log, appends a timestamped line to str処理時間 for the summary, and
        ' shows the step on the label.
        mobjログ.単純ログ出力(str処理, True, pFlush)
        str処理時間 += Now.ToString & " " & str処理 & vbCrLf
        setProcess(str処理)
    End Sub

    ''' <summary>
    ''' 論理エラーログ行出力
    ''' </summary>
    ''' <param name="bln強制登録可">強制登録可否</param>
    ''' <param name="int行番号">行番号</param>
    ''' <param name="項目データ">ファイル読込分の項目データの配列(全行分) 引数は意味ないかも</param>
    ''' <param name="str項目別エラー">項目別エラー内容の配列</param>
    ''' <param name="項目名データ">項目名の配列</param>
    ''' <param name="blnエラー有無">エラー発生有無</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function 論理エラーログ出力(ByVal bln強制登録可 As Boolean _
                                    , ByVal int行番号 As Integer _
                                    , ByVal 項目データ() As String _
                                    , ByVal str項目別エラー() As C連携ツールデータbase.st取込エラー _
                                    , ByRef 項目名データ() As String _
                                    , ByRef blnエラー有無 As Boolean _
                                    ) As String

        Dim strresult As String = ""
        Dim blnエラー As Boolean = False
        Dim blnエラー発生 As Boolean = False

        ' GetUpperBound(0) is the last index, so every item is visited; str項目別エラー and 項目名データ must
        ' be at least as long as 項目データ.
        Dim countItem As Integer = 項目データ.GetUpperBound(0)

        Dim i As Integer
        For i = 0 To countItem

            If str項目別エラー(i).Isエラー(mobj項目別エラー) Then

                '項目別エラーログ出力
                With mobjログ
                    ' Each item that has an error is logged on its own line with its combined
                    ' message. If a write fails, the log's error text becomes the result and the
                    ' remaining items are skipped.
                    If Not .論理エラーログ出力(int行番号, i, 項目名データ(i), 項目データ, エラー指定エラーメッセージ(str項目別エラー(i)), True, bln強制登録可) Then
                        strresult = .エラー内容
                        Exit For
                    End If
                End With

                blnエラー = True
                blnエラー発生 = True
            End If

        Next

        If blnエラー発生 = True Then
            ' The no-argument overload runs once, only when at least one item had an error; if it
            ' fails, its error text replaces any earlier one.
            If Not (mobjログ.論理エラーログ出力()) Then
                strresult = mobjログ.エラー内容
            End If
        End If

        ' The caller gets the error flag through ByRef. The returned string is empty unless a log
        ' write failed.
        blnエラー有無 = blnエラー発生

        Return strresult

    End Function

    ''' <summary>
    ''' エラーメッセージを取得
    ''' </summary>
    ''' <param name="obj項目別エラー"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function エラー指定エラーメッセージ(ByVal obj項目別エラー As C連携ツールデータbase.st取込エラー) As String

        Dim strMessage As String = ""

        ' Messages are joined in this fixed order with no separator. e.g. an over-long,
        ' non-numeric value gives "桁数が多すぎます。数値項目に数値以外が含まれています。". With no flag set, the result is
        ' "".
        If obj項目別エラー.blnデータ長オーバー Then strMessage &= "桁数が多すぎます。"
        If obj項目別エラー.bln該当値以外 Then strMessage &= "「該当の値」に設定されていません。"
        If obj項目別エラー.bln項目コード未登録 Then strMessage &= "マスタに未登録のデータです。"
        If obj項目別エラー.bln取込項目マスタ不正 Then strMessage &= "取込項目のマスタデータが正しく登録されていません。"
        If obj項目別エラー.bln日付形式不一致 Then strMessage &= "指定された日付形式と異なる日付データです。"
        If obj項目別エラー.bln必須項目未設定 Then strMessage &= "必須項目にデータが設定されていません。"
        If obj項目別エラー.bln異動事由なし Then strMessage &= "異動事由が未設定で異動日が設定されています。"
        If obj項目別エラー.bln全角項目半角あり Then strMessage &= "全角項目に半角文字が含まれています。"
        If obj項目別エラー.bln非数値データ Then strMessage &= "数値項目に数値以外が含まれています。"
        If obj項目別エラー.bln郵便番号形式不一致 Then strMessage &= "規定の郵便番号形式と異なるデータです。"
        If obj項目別エラー.bln投票情報論理エラー Then strMessage &= obj項目別エラー.str投票情報論理エラー

        Return strMessage

    End Function


    ''' <summary>
    ''' ログ出力開始
    ''' </summary>
    ''' <param name="pFilePath">取込ファイル</param>
    ''' <remarks></remarks>
    Private Sub ログ開始(ByVal pFilePath As String)

        ' A new log is made per import for the chosen file, written as UTF8 with logical-error
        ' logging switched on.
        mobjログ = New Cホストデータ取り込みログ

        With mobjログ
            .ホストデータファイル = pFilePath
            .文字エンコーディング = Cテキストベース.EncodingEnum.UTF8
            .Is論理エラーログ出力 = True
        End With

    End Sub

    ''' <summary>
    ''' ログ出力終了
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ログ終了()
        ' The Nothing check lets this run even when no log was started; the reference is cleared
        ' afterwards.
        If Not IsNothing(mobjログ) Then
            With mobjログ
                .ファイルClose()
            End With
            mobjログ = Nothing
        End If
    End Sub

    ''' <summary>
    ''' マウスポインタ設定
    ''' </summary>
    ''' <param name="blnWait">True:WaitCursor,False:Default</param>
    ''' <remarks></remarks>
    Private Sub マウスポインタ設定(ByVal blnWait As Boolean)
        If blnWait = True Then
            Me.Cursor = Cursors.WaitCursor
        Else
            Me.Cursor = Cursors.Default
        End If
    End Sub

    ''' <summary>
    ''' Form初期化
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    ''' <history>
    ''' </history>
    Private Sub F3ImportBase_Shown(sender As System.Object, e As System.EventArgs) Handles Me.Shown

        ' Skips the database connection while the form is shown in the designer.
        If Me.DesignMode Then
            Return
        End If

        ' Builds the SQL Server ("S") connection and opens it as soon as the form appears.
        Me.接続AdoDB("S")

        mobjAdoDB.MyConnection.Open()

    End Sub

    ''' <summary>
    ''' Database接続
    ''' </summary>
    ''' <param name="strDbType">DB種類</param>
    ''' <remarks></remarks>
    ''' <history>
    ''' </history>
    Private Sub 接続AdoDB(ByVal strDbType As String)

        ' "S" creates a SQL Server object and "J" a Jet object, each with its own connection
        ' string; any other value creates nothing and leaves mobjAdoDB as it was.
        Select Case strDbType
            Case "S"
                mobjAdoDB = New CDB_SqlServer()
                mobjAdoDB.MyConnection.ConnectionString = AppGlobal.DB.GetConnectionStringSql(-1).ConnectionString

            Case "J"
                mobjAdoDB = New CDB_Jet()
                mobjAdoDB.MyConnection.ConnectionString = AppGlobal.DB.GetConnectionStringMdb(0, False).ConnectionString
            Case Else

        End Select

        With mobjAdoDB
        End With

    End Sub


    ''' <summary>
    ''' フォーム (F3ImportBase) の読み込み時の処理
    ''' </summary>
    ''' <param name="sender">イベント発生元</param>
    ''' <param name="e">イベント情報</param>
    ''' <remarks></remarks>
    Private Sub F3ImportBase_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' Prepares the error box before any message can be shown.
        InitializeErrorBox(Me, AppGlobal.System)

        setProcess("")

        txtデータファイル.Text = ""

    End Sub

    ''' <summary>
    ''' 処理項目の設定
    ''' </summary>
    ''' <param name="pProcess"></param>
    ''' <remarks></remarks>
    Private Sub setProcess(ByVal pProcess As String)

        Me.lblProcess.Text = pProcess

    End Sub

    ''' <summary>
    ''' データ取込ボタンクリック
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Async Sub cmdImport_Click(sender As System.Object, e As System.EventArgs) Handles cmdImport.Click

        '処理時間出力用変数の初期化
        str処理時間 = ""

        Dim str処理 As String = Nothing
        '入力精査
        Dim strデータファイル As String = txtデータファイル.Text.Trim()
        ' An empty path and a missing file are checked in turn; each adds a line to the message.
        If strデータファイル.Length = 0 Then
            str処理 &= "取り込むファイルを入力してください。" & vbCrLf
        ElseIf My.Computer.FileSystem.FileExists(strデータファイル) = False Then
            str処理 &= "入力されたファイルは存在しないため処理できません。" & vbCrLf
        End If

        If str処理 <> "" Then
            Me.ShowErrorBox(AppGlobal.User, str処理)
            ' Jumps past everything, so the controls and cursor are untouched because they were
            ' never changed.
            GoTo 終了処理
        End If

        ' mData starts as Nothing and is used here, so it must be assigned before the import
        ' button is pressed; its mDataName fills the @data placeholder.
        str処理 = "取り込みを実行すると登録済みの@dataデータと置き換えられます。".Replace("@data", mData.mDataName)
        str処理 &= vbCrLf
        str処理 &= vbCrLf & "実行してよろしいですか？"

        ' Declining the confirmation ends the handler before any log or control change.
        If Not (Me.ShowQuestionBox(Me, str処理, False)) Then
            GoTo 終了処理
        End If

        Me.Cursor = Cursors.WaitCursor

        setControls(False)

        ' The log must exist before read_main2, which writes progress and the summary into it.
        Me.ログ開始(strデータファイル)

        mData.mDebug = Me.mDebug
        mData.mobjログ = mobjログ

        ' Awaiting keeps the UI thread free while the controls stay disabled.
        Dim stResult = Await read_main2(mData, strデータファイル)

        ログ終了()
        Me.Cursor = Cursors.Default

        If Me.mDebug Then
            MsgBox(Me.str処理時間)
        End If


        ' An error with no exception object is a check result shown as information; one with an
        ' exception is shown as an error together with its SQL.
        If stResult.hasError Then
            If stResult.ex Is Nothing Then
                Me.ShowInformationBox(Me, stResult.message)
            Else
                Me.ShowErrorBox(AppGlobal.User, stResult.message, stResult.ex, stResult.sql, Nothing)
            End If
        Else
            Me.ShowInformationBox(Me, "データ取り込み完了")
        End If

        setControls(True)

終了処理:
        Return

    End Sub

    ''' <summary>
    ''' Counts gathered by read_main2 for the summary lines at its end.
    ''' </summary>
    Private Structure stReadInfo
        Public readCount As Integer
        Public logicalErrCount As Integer
        Public registeredCount As Integer
    End Structure
    ''' <summary>
    ''' 連携ツールデータの取込処理
    ''' </summary>
    ''' <param name="pToolData">連携ツールデータオブジェクト</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Async Function read_main2(ByVal pToolData As C連携ツールデータbase _
                                    , ByVal pFilePath As String _
                                    ) As Task(Of C連携ツールデータbase.stResult)

        Dim stReadInfo As New stReadInfo
        Dim stResult As C連携ツールデータbase.stResult

        Dim intReadCount As Integer = 0

        処理時間("", True)

        stResult = Await pToolData.ReadFile(pFilePath)    'ファイル読込から読込件数そろえるまで

        If stResult.hasError Then GoTo 失敗終了
        ' valueInt of the read result is the number of rows read.
        stReadInfo.readCount = stResult.valueInt

        処理時間("", True)
        ' A logical failure here (no exception) records its count, but the check after this If
        ' still stops the run.
        stResult = Await pToolData.Chk必須Async2()  '必須チェック

        If stResult.hasError Then
            If stResult.ex Is Nothing Then
                stReadInfo.logicalErrCount = stResult.valueInt
            Else
                GoTo 失敗終了
            End If
        End If

        If stResult.hasError Then GoTo 失敗終了
        処理時間("", True)
        stResult = Await pToolData.Chk重複Async2()    '重複チェック

        If stResult.hasError Then
            If stResult.ex Is Nothing Then
                stReadInfo.logicalErrCount = stResult.valueInt
            Else
                GoTo 失敗終了
            End If
        End If

        If stResult.hasError Then GoTo 失敗終了
        処理時間("", True)
        ' Logical-error rows do not make read2_ fail: it sets hasError only on an exception, so
        ' registration still runs and valueInt is the error-row count.
        stResult = Await read2_(pToolData) '論理チェック

        Dim hasLogicalErr As Boolean
        If stResult.hasError Then
            hasLogicalErr = True
        Else
            stReadInfo.logicalErrCount = stResult.valueInt
        End If

        If stResult.hasError Then GoTo 失敗終了
        処理時間("", True)
        stResult = Await pToolData.登録_()

        ' The registered count is kept even when registration fails, so the summary shows how far
        ' it got.
        stReadInfo.registeredCount = stResult.valueInt

        If stResult.hasError Then

            処理時間("", True)
            GoTo 失敗終了

        End If

        処理時間("", True)

失敗終了:

        ' Reached on success and on every early exit; steps not reached leave their counts at 0.
        ' e.g. a failed file read logs 0 for all three counts.
        mobjログ.単純ログ出力("", False, False)
        mobjログ.単純ログ出力("【summary】", False, False)
        mobjログ.単純ログ出力(str処理時間, False, False)
        mobjログ.単純ログ出力("読み込み件数：" & stReadInfo.readCount.ToString, False, False)
        mobjログ.単純ログ出力("登録件数：" & stReadInfo.registeredCount.ToString, False, False)
        mobjログ.単純ログ出力("論理エラー件数：" & stReadInfo.logicalErrCount.ToString, False, False)
        Return stResult

    End Function

    ''' <summary>
    ''' 論理チェック結果を読み込み、論理エラーのある行をログに出力
    ''' </summary> 
    ''' <returns>成否</returns>
    ''' <param name="pToolData">連携ツールデータオブジェクト</param>
    ''' <remarks></remarks>
    Private Async Function read2_(ByVal pToolData As C連携ツールデータbase) As Task(Of C連携ツールデータbase.stResult)

        Dim intエラー行数 As Integer = 0
        Dim reader1 As DbDataReader = Nothing
        Dim intReadCount As Integer = 0 '読込件数
        Dim stResult As C連携ツールデータbase.stResult

        ' The logical check supplies its open DbDataReader in stResult.dr; on failure it is
        ' returned unchanged and no reader is touched.
        stResult = Await pToolData.論理チェック_()

        If stResult.hasError Then
            Return stResult
        Else
            reader1 = stResult.dr
        End If

        Try

            Dim ItemNames() As String = Nothing
            Dim 行数 As Integer = 3
            Dim エラー表示行 As String = ""

            Dim objエラーフラグ() As C連携ツールデータbase.st取込エラー = Nothing

            Dim i As Integer
            Dim blnエラー As Boolean
            Dim blnエラーフラグ As Boolean
            Dim to行番号 As String
            Dim blnエラー行有り As Boolean

            ' The item names set the column order used for the flags, the data copies and the log
            ' lines.
            ItemNames = pToolData.ItemNames()

            ReDim objエラーフラグ(ItemNames.Length() - 1)

            ReDim str項目別データ(ItemNames.Length() - 1)

            'データ読込
            Do While reader1.Read()

                ' ReDim without Preserve recreates the array at the same length, so flags from the
                ' previous row never carry over.
                ReDim objエラーフラグ(objエラーフラグ.Length() - 1)
                ' HasLogicalError fills the per-item flags for the current row.
                blnエラー = pToolData.HasLogicalError(reader1, objエラーフラグ)

                blnエラーフラグ = True
                intReadCount += 1

                'デバッグ用*****************************************************
                If (intReadCount Mod 10000 = 1) Then

                    処理時間("読み込み行番号:" & intReadCount.ToString & " " & reader1.Item("rowNum").ToString, True)

                End If

                '**************************************************************

                '論理エラーの場合
                If blnエラー = True Then

                    'エラー行番号を取得
                    to行番号 = reader1.Item("rowNum").ToString

                    'ファイル読み込み行番号取得(論理エラーログ出力用)
                    Integer.TryParse(to行番号, intReadCount)

                    ' A blank line separates the logical-error section, written only before the
                    ' first error row.
                    If (intエラー行数 = 0) Then
                        mobjログ.単純ログ出力("", False, False)
                    End If

                    intエラー行数 += 1  'エラー行数に1加算

                    For i = 0 To ItemNames.Length() - 1
                        ' Each column is fetched by item name and converted to text for the log.
                        str項目別データ(i) = reader1.Item(ItemNames(i)).ToString
                    Next

                    ''''全項目異常チェック
                    エラー表示行 = 論理エラーログ出力(blnエラーフラグ, intReadCount, str項目別データ, objエラーフラグ, ItemNames, blnエラー行有り)

                End If '●●●論理エラーの場合

            Loop

        Catch MDEE As MessageDialogErrorException
            発生例外 = MDEE
            ' An exception ends the loop; hasError with ex set makes read_main2 stop before
            ' registration.
            stResult.message = "論理チェックでエラーが発生しました。" & MDEE.Message

            stResult.hasError = True
            stResult.ex = MDEE

        Catch EX As Exception

            発生例外 = New ExceptionDbSelect(EX.Message, EX)
            stResult.message = "論理チェックでエラーが発生しました。" & EX.Message

            stResult.hasError = True
            stResult.ex = EX

        Finally
            ' The reader is closed on every path, including after an exception.
            reader1.Close()
            stResult.dr = Nothing
        End Try

        ' The error-row count is returned even after an exception, and then covers only the rows
        ' read before it.
        stResult.valueInt = intエラー行数

        Return stResult

    End Function

End Class
End Namespace
