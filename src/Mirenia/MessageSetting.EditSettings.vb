' Maps a message ID to the settings that govern how that message may be edited: an editable level,
' and four flags for whether it is shown for editing and whether its text, icon and background may
' be changed. Each function first tests which ID range the value lies in, using half-open
' intervals bounded by the ID_MIN_ range constants, then matches individual IDs in a Select Case
' and returns early on a match. Any ID not returned from inside a block reaches the default at the
' end, which is EDIT_LOCK_LEVEL for the level and True for each flag. The only outside state read
' is AppGlobal.System.AutoRestor, and none of the functions writes anything, so they can be called
' in any order.
Imports Mirenia.MessageID

Namespace Mirenia
Partial Public Class MessageSetting

    ''' <summary>
    ''' メッセージID値から編集可能レベルを取得する
    ''' 　・デフォルト機能レベル　　90
    ''' </summary>
    ''' <param name="intID">メッセージID</param>
    ''' <returns>編集可能レベル</returns>
    Private Function getEditableLevel(ByRef intID As MessageID) As Integer

        '-----------------------------------------------------------
        ' 個人情報メッセージ系（0～1000）
        '-----------------------------------------------------------
        If intID >= ID_MIN_PERSON And _
           intID < ID_MIN_SEARCH Then

            ' Select Case in Visual Basic never falls through, so a Case with no body, such as
            ' PERSONINF新住所地未登録, does not share the next Case's Return. Its ID leaves the Select
            ' and ends at Return EDIT_LOCK_LEVEL, so only IDs whose own Case holds Return 90 get
            ' level 90.
            Select Case intID
                Case PERSONINFメモ
                    Return 90
                Case PERSONINF受付済
                    Return 90
                Case PERSONINF新住所地未登録
                Case PERSONINF再転入回復日あり
                    Return 90
                Case PERSONINF再転入日あり
                    ' When AutoRestor is True this ID gets 90. When it is False, control leaves
                    ' the Select and the function returns EDIT_LOCK_LEVEL, so the result follows
                    ' that setting at the time of each call.
                    If AppGlobal.System.AutoRestor Then
                        Return 90
                    End If
                Case PERSONINF登録日指定
                Case PERSONINF転出受付不能あり
                    Return 90
                Case PERSONINF書類呈示船員南極
                    Return 90
                Case PERSONINF書類呈示船員南極不在一括
                    Return 90
                Case PERSONINF属性不一致交付
                Case PERSONINF属性不一致受理一般
                Case PERSONINF属性不一致受理船員
                    Return 90
                Case PERSONINF属性不一致受理南極
                    Return 90
            End Select

        End If

        '-----------------------------------------------------------
        ' 検索メッセージ系（1000～2000）
        '-----------------------------------------------------------
        If intID >= ID_MIN_SEARCH And _
           intID < ID_MIN_ACCEPT Then

            ' The same rule applies in this block. Of the listed search IDs, only those whose own
            ' Case returns 90 (for example SEARCHINF抽出なし, SEARCHINF投票済み返票, SEARCHQUS期日前対象者) get
            ' 90. SEARCHINF条件未設定 through SEARCHINF抽出件数過多 and the other empty Cases end at
            ' EDIT_LOCK_LEVEL, as do search-range IDs not listed at all.
            Select Case intID
                Case SEARCHINF条件未設定
                Case SEARCHINF再検索未設定
                Case SEARCHINF日付不正
                Case SEARCHINF検索不可画面属性
                Case SEARCHINF検索不可画面バーコード
                Case SEARCHINF世帯検索不能
                Case SEARCHINF世帯検索対象未表示
                Case SEARCHINF名簿番号入力不正
                Case SEARCHINF名簿番号入力抜け
                Case SEARCHINF入力不可項目入力済み
                Case SEARCHINF抽出件数過多
                Case SEARCHINF抽出なし
                    Return 90
                Case SEARCHINF抽出なしバーコード
                    Return 90
                Case SEARCHINF抽出なし単身世帯
                Case SEARCHINF受付可能選挙なし
                    Return 90
                Case SEARCHINF受付可能選挙なし交付
                Case SEARCHINF受付可能選挙なし受理
                Case SEARCHINF受付可能選挙なし受理南極
                Case SEARCHINF受付可能選挙なし受理船員
                Case SEARCHINF受付可能選挙なし返票
                Case SEARCHINF投票済み返票
                    Return 90
                Case SEARCHINF受付場所受付不可開票区
                    Return 90
                Case SEARCHINF端末受付不可管轄区
                    Return 90
                Case SEARCHINF期日前対象者
                Case SEARCHQUS期日前対象者
                    Return 90
                Case SEARCHINF不在者対象者
                    Return 90
                Case SEARCHQUS不在者対象者
                    Return 90
                Case SEARCHINF４抹最終投票日
                    Return 90
                ' The last Case has no body, so this ID, like any unmatched search ID, ends at the
                ' final Return.
                Case SEARCHINFコード桁数不正
            End Select

        End If

        '-----------------------------------------------------------
        ' 受付メッセージ系（2000～3000）
        '-----------------------------------------------------------
        If intID >= ID_MIN_ACCEPT And _
           intID < ID_MIN_PRINT Then

            ' In the accept block only four IDs reach Return 90: ACCEPTINF受付完了期日前,
            ' ACCEPTINF受付完了当日, ACCEPTQUS受付実施投票事由 and ACCEPTQUS受付実施受付不可あり. Every other listed
            ' accept ID has an empty Case and ends at EDIT_LOCK_LEVEL.
            Select Case intID
                Case ACCEPTINF受付完了期日前
                    Return 90
                Case ACCEPTINF受付完了期日前返票
                Case ACCEPTINF受付完了当日
                    Return 90
                Case ACCEPTINF受付完了当日返票
                Case ACCEPTINF受付完了不在直接
                Case ACCEPTINF受付完了交付
                Case ACCEPTINF受付完了一括交付
                Case ACCEPTINF受付完了受理
                Case ACCEPTINF受付完了一括受理
                Case ACCEPTINF受付完了不在返票
                Case ACCEPTINF受付完了返戻
                Case ACCEPTINF受付完了代理
                Case ACCEPTINF受付完了代理更新
                Case ACCEPTINF受付完了再発行
                Case ACCEPTINF取消完了
                Case ACCEPTINF取消完了再発行
                Case ACCEPTINF取消完了返戻
                Case ACCEPTINF取消完了交付
                Case ACCEPTINF取消完了受理
                Case ACCEPTINF取消完了返票
                Case ACCEPTQUS受付実施
                Case ACCEPTQUS受付実施一括交付
                Case ACCEPTQUS受付実施一括受理
                Case ACCEPTQUS受付実施返戻世帯
                Case ACCEPTQUS拒否実施
                Case ACCEPTQUS拒否実施代理
                Case ACCEPTQUS取消実施
                Case ACCEPTQUS取消実施再発行
                Case ACCEPTQUS取消実施返戻
                Case ACCEPTQUS取消実施返戻世帯
                Case ACCEPTQUS取消実施交付
                Case ACCEPTQUS取消実施受理
                Case ACCEPTQUS取消実施返票
                ' A Return placed after a run of empty Cases applies only to the Case it sits
                ' under. To give another listed ID level 90, the Return must go inside that ID's
                ' own Case.
                Case ACCEPTQUS受付実施投票事由
                    Return 90
                Case ACCEPTQUS受付実施受付不可あり
                    Return 90
                Case ACCEPTINF不在対象者
                Case ACCEPTQUS不在対象者
                Case ACCEPTINF不在対象選挙
                Case ACCEPTQUS不在対象選挙
                Case ACCEPTQUS不在対象期日前実施
                Case ACCEPTINF期日前対象者
                Case ACCEPTQUS期日前対象者
                Case ACCEPTINF期日前対象選挙
                Case ACCEPTQUS期日前対象選挙
                Case ACCEPTQUS期日前対象不在実施
                Case ACCEPTINF再発行不可
                Case ACCEPTINF再発行不可処理日
                Case ACCEPTQUS期日前再発行のみ
                Case ACCEPTINF期日前再発行のみ
                Case ACCEPTQUS当日再発行のみ
                Case ACCEPTINF当日再発行のみ
                Case ACCEPTQUS本日外受付
                Case ACCEPTINF本日外受付当日
                Case ACCEPTQUS立会人未設定受付
                Case ACCEPTQUS代理補助者登録
                Case ACCEPTINF不在投票日受理日より大
                Case ACCEPTINF交付日が受理日と同一
                Case ACCEPTQUS交付日が受理日と同一
                Case ACCEPTINF選挙未選択
                Case ACCEPTINF不可選挙選択
                Case ACCEPTINF不可選挙選択取消
                Case ACCEPTINF受付日未指定
                Case ACCEPTINF日付入力不正
                Case ACCEPTINF項目未入力
                Case ACCEPTINF項目未指定
                Case ACCEPTINF項目未選択
                Case ACCEPTINF項目設定不可
                Case ACCEPTINF期日前不可端末
                Case ACCEPTINF期日前拒否不可端末
                Case ACCEPTINF当日不可端末
                Case ACCEPTINF当日拒否不可端末
                Case ACCEPTINF当日不可選挙選択
                Case ACCEPTINF拒否不可画面
                Case ACCEPTINF代理登録不可画面
                Case ACCEPTINF代理投票未実行
                Case ACCEPTINF代理投票済未選択
                Case ACCEPTINF代理済投票以外選択
                Case ACCEPTINF代理設定不能投票選択
                Case ACCEPTINF代理設定可能投票未実行
                Case ACCEPTINF代理設定可能投票未選択
                Case ACCEPTINF返戻理由変更不可
                Case ACCEPTINF返戻日変更不可
                Case ACCEPTINF世帯一括件数過多
                Case ACCEPTINF世帯一括該当なし
                Case ACCEPTINF送付先内容確認
                Case ACCEPTINF送付先内容確認未入力
                Case ACCEPTINF取消不可画面
                Case ACCEPTINF取消投票未実行
                Case ACCEPTINF取消返戻未実行
                Case ACCEPTINF取消返戻未実行世帯
                Case ACCEPTINF取消返戻再発行済世帯
                Case ACCEPTINF取消交付以外
                Case ACCEPTINF取消受理以外
                Case ACCEPTINF取消返票以外
                Case ACCEPTINF取消当日以外
            End Select

        End If

        '-----------------------------------------------------------
        ' ラベル印刷メッセージ系（3000～4000）
        '-----------------------------------------------------------
        If intID >= ID_MIN_PRINT And _
           intID < ID_MIN_OTHER Then

            ' Every Case in the print block is empty, so each ID in this range, listed or not,
            ' returns EDIT_LOCK_LEVEL. The list records which IDs belong here but does not change
            ' the result.
            Select Case intID
                Case PRINTQUSラベル実行バーコード
                Case PRINTQUSラベル実行宛名施設
                Case PRINTQUSラベル実行宛名個人
                Case PRINTQUSラベル実行宛名送付先
                Case PRINTQUSラベル実行宛名異動先
                Case PRINTQUS実行入場券
                Case PRINTQUS転用登録再発行日処理日
                Case PRINTQUS転用登録再発行日返戻日
                Case PRINTINFラベル実行不可画面
                Case PRINTINF宛名施設該当なし
                Case PRINTINF宛名送付先情報なし
                Case PRINTINFバーコード対象未指定
                Case PRINTINF宣誓書対象未指定
                Case PRINTINF不在対象未指定
                Case PRINTINF項目未指定
                Case PRINTINF返戻受付なし
                Case PRINTINF再発行受付なし
                Case PRINTINF個人名住所未設定
            End Select

        End If

        '-----------------------------------------------------------
        ' その他メッセージ系（4000～5000）
        '-----------------------------------------------------------
        If intID >= ID_MIN_OTHER And _
           intID < ID_MIN_OTHER + ID_STEP Then

            ' The upper bound here is ID_MIN_OTHER + ID_STEP rather than another range constant,
            ' so IDs at or beyond that sum match no block and get EDIT_LOCK_LEVEL. Within the
            ' range, only the three screen-clear confirmations, OTHERINFバーコード読取受付 and
            ' OTHERQUSバーコード検索による破棄確認 return 90.
            Select Case intID
                Case OTHERQUS画面消去確認F3
                    Return 90
                Case OTHERQUS画面消去確認F4
                    Return 90
                Case OTHERQUS画面消去確認ESC
                    Return 90
                Case OTHERQUS編集破棄
                Case OTHERQUS編集破棄施設選択実施
                Case OTHERQUS編集破棄画面終了
                Case OTHERINFバーコード読取受付
                    Return 90
                Case OTHERQUSバーコード検索による破棄確認
                    Return 90
                Case OTHERQUS宛名番号検索による破棄確認
                Case OTHERQUS世帯バーコード検索による破棄確認
                Case OTHERQUS選挙人指定追加
                Case OTHERQUS選挙人指定解除
                Case OTHERINF選挙人交付済なし
                Case OTHERINF選挙人指定追加不能
                Case OTHERQUS当日投票数更新確認
                Case OTHERQUS当日投票数更新完了
                Case OTHERINF当日投票数システム日付不正
                Case OTHERINF当日投票数該当情報なし
                Case OTHERINF世帯情報使用不可端末
                Case OTHERINF施設番号不正
                Case OTHERINF施設番号未登録
                Case OTHERINF選挙人指定重複
                Case OTHERINF選挙人処理済
                Case OTHERQUS選挙人指定重複追加確認
                Case OTHERQUS選挙人処理済追加確認
                Case OTHERINF項目未入力
                Case OTHERINF項目未選択
                Case OTHERINF項目入力値不正
                Case OTHERINF項目選択不能
            End Select

        End If

        ' This default covers IDs outside every range, IDs that are in a range but unlisted,
        ' listed IDs with an empty Case, and PERSONINF再転入日あり when AutoRestor is off. For example,
        ' PERSONINFメモ returns 90 at its own Case, while PERSONINF新住所地未登録 exits its Select and
        ' reaches this line.
        Return EDIT_LOCK_LEVEL

    End Function

    ''' <summary>
    ''' メッセージＩＤ値から編集可能区分を取得する
    ''' </summary>
    ''' <param name="intID">メッセージID</param>
    ''' <returns>ロック状態</returns>
    Private Function getEditShowKind(ByRef intID As MessageID) As Boolean

        ' Only the two household return IDs in the accept range yield False, and the range test
        ' skips the Select for any ID outside that range. For example, ACCEPTQUS受付実施返戻世帯 gives
        ' False here and in getEditIcon and getEditBox, True in getEditText, and EDIT_LOCK_LEVEL
        ' in getEditableLevel because its Case there is empty.
        If intID >= ID_MIN_ACCEPT And _
           intID < ID_MIN_PRINT Then

            Select Case intID
                Case ACCEPTQUS受付実施返戻世帯
                    Return False
                Case ACCEPTQUS取消実施返戻世帯
                    Return False
            End Select
        End If

        ' Every other ID gets True, including PERSONINFメモ, which the icon, background and text
        ' functions all set to False.
        Return True

    End Function

    ''' <summary>
    ''' メッセージＩＤ値から文字の編集可能区分を取得する
    ''' </summary>
    ''' <param name="intID">メッセージID</param>
    ''' <returns>ロック状態</returns>
    Private Function getEditText(ByRef intID As MessageID) As Boolean

        ' Only PERSONINFメモ has its text flag set to False; every other ID, including the two
        ' household IDs that getEditIcon and getEditBox lock, returns True at the end. PERSONINFメモ
        ' therefore has editable level 90 while its text, icon and background flags are all False.
        If intID >= ID_MIN_PERSON And _
           intID < ID_MIN_SEARCH Then

            Select Case intID
                Case PERSONINFメモ
                    Return False
            End Select
        End If

        Return True

    End Function

    ''' <summary>
    ''' メッセージＩＤ値からアイコンの編集可能区分を取得する
    ''' </summary>
    ''' <param name="intID">メッセージID</param>
    ''' <returns>ロック状態</returns>
    Private Function getEditIcon(ByRef intID As MessageID) As Boolean

        ' The icon flag is False for PERSONINFメモ and for both household return IDs in the accept
        ' range. The two range tests are separate Ifs, each guarding only its own Select.
        If intID >= ID_MIN_PERSON And _
           intID < ID_MIN_SEARCH Then

            Select Case intID
                Case PERSONINFメモ
                    Return False
            End Select
        End If

        If intID >= ID_MIN_ACCEPT And _
        intID < ID_MIN_PRINT Then

            Select Case intID
                Case ACCEPTQUS受付実施返戻世帯
                    Return False
                Case ACCEPTQUS取消実施返戻世帯
                    Return False
            End Select
        End If

        ' Any ID not matched above gets True.
        Return True

    End Function

    ''' <summary>
    ''' メッセージＩＤ値から背景の編集可能区分を取得する
    ''' </summary>
    ''' <param name="intID">メッセージID</param>
    ''' <returns>ロック状態</returns>
    Private Function getEditBox(ByRef intID As MessageID) As Boolean

        ' getEditBox checks the same IDs and ranges as getEditIcon, so both return the same value
        ' for any ID. Changing one list without the other makes them differ.
        If intID >= ID_MIN_PERSON And _
           intID < ID_MIN_SEARCH Then

            Select Case intID
                Case PERSONINFメモ
                    Return False
            End Select
        End If

        If intID >= ID_MIN_ACCEPT And _
        intID < ID_MIN_PRINT Then

            Select Case intID
                Case ACCEPTQUS受付実施返戻世帯
                    Return False
                Case ACCEPTQUS取消実施返戻世帯
                    Return False
            End Select
        End If

        ' Any ID not matched above gets True.
        Return True

    End Function

End Class
End Namespace
