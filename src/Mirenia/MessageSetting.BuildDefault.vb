Namespace Mirenia
Partial Public Class MessageSetting

    ''' <summary>
    ''' Returns the default MessageValue for wID. IDs with a Case below use the values written here.
    ''' Every other ID takes its values from the stored definitions in Case Else. Select Case runs
    ''' only the first matching Case. Adding a Case for an ID therefore replaces its whole stored
    ''' definition, and any field the Case leaves unassigned keeps the initial value declared below.
    ''' </summary>
    Private Function BuildDefault(ByVal wID As MessageID) As MessageValue
        ' These initial values apply to every Case that does not assign the field. A Case that
        ' sets only text, show and sinflg still gets level EDIT_LOCK_LEVEL, all four edit flags
        ' True, okfocas True, no icon and an empty title.
        Dim text As String = ""
        ' Every listed Case leaves this as Nothing except PERSONINF書類呈示引続居住証明. For all other
        ' listed Cases the fixed-key block after the Select is skipped. That block runs otherwise
        ' only when Case Else loads a non-empty array from storage.
        Dim fixs() As String = Nothing
        ' Passed unchanged as the constructor's name argument. Most listed Cases never assign it,
        ' so their MessageValue carries an empty name.
        Dim name As String = ""
        ' Declared without an initializer, so a Case that never assigns show leaves it at the
        ' enum's zero value.
        Dim show As MessageShowKind
        ' Case Else never touches this. A stored ID therefore always gets NONE, and a listed Case
        ' shows an icon only if it assigns one, such as SYS_ERROR, SYS_WARNING, SYS_QUESTION or
        ' SYS_INFORMATION.
        Dim icontype As MessageIconKind = MessageIconKind.NONE
        ' Goes straight to the constructor's explain argument. Among the listed Cases only some of
        ' the level-90 ones fill it, so SEARCHINF入場券不所持 and PRINTINF帳票該当なし pass an empty string
        ' despite their raised level.
        Dim explain As String = ""
        ' The locked level is the default. The listed Cases that change it all set 90, and they
        ' also set a name, and mostly an explanation.
        Dim level As Integer = EDIT_LOCK_LEVEL
        ' No listed Case assigns any of the four edit flags, so they stay True for every listed
        ' ID. Only Case Else replaces them with stored values.
        Dim editShowKind As Boolean = True
        Dim editText As Boolean = True
        Dim editIcon As Boolean = True
        ' In the constructor call editbox comes after the two literal True arguments, not beside
        ' the other three edit flags, so a change to that call must keep this position.
        Dim editbox As Boolean = True
        ' Case Else reads this from getIsAlert. Listed Cases that assign False only restate this
        ' default.
        Dim sinflg As Boolean = False
        ' Only the three ACCEPTQUS受付実施 Cases set this to True. Case Else has no getter for it, so
        ' every stored ID passes False.
        Dim llFlag As Boolean = False
        ' Cleared only in the same three ACCEPTQUS受付実施 Cases, and each of them pairs it with
        ' BOX_YESNO_Y and llFlag True.
        Dim okfocas As Boolean = True
        ' The Cases that set True are the three ACCEPTQUS受付実施 Cases, the OTHERQUS clear and
        ' search-discard confirmations and OTHERQUS施設同名登録済み. PRINTINF帳票該当なし writes False, which is
        ' the same as this default.
        Dim style As Boolean = False
        ' A listed Case fills this either with constants such as KEY項目名 and KEY処理名 or with
        ' bracketed literals such as "[MAX]". While it stays Nothing, the SetReplaceKeys call
        ' after construction is skipped.
        Dim keys() As String = Nothing
        ' newname is not a constructor argument. It is applied as BoxTitle after the MessageValue
        ' is built.
        Dim newname As String = ""

        ' The #Region blocks inside this Select only group the Cases for reading. They do not
        ' affect matching, several of them are empty, and some region titles repeat.
        Select Case wID

#Region "宛名_ボタンアクション(QUS=確認)(INF=情報)"
#End Region

#Region "宛名_初期処理インフォメーション(INF=情報)"
#End Region

#Region "宛名_画面入力時インフォメーション(INF=情報)"
            ' The two 県 in this text are fixed keys, not placeholders. Because fixs lists "県",
            ' both are replaced with mVALUEFIX県 after the Select, before the MessageValue is
            ' built.
            Case MessageID.PERSONINF書類呈示引続居住証明
                ' インフォメーション 宛名_画面入力時
                text = "この方は" & "県" & "内転出者です。" &
                "県" & "政選挙では、引続き証明を提示いただくか住基ネットにて確認してください。"
                ' Listing "県" here is what triggers the substitution below. Without it the literal
                ' 県 stays in the text.
                fixs = {"県"}
                ' An OK-only box with sinflg True, the same flag Case Else takes from getIsAlert
                ' for stored IDs.
                show = MessageShowKind.BOX_OK
                sinflg = True
                name = "引続居住証明を呈示する必要あり"
                ' The level is raised to 90 together with a name and an explanation, all three
                ' passed to the constructor in that Case's MessageValue.
                level = 90
                explain = "引続居住証明の呈示が必要な場合に表示されます。"

            ' No fixs and no keys, so the concatenated text, including its trailing ↓↓ sequence,
            ' reaches the constructor unchanged.
            Case MessageID.PERSONINF書類呈示郵便
                ' インフォメーション 宛名_画面入力時
                text = "該当の有権者は郵便等投票資格者です。" &
                "以下の書類を確認してください。" &
                "また、代理記載者登録のある場合には選挙人本人では無い点に注意してください。" &
                "↓↓・郵便投票等証明書"
                show = MessageShowKind.BOX_OK
                name = "郵便等資格者"
                ' sinflg is not assigned here, so this level-90 message passes False for it while
                ' PERSONINF書類呈示引続居住証明 above passes True.
                level = 90
                explain = "郵便等投票資格者の場合に表示されます。"

            Case MessageID.PERSONINF書類呈示郵便不在一括
                ' インフォメーション 宛名_画面入力時
                text = "郵便"
#End Region

#Region "宛名_自動実行時インフォメーション(INF=情報)"
            ' The ↓ characters are stored as part of the text. This method does not convert them.
            Case MessageID.SEARCHINF入場券不所持
                ' インフォメーション 宛名_自動実行時
                text = "投票所入場券を所持していない選挙人は、" &
                "↓他の投票所で投票済みの可能性があります。" &
                "↓↓投票履歴を照会してください。"
                show = MessageShowKind.BOX_OK
                sinflg = True
                name = "投票所入場券を所持していない選挙人の投票履歴照会確認"
                ' This Case sets a name and level 90 but no explain, so explain stays empty for
                ' this ID.
                level = 90

            ' A plain OK message with no keys, so SetReplaceKeys is skipped and the text is shown
            ' exactly as written.
            Case MessageID.SEARCHINF一括受理対象者なし
                ' インフォメーション 宛名_自動実行時
                text = "この画面で受理可能な選挙人は見つかりませんでした。"
                show = MessageShowKind.BOX_OK
                sinflg = False

            ' Only text, show and sinflg differ from the initial values. Icon, title, keys and the
            ' edit flags all stay at their declared defaults.
            Case MessageID.SEARCHINF一括バーコード読込済
                ' インフォメーション 宛名_自動実行時
                text = "既に読込済みのバーコードです。"
                show = MessageShowKind.BOX_OK
                sinflg = True

            Case MessageID.SEARCHINF受付可能選挙なし返票交付前
                ' インフォメーション 宛名_自動実行時
                text = "指定の返還日以前に交付がありません。"
                show = MessageShowKind.BOX_OK
                sinflg = True
                name = "返還日以前の交付なし"
                ' Name, level 90 and explain are set together, making this one of the entries
                ' whose level differs from EDIT_LOCK_LEVEL.
                level = 90
                explain = "返還時、指定の返還日までに交付された不在者投票がない場合に表示されます。"

            ' The message is written as two literals joined with &, which still form one constant
            ' string with the ↓↓ sequence before the terminal-name part.
            Case MessageID.SEARCHINF他端末排他
                ' インフォメーション 宛名_自動実行時
                text = "検索した選挙人(宛名番号:[宛名番号])は他の端末で操作中です。" &
                    "↓↓端末名：[端末名]"
                ' These two placeholders are not resolved here. They are handed on through keys,
                ' while the text spells them out as bracketed tokens.
                keys = {KEY宛名番号, KEY端末名}
                show = MessageShowKind.BOX_OK
                sinflg = True

            ' No keys, icon or title, so apart from text, show and sinflg the MessageValue carries
            ' only the declared initial values.
            Case MessageID.SEARCHINF排他取得失敗
                ' インフォメーション 宛名_自動実行時
                text = "個人情報の排他ロックが取得できませんでした。"
                show = MessageShowKind.BOX_OK
                sinflg = True

