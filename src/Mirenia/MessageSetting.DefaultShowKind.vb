' Maps each message ID to the way that message is shown by default: an OK box, a yes/no box (the
' `_Y` or `_N` kind), the status bar, or NONE. The function first finds which numeric block the
' ID's value falls into. It then runs that block's Select Case to pick the kind. Each block range
' is half-open: the lower bound is included and the upper bound is excluded. An ID that no listed
' case matches drops through every block and falls back to NONE.
Namespace Mirenia
Partial Public Class MessageSetting

#Region "メッセージ表示種別"

    ''' <summary>
    ''' The parameter is ByRef, but the function never assigns it, so the caller's value is never
    ''' changed. Each path either returns from inside a matching Case or reaches the final NONE, so
    ''' the function always returns a value.
    ''' </summary>
    Private Function getDefaultShowKind(ByRef intID As MessageID) As MessageShowKind

        'CASE 0 TO 999
        If intID >= ID_MIN_PERSON And intID < ID_MIN_SEARCH Then
            ' A person-block ID that matches no Case here leaves the Select without returning and
            ' goes on to the later range checks.
            Select Case intID

                Case MessageID.PERSONINFメモ _
                    , MessageID.PERSONINF受付済 _
                    , MessageID.PERSONINF新住所地未登録 _
                    , MessageID.PERSONINF登録日指定 _
                    , MessageID.PERSONINF転出受付不能あり _
                    , MessageID.PERSONINF書類呈示船員南極不在一括 _
                    , MessageID.PERSONINF属性不一致交付 _
                    , MessageID.PERSONINF属性不一致受理船員 _
                    , MessageID.PERSONINF属性不一致受理一般 _
                    , MessageID.PERSONINF属性不一致受理南極

                    ' Every member in the group above gets an OK-only box.
                    Return MessageShowKind.BOX_OK

                ' These two IDs are sent to the status bar instead of a box, so no dialog is
                ' raised for them.
                Case MessageID.PERSONINF再転入回復日あり _
                    , MessageID.PERSONINF再転入日あり

                    Return MessageShowKind.STATUSBAR

                ' This is the only person-block ID that is asked as a question, and it uses the
                ' `_Y` yes/no kind.
                Case MessageID.PERSONINF書類呈示船員南極
                    Return MessageShowKind.BOX_YESNO_Y
            End Select
        End If

        'CASE 1000 TO 1999
        If intID >= ID_MIN_SEARCH And intID < ID_MIN_ACCEPT Then

            ' For example, SEARCHINF抽出なし lies in the search range and matches the first Case, so
            ' it returns BOX_OK. A search-range ID listed in no Case returns nothing here and ends
            ' as NONE.
            Select Case intID
                Case MessageID.SEARCHINF抽出件数過多 _
                    , MessageID.SEARCHINF名簿番号入力不正 _
                    , MessageID.SEARCHINF検索不可画面属性 _
                    , MessageID.SEARCHINF検索不可画面バーコード _
                    , MessageID.SEARCHINF名簿番号入力抜け _
                    , MessageID.SEARCHINF入力不可項目入力済み _
                    , MessageID.SEARCHINF抽出なし _
                    , MessageID.SEARCHINF抽出なしバーコード _
                    , MessageID.SEARCHINF抽出なし単身世帯 _
                    , MessageID.SEARCHINF世帯検索不能 _
                    , MessageID.SEARCHINF世帯検索対象未表示 _
                    , MessageID.SEARCHINF日付不正 _
                    , MessageID.SEARCHINF条件未設定 _
                    , MessageID.SEARCHINF再検索未設定 _
                    , MessageID.SEARCHINF期日前対象者 _
                    , MessageID.SEARCHINF不在者対象者 _
                    , MessageID.SEARCHINF４抹最終投票日 _
                    , MessageID.SEARCHINF受付可能選挙なし _
                    , MessageID.SEARCHINF受付場所受付不可開票区 _
                    , MessageID.SEARCHINF受付可能選挙なし交付 _
                    , MessageID.SEARCHINF受付可能選挙なし受理 _
                    , MessageID.SEARCHINF受付可能選挙なし受理南極 _
                    , MessageID.SEARCHINF受付可能選挙なし受理船員 _
                    , MessageID.SEARCHINF受付可能選挙なし返票 _
                    , MessageID.SEARCHINF投票済み返票 _
                    , MessageID.SEARCHINFコード桁数不正 _
                    , MessageID.SEARCHINF端末受付不可管轄区

                    Return MessageShowKind.BOX_OK

                ' These question IDs mirror the SEARCHINF期日前対象者 and SEARCHINF不在者対象者 notices in the
                ' group above. The notices get an OK box, and these get a `_Y` yes/no box.
                Case MessageID.SEARCHQUS期日前対象者 _
                     , MessageID.SEARCHQUS不在者対象者
                    Return MessageShowKind.BOX_YESNO_Y


            End Select

        End If

        'CASE 2000 TO 2999
        If intID >= ID_MIN_ACCEPT And intID < ID_MIN_PRINT Then

            ' The accept block holds the largest groups. One OK list is followed by three question
            ' lists, and each question list maps to a different kind.
            Select Case intID

                ' Completion notices, cancellation notices and input or state errors all share the
                ' OK-only box.
                Case MessageID.ACCEPTINF受付完了期日前 _
                    , MessageID.ACCEPTINF受付完了期日前返票 _
                    , MessageID.ACCEPTINF受付完了当日 _
                    , MessageID.ACCEPTINF受付完了不在直接 _
                    , MessageID.ACCEPTINF受付完了当日返票 _
                    , MessageID.ACCEPTINF受付完了交付 _
                    , MessageID.ACCEPTINF受付完了受理 _
                    , MessageID.ACCEPTINF受付完了一括交付 _
                    , MessageID.ACCEPTINF受付完了不在返票 _
                    , MessageID.ACCEPTINF受付完了一括受理 _
                    , MessageID.ACCEPTINF受付完了返戻 _
                    , MessageID.ACCEPTINF受付完了再発行 _
                    , MessageID.ACCEPTINF受付完了代理 _
                    , MessageID.ACCEPTINF受付完了代理更新 _
                    , MessageID.ACCEPTINF取消完了 _
                    , MessageID.ACCEPTINF取消完了再発行 _
                    , MessageID.ACCEPTINF取消完了返戻 _
                    , MessageID.ACCEPTINF取消完了交付 _
                    , MessageID.ACCEPTINF取消完了受理 _
                    , MessageID.ACCEPTINF取消完了返票 _
                    , MessageID.ACCEPTINF選挙未選択 _
                    , MessageID.ACCEPTINF不可選挙選択 _
                    , MessageID.ACCEPTINF不可選挙選択取消 _
                    , MessageID.ACCEPTINF不在投票日受理日より大 _
                    , MessageID.ACCEPTINF本日外受付当日 _
                    , MessageID.ACCEPTINF交付日が受理日と同一 _
                    , MessageID.ACCEPTINF期日前再発行のみ _
                    , MessageID.ACCEPTINF当日再発行のみ _
                    , MessageID.ACCEPTINF再発行不可 _
                    , MessageID.ACCEPTINF再発行不可処理日 _
                    , MessageID.ACCEPTINF項目未入力 _
                    , MessageID.ACCEPTINF項目未指定 _
                    , MessageID.ACCEPTINF項目設定不可 _
                    , MessageID.ACCEPTINF項目未選択 _
                    , MessageID.ACCEPTINF日付入力不正 _
                    , MessageID.ACCEPTINF受付日未指定 _
                    , MessageID.ACCEPTINF期日前対象者 _
                    , MessageID.ACCEPTINF期日前対象選挙 _
                    , MessageID.ACCEPTINF不在対象者 _
                    , MessageID.ACCEPTINF不在対象選挙 _
                    , MessageID.ACCEPTINF返戻理由変更不可 _
                    , MessageID.ACCEPTINF送付先内容確認 _
                    , MessageID.ACCEPTINF送付先内容確認未入力 _
                    , MessageID.ACCEPTINF返戻日変更不可 _
                    , MessageID.ACCEPTINF世帯一括件数過多 _
                    , MessageID.ACCEPTINF世帯一括該当なし _
                    , MessageID.ACCEPTINF期日前不可端末 _
                    , MessageID.ACCEPTINF期日前拒否不可端末 _
                    , MessageID.ACCEPTINF当日不可端末 _
                    , MessageID.ACCEPTINF当日拒否不可端末 _
                    , MessageID.ACCEPTINF当日不可選挙選択 _
                    , MessageID.ACCEPTINF拒否不可画面 _
                    , MessageID.ACCEPTINF取消不可画面 _
                    , MessageID.ACCEPTINF代理投票未実行 _
                    , MessageID.ACCEPTINF代理投票済未選択 _
                    , MessageID.ACCEPTINF代理済投票以外選択 _
                    , MessageID.ACCEPTINF代理設定可能投票未実行 _
                    , MessageID.ACCEPTINF代理設定可能投票未選択 _
                    , MessageID.ACCEPTINF代理設定不能投票選択 _
                    , MessageID.ACCEPTINF取消投票未実行 _
                    , MessageID.ACCEPTINF取消返戻未実行 _
                    , MessageID.ACCEPTINF取消返戻未実行世帯 _
                    , MessageID.ACCEPTINF取消返戻再発行済世帯 _
                    , MessageID.ACCEPTINF取消交付以外 _
                    , MessageID.ACCEPTINF取消受理以外 _
                    , MessageID.ACCEPTINF取消返票以外 _
                    , MessageID.ACCEPTINF取消当日以外 _
                    , MessageID.ACCEPTINF代理登録不可画面

                    Return MessageShowKind.BOX_OK

                ' These questions use the `_Y` yes/no kind, unlike the cancellation and rejection
                ' questions further down, which use `_N`.
                Case MessageID.ACCEPTQUS受付実施 _
                    , MessageID.ACCEPTQUS取消実施返戻 _
                    , MessageID.ACCEPTQUS不在対象者 _
                    , MessageID.ACCEPTQUS受付実施投票事由 _
                    , MessageID.ACCEPTQUS代理補助者登録 _
                    , MessageID.ACCEPTQUS受付実施受付不可あり _
                    , MessageID.ACCEPTQUS期日前対象者 _
                    , MessageID.ACCEPTQUS期日前再発行のみ _
                    , MessageID.ACCEPTQUS当日再発行のみ

                    Return MessageShowKind.BOX_YESNO_Y

                ' These two household questions carry the QUS name but are shown on the status
                ' bar, so they produce no yes/no box.
                Case MessageID.ACCEPTQUS受付実施返戻世帯 _
                     , MessageID.ACCEPTQUS取消実施返戻世帯

                    Return MessageShowKind.STATUSBAR

                ' Cancellation, bulk, rejection and date-conflict questions all return the `_N`
                ' yes/no kind.
                Case MessageID.ACCEPTQUS取消実施 _
                    , MessageID.ACCEPTQUS取消実施再発行 _
                    , MessageID.ACCEPTQUS取消実施交付 _
                    , MessageID.ACCEPTQUS取消実施受理 _
                    , MessageID.ACCEPTQUS取消実施返票 _
                    , MessageID.ACCEPTQUS受付実施一括交付 _
                    , MessageID.ACCEPTQUS受付実施一括受理 _
                    , MessageID.ACCEPTQUS不在対象選挙 _
                    , MessageID.ACCEPTQUS期日前対象選挙 _
                    , MessageID.ACCEPTQUS期日前対象不在実施 _
                    , MessageID.ACCEPTQUS立会人未設定受付 _
                    , MessageID.ACCEPTQUS不在対象期日前実施 _
                    , MessageID.ACCEPTQUS拒否実施 _
                    , MessageID.ACCEPTQUS拒否実施代理 _
                    , MessageID.ACCEPTQUS本日外受付 _
                    , MessageID.ACCEPTQUS交付日が受理日と同一

                    Return MessageShowKind.BOX_YESNO_N

            End Select

        End If


        'CASE 3000 TO 3999
        If intID >= ID_MIN_PRINT And intID < ID_MIN_OTHER Then

            ' The print block checks its range against ID_MIN_OTHER as the upper bound. Any ID at
            ' or above that value skips this block and is handled by the last range check instead.
            Select Case intID

                ' Of all the label questions, only the relocation-address one takes the `_N` kind.
                ' The other label questions in the next Case take `_Y`.
                Case MessageID.PRINTQUSラベル実行宛名異動先

                    Return MessageShowKind.BOX_YESNO_N

                Case MessageID.PRINTQUSラベル実行宛名送付先 _
                    , MessageID.PRINTQUSラベル実行宛名個人 _
                    , MessageID.PRINTQUSラベル実行宛名施設 _
                    , MessageID.PRINTQUSラベル実行バーコード _
                    , MessageID.PRINTQUS転用登録再発行日返戻日 _
                    , MessageID.PRINTQUS転用登録再発行日処理日 _
                    , MessageID.PRINTQUS実行入場券

                    Return MessageShowKind.BOX_YESNO_Y

                ' These are print notices that report a missing target or missing data, and each
                ' gets an OK box.
                Case MessageID.PRINTINFラベル実行不可画面 _
                    , MessageID.PRINTINF宛名施設該当なし _
                    , MessageID.PRINTINF宛名送付先情報なし _
                    , MessageID.PRINTINFバーコード対象未指定 _
                    , MessageID.PRINTINF項目未指定 _
                    , MessageID.PRINTINF宣誓書対象未指定 _
                    , MessageID.PRINTINF返戻受付なし _
                    , MessageID.PRINTINF再発行受付なし _
                    , MessageID.PRINTINF個人名住所未設定 _
                    , MessageID.PRINTINF不在対象未指定

                    Return MessageShowKind.BOX_OK


            End Select
        End If


        ' The last block has no named upper constant. Its end is computed as ID_MIN_OTHER +
        ' ID_STEP, so an ID at or beyond that sum matches no block and returns NONE.
        If intID >= ID_MIN_OTHER And intID < ID_MIN_OTHER + ID_STEP Then
            Select Case intID

                ' The screen-clear confirmations for ESC, F3 and F4, together with the
                ' discard-on-exit question, all use the `_Y` kind.
                Case MessageID.OTHERQUS画面消去確認ESC _
                    , MessageID.OTHERQUS画面消去確認F3 _
                    , MessageID.OTHERQUS画面消去確認F4 _
                    , MessageID.OTHERQUS編集破棄画面終了

                    Return MessageShowKind.BOX_YESNO_Y

                ' These discard and voter add/remove questions use the `_N` kind.
                Case MessageID.OTHERQUS編集破棄 _
                    , MessageID.OTHERQUS編集破棄施設選択実施 _
                    , MessageID.OTHERQUS選挙人指定追加 _
                    , MessageID.OTHERQUS選挙人指定解除

                    Return MessageShowKind.BOX_YESNO_N

                ' This group and the single Case that follows both return BOX_YESNO_Y. They could
                ' be merged without changing any result.
                Case MessageID.OTHERQUS当日投票数更新確認 _
                    , MessageID.OTHERQUSバーコード検索による破棄確認 _
                    , MessageID.OTHERQUS宛名番号検索による破棄確認 _
                    , MessageID.OTHERQUS世帯バーコード検索による破棄確認

                    Return MessageShowKind.BOX_YESNO_Y

                Case MessageID.OTHERQUS選挙人指定重複追加確認

                    Return MessageShowKind.BOX_YESNO_Y

                ' Adding a voter who has already been processed is asked with the `_N` kind.
                ' Adding a duplicate voter in the Case above is asked with `_Y`.
                Case MessageID.OTHERQUS選挙人処理済追加確認

                    Return MessageShowKind.BOX_YESNO_N

                ' OTHERQUS当日投票数更新完了 is listed in this group, so despite its QUS name it gets an
                ' OK-only box.
                Case MessageID.OTHERINF選挙人交付済なし _
                    , MessageID.OTHERINF選挙人指定追加不能 _
                    , MessageID.OTHERINF項目未入力 _
                    , MessageID.OTHERINF項目未選択 _
                    , MessageID.OTHERINF項目入力値不正 _
                    , MessageID.OTHERINF項目選択不能 _
                    , MessageID.OTHERQUS当日投票数更新完了 _
                    , MessageID.OTHERINF当日投票数システム日付不正 _
                    , MessageID.OTHERINF当日投票数該当情報なし _
                    , MessageID.OTHERINF世帯情報使用不可端末 _
                    , MessageID.OTHERINF施設番号不正 _
                    , MessageID.OTHERINF施設番号未登録 _
                    , MessageID.OTHERINF選挙人指定重複 _
                    , MessageID.OTHERINF選挙人処理済 _
                    , MessageID.OTHERINFバーコード読取受付

                    Return MessageShowKind.BOX_OK

            End Select
        End If

        ' This is the fallback when no block range contains the ID, or when the matching block's
        ' Select has no Case for it. For example, an ID valued below ID_MIN_PERSON fails all five
        ' range checks and returns NONE.
        Return MessageShowKind.NONE

    End Function

#End Region

End Class
End Namespace
