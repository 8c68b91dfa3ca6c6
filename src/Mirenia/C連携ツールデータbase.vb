' Defines an abstract base for loading a delimited link file into a SQL Server work table,
' checking it and registering it, with subclasses supplying every table-specific SQL text.
' ReadFile and 登録_ both pass a list of statements to _SQL実行Async, which runs the whole list inside
' one serializable transaction. The check methods read through データ抽出CAsync and report through
' stResult. Failures are recorded in the inherited 発生例外 and 実行SQL. mAffectedCount is overwritten
' by each executed statement, so a caller sees the row count of the last statement in a batch. The
' sqlLogical helpers build CASE expressions in which -1 marks an empty source value and -2 marks
' an unparseable one.
Option Explicit On
Option Strict On
Imports System.Text
Imports System.Data.Common
Imports Mirenia.MessageDialog

Namespace Mirenia
Public MustInherit Class C連携ツールデータbase
    Inherits C管理ベース

    ''' <summary>
    ''' When True, SqlBulkinsert leaves out the FORMAT = 'CSV' option.
    ''' </summary>
    Dim mDebug_SqlOld As Boolean = False

    ''' <summary>
    ''' Holds the last exception caught by the check methods. _SQL実行Async declares its own local
    ''' variable with this name, so its errors never reach this field.
    ''' </summary>
    Protected mEx As Exception

    Protected Const debugPrefix As String = ""

    Protected mEncoding As System.Text.Encoding




    ''' <summary>
    ''' Gates logSql; when it is True, mobjログ must be set or logging will fail.
    ''' </summary>
    Protected Friend mDebug As Boolean = False

    Protected Friend mobjログ As Cホストデータ取り込みログ

    Protected mUserID As String = "634"
    ''' <summary>
    ''' Set by SQL実行EX and SQL実行ExAsync from the statement's affected-row count, and read back
    ''' through AffectedCount.
    ''' </summary>
    Protected mAffectedCount As Integer

    ''' <summary>
    ''' Inserted into user-facing error messages so they name the data being imported.
    ''' </summary>
    Protected Friend mDataName As String = ""
    ''' <summary>
    ''' Column description placed in duplicate-check messages.
    ''' </summary>
    Protected mDupCheckColumn As String = ""
    ''' <summary>
    ''' File name of the BULK INSERT format file, combined with mBulkPath in ReadFile.
    ''' </summary>
    Protected mBulkFmtFile As String = ""
    Private mBulkPath As String = ""


    ''' <summary>
    ''' Default invalid marker for sqlLogicalTime; it is a quoted SQL string literal rather than the
    ''' bare number -2 used by the other helpers.
    ''' </summary>
    Protected Const cInvalidStr As String = "'-2'"
    ''' <summary>
    ''' Work table that ReadFile truncates and then bulk-loads.
    ''' </summary>
    Protected msテーブルwork As String = Nothing

    Protected ファイルパス As String = Nothing

    ''' <summary>
    ''' Must return one query whose first row has a column named cnt holding the number of bad rows.
    ''' </summary>
    Protected MustOverride Function sqlChk必須() As String
    ''' <summary>
    ''' Each query should return one row per duplicate; any returned row counts as an error.
    ''' </summary>
    Protected MustOverride Function sqlChk重複() As List(Of String)
    Protected MustOverride Function sql_論理チェック() As String
    Friend MustOverride Function ItemNames() As String()
    Friend MustOverride Function HasLogicalError(ByRef objDR As System.Data.Common.DbDataReader, str項目別エラー() As st取込エラー) As Boolean

    ''' <summary>
    ''' objAdoDB goes to the base class. The transactional paths below use AppGlobal.DB instead.
    ''' </summary>
    Public Sub New(ByRef objAdoDB As CDB, pBulkPath As String)
        MyBase.New(objAdoDB)
        mBulkPath = pBulkPath
        Debug.WriteLine("Cホスト転送管理 New " & Now.ToString())
    End Sub

#Region "Sql"

    Protected MustOverride Function sql_登録() As List(Of String)
    Protected Enum eTypeNumeric
        bigint = 0
        int = 1
        smallint = 2
        tinyint = 3
    End Enum
    ''' <summary>
    ''' Builds a CASE expression that turns a text column into a date, or into a yyyymmdd integer
    ''' through style 112 when pAsInt is set. An empty value yields the null marker, and a length
    ''' other than 10 or a failed TRY_CONVERT yields the invalid marker. With pAsInt False, fixed
    ''' sentinel dates replace -1 and -2.
    ''' </summary>
    Protected Function sqlLogicalDate(pColumnName As String, Optional pNullAllowed As Boolean = True _
                                      , Optional pAsInt As Boolean = True _
                                      , Optional pC2 As String = "" _
                                      , Optional pNull As String = "-1" _
                                      , Optional pInvalid As String = "-2") As String
        Dim sql As New StringBuilder()
        Dim where As New StringBuilder()
        where.Append("CASE")
        where.Append(" WHEN ISNULL(@Column, '') = '' THEN @null")
        where.Append(" WHEN LEN(@Column) <> 10 THEN @invalid")
        where.Append(" ELSE ISNULL(")
        If pAsInt Then
            where.Append(" CAST(")
            where.Append(" CONVERT(VARCHAR(8),")
            where.Append(" TRY_CONVERT(DATE, @dateString)")
            where.Append(", 112)")
            where.Append("AS INT)")
        Else
            where.Append(" TRY_CONVERT(DATE, @dateString)")
        End If
        where.Append(", @invalid)")
        where.Append(" END")

        ' The length test always uses pColumnName, while the conversion uses pC2 when it is given.
        ' This lets a caller test one expression and convert another.
        If pC2 = "" Then pC2 = pColumnName

        ' If nulls are allowed, NULL is returned for empty input. Otherwise pNull is used for
        ' integer output and a sentinel date for date output.
        Dim strNull As String = If(pNullAllowed, "NULL", If(pAsInt, pNull, "CONVERT(DATE, '1800/1/1')")).ToString
        Dim strInvalid As String = If(pAsInt, pInvalid, "CONVERT(DATE, '1800/1/2')").ToString()
        ' Replace order matters only in that each placeholder is distinct. A column name that
        ' itself contained a placeholder token would be rewritten.
        Return where.ToString.Replace("@Column", pColumnName).Replace("@null", strNull).Replace("@invalid", strInvalid).Replace("@dateString", pC2)
    End Function
    ''' <summary>
    ''' Empty input yields pNull (NULL by default). Text that TRY_CONVERT cannot read as TIME yields
    ''' pInvalid.
    ''' </summary>
    Protected Function sqlLogicalTime(pColumnName As String _
                                      , Optional pNull As String = "NULL" _
                                      , Optional pInvalid As String = cInvalidStr) As String
        Dim sql As New StringBuilder()
        Dim where As New StringBuilder()
        Const Sql_Convert As String = "CONVERT(TIME, @Column)"
        Const Sql_TryConvert As String = "TRY_" & Sql_Convert

        where.Append("CASE")
        where.Append(" WHEN ISNULL(@Column, '') = '' THEN @null")
        where.Append(" ELSE ISNULL(")
        where.Append(" " & Sql_TryConvert)
        where.Append(", @invalid)")
        where.Append(" END")

        Return where.ToString.Replace("@Column", pColumnName).Replace("@null", pNull).Replace("@invalid", pInvalid)
    End Function
    ''' <summary>
    ''' Example: column X, alias Y and smallint give "CASE WHEN ISNULL(X, '') = '' THEN -1 ELSE
    ''' ISNULL(TRY_CONVERT(smallint, X), -2) END Y". A value of 70000 overflows smallint, so
    ''' TRY_CONVERT returns NULL and the expression yields -2.
    ''' </summary>
    Protected Function sqlLogicalNumeric(pColumnName As String, pColumnAlias As String, pType As eTypeNumeric) As String
        Dim sqlA As String = "CASE WHEN ISNULL(@Column, '') = '' THEN -1 ELSE ISNULL(TRY_CONVERT(@type, @Column), -2) END @Alias"
        ' The enum member name is written directly as the SQL type, so enum names must match SQL
        ' Server type names.
        Return sqlA.Replace("@Column", pColumnName).Replace("@type", pType.ToString()).Replace("@Alias", pColumnAlias)
    End Function
