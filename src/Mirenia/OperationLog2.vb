' Builds and writes senacclog rows for UI actions, searches, updates, prints, exports, logins and
' batch updates. Public AddLog_* methods check UserID and Enabled, then pass to _AddLog, which
' filters SELECTs by the current form's tables. insertLog then builds an INSERT…SELECT with
' sqlInserLog and either runs it, queues it for the end of a transaction, or parks it in
' mSqlWaiting until the person row is known. Form identity, control text, pending conditions and
' report info are kept in fields between calls, so the call that sets them must come before the
' one that writes the row.
Imports System.Data.Common

Namespace Mirenia
''' <summary>
''' アプリケーション操作ログ
''' </summary>
Partial Public Class OperationLog
    Private Structure stSaveSql
        Dim sql As String
        Dim [field] As String
        Dim logType As logType
        Dim count As Integer
    End Structure ' Save sql and field for of replace target value of person info

    ''' <summary>
    ''' WithPersonInfo marks SQL text that still holds @ person marks, which replacePersonValues
    ''' must replace before it is executed.
    ''' </summary>
    Private Enum logType
        Mormal
        WithPersonInfo
    End Enum ' Save sql and field for of replace target value of person info

    ''' <summary>
    ''' Extra values for print, batch, login and export rows. getLogValues fills them; Process goes
    ''' to a_process, and sqlInsertValues writes Rptpath, Rptno and Yobi1 to Yobi5.
    ''' </summary>
    Private Structure logValues
        Dim Process As String
        Dim Rptpath As String
        Dim Rptno As String
        Dim Yobi1 As String
        Dim Yobi2 As String
        Dim Yobi3 As String
        Dim Yobi4 As String
        Dim Yobi5 As String
        Dim Mado As String
    End Structure
    ''' <summary>
    ''' When True, OP_OPERATION rows record both the control text and the control name instead of
    ''' just one of them.
    ''' </summary>
    Private _Debug As Boolean = False 'デバッグモード

    ''' <summary>
    ''' Starts False. Init sets it when the global user has an ID, and every AddLog_Operate that
    ''' gets past its checks sets it again.
    ''' </summary>
    Private _Enabled As Boolean = False
    ''' <summary>
    ''' Checked only by the control overload of AddLog_Operate, which the name-based overload also
    ''' reaches.
    ''' </summary>
    Public OpeEnabled As Boolean = True   'true:操作ログを出力 falsr:出力を抑止する

#Region "----- 出力対象テーブル一覧"
    ''' <summary>
    ''' For each LogMode, the table-name substrings a SELECT must contain to be logged. New fills
    ''' each list once, and _AddLog copies them before adding form tables.
    ''' </summary>
    Dim _Tables_Login As New List(Of String)
    Dim _Tables_Accept As New List(Of String)
    Dim _Tables_Master As New List(Of String)
    Dim _Tables_Dummy As New List(Of String)
    Dim _Tables_Person As New List(Of String)
    Dim _Tables_VoteInfo As New List(Of String)
    Dim _Tables_Report As New List(Of String)

#End Region

    ''' <summary>
    ''' ログの出力対象か？
    ''' </summary>
    ''' <param name="pSql"></param>
    ''' <param name="pTables"></param>
    ''' <returns></returns>
    Private Function isTarget(pSql As String, pTables As List(Of String)) As Boolean

        If pTables.Count = 0 Then Return True

        For Each wTable In pTables

            If wTable.Length < 1 Then Continue For

            If pSql.IndexOf(wTable, StringComparison.OrdinalIgnoreCase) >= 0 Then
                Return True
            End If

        Next

        Return False

    End Function

    ''' <summary>
    ''' SQL条件文を取得する
    ''' </summary>
    Dim _Conds As String = ""
    ''' <summary>
    ''' SQL条件文に条件句を追加する
    ''' </summary>
    ''' <param name="pItem">項目名称</param>
    ''' <param name="pValue">項目値</param>
    Public Sub AddConds(Optional pItem As String = "", Optional pValue As String = "")

        ' Without a logged-in user the conditions are neither built nor cleared.
        If UserID = "" Then Return

        If pItem = "" Then
            _Conds = ""
            Return
        End If

        If pValue = "" Then

        Else
            _Conds &= GetItemValue(pItem, pValue)
        End If

    End Sub
    ''' <summary>
    ''' ＳＱＬ条件句に日付型の条件を追加する
    ''' </summary>
    ''' <param name="pItem">項目名称</param>
    ''' <param name="pValue">日付</param>
    Public Sub AddCondsDate(pItem As String, pValue As DateTime)
        AddConds(pItem, pValue.ToString("yyyy/MM/dd"))
    End Sub
    ''' <summary>
    ''' メッセージ
    ''' </summary>
    Private _Message As String = ""

    ''' <summary>
    ''' Cuts the value to at most pMaxLen Shift-JIS bytes before quoting, so each full-width
    ''' character counts as two.
    ''' </summary>
    Private Function SqlString(pValue As String, pMaxLen As Integer) As String
        Return SqlString(LeftB(pValue, pMaxLen))
    End Function
    ''' <summary>
    ''' Wraps the value in single quotes and doubles any inner quotes, so it's becomes 'it''s'.
    ''' </summary>
    Private Function SqlString(pValue As String) As String
        Return "'" & Replace(pValue, "'", "''") & "'"
    End Function

    ''' <summary>
    ''' Form whose ID, title and mode stamp non-operation rows. Message dialogs never replace it, so
    ''' a dialog's SELECT is classified by the form beneath it.
    ''' </summary>
    Public mCurrentInfo As currentInfo = New currentInfo()
    ''' <summary>
    ''' 操作ログ専用(前回のフォーム登録の明確な解除抑止)
    ''' </summary>
    Public mCurrentInfoOpe As currentInfo = New currentInfo()
    ''' <summary>
    ''' 現在開いているフォームで使用するテーブルが定義されている場合は、それが格納される
    ''' フォームがEnterした段階で設定を行う
    ''' </summary>
    Public mCurrentTables As New List(Of String)

    Private mCurrentSave As currentInfo
    Private mCurrentOpeSave As currentInfo
    ''' <summary>
    ''' An empty value means no logged-in user, and most public methods then return True without
    ''' writing anything.
    ''' </summary>
    Private UserID As String = ""

    ''' <summary>
    ''' Copy of the last report request. AddLog_Print adds the output type and path to it, writes
    ''' it, and then resets it to an empty info object.
    ''' </summary>
    Private mLogInfo_OpePrint As New OpeLogInfo(False, "", False, "", False)

    Private controlText As String = ""

    Private Structure stLogValues
        Public UserID As String
        Public mcn As String
    End Structure

    Private systemName As String
    ''' <summary>
    ''' Save sql on transaction
    ''' </summary>
    ''' <remarks></remarks>
    Private mSqlOnTran(1) As List(Of stSaveSql)
    ''' <summary>
    ''' Save sql waiting for replace of person value.
    ''' </summary>
    ''' <remarks></remarks>
    Private mSqlWaiting As stSaveSql
    ''' <summary>
    ''' Codes written to a_hd. Init picks the first when SystemBefore is set and the second
    ''' otherwise, and sqlDelete_senacclog deletes only rows carrying the second.
    ''' </summary>
    Private Const hd_Kijitsumae As String = "20"
    Private Const hd_tojitsu As String = "30"
    ''' <summary>
    ''' Prefix for the machine column. It is filled only when SystemBefore is off and the database
    ''' is not SqlServer, and otherwise stays empty.
    ''' </summary>
    Private mMyPollsCode As String = ""
    Private mLogValues As stLogValues
    ''' <summary>
    ''' Shared by all instances through controlName, unlike controlText, which belongs to each
    ''' instance.
    ''' </summary>
    Shared btnName As String

    ''' <summary>
    ''' Each mode's list starts with one required table; form-specific tables are added at run time
    ''' through mCurrentTables.
    ''' </summary>
    Sub New()

        _Tables_Login.Add("ユーザー情報")     '必須
        _Tables_Accept.Add("選挙人台帳")     '必須
        _Tables_Person.Add("選挙人台帳")     '必須
        _Tables_VoteInfo.Add("投票情報")     '必須
        _Tables_Report.Add("投票情報")     '必須
        _Tables_Dummy.Add("dummy")     '必須

        ' Both queues must exist before SaveSql or AddLogOnTran index them, and only indexes 0 and
        ' 1 are available.
        mSqlOnTran(0) = New List(Of stSaveSql)
        mSqlOnTran(1) = New List(Of stSaveSql)

    End Sub
    ''' <summary>
    ''' Clearing the user ID stops most logging until Init runs again. Enabled and the queues are
    ''' left as they are.
    ''' </summary>
    Public Sub Clear()
        UserID = ""
    End Sub
    ''' <summary>
    ''' Does nothing until ValueInitialize has turned on database log output. pUserID changes only
    ''' the user column written, not the UserID check.
    ''' </summary>
    Public Sub Init(pSystemName As String, Optional pUserID As String = "")
        If AppGlobal.System.OutputOpeLogToDB = False Then Exit Sub

        systemName = pSystemName

        ' Enabled is switched on only when the global user has an ID; otherwise UserID keeps its
        ' previous value.
        If String.IsNullOrWhiteSpace(AppGlobal.User.UserID) = False Then
            UserID = AppGlobal.User.UserID
            Enabled = True

        End If

        If AppGlobal.System.SystemBefore = True Then
            A_HD = hd_Kijitsumae
        Else
            A_HD = hd_tojitsu
            ' The polls code is looked up only for databases other than SqlServer.
            If AppGlobal.DB.GetSettingDatabaseKind(False) <> DatabaseKind.SqlServer Then
                mMyPollsCode = getMyPollsCode()
            End If
        End If

        setLogValus(pUserID)

    End Sub
    ''' <summary>
    ''' Quotes the user and machine values ahead of time, each cut to 20 Shift-JIS bytes, so
    ''' sqlInserLog and sqlConds_sqn can embed them directly. Polls code "12" and host "PC01" give
    ''' '12_PC01'.
    ''' </summary>
    Private Sub setLogValus(pUserID As String)
        With mLogValues
            .UserID = SqlString(If(pUserID.Length = 0, UserID, pUserID), 20)
            .mcn = SqlString(mcnAdd(mMyPollsCode) & System.Net.Dns.GetHostName(), 20)
        End With
    End Sub
    ''' <summary>
    ''' When the terminal has no code, takes the last PlacePollsCode characters of the database file
    ''' name. With a file named vote012.mdb and PlacePollsCode 3, the code is "012".
    ''' </summary>
    Private Function getMyPollsCode() As String
        Dim code As String = AppGlobal.Terminal.PollsCode
        If String.IsNullOrEmpty(code) Then
            Dim myDbFileFullPath As String = AppGlobal.DB.GetConnectionStringMdb(0, False).DataSource
            Dim fname As String = System.IO.Path.GetFileNameWithoutExtension(myDbFileFullPath)
            code = Right(fname, AppGlobal.System.PlacePollsCode)
        End If
        Return code
    End Function
    ''' <summary>
    ''' Returns None in every case and empties mCurrentTables, so a form's own tables must be added
    ''' after this call.
    ''' </summary>
    Private Function getFormKind(pForm As Control) As LogMode

        Dim kind As LogMode = LogMode.None

        mCurrentTables.Clear()

        Return kind

    End Function
    Private Property controlName As String
        Get
            Return btnName
        End Get
        Set(value As String)
            btnName = value
        End Set
    End Property
    ''' <summary>
    ''' Records the form only while a user is logged in and never for a message dialog, so a dialog
    ''' leaves the underlying form as the current one.
    ''' </summary>
    Public Sub SetFormInfo(ByVal pForm As Form)

        If UserID = "" Then Return
        If TypeOf pForm Is MessageDialog Then Exit Sub

        mCurrentInfo = getFormInfo(pForm)

    End Sub
    ''' <summary>
    ''' 操作ログの追加
    ''' </summary>
    ''' <returns>true:追加OK false:追加NG</returns>
    Public Function AddLog_Operate(pCtrlName As String, pCtrlText As String, pParentForm As Windows.Forms.Form, Optional pLogInfo As OpeLogInfo = Nothing) As Boolean

        If UserID = "" Then Return True

        Me.controlName = pCtrlName
        Me.controlText = pCtrlText

        Return AddLog_Operate(Nothing, Nothing, True, "", pParentForm, pLogInfo)

    End Function

    ''' <summary>
    ''' 操作ログの追加
    ''' </summary>
    ''' <returns>true:追加OK false:追加NG</returns>
    Public Function AddLog_Operate(pCtrl As Object, Optional pPerson As DataRow = Nothing, Optional pIsOperation As Boolean = False, Optional pCtrlText As String = "", Optional pParentForm As Windows.Forms.Form = Nothing, Optional pLogInfo As OpeLogInfo = Nothing) As Boolean

        If UserID = "" Then Return True
        If Not OpeEnabled Then Return True

        ' A new user action discards any pending search conditions.
        AddConds()

        Dim wCtrl As Control = Nothing
        Dim wParentForm As Control = Nothing

        If pParentForm IsNot Nothing Then
            wParentForm = pParentForm
            ' With an explicit form, no dialog message is read and the control name and text set
            ' by the caller are used.
            _Message = ""
        Else
            wCtrl = CType(pCtrl, Control)
            wParentForm = FindParentForm(wCtrl)

            If TypeOf wParentForm Is MessageDialog AndAlso DirectCast(wParentForm, MessageDialog).CancelVisible = False Then
                '非表示でキャンセルボタンがない場合は対象外
                Return True
            End If

            If Not isOperated(pIsOperation, wParentForm, wCtrl) Then
                Return True
            End If

            Dim wCtrlText As String = ""
            If pCtrlText <> "" Then
                wCtrlText = pCtrlText
            ElseIf TypeOf pCtrl Is ComboBox Then
                ' A combo showing "全件" named cboKind gives "全件(cboKind)"; check boxes add their
                ' state, as in "印刷 チェック".
                wCtrlText = DirectCast(pCtrl, ComboBox).Text & "(" & DirectCast(pCtrl, ComboBox).Name & ")"
            ElseIf TypeOf pCtrl Is CheckBox Then
                wCtrlText = wCtrl.Text & If(DirectCast(pCtrl, CheckBox).Checked, " チェック", " 未チェック").ToString()
            ElseIf TypeOf pCtrl Is ControlButtonMenu Then
                wCtrlText = DirectCast(pCtrl, ControlButtonMenu).Text
            Else
                wCtrlText = DirectCast(pCtrl, Control).Text
            End If
            ' Line breaks are removed so the text stays on one line in the process column.
            controlText = wCtrlText.Replace(vbCrLf, "")
            _Message = If(TypeOf wParentForm Is MessageDialog, DirectCast(wParentForm, MessageDialog).MessageText, "").ToString()
            _Message = _Message.Replace(vbCrLf, "")

            controlName = wCtrl.Name
            If controlName.Trim = "" Then
                ' An unnamed control falls back to its type name, such as "Button".
                controlName = TypeName(wCtrl)
            End If
        End If

        ' Any logged operation switches logging back on.
        Enabled = True

        mCurrentInfoOpe = getFormInfo(wParentForm)

        ' For a dialog only mCurrentInfoOpe changes. For other forms both records take the new
        ' form, and its LogTables are appended to mCurrentTables, which getFormInfo has just
        ' cleared.
        If TypeOf wParentForm Is MessageDialog Then
        Else
            mCurrentInfo = mCurrentInfoOpe
            If TypeOf wParentForm Is FormBasis Then
                mCurrentTables.AddRange(DirectCast(wParentForm, FormBasis).LogTables)
            End If
        End If

        Try


            If pPerson IsNot Nothing Then
                Return insertLogPerson(OP.OP_OPERATION, pPerson)
            Else
                ' pAlways is False here, so _AddLog checks UserID, Enabled and NoTable again.
                Return _AddLog(OP.OP_OPERATION, "", False, False, -1, "", False, pLogInfo, Nothing, False)
            End If

        Catch ex As Exception
            loggingErr(ex)
        End Try

        Return False

    End Function
    ''' <summary>
    ''' Unless pIsOperation is set, a control is accepted only when it is the ActiveControl of a
    ''' Form and its FormBasis does not exclude it. A null active control or a parent that is not a
    ''' Form is rejected, so a button clicked while focus stays in another control is not logged.
    ''' </summary>
    Private Function isOperated(pIsOperation As Boolean, pParentForm As Control, pCtrl As Control) As Boolean

        If pIsOperation = False Then

            '非フォーカス中（親フォームがEnter）の場合は記録しない
            'フォーム表示中の現在のControl以外が押された場合は記録しない

            If TypeOf pParentForm Is FormBasis Then
                If DirectCast(pParentForm, FormBasis).IsCtrlExceptOpeLog(pCtrl) Then
                    Return False
                End If
            End If

            If TypeOf pParentForm Is Form Then
                Dim wCurrentCtrl As Control = DirectCast(pParentForm, Form).ActiveControl
                If wCurrentCtrl IsNot Nothing Then
                    If pCtrl Is wCurrentCtrl Then
                        ' Continue

                    Else
                        Return False
                    End If
                Else
                    Return False
                End If
            Else
                Return False
            End If
        End If

        Return True

    End Function
    ''' <summary>
    ''' フォーム情報を変数にセットする
    ''' </summary>
    Private Function getFormInfo(ByVal pForm As Control) As currentInfo

        Dim wText As String = pForm.Text.Trim
        ' A title equal to the system name is kept whole so it does not become empty.
        If wText <> systemName Then
            wText = wText.Replace(systemName, "").Trim()
        End If

        Dim wID As String = pForm.Name
        If wID = "" Then
            wID = TypeName(pForm)
        End If

        Dim wLogMode As LogMode = LogMode.None
        If TypeOf pForm Is MessageDialog Then
            wLogMode = mCurrentInfo.Mode
        Else
            wLogMode = getFormKind(pForm)
        End If

        Dim wCurrentInfo As currentInfo = New currentInfo(wID, wText, wLogMode)
        Return wCurrentInfo

    End Function

    ''' <summary>
    ''' 操作名称の取得
    ''' </summary>
    Private Function opName(pOP As OP, pWait As Boolean) As String

        Dim wOpName As String = ""

        Select Case pOP
            Case OP.OP_OPERATION
                wOpName = "操作"
            Case OP.OP_Select
                wOpName = If(pWait, fieldMark_検索, "検索")
            Case OP.OP_Insert
                wOpName = "追加"
            Case OP.OP_Update
                wOpName = "更新"
            Case OP.OP_Delete
                wOpName = "削除"
            Case opStd(OP.OP_Insert)
                wOpName = "異動入力（追加）"
            Case opStd(OP.OP_Update)
                wOpName = "異動入力（更新）"
            Case opStd(OP.OP_Delete)
                wOpName = "異動入力（削除）"
            Case OP.OP_OpePrint, OP.OP_OpePrintNotice
                wOpName = "帳票発行"
            Case OP.OP_Print
                wOpName = "印刷（プレビュー"
            Case OP.OP_OpeBatUpdate
                wOpName = "バッチ（データ更新）"
            Case OP.OP_Login
                wOpName = "認証"
            Case OP.OP_OutputExcel
                wOpName = "Excel出力"
            Case OP.OP_OutputCsv
                wOpName = "CSV出力"

        End Select

        Return wOpName

    End Function

    ''' <summary>
    ''' ｾｯﾄ値書き込み関数
    ''' </summary>
    ''' <remarks></remarks>
    Private Function _AddLog(Optional pOP As OP = OP.OP_OPERATION, Optional pSQL As String = "", Optional pWait As Boolean = False, Optional pSave As Boolean = False, Optional pDbIx As Integer = -1, Optional pField As String = "", Optional pAllTable As Boolean = False, Optional pLogInfo As OpeLogInfo = Nothing, Optional pCommand As DbCommand = Nothing, Optional pAlways As Boolean = False) As Boolean

        If Not pAlways Then
            If UserID = "" Then Return True
            If Enabled = False Then Return True
            If pLogInfo IsNot Nothing AndAlso pLogInfo.NoTable = True Then Return True  '検索条件を指定
        End If

        Dim wIsTarget As Boolean = True

        If pAllTable OrElse
            pOP <> OP.OP_Select Then
        Else

            If mCurrentInfo.Mode = LogMode.Menu Then
                wIsTarget = False
            Else
                ' Modes with no case here, such as None and Kobetu, leave the list empty. If
                ' mCurrentTables is also empty, isTarget then accepts any SQL.
                Dim wTables As New List(Of String)

                Select Case mCurrentInfo.Mode
                    Case LogMode.Login
                        wTables = _Tables_Login
                    Case LogMode.Accept
                        wTables = _Tables_Accept
                    Case LogMode.Person
                        wTables = _Tables_Person
                    Case LogMode.VoteInfo
                        wTables = _Tables_VoteInfo
                    Case LogMode.Report
                        wTables = _Tables_Report
                    Case LogMode.ReportDone, LogMode.Tamokuteki
                        wTables = _Tables_Dummy
                End Select
                ' The list is copied so that adding mCurrentTables never grows the per-mode list
                ' built in New.
                wTables = New List(Of String)(wTables)
                wTables.AddRange(mCurrentTables)

                wIsTarget = isTarget(pSQL, wTables)

                ' In Report mode only the first matching SELECT is checked against the report
                ' list. After that, ReportDone matches only "dummy" or the form's own tables.
                If wIsTarget AndAlso mCurrentInfo.Mode = LogMode.Report Then
                    mCurrentInfo.Mode = LogMode.ReportDone
                End If
            End If
        End If

        Dim wMarkTarget As String

        wMarkTarget = If(wIsTarget, " ○ ", " × ")

        ' Debug trace: ○ marks a row that will be written, × a dropped one.
        Debug.WriteLine("★★ " & wMarkTarget & " " & pOP.ToString & " " & mCurrentInfo.FormID & " " & controlText & " " & mCurrentInfo.Mode.ToString & ":" & controlName & " " & pSQL)

        If wIsTarget Then
            Return insertLog(pOP, pSQL, pWait, pSave, False, pDbIx, pField, pLogInfo, pCommand)
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' 操作ログテーブルへのデータ挿入処理(個人情報を含むログ)
    ''' </summary>
    ''' <returns>true:追加OK false:追加NG</returns>
    Private Function insertLogPerson(ByVal pOP As OP, ByVal pValuesPerson As DataRow) As Boolean

        Dim wSQL As String = sqlInserLog(mCurrentInfo, pOP, "", True, "", Nothing)

        wSQL = replacePersonValues(wSQL, pValuesPerson, Nothing)

        Return executeSql(wSQL)

    End Function

    ''' <summary>
    ''' 操作ログテーブルへのデータ挿入処理
    ''' </summary>
    ''' <param name="pSave">取引終了後に登録する場合、true</param>
    ''' <returns></returns>
    Private Function insertLog(Optional pOP As OP = OP.OP_OPERATION, Optional pSQL As String = "", Optional pWait As Boolean = False, Optional pSave As Boolean = False, Optional pPerson As Boolean = False, Optional pDbIx As Integer = -1, Optional pField As String = "", Optional pLogInfo As OpeLogInfo = Nothing, Optional pCommand As DbCommand = Nothing) As Boolean

        ' OP_OPERATION rows carry the operated form, which may be a dialog; all other rows carry
        ' the current non-dialog form.
        Dim wSQL As String = sqlInserLog(If(pOP = OP.OP_OPERATION, mCurrentInfoOpe, mCurrentInfo), pOP, pSQL, pWait, pField, pLogInfo)

        If pSave Then
            ' SaveSql keeps the statement only for pDbIx 0 or 1, yet True is returned either way.
            SaveSql(wSQL, logType.Mormal, pDbIx)
            Return True
        ElseIf pWait Then
            mSqlWaiting.sql = wSQL
            mSqlWaiting.logType = logType.WithPersonInfo
            mSqlWaiting.field = pField
            mSqlWaiting.count = If(pLogInfo IsNot Nothing, pLogInfo.Count, 0)
            Return True
        Else
            If pCommand Is Nothing Then
                Return executeSql(wSQL)
            Else
                Return executeSql_cmd(wSQL, pCommand)
            End If
        End If

    End Function
    ''' <summary>
    ''' Produces INSERT INTO senacclog (…) SELECT &lt;values&gt; FROM &lt;derived table&gt;, so
    ''' date, time and sequence come from the database server. On SqlServer the derived table holds
    ''' only date and time, and a_sqn is a subquery. Other databases compute MAX(a_sqn)+1 in the
    ''' derived table, over rows with the same date, time, machine and user. In wait mode the person
    ''' columns get @ marks to be replaced later.
    ''' </summary>
    Private Function sqlInserLog(pCurrentInfo As currentInfo, Optional pOP As OP = OP.OP_OPERATION, Optional pSQL As String = "", Optional pWait As Boolean = False, Optional pField As String = "", Optional pLogInfo As OpeLogInfo = Nothing) As String


        Dim wSQL As String = "INSERT INTO [senacclog] ("
        Dim wSelecting As String = ""
        Dim bPerson As Boolean = pWait  '選挙人を含む

        ' These 29 columns pair in order with the 29 values built below: 13 through the person
        ' columns, 6 form and field columns, operation, process and query, then 7 from
        ' sqlInsertValues. Adding a column needs a value at the same position.
        wSQL &= "[a_hd],[a_frm],[a_day],[a_time],[a_jcd],[a_mcn],[a_sqn]"
        wSQL &= ",[a_kojin],[a_kana],[a_kanji],[a_Gad],[a_sex],[a_bday]"
        wSQL &= ",[a_frmnm],[a_tbl],[a_tblnm],[a_fld],[a_fldname],[a_val]"
        wSQL &= ",[a_operation],[a_process],[a_query]"
        wSQL &= ",[a_rptpath],[a_rptno]"
        wSQL &= ",[a_yobi1],[a_yobi2],[a_yobi3],[a_yobi4],[a_yobi5]"
        wSQL &= ")"

        Dim wNowDate As String = sqlNowDate()
        Dim wNowTime As String = sqlNowTime()

        Dim wJoin As String = ""
        If AppGlobal.DB.Kind = DatabaseKind.SqlServer Then
            wSelecting = " SELECT "
            wJoin = " FROM (SELECT " & sqlNowDate() & " AS NowDate_, " & sqlNowTime() & " AS NowTime_) AS dt"
        Else
            wSelecting = " SELECT "
            wJoin = " FROM("
            ' Iif/IsNULL syntax. a_sqn counts rows within the same second for this machine and
            ' user, so a third row logged in one second gets 3.
            wJoin &= " SELECT Iif(IsNULL(MAX(a_sqn)), 0, MAX(a_sqn)) + 1 As sqn_"
            wJoin &= " ," & wNowDate & " AS NowDate_"
            wJoin &= " ," & wNowTime & " AS NowTime_"
            wJoin &= " FROM [senacclog]"
            wJoin &= " WHERE " & sqlConds_sqn(wNowDate, wNowTime)
            wJoin &= " ) AS sdt"
        End If

        wSelecting &= SqlString(A_HD)
        wSelecting &= "," & SqlString(pCurrentInfo.FormID, 20)
        wSelecting &= "," & "NowDate_"
        wSelecting &= "," & "NowTime_"
        wSelecting &= "," & mLogValues.UserID
        wSelecting &= "," & mLogValues.mcn
        If AppGlobal.DB.Kind = DatabaseKind.SqlServer Then
            ' UPDLOCK takes update locks on the rows read for MAX until the transaction ends, so
            ' the read and the insert happen under one lock.
            wSelecting &= ",(SELECT ISNULL(MAX([a_sqn]), 0) + 1 FROM [senacclog] WITH (UPDLOCK) WHERE " & sqlConds_sqn("NowDate_", "NowTime_") & ") AS sqn_"
        Else
            wSelecting &= ", sqn_"
        End If

        Dim wPerson As String = ""
        ' Wait mode writes the @個人番号 mark. A SELECT that has a person number logs that number, and
        ' other codes get a number only through valuePersonNo.
        If bPerson Then
            wPerson = fieldMark_個人番号

        ElseIf pOP = OP.OP_Select AndAlso
                pLogInfo IsNot Nothing AndAlso
                pLogInfo.PersonNumber <> "" Then
            wPerson = pLogInfo.PersonNumber

        Else
            wPerson = valuePersonNo(pOP, pLogInfo)

        End If
        wSelecting &= "," & SqlString(wPerson)
        wSelecting &= "," & SqlString(If(bPerson, fieldMark_カナ氏名, String.Empty))
        ' The kanji name and the address go through GetSqlString with Unicode on; the other person
        ' values are plain quoted literals.
        wSelecting &= "," & AppGlobal.DB.GetSqlString(If(bPerson, fieldMark_漢字氏名, String.Empty), True)  'PersonNameUnicode
        wSelecting &= "," & AppGlobal.DB.GetSqlString(If(bPerson, fieldMark_住所, String.Empty), True)  'PersonAddress1Unicode
        wSelecting &= "," & SqlString(If(bPerson, fieldMark_性別, String.Empty))
        wSelecting &= "," & SqlString(If(bPerson, fieldMark_生年月日, String.Empty))
        ' The form text is quoted without a length limit, unlike the form ID, which is cut to 20
        ' bytes.
        wSelecting &= "," & SqlString(pCurrentInfo.FormText)
        wSelecting &= "," & SqlString(String.Empty) 'テーブル
        wSelecting &= "," & SqlString(String.Empty) 'テーブル名称
        wSelecting &= "," & SqlString(String.Empty) '項目
        wSelecting &= "," & SqlString(String.Empty) '項目名称
        wSelecting &= "," & SqlString(String.Empty) '値
        wSelecting &= "," & SqlString(opName(pOP, bPerson))

        Dim wLogValues As logValues = New logValues()

        Dim wProcess As String = ""

        ' For operations, the process text is the control text (or the name) with the dialog
        ' message as a bracketed prefix, followed by the log info. Message "削除しますか" with button
        ' "はい" gives "【削除しますか】はい " and then the info.
        If pOP = OP.OP_OPERATION Then
            If _Debug Then
                wProcess = controlText & ":" & controlName
            Else
                wProcess = If(controlText <> "", controlText, controlName).ToString
            End If

            If _Message <> "" Then
                wProcess = GetItemValue(_Message, wProcess)
            End If

            ' The length is used as a condition, so a non-empty text gets a separating space.
            If wProcess.Length Then wProcess &= " "

            wProcess &= getLogInfoValue(pLogInfo)

        ElseIf isOpUpdate(pOP) Then

            ' Update rows record only the log info, such as person number, change code and count.
            wProcess = getLogInfoValue(pLogInfo)

        ElseIf pOP = OP.OP_Select Then
            ' For a SELECT: the pending conditions, then the @a_fld mark when a field is named,
            ' then the count. The conditions are consumed by the first SELECT that reaches this
            ' point.
            If _Conds <> "" Then
                wProcess = _Conds
                wProcess &= If(pField.Length, fieldMark_a_fld, String.Empty)  'ハードコート

                _Conds = ""
            End If
            If pLogInfo IsNot Nothing AndAlso
                pLogInfo.Count >= 0 Then
                wProcess &= If(pWait, fieldMark_件数, GetItemValue("件数", pLogInfo.Count, eSeparationKind.Number))
            End If

        Else
            ' Print, export, login and batch codes take their process text and extra columns from
            ' getLogValues.
            wLogValues = getLogValues(pOP, pLogInfo)
            wProcess = wLogValues.Process
        End If

        wSelecting &= "," & AppGlobal.DB.GetSqlString(wProcess, True)  '処理

        wSelecting &= "," & AppGlobal.DB.GetSqlString(pSQL, True)  'クエリ

        ' Appends the seven trailing values in the order of the last seven columns.
        wSelecting &= sqlInsertValues(wLogValues)

        Return wSQL & wSelecting & wJoin

    End Function
    ''' <summary>
    ''' 時間により履歴順をあらわすシーケンスを取得する
    ''' </summary>
    Private Function sqlConds_sqn(pNowDate As String, pNowTime As String) As String

        Dim wSql As String = ""
        wSql &= " [a_day] = " & pNowDate
        wSql &= " AND [a_time] = " & pNowTime
        wSql &= " AND [a_mcn] = " & mLogValues.mcn
        wSql &= " AND [a_jcd] = " & mLogValues.UserID

        Return wSql

    End Function
    ''' <summary>
    ''' Joins the non-empty parts of the info in a fixed order: person number, election ID, change
    ''' code, free text, extra item values, count. Number 123 with count 5 gives "【宛名番号】123[件数]5",
    ''' and Nothing gives an empty string.
    ''' </summary>
    Private Function getLogInfoValue(pLogInfo As OpeLogInfo) As String

        Dim wProcess As String = ""
        If pLogInfo IsNot Nothing Then
            If pLogInfo.PersonNumber <> "" Then
                wProcess &= GetItemValue("宛名番号", pLogInfo.PersonNumber)
            End If

            If pLogInfo.ElectionID <> 0 Then
                wProcess &= GetItemValue("選挙ID", pLogInfo.ElectionID)
            End If

            If pLogInfo.ChangeCode <> "" Then
                wProcess &= GetItemValue("異動事由", pLogInfo.ChangeCode)
            End If

            If pLogInfo.Etc <> "" Then
                wProcess &= pLogInfo.Etc
            End If

            If pLogInfo.GetAllItemValues <> "" Then
                wProcess &= pLogInfo.GetAllItemValues
            End If

            If pLogInfo.Count >= 0 Then
                wProcess &= GetItemValue("件数", pLogInfo.Count, eSeparationKind.Number)
            End If

        End If

        Return wProcess

    End Function
    ''' <summary>
    ''' 「項目」「値」の出力形式を作成する
    ''' </summary>
    ''' <param name="pItem">項目名称</param>
    ''' <param name="pValue">値</param>
    ''' <returns></returns>
    Public Overloads Shared Function GetItemValue(pItem As String, pValue As String, Optional pSeparation As eSeparationKind = eSeparationKind.Normal) As String

        Dim wSepStart = "【"
        Dim wSepEnd = "】"
        Select Case pSeparation
            Case eSeparationKind.None

                wSepStart = ""
                wSepEnd = ""
            Case eSeparationKind.Number
                wSepStart = "["
                wSepEnd = "]"
        End Select
        Return wSepStart & pItem & wSepEnd & pValue

    End Function
    Private Overloads Function GetItemValue(pItem As String, pValue As Integer, Optional pSeparation As eSeparationKind = eSeparationKind.Normal) As String
        Return GetItemValue(pItem, pValue.ToString, pSeparation)
    End Function

    Private Function replacePersonValues(pSql As String, pDataRow As DataRow, pFieldsPerson As FieldsPerson) As String

        Dim wSql As String = pSql
        Dim wValuesPerson As ValuesPerson = New ValuesPerson()

        ' A blank NameKana switches all seven column names to the defaults, even if other names
        ' were set.
        If pFieldsPerson.NameKana = "" Then
            pFieldsPerson.PersonNumber = "個人番号"
            pFieldsPerson.NameKana = "カナ氏名"
            pFieldsPerson.NameKanji = "漢字氏名"
            pFieldsPerson.Birthday = "生年月日"
            pFieldsPerson.Address1 = "現住所１"
            pFieldsPerson.Address2 = "現住所２"
            pFieldsPerson.SexCode = "性別"
        End If

        If pDataRow IsNot Nothing Then
            ' The kana name is cut to 40 Shift-JIS bytes and the kanji name to 40 characters. A
            ' missing or unparsable number or birthday becomes the text of Long.MinValue.
            wValuesPerson.PersonNumber = valueLong(pDataRow, pFieldsPerson.PersonNumber)
            wValuesPerson.NameKana = valueString(pDataRow, pFieldsPerson.NameKana, 40, False)
            wValuesPerson.NameKanji = valueString(pDataRow, pFieldsPerson.NameKanji, 40, True)
            wValuesPerson.Address1 = valueString(pDataRow, pFieldsPerson.Address1)
            wValuesPerson.Address2 = valueString(pDataRow, pFieldsPerson.Address2)
            wValuesPerson.SexCode = valueString(pDataRow, pFieldsPerson.SexCode)
            wValuesPerson.Birthday = valueLong(pDataRow, pFieldsPerson.Birthday)
        End If
        wSql = wSql.Replace(fieldMark_検索, If(pDataRow Is Nothing, "検索", "照会"))
        wSql = wSql.Replace(fieldMark_個人番号, wValuesPerson.PersonNumber)
        wSql = wSql.Replace(fieldMark_カナ氏名, wValuesPerson.NameKana)
        wSql = wSql.Replace(fieldMark_漢字氏名, wValuesPerson.NameKanji)
        ' The two address parts are joined with a full-width space only when the second part is
        ' not empty.
        wSql = wSql.Replace(fieldMark_住所,
                            wValuesPerson.Address1 &
                            If(wValuesPerson.Address2 = "", "", "　") &
                            wValuesPerson.Address2)
        wSql = wSql.Replace(fieldMark_性別, wValuesPerson.SexCode)
        wSql = wSql.Replace(fieldMark_生年月日, wValuesPerson.Birthday)

        Return wSql

    End Function
    ''' <summary>
    ''' A blank column name gives an empty string. Quotes are doubled because the value lands inside
    ''' an SQL literal that is already quoted.
    ''' </summary>
    Private Function valueString(pDataRow As DataRow, pFieldName As String, Optional pCharSizeMax As Integer = -1, Optional pUnicode As Boolean = False) As String
        Return If(pFieldName.Trim = "", "", getString(pDataRow(pFieldName), "", pCharSizeMax, pUnicode).Replace("'", "''"))
    End Function
    Private Function valueLong(pDataRow As DataRow, pFieldName As String) As String
        Return If(pFieldName.Trim <> "", GetLong((pDataRow(pFieldName))).ToString, "")
    End Function

    ''' <summary>
    ''' 操作ログテーブルへのデータ挿入処理
    ''' </summary>
    ''' <returns>true:追加OK false:追加NG</returns>
    Private Function executeSql(ByVal pSQL As String, Optional pDbIndex As Integer = -1) As Boolean
        Dim wResult As Boolean = True
        Dim wErr As Exception = Nothing
        Dim wTran() As DbTransaction = Nothing

        Dim wCommand() As DbCommand = Nothing
        Dim wIsOpened As Boolean
        Try

            wIsOpened = AppGlobal.DB.IsOpened()

            If Not wIsOpened Then
                AppGlobal.DB.OpenConnection(False)
            End If

            wCommand = AppGlobal.DB.GetDataCommand()

            Dim wIsCommit As Boolean = False

            Dim wCnt As Integer = -1


            ' Commands and transactions are paired by array index, one per connection.
            wTran = AppGlobal.DB.GetDataTransaction(IsolationLevel.Serializable, pDbIndex)

            For wDbIx = 0 To wTran.Length - 1
                wCommand(wDbIx).Transaction = wTran(wDbIx)
            Next
            For wDbIx = 0 To wTran.Length - 1
                If pDbIndex <> -1 AndAlso
                    wDbIx <> pDbIndex Then
                    Continue For
                End If

                wCommand(wDbIx).CommandText = pSQL
                Dim wCntx As Integer = wCommand(wDbIx).ExecuteNonQuery()
                ' Zero affected rows, for example when the SELECT part yields no row, counts as
                ' failure and stops the remaining executions.
                wResult = (wCntx >= 1)
                If Not wResult Then
                    'SQLキャンセルの場合はcommitしない

                    Exit For

                End If
            Next

        Catch ex As Exception
            wErr = ex
            wResult = False
        End Try

        Try

            If wTran IsNot Nothing Then
                For wDbIx = 0 To wTran.Length - 1
                    If wTran(wDbIx) IsNot Nothing Then
                        If wResult Then
                            wTran(wDbIx).Commit()
                        Else
                            wTran(wDbIx).Rollback()
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            If wErr Is Nothing Then
                wErr = ex
            End If
            wResult = False
        Finally
        End Try

        ' Restores the connection state found on entry.
        If Not wIsOpened Then
            If AppGlobal.DB.IsOpened() Then
                AppGlobal.DB.CloseConnection(False)
            End If
        End If

        If wCommand IsNot Nothing Then
            For wDbIx = 0 To wCommand.Length - 1
                wCommand(wDbIx).Dispose()
                wCommand(wDbIx) = Nothing
            Next
            wCommand = Nothing
        End If

        If wTran IsNot Nothing Then
            For wDbIx = 0 To wTran.Length - 1
                If wTran(wDbIx) IsNot Nothing Then
                    wTran(wDbIx).Dispose()
                    wTran(wDbIx) = Nothing
                End If
            Next
            wTran = Nothing
        End If

        ' The error is reported only after rollback and disposal.
        If wErr IsNot Nothing Then
            loggingErr(wErr, pSQL)
        End If


        Return wResult

    End Function
    ''' <summary>
    ''' SQL text of the last statement that threw in executeSql_cmd, AddLogOnTran or AddLogWaiting.
    ''' Nothing here clears it.
    ''' </summary>
    Public SqlError As String = ""
    ''' <summary>
    ''' Unlike executeSql, this runs on the caller's command and transaction and rethrows any error
    ''' after recording the SQL.
    ''' </summary>
    Private Function executeSql_cmd(ByVal pSQL As String, ByVal wCommand As DbCommand) As Boolean
        Dim wResult As Boolean = False

        Try
            wCommand.CommandText = pSQL

            Dim wCnt As Integer = wCommand.ExecuteNonQuery()
            wResult = True

        Catch ex As Exception
            SqlError = pSQL
            Throw
        End Try

        Return wResult

    End Function
    Private Function GetLong(ByRef objValue As Object) As Long
        Return GetLong(objValue, Long.MinValue)
    End Function
    ''' <summary>
    ''' Uses AppGlobal.Format's parser when it is set, and Long.TryParse otherwise. With TryParse,
    ''' "00123" gives 123 and "12a" gives the error value.
    ''' </summary>
    Private Function GetLong(ByRef objValue As Object, ByRef intErrorValue As Long) As Long

        If objValue Is Nothing Then
            Return intErrorValue
        Else
            If IsDBNull(objValue) Then
                Return intErrorValue
            Else
                Dim intReturnValue As Long = intErrorValue
                If AppGlobal.Format Is Nothing Then
                    If Long.TryParse(objValue.ToString, intReturnValue) = False Then
                        intReturnValue = intErrorValue
                    End If
                Else
                    If AppGlobal.Format.TryParseLong(objValue.ToString, intReturnValue) = False Then
                        intReturnValue = intErrorValue
                    End If

                End If
                Return intReturnValue
            End If
        End If

    End Function

    ''' <summary>
    ''' Returns the longest prefix whose Shift-JIS byte count fits in pLen, trying from the full
    ''' length downward so a double-byte character is never split. "あいう" (6 bytes) with 5 gives
    ''' "あい"; if nothing fits, the result is empty.
    ''' </summary>
    Private Overloads Function LeftB(pString As String, pLen As Integer) As String

        Dim wResult As String = ""

        If pString Is Nothing Then Return wResult

        Dim ln As Integer = pString.Length

        For ix = ln To 1 Step -1

            Dim wTest As String = pString.Substring(0, ix)
            If LenB(wTest) <= pLen Then
                wResult = wTest
                Exit For
            End If

        Next

        Return wResult
    End Function

    ''' <summary>
    ''' The same search for the longest suffix, used to keep the tail of a file path within 50
    ''' bytes; a 60-byte path loses its first 10 bytes.
    ''' </summary>
    Private Overloads Function RightB(pString As String, pLen As Integer) As String

        Dim wResult As String = ""

        Dim ln As Integer = pString.Length

        For ix = ln To 1 Step -1

            Dim wTest As String = Right(pString, ix)
            If LenB(wTest) <= pLen Then
                wResult = wTest
                Exit For
            End If

        Next

        Return wResult
    End Function
    Private Overloads Function LenB(pString As String) As Integer
        Dim sjisEnc As System.Text.Encoding = System.Text.Encoding.GetEncoding("shift-jis")


        Return sjisEnc.GetByteCount(pString)
    End Function
    ''' <summary>
    ''' Null or DBNull gives strNullValue, and a limit below 1 means no limit. A Unicode limit
    ''' counts characters; any other limit counts Shift-JIS bytes through LeftB.
    ''' </summary>
    Private Overloads Function getString(objValue As Object, Optional strNullValue As String = "", Optional pCharSizeMax As Integer = -1, Optional pUnicode As Boolean = False) As String

        If objValue Is Nothing Then
            Return strNullValue
        Else
            If IsDBNull(objValue) Then
                Return strNullValue
            Else
                Dim wTrimValue As String
                Try
                    wTrimValue = TryCast(objValue, String)
                    If wTrimValue Is Nothing Then
                        wTrimValue = objValue.ToString()
                    End If
                Catch ex As Exception
                    wTrimValue = objValue.ToString
                End Try

                If Not pCharSizeMax < 1 Then
                    If pUnicode Then
                        If wTrimValue.Length > pCharSizeMax Then
                            wTrimValue = wTrimValue.Substring(0, pCharSizeMax)
                        End If
                    Else
                        wTrimValue = Me.LeftB(wTrimValue, pCharSizeMax)
                    End If
                End If

                Return wTrimValue
            End If
        End If

    End Function

    ''' <summary>
    ''' Returns server-side expressions, so log dates and times follow the database server clock.
    ''' </summary>
    Public Function sqlNowDate() As String
        Return AppGlobal.DB.GetServerNowSql(Database.DateTimeFormat.yyyyMMdd)
    End Function
    Public Function sqlNowTime() As String
        Return AppGlobal.DB.GetServerNowSql(Database.DateTimeFormat.HH24mmss)
    End Function

    ''' <summary>
    ''' Walks up the parents to the nearest Form. A button on a panel on a form returns the form,
    ''' and a control with no parent returns Nothing.
    ''' </summary>
    Private Function FindParentForm(ByVal pCtrl As Control) As Control

        If pCtrl Is Nothing Then Return Nothing
        If pCtrl.Parent Is Nothing Then Return Nothing

        If TypeOf pCtrl.Parent IsNot Form Then

            pCtrl = FindParentForm(pCtrl.Parent)

        End If

        If TypeOf pCtrl Is Form Then
            Return pCtrl
        End If

        Return pCtrl.Parent

    End Function
    ''' <summary>
    ''' 操作ログテーブルｸﾘｱ処理(保存期間外)
    ''' </summary>
    Public Function sqlDelete_senacclog(pKuList As List(Of String)) As String
        Dim wWhere As String

        Dim wSql As String

        wSql = "DELETE FROM senacclog"
        wSql &= " WHERE a_hd = " & AppGlobal.DB.GetSqlString(hd_tojitsu, False)
        wSql &= " AND ("

        wWhere = ""
        For Each ku As String In pKuList
            wSql &= wWhere & "(a_mcn LIKE " & AppGlobal.DB.GetSqlString(mcnAdd(ku) & "%", False) & ")"
            wWhere = " OR "
        Next
        wSql &= ")"
        Debug.WriteLine(wSql)

        Return wSql

    End Function

    ''' <summary>
    ''' An empty code gives no prefix, so a machine without a polls code logs its bare host name.
    ''' </summary>
    Private Function mcnAdd(pKu As String) As String
        Return If(pKu.Length = 0, "", pKu & "_")
    End Function

    ''' <summary>
    ''' ユーザーが選択した帳票発行を記録する
    ''' </summary>
    ''' <returns></returns>
    Public Function AddLog_OpePrint(pLogInfo As OpeLogInfo) As Boolean

        If UserID = "" Then Return True

        Try
            mLogInfo_OpePrint = pLogInfo.ShallowCopy
            Return _AddLog(OP.OP_OpePrint, pLogInfo.Sql, False, False, -1, "", False, pLogInfo, Nothing, True)

        Catch ex As Exception
            loggingErr(ex)
        End Try

        Return False

    End Function
    ''' <summary>
    ''' 印刷操作を記録する
    ''' </summary>
    ''' <returns></returns>
    Public Function AddLog_Print(pType As ReportOutputType, Optional pFilePath As String = "") As Boolean
        Dim wRet As Boolean = False
        If UserID = "" Then Return True

        Try
            mLogInfo_OpePrint.ReportOutputType = pType
            mLogInfo_OpePrint.FilePath = pFilePath
            wRet = _AddLog(OP.OP_Print, "", False, False, -1, "", False, mLogInfo_OpePrint, Nothing, True)

        Catch ex As Exception
            loggingErr(ex)
        Finally
            mLogInfo_OpePrint = New OpeLogInfo(False, "", False, "", False)
        End Try

        Return wRet

    End Function

    ''' <summary>
    ''' 情報のポイント２　Excel/CSV出力の記録
    ''' </summary>
    ''' <returns></returns>
    Public Function AddLog_CusPrint(pLogInfo As OpeLogInfo, type As String) As Boolean
        If UserID = "" Then Return True


        Try
            mLogInfo_OpePrint = pLogInfo.ShallowCopy

            If type = "excel" Then
                Return _AddLog(OP.OP_OutputExcel, pLogInfo.Sql, False, False, -1, "", False, pLogInfo, Nothing, True)
            End If

            If type = "csv" Then
                Return _AddLog(OP.OP_OutputCsv, pLogInfo.Sql, False, False, -1, "", False, pLogInfo, Nothing, True)
            End If
        Catch ex As Exception
            loggingErr(ex)

        End Try

        Return False
    End Function

    ''' <summary>
    ''' 通知書発行の記録
    ''' </summary>
    ''' <returns></returns>
    Public Function AddLog_OpePrintNotice(pLogInfo As OpeLogInfo) As Boolean

        If UserID = "" Then Return True

        Try
            mLogInfo_OpePrint = pLogInfo.ShallowCopy
            ' 不特定 is blanked only in the saved copy used by the later print; the notice row
            ' written here still carries it.
            If pLogInfo.PersonNumber = "不特定" Then mLogInfo_OpePrint.PersonNumber = ""

            Return _AddLog(OP.OP_OpePrintNotice, pLogInfo.Sql, False, False, -1, "", False, pLogInfo, Nothing, True)

        Catch ex As Exception
            loggingErr(ex)
        End Try

        Return False

    End Function

    ''' <summary>
    ''' Only the three print codes record a person number, and only when the info has one.
    ''' </summary>
    Private Function valuePersonNo(pOP As OP, pLogInfo As OpeLogInfo) As String
        Dim pPerson As String = ""
        Dim bPerson As Boolean

        Select Case pOP
            Case OP.OP_OpePrint,
                OP.OP_Print,
                OP.OP_OpePrintNotice

                bPerson = pLogInfo IsNot Nothing AndAlso
                pLogInfo.PersonNumber <> ""
            Case Else
                bPerson = False
        End Select

        pPerson = If(bPerson, pLogInfo.PersonNumber, "")
        Return pPerson
    End Function
    ''' <summary>
    ''' Fills the process text and extra columns for each code; codes without a case leave all of
    ''' them empty. Login rows never record the password, only a fixed mask and the error count, as
    ''' in "ログイン失敗【パスワード】********【エラー回数】2".
    ''' </summary>
    Private Function getLogValues(pOP As OP, pLogInfo As OpeLogInfo) As logValues

        Dim wProcess As String = ""

        Dim wLogValues As logValues = New logValues()

        Select Case pOP
            Case OP.OP_OpePrint
                wLogValues.Process = pLogInfo.ReportName

            Case OP.OP_Print

                wLogValues.Process = pLogInfo.ReportName
                wLogValues.Rptno = pLogInfo.DcumentNo
                wLogValues.Yobi1 = RightB(pLogInfo.FilePath, 50)
                wLogValues.Yobi2 = ""
                wLogValues.Yobi3 = If(pLogInfo.HasSeal, "公印出力あり", "").ToString

            Case OP.OP_OpeBatUpdate
                wLogValues.Process = pLogInfo.Process
                wLogValues.Yobi1 = RightB(pLogInfo.FilePath, 50)
            Case OP.OP_Login

                wLogValues.Process = (If(pLogInfo.LoginOk, "ログイン成功", "ログイン失敗")) &
                    GetItemValue("パスワード", "********") &
                    GetItemValue("エラー回数", pLogInfo.ErrorsCount.ToString)
            Case OP.OP_OutputExcel, OP.OP_OutputCsv
                wLogValues.Process = pLogInfo.Process
                wLogValues.Rptpath = pLogInfo.ReportName
            Case OP.OP_OpePrintNotice
                wLogValues.Process = pLogInfo.ReportName
                wLogValues.Rptno = pLogInfo.DcumentNo
                wLogValues.Yobi1 = pLogInfo.Address
                wLogValues.Yobi2 = "1"
                wLogValues.Yobi3 = pLogInfo.ReportName
        End Select

        Return wLogValues

    End Function
    Private Function sqlInsertValues(plogValues As logValues) As String

        Dim wSQL As String = ""

        wSQL &= "," & SqlString(plogValues.Rptpath)  'レポートパス
        wSQL &= "," & SqlString(plogValues.Rptno)  'レポート番号

        wSQL &= "," & SqlString(plogValues.Yobi1)  '予備1
        wSQL &= "," & SqlString(plogValues.Yobi2)  '予備2
        wSQL &= "," & SqlString(plogValues.Yobi3)  '予備3
        wSQL &= "," & SqlString(plogValues.Yobi4)  '予備4
        wSQL &= "," & SqlString(plogValues.Yobi5)  '予備5

        Return wSQL

    End Function
    ''' <summary>
    ''' ログインのログを記録する
    ''' </summary>
    ''' <returns></returns>
    Public Function AddLog_Login(pLogInfo As OpeLogInfo, Optional pUserID As String = "", Optional pFormLogin As Login = Nothing) As Boolean


        If AppGlobal.System.OutputOpeLogToDB = False Then Return True

        Dim wResult As Boolean = False

        If pFormLogin IsNot Nothing Then
            Init(pFormLogin.getSystemName, pUserID)
            mCurrentInfo = getFormInfo(pFormLogin)
        End If
        Try
            wResult = _AddLog(OP.OP_Login, "", False, False, -1, "", False, pLogInfo, Nothing, True)

        Catch ex As Exception
            loggingErr(ex)
        End Try
        Return wResult

    End Function

    ''' <summary>
    ''' バッチのデータ更新操作を記録する
    ''' </summary>
    ''' <returns></returns>
    Public Function AddLog_OpeBatUpdate(pProcess As String, Optional pFilePath As String = "", Optional pSql As String = "") As Boolean

        If UserID = "" Then Return True

        Dim wResult As Boolean = False

        Dim wLogInfo As OpeLogInfo = New OpeLogInfo("", "", False, "", False, "", pFilePath, pProcess, "")

        Try

            wResult = _AddLog(OP.OP_OpeBatUpdate, pSql, False, False, -1, "", False, wLogInfo, Nothing, True)
        Catch ex As Exception
            loggingErr(ex)
        End Try

        Return wResult

    End Function
    ''' <summary>
    ''' Quoted ID literal chosen by SystemModeBefore; ValueInitialize inserts it into its lookup and
    ''' insert statements.
    ''' </summary>
    Private Function WKUn0() As String

        Return SqlString(If(AppGlobal.SystemModeBefore, "WKU10", "WKU20"))

    End Function

End Class
End Namespace