#End Region

#Region "宛名_画面項目選択時インフォメーション(INF=情報)"
#End Region

#Region "宛名_画面項目選択時クエスチョン(QUS=確認)"
#End Region

#Region "宛名_受付項目処理インフォメーション(INF=情報)"
#End Region

#Region "宛名_受付項目処理クエスチョン(QUS=確認)"
            ' The text is built from KEY処理名 itself, so whatever string that constant holds appears
            ' in the text and is identical to the single key listed below.
            Case MessageID.ACCEPTQUS受付実施
                ' クエスチョン 宛名_受付実施
                text = KEY処理名 & "を行いますか？"
                keys = {KEY処理名}
                ' BOX_YESNO_Y combined with okfocas False, llFlag True and style True. All three
                ' ACCEPTQUS受付実施 Cases share exactly this combination.
                show = MessageShowKind.BOX_YESNO_Y
                sinflg = False
                ' One of only three places in the method that pass llFlag True to the constructor.
                llFlag = True
                okfocas = False
                style = True

            ' Both tokens come from the constants KEY投票事由 and KEY処理名, so the text and the keys
            ' cannot drift apart.
            Case MessageID.ACCEPTQUS受付実施投票事由
                ' クエスチョン 宛名_受付実施
                text = "投票事由が" & KEY投票事由 & "です。↓" & KEY処理名 & "を行いますか？"
                ' The keys follow the order the constants appear in the text: KEY投票事由 first, then
                ' KEY処理名.
                keys = {KEY投票事由, KEY処理名}
                show = MessageShowKind.BOX_YESNO_Y
                sinflg = True
                llFlag = True
                okfocas = False
                name = "４号事由または５号事由での受付確認　※受付画面制御設定で有効化"
                ' Unlike ACCEPTQUS受付実施 above, this variant also sets sinflg True, a name, level 90
                ' and an explanation.
                level = 90
                explain = "受付時に、投票事由が４号事由または５号事由の場合に表示されます。"
                style = True

            ' KEY処理名 appears twice in this text but once in keys. KEY選挙名 sits between two ↓
            ' markers on its own line.
            Case MessageID.ACCEPTQUS受付実施受付不可あり
                ' クエスチョン 宛名_受付実施
                text = "以下の選挙のみ" & KEY処理名 & "可能です。↓" & KEY選挙名 & "↓" & KEY処理名 & "を行いますか？"
                keys = {KEY処理名, KEY選挙名}
                show = MessageShowKind.BOX_YESNO_Y
                sinflg = True
                llFlag = True
                okfocas = False
                name = "複数選挙で一部の選挙のみ受付できる場合の受付確認"
                level = 90
                explain = "受付時に、複数選挙において一部の選挙のみ受付できる場合に表示されます。"
                style = True

            ' BOX_YESNO_N with no keys, and llFlag, okfocas and style left at their defaults,
            ' unlike the three ACCEPTQUS受付実施 Cases above.
            Case MessageID.ACCEPTQUS仮投票実施
                ' クエスチョン 宛名_受付実施
                text = "仮投票を登録します。↓処理を実行しますか？"
                show = MessageShowKind.BOX_YESNO_N
                sinflg = False

            ' Despite the ACCEPT prefix this is information only: show is BOX_OK and there are no
            ' keys.
            Case MessageID.ACCEPTINF請求期限
                ' インフォメーション 宛名_受付項目処理
                text = "請求の期限を過ぎたため、交付できません。"
                show = MessageShowKind.BOX_OK
                sinflg = True

            Case MessageID.ACCEPTQUS特例指定
                ' クエスチョン 宛名_受付項目処理
                text = "この方を「[特例]」として処理を進めます。よろしいですか。"
                ' Literal keys are written with the same brackets and characters as the token in
                ' the text, as with "[特例]" here.
                keys = {"[特例]"}
                ' A yes/no box whose only key is the literal "[特例]" token.
                show = MessageShowKind.BOX_YESNO_N
                sinflg = True

            ' show is BOX_OK, so only an OK button is offered for this message.
            Case MessageID.ACCEPTINF個別修正受理交付変更選挙未選択
                ' クエスチョン 宛名_受付項目処理
                text = "交付内容を変更する場合は、「交付する選挙の選択｣欄で選挙を選択してください。"
                show = MessageShowKind.BOX_OK
                sinflg = True

#End Region

#Region "宛名_受付項目処理インフォメーション(INF=情報)"
#End Region

#Region "宛名_受付項目処理クエスチョン(QUS=確認)"
#End Region

#Region "宛名_登録完了後インフォメーション(INF=情報)"
#End Region

#Region "宛名_入力チェックインフォメーション(INF=情報)"
            ' The text writes [項目名] as a literal while keys names the constant KEY項目名.
            Case MessageID.ACCEPTINF日付入力受付不可
                ' インフォメーション 宛名_受付時入力チェック
                text = "[項目名]に受付できない日付が入力されています。"
                keys = {KEY項目名}
                show = MessageShowKind.BOX_OK
                sinflg = True

            ' Fixed text with no keys, icon or title.
            Case MessageID.ACCEPTINF不在請求日交付日より大
                ' インフォメーション 宛名_個別修正時入力チェック
                text = "請求日は交付日より先の日付を設定できません。"
                show = MessageShowKind.BOX_OK
                sinflg = True

            Case MessageID.ACCEPTINF項目桁数超過
                ' インフォメーション 宛名_入力チェック
                text = "[項目名]が長すぎます。"
                keys = {KEY項目名}
                show = MessageShowKind.BOX_OK
                sinflg = True

            ' Same key set and flags as ACCEPTINF項目桁数超過. Only the wording differs.
            Case MessageID.ACCEPTINF項目変更なし複数
                ' インフォメーション 宛名_入力チェック
                text = "[項目名]のどれも変更されておりません。"
                keys = {KEY項目名}
                show = MessageShowKind.BOX_OK
                sinflg = True

#End Region

#Region "宛名_入力チェッククエスチョン(QUS=確認)"
#End Region

#Region "宛名_ビーコン読込インフォメーション(INF=情報)"
#End Region

#Region "帳票_ボタンアクション(QUS=確認)(INF=情報)"
#End Region

#Region "帳票_初期処理インフォメーション(INF=情報)"
#End Region

#Region "帳票_初期処理クエスチョン(QUS=確認)"
#End Region

