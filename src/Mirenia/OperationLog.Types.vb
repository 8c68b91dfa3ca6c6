' Declares the nested types shared by the operation log. These are the mode a form is classified
' into, the operation codes written to each row, the report output kinds, the person column-name
' and value records, and the form identity record that stamps each row. OP codes are numeric so
' that update codes can be shifted by a fixed offset elsewhere.
Namespace Mirenia
''' <summary>
''' アプリケーション操作ログ
''' </summary>
Public Class OperationLog 'フォーム間通信ログ

    ''' <summary>
    ''' _AddLog reads the mode to pick which table list a SELECT must mention before it is logged.
    ''' Menu drops all SELECTs, and Report becomes ReportDone after its first matching SELECT.
    ''' </summary>
    Enum LogMode
        None
        Login
        Menu
        Accept
        Report
        ReportDone
        Kobetu
        Tamokuteki
        Person
        VoteInfo
    End Enum

    ''' <summary>
    ''' opStd adds 10 to 11, 12 and 13 for updates on the standard tables, giving 21, 22 and 23.
    ''' These have no named member here, but opName and isOpUpdate still match them.
    ''' </summary>
    Public Enum OP
        ''' <summary>
        ''' 操作
        ''' </summary>
        OP_OPERATION = 1
        ''' <summary>
        ''' 検索
        ''' </summary>
        OP_Select = 2
        OP_Insert = 11
        OP_Update = 12
        OP_Delete = 13
        OP_Login = 50
        OP_OpePrint = 51
        OP_Print = 52
        OP_OpeBatUpdate = 53
        OP_OutputExcel = 54
        OP_OutputCsv = 55
        OP_OpePrintNotice = 56
    End Enum

    Public Enum ReportOutputType
        Preview = 1
        Print = 2
        File = 3
    End Enum

    ''' <summary>
    ''' Column names used to read a person from a DataRow. When NameKana is blank,
    ''' replacePersonValues replaces all seven names with its defaults.
    ''' </summary>
    Public Structure FieldsPerson
        Public PersonNumber As String
        Public NameKana As String
        Public NameKanji As String
        Public Birthday As String
        Public Address1 As String
        Public Address2 As String
        Public SexCode As String
    End Structure
    ''' <summary>
    ''' Values read from the person row that replace the @ person marks in a pending INSERT.
    ''' </summary>
    Public Structure ValuesPerson
        Public PersonNumber As String
        Public NameKana As String
        Public NameKanji As String
        Public Birthday As String
        Public Address1 As String
        Public Address2 As String
        Public SexCode As String
    End Structure
    ''' <summary>
    ''' A value type, so an assignment such as mCurrentInfo = mCurrentInfoOpe copies the ID, text
    ''' and mode rather than sharing them.
    ''' </summary>
    Public Structure currentInfo
        Public Mode As LogMode
        Dim _FormID As String
        Public FormText As String
        Friend Property FormID() As String
            Get
                Return _FormID
            End Get
            Set(value As String)
                _FormID = value
            End Set
        End Property

        Public Sub New(pID As String, pText As String)
            FormID = pID
            FormText = pText
        End Sub
        Public Sub New(pID As String, pText As String, pLogMode As LogMode)
            FormID = pID
            FormText = pText
            Mode = pLogMode
        End Sub
    End Structure

End Class
End Namespace
