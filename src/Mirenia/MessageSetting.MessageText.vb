' Turns message IDs into display text and shows it. GetMessageText looks up a MessageValue through
' getFromID and lets it build the text from parameters plus optional leading and trailing text.
' showMessage follows the same path, then puts any texts held in mTextStack in front and empties
' that stack. It then either opens a MessageDialog set up from the MessageValue or, for status-bar
' and suppressed kinds, runs only the flash and sound effects. setSystemSetting fills the
' mVALUEFIX fields from AppGlobal system settings and a database lookup, and getIsAlert sorts IDs
' by numeric range and by case.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.Data

Namespace Mirenia
Partial Public Class MessageSetting

#Region "定数定義"
#End Region

#Region "ワーク"

#End Region

#Region "システムマスタその他基本設定より"

#End Region

#Region "メッセージ定義クラス"
    ''' <summary>
    ''' アラート表示にするかを返す(メッセージID

    ''' </summary>
    ''' <param name="intID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function getIsAlert(ByRef intID As MessageID) As Boolean
        ' Converts the enum to its integer value so the ID can be placed into one of five
        ' consecutive ranges bounded by the ID_MIN_ constants. Each range has its own default
        ' answer after its Select Case, and a value outside every range ends with False.
        Dim intValue As Int32
        intValue = CInt(intID)
        ' Person range: only PERSONINFメモ returns False. Visual Basic Select Case does not fall
        ' through, so each empty Case below does nothing and control reaches the Return True after
        ' End Select. For example, PERSONINF受付済 yields True, as does any unlisted ID in this
        ' range.
        If intValue >= ID_MIN_PERSON And intValue < ID_MIN_SEARCH Then
            Select Case intID
                Case MessageID.PERSONINFメモ
                    Return False
                Case MessageID.PERSONINF受付済
                Case MessageID.PERSONINF新住所地未登録
                Case MessageID.PERSONINF再転入回復日あり
                Case MessageID.PERSONINF再転入日あり
                Case MessageID.PERSONINF登録日指定
                Case MessageID.PERSONINF転出受付不能あり
                Case MessageID.PERSONINF書類呈示船員南極
                Case MessageID.PERSONINF書類呈示船員南極不在一括
                Case MessageID.PERSONINF属性不一致交付
                Case MessageID.PERSONINF属性不一致受理一般
                Case MessageID.PERSONINF属性不一致受理船員
                Case MessageID.PERSONINF属性不一致受理南極
            End Select
            'エラーメッセージを返す
            Return True
        ElseIf intValue >= ID_MIN_SEARCH And intValue < ID_MIN_ACCEPT Then
            ' Search range defaults to False. Because an empty Case does not fall through to the
            ' next one, the IDs from SEARCHINF条件未設定 through SEARCHINF抽出なし単身世帯, and
            ' SEARCHINFコード桁数不正, end at the Return False below. Only cases with their own Return
            ' True, such as SEARCHINF受付可能選挙なし, yield True.
            Select Case intID

                Case MessageID.SEARCHINF条件未設定
                Case MessageID.SEARCHINF再検索未設定
                Case MessageID.SEARCHINF日付不正
                Case MessageID.SEARCHINF検索不可画面属性
                Case MessageID.SEARCHINF検索不可画面バーコード
                Case MessageID.SEARCHINF世帯検索不能
                Case MessageID.SEARCHINF世帯検索対象未表示
                Case MessageID.SEARCHINF名簿番号入力不正
                Case MessageID.SEARCHINF名簿番号入力抜け
                Case MessageID.SEARCHINF入力不可項目入力済み
                Case MessageID.SEARCHINF抽出件数過多
                Case MessageID.SEARCHINF抽出なし
                Case MessageID.SEARCHINF抽出なしバーコード
                Case MessageID.SEARCHINF抽出なし単身世帯
                Case MessageID.SEARCHINF受付可能選挙なし
                    Return True
                Case MessageID.SEARCHINF受付可能選挙なし交付
                    Return True
                Case MessageID.SEARCHINF受付可能選挙なし受理
                    Return True
                Case MessageID.SEARCHINF受付可能選挙なし受理南極
                    Return True
                Case MessageID.SEARCHINF受付可能選挙なし受理船員
                    Return True
                Case MessageID.SEARCHINF受付可能選挙なし返票
                    Return True
                Case MessageID.SEARCHINF投票済み返票
                    Return True
                Case MessageID.SEARCHINF受付場所受付不可開票区
                    Return True
                Case MessageID.SEARCHINF端末受付不可管轄区
                    Return True
                Case MessageID.SEARCHINF期日前対象者
                    Return True
                Case MessageID.SEARCHQUS期日前対象者
                    Return True
                Case MessageID.SEARCHINF不在者対象者
                    Return True
                Case MessageID.SEARCHQUS不在者対象者
                    Return True
                Case MessageID.SEARCHINF４抹最終投票日
                    Return True
                Case MessageID.SEARCHINFコード桁数不正


            End Select
            'エラーメッセージを返す
            Return False
        ElseIf intValue >= ID_MIN_ACCEPT And intValue < ID_MIN_PRINT Then
            ' Accept range also defaults to False, and its empty cases such as ACCEPTINF受付完了当日
            ' return False. ACCEPTINF交付日が受理日と同一 returns True while ACCEPTQUS交付日が受理日と同一 right after
            ' it is empty and returns False, so paired INF and QUS IDs do not always share an
            ' answer.
            Select Case intID

                Case MessageID.ACCEPTINF受付完了期日前
                Case MessageID.ACCEPTINF受付完了期日前返票
                Case MessageID.ACCEPTINF受付完了当日
                Case MessageID.ACCEPTINF受付完了当日返票
                Case MessageID.ACCEPTINF受付完了不在直接
                Case MessageID.ACCEPTINF受付完了交付
                Case MessageID.ACCEPTINF受付完了一括交付
                Case MessageID.ACCEPTINF受付完了受理
                Case MessageID.ACCEPTINF受付完了一括受理
                Case MessageID.ACCEPTINF受付完了不在返票
                Case MessageID.ACCEPTINF受付完了返戻
                Case MessageID.ACCEPTINF受付完了代理
                Case MessageID.ACCEPTINF受付完了代理更新
                Case MessageID.ACCEPTINF受付完了再発行
                Case MessageID.ACCEPTINF取消完了
                Case MessageID.ACCEPTINF取消完了再発行
                Case MessageID.ACCEPTINF取消完了返戻
                Case MessageID.ACCEPTINF取消完了交付
                Case MessageID.ACCEPTINF取消完了受理
                Case MessageID.ACCEPTINF取消完了返票

                Case MessageID.ACCEPTQUS受付実施
                Case MessageID.ACCEPTQUS受付実施一括交付
                Case MessageID.ACCEPTQUS受付実施一括受理
                Case MessageID.ACCEPTQUS受付実施返戻世帯
                Case MessageID.ACCEPTQUS拒否実施
                Case MessageID.ACCEPTQUS拒否実施代理
                Case MessageID.ACCEPTQUS取消実施
                Case MessageID.ACCEPTQUS取消実施再発行
                Case MessageID.ACCEPTQUS取消実施返戻
                Case MessageID.ACCEPTQUS取消実施返戻世帯
                Case MessageID.ACCEPTQUS取消実施交付
                Case MessageID.ACCEPTQUS取消実施受理
                Case MessageID.ACCEPTQUS取消実施返票

                Case MessageID.ACCEPTQUS受付実施投票事由
                    Return True
                Case MessageID.ACCEPTQUS受付実施受付不可あり
                    Return True
                Case MessageID.ACCEPTINF不在対象者
                    Return True
                Case MessageID.ACCEPTQUS不在対象者
                    Return True
                Case MessageID.ACCEPTINF不在対象選挙
                    Return True
                Case MessageID.ACCEPTQUS不在対象選挙
                    Return True
                Case MessageID.ACCEPTQUS不在対象期日前実施
                    Return True
                Case MessageID.ACCEPTINF期日前対象者
                    Return True
                Case MessageID.ACCEPTQUS期日前対象者
                    Return True
                Case MessageID.ACCEPTINF期日前対象選挙
                    Return True
                Case MessageID.ACCEPTQUS期日前対象選挙
                    Return True
                Case MessageID.ACCEPTQUS期日前対象不在実施
                    Return True
                Case MessageID.ACCEPTINF再発行不可
                Case MessageID.ACCEPTINF再発行不可処理日

                Case MessageID.ACCEPTQUS期日前再発行のみ
                    Return True
                Case MessageID.ACCEPTINF期日前再発行のみ
                    Return True
                Case MessageID.ACCEPTQUS当日再発行のみ
                    Return True
                Case MessageID.ACCEPTINF当日再発行のみ
                    Return True
                Case MessageID.ACCEPTQUS本日外受付
                    Return True
                Case MessageID.ACCEPTINF本日外受付当日
                    Return True

                Case MessageID.ACCEPTQUS立会人未設定受付
                    Return True
                Case MessageID.ACCEPTQUS代理補助者登録
                    Return True
                Case MessageID.ACCEPTINF不在投票日受理日より大
                    Return True

                Case MessageID.ACCEPTINF交付日が受理日と同一
                    Return True
                Case MessageID.ACCEPTQUS交付日が受理日と同一

                ' ACCEPTINF選挙未選択 has an empty body, so it yields False even though the next case,
                ' ACCEPTINF不可選挙選択, returns True.
                Case MessageID.ACCEPTINF選挙未選択
                Case MessageID.ACCEPTINF不可選挙選択
                    Return True
                Case MessageID.ACCEPTINF不可選挙選択取消
                    Return True
                Case MessageID.ACCEPTINF受付日未指定
                Case MessageID.ACCEPTINF日付入力不正
                Case MessageID.ACCEPTINF項目未入力
                Case MessageID.ACCEPTINF項目未指定
                Case MessageID.ACCEPTINF項目未選択
                Case MessageID.ACCEPTINF項目設定不可
                Case MessageID.ACCEPTINF期日前不可端末
                    Return True
                Case MessageID.ACCEPTINF期日前拒否不可端末
                Case MessageID.ACCEPTINF当日不可端末
                    Return True
                Case MessageID.ACCEPTINF当日拒否不可端末
                Case MessageID.ACCEPTINF当日不可選挙選択
                    Return True
                Case MessageID.ACCEPTINF拒否不可画面
                Case MessageID.ACCEPTINF代理登録不可画面
                Case MessageID.ACCEPTINF代理投票未実行
                Case MessageID.ACCEPTINF代理投票済未選択
                Case MessageID.ACCEPTINF代理済投票以外選択
                Case MessageID.ACCEPTINF代理設定不能投票選択
                Case MessageID.ACCEPTINF代理設定可能投票未実行
                Case MessageID.ACCEPTINF代理設定可能投票未選択
                Case MessageID.ACCEPTINF返戻理由変更不可
                Case MessageID.ACCEPTINF返戻日変更不可
                Case MessageID.ACCEPTINF世帯一括件数過多
                Case MessageID.ACCEPTINF世帯一括該当なし
                Case MessageID.ACCEPTINF送付先内容確認
                Case MessageID.ACCEPTINF送付先内容確認未入力
                Case MessageID.ACCEPTINF取消不可画面
                Case MessageID.ACCEPTINF取消投票未実行
                Case MessageID.ACCEPTINF取消返戻未実行
                Case MessageID.ACCEPTINF取消返戻未実行世帯
                Case MessageID.ACCEPTINF取消返戻再発行済世帯
                Case MessageID.ACCEPTINF取消交付以外
                Case MessageID.ACCEPTINF取消受理以外
                Case MessageID.ACCEPTINF取消返票以外
                Case MessageID.ACCEPTINF取消当日以外
            End Select
            'エラーメッセージを返す
            Return False
        ElseIf intValue >= ID_MIN_PRINT And intValue < ID_MIN_OTHER Then
            ' Every case in the print range is empty, so every print ID yields False, the same as
            ' an unlisted one.
            Select Case intID
                Case MessageID.PRINTQUSラベル実行バーコード
                Case MessageID.PRINTQUSラベル実行宛名施設
                Case MessageID.PRINTQUSラベル実行宛名個人
                Case MessageID.PRINTQUSラベル実行宛名送付先
                Case MessageID.PRINTQUSラベル実行宛名異動先
                Case MessageID.PRINTQUS実行入場券
                Case MessageID.PRINTQUS転用登録再発行日処理日
                Case MessageID.PRINTQUS転用登録再発行日返戻日

                Case MessageID.PRINTINFラベル実行不可画面
                Case MessageID.PRINTINF宛名施設該当なし
                Case MessageID.PRINTINF宛名送付先情報なし
                Case MessageID.PRINTINFバーコード対象未指定
                Case MessageID.PRINTINF宣誓書対象未指定
                Case MessageID.PRINTINF不在対象未指定
                Case MessageID.PRINTINF項目未指定
                Case MessageID.PRINTINF返戻受付なし
                Case MessageID.PRINTINF再発行受付なし
                Case MessageID.PRINTINF個人名住所未設定
            End Select
            'エラーメッセージを返す
            Return False
        ElseIf intValue >= ID_MIN_OTHER And intValue < ID_MIN_OTHER + ID_STEP Then

            ' The last range spans exactly ID_STEP values from ID_MIN_OTHER. The screen-clear and
            ' edit-discard confirmations and the barcode-read notice return True, and the
            ' remaining listed and unlisted IDs return False.
            Select Case intID

                Case MessageID.OTHERQUS画面消去確認F3
                    Return True
                Case MessageID.OTHERQUS画面消去確認F4
                    Return True
                Case MessageID.OTHERQUS画面消去確認ESC
                    Return True
                Case MessageID.OTHERQUS編集破棄
                    Return True
                Case MessageID.OTHERQUS編集破棄施設選択実施
                    Return True
                Case MessageID.OTHERQUS編集破棄画面終了
                    Return True
                Case MessageID.OTHERINFバーコード読取受付
                    Return True
                Case MessageID.OTHERQUSバーコード検索による破棄確認
                    Return True
                Case MessageID.OTHERQUS宛名番号検索による破棄確認
                    Return True
                Case MessageID.OTHERQUS世帯バーコード検索による破棄確認
                    Return True

                Case MessageID.OTHERQUS選挙人指定追加
                Case MessageID.OTHERQUS選挙人指定解除
                Case MessageID.OTHERINF選挙人交付済なし

                Case MessageID.OTHERINF選挙人指定追加不能

                Case MessageID.OTHERQUS当日投票数更新確認
                Case MessageID.OTHERQUS当日投票数更新完了
                Case MessageID.OTHERINF当日投票数システム日付不正
                Case MessageID.OTHERINF当日投票数該当情報なし

                Case MessageID.OTHERINF世帯情報使用不可端末

                Case MessageID.OTHERINF施設番号不正
                Case MessageID.OTHERINF施設番号未登録

                Case MessageID.OTHERINF選挙人指定重複
                Case MessageID.OTHERINF選挙人処理済

                Case MessageID.OTHERQUS選挙人指定重複追加確認
                Case MessageID.OTHERQUS選挙人処理済追加確認

                Case MessageID.OTHERINF項目未入力
                Case MessageID.OTHERINF項目未選択
                Case MessageID.OTHERINF項目入力値不正
                Case MessageID.OTHERINF項目選択不能

            End Select
            'エラーメッセージを返す
            Return False

        End If
        ' Reached only for values below ID_MIN_PERSON or at or above ID_MIN_OTHER + ID_STEP.
        Return False
    End Function

    ''' <summary>
    ''' メッセージテキスト取得 
    ''' </summary>
    ''' <param name="messageId">メッセージID</param>
    ''' <param name="strValues">可変の数の文字列
    ''' </param>
    ''' <param name="strMessagePrepend"></param>
    ''' <param name="strMessageAppend"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetMessageText(ByVal messageId As MessageID,
                                   ByRef strValues() As String,
                                   Optional ByVal strMessagePrepend As String = Nothing,
                                   Optional ByVal strMessageAppend As String = Nothing) As String


        ' The memo message skips the MessageValue lookup: its first parameter is returned
        ' unchanged, and strMessagePrepend and strMessageAppend are ignored. With a Nothing or
        ' empty strValues it goes on to the normal path below.
        If messageId = MessageID.PERSONINFメモ Then
            If (strValues IsNot Nothing AndAlso strValues.Length > 0) Then
                Return strValues(0)
            End If
        End If
        '２０１９０５２７以降 メモだけ改行をスペースに変換しないで返す


        Dim objMessage As MessageValue
        ' getFromID maps the ID to its MessageValue definition, which the overload below then
        ' formats.
        objMessage = getFromID(messageId)

        ' Overload resolution picks the private MessageValue overload because objMessage is a
        ' MessageValue, not a MessageID, so this is not a recursive call.
        Dim strResult As String = GetMessageText(objMessage, strValues, strMessagePrepend, strMessageAppend)
        Return strResult

    End Function
    ''' <summary>
    ''' メッセージテキスト取得 
    ''' </summary>
    ''' <param name="objMessage">メッセージオブジェクト</param>
    ''' <param name="objParams">置き換え文字(配列)</param>
    ''' <param name="strMessagePrepend">追加文(前)</param>
    ''' <param name="strMessageAppend">追加文(後)</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetMessageText(ByRef objMessage As MessageValue,
                                    ByRef objParams() As String,
                                    ByRef strMessagePrepend As String,
                                    ByRef strMessageAppend As String) As String
        ' All substitution of parameters and joining of the leading and trailing text happens in
        ' MessageValue.BuildDisplayText. Both public text retrieval and showMessage reach the text
        ' through this one call.
        Return objMessage.BuildDisplayText(objParams, strMessagePrepend, strMessageAppend)
    End Function

    ''' <summary>
    ''' Converts a DataRow cell to a String. DBNull yields the caller's strNull and a String is
    ''' returned as is. Any other type makes DirectCast throw and falls back to ToString, while a
    ''' Nothing value passes through DirectCast as Nothing.
    ''' </summary>
    Private Function getString(ByRef objValue As Object, strNull As String) As String
        If IsDBNull(objValue) Then
            Return strNull
        End If
        Try
            Return DirectCast(objValue, String)
        Catch ex As Exception
            Return objValue.ToString
        End Try
    End Function
#End Region

    ''' <summary>
    ''' DBから得られるシステムに依存する文字列を設定する
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub setSystemSetting()
        'システム設定
        mVALUEFIX県 = "県"
        ' mVALUEFIX県 keeps "県" unless the configured prefecture name has at least two characters,
        ' in which case its last character is used. For example, "北海道" gives "道" and "大阪府" gives
        ' "府", while a one-character name keeps the default.
        If AppGlobal.System IsNot Nothing Then
            If AppGlobal.System.PrefectureName IsNot Nothing Then
                If AppGlobal.System.PrefectureName.Length > 1 Then
                    mVALUEFIX県 = AppGlobal.System.PrefectureName.Substring(AppGlobal.System.PrefectureName.Length - 1)
                End If
            End If
        End If

        ' mVALUEFIX新住所地 starts from KEYFIX新住所地 and is replaced only by a non-blank name read from
        ' the database. A DB that is not created, an empty result, DBNull, an exception or a blank
        ' string all leave the default.
        mVALUEFIX新住所地 = KEYFIX新住所地
        If AppGlobal.DB IsNot Nothing Then
            If AppGlobal.DB.IsCreated Then
                Dim strValue As String = Nothing

                Dim _Table As DataTable = Nothing
                Try
                    Dim strSql As String = "SELECT [DataS]AS[名称] FROM [異動事由一般マスタ] WHERE [CodeI]=32;"
                    ' DbSql is set to the statement before it runs and DbEX receives any exception
                    ' it raises, so the error is kept rather than rethrown.
                    DbSql = strSql
                    _Table = AppGlobal.DB.GetDataTable(strSql, Nothing)
                    ' Only the first row is read, even if several rows match.
                    If _Table.Rows.Count > 0 Then
                        With _Table.Rows(0)
                            strValue = getString(.Item("名称"), Nothing)
                        End With
                    End If
                Catch ex As Exception
                    DbEX = ex
                    ' Resetting strValue in the handler means a failed query always falls back to
                    ' the default below.
                    strValue = Nothing
                Finally
                    ' The Finally disposes the table on both the success and the failure path.
                    If _Table IsNot Nothing Then
                        _Table.Dispose()
                        _Table = Nothing
                    End If
                End Try
                If strValue IsNot Nothing Then
                    ' The value is trimmed before the length test, so a value of only spaces
                    ' counts as missing.
                    strValue = strValue.Trim
                    If strValue.Length > 0 Then
                        mVALUEFIX新住所地 = strValue
                    End If
                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' 実際にメッセージを表示
    ''' </summary>
    ''' <param name="frmOwner"></param>
    ''' <param name="intID">メッセージID</param>
    ''' <param name="strValues">可変の数の文字列
    ''' </param>
    ''' <param name="bolNoFocus">フォーカスしないオプション</param>
    ''' <param name="strMessageAdd1">追加メッセージ</param>
    ''' <param name="strMessageAdd2">追加メッセージ</param>
    ''' <returns>表示中はTRUE</returns>
    ''' <remarks></remarks>
    Private Function showMessage(ByRef frmOwner As FormBasis,
                                 ByRef intID As MessageID,
                                 ByRef strValues() As String,
                                 ByRef bolNoFocus As Boolean,
                                 ByRef strMessageAdd1 As String,
                                 ByRef strMessageAdd2 As String,
                                 strTitle As String,
                                 ByRef bolUseStack As Boolean) As Boolean


        Dim objMessage As MessageValue

        '消去の場合
        objMessage = getFromID(intID)
        ' A Nothing from getFromID is taken as a request to clear: the held stack is emptied and
        ' True is returned without showing anything.
        If objMessage Is Nothing Then
            StackClear()
            Return True
        End If
        ' The starting result is True, except for messages whose DefaultShowKind is BOX_YESNO_N,
        ' which start as False. The caller gets this value whenever no dialog answer is read, for
        ' example for a STATUSBAR message.
        Dim bolResult As Boolean = True
        If objMessage.DefaultShowKind = MessageShowKind.BOX_YESNO_N Then
            bolResult = False
        End If

        ' A suppressed message still clears the stack, so held texts are dropped rather than
        ' carried to the next message.
        If objMessage.ShowKind = MessageShowKind.NONE Then
            StackClear()
            Return bolResult
        End If

        Dim strMessage As String

        strMessage = GetMessageText(objMessage, strValues, strMessageAdd1, strMessageAdd2)

        ' Held texts are joined with "↓" in stack order, skipping empty entries, and placed in
        ' front of the message. A stack of "A", "", "B" with message "C" gives "A↓B↓C", and with
        ' an empty message it gives just "A↓B".
        If bolUseStack And (mTextStack IsNot Nothing) Then
            '命令書面保留がある場合にメッセージの前に追加する
            Dim stkFix As String = String.Empty
            For K As Int32 = 0 To mTextStack.Count - 1
                Dim strTmp As String = mTextStack.Item(K)
                If strTmp.Length > 0 Then
                    If stkFix.Length > 0 Then
                        stkFix = stkFix & "↓" & strTmp
                    Else
                        stkFix = strTmp
                    End If
                End If
            Next
            If stkFix.Length > 0 Then
                If strMessage.Length > 0 Then
                    strMessage = stkFix & "↓" & strMessage
                Else
                    strMessage = stkFix
                End If
            End If
        End If

        ' The stack is cleared whether or not bolUseStack was set, so a call with bolUseStack
        ' False discards any held texts.
        StackClear()

        Dim dlgMessage As MessageDialog = Nothing
        Dim notBox As Object = Nothing
        Select Case objMessage.ShowKind
            ' All three box kinds share one MessageDialog, and the Cancel button appears only for
            ' the two yes/no kinds.
            Case MessageShowKind.BOX_OK, MessageShowKind.BOX_YESNO_Y, MessageShowKind.BOX_YESNO_N

                dlgMessage = New MessageDialog
                dlgMessage.MessageClear = True
                dlgMessage.CancelVisible = (objMessage.ShowKind <> MessageShowKind.BOX_OK)
                ' EnterClick is the inverse of the message's IsAlert flag.
                dlgMessage.EnterClick = Not objMessage.IsAlert
                ' The caller's bolNoFocus decides the default button unless the message is a
                ' yes/no kind with FixNoFocus set; then the message's own IsNoFocus overrides it.
                ' OK boxes always use the caller's value.
                Dim bolFocus As Boolean = bolNoFocus
                If objMessage.ShowKind <> MessageShowKind.BOX_OK Then
                    If objMessage.FixNoFocus Then
                        bolFocus = objMessage.IsNoFocus
                    End If
                End If
                dlgMessage.SetButtonDefault(bolFocus)

                ' FocusSetOk is False only for BOX_YESNO_N, the same kind whose starting result is
                ' False.
                dlgMessage.FocusSetOk = (objMessage.ShowKind <> MessageShowKind.BOX_YESNO_N)
                dlgMessage.ResultButtonOK = System.Windows.Forms.DialogResult.OK
                dlgMessage.ResultButtonCancel = System.Windows.Forms.DialogResult.Cancel
                Dim bolFrmColor As Boolean = False
                ' Custom colours are applied only when both pass IsColor; otherwise the dialog
                ' copies the owner form's colours. Adding &HFF000000 gives the stored RGB value a
                ' fully opaque alpha, so a stored &HFFFFFF sums to -1, which FromArgb reads as
                ' opaque white.
                If IsColor(objMessage.BoxBackColor) AndAlso IsColor(objMessage.BoxForeColor) Then
                    dlgMessage.BackColor = System.Drawing.Color.FromArgb(&HFF000000 + objMessage.BoxBackColor)
                    dlgMessage.ForeColor = System.Drawing.Color.FromArgb(&HFF000000 + objMessage.BoxForeColor)

                    ' Buttons, focused or not, take the same colours as the dialog itself.
                    dlgMessage.ButtonBackColor = dlgMessage.BackColor
                    dlgMessage.ButtonForeColor = dlgMessage.ForeColor
                    dlgMessage.ButtonFocusBackColor = dlgMessage.BackColor
                    dlgMessage.ButtonFocusForeColor = dlgMessage.ForeColor
                    bolFrmColor = True
                End If
                If Not bolFrmColor Then
                    dlgMessage.SetFormColor(CType(frmOwner, Form))
                End If
                ' Title order, lowest to highest: owner form text, the resource Title when that
                ' text is blank, a non-empty BoxTitle, then a non-empty strTitle argument.
                ' frmOwner must not be Nothing for box kinds, since its Text is read here.
                dlgMessage.Text = frmOwner.Text
                If dlgMessage.Text.Trim.Length < 1 Then
                    dlgMessage.Text = My.Resources.Resources.Title
                End If
                If objMessage.BoxTitle IsNot Nothing Then
                    If objMessage.BoxTitle.Length > 0 Then
                        dlgMessage.Text = objMessage.BoxTitle
                    End If
                End If
                If Not String.IsNullOrEmpty(strTitle) Then
                    dlgMessage.Text = strTitle
                End If
                dlgMessage.MessageText = strMessage
                dlgMessage.MessageSourceVisible = False
                Select Case objMessage.IconType
                    Case MessageIconKind.SYS_INFORMATION
                        dlgMessage.MessageIcon = System.Drawing.SystemIcons.Information

                    Case MessageIconKind.SYS_QUESTION
                        dlgMessage.MessageIcon = System.Drawing.SystemIcons.Question

                    Case MessageIconKind.SYS_WARNING
                        dlgMessage.MessageIcon = System.Drawing.SystemIcons.Warning

                    Case MessageIconKind.SYS_ERROR
                        dlgMessage.MessageIcon = System.Drawing.SystemIcons.Error

                    ' A custom icon is loaded from the file path in IconLocation. A missing or
                    ' unreadable file leaves the dialog without an icon instead of failing the
                    ' message.
                    Case MessageIconKind.CUSTOM
                        Try
                            dlgMessage.MessageIcon = New System.Drawing.Icon(objMessage.IconLocation)
                        Catch ex As Exception
                            dlgMessage.MessageIcon = Nothing
                        End Try
                    Case Else
                        dlgMessage.MessageIcon = Nothing
                End Select
                dlgMessage.SoundKind = objMessage.SoundKind
                dlgMessage.SoundLocation = objMessage.SoundLocation

            ' For the status bar, the "↓" separators and every line break become spaces so the
            ' text reads as one line. Replacing vbCrLf first turns each CRLF pair into one space
            ' rather than two. No dialog is created on this path.
            Case MessageShowKind.STATUSBAR
                strMessage = strMessage.Replace("↓", " ")
                strMessage = strMessage.Replace(vbCrLf, " ")
                strMessage = strMessage.Replace(vbCr, " ")
                strMessage = strMessage.Replace(vbLf, " ")

            Case MessageShowKind.NONE

        End Select

        'エフェクト
        MessageEffector.BackFlash(objMessage.BackFlashCount, objMessage.BackFlashTime, objMessage.BackFlashColor1, objMessage.BackFlashColor2, False)
        ' The sound is played here only when there is no dialog or the text is empty. Otherwise
        ' this call is skipped and the dialog was given SoundKind and SoundLocation above instead.
        If dlgMessage Is Nothing Or strMessage = "" Then
            MessageEffector.PlaySound(objMessage.SoundKind, objMessage.SoundLocation)
        End If

        If notBox IsNot Nothing Then
            'メッセージ表示しない
        ElseIf dlgMessage IsNot Nothing Then
            ' An empty text with a box kind shows nothing and yields True, leaving only the
            ' background effect.
            If strMessage <> "" Then
                dlgMessage.Show()

                ' The result is True only when the dialog reports DialogResult.OK, the value
                ' assigned to its OK button through ResultButtonOK; any other outcome gives False.
                bolResult = dlgMessage.ResultMessage = System.Windows.Forms.DialogResult.OK
            Else
                '背景効果のみ
                bolResult = True
            End If
        End If
        ' The dialog is closed, then disposed only if Close has not already done so, and the
        ' reference is cleared so each call builds a fresh dialog.
        If dlgMessage IsNot Nothing Then
            dlgMessage.Close()
            If Not dlgMessage.IsDisposed Then
                dlgMessage.Dispose()
            End If
            dlgMessage = Nothing
        End If
        notBox = Nothing

        ' For box kinds with text this is the user's answer. Empty text gives True, and every
        ' other path returns the starting result set from DefaultShowKind.
        Return bolResult

    End Function


End Class
End Namespace