#End Region

    Protected Function 転送データ抽出(strSql As String, ByRef objDR As System.Data.Common.DbDataReader) As Boolean

        Return False
    End Function


    Private ReadOnly Property AffectedCount As Integer
        Get
            Return mAffectedCount
        End Get
    End Property

    ''' <summary>
    ''' Synchronous counterpart of SQL実行ExAsync. Any failure is rethrown as ExceptionDbUpdate
    ''' carrying the SQL text.
    ''' </summary>
    Private Function SQL実行EX(strSql As String, ByRef objCommand As DbCommand) As Boolean
        Dim exDbRet As ExceptionDbUpdate = Nothing
        Dim intCount As Integer = 0
        Try
            objCommand.CommandText = strSql
            mAffectedCount = objCommand.ExecuteNonQuery()
        Catch ex As Exception
            exDbRet = New ExceptionDbUpdate(ex.Message, ex, strSql)
        End Try

        If exDbRet IsNot Nothing Then Throw exDbRet
        Return True
    End Function

    ''' <summary>
    ''' Returns -1 only for Nothing. A non-null value that does not parse gives 0, because
    ''' Integer.TryParse writes 0 to its output on failure.
    ''' </summary>
    Private Function objToint(pObj As Object) As Integer
        Dim intRet As Integer = -1
        If pObj IsNot Nothing Then
            Integer.TryParse(pObj.ToString, intRet)
        End If
        Return intRet
    End Function

    ''' <summary>
    ''' FIRSTROW = 2 skips the header line, CODEPAGE 65001 reads UTF-8, and MAXERRORS = 0 makes the
    ''' first bad row fail the load. Quotes in the paths are doubled, so a'b becomes a''b inside the
    ''' literal. The table name is inserted as is.
    ''' </summary>
    Private Function SqlBulkinsert(pTable As String, pFilePath As String, pFmtFilePath As String, pErrFilePath As String) As String
        Dim sql As New System.Text.StringBuilder()
        sql.Append("BULK INSERT @table")
        sql.Append(" FROM '@FilePath'")
        sql.Append(" WITH (")
        sql.Append(" FIRSTROW = 2")
        If Not mDebug_SqlOld Then
            sql.Append(", FORMAT = 'CSV'")
        End If
        sql.Append(", FORMATFILE = '@FmtFilePath'")
        sql.Append(", CODEPAGE = '65001'")
        sql.Append(", FIELDTERMINATOR =','")
        sql.Append(", ROWTERMINATOR = '\n'")
        sql.Append(", MAXERRORS = 0")
        sql.Append(", ERRORFILE = '@ErrFilePath'")
        sql.Append(");")

        Return sql.Replace("@table", pTable).Replace("@FilePath", If(pFilePath, "").Replace("'", "''")).Replace("@FmtFilePath", If(pFmtFilePath, "").Replace("'", "''")).Replace("@ErrFilePath", If(pErrFilePath, "").Replace("'", "''")).ToString
    End Function

    ''' <summary>
    ''' When pStart is False the pSql text is not written, so both normal and error completions log
    ''' the same "sql end" line.
    ''' </summary>
    Private Sub logSql(pSql As String, pStart As Boolean)
        If Not mDebug Then Return
        mobjログ.単純ログ出力(If(pStart, "sql start:" & pSql, "sql end"), True, False)
    End Sub
    ''' <summary>
    ''' Per-row validation flags; only str投票情報論理エラー carries text.
    ''' </summary>
    Friend Structure st取込エラー
        Dim bln必須項目未設定 As Boolean
        Dim bln該当値以外 As Boolean
        Dim bln日付形式不一致 As Boolean
        Dim blnデータ長オーバー As Boolean
        Dim bln項目コード未登録 As Boolean
        Dim bln異動事由なし As Boolean
        Dim bln全角項目半角あり As Boolean
        Dim bln非数値データ As Boolean
        Dim bln郵便番号形式不一致 As Boolean
        Dim bln投票情報論理エラー As Boolean
        Dim str投票情報論理エラー As String
        Dim bln取込項目マスタ不正 As Boolean
        Friend Sub エラークリア()

        End Sub

        ''' <summary>
        ''' Returns True when any of the eleven Boolean flags is set. In that case it ORs each flag
        ''' into obj取込エラー, which is passed ByRef, so the caller accumulates errors across rows. The
        ''' logical-error message is replaced only when the current row has that error, so the last
        ''' such row's text wins.
        ''' </summary>
        Friend Function Isエラー(ByRef obj取込エラー As st取込エラー) As Boolean
            Dim ret As Boolean = False
            If (Me.blnデータ長オーバー = True) Or _
                (Me.bln該当値以外 = True) Or _
                (Me.bln項目コード未登録 = True) Or _
                (Me.bln取込項目マスタ不正 = True) Or _
                (Me.bln日付形式不一致 = True) Or _
                (Me.bln必須項目未設定 = True) Or _
                (Me.bln異動事由なし = True) Or _
                (Me.bln全角項目半角あり = True) Or _
                (Me.bln非数値データ = True) Or _
                (Me.bln郵便番号形式不一致 = True) Or _
                (Me.bln投票情報論理エラー = True) Then
                ret = True
                If IsNothing(obj取込エラー) = False Then

                    'エラーフラグを過去の行とマージする

                    obj取込エラー.blnデータ長オーバー = obj取込エラー.blnデータ長オーバー Or Me.blnデータ長オーバー
                    obj取込エラー.bln該当値以外 = obj取込エラー.bln該当値以外 Or Me.bln該当値以外
                    obj取込エラー.bln項目コード未登録 = obj取込エラー.bln項目コード未登録 Or Me.bln項目コード未登録
                    obj取込エラー.bln取込項目マスタ不正 = obj取込エラー.bln取込項目マスタ不正 Or Me.bln取込項目マスタ不正
                    obj取込エラー.bln日付形式不一致 = obj取込エラー.bln日付形式不一致 Or Me.bln日付形式不一致
                    obj取込エラー.bln必須項目未設定 = obj取込エラー.bln必須項目未設定 Or Me.bln必須項目未設定
                    obj取込エラー.bln異動事由なし = obj取込エラー.bln異動事由なし Or Me.bln異動事由なし
                    obj取込エラー.bln全角項目半角あり = obj取込エラー.bln全角項目半角あり Or Me.bln全角項目半角あり
                    obj取込エラー.bln非数値データ = obj取込エラー.bln非数値データ Or Me.bln非数値データ
                    obj取込エラー.bln郵便番号形式不一致 = obj取込エラー.bln郵便番号形式不一致 Or Me.bln郵便番号形式不一致
                    obj取込エラー.bln投票情報論理エラー = obj取込エラー.bln投票情報論理エラー Or Me.bln投票情報論理エラー
                    If Me.bln投票情報論理エラー Then
                        obj取込エラー.str投票情報論理エラー = Me.str投票情報論理エラー
                    End If
                End If
            End If
            Return ret
        End Function
    End Structure
