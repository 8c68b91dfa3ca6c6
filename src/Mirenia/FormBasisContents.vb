Imports System.Data.Common

Namespace Mirenia
Partial Public Class FormBasisContents

    ''' <summary>
    ''' Its length is the number of election-ID digits that CheckBarcodeSearch strips from an
    ''' absentee barcode and that getBarcodeText appends, and it is also passed as the number format
    ''' for that ID; the constructor sets it to "00" or "0".
    ''' </summary>
    Public BARCODE_ELECTION_ID_FORMAT As String = String.Empty
    Public VoterDataRow As DataRow = Nothing                                                '[CodeAddition]
    ''' <summary>
    ''' Set by GetMasterDataBarcode from the enabled IRREGULAR row of the barcode master; when true,
    ''' searches also match the whole scanned string against d.[バーコード], and getBarcodeText uses the
    ''' stored barcode column first.
    ''' </summary>
    Public IrregularBarcode As Boolean                                                      '[CodeAddition]
    ''' <summary>
    ''' Minimum scanned length CheckBarcodeSearch accepts after removing start/stop characters;
    ''' GetMasterDataBarcode sets it to the sum of enabled format lengths (e.g.
    ''' "000","000","000","00" gives 11), to the IRREGULAR format length, or to 11 when the master
    ''' is empty or loading fails.
    ''' </summary>
    Public DigitNumBarcode As Integer                                                       '[CodeAddition]

    ''' <summary>
    ''' Mstバーコード項目, Mstバーコード書式 and Mstバーコード項目使用可否 are parallel arrays indexed by master row, in
    ''' [DataI] then [CodeI] order; the length of each format string is the width of that field
    ''' inside the barcode.
    ''' </summary>
    Public Mstバーコード項目() As BarcodeItemKind                                           '[CodeAddition]
    Public Mstバーコード書式() As String                                                    '[CodeAddition]
    ''' <summary>
    ''' True when the master row's 設定順 is not NULL; only these rows consume digits in
    ''' CheckBarcodeSearch and produce digits in getBarcodeText.
    ''' </summary>
    Public Mstバーコード項目使用可否() As Boolean
    ''' <summary>
    ''' Each entry pairs an internal list code (Code) with its fixed-width barcode text (Text), used
    ''' to turn barcode digits into a code when searching and back when printing.
    ''' </summary>
    Public Mstバーコード名簿区分() As CodeItemInteger
    ''' <summary>
    ''' When true and no order exists yet, name and kanji searches first sort by 投票区コード, 簿冊番号, 頁番号
    ''' and 行番号 before the name column.
    ''' </summary>
    Private Const IS_SEARCH_KANA_ORDER_BY_NUMBER As Boolean = True

    ''' <summary>
    ''' Lower and upper bound of a half-open index range: 100 is inside and 500 is outside.
    ''' </summary>
    Private INDEXメッセージ設定使用範囲() As Integer = {100, 500}
    ''' <summary>
    ''' Single indexes outside the range that also need the message box.
    ''' </summary>
    Private INDEXメッセージ設定使用番号() As Integer = {600, 601, 800}

    ''' <summary>
    ''' Separator between list-number parts; GetListNumberText surrounds it with spaces when asked.
    ''' </summary>
    Private Const LIST_NUMBER_CONNECT As Char = "-"c
    Private Const LIST_NUMBER_CONNECT_SPACE As Char = " "c

    ''' <summary>
    ''' True when Index is in [100, 500) or equals one of INDEXメッセージ設定使用番号; for example 499 and 600
    ''' give True, 500 gives False, and the initial Integer.MinValue gives False.
    ''' </summary>
    Protected Overridable ReadOnly Property IsNeedMessageBox() As Boolean
        Get
            If mIndex >= INDEXメッセージ設定使用範囲(0) And mIndex < INDEXメッセージ設定使用範囲(1) Then

                '指定範囲内の場合

                Return True
            Else

                '指定範囲外の場合

                For intCnt As Integer = 0 To INDEXメッセージ設定使用番号.Length - 1 Step 1

                    If mIndex = INDEXメッセージ設定使用番号(intCnt) Then

                        '指定された番号と一致する場合

                        Return True

                    End If

                Next

                '一致する番号がない場合

                Return False

            End If
        End Get
    End Property

    ''' <summary>
    ''' BarcodeCount is read as a Boolean: when set, election IDs use two digits ("00"), otherwise
    ''' one ("0"); with no AppGlobal.System loaded the single-digit format is kept.
    ''' </summary>
    Public Sub New()

        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。

        If AppGlobal.System IsNot Nothing AndAlso AppGlobal.System.BarcodeCount Then
            BARCODE_ELECTION_ID_FORMAT = "00"
        Else
            BARCODE_ELECTION_ID_FORMAT = "0"
        End If

    End Sub

