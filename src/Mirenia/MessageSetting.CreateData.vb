' Loads the message master table, widens its message column to 255 characters when it is narrower,
' and rebuilds the in-memory message list from the MessageID enumeration. Stored text is used
' where a row holds some, and defaults are used otherwise. Missing or blank rows are filled with
' defaults in the DataTable, and those pending changes are then written back through each data
' adapter using generated insert and update commands. Load errors are kept in DbEX rather than
' thrown. Adapters, their commands and the table are disposed before returning.
Option Strict On
Option Explicit On

Imports System.Data.Common

Namespace Mirenia
Partial Public Class MessageSetting
    Public Async Function CreateData() As Task
        DbSql = Nothing
        DbEX = Nothing
        setSystemSetting()

        Dim table As DataTable = Nothing
        Dim strSql As String = "SELECT * FROM [メッセージマスタ] ORDER BY [ID]ASC,[画面種別]ASC;"
        Dim dataAdapter() As DbDataAdapter = Nothing

        If AppGlobal.DB IsNot Nothing Then
            If AppGlobal.DB.IsCreated() Then
                ' If setSystemSetting left an error in DbEX, the method returns at once, leaving
                ' mMessages as it was.
                If DbEX IsNot Nothing Then Return
                Dim conn As DbConnection = Nothing
                Dim closeFlg As Boolean = False
                Try
                    conn = AppGlobal.DB.GetConnection()
                    ' When the connection is already open, the method neither opens it here nor
                    ' closes it in Finally.
                    closeFlg = AppGlobal.DB.IsOpened()
                    If closeFlg = False Then
                        Await conn.OpenAsync()
                    End If

                    '説明文の文字数を増やす
                    Dim t As DataTable = conn.GetSchema("Columns", New String() {Nothing, Nothing, "メッセージマスタ"})
                    Dim col As DataRow = t.AsEnumerable().FirstOrDefault(Function(r) r.Field(Of String)("COLUMN_NAME") = "メッセージ")
                    ' The If evaluates to False when the column is absent or reports no length, so
                    ' ALTER runs only for a known length under 255; a length of 100 is widened,
                    ' while 255 is left alone.
                    If If(col IsNot Nothing AndAlso Not col.IsNull("CHARACTER_MAXIMUM_LENGTH"), CInt(col("CHARACTER_MAXIMUM_LENGTH")) < 255, False) Then
                        Dim strAlter As String = "ALTER TABLE [メッセージマスタ] ALTER COLUMN [メッセージ] nvarchar(255) NOT NULL"

                        Using command As DbCommand = conn.CreateCommand()
                            command.CommandText = strAlter
                            Await command.ExecuteNonQueryAsync()
                        End Using
                    End If

                    DbSql = strSql
                    table = New DataTable()
                    dataAdapter = AppGlobal.DB.GetDataAdapter(strSql)
                    ' Only the first adapter fills the table; the save loop below later sends this
                    ' same table through every adapter.
                    dataAdapter(0).Fill(table)
                Catch ex As Exception
                    DbEX = ex
                Finally
                    If conn IsNot Nothing AndAlso closeFlg = False Then
                        conn.Close()
                    End If
                End Try
            End If
        End If

        If Me.mMessages Is Nothing Then Me.mMessages = New List(Of MessageValue)
        Me.mMessages.Clear()
        For Each id As MessageID In [Enum].GetValues(GetType(MessageID))
            If id = MessageID.ACCEPTQUS受付実施受付不可あり Then Continue For
            Dim message As MessageValue = Me.BuildDefault(id)

            If table IsNot Nothing Then
                Try
                    ' The "d" format writes the enum as its underlying integer, so the filter
                    ' reads like [ID]=12.
                    Dim rows() As DataRow = table.Select("[ID]=" & id.ToString("d"))
                    If rows.Any Then
                        Dim r As DataRow = rows.First
                        ' A stored row with a blank message is overwritten with the default, which
                        ' marks it modified so the save below writes it back.
                        If r.IsNull("メッセージ") OrElse String.IsNullOrEmpty(r.Field(Of String)("メッセージ")) Then
                            message.FillToDataRow(r, AppGlobal.User.UserID)
                        Else
                            message.GetValue(rows)
                        End If
                    Else
                        Dim r As DataRow = table.NewRow()
                        message.FillToDataRow(r, AppGlobal.User.UserID)
                        table.Rows.Add(r)
                    End If
                Catch ex As Exception
                End Try
            End If

            ' The message is added even when reading its row failed, so it keeps its default text.
            Me.mMessages.Add(message)
        Next

        ' GetChanges returns Nothing when no row changed, so rowsCount is Nothing both with no
        ' table and with no changes. Through nullable logic, doSave is True only when changes
        ' exist and DB is set, and the HasValue check below keeps the Nothing case from saving.
        Dim rowsCount As Integer? = table?.GetChanges?.Rows.Count
        Dim hasChanges As Boolean? = If(rowsCount Is Nothing, Nothing, rowsCount > 0)
        Dim doSave As Boolean? = hasChanges AndAlso AppGlobal.DB IsNot Nothing
        If doSave Is Nothing OrElse doSave = True Then
            If AppGlobal.DB.IsCreated() AndAlso doSave.HasValue Then
                Dim cmdIns() As DbCommand = Nothing
                Dim cmdUpd() As DbCommand = Nothing
                Try
                    cmdIns = MessageValue.BuildInsertCommand(AppGlobal.DB)
                    cmdUpd = MessageValue.BuildUpdateCommand(AppGlobal.DB)

                    Dim tasks As Task() = New Task(dataAdapter.Length - 1) {}

                    For i As Integer = 0 To dataAdapter.Length - 1
                        Dim da As DbDataAdapter = dataAdapter(i)
                        Dim cmdi As DbCommand = cmdIns(i)
                        Dim cmdu As DbCommand = cmdUpd(i)

                        Try
                            ' Because row states stay as they were after each Update, every
                            ' adapter in the loop sees the same added and modified rows.
                            da.AcceptChangesDuringUpdate = False

                            MessageValue.SetInsertParamMaps(cmdi)
                            da.InsertCommand = cmdi

                            MessageValue.SetUpdateParamMaps(cmdu)
                            da.UpdateCommand = cmdu

                            ' Errors from one adapter are swallowed so that the remaining adapters
                            ' still run.
                            da.Update(table)

                        Catch ecex As DBConcurrencyException
                        Catch ex As Exception
                        End Try
                    Next
                Finally
                    If Not cmdIns Is Nothing Then
                        For Each c As DbCommand In cmdIns
                            c.Dispose()
                        Next
                    End If
                    If Not cmdUpd Is Nothing Then
                        For Each c As DbCommand In cmdUpd
                            c.Dispose()
                        Next
                    End If
                    If Not dataAdapter Is Nothing Then
                        For Each da As DbDataAdapter In dataAdapter
                            da.InsertCommand?.Dispose()
                            da.UpdateCommand?.Dispose()
                            da.SelectCommand?.Dispose()
                            da.Dispose()
                        Next
                        ' Setting the array to Nothing stops the cleanup after the save block from
                        ' disposing these adapters a second time.
                        dataAdapter = Nothing
                    End If
                End Try
            End If
        End If
        ' Disposes the adapters when the save block did not run or did not dispose them.
        If Not dataAdapter Is Nothing Then
            For Each da As DbDataAdapter In dataAdapter
                da.SelectCommand?.Dispose()
                da.Dispose()
            Next
            dataAdapter = Nothing
        End If
        If Not table Is Nothing Then
            table.Dispose()
            table = Nothing
        End If
    End Function


End Class
End Namespace
