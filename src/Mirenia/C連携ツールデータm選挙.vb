' Loads election records from the 選挙 work table into 選挙情報 through a derived class of
' C連携ツールデータbase, which supplies the overridden hooks: a required-field count, a duplicate-code
' query, a per-row logical check and the final insert statements. Every query filters on 最新フラグ =
' '1' and a 削除フラグ of NULL, '' or '0', so the checks and the inserts see the same rows. The
' logical-check SELECT is shared between the error query and the final insert, so both see the
' same joins and date conversions.
Namespace Mirenia

Public Class C連携ツールデータm選挙
    Inherits C連携ツールデータbase
    Public Const DestTable As String = "選挙情報"
    Public Const DestTableID As String = "_di_選挙ID変換"
    ''' <summary>
    ''' Sets the shared base fields: the work table, the bulk format file, the data name and the
    ''' column used for duplicate detection.
    ''' </summary>
    Public Sub New(ByRef objAdoDB As CDB, pBulkPath As String)
        MyBase.New(objAdoDB, pBulkPath)
        msテーブルwork = "_di_選挙マスタ"
        mBulkFmtFile = "fmtSenkyo.xml"
        mDataName = DestTable
        mDupCheckColumn = "選挙投票コード"
        Debug.WriteLine("C連携ツールデータm選挙 New " & Now.ToString)
    End Sub
    ''' <summary>
    ''' Returns the eCols names in declared order, so position n in the result names the column
    ''' whose errors sit at index n of the per-item error array.
    ''' </summary>
    Friend Overrides Function ItemNames() As String()
        Return [Enum].GetNames(GetType(eCols))
    End Function
    ''' <summary>
    ''' The values 0 to 20 are indexes into the str項目別エラー array passed to HasLogicalError, so
    ''' reordering members moves errors to other columns.
    ''' </summary>
    Private Enum eCols
        市区町村コード = 0
        選挙投票コード = 1
        最新フラグ = 2
        選挙投票名称 = 3
        選挙種別 = 4
        公示告示日 = 5
        投票日 = 6
        名簿登録基準日 = 7
        住民基本台帳登録処理年月日 = 8
        移替停止日 = 9
        期日前投票開始年月日 = 10
        不在者投票交付開始年月日 = 11
        不在者投票交付終了年月日 = 12
        郵便等投票請求期限 = 13
        在外選挙交付開始年月日 = 14
        不在者投票受理開始年月日 = 15
        住民投票_署名簿審査日 = 16
        削除フラグ = 17
        操作者ID = 18
        操作年月日 = 19
        操作時刻 = 20
    End Enum
    ''' <summary>
    ''' Checks one row read from the sql_論理チェック result and sets per-column flags; it reports every
    ''' failing column rather than stopping at the first one. The date columns are checked against
    ''' the 1800/1/2 marker, while the SQL filter selects rows whose converted date is below
    ''' 1900/1/1.
    ''' </summary>
    Friend Overrides Function HasLogicalError(ByRef objDR As Common.DbDataReader, str項目別エラー() As st取込エラー) As Boolean
        Dim blnError As Boolean = False
        ' The length limit of 20 matches the SUBSTRING(…, 1, 20) applied on insert.
        If CDB.NullToSpace(objDR("選挙投票名称")).ToString.Length > 20 Then
            str項目別エラー(eCols.選挙投票名称).blnデータ長オーバー = True
            blnError = True
        End If

        ' 選挙種別mst is empty when the LEFT JOIN to 汎用マスタ with ID 'DICR2' finds no entry for the
        ' row's 選挙種別.
        If CDB.NullToSpace(objDR("選挙種別mst")).ToString.Length = 0 Then
            str項目別エラー(eCols.選挙種別).bln項目コード未登録 = True
            blnError = True
        End If
        If CDB.NullAsDate(objDR("公示告示日IsDate")) = #1800/1/2# Then
            str項目別エラー(eCols.公示告示日).bln日付形式不一致 = True
            blnError = True
        End If
        If CDB.NullAsDate(objDR("名簿登録基準日IsDate")) = #1800/1/2# Then
            str項目別エラー(eCols.名簿登録基準日).bln日付形式不一致 = True
            blnError = True
        End If
        If CDB.NullAsDate(objDR("期日前投票開始年月日IsDate")) = #1800/1/2# Then
            str項目別エラー(eCols.期日前投票開始年月日).bln日付形式不一致 = True
            blnError = True
        End If
        If CDB.NullAsDate(objDR("不在者投票交付開始年月日IsDate")) = #1800/1/2# Then
            str項目別エラー(eCols.不在者投票交付開始年月日).bln日付形式不一致 = True
            blnError = True
        End If
        If CDB.NullAsDate(objDR("不在者投票交付終了年月日IsDate")) = #1800/1/2# Then
            str項目別エラー(eCols.不在者投票交付終了年月日).bln日付形式不一致 = True
            blnError = True
        End If
        If CDB.NullAsDate(objDR("在外選挙交付開始年月日IsDate")) = #1800/1/2# Then
            str項目別エラー(eCols.在外選挙交付開始年月日).bln日付形式不一致 = True
            blnError = True
        End If
        If CDB.NullAsDate(objDR("不在者投票受理開始年月日IsDate")) = #1800/1/2# Then
            str項目別エラー(eCols.不在者投票受理開始年月日).bln日付形式不一致 = True
            blnError = True
        End If
        Return blnError
    End Function
    ''' <summary>
    ''' Counts current, undeleted rows that have no 選挙投票コード or whose converted 投票日 is before
    ''' 1900/1/1. SET DATEFORMAT ymd makes the date literal parse as year/month/day.
    ''' </summary>
    Protected Overrides Function sqlChk必須() As String
        Dim sb As New Text.StringBuilder
        sb.Append("SET DATEFORMAT ymd;")
        sb.Append("SELECT COUNT(*) cnt FROM @選挙マスタ".Replace("@選挙マスタ", msテーブルwork))
        sb.Append(" WHERE 最新フラグ = '1' AND ISNULL(削除フラグ, '') IN ('', '0')")
        sb.Append(" AND (")
        sb.Append("    (ISNULL(選挙投票コード, '') = '')")
        sb.Append(" OR (" & sqlLogicalDate("投票日", False, False, , "-1", "-2") & " < '1900/1/1')")
        sb.Append(" )")
        Return sb.ToString
    End Function
    ''' <summary>
    ''' Returns one query that lists each 選挙投票コード occurring two or more times among current rows.
    ''' For example, two rows with code 001 yield (001, 2). A duplicated code would match several
    ''' rows in the later join on the ID table.
    ''' </summary>
    Protected Overrides Function sqlChk重複() As List(Of String)
        Dim lst As New List(Of String)
        Dim sb As New Text.StringBuilder
        sb.Append("SELECT 選挙投票コード, COUNT(*) cnt FROM @選挙マスタ".Replace("@選挙マスタ", msテーブルwork))
        sb.Append(" WHERE 最新フラグ = '1' AND ISNULL(削除フラグ, '') IN ('', '0')")
        sb.Append(" GROUP BY 選挙投票コード")
        sb.Append(" HAVING COUNT(*) >= 2")
        lst.Add(sb.ToString)
        Return lst
    End Function
    ''' <summary>
    ''' Appends an alias, so for 公示告示日 the fragment ends in "公示告示日IsDate". HasLogicalError and
    ''' sql_insert_senkyo read these aliased names.
    ''' </summary>
    Private Function sqlLogicalDateMy(pColumnName As String) As String
        Return sqlLogicalDate(pColumnName, True, False, , "-1", "-2") & " " & pColumnName & "IsDate"
    End Function
    ''' <summary>
    ''' Builds the SELECT that is shared by the error query and the insert. It resolves 選挙種別 to
    ''' h.CodeS and then to 選挙種別マスタ fields. NULLIF turns an empty c_ad2 into NULL so the insert's
    ''' ISNULL default can apply.
    ''' </summary>
    Private Function sql_論理チェック_selectdata() As String
        Dim sb As New Text.StringBuilder
        sb.Append("SELECT")
        sb.Append(" e.rownum")
        sb.Append(", e.選挙投票コード")
        sb.Append(", e.投票日")
        sb.Append(", e.選挙種別")
        sb.Append(", h.CodeS 選挙種別mst")
        sb.Append(", e.選挙投票名称")
        sb.Append(", LEN(選挙投票名称) 選挙投票名称len")
        sb.Append(", k.c_seki 選挙名")
        sb.Append(", k.c_ad 選挙短縮名")
        sb.Append(", NULLIF(k.c_ad2, '') 執行日満年齢")
        sb.Append(", e.公示告示日")
        sb.Append(", " & sqlLogicalDateMy("公示告示日"))
        sb.Append(", e.名簿登録基準日")
        sb.Append(", " & sqlLogicalDateMy("名簿登録基準日"))
        sb.Append(", e.期日前投票開始年月日")
        sb.Append(", " & sqlLogicalDateMy("期日前投票開始年月日"))
        sb.Append(", e.不在者投票交付開始年月日")
        sb.Append(", " & sqlLogicalDateMy("不在者投票交付開始年月日"))
        sb.Append(", e.不在者投票交付終了年月日")
        sb.Append(", " & sqlLogicalDateMy("不在者投票交付終了年月日"))
        sb.Append(", e.在外選挙交付開始年月日")
        sb.Append(", " & sqlLogicalDateMy("在外選挙交付開始年月日"))
        sb.Append(", e.不在者投票受理開始年月日")
        sb.Append(", " & sqlLogicalDateMy("不在者投票受理開始年月日"))
        sb.Append(", e.市区町村コード")
        sb.Append(", e.最新フラグ")
        sb.Append(", e.住民基本台帳登録処理年月日")
        sb.Append(", e.移替停止日")
        sb.Append(", e.郵便等投票請求期限")
        sb.Append(", e.住民投票_署名簿審査日")
        sb.Append(", e.削除フラグ")
        sb.Append(", e.操作者ID")
        sb.Append(", e.操作年月日")
        sb.Append(", e.操作時刻")
        sb.Append(" FROM @選挙マスタ e".Replace("@選挙マスタ", msテーブルwork))
        sb.Append(" LEFT JOIN 汎用マスタ h on h.DataS = e.選挙種別 AND h.ID = 'DICR2'")
        sb.Append(" LEFT JOIN 選挙種別マスタ k on k.c_key = h.CodeS")
        sb.Append(" WHERE e.最新フラグ = '1' AND ISNULL(e.削除フラグ, '') IN ('', '0')")
        Return sb.ToString
    End Function
    ''' <summary>
    ''' "where 1=2" lets every condition be appended uniformly with OR. Only rows failing at least
    ''' one check are returned, ordered by RowNum.
    ''' </summary>
    Protected Overrides Function sql_論理チェック() As String
        Dim sb As New Text.StringBuilder
        sb.Append("WITH cte AS(")
        sb.Append(sql_論理チェック_selectdata)
        sb.Append(")")
        sb.Append("select * from cte ")
        sb.Append(" where 1=2")
        sb.Append(" OR LEN(ISNULL(選挙投票名称, '')) > 20")
        sb.Append(" OR 選挙種別mst is null")
        sb.Append(" OR 名簿登録基準日IsDate < '1900/1/1'")
        sb.Append(" OR 公示告示日IsDate < '1900/1/1'")
        sb.Append(" OR 期日前投票開始年月日IsDate < '1900/1/1'")
        sb.Append(" OR 不在者投票交付開始年月日IsDate < '1900/1/1'")
        sb.Append(" OR 不在者投票交付終了年月日IsDate < '1900/1/1'")
        sb.Append(" OR 在外選挙交付開始年月日IsDate < '1900/1/1'")
        sb.Append(" OR 不在者投票受理開始年月日IsDate < '1900/1/1'")
        sb.Append(" ORDER BY RowNum")
        Return sb.ToString
    End Function
    ''' <summary>
    ''' Order matters: both tables are emptied, then the ID table is filled before 選挙情報 because the
    ''' second insert joins to it for its ID.
    ''' </summary>
    Protected Overrides Function sql_登録() As List(Of String)
        Dim lstSQL As New List(Of String)
        Dim sb As New Text.StringBuilder
        lstSQL.Add("TRUNCATE TABLE @選挙ID変換;".Replace("@選挙ID変換", C連携ツールデータm選挙.DestTableID))
        lstSQL.Add("TRUNCATE TABLE @選挙情報;".Replace("@選挙情報", C連携ツールデータm選挙.DestTable))
        lstSQL.Add(sql_insert_id())
        lstSQL.Add(sql_insert_senkyo())
        Return lstSQL
    End Function

    ''' <summary>
    ''' ROW_NUMBER ordered by 選挙投票コード numbers the current rows from 1. For example, codes 003, 001
    ''' and 002 get IDs 3, 1 and 2. The INSERT has no column list, so the select order must match
    ''' the table's column order.
    ''' </summary>
    Private Function sql_insert_id() As String
        Dim sb As New Text.StringBuilder
        sb.Append("INSERT INTO @選挙ID変換".Replace("@選挙ID変換", C連携ツールデータm選挙.DestTableID))
        sb.Append(" SELECT")
        sb.Append(" ROW_NUMBER()OVER(ORDER BY 選挙投票コード) AS rownumber")
        sb.Append(", ek.c_swk 名簿区分")
        sb.Append(", 選挙投票コード")
        sb.Append(", 投票日")
        sb.Append(", GETDATE()")
        sb.Append(", '634'")
        sb.Append(" FROM @選挙マスタ e".Replace("@選挙マスタ", msテーブルwork))
        sb.Append(" LEFT JOIN 汎用マスタ h on h.DataS = e.選挙種別 AND h.ID = 'DICR2'")
        sb.Append(" LEFT JOIN 選挙種別マスタ ek on ek.c_key = h.CodeS")
        sb.Append(" WHERE e.最新フラグ = '1' AND ISNULL(e.削除フラグ, '') IN ('', '0');")
        Return sb.ToString
    End Function
    ''' <summary>
    ''' Reuses the logical-check SELECT as a CTE, so the IsDate conversions are inserted instead of
    ''' the raw text. The INSERT has no column list, so the positions must match the 選挙情報 columns.
    ''' </summary>
    Private Function sql_insert_senkyo() As String
        Dim sb As New Text.StringBuilder
        sb.Append("WITH cte AS(")
        sb.Append(sql_論理チェック_selectdata)
        sb.Append(")")
        sb.Append("INSERT INTO @選挙情報".Replace("@選挙情報", C連携ツールデータm選挙.DestTable))
        sb.Append(" SELECT")
        sb.Append(" i.ID")
        sb.Append(", e.投票日")
        sb.Append(", 選挙種別mst")
        sb.Append(", SUBSTRING(e.選挙投票名称, 1, 20) 選挙投票名称")
        sb.Append(", 選挙名")
        sb.Append(", 選挙短縮名")
        sb.Append(", 公示告示日IsDate")
        sb.Append(", 在外選挙交付開始年月日IsDate")
        sb.Append(", 不在者投票交付開始年月日IsDate")
        sb.Append(", 不在者投票交付終了年月日IsDate")
        sb.Append(", 不在者投票受理開始年月日IsDate")
        sb.Append(", 期日前投票開始年月日IsDate")
        sb.Append(", 名簿登録基準日ISDate")
        ' When the election-type master gives no age (NULL or an empty string), '18' is stored.
        sb.Append(", ISNULL(執行日満年齢, '18') 執行日満年齢")
        sb.Append(", NULL 予備１")
        sb.Append(", NULL 予備２")
        sb.Append(", NULL 予備３")
        sb.Append(", GETDATE() _sysdate")
        ' Single quotes in mUserID are doubled so the value stays one SQL string literal.
        sb.Append(", '" & Replace(mUserID, "'", "''") & "' _user")
        sb.Append(" FROM cte e")
        ' A LEFT JOIN leaves ID NULL for any row without a match in the ID table.
        sb.Append(" LEFT JOIN @選挙ID変換 i on i.選挙投票コード = e.選挙投票コード".Replace("@選挙ID変換", C連携ツールデータm選挙.DestTableID))
        sb.Append(" WHERE e.最新フラグ = '1' AND ISNULL(e.削除フラグ, '') IN ('', '0')")
        Return sb.ToString
    End Function

End Class

End Namespace