#Region "宣言 [画面呼出]"

    ''' <summary>
    ''' Which acceptance screen a derived form is; getBarcodeText appends the election ID only for
    ''' 不在 and 不在交付 when the system's election-ID mode is ALWAYS.
    ''' </summary>
    Protected Enum AcceptKind As Integer                                                    '[CodeAddition]
        NONE = 0
        期日前 = 1
        期日前再発行
        期日前返票
        期日前入場券返戻
        当日
        当日再発行
        当日返票
        当日入場券返戻
        不在
        不在交付
        不在受理
        不在返票
    End Enum

    ''' <summary>
    ''' Stays NONE unless a derived form assigns it, which means no election ID is ever appended to
    ''' printed barcodes.
    ''' </summary>
    Protected FORM_ACCEPT_KIND As AcceptKind = AcceptKind.NONE

    ''' <summary>印刷する行数</summary>
    Protected Const PRINT_LINE_COUNT As Integer = 7
    ''' <summary>
    ''' Item printed first on each label line, indexed by line number; getPrintLabelLine leaves
    ''' lines beyond its length blank.
    ''' </summary>
    Public Mstラベル出力項目() As LabelItem
    ''' <summary>
    ''' Second item for the same line, appended after a space; it must have at least as many entries
    ''' as Mstラベル出力項目, because getPrintLabelLine indexes both arrays by the same line number.
    ''' </summary>
    Public Mstラベル出力項目追記() As LabelItem                                             '[CodeAddition]
    ''' <summary>
    ''' Code/text pairs for sex; a sex label prints only when the voter's code is found here.
    ''' </summary>
    Public Mst性別() As CodeItemInteger                                                 '[CodeAddition]
    ''' <summary>
    ''' Date printed for the 発行日付 label item.
    ''' </summary>
    Public NowDateTime As Date                                                              '[CodeAddition]

#End Region

#Region "プロパティ"

    ''' <summary>
    ''' Screen number used by IsNeedMessageBox and passed to the person-lock calls; Integer.MinValue
    ''' until the Index property is set.
    ''' </summary>
    Private mIndex As Integer = Integer.MinValue
    Private mIsMessageCreated As Boolean = False
    Private mIsMessageDispose As Boolean = True

#Region "IS"

    ''' <summary>
    ''' Screen number of this form; it keys both the message-box rule and the person locks taken and
    ''' released for this screen.
    ''' </summary>
    Public Property Index() As Integer
        Get
            Return mIndex
        End Get
        Set(ByVal value As Integer)
            Me.mIndex = value
        End Set
    End Property

    Public ReadOnly Property IsMessageCreated() As Boolean
        Get
            Return mIsMessageCreated
        End Get
    End Property

    Public WriteOnly Property IsMessageDispose() As Boolean
        Set(ByVal value As Boolean)
            mIsMessageDispose = value
        End Set
    End Property

#End Region

#End Region

    ''' <summary>
    ''' このウィンドウが閉じられた時に実行されます
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub OnClosed(ByVal e As System.EventArgs)
        MyBase.OnClosed(e)
    End Sub

    ''' <summary>
    ''' Formがロードされた時に発生します
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)
        If Me.Owner IsNot Nothing Then
            If Me.Owner.Equals(AppGlobal.BackRef) Then
            End If
        End If
    End Sub

    ''' <summary>
    ''' 初めて表示されるときに発生します
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub OnShown(ByVal e As System.EventArgs)
        ' Centering is done after the form is shown, and only when it has an owner and was asked
        ' to start centered on its parent.
        MyBase.OnShown(e)
        If Me.Owner IsNot Nothing Then
            If Me.StartPosition = Windows.Forms.FormStartPosition.CenterParent Then
                Me.CenterToParent()
            End If
        End If
    End Sub

#Region "画面制御 Kind[DoOut]"

    ''' <summary>
    ''' Set by FlipOut before Close, so it is already true while the form's closing code runs and
    ''' tells that path apart from an ordinary close.
    ''' </summary>
    Protected _isOnFlipOut As Boolean = False

    Public Sub FlipOut()

        _isOnFlipOut = True
        Me.Close()

    End Sub

#End Region

    ''' <summary>
    ''' Appends to strNowOrder each term of strAddOrder whose column is not already in it. Both work
    ''' lists are split from strAddOrder: strNowList keeps the terms as written, strAddList gets an
    ''' upper-cased copy without ASC/DESC for comparison. Example: now "d.[カナ氏名]ASC", add
    ''' "d.[カナ氏名]DESC,d.[生年月日]ASC" gives "d.[カナ氏名]ASC,d.[生年月日]ASC". An empty add returns now
    ''' unchanged, and an empty now returns add unchanged.
    ''' </summary>
    Protected Function AddSqlOrderString(ByRef strNowOrder As String, ByRef strAddOrder As String) As String '[CodeAddition]

        Dim strNowList() As String
        Dim strAddList() As String
        Dim intCntNow As Integer
        Dim intCntAdd As Integer
        Dim strText As String
        Dim strCode As String

        If String.IsNullOrEmpty(strAddOrder) Then

            Return strNowOrder

        End If

        If String.IsNullOrEmpty(strNowOrder) Then

            Return strAddOrder

        End If

        strNowList = strAddOrder.Split(",")
        strAddList = strAddOrder.Split(",")

        For intCntNow = 0 To strNowList.Length - 1 Step 1

            ' Upper-case first so that lower-case "asc"/"desc" are also removed by the
            ' replacements below.
            strAddList(intCntNow) = strAddList(intCntNow).ToUpper

            strAddList(intCntNow) = strAddList(intCntNow).Replace("]ASC", "]")
            strAddList(intCntNow) = strAddList(intCntNow).Replace(" ASC", String.Empty)
            strAddList(intCntNow) = strAddList(intCntNow).Replace("]DESC", "]")
            strAddList(intCntNow) = strAddList(intCntNow).Replace(" DESC", String.Empty)
            strAddList(intCntNow) = strAddList(intCntNow).Trim

        Next

        ' The existing order is upper-cased once; IndexOf then does a plain substring test, so a
        ' column also counts as present when its name appears inside a longer term.
        strText = strNowOrder.ToUpper
        strCode = String.Empty

        For intCntAdd = 0 To strNowList.Length - 1 Step 1

            If strText.IndexOf(strAddList(intCntAdd)) < 0 Then

                If strCode.Length > 0 Then

                    strCode = strCode & "," & strNowList(intCntAdd)

                Else

                    strCode = strNowList(intCntAdd)

                End If

            End If

        Next

        If strCode.Length > 0 Then

            Return strNowOrder & "," & strCode

        Else

            Return strNowOrder

        End If

    End Function

    ''' <summary>
    ''' Searches without an election ID; the value it returns through intElectionID is discarded.
    ''' </summary>
    Protected Function CheckBarcodeSearch(ByRef txtBarcode As ControlBasisTextbox, ByRef strSqlWhere As String, _
                                           ByRef strSqlOrder As String) As Boolean   '[CodeAddition]
        Return CheckBarcodeSearch(txtBarcode, strSqlWhere, strSqlOrder, Integer.MinValue)
    End Function
    ''' <summary>
    ''' Treats the scan as a non-absentee barcode, so no election-ID digits are expected.
    ''' </summary>
    Protected Function CheckBarcodeSearch(ByRef txtBarcode As ControlBasisTextbox, ByRef strSqlWhere As String, _
                                           ByRef strSqlOrder As String, ByRef intElectionID As Integer) As Boolean   '[CodeAddition]
        Return CheckBarcodeSearch(txtBarcode, False, strSqlWhere, strSqlOrder, intElectionID)
    End Function
    ''' <summary>
    ''' Turns a scanned barcode into a WHERE clause over the ledger alias d. Steps: trim and narrow
    ''' the text, strip configured start/stop characters, require DigitNumBarcode characters,
    ''' optionally split trailing election-ID digits, cut each enabled field by its format width and
    ''' add a condition for it through GetNumberSearchSql, then OR in the IRREGULAR whole-string
    ''' match. On False, strSqlWhere and strSqlOrder are left as the caller passed them.
    ''' </summary>
    Protected Function CheckBarcodeSearch(ByRef txtBarcode As ControlBasisTextbox, ByRef bolAbsence As Boolean, _
                                          ByRef strSqlWhere As String, ByRef strSqlOrder As String, ByRef intElectionID As Integer) As Boolean   '[CodeAddition]

        Dim strBarcode As String

        strBarcode = txtBarcode.Text.Trim

        ' Full-width digits and letters from keyboard-wedge input become half-width, so they
        ' compare equal to the configured characters and parse as numbers.
        strBarcode = StrConv(strBarcode, VbStrConv.Narrow)

        ' Start/stop characters are removed only when every configured marker is present; if only
        ' one side matches, the text is kept whole. Example with start "A" and stop "B": "A123B"
        ' becomes "123", while "A123" stays "A123".
        If AppGlobal.System.BarcodeCharBefore.Length > 0 Or AppGlobal.System.BarcodeCharAfter.Length > 0 Then

            Dim valueBefore As String = AppGlobal.System.BarcodeCharBefore
            Dim valueAfter As String = AppGlobal.System.BarcodeCharAfter
            Dim lenBefore As Integer = valueBefore.Length
            Dim lenAfter As Integer = valueAfter.Length

            ' Text shorter than both markers together is left untouched, so the Substring calls
            ' below cannot go out of range.
            If strBarcode.Length >= (lenBefore + lenAfter) Then

                If lenBefore > 0 And lenAfter > 0 Then
                    If strBarcode.Substring(0, lenBefore).Equals(valueBefore) Then
                        If strBarcode.Substring(strBarcode.Length - lenAfter, lenAfter).Equals(valueAfter) Then
                            strBarcode = strBarcode.Substring(lenBefore, strBarcode.Length - (lenBefore + lenAfter))
                        End If
                    End If
                End If

                If lenBefore > 0 And lenAfter = 0 Then
                    If strBarcode.Substring(0, lenBefore).Equals(valueBefore) Then
                        strBarcode = strBarcode.Substring(lenBefore, strBarcode.Length - lenBefore)
                    End If
                End If

                If lenBefore = 0 And lenAfter > 0 Then
                    If strBarcode.Substring(strBarcode.Length - lenAfter, lenAfter).Equals(valueAfter) Then
                        strBarcode = strBarcode.Substring(0, strBarcode.Length - lenAfter)
                    End If
                End If

            End If

        End If

        ' Rejects short input before any output is written; intElectionID also keeps the caller's
        ' value on this return.
        If strBarcode.Length < DigitNumBarcode Then

            Return False                'バーコード桁不足

        End If

        Dim bolHasElectionID As Boolean = False
        ' Election-ID digits are expected only in ALWAYS mode, only for absentee searches, and
        ' only when the text is long enough for both the data digits and the ID. Example:
        ' DigitNumBarcode 11 with format "00" needs at least 13 characters.
        Select Case AppGlobal.System.BarcodeUseElectionID
            Case UseIDKind.ALWAYS

                'バーコードを外部から追加できるようにする

                '送られてくるバーコードには選挙手数料が無いため、不在者投票で選挙ＩＤを加えた３桁をセットし、受信後切り離す方法を取っていました。
                '但し、不在者投票受付処理の投票者区分設定でバーコードを使用せず入力のラジオボタンを選択した場合には呼ばれません。
                '(バーコードの文字列にセットした選挙IDは使わない）

                If bolAbsence = True Then
                    If strBarcode.Length >= DigitNumBarcode + BARCODE_ELECTION_ID_FORMAT.Length Then
                        bolHasElectionID = bolAbsence
                    End If
                End If

        End Select

        ' Extra characters on the right are dropped. Example: with 11 data digits and a 2-digit
        ' ID, a 15-character scan keeps its first 13; without an ID it keeps its first 11.
        If strBarcode.Length > DigitNumBarcode Then

            If bolHasElectionID Then

                strBarcode = strBarcode.Substring(0, DigitNumBarcode + BARCODE_ELECTION_ID_FORMAT.Length)

            Else

                strBarcode = strBarcode.Substring(0, DigitNumBarcode)

            End If

        End If

        Dim strElectionID As String
        Dim bolResult As Boolean = False

        ' The ID is the rightmost digits after truncation. Example: "1234567890107" gives ID "07"
        ' and data "12345678901".
        If bolHasElectionID Then

            '選挙IDがある場合

            strElectionID = strBarcode.Substring(strBarcode.Length - BARCODE_ELECTION_ID_FORMAT.Length, BARCODE_ELECTION_ID_FORMAT.Length)
            strBarcode = strBarcode.Substring(0, strBarcode.Length - BARCODE_ELECTION_ID_FORMAT.Length)

        Else

            '選挙IDがない場合

            strElectionID = String.Empty

        End If

        Dim strNumberSQL As String = String.Empty
        Dim kind1 As BarcodeItemKind

        ' The IRREGULAR condition is kept in strNumberSQL, separate from the field conditions, so
        ' the two can be ORed later; when no enabled field follows, its bolResult is the final
        ' result.
        If IrregularBarcode Then

            'バーコードが完全な文字列として利用される

            kind1 = BarcodeItemKind.IRREGULAR
            bolResult = GetNumberSearchSql(kind1, strBarcode, strNumberSQL)

        End If

        '検索用SQL文作成

        Dim strSQL As String = String.Empty
        Dim bolUseCode As Boolean = False
        Dim intCnt As Integer = 0

        ' Fields are read left to right in master order; intCnt is the running offset and moves on
        ' only past enabled non-IRREGULAR fields. Example: widths 3,3,3,2 over "12345678901" give
        ' "123", "456", "789" and "01".
        For intLoop1 As Integer = 0 To Mstバーコード項目.Length - 1 Step 1

            If Mstバーコード項目使用可否(intLoop1) And Mstバーコード項目(intLoop1) <> BarcodeItemKind.IRREGULAR Then

                Dim strCode As String = strBarcode.Substring(intCnt, Mstバーコード書式(intLoop1).Length)

                ' The barcode holds the host form of the list code; a matching Text is replaced by
                ' its internal Code, and with no match the raw digits are passed on and parsed as
                ' a number.
                If Mstバーコード項目(intLoop1) = BarcodeItemKind.名簿区分 Then

                    '数字の指定から桁数固定の文字列へ変更

                    For intLoop2 As Integer = 0 To Mstバーコード名簿区分.Length - 1 Step 1

                        If strCode.Equals(Mstバーコード名簿区分(intLoop2).Text) Then

                            strCode = Mstバーコード名簿区分(intLoop2).Code.ToString
                            Exit For

                        End If

                    Next

                    ' Records that the barcode itself carried a list code, so the election-derived
                    ' list condition below is not added as well.
                    bolUseCode = True

                End If

                bolResult = GetNumberSearchSql(Mstバーコード項目(intLoop1), strCode, strSQL)

                ' The first field that fails to parse stops the loop; the partly built strSQL is
                ' then discarded, because the outputs are written only when bolResult is True.
                If bolResult = False Then

                    Exit For

                End If

                intCnt += Mstバーコード書式(intLoop1).Length

            End If

        Next

        ' Reset so the caller gets Integer.MinValue unless an ID was present and parsed.
        intElectionID = Integer.MinValue

        If bolResult Then

            If bolHasElectionID Then

                If AppGlobal.Format.TryParseInteger(strElectionID, intElectionID) = False Then

                    intElectionID = Integer.MinValue

                End If

            End If

        End If


        ' When an absentee barcode had an election ID but no list-code field, the search is
        ' narrowed to the election's list code; if the election is not found, no condition is
        ' added and the result stays True.
        If bolResult And bolHasElectionID And bolUseCode = False Then

            '選挙名コードが未指定で選挙IDがある場合

            Dim eldata As ElectionData = AppGlobal.Election.GetElectionData(intElectionID)

            If Not eldata Is Nothing Then

                '選挙が取得できた場合

                kind1 = BarcodeItemKind.名簿区分

                ' ListCode is formatted with the election-ID format and then parsed as a Long
                ' again by GetNumberSearchSql, so leading zeros do not change the resulting
                ' d.[名簿区分]='n' condition.
                bolResult = GetNumberSearchSql(kind1, AppGlobal.Format.ToStringNumber(CInt(eldata.ListCode), BARCODE_ELECTION_ID_FORMAT), strSQL)

                eldata = Nothing

            End If

        End If

        If bolResult Then

            If strNumberSQL.Length > 0 Then

                If strSQL.Length > 0 Then

                    ' A row matches when either all field conditions hold or its stored barcode
                    ' equals the scanned text.
                    strSqlWhere = "((" & strSQL & ")OR(" & strNumberSQL & "))"

                Else

                    strSqlWhere = strNumberSQL

                End If

            Else

                strSqlWhere = strSQL

            End If

            ' Barcode searches always sort by list position, whatever order the caller passed in.
            strSqlOrder = "d.[投票区コード]ASC,d.[簿冊番号]ASC,d.[頁番号]ASC,d.[行番号]ASC"

        End If

        Return bolResult

    End Function

    ''' <summary>
    ''' Returns True only when the configured start/stop characters are found, and passes back the
    ''' trimmed, narrowed text with those characters removed. When both markers are configured, both
    ''' must be present; when none are configured the result is always False, but the cleaned text
    ''' is still returned.
    ''' </summary>
    Protected Function IsBarcodeValue(txtBarcode As ControlBasisTextbox, ByRef valueWithoutStartStop As String) As Boolean
        Dim blCheck As Boolean = False
        Dim value As String = ""

        If txtBarcode.Text Is Nothing = False Then
            value = StrConv(txtBarcode.Text.Trim, VbStrConv.Narrow)
            ' バーコードから先頭文字、最後の文字を外した状態を作る
            If AppGlobal.System.BarcodeCharBefore.Length > 0 AndAlso AppGlobal.System.BarcodeCharAfter.Length > 0 Then
                If value.StartsWith(AppGlobal.System.BarcodeCharBefore) AndAlso value.EndsWith(AppGlobal.System.BarcodeCharAfter) Then
                    blCheck = True
                    value = value.Substring(AppGlobal.System.BarcodeCharBefore.Length)
                    value = value.Substring(0, value.Length - AppGlobal.System.BarcodeCharAfter.Length)
                End If
            ElseIf AppGlobal.System.BarcodeCharBefore.Length > 0 Then
                If value.StartsWith(AppGlobal.System.BarcodeCharBefore) Then
                    blCheck = True
                    value = value.Substring(AppGlobal.System.BarcodeCharBefore.Length)
                End If
            ElseIf AppGlobal.System.BarcodeCharAfter.Length > 0 Then
                If value.EndsWith(AppGlobal.System.BarcodeCharAfter) Then
                    blCheck = True
                    value = value.Substring(0, value.Length - AppGlobal.System.BarcodeCharAfter.Length)
                End If
            Else
                ' 前後の文字が設定されていないと判定は常に偽
            End If
        End If
        valueWithoutStartStop = value
        Return blCheck
    End Function

    ''' <summary>
    ''' Name-and-birthday search; the kanji, sex and address inputs are passed as Nothing and count
    ''' as empty.
    ''' </summary>
    Protected Function CheckKanaSearch(ByRef frmOwner As FormBasisContents, ByRef txtNameKana As ControlBasisTextbox, ByRef txtBirthday As ControlBasisTextboxDate, ByRef strSqlWhere As String, ByRef strSqlOrder As String) As Boolean
        Return CheckKanaSearch(frmOwner, txtNameKana, txtBirthday, Nothing, Nothing, strSqlWhere, strSqlOrder)
    End Function

    ''' <summary>
    ''' Adds kanji and sex inputs; the address inputs are passed as Nothing and count as empty.
    ''' </summary>
    Protected Function CheckKanaSearch(ByRef frmOwner As FormBasisContents, ByRef txtNameKana As ControlBasisTextbox, ByRef txtBirthday As ControlBasisTextboxDate, _
                                        ByRef txtNameKanji As ControlBasisTextbox, ByRef txtSexName As ControlBasisTextboxSex, _
                                        ByRef strSqlWhere As String, ByRef strSqlOrder As String) As Boolean
        Return CheckKanaSearch(
            frmOwner,
            txtNameKana,
            txtBirthday,
            txtNameKanji,
            txtSexName,
            Nothing,
            Nothing,
            strSqlWhere,
            strSqlOrder)
    End Function

    ''' <summary>
    ''' Reads the screen inputs, validates them, and adds their conditions through the string
    ''' overload. txtNameKana and txtBirthday must not be Nothing. The optional controls count only
    ''' when present and visible. Returns False after showing a message on frmOwner and focusing the
    ''' bad input. Returns True with the outputs unchanged when nothing was entered.
    ''' </summary>
    Protected Function CheckKanaSearch(ByRef frmOwner As FormBasisContents, ByRef txtNameKana As ControlBasisTextbox, ByRef txtBirthday As ControlBasisTextboxDate,
                                       ByRef txtNameKanji As ControlBasisTextbox, ByRef txtSexName As ControlBasisTextboxSex,
                                       ByRef txtAddress1 As ControlBasisTextbox,
                                       ByRef txtAddress2 As ControlBasisTextbox,
                                        ByRef strSqlWhere As String, ByRef strSqlOrder As String) As Boolean
        Dim strWhere As String = strSqlWhere
        Dim strOrder As String = strSqlOrder
        Dim strKana As String = txtNameKana.Text
        Dim strKanji As String = String.Empty
        If txtNameKanji IsNot Nothing AndAlso
        txtNameKanji.Visible = True Then
            strKanji = txtNameKanji.Text
        End If
        Dim strAddress1 As String
        Dim strAddress2 As String
        strAddress1 = String.Empty
        strAddress2 = String.Empty
        If txtAddress1 IsNot Nothing AndAlso
        txtAddress1.Visible = True Then
            strAddress1 = txtAddress1.Text
        End If
        If txtAddress2 IsNot Nothing AndAlso
        txtAddress2.Visible = True Then
            strAddress2 = txtAddress2.Text
        End If
        Dim strBirthday As String = txtBirthday.Text.Trim

        ' Sex is not part of this test, so a sex value entered on its own adds no condition.
        If String.IsNullOrEmpty(strKana) AndAlso String.IsNullOrEmpty(strBirthday) AndAlso String.IsNullOrEmpty(strKanji) Then
            If String.IsNullOrEmpty(strAddress1) AndAlso String.IsNullOrEmpty(strAddress2) Then
                Return True
            End If
        End If

        ' DateTime.MinValue tells the string overload that no birthday condition is wanted.
        Dim wBirthday As Date = DateTime.MinValue

        If strBirthday.Length > 0 Then

            If AppGlobal.Format.TryParseDate(strBirthday, wBirthday) = False Then

                frmOwner.ShowInformationBox(MessageID.SEARCHINF日付不正, "生年月日")
                txtBirthday.Select()
                Return False

            End If

        End If
        Dim strSex As String = String.Empty
        If txtSexName IsNot Nothing AndAlso txtSexName.Visible = True Then
            If txtSexName.IsInputValid(strSex) = False Then

                frmOwner.ShowInformationBox(MessageID.OTHERINF項目誤入力, "性別")
                txtSexName.Select()
                Return False

            End If
        End If

        ' Passes the untrimmed kana text and the parsed and raw birthday, then takes element 0 as
        ' the WHERE text and element 1 as the ORDER BY text.
        Dim rtnStr() As String = CheckKanaSearch(txtNameKana.Text, wBirthday, strBirthday, strKanji, strSex, strAddress1, strAddress2, strSqlWhere, strSqlOrder)
        strSqlWhere = rtnStr(0)
        strSqlOrder = rtnStr(1)
        Return True

    End Function

    ''' <summary>
    ''' Appends one condition per non-empty input to strSqlWhere, joined by " AND ", and one sort
    ''' term per condition to strSqlOrder, joined by ","; returns {where, order}. Kana and kanji
    ''' patterns default to wildcard kind 0, addresses to kind -1, unless "?" markers in the input
    ''' choose another kind.
    ''' </summary>
    Protected Function CheckKanaSearch(txtNameKana As String, wBirthday As Date, wBirthDayInput As String, txtNameKanji As String, wSexCode As String,
                                       txtAddress1 As String,
                                       txtAddress2 As String,
                                       strSqlWhere As String, strSqlOrder As String) As String()

        Dim bolKanaNameNumber As Boolean
        ' When the ledger table has the 清音カナ氏名 column, the kana condition also accepts a match on
        ' it.
        bolKanaNameNumber = AppGlobal.DB.HasColumn("[選挙人台帳]", "清音カナ氏名")

        Dim strWhere As String
        Dim strOrder As String
        Dim strKana As String
        Dim strKana_normalize As String
        Dim strKanji As String
        Dim strAddress1 As String
        Dim strAddress2 As String
        Dim intAddDefault As Integer

        strWhere = strSqlWhere
        strOrder = strSqlOrder

        ' Converted to half-width katakana before the pattern is built, so hiragana or full-width
        ' input compares in one form.
        strKana = StrConv(txtNameKana, VbStrConv.Narrow Or VbStrConv.Katakana)

        'カナ
        intAddDefault = 0
        strKana = getSqlInputTextKana(strKana, intAddDefault)

        intAddDefault = 0
        ' Normalization starts from the original input, not from the converted strKana.
        strKana_normalize = getSqlInputTextKanaNormalize(txtNameKana, intAddDefault)

        AppGlobal.OpeLog.AddConds("カナ氏名", txtNameKana)

        If String.IsNullOrEmpty(strKana) = False Then

            If strWhere.Length > 0 Then

                strWhere = strWhere & " AND "
                strOrder = strOrder & ","

            End If

            strWhere = strWhere & "("
            If bolKanaNameNumber Then
                strWhere = strWhere & "d.[清音カナ氏名] LIKE " & strKana_normalize & " OR "
                AppGlobal.OpeLog.AddConds("清音カナ氏名", strKana_normalize)
            End If
            strWhere = strWhere & "d.[カナ氏名] LIKE " & strKana & ")"

            ' The prefix ends with a comma, so the name column is appended as the next sort term.
            If IS_SEARCH_KANA_ORDER_BY_NUMBER And strOrder.Length = 0 Then strOrder = strOrder & "d.[投票区コード]ASC,d.[簿冊番号]ASC,d.[頁番号]ASC,d.[行番号]ASC,"
            strOrder = strOrder & "d.[カナ氏名]ASC"

        End If

        intAddDefault = 0
        strKanji = getSqlInputTextKanaWideNormalize(txtNameKanji, intAddDefault)
        If String.IsNullOrEmpty(strKanji) = False Then

            If strWhere.Length > 0 Then

                strWhere = strWhere & " AND "
                strOrder = strOrder & ","

            End If

            strWhere = strWhere & AppGlobal.Format.LikeHyphenNormalize("d.[漢字氏名]", strKanji)
            If IS_SEARCH_KANA_ORDER_BY_NUMBER And strOrder.Length = 0 Then strOrder = strOrder & "d.[投票区コード]ASC,d.[簿冊番号]ASC,d.[頁番号]ASC,d.[行番号]ASC,"
            strOrder = strOrder & "d.[漢字氏名]ASC"

        End If

        '生年月日

        If wBirthday <> DateTime.MinValue Then

            If strWhere.Length > 0 Then

                strWhere = strWhere & " AND "
                strOrder = strOrder & ","

            End If
            strWhere = strWhere & GetSqlBirthdayWild("d.[生年月日]", wBirthday, wBirthDayInput)
            strOrder = strOrder & "d.[生年月日]ASC"
            AppGlobal.OpeLog.AddConds("生年月日", wBirthDayInput)

        End If

        '性別コード

        If String.IsNullOrEmpty(wSexCode) = False Then

            If strWhere.Length > 0 Then

                strWhere = strWhere & " AND "
                strOrder = strOrder & ","

            End If

            strWhere = strWhere & "d.[性別] = " & wSexCode
            strOrder = strOrder & "d.[性別]ASC"

        End If

        '現住所１

        strAddress1 = txtAddress1
        ' Only the first address has the system's prefecture and city names stripped before
        ' matching.
        strAddress1 = RemoveSystemCityName(strAddress1)
        ' Addresses default to kind -1, the same kind an input marked with "?" at both ends gets.
        intAddDefault = -1
        strAddress1 = getSqlInputTextKanaWideNormalize(strAddress1, intAddDefault)
        If String.IsNullOrEmpty(strAddress1) = False Then

            If strWhere.Length > 0 Then

                strWhere = strWhere & " AND "
                strOrder = strOrder & ","

            End If

            strWhere = strWhere & AppGlobal.Format.LikeHyphenNormalize("d.[現住所１]", strAddress1)
            strOrder = strOrder & "d.[現住所１]ASC"

        End If

        '現住所２

        intAddDefault = -1
        strAddress2 = getSqlInputTextKanaWideNormalize(txtAddress2, intAddDefault)
        If String.IsNullOrEmpty(strAddress2) = False Then

            If strWhere.Length > 0 Then

                strWhere = strWhere & " AND "
                strOrder = strOrder & ","

            End If

            strWhere = strWhere & AppGlobal.Format.LikeHyphenNormalize("d.[現住所２]", strAddress2)
            strOrder = strOrder & "d.[現住所２]ASC"

        End If

        Return {strWhere, strOrder}

    End Function

    ''' <summary>
    ''' Removes a leading prefecture name, then a leading city name; each prefix is checked on its
    ''' own, so both "prefecture+city+rest" and "city+rest" become "rest", while
    ''' "city+prefecture+rest" loses only the city. Null or empty input is returned as is.
    ''' </summary>
    Protected Shared Function RemoveSystemCityName(address1 As String) As String
        If String.IsNullOrEmpty(address1) Then Return address1

        Dim res As String = address1
        If res.StartsWith(AppGlobal.System.PrefectureName) Then
            res = res.Remove(0, AppGlobal.System.PrefectureName.Length)
        End If
        If res.StartsWith(AppGlobal.System.LocalName) Then
            res = res.Remove(0, AppGlobal.System.LocalName.Length)
        End If
        Return res
    End Function

    ''' <summary>
    ''' カナ検索文字列を生成する
    ''' </summary>
    ''' <param name="strInputText"></param>
    ''' <param name="intDefaultKind"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Function getSqlInputTextKanaNormalize(ByRef strInputText As String, ByRef intDefaultKind As Integer) As String
        Dim res As String = AppGlobal.Format.KanaNormalize(strInputText)
        Return getSqlInputTextKana(res, intDefaultKind)
    End Function

    ''' <summary>
    ''' Converts the input with FormatValue.WideRipToSearch, then builds the same LIKE operand as
    ''' getSqlInputTextKana.
    ''' </summary>
    Private Function getSqlInputTextKanaWideNormalize(ByRef strInputText As String, ByRef intDefaultKind As Integer) As String
        Dim wide = FormatValue.WideRipToSearch(strInputText)
        Return getSqlInputTextKana(wide, intDefaultKind)
    End Function

    ''' <summary>
    ''' Builds a LIKE operand with GetSqlOutWild. CHAR_ESCAPE_SQL characters are removed and the
    ''' text is trimmed. A leading and/or trailing "?" (half- or full-width) chooses the kind: both
    ''' give -1, leading only gives 1, trailing only gives 0, none keeps intDefaultKind. Example:
    ''' "?ヤマ" becomes "ヤマ" with kind 1. Input that is empty after stripping, such as "?" or "??",
    ''' returns an empty string.
    ''' </summary>
    Private Function getSqlInputTextKana(ByRef strInputText As String, ByRef intDefaultKind As Integer) As String

        Dim strText As String = String.Empty
        Dim intKind As Integer = intDefaultKind
        Dim bolHead As Boolean
        Dim bolTail As Boolean

        If String.IsNullOrEmpty(strInputText) = False Then

            strText = strInputText.Replace(CHAR_ESCAPE_SQL, Nothing).Trim

        End If

        If String.IsNullOrEmpty(strText) = False Then

            bolHead = False
            bolTail = False

            Select Case strText(0)

                Case "?"c, "？"c

                    bolHead = True

                    strText = strText.Substring(1, strText.Length - 1)

            End Select

            If strText.Length > 0 Then

                Select Case strText(strText.Length - 1)
                    Case "?"c, "？"c

                        bolTail = True

                        strText = strText.Substring(0, strText.Length - 1)

                End Select

            End If

            If String.IsNullOrEmpty(strText) = False Then

                ' "bolHead = False = False" evaluates as (bolHead = False) = False, which is true
                ' exactly when bolHead is True, so this branch is the both-markers case.
                If bolHead = False = False AndAlso bolTail = True Then

                    intKind = -1

                ElseIf bolHead Then

                    intKind = 1

                ElseIf bolTail Then

                    intKind = 0

                End If

            End If

        End If

        If String.IsNullOrEmpty(strText) = False Then

            Return GetSqlOutWild(strText, intKind)

        Else

            Return String.Empty

        End If

    End Function

    ''' <summary>
    ''' バーコード設定値を解放します
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub DisposeMasterDataBarcode()

        'バーコード項目(バーコード管理マスタより取得)

        If Mstバーコード項目 IsNot Nothing Then

            For i As Integer = 0 To Mstバーコード項目.Length - 1

                Mstバーコード項目(i) = 0

            Next

            Mstバーコード項目 = Nothing

        End If

        'バーコード書式(バーコード管理マスタより取得)

        If Mstバーコード書式 IsNot Nothing Then

            For i As Integer = 0 To Mstバーコード書式.Length - 1

                Mstバーコード書式(i) = Nothing

            Next

            Mstバーコード書式 = Nothing

        End If

        '名簿区分の磁気コードと画面表示データの置き換え設定(ホスト変換名簿区分マスタより取得)

        If Mstバーコード名簿区分 IsNot Nothing Then

            For i As Integer = 0 To Mstバーコード名簿区分.Length - 1

                Mstバーコード名簿区分(i) = Nothing

            Next

            Mstバーコード名簿区分 = Nothing

        End If

    End Sub

    ''' <summary>
    ''' Upper bound for search counts, also returned when no limit is wanted.
    ''' </summary>
    Private SEARCH_MAX_LIMIT As Integer = Int32.MaxValue - 2

    ''' <summary>
    ''' 検索結果の上限数を取得します
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Function GetSearchPersonMax() As Integer
        Return GetSearchPersonMax(True)
    End Function
    ''' <summary>
    ''' Returns the configured AcceptSearchMax when it is between 0 and SEARCH_MAX_LIMIT; a negative
    ''' or larger value, or bolUseLimit False, gives SEARCH_MAX_LIMIT. Example: -1 gives
    ''' Int32.MaxValue - 2, and 0 stays 0.
    ''' </summary>
    Protected Function GetSearchPersonMax(ByRef bolUseLimit As Boolean) As Integer

        Dim intMax As Integer

        If bolUseLimit = False Then

            Return SEARCH_MAX_LIMIT

        End If

        intMax = AppGlobal.System.AcceptSearchMax

        If intMax < 0 Or intMax > SEARCH_MAX_LIMIT Then

            intMax = SEARCH_MAX_LIMIT

        End If

        Return intMax

    End Function

    Private Function GetSearchPersonSqlListRestrict() As String
        Return GetSearchSqlListRestrict("d.[名簿区分]")
    End Function

    ''' <summary>
    ''' 名簿区分検索のSQL文を取得します
    ''' </summary>
    ''' <param name="strField"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Function GetSearchSqlListRestrict(ByRef strField As String) As String

        Dim strSQL As String = "("

        If strField IsNot Nothing Then

            strSQL = strSQL & strField

        End If

        Select Case AppGlobal.System.SystemData

            Case SystemDataKind.一般
                strSQL = strSQL & " IN('" & CType(SystemDataKind.一般, Integer) & "','" & CType(ElectionListKind.国民投票, Integer) & "')"
            Case SystemDataKind.農業委員会
                strSQL = strSQL & "='" & CType(SystemDataKind.農業委員会, Integer) & "'"
            Case SystemDataKind.海区
                strSQL = strSQL & "='" & CType(SystemDataKind.海区, Integer) & "'"
            Case SystemDataKind.財産区
                strSQL = strSQL & "='" & CType(SystemDataKind.財産区, Integer) & "'"
            Case SystemDataKind.土地改良区
                strSQL = strSQL & "='" & CType(SystemDataKind.土地改良区, Integer) & "'"

        End Select

        Return strSQL & ")"

    End Function

    ''' <summary>
    ''' バーコード設定情報をDBから読み込みます
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Function GetMasterDataBarcode() As Boolean

        If AppGlobal.DB Is Nothing Then Return False

        Dim dbAns As MessageDialogErrorException = Nothing
        Dim strSQL As String = String.Empty
        Dim dt As DataTable = Nothing

        If dbAns Is Nothing Then

            strSQL = "SELECT [CodeI]AS[項目]," & vbNewLine &
                "[DataS]AS[書式]," & vbNewLine &
                "[DataI]AS[設定順] FROM [バーコード設計マスタ]" & vbNewLine &
                "ORDER BY [DataI]ASC,[CodeI]ASC;"

LOOP_S01:

            Try

                dt = AppGlobal.DB.GetDataTable(strSQL)

                ' Cleared before the rows are scanned, so a reload reflects the current master.
                IrregularBarcode = False

                If dt.Rows.Count > 0 Then

                    ReDim Mstバーコード項目(dt.Rows.Count - 1)
                    ReDim Mstバーコード書式(dt.Rows.Count - 1)
                    ReDim Mstバーコード項目使用可否(dt.Rows.Count - 1)

                    For intCnt As Integer = 0 To dt.Rows.Count - 1 Step 1

                        ' A row that cannot be read becomes a disabled NONE entry instead of
                        ' aborting the load; the arrays keep their row count.
                        Try
                            Mstバーコード項目(intCnt) = FormBasis.GetInteger(dt.Rows(intCnt).Item("項目"))
                            Mstバーコード書式(intCnt) = FormBasis.GetString(dt.Rows(intCnt).Item("書式"))
                            Mstバーコード項目使用可否(intCnt) = Not IsDBNull(dt.Rows(intCnt).Item("設定順"))
                        Catch ex As Exception
                            Mstバーコード項目(intCnt) = BarcodeItemKind.NONE
                            Mstバーコード書式(intCnt) = String.Empty
                            Mstバーコード項目使用可否(intCnt) = False
                        End Try

                        ' When several IRREGULAR rows exist, the last one decides the flag.
                        If Mstバーコード項目(intCnt) = BarcodeItemKind.IRREGULAR Then

                            IrregularBarcode = Mstバーコード項目使用可否(intCnt)

                        End If

                    Next

                Else

                    ' Zero-length arrays, not Nothing, so later loops over them simply do nothing.
                    ReDim Mstバーコード項目(-1)
                    ReDim Mstバーコード書式(-1)
                    ReDim Mstバーコード項目使用可否(-1)

                End If

                ' Cleared only after success, so an error box shows the SQL only when this query
                ' failed.
                strSQL = String.Empty

            Catch myDb As MessageDialogErrorException

                dbAns = myDb

            Catch ex As Exception

                dbAns = New ExceptionDbSelect(ex.Message, ex)

            Finally

                If dt IsNot Nothing Then
                    dt.Dispose()
                    dt = Nothing
                End If

            End Try

            If dbAns IsNot Nothing Then

                If AppGlobal.DB.IsCreated Then

                    ShowErrorBox(AppGlobal.User, "マスターデータの取得中にエラーが発生しました。", dbAns, strSQL)

                End If

            End If

            If dbAns IsNot Nothing Then

                If dbAns.DatabaseIndex <> Integer.MinValue Then

                    If SwitchAliveDatabase(dbAns.DatabaseIndex) = Windows.Forms.DialogResult.Yes Then

                        dbAns = Nothing
                        GoTo LOOP_S01

                    End If

                End If

            End If

        End If

        If dbAns Is Nothing Then

            '名簿区分の磁気コードと画面表示データの置き換え設定(ホスト変換名簿区分マスタより取得)

            'バーコードの名簿区分の桁数の情報取得

            Dim intCodeLen As Integer = 1

            For intCnt As Integer = 0 To Mstバーコード項目.Length - 1

                If Mstバーコード項目(intCnt) = BarcodeItemKind.名簿区分 Then

                    intCodeLen = Mstバーコード書式(intCnt).Length
                    Exit For

                End If

            Next

            ' The list codes that can appear depend on the system kind: one code for the
            ' special-purpose systems, two (general and national referendum) otherwise.
            Select Case AppGlobal.System.SystemData

                Case SystemDataKind.農業委員会

                    ReDim Mstバーコード名簿区分(0)

                    Mstバーコード名簿区分(0) = New CodeItemInteger

                    Mstバーコード名簿区分(0).Code = CType(SystemDataKind.農業委員会, Integer)

                Case SystemDataKind.海区

                    ReDim Mstバーコード名簿区分(0)

                    Mstバーコード名簿区分(0) = New CodeItemInteger

                    Mstバーコード名簿区分(0).Code = CType(SystemDataKind.海区, Integer)

                Case SystemDataKind.財産区

                    ReDim Mstバーコード名簿区分(0)

                    Mstバーコード名簿区分(0) = New CodeItemInteger

                    Mstバーコード名簿区分(0).Code = CType(SystemDataKind.財産区, Integer)

                Case SystemDataKind.土地改良区

                    ReDim Mstバーコード名簿区分(0)

                    Mstバーコード名簿区分(0) = New CodeItemInteger

                    Mstバーコード名簿区分(0).Code = CType(SystemDataKind.土地改良区, Integer)

                Case Else

                    ReDim Mstバーコード名簿区分(1)

                    Mstバーコード名簿区分(0) = New CodeItemInteger

                    Mstバーコード名簿区分(0).Code = CType(SystemDataKind.一般, Integer)

                    Mstバーコード名簿区分(1) = New CodeItemInteger

                    Mstバーコード名簿区分(1).Code = CType(ElectionListKind.国民投票, Integer)

            End Select

            For intCnt As Integer = 0 To Mstバーコード名簿区分.Length - 1

                ' Default barcode text is the internal code zero-padded to the field width (Code 1
                ' at width 2 gives "01"), used when the host table has no row for it.
                Mstバーコード名簿区分(intCnt).Text = Mstバーコード名簿区分(intCnt).Code.ToString.PadLeft(intCodeLen, CType("0", Char))

            Next

            strSQL = "SELECT [CodeS]AS[内部コード]," & vbNewLine &
                "[DataS]AS[ホストコード] FROM [ホスト変換名簿区分マスタ] WHERE "

            If Mstバーコード名簿区分.Length > 0 Then

                strSQL = strSQL & "[CodeS] IN ("

                For intCnt As Integer = 0 To Mstバーコード名簿区分.Length - 1 Step 1

                    If intCnt > 0 Then

                        strSQL = strSQL & ",'" & Mstバーコード名簿区分(intCnt).Code & "'"

                    Else

                        strSQL = strSQL & "'" & Mstバーコード名簿区分(intCnt).Code & "'"

                    End If

                Next

                strSQL = strSQL & ")"

            Else

                strSQL = strSQL & "[CodeS]='" & Mstバーコード名簿区分(0).Code & "'"

            End If

            strSQL = strSQL & " ORDER BY [CodeS]ASC;"

LOOP_S02:

            Try

                dt = AppGlobal.DB.GetDataTable(strSQL)

                If dt.Rows.Count > 0 Then

                    For intCnt As Integer = 0 To dt.Rows.Count - 1 Step 1

                        Dim intCode As Integer = FormBasis.GetInteger(dt.Rows(intCnt).Item("内部コード"))

                        For intCnt2 As Integer = 0 To Mstバーコード名簿区分.Length - 1 Step 1

                            If intCode = Mstバーコード名簿区分(intCnt2).Code Then

                                ' A host code is trimmed and zero-padded to the field width;
                                ' PadLeft never shortens, so a longer host code stays longer.
                                Mstバーコード名簿区分(intCnt2).Text = (FormBasis.GetString(dt.Rows(intCnt).Item("ホストコード"))).Trim.PadLeft(intCodeLen, CType("0", Char))

                                Exit For

                            End If

                        Next

                    Next

                End If

                strSQL = String.Empty

            Catch myDb As MessageDialogErrorException

                dbAns = myDb

            Catch ex As Exception

                dbAns = New ExceptionDbSelect(ex.Message, ex)

            Finally

                If dt IsNot Nothing Then
                    dt.Dispose()
                    dt = Nothing
                End If

            End Try

            If dbAns IsNot Nothing Then

                If AppGlobal.DB.IsCreated Then

                    ShowErrorBox(AppGlobal.User, "マスターデータの取得中にエラーが発生しました。", dbAns, strSQL)

                End If

            End If

            If dbAns IsNot Nothing Then

                If dbAns.DatabaseIndex <> Integer.MinValue Then

                    If SwitchAliveDatabase(dbAns.DatabaseIndex) = Windows.Forms.DialogResult.Yes Then

                        dbAns = Nothing
                        GoTo LOOP_S02

                    End If

                End If

            End If

        End If


        ' Default width 11 remains when the load failed or the master has no rows.
        DigitNumBarcode = 11
        If dbAns Is Nothing = True Then

            If Mstバーコード項目.Length > 0 Then

                Dim useIrregular As Boolean = False
                DigitNumBarcode = 0

                For intCnt As Integer = 0 To Mstバーコード書式.Length - 1 Step 1

                    If Mstバーコード項目使用可否(intCnt) = True Then

                        Select Case Mstバーコード項目(intCnt)

                            Case BarcodeItemKind.NONE

                            ' An enabled IRREGULAR row replaces any sum gathered so far with its
                            ' own width, and rows after it are not counted.
                            Case BarcodeItemKind.IRREGULAR

                                useIrregular = True
                                DigitNumBarcode = Mstバーコード書式(intCnt).Length
                                Exit For

                            Case Else

                                DigitNumBarcode += Mstバーコード書式(intCnt).Length

                        End Select

                    End If

                Next

            End If

        End If

        If Not dbAns Is Nothing Then

            ReDim Mstバーコード項目(-1)
            ReDim Mstバーコード書式(-1)
            ReDim Mstバーコード項目使用可否(-1)
            IrregularBarcode = False

            Return False

        End If

        Return True

    End Function

#Region "検索 [検索関連]"

    ''' <summary>
    ''' Appends one condition for a barcode field to strSql and returns whether strCode was usable;
    ''' strSql is written back, and the condition logged to OpeLog, only on success. Conditions are
    ''' joined with " AND ". 自治体コード adds no condition and no " AND ": its digits only have to parse.
    ''' Numeric fields are parsed as Long and written unquoted ("0012" for 簿冊番号 gives d.[簿冊番号]=12),
    ''' while 名簿区分 and 投票区コード are quoted.
    ''' </summary>
    Protected Function GetNumberSearchSql(ByRef enmKind As BarcodeItemKind, ByRef strCode As String, ByRef strSql As String) As Boolean

        Dim bolResult As Boolean = True
        Dim strResultSQL As String = strSql
        Dim strConds As String

        If strResultSQL Is Nothing Then strResultSQL = String.Empty

        If strResultSQL.Length > 0 Then
            If enmKind <> BarcodeItemKind.自治体コード Then
                strResultSQL = strResultSQL & " AND "
            End If

        End If

        Select Case enmKind
            Case BarcodeItemKind.IRREGULAR

                strResultSQL = strResultSQL & "d.[バーコード]='" & strCode.Replace("'", "''") & "'"

            Case BarcodeItemKind.投票区コード

                Dim strDataDetail As String = strCode
                ' Shorter district codes are zero-padded to the system's PlacePollsCode width;
                ' single quotes are doubled so the value stays one SQL literal.
                If strDataDetail.Length < AppGlobal.System.PlacePollsCode Then
                    strDataDetail = strDataDetail.PadLeft(AppGlobal.System.PlacePollsCode, "0")
                End If

                strResultSQL = strResultSQL & "d.[投票区コード]='" & strDataDetail.Replace("'", "''") & "'"

            Case BarcodeItemKind.執行日西暦

                Dim bolIsGG As Boolean = True
                ' isGG True reads strCode as an 8-digit western date, False as a 7-digit era date;
                ' a Nothing result from getDaySearchSql makes this field fail.
                Dim strExecutionDaySQL As String = Me.getDaySearchSql(bolIsGG, strCode, "d.[執行日]")

                bolResult = (String.IsNullOrEmpty(strExecutionDaySQL) = False)

                If bolResult Then
                    strResultSQL += strExecutionDaySQL
                End If

            Case BarcodeItemKind.執行日和暦

                Dim bolIsGG As Boolean = False
                Dim eiwaExecutionDaySQL As String = Me.getDaySearchSql(bolIsGG, strCode, "d.[執行日]")

                bolResult = (String.IsNullOrEmpty(eiwaExecutionDaySQL) = False)

                If bolResult Then
                    strResultSQL += eiwaExecutionDaySQL
                End If

            Case Else

                Dim r_DATA As Long = Long.MinValue

                bolResult = AppGlobal.Format.TryParseLong(strCode, r_DATA)

                If bolResult Then

                    Select Case enmKind

                        Case BarcodeItemKind.簿冊番号
                            strResultSQL = strResultSQL & "d.[簿冊番号]=" & r_DATA.ToString

                        Case BarcodeItemKind.頁番号
                            strResultSQL = strResultSQL & "d.[頁番号]=" & r_DATA.ToString

                        Case BarcodeItemKind.行番号
                            strResultSQL = strResultSQL & "d.[行番号]=" & r_DATA.ToString

                        Case BarcodeItemKind.性別コード
                            strResultSQL = strResultSQL & "d.[性別]=" & r_DATA.ToString

                        Case BarcodeItemKind.個人番号
                            strResultSQL = strResultSQL & "d.[個人番号]=" & r_DATA.ToString

                        Case BarcodeItemKind.自治体コード
                        Case BarcodeItemKind.名簿区分
                            strResultSQL = strResultSQL & "d.[名簿区分]='" & r_DATA.ToString & "'"
                        Case Else
                    End Select

                End If

        End Select

        If bolResult Then

            strSql = strResultSQL

            ' IRREGULAR is logged under "バーコード", every other kind under its enum name.
            strConds = (If(enmKind = BarcodeItemKind.IRREGULAR, "バーコード", enmKind.ToString)).ToString
            AppGlobal.OpeLog.AddConds(strConds, strCode)

        End If

        Return bolResult

    End Function

