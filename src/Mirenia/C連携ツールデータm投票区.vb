' Builds the SQL Server statements that check voting-district rows from a bulk-loaded work table
' and load them into 投票区情報, supplying them to the base class through overridden query builders.
' Every query reads only current rows (最新フラグ = '1') whose 削除フラグ is NULL, empty or '0'. The
' required check counts rows whose code is empty or longer than 10 characters, and the duplicate
' check lists codes that appear two or more times. The logical check returns rows whose code is
' over 5 or whose name is over 10 characters, and HasLogicalError maps these onto per-column error
' flags. Registration truncates the destination and then reinserts from the same filtered row set.
Namespace Mirenia
Public Class C連携ツールデータm投票区
    Inherits C連携ツールデータbase
    ''' <summary>
    ''' Flag values written by the generated CASE expressions; chkLogicalError treats anything other
    ''' than mLogicalOK as a failure.
    ''' </summary>
    Const mLogicalOK = "1"
    Const mLogicalNG = "0"
    ''' <summary>
    ''' Destination table; both the TRUNCATE and the INSERT built for sql_登録 target it.
    ''' </summary>
    Public Const DestTable As String = "投票区情報"

    Public Sub New(ByRef objAdoDB As CDB, pBulkPath As String)
        MyBase.New(objAdoDB, pBulkPath)
        ' Sets the base-class fields for this data kind: the work table every query below reads,
        ' the bulk format file, the display name and the duplicate-check column, which matches the
        ' GROUP BY in sqlChk重複.
        msテーブルwork = "_di_投票区マスタ"
        mBulkFmtFile = "fmtTohyoku.xml"
        mDataName = DestTable
        mDupCheckColumn = "投票区コード"
        Debug.WriteLine("C連携ツールデータm投票区 New " & Now.ToString())
    End Sub
#Region "Column Structure"
    ''' <summary>
    ''' Work-table column order; each member's ordinal is also its index into str項目別エラー, so
    ''' reordering members changes which error slot a column reports into.
    ''' </summary>
    Private Enum eCols
        市区町村コード          ' NUMBER (Long)
        投票区コード            ' NUMBER (Long)
        最新フラグ              ' NUMBER (Integer)
        指定都市_行政区等コード ' NUMBER (Long)
        選挙区コード            ' Text     20
        投票区名                ' Text    255
        削除フラグ              ' Text      1
        操作者ID                ' Text      8(NotSet)?
        操作年月日              ' Number    7
        操作時刻                ' Number    4
    End Enum
    ''' <summary>
    ''' Aliases of the 0/1 check columns; the SQL builders emit them through ToString and
    ''' chkLogicalError reads them back by the same name, so a rename changes both sides together.
    ''' </summary>
    Private Enum eLCols
        投票区コード_ok
        投票区名_ok
    End Enum
#End Region
#Region "Column Length"
    ''' <summary>
    ''' _l lengths are the logical-check limits, and _f lengths are the looser limits used by the
    ''' required check and by truncation on insert; a 150-character name fails the 10 check yet fits
    ''' within the 200 used when inserting.
    ''' </summary>
    Private Enum eLens
        投票区コード_l = 5
        投票区コード_f = 10
        投票区名_l = 10
        投票区名_f = 200
    End Enum