#Region "帳票_画面入力時インフォメーション(INF=情報)"
            ' After construction, newname 自治体宛名 becomes BoxTitle. PRINTINF自治体宛名対象選択なし and
            ' PRINTINF自治体更新入力不正 use the same title, while PRINTQUS自治体更新確認 and PRINTINF自治体更新完了
            ' assign none and get an empty title.
            Case MessageID.PRINTINF自治体宛名市区町村なし
                ' インフォメーション 帳票_自治体宛名
                text = "該当する市区町村はありません。"
                show = MessageShowKind.BOX_OK
                ' The box title comes only from newname. Most Cases leave it empty.
                newname = "自治体宛名"
                sinflg = True

            Case MessageID.PRINTINF自治体宛名対象選択なし
                ' インフォメーション 帳票_自治体宛名
                text = "[処理]する自治体を選択して下さい。"
                keys = {KEY処理名}
                show = MessageShowKind.BOX_OK
                newname = "自治体宛名"
                sinflg = True

            ' The only Case in the 自治体宛名 group that assigns an icon, SYS_ERROR. The others keep
            ' NONE.
            Case MessageID.PRINTINF自治体更新入力不正
                ' インフォメーション 帳票_自治体宛名
                text = "[項目名]が不正です。"
                keys = {KEY項目名}
                show = MessageShowKind.BOX_OK
                icontype = MessageIconKind.SYS_ERROR
                newname = "自治体宛名"
                sinflg = True

            Case MessageID.PRINTQUS自治体更新確認
                ' クエスチョン 帳票_自治体宛名
                text = "選択した自治体情報を[処理]しますか？"
                keys = {KEY処理名}
                show = MessageShowKind.BOX_YESNO_N
                sinflg = True

            ' Two tokens, the literal [件数] and the one under KEY処理名. sinflg False restates the
            ' default.
            Case MessageID.PRINTINF自治体更新完了
                ' インフォメーション 帳票_自治体宛名
                text = "[件数]件の[処理]は正常終了しました。"
                ' This mixes a literal key with a constant. The order written here is the order
                ' SetReplaceKeys receives.
                keys = {"[件数]", KEY処理名}
                show = MessageShowKind.BOX_OK
                sinflg = False

            ' [発行日] is a literal key; no KEY constant is used for it.
            Case MessageID.PRINTQUS送付書発行日相違
                ' クエスチョン 帳票_送付書
                text = "[発行日]が本日ではありません。出力しますか？"
                keys = {"[発行日]"}
                show = MessageShowKind.BOX_YESNO_N
                sinflg = True

            Case MessageID.PRINTINF送付書表示者非該当
                ' インフォメーション 帳票_送付書
                text = "表示者は該当者ではありません。"
                show = MessageShowKind.BOX_OK
                sinflg = True

            ' Mixes the constant KEY項目名 with the literal "[桁数]" in the same keys array.
            Case MessageID.PRINTINF項目桁数超過
                ' インフォメーション 宛名_画面入力時
                text = "[項目名]が[桁数]桁を超えています。"
                keys = {KEY項目名, "[桁数]"}
                show = MessageShowKind.BOX_OK
                sinflg = True

#End Region

#Region "帳票_自動実行時インフォメーション(INF=情報)"
            ' The only listed Case that sets both an icon and level 90. style False here equals
            ' the declared default.
            Case MessageID.PRINTINF帳票該当なし
                ' インフォメーション 帳票_自動実行時
                text = "該当データがありませんでした。"
                show = MessageShowKind.BOX_OK
                icontype = MessageIconKind.SYS_INFORMATION
                sinflg = True
                name = "帳票出力対象データなし"
                level = 90
                style = False

            ' This and the following Cases in this region share BOX_OK, SYS_INFORMATION and sinflg
            ' True, differing only in text and keys.
            Case MessageID.PRINTINF入力不正
                ' インフォメーション 帳票_自動実行時
                text = "入力値が正しくありません。"
                show = MessageShowKind.BOX_OK
                icontype = MessageIconKind.SYS_INFORMATION
                sinflg = True

            ' "[マスタ]" is a literal key, reused by PRINTINFマスタデータ不足 and PRINTINFコード該当なし.
            Case MessageID.PRINTINFマスタ不足
                ' インフォメーション 帳票_自動実行時
                text = "[マスタ]が設定されていません。"
                keys = {"[マスタ]"}
                show = MessageShowKind.BOX_OK
                icontype = MessageIconKind.SYS_INFORMATION
                sinflg = True

            Case MessageID.PRINTINF選挙未選択
                ' インフォメーション 帳票_自動実行時
                text = "選挙が選択されていません。"
                show = MessageShowKind.BOX_OK
                icontype = MessageIconKind.SYS_INFORMATION
                sinflg = True

            Case MessageID.PRINTINF必須項目未入力
                ' インフォメーション 帳票_自動実行時
                text = "必須項目が未入力です。"
                show = MessageShowKind.BOX_OK
                icontype = MessageIconKind.SYS_INFORMATION
                sinflg = True

            Case MessageID.PRINTINF執行日未選択
                ' インフォメーション 帳票_自動実行時
                text = "執行日を選択してください。"
                show = MessageShowKind.BOX_OK
                icontype = MessageIconKind.SYS_INFORMATION
                sinflg = True

            ' The single key KEY項目名 stands for the one token in the text.
            Case MessageID.PRINTINF項目未入力
                ' インフォメーション 帳票_自動実行時
                text = "[項目名]が未入力です。"
                keys = {KEY項目名}
                show = MessageShowKind.BOX_OK
                icontype = MessageIconKind.SYS_INFORMATION
                sinflg = True

#End Region

#Region "帳票_自動実行時クエスチョン(QUS=確認)"
            ' A confirmation that sets SYS_QUESTION, as do PRINTQUS更新確認, PRINTQUSデータクリア確認 and
            ' DATAQUSDB片肺処理確認. Several other yes/no Cases keep NONE.
            Case MessageID.PRINTQUS削除確認
                ' クエスチョン 帳票_自動実行時
                text = "登録した内容を削除して宜しいですか？"
                show = MessageShowKind.BOX_YESNO_N
                icontype = MessageIconKind.SYS_QUESTION
                sinflg = True

            Case MessageID.PRINTQUS更新確認
                ' クエスチョン 帳票_自動実行時
                text = "更新しますか？"
                show = MessageShowKind.BOX_YESNO_N
                icontype = MessageIconKind.SYS_QUESTION
                sinflg = True

            ' A completion notice with SYS_INFORMATION but sinflg False, unlike the error and
            ' check messages around it.
            Case MessageID.PRINTINF更新完了
                ' インフォメーション 帳票_自動実行時
                text = "正常に終了しました。"
                show = MessageShowKind.BOX_OK
                icontype = MessageIconKind.SYS_INFORMATION
                sinflg = False

#End Region

#Region "帳票_自動実行時クエスチョン(QUS=確認)"
            ' The region title refers to questions, yet this Case and most in the region use
            ' BOX_OK. Only PRINTQUSデータクリア確認 here is a yes/no box.
            Case MessageID.PRINTINF項目該当なし
                ' インフォメーション 帳票_自動実行時
                text = "[項目名]の該当データがありませんでした。"
                keys = {KEY項目名}
                show = MessageShowKind.BOX_OK
                icontype = MessageIconKind.SYS_INFORMATION
                sinflg = True

            Case MessageID.PRINTINF項目入力不正
                ' インフォメーション 帳票_自動実行時
                text = "[項目名]の入力が正しくありません。"
                keys = {KEY項目名}
                show = MessageShowKind.BOX_OK
                icontype = MessageIconKind.SYS_INFORMATION
                sinflg = True

            ' No icon is set here, unlike the two Cases just above that use SYS_INFORMATION.
            ' "[上限]" is a literal key shared with PRINTINF項目合計数値超過.
            Case MessageID.PRINTINF項目数値超過
                ' インフォメーション 帳票_自動実行時
                text = "[項目名]に[上限]以上の数値を入力する事はできません。"
                keys = {KEY項目名, "[上限]"}
                show = MessageShowKind.BOX_OK
                sinflg = True

            Case MessageID.PRINTINF項目合計数値超過
                ' インフォメーション 帳票_自動実行時
                text = "[項目名]の合計が[上限]以上の数値を入力する事はできません。"
                keys = {KEY項目名, "[上限]"}
                show = MessageShowKind.BOX_OK
                sinflg = True

            ' The ↓ marker sits mid-sentence, inside the question itself.
            Case MessageID.PRINTQUSデータクリア確認
                ' クエスチョン 帳票_自動実行時
                text = "内容のクリアを行いますが、↓宜しいですか？"
                show = MessageShowKind.BOX_YESNO_N
                icontype = MessageIconKind.SYS_QUESTION
                sinflg = True

            Case MessageID.PRINTINFファイル保存
                ' インフォメーション 帳票_自動実行時
                text = "ファイルを保存しました。"
                show = MessageShowKind.BOX_OK
                ' NONE is written out although it equals the initial value. newname ファイル保存 gives
                ' this message its own title.
                icontype = MessageIconKind.NONE
                newname = "ファイル保存"
                sinflg = False