#End Region

#Region "フォント [画面レイアウト]"

    Protected Function SetFontForPersonal(ByRef targetControl1 As Control, ByRef targetControl2 As Control, ByRef targetControl3 As Control) As Boolean
        Return SetFontForPersonal(Nothing, targetControl1, targetControl2, targetControl3)
    End Function

    ''' <summary>
    ''' Uses the given family, or else GetFontFamilyForPersonal; returns False only when neither
    ''' gives one. Each non-Nothing control gets a font made by CreateFontForPersonal from the
    ''' family and that control's current font.
    ''' </summary>
    Protected Function SetFontForPersonal(ByRef fontFamily As FontFamily, ByRef targetControl1 As Control, ByRef targetControl2 As Control, ByRef targetControl3 As Control) As Boolean

        Dim fntFamily As FontFamily = fontFamily
        If fntFamily Is Nothing Then fntFamily = Me.GetFontFamilyForPersonal()
        If fntFamily Is Nothing Then Return False

        Dim fnt As Font

        If targetControl1 IsNot Nothing Then

            fnt = CreateFontForPersonal(fntFamily, targetControl1.Font)
            targetControl1.Font = fnt

        End If

        If targetControl2 IsNot Nothing Then

            fnt = CreateFontForPersonal(fntFamily, targetControl2.Font)
            targetControl2.Font = fnt

        End If

        If targetControl3 IsNot Nothing Then

            fnt = CreateFontForPersonal(fntFamily, targetControl3.Font)
            targetControl3.Font = fnt

        End If

        Return True

    End Function

    ''' <summary>
    ''' Replaces the cell's font with one in fntFamily, starting from the cell's own style font when
    ''' it has one and otherwise from styDefault.Font; returns False when no family or no base font
    ''' is available.
    ''' </summary>
    Protected Function SetFontForPersonal(ByRef ctlCell As DataGridViewTextBoxCell, ByRef fntFamily As FontFamily, ByRef styDefault As DataGridViewCellStyle) As Boolean

        If fntFamily Is Nothing Then Return False

        Dim fnt As Font = Nothing

        If ctlCell.HasStyle = False Then

            '標準フォントを適用していないセルの場合

            fnt = ctlCell.Style.Font

        End If

        If fnt Is Nothing Then fnt = styDefault.Font

        If fnt IsNot Nothing Then
            fnt = CreateFontForPersonal(fntFamily, fnt)
        End If

        If fnt IsNot Nothing Then

            ctlCell.Style.Font = fnt

            Return True

        End If

        Return False

    End Function

