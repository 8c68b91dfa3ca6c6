' Serves as a base form that puts the resource title in every caption, closes on F12 or Ctrl+W
' when the close box is allowed, and bundles helpers that convert database values, build SQL
' literal and LIKE fragments, show dialogs and write log files. Dialog helpers go through Msg,
' which the Load handler creates, and through MsgErr, which InitializeErrorBox must create before
' any ShowErrorBox or OnlyOutputError call. Operation and action logs are written as text blocks
' or CSV rows through OutputLog and logWriteText. Writes that fail are queued in mLogSave and
' retried in OnFormClosed before the form disposes itself. The Load handler also registers the
' form with AppGlobal.OpeLog and switches that log off, and the FormClosed handler can put the
' saved log state back.
Imports System.Data.Common

Namespace Mirenia
''' <summary>
''' Several helpers test for a missing global, for example GetInteger, logWriteText and
''' SwitchAliveDatabase. Others, such as GetSqlOutWild, GetAge, GetSqlStringValueUnicode and
''' SaveLogOnTran, use AppGlobal.DB, AppGlobal.Format or AppGlobal.OpeLog without a check, so those
''' globals must be set before such calls are made.
''' </summary>
Public Class FormBasis

    '================================================================================
    ' 変数宣言
    '================================================================================
    '----------------------------------------------------------
    '   アイコンファイルパス
    '----------------------------------------------------------
    ''' <summary>アイコンファイル格納ディレクトリ</summary>
    Private Const IMAGE_DIRECTORY As String = "Image"
    ''' <summary>アイコンファイル格納サブディレクトリ</summary>
    Private Const IMAGE_DIRECTORY_SUB As String = ""
    ''' <summary>アイコンファイル名</summary>
    Private Const IMAGE_FILE_NAME As String = "Mirenia.ico"

    '----------------------------------------------------------
    '   当フォームで利用するWin API定数
    '     https://msdn.microsoft.com/ja-jp/library/windows/desktop/ms632600%28v=vs.85%29.aspx
    '----------------------------------------------------------
    ''' <summary>当フォームで利用するWin API定数：閉じるボタン無効</summary>
    Private Const CS_NOCLOSE As Integer = &H200   '閉じるボタン無効

    '----------------------------------------------------------
    '　定数宣言
    '----------------------------------------------------------
    Private Const systemName_投票履歴管理 As String = "投票履歴管理システム"

    '----------------------------------------------------------
    '   汎用ユーティリティ
    '----------------------------------------------------------
    ''' <summary>エラーメッセージングオブジェクト</summary>
    Protected MsgErr As MessageDialogError = Nothing
    ''' <summary>
    ''' FormBasis_Load creates this anew on every load, and FormBasis_FormClosed disposes it. The
    ''' MessageID overloads of ShowInformationBox, ShowQuestionBox and ShowErrorBox all go through
    ''' it, so they need the Load handler to have run first.
    ''' </summary>
    Protected Msg As MessageSetting
    ''' <summary>
    ''' FormBasis_Load awaits this task. If a derived form assigns a task here before Load, that
    ''' task is awaited instead of Msg.CreateData.
    ''' </summary>
    Protected MsgInitializeTask As Task

    ''' <summary>
    ''' Tab character used as the LIKE escape character in the SQL Server branch of GetSqlOutWild.
    ''' It is both inserted before each wildcard and named in the ESCAPE clause, so changing it
    ''' changes both places together.
    ''' </summary>
    Protected CHAR_ESCAPE_SQL As Char = vbTab

    Private isConnecting As Boolean = False

    'タイトルバー
    Private mText As String = String.Empty

    '閉じるボタン
    Private mCloseBoxEnabled As Boolean = True

    ''' <summary>
    ''' Holds the key that triggered the last close attempt from OnKeyDown (F12 or Ctrl+W), or
    ''' Keys.None. OnFormClosing clears it when closing is already cancelled, and derived forms read
    ''' it through CloseTriggerKey.
    ''' </summary>
    Private mCloseTriggerKey As Keys = Keys.None

    ''' <summary>
    ''' Width and height of the window frame around the client area. The constructor measures them,
    ''' and SetWindowSize adds them to requested client sizes.
    ''' </summary>
    Private mSizeDeffX, mSizeDeffY As Integer

    ''' <summary>
    ''' Queue of log writes that failed. Each entry is a two-element array of file name and text.
    ''' logSaveText fills it, WriteSavedLogs empties it during OnFormClosed, and OnLoad resets it to
    ''' Nothing.
    ''' </summary>
    Private mLogSave As List(Of String())

    '----------------------------------------------------------
    ' 処理用変数
    '----------------------------------------------------------
    Private mLogDateFormat As System.Globalization.CultureInfo

    '----------------------------------------------------------
    '   投票事由のコード値
    '----------------------------------------------------------
    Public Const 投票事由_在宅郵便 As String = "9"
    ''' <summary>
    ''' GetCodeVoteReasonPost returns this code together with the 在宅郵便 code, both as strings.
    ''' </summary>
    Public Const 投票事由_特例郵便 As String = "8"

    '----------------------------------------------------------
    '   操作ログモード
    '----------------------------------------------------------
    Protected Friend LogMode As OperationLog.LogMode = OperationLog.LogMode.None

    '================================================================================
    ' 実装
    '================================================================================
    Public Sub New()
        'ウィンドウ領域とクライアント領域の差
        mSizeDeffX = Me.Width - Me.ClientRectangle.Width
        ' These are measured before InitializeComponent runs, so they describe the frame of the
        ' form as constructed, before designer settings are applied. SetWindowSize relies on them
        ' to turn client sizes into window sizes.
        mSizeDeffY = Me.Height - Me.ClientRectangle.Height

        '基底クラス: 必ずInitializeComponent()を呼ぶこと
        InitializeComponent()

        'アプリケーション名をタイトルバーに表示
        MyBase.Text = getSystemName()
    End Sub

    ''' <summary>
    ''' アプリケーション名を取得（リソースから取得）
    ''' </summary>
    ''' <returns>アプリケーション名</returns>
    Protected Friend Function getSystemName() As String
        ' The caption's fixed part comes from the project resources. Both the constructor and the
        ' Text setter rebuild the caption from this value.
        Return My.Resources.Title
    End Function

    ''' <summary>
    ''' CreateParams reads this flag to add CS_NOCLOSE, and OnKeyDown reads it to allow closing by
    ''' F12 or Ctrl+W. CreateParams is consulted when the window handle is created, so the close
    ''' button follows the value set before that point.
    ''' </summary>
    Public Property CloseBoxEnabled() As Boolean
        Get
            '[return] 閉じるボタン可否
            Return mCloseBoxEnabled
        End Get
        Set(ByVal Value As Boolean)
            mCloseBoxEnabled = Value

        End Set
    End Property
    ''' <summary>
    ''' Shadows Form.Text. The getter returns only the form-specific part, while the visible caption
    ''' is the resource title, a space, and that part. A Text of "検索" shows the title followed by "
    ''' 検索". Nothing or an empty string leaves only the title.
    ''' </summary>
    Public Overloads Property Text() As String
        Get
            '[return] テキスト（アプリケーション名含まず）
            Return mText
        End Get
        Set(Value As String)
            mText = Value

            'プロパティに渡されたテキストを用いて、タイトルバーにテキストを設定
            MyBase.Text = getSystemName()
            If mText Is Nothing = False Then
                If mText.Length > 0 Then
                    'アプリケーション名に続けてみせたいテキストをセット
                    MyBase.Text += " " + mText
                Else
                    '続けてみせるテキストが無い場合、何もしない
                End If
            End If
        End Set
    End Property

    Protected ReadOnly Property CloseTriggerKey As Keys
        Get
            Return mCloseTriggerKey
        End Get
    End Property

    ''' <summary>
    ''' CS_NOCLOSE is a window class style that disables the close button and the Close item of the
    ''' window menu. It is added only when ControlBox is shown and CloseBoxEnabled is False.
    ''' </summary>
    Protected Overrides ReadOnly Property CreateParams() As CreateParams
        Get
            Dim cp As CreateParams = MyBase.CreateParams

            '閉じるボタン無効
            If ControlBox = True And mCloseBoxEnabled = False Then
                '閉じるボタンを無効
                cp.ClassStyle = cp.ClassStyle Or CS_NOCLOSE
            End If

            Return cp
        End Get
    End Property

    ''' <summary>
    ''' ウィンドウサイズを変更
    ''' </summary>
    ''' <param name="intWidth">ウィンドウ幅</param>
    ''' <param name="intHeight">ウィンドウ高さ</param>
    Public Sub SetWindowSize(ByRef intWidth As Integer, ByRef intHeight As Integer)
        '----------------------------------------------------------
        '   クライアント領域をウィンドウ領域に変換してウィンドウサイズ変更
        '----------------------------------------------------------
        Me.Width = intWidth + mSizeDeffX
        ' Example: if the frame measured 16 by 39 pixels, SetWindowSize(800, 600) makes the window
        ' 816 by 639 and then centres it over its parent.
        Me.Height = intHeight + mSizeDeffY
        CenterToParent()
    End Sub

    ''' <summary>
    ''' e.Cancel is tested before MyBase.OnFormClosing raises the FormClosing event. Only a cancel
    ''' that is already set, for example by a derived override before it calls this method, clears
    ''' the trigger key. A cancel set later by a FormClosing event handler does not clear it.
    ''' </summary>
    Protected Overrides Sub OnFormClosing(ByVal e As System.Windows.Forms.FormClosingEventArgs)
        '[PG注意] 閉じるイベントに無効指定した場合に対応
        If e.Cancel = True Then
            '閉じてはいけない状態の場合、すべてのキーの設定を解除
            mCloseTriggerKey = Keys.None

        End If
        MyBase.OnFormClosing(e)
    End Sub

    Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        ' The base call runs first, so KeyDown event handlers see the key before the close check.
        ' The F12 test uses e.KeyValue, which ignores modifiers, so Shift+F12 also counts. Ctrl+W
        ' compares the full KeyData, so Ctrl+Shift+W does not.
        MyBase.OnKeyDown(e)
        'すべてのキーの設定を解除
        mCloseTriggerKey = Keys.None

        'F12キーの状態を判定
        If e.KeyValue = Keys.F12 Then
            mCloseTriggerKey = Keys.F12

        'CTRL+Wキーの状態を判定
        ElseIf e.KeyData = (Keys.Control Or Keys.W) Then
            'データグリッドビューによっては [CTRL]+[W] キーが標準で利用されている場合も
            mCloseTriggerKey = Keys.Control Or Keys.W
        End If

        ' The form closes only when ControlBox is shown and CloseBoxEnabled is True. Otherwise the
        ' key stays recorded in mCloseTriggerKey, where derived forms can act on it.
        If mCloseTriggerKey <> Keys.None Then
            '閉めるためのキーが押された場合

            '閉じるボタン可能 かつ 閉じるボタンが有効ならば閉じる
            If ControlBox = True And mCloseBoxEnabled = True Then
                Me.Close()
            Else
                ' オーバーライドしても良い （OnKeyDownから閉じるならOFF）
            End If
        Else
            ' オーバーライドしても良い （OnKeyDownから閉じるならOFF）
        End If

    End Sub

    ' *************************************************************************************************
    '   機能: Loadイベント処理  - (LIB標準)
    ' *************************************************************************************************
    Protected Overrides Sub OnLoad(e As EventArgs)
        ' MyBase.OnLoad raises the Load event first. FormBasis_Load and any derived Load handlers
        ' therefore start before MinimizeBox is turned off and before the log fields are reset
        ' here. FormBasis_Load is async and returns at its first Await, so the rest of it can
        ' finish after this method.
        MyBase.OnLoad(e)
        Me.MinimizeBox = False
        ' The attached handler is the overridable BasisHelpButtonClicked, which does nothing in
        ' this class.
        AddHandler HelpButtonClicked, AddressOf BasisHelpButtonClicked

        ' Loading starts with no queued log text. From here on, GetLogFileName formats file-name
        ' dates with the fixed en-US culture created next, so file names do not depend on the
        ' user's regional settings.
        mLogSave = Nothing

        'ログファイル名取得用
        mLogDateFormat = New System.Globalization.CultureInfo("en-US", False)

    End Sub

    ''' <summary>
    ''' フォントファミリを元にフォント作成
    ''' </summary>
    ''' <param name="familyPersonal">フォントファミリ</param>
    ''' <param name="targetFont">対象フォント</param>
    ''' <returns>新しいフォント</returns>
    Protected Function CreateFontForPersonal(ByRef familyPersonal As FontFamily, ByRef targetFont As Font) As Font
        ' Builds a new Font from the given family while keeping the size, style and unit of
        ' targetFont. Either argument being Nothing gives Nothing. The returned Font is a new
        ' object that the caller must dispose.
        Dim nowFont As Font
        If targetFont Is Nothing Or familyPersonal Is Nothing Then
            Return Nothing
        Else
            With targetFont
                nowFont = New Font(familyPersonal, .Size, .Style, .Unit)
            End With
            Return nowFont
        End If


    End Function
    ''' <summary>
    ''' フォントファミリを取得し、フォント作成
    ''' </summary>
    ''' <param name="targetFont">対象フォント</param>
    ''' <returns>新しいフォント</returns>
    Protected Function CreateFontForPersonal(ByRef targetFont As Font) As Font
        ' Looks up the configured family with GetFontFamilyForPersonal, then defers to the
        ' two-argument overload. A missing setting or an uninstalled font therefore yields Nothing
        ' rather than a fallback font.
        Dim createdFont As Font
        If targetFont Is Nothing Then
            Return Nothing
        Else
            'フォントファミリを取得し、フォント作成
            Dim familyPersonal As FontFamily = GetFontFamilyForPersonal()
            If familyPersonal Is Nothing Then
                Return Nothing
            Else
                '個人情報で使うフォントの作成 と対象フォントに上書き
                createdFont = CreateFontForPersonal(familyPersonal, targetFont)
                Return createdFont
            End If
        End If
    End Function

    ''' <summary>
    ''' Checks that the file can be opened, clears the grid, then reads lines in the system default
    ''' encoding and copies each comma-separated field into the grid from column DgvStartColumn
    ''' onward. Returns False when the file cannot be opened, a line has more fields than
    ''' DgvColumnCount, or reading fails. Rows added before such a line stay in the grid.
    ''' </summary>
    Protected Overridable Function CSVRead(ByRef filePath As String, ByRef DGVName As DataGridView, ByRef DgvColumnCount As Integer, ByRef DgvStartColumn As Integer) As Boolean
        CsvRead = True


        Dim fs As System.IO.FileStream = Nothing

        Try
            ' The file is opened only to test access and is closed again in Finally. On failure an
            ' information message is shown and the grid is left untouched.
            fs = IO.File.OpenRead(filePath)
        Catch ex As Exception
            ShowInformationBox(MessageID.PRINTINFファイル使用不可)
            Return False
        Finally
            If fs IsNot Nothing Then
                fs.Close()
                fs.Dispose()
            End If
        End Try

        DGVName.Rows.Clear()

        'CSV読込用のデータリーダー作成
        Dim readrCsv As System.IO.StreamReader = _
            New System.IO.StreamReader(filePath, System.Text.Encoding.Default)


        DGVName.Rows.Clear()

        Dim i As Integer = 0
        Dim line As String = String.Empty

        Try

            Do
                'CSV読込用のデータリーダーで一行読み込む
                line = readrCsv.ReadLine()

                'データが無くなったら終わり
                If line Is Nothing Then
                    Exit Do
                End If

                'カンマで分割して配列に格納する
                Dim dataStr() As String
                ' Every comma separates fields. A line "a,,c" yields three fields, and the empty
                ' middle one is skipped below.
                dataStr = line.Split(CChar(","))

                '取り込んだデータのカラム数（配列の長さ）がデータグリッドビューの項目数を超えていたら
                If dataStr.Length > DgvColumnCount Then

                    ' A line with more fields than DgvColumnCount stops the import at that line
                    ' and makes the result False. Rows added from earlier lines remain.
                    ShowInformationBox(
                        messageId:=MessageID.OTHERINFCSV読込列数超過
                        )

                    CsvRead = False
                    Exit Do
                End If

                ' Rows are appended in step with i, so grid row i always holds the i-th line read
                ' after the Clear above.
                DGVName.Rows.Add()

                '追加した行に各カラムの値を設定
                Dim intj As Integer
                For intj = 0 To dataStr.GetLength(0) - 1
                    ' Fields that are empty after trimming NUL characters are skipped, and the
                    ' others are stored untrimmed. With DgvStartColumn 2, the line "a,,c" sets
                    ' cells 2 and 4 and leaves cell 3 empty.
                    If Not dataStr(intj).Trim(ChrW(0)).Equals("") Then
                        DGVName.Rows(i).Cells(intj + DgvStartColumn).Value = dataStr(intj)
                    End If
                Next

                i += 1
            Loop

        Catch ex As Exception

            ' Any exception while reading or filling the grid is shown through the error dialog.
            ' That dialog needs MsgErr to have been created by InitializeErrorBox.
            ShowErrorBox(
                usrAccount:=AppGlobal.User,
                messageId:=MessageID.DATAINF項目処理名中エラー,
                replaceWord1:="CSVファイル",
                replaceWord2:="取込",
                expError:=ex
            )
            CsvRead = False
        Finally
            '閉じる
            readrCsv.Close()

        End Try

        ' CsvRead is the function's implicit return variable. The failure paths above set it to
        ' False.
        Return CsvRead

    End Function

    ''' <summary>
    ''' Releases the shared error dialog. A later InitializeErrorBox call creates a fresh one,
    ''' because it builds MsgErr only when MsgErr is Nothing.
    ''' </summary>
    Protected Sub DisposeErrorBox()
        If MsgErr IsNot Nothing Then
            MsgErr.Close()
            If MsgErr.IsDisposed = False Then
                MsgErr.Dispose()
            End If
            MsgErr = Nothing
        End If
    End Sub


    ' *************************************************************************************************
    '   機能: 生年月日から誕生日時点の年齢を求める (LIB標準)
    ' *************************************************************************************************
    ''' <summary>
    ''' 生年月日から誕生日時点の年齢を求める
    ''' </summary>
    ''' <param name="intBirthday">生年月日</param>
    ''' <param name="datBasis">基準日</param>
    ''' <returns>
    ''' ・0以上：年齢<br/>
    ''' ・int.MinValue：年齢不明(null値)、または基準日より後の生年月日<br/>
    ''' </returns>
    Protected Function GetAge(ByRef intBirthday As Integer, ByRef datBasis As DateTime) As Integer
        '----------------------------------------------------------
        '   生年月日から誕生日時点の年齢を求める
        '----------------------------------------------------------
        Dim intAge As Integer           '年齢
        ' Both dates are compared as yyyyMMdd integers, so dividing their difference by 10000
        ' counts completed years. For birthday 20000515 and basis 20100514 the difference is
        ' 99999, giving 9. One day later the difference is 100000, giving 10.
        Dim intYearBase As Integer      '基準年月日

        ' Integer.MinValue is the null marker used throughout this class, and it is what
        ' GetInteger returns for missing or unparsable values. It passes through here unchanged.
        If intBirthday = Integer.MinValue Then
            '生年月日 がnull値の場合、年齢もnull値
            Return Integer.MinValue
        End If

        '基準日を数値化
        intYearBase = AppGlobal.Format.ParseInteger(
            AppGlobal.Format.ToGG(datBasis, "yyyyMMdd"))

        '年齢算出
        intAge = (intYearBase - intBirthday) \ 10000

        '年齢補正
        If intAge < 0 Then
            '生年月日が基準日より後の場合、年齢はnullとする
            Return Integer.MinValue
        End If

        '年齢を返す
        Return intAge

    End Function
    ''' <summary>
    ''' 生年月日から誕生日時点の年齢を求める
    ''' </summary>
    ''' <param name="datBirthday">生年月日</param>
    ''' <param name="datBasis">基準日</param>
    ''' <returns>年齢</returns>
    Protected Function GetAge(ByRef datBirthday As DateTime, ByRef datBasis As DateTime) As Integer
        '----------------------------------------------------------
        '   生年月日から誕生日時点の年齢を求める
        '----------------------------------------------------------
        Dim intAge As Integer           '年齢
        ' Uses the same yyyyMMdd arithmetic as the integer overload. Both dates are formatted
        ' through AppGlobal.Format.ToGG and parsed back to integers before subtracting.
        Dim intYearBirthday As Integer  '生年月日
        Dim intYearBase As Integer      '基準年月日

        '日付を数値化
        intYearBirthday = AppGlobal.Format.ParseInteger(
            AppGlobal.Format.ToGG(datBirthday, "yyyyMMdd"))
        intYearBase = AppGlobal.Format.ParseInteger(
            AppGlobal.Format.ToGG(datBasis, "yyyyMMdd"))

        '年齢算出
        intAge = (intYearBase - intYearBirthday) \ 10000

        If intAge < 0 Then
            '生年月日が基準日より後の場合、年齢はnullとする
            Return Integer.MinValue
        End If

        '年齢を返す
        Return intAge

    End Function
    ' *************************************************************************************************
    '   機能: 生年月日として扱っている数値項目を GGxxxx年 xx月 xx日 表記の文字列に変換 - (LIB標準)
    ' *************************************************************************************************
    ''' <summary>
    ''' 生年月日として扱っている数値項目を和暦表記の文字列に変換
    ''' </summary>
    ''' <param name="objValue">DB.GetInteger() で取得した整数値を指定</param>
    ''' <returns></returns>
    Protected Function GetDateIntJP(ByRef objValue As Object) As String

        ' Uses the format "gy年M月d日" with normal-length era names.
        Return GetDateIntJP(objValue, "gy年M月d日", EraNameTextKind.NORMAL)

    End Function

    ''' <summary>
    ''' 生年月日として扱っている数値項目を指定フォーマットの文字列に変換
    ''' </summary>
    ''' <param name="objValue">DB.GetInteger() で取得した整数値を指定</param>
    ''' <param name="strFormat">表示フォーマットを指定(省略可)</param>
    ''' <param name="enmKind">
    ''' GGの次に続く年名称の表記種別を指定(省略可)
    ''' ・MINIMUM_ABBR:省略表記(M)
    ''' ・MINIMUM_INITIAL:省略表記(1文字・記号)
    ''' ・NORMAL:標準表記(2文字)
    ''' </param>
    ''' <returns></returns>
    Protected Function GetDateIntJP(ByRef objValue As Object, _
                                    ByRef strFormat As String, _
                                    ByRef enmKind As EraNameTextKind) As String

        'null値確認: 空文字列
        If IsDBNull(objValue) Then
            ' DBNull, the null marker Integer.MinValue and negative values all yield an empty
            ' string.
            Return String.Empty
        End If

        '整数に変換
        Dim intTarget As Integer = GetInteger(objValue)
        If intTarget = Integer.MinValue Then
            'null相当
            Return String.Empty

        ElseIf intTarget < 0 Then
            'エラー値相当
            Return String.Empty
        End If

        '文字列化
        Dim strDate As String
        ' IntDateSprit turns the yyyyMMdd integer into a date string, and ToJP formats that
        ' string. When ToJP returns its input unchanged, the conversion is treated as failed and
        ' the format is filled in by hand below.
        strDate = AppGlobal.Format.IntDateSprit(intTarget)

        '変換
        Dim strValue As String
        strValue = AppGlobal.Format.ToJP(strDate, strFormat, enmKind)

        ' Manual fill, traced for format "yyyyMMdd" and value 20000515. The year run 0..3 becomes
        ' "2000MMdd", the month run becomes "200005dd", and the day run gives "20000515".
        If strValue.Equals(strDate) Then
            'GG～dの変換に失敗:yyyyMMdd的なフォーマット時
            strValue = strFormat

            Dim intIndexStart As Integer
            Dim intIndexEnd As Integer

            '年
            '  gy:年1～2桁、y=年4桁
            intIndexStart = strValue.IndexOf("g"c)
            ' The year run starts at a 'g' if there is one, otherwise at the first 'y', and
            ' extends over the 'y' characters that follow. In "gy年M月d日" the run covers indices 0
            ' to 1, and the whole year, for example 2000, replaces "gy", because padding never
            ' shortens a value.
            If intIndexStart < 0 Then
                intIndexStart = strValue.IndexOf("y"c)
            End If
            If intIndexStart >= 0 Then
                ' intIndexEnd defaults to the last index, so a run that reaches the end of the
                ' format is covered completely.
                intIndexEnd = strValue.Length - 1
                For intIndex As Integer = intIndexStart + 1 To strValue.Length - 1
                    If strValue.Chars(intIndex) = "y"c Then
                        '何もしない
                    Else
                        intIndexEnd = intIndex - 1
                        Exit For
                    End If
                Next

                '値を設定
                strValue = replaceForGetDateIntJP(intValue:=intTarget \ 10000, strFormat:=strValue, intIndexS:=intIndexStart, intIndexE:=intIndexEnd)
            End If

            '月
            intIndexStart = strValue.IndexOf("M"c)
            ' The month is intTarget \ 100 Mod 100, because \ binds tighter than Mod. For 20000515
            ' that is 5, padded to the run width, so "MM" gives "05" and "M" gives "5".
            If intIndexStart >= 0 Then
                intIndexEnd = strValue.Length - 1
                For intIndex As Integer = intIndexStart + 1 To strValue.Length - 1
                    If strValue.Chars(intIndex) = "M"c Then
                        '何もしない
                    Else
                        intIndexEnd = intIndex - 1
                        Exit For
                    End If
                Next

                '値を設定
                strValue = replaceForGetDateIntJP(intValue:=intTarget \ 100 Mod 100, strFormat:=strValue, intIndexS:=intIndexStart, intIndexE:=intIndexEnd)
            End If

            '日
            intIndexStart = strValue.IndexOf("d"c)
            ' The day is intTarget Mod 100. Each search runs on the partly filled string. This
            ' works because the digits inserted for earlier parts contain none of the letters
            ' searched for.
            If intIndexStart >= 0 Then
                intIndexEnd = strValue.Length - 1
                For intIndex As Integer = intIndexStart + 1 To strValue.Length - 1
                    If strValue.Chars(intIndex) = "d"c Then
                        '何もしない
                    Else
                        intIndexEnd = intIndex - 1
                        Exit For
                    End If
                Next

                '値を設定
                strValue = replaceForGetDateIntJP(intValue:=intTarget Mod 100, strFormat:=strValue, intIndexS:=intIndexStart, intIndexE:=intIndexEnd)
            End If

            ' If no placeholder letter was found, nothing was replaced, and the result is an empty
            ' string rather than the raw format.
            If strValue.Equals(strFormat) Then
                'エラー値
                strValue = String.Empty
            End If
        End If

        Return strValue

    End Function

    ''' <summary>
    ''' 生年月日として扱っている数値項目から、年齢を取得
    ''' </summary>
    ''' <param name="objBirthday">生年月日として扱っている数値項目</param>
    ''' <param name="datBasis">基準となる年月日</param>
    ''' <returns></returns>
    Protected Function GetDateIntAge(ByRef objBirthday As Object,
                                     ByRef datBasis As DateTime) As Integer

        ' DBNull, the null marker and negative values all give Integer.MinValue. Other values go
        ' to the integer GetAge overload as yyyyMMdd numbers.
        Dim intBirthday As Integer = Integer.MinValue     '生年月日

        'null値確認
        If IsDBNull(objBirthday) Then
            Return Integer.MinValue
        End If

        '生年月日として扱っている数値項目の内容を、整数に変換
        intBirthday = GetInteger(objBirthday)
        If intBirthday = Integer.MinValue Then
            '生年月日が null ならば、年齢もnullにする
            'この場合、年齢を取得できない
            Return Integer.MinValue

        ElseIf intBirthday < 0 Then
            '生年月日がエラー値ならば、年齢もエラー
            Return Integer.MinValue
        Else
            Return GetAge(intBirthday, datBasis)

        End If

    End Function

    ' *************************************************************************************************
    '   機能: 日付項目を取得 - (LIB標準)
    ' *************************************************************************************************
    ''' <summary>
    ''' 日付項目を取得
    ''' </summary>
    ''' <param name="objValue">日付項目(object)</param>
    ''' <returns>日付項目(DateTime値)</returns>
    Protected Shared Function GetDate(ByRef objValue As Object) As DateTime
        ' Nothing for a DateTime parameter is DateTime.MinValue, so any failure through this
        ' overload returns DateTime.MinValue.
        Return GetDate(objValue, Nothing)

    End Function
    ''' <summary>
    ''' 日付項目を取得
    ''' </summary>
    ''' <param name="objValue">日付項目(object)</param>
    ''' <param name="datErrorValue">エラー値</param>
    ''' <returns>
    ''' 　日付  : 成功時( datErrorValue の値に関わらず)<br/>
    ''' 　引数で渡されたエラー値: 失敗時<br/>
    ''' </returns>
    Protected Shared Function GetDate(ByRef objValue As Object, _
                               ByRef datErrorValue As DateTime) As DateTime
        '----------------------------------------------------------
        '   日付項目を取得
        '----------------------------------------------------------
        Dim datDate As DateTime             '日付(戻り値)

        If objValue Is Nothing Then
            Return datErrorValue
        End If

        'null値確認
        If IsDBNull(objValue) Then
            Return datErrorValue
        End If

        '日付にキャスト
        Try
            ' CDate accepts a DateTime, or text that the current culture can parse. Any failure
            ' returns datErrorValue instead of throwing.
            datDate = CDate(objValue)
        Catch ex As Exception
            datDate = datErrorValue
        End Try
        Return datDate

    End Function

    ''' <summary>
    ''' システム情報から個人情報用のフォントファミリーを取得
    ''' </summary>
    ''' <returns>個人情報用のフォントファミリー</returns>
    Protected Function GetFontFamilyForPersonal() As FontFamily
        ' Compares AppGlobal.System.FontName with each installed family's name for language 0
        ' (neutral) and keeps the first exact, case-sensitive match. Missing settings, an empty
        ' name or no match give Nothing.
        Dim fontFamilyNext As FontFamily = Nothing

        If AppGlobal.System Is Nothing = False Then
            If AppGlobal.System.FontName Is Nothing = False Then
                If AppGlobal.System.FontName.Length > 0 Then
                    Try
                        For intIndex As Integer = 0 To System.Drawing.FontFamily.Families.Length - 1
                            If System.Drawing.FontFamily.Families(intIndex).GetName(0).Equals(AppGlobal.System.FontName) Then
                                fontFamilyNext = System.Drawing.FontFamily.Families(intIndex)
                                Exit For
                            End If
                        Next
                    Catch ex As Exception
                        fontFamilyNext = Nothing
                    End Try
                End If
            End If
        End If
        Return fontFamilyNext
    End Function

    ''' <summary>
    ''' 未入力ではない行インデックスを取得
    ''' </summary>
    ''' <param name="rowData">DBOM.Fetch を実行してテーブルから取得した行のコレクション</param>
    ''' <param name="strField">チェックに使用する列名</param>
    ''' <returns>0以上：最初の未入力ではない行インデックス(すべての行が未入力の場合は最終行)<br/>-1：確認する行がない</returns>
    Protected Function GetIndex(
            ByRef rowData() As DataRow,
            ByRef strField As String
        ) As Integer
        '空文字列もnull扱い
        Return GetIndex(rowData, strField, bolEmptyIsNull:=True)

    End Function
    ''' <summary>
    ''' 未入力ではない行インデックスを取得
    ''' </summary>
    ''' <param name="rowData">DBOM.Fetch を実行してテーブルから取得した行のコレクション</param>
    ''' <param name="strField">チェックに使用する列名</param>
    ''' <param name="bolEmptyIsNull">True=空文字列をnull値扱いにする(省略可)</param>
    ''' <returns>0以上：最初の未入力ではない行インデックス(すべての行が未入力の場合は最終行)<br/>-1：確認する行がない</returns>
    Protected Function GetIndex(
            ByRef rowData() As DataRow,
            ByRef strField As String,
            ByRef bolEmptyIsNull As Boolean
        ) As Integer
        ' Returns the first row whose field has a value. When every row is empty it returns the
        ' last index. It returns -1 only for Nothing or an empty array. For rows DBNull, "  ", "A"
        ' the result is 2, or 1 when bolEmptyIsNull is False, because "  " then counts as a value.
        Dim intIndex As Integer = -1        '取得対象行インデックス(戻り値)

        If rowData Is Nothing Then
            Return intIndex
        End If

        For intRow As Integer = 0 To rowData.Length - 1
            ' strField must name a column of each row, because Item throws for an unknown column
            ' name.
            Dim bolIsNull As Boolean = IsDBNull(rowData(intRow).Item(strField))
            If bolIsNull = False And bolEmptyIsNull Then
                bolIsNull = GetString(rowData(intRow).Item(strField)).Trim.Length < 1
            End If
            If bolIsNull = False Then
                intIndex = intRow
                Exit For
            End If
            intIndex = intRow
        Next

        Return intIndex

    End Function

    ''' <summary>
    '''  整数項目を取得
    ''' </summary>
    ''' <param name="objValue">整数項目(object)</param>
    ''' <param name="intErrorValue">エラー値</param>
    ''' <returns>
    ''' 　数値: 成功時( intErrorValue の値に関わらず)<br/>
    ''' 　intErrorValue    : 失敗時<br/>
    ''' </returns>
    Protected Overloads Shared Function GetInteger(ByRef objValue As Object, _
                                                   ByRef intErrorValue As Integer) As Integer
        '----------------------------------------------------------
        '   整数項目を取得
        '----------------------------------------------------------
        Dim intValue As Integer             '整数値

        ' Nothing and DBNull return the error value at once. Other values are converted with
        ' ToString and parsed, through AppGlobal.Format.TryParseInteger when the format helper
        ' exists and Integer.TryParse otherwise. Both "12a" and "3000000000" return intErrorValue:
        ' the failed parse leaves 0, which is then replaced.
        If objValue Is Nothing Then
            Return intErrorValue
        End If

        'null値確認
        If IsDBNull(objValue) Then
            Return intErrorValue
        End If

        intValue = intErrorValue
        If AppGlobal.Format Is Nothing = True Then
            If Integer.TryParse(objValue.ToString, intValue) = False Then intValue = intErrorValue
        Else
            If AppGlobal.Format.TryParseInteger(objValue.ToString, intValue) = False Then intValue = intErrorValue
        End If

        Return intValue

    End Function

    ''' <summary>
    ''' 指定した日付コントロールから入力日付を取得する
    ''' </summary>
    ''' <param name="ctlTxtDate">日付コントロール</param>
    ''' <returns>入力された日付</returns>
    Protected Function GetInputDate(ByRef ctlTxtDate As ControlBasisTextboxDate) As Date

        ' Returns Nothing, which for Date is #1/1/0001#, when the control is Nothing, its text is
        ' blank, or the text cannot be parsed. Callers detect "no date" by that value.
        Dim inputDate As Date = Nothing
        If ctlTxtDate Is Nothing = False Then

            ' If the control still has focus, ActionLostFocus runs first. Whatever the control
            ' does on leaving is then applied to Text before Text is read.
            If ctlTxtDate.Focused = True Then
                ctlTxtDate.ActionLostFocus()
            End If

            Dim workValue = ctlTxtDate.Text.Trim

            If workValue.Length > 0 Then
                If AppGlobal.Format.TryParseDate(workValue, inputDate) = False Then
                    inputDate = Nothing
                End If
            End If

        End If

        Return inputDate

    End Function
    ''' <summary>
    '''  整数項目を取得
    ''' </summary>
    ''' <param name="objValue">整数項目(object)</param>
    ''' <returns>
    ''' 　数値: 成功時<br/>
    ''' 　Integer.MinValue: 失敗時<br/>
    ''' </returns>
    Protected Overloads Shared Function GetInteger(ByRef objValue As Object) As Integer
        '----------------------------------------------------------
        '   整数項目を取得
        '   　重複実装回避
        '----------------------------------------------------------
        Return GetInteger(objValue, Integer.MinValue)

    End Function

    ''' <summary>
    '''  整数項目を取得
    ''' </summary>
    ''' <param name="objValue">整数項目(object)</param>
    ''' <param name="intErrorValue">エラー値</param>
    ''' <returns>整数項目</returns>
    Protected Overloads Shared Function GetLong(ByRef objValue As Object, _
                                         ByRef intErrorValue As Long) As Long
        '----------------------------------------------------------
        '   整数項目を取得
        '----------------------------------------------------------
        Dim intValue As Long                '整数値

        ' Follows the same rules as GetInteger, using Long and AppGlobal.Format.TryParseLong. The
        ' one-argument overload uses Long.MinValue as its null marker.
        If objValue Is Nothing Then
            Return intErrorValue
        End If
        'null値確認
        If IsDBNull(objValue) Then
            Return intErrorValue

        End If

        intValue = intErrorValue
        If AppGlobal.Format Is Nothing = True Then
            If Long.TryParse(objValue.ToString, intValue) = False Then intValue = intErrorValue
        Else
            If AppGlobal.Format.TryParseLong(objValue.ToString, intValue) = False Then intValue = intErrorValue
        End If

        Return intValue

    End Function

    ''' <summary>
    '''  整数項目を取得
    ''' </summary>
    ''' <param name="objValue">整数項目(object)</param>
    ''' <returns>整数項目(失敗時 Long.MinValue)</returns>
    Protected Overloads Shared Function GetLong(ByRef objValue As Object) As Long

        Return GetLong(objValue, Long.MinValue)

    End Function

    ' *************************************************************************************************
    '   機能: 名簿区分を取得
    ' *************************************************************************************************
    ''' <summary>
    ''' 名簿区分を取得
    ''' </summary>
    ''' <param name="objValue">名簿区分</param>
    ''' <returns>名簿区分</returns>
    Protected Function GetListKind(ByRef objValue As Object) As ElectionListKind
        '----------------------------------------------------------
        '   SERVERの名簿区分をSYSTEMで扱う型にキャスト
        '----------------------------------------------------------
        Dim enmKind As ElectionListKind
        ' DBNull gives NONE. Other values are converted with GetInteger, and the resulting number
        ' is stored directly as the enum value.
        enmKind = ElectionListKind.NONE         '未設定

        'null値確認: 未設定
        If IsDBNull(objValue) Then
            Return enmKind
        End If

        '数値 → Enum型にキャスト
        Try
            enmKind = GetInteger(objValue)

        Catch ex As Exception
            enmKind = ElectionListKind.NONE
        End Try

        Return enmKind
    End Function

    ''' <summary>
    ''' 文字型の年月型 yyyy/mm/dd hh:mm:ss を取得
    ''' </summary>
    ''' <param name="datDate"></param>
    ''' <returns></returns>
    Protected Function GetSqlDateTimeValue(ByRef datDate As DateTime) As String

        ' The SQL text forms come from AppGlobal.DB. It must be set before any of these date and
        ' time helpers is called.
        Return AppGlobal.DB.GetSqlDateTimeValue(datDate)

    End Function
    ''' <summary>
    ''' 文字型の時型 hh:mm:ss を取得  - (LIB標準)
    ''' </summary>
    ''' <param name="datDate"></param>
    ''' <returns></returns>
    Protected Function GetSqlTimeValue(ByRef datDate As DateTime) As String

        Return AppGlobal.DB.GetSqlTimeValue(datDate)
    End Function
    ''' <summary>
    ''' 文字型の年月型 YYYY-MM-DD を取得
    ''' </summary>
    ''' <param name="datDate">取得元日付</param>
    ''' <returns>文字型の年月型 YYYY-MM-DD</returns>
    Protected Function GetSqlDayValue(ByRef datDate As Date) As String

        ' Defaults bolMinValueNull to True, so Date.MinValue is passed to AppGlobal.DB as a null
        ' request.
        Return GetSqlDayValue(datDate, True)

    End Function
    ''' <summary>
    ''' 文字型の年月型 YYYY-MM-DD を取得
    ''' </summary>
    ''' <param name="datDate">取得元日付</param>
    ''' <param name="bolMinValueNull">True=MinValue をnull扱い</param>
    ''' <returns>文字型の年月型 YYYY-MM-DD</returns>
    ''' <remarks>Date.MinValue のとき null を返す基本的仕様</remarks>
    Protected Function GetSqlDayValue(ByRef datDate As Date, ByRef bolMinValueNull As Boolean) As String
        Return AppGlobal.DB.GetSqlDayValue(datDate, bolMinValueNull)

    End Function

    ' *************************************************************************************************
    '   機能: DB項目の文字列 を SQL で使用するための形式 'xxx' に変換  - (LIB標準)
    ' *************************************************************************************************
    ''' <summary>
    ''' DB項目の文字列を SQL で使用するための形式 'xxx' に変換
    ''' </summary>
    ''' <param name="strWord">変換元文字列</param>
    ''' <returns></returns>
    Protected Function GetSqlStringValue(ByVal strWord As String) As String
        'SQL 文に必須のシングル クオーテーションで単語をはさむ

        If strWord Is Nothing Then
            ' Nothing becomes the unquoted keyword NULL. Otherwise every single quote is doubled
            ' and the text is wrapped in quotes, so "it's" becomes 'it''s'.
            Return "NULL"

        Else
            'strWord に SQL 文で特殊文字と判定される ' が存在する場合
            If strWord.IndexOf("'"c) >= 0 Then
                'SQL で使用するシングルクオーテーションをエスケープ
                strWord = strWord.Replace("'", "''")
            End If

            Return "'" & strWord & "'"

        End If

    End Function

    ''' <summary>
    ''' DB項目の文字列を、SQL文に記述できる形式にする
    ''' </summary>
    ''' <param name="strWord">変換元文字列</param>
    ''' <returns>変換後文字列</returns>
    ''' <remarks>
    ''' <list type="">
    ''' <item>入力した文字列がnullの場合、NULL を返す</item>
    ''' <item>入力された文字列中に<![CDATA[ ' ]]> が存在した場合、<![CDATA[ '' ]]> に置換</item>
    ''' <item>SQL Server の場合、N を前に付ける</item>
    ''' </list></remarks>
    Protected Function GetSqlStringValueUnicode(ByVal strWord As String) As String
        'SQL 文に必須のシングル クオーテーションで単語をはさむ
        Dim strNull As String = GetSqlStringValue(strWord)

        Dim strUnicode As String = String.Empty
        ' Only SQL Server gets the N prefix, and never on NULL. "it's" becomes N'it''s' there and
        ' stays 'it''s' on other databases.
        If AppGlobal.DB.Kind = DatabaseKind.SqlServer Then
            If strNull.Equals("NULL", StringComparison.OrdinalIgnoreCase) = False Then
                strUnicode = "N"
            End If

        End If
        Return strUnicode & strNull

    End Function

    ''' <summary>
    '''  生年月日として扱っている数値項目から生年月日とあいまい検索情報から年月日のあいまい検索用SQL文を生成
    ''' </summary>
    ''' <param name="strField">検索対象となるSERVER側のフィールド名</param>
    ''' <param name="datInput">生年月日として扱っている数値項目の内容のDateTime型</param>
    ''' <param name="strInput">あいまい検索情報('年', '月', '日')</param>
    ''' <returns>あいまい検索用SQL文</returns>
    Protected Function GetSqlBirthdayWild(ByRef strField As String, ByRef datInput As DateTime, ByRef strInput As String) As String

        ' Nothing for a DateTime equals DateTime.MinValue, so that date produces no condition and
        ' the method returns an empty string.
        If datInput = Nothing Then
            '生年月日が nothing ならば、何もしない
            Return String.Empty
        End If

        'SQL文の作成
        Dim strFormatYear As String
        Dim strFormatMonth As String
        ' Only the last character of strInput selects the mode, so strInput must not be empty.
        ' With datInput 2000-05-15 and ToGG writing plain digits, "年" gives field>20000000 AND
        ' field<20010000, "月" gives field>20000500 AND field<20000600, and anything else gives
        ' field=20000515.
        Select Case strInput.Chars(strInput.Length - 1)
            Case "年"c
                'あいまい検索フラグが年の場合、年+1の年始まで
                strFormatYear = "yyyyMMdd".Substring(0, 4)
                ' The lower bound ends in 0000 and the comparison is strict. Every real day of the
                ' year is still included, because stored months and days are never zero.
                Return strField & ">" & AppGlobal.Format.ToGG(datInput, strFormatYear) & "0000 AND " & _
                       strField & "<" & AppGlobal.Format.ToGG(datInput.AddYears(1), strFormatYear) & "0000"

            Case "月"c
                'あいまい検索フラグが月の場合、月+1の月始まりまで
                strFormatMonth = "yyyyMMdd".Substring(0, 6)
                Return strField & ">" & AppGlobal.Format.ToGG(datInput, strFormatMonth) & "00 AND " & _
                       strField & "<" & AppGlobal.Format.ToGG(datInput.AddMonths(1), strFormatMonth) & "00"
        End Select

        'あいまい検索フラグが日の場合、年月日が一致
        Return strField & "=" & AppGlobal.Format.ToGG(datInput, "yyyyMMdd")

    End Function

    ' *************************************************************************************************
    '   機能: 検索条件文字列を SQL で使用するための形式 '%xxx%' に変換  - (LIB標準)
    ' *************************************************************************************************
    ''' <summary>
    ''' ユーザー入力文字列などを、検索文字列として使用できるように加工する
    ''' </summary>
    ''' <param name="strWord">入力文字列</param>
    ''' <param name="intKind">
    ''' -1: 部分一致<br/>
    '''  0: 前方一致<br/>
    '''  1: 後方一致<br/>
    ''' </param>
    ''' <returns>文字列</returns>
    Protected Function GetSqlOutWild(ByVal strWord As String, ByRef intKind As Integer) As String
        '----------------------------------------------------------
        '   検索条件文字列を SQL で使用可能な形式に変換
        '----------------------------------------------------------

        If strWord Is Nothing Then
            '通常は発生しないが
            strWord = String.Empty

        Else
            'strWord に SQL 文で特殊文字と判定される ' が存在する場合
            If strWord.IndexOf("'"c) >= 0 Then
                'SQL で使用するシングルクオーテーションをエスケープ
                strWord = strWord.Replace("'", "''")
            End If

        End If

        ' Returns a complete quoted LIKE pattern. intKind 0 adds % at the end (prefix match), a
        ' positive intKind adds it at the start (suffix match), and a negative one adds it at both
        ' ends. Single quotes are doubled first, so the result can follow LIKE directly.
        Select Case AppGlobal.DB.Kind
            Case DatabaseKind.SqlServer
                '-----------------------------------------------
                '   SQL Server用の文字列整形
                '-----------------------------------------------

                'ワイルドカードエスケープのフラグ
                Dim boolWildCardEscape As Boolean = False

                '  "%" → エスケープ文字 + "%"
                If strWord.IndexOf("%"c) >= 0 Then
                    ' Each wildcard character is preceded by CHAR_ESCAPE_SQL, and the ESCAPE
                    ' clause is added only when something was escaped. With intKind -1, "10%"
                    ' becomes '%10<tab>%%' ESCAPE '<tab>'.
                    strWord = strWord.Replace("%", CHAR_ESCAPE_SQL & "%")
                    boolWildCardEscape = True
                End If

                '  "[" → エスケープ文字 + "["
                If strWord.IndexOf("["c) >= 0 Then
                    strWord = strWord.Replace("[", CHAR_ESCAPE_SQL & "[")
                    boolWildCardEscape = True
                End If

                '  "]" → エスケープ文字 + "]"
                If strWord.IndexOf("]"c) >= 0 Then
                    strWord = strWord.Replace("]", CHAR_ESCAPE_SQL & "]")
                    boolWildCardEscape = True
                End If

                '  "_" → エスケープ文字 + "_"
                If strWord.IndexOf("_"c) >= 0 Then
                    strWord = strWord.Replace("_", CHAR_ESCAPE_SQL & "_")
                    boolWildCardEscape = True
                End If

                If intKind = 0 Then
                    '  単語末尾に "%" 追加
                    strWord = strWord + "%"

                ElseIf intKind > 0 Then
                    '  "%" + 単語
                    strWord = "%" + strWord

                Else
                    '  "%" + 単語 + "%"
                    strWord = "%" + strWord + "%"
                End If

                If boolWildCardEscape Then
                    strWord = "'" + strWord + "' ESCAPE '" & CHAR_ESCAPE_SQL & "'"

                Else
                    strWord = "'" + strWord + "'"
                End If

            ' The Jet branch adds no ESCAPE clause; instead it wraps each special character in
            ' brackets. Markers are used first so that brackets added for one character are not
            ' bracketed again by the later '[' and ']' passes. A single tab marks an opening
            ' bracket and a double tab a closing one.
            Case DatabaseKind.MdbJet, DatabaseKind.MdbJetDouble
                '-----------------------------------------------
                '   MDB(JET4.0)用の文字列整形
                '-----------------------------------------------
                Dim strEscapeValue1 As String = vbTab
                Dim strEscapeValue2 As String = vbTab & vbTab

                'エスケープ処理対象文字列有を示すフラグ
                Dim boolWildCard As Boolean = False

                If strWord.IndexOf("%"c) >= 0 Then
                    'DB用予約文字 '%' を検索文字列の中に含む場合、セパレーターで値挟む
                    strWord = strWord.Replace("%", strEscapeValue1 + "%" + strEscapeValue2)
                    boolWildCard = True
                End If

                If strWord.IndexOf("_"c) >= 0 Then
                    'DB用予約文字 '_' を検索文字列の中に含む場合、セパレーターで値挟む
                    strWord = strWord.Replace("_", strEscapeValue1 + "_" + strEscapeValue2)
                    boolWildCard = True
                End If

                If strWord.IndexOf("["c) >= 0 Then
                    'DB用予約文字 '[' を検索文字列の中に含む場合、セパレーターで値挟む
                    strWord = strWord.Replace("[", strEscapeValue1 + "[" + strEscapeValue2)
                    boolWildCard = True
                End If

                If strWord.IndexOf("]"c) >= 0 Then
                    'DB用予約文字 ']' を検索文字列の中に含む場合、セパレーターで値挟む
                    strWord = strWord.Replace("]", strEscapeValue1 + "]" + strEscapeValue2)
                    boolWildCard = True
                End If

                If strWord.IndexOf("!"c) >= 0 Then
                    'DB用予約文字 '!' を検索文字列の中に含む場合、セパレーターで値挟む
                    strWord = strWord.Replace("!", strEscapeValue1 + "!" + strEscapeValue2)
                    boolWildCard = True
                End If

                If strWord.IndexOf("-"c) >= 0 Then
                    'DB用予約文字 '-' を検索文字列の中に含む場合、セパレーターで値挟む
                    strWord = strWord.Replace("-", strEscapeValue1 + "-" + strEscapeValue2)
                    boolWildCard = True
                End If

                If strWord.IndexOf("#"c) >= 0 Then
                    'DB用予約文字 '#' を検索文字列の中に含む場合、セパレーターで値挟む
                    strWord = strWord.Replace("#", strEscapeValue1 + "#" + strEscapeValue2)
                    boolWildCard = True
                End If


                ' The double tab is replaced first, then the remaining single tabs. "a%b" goes
                ' through "a<tab>%<tab><tab>b" and "a<tab>%]b" to "a[%]b", and a literal "[" ends
                ' up as "[[]".
                If boolWildCard = True Then
                    strWord = strWord.Replace(strEscapeValue2, "]")
                    strWord = strWord.Replace(strEscapeValue1, "[")
                End If

                '検索タイプに合わせた前後の値追加
                If intKind = 0 Then
                    strWord = "'" + strWord + "%'"

                ElseIf intKind > 0 Then
                    strWord = "'%" + strWord + "'"

                Else
                    strWord = "'%" + strWord + "%'"
                End If

            ' Other databases get the text in quotes only, with no wildcard added and intKind not
            ' used.
            Case Else
                '-----------------------------------------------
                '   上記に該当しないデータベース
                '-----------------------------------------------
                strWord = "'" + strWord + "'"

        End Select

        Return strWord
    End Function

    ' *************************************************************************************************
    '   機能: 文字列項目を取得  - (LIB標準)
    ' *************************************************************************************************
    ''' <summary>
    ''' 文字列項目を取得
    ''' </summary>
    ''' <param name="objValue">文字列項目</param>
    ''' <param name="strNullValue">null値</param>
    ''' <returns>文字列(null時 strNullValue の値)</returns>
    Protected Overloads Shared Function GetString(ByRef objValue As Object, _
                                           ByRef strNullValue As String) As String
        ' A String is returned unchanged. Any other type makes DirectCast throw, and the value is
        ' converted with ToString instead, so the integer 42 gives "42". Nothing and DBNull give
        ' strNullValue.
        Dim strValue As String              '文字列(戻り値)

        If objValue Is Nothing Then
            Return strNullValue
        End If
        'null値確認
        If IsDBNull(objValue) Then
            Return strNullValue
        End If

        '文字列にキャスト
        Try
            strValue = DirectCast(objValue, String)
        Catch ex As Exception
            strValue = objValue.ToString()
        End Try
        Return strValue

    End Function

    ''' <summary>
    ''' 文字列項目を取得
    ''' </summary>
    ''' <param name="objValue">文字列項目</param>
    ''' <returns>文字列(null時 ""(なにも入っていない文字列))</returns>
    Protected Overloads Shared Function GetString(ByRef objValue As Object) As String

        Return GetString(objValue, String.Empty)

    End Function

    ''' <summary>
    ''' 投票状態を取得
    ''' </summary>
    ''' <param name="objValue">投票状態</param>
    ''' <returns>投票状態</returns>
    Protected Shared Function GetVoteStateKind(objValue As Object) As VoteStateKind
        ' GetInteger itself turns Nothing and DBNull into Integer.MinValue, and that number
        ' becomes the returned value.
        Dim kind As VoteStateKind = VoteStateKind.NONE

        Try
            kind = GetInteger(objValue)
        Catch ex As Exception
            kind = VoteStateKind.NONE
        End Try

        Return kind
    End Function


    ''' <summary>
    ''' データ格納パスを取得する
    ''' </summary>
    ''' <returns></returns>
    Protected Function GetWorkDirectoryPath() As String

        ' Returns the Work folder next to the executable, creating it if it is missing. A creation
        ' failure is ignored, so callers still get the path, and any error appears when they use
        ' it.
        Dim dirPath As String = System.IO.Path.Combine(My.Application.Info.DirectoryPath, _
                                                      "Work")
        If System.IO.Directory.Exists(dirPath) = False Then
            Try
                System.IO.Directory.CreateDirectory(dirPath)
            Catch ex As Exception
            End Try
        End If

        Return dirPath

    End Function

    ''' <summary>
    ''' Unlike GetWorkDirectoryPath, this method and GetWordDirectryPath only build the path next to
    ''' the executable; they do not create the folder.
    ''' </summary>
    Protected Function GetXlsDirectoryPath() As String
        Return System.IO.Path.Combine(My.Application.Info.DirectoryPath, _
                                                      "Xls")

    End Function

    Protected Function GetWordDirectryPath() As String
        Return System.IO.Path.Combine(My.Application.Info.DirectoryPath, _
                                                      "WORD")

    End Function

    ' *************************************************************************************************
    '   機能: 汎用ユーティリティを初期化・整形 - (LIB標準)
    ' *************************************************************************************************
    ''' <summary>
    ''' エラーメッセージングオブジェクトの初期化 (LIB標準)
    ''' </summary>
    ''' <param name="frmOwner">LIB/Login以外ならば起動元フォーム</param>
    ''' <param name="setSystem"></param>
    ''' <remarks>
    ''' 複数のフォーム上でオブジェクトを変更することは可能だが、<br/>
    ''' 最後に呼ばれた器が処理を担うことの理解が必要<br/>
    ''' </remarks>
    Protected Overridable Sub InitializeErrorBox(ByVal frmOwner As Form, _
                                                 ByRef setSystem As SystemSetting)
        '----------------------------------------------------------
        '   エラーメッセージングオブジェクトの初期化
        '----------------------------------------------------------
        If setSystem Is Nothing Then
            ' Without settings the method returns here. On a first call MsgErr then stays Nothing,
            ' and the ShowErrorBox overloads, which use MsgErr directly, cannot show anything.
            Return
        End If

        If MsgErr Is Nothing Then
            MsgErr = New MessageDialogError()
        End If
        ' MsgErr is kept across calls; each call only re-points its owner, format and log
        ' directory. The settings of the last caller therefore apply to every later error.
        MsgErr.Owner = frmOwner

        '汎用フォーマット指定でセット
        MsgErr.Format(ErrorSenderKind.COMMON)

        MsgErr.LogDirectoryPath = setSystem.ErrorLogDirFullPath

    End Sub

    ''' <summary>
    ''' ログをファイルに書き込み
    ''' </summary>
    ''' <param name="usrAccount"></param>
    ''' <param name="strMessage">エラーメッセージ</param>
    ''' <param name="expError">発生したエラー</param>
    ''' <param name="strSql">SQL文</param>
    Protected Overridable Sub OnlyOutputError(ByRef usrAccount As UserAccount, ByRef strMessage As String, _
                                              ByRef expError As MessageDialogErrorException, _
                                              ByRef strSql As String)
        ' Casts to Exception so the general overload below does the work.
        OnlyOutputError(usrAccount, strMessage, CType(expError, Exception), strSql)

    End Sub
    ''' <summary>
    ''' ログをファイルに書き込み
    ''' </summary>
    ''' <param name="usrAccount"></param>
    ''' <param name="strMessage">エラーメッセージ</param>
    ''' <param name="expError">発生したエラー</param>
    ''' <param name="strSql">SQL文</param>
    Protected Overridable Sub OnlyOutputError(ByRef usrAccount As UserAccount, ByRef strMessage As String, _
                                              ByRef expError As Exception, _
                                              ByRef strSql As String)

        'エラーを成形
        MsgErr.ActionFormat(expError)
        ' Writes the formatted error to the log first and clears MsgErr's message data. Then, only
        ' for a non-empty message, it shows a dialog with that text and no exception.
        MsgErr.MessageText = strMessage
        MsgErr.MessageCommand = Nothing
        MsgErr.MessageSource = strSql

        'ログをファイルに書き込み
        MsgErr.Output(usrAccount)

        'エラーメッセージ・リソースをクリア
        MsgErr.ClearMessage()

        'エラー発生を知らせる
        If strMessage Is Nothing = False Then
            If strMessage.Length > 0 Then
                ShowErrorBox(usrAccount, strMessage)
            End If
        End If

    End Sub

    ''' <summary>
    ''' 操作種別 ログをファイルに書き込む
    ''' </summary>
    ''' <param name="usrAccount">ユーザーアカウント</param>
    ''' <param name="strTitle">操作種別</param>
    ''' <param name="strOperate">操作内容</param>
    Protected Function OutputFormActionLog(ByRef usrAccount As UserAccount, _
                                           ByRef strTitle As String, _
                                           ByRef strOperate As String,
                                           Optional strFormat As String = ""
                                           ) As Task
        ' A separator in strFormat switches logOperateOutput to CSV rows in a .csv file. The
        ' default empty string writes a text block to a .log file. The file names start with
        ' "action".
        Return logOperateOutput("action", usrAccount, strTitle, strOperate, strFormat)
    End Function

    ''' <summary>
    ''' ログをファイルに書き込む
    ''' </summary>
    ''' <param name="strHeader">ファイル名の先頭部分の文字列(固定)</param>
    ''' <param name="datNowDate">現在の日時</param>
    ''' <param name="strFileDateFormat">ファイル名に埋め込むdatNowDate等を書式化するフォーマット</param>
    ''' <param name="strOutputText">出力するテキスト</param>
    ''' <param name="strExt">ファイル拡張子</param>
    Protected Function OutputLog(ByVal strHeader As String, _
                                 ByVal datNowDate As DateTime, _
                                 ByVal strFileDateFormat As String, _
                                 ByVal strOutputText As System.Text.StringBuilder,
                                 Optional ByVal strExt As String = "log"
                                ) As Task

        ' Converts the builder to text and uses the string overload, which queues the text for a
        ' retry if the write fails.
        Return OutputLog(strHeader, datNowDate, strFileDateFormat, strOutputText.ToString(), strExt)

    End Function

    Protected Function GetLogFileName(strHeader As String, _
                                      datNowDate As DateTime, _
                                      strFileDateFormat As String, _
                                      Optional strExt As String = "log") As String
        ' The name is built as header, then datNowDate formatted with the fixed culture, then
        ' logTextComputerName, which is Nothing and adds nothing, then the extension. Header
        ' "action", format "yyyyMMdd" and extension "csv" give "action", eight digits, and ".csv".
        ' After OnFormClosed clears mLogDateFormat, the current culture is used instead.
        Dim strLogFile As String = strHeader
        strLogFile += datNowDate.ToString(strFileDateFormat, mLogDateFormat)
        strLogFile += logTextComputerName()
        strLogFile += "." & strExt

        Return strLogFile
    End Function

    Protected Function GetLogFullPathFileName(strHeader As String, _
                                              datNowDate As DateTime, _
                                              strFileDateFormat As String, _
                                              Optional strExt As String = "log") As String

        Dim strLogFile As String = GetLogFileName(strHeader, datNowDate, strFileDateFormat, strExt)

        ' Needs AppGlobal.System. logOperateOutput calls this method only after checking that
        ' AppGlobal.System exists.
        Return System.IO.Path.Combine(AppGlobal.System.ErrorLogDirFullPath, strLogFile)
    End Function

    ''' <summary>
    ''' 操作ログをファイルに書き込む
    ''' </summary>
    ''' <param name="usrAccount">ユーザーアカウント</param>
    ''' <param name="strTitle">操作種別</param>
    ''' <param name="strOperate">操作内容</param>
    Protected Function OutputOperateLog(ByRef usrAccount As UserAccount, _
                                        ByRef strTitle As String, _
                                        ByRef strOperate As String) As Task
        ' Same as OutputFormActionLog, but always writes a .log text block, with the header
        ' "oprate".
        Return logOperateOutput("oprate", usrAccount, strTitle, strOperate, "")
    End Function

    ''' <summary>
    ''' エラーが発生したことを知らせる警告ダイアログを表示
    ''' </summary>
    ''' <param name="usrAccount"></param>
    ''' <param name="strMessage">エラーメッセージ</param>
    Protected Sub ShowErrorBox(ByRef usrAccount As UserAccount, ByRef strMessage As String)

        'エラー発生をダイアログに通知
        ShowErrorBox(usrAccount, strMessage, Nothing, Nothing, Nothing)

    End Sub

    ''' <summary>
    ''' エラーが発生したことを知らせる警告ダイアログを表示
    ''' </summary>
    ''' <param name="usrAccount"></param>
    ''' <param name="expError">発生したエラー</param>
    Protected Sub ShowErrorBox(ByRef usrAccount As UserAccount, ByVal expError As Exception)
        ' Goes through the MessageID overload with message ID 0 and an empty first replacement
        ' word, passing the exception along.
        ShowErrorBox(usrAccount,
                     messageId:=CType(0, MessageID),
                     replaceWord1:="",
                     replaceWord2:=Nothing,
                     expError:=expError)
    End Sub

    ''' <summary>
    ''' エラーが発生したことを知らせる警告ダイアログを表示
    ''' </summary>
    ''' <param name="usrAccount"></param>
    ''' <param name="strMessage">エラーメッセージ</param>
    ''' <param name="expError">発生したエラー</param>
    ''' <param name="dbcCommand">実行を試みたSQL文</param>
    Protected Overridable Sub ShowErrorBox(ByRef usrAccount As UserAccount, ByRef strMessage As String, _
                                           ByRef expError As Exception, _
                                           ByRef dbcCommand As DbCommand)

        ' MsgErr must exist. All four message fields are set before Show, so nothing from an
        ' earlier error carries over.
        MsgErr.ActionFormat(expError)
        MsgErr.MessageText = strMessage
        MsgErr.MessageCommand = dbcCommand
        MsgErr.MessageSource = Nothing

        MsgErr.Show(usrAccount)

    End Sub

    ''' <summary>
    ''' エラーが発生したことを知らせる警告ダイアログを表示
    ''' </summary>
    ''' <param name="usrAccount"></param>
    ''' <param name="strMessage">エラーメッセージ</param>
    ''' <param name="expError">発生したエラー</param>
    ''' <param name="strSql">実行を試みたSQL文</param>
    ''' <param name="dbcCommand">実行を試みたSQL文</param>
    Protected Sub ShowErrorBox(ByRef usrAccount As UserAccount, ByRef strMessage As String, _
                               ByVal expError As Exception, _
                               Optional ByRef strSql As String = Nothing, _
                               Optional ByRef dbcCommand As DbCommand = Nothing)

        MsgErr.ActionFormat(expError)
        MsgErr.MessageText = strMessage
        MsgErr.MessageCommand = dbcCommand
        MsgErr.MessageSource = strSql

        MsgErr.Show(usrAccount)

    End Sub

    ''' <summary>
    ''' MessageIDに紐づいたテキストに語句を反映しエラーを表示
    ''' </summary>
    ''' <param name="usrAccount"></param>
    ''' <param name="messageId">メッセージID</param>
    ''' <param name="replaceWord1">フォーマットに反映するエラー語句(省略可)</param>
    ''' <param name="replaceWord2">フォーマットに反映するエラー語句(省略可)</param>
    ''' <param name="expError">発生したエラー(省略可)</param>
    ''' <param name="strSql">実行を試みたSQL文(省略可)</param>
    ''' <param name="dbcCommand">実行を試みたSQL文(省略可)</param>
    ''' <param name="messagePrepend">フォーマットの前に追加するエラー語句(省略可)</param>
    ''' <param name="messageAppend">フォーマットの後に追加するエラー語句(省略可)</param>
    Protected Sub ShowErrorBox(usrAccount As UserAccount,
        messageId As MessageID,
        Optional replaceWord1 As String = Nothing,
        Optional replaceWord2 As String = Nothing,
        Optional expError As Exception = Nothing,
        Optional strSql As String = Nothing,
        Optional dbcCommand As DbCommand = Nothing,
        Optional messagePrepend As String = Nothing,
        Optional messageAppend As String = Nothing)

        ' getFromID may return Nothing. The ?. operator then leaves messageText as Nothing instead
        ' of throwing. BuildDisplayText combines the two replacement words with the optional
        ' prepend and append text.
        Dim msgValue As MessageValue = Msg.getFromID(messageId)
        Dim messageText As String = msgValue?.BuildDisplayText({replaceWord1, replaceWord2}, messagePrepend, messageAppend)

        Me.ShowErrorBox(usrAccount, messageText, expError, strSql, dbcCommand)

    End Sub


    ''' <summary>
    ''' 知らせたいことを警告ダイアログに表示
    ''' </summary>
    ''' <param name="frmOwner"></param>
    ''' <param name="strMessage">伝えたいメッセージ</param>
    ''' <param name="strTitle"></param>
    Protected Overridable Sub ShowInformationBox(ByVal frmOwner As System.Windows.Forms.Form, _
                                             ByRef strMessage As String, _
                                             Optional ByRef strTitle As String = Nothing)
        ' Each call builds its own MessageDialog, shows the message, then closes and disposes the
        ' dialog, so no dialog state survives between calls.
        Dim msgBox As New MessageDialog()
        msgBox.ShowInformation(frmOwner, strMessage, strTitle)

        msgBox.Close()
        If msgBox.IsDisposed = False Then
            msgBox.Dispose()
        End If
        msgBox = Nothing

    End Sub
    ''' <summary>
    ''' MessageIDに紐づいたテキストに語句を反映し表示
    ''' </summary>
    ''' <param name="messageId">MessageID</param>
    ''' <param name="replaceWord1">MessageGuide内のテキストの"{if1}"を置換する語。省略可</param>
    ''' <param name="replaceWord2">以下省略</param>
    ''' <param name="replaceWord3"></param>
    ''' <param name="addMessageAfter"></param>
    ''' <param name="messageTitle"></param>
    ''' <param name="bolNoFocus"></param>
    Protected Sub ShowInformationBox(messageId As MessageID, Optional replaceWord1 As String = "",
        Optional replaceWord2 As String = "",
        Optional replaceWord3 As String = "",
        Optional addMessageAfter As String = "",
        Optional messageTitle As String = "",
        Optional bolNoFocus As Boolean = False)
        ' Passes empty text before and the given text after the MessageID text. Msg must already
        ' exist, which means FormBasis_Load has run.
        Msg.Show(Me, "", addMessageAfter, messageId, replaceWord1, replaceWord2, replaceWord3, messageTitle, bolNoFocus)
    End Sub


    ''' <summary>
    '''確認したいことを質問ダイアログに表示
    ''' </summary>
    ''' <param name="frmOwner"></param>
    ''' <param name="strMessage">伝えたいメッセージ</param>
    ''' <param name="bolFocusOK">フォーカスを設定・質問にOKが渡された時に true</param>
    ''' <returns>Yes ならば true</returns>
    Protected Overridable Function ShowQuestionBox(ByVal frmOwner As System.Windows.Forms.Form, _
                                             ByRef strMessage As String, ByRef bolFocusOK As Boolean) As Boolean
        Dim rst As Boolean
        Dim msgBox As New MessageDialog()
        ' Returns the dialog's answer. The dialog is closed and disposed after the answer is read,
        ' as in the other ShowQuestionBox overloads.
        rst = msgBox.ShowQuestion(frmOwner, strMessage, bolFocusOK)

        msgBox.Close()
        If msgBox.IsDisposed = False Then
            msgBox.Dispose()
        End If
        msgBox = Nothing

        Return rst

    End Function

    ''' <summary>
    '''確認したいことを質問ダイアログに表示
    ''' </summary>
    ''' <param name="frmOwner"></param>
    ''' <param name="strMessage">伝えたいメッセージ</param>
    ''' <param name="strDetails">詳細メッセージ</param>
    ''' <param name="bolFocusOK">フォーカスを設定・質問にOKが渡された時に true</param>
    ''' <returns>Yes ならば true</returns>
    Protected Overridable Function ShowQuestionBox(ByVal frmOwner As System.Windows.Forms.Form, _
                                             ByRef strMessage As String, ByRef bolFocusOK As Boolean, _
                                             ByRef strDetails As String) As Boolean
        Dim rst As Boolean
        Dim msgBox As New MessageDialog()
        rst = msgBox.ShowQuestion(frmOwner, strMessage, bolFocusOK, strDetails)

        msgBox.Close()
        If msgBox.IsDisposed = False Then
            msgBox.Dispose()
        End If
        msgBox = Nothing

        Return rst

    End Function
    ''' <summary>
    '''確認したいことを質問ダイアログに表示
    ''' </summary>
    ''' <param name="frmOwner"></param>
    ''' <param name="strMessage">伝えたいメッセージ</param>
    ''' <param name="bolFocusOK">フォーカスを設定・質問にOKが渡された時に true</param>
    ''' <param name="icoKind">表示するアイコンの種類を指定</param>
    ''' <returns>Yes ならば true</returns>
    Protected Overridable Function ShowQuestionBox(ByVal frmOwner As System.Windows.Forms.Form, _
                                             ByRef strMessage As String, _
                                             ByRef bolFocusOK As Boolean, _
                                                  ByVal icoKind As MessageIconKind) As Boolean
        Dim rst As Boolean
        Dim msgBox As New MessageDialog()
        rst = msgBox.ShowQuestion(frmOwner, strMessage, bolFocusOK, icoKind)

        msgBox.Close()
        If msgBox.IsDisposed = False Then
            msgBox.Dispose()
        End If
        msgBox = Nothing

        Return rst

    End Function
    ''' <summary>
    '''確認したいことを質問ダイアログに表示
    ''' </summary>
    ''' <param name="frmOwner"></param>
    ''' <param name="strMessage">伝えたいメッセージ</param>
    ''' <param name="bolFocusOK">フォーカスを設定・質問にOKが渡された時に true</param>
    ''' <param name="bolNonFocus">フォーカスを常に解除</param>
    ''' <returns>Yes ならば true</returns>
    Protected Overridable Function ShowQuestionBox(ByVal frmOwner As System.Windows.Forms.Form, _
                                             ByRef strMessage As String, ByRef bolFocusOK As Boolean, ByVal bolNonFocus As Boolean) As Boolean
        Dim rst As Boolean
        Dim msgBox As New MessageDialog()
        rst = msgBox.ShowQuestion(frmOwner, strMessage, bolFocusOK, bolNonFocus)

        msgBox.Close()
        If msgBox.IsDisposed = False Then
            msgBox.Dispose()
        End If
        msgBox = Nothing

        Return rst

    End Function
    ''' <summary>
    ''' 確認したいことを質問ダイアログに表示
    ''' </summary>
    ''' <param name="frmOwner">オーナーのフォーム</param>
    ''' <param name="strMessage">メッセージ</param>
    ''' <param name="bolFocusOK">フォーカスを設定・質問にOKが渡された時に true</param>
    ''' <param name="icoKind">表示するアイコンの種類</param>
    ''' <param name="bolNonFocus">フォーカスを常に解除</param>
    ''' <returns></returns>
    Protected Overridable Function ShowQuestionBox(
                                                  ByVal frmOwner As System.Windows.Forms.Form,
                                                  ByRef strMessage As String,
                                                  ByRef bolFocusOK As Boolean,
                                                  ByVal icoKind As MessageIconKind,
                                                  ByVal bolNonFocus As Boolean
                                              ) As Boolean
        Dim rst As Boolean
        Dim msgBox As New MessageDialog()
        rst = msgBox.ShowQuestion(frmOwner, strMessage, bolFocusOK, icoKind, bolNonFocus)

        msgBox.Close()
        If msgBox.IsDisposed = False Then
            msgBox.Dispose()
        End If
        msgBox = Nothing

        Return rst
    End Function
    ''' <summary>
    ''' MessageIDに紐づいたテキストに語句を反映し質問を表示
    ''' </summary>
    ''' <param name="messageID">テキストに反映するMessageID</param>
    ''' <param name="replaceValue1">メッセージガイド内"{if1}"を置換する文字(省略可)</param>
    ''' <param name="replaceValue2">メッセージガイド内"{if2}"を置換する文字(省略可)</param>
    ''' <param name="replaceValue3">メッセージガイド内"{if3}"を置換する文字(省略可)</param>
    ''' <param name="addMessageBefore"></param>
    ''' <param name="messageTitle"></param>
    ''' <param name="bolNoFocus"></param>
    ''' <returns></returns>
    Protected Function ShowQuestionBox(messageID As MessageID, Optional replaceValue1 As String = "",
        Optional replaceValue2 As String = "",
        Optional replaceValue3 As String = "",
        Optional addMessageBefore As String = "",
        Optional messageTitle As String = "",
        Optional bolNoFocus As Boolean = False
        ) As Boolean
        ' addMessageBefore goes into the slot before the MessageID text, the opposite slot from
        ' the MessageID ShowInformationBox. Msg.Show's result is returned as the answer.
        Return Msg.Show(Me, addMessageBefore, "", messageID, replaceValue1, replaceValue2, replaceValue3, messageTitle, bolNoFocus)
    End Function


    ' *************************************************************************************************
    '   機能: Public - ラベル印刷処理
    ' *************************************************************************************************
    ''' <summary>
    ''' ラベル印刷
    ''' </summary>
    ''' <param name="strHomeCode">世帯コード(nullもしくは世帯情報が0件の時0)</param>
    ''' <param name="bolNotAction">印刷処理をしない場合の初期値(protected)</param>
    ''' <param name="bolAskPrint">印刷を確認する場合:True(protected)</param>
    ''' <param name="wHomeData">世帯情報(protected)</param>
    Protected Overridable Function ActionPrintHomeAddressLabel(ByRef strHomeCode As String, ByRef bolNotAction As Boolean, ByRef bolAskPrint As Boolean, ByRef wHomeData() As String) As Boolean
        ' Returns False unless a derived form overrides it.
        Return False
    End Function

    ''' <summary>
    ''' 単独ラベル印刷(プロトタイプ)
    ''' </summary>
    ''' <param name="wAddressData"></param>
    Protected Overridable Function ActionPrintAddressLabel(ByRef wAddressData() As String) As Boolean
        Return False
    End Function

    ''' <summary>
    ''' メインが停止中に発生するエラーかどうかを判定
    ''' </summary>
    ''' <param name="intErrorIndex">発生したエラーのインデックス</param>
    ''' <returns></returns>
    Protected Function SwitchAliveDatabase(ByRef intErrorIndex As Integer) As DialogResult
        ' Applies only to the double-database kind MdbJetDouble. Any other kind, or no database,
        ' gives Cancel. intErrorIndex 0 means the main database failed, and 1 means the sub
        ' database failed.
        If AppGlobal.DB Is Nothing Then
            Return DialogResult.Cancel
        End If

        'サーバー切替が行われる可能性のあるバージョンか判定
        If AppGlobal.DB.Kind <> DatabaseKind.MdbJetDouble Then
            Return DialogResult.Cancel
        End If

        'エラーが発生したサーバーが現在接続中であるか
        Select Case intErrorIndex
            ' If the failing database is the one already marked as the only live one, there is
            ' nothing to switch to, and Abort is returned.
            Case 0
                If AppGlobal.DB.OperateState = DatabaseOperateState.AliveMain Then
                    'メインで発生したが、現在メイン接続中
                    Return DialogResult.Abort
                End If

            Case 1
                If AppGlobal.DB.OperateState = DatabaseOperateState.AliveSub Then
                    'サブで発生したが、現在サブ接続中
                    Return DialogResult.Abort
                End If

            Case Else
                'それ以外の値なら処理なし
                Return DialogResult.Cancel

        End Select

        '通常処理中であるかを判定
        If AppGlobal.DB.OperateState = DatabaseOperateState.Normal Then
            'エラーが発生したことを知らせ、切り替えること可能か確認
            Dim rst As DialogResult = DialogResult.No

            ' Trace: index 0 in the Normal state asks whether to continue on the sub database. Yes
            ' sets AliveSub and returns Yes; No leaves the state unchanged and returns No. Any
            ' other non-Normal state, such as index 0 while AliveSub, returns Cancel.
            Select Case intErrorIndex
                Case 0
                    If ShowQuestionBox(MessageID.DATAQUSDB片肺処理確認,
                                       replaceValue1:="メイン",
                                       replaceValue2:="サブ",
                                       bolNoFocus:=True) Then
                        rst = DialogResult.Yes
                        AppGlobal.DB.OperateState = DatabaseOperateState.AliveSub
                    End If

                Case 1
                    If ShowQuestionBox(MessageID.DATAQUSDB片肺処理確認,
                                       replaceValue1:="サブ",
                                       replaceValue2:="メイン",
                                       bolNoFocus:=True) Then
                        rst = DialogResult.Yes
                        AppGlobal.DB.OperateState = DatabaseOperateState.AliveMain
                    End If

            End Select


            Return rst
        Else
            Return DialogResult.Cancel

        End If


    End Function

    ''' <summary>
    ''' Returns a new array on each call, in the order 在宅郵便 then 特例郵便.
    ''' </summary>
    Protected Function GetCodeVoteReasonPost() As String()
        '----------------------------------------------------------
        '   投票事由のコード値取得
        '----------------------------------------------------------

        '在宅郵便, 特例郵便 ※コード値
        Return New String() {投票事由_在宅郵便, 投票事由_特例郵便}

    End Function

    ''' <summary>
    ''' Each header pair is written as CRLF, name, tab, value. LogHeaderDataToCsv later splits on
    ''' exactly these separators.
    ''' </summary>
    Private Sub logOperateOutput_AppendHeaderValue(logdata As System.Text.StringBuilder, name As String, value As String)
        logdata.Append(vbCrLf + name + vbTab + value)
    End Sub
    Private Sub LogHeaderDataToCsv(pLogData As System.Text.StringBuilder, pSeparator As String, pItemName As System.Text.StringBuilder, pItemValue As System.Text.StringBuilder)
        ' Every non-empty line must contain a tab. The method is called only in CSV mode, where
        ' the builder starts empty, so the first piece after splitting is empty and is skipped.
        ' With separator "," the names become 操作種別,操作日時,操作ユーザー and the values become the three
        ' matching fields.
        Dim lines As String() = pLogData.Replace(vbCrLf, vbCr).ToString().Split(CChar(Chr(13)))
        Dim AddSep As String = ""
        For Each line As String In lines
            If String.IsNullOrEmpty(line) = False Then
                Dim ls As String() = line.Split(CChar(Chr(9)))
                pItemName.Append(AddSep + ls(0))
                pItemValue.Append(AddSep + ls(1))
                AddSep = pSeparator
            End If
        Next
    End Sub
    Private Sub LogBodyDataToCsv(pLogData As String, pSeparator As String, pItemName As System.Text.StringBuilder, ByRef pItemValue As System.Text.StringBuilder)
        ' Each line is a group name followed by tab-separated items of the form 【name】value. The
        ' column name is the group name plus the bracketed part, and the value is the rest.
        ' "画面<tab>【A】x<tab>【B】y" adds the names 画面【A】 and 画面【B】 with the values x and y. An item
        ' without 】 gets an empty bracketed part and keeps its whole text as the value.
        Dim lines As String() = pLogData.Replace(vbCrLf, vbCr).Split(CChar(Chr(13)))
        Dim AddSep As String = ""
        For Each line As String In lines
            If String.IsNullOrEmpty(line) = False Then
                Dim ls As String() = line.Split(CChar(Chr(9)))
                For i As Integer = 1 To ls.Length - 1
                    Dim p As Integer = ls(i).IndexOf("】")
                    Dim n As String = ls(i).Substring(0, p + 1)
                    Dim v As String = ls(i).Substring(p + 1)
                    ' Whether a separator is added depends on whether the name builder already
                    ' holds text. Body columns therefore follow the header columns with a
                    ' separator, and start without one if the header was empty.
                    If pItemName.Length > 0 Then AddSep = pSeparator
                    pItemName.Append(AddSep + ls(0) + n)
                    pItemValue.Append(AddSep + v)
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' The list is created on first use. Entries with the same file name are later written together
    ''' by WriteSavedLogs.
    ''' </summary>
    Private Sub logSaveText(ByRef strFileName As String, ByRef strLogData As String)
        If mLogSave Is Nothing Then
            mLogSave = New List(Of String())
        End If
        mLogSave.Add({strFileName, strLogData})

    End Sub

    Private Function logTextComputerName() As String
        Dim strName As String

        strName = Nothing
        Return strName
    End Function

    ''' <summary>
    ''' Falls back to "(未設定)" when there is no account or its UserID is empty, so the header line
    ''' always has a value.
    ''' </summary>
    Private Function logTextUserName(ByRef usrAccount As UserAccount) As String
        ' *************************************************************************************************
        '   機能: ログファイルのユーザー名(部分)を取得
        ' *************************************************************************************************
        Dim strName As String

        strName = Nothing
        If usrAccount Is Nothing = False Then
            strName = usrAccount.UserID
        End If

        If String.IsNullOrEmpty(strName) Then
            strName = "(未設定)"
        End If

        Return strName

    End Function

    ''' <summary>
    ''' ログファイルに書き込み
    ''' </summary>
    ''' <param name="strFileName">出力するファイル名</param>
    ''' <param name="strLogData">出力する文字列</param>
    ''' <returns></returns>
    Private Function logWriteText(strFileName As String, strLogData As String) As Task(Of Boolean)

        Return logWriteText(strFileName, {strLogData})

    End Function


    ''' <summary>
    ''' Replaces the characters from intIndexS to intIndexE of strFormat with intValue, left-padded
    ''' with zeros to that width. PadLeft never truncates, so 2000 in a two-character run stays
    ''' 2000. A negative intIndexS returns the format unchanged.
    ''' </summary>
    Private Function replaceForGetDateIntJP(ByRef intValue As Integer, ByRef strFormat As String, _
                                            ByRef intIndexS As Integer, ByRef intIndexE As Integer) As String

        Dim strValue As String
        Dim intLength As Integer

        If intIndexS < 0 Then
            'エラー値
            Return strFormat
        End If

        '文字列化
        strValue = intValue.ToString

        '置換する桁数
        intLength = intIndexE - intIndexS + 1

        '足りない部分を0埋め
        If intLength > 0 Then
            strValue = strValue.PadLeft(intLength, "0"c)
        End If

        '前半
        If intIndexS > 0 Then
            strValue = strFormat.Substring(0, intIndexS) & strValue
        End If

        '文字列中に日付表現以外の文字列が存在
        If intIndexE < strFormat.Length - 1 Then
            ' Keeps the text after the run. For "gy年M月d日" with run 0..1, "年M月d日" is appended after
            ' the year.
            strValue += strFormat.Substring(intIndexE + 1, strFormat.Length - 1 - intIndexE)
        End If

        Return strValue

    End Function

    ''' <summary>
    ''' BA7N接続確認
    ''' </summary>
    Public Function CheckBA7NConnection(ByVal Lblico As Label) As Boolean

        Dim bolConnected As Boolean = False


        Return bolConnected


    End Function

    ''' <summary>
    ''' 発見クンの起動可能チェック
    ''' </summary>
    ''' <param name="LblIcoHakknekun">BA7_ICO</param>
    ''' <returns>起動可能：True、起動不可：False</returns>
    Public Function CheckHakkenConnection(ByVal LblIcoHakknekun As Label) As Boolean

        Return False

    End Function
    Public Function CheckBA7NTEST() As Boolean


        Dim bolConnected As Boolean = False


        Return bolConnected


    End Function

    ''' <summary>
    ''' Records the commit or rollback result for database index pDbIx in the operation log. A
    ''' failure is shown, with the operation log's last SQL, rather than thrown.
    ''' </summary>
    Protected Sub SaveLogOnTran(pDbIx As Integer, pResult As Boolean)
        '----------------------------------------------------------
        '   トランザクションコミット・ロールバック時の操作ログ出力
        '----------------------------------------------------------
        Try
            AppGlobal.OpeLog.AddLogOnTran(pDbIx, Nothing, Nothing, pResult)
        Catch ex As Exception
            ShowErrorBox(AppGlobal.User,
                         messageId:=MessageID.DATAINF項目処理名中エラー,
                         replaceWord1:="操作ログ",
                         replaceWord2:="登録",
                         expError:=ex, strSql:=AppGlobal.OpeLog.SqlError
                         )
        End Try
    End Sub

    '----------------------------------------------------------
    '   操作ログフォーム情報
    '----------------------------------------------------------
    Private mCurrentSave As OperationLog.CurrentInfo
    Private mCurrentOpeSave As OperationLog.CurrentInfo
    '----------------------------------------------------------
    '   操作ログテーブル
    '----------------------------------------------------------
    Private mLstTables As List(Of String) = New List(Of String)
    Private mLogTablesSave As New List(Of String)
    ''' <summary>
    ''' When the field is Nothing, the getter returns a fresh empty list, and items added to that
    ''' list are not kept. The setter ignores its value, so AddLogTables is the way to add table
    ''' names.
    ''' </summary>
    Protected Friend Property LogTables As List(Of String)
        Get
            If mLstTables Is Nothing Then Return New List(Of String)
            Return mLstTables
        End Get
        Set(value As List(Of String))
        End Set
    End Property
    Protected Friend Sub AddLogTables(pTableName As String)
        If mLstTables Is Nothing Then mLstTables = New List(Of String)
        mLstTables.Add(pTableName)
    End Sub
    ''' <summary>
    ''' Raised from MyBase.OnFormClosed, after OnFormClosed has written any queued logs. When
    ''' mCurrentSave holds a form ID, the saved form info, table list and enabled flag are copied
    ''' back into AppGlobal.OpeLog. The enabled flag is the value FormBasis_Load saved before
    ''' turning the log off.
    ''' </summary>
    Private Sub FormBasis_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        '別画面へ移動した場合、操作ログフォーム情報をセーブしておく
        If mCurrentSave._FormID <> "" Then
            AppGlobal.OpeLog.mCurrentInfo = mCurrentSave
            AppGlobal.OpeLog.mCurrentInfoOpe = mCurrentOpeSave
            AppGlobal.OpeLog.mCurrentTables.Clear()
            AppGlobal.OpeLog.mCurrentTables.AddRange(mLogTablesSave)
            AppGlobal.OpeLog.Enabled = mOpeLogEnabled
        End If

        'Msgに関連付けてあるコントロールがクリアされないよう
        Msg.Dispose()
    End Sub
    Private mCtrlExceptOpeLog As List(Of System.Windows.Forms.Control)
    Protected Sub AddCtrlExceptOpeLog(pCtrl As System.Windows.Forms.Control)
        'ログ出力の対象に含まないコントロールを追加
        If mCtrlExceptOpeLog Is Nothing Then mCtrlExceptOpeLog = New List(Of System.Windows.Forms.Control)
        mCtrlExceptOpeLog.Add(pCtrl)
    End Sub
    ''' <summary>
    ''' Friend, so that operation-log code elsewhere in the assembly can skip controls registered
    ''' through AddCtrlExceptOpeLog. With no registrations it returns False without creating the
    ''' list.
    ''' </summary>
    Friend Function IsCtrlExceptOpeLog(pCtrl As System.Windows.Forms.Control) As Boolean
        'ログ出力の対象に含まないコントロールか
        Return mCtrlExceptOpeLog Is Nothing = False AndAlso mCtrlExceptOpeLog.Contains(pCtrl)
    End Function
    ''' <summary>
    ''' Only direct children of pParentCtrl are checked. The query runs again each time it is
    ''' enumerated, so it reflects the checked state at that moment.
    ''' </summary>
    Protected Function GetSelectedControls(pParentCtrl As Control) As IEnumerable(Of Control)
        '選択されているラジオボタンコントロール
        Return From ctrl As Control In pParentCtrl.Controls _
               Where TypeOf (ctrl) Is RadioButton AndAlso CType(ctrl, RadioButton).Checked
    End Function
    Protected Sub addOpeLog(pItem As String, pValue As String, Optional pEtc As String = "")
        'オペレーションログを追加
        Dim opeLogInfo As OpeLogInfo
        ' Builds a one-item entry carrying pEtc and passes it, together with this form, to
        ' AppGlobal.OpeLog.AddLog_Operate. The second overload sets Etc on an entry the caller
        ' built instead.
        opeLogInfo = New OpeLogInfo(False, "", False, pEtc, False)

        'アイテム値を設定
        opeLogInfo.AddItemValue(pItem, pValue, False)
        '操作ログを追加
        AppGlobal.OpeLog.AddLog_Operate("", "", Me, opeLogInfo)
    End Sub
    Protected Sub addOpeLog(pOpeLogInfo As OpeLogInfo, Optional pEtc As String = "")
        'オペレーションログを追加
        pOpeLogInfo.Etc = pEtc
        '操作ログを追加
        AppGlobal.OpeLog.AddLog_Operate("", "", Me, pOpeLogInfo)
    End Sub
    ''' <summary>
    ''' Records an update SQL with its affected-row count. pTable goes into the same constructor
    ''' slot that addOpeLog uses for pEtc, and the result is whatever AddLog_Update returns.
    ''' </summary>
    Protected Function addOpeLog_Update(pSql As String, pCount As Integer, Optional pTable As String = "", Optional pCommand As DbCommand = Nothing) As Boolean
        Dim opeLogInfo As OpeLogInfo

        opeLogInfo = New OpeLogInfo(False, "", False, pTable, False)
        '更新件数を設定
        opeLogInfo.Count = pCount

        'SQLを出力
        Return AppGlobal.OpeLog.AddLog_Update(pSql, pCommand, -1, opeLogInfo)
    End Function
    Private mOpeLogEnabled As Boolean

    Protected Overridable Sub BasisHelpButtonClicked(sender As Object, e As System.ComponentModel.CancelEventArgs)


    End Sub

    ''' <summary>
    ''' Async Sub. Msg exists as soon as this handler starts, but control returns to OnLoad at the
    ''' Await, so MsgInitializeTask may still be running while the form is shown. The operation-log
    ''' registration below runs only after that task completes.
    ''' </summary>
    Private Async Sub FormBasis_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Msg = New MessageSetting
        If MsgInitializeTask Is Nothing Then MsgInitializeTask = Msg.CreateData
        Await MsgInitializeTask

        If AppGlobal.OpeLog Is Nothing = False Then
            '操作ログの有効状態を退避し、画面表示中は無効にしてフォーム情報を登録
            mOpeLogEnabled = AppGlobal.OpeLog.Enabled
            ' The enabled flag is saved and the log is switched off while the form is shown.
            ' FormBasis_FormClosed writes the saved flag back, subject to its form-ID check.
            AppGlobal.OpeLog.Enabled = False
            AppGlobal.OpeLog.SetFormInfo(Me)
        End If

    End Sub

    ''' <summary>
    '''  フォームクローズ時に呼ばれる（表示切り替えであったりしても呼ばれる）
    ''' </summary>
    ''' <param name="e"></param>
    Protected Overrides Async Sub OnFormClosed(e As FormClosedEventArgs)
        ' Queued log text is written before MyBase.OnFormClosed, so FormClosed handlers, including
        ' FormBasis_FormClosed, run only after that write. As an Async Sub, the method returns to
        ' its caller at the Await and resumes later.
        If mLogSave Is Nothing = False Then
            Await WriteSavedLogs()
        End If
        mLogDateFormat = Nothing
        MyBase.OnFormClosed(e)

        If Me.IsDisposed = False Then
            ' The form disposes itself after the base close processing, so callers must not use it
            ' once it has closed.
            Me.Dispose()
        End If

    End Sub

    Private Async Function WriteSavedLogs() As Task
        ' Entries are grouped by file name, so each file is opened once and its texts are written
        ' in queue order. Different files are written concurrently. The list is cleared and
        ' released after all writes finish, whatever each one returned.
        Dim logs = mLogSave.GroupBy(Function(log) log(0))

        Await Task.WhenAll(logs.Select(Function(group) logWriteText(group.Key, group.Select(Function(log) log(1)))))

        mLogSave.Clear()
        mLogSave = Nothing

    End Function

    Protected Async Function OutputLog(ByVal strHeader As String,
                                       ByVal datNowDate As DateTime,
                                       ByVal strFileDateFormat As String,
                                       ByVal strOutputText As String,
                                       Optional ByVal strExt As String = "log"
                                       ) As Task

        ' When logWriteText reports failure (settings missing, directory unavailable, or file held
        ' open elsewhere), the text is queued with logSaveText for a retry in OnFormClosed.
        Dim strLogFile As String = GetLogFileName(strHeader, datNowDate, strFileDateFormat, strExt)
        Dim ret = Await logWriteText(strLogFile, strOutputText)

        If ret = False Then
            logSaveText(strLogFile, strOutputText)
        End If

    End Function

    Private Async Function logOperateOutput(strHeader As String, usrAccount As UserAccount, strTitle As String, strOperate As String, Optional strFormat As String = "") As Task

        Dim datNowDate As DateTime = DateTime.Now
        ' A non-empty strFormat is the CSV separator and selects the .csv extension. The file date
        ' is the day only, so each header gets one file per day.
        Dim strExt = IIf(strFormat = "", "log", "csv").ToString
        Dim strFileDateFormat = "yyyyMMdd"

        Dim strOutputText As System.Text.StringBuilder
        '----------------------------------------------------------
        '   ログテキストのヘッダー部分を構成
        '----------------------------------------------------------
        strOutputText = New System.Text.StringBuilder(IIf(strFormat = "", "----------------------------------------", "").ToString)
        ' Text mode starts with a line of dashes that divides entries. CSV mode starts empty, so
        ' the header lines alone can be split into columns.
        logOperateOutput_AppendHeaderValue(strOutputText, "操作種別", strTitle)
        logOperateOutput_AppendHeaderValue(strOutputText, "操作日時", datNowDate.ToString("yyyy/MM/dd HH:mm:ss"))
        logOperateOutput_AppendHeaderValue(strOutputText, "操作ユーザー", logTextUserName(usrAccount))


        '----------------------------------------------------------
        '   ログテキストの作成
        '----------------------------------------------------------
        If strFormat = "" Then
            '操作内容を追加
            If String.IsNullOrEmpty(strOperate) = False Then
                ' In text mode a blank line separates the header from the operation text.
                strOutputText.Append(vbCrLf + vbCrLf + strOperate)
            End If
            Await OutputLog(strHeader, datNowDate, strFileDateFormat, strOutputText, strExt)

        Else
            'CSV形式に書き込み（strFormat を区切り文字とする）
            Dim strHeaderItemName = New System.Text.StringBuilder()
            Dim strHeaderValue = New System.Text.StringBuilder()
            LogHeaderDataToCsv(strOutputText, strFormat, strHeaderItemName, strHeaderValue)
            LogBodyDataToCsv(strOperate, strFormat, strHeaderItemName, strHeaderValue)

            'ファイルがまだ無い場合（設定情報が未取得の場合を含む）のみ項目名行を書き込む
            If AppGlobal.System Is Nothing OrElse System.IO.File.Exists(GetLogFullPathFileName(strHeader, datNowDate, strFileDateFormat, strExt)) = False Then
                ' The column-name row is written only when the day's file does not exist yet, or
                ' when settings are missing and the path cannot be built; the value row always
                ' follows. OrElse keeps GetLogFullPathFileName from running without settings.
                Await OutputLog(strHeader, datNowDate, strFileDateFormat, strHeaderItemName, strExt)
            End If
            Await OutputLog(strHeader, datNowDate, strFileDateFormat, strHeaderValue, strExt)
        End If

    End Function
    ''' <summary>
    ''' ログをファイルに書き込み
    ''' </summary>
    ''' <param name="strFileName">出力するファイル名</param>
    ''' <param name="strLogData">出力する文字列</param>
    ''' <returns></returns>
    Private Async Function logWriteText(strFileName As String, strLogData As IEnumerable(Of String)) As Task(Of Boolean)

        ' Having nothing to write counts as success. An empty file name, Nothing, or only empty
        ' strings return True, so such calls are never queued for retry.
        If String.IsNullOrEmpty(strFileName) Or (strLogData Is Nothing OrElse strLogData.All(Function(s) String.IsNullOrEmpty(s))) Then
            Return True
        End If

        ' Returning False here makes OutputLog queue the text until OnFormClosed.
        If AppGlobal.System Is Nothing Then
            '設定情報が未取得
            Return False
        End If

        'ディレクトリ確認・作成(保存先ディレクトリがない場合にディレクトリを作成)
        Dim strLogDirectory As String = MessageDialogError.ReadyLogDirectory(AppGlobal.System.ErrorLogDirFullPath)

        '出力先ディレクトリが存在しない
        If strLogDirectory Is Nothing Then
            'ログディレクトリの作成に失敗
            Return False
        End If

        Dim strLogFile As String = System.IO.Path.Combine(strLogDirectory, strFileName)
        Dim logfile As New System.IO.FileInfo(strLogFile)

        Dim streamLog As System.IO.FileStream = Nothing
        Dim writer As System.IO.StreamWriter

        'ファイル出力
        Dim bolNoError As Boolean = True
        Dim ex As Exception

        ' The file is opened for append, with no sharing and with asynchronous I/O. If another
        ' writer has it open, the open throws, the method returns False, and the caller queues the
        ' text.
        Try
            'ログファイルは追記モード・共有なしで開く
            streamLog = New System.IO.FileStream(logfile.FullName, IO.FileMode.Append, IO.FileAccess.Write, IO.FileShare.None, 4096, True)
            'ログの文字コードはUTF-8とする
            writer = New System.IO.StreamWriter(streamLog, System.Text.Encoding.UTF8)

            ' StreamWriter writes the UTF-8 byte-order mark only when the stream starts at
            ' position zero. Only a newly created file gets one; text appended to an existing file
            ' does not.
            Using writer
                ' Empty strings are skipped, and each other text is written on its own line.
                For Each it In strLogData.Where(Function(s) String.IsNullOrEmpty(s) = False)
                    Await writer.WriteLineAsync(it)
                Next
            End Using

        Catch e As Exception
            ex = e
            bolNoError = False

        Finally
            ' Covers the case where the stream was opened but the writer was never created. After
            ' the Using block the stream has already been closed through the writer.
            If streamLog Is Nothing = False Then streamLog.Dispose()
            streamLog = Nothing
            logfile = Nothing

        End Try

        Return bolNoError

    End Function


End Class
End Namespace