#End Region

#Region "印刷_初期処理エラー"
            Case MessageID.PRINTINF印刷データファイル取得失敗
                '印刷_初期処理エラー
                text = "印刷データ用ファイルを取得できません。"
                show = MessageShowKind.BOX_OK
                icontype = MessageIconKind.SYS_ERROR
                ' The title 印刷 is shared with PRINTINFExcel雛型なし, and both use SYS_ERROR and sinflg
                ' True.
                newname = "印刷"
                sinflg = True

            Case MessageID.PRINTINFExcel雛型なし
                '印刷_初期処理エラー
                text = "Excel雛形ファイルが見つかりませんでした。"
                show = MessageShowKind.BOX_OK
                icontype = MessageIconKind.SYS_ERROR
                newname = "印刷"
                sinflg = True

            ' Same text and key as PRINTINF自治体更新入力不正, but with no icon and no title.
            Case MessageID.PRINTINF対照日付不正
                ' インフォメーション 宛名_受付時入力チェック
                text = "[項目名]が不正です。"
                keys = {KEY項目名}
                show = MessageShowKind.BOX_OK
                sinflg = True

            ' Two literal keys for the range bounds. The ＜ in the text is a fullwidth character,
            ' stored as written.
            Case MessageID.PRINTINF日時大小関係不正
                ' インフォメーション 宛名_受付時入力チェック
                text = "[開始]＜[終了]になるよう指定してください。"
                keys = {"[開始]", "[終了]"}
                show = MessageShowKind.BOX_OK
                sinflg = True

            Case MessageID.PRINTINF出力可能選挙数超過
                '印刷_初期処理エラー
                text = "登録されている選挙数が帳票に表示できる最大数を超えています。"
                show = MessageShowKind.BOX_OK
                sinflg = True

            Case MessageID.PRINTINF項目名不正
                '印刷_初期処理エラー
                text = "[項目名]が不正です。"
                show = MessageShowKind.BOX_OK
                sinflg = True

#End Region

#Region "印刷_初期処理クエスチョン"
#End Region

            ' This Case sits outside any #Region, which has no effect on matching. It and the
            ' Cases through PRINTINF帳票印刷中エラー share BOX_OK and sinflg True with no icon, and only
            ' PRINTINF帳票印刷中エラー adds a key.
            Case MessageID.PRINTINF印刷MDB準備中エラー
                '印刷_初期処理エラー
                text = "印刷用MDB操作中にエラーが発生しました。"
                show = MessageShowKind.BOX_OK
                sinflg = True

            Case MessageID.PRINTINF印刷初期処理中エラー
                '印刷_初期処理エラー
                text = "初期処理中にエラーが発生しました。"
                show = MessageShowKind.BOX_OK
                sinflg = True

            Case MessageID.PRINTINF印刷データ取得中エラー
                '印刷_初期処理エラー
                text = "印刷データ取得中にエラーが発生しました。"
                show = MessageShowKind.BOX_OK
                sinflg = True

            Case MessageID.PRINTINF印刷データ書込中エラー
                '印刷_初期処理エラー
                text = "印刷データ書込み中にエラーが発生しました。"
                show = MessageShowKind.BOX_OK
                sinflg = True

            Case MessageID.PRINTINF印刷中エラー
                '印刷_初期処理エラー
                text = "印刷処理中にエラーが発生しました。"
                show = MessageShowKind.BOX_OK
                sinflg = True

            Case MessageID.PRINTINF帳票印刷中エラー
                '印刷_初期処理エラー
                text = "[帳票]の印刷中にエラーが発生しました。"
                keys = {"[帳票]"}
                show = MessageShowKind.BOX_OK
                sinflg = True

            Case MessageID.PRINTINFファイル使用不可
                'インフォメーション 帳票_自動実行時
                text = "ファイルを使用することができません。"
                show = MessageShowKind.BOX_OK
                sinflg = True

            ' sinflg is not assigned here, so this SYS_ERROR message passes False for it.
            Case MessageID.PRINTINFマスタデータ不足
                ' インフォメーション 帳票_自動実行時
                text = "[マスタ]マスタのデータが不足しています。"
                keys = {"[マスタ]"}
                show = MessageShowKind.BOX_OK
                icontype = MessageIconKind.SYS_ERROR

            Case MessageID.PRINTINF年代指定不正
                ' インフォメーション 帳票_自動実行時
                text = "年代が登録されていません。"
                show = MessageShowKind.BOX_OK
                icontype = MessageIconKind.SYS_ERROR
                sinflg = True

            Case MessageID.PRINTINFコード該当なし
                ' インフォメーション 帳票_自動実行時
                text = "[マスタ]に存在しないコードが入力されました。再入力して下さい。"
                keys = {"[マスタ]"}
                show = MessageShowKind.BOX_OK
                ' NONE is assigned explicitly and equals the declared initial icon.
                icontype = MessageIconKind.NONE
                sinflg = True

#Region "印刷_画面入力時インフォメーション"

            ' Only text and show are assigned. Every other value, sinflg included, stays at its
            ' initial value.
            Case MessageID.PRINTINF登録なし
                ' インフォメーション 帳票_自動実行時
                text = "登録されておりません。"
                show = MessageShowKind.BOX_OK

            ' SYS_WARNING with the literal key "[ファイル]", also used by PRINTINFファイル作成完了.
            Case MessageID.PRINTINFファイル保存権限なし
                ' インフォメーション 帳票_ファイル保存
                text = "指定したパスに[ファイル]を保存できません。" &
                    "↓別の保存先を指定して、もう一度保存しなおしてください。"
                keys = {"[ファイル]"}
                show = MessageShowKind.BOX_OK
                icontype = MessageIconKind.SYS_WARNING
                sinflg = True

            ' Four parts joined by ↓, three of them starting with ・. With no keys, the text is
            ' shown as written.
            Case MessageID.PRINTINFExcel出力クエリ不適合
                ' インフォメーション 帳票_Excel出力
                text = "不正なクエリが入力されています。" &
                    "↓・このフォームは出力専用です。データベースの更新はできません。" &
                    "↓・結果が複数のテーブルになるクエリは一つのファイルに出力できません。" &
                    "↓・クエリの冒頭には、コメントを使用できません。"
                show = MessageShowKind.BOX_OK
                icontype = MessageIconKind.SYS_ERROR
                sinflg = True

            ' The doubled quotes are Visual Basic string escapes and produce literal quote marks
            ' around the [指定パス] token.
            Case MessageID.PRINTQUS保存先フォルダ未作成
                ' インフォメーション 帳票_Excel出力
                text = "フォルダ ""[指定パス]"" が見つかりません。作成しますか？"
                keys = {"[指定パス]"}
                ' BOX_YESNO_Y with SYS_WARNING. PRINTINF保存先フォルダ作成失敗 below uses the same key with
                ' an OK-only box.
                show = MessageShowKind.BOX_YESNO_Y
                icontype = MessageIconKind.SYS_WARNING
                sinflg = True

            Case MessageID.PRINTINF保存先フォルダ作成失敗
                ' インフォメーション 帳票_Excel出力
                text = "フォルダ ""[指定パス]"" を作成できません。別のフォルダを指定してください。"
                keys = {"[指定パス]"}
                show = MessageShowKind.BOX_OK
                icontype = MessageIconKind.SYS_WARNING
                sinflg = True

            Case MessageID.PRINTINFファイル作成完了
                ' インフォメーション 帳票_Excel出力
                text = "[ファイル]を出力しました。"
                keys = {"[ファイル]"}
                ' sinflg is not assigned here, so this completion message passes False.
                show = MessageShowKind.BOX_OK

