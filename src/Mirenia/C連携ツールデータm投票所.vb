' Builds SQL Server statements that check polling-place rows from a bulk-loaded work table and
' copy their details onto matching voting-district rows of 投票区情報. Every query keeps only current
' rows (最新フラグ = '1') whose 削除フラグ is NULL, empty or '0' and whose 共通投票所フラグ is not 1, plus the
' sqlWhere condition. The required and duplicate checks work on 投票区コード, and the logical check
' returns rows that fail any length rule. HasLogicalError turns the combined address result into
' per-column flags. Registration is a single UPDATE joined on 投票区コード, so no rows are inserted or
' removed.
Namespace Mirenia
Public Class C連携ツールデータm投票所
    Inherits C連携ツールデータbase
    Const mLogicalOK = "1"
    Const mLogicalNG = "0"
    Const c性別_ng = "99"
    Const cMaster_ng = "-1"
    Const cDefaultDateD = "1800/01/01"
    ''' <summary>
    ''' Table written by the registration UPDATE; polling-place values land on its rows keyed by
    ''' 投票区コード.
    ''' </summary>
    Public Const DestTable As String = "投票区情報"

    Public Sub New(ByRef objAdoDB As CDB, pBulkPath As String)
        MyBase.New(objAdoDB, pBulkPath)
        ' Work table read by every query; mDupCheckColumn matches the GROUP BY in sqlChk重複.
        msテーブルwork = "_di_投票所マスタ"
        mBulkFmtFile = "fmtTohyojo.xml"
        mDataName = "投票所情報"
        mDupCheckColumn = "投票区コード"
        Debug.WriteLine("C連携ツールデータm投票所 New " & Now.ToString())
    End Sub
#Region "Column Structure"
    ''' <summary>
    ''' Work-table column order; each member's ordinal is its index into str項目別エラー, so the slots
    ''' HasLogicalError flags depend on this order.
    ''' </summary>
    Private Enum eCols
        市区町村コード
        投票区コード
        投票所コード
        最新フラグ
        指定都市_行政区等コード
        投票所名
        期日前投票所フラグ
        共通投票所フラグ
        投票所住所_市区町村コード
        投票所住所_町字コード
        投票所住所_都道府県
        投票所住所_市区郡町村名
        投票所住所_町字
        投票所住所_番地号表記
        投票所住所_方書
        投票所電話番号
        投票所案内図データ
        投票所案内図データ_イメージデータパス
        投票開始時刻
        投票終了時刻
        指定投票区
        繰上投票_該当有無
        繰上投票_投票日
        削除フラグ
        操作者ID
        操作年月日
        操作時刻
    End Enum
    ''' <summary>
    ''' Aliases of the 0/1 check columns, emitted into SQL through ToString and read back from the
    ''' reader by the same name.
    ''' </summary>
    Private Enum eLCols
        投票区コード_ok
        投票所コード_ok
        投票所名_ok
        投票所住所_町字_番地号表記_ok
        投票所電話番号_ok
        投票開始時刻_ok
        投票終了時刻_ok
    End Enum

#End Region
#Region "Column Length"
    ''' <summary>
    ''' _l values are per-column logical-check limits and _f values are lengths for the required
    ''' check or for truncating written columns, e.g. 開設時間帯 is cut to 80 characters.
    ''' </summary>
    Private Enum eLens
        投票区コード_l = 5
        投票区コード_f = 10
        投票所コード_l = 5
        投票所コード_f = 10
        投票所名_l = 25
        投票所名_f = 200
        投票所住所_町字_l = 120
        投票所住所_番地号表記_l = 50
        投票所電話番号_l = 13
        投票所住所_町字_番地号表記_f = 200
        投票所電話番号_f = 20
        投票開始時刻_l = 8
        投票開始時刻_終了時刻_f = 80
    End Enum