#End Region

    ''' <summary>
    ''' Column names in declaration order, which is the same order as the error-slot indexes.
    ''' </summary>
    Friend Overrides Function ItemNames() As String()
        Return System.Enum.GetNames(GetType(eCols))
    End Function
    ''' <summary>
    ''' Marks pCol, and pCol2 unless it is the default -1, as overlong when the alias column in the
    ''' current row is not "1"; pHasErr is only ever set to True, so several checks can share one
    ''' flag.
    ''' </summary>
    Private Sub chkLogicalError(pCol As eCols, pLCol As eLCols, objDR As System.Data.Common.DbDataReader,
                                str項目別エラー() As st取込エラー, ByRef pHasErr As Boolean, Optional pCol2 As eCols = -1)
        If CDB.NullToSpaceS(objDR.Item(pLCol.ToString)) <> mLogicalOK Then
            str項目別エラー(pCol).blnデータ長オーバー = True
            If Not pCol2 = -1 Then str項目別エラー(pCol2).blnデータ長オーバー = True
            pHasErr = True
        End If
    End Sub
    ''' <summary>
    ''' lHasErr starts False and becomes True if the code check or the name check failed on this row
    ''' of the logical-check result.
    ''' </summary>
    Friend Overrides Function HasLogicalError(ByRef objDR As System.Data.Common.DbDataReader, str項目別エラー() As st取込エラー) As Boolean
        Dim lHasErr As Boolean
        chkLogicalError(eCols.投票区コード, eLCols.投票区コード_ok, objDR, str項目別エラー, lHasErr, eCols.投票区コード)
        chkLogicalError(eCols.投票区名, eLCols.投票区名_ok, objDR, str項目別エラー, lHasErr, eCols.投票区名)
        Return lHasErr
    End Function
    ''' <summary>
    ''' Builds an unqualified truncating expression; ToString("d") emits the enum's number rather
    ''' than its name, so (投票区名, 投票区名_f) gives SUBSTRING(ISNULL(投票区名, ''), 1, 200).
    ''' </summary>
    Private Function sqlValueAnyString(pColumnName As eCols, pLen As eLens) As String
        Dim strFormat = "SUBSTRING(ISNULL(@Column, ''), 1, @len)"
        Return strFormat.Replace("@Column", pColumnName.ToString) _
                        .Replace("@len", pLen.ToString("d"))
    End Function

    ''' <summary>
    ''' Builds a CASE aliased as pColumnAlias that is 1 when the column, with NULL counted as empty,
    ''' has at most pMAxLen characters and 0 otherwise. With pNullAllowed False an extra leading
    ''' WHEN makes an empty value 0, e.g. limit 10 gives CASE WHEN LEN(ISNULL(s.投票区コード, '')) = 0
    ''' THEN 0 WHEN LEN(ISNULL(s.投票区コード, '')) &lt;= 10 THEN 1 ELSE 0 END 投票区コード_ok.
    ''' </summary>
    Private Function sqlLogicalAnyString(pColumnName As String, pColumnAlias As eLCols, pMAxLen As Integer, Optional pNullAllowed As Boolean = True) As String
        Dim strNullNg = If(pNullAllowed, "", "WHEN LEN(ISNULL(@Column, '')) = 0 THEN @ng ")
        Dim strFormat = "CASE @NullNG WHEN LEN(ISNULL(@Column, '')) <= @MaxLen THEN @ok ELSE @ng END @Alias"
        ' @NullNG is replaced first because its text brings in @Column and @ng, which the later
        ' replacements then fill.
        Return strFormat.Replace("@NullNG", strNullNg) _
                        .Replace("@Column", pColumnName) _
                        .Replace("@MaxLen", pMAxLen.ToString) _
                        .Replace("@Alias", pColumnAlias.ToString) _
                        .Replace("@ok", mLogicalOK) _
                        .Replace("@ng", mLogicalNG)
    End Function
    ''' <summary>
    ''' Returns one count query; a nonzero cnt means at least one current row has an empty or NULL
    ''' code or one longer than 10 characters.
    ''' </summary>
    Protected Overrides Function sqlChk必須() As String
        Dim strSql As New System.Text.StringBuilder

        strSql.Append("WITH cte AS(")
        strSql.Append("SELECT rownum")
        strSql.Append(", s.投票区コード")
        strSql.Append(", " & sqlLogicalAnyString("s.投票区コード", eLCols.投票区コード_ok, eLens.投票区コード_f, False))
        strSql.Append(String.Format(" FROM {0} s", msテーブルwork))
        strSql.Append(" WHERE s.最新フラグ = '1' AND ISNULL(s.削除フラグ, '') IN ('', '0')")
        strSql.Append(")")
        strSql.Append("SELECT COUNT(*) cnt FROM cte")
        ' Comparing the '0'/'1' flag with the number 1 relies on SQL Server converting the string
        ' to an integer.
        strSql.Append(" WHERE " & eLCols.投票区コード_ok.ToString & " <> 1")
        Return strSql.ToString
    End Function

    ''' <summary>
    ''' Returns a single query listing each code found on two or more current rows, with its count;
    ''' an empty result means there are no duplicates.
    ''' </summary>
    Protected Overrides Function sqlChk重複() As List(Of String)

        Dim lReturn As New List(Of String)
        Dim strSql As System.Text.StringBuilder

        strSql = New System.Text.StringBuilder
        strSql.Append("SELECT 投票区コード, COUNT(*) cnt FROM @投票区マスタ".Replace("@投票区マスタ", msテーブルwork))
        strSql.Append(" WHERE 最新フラグ = '1' AND ISNULL(削除フラグ, '') IN ('', '0')")
        strSql.Append(" GROUP BY 投票区コード")
        strSql.Append(" HAVING COUNT(*) >= 2")
        lReturn.Add(strSql.ToString)

        Return lReturn
    End Function
    ''' <summary>
    ''' Shared row source for the logical check and the insert: work-table columns plus the two 0/1
    ''' length flags, restricted to current, non-deleted rows. Both flags allow empty values, so a
    ''' blank code passes here and is caught only by the required check.
    ''' </summary>
    Private Function sql_論理チェック_selectdata() As String
        Dim strSql As New System.Text.StringBuilder

        strSql.Append("SELECT")
        strSql.Append(" s.rowNum")
        strSql.Append(", s.市区町村コード")
        strSql.Append(", s.投票区コード")
        strSql.Append(", " & sqlLogicalAnyString("s.投票区コード", eLCols.投票区コード_ok, eLens.投票区コード_l, True))
        strSql.Append(", s.指定都市_行政区等コード")
        strSql.Append(", s.選挙区コード")
        strSql.Append(", s.投票区名")
        strSql.Append(", " & sqlLogicalAnyString("s.投票区名", eLCols.投票区名_ok, eLens.投票区名_l, True))
        strSql.Append(", s.最新フラグ")
        strSql.Append(", s.削除フラグ")
        strSql.Append(", s.操作者ID")
        strSql.Append(", s.操作年月日")
        strSql.Append(", s.操作時刻")

        strSql.Append(" FROM @投票区マスタ s".Replace("@投票区マスタ", msテーブルwork))
        strSql.Append(" WHERE s.最新フラグ = '1' AND ISNULL(s.削除フラグ, '') IN ('', '0')")

        Return strSql.ToString
    End Function
    ''' <summary>
    ''' WHERE 1=2 is a false seed so that each check can be appended as an OR clause; only rows
    ''' failing a length check come back, in RowNum order, for HasLogicalError to read.
    ''' </summary>
    Protected Overrides Function sql_論理チェック() As String

        Dim strSql As New System.Text.StringBuilder

        strSql.Append("WITH cte AS(")
        strSql.Append(sql_論理チェック_selectdata())
        strSql.Append(")")

        strSql.Append("select * from cte ")
        strSql.Append(" where 1=2")
        strSql.Append(" or " & eLCols.投票区コード_ok.ToString & " <> 1")
        strSql.Append(" or " & eLCols.投票区名_ok.ToString & " <> 1")
        strSql.Append(" ORDER BY RowNum")

        Return strSql.ToString
    End Function
    ''' <summary>
    ''' Order matters: the TRUNCATE empties 投票区情報 before the INSERT, so the table ends up holding
    ''' exactly the rows the insert selects.
    ''' </summary>
    Protected Overrides Function sql_登録() As List(Of String)

        Dim lReturn As New List(Of String)
        Dim strSql As System.Text.StringBuilder

        strSql = New System.Text.StringBuilder

        lReturn.Add("TRUNCATE TABLE @投票区情報;".Replace("@投票区情報", DestTable))
        '投票区情報の登録SQL作成
        lReturn.Add(sql_insert_tohyoku())

        Return lReturn
    End Function

    ''' <summary>
    ''' Copies each current row's code, its name cut to 200 characters, a fixed 開票区コード of '01', the
    ''' server time and a fixed UpdateUser of '634'; the CTE applies the same row filter as the
    ''' logical check.
    ''' </summary>
    Private Function sql_insert_tohyoku() As String
        Dim strSql As New System.Text.StringBuilder

        strSql.Append("WITH cte AS(")
        strSql.Append(sql_論理チェック_selectdata())
        strSql.Append(")")

        strSql.Append("INSERT INTO @投票区情報".Replace("@投票区情報", DestTable))
        strSql.Append("(")
        strSql.Append(" 投票区コード")
        strSql.Append(", 投票区名")
        strSql.Append(", 開票区コード")
        strSql.Append(", UpdateTime")
        strSql.Append(", UpdateUser")
        strSql.Append(")")
        strSql.Append(" SELECT")
        strSql.Append(" s.投票区コード")
        strSql.Append(", " & sqlValueAnyString(eCols.投票区名, eLens.投票区名_f))
        strSql.Append(", '01' 開票区コード")
        strSql.Append(", getdate() UpdateTime")
        strSql.Append(", '634' UpdateUser")

        strSql.Append(" FROM cte s")

        Return strSql.ToString
    End Function
End Class
End Namespace