#End Region

#Region "印刷_クエリ入力欄インフォメーション"

            ' The three query confirmations from here use BOX_YESNO_Y with sinflg False and no
            ' keys.
            Case MessageID.PRINTQUSグリッド表示内容保存
                '印刷_クエリ入力欄
                text = "実行結果に表示しているデータが保存されます。よろしいですか?"
                show = MessageShowKind.BOX_YESNO_Y
                sinflg = False

            Case MessageID.PRINTQUSクエリ入力欄データ出力
                '印刷_クエリ入力欄
                text = "クエリ入力欄の内容からデータを取得します。よろしいですか?"
                show = MessageShowKind.BOX_YESNO_Y
                sinflg = False

            Case MessageID.PRINTQUS作成済みクエリデータ出力
                '印刷_クエリ入力欄
                text = "選択されたファイルのクエリからデータを取得します。よろしいですか?"
                show = MessageShowKind.BOX_YESNO_Y
                sinflg = False

            ' The OK messages for the query input area up to PRINTINF表示クエリ指定なし all pass sinflg
            ' False.
            Case MessageID.PRINTINF出力クエリ指定なし
                '印刷_クエリ入力欄
                text = "保存するクエリファイルを選択するか、入力欄にSQLを入力してください。"
                show = MessageShowKind.BOX_OK
                sinflg = False

            Case MessageID.PRINTINF作成済みクエリ選択なし
                '印刷_クエリ入力欄
                text = "既存クエリをリストから選択してください。"
                show = MessageShowKind.BOX_OK
                sinflg = False

            Case MessageID.PRINTINF保存クエリ未記入
                '印刷_クエリ入力欄
                text = "保存するクエリが入力されていません。" &
                    "↓テキストボックスにSQLを入力してください。"
                show = MessageShowKind.BOX_OK
                sinflg = False

            Case MessageID.PRINTINF表示クエリ指定なし
                '印刷_クエリ入力欄
                text = "表示するクエリが入力されていません。" &
                        "↓テキストボックスにSQLを入力するか、既存のクエリを選択してください。"
                show = MessageShowKind.BOX_OK
                sinflg = False

            ' Unlike the other query-area Cases before it, this one sets sinflg True.
            Case MessageID.PRINTINF投票情報未登録
                '印刷_クエリ入力欄
                text = "投票データが１件もありません。"
                show = MessageShowKind.BOX_OK
                sinflg = True
