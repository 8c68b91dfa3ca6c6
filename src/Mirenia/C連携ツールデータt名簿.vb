' Validates an electoral roll data set that has been bulk-loaded into a work table, and loads it
' into three destination tables. The class overrides members of C連携ツールデータbase to supply SQL text:
' a count of rows with unusable required keys, duplicate-key queries, a logical-check query, and
' the statements that rebuild the destination tables. The logical check and the ledger insert
' share one SELECT. That SELECT turns raw text into numeric, flag and master-lookup columns named
' after eLCols, so each rule is computed once in SQL. HasLogicalError then reads a row returned by
' the check query and turns those computed columns into per-item error flags, indexed by eCols.
' Every query keeps only latest, non-deleted work rows, so the checks and the loads cover the same
' records.
Imports System.Text
Imports System.Data.SqlClient
Imports System.Data.Common
Imports System.Security.AccessControl
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports System.Drawing.Text
Imports System.ComponentModel


Namespace Mirenia
''' <summary>
''' Holds no per-row state; every override builds its SQL from the inherited work-table name set in
''' the constructor and from the constants below.
''' </summary>
Public Class C連携ツールデータt名簿
    Inherits C連携ツールデータbase

    ''' <summary>
    ''' Destination tables that sql_登録 empties and refills: the ledger, its change history and its
    ''' supplementary information.
    ''' </summary>
    Public Const DestTable As String = "選挙人台帳"
    Public Const DestTableI As String = "選挙人異動情報"
    Public Const DestTableF As String = "選挙人台帳付帯情報"


    ''' <summary>
    ''' Flag values that the string and postal-code checks write into the _ok columns;
    ''' HasLogicalError treats any value other than mLogicalOK as an error.
    ''' </summary>
    Private Const mLogicalOK As String = "1"
    Private Const mLogicalNG As String = "0"


    ''' <summary>各種マスターで不正データとする値。他の変な値は形式などではねる</summary>
    Private Const c性別_ng As String = "99"
    ''' <summary>
    ''' Marker for an empty value in the date conversions, and for a filled transfer-destination
    ''' municipality code with no ken_add2 match; the check query compares that column with -1.
    ''' </summary>
    Private Const cMaster_ng As String = "-1"
    ''' <summary>
    ''' Substituted for a null 選挙期日 when change and supplementary rows are written, so their 執行日
    ''' column is never null.
    ''' </summary>
    Private Const cDefaultDateD As String = "1800/01/01"


    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    Sub New(ByRef objAdoDB As CDB, pBulkPath As String)
        MyBase.New(objAdoDB, pBulkPath)

        ' Inherited settings: the work table every query reads, the bulk format file, the name of
        ' this data kind, and the duplicate key description, which matches the first query of
        ' sqlChk重複.
        Me.msテーブルwork = "_di_選挙人名簿情報"
        Me.mBulkFmtFile = "fmt006o004.xml"
        Me.mDataName = "選挙人名簿情報"
        Me.mDupCheckColumn = "宛名番号、選挙期日"

        Debug.WriteLine("C連携ツールデータm選挙 New " & Now.ToString)
    End Sub

    ''' <summary>
    ''' 処理対象レイアウトの項目を列挙する
    ''' </summary>
    Friend Overrides Function ItemNames() As String()
        ' Names come back in eCols declaration order, the same order whose integer values index
        ' str項目別エラー in the checks below.
        Return [Enum].GetNames(GetType(eCols))
    End Function

    ''' <summary>
    ''' 文字バイト数オーバーエラーを偽で登録するための関数
    ''' </summary>
    Private Sub chkLogicalError(pCol As eCols, pLCol As eLCols, objDR As DbDataReader, str項目別エラー() As st取込エラー,
                                ByRef pHasErr As Boolean, Optional pCol2 As eCols = CType(-1, eCols))
        ' Reads the eLCols column by its enum name; any value other than "1", including the "0"
        ' the SQL writes for an over-length string, marks pCol as too long. The -1 default for
        ' pCol2 means there is no second item; when one is given, both items are marked.
        If CDB.NullToSpaceS(objDR.Item("" & pLCol.ToString())) <> mLogicalOK Then
            str項目別エラー(pCol).blnデータ長オーバー = True
            If pCol2 <> CType(-1, eCols) Then
                str項目別エラー(pCol2).blnデータ長オーバー = True
            End If
            pHasErr = True
        End If
    End Sub
    Private Sub chkLogicalErrorMaster(pCol As eCols, pLCol As eLCols, objDR As DbDataReader, str項目別エラー() As st取込エラー,
                                ByRef pHasErr As Boolean, Optional pNgValue As String = "")
        ' Flags an unregistered code when the lookup column equals pNgValue; the SELECT writes
        ' c性別_ng or cMaster_ng into such columns when a lookup fails, so the caller passes the
        ' matching marker.
        If CDB.NullToSpaceS(objDR.Item("" & pLCol.ToString())) = pNgValue Then
            str項目別エラー(pCol).bln項目コード未登録 = True
            pHasErr = True
        End If
    End Sub
    Private Sub chkLogicalErrorFlag(pCol As eCols, pLCol As eLCols, objDR As DbDataReader, str項目別エラー() As st取込エラー,
                                ByRef pHasErr As Boolean, Optional pNgValue As String = "")
        ' Flags the item only when the joined conversion column is null, which is what an
        ' unmatched LEFT JOIN against _di_異動変換 produces.
        If CDB.IsNull(objDR.Item("" & pLCol.ToString())) Then
            str項目別エラー(pCol).bln項目コード未登録 = True
            pHasErr = True
        End If
    End Sub
    Private Sub chkLogicalErrorRange(pCol As eCols, pLCol As eLCols, objDR As DbDataReader, str項目別エラー() As st取込エラー,
                                ByRef pHasErr As Boolean, pMin As Long, pMax As Long)
        ' The converted value must lie within pMin..pMax inclusive; for example, 名簿行番号 100 against
        ' the 1..99 range sets the length-overflow flag.
        Dim mValue As Long = CDB.NullToZero(objDR.Item("" & pLCol.ToString()))
        If mValue < pMin OrElse mValue > pMax Then
            str項目別エラー(pCol).blnデータ長オーバー = True
            pHasErr = True
        End If
    End Sub

    ''' <summary>
    ''' 論理エラー有無を返す。
    ''' </summary>
    ''' <param name="objDR">論理対象レコード</param>
    ''' <param name="str項目別エラー">項目ごとエラー フラグ集合</param>
    ''' <returns>論理エラー有無</returns>
    Friend Overrides Function HasLogicalError(ByRef objDR As DbDataReader, str項目別エラー() As st取込エラー) As Boolean
        ' Every check runs even after an earlier one fails, so all faulty items of the row get
        ' flagged; checks only set flags and never clear them. The conditions mirror the WHERE
        ' clause of sql_論理チェック, whose rows this method reads.
        Dim mHasError As Boolean = False
        ' These four codes are looked up in _di_異動変換; a null lookup column means the raw code had
        ' no mapping.
        chkLogicalErrorFlag(eCols.異動事由, eLCols.異動事由_m, objDR, str項目別エラー, mHasError)
        chkLogicalErrorFlag(eCols.選挙人名簿異動事由, eLCols.選挙人名簿異動事由_m, objDR, str項目別エラー, mHasError)
        chkLogicalErrorFlag(eCols.二重登録照会_移転先の名簿登録有無, eLCols.二重登録照会_移転先の名簿登録有無_m, objDR, str項目別エラー, mHasError)
        chkLogicalErrorFlag(eCols.失権者フラグ, eLCols.失権者フラグ_m, objDR, str項目別エラー, mHasError)

        ' Name and name reading are each limited to 80 characters by the shared SELECT; the 0 it
        ' writes on overflow fails the comparison with mLogicalOK.
        chkLogicalError(eCols.氏名, eLCols.氏名_ok, objDR, str項目別エラー, mHasError)
        chkLogicalError(eCols.氏名_振り仮名, eLCols.氏名_振り仮名_ok, objDR, str項目別エラー, mHasError)
        ' When no DICZ1 entry matches, the SELECT falls back to c性別_ng for 性別, so that marker is
        ' what is tested here.
        chkLogicalErrorMaster(eCols.性別, eLCols.性別_m, objDR, str項目別エラー, mHasError, c性別_ng)
        chkLogicalErrorMaster(eCols.特定資格登録者, eLCols.特定資格登録者_m, objDR, str項目別エラー, mHasError)
        chkLogicalErrorMaster(eCols.住所_町字コード, eLCols.住所_町字コード_m, objDR, str項目別エラー, mHasError)
        ' Town name and block text are checked as one combined length, so an overflow flags both
        ' items.
        chkLogicalError(eCols.住所_町字, eLCols.住所_町字_番地号表記_ok, objDR, str項目別エラー, mHasError, eCols.住所_番地号表記)
        chkLogicalError(eCols.住所_方書, eLCols.住所_方書_ok, objDR, str項目別エラー, mHasError)
        ' Postal codes have their own flag: blank or exactly seven digits passes, and anything
        ' else, such as a hyphenated code, sets the format-mismatch flag.
        If CDB.NullToSpace(objDR.Item(eLCols.住所_郵便番号_ok.ToString())).ToString <> mLogicalOK Then
            str項目別エラー(eCols.住所_郵便番号).bln郵便番号形式不一致 = True
            mHasError = True
        End If
        '転出先はないこともあるし、エラー項目のチェックをとる
        chkLogicalError(eCols.転出先住所_確定_町字, eLCols.転出先住所_確定_町字_番地号表記_ok, objDR, str項目別エラー, mHasError, eCols.転出先住所_確定_番地号表記)
        chkLogicalError(eCols.転出先住所_確定_方書, eLCols.転出先住所_確定_方書_ok, objDR, str項目別エラー, mHasError)
        If CDB.NullToSpace(objDR.Item(eLCols.転出先住所_確定_郵便番号_ok.ToString())).ToString <> mLogicalOK Then
            str項目別エラー(eCols.転出先住所_確定_郵便番号).bln郵便番号形式不一致 = True
            mHasError = True
        End If

        ' 名簿番号 must fit within 15 characters, the limit passed to sqlLogicalAnyString in the
        ' SELECT.
        chkLogicalError(eCols.名簿番号, eLCols.名簿番号_ok, objDR, str項目別エラー, mHasError)
        ' A transfer-destination municipality code that is filled in but missing from ken_add2
        ' comes out as cMaster_ng; a blank code becomes null and is not flagged.
        chkLogicalErrorMaster(eCols.転出先住所_確定_市区町村コード, eLCols.転出先住所_確定_市区町村コード_m, objDR, str項目別エラー, mHasError, cMaster_ng)
        ' Read by literal alias because 投票区コード_m is not an eLCols member; a null means no 投票区情報
        ' row matched.
        If CDB.IsNull(objDR.Item("投票区コード_m")) Then
            str項目別エラー(eCols.投票区コード).bln項目コード未登録 = True
            mHasError = True
        End If
        chkLogicalErrorRange(eCols.簿冊番号, eLCols.簿冊番号_n, objDR, str項目別エラー, mHasError, 0, 999)
        chkLogicalErrorRange(eCols.名簿頁番号, eLCols.名簿頁番号_n, objDR, str項目別エラー, mHasError, 1, 99999)
        chkLogicalErrorRange(eCols.名簿行番号, eLCols.名簿行番号_n, objDR, str項目別エラー, mHasError, 1, 99)

        '★日付項目を再チェック項目から外す
        If CDB.NullToZero(objDR.Item(eLCols.生年月日_ok.ToString())) = -2 Then
            ' -2 is the invalid marker given to sqlLogicalDateUnknown for 生年月日 and means a format
            ' mismatch; any other negative, such as the cMaster_ng empty marker, means the
            ' required date is missing.
            str項目別エラー(eCols.生年月日).bln日付形式不一致 = True
            mHasError = True
        ElseIf CDB.NullToZero(objDR.Item(eLCols.生年月日_ok.ToString())) < 0 Then
            str項目別エラー(eCols.生年月日).bln必須項目未設定 = True
            mHasError = True
        End If

        ' Any negative 登録日 result counts as a format mismatch; the SELECT passes cMaster_ng and -2
        ' as its markers.
        If CDB.NullToZero(objDR.Item(eLCols.登録日_ok.ToString())) < 0 Then
            str項目別エラー(eCols.登録日).bln日付形式不一致 = True
            mHasError = True
        End If

        Return mHasError
    End Function


    ''' <summary>
    ''' Builds a SQL expression that turns null into an empty string and cuts the value to the
    ''' enum's numeric length; ToString("d") yields the number, so eLens.氏名_l gives a cut at 80. The
    ''' eCols name doubles as the column name.
    ''' </summary>
    Private Function sqlValueAnyString(pColumnName As eCols, pLen As eLens) As String
        Dim mFormat As String = "SUBSTRING(ISNULL(@Column, ''), 1, @len)"
        Return mFormat.Replace("@Column", pColumnName.ToString()).Replace("@len", pLen.ToString("d"))
    End Function

    ''' <summary>
    ''' Blank or null becomes the text '0'; any other value passes through unchanged.
    ''' </summary>
    Private Function sqlNullSpaceAsZero(pColumnName As String) As String
        Dim mFormat As String = "ISNULL(NULLIF(@Column, ''), '0')"
        Return mFormat.Replace("@Column", pColumnName)
    End Function

    ''' <summary>
    ''' 型指定付き汎用変換
    ''' NULLはOK
    ''' </summary>
    Private Function sqlLogicalNumeric_(pColumnName As String, pColumnAlias As String, pType As eTypeNumeric) As String
        ' Empty or null yields -1, a value TRY_CONVERT cannot convert yields -2, and anything else
        ' yields the converted number; for example, '' gives -1, 'abc' gives -2 and '42' gives 42.
        ' The name of pType is used as the SQL type.
        Dim mFormat As String =
        "CASE WHEN ISNULL(@Column, '') = '' THEN -1 ELSE ISNULL(TRY_CONVERT(@type, @Column), -2) END @Alias"
        Return mFormat.Replace("@Column", pColumnName).Replace("@type", pType.ToString).Replace("@Alias", pColumnAlias)
    End Function

    ''' <summary>
    ''' 文字列項目の長さチェック
    ''' </summary>
    Private Function sqlLogicalAnyString(pColumnName As String, pColumnAlias As eLCols, pMAxLen As Integer) As String
        ' Null counts as empty and passes; LEN ignores trailing spaces, so padding does not push a
        ' value over the limit. The result is mLogicalOK or mLogicalNG under the eLCols alias.
        Dim mFormat As String = "CASE WHEN LEN(ISNULL(@Column, '')) <= @MaxLen THEN @ok ELSE @ng END @Alias"
        Return mFormat _
            .Replace("@Column", pColumnName).Replace("@MaxLen", pMAxLen.ToString()).Replace("@Alias", pColumnAlias.ToString()) _
            .Replace("@ok", mLogicalOK).Replace("@ng", mLogicalNG)
    End Function

    Private Function sqlLogicalPostalCode(pColumnName As String, pColumnAlias As eLCols) As String
        ' Passes empty, null, or exactly seven digits; '123-4567' and six-digit values get
        ' mLogicalNG.
        Dim mFormat As String = "CASE WHEN ISNULL(@Column, '') = '' OR @Column LIKE '[0-9][0-9][0-9][0-9][0-9][0-9][0-9]' THEN @ok ELSE @ng END @Alias"
        Return mFormat _
            .Replace("@Column", pColumnName).Replace("@Alias", pColumnAlias.ToString()) _
            .Replace("@ok", mLogicalOK).Replace("@ng", mLogicalNG)
    End Function

    Private Function sqlLogicalDateUnknown(pColumnName As String,
                                           Optional pNullAllowed As Boolean = True, _
                                           Optional pAsInt As Boolean = True, _
                                           Optional pNull As String = "-1", _
                                           Optional pInvalid As String = "-2") As String
        ' Rewrites a yyyy?mm?dd value before the base sqlLogicalDate converts it: year 0000
        ' becomes 1900, month and day 00 become 01, and the A codes map to a month or day. For
        ' example, yyyy/A2/A3 becomes yyyy/07/20. The separators at positions 5 and 8 are copied
        ' unchanged.
        Dim dts As New StringBuilder
        ' yymmdd形式の月日に“01、04、07、10”及び“A1（年号先頭年）、A2（年号中年）、A3（年号末年）”が設 定されていることについては、エラーにしない。
        ' 値に応じて月日を"01, 04, 07, 10"及び"01, 10, 20"として判断する。
        dts.Append(" case when substring(@Column, 1, 4) = '0000' Then '1900' ELSE substring(@Column, 1,4) END")
        dts.Append(" + substring(@Column, 5, 1)")
        ' Month A4 maps to 01; day has no A4 mapping, so a day of A4 is left as it is.
        dts.Append(" + case substring(@Column, 6, 2) when '00' Then '01' when 'A1' THEN '04' when 'A2' THEN '07' when 'A3' THEN '10'  when 'A4' THEN '01' ELSE substring(@Column, 6, 2) END")
        dts.Append(" + substring(@Column, 8, 1)")
        dts.Append(" + case substring(@Column, 9, 2) when '00' Then '01' when 'A1' THEN '01' when 'A2' THEN '10' when 'A3' THEN '20' ELSE substring(@Column, 9, 2) END")
        ' The rewritten expression goes to the base method together with the original column name
        ' and the caller's null and invalid markers.
        Return sqlLogicalDate(pColumnName, pNullAllowed, pAsInt, dts.ToString().Replace("@Column", pColumnName), pNull, pInvalid)
    End Function


    ''' <summary>
    ''' ワークテーブルの必須チェックのSQL
    ''' </summary>
    Protected Overrides Function sqlChk必須() As String
        ' Counts latest, non-deleted rows whose election code and date find no _di_選挙ID変換 row, or
        ' whose converted 宛名番号 falls outside the 15-digit range.
        Dim dts As New StringBuilder
        dts.Append("WITH cte AS(")
        dts.Append("SELECT rownum")
        dts.Append(", s.宛名番号")
        dts.Append(", " & sqlLogicalNumeric("s.宛名番号", eLCols.宛名番号_n.ToString(), eTypeNumeric.bigint))
        dts.Append(", s.選挙投票コード")
        dts.Append(", s.選挙期日")
        dts.Append(", eid.ID ID_m")
        dts.Append(", eid.名簿区分")

        dts.Append(" FROM @選挙人名簿情報 s".Replace("@選挙人名簿情報", Me.msテーブルwork))
        ' The election lookup needs both the vote code and the date; if either has no match, ID_m
        ' stays null.
        dts.Append(" LEFT JOIN @選挙ID変換 eid".Replace("@選挙ID変換", "_di_選挙ID変換"))
        dts.Append(" on eid.選挙投票コード = s.選挙投票コード")
        dts.Append(" AND eid.投票日 = s.選挙期日")

        ' This latest-and-not-deleted filter appears in every query of the class, so checks and
        ' loads cover the same rows.
        dts.Append(" WHERE s.最新フラグ = '1' AND ISNULL(s.削除フラグ, '') IN ('', '0')")
        dts.Append(")")
        dts.Append("SELECT COUNT(*) cnt FROM cte")
        dts.Append(" WHERE id_m is null")
        ' The same 15-digit bound appears in the logical check, so a row that fails it is counted
        ' here and also listed there.
        dts.Append(" OR NOT (" & eLCols.宛名番号_n.ToString() & " BETWEEN 0 AND 999999999999999)")

        Return dts.ToString()
    End Function


    ''' <summary>
    ''' 重複チェック
    ''' </summary>
    ''' <returns>重複チェック項目ごとのSELECT文リスト</returns>
    Protected Overrides Function sqlChk重複() As List(Of String)
        ' Returns two independent queries; each returns one row per key shared by two or more
        ' latest, non-deleted records, with the count.
        Dim lst重複SQL As New List(Of String)
        Dim dts As New StringBuilder
        ' 宛名番号、選挙期日
        dts.Append("SELECT 宛名番号, 選挙期日, COUNT(*) cnt")
        dts.Append(" FROM @選挙人名簿情報".Replace("@選挙人名簿情報", msテーブルwork))
        dts.Append(" WHERE 最新フラグ = '1' AND ISNULL(削除フラグ, '') IN ('', '0')")
        dts.Append(" GROUP BY 宛名番号, 選挙期日")
        dts.Append(" HAVING COUNT(*) >= 2")
        lst重複SQL.Add(dts.ToString())
        ' 投票区コード、簿冊番号、名簿頁番号、名簿行番号
        dts.Length = 0 'バッファ クリア
        ' The second key is the roll position: no two records may sit on the same district, book,
        ' page and line.
        dts.Append("SELECT 投票区コード, 簿冊番号, 名簿頁番号, 名簿行番号, COUNT(*) cnt")
        dts.Append(" FROM @選挙人名簿情報".Replace("@選挙人名簿情報", msテーブルwork))
        dts.Append(" WHERE 最新フラグ = '1' AND ISNULL(削除フラグ, '') IN ('', '0')")
        dts.Append(" GROUP BY 投票区コード, 簿冊番号, 名簿頁番号, 名簿行番号")
        dts.Append(" HAVING COUNT(*) >= 2")
        lst重複SQL.Add(dts.ToString())
        Return lst重複SQL
    End Function

    ''' <summary>
    ''' 論理チェック SQLの共通部分
    ''' </summary>
    Private Function sql_論理チェック_selectdata() As String
        ' Shared by the logical check and the ledger insert; raw columns sit beside converted ones
        ' aliased by eLCols, so a rule changed here affects both the errors reported and the
        ' values stored.
        Dim dts As New StringBuilder
        dts.Append("SELECT")
        dts.Append(" s.rowNum")
        dts.Append(", s.市区町村コード")
        dts.Append(", s.選挙区コード")
        dts.Append(", s.投票区コード")
        ' Null when the district code has no 投票区情報 row.
        dts.Append(", tku.投票区コード 投票区コード_m")
        dts.Append(", s.簿冊番号")
        dts.Append(", " & sqlLogicalNumeric("s.簿冊番号", eLCols.簿冊番号_n.ToString(), eTypeNumeric.int))
        dts.Append(", s.名簿頁番号")
        dts.Append(", " & sqlLogicalNumeric("s.名簿頁番号", eLCols.名簿頁番号_n.ToString(), eTypeNumeric.int))
        dts.Append(", s.名簿行番号")
        dts.Append(", " & sqlLogicalNumeric("s.名簿行番号", eLCols.名簿行番号_n.ToString(), eTypeNumeric.int))
        dts.Append(", s.選挙期日")
        dts.Append(", s.指定都市_行政区等コード")
        dts.Append(", s.選挙投票コード")
        dts.Append(", eid.ID ID_m")
        dts.Append(", eid.名簿区分")
        dts.Append(", s.宛名番号")
        dts.Append(", " & sqlLogicalNumeric("s.宛名番号", eLCols.宛名番号_n.ToString(), eTypeNumeric.bigint))
        dts.Append(", s.名簿番号")
        dts.Append(", " & sqlLogicalAnyString("s.名簿番号", eLCols.名簿番号_ok, 15))
        dts.Append(", s.状態区分")
        dts.Append(", h006.CodePKG 状態区分_m")
        dts.Append(", s.資格照合コード")
        dts.Append(", s.氏名")
        dts.Append(", " & sqlLogicalAnyString("s.氏名", eLCols.氏名_ok, 80))
        dts.Append(", s.氏_日本人")
        dts.Append(", s.名_日本人")
        dts.Append(", s.氏名_振り仮名")
        dts.Append(", " & sqlLogicalAnyString("s.氏名_振り仮名", eLCols.氏名_振り仮名_ok, 80))
        dts.Append(", s.氏_日本人_振り仮名")
        dts.Append(", s.名_日本人_振り仮名")
        dts.Append(", s.性別")
        ' A missing or unknown 性別 becomes c性別_ng instead of null, which is why the checks compare
        ' with that marker.
        dts.Append(", ISNULL(hz1.CodeS, '" & c性別_ng & "') " & eLCols.性別_m.ToString())
        dts.Append(", s.性別表記")

        dts.Append(", s.生年月日_元号")
        dts.Append(", s.生年月日")
        ' Nulls are not allowed here; cMaster_ng and -2 are the empty and invalid markers that
        ' HasLogicalError tells apart.
        dts.Append(", " & sqlLogicalDateUnknown("s.生年月日", False, True, cMaster_ng, "-2") & " " & eLCols.生年月日_ok.ToString())
        dts.Append(", s.生年月日_不詳フラグ")
        dts.Append(", s.生年月日_不詳表記")

        dts.Append(", s.住所_市区町村コード")
        dts.Append(", s.住所_町字コード")
        dts.Append(", sA5.c_key " & eLCols.住所_町字コード_m.ToString())
        dts.Append(", s.住所_都道府県")
        dts.Append(", s.住所_市区郡町村名")
        dts.Append(", s.住所_町字")
        dts.Append(", s.住所_番地号表記")
        ' Town name and block text are limited together to 80 characters; this flag is the integer
        ' 1 or 0 rather than the string constants, and the ledger insert also cuts its combined
        ' address text to 80.
        dts.Append(", CASE WHEN (LEN(ISNULL(s.住所_町字, '')) + LEN(ISNULL(s.住所_番地号表記, ''))) <= 80 THEN 1 ELSE 0 END " & eLCols.住所_町字_番地号表記_ok.ToString())
        dts.Append(", s.住所_方書コード")
        dts.Append(", s.住所_方書")
        dts.Append(", " & sqlLogicalAnyString("s.住所_方書", eLCols.住所_方書_ok, 80))
        dts.Append(", s.住所_方書_フリガナ")
        dts.Append(", s.住所_郵便番号")
        dts.Append(", " & sqlLogicalPostalCode("s.住所_郵便番号", eLCols.住所_郵便番号_ok))

        dts.Append(", s.登録日")
        ' 登録日 allows nulls, and the check query selects only its -2 result as an error.
        dts.Append(", " & sqlLogicalDate("s.登録日", True, True, "", cMaster_ng, "-2") & " " & eLCols.登録日_ok.ToString())
        dts.Append(", s.異動年月日")
        dts.Append(", s.異動年月日_不詳フラグ")
        dts.Append(", s.異動年月日_不詳表記")
        dts.Append(", s.異動届出年月日")

        dts.Append(", s.異動事由")
        dts.Append(", h120.CodePKG " & eLCols.異動事由_m.ToString())
        dts.Append(", s.選挙人名簿異動事由")
        dts.Append(", h005.CodePKG " & eLCols.選挙人名簿異動事由_m.ToString())
        dts.Append(", s.選挙人名簿異動年月日")

        dts.Append(", s.転出先住所_確定_市区町村コード")
        ' A blank code becomes null (no error), a filled code missing from ken_add2 becomes
        ' cMaster_ng, and otherwise the code itself is kept.
        dts.Append(", CASE WHEN ISNULL(s.転出先住所_確定_市区町村コード, '') <> '' AND kad.h1 IS NULL THEN " & cMaster_ng & " ELSE NULLIF(s.転出先住所_確定_市区町村コード, '') END " & eLCols.転出先住所_確定_市区町村コード_m.ToString())
        dts.Append(", " & sqlLogicalNumeric("s.転出先住所_確定_市区町村コード", eLCols.転出先住所_確定_市区町村コード_n.ToString(), eTypeNumeric.int))
        dts.Append(", s.転出先住所_確定_町字コード")
        dts.Append(", s.転出先住所_確定_都道府県")
        dts.Append(", s.転出先住所_確定_市区郡町村名")
        dts.Append(", s.転出先住所_確定_町字")
        dts.Append(", s.転出先住所_確定_番地号表記")
        dts.Append(", CASE WHEN (LEN(ISNULL(s.転出先住所_確定_町字, '')) + LEN(ISNULL(s.転出先住所_確定_番地号表記, ''))) <= 80 THEN 1 ELSE 0 END " & eLCols.転出先住所_確定_町字_番地号表記_ok.ToString())
        dts.Append(", s.転出先住所_確定_方書")
        dts.Append(", " & sqlLogicalAnyString("s.転出先住所_確定_方書", eLCols.転出先住所_確定_方書_ok, 80))
        dts.Append(", s.転出先住所_確定_郵便番号")
        dts.Append(", " & sqlLogicalPostalCode("s.転出先住所_確定_郵便番号", eLCols.転出先住所_確定_郵便番号_ok))

        dts.Append(", s.二重登録通知_転入届出年月日")
        dts.Append(", s.二重登録通知_登録日_予定日")
        dts.Append(", s.二重登録通知_通知受領フラグ")
        dts.Append(", s.二重登録照会_移転先の名簿登録有無")
        dts.Append(", h901.CodePKG " & eLCols.二重登録照会_移転先の名簿登録有無_m.ToString())
        dts.Append(", s.二重登録照会_転入届出年月日")
        dts.Append(", s.二重登録照会_登録日")
        dts.Append(", s.二重登録照会_備考")

        dts.Append(", s.支援措置期間中コード")
        dts.Append(", h08.CodeS 支援措置期間中コード_m")
        dts.Append(", s.失権者フラグ")
        dts.Append(", h902.CodePKG " & eLCols.失権者フラグ_m.ToString())
        dts.Append(", s.復権予定日")
        dts.Append(", s.特定資格登録者")

        dts.Append(", h15.CodeS " & eLCols.特定資格登録者_m.ToString())
        dts.Append(", s.交付日")
        dts.Append(", s.使用媒体コード")
        dts.Append(", s.最新フラグ")
        dts.Append(", s.削除フラグ")
        dts.Append(", s.操作者ID")
        dts.Append(", s.操作年月日")
        dts.Append(", s.操作時刻")

        dts.Append(" FROM @選挙人名簿情報 s".Replace("@選挙人名簿情報", Me.msテーブルwork))

        ' Every lookup is a LEFT JOIN, so a missing master row leaves the _m column null instead
        ' of dropping the record.
        dts.Append(" LEFT JOIN 投票区情報 tku on tku.投票区コード = s.投票区コード")

        dts.Append(" LEFT JOIN @選挙ID変換 eid on eid.選挙投票コード = s.選挙投票コード".Replace("@選挙ID変換", "_di_選挙ID変換"))
        dts.Append(" AND eid.投票日 = s.選挙期日")
        ' ISNULL on the raw code lets a blank value match a master row keyed on an empty string,
        ' if such a row exists.
        dts.Append(" LEFT JOIN 汎用マスタ hz1 on hz1.DataS = ISNULL(s.性別, '') AND hz1.ID = 'DICZ1'")

        dts.Append(" LEFT JOIN 町丁目マスタ sA5 on sA5.c_key = s.住所_町字コード")
        dts.Append(" LEFT JOIN ken_add2 kad on kad.h1 = s.転出先住所_確定_市区町村コード")

        dts.Append(" LEFT JOIN 汎用マスタ h08 on h08.DataS = ISNULL(s.支援措置期間中コード, '') AND h08.ID = 'DI008'")
        dts.Append(" LEFT JOIN 汎用マスタ h15 on h15.DataS = ISNULL(s.特定資格登録者, '') AND h15.ID = 'DIC15'")

        ' 状態区分 is joined without ISNULL, so a null 状態区分 never matches and 状態区分_m stays null.
        dts.Append(" LEFT JOIN _di_異動変換 h006 on h006.CodeSTD = s.状態区分 AND h006.ID = 'DI006'")
        '異動事由  未設定の場合を追加する案
        dts.Append(" LEFT JOIN _di_異動変換 h120 on h120.CodeSTD = ISNULL(s.異動事由, '') AND h120.ID = 'DI120'")
        '異動事由
        dts.Append(" LEFT JOIN _di_異動変換 h005 on h005.CodeSTD = ISNULL(s.選挙人名簿異動事由, '') AND h005.ID = 'DI005'")
        dts.Append(" LEFT JOIN _di_異動変換 h901 on h901.CodeSTD = ISNULL(s.二重登録照会_移転先の名簿登録有無, '') AND h901.ID = 'DI901'")

        dts.Append(" LEFT JOIN _di_異動変換 h902 on h902.CodeSTD = ISNULL(s.失権者フラグ, '') AND h902.ID = 'DI902'")

        dts.Append(" WHERE s.最新フラグ = '1' AND ISNULL(s.削除フラグ, '') IN ('', '0')")

        Return dts.ToString()
    End Function

    Protected Overrides Function sql_論理チェック() As String
        Dim dts As New StringBuilder
        ' Wrapping the shared SELECT in a CTE lets the WHERE clause test the computed aliases,
        ' which SQL does not allow in the WHERE of the same SELECT.
        dts.Append("WITH cte AS(")
        dts.Append(sql_論理チェック_selectdata())
        dts.Append(")")
        dts.Append("select * from cte ")
        ' 共通項目
        dts.Append(" where 1=2") '改行とのセットを消して、改行しやすいように
        ' Because 1=2 is always false, a row is returned exactly when at least one of the OR
        ' conditions below holds; results come in RowNum order.
        dts.Append(" OR NOT (" & eLCols.宛名番号_n.ToString() & " BETWEEN 0 AND 999999999999999)")
        dts.Append(" OR 投票区コード_m IS NULL")
        dts.Append(" OR ID_m IS NULL")
        dts.Append(" OR NOT(" & eLCols.簿冊番号_n.ToString() & " BETWEEN 0 AND 999)")
        dts.Append(" OR NOT(" & eLCols.名簿頁番号_n.ToString() & " BETWEEN 1 AND 99999)")
        dts.Append(" OR NOT(" & eLCols.名簿行番号_n.ToString() & " BETWEEN 1 AND 99)")
        dts.Append(" or " & eLCols.氏名_ok.ToString() & " <> 1")
        dts.Append(" or " & eLCols.氏名_振り仮名_ok.ToString() & " <> 1")
        dts.Append(" or " & eLCols.住所_町字_番地号表記_ok.ToString() & " <> 1")
        dts.Append(" or " & eLCols.住所_方書_ok.ToString() & " <> 1")
        dts.Append(" or " & eLCols.住所_郵便番号_ok.ToString() & " <> 1")
        dts.Append(" or " & eLCols.転出先住所_確定_町字_番地号表記_ok.ToString() & " <> 1")
        dts.Append(" or " & eLCols.転出先住所_確定_方書_ok.ToString() & " <> 1")
        dts.Append(" or " & eLCols.転出先住所_確定_郵便番号_ok.ToString() & " <> 1")
        dts.Append(" or " & eLCols.名簿番号_ok.ToString() & " <> 1")

        '★日付項目を再チェック項目から外す
        dts.Append(" or " & eLCols.生年月日_ok.ToString() & " < 0")
        ' Only the invalid marker counts for 登録日, since an empty registration date is allowed.
        dts.Append(" or " & eLCols.登録日_ok.ToString() & " = -2")
        ' マスタ
        dts.Append(" or " & eLCols.性別_m.ToString() & " = '" & c性別_ng & "'")
        dts.Append(" or " & eLCols.住所_町字コード_m.ToString() & " IS NULL")
        ' -1 here is the cMaster_ng marker written by the shared SELECT.
        dts.Append(" or " & eLCols.転出先住所_確定_市区町村コード_m.ToString() & " = -1")
        dts.Append(" or " & eLCols.異動事由_m.ToString() & " IS NULL")
        dts.Append(" or " & eLCols.選挙人名簿異動事由_m.ToString() & " IS NULL")
        dts.Append(" or " & eLCols.二重登録照会_移転先の名簿登録有無_m.ToString() & " IS NULL")
        dts.Append(" or " & eLCols.失権者フラグ_m.ToString() & " IS NULL")
        dts.Append(" or " & eLCols.特定資格登録者_m.ToString() & " IS NULL")
        dts.Append(" ORDER BY RowNum")
        Return dts.ToString()
    End Function

    Protected Overrides Function sql_登録() As List(Of String)
        Dim lstResults As New List(Of String)

        ' Each destination table is emptied before loading, so a run replaces the contents instead
        ' of adding to them; the statements are returned in this order.
        lstResults.Add("TRUNCATE TABLE @選挙人台帳付帯情報;".Replace("@選挙人台帳付帯情報", DestTableF))
        lstResults.Add("TRUNCATE TABLE @選挙人異動情報;".Replace("@選挙人異動情報", DestTableI))
        lstResults.Add("TRUNCATE TABLE @選挙人台帳;".Replace("@選挙人台帳", DestTable))

        ' Inserts follow in the same order as the truncates: supplementary information, change
        ' history, then the ledger.
        lstResults.Add(sql_insert_futai())
        lstResults.Add(sql_insert_ido())
        lstResults.Add(sql_insert_senkyonin())


        Return lstResults

    End Function

    Private Function sql_insert_senkyonin() As String
        Dim dts As New StringBuilder
        ' Reuses the shared SELECT, so the stored numbers, codes and dates are the same converted
        ' values the checks examined.
        dts.Append("WITH cte AS(")
        dts.Append(sql_論理チェック_selectdata())
        dts.Append(")")
        ' No column list is given, so the SELECT list below must stay in the exact column order of
        ' the 選挙人台帳 table.
        dts.Append("INSERT INTO @選挙人台帳".Replace("@選挙人台帳", DestTable))
        dts.Append(" SELECT")

        dts.Append(" " & eLCols.宛名番号_n.ToString())
        dts.Append(", 名簿区分")
        dts.Append(", ISNULL(選挙期日, '') _選挙期日")
        dts.Append(", ISNULL(投票区コード, '') _投票区コード")
        dts.Append(", " & eLCols.簿冊番号_n.ToString)
        dts.Append(", " & eLCols.名簿頁番号_n.ToString)
        dts.Append(", " & eLCols.名簿行番号_n.ToString)
        dts.Append(", " & eLCols.性別_m.ToString)
        dts.Append(", " & eLCols.登録日_ok.ToString)
        ' Default barcode built from roll position, election date, municipality and roll class;
        ' see バーコード既定値.
        dts.Append(", " & バーコード既定値() & " _規定バーコード")
        dts.Append(", NULL 在外選挙人証番号")
        dts.Append(", NULL 在外選挙人証画像パス")
        dts.Append(", NULL 国籍区分")
        dts.Append(", " & eLCols.住所_町字コード_m.ToString)
        dts.Append(", NULL 世帯コード")
        dts.Append(", NULL 世帯主名")
        dts.Append(", NULL 続柄コード")
        ' Names are cut to eLens.氏名_l, which is 80, the same length the check enforces.
        dts.Append(", " & sqlValueAnyString(eCols.氏名_振り仮名, eLens.氏名_l) & " _かな氏名")
        dts.Append(", " & sqlValueAnyString(eCols.氏名, eLens.氏名_l) & " _氏名")
        dts.Append(", NULL 通称名")
        dts.Append(", NULL 通称名カナ")
        dts.Append(", " & eLCols.生年月日_ok.ToString())
        dts.Append(", SUBSTRING(ISNULL(住所_郵便番号, ''), 1, 7) 住所_郵便番号_")
        dts.Append(", SUBSTRING(ISNULL(s.住所_市区郡町村名, '') + ISNULL(s.住所_町字, '') + ISNULL(s.住所_番地号表記, ''), 1, 80) 住所_町字_番地号表記")
        dts.Append(", SUBSTRING(ISNULL(s.住所_方書, '') , 1, 80) 住所_方書")
        dts.Append(", NULL 転入届出日")
        dts.Append(", NULL 転入日")
        dts.Append(", NULL 前住所自治体コード")
        dts.Append(", NULL 前住所郵便番号")
        dts.Append(", NULL 前住所１")
        dts.Append(", NULL 前住所２")
        dts.Append(", NULL 再転入回復日")
        ' Converted values of -1 or below are stored as null instead of as a marker number.
        dts.Append(", CASE WHEN " & eLCols.転出先住所_確定_市区町村コード_n.ToString() & " <= -1 THEN NULL ELSE " & eLCols.転出先住所_確定_市区町村コード_n.ToString() & " END 転出先住所_確定_市区町村コード_")
        dts.Append(", SUBSTRING(ISNULL(転出先住所_確定_郵便番号, ''), 1, 7) 転出先住所_確定_郵便番号_")
        dts.Append(", SUBSTRING(ISNULL(s.転出先住所_確定_町字, '') + ISNULL(s.転出先住所_確定_番地号表記, ''), 1, 80) 転出先住所_確定_町字_番地号表記")
        dts.Append(", SUBSTRING(ISNULL(s.転出先住所_確定_方書, ''), 1, 80) 転出先住所_確定_方書")
        dts.Append(", " & eLCols.特定資格登録者_m.ToString)
        dts.Append(", NULL 在宅代理補助者氏名")
        dts.Append(", NULL メモ")
        dts.Append(", NULL 特定外字フラグ")
        dts.Append(", NULL 予備１")
        dts.Append(", NULL 予備２")
        dts.Append(", NULL 予備３")
        dts.Append(", NULL 予備４")
        dts.Append(", NULL 修正日")
        dts.Append(", NULL 修正理由")
        dts.Append(", 0 資格区分")
        dts.Append(", getdate() UpdateTime")
        dts.Append(", '634' UpdateUser")
        dts.Append(", '' 清音カナ氏名")
        dts.Append(" FROM cte s")

        Return dts.ToString()
    End Function

    ''' <summary>
    ''' 異動情報への登録SQL
    ''' </summary>
    Private Function sql_insert_ido() As String
        ' Builds one change-history row per matching conversion rule; the OR join below can match
        ' one record against several rule sets, and each match becomes its own row.
        Dim dts As New StringBuilder
        dts.Append("WITH cte AS(")
        dts.Append("SELECT s.rowNum")
        dts.Append(", 宛名番号")
        dts.Append(", 選挙期日")
        dts.Append(", eid.ID ID_m")
        dts.Append(", eid.名簿区分")
        dts.Append(", h000.ID")
        dts.Append(", h000.CodeSTD")
        dts.Append(", h000.CodePKG")
        dts.Append(", h000.異動事由種別")
        dts.Append(", 異動届出年月日")
        dts.Append(", 異動日ID")
        ' 異動日ID picks the source of the change date: 1 the transfer date, 2 the roll change date,
        ' 3 the double-registration registration date; any other value gives null.
        dts.Append(", case 異動日ID")
        dts.Append(" when 1 Then 異動年月日")
        dts.Append(" when 2 Then 選挙人名簿異動年月日")
        dts.Append(" when 3 Then 二重登録照会_登録日")
        dts.Append(" end 異動日")
        dts.Append(",ISNULL(NULLIF( ")
        dts.Append("case 異動日ID")
        dts.Append(" when 1 Then 異動年月日")
        dts.Append(" when 2 Then 選挙人名簿異動年月日")
        dts.Append(" when 3 Then 二重登録照会_登録日")
        dts.Append(" end")
        dts.Append(", ''")
        dts.Append("), '') 異動日_")
        dts.Append(", " & "'**'  dmy")
        dts.Append(", s.選挙人名簿異動事由")
        dts.Append(", s.失権者フラグ")
        dts.Append(", s.二重登録照会_移転先の名簿登録有無")
        dts.Append(", s.異動事由")
        dts.Append(", s.状態区分")
        dts.Append(" FROM @選挙人名簿情報 s".Replace("@選挙人名簿情報", msテーブルwork))

        ' 状態区分 contributes a row only for value 03, or for 04 together with 異動事由 21; the other
        ' four rule sets match on their own code alone.
        dts.Append(" LEFT JOIN _di_異動変換 h000 on")
        dts.Append("(")
        dts.Append("   (h000.CodeSTD = s.状態区分 AND h000.ID = 'DI006' AND s.状態区分 = '04' AND s.異動事由 = '21') ")
        dts.Append(" or (h000.CodeSTD = s.状態区分 AND h000.ID = 'DI006' AND s.状態区分 = '03') ")
        dts.Append(" or (h000.CodeSTD = s.異動事由 AND h000.ID = 'DI120')")
        dts.Append(" or (h000.CodeSTD = (s.選挙人名簿異動事由) AND h000.ID = 'DI005')")
        dts.Append(" or (h000.CodeSTD = (s.二重登録照会_移転先の名簿登録有無) AND h000.ID = 'DI901' )")
        dts.Append(" or (h000.CodeSTD = (s.失権者フラグ) AND h000.ID = 'DI902')")
        dts.Append(")")

        dts.Append(" LEFT JOIN @選挙ID変換 eid on eid.選挙投票コード = s.選挙投票コード".Replace("@選挙ID変換", "_di_選挙ID変換"))
        dts.Append(" AND eid.投票日 = s.選挙期日")

        dts.Append(" where s.最新フラグ = '1' AND ISNULL(s.削除フラグ, '') IN ('', '0')")
        ' Keeps only matched rules with a non-empty package code; an unmatched LEFT JOIN yields
        ' null, which also fails the <> test.
        dts.Append(" AND h000.CodePKG <> ''")

        dts.Append(")")


        ' Int32.MinValue as text, used as both the empty and the invalid marker for the change
        ' date, so either case stores the same number.
        Dim mDummy01 As String = Int32.MinValue.ToString

        dts.Append(" INSERT INTO @選挙人異動情報".Replace("@選挙人異動情報", DestTableI))
        dts.Append("(")
        dts.Append("  個人番号") '宛名番号
        dts.Append(", 名簿区分")
        dts.Append(", 執行日") '選挙期日
        dts.Append(", 異動事由種別") 'DI006出力
        dts.Append(", 異動事由コード") '状態区分
        dts.Append(", 異動届出日") '登録日/登録予定日/変更日<異動届出年月日
        dts.Append(", 異動日") '制度措置定数/変更理由/国保事務区分<異動日
        dts.Append(", 異動処理日") '◆20170628 追加申し送り事項 追加
        dts.Append(", 異動修正区分")
        dts.Append(", UpdateTime")
        dts.Append(", UpdateUser")
        dts.Append(")")

        dts.Append(" SELECT")
        dts.Append(" 宛名番号")
        dts.Append(", 名簿区分")
        ' A null election date falls back to cDefaultDateD, here and in the supplementary insert.
        dts.Append(", ISNULL(選挙期日, '" & cDefaultDateD & "')")
        dts.Append(", 異動事由種別")
        dts.Append(", CodePKG")
        ' The notification date uses the same settings as 登録日: nulls allowed, cMaster_ng for
        ' empty, -2 for invalid.
        Dim mSqlDate As String = sqlLogicalDate("異動届出年月日", True, True, "", cMaster_ng, "-2")
        dts.Append(", " & mSqlDate & " dateTodoke")
        ' The change date goes through the A-code rewrite of sqlLogicalDateUnknown with nulls not
        ' allowed, and both failure cases produce mDummy01.
        Dim mSqlDateIdo As String = sqlLogicalDateUnknown("異動日", False, True, mDummy01, mDummy01)
        dts.Append(", " & mSqlDateIdo & " dateIdo")
        dts.Append(", getdate() dateSyori")
        dts.Append(", 0 kbn")
        dts.Append(", getdate() UpdateTime")
        dts.Append(", '634' UpdateUser")
        dts.Append(" FROM CTE")

        Return dts.ToString()
    End Function

    ''' <summary>
    ''' 付帯情報への登録SQL
    ''' </summary>
    Private Function sql_insert_futai() As String
        Dim dts As New StringBuilder
        ' One supplementary row per latest, non-deleted record; there is no join to _di_異動変換, so
        ' every such record is written.
        dts.Append("WITH cte AS(")
        dts.Append("SELECT s.rowNum")
        dts.Append(", s.宛名番号")
        dts.Append(", s.選挙期日")
        dts.Append(", eid.ID ID_m")
        dts.Append(", eid.名簿区分")
        dts.Append(", s.支援措置期間中コード")
        dts.Append(", s.市区町村コード")
        dts.Append(", s.選挙区コード")
        dts.Append(", s.指定都市_行政区等コード")
        dts.Append(" FROM @選挙人名簿情報 s".Replace("@選挙人名簿情報", msテーブルwork))
        dts.Append(" LEFT JOIN @選挙ID変換 eid on eid.選挙投票コード = s.選挙投票コード".Replace("@選挙ID変換", "_di_選挙ID変換"))
        dts.Append(" AND eid.投票日 = s.選挙期日")
        dts.Append(" where s.最新フラグ = '1' AND ISNULL(s.削除フラグ, '') IN ('', '0')")
        dts.Append(")")

        dts.Append(" INSERT INTO @選挙人台帳付帯情報".Replace("@選挙人台帳付帯情報", DestTableF))
        dts.Append("(")
        dts.Append("  個人番号") '宛名番号
        dts.Append(", 名簿区分")
        dts.Append(", 執行日") '選挙期日
        dts.Append(", 項目５") '支援措置期間中コード
        dts.Append(", 項目７") '市区町村コード
        dts.Append(", 項目８") '選挙区コード
        dts.Append(", 項目９") '指定都市_行政区等コード
        dts.Append(", UpdateTime")
        dts.Append(", UpdateUser")
        dts.Append(")")
        dts.Append(" SELECT")

        dts.Append(" 宛名番号")
        dts.Append(", 名簿区分")
        dts.Append(", ISNULL(選挙期日, '" & cDefaultDateD & "')")
        ' Each code is cut to its first 120 characters.
        dts.Append(", substring(支援措置期間中コード, 1, 120) _支援措置期間中コード")
        dts.Append(", substring(市区町村コード, 1, 120) _市区町村コード")
        dts.Append(", substring(選挙区コード, 1, 120) _選挙区コード")
        dts.Append(", substring(指定都市_行政区等コード, 1, 120) _指定都市_行政区等コード")
        dts.Append(", getdate() UpdateTime, '634' UpdateUser")
        dts.Append(" FROM CTE")
        ' ORDER BY 1, 2, 3 sorts by selected position: address number, roll class, then election
        ' date.
        dts.Append(" ORDER BY 1, 2, 3")

        Return dts.ToString()
    End Function


    Private Function バーコード既定値() As String
        ' SQL expression for the default barcode: 15 digits of roll position, the election date as
        ' yyyymmdd, a six-digit municipality code and one roll-class digit, 30 characters in all
        ' when each part is present.
        Return 名簿番号規定値 _
            & " + " _
            & sqlDateToDateNum("選挙期日") _
            & " + " _
            & padLeftZero("市区町村コード", 6) _
            & " + " _
            & padLeftZero("名簿区分", 1)
    End Function

    Private Function sqlDateToDateNum(pColumnName As String) As String
        ' Style 112 gives eight-digit yyyymmdd text; CAST raises an error for text that is not a
        ' date, unlike the TRY_CONVERT used in the checks.
        Dim mFormat As String = "CONVERT(VARCHAR(8), CAST(@Column AS DATE), 112)"
        Return mFormat.Replace("@Column", pColumnName)
    End Function

    Private Function padLeftZero(pField As String, pLen As Integer) As String
        ' Trims, left-pads with zeros and keeps the rightmost pLen characters: '12' with 5 gives
        ' '00012', while '1234567' with 6 gives '234567'. A null field becomes all zeros.
        Dim mFormat As String = "RIGHT(REPLICATE('0', @len) + LTRIM(RTRIM(ISNULL(@field, ''))), @len)"
        Return mFormat.Replace("@len", pLen.ToString()).Replace("@field", pField)
    End Function

    Public ReadOnly Property 名簿番号規定値 As String
        Get
            Return "CONCAT(" _
                & padLeftZero("投票区コード", 5) _
                & ", " _
                & padLeftZero("簿冊番号", 3) _
                & ", " _
                & padLeftZero("名簿頁番号", 5) _
                & ", " _
                & padLeftZero("名簿行番号", 2) _
                & ")"
        End Get
    End Property

