Option Strict On
Option Explicit On
Option Infer Off

Namespace Mirenia
    ''' <summary>
    ''' Members without a value take the previous value plus one, so inserting a line mid-run
    ''' renumbers every later member in that run. Short caps values at 32767.
    ''' </summary>
    Public Enum MessageID As Short
        PERSONINFメモ = 0
        ''' <summary>
        ''' Explicit 10 starts a run of six members, 10 through 15. The next explicit value is 50,
        ''' so up to 34 members can be appended here without a collision.
        ''' </summary>
        PERSONINF受付済 = 10
            ''' <summary>
            ''' The indentation is layout only: VB gives this member 11 by its position after the
            ''' explicit 10, not by its nesting.
            ''' </summary>
            PERSONINF新住所地未登録
            PERSONINF再転入回復日あり
            PERSONINF再転入日あり
            PERSONINF登録日指定
            PERSONINF転出受付不能あり

        ''' <summary>
        ''' Runs 50 through 54.
        ''' </summary>
        PERSONINF書類呈示引続居住証明 = 50
            PERSONINF書類呈示船員南極
            PERSONINF書類呈示船員南極不在一括
            PERSONINF書類呈示郵便
            PERSONINF書類呈示郵便不在一括

        ''' <summary>
        ''' Runs 100 through 103, which ends the PERSON group. The prefixes line up with thousands:
        ''' PERSON below 1000, SEARCH in the 1000s, ACCEPT in the 2000s, PRINT in the 3000s, OTHER
        ''' in the 4000s and DATA in the 5000s.
        ''' </summary>
        PERSONINF属性不一致交付 = 100
            PERSONINF属性不一致受理一般
            PERSONINF属性不一致受理船員
            PERSONINF属性不一致受理南極

        ''' <summary>
        ''' Eleven members, 1000 through 1010.
        ''' </summary>
        SEARCHINF条件未設定 = 1000
            SEARCHINF再検索未設定
            SEARCHINF日付不正
            SEARCHINF検索不可画面属性
            SEARCHINF検索不可画面バーコード
            SEARCHINF世帯検索不能
            SEARCHINF世帯検索対象未表示
            SEARCHINF名簿番号入力不正
            SEARCHINF名簿番号入力抜け
            SEARCHINF入力不可項目入力済み
            SEARCHINF入場券不所持

        ''' <summary>
        ''' Runs 1050 to 1053.
        ''' </summary>
        SEARCHINF抽出件数過多 = 1050
            SEARCHINF抽出なし
            SEARCHINF抽出なしバーコード
            SEARCHINF抽出なし単身世帯

        ''' <summary>
        ''' Takes 1070 and 1071.
        ''' </summary>
        SEARCHINF一括受理対象者なし = 1070
            SEARCHINF一括バーコード読込済

        ''' <summary>
        ''' Eight members take 1100 through 1107. Only two more fit before 1110, which 受付場所受付不可開票区
        ''' holds explicitly.
        ''' </summary>
        SEARCHINF受付可能選挙なし = 1100
            SEARCHINF受付可能選挙なし交付
            SEARCHINF受付可能選挙なし受理
            SEARCHINF受付可能選挙なし受理南極
            SEARCHINF受付可能選挙なし受理船員
            SEARCHINF受付可能選挙なし返票
            SEARCHINF投票済み返票
            SEARCHINF受付可能選挙なし返票交付前

        ''' <summary>
        ''' This and the next line are single explicit values, 1110 and 1120, each standing alone.
        ''' </summary>
        SEARCHINF受付場所受付不可開票区 = 1110
        SEARCHINF端末受付不可管轄区 = 1120

        ''' <summary>
        ''' INF and QUS members alternate here, from 1150 to 1153.
        ''' </summary>
        SEARCHINF期日前対象者 = 1150
            SEARCHQUS期日前対象者
            SEARCHINF不在者対象者
            SEARCHQUS不在者対象者

        SEARCHINF４抹最終投票日 = 1160

        ''' <summary>
        ''' 1200 and 1300 stand apart. 排他取得失敗 follows 1300 and gets 1301.
        ''' </summary>
        SEARCHINFコード桁数不正 = 1200
        SEARCHINF他端末排他 = 1300
            SEARCHINF排他取得失敗


        ''' <summary>
        ''' Fourteen members give 2000 through 2013, and 取消完了 is pinned at 2014. Any member inserted
        ''' in this run pushes 再発行 to 2014, where it shares a value with 取消完了.
        ''' </summary>
        ACCEPTINF受付完了期日前 = 2000
            ACCEPTINF受付完了期日前返票
            ACCEPTINF受付完了当日
            ACCEPTINF受付完了当日返票
            ACCEPTINF受付完了不在直接
            ACCEPTINF受付完了交付
            ACCEPTINF受付完了一括交付
            ACCEPTINF受付完了受理
            ACCEPTINF受付完了一括受理
            ACCEPTINF受付完了不在返票
            ACCEPTINF受付完了返戻
            ACCEPTINF受付完了代理
            ACCEPTINF受付完了代理更新
            ACCEPTINF受付完了再発行

        ''' <summary>
        ''' Runs 2014 to 2019. The ACCEPTQUS block starts at 2050.
        ''' </summary>
        ACCEPTINF取消完了 = 2014
            ACCEPTINF取消完了再発行
            ACCEPTINF取消完了返戻
            ACCEPTINF取消完了交付
            ACCEPTINF取消完了受理
            ACCEPTINF取消完了返票

        ''' <summary>
        ''' Runs 2050 through 2055. A sixth member after 拒否実施代理 would take 2056, the value given
        ''' explicitly to 取消実施 below.
        ''' </summary>
        ACCEPTQUS受付実施 = 2050
            ACCEPTQUS受付実施一括交付
            ACCEPTQUS受付実施一括受理
            ACCEPTQUS受付実施返戻世帯
            ACCEPTQUS拒否実施
            ACCEPTQUS拒否実施代理
        ''' <summary>
        ''' Its explicit 2066 is higher than every member declared after it up to 受付実施受付不可あり. From
        ''' here on, declaration order is not value order, and 2066 is the top of that block.
        ''' </summary>
        ACCEPTQUS仮投票実施 = 2066
        ''' <summary>
        ''' Set back to 2056, after 仮投票実施 took 2066. This run reaches 2058, and 2059 stays unused.
        ''' </summary>
        ACCEPTQUS取消実施 = 2056
            ACCEPTQUS取消実施再発行
            ACCEPTQUS取消実施返戻
        ''' <summary>
        ''' Resumes at 2060 and runs to 受付実施受付不可あり at 2065. A member added after that would take
        ''' 2066, the value of 仮投票実施, and VB accepts duplicate enum values without error.
        ''' </summary>
        ACCEPTQUS取消実施返戻世帯 = 2060
            ACCEPTQUS取消実施交付
            ACCEPTQUS取消実施受理
            ACCEPTQUS取消実施返票
            ACCEPTQUS受付実施投票事由
            ACCEPTQUS受付実施受付不可あり

        ''' <summary>
        ''' 2067 and 2068 sit directly after 仮投票実施 at 2066.
        ''' </summary>
        ACCEPTINF請求期限 = 2067
        ACCEPTQUS特例指定 = 2068

        ''' <summary>
        ''' Both values are explicit, 2070 and 2071, so neither depends on its neighbour.
        ''' </summary>
        ACCEPTINF個別修正受理交付変更選挙未選択 = 2070
        ACCEPTINF日付入力受付不可 = 2071

        ''' <summary>
        ''' Ten members, 2100 through 2109, with INF and QUS names mixed in one run.
        ''' </summary>
        ACCEPTINF不在対象者 = 2100
            ACCEPTQUS不在対象者
            ACCEPTINF不在対象選挙
            ACCEPTQUS不在対象選挙
            ACCEPTQUS不在対象期日前実施
            ACCEPTINF期日前対象者
            ACCEPTQUS期日前対象者
            ACCEPTINF期日前対象選挙
            ACCEPTQUS期日前対象選挙
            ACCEPTQUS期日前対象不在実施

        ''' <summary>
        ''' Runs 2150 through 2155.
        ''' </summary>
        ACCEPTINF再発行不可 = 2150
            ACCEPTINF再発行不可処理日
            ACCEPTQUS期日前再発行のみ
            ACCEPTINF期日前再発行のみ
            ACCEPTQUS当日再発行のみ
            ACCEPTINF当日再発行のみ

        ''' <summary>
        ''' Takes 2200 to 2202.
        ''' </summary>
        ACCEPTQUS本日外受付 = 2200
            ACCEPTINF本日外受付当日
            ACCEPTQUS立会人未設定受付
        ''' <summary>
        ''' Jumps to 2204, leaving 2203 unused. The run then reaches 2208.
        ''' </summary>
        ACCEPTQUS代理補助者登録 = 2204
            ACCEPTINF不在投票日受理日より大
            ACCEPTINF不在請求日交付日より大
            ACCEPTINF交付日が受理日と同一
            ACCEPTQUS交付日が受理日と同一

        ''' <summary>
        ''' Eleven members, 2250 through 2260.
        ''' </summary>
        ACCEPTINF選挙未選択 = 2250
            ACCEPTINF不可選挙選択
            ACCEPTINF不可選挙選択取消
            ACCEPTINF受付日未指定
            ACCEPTINF日付入力不正
            ACCEPTINF項目未入力
            ACCEPTINF項目未指定
            ACCEPTINF項目未選択
            ACCEPTINF項目設定不可
            ACCEPTINF項目桁数超過
            ACCEPTINF項目変更なし複数

        ''' <summary>
        ''' Runs 2300 through 2304.
        ''' </summary>
        ACCEPTINF期日前不可端末 = 2300
            ACCEPTINF期日前拒否不可端末
            ACCEPTINF当日不可端末
            ACCEPTINF当日拒否不可端末
            ACCEPTINF当日不可選挙選択

        ACCEPTINF拒否不可画面 = 2350

        ''' <summary>
        ''' Runs 2400 through 2406.
        ''' </summary>
        ACCEPTINF代理登録不可画面 = 2400
            ACCEPTINF代理投票未実行
            ACCEPTINF代理投票済未選択
            ACCEPTINF代理済投票以外選択
            ACCEPTINF代理設定不能投票選択
            ACCEPTINF代理設定可能投票未実行
            ACCEPTINF代理設定可能投票未選択

        ''' <summary>
        ''' This and the next two explicit values each open a pair: 2450 and 2451, 2500 and 2501,
        ''' then 2550 and 2551.
        ''' </summary>
        ACCEPTINF返戻理由変更不可 = 2450
            ACCEPTINF返戻日変更不可

        ACCEPTINF世帯一括件数過多 = 2500
            ACCEPTINF世帯一括該当なし

        ACCEPTINF送付先内容確認 = 2550
            ACCEPTINF送付先内容確認未入力

        ''' <summary>
        ''' Nine members, 2600 through 2608, the highest ACCEPT values.
        ''' </summary>
        ACCEPTINF取消不可画面 = 2600
            ACCEPTINF取消投票未実行
            ACCEPTINF取消返戻未実行
            ACCEPTINF取消返戻未実行世帯
            ACCEPTINF取消返戻再発行済世帯
            ACCEPTINF取消交付以外
            ACCEPTINF取消受理以外
            ACCEPTINF取消返票以外
            ACCEPTINF取消当日以外

        ''' <summary>
        ''' Runs 3000 through 3004. The 3050 below stands alone.
        ''' </summary>
        PRINTQUSラベル実行バーコード = 3000
            PRINTQUSラベル実行宛名施設
            PRINTQUSラベル実行宛名個人
            PRINTQUSラベル実行宛名送付先
            PRINTQUSラベル実行宛名異動先

        PRINTQUS実行入場券 = 3050

        ''' <summary>
        ''' Starts at 3101, so 3100 has no member. The pair takes 3101 and 3102.
        ''' </summary>
        PRINTQUS転用登録再発行日処理日 = 3101
            PRINTQUS転用登録再発行日返戻日

        ''' <summary>
        ''' Stands alone at 3200.
        ''' </summary>
        PRINTINFラベル実行不可画面 = 3200
        ''' <summary>
        ''' Starts at 3251 and runs to 3261. 3250 is unused.
        ''' </summary>
        PRINTINF宛名施設該当なし = 3251
            PRINTINF宛名送付先情報なし
            PRINTINFバーコード対象未指定
            PRINTINF宣誓書対象未指定
            PRINTINF不在対象未指定
            PRINTINF項目未指定
            PRINTINF自治体宛名市区町村なし
            PRINTINF自治体宛名対象選択なし
            PRINTINF自治体更新入力不正
            PRINTQUS自治体更新確認
            PRINTINF自治体更新完了
        ''' <summary>
        ''' 3262 to 3269 are unused. This run covers 3270 to 3272.
        ''' </summary>
        PRINTQUS送付書発行日相違 = 3270
            PRINTINF送付書表示者非該当
            PRINTINF項目桁数超過

        ''' <summary>
        ''' Runs 3300 to 3302.
        ''' </summary>
        PRINTINF返戻受付なし = 3300
            PRINTINF再発行受付なし
            PRINTINF個人名住所未設定

        ''' <summary>
        ''' Twelve members give 3400 through 3411.
        ''' </summary>
        PRINTINF帳票該当なし = 3400
            PRINTINF入力不正
            PRINTINFマスタ不足
            PRINTINF選挙未選択
            PRINTINF必須項目未入力
            PRINTINF執行日未選択
            PRINTINF項目未入力
            PRINTQUS削除確認
            PRINTQUS更新確認
            PRINTINF更新完了
            PRINTINF項目該当なし
            PRINTINF項目入力不正
        ''' <summary>
        ''' The run above ends at 3411. This pair takes 3414 and 3415, leaving 3412 and 3413 for the
        ''' next two lines.
        ''' </summary>
        PRINTINF項目数値超過 = 3414
            PRINTINF項目合計数値超過
        ''' <summary>
        ''' Fills 3412 and 3413 between the runs. A member added after ファイル保存 would take 3414 and
        ''' share it with 項目数値超過.
        ''' </summary>
        PRINTQUSデータクリア確認 = 3412
            PRINTINFファイル保存
        ''' <summary>
        ''' Resumes at 3416 and runs to 3419.
        ''' </summary>
        PRINTINF印刷データファイル取得失敗 = 3416
            PRINTINFExcel雛型なし
            PRINTINF対照日付不正
            PRINTINF日時大小関係不正
        ''' <summary>
        ''' Explicit 3430 ends the run that closed at 3419, leaving 3420 to 3429 unused. 項目名不正 takes
        ''' 3431.
        ''' </summary>
        PRINTINF出力可能選挙数超過 = 3430
            PRINTINF項目名不正

        ''' <summary>
        ''' Runs 3450 through 3455, which leaves 3456 to 3459 free before 3460.
        ''' </summary>
        PRINTINF印刷MDB準備中エラー = 3450
            PRINTINF印刷初期処理中エラー
            PRINTINF印刷データ取得中エラー
            PRINTINF印刷データ書込中エラー
            PRINTINF印刷中エラー
            PRINTINF帳票印刷中エラー

        PRINTINFファイル使用不可 = 3460

        ''' <summary>
        ''' Runs 3500 through 3503. 3600 follows alone.
        ''' </summary>
        PRINTINFマスタデータ不足 = 3500
            PRINTINF年代指定不正
            PRINTINFコード該当なし
            PRINTINF登録なし

        PRINTINF投票情報未登録 = 3600

        ''' <summary>
        ''' Twelve members, 3900 through 3911, the highest PRINT values.
        ''' </summary>
        PRINTINFファイル保存権限なし = 3900
            PRINTINFExcel出力クエリ不適合
            PRINTQUS保存先フォルダ未作成
            PRINTINF保存先フォルダ作成失敗
            PRINTINFファイル作成完了
            PRINTQUSグリッド表示内容保存
            PRINTQUSクエリ入力欄データ出力
            PRINTQUS作成済みクエリデータ出力
            PRINTINF出力クエリ指定なし
            PRINTINF作成済みクエリ選択なし
            PRINTINF保存クエリ未記入
            PRINTINF表示クエリ指定なし


        ''' <summary>
        ''' Fifteen members, 4000 through 4014.
        ''' </summary>
        OTHERQUS画面消去確認F3 = 4000
            OTHERQUS画面消去確認F4
            OTHERQUS編集破棄
            OTHERQUS編集破棄施設選択実施
            OTHERQUS編集破棄画面終了
            OTHERINFバーコード読取受付
            OTHERQUSバーコード検索による破棄確認
            OTHERQUS画面消去確認ESC
            OTHERQUS宛名番号検索による破棄確認
            OTHERQUS世帯バーコード検索による破棄確認
            OTHERQUS編集破棄画面クリア
            OTHERQUS編集項目破棄処理確認
            OTHERINF指定対応項目なし
            OTHERINF郵便番号入力不足
            OTHERINF文字数超過
        ''' <summary>
        ''' 4015 to 4019 are unused between the 4000 run and this one.
        ''' </summary>
        OTHERINFCSV読込列数超過 = 4020

        ''' <summary>
        ''' Runs 4050 through 4054.
        ''' </summary>
        OTHERQUS選挙人指定追加 = 4050
            OTHERQUS選挙人指定解除
            OTHERINF選挙人交付済なし
            OTHERINF選挙人指定追加不能
            OTHERINF一括施設選択執行日未選択

        ''' <summary>
        ''' Runs 4100 through 4103.
        ''' </summary>
        OTHERQUS当日投票数更新確認 = 4100
            OTHERQUS当日投票数更新完了
            OTHERINF当日投票数システム日付不正
            OTHERINF当日投票数該当情報なし

        ''' <summary>
        ''' Sixteen members, 4150 through 4165.
        ''' </summary>
        OTHERINF世帯情報使用不可端末 = 4150
            OTHERINF施設番号不正
            OTHERINF施設番号未登録
            OTHERINF選挙人指定重複
            OTHERINF選挙人処理済
            OTHERQUS選挙人指定重複追加確認
            OTHERQUS選挙人処理済追加確認
            OTHERQUS施設同名登録済み
            OTHERINF施設番号発番不可
            OTHERINF施設未登録
            OTHERINF施設投票済
            OTHERQUSラベル文字数超過登録確認
            OTHERQUS施設番号発番上限確認
            OTHERQUS施設新規登録
            OTHERQUS施設更新
            OTHERQUS地区変更番号クリア確認

        ''' <summary>
        ''' The run above ends at 4165, so up to four members fit before this value.
        ''' </summary>
        OTHERQUS追加確認 = 4170

        ''' <summary>
        ''' Twenty-one members, 4200 through 4220, the longest run in the enum. Twenty-nine more
        ''' would fit before 4250.
        ''' </summary>
        OTHERINF項目未入力 = 4200
            OTHERINF項目未選択
            OTHERINF項目入力値不正
            OTHERINF項目選択不能
            OTHERINF時刻関係不正
            OTHERQUS管轄区変更投票情報あり
            OTHERINF管轄区設定なし
            OTHERINF項目重複不可
            OTHERQUS管轄区子画面編集破棄
            OTHERINF項目単一選択
            OTHERINF設定保存確認
            OTHERINF過去日指定不可
            OTHERQUS過去選挙更新
            OTHERINF日付関係不正
            OTHERQUS過去日指定
            OTHERINF項目情報保存
            OTHERINF項目処理完了
            OTHERINF処理名完了
            OTHERINF項目誤入力
            OTHERQUS該当項目処理確認
            OTHERQUS登録済項目変更許可

        ''' <summary>
        ''' Takes 4250 and 4251.
        ''' </summary>
        OTHERINF受付場所コード予約済 = 4250
            OTHERINF投票区コード共通投票所形式

        OTHERINF時刻前後不整合 = 4300

        ''' <summary>
        ''' Runs 4400 through 4407, the last OTHER values.
        ''' </summary>
        OTHERINFシステム終了 = 4400
            OTHERQUSシステム終了確認
            OTHERINFエラー発生
            OTHERQUS交付機テスト予告
            OTHERINF交付機テスト初期化確認
            OTHERINFパスワード不一致
            OTHERINF子機起動中
            OTHERINF親機不通


        ''' <summary>
        ''' Starts at 5001, not 5000. The run reaches 5013.
        ''' </summary>
        DATAINF項目情報取得エラー = 5001
            DATAINF項目更新失敗
            DATAINF該当項目更新なし
            DATAINF更新失敗
            DATAINF項目処理中エラー
            DATAINF対応情報更新なし
            DATAINF項目処理済み
            DATAINF項目処理失敗
            DATAINF処理中エラー
            DATAINF項目処理名エラー
            DATAINF処理名エラー
            DATAINF項目処理名中エラー
            DATAINF項目変更済

        'DB修復メッセージ
        DATAQUSDB片肺処理確認 = 5500
        ''' <summary>
        ''' Continues from 5500, giving 5501 through 5507.
        ''' </summary>
        DATAINF接続OBJなし
        DATAINF接続なし
        DATAINFテスト用
        DATAQUS修復確認
        DATAINF端末設定取得失敗
        DATAINFDB起動確認
        DATAINF最適化失敗

        ''' <summary>
        ''' At 5900 this is the largest value in the enum, well inside the Short range.
        ''' </summary>
        DATAQUS異動事由追加確認 = 5900
    End Enum

End Namespace