#Region "Async"

    ''' <summary>
    ''' The caller owns the returned reader and must close it. Errors are logged and rethrown
    ''' unchanged.
    ''' </summary>
    Protected Async Function 転送データ抽出Async(strSql As String) As Task(Of DbDataReader)
        Dim blnRet As Boolean = False
        Dim ret As New stResult()
        Dim objDR As DbDataReader = Nothing
        Try
            logSql(strSql, True)
            objDR = Await データ抽出CAsync(strSql, 300)
            logSql("", False)
        Catch ex As Exception
            logSql("Error End", False)
            Throw
        End Try
        Return objDR
    End Function


    '前処理Async
    Friend Async Function Chk必須Async2() As Task(Of stResult)
        Dim sql As String = sqlChk必須()
        Dim ret As New stResult()
        Dim objDR As DbDataReader = Nothing
        Dim cnt As Integer = 0
        Try
            logSql(sql, True)
            objDR = Await データ抽出CAsync(sql, 300)
            logSql("", False)
            If objDR Is Nothing Then
                ret.hasError = True
                ret.message = "必須チェック用データ抽出でエラーが発生しました。"
                ret.ex = 発生例外
                ret.sql = 実行SQL
            Else
                cnt = 0
                ' If no row comes back, cnt stays 0 and the check passes. A non-numeric cnt also
                ' leaves 0.
                If Await objDR.ReadAsync() Then Integer.TryParse(objDR("cnt").ToString(), cnt)
                If 1 > cnt Then
                    'エラーなし
                Else
                    ret.hasError = True
                    ret.message = "必須項目が未設定または不正のデータが" & cnt.ToString & "件あります。"
                    ret.valueInt = cnt
                End If
            End If

        Catch ex As Exception
            logSql("Error End", False)
            ret.hasError = True
            ret.message = mDataName & "の必須項目チェックでエラーが発生しました。"
            ret.ex = ex
            ret.sql = sql
            mEx = ex
            実行SQL = sql.ToString
            実行エラー参照SQL = 実行SQL
        Finally
            ' Runs on every path, including the error path, so the reader is always released.
            If objDR IsNot Nothing Then objDR.Close()
        End Try
        Return ret
    End Function
    ''' <summary>
    ''' Same count rule as Chk必須Async2, but it runs wSql through a synchronous GetDataTable call and
    ''' does not fill valueInt. For example, cnt 3 produces the message with 3.
    ''' </summary>
    Protected Async Function Chk必須(wSql As String) As Task(Of stResult)
        Dim ret As New stResult
        Dim dt As DataTable = Nothing
        Dim cnt As Integer
        Try

            dt = AppGlobal.DB.GetDataTable(wSql, Nothing)
            If dt.Rows.Count >= 1 Then
                cnt = 0
                Integer.TryParse(dt.Rows(0)("cnt").ToString(), cnt)
                If cnt > 0 Then
                    ret.hasError = True
                    ret.message = "必須項目が未設定または不正のデータが" & cnt.ToString & "件あります。"
                End If
            End If
        Catch ex As Exception
            ret.hasError = True
            ret.message = mDataName & "の必須項目チェックでエラーが発生しました。"
            ret.ex = ex
            ret.sql = wSql
            mEx = ex
            実行SQL = wSql.ToString
            実行エラー参照SQL = 実行SQL
        Finally
            If dt IsNot Nothing Then
                dt.Dispose()
                dt = Nothing
            End If
        End Try
        Return ret
    End Function

    '前処理Async
    Friend Async Function Chk重複Async2() As Task(Of stResult)
        Dim listSql = sqlChk重複()
        Dim ret As New stResult()
        Dim dt As DataTable = Nothing
        Dim objDR As DbDataReader = Nothing
        Dim cnt As Integer = 0

        Try
            For Each sql As String In listSql
                logSql(sql, True)
                objDR = Await データ抽出CAsync(sql, 300)
                logSql("", False)
                If objDR Is Nothing Then
                    ret.hasError = True
                    ret.message = "重複チェック用データ抽出でエラーが発生しました。"
                    ret.ex = 発生例外
                    ret.sql = 実行SQL
                Else
                    cnt = 0
                    ' Each row returned counts as one duplicate; column values are not inspected.
                    While Await objDR.ReadAsync()
                        cnt += 1
                        If objDR.Item(0) Is Nothing Then
                        End If
                    End While
                    If 1 > cnt Then
                        'エラーなし
                    Else
                        ret.hasError = True

                        ret.message = "取込みができません。"
                        ret.message &= vbNewLine & mDupCheckColumn & "が重複するデータが" & cnt.ToString & "件あります。"
                        ret.valueInt = cnt
                        Exit For
                    End If
                End If
                ' Closes the reader before the next query reuses objDR. After Exit For, the
                ' Finally block closes it instead.
                If objDR IsNot Nothing Then objDR.Close()
            Next sql
        Catch ex As Exception
            logSql("Error End", False)
            ret.hasError = True
            ret.message = mDupCheckColumn & "の重複チェックでエラーが発生しました。"
            ret.message &= vbNewLine & ex.Message
            mEx = ex
            実行エラー参照SQL = 実行SQL
        Finally
            If objDR IsNot Nothing Then
                objDR.Close()
            End If
        End Try
        Return ret
    End Function

    '前処理Async
    Friend Async Function 論理チェック_() As Task(Of stResult)
        Dim sql As String = sql_論理チェック()
        Dim ret As New stResult()

        Dim objDR As DbDataReader = Nothing

        objDR = Await 転送データ抽出Async(sql)

        If objDR Is Nothing Then
            ret.hasError = True
            ret.message = "論理チェック用データ抽出でエラーが発生しました。"
            ret.ex = 発生例外
            ret.sql = 実行SQL
        Else
            ret.dr = objDR
        End If
        Return ret
    End Function

    ''' <summary>
    ''' Runs every sql_登録 statement in one transaction. On success valueInt is the row count of the
    ''' last statement only.
    ''' </summary>
    Friend Async Function 登録_() As Task(Of stResult)

        Dim ret As New stResult


        If Not Await _SQL実行Async(sql_登録()) Then
            ret.hasError = True
            ret.message = mDataName & "連携データの登録でエラーが発生しました。"
            ret.ex = 発生例外
            ret.sql = 実行SQL
        Else
            ret.valueInt = AffectedCount
        End If
        Return ret
    End Function
    Protected Friend Structure stResult
        Public hasError As Boolean
        Public valueInt As Integer
        Public valueStr As String
        Public message As String
        Public ex As Exception
        Public sql As String
        Public dr As DbDataReader
    End Structure
    ''' <summary>
    ''' Runs all statements in order on one command inside a serializable transaction. A failure
    ''' throws out of the loop, so later statements are skipped and the failing command text is kept
    ''' in 実行SQL. Everything is rolled back unless no error occurred.
    ''' </summary>
    Private Async Function _SQL実行Async(pSql As List(Of String)) As Task(Of Boolean)
        Dim bOK As Boolean = True
        Dim blnWork As Boolean = False
        Dim objTra As DbTransaction() = Nothing
        Dim objCmd As DbCommand() = Nothing
        Dim mEx As MessageDialogErrorException = Nothing
        Dim objSingleCmd As DbCommand = Nothing

        Try
            AppGlobal.DB.OpenConnection(False)
            objTra = AppGlobal.DB.GetDataTransaction(IsolationLevel.Serializable, -1)
            objCmd = AppGlobal.DB.GetDataCommand()
            ' A timeout of 3600 is applied to the single command used for the whole batch.
            objCmd(0).CommandTimeout = 3600
            objCmd(0).Transaction = objTra(0)
            objSingleCmd = objCmd(0)
            For iBase As Integer = 0 To pSql.Count - 1
                logSql(pSql(iBase), True)
                bOK = Await SQL実行ExAsync(pSql(iBase), objSingleCmd)
                logSql("", False)
            Next

        Catch ex As MessageDialogErrorException
            logSql("Error End", False)
            mEx = ex
        Catch ex As Exception
            'ロールバックエラーの場合の処置
            logSql("Error End", False)
            mEx = New ExceptionDbUpdate(ex.Message, ex)
        End Try

        If mEx IsNot Nothing Then
            発生例外 = mEx
            実行SQL = If(objSingleCmd IsNot Nothing, objSingleCmd.CommandText, "")
            bOK = False
        End If
        ' Cleared so the commit or rollback step can record its own failure separately.
        mEx = Nothing
        Try
            If objTra IsNot Nothing Then
                If bOK Then
                    ' The commit happens only when every statement succeeded and no exception was
                    ' recorded.
                    objTra(0).Commit()
                Else
                    objTra(0).Rollback()
                End If
            End If

        Catch ex As Exception
            mEx = New ExceptionDbUpdate(ex.Message, ex)
        End Try
        If mEx IsNot Nothing Then
            発生例外 = mEx
            実行SQL = ""
            bOK = False
        End If

        ' The connection is closed whether or not the transaction succeeded.
        If AppGlobal.DB.IsOpened() Then
            AppGlobal.DB.CloseConnection(False)
        End If

        If objCmd IsNot Nothing Then
            For i As Integer = 0 To objCmd.Length - 1
                objCmd(i).Dispose()
                objCmd(i) = Nothing
            Next
            objCmd = Nothing
        End If
        If objSingleCmd IsNot Nothing Then
            objSingleCmd.Dispose()
            objSingleCmd = Nothing
        End If

        If objTra IsNot Nothing Then
            For i As Integer = 0 To objTra.Length - 1
                objTra(i).Dispose()
                objTra(i) = Nothing
            Next
            objTra = Nothing
        End If

        Return bOK
    End Function

    ''' <summary>
    ''' ExecuteNonQueryAsync returns an Integer, which is boxed into ret and parsed back by
    ''' objToint.
    ''' </summary>
    Private Async Function SQL実行ExAsync(strSql As String, objCommand As DbCommand) As Task(Of Boolean)
        Dim exDbRet As ExceptionDbUpdate = Nothing
        Dim intCount As Integer = 0
        Dim ret As Object = Nothing
        Try
            objCommand.CommandText = strSql
            ret = Await objCommand.ExecuteNonQueryAsync()
            mAffectedCount = objToint(ret)
        Catch ex As Exception
            exDbRet = New ExceptionDbUpdate(ex.Message, ex, strSql)
        End Try
        If exDbRet IsNot Nothing Then Throw exDbRet
        Return True
    End Function

    ''' <summary>
    ''' Truncates the work table and bulk-loads pFilePath in the same transaction, so a failed load
    ''' also undoes the truncate. On success valueInt holds the bulk-inserted row count. The file
    ''' paths are resolved by the database server, since BULK INSERT runs there.
    ''' </summary>
    Friend Async Function ReadFile(pFilePath As String) As Task(Of stResult)
        Dim ret As New stResult
        Dim w_TableName As String = msテーブルwork
        Dim w_imp As New List(Of String)
        ' The timestamp down to the second gives each run its own error file name.
        Dim w_ErrFilePath As String = System.IO.Path.Combine(mBulkPath, "bulkErr_" & AppGlobal.Format.ToGG(Now, "yyyyMMdd_HHmmss") & ".log")
        Dim w_FmtFilePath As String = System.IO.Path.Combine(mBulkPath, mBulkFmtFile)
        w_imp.Add("TRUNCATE TABLE @table;".Replace("@table", w_TableName))
        w_imp.Add(SqlBulkinsert(msテーブルwork, pFilePath, w_FmtFilePath, w_ErrFilePath))

        If Not Await _SQL実行Async(w_imp) Then
            ret.hasError = True
            ret.message = mDataName & "の連携データファイルの読み込みでエラーが発生しました。"
            ret.ex = 発生例外
            ret.sql = 実行SQL
        Else
            ret.valueInt = AffectedCount
        End If
        Return ret
    End Function

#End Region
End Class
End Namespace