#Region "速度チェック"
    Private Sub _速度チェック()
        Dim mdr As DbDataReader = Nothing
        Dim sql As String = ""

        ' Each assignment replaces the previous one, so only the sql1_cte text reaches 転送データ抽出.
        sql = "select top 500000 1 as RowNo, * from __選挙人台帳tmp2025_50"
        sql = "select top 5000000 1 as RowNo, * from __選挙人台帳tmp2025_230"
        sql = "select top 500000 1 as RowNo, * from __選挙人台帳tmp2025_50 order by 個人番号"
        sql = "select top 5000000 1 as RowNo, * from __選挙人台帳tmp2025_230 order by 個人番号"

        sql = sql1_x()
        sql = sql1_cte()

        転送データ抽出(sql, mdr)



    End Sub

    ''' <summary>
    ''' Repeats the TRY_CONVERT and LEN expressions in the WHERE clause; sql1_cte computes them once
    ''' in a CTE and filters on the aliases, and both select the same rows.
    ''' </summary>
    Private Function sql1_x() As String
        Dim dts As New StringBuilder

        dts.Append("select")
        dts.Append(" 1 as RowNo")
        dts.Append(",TRY_CONVERT(bigint,ISNULL(バーコード, '')) バーコード_int")
        dts.Append(",TRY_CONVERT(smallint,ISNULL(続柄コード, '')) 続柄コード_int")
        dts.Append(",LEN(ISNULL(漢字氏名, '')) 漢字氏名_len")
        dts.Append(", * from __選挙人台帳tmp2025_230")
        dts.Append(" where TRY_CONVERT(bigint,ISNULL(バーコード, '')) is not null")
        dts.Append(" or TRY_CONVERT(smallint,ISNULL(続柄コード, '')) is not null")
        dts.Append(" or LEN(ISNULL(漢字氏名, '')) > 3")
        dts.Append(" order by 個人番号")
        Return dts.ToString()
    End Function

    Private Function sql1_cte() As String
        Dim dts As New StringBuilder

        dts.Append("with cte as(")
        dts.Append("select")
        dts.Append(" 1 as RowNo")
        dts.Append(",TRY_CONVERT(bigint,ISNULL(バーコード, '')) バーコード_int")
        dts.Append(",TRY_CONVERT(smallint,ISNULL(続柄コード, '')) 続柄コード_int")
        dts.Append(",LEN(ISNULL(漢字氏名, '')) 漢字氏名_len")
        dts.Append(", * from __選挙人台帳tmp2025_230")
        dts.Append(")")
        dts.Append("select * from cte ")
        dts.Append(" where バーコード_int is not null")
        dts.Append(" or 続柄コード_int is not null")
        dts.Append(" or 漢字氏名_len > 3")
        dts.Append(" order by 個人番号")
        Return dts.ToString()
    End Function

    ''' <summary>
    ''' Member names are the work table's column names, used through ToString in SQL, and their
    ''' integer values index str項目別エラー; inserting a member shifts every later index.
    ''' </summary>
    Private Enum eCols
        '  From選挙人名簿情報 foreach

        市区町村コード
        選挙区コード
        投票区コード
        簿冊番号
        名簿頁番号
        名簿行番号
        選挙期日
        最新フラグ
        指定都市_行政区等コード
        選挙投票コード
        宛名番号
        名簿番号
        状態区分
        資格照合コード
        氏名
        氏_日本人
        名_日本人
        氏名_振り仮名
        氏_日本人_振り仮名
        名_日本人_振り仮名
        性別
        性別表記
        生年月日_元号
        生年月日
        生年月日_不詳フラグ
        生年月日_不詳表記
        住所_市区町村コード
        住所_町字コード
        住所_都道府県
        住所_市区郡町村名
        住所_町字
        住所_番地号表記
        住所_方書コード
        住所_方書
        住所_方書_フリガナ
        住所_郵便番号

        登録日
        異動年月日
        異動年月日_不詳フラグ
        異動年月日_不詳表記
        異動届出年月日
        異動事由
        選挙人名簿異動事由
        選挙人名簿異動年月日
        転出先住所_確定_市区町村コード
        転出先住所_確定_町字コード
        転出先住所_確定_都道府県
        転出先住所_確定_市区郡町村名
        転出先住所_確定_町字
        転出先住所_確定_番地号表記
        転出先住所_確定_方書
        転出先住所_確定_郵便番号
        二重登録通知_転入届出年月日
        二重登録通知_登録日_予定日
        二重登録通知_通知受領フラグ
        二重登録照会_移転先の名簿登録有無
        二重登録照会_転入届出年月日
        二重登録照会_登録日
        二重登録照会_備考

        支援措置期間中コード
        失権者フラグ
        復権予定日
        特定資格登録者

        交付日
        使用媒体コード
        削除フラグ
        操作者ID
        操作年月日
        操作時刻


    End Enum


    ''' <summary>
    ''' Aliases of computed columns in the shared SELECT: _n is a numeric conversion, _ok a 1/0 or
    ''' date result, _m a master lookup. Renaming a member renames both the SQL alias and the column
    ''' HasLogicalError reads, so the two stay in step.
    ''' </summary>
    Private Enum eLCols
        '  チェックは生データを変換してからチェックする

        ' チェック対象カラムに _n,_ok を付加する
        宛名番号_n
        簿冊番号_n
        名簿頁番号_n
        名簿行番号_n
        選挙期日_d
        名簿番号_ok
        氏名_ok
        氏名_振り仮名_ok
        生年月日_ok

        性別_m
        住所_町字コード_m
        異動事由_m
        選挙人名簿異動事由_m
        二重登録照会_移転先の名簿登録有無_m
        失権者フラグ_m

        登録日_ok
        住所_町字_番地号表記_ok
        住所_方書_ok
        転出先住所_確定_市区町村コード_m
        転出先住所_確定_市区町村コード_n
        転出先住所_確定_町字_番地号表記_ok
        転出先住所_確定_方書_ok
        住所_郵便番号_ok
        転出先住所_確定_郵便番号_ok
        特定資格登録者_m

    End Enum


    ''' <summary>
    ''' The numeric values are character lengths read through ToString("d"); 氏名_l gives the
    ''' 80-character cut used for names.
    ''' </summary>
    Private Enum eLens
        名簿番号_l = 15
        名簿番号_f = 40
        氏名_l = 80
        氏名_f = 80
        氏名_振り仮名_l = 80
        氏名_振り仮名_f = 80


    End Enum

#End Region


End Class
End Namespace
