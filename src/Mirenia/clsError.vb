' Loads error-code definitions from ErrorDef.csv in the application's startup folder and looks up
' the message and description for a code. ReadErrorCsv must run before GetErrorMsg, because until
' it fills the list every lookup gets the default text. clsFileBase.ReadCsv supplies each row as a
' string array: a hexadecimal code, a message and an optional description.
Namespace Mirenia
Public Class clsError

    Private Class ErrCsv
        Public code As Integer
        Public msg As String
        Public discription As String
    End Class
    Private Const m_FileName As String = "ErrorDef.csv"
    Private m_ErrCsv As List(Of ErrCsv)

    Public Sub New()
        ' エラーコードリスト
        m_ErrCsv = New List(Of ErrCsv)
    End Sub

    ''' <summary>
    ''' エラーCSV読み込み
    ''' </summary>
    ''' <returns>TRUE;成功。FALSE:失敗</returns>
    Public Function ReadErrorCsv() As Boolean
        Dim rc As Boolean = False
        Dim fullFile As String
        Dim objCsv As New clsFileBase
        Dim errCsvData As New List(Of String())

        fullFile = System.IO.Path.Combine(Application.StartupPath, m_FileName)
        rc = objCsv.ReadCsv(fullFile, errCsvData)
        ' The list is cleared only when the read returned rows, so a failed reload keeps the
        ' entries loaded before it.
        If rc = True And errCsvData.Count > 0 Then
            m_ErrCsv.Clear()
            For Each datas In errCsvData
                Try
                    Dim obj As New ErrCsv
                    ' A first column that is not hexadecimal, or a row with fewer than two
                    ' columns, throws and the row is skipped silently; 15001 is stored as 0x15001
                    ' = 86017, the value of IFERR_ERR_RSP_UNMATCH.
                    obj.code = Convert.ToInt32(datas(0), &H10)   ' エラーコードは１６進数
                    obj.msg = datas(1)
                    If datas.Length > 2 Then obj.discription = datas(2) Else obj.discription = ""
                    m_ErrCsv.Add(obj)
                Catch ex As Exception
                End Try
            Next
        End If
        ' True is returned whenever any entries are held, even if this read failed after an
        ' earlier one succeeded.
        If m_ErrCsv.Count > 0 Then
            rc = True
        End If
        Return rc

    End Function

    ''' <summary>
    ''' エラーコードに対するエラーメッセージを取得する
    ''' </summary>
    ''' <param name="errcode">エラーコード</param>
    ''' <param name="errmsg">エラーメッセージ</param>
    ''' <returns>TRUE:該当のエラーコードあり</returns>
    Public Function GetErrorMsg(errcode As Integer, ByRef errmsg As String, ByRef discription As String) As Boolean
        Dim rc As Boolean = False
        ' Defaults returned together with False when no entry matches.
        errmsg = "未定義エラー"
        discription = ""
        If m_ErrCsv.Count > 0 Then
            ' Linear search; when a code appears twice, the first row read wins.
            For Each data As ErrCsv In m_ErrCsv
                If data.code = errcode Then
                    errmsg = data.msg
                    discription = data.discription
                    rc = True
                    Exit For
                End If
            Next
        End If
        Return rc

    End Function

End Class
End Namespace
