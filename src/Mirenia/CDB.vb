' Defines the abstract database helper that CDB_Jet and CDB_SqlServer complete. Subclasses supply
' the provider connection, adapter, command and parameter objects plus SQL text fragments, and
' this class runs commands built on them. The three execute helpers take a ready command and set
' its timeout. They report failure through a Boolean result, leaving the message in mstrエラー内容 and
' an exception object in 発生例外 instead of throwing. The shared Null helpers turn DBNull or Nothing
' column values into empty strings, zero, False or a default date.
Option Explicit On
Option Compare Binary

Imports System.Data.Common

Namespace Mirenia
Public MustInherit Class CDB
    ''' <summary>
    ''' Message of the last failed execute call; each failure overwrites it and a success leaves it
    ''' as it was.
    ''' </summary>
    Protected mstrエラー内容 As String

    ''' <summary>
    ''' Read by SetConnection in the subclasses, so set them before calling it; the Jet form reads
    ''' only ConServer and ConPassword.
    ''' </summary>
    Friend ConServer As String
    Friend ConDatabase As String
    Friend ConUserID As String
    Friend ConPassword As String

    Public MyConnection As DbConnection
    Public MyDataAdapter As DbDataAdapter

    ''' <summary>
    ''' Set on failure to a select or update exception built from the caught error; a success does
    ''' not reset it, so it only means something after a False or Nothing result.
    ''' </summary>
    Public 発生例外 As Mirenia.MessageDialogErrorException = Nothing

    Public MyDbType As DbTypeEnum

    Public Enum DbTypeEnum
        SqlServer = 1
        Jet = 2
    End Enum

    ''' <summary>
    ''' The shown subclasses return a new command bound to MyConnection on every read, so each
    ''' access yields a fresh command with empty text.
    ''' </summary>
    Public MustOverride ReadOnly Property MyCommand As DbCommand
    Public MustOverride ReadOnly Property MyParameter As DbParameter
    ''' <summary>
    ''' SQL text for the current timestamp and the current date, meant to be embedded directly in
    ''' statement strings.
    ''' </summary>
    Public MustOverride ReadOnly Property ValueUpdateTime As String
    Public MustOverride ReadOnly Property ValueServerDate As String
    Public MustOverride Function IsolationLevel() As IsolationLevel
    ''' <summary>
    ''' Only builds MyConnection.ConnectionString from the Con fields; it does not open the
    ''' connection.
    ''' </summary>
    Public MustOverride Sub SetConnection()

    ''' <summary>
    ''' The base returns Nothing unless a subclass overrides this.
    ''' </summary>
    Public Overridable ReadOnly Property MyCommand2 As DbCommand
        Get
            Return Nothing
        End Get
    End Property

    Friend ReadOnly Property エラー内容() As String
        Get
            Return mstrエラー内容
        End Get
    End Property

    ''' <summary>
    ''' Timeout is in seconds, 60 by default. On success objDR is an open reader that the caller
    ''' must read and close; on failure objDR is Nothing and the result is False.
    ''' </summary>
    Public Function 抽出実行(ByRef objDbCommand As DbCommand, ByRef objDR As DbDataReader, Optional ByVal intCommandTimeout As Integer = 60) As Boolean
        Dim blnReturn As Boolean

        blnReturn = True
        Try
            objDbCommand.CommandTimeout = intCommandTimeout
            objDR = objDbCommand.ExecuteReader
        Catch ex As Exception
            mstrエラー内容 = ex.Message
            発生例外 = New Mirenia.ExceptionDbSelect(ex.Message, ex)
            objDR = Nothing
            blnReturn = False
        End Try

        Return blnReturn
    End Function

    ''' <summary>
    ''' Uses ExecuteScalar to return the first column of the first row. When there are no rows,
    ''' objValue comes back Nothing and the result is still True.
    ''' </summary>
    Public Function 抽出Scalar実行(ByRef objDbCommand As DbCommand, ByRef objValue As Object, Optional ByVal intCommandTimeout As Integer = 60) As Boolean
        Dim blnReturn As Boolean

        blnReturn = True
        Try
            objDbCommand.CommandTimeout = intCommandTimeout
            objValue = objDbCommand.ExecuteScalar
        Catch ex As Exception
            mstrエラー内容 = ex.Message
            発生例外 = New Mirenia.ExceptionDbSelect(ex.Message, ex)
            objValue = Nothing
            blnReturn = False
        End Try

        Return blnReturn
    End Function

    ''' <summary>
    ''' intCount receives the affected-row count. On failure the catch block leaves it holding the
    ''' caller's value.
    ''' </summary>
    Public Function Sql実行(ByRef objDbCommand As DbCommand, ByRef intCount As Integer, Optional ByVal intCommandTimeout As Integer = 60) As Boolean
        Dim blnReturn As Boolean

        blnReturn = True
        Try
            objDbCommand.CommandTimeout = intCommandTimeout
            intCount = objDbCommand.ExecuteNonQuery
        Catch ex As Exception
            mstrエラー内容 = ex.Message
            発生例外 = New Mirenia.ExceptionDbUpdate(ex.Message, ex)
            blnReturn = False
        End Try

        Return blnReturn
    End Function

    ''' <summary>
    ''' Maps DBNull to an empty string and returns any other value unchanged, so Nothing passes
    ''' through as Nothing.
    ''' </summary>
    Public Shared Function NullToSpace(ByVal var As Object) As Object
        If IsDBNull(var) Then
            Return ""
        Else
            Return var
        End If
    End Function

    ''' <summary>
    ''' DBNull.Value gives an empty string here because its ToString is empty.
    ''' </summary>
    Public Shared Function NullToSpaceS(ByVal var As Object) As String
        Dim s2 As String = String.Empty

        If var IsNot Nothing Then
            Return var.ToString
        Else
            Return String.Empty
        End If
    End Function

    '2013/04/28 Null退避は、このクラスの本来の目的から外れるので、null退避を行ってはいけない
    Public Shared Function IsNull(ByVal var As Object) As Boolean
        ' Only DBNull counts; a Nothing argument returns False.
        Return IsDBNull(var)
    End Function

    ''' <summary>
    ''' Nothing, DBNull or unparsable text all give the default Date (0001/01/01 00:00:00), because
    ''' TryParse leaves d at that value on failure.
    ''' </summary>
    Public Shared Function NullAsDate(ByVal var As Object) As Date
        Dim d As Date = Nothing

        If var IsNot Nothing Then
            Date.TryParse(var.ToString, d)
        End If

        Return d
    End Function

    ''' <summary>
    ''' Boolean.TryParse accepts only True or False text in any case, so a numeric 1 or the text "1"
    ''' yields False.
    ''' </summary>
    Public Shared Function NullToFalse(ByVal var As Object) As Boolean
        Dim b As Boolean = False

        If var IsNot Nothing Then
            Boolean.TryParse(var.ToString, b)
        End If

        Return b
    End Function

    ''' <summary>
    ''' "42" gives 42, while "3.5", "1,000" or anything beyond Integer range gives 0.
    ''' </summary>
    Public Shared Function NullToZero(ByVal var As Object) As Integer
        Dim i As Integer = 0

        If var IsNot Nothing Then
            Integer.TryParse(var.ToString, i)
        End If

        Return i
    End Function

    ''' <summary>
    ''' Picks the literal form from AppGlobal.DB.Kind rather than this instance's MyDbType. It emits
    ''' CAST('…' AS datetime) for SqlServer and #…# otherwise, around text from
    ''' AppGlobal.Format.ToGG with pattern yyyy/MM/dd.
    ''' </summary>
    Public Shared Function To日付型(ByVal str日付 As Object) As String
        If AppGlobal.DB.Kind = DatabaseKind.SqlServer Then
            'SqlServer
            Return "CAST('" & AppGlobal.Format.ToGG(str日付, "yyyy/MM/dd") & "' AS datetime)"
        Else
            'アクセス
            Return "#" & AppGlobal.Format.ToGG(str日付, "yyyy/MM/dd") & "#"
        End If
    End Function

    ''' <summary>
    ''' Passes the command by value and returns the reader as the task result. A failure therefore
    ''' appears as a Nothing result with 発生例外 set, not as a faulted task.
    ''' </summary>
    Public Async Function 抽出実行Async(ByVal objDbCommand As DbCommand, Optional intCommandTimeout As Integer = 60) As Task(Of DbDataReader)
        Dim blnReturn As Boolean
        Dim objDR As DbDataReader

        blnReturn = True
        Try
            objDbCommand.CommandTimeout = intCommandTimeout
            objDR = Await objDbCommand.ExecuteReaderAsync

        Catch ex As Exception
            mstrエラー内容 = ex.Message
            発生例外 = New Mirenia.ExceptionDbSelect(ex.Message, ex)
            objDR = Nothing
            blnReturn = False
        End Try

        Return objDR
    End Function

End Class
End Namespace
