' Maps each MessageID to a fixed descriptive name (getName), to its lists of placeholder keys
' (getReplaceFixKey and getReplaceKey), and to a loaded MessageValue (getFromID). The three
' mapping functions share one layout: a half-open range test on ID_MIN_* bounds picks a category
' block, then a Select Case inside that block picks the individual ID. An ID with no matching
' Case, or one outside every range, reaches the final fallback and gets an empty string or an
' empty array, never Nothing. getFromID reads only the mMessages collection and does not use the
' mapping functions.
Option Strict On
Option Explicit On


Namespace Mirenia
Partial Public Class MessageSetting


    ''' <summary>
    ''' Returns the fixed descriptive name for a message ID, or String.Empty when the ID has none.
    ''' intID is only compared and never assigned, so passing it ByRef does not change the caller's
    ''' value.
    ''' </summary>
    Private Function getName(ByRef intID As MessageID) As String
        ' The person block covers IDs from ID_MIN_PERSON up to, but not including, ID_MIN_SEARCH.
        ' The later blocks follow the same half-open pattern with the next bound, so an ID equal
        ' to a bound is tested in the block that starts there.
        If intID >= ID_MIN_PERSON And intID < ID_MIN_SEARCH Then
            Select Case intID
                ' Each Case that has a Return hands back a literal text and leaves the function
                ' immediately, so no later range block is evaluated.
                Case MessageID.PERSONINFメモ
                    Return "検索時の選挙人のメモ情報表示方法"
                Case MessageID.PERSONINF受付済
                    Return "表示した選挙人が受付済"
                Case MessageID.PERSONINF新住所地未登録
                    Return "新住所地での登録済の可能性あり"
                Case MessageID.PERSONINF再転入回復日あり
                    Return "再転入回復日の設定あり"
                Case MessageID.PERSONINF再転入日あり
                    Return "再転入後三カ月後の設定あり"
                Case MessageID.PERSONINF登録日指定
                    Return "表示した選挙人は台帳登録日以降で受付可"
                Case MessageID.PERSONINF転出受付不能あり
                    Return "受付不可になる選挙あり"
                Case MessageID.PERSONINF書類呈示船員南極
                    Return "証明書を呈示する必要あり(船員・南極)"
                Case MessageID.PERSONINF書類呈示船員南極不在一括
                    Return "証明書を呈示する必要あり(船員・南極/一括)"
                Case MessageID.PERSONINF属性不一致交付
                    Return "選挙人属性が異なるため交付できない"
                ' VB Select Case does not fall through. This empty Case matches 属性不一致受理一般 and does
                ' nothing, so that ID falls out of the block and ends with String.Empty. The 受理船員
                ' text below applies only to its own ID.
                Case MessageID.PERSONINF属性不一致受理一般
                Case MessageID.PERSONINF属性不一致受理船員
                    Return "選挙人属性が異なるため受理できない(船員)"
                Case MessageID.PERSONINF属性不一致受理南極
                    Return "選挙人属性が異なるため受理できない(南極)"
            End Select
        End If

        ' Search-category IDs. The empty Cases from 条件未設定 through 抽出件数過多 all match and return
        ' nothing, so each of those IDs yields String.Empty. Only the Cases with their own Return
        ' produce a name.
        If intID >= ID_MIN_SEARCH And intID < ID_MIN_ACCEPT Then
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
                    Return "選挙人の抽出結果なし"
                Case MessageID.SEARCHINF抽出なしバーコード
                    Return "バーコードに該当する選挙人の登録なし"
                ' 抽出なし単身世帯 and the five 受付可能選挙なし variants after the plain one are empty Cases, so
                ' they get String.Empty and not the neighbouring texts.
                Case MessageID.SEARCHINF抽出なし単身世帯
                Case MessageID.SEARCHINF受付可能選挙なし
                    Return "受付出来る選挙が無い選挙人を検索"
                Case MessageID.SEARCHINF受付可能選挙なし交付
                Case MessageID.SEARCHINF受付可能選挙なし受理
                Case MessageID.SEARCHINF受付可能選挙なし受理南極
                Case MessageID.SEARCHINF受付可能選挙なし受理船員
                Case MessageID.SEARCHINF受付可能選挙なし返票
                Case MessageID.SEARCHINF投票済み返票
                    Return "返還出来る選挙が投票済みの選挙人を検索"
                Case MessageID.SEARCHINF受付場所受付不可開票区
                    Return "端末の設置場所による開票区受付制限"
                Case MessageID.SEARCHINF端末受付不可管轄区
                    Return "端末に設定された管轄区による受付制限"
                Case MessageID.SEARCHINF期日前対象者
                    Return "期日前投票対象者を直接不在画面で検索"
                Case MessageID.SEARCHQUS期日前対象者
                    Return "期日前投票対象者を直接不在画面で検索(期日前投票実施確認)"
                Case MessageID.SEARCHINF不在者対象者
                    Return "直接不在対象者を期日前投票画面で検索"
                Case MessageID.SEARCHQUS不在者対象者
                    Return "直接不在対象者を期日前投票画面で検索(不在者投票実施確認)"
                Case MessageID.SEARCHINF４抹最終投票日
                    Return "４か月抹消により投票可能日が執行日より前までとなる選挙人を検索"
                ' コード桁数不正 is listed but has no body, so its name is String.Empty.
                Case MessageID.SEARCHINFコード桁数不正
            End Select
        End If


        ' Accept-category IDs. Most Cases here are empty. Only 受付完了期日前, 受付完了当日, 受付実施投票事由 and
        ' 受付実施受付不可あり return a name.
        If intID >= ID_MIN_ACCEPT And intID < ID_MIN_PRINT Then

            Select Case intID
                Case MessageID.ACCEPTINF受付完了期日前
                    Return "期日前投票の受付処理を実施"
                ' 受付完了期日前返票 is an empty Case. Because VB does not fall through, it does not share
                ' the 当日 text on the next Case and yields String.Empty.
                Case MessageID.ACCEPTINF受付完了期日前返票
                Case MessageID.ACCEPTINF受付完了当日
                    Return "当日投票の受付処理を実施"
                ' From 受付完了当日返票 through 取消完了返票, every completion and cancellation ID matches an
                ' empty Case and gets String.Empty.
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

                ' The confirmation (QUS) IDs from 受付実施 through 取消実施返票 are empty Cases. Only the
                ' last two in this group carry a name.
                Case MessageID.ACCEPTQUS受付実施
                Case MessageID.ACCEPTQUS受付実施一括交付
                Case MessageID.ACCEPTQUS受付実施一括受理
                Case MessageID.ACCEPTQUS受付実施返戻世帯
                Case MessageID.ACCEPTQUS拒否実施
                Case MessageID.ACCEPTQUS拒否実施代理
                Case MessageID.ACCEPTQUS取消実施
                Case MessageID.ACCEPTQUS取消実施再発行
                Case MessageID.ACCEPTQUS取消実施返戻
                Case MessageID.ACCEPTQUS取消実施交付
                Case MessageID.ACCEPTQUS取消実施受理
                Case MessageID.ACCEPTQUS取消実施返票
                Case MessageID.ACCEPTQUS受付実施投票事由
                    Return "４号事由または５号事由での受付確認　※受付画面制御設定で有効化"
                Case MessageID.ACCEPTQUS受付実施受付不可あり
                    Return "複数選挙で一部の選挙のみ受付できる場合の受付確認"

                ' Every remaining Case in this block, down to 取消当日以外, is empty. These IDs are
                ' recognised but always end with String.Empty.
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


        ' Print-category IDs. Every Case in this block is empty, so every print ID yields
        ' String.Empty from getName.
        If intID >= ID_MIN_PRINT And intID < ID_MIN_OTHER Then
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
        End If

        ' The other category has no following bound constant, so its upper limit is ID_MIN_OTHER +
        ' ID_STEP. An ID at or beyond that sum matches no block and falls through to String.Empty.
        If intID >= ID_MIN_OTHER And intID < ID_MIN_OTHER + ID_STEP Then
            Select Case intID
                Case MessageID.OTHERQUS画面消去確認F3
                    Return "受付を行わずにF3の消去処理を実施"
                Case MessageID.OTHERQUS画面消去確認F4
                    Return "受付を行わずにF4の消去処理を実施"
                Case MessageID.OTHERQUS画面消去確認ESC
                    Return "受付を行わずにESCの消去処理を実施"
                ' The three 編集破棄 IDs are empty Cases and get String.Empty.
                Case MessageID.OTHERQUS編集破棄
                Case MessageID.OTHERQUS編集破棄施設選択実施
                Case MessageID.OTHERQUS編集破棄画面終了
                Case MessageID.OTHERINFバーコード読取受付
                    Return "受付ボタン上でバーコード読取を実施"
                Case MessageID.OTHERQUSバーコード検索による破棄確認
                    Return "受付を行わずにバーコード検索を実施"
                ' 宛名番号 and 世帯バーコード discard confirmations, and all Cases after them, are empty.
                ' Only the 物理 barcode-search confirmation above has a name.
                Case MessageID.OTHERQUS宛名番号検索による破棄確認
                Case MessageID.OTHERQUS世帯バーコード検索による破棄確認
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


        ' Reached by any ID that is out of every range, unlisted, or listed with an empty Case.
        ' Callers can therefore test for String.Empty rather than for Nothing.
        Return String.Empty

    End Function

    ''' <summary>
    ''' Returns the keys whose replacement values are fixed for a message ID. Only PERSONINF新住所地未登録
    ''' has any: the single key KEYFIX新住所地. Every other ID gets an empty array.
    ''' </summary>
    Private Function getReplaceFixKey(ByRef intID As MessageID) As String()

        ' The range test keeps the Select below to person IDs, with the same half-open bounds as
        ' getName.
        If intID >= ID_MIN_PERSON And intID < ID_MIN_SEARCH Then
            Select Case intID
                Case MessageID.PERSONINF新住所地未登録
                    Return New String() {KEYFIX新住所地}
            End Select
        End If

        ' A new zero-length array is created on each call, so callers can iterate the result
        ' without a Nothing check.
        Return New String() {}

    End Function

    ''' <summary>
    ''' Returns the ordered placeholder keys a message ID's text uses, as listed in each Case. An ID
    ''' that is unlisted, or that hits an empty Case, gets a zero-length array. The category blocks
    ''' repeat getName's range tests, but the ID sets differ slightly, so an ID can have keys but no
    ''' name, or the reverse.
    ''' </summary>
    Private Function getReplaceKey(ByRef intID As MessageID) As String()

        If intID >= ID_MIN_PERSON And intID < ID_MIN_SEARCH Then
            Select Case intID
                ' メモ, 受付済 and 新住所地未登録 are empty Cases, so they get no keys here. 新住所地未登録's only
                ' key is supplied by getReplaceFixKey.
                Case MessageID.PERSONINFメモ
                Case MessageID.PERSONINF受付済
                Case MessageID.PERSONINF新住所地未登録
                Case MessageID.PERSONINF再転入回復日あり
                    Return New String() {KEY再転入回復日}
                Case MessageID.PERSONINF再転入日あり
                    Return New String() {KEY再転入後三カ月}
                Case MessageID.PERSONINF登録日指定
                    Return New String() {KEY台帳登録日}
                ' The person IDs from 転出受付不能あり onward, including all four 属性不一致 variants, match
                ' empty Cases and get an empty array.
                Case MessageID.PERSONINF転出受付不能あり
                Case MessageID.PERSONINF書類呈示船員南極
                Case MessageID.PERSONINF書類呈示船員南極不在一括
                Case MessageID.PERSONINF属性不一致交付
                Case MessageID.PERSONINF属性不一致受理一般
                Case MessageID.PERSONINF属性不一致受理船員
                Case MessageID.PERSONINF属性不一致受理南極
            End Select
        End If

        If intID >= ID_MIN_SEARCH And intID < ID_MIN_ACCEPT Then
            Select Case intID
                ' 条件未設定 and 再検索未設定 are empty Cases, with no fall-through into 日付不正. Only 日付不正
                ' returns KEY項目名.
                Case MessageID.SEARCHINF条件未設定
                Case MessageID.SEARCHINF再検索未設定
                Case MessageID.SEARCHINF日付不正
                    Return New String() {KEY項目名}
                ' Of the seven IDs from 検索不可画面属性 to 入力不可項目入力済み, only the last reaches the Return.
                ' The other six get an empty array.
                Case MessageID.SEARCHINF検索不可画面属性
                Case MessageID.SEARCHINF検索不可画面バーコード
                Case MessageID.SEARCHINF世帯検索不能
                Case MessageID.SEARCHINF世帯検索対象未表示
                Case MessageID.SEARCHINF名簿番号入力不正
                Case MessageID.SEARCHINF名簿番号入力抜け
                Case MessageID.SEARCHINF入力不可項目入力済み
                    Return New String() {KEY項目名}
                Case MessageID.SEARCHINF抽出件数過多
                    Return New String() {KEY表示件数}
                ' The IDs from 抽出なし through 投票済み返票 are empty Cases. This includes 抽出なしバーコード and
                ' 受付可能選挙なし, which do have names in getName.
                Case MessageID.SEARCHINF抽出なし
                Case MessageID.SEARCHINF抽出なしバーコード
                Case MessageID.SEARCHINF抽出なし単身世帯
                Case MessageID.SEARCHINF受付可能選挙なし
                Case MessageID.SEARCHINF受付可能選挙なし交付
                Case MessageID.SEARCHINF受付可能選挙なし受理
                Case MessageID.SEARCHINF受付可能選挙なし受理南極
                Case MessageID.SEARCHINF受付可能選挙なし受理船員
                Case MessageID.SEARCHINF受付可能選挙なし返票
                Case MessageID.SEARCHINF投票済み返票
                Case MessageID.SEARCHINF受付場所受付不可開票区
                    ' The array order is fixed as written. For example, index 0 is KEY受付場所, index
                    ' 1 is KEY処理名 and index 2 is KEY受付可能場所.
                    Return New String() {KEY受付場所, KEY処理名, KEY受付可能場所}
                Case MessageID.SEARCHINF端末受付不可管轄区
                    ' Same as the previous Case without KEY受付場所, so this ID has two keys: KEY処理名
                    ' at index 0 and KEY受付可能場所 at index 1.
                    Return New String() {KEY処理名, KEY受付可能場所}
                ' The 期日前 and 不在者 target IDs, both INF and QUS, are empty Cases. Only ４抹最終投票日
                ' returns KEY処理日名投票日.
                Case MessageID.SEARCHINF期日前対象者
                Case MessageID.SEARCHQUS期日前対象者
                Case MessageID.SEARCHINF不在者対象者
                Case MessageID.SEARCHQUS不在者対象者
                Case MessageID.SEARCHINF４抹最終投票日
                    Return New String() {KEY処理日名投票日}
                ' コード桁数不正 is empty. 他端末排他 returns two keys even though getName has no Case for it,
                ' so its name is String.Empty while its keys are not empty.
                Case MessageID.SEARCHINFコード桁数不正
                Case MessageID.SEARCHINF他端末排他
                    Return New String() {KEY宛名番号, KEY端末名}
            End Select
        End If


        ' Accept-category keys. Most of these IDs need KEY処理名, KEY処理日名 or KEY項目名, and each Case
        ' that returns states its own array.
        If intID >= ID_MIN_ACCEPT And intID < ID_MIN_PRINT Then

            Select Case intID
                ' All completion and cancellation IDs in this run, through 取消完了返票, are empty
                ' Cases. The first non-empty result in this block belongs to ACCEPTQUS受付実施.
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
                    Return New String() {KEY処理名}
                ' The IDs from 受付実施一括交付 through 取消実施返票 get no keys. 取消実施返戻世帯 appears here but has
                ' no Case in getName. Only 受付実施投票事由 returns KEY投票事由 followed by KEY処理名.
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
                    Return New String() {KEY投票事由, KEY処理名}
                Case MessageID.ACCEPTQUS受付実施受付不可あり
                    ' KEY処理名 appears at both index 0 and index 2, with KEY選挙名 between them, so the
                    ' array has three entries and only two distinct keys.
                    Return New String() {KEY処理名,
                                         KEY選挙名,
                                         KEY処理名}

                ' Each 不在 target ID below has its own Return of KEY処理日名, except 不在対象期日前実施, which
                ' is empty.
                Case MessageID.ACCEPTINF不在対象者
                    Return New String() {KEY処理日名}
                Case MessageID.ACCEPTQUS不在対象者
                    Return New String() {KEY処理日名}
                Case MessageID.ACCEPTINF不在対象選挙
                    Return New String() {KEY処理日名}
                Case MessageID.ACCEPTQUS不在対象選挙
                    Return New String() {KEY処理日名}
                Case MessageID.ACCEPTQUS不在対象期日前実施

                Case MessageID.ACCEPTINF期日前対象者
                    Return New String() {KEY処理日名}
                Case MessageID.ACCEPTQUS期日前対象者
                    Return New String() {KEY処理日名}
                Case MessageID.ACCEPTINF期日前対象選挙
                    Return New String() {KEY処理日名}
                Case MessageID.ACCEPTQUS期日前対象選挙
                    Return New String() {KEY処理日名}
                ' 期日前対象不在実施 is an empty Case, mirroring 不在対象期日前実施 above.
                Case MessageID.ACCEPTQUS期日前対象不在実施

                ' 再発行不可 is empty and gets no keys. 再発行不可処理日 and each of the four 再発行のみ IDs return
                ' KEY処理日名.
                Case MessageID.ACCEPTINF再発行不可
                Case MessageID.ACCEPTINF再発行不可処理日
                    Return New String() {KEY処理日名}
                Case MessageID.ACCEPTQUS期日前再発行のみ
                    Return New String() {KEY処理日名}
                Case MessageID.ACCEPTINF期日前再発行のみ
                    Return New String() {KEY処理日名}
                Case MessageID.ACCEPTQUS当日再発行のみ
                    Return New String() {KEY処理日名}
                Case MessageID.ACCEPTINF当日再発行のみ
                    Return New String() {KEY処理日名}

                Case MessageID.ACCEPTQUS本日外受付
                    Return New String() {KEY処理日名}
                ' 本日外受付当日, 立会人未設定受付 and 代理補助者登録 are empty Cases. Only the QUS 本日外受付 above returns
                ' a key.
                Case MessageID.ACCEPTINF本日外受付当日
                Case MessageID.ACCEPTQUS立会人未設定受付
                Case MessageID.ACCEPTQUS代理補助者登録

                Case MessageID.ACCEPTINF不在投票日受理日より大
                    ' Two date keys in this order: KEY処理日名投票日 at index 0 and KEY処理日名受理日 at index
                    ' 1.
                    Return New String() {KEY処理日名投票日,
                                         KEY処理日名受理日}
                ' Both 交付日が受理日と同一 IDs are empty Cases and get no keys.
                Case MessageID.ACCEPTINF交付日が受理日と同一
                Case MessageID.ACCEPTQUS交付日が受理日と同一

                ' 選挙未選択 is empty. 不可選挙選択 alone returns KEY処理名.
                Case MessageID.ACCEPTINF選挙未選択
                Case MessageID.ACCEPTINF不可選挙選択
                    Return New String() {KEY処理名}
                ' 不可選挙選択取消 is empty. 受付日未指定 returns KEY処理日名.
                Case MessageID.ACCEPTINF不可選挙選択取消
                Case MessageID.ACCEPTINF受付日未指定
                    Return New String() {KEY処理日名}
                ' The five input-validation IDs from 日付入力不正 to 項目設定不可 each return KEY項目名
                ' separately.
                Case MessageID.ACCEPTINF日付入力不正
                    Return New String() {KEY項目名}
                Case MessageID.ACCEPTINF項目未入力
                    Return New String() {KEY項目名}
                Case MessageID.ACCEPTINF項目未指定
                    Return New String() {KEY項目名}
                Case MessageID.ACCEPTINF項目未選択
                    Return New String() {KEY項目名}
                Case MessageID.ACCEPTINF項目設定不可
                    Return New String() {KEY項目名}

                ' Every terminal, screen, proxy and 返戻-change ID from here through 返戻日変更不可 is an
                ' empty Case.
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
                    Return New String() {KEY表示件数}
                ' 世帯一括該当なし and both 送付先内容確認 IDs are empty. Only 件数過多 above returns KEY表示件数.
                Case MessageID.ACCEPTINF世帯一括該当なし
                Case MessageID.ACCEPTINF送付先内容確認
                Case MessageID.ACCEPTINF送付先内容確認未入力

                ' All cancellation-check IDs to the end of the block are empty Cases.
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

        ' Print-category keys. Only PRINTINF項目未指定 returns anything, which is KEY項目名. Every other
        ' print ID gets an empty array.
        If intID >= ID_MIN_PRINT And intID < ID_MIN_OTHER Then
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
                    Return New String() {KEY項目名}
                Case MessageID.PRINTINF返戻受付なし
                Case MessageID.PRINTINF再発行受付なし
                Case MessageID.PRINTINF個人名住所未設定
            End Select
        End If

        ' Same upper limit as in getName: ID_MIN_OTHER + ID_STEP.
        If intID >= ID_MIN_OTHER And intID < ID_MIN_OTHER + ID_STEP Then
            Select Case intID

                Case MessageID.OTHERQUS画面消去確認F3
                    ' The F3 and F4 clear confirmations return two keys, KEY処理名 followed by the
                    ' matching key for that function key. The ESC confirmation returns only
                    ' KEY処理名.
                    Return New String() {KEY処理名, KEYF3クリア}
                Case MessageID.OTHERQUS画面消去確認F4
                    Return New String() {KEY処理名, KEYF4クリア}
                Case MessageID.OTHERQUS画面消去確認ESC
                    Return New String() {KEY処理名}
                ' The three 編集破棄 IDs get no keys.
                Case MessageID.OTHERQUS編集破棄
                Case MessageID.OTHERQUS編集破棄施設選択実施
                Case MessageID.OTHERQUS編集破棄画面終了

                Case MessageID.OTHERINFバーコード読取受付
                    Return New String() {KEY処理名}
                Case MessageID.OTHERQUSバーコード検索による破棄確認
                    Return New String() {KEY処理名}
                Case MessageID.OTHERQUS宛名番号検索による破棄確認
                    Return New String() {KEY処理名}
                Case MessageID.OTHERQUS世帯バーコード検索による破棄確認
                    Return New String() {KEY処理名}

                ' The 選挙人指定 add/remove IDs, 交付済なし and 指定追加不能 are empty Cases.
                Case MessageID.OTHERQUS選挙人指定追加
                Case MessageID.OTHERQUS選挙人指定解除
                Case MessageID.OTHERINF選挙人交付済なし
                Case MessageID.OTHERINF選挙人指定追加不能

                ' Both 当日投票数 QUS IDs return KEY統計時刻. Of the two INF IDs, システム日付不正 is empty and
                ' 該当情報なし returns KEY統計時刻.
                Case MessageID.OTHERQUS当日投票数更新確認
                    Return New String() {KEY統計時刻}
                Case MessageID.OTHERQUS当日投票数更新完了
                    Return New String() {KEY統計時刻}
                Case MessageID.OTHERINF当日投票数システム日付不正
                Case MessageID.OTHERINF当日投票数該当情報なし
                    Return New String() {KEY統計時刻}

                ' 世帯情報使用不可端末, both 施設番号 IDs and 選挙人指定重複 are empty. Only 選挙人処理済 returns KEY処理名.
                Case MessageID.OTHERINF世帯情報使用不可端末
                Case MessageID.OTHERINF施設番号不正
                Case MessageID.OTHERINF施設番号未登録
                Case MessageID.OTHERINF選挙人指定重複
                Case MessageID.OTHERINF選挙人処理済
                    Return New String() {KEY処理名}
                ' 指定重複追加確認 is empty. Only 処理済追加確認 returns KEY処理名.
                Case MessageID.OTHERQUS選挙人指定重複追加確認
                Case MessageID.OTHERQUS選挙人処理済追加確認
                    Return New String() {KEY処理名}
                ' Each of the four 項目 IDs returns KEY項目名 separately.
                Case MessageID.OTHERINF項目未入力
                    Return New String() {KEY項目名}
                Case MessageID.OTHERINF項目未選択
                    Return New String() {KEY項目名}
                Case MessageID.OTHERINF項目入力値不正
                    Return New String() {KEY項目名}
                Case MessageID.OTHERINF項目選択不能
                    Return New String() {KEY項目名}
            End Select
        End If

        ' Fallback for unlisted, empty-Case or out-of-range IDs. It is always a fresh zero-length
        ' array, never Nothing.
        Return New String() {}

    End Function


    ''' <summary>
    ''' Looks up the loaded MessageValue whose ID equals intID. It returns Nothing when mMessages is
    ''' Nothing or when no entry matches.
    ''' </summary>
    Public Function getFromID(ByRef intID As MessageID) As MessageValue

        ' Assigning to the function name sets the return value now, so every path that finds no
        ' match ends by returning Nothing.
        getFromID = Nothing

        ' Not applies to the whole Is test, so the loop runs only when the collection exists. With
        ' an empty collection, the loop bound is -1 and the body never runs.
        If (Not mMessages Is Nothing) Then

            ' A linear scan from index 0, so lookup time grows with the collection size. If
            ' several entries share an ID, the one with the lowest index wins.
            For intLoop = 0 To mMessages.Count - 1
                If mMessages(intLoop).ID = intID Then
                    getFromID = mMessages(intLoop)
                    ' Exit For stops at the first match and keeps it as the return value. The
                    ' function then ends without touching getFromID again.
                    Exit For
                End If
            Next

        End If

    End Function


End Class
End Namespace