#End Region

    ''' <summary>
    ''' 日付からSQL文を生成する
    ''' </summary>
    ''' <param name="isGG">西暦か否か</param>
    ''' <param name="strValue">日付文字列</param>
    ''' <param name="strField">テーブル項目名</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function getDaySearchSql(ByRef isGG As Boolean, ByRef strValue As String, ByRef strField As String) As String

        If String.IsNullOrEmpty(strValue) Then Return Nothing

        Dim needMaxLen As Integer
        If isGG Then
            needMaxLen = 8
        Else
            needMaxLen = 7
        End If

        Dim inputLen As Integer = strValue.Length
        Dim substLen As String
        If inputLen > needMaxLen Then
            substLen = strValue.Substring(0, needMaxLen)
        Else
            substLen = strValue
        End If

        If inputLen >= needMaxLen Then

            Dim dayControlLostFocus = AppGlobal.Format.ActionDateControlLostFocus(substLen)
            Dim dateResult As DateTime = DateTime.MinValue
            If AppGlobal.Format.TryParseDate(dayControlLostFocus, dateResult) Then
                Return strField & "=" & GetSqlDayValue(dateResult)
            Else
                Return Nothing
            End If

        Else

            Dim lengthShortTestResult As Integer = Integer.MinValue
            If AppGlobal.Format.TryParseInteger(substLen, lengthShortTestResult) Then
                ' Up to four digits are month and day only, which read the same in both calendars,
                ' so the western format is used even in era mode.
                If isGG OrElse inputLen <= 4 Then
                    Select Case AppGlobal.DB.Kind

                        Case DatabaseKind.SqlServer
                            Return "RIGHT(CONVERT(VARCHAR," & strField & ",112)," & inputLen.ToString & ")='" & substLen & "'"

                        Case DatabaseKind.MdbJet, DatabaseKind.MdbJetDouble

                            Return "Right(Format(" & strField & ",'yyyyMMdd')," & inputLen.ToString & ")='" & substLen & "'"

                        Case Else

                            Return Nothing

                    End Select
                Else
                    Select Case AppGlobal.DB.Kind

                        Case DatabaseKind.SqlServer
                            ' SQL Server: a CASE turns yyyyMMdd into the era form by subtracting
                            ' (startYear - 1) * 10000 for the first matching era start. Example:
                            ' start 20000401 gives offset 19990000, so 20030515 becomes 40515. The
                            ' WHENs are written from the last FormatDataJPI entry down, and CASE
                            ' uses the first one that matches.
                            Dim strFormat As String = "(CASE"

                            For ix = AppGlobal.Format.FormatDataJPI.Count - 1 To 0 Step -1
                                Dim element() As Integer = AppGlobal.Format.FormatDataJPI(ix)
                                strFormat &= " WHEN " & strField & ">='" & AppGlobal.Format.IntDateSprit(element(1)) & _
                                                "' THEN CONVERT(VARCHAR,CONVERT(int,CONVERT(VARCHAR," & strField & ",112))-" & ((element(1) \ 10000 - 1) * 10000).ToString & ")"
                                strFormat &= ""

                            Next

                            strFormat &= " ELSE CONVERT(VARCHAR," & strField & ",112)"
                            strFormat &= " END)"
                            Return "RIGHT(" & strFormat & "," & inputLen.ToString & ")='" & substLen & "'"

                        Case DatabaseKind.MdbJet, DatabaseKind.MdbJetDouble

                            Return "Right(Format(" & strField & ",'eeMMdd')," & inputLen.ToString & ")='" & substLen & "'"

                        Case Else

                            Return Nothing

                    End Select

                End If

            Else

                Return Nothing

            End If

        End If
        Return Nothing

    End Function

