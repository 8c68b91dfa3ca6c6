' Entry points for logging searches and updates, and the deferred paths that finish those rows
' later. AddLog_Select and AddLog_Update put command parameter values into the SQL text, classify
' the statement, and pass it to _AddLog. Updates inside a transaction are queued per database
' index until AddLogOnTran learns the transaction result. Wait-mode searches stay in mSqlWaiting
' until AddLogWaiting fills in the row that was found. The @ marks declared here are the
' placeholders shared with sqlInserLog and replacePersonValues.
Imports System.Data.Common

Namespace Mirenia
Partial Public Class OperationLog
    Private mValuesPerson As ValuesPerson
    Private mSqlWait As String = ""

    ''' <summary>
    ''' Placeholders written into pending INSERT text. Queued and parked SQL must pass through
    ''' replacePersonValues or AddLogWaiting so they are replaced before it runs.
    ''' </summary>
    Private fieldMark_個人番号 As String = "@個人番号"
    Private fieldMark_カナ氏名 As String = "@カナ氏名"
    Private fieldMark_漢字氏名 As String = "@漢字氏名"
    Private fieldMark_住所 As String = "@住所"
    Private fieldMark_性別 As String = "@性別"
    Private fieldMark_生年月日 As String = "@生年月日"
    Private fieldMark_a_fld As String = "@a_fld"
    Private fieldMark_a_val As String = "@a_val"
    Private fieldMark_検索 As String = "@検索"
    Private fieldMark_件数 As String = "@件数"

    ''' <summary>
    ''' 操作ログテーブルメモリ定義クラス
    ''' </summary>
    ''' <remarks></remarks>
    Private A_HD As String = "" '発行区分

    ''' <summary>
    ''' Offset added by opStd, turning 11 to 13 into 21 to 23.
    ''' </summary>
    Private Const op_std As Integer = 10

    ''' <summary>
    ''' Tables whose updates get the shifted code, matched within the first 20 characters of the SQL
    ''' after spaces are removed.
    ''' </summary>
    Private stdTablesUpdate() As String = {"投票情報", "選挙人台帳", "選挙人異動情報"}

    ''' <summary>
    ''' 検索操作を記録する
    ''' </summary>
    Public Function AddLog_Select(cmdCommand As DbCommand, Optional pOpeLogInfo As OpeLogInfo = Nothing) As Boolean

        If UserID = "" OrElse Enabled = False Then Return True
        If cmdCommand.Transaction IsNot Nothing Then Return True

        If pOpeLogInfo Is Nothing Then pOpeLogInfo = New OpeLogInfo(False, "", False, "", False)

        Dim wSql As String = replaceParameters(cmdCommand.CommandText, cmdCommand)

        Return _AddLog(OP.OP_Select, wSql, pOpeLogInfo.Wait, False, -1, pOpeLogInfo.Field, False, pOpeLogInfo, Nothing, False)

    End Function

    ''' <summary>
    ''' 検索操作を記録する
    ''' </summary>
    Public Function AddLog_Select(pSql As String, Optional pOpeLogInfo As OpeLogInfo = Nothing) As Boolean

        If UserID = "" OrElse Enabled = False Then Return True

        If pOpeLogInfo Is Nothing Then pOpeLogInfo = New OpeLogInfo(False, "", False, "", False)

        Return _AddLog(OP.OP_Select, pSql, pOpeLogInfo.Wait, False, -1, pOpeLogInfo.Field, pOpeLogInfo.AllTable, pOpeLogInfo, Nothing, False)

    End Function

    ''' <summary>
    ''' 更新操作を記録する
    ''' </summary>
    Public Function AddLog_Update(pSql As String, cmdCommand As DbCommand, Optional pDbIx As Integer = -1, Optional pLogInfo As OpeLogInfo = Nothing) As Boolean

        If UserID = "" OrElse Enabled = False Then Return True
        If pLogInfo IsNot Nothing AndAlso pLogInfo.Count = 0 Then Return True

        pSql = replaceParameters(pSql, cmdCommand)

        Dim wOP As OP = getOpUpdate(pSql)
        Dim wSave As Boolean = cmdCommand IsNot Nothing AndAlso cmdCommand.Transaction IsNot Nothing AndAlso (pLogInfo IsNot Nothing AndAlso pLogInfo.OnTran)

        Return _AddLog(wOP, pSql, False, wSave, pDbIx, "", False, pLogInfo, cmdCommand, False)

    End Function

    ''' <summary>
    ''' True for 11 through 23, covering both plain and shifted update codes.
    ''' </summary>
    Private Function isOpUpdate(pOP As OP) As Boolean
        Return pOP >= OP.OP_Insert AndAlso pOP <= opStd(OP.OP_Delete)
    End Function

    Private Function opStd(pOP As OP) As OP
        Return CType(CInt(pOP) + op_std, OP)
    End Function

    ''' <summary>
    ''' SQL文より　操作タイプを取得
    ''' </summary>
    ''' <param name="pSql">発行SQL文</param>
    ''' <returns>操作種別</returns>
    Private Function getOpUpdate(pSql As String) As OP
        Dim wOP As OP
        If pSql.Trim.Length < 3 Then
            wOP = OP.OP_Update
        Else
            Select Case pSql.Trim.Substring(0, 3).ToUpper
                Case "INS"
                    wOP = OP.OP_Insert
                Case "DEL"
                    wOP = OP.OP_Delete
                Case Else
                    wOP = OP.OP_Update
            End Select

            Dim wSqlTop As String = Left(pSql.Replace(" ", ""), 20)
            If stdTablesUpdate.Any(Function(wTbl) wSqlTop.Contains(wTbl)) Then
                wOP = opStd(wOP)
            End If
        End If

        Return wOP

    End Function

    ''' <summary>
    ''' 更新系SQL文の中のパラメータ値をコマンド値に置き換える
    ''' </summary>
    ''' <returns></returns>
    Private Function replaceParameters(pSql As String, pCommand As DbCommand) As String

        If pCommand Is Nothing OrElse pCommand.Parameters.Count < 1 Then Return pSql

        For ix = 0 To pCommand.Parameters.Count - 1

            Dim wPrm As DbParameter = pCommand.Parameters.Item(ix)
            Dim wValue As String = wPrm.Value.ToString()
            Select Case wPrm.DbType
                Case DbType.String, DbType.StringFixedLength
                    wValue = AppGlobal.DB.GetSqlString(wValue, True)
                Case DbType.AnsiString, DbType.AnsiStringFixedLength
                    wValue = AppGlobal.DB.GetSqlString(wValue, False)
                Case DbType.Date, DbType.DateTime, DbType.Time, DbType.DateTime2, DbType.DateTimeOffset
                    If IsDBNull(wPrm.Value) Then
                        wValue = "NULL"
                    ElseIf IsDate(wPrm.Value) Then
                        wValue = AppGlobal.DB.GetSqlDateTimeValue(CDate(wPrm.Value))
                    Else
                        wValue = AppGlobal.DB.GetSqlString(wValue, False)
                    End If
            End Select
            pSql = pSql.Replace(wPrm.ParameterName, wValue)

        Next

        Return pSql

    End Function

    ''' <summary>
    ''' Queues only when a database index is given; -1 discards the statement.
    ''' </summary>
    Private Sub SaveSql(pSql As String, pLogtype As logType, Optional pDbIx As Integer = -1)

        Dim wsave As New stSaveSql
        wsave.sql = pSql
        wsave.logType = pLogtype

        If pDbIx <> -1 Then
            mSqlOnTran(pDbIx).Add(wsave)
        End If

    End Sub
    ''' <summary>
    ''' SQLセーブされていた値をデータベースに登録する
    ''' </summary>
    ''' <remarks></remarks>
    Public Function AddLogOnTran(pDbIndex As Integer, pDataRow As DataRow, pFieldsPerson As FieldsPerson, pResult As Boolean) As Boolean
        If UserID = "" Then Return True
        If Enabled = False Then Return True

        Dim wResult As Boolean = False
        Dim wSql As String = ""

        Try

            If pResult Then
                With mSqlOnTran(pDbIndex)
                    For ix As Integer = 0 To .Count - 1

                        wSql = .Item(ix).sql

                        If .Item(ix).logType = logType.WithPersonInfo Then
                            wSql = replacePersonValues(wSql, pDataRow, pFieldsPerson)
                        End If
                        wResult = executeSql(wSql, pDbIndex)
                    Next
                End With
            End If

        Catch ex As Exception
            SqlError = wSql
            Throw
        Finally
            mSqlOnTran(pDbIndex).Clear()
        End Try

        Return wResult

    End Function
    Public Function AddLogWaiting(pDataRow As DataRow, pFieldsPerson As FieldsPerson) As Boolean

        If UserID = "" Then Return True
        If Enabled = False Then Return True

        Dim wResult As Boolean = False
        Dim wSql As String = ""

        Try

            wSql = mSqlWaiting.sql
            If mSqlWaiting.logType = logType.WithPersonInfo Then
                wSql = replacePersonValues(wSql, pDataRow, pFieldsPerson)
            End If


            If mSqlWaiting.field <> "" Then
                If pDataRow IsNot Nothing Then
                    Dim wValue As String = GetItemValue(mSqlWaiting.field, pDataRow(mSqlWaiting.field).ToString().Replace("'", "''"))
                    wSql = wSql.Replace(fieldMark_a_fld, wValue)
                Else
                    wSql = wSql.Replace(fieldMark_a_fld, String.Empty)
                End If
            End If


            wSql = wSql.Replace(fieldMark_件数, If(pDataRow Is Nothing, GetItemValue("件数", mSqlWaiting.count.ToString, eSeparationKind.Number), String.Empty))

            wResult = executeSql(wSql)

        Catch ex As Exception
            SqlError = wSql
            Throw
        Finally
        End Try

        Return wResult

    End Function

    ''' <summary>
    ''' 操作ログ出力をON/OFFする
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Enabled() As Boolean
        Get
            Return _Enabled
        End Get
        Set(ByVal value As Boolean)
            _Enabled = value
        End Set
    End Property
End Class
End Namespace