#End Region

            ' The text is assembled from the constants KEY処理名 and KEYF3クリア, so both tokens equal
            ' the keys listed below whatever their values are.
            Case MessageID.OTHERQUS画面消去確認F3
                ' クエスチョン その他画面_自動実行時
                text = KEY処理名 & "を行っていません。↓" &
                    KEYF3クリア & "を実行しますか？"

                ' The key order matches the order of the tokens in the text.
                keys = {KEY処理名,
                        KEYF3クリア}
                show = MessageShowKind.BOX_YESNO_Y
                sinflg = True
                name = "受付を行わずにF3の消去処理を実施"
                ' Level 90 together with name, explain and style True. OTHERQUS画面消去確認F4 repeats
                ' this pattern with KEYF4クリア.
                level = 90
                explain = "検索した選挙人を受付しないままF3クリア処理を行った場合に表示されます。"
                style = True

            Case MessageID.OTHERQUS画面消去確認F4
                ' クエスチョン その他画面_自動実行時
                text = KEY処理名 & "を行っていません。↓" &
                    KEYF4クリア & "を実行しますか？"
                keys = {KEY処理名,
                        KEYF4クリア}
                show = MessageShowKind.BOX_YESNO_Y
                sinflg = True
                name = "受付を行わずにF4の消去処理を実施"
                level = 90
                explain = "検索した選挙人を受付しないままF4クリア処理を行った場合に表示されます。"
                style = True

            ' Only KEY処理名 is a key here. The second half of the text is fixed.
            Case MessageID.OTHERQUS画面消去確認ESC
                ' クエスチョン その他画面_自動実行時
                text = KEY処理名 & "を行っていません。" &
                    "↓画面クリアを実行しますか？"

                keys = {KEY処理名}
                show = MessageShowKind.BOX_YESNO_Y
                sinflg = True
                name = "受付を行わずにESCの消去処理を実施"
                level = 90
                explain = "検索した選挙人を受付しないまま画面クリア処理を行った場合に表示されます。"
                style = True

            Case MessageID.OTHERQUSバーコード検索による破棄確認
                ' クエスチョン その他画面_自動実行時
                text = KEY処理名 & "を行っていません。↓" &
                    "検索を実行しますか？"

                keys = {KEY処理名}
                show = MessageShowKind.BOX_YESNO_Y
                sinflg = True
                name = "受付を行わずにバーコード検索を実施"
                level = 90
                explain = "検索した選挙人を受付しないままバーコード検索を行った場合に表示されます。"
                style = True

            ' Same text, keys and flags as OTHERQUSバーコード検索による破棄確認, but with no name, level or
            ' explain, so level stays EDIT_LOCK_LEVEL.
            Case MessageID.OTHERQUS宛名番号検索による破棄確認
                ' クエスチョン その他画面_自動実行時
                text = KEY処理名 & "を行っていません。↓" &
                    "検索を実行しますか？"

                keys = {KEY処理名}
                show = MessageShowKind.BOX_YESNO_Y
                sinflg = True
                style = True

            ' Identical to OTHERQUS宛名番号検索による破棄確認 apart from the ID.
            Case MessageID.OTHERQUS世帯バーコード検索による破棄確認
                ' クエスチョン その他画面_自動実行時
                text = KEY処理名 & "を行っていません。↓" &
                    "検索を実行しますか？"

                keys = {KEY処理名}
                show = MessageShowKind.BOX_YESNO_Y
                sinflg = True
                style = True

            ' No keys and no icon; a fixed yes/no question.
            Case MessageID.OTHERQUS編集破棄画面クリア
                ' クエスチョン 編集画面が排他状態の場合の共通クエスチョン
                text = "編集中の情報を保存せずに画面をクリアしますか？"

                show = MessageShowKind.BOX_YESNO_Y
                sinflg = True

            Case MessageID.OTHERQUS編集項目破棄処理確認
                ' クエスチョン 編集画面が排他状態の状態で項目操作を行った場合の共通クエスチョン
                text = "編集中の[項目名]は失われます。[処理]を行いますか？"

                ' KEY項目名 is listed before KEY処理名, matching the order of [項目名] and [処理] in the
                ' text.
                keys = {KEY項目名,
                        KEY処理名}
                show = MessageShowKind.BOX_YESNO_N
                sinflg = True

            ' Two literal keys told apart only by their fullwidth digits.
            Case MessageID.OTHERINF指定対応項目なし
                text = "指定された[項目名１]に対応する[項目名２]を取得できませんでした。"

                keys = {"[項目名１]",
                        "[項目名２]"}
                show = MessageShowKind.BOX_OK
                sinflg = True

            Case MessageID.OTHERINF郵便番号入力不足
                text = "郵便番号の一方のみの入力はできません。"
                show = MessageShowKind.BOX_OK
                sinflg = True

            ' The ↓ starts the second sentence on a new line.
            Case MessageID.OTHERINF文字数超過
                text = "保存できません。" &
                "↓入力されている文字数が多すぎます。"

                show = MessageShowKind.BOX_OK
                sinflg = True

            Case MessageID.OTHERINFCSV読込列数超過
                text = "表示できる列範囲を超えています。"

                show = MessageShowKind.BOX_OK
                sinflg = True

            Case MessageID.OTHERINF一括施設選択執行日未選択
                text = "[執行日]が入力されていません。詳細情報は表示できません。"

                show = MessageShowKind.BOX_OK
                sinflg = True

            ' KEY処理名 is concatenated into the middle of the text, and the Case sets level 90 with
            ' name, explain and style True.
            Case MessageID.OTHERQUS施設同名登録済み
                text = "同名の施設が異なる施設コードで登録済みです。↓" & KEY処理名 & "しますか？"
                keys = {KEY処理名}
                show = MessageShowKind.BOX_YESNO_N
                sinflg = True
                name = "同名施設登録済み"
                level = 90
                explain = "登録しようとした施設名が、異なる施設コードで登録済みの場合に表示されます。"
                style = True

            Case MessageID.OTHERINF施設番号発番不可
                ' インフォメーション その他画面_妥当性エラーのインフォメーション
                text = "該当の地区は施設番号が[MAX]まで登録されています。" &
                    "↓自動発番はできません。"
                ' "[MAX]" is also the literal key for OTHERQUSラベル文字数超過登録確認 and OTHERQUS施設番号発番上限確認.
                keys = {"[MAX]"}
                show = MessageShowKind.BOX_OK
                sinflg = True

            Case MessageID.OTHERINF施設未登録
                ' インフォメーション その他画面_妥当性エラーのインフォメーション
                text = "該当する施設は、未登録または既に削除されています。"
                show = MessageShowKind.BOX_OK
                sinflg = True

            Case MessageID.OTHERINF施設投票済
                ' インフォメーション その他画面_妥当性エラーのインフォメーション
                text = "該当する施設は、投票情報に不在施設として登録されています。"
                show = MessageShowKind.BOX_OK
                sinflg = True

            Case MessageID.OTHERQUSラベル文字数超過登録確認
                ' インフォメーション その他画面_妥当性エラーのインフォメーション
                text = "[項目名]が[MAX]文字を超えています。" &
                    "↓ラベル出力では表示が切れてしまいますが、このまま登録しますか?"
                keys = {KEY項目名, "[MAX]"}
                show = MessageShowKind.BOX_YESNO_Y
                sinflg = True

            Case MessageID.OTHERQUS施設番号発番上限確認
                ' インフォメーション その他画面_妥当性エラーのインフォメーション
                text = "該当の地区の施設番号が[MAX]に達しています。" &
                "↓登録後は該当地区での自動発番機能は使用できません。" &
                "↓登録して宜しいですか？"
                keys = {"[MAX]"}
                show = MessageShowKind.BOX_YESNO_N
                sinflg = True

            ' Fixed text with no keys; OTHERQUS施設更新 differs only in wording.
            Case MessageID.OTHERQUS施設新規登録
                text = "該当の地区・施設番号で施設を新規登録します。" &
                 "↓登録して宜しいですか？"
                show = MessageShowKind.BOX_YESNO_N
                sinflg = True

            Case MessageID.OTHERQUS施設更新
                text = "該当の地区・施設番号で登録済みの施設を上書き更新します。" &
                    "↓更新して宜しいですか？"
                show = MessageShowKind.BOX_YESNO_N
                sinflg = True

            ' The two sentences are joined with no ↓ break between them.
            Case MessageID.OTHERQUS地区変更番号クリア確認
                ' インフォメーション その他画面_妥当性エラーのインフォメーション
                text = "地区を変更すると、編集中の施設番号はクリアされます。" &
                    "地区を変更しますか？"
                show = MessageShowKind.BOX_YESNO_N
                sinflg = True

            Case MessageID.OTHERQUS追加確認
                ' インフォメーション その他画面_妥当性エラーのインフォメーション
                text = "[リスト]に追加しますか？"
                keys = {"[リスト]"}
                show = MessageShowKind.BOX_YESNO_Y
                sinflg = True

            Case MessageID.OTHERINF時刻関係不正
                ' インフォメーション その他画面_妥当性エラーのインフォメーション
                text = "[終了時刻]は[開始時刻]より後に設定してください。"
                ' [終了時刻] is listed first, matching its earlier position in the text.
                keys = {"[終了時刻]", "[開始時刻]"}
                show = MessageShowKind.BOX_OK
                sinflg = True

            Case MessageID.OTHERQUS管轄区変更投票情報あり
                ' インフォメーション その他画面_妥当性エラーのインフォメーション
                text = "[場所][コード]には既に投票情報があります。" &
                "[処理]しますか？"
                ' Three keys, two literal and KEY処理名, given in text order.
                keys = {"[場所]", "[コード]", KEY処理名}
                show = MessageShowKind.BOX_YESNO_N
                sinflg = True

            Case MessageID.OTHERINF管轄区設定なし
                ' インフォメーション その他画面_妥当性エラーのインフォメーション
                text = "[管轄区]を1つ以上設定してください。"
                keys = {"[管轄区]"}
                show = MessageShowKind.BOX_OK
                sinflg = True

            Case MessageID.OTHERINF項目重複不可
                ' インフォメーション その他画面_妥当性エラーのインフォメーション
                text = "[項目名]には重複しない値を入力してください。"
                keys = {KEY項目名}
                show = MessageShowKind.BOX_OK
                sinflg = True

            Case MessageID.OTHERQUS管轄区子画面編集破棄
                ' インフォメーション その他画面_妥当性エラーのインフォメーション
                text = "設定された管轄区の情報はまだ保存されていません。↓↓" &
                    "編集した設定を破棄しますか？"
                ' The icon is assigned before show here. The order within a Case does not matter,
                ' because the values are only read after the Select ends.
                icontype = MessageIconKind.SYS_WARNING
                show = MessageShowKind.BOX_YESNO_N
                sinflg = True

            Case MessageID.OTHERINF項目単一選択
                '（単一選択）は1つの（管轄区）に対して1つしか指定できません。
                text = "[単一選択]は1つの[管轄区]に対して1つしか指定できません。"
                keys = {"[単一選択]", "[管轄区]"}
                show = MessageShowKind.BOX_OK
                sinflg = True

            ' "[システム]" is also the key for OTHERINFシステム終了 and OTHERQUSシステム終了確認.
            Case MessageID.OTHERINF設定保存確認
                ' インフォメーション その他画面_妥当性エラーのインフォメーション
                text = "保存された設定を反映するために [システム] を終了します。"
                keys = {"[システム]"}
                show = MessageShowKind.BOX_OK
                sinflg = True

            Case MessageID.OTHERINF過去日指定不可
                ' インフォメーション その他画面_妥当性エラーのインフォメーション
                text = "[日付]に過去の日付を登録することはできません。処理を中断します。"
                keys = {"[日付]"}
                show = MessageShowKind.BOX_OK
                sinflg = True

            Case MessageID.OTHERQUS過去選挙更新
                ' インフォメーション その他画面_妥当性エラーのインフォメーション
                text = "過去選挙の情報を編集しようとしています。処理を続行しますか？"
                show = MessageShowKind.BOX_YESNO_N
                sinflg = True

            Case MessageID.OTHERINF日付関係不正
                ' インフォメーション その他画面_妥当性エラーのインフォメーション
                text = "[開始日]には[終了日]以前の日付を入力する必要があります。処理を中断します。"
                ' [開始日] is listed before [終了日], matching the order in the text.
                keys = {"[開始日]", "[終了日]"}
                show = MessageShowKind.BOX_OK
                sinflg = True

            Case MessageID.OTHERQUS過去日指定
                ' インフォメーション その他画面_妥当性エラーのインフォメーション
                text = "[日付]に過去の日付が入力されています。処理を続行しますか？"
                keys = {"[日付]"}
                show = MessageShowKind.BOX_YESNO_N
                sinflg = True

            Case MessageID.OTHERINF処理名完了
                ' インフォメーション その他画面_妥当性エラーのインフォメーション
                text = "[処理]が完了しました。"
                keys = {KEY処理名}
                show = MessageShowKind.BOX_OK
                ' A completion message, so sinflg False, the same value it would get if left
                ' unassigned.
                sinflg = False

            Case MessageID.OTHERQUS登録済項目変更許可
                ' クエスチョン その他画面
                text = "登録済みの[項目名]を[処理]できるようにします。よろしいですか？"
                keys = {KEY項目名,
                        KEY処理名}
                show = MessageShowKind.BOX_YESNO_Y
                sinflg = True

            ' The doubled quotes produce literal quote marks around the [受付場所コード] token.
            Case MessageID.OTHERINF受付場所コード予約済
                ' インフォメーション その他画面
                text = "受付場所コード ""[受付場所コード]"" は、" &
                    "↓帳票出力の際、集計行のコードとして使用するため使用できません。"
                keys = {"[受付場所コード]"}
                show = MessageShowKind.BOX_OK
                sinflg = True

            Case MessageID.OTHERINF投票区コード共通投票所形式
                ' インフォメーション その他画面
                text = "共通投票所コードで使用される値は[投票区コード]として入力できません。"
                keys = {"[投票区コード]"}
                show = MessageShowKind.BOX_OK
                sinflg = True

            Case MessageID.OTHERINF時刻前後不整合
                ' インフォメーション その他画面
                text = "[開始時刻]が[終了時刻]より遅い時刻となっております。"
                ' The same two literal keys as OTHERINF時刻関係不正, but listed in the opposite order.
                keys = {"[開始時刻]",
                        "[終了時刻]"}
                show = MessageShowKind.BOX_OK
                sinflg = True

            Case MessageID.OTHERINF項目情報保存
                ' その他画面
                text = "[項目名]の情報を保存しました。"
                keys = {KEY項目名}
                ' sinflg is not assigned here, so it keeps False.
                show = MessageShowKind.BOX_OK

            Case MessageID.OTHERINF項目処理完了
                ' その他画面
                text = "[項目名]を[処理]しました。"
                keys = {KEY項目名,
                        KEY処理名}
                show = MessageShowKind.BOX_OK

            ' A simple single-key OK message with no descriptive comment line.
            Case MessageID.OTHERINF項目誤入力
                text = "[項目名]を正しく入力してください。"
                keys = {KEY項目名}
                show = MessageShowKind.BOX_OK
                sinflg = True

            Case MessageID.OTHERQUS該当項目処理確認
                ' [処理] appears twice in the text and once in keys.
                text = "該当する[項目名]を[処理]します。↓[処理]して宜しいですか？"
                keys = {KEY項目名,
                        KEY処理名}
                show = MessageShowKind.BOX_YESNO_Y
                sinflg = True

            Case MessageID.OTHERINFシステム終了
                ' その他画面
                text = "[システム]を終了します。"
                keys = {"[システム]"}
                show = MessageShowKind.BOX_OK
                sinflg = True

            Case MessageID.OTHERQUSシステム終了確認
                ' その他画面
                text = "[OPT][システム]を終了しますか？"
                ' keys lists [システム] before [OPT], the reverse of their order in the text.
                keys = {"[システム]",
                        "[OPT]"}
                show = MessageShowKind.BOX_YESNO_N
                sinflg = True

            Case MessageID.OTHERINFエラー発生
                ' その他画面
                text = "エラーが発生しました。"
                show = MessageShowKind.BOX_OK
                sinflg = True

            Case MessageID.OTHERQUS交付機テスト予告
                ' その他画面
                text = "交付機へのテスト出力を行います。"
                ' A yes/no box with no keys or icon.
                show = MessageShowKind.BOX_YESNO_Y
                sinflg = True

            Case MessageID.OTHERINF交付機テスト初期化確認
                ' その他画面
                text = "↓投票用紙が正常に交付されましたら、投票用紙を抜き取り" &
                        "↓リモコンのカウンターのクリアを必ず行ってください。"
                show = MessageShowKind.BOX_OK
                sinflg = True

            Case MessageID.OTHERINFパスワード不一致
                ' その他画面
                text = "入力されたパスワードが間違っています。" &
                        "↓正しいパスワードを入力してください。"
                show = MessageShowKind.BOX_OK
                sinflg = True

            Case MessageID.OTHERINF子機起動中
                ' その他画面
                text = "子機のアプリケーションが起動中です。" &
                        "↓子機のアプリケーションを先に終了してください。"
                show = MessageShowKind.BOX_OK
                sinflg = True

            Case MessageID.OTHERINF親機不通
                ' その他画面
                text = "親機のアプリケーションが起動していないか、親機が見つかりません。" &
                        "↓接続を確認して、親機のアプリケーションを先に起動してください。"
                show = MessageShowKind.BOX_OK
                sinflg = True

            ' Built from KEY処理名's sibling KEY項目名 by concatenation. The DATAINF Cases after it
            ' write their bracketed tokens literally.
            Case MessageID.DATAINF項目情報取得エラー
                'インフォメーション データ通信中 取得エラー
                text = KEY項目名 & "の取得中にエラーが発生しました。"
                keys = {KEY項目名}
                show = MessageShowKind.BOX_OK
                icontype = MessageIconKind.SYS_WARNING
                sinflg = True

            Case MessageID.DATAINF項目更新失敗
                'インフォメーション データ通信中 処理エラー
                text = "[項目名]を更新できませんでした。"
                keys = {KEY項目名}
                show = MessageShowKind.BOX_OK
                icontype = MessageIconKind.SYS_WARNING
                sinflg = True

            Case MessageID.DATAINF該当項目更新なし
                'インフォメーション データ通信中 更新エラー
                text = "該当する[項目名]が変更されている可能性があります。"
                keys = {KEY項目名}
                show = MessageShowKind.BOX_OK
                icontype = MessageIconKind.SYS_WARNING
                sinflg = True

            Case MessageID.DATAINF更新失敗
                ' インフォメーション データ通信中 更新エラー
                text = "更新できませんでした。"
                show = MessageShowKind.BOX_OK
                ' The only DATAINF failure Case here that uses SYS_INFORMATION. The others around
                ' it use SYS_WARNING.
                icontype = MessageIconKind.SYS_INFORMATION
                sinflg = True

            Case MessageID.DATAINF項目処理中エラー
                ' インフォメーション データ通信中 更新エラー
                text = "[項目名]の処理中にエラーが発生しました。"
                keys = {KEY項目名}
                show = MessageShowKind.BOX_OK
                icontype = MessageIconKind.SYS_WARNING
                sinflg = True

            Case MessageID.DATAINF対応情報更新なし
                ' インフォメーション データ通信中 更新エラー
                text = "対応する情報が変更されている可能性があります。"
                show = MessageShowKind.BOX_OK
                icontype = MessageIconKind.SYS_WARNING
                sinflg = True

            Case MessageID.DATAINF項目処理済み
                ' インフォメーション データ通信中 更新エラー
                text = "[項目名]が既に[処理]されている可能性があります。"
                keys = {KEY項目名,
                        KEY処理名}
                show = MessageShowKind.BOX_OK
                icontype = MessageIconKind.SYS_WARNING
                sinflg = True

            Case MessageID.DATAINF項目処理失敗
                ' インフォメーション データ通信中 更新エラー
                text = "[項目名]を[処理]できませんでした。"
                keys = {KEY項目名,
                        KEY処理名}
                show = MessageShowKind.BOX_OK
                icontype = MessageIconKind.SYS_WARNING
                sinflg = True

            Case MessageID.DATAINF処理中エラー
                'インフォメーション データ通信中 処理エラー
                text = "処理中にエラーが発生しました。"
                show = MessageShowKind.BOX_OK
                icontype = MessageIconKind.SYS_WARNING
                sinflg = True

            Case MessageID.DATAINF項目処理名エラー
                'インフォメーション データ通信中 処理エラー
                text = "[項目名]の[処理]でエラーが発生しました。"
                keys = {KEY項目名,
                        KEY処理名}
                show = MessageShowKind.BOX_OK
                icontype = MessageIconKind.SYS_WARNING
                sinflg = True

            Case MessageID.DATAINF処理名エラー
                'インフォメーション データ通信中 処理エラー
                text = "[処理]中にエラーが発生しました。"
                keys = {KEY処理名}
                show = MessageShowKind.BOX_OK
                icontype = MessageIconKind.SYS_WARNING
                sinflg = True

            Case MessageID.DATAINF項目処理名中エラー
                'インフォメーション データ通信中 処理エラー
                text = "[項目名]の[処理]中にエラーが発生しました。"
                keys = {KEY項目名,
                        KEY処理名}
                show = MessageShowKind.BOX_OK
                icontype = MessageIconKind.SYS_WARNING
                sinflg = True

            Case MessageID.DATAINF項目変更済
                ' インフォメーション データ通信中 更新エラー
                text = "既に[項目名]が変更されています。"
                keys = {KEY項目名}
                show = MessageShowKind.BOX_OK
                ' No icon is set here, unlike the SYS_WARNING DATAINF Cases above.
                sinflg = True

            Case MessageID.DATAQUSDB片肺処理確認
                ' データ通信中クエスチョン 処理実行時に確認
                text = "[DB1]データベースで問題が発生しています。" &
                        "[DB2]データベースのみで処理を行いますか？"
                keys = {"[DB1]",
                        "[DB2]"}
                show = MessageShowKind.BOX_YESNO_N
                ' SYS_QUESTION with BOX_YESNO_N. [DB1] and [DB2] are literal keys in text order.
                icontype = MessageIconKind.SYS_QUESTION
                sinflg = True

            Case MessageID.DATAINF接続OBJなし
                'データ通信中 接続エラー
                text = "データベース接続用クラスが準備されていません。"
                show = MessageShowKind.BOX_OK
                ' SYS_ERROR, as for DATAINF接続なし below.
                icontype = MessageIconKind.SYS_ERROR
                sinflg = True

            Case MessageID.DATAINF接続なし
                'データ通信中 接続エラー
                text = "データベース接続が行われていません。"
                show = MessageShowKind.BOX_OK
                icontype = MessageIconKind.SYS_ERROR
                sinflg = True

            Case MessageID.DATAINFテスト用
                ' データ通信中 テストデータモード確認
                text = "このデータはテスト用のデータになります。"
                show = MessageShowKind.BOX_OK
                sinflg = True

            Case MessageID.DATAQUS修復確認
                ' データ通信中 処理実行時に確認
                text = "データベースを修復しますか？"
                show = MessageShowKind.BOX_YESNO_N
                sinflg = True

            Case MessageID.DATAINF端末設定取得失敗
                ' インフォメーション データ通信中 更新エラー
                text = "端末設定の取得に失敗しました。"
                show = MessageShowKind.BOX_OK
                sinflg = True

            Case MessageID.DATAINFDB起動確認
                ' インフォメーション データ通信中 更新エラー
                text = "データベースに接続できませんでした。" &
                "↓接続設定内容およびデータベースの起動状態を確認してください。"
                show = MessageShowKind.BOX_OK
                sinflg = True

            Case MessageID.DATAINF最適化失敗
                ' 接続成功しない
                text = "データベースの最適化に失敗しました。" &
                "↓他の端末がデータベースに接続中です。"
                show = MessageShowKind.BOX_OK
                sinflg = True

            Case MessageID.DATAQUS異動事由追加確認
                ' クエスチョン その他画面
                text = "異動事由マスタに「[異動事由]」を登録し、表示優先順位を更新します。" &
                    "↓実行してよろしいですか？"
                ' A literal key inside 「」 within a two-line yes/no question.
                keys = {"[異動事由]"}
                show = MessageShowKind.BOX_YESNO_N
                sinflg = True

            ' Stored definitions supply the text, keys, fixed keys, name, show kind, explanation,
            ' level, edit flags and alert flag. Icon, llFlag, okfocas, style and title are not
            ' read here. These IDs therefore always keep NONE, False, True, False and an empty
            ' title.
            Case Else
                ' Every stored value is fetched by a separate get call with the same wID. For
                ' example, an ID with no Case whose stored fixed keys include KEYFIX新住所地 gets its
                ' text here, then has that key replaced below.
                text = getDefaultText(wID)
                ' Fixed keys from storage go through the same substitution below. Of the values
                ' shown, this is the only path by which KEYFIX新住所地 can reach it.
                fixs = getReplaceFixKey(wID)
                keys = getReplaceKey(wID)
                name = getName(wID)
                show = getDefaultShowKind(wID)
                explain = getExplanation(wID)
                ' The stored level replaces EDIT_LOCK_LEVEL, so a stored ID's level is whatever
                ' getEditableLevel returns.
                level = getEditableLevel(wID)
                editShowKind = getEditShowKind(wID)
                editText = getEditText(wID)
                editIcon = getEditIcon(wID)
                editbox = getEditBox(wID)
                sinflg = getIsAlert(wID)
        End Select

        '固定キーの差し替え
        If Not fixs Is Nothing AndAlso fixs.Any Then
            ' Fixed keys are resolved here, once, before construction. Only "県" and KEYFIX新住所地 are
            ' acted on, and any other entry is ignored. A Nothing or empty fixs skips the loop and
            ' leaves the text as written.
            For fi As Integer = 0 To fixs.Length - 1
                ' String.Replace changes every 県 in the text, not just one marker, so any other 県
                ' in the message would change too. PERSONINF書類呈示引続居住証明 gets two substitutions this
                ' way. Equals on a Nothing element throws NullReferenceException.
                If fixs(fi).Equals("県") Then
                    ' If mVALUEFIX県 is Nothing, String.Replace removes each 県 instead of throwing.
                    text = text.Replace("県", mVALUEFIX県)
                End If
                ' Both checks run for each entry. A duplicate entry repeats the Replace. If the
                ' configured value itself contains the key, each repeat replaces it again.
                If fixs(fi).Equals(KEYFIX新住所地) Then
                    ' mVALUEFIX新住所地 is read at call time, so the substitution reflects that
                    ' field's value whenever BuildDefault runs.
                    text = text.Replace(KEYFIX新住所地, mVALUEFIX新住所地)
                End If

            Next
            ' The returned MessageValue carries no fixed keys. They survive only as
            ' already-substituted text.
            fixs = Nothing
        End If

        ' The two literal True arguments are the same for every ID and cannot be supplied by
        ' stored definitions.
        Dim val As New MessageValue(wID, MessageTypeCustomKind.GENERAL, name, text, show, explain, level, editShowKind, editText, editIcon, True, True, editbox, sinflg, llFlag, okfocas, style, icontype)

        ' A Nothing or empty keys array skips SetReplaceKeys. Messages without placeholders keep
        ' whatever replace keys the constructor set.
        If Not keys Is Nothing AndAlso keys.Any Then
            ' The keys passed here are untouched by the fixed-key substitution above; only text
            ' was changed.
            val.SetReplaceKeys(keys)
        End If

        ' Assigned after construction because the constructor takes no title. An empty newname
        ' gives an empty BoxTitle.
        val.BoxTitle = newname

        ' A new MessageValue is built on every call; nothing in this method caches it.
        Return val
    End Function
End Class
End Namespace