#Region "名簿情報関連"

    ''' <summary>
    ''' 名簿番号をテキストで取得します
    ''' </summary>
    ''' <param name="datVoter"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Function GetListNumberText(ByRef datVoter As DataRow) As String
        Return GetListNumberText(datVoter, False)
    End Function
    ''' <summary>
    ''' 名簿番号をテキストで取得します
    ''' </summary>
    ''' <param name="datVoter"></param>
    ''' <param name="isAddSpace"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Function GetListNumberText(ByRef datVoter As DataRow, ByRef isAddSpace As Boolean) As String

        If datVoter Is Nothing Then Return String.Empty

        Dim bolResult As Boolean = True
        Dim strNumber As String = String.Empty
        Dim strJoint As String
        If isAddSpace Then

            strJoint = " " & LIST_NUMBER_CONNECT & " "

        Else

            strJoint = LIST_NUMBER_CONNECT

        End If

        Dim bolFileld As Boolean = False

        Try

            If AppGlobal.System.AcceptTextVote IsNot Nothing Then

                '投票区の項目ありの場合

                strNumber = FormBasis.GetString(datVoter.Item("投票区コード")).Trim.PadLeft(AppGlobal.System.PlacePollsCode, CType("0", Char))
                bolFileld = True

            End If

            If AppGlobal.System.AcceptTextBook IsNot Nothing Then

                '簿冊の項目ありの場合

                Dim intLen As Integer = 0

                For intCnt As Integer = 0 To Mstバーコード書式.Length - 1

                    If Mstバーコード項目(intCnt) = BarcodeItemKind.簿冊番号 Then

                        intLen = Mstバーコード書式(intCnt).Length
                        Exit For

                    End If

                Next

                Dim intBook As Integer = FormBasis.GetInteger(datVoter.Item("簿冊番号"))
                Dim strBinding As String = intBook.ToString("d" & intLen)

                If bolFileld Then

                    strNumber = strNumber & strJoint & strBinding

                Else

                    strNumber = strBinding

                End If

                bolFileld = True

            End If

            If AppGlobal.System.AcceptTextPage IsNot Nothing Then

                '頁の項目ありの場合

                Dim intLen As Integer = 0

                For intCnt As Integer = 0 To Mstバーコード書式.Length - 1

                    If Mstバーコード項目(intCnt) = BarcodeItemKind.頁番号 Then

                        intLen = Mstバーコード書式(intCnt).Length
                        Exit For

                    End If

                Next

                Dim intPage As Integer = FormBasis.GetInteger(datVoter.Item("頁番号"))
                Dim strPage As String = intPage.ToString("d" & intLen)

                If bolFileld Then

                    strNumber = strNumber & strJoint & strPage

                Else

                    strNumber = strPage

                End If

                bolFileld = True

            End If

            If AppGlobal.System.AcceptTextLine IsNot Nothing Then

                '行の項目ありの場合

                Dim intLen As Integer = 0

                For intCnt As Integer = 0 To Mstバーコード書式.Length - 1

                    If Mstバーコード項目(intCnt) = BarcodeItemKind.行番号 Then

                        intLen = Mstバーコード書式(intCnt).Length
                        Exit For

                    End If

                Next

                Dim intLine As Integer = FormBasis.GetInteger(datVoter.Item("行番号"))
                Dim strLine As String = intLine.ToString("d" & intLen)

                If bolFileld Then

                    strNumber = strNumber & strJoint & strLine

                Else

                    strNumber = strLine

                End If

                bolFileld = True

            End If

        Catch ex As Exception

            ShowErrorBox(AppGlobal.User, "名簿番号の情報取得中にエラーが発生しました。", ex)

            bolResult = False

        End Try

        If bolResult Then

            Return strNumber

        Else

            Return String.Empty

        End If

    End Function

#End Region

#Region "ラベル印刷方法"

    ''' <summary>
    ''' ラベル印刷用の1行の文字列を作成します
    ''' </summary>
    ''' <param name="datVoter">選挙人データ</param>
    ''' <param name="datVoteInfo">投票情報データ</param>
    ''' <param name="intElectionID">選挙ID</param>
    ''' <param name="strElectonName">選挙名（印刷オプションから入力）</param>
    ''' <param name="strElectonNameShort">選挙短名（印刷オプションから入力）</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Function getPrintLabelLine(ByRef datVoter As DataRow, ByRef datVoteInfo As DataTable, ByRef intElectionID As Integer, ByRef strElectonName As String, ByRef strElectonNameShort As String) As String()

        Dim bolResult As Boolean = True
        Dim strLine(PRINT_LINE_COUNT - 1) As String
        Dim strText As String

        For intCntLine As Integer = 0 To strLine.Length - 1 Step 1

            strLine(intCntLine) = String.Empty

            If intCntLine < Mstラベル出力項目.Length Then

                Dim outputItem As LabelItem

                For intCnt As Integer = 0 To 1 Step 1
                    If intCnt = 0 Then
                        outputItem = Mstラベル出力項目(intCntLine)
                    Else
                        outputItem = Mstラベル出力項目追記(intCntLine)
                    End If

                    Try

                        ' Election data and the uncancelled vote rows for this election are looked
                        ' up again for every item; the label items that use vote data read only
                        ' the first matching row.
                        Dim datElection As ElectionData = AppGlobal.Election.GetElectionData(intElectionID)
                        Dim drvInfo() As DataRow = datVoteInfo.Select("[選挙ID]=" & intElectionID.ToString & " AND [" & "取消日時" & "] IS NULL")

                        '値の設定

                        strText = String.Empty

                        Select Case outputItem

                            Case LabelItem.バーコード

                                strText = getBarcodeText(datVoter, intElectionID)

                                bolResult = strText.Length > 0

                            Case LabelItem.漢字氏名
                                strText = FormBasis.GetString(datVoter.Item("漢字氏名")).Trim

                            Case LabelItem.カナ氏名半角
                                strText = StrConv(FormBasis.GetString(datVoter.Item("カナ氏名")).Trim, VbStrConv.Narrow Or VbStrConv.Katakana)

                            Case LabelItem.カナ氏名全角
                                strText = StrConv(FormBasis.GetString(datVoter.Item("カナ氏名")).Trim, VbStrConv.Wide Or VbStrConv.Katakana)

                            Case LabelItem.生年月日
                                strText = GetDateIntJP(datVoter.Item("生年月日")).Trim   '[CodeChange1]

                            Case LabelItem.名簿番号
                                strText = GetListNumberText(datVoter, True)

                                bolResult = strText.Length > 0

                            Case LabelItem.選挙名称

                                ' Nothing means the master name is used; an empty string prints
                                ' nothing, because empty text is not added to the line.
                                If strElectonName Is Nothing Then

                                    strText = datElection.Name

                                Else

                                    strText = strElectonName

                                End If

                            Case LabelItem.投票事由

                                If drvInfo.Length > 0 Then

                                    strText = FormBasis.GetString(drvInfo(0).Item("投票事由T")).Trim

                                End If
                            Case LabelItem.投票区名

                            Case LabelItem.性別漢字, LabelItem.性別MW表記, LabelItem.性別MF表記, LabelItem.性別12表記

                                Dim wSex As Integer = FormBasis.GetInteger(datVoter.Item("性別"))
                                ' The M/F, M/W and 1/2 forms depend only on codes 1 and 2, but
                                ' each is produced only when the code also exists in Mst性別.
                                Dim strCase = wSex
                                strText = String.Empty

                                For intCnt2 As Integer = 0 To Mst性別.Length - 1 Step 1

                                    If strCase = Mst性別(intCnt2).Code Then

                                        Select Case outputItem

                                            Case LabelItem.性別漢字
                                                strText = Mst性別(intCnt2).Text

                                            Case LabelItem.性別MF表記

                                                Select Case strCase
                                                    Case 1
                                                        strText = "M"

                                                    Case 2
                                                        strText = "F"

                                                    Case Else
                                                        strText = String.Empty

                                                End Select

                                            Case LabelItem.性別MW表記

                                                Select Case strCase
                                                    Case 1
                                                        strText = "M"

                                                    Case 2
                                                        strText = "W"

                                                    Case Else
                                                        strText = String.Empty

                                                End Select

                                            Case LabelItem.性別12表記

                                                Select Case strCase
                                                    Case 1, 2
                                                        strText = strCase.ToString
                                                    Case Else
                                                        strText = String.Empty

                                                End Select

                                        End Select

                                        Exit For

                                    End If

                                Next

                            Case LabelItem.選挙管理委員会名

                                Dim strName As String = String.Empty

                                ' strName starts empty, so the committee name is always built from
                                ' AppGlobal.System.LocalName.
                                If String.IsNullOrEmpty(strName) Then strName = AppGlobal.System.LocalName

                                strText = strName & "選挙管理委員会"

                            Case LabelItem.施設管理番号

                                If drvInfo.Length > 0 Then

                                    strText = FormBasis.GetString(drvInfo(0).Item("不在施設番号"))

                                Else

                                    ' Prints " - " when the voter has no uncancelled vote row for
                                    ' this election.
                                    strText = " - "

                                End If

                            Case LabelItem.選挙短縮名

                                If strElectonNameShort Is Nothing Then

                                    'strElectonNameShort がNothingの場合は、選挙マスタから
                                    strText = datElection.ShortName
                                Else

                                    'strElectonNameShort がNothing以外の場合は、画面から入力
                                    strText = strElectonNameShort

                                End If

                            Case LabelItem.施設名

                                If drvInfo.Length > 0 Then

                                    strText = FormBasis.GetString(drvInfo(0).Item("不在施設番号T"))

                                End If

                            Case LabelItem.半角空白

                                strText = " "

                            Case LabelItem.発行日付

                                strText = AppGlobal.Format.ToJP(NowDateTime, "gy.M.d", EraNameTextKind.UPPER)    '[CodeChange1]

                            Case LabelItem.投票方法

                                If drvInfo.Length > 0 Then

                                    strText = FormBasis.GetString(drvInfo(0).Item("投票方法T")).Trim

                                End If

                            Case LabelItem.人数カウンタ

                                If drvInfo.Length > 0 Then

                                    strText = FormBasis.GetString(drvInfo(0).Item("カウンタ")).Trim

                                End If

                            Case LabelItem.請求方法

                                If drvInfo.Length > 0 Then

                                    strText = FormBasis.GetString(drvInfo(0).Item("不在請求方法T")).Trim

                                End If

                            Case LabelItem.投票所名称

                        End Select

                        If strText.Length > 0 Then

                            If outputItem <> LabelItem.バーコード Then

                                ' Remove(31) keeps the first 31 characters; barcodes are never
                                ' cut, because their full length is needed.
                                If strText.Length > 31 Then

                                    Dim intPos As Integer = 31

                                    strText = strText.Remove(intPos)

                                End If

                            End If

                            ' The appended item joins with a space only when the primary item gave
                            ' text; otherwise it becomes the whole line.
                            If intCnt = 1 And strLine(intCntLine).Length > 0 Then

                                strLine(intCntLine) = strLine(intCntLine) & " " & strText

                            Else

                                strLine(intCntLine) = strText

                            End If

                        End If


                    Catch ex As Exception

                        ShowErrorBox(AppGlobal.User, "ラベル印刷用の情報設定中にエラーが発生しました。", ex)

                        bolResult = False

                    End Try

                    If bolResult = False Then

                        Exit For

                    End If
                Next

            End If

            If bolResult = False Then

                Exit For

            End If

        Next

        ' Every line is made non-empty, so each of the PRINT_LINE_COUNT entries prints as at least
        ' a space.
        If bolResult Then

            For intCntLine As Integer = 0 To strLine.Length - 1 Step 1

                If strLine(intCntLine) Is Nothing Then

                    strLine(intCntLine) = " "

                Else

                    If strLine(intCntLine).Length < 1 Then

                        strLine(intCntLine) = " "

                    End If

                End If

            Next

        End If

        If bolResult = False Then strLine = Nothing

        Return strLine

    End Function

    ''' <summary>
    ''' バーコードの値を文字列形式で取得します
    ''' </summary>
    ''' <param name="datVoter"></param>
    ''' <param name="intElectionID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Function getBarcodeText(ByRef datVoter As DataRow, intElectionID As Integer) As String

        If datVoter Is Nothing Then Return String.Empty

        Dim strBarcode As String = String.Empty

        Try

            If IrregularBarcode Then

                strBarcode = FormBasis.GetString(datVoter.Item("バーコード"))

            End If

            If strBarcode.Length < 1 Then

                Dim strData As String

                For intLine As Integer = 0 To Mstバーコード項目.Length - 1

                    strData = Nothing

                    If Mstバーコード項目使用可否(intLine) Then

                        Dim lngDataDetail As Long = Long.MinValue

                        Select Case Mstバーコード項目(intLine)

                            Case BarcodeItemKind.投票区コード

                                Dim strDataDetail As String = FormBasis.GetString(datVoter.Item("投票区コード")).Trim

                                ' PadLeft only lengthens, so a district code longer than its
                                ' format width is caught by the length check below.
                                strData = strDataDetail.PadLeft(Mstバーコード書式(intLine).Length, CType("0", Char))

                            Case BarcodeItemKind.簿冊番号

                                strData = AppGlobal.Format.ToStringNumber(FormBasis.GetInteger(datVoter.Item("簿冊番号")), Mstバーコード書式(intLine))

                            Case BarcodeItemKind.頁番号

                                strData = AppGlobal.Format.ToStringNumber(FormBasis.GetInteger(datVoter.Item("頁番号")), Mstバーコード書式(intLine))

                            Case BarcodeItemKind.行番号

                                strData = AppGlobal.Format.ToStringNumber(FormBasis.GetInteger(datVoter.Item("行番号")), Mstバーコード書式(intLine))

                            Case BarcodeItemKind.性別コード

                                strData = AppGlobal.Format.ToStringNumber(FormBasis.GetInteger(datVoter.Item("性別")), Mstバーコード書式(intLine))

                            Case BarcodeItemKind.個人番号

                                strData = AppGlobal.Format.ToStringNumber(FormBasis.GetLong(datVoter.Item("個人番号")), Mstバーコード書式(intLine))

                            Case BarcodeItemKind.名簿区分

                                Dim intCode As Integer = FormBasis.GetInteger(datVoter.Item("名簿区分"))

                                ' With no matching list code strData stays Nothing, so this field
                                ' adds no digits and no length error is raised.
                                For intCnt2 As Integer = 0 To Mstバーコード名簿区分.Length - 1 Step 1

                                    If intCode = Mstバーコード名簿区分(intCnt2).Code Then

                                        strData = Mstバーコード名簿区分(intCnt2).Text

                                        Exit For

                                    End If

                                Next

                            Case BarcodeItemKind.執行日西暦

                                strData = AppGlobal.Format.ToGG(FormBasis.GetDate(datVoter.Item("執行日")), "yyyyMMdd")
                                Dim strBarcodeName As Integer = Mstバーコード書式(intLine).Length

                                ' Wider formats zero-pad the 8 digits, and narrower ones keep the
                                ' rightmost digits. Example: width 6 turns 20030515 into "030515".
                                Select Case strBarcodeName

                                    Case Is > 8
                                        strData = strData.PadLeft(strBarcodeName, CType("0", Char))

                                    Case Is < 8
                                        strData = strData.Substring(strData.Length - strBarcodeName, strBarcodeName)

                                End Select

                            Case BarcodeItemKind.執行日和暦
                                strData = AppGlobal.Format.ToJP(FormBasis.GetDate(datVoter.Item("執行日")), "gyyMMdd", EraNameTextKind.NUMBER)
                                Dim strBarcodeName As Integer = Mstバーコード書式(intLine).Length
                                ' Same rule for the 7-digit era form: wider formats are
                                ' zero-padded and narrower ones keep the rightmost digits, so
                                ' width 6 drops the leading era digit.
                                Select Case strBarcodeName

                                    Case Is > 7
                                        strData = strData.PadLeft(strBarcodeName, CType("0", Char))

                                    Case Is < 7
                                        strData = strData.Substring(strData.Length - strBarcodeName, strBarcodeName)

                                End Select

                            Case Else

                        End Select

                    End If

                    If strData IsNot Nothing Then

                        If strData.Length <> Mstバーコード書式(intLine).Length Then

                            ShowErrorBox(AppGlobal.User, "バーコードに変換できない値が設定されています。↓次の値は指定された範囲に桁数を整えることができません。↓" & Mstバーコード項目(intLine).ToString & "(" & strData & ")")
                            strData = Nothing
                            strBarcode = String.Empty
                            Return strBarcode

                        End If

                    End If

                    If strData IsNot Nothing Then

                        strBarcode = strBarcode & strData

                    End If

                Next

            End If


            Dim blAddID As Boolean = False
            Select Case AppGlobal.System.BarcodeUseElectionID
                Case UseIDKind.ALWAYS
                    Select Case Me.FORM_ACCEPT_KIND
                        Case AcceptKind.不在, AcceptKind.不在交付
                            blAddID = True
                    End Select
            End Select

            If blAddID Then

                'バーコードに選挙IDを追加する場合

                If intElectionID < 0 Then intElectionID = 0

                strBarcode = strBarcode & AppGlobal.Format.ToStringNumber(intElectionID, Me.BARCODE_ELECTION_ID_FORMAT)

            End If

            ' The markers are added last, so they enclose the election ID too; CheckBarcodeSearch
            ' removes them before anything else.
            If AppGlobal.System.BarcodeCharBefore.Length > 0 Then
                strBarcode = AppGlobal.System.BarcodeCharBefore & strBarcode
            End If
            If AppGlobal.System.BarcodeCharAfter.Length > 0 Then
                strBarcode = strBarcode & AppGlobal.System.BarcodeCharAfter
            End If

        Catch ex As Exception

            ShowErrorBox(AppGlobal.User, MessageID.DATAINF項目処理中エラー, "バーコード", Nothing, ex)

            strBarcode = String.Empty

        End Try

        Return strBarcode

    End Function
