' Imports voting records into 投票情報 from a bulk-loaded work table (_di_投票情報), supplying the SQL and
' per-row checks that the base class runs. Rows flagged latest and not deleted are matched to
' 選挙人台帳 by election date, 投票区コード and the numeric book, page and line numbers. The required check
' counts rows with no such match, and the duplicate check finds repeats of the five key columns.
' The logical check returns only the matched rows that have errors, and HasLogicalError then marks
' each bad column. Registration truncates 投票情報 and refills it from the same matched select, so
' both steps share its joins and derived columns.
Namespace Mirenia
Public Class C連携ツールデータt投票
    Inherits C連携ツールデータbase

    Public Const DestTable As String = "投票情報"

    Private Const mLogicalOK As String = "1"
    Private Const mLogicalNG As String = "0"

    Private Const c性別_ng As String = "99"
    Private Const cMaster_ng As String = "-1"

    Private Const cDefaultDateD As String = "1800/01/01"
    ''' <summary>
    ''' Sentinel for a date that failed conversion. The SQL filter in sql_論理チェック and the comparisons
    ''' in HasLogicalError both test against this exact value, so the two must stay in agreement.
    ''' </summary>
    Private Const cInvalidDateD As String = "1800/01/02"

    ''' <summary>
    ''' Each member's ordinal is used as an index into the per-column error array, and ItemNames
    ''' returns the names in this order. Reordering the members therefore shifts both together.
    ''' </summary>
    Private Enum eCols
        市区町村コード
        選挙区コード
        投票区コード
        簿冊番号
        名簿頁番号
        名簿行番号
        選挙期日
        選挙投票コード
        最新フラグ
        指定都市_行政区等コード
        資格照合コード
        投票状態
        投票所コード
        不在者投票_請求日
        不在者投票_請求方法
        不在者投票_交付日
        不在者投票_返還の有無
        不在者投票_受理日
        期日前投票_投票日
        削除フラグ
        操作者ID
        操作年月日
        操作時刻
    End Enum
    ''' <summary>
    ''' These names become SQL column aliases through ToString and are read back from the data
    ''' reader by the same ToString. Renaming a member keeps SQL and reader in step, but any literal
    ''' column name elsewhere would not follow.
    ''' </summary>
    Private Enum eLCols
        宛名番号_n
        簿冊番号_n
        名簿頁番号_n
        名簿行番号_n
        選挙期日_d

        投票状態_m
        不在者投票_請求方法_m
        投票所コード_交付_m
        投票所コード_受理_m
        投票所コード_期日前_m

        不在者投票_請求日_ok
        不在者投票_交付日_ok
        不在者投票_受理日_ok
        期日前投票_投票日_ok
    End Enum
    Private Enum eLens
        名簿番号_l = 15
        名簿番号_f = 40
        氏名_l = 80
        氏名_f = 80
        氏名_振り仮名_l = 80
        氏名_振り仮名_f = 80
    End Enum

    ''' <summary>
    ''' The numeric values are formatted as two-digit text, for example 交付 gives "01" and 期日前投票
    ''' gives "05", and compared with the text 投票状態 column.
    ''' </summary>
    Private Enum eVotingStatus
        交付 = 1
        受理 = 2
        返票 = 3
        拒否 = 4
        期日前投票 = 5
        当日投票 = 6
        選挙権なし = 7
    End Enum
    ''' <summary>
    ''' Only sets the work table, format file, data name and duplicate-key description that the base
    ''' class uses. The bulk path and database object are passed straight to MyBase.
    ''' </summary>
    Public Sub New(ByRef objAdoDB As CDB, ByVal pBulkPath As String)
        MyBase.New(objAdoDB, pBulkPath)
        msテーブルwork = "_di_投票情報"
        mBulkFmtFile = "fmtTohyo.xml"
        mDataName = DestTable
        mDupCheckColumn = "投票区コード、簿冊番号、名簿頁番号、名簿行番号、選挙投票コード"
        Debug.WriteLine("C連携ツールデータt投票 New " & Now.ToString)
    End Sub

    Friend Overrides Function ItemNames() As String()
        Return [Enum].GetNames(GetType(eCols))
    End Function

    ''' <summary>
    ''' Marks a data-length error on pCol, and also on pCol2 when it is given, whenever the aliased
    ''' flag column is anything other than "1". That includes NULL, which NullToSpaceS turns into
    ''' another value.
    ''' </summary>
    Private Sub chkLogicalError(pCol As eCols,
                                pLCol As eLCols,
                                objDR As System.Data.Common.DbDataReader,
                                str項目別エラー() As st取込エラー,
                                ByRef pHasErr As Boolean,
                                Optional pCol2 As eCols = -1)
        If CDB.NullToSpaceS(objDR.Item(pLCol.ToString)) <> mLogicalOK Then
            str項目別エラー(pCol).blnデータ長オーバー = True
            If pCol2 <> -1 Then
                str項目別エラー(pCol2).blnデータ長オーバー = True
            End If
            pHasErr = True
        End If
    End Sub
    ''' <summary>
    ''' Flags the code as unregistered when the aliased column equals pNgValue. With the default
    ''' empty string, a NULL value matches, because NullToSpaceS maps it before the comparison.
    ''' </summary>
    Private Sub chkLogicalErrorMaster(pCol As eCols,
                                      pLCol As eLCols,
                                      objDR As System.Data.Common.DbDataReader,
                                      str項目別エラー() As st取込エラー,
                                      ByRef pHasErr As Boolean,
                                      Optional pNgValue As String = "")
        If CDB.NullToSpaceS(objDR.Item(pLCol.ToString)) = pNgValue Then
            str項目別エラー(pCol).bln項目コード未登録 = True
            pHasErr = True
        End If
    End Sub
    ''' <summary>
    ''' Flags the code as unregistered only when the aliased column is database NULL, which is what
    ''' a failed LEFT JOIN to 汎用マスタ produces.
    ''' </summary>
    Private Sub chkLogicalErrorFlag(pCol As eCols,
                                      pLCol As eLCols,
                                      objDR As System.Data.Common.DbDataReader,
                                      str項目別エラー() As st取込エラー,
                                      ByRef pHasErr As Boolean,
                                      Optional pNgValue As String = "")
        If CDB.IsNull(objDR.Item(pLCol.ToString)) Then
            str項目別エラー(pCol).bln項目コード未登録 = True
            pHasErr = True
        End If
    End Sub
    ''' <summary>
    ''' 内容チェック「日付形式」などのエラーがあればTrueを返す
    ''' </summary>
    Friend Overrides Function HasLogicalError(ByRef objDR As System.Data.Common.DbDataReader,
                                              str項目別エラー() As st取込エラー) As Boolean
        ' Every check runs even after an earlier one fails, so all bad columns in the row are
        ' marked, not just the first.
        Dim blnRet = False
        ' A date column only equals the sentinel when its state matched and the value was
        ' unusable. A NULL from a non-matching 投票状態 passes, assuming NullAsDate does not map NULL
        ' onto the sentinel.
        If CDB.NullAsDate(objDR.Item(eLCols.不在者投票_請求日_ok.ToString)) = CDate(cInvalidDateD) Then
            str項目別エラー(eCols.不在者投票_請求日).bln日付形式不一致 = True
            blnRet = True
        End If

        If CDB.NullAsDate(objDR.Item(eLCols.不在者投票_交付日_ok.ToString)) = CDate(cInvalidDateD) Then
            str項目別エラー(eCols.不在者投票_交付日).bln日付形式不一致 = True
            blnRet = True
        End If
        If CDB.NullAsDate(objDR.Item(eLCols.不在者投票_受理日_ok.ToString)) = CDate(cInvalidDateD) Then
            str項目別エラー(eCols.不在者投票_受理日).bln日付形式不一致 = True
            blnRet = True
        End If

        If CDB.NullAsDate(objDR.Item(eLCols.期日前投票_投票日_ok.ToString)) = CDate(cInvalidDateD) Then
            str項目別エラー(eCols.期日前投票_投票日).bln日付形式不一致 = True
            blnRet = True
        End If
        ' NULL here means no DICR7 master row matched the request-method value, including an empty
        ' or NULL input that was compared as ''.
        If CDB.IsNull(objDR.Item(eLCols.不在者投票_請求方法_m.ToString)) Then
            str項目別エラー(eCols.不在者投票_請求方法).bln項目コード未登録 = True
            blnRet = True
        End If
        ' Likewise NULL when no DIC12 master row matched the 投票状態 code.
        chkLogicalErrorFlag(eCols.投票状態, eLCols.投票状態_m, objDR, str項目別エラー, blnRet)


        Return blnRet
    End Function

    ''' <summary>
    ''' The eLens value is formatted as a plain integer, so 名簿番号_l yields SUBSTRING(ISNULL(col, ''),
    ''' 1, 15). NULL becomes an empty string before truncation.
    ''' </summary>
    Private Function sqlValueAnyString(pColumnName As eCols, pLen As eLens) As String
        Dim sqlBase As String = "SUBSTRING(ISNULL(@Column, ''), 1, @len)"
        Return sqlBase.Replace("@Column", pColumnName.ToString).Replace("@len", pLen.ToString("d"))
    End Function

    ''' <summary>
    ''' Both NULL and '' become '0', so downstream numeric conversions never see an empty value.
    ''' </summary>
    Private Function sqlNullSpaceAsZero(pColumnName As String) As String
        Dim sqlBase As String = "ISNULL(NULLIF(@Column, ''), '0')"
        Return sqlBase.Replace("@Column", pColumnName)
    End Function
    ''' <summary>
    ''' Empty or NULL gives -1, text that TRY_CONVERT cannot read gives -2, and anything else gives
    ''' the converted number. For example, 'abc' as int yields -2.
    ''' </summary>
    Private Function sqlLogicalNumeric_(pColumnName As String, pColumnAlias As String, pType As eTypeNumeric) As String
        Dim sqlBase As String = "CASE WHEN ISNULL(@Column, '') = '' THEN -1 ELSE ISNULL(TRY_CONVERT(@type, @Column), -2) END @Alias"
        Return sqlBase.Replace("@Column", pColumnName).Replace("@type", pType.ToString).Replace("@Alias", pColumnAlias)
    End Function
    ''' <summary>
    ''' The ok and ng constants are inserted without quotes, so the alias holds 1 or 0. NULL counts
    ''' as length 0 and so passes.
    ''' </summary>
    Private Function sqlLogicalAnyString(pColumnName As String, pColumnAlias As eLCols, pMAxLen As Integer) As String
        Dim sqlBase As String = "CASE WHEN LEN(ISNULL(@Column, '')) <= @MaxLen THEN @ok ELSE @ng END @Alias"
        Return sqlBase.Replace("@Column", pColumnName).Replace("@MaxLen", pMAxLen.ToString).Replace("@Alias", pColumnAlias.ToString).Replace("@ok", mLogicalOK).Replace("@ng", mLogicalNG)
    End Function
    ''' <summary>
    ''' Only empty input or exactly seven digits passes. For example, '123-4567' fails because the
    ''' pattern allows no hyphen.
    ''' </summary>
    Private Function sqlLogicalPostalCode(pColumnName As String, pColumnAlias As eLCols) As String
        Dim sqlBase As String = "CASE WHEN ISNULL(@Column, '') = '' OR @Column LIKE '[0-9][0-9][0-9][0-9][0-9][0-9][0-9]' THEN @ok ELSE @ng END @Alias"
        Return sqlBase.Replace("@Column", pColumnName).Replace("@Alias", pColumnAlias.ToString).Replace("@ok", mLogicalOK).Replace("@ng", mLogicalNG)
    End Function
    ''' <summary>
    ''' Keeps the column only when 投票状態 equals the two-digit code for pVS. Otherwise it yields NULL,
    ''' so a date or place belonging to another state is dropped rather than reported.
    ''' </summary>
    Private Function sqlLogicalVoteState(pColumnName As String, pColumnAlias As eLCols, pVS As eVotingStatus) As String
        Dim sb As New System.Text.StringBuilder
        Dim strVS As String = CInt(pVS).ToString("d2")

        Dim sqlBase As String = "CASE WHEN 投票状態 = '@VS' THEN @Column ELSE NULL END @Alias"
        Return sqlBase.Replace("@VS", strVS).Replace("@Column", pColumnName).Replace("@Alias", pColumnAlias.ToString)
    End Function
    '==============
    Private Function sqlLogicalDateVoteState(pColumnName As String, pColumnAlias As eLCols, pVS As eVotingStatus) As String
        Dim sqlDate As String = sqlLogicalDate(pColumnName, True, False, "", cMaster_ng, "-2")
        Dim sb As New System.Text.StringBuilder
        Dim strVS As String = CInt(pVS).ToString("d2")

        Return sqlLogicalVoteState(sqlDate, pColumnAlias, pVS)
    End Function

    ''' <summary>
    ''' SQL必須チェック
    ''' </summary>
    Protected Overrides Function sqlChk必須() As String
        Dim sb As New System.Text.StringBuilder
        ' Counts work rows that would be lost by the inner join in sql_論理チェック_selectdata.
        sb.Append("WITH cte AS(")
        sb.Append("SELECT")
        sb.Append(" * ")
        sb.Append(" FROM @di投票情報 t".Replace("@di投票情報", msテーブルwork))
        sb.Append(" WHERE t.最新フラグ = '1' AND ISNULL(t.削除フラグ, '') IN ('', '0')")
        sb.Append(" AND NOT EXISTS (")
        sb.Append(" SELECT 1 FROM")
        sb.Append(" @選挙人台帳 s".Replace("@選挙人台帳", "選挙人台帳"))
        ' TRY_CONVERT returns NULL for an unparsable date, which never equals 執行日, so such rows
        ' are counted as unmatched.
        sb.Append(" WHERE TRY_CONVERT(DATETIME, t.選挙期日)  = s.執行日")
        sb.Append(" AND t.投票区コード = s.投票区コード")
        sb.Append(" AND " & sqlLogicalNumeric("t.簿冊番号", "", eTypeNumeric.int) & " = s.簿冊番号")
        sb.Append(" AND " & sqlLogicalNumeric("t.名簿頁番号", "", eTypeNumeric.int) & " = s.頁番号")
        sb.Append(" AND " & sqlLogicalNumeric("t.名簿行番号", "", eTypeNumeric.int) & " = s.行番号")
        sb.Append(")")
        sb.Append(")")

        sb.Append("SELECT COUNT(*) cnt FROM cte")
        Return sb.ToString
    End Function
    ''' <summary>
    ''' 重複キーチェックの実行SQLを返す
    ''' </summary>
    Protected Overrides Function sqlChk重複() As System.Collections.Generic.List(Of String)
        Dim list As New List(Of String)
        Dim sqlCols As String = "投票区コード, 簿冊番号, 名簿頁番号, 名簿行番号, 選挙投票コード"
        Dim sb As New System.Text.StringBuilder
        ' Returns one row per duplicated key group, for example a key appearing three times gives
        ' cnt 3. An empty result means no duplicates.
        sb.Append("SELECT " & sqlCols & ", COUNT(*) cnt FROM @di投票情報".Replace("@di投票情報", msテーブルwork))
        sb.Append(" WHERE 最新フラグ = '1' AND ISNULL(削除フラグ, '') IN ('', '0')")
        sb.Append(" GROUP BY " & sqlCols)
        sb.Append(" HAVING COUNT(*) >= 2")
        list.Add(sb.ToString)
        Return list
    End Function


    Private Function sql_論理チェック_selectdata() As String
        Dim sb As New System.Text.StringBuilder
        sb.Append("SELECT")
        sb.Append(" t.rowNum")

        sb.Append(", s.個人番号")
        sb.Append(", s.名簿区分")
        sb.Append(", t.市区町村コード")
        sb.Append(", t.選挙区コード")
        sb.Append(", t.投票区コード")
        sb.Append(", s.投票区コード 投票区コード_m")
        sb.Append(", eid.ID")
        sb.Append(", t.簿冊番号")
        sb.Append(", t.名簿頁番号")
        sb.Append(", t.名簿行番号")
        sb.Append(", t.選挙期日")
        sb.Append(", s.執行日")
        sb.Append(", t.選挙投票コード")
        sb.Append(", t.指定都市_行政区等コード") '指定都市_行政区等コード
        sb.Append(", t.資格照合コード") '資格照合コード

        sb.Append(", t.投票状態") '投票状態
        sb.Append(", h12.CodeS " & eLCols.投票状態_m.ToString) 'メタ 投票状態_m
        sb.Append(", t.投票所コード") '投票所コード
        sb.Append(", t.不在者投票_請求日") '不在者投票_請求日

        ' Both the request date and the delivery date are gated on 交付, so a request date on a row
        ' in any other state is set to NULL.
        sb.Append(", " & sqlLogicalDateVoteState("t.不在者投票_請求日", eLCols.不在者投票_請求日_ok, eVotingStatus.交付))
        sb.Append(", t.不在者投票_請求方法") '不在者投票_請求方法
        sb.Append(", hR7.CodeS " & eLCols.不在者投票_請求方法_m.ToString) 'メタ 不在者投票_請求方法_m
        sb.Append(", t.不在者投票_交付日")
        sb.Append(", " & sqlLogicalDateVoteState("t.不在者投票_交付日", eLCols.不在者投票_交付日_ok, eVotingStatus.交付))
        sb.Append(", " & sqlLogicalVoteState("t.投票所コード", eLCols.投票所コード_交付_m, eVotingStatus.交付))
        sb.Append(", t.不在者投票_返還の有無")
        sb.Append(", t.不在者投票_受理日")
        sb.Append(", " & sqlLogicalDateVoteState("t.不在者投票_受理日", eLCols.不在者投票_受理日_ok, eVotingStatus.受理))
        sb.Append(", " & sqlLogicalVoteState("t.投票所コード", eLCols.投票所コード_受理_m, eVotingStatus.受理))
        sb.Append(", t.期日前投票_投票日")
        sb.Append(", " & sqlLogicalDateVoteState("t.期日前投票_投票日", eLCols.期日前投票_投票日_ok, eVotingStatus.期日前投票))
        sb.Append(", " & sqlLogicalVoteState("t.投票所コード", eLCols.投票所コード_期日前_m, eVotingStatus.期日前投票))
        sb.Append(", t.最新フラグ")
        sb.Append(", t.削除フラグ")
        sb.Append(", t.操作者ID")
        sb.Append(", t.操作年月日")
        sb.Append(", t.操作時刻")

        sb.Append(" FROM @di投票情報 t".Replace("@di投票情報", msテーブルwork))
        sb.Append(" INNER JOIN @選挙人台帳 s".Replace("@選挙人台帳", "選挙人台帳"))
        ' The inner join keeps only rows found in 選挙人台帳. Registration reuses this select, so
        ' unmatched rows are never inserted.
        sb.Append(" ON TRY_CONVERT(DATETIME, t.選挙期日)  = s.執行日")
        sb.Append(" AND t.投票区コード = s.投票区コード")
        sb.Append(" AND TRY_CONVERT(int, t.簿冊番号) = s.簿冊番号")
        sb.Append(" AND TRY_CONVERT(int, t.名簿頁番号) = s.頁番号")
        sb.Append(" AND TRY_CONVERT(int, t.名簿行番号) = s.行番号")
        ' A LEFT JOIN, so a missing conversion row leaves ID NULL instead of dropping the record.
        sb.Append(" LEFT JOIN @選挙ID変換 eid".Replace("@選挙ID変換", "_di_選挙ID変換"))
        sb.Append(" ON eid.選挙投票コード = t.選挙投票コード")
        sb.Append(" AND eid.投票日 = t.選挙期日")

        ' ISNULL lets a NULL status compare as ''. A value with no DIC12 row leaves CodeS NULL,
        ' which both the logical check and HasLogicalError treat as unregistered.
        sb.Append(" LEFT JOIN 汎用マスタ h12 on h12.DataS = ISNULL(t.投票状態, '') AND h12.ID = 'DIC12'")
        sb.Append(" LEFT JOIN 汎用マスタ hR7 on hR7.DataS = ISNULL(t.不在者投票_請求方法, '') AND hR7.ID = 'DICR7'")

        sb.Append(" WHERE t.最新フラグ = '1' AND ISNULL(t.削除フラグ, '') IN ('', '0')")
        Return sb.ToString
    End Function
    Protected Overrides Function sql_論理チェック() As String
        Dim sqlSelect As String = sql_論理チェック_selectdata()

        Dim sb As New System.Text.StringBuilder
        sb.Append("WITH cte AS(")
        sb.Append(sqlSelect)
        sb.Append(")")

        'return an empty table if no record as logical errors.
        sb.Append("select * from cte ")
        ' Starting with an always-false condition lets every real condition be appended with " or
        ' ". With no errors, the query returns an empty table.
        sb.Append(" where 1=2") '最初の条件は常にFalse
        sb.Append(" or " & eLCols.投票状態_m.ToString & " IS NULL")
        sb.Append(" or " & eLCols.不在者投票_請求方法_m.ToString & " IS NULL")

        ' CONVERT(DATE, '1800/01/02') is compared against the gated date aliases. A NULL alias
        ' never equals it, so only a state-matched bad date is returned.
        Dim invDate As String = "CONVERT(DATE, '@date')".Replace("@date", cInvalidDateD)
        sb.Append(" or " & eLCols.不在者投票_請求日_ok.ToString & " = " & invDate)
        sb.Append(" or " & eLCols.不在者投票_交付日_ok.ToString & " = " & invDate)
        sb.Append(" or " & eLCols.不在者投票_受理日_ok.ToString & " = " & invDate)
        sb.Append(" or " & eLCols.期日前投票_投票日_ok.ToString & " = " & invDate)

        sb.Append(" ORDER BY RowNum")
        Return sb.ToString
    End Function


    Protected Overrides Function sql_登録() As List(Of String)
        Dim list As New List(Of String)
        Dim sb As New System.Text.StringBuilder
        ' The destination is emptied before the insert, so the result holds only this import's
        ' rows. If the insert fails after the truncate, the table is left empty.
        list.Add("TRUNCATE TABLE @投票情報;".Replace("@投票情報", DestTable))
        list.Add(sql_insert_tohyo())
        Return list
    End Function

    Private Function sql_insert_tohyo() As String
        Dim sb As New System.Text.StringBuilder
        ' Reusing the logical-check select means the insert inherits its joins, the latest and
        ' not-deleted filter, and the master lookups.
        sb.Append("WITH cte AS(")
        sb.Append(sql_論理チェック_selectdata())
        sb.Append(")")
        sb.Append("INSERT INTO @投票情報(".Replace("@投票情報", DestTable))
        sb.Append("  個人番号")
        sb.Append(", 名簿区分")
        sb.Append(", 執行日")
        sb.Append(", 選挙ID")
        sb.Append(", 処理ID")
        sb.Append(", 受付区分")
        sb.Append(", 投票状態")
        sb.Append(", 投票日")
        sb.Append(", 投票場所")

        sb.Append(", 不在請求日")
        sb.Append(", 不在交付日")
        sb.Append(", 不在交付場所")
        sb.Append(", 不在受理日")
        sb.Append(", 不在受理場所")
        sb.Append(", UpdateTime")
        sb.Append(", UpdateUser")
        sb.Append(")")
        sb.Append(" SELECT")
        sb.Append("  個人番号")
        sb.Append(", 名簿区分")
        sb.Append(", 執行日")
        sb.Append(", ID")
        sb.Append(", 0 処理ID")
        ' An unmatched master code becomes '' here instead of NULL, although such rows were
        ' already reported by the logical check.
        sb.Append(", ISNULL(" & eLCols.不在者投票_請求方法_m.ToString & ", '') 請求方法_受付区分")
        sb.Append(", ISNULL(" & eLCols.投票状態_m.ToString & ", '')  投票状態")
        ' 投票日 takes the early-voting date, which is NULL unless 投票状態 is "05". The matching 投票場所
        ' below uses the same gate.
        sb.Append(", " & eLCols.期日前投票_投票日_ok.ToString)
        sb.Append(", " & sqlLogicalVoteState("投票所コード", eLCols.投票所コード_期日前_m, eVotingStatus.期日前投票))

        sb.Append(", " & eLCols.不在者投票_請求日_ok.ToString)
        sb.Append(", " & eLCols.不在者投票_交付日_ok.ToString)
        ' Delivery place and acceptance place come from the same 投票所コード, split by state: "01"
        ' fills 不在交付場所 and "02" fills 不在受理場所.
        sb.Append(", " & sqlLogicalVoteState("投票所コード", eLCols.投票所コード_交付_m, eVotingStatus.交付))
        sb.Append(", " & eLCols.不在者投票_受理日_ok.ToString)
        sb.Append(", " & sqlLogicalVoteState("投票所コード", eLCols.投票所コード_受理_m, eVotingStatus.受理))

        sb.Append(", getdate() UpdateTime")
        sb.Append(", '634' UpdateUser")
        sb.Append(" FROM cte s")

        Return sb.ToString
    End Function

End Class
End Namespace