#End Region

    ''' <summary>
    ''' Column names in declaration order, which matches the error-slot indexes.
    ''' </summary>
    Friend Overrides Function ItemNames() As String()
        Return System.Enum.GetNames(GetType(eCols))
    End Function
    ''' <summary>
    ''' Flags pCol, and pCol2 unless it is the default -1, as overlong when the alias column in the
    ''' current row is not "1"; pHasErr only ever becomes True.
    ''' </summary>
    Private Sub chkLogicalError(pCol As eCols, pLCol As eLCols, objDR As System.Data.Common.DbDataReader,
                                str項目別エラー() As st取込エラー, ByRef pHasErr As Boolean, Optional pCol2 As eCols = -1)
        If CDB.NullToSpaceS(objDR.Item(pLCol.ToString)) <> mLogicalOK Then
            str項目別エラー(pCol).blnデータ長オーバー = True
            If Not pCol2 = -1 Then str項目別エラー(pCol2).blnデータ長オーバー = True
            pHasErr = True
        End If
    End Sub
    Private Sub chkLogicalErrorMaster(pCol As eCols, pLCol As eLCols, objDR As System.Data.Common.DbDataReader,
                                str項目別エラー() As st取込エラー, ByRef pHasErr As Boolean, Optional pNgValue As String = "")
        If CDB.NullToSpaceS(objDR.Item(pLCol.ToString)) = pNgValue Then
            str項目別エラー(pCol).bln項目コード未登録 = True
            pHasErr = True
        End If
    End Sub
    Private Sub chkLogicalErrorFlag(pCol As eCols, pLCol As eLCols, objDR As System.Data.Common.DbDataReader,
                                str項目別エラー() As st取込エラー, ByRef pHasErr As Boolean, Optional pNgValue As String = "")
        If CDB.IsNull(objDR.Item(pLCol.ToString)) Then
            str項目別エラー(pCol).bln項目コード未登録 = True
            pHasErr = True
        End If
    End Sub
    ''' <summary>
    ''' Only the combined address flag is read here; a failure marks both 投票所住所_町字 and 投票所住所_番地号表記
    ''' as overlong in this row's error slots.
    ''' </summary>
    Friend Overrides Function HasLogicalError(ByRef objDR As System.Data.Common.DbDataReader, str項目別エラー() As st取込エラー) As Boolean
        Dim lHasErr As Boolean

        chkLogicalError(eCols.投票所住所_町字, eLCols.投票所住所_町字_番地号表記_ok, objDR, str項目別エラー, lHasErr, eCols.投票所住所_番地号表記)

        Return lHasErr
    End Function
    ''' <summary>
    ''' Builds a truncating expression and prefixes the column with pAlias and a dot when one is
    ''' given, so (投票所名, 200, "s") gives SUBSTRING(ISNULL(s.投票所名, ''), 1, 200); ToString("d") emits
    ''' the number, not the enum name.
    ''' </summary>
    Private Function sqlValueAnyString(pColumnName As eCols, pLen As eLens, Optional pAlias As String = "") As String
        Dim strAlias As String = If(pAlias.Length = 0, "", pAlias & ".")
        Dim strFormat = "SUBSTRING(ISNULL({0}{1}, ''), 1, {2})"
        Return String.Format(strFormat, strAlias, pColumnName.ToString, pLen.ToString("d"))
    End Function
    Private Function sqlNullSpaceAsZero(pColumnName As String) As String
        ' 明示的なゼロ()の身でない場合は、データ移行前提とする
        ' 文字列そのままの移行とする(NULLの場合は"0"に)
        Dim strFormat = "ISNULL(NULLIF(@Column, ''), '0')"
        Return strFormat.Replace("@Column", pColumnName)
    End Function
    Private Function sqlLogicalNumeric_(pColumnName As String, pColumnAlias As String _
                                        , pType As eTypeNumeric) As String
        Dim strFormat = "CASE WHEN ISNULL(@Column, '') = '' THEN -1 ELSE ISNULL(TRY_CONVERT(@type, @Column), -2) END @Alias"
        Return strFormat.Replace("@Column", pColumnName) _
                        .Replace("@type", pType.ToString) _
                        .Replace("@Alias", pColumnAlias)

    End Function
    Private Function sqlLogicalAnyString(pColumnName As String, pColumnAlias As eLCols, pMAxLen As Integer, Optional pNullAllowed As Boolean = True) As String
        Dim strNullNg = If(pNullAllowed, "", "WHEN LEN(ISNULL(@Column, '')) = 0 THEN @ng ")
        Dim strFormat = "CASE @NullNG WHEN LEN(ISNULL(@Column, '')) <= @MaxLen THEN @ok ELSE @ng END @Alias"
        Return strFormat.Replace("@NullNG", strNullNg) _
                        .Replace("@Column", pColumnName) _
                        .Replace("@MaxLen", pMAxLen.ToString) _
                        .Replace("@Alias", pColumnAlias.ToString) _
                        .Replace("@ok", mLogicalOK) _
                        .Replace("@ng", mLogicalNG)
    End Function
    ''' <summary>
    ''' Counts filtered rows whose 投票区コード is empty, NULL or longer than 10 characters; a nonzero cnt
    ''' fails the required check. A row whose 共通投票所フラグ is NULL is left out, because NULL &lt;&gt; 1
    ''' is not true in SQL.
    ''' </summary>
    Protected Overrides Function sqlChk必須() As String
        Dim strSql As New System.Text.StringBuilder

        strSql.Append("WITH cte AS(")
        strSql.Append("SELECT rownum")
        strSql.Append(", s.投票区コード")
        strSql.Append(", " & sqlLogicalAnyString("s.投票区コード", eLCols.投票区コード_ok, eLens.投票区コード_f, False))

        strSql.Append(" FROM @投票所マスタ s".Replace("@投票所マスタ", msテーブルwork))
        strSql.Append(" WHERE s.最新フラグ = '1' AND ISNULL(s.削除フラグ, '') IN ('', '0')")
        strSql.Append(" AND 共通投票所フラグ <> 1")
        ' The parenthesis opened here is closed by the next append, and the append after that
        ' closes the CTE.
        strSql.Append(" AND (" & sqlWhere())
        strSql.Append(")")
        strSql.Append(")")
        strSql.Append("SELECT COUNT(*) cnt FROM cte")
        strSql.Append(" WHERE " & eLCols.投票区コード_ok.ToString & " <> 1")
        Return strSql.ToString
    End Function

    ''' <summary>
    ''' Lists each 投票区コード shared by two or more filtered polling-place rows, with its count, so two
    ''' places in the same district count as a duplicate.
    ''' </summary>
    Protected Overrides Function sqlChk重複() As List(Of String)

        Dim lReturn As New List(Of String)
        Dim strSql As System.Text.StringBuilder

        strSql = New System.Text.StringBuilder
        strSql.Append("SELECT 投票区コード, COUNT(*) cnt FROM @投票所マスタ".Replace("@投票所マスタ", msテーブルwork))
        strSql.Append(" WHERE 最新フラグ = '1' AND ISNULL(削除フラグ, '') IN ('', '0')")
        strSql.Append(" AND 共通投票所フラグ <> 1")
        strSql.Append(" AND (" & sqlWhere() & ")")
        strSql.Append(" GROUP BY 投票区コード")
        strSql.Append(" HAVING COUNT(*) >= 2")
        lReturn.Add(strSql.ToString)


        Return lReturn
    End Function
    ''' <summary>
    ''' Shared row source for the logical check and the UPDATE. The address check adds the lengths
    ''' of 町字 and 番地号表記, so 120 + 90 = 210 gives 0 against the limit of 200. Both time columns come
    ''' back with NULL turned into '', so the later concatenation into 開設時間帯 cannot turn NULL as a
    ''' whole, which it would because NULL + text is NULL in SQL Server by default.
    ''' </summary>
    Private Function sql_論理チェック_selectdata() As String
        Dim strSql As New System.Text.StringBuilder

        strSql.Append("SELECT")
        strSql.Append(" s.rowNum")
        strSql.Append(", s.市区町村コード")
        strSql.Append(", s.投票区コード")
        strSql.Append(", " & sqlLogicalAnyString("s.投票区コード", eLCols.投票区コード_ok, eLens.投票区コード_l, True))
        strSql.Append(", s.投票所コード")
        strSql.Append(", " & sqlLogicalAnyString("s.投票所コード", eLCols.投票所コード_ok, eLens.投票所コード_l, True))
        strSql.Append(", s.指定都市_行政区等コード")
        strSql.Append(", s.投票所名")
        strSql.Append(", " & sqlLogicalAnyString("s.投票所名", eLCols.投票所名_ok, eLens.投票所名_l, True))
        strSql.Append(", s.期日前投票所フラグ")
        strSql.Append(", s.共通投票所フラグ")
        strSql.Append(", s.投票所住所_市区町村コード")
        strSql.Append(", s.投票所住所_町字コード")
        strSql.Append(", s.投票所住所_都道府県")
        strSql.Append(", s.投票所住所_市区郡町村名")
        strSql.Append(", s.投票所住所_町字")
        strSql.Append(", s.投票所住所_番地号表記")
        strSql.Append(", CASE WHEN (LEN(ISNULL(s.投票所住所_町字, '')) + LEN(ISNULL(s.投票所住所_番地号表記, ''))) <= 200 THEN 1 ELSE 0 END " & eLCols.投票所住所_町字_番地号表記_ok.ToString)
        strSql.Append(", s.投票所住所_方書")
        strSql.Append(", s.投票所電話番号")
        strSql.Append(", " & sqlLogicalAnyString("s.投票所電話番号", eLCols.投票所電話番号_ok, eLens.投票所電話番号_l, True))
        strSql.Append(", s.投票所案内図データ")
        strSql.Append(", s.投票所案内図データ_イメージデータパス")
        strSql.Append(", ISNULL(s.投票開始時刻, '') 投票開始時刻")
        strSql.Append(", " & sqlLogicalAnyString("s.投票開始時刻", eLCols.投票開始時刻_ok, eLens.投票開始時刻_l, True))
        strSql.Append(", ISNULL(s.投票終了時刻, '') 投票終了時刻")
        strSql.Append(", " & sqlLogicalAnyString("s.投票終了時刻", eLCols.投票終了時刻_ok, eLens.投票開始時刻_l, True))
        strSql.Append(", s.指定投票区")
        strSql.Append(", s.繰上投票_該当有無")
        strSql.Append(", s.繰上投票_投票日")
        strSql.Append(", s.最新フラグ")
        strSql.Append(", s.削除フラグ")
        strSql.Append(", s.操作者ID")
        strSql.Append(", s.操作年月日")
        strSql.Append(", s.操作時刻")

        strSql.Append(" FROM @投票所マスタ s".Replace("@投票所マスタ", msテーブルwork))
        strSql.Append(" WHERE s.最新フラグ = '1' AND ISNULL(s.削除フラグ, '') IN ('', '0')")
        strSql.Append(" AND 共通投票所フラグ <> 1")
        strSql.Append(" AND (" & sqlWhere() & ")")

        Return strSql.ToString
    End Function
    ''' <summary>
    ''' Returns an always-true condition that callers wrap in parentheses after AND, so it filters
    ''' nothing.
    ''' </summary>
    Private Function sqlWhere() As String
        Dim strSql As New System.Text.StringBuilder

        strSql.Append("1 = 1")
        Return strSql.ToString
    End Function
    ''' <summary>
    ''' The false 1=2 seed lets each check join as an OR clause; the result holds only rows failing
    ''' at least one length check, in RowNum order, for the caller to pass to HasLogicalError.
    ''' </summary>
    Protected Overrides Function sql_論理チェック() As String

        Dim strSql As New System.Text.StringBuilder

        strSql.Append("WITH cte AS(")
        strSql.Append(sql_論理チェック_selectdata())
        strSql.Append(")")

        strSql.Append("select * from cte ")
        strSql.Append(" where 1=2")
        strSql.Append(" or " & eLCols.投票区コード_ok.ToString & " <> 1")
        strSql.Append(" or " & eLCols.投票所コード_ok.ToString & " <> 1")

        strSql.Append(" or " & eLCols.投票所名_ok.ToString & " <> 1")
        strSql.Append(" or " & eLCols.投票所住所_町字_番地号表記_ok.ToString & " <> 1")

        strSql.Append(" or " & eLCols.投票所電話番号_ok.ToString & " <> 1")

        strSql.Append(" or " & eLCols.投票開始時刻_ok.ToString & " <> 1")
        strSql.Append(" or " & eLCols.投票終了時刻_ok.ToString & " <> 1")
        strSql.Append(" ORDER BY RowNum")

        Return strSql.ToString
    End Function
    ''' <summary>
    ''' Registration is a single UPDATE; nothing is truncated or inserted, so district rows without
    ''' a matching polling place keep their previous values.
    ''' </summary>
    Protected Overrides Function sql_登録() As List(Of String)

        Dim lReturn As New List(Of String)
        Dim strSql As System.Text.StringBuilder

        strSql = New System.Text.StringBuilder

        lReturn.Add(sql_update_tohyojo())

        Return lReturn
    End Function

    Private Function sql_insert_tohyojo() As String
        Dim strSql As New System.Text.StringBuilder

        strSql.Append("WITH cte AS(")
        strSql.Append(sql_論理チェック_selectdata())
        strSql.Append(")")

        strSql.Append("INSERT INTO @投票区情報".Replace("@投票区情報", DestTable))
        strSql.Append(" SELECT")
        strSql.Append(" s.投票区コード")
        strSql.Append(", '' 投票区名")
        strSql.Append(", " & sqlValueAnyString(eCols.投票所名, eLens.投票所名_f))
        Dim strval As String = "CASE WHEN LEN(s.投票開始時刻) > 0 OR LEN(s.投票終了時刻) > 0 THEN s.投票開始時刻 + '～' + s.投票終了時刻 ELSE '' END"
        strSql.Append(", SUBSTRING(@val, 1, @len) 開設時間帯".Replace("@val", strval).Replace("@len", eLens.投票開始時刻_終了時刻_f.ToString("d")))
        strSql.Append(", SUBSTRING(ISNULL(s.投票所住所_町字, '') + ISNULL(s.投票所住所_番地号表記, ''), 1, @len) 投票所住所_町字_番地号表記".Replace("@len", eLens.投票所名_f.ToString("d")))

        strSql.Append(", " & sqlValueAnyString(eCols.投票所電話番号, eLens.投票所電話番号_f))

        strSql.Append(", NULL FAX番号")
        strSql.Append(", '01' 開票区コード")
        strSql.Append(", CASE WHEN 指定投票区 = '1' THEN '1' ELSE '0' END 指定投票区")
        strSql.Append(", NULL 検索時背景色")
        strSql.Append(", getdate() UpdateTime")
        strSql.Append(", '634' UpdateUser")

        strSql.Append(" FROM cte s")

        Return strSql.ToString
    End Function

    ''' <summary>
    ''' Overwrites each 投票区情報 row whose 投票区コード appears among the filtered polling places. Times
    ''' 08:30 and 20:00 give 08:30～20:00, a start of 08:30 with an empty end gives 08:30～, and two
    ''' empty times give ''. Address parts are joined and cut to 200 characters, 電話番号 to 20, and
    ''' 指定投票区 becomes '1' only for '1'. If several source rows share a code, SQL Server applies only
    ''' one of them, so duplicates reported by sqlChk重複 leave the written values undetermined.
    ''' </summary>
    Private Function sql_update_tohyojo() As String
        Dim strSql As New System.Text.StringBuilder
        Dim strAlias As String = "s"

        strSql.Append("WITH cte AS(")
        strSql.Append(sql_論理チェック_selectdata())
        strSql.Append(")")

        strSql.Append(" UPDATE t")
        strSql.Append(" SET")
        strSql.Append(" 投票所名 = " & sqlValueAnyString(eCols.投票所名, eLens.投票所名_f, strAlias))

        Dim strval2 As String = "CASE WHEN LEN(s.投票開始時刻) > 0 OR LEN(s.投票終了時刻) > 0 THEN s.投票開始時刻 + '～' + s.投票終了時刻 ELSE '' END"
        strSql.Append(", 開設時間帯 = SUBSTRING(@val, 1, @len)".Replace("@val", strval2).Replace("@len", eLens.投票開始時刻_終了時刻_f.ToString("d")))

        strSql.Append(", 住所 = SUBSTRING(ISNULL(s.投票所住所_町字, '') + ISNULL(s.投票所住所_番地号表記, ''), 1, @len) ".Replace("@len", eLens.投票所名_f.ToString("d")))
        strSql.Append(", 電話番号 = " & sqlValueAnyString(eCols.投票所電話番号, eLens.投票所電話番号_f, strAlias))
        strSql.Append(", FAX番号 = NULL ")

        strSql.Append(", 指定投票区 = CASE WHEN s.指定投票区 = '1' THEN '1' ELSE '0' END ")
        strSql.Append(", 検索時背景色 = NULL ")

        strSql.Append(", UpdateTime = getdate()")
        strSql.Append(", UpdateUser = '634' ")

        ' The alias t names the target, so UPDATE t writes to DestTable while s refers to the CTE
        ' row.
        strSql.Append(String.Format(" FROM {0} AS t", DestTable))
        strSql.Append(String.Format(" INNER Join cte {0}", strAlias))
        strSql.Append(String.Format(" On t.投票区コード = {0}.投票区コード", strAlias))

        Return strSql.ToString
    End Function
End Class
End Namespace
