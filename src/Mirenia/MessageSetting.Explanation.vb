' Maps a message ID to a Japanese explanation of when that message is shown, as a private helper
' of the partial MessageSetting class. getExplanation first finds which of five ID ranges, bounded
' by the ID_MIN_* constants, holds the ID, then selects the matching entry inside that range's
' Select Case. Only some IDs carry text. An ID with an empty Case, or one outside every range,
' reaches the closing Return and yields String.Empty. Some explanations splice in KEY* placeholder
' constants, so the text names the exact token that the explanation says is swapped for a real
' value.
Namespace Mirenia
Partial Public Class MessageSetting

    ''' <summary>
    ''' メッセージ文字列を返す
    ''' </summary>
    ''' <param name="intID">メッセージID</param>
    Private Function getExplanation(ByRef intID As MessageID) As String
        ' Each range test is half-open, with the lower bound inclusive and the upper bound
        ' exclusive. An ID equal to ID_MIN_SEARCH therefore belongs to the search block, not this
        ' one. Adjacent blocks share a bound, so an ID sitting on that bound is claimed by just
        ' one of them.
        If intID >= ID_MIN_PERSON And intID < ID_MIN_SEARCH Then
            'option/infのID(0～999)
            Select Case intID
                ' VB Select Case runs only the first matching Case and never falls through, so
                ' each ID is handled solely by its own Case line.
                Case MessageID.PERSONINFメモ
                    Return "選挙人に対するメモ情報の、検索時の表示状態を指定します。" _
                         & "表示状態と背景画像の点滅・音声再生以外の情報は設定しても無視されます。"
                Case MessageID.PERSONINF受付済
                    Return "検索された選挙人が、既に何らかの受付処理を行っている場合に表示されます。" _
                         & "実施済みの処理の詳細が続いて表示されます。"
                Case MessageID.PERSONINF新住所地未登録
                    Return "検索された選挙人が県内転出から３か月以上経過して執行日を迎える状態になっており、" _
                         & "なおかつ新住所地とはなっていない場合に表示されます。"
                Case MessageID.PERSONINF再転入回復日あり
                    ' The placeholder constant is concatenated into the text rather than typed
                    ' out, so the explanation always shows the same token that the message
                    ' template uses.
                    Return "検索された選挙人が再転入回復日を過ぎれば受付可能となる場合に表示されます。" _
                         & KEY再転入回復日 & "の部分は実際の該当する日付に置き換えられます。"
                Case MessageID.PERSONINF再転入日あり
                    Return "検索された選挙人が転出後再転入し三カ月を過ぎれば受付可能となる場合に表示されます。" _
                         & KEY再転入後三カ月 & "の部分は実際の該当する日付に置き換えられます。"
                Case MessageID.PERSONINF登録日指定
                    Return "検索された選挙人が台帳登録日を過ぎれば受付可能となる場合に表示されます。" _
                         & KEY台帳登録日 & "の部分は実際の該当する日付に置き換えられます。"
                Case MessageID.PERSONINF転出受付不能あり
                    Return "検索された選挙人に、受付不可な選挙がある場合に表示されます。" _
                         & "受付可の選挙名が続いて表示されます。"
                Case MessageID.PERSONINF書類呈示船員南極
                    Return "受付画面で検索された選挙人の属性が船員・南極となる場合に表示されます。"
                Case MessageID.PERSONINF書類呈示船員南極不在一括
                    Return "不在者投票の一括交付画面で属性が船員・南極となる選挙人が含まれる場合に表示されます。"
                Case MessageID.PERSONINF属性不一致交付
                    Return "船員投票の交付画面で検索された選挙人の属性が船員とは異なっており、" _
                         & "基本設定で属性の異なる選挙人の受付を禁止している場合に表示されます。"
                ' This Case has no body. It matches 受理一般, leaves the Select without a Return, and
                ' ends at the final Return String.Empty. It does not pick up the 受理船員 text on the
                ' next Case.
                Case MessageID.PERSONINF属性不一致受理一般
                Case MessageID.PERSONINF属性不一致受理船員
                    Return "船員投票の受理画面で検索された選挙人の属性が船員とは異なっており、" _
                         & "基本設定で属性の異なる選挙人の受付を禁止している場合に表示されます。"
                Case MessageID.PERSONINF属性不一致受理南極
                    ' The 南極 variant differs from the 船員 ones only in the screen and attribute it
                    ' names.
                    Return "南極投票の受理画面で検索された選挙人の属性が南極とは異なっており、" _
                         & "基本設定で属性の異なる選挙人の受付を禁止している場合に表示されます。"
            End Select
        End If

        If intID >= ID_MIN_SEARCH And intID < ID_MIN_ACCEPT Then
            'search/inf/queのID(1000～1999)
            Select Case intID
                ' Each of these empty Cases catches its ID and skips the Returns below.
                ' SEARCHINF条件未設定, for example, yields String.Empty rather than the 抽出なし text.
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
                    ' 抽出なし and 抽出なしバーコード are separate IDs, so keyword and barcode searches can
                    ' explain "no match" differently.
                    Return "入力された検索条件に一致する選挙人が登録されていなかった場合に表示されます。"
                Case MessageID.SEARCHINF抽出なしバーコード
                    Return "入力されたバーコードに該当する選挙人が登録されていなかった場合に表示されます。"
                Case MessageID.SEARCHINF抽出なし単身世帯
                Case MessageID.SEARCHINF受付可能選挙なし
                    Return "検索された選挙人が、受付できる選挙がなかった場合に表示されます。"
                Case MessageID.SEARCHINF受付可能選挙なし交付
                Case MessageID.SEARCHINF受付可能選挙なし受理
                Case MessageID.SEARCHINF受付可能選挙なし受理南極
                Case MessageID.SEARCHINF受付可能選挙なし受理船員
                Case MessageID.SEARCHINF受付可能選挙なし返票
                Case MessageID.SEARCHINF投票済み返票
                    Return "不在者の返還画面で、検索された選挙人が期日前投票済のため、返還できない場合に表示されます。"
                Case MessageID.SEARCHINF受付場所受付不可開票区
                    ' Three placeholders are spliced in here, for the terminal's location, the
                    ' locations that could accept, and the screen's process name. Each is embedded
                    ' through its KEY constant.
                    Return "検索された選挙人が、端末に設定された受付場所では受付できない開票区に所属していた場合に表示されます。" _
                         & KEY受付場所 & "には端末が設定されている受付場所の名前が、" _
                         & KEY受付可能場所 & "には受付可能な受付場所名が表示され、" _
                         & KEY処理名 & "には検索を行った画面の処理の名前が表示されます(「受付」等)。"
                Case MessageID.SEARCHINF端末受付不可管轄区
                    Return "検索された選挙人が、端末の設定とは異なる行政区または開票区に所属していた場合に表示されます。" _
                         & KEY受付可能場所 & "には受付可能な行政区または開票区が表示され、" _
                         & KEY処理名 & "には検索を行った画面の処理の名前が表示されます(「受付」等)。"
                ' The INF/QUS pairs from here on differ only in whether the other voting screen is
                ' opened automatically.
                Case MessageID.SEARCHINF期日前対象者
                    Return "不在者投票の投票所受付画面で、検索された選挙人が期日前投票可能・かつ期日前投票受付画面を自動表示しない場合に表示されます。"
                Case MessageID.SEARCHQUS期日前対象者
                    Return "不在者投票の投票所受付画面で、検索された選挙人が期日前投票可能・かつ期日前投票受付画面を自動表示する場合に表示されます。"
                Case MessageID.SEARCHINF不在者対象者
                    Return "期日前投票の受付画面で、検索された選挙人が不在者投票しかできない場合・かつ不在者投票の投票所受付画面を自動表示しない場合に表示されます。"
                Case MessageID.SEARCHQUS不在者対象者
                    Return "期日前投票の受付画面で、検索された選挙人が不在者投票しかできない場合・かつ不在者投票の投票所受付画面を自動表示する場合に表示されます。"
                Case MessageID.SEARCHINF４抹最終投票日
                    Return "期日前投票の受付画面で、検索された選挙人が４か月抹消により投票可能日が執行日より前までとなる場合に表示されます。"
                Case MessageID.SEARCHINFコード桁数不正
            End Select
        End If

        ' In this block just four IDs return text: 受付完了期日前, 受付完了当日, 受付実施投票事由 and 受付実施受付不可あり. Every
        ' other listed ID, including the 返票 variants next to them, yields String.Empty.
        If intID >= ID_MIN_ACCEPT And intID < ID_MIN_PRINT Then
            'accept/inf/queのID(2000～2999)
            Select Case intID
                Case MessageID.ACCEPTINF受付完了期日前
                    Return "期日前投票の受付を完了した場合に表示されます。"
                ' This empty Case stops 受付完了期日前返票 from sharing the 期日前 text above, because there
                ' is no fall-through.
                Case MessageID.ACCEPTINF受付完了期日前返票
                Case MessageID.ACCEPTINF受付完了当日
                    Return "当日投票の受付を完了した場合に表示されます。"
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
                    ' This is reached only by 受付実施投票事由 itself. The empty QUS cases just above it
                    ' do not flow into it.
                    Return "受付時に、投票事由が４号事由または５号事由の場合に表示されます。"
                Case MessageID.ACCEPTQUS受付実施受付不可あり
                    Return "受付時に、複数選挙において一部の選挙のみ受付できる場合に表示されます。"
                Case MessageID.ACCEPTINF不在対象者
                Case MessageID.ACCEPTQUS不在対象者
                Case MessageID.ACCEPTINF不在対象選挙
                Case MessageID.ACCEPTQUS不在対象選挙
                Case MessageID.ACCEPTQUS不在対象期日前実施
                Case MessageID.ACCEPTINF期日前対象者
                Case MessageID.ACCEPTQUS期日前対象者
                Case MessageID.ACCEPTINF期日前対象選挙
                Case MessageID.ACCEPTQUS期日前対象選挙
                Case MessageID.ACCEPTQUS期日前対象不在実施
                ' The remaining accept IDs through 取消当日以外 all have empty Cases and end at the
                ' closing Return.
                Case MessageID.ACCEPTINF再発行不可
                Case MessageID.ACCEPTINF再発行不可処理日
                Case MessageID.ACCEPTQUS期日前再発行のみ
                Case MessageID.ACCEPTINF期日前再発行のみ
                Case MessageID.ACCEPTQUS当日再発行のみ
                Case MessageID.ACCEPTINF当日再発行のみ
                Case MessageID.ACCEPTQUS本日外受付
                Case MessageID.ACCEPTINF本日外受付当日
                Case MessageID.ACCEPTQUS立会人未設定受付
                Case MessageID.ACCEPTQUS代理補助者登録
                Case MessageID.ACCEPTINF不在投票日受理日より大
                Case MessageID.ACCEPTINF交付日が受理日と同一
                Case MessageID.ACCEPTQUS交付日が受理日と同一
                Case MessageID.ACCEPTINF選挙未選択
                Case MessageID.ACCEPTINF不可選挙選択
                Case MessageID.ACCEPTINF不可選挙選択取消
                Case MessageID.ACCEPTINF受付日未指定
                Case MessageID.ACCEPTINF日付入力不正
                Case MessageID.ACCEPTINF項目未入力
                Case MessageID.ACCEPTINF項目未指定
                Case MessageID.ACCEPTINF項目未選択
                Case MessageID.ACCEPTINF項目設定不可
                Case MessageID.ACCEPTINF期日前不可端末
                Case MessageID.ACCEPTINF期日前拒否不可端末
                Case MessageID.ACCEPTINF当日不可端末
                Case MessageID.ACCEPTINF当日拒否不可端末
                Case MessageID.ACCEPTINF当日不可選挙選択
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
        End If

        ' Every Case in the print block is empty, so any ID in this range returns String.Empty.
        If intID >= ID_MIN_PRINT And intID < ID_MIN_OTHER Then
            'print/inf/queのID(3000～3999)
            Select Case intID
                ' These Case lines still claim their IDs, so adding text later means placing a
                ' Return directly beneath the chosen Case.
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
        End If

        ' The upper bound is ID_MIN_OTHER plus ID_STEP rather than another ID_MIN constant. IDs at
        ' or above that sum match no block and return String.Empty.
        If intID >= ID_MIN_OTHER And intID < ID_MIN_OTHER + ID_STEP Then
            'other/inf/queのID(4000～4999)
            Select Case intID
                ' F3, F4 and ESC clearing use separate IDs, so each explanation names the key that
                ' triggered the discard prompt.
                Case MessageID.OTHERQUS画面消去確認F3
                    Return "検索した選挙人を受付しないままF3クリア処理を行った場合に表示されます。"
                Case MessageID.OTHERQUS画面消去確認F4
                    Return "検索した選挙人を受付しないままF4クリア処理を行った場合に表示されます。"
                Case MessageID.OTHERQUS画面消去確認ESC
                    Return "検索した選挙人を受付しないまま画面クリア処理を行った場合に表示されます。"
                ' The three 編集破棄 IDs have empty Cases and yield String.Empty. 編集破棄画面終了 does not
                ' take the barcode text that follows it.
                Case MessageID.OTHERQUS編集破棄
                Case MessageID.OTHERQUS編集破棄施設選択実施
                Case MessageID.OTHERQUS編集破棄画面終了
                Case MessageID.OTHERINFバーコード読取受付
                    Return "受付ボタン上でバーコード読取を行ったため、正しく受付できないと思われる場合に表示されます。"
                ' Of the search-triggered discard prompts, only the barcode one has text. The 宛名番号
                ' and 世帯バーコード variants below return String.Empty.
                Case MessageID.OTHERQUSバーコード検索による破棄確認
                    Return "検索した選挙人を受付しないままバーコード検索を行った場合に表示されます。"
                Case MessageID.OTHERQUS宛名番号検索による破棄確認
                Case MessageID.OTHERQUS世帯バーコード検索による破棄確認
                ' All remaining other-block IDs, from 選挙人指定追加 to 項目選択不能, have empty Cases.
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
        End If

        ' Three paths reach this line: an ID below ID_MIN_PERSON or beyond the last range, an ID
        ' in a range but missing from its Select, and an ID whose Case is empty.
        Return String.Empty '該当する文字列が見つからなかった場合
    End Function

End Class

End Namespace