#End Region

#Region "排他制御"

    ''' <summary>
    ''' 排他制御の有無を確認します
    ''' </summary>
    ''' <param name="p宛名番号"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Function PersonLock_CheckNowState(ByVal p宛名番号 As Long,
                                                Optional ByVal transactions() As DbTransaction = Nothing) As PersonLock
        Dim res = AppGlobal.DB.PersonExclude_GetLock(AppGlobal.System.PersonLockSysName, AppGlobal.Terminal.SystemName, AppGlobal.User.UserID, Me.Index, p宛名番号, transactions)
        If res Is Nothing Then Return Nothing
        Return res.FirstOrDefault
    End Function

    ''' <summary>
    ''' 排他ロックされている場合に、現在のターミナル台帳にロックをかけていればtrue
    ''' 排他ロックされていない場合はtrue。それ以外の場合はfalseとする。
    ''' </summary>
    ''' <param name="lock"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Function PersonLock_IsHasLockSelf(ByVal lock As PersonLock) As Boolean
        ' A missing lock means the person is free, which counts as allowed just like a lock held
        ' by this terminal.
        If lock Is Nothing Then Return True
        Return lock.HasLockSelf(AppGlobal.Terminal.SystemName)
    End Function
    ''' <summary>
    ''' 排他制御を解除します。このメソッドを呼び出す前に、現在保持している排他制御はすべて解除しておくこと
    ''' </summary>
    ''' <param name="p宛名番号"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Function PersonLock_Release(ByVal p宛名番号 As Long,
                                          Optional ByVal transactions() As DbTransaction = Nothing) As IEnumerable(Of Integer)
        ' Releases this terminal's lock on the person for the current screen Index and returns the
        ' sequence the database call gives back.
        Return AppGlobal.DB.PersonExclude_ReleaseLock(AppGlobal.System.PersonLockSysName, AppGlobal.Terminal.SystemName, Me.Index, p宛名番号, transactions)
    End Function

    ''' <summary>
    ''' 指定された行データがどの台帳で排他制御がかけられているのかを表示します
    ''' </summary>
    ''' <param name="rowLock"></param>
    ''' <remarks></remarks>
    Protected Sub ShowPersonLockByOther(ByVal rowLock As DataRow)
        ' A Nothing row shows no message; otherwise the row's e_kojin and e_mcn values fill the
        ' message.
        If rowLock Is Nothing Then
        Else
            ShowInformationBox(MessageID.SEARCHINF他端末排他, rowLock("e_kojin").ToString, rowLock("e_mcn").ToString)
        End If
    End Sub

    ''' <summary>
    ''' どの端末がロックしているのかを表示します
    ''' </summary>
    ''' <param name="personLocked"></param>
    ''' <remarks></remarks>
    Protected Sub ShowPersonLockByOther(ByVal personLocked As PersonLock)
        ' personLocked must not be Nothing; no message is shown when this terminal holds the lock
        ' itself, otherwise the indexer result for this terminal's name is handed to the other
        ' overload.
        If personLocked.HasLockSelf(AppGlobal.Terminal.SystemName) Then Return
        ShowPersonLockByOther(personLocked(AppGlobal.Terminal.SystemName))
    End Sub

#End Region

#Region "DBパラメータ"

    ''' <summary>
    ''' Adds a typed parameter to cmd through AppGlobal.DB.Command_SetParameter; len defaults to 0.
    ''' </summary>
    Protected Shared Sub setParam(cmd As System.Data.Common.DbCommand, name As String, type As DbType, value As Object, Optional len As Integer = 0)
        AppGlobal.DB.Command_SetParameter(cmd, name, type, value, len)
    End Sub

#End Region

End Class
End Namespace
