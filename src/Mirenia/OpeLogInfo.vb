' Holds the details of one operation-log entry. Each of the four constructors fills a different
' group of fields: data changes, waiting or screen display, report output, and login. Fields the
' chosen constructor does not set keep their declared defaults: empty strings where initialised,
' otherwise Nothing, False or 0, and -1 for Count. Item/value pairs collect in a dictionary that
' is created on first use through the AddItemValue overloads. GetAllItemValues turns that
' dictionary into one space-separated string through OperationLog.GetItemValue. Copies made by
' ShallowCopy share the dictionary with the original.
Namespace Mirenia
''' <summary>
''' 操作履歴情報クラス
''' </summary>
Public Class OpeLogInfo
    Private _Wait As Boolean              ' 待機
    Private _Field As String              ' 画面名
    Private _AllTable As Boolean          ' 全データをログ対象とする
    Private _NoTable As Boolean          ' テーブルの設定なし
    Private _OnTran As Boolean       ' トランザクション内か
    Private _ChangeCode As String    ' 変更前のコード
    Private _ElectionID As Integer        ' 選挙ID
    ''' <summary>
    ''' The PersonNumber getter reads Length on this field, so no constructor or setter call may
    ''' pass Nothing for it.
    ''' </summary>
    Private _PersonNumber As String = ""     ' 選挙人番号
    Private _Etc As String = ""              ' その他
    Private _FilePath As String = ""         ' ファイル
    Private _Process As String = ""
    ''' <summary>
    ''' Public field that no constructor sets; callers assign it directly, and until then it holds
    ''' the enum's zero value.
    ''' </summary>
    Public ReportOutputType As OperationLog.ReportOutputType
    Private _ReportName As String = ""      ' 帳票名
    Private _Sql As String = ""             ' SQL
    Private _IsListPerson As Boolean = False    ' 対象者は一覧選択
    Private _HasSeal As Boolean = False     ' 印鑑を添付
    Private _DcumentNo As String = ""       ' 公文書番号
    Private _Address As String = ""         ' 住所
    Private _LoginOk As Boolean             ' ログインの成失
    Private _Pwd As String                   ' Pwd
    Private _ErrorsCount As Integer         ' エラー回数
    ''' <summary>
    ''' Starts at -1. No constructor changes it; only the Count setter does.
    ''' </summary>
    Private _Count As Integer = -1          ' 件数

    ''' <summary>
    ''' トランザクション内か
    ''' </summary>
    Public ReadOnly Property OnTran() As Boolean
        Get
            Return _OnTran
        End Get
    End Property

    ''' <summary>
    ''' 変更前のコード(変更時に出力)
    ''' </summary>
    Public ReadOnly Property ChangeCode() As String
        Get
            Return _ChangeCode
        End Get
    End Property

    ''' <summary>
    ''' 選挙ID
    ''' </summary>
    Public ReadOnly Property ElectionID() As Integer
        Get
            Return _ElectionID
        End Get
    End Property

    ''' <summary>
    ''' 選挙人番号
    ''' </summary>
    Public Property PersonNumber() As String
        Get
            ' When no number was given but the report constructor set list selection, the fixed
            ' label "一覧" is returned instead of an empty string. A number stored later through the
            ' setter takes precedence again.
            If _PersonNumber.Length = 0 AndAlso _IsListPerson Then
                ' 一覧で設定
                Return "一覧"
            Else
                Return _PersonNumber
            End If
        End Get
        Set(ByVal Value As String)
            _PersonNumber = Value
        End Set
    End Property

    ''' <summary>
    ''' その他
    ''' </summary>
    Public Property Etc() As String
        Get
            Return _Etc
        End Get
        Set(ByVal Value As String)
            _Etc = Value
        End Set
    End Property

    ''' <summary>
    ''' ファイルパス
    ''' </summary>
    Public Property FilePath() As String
        Get
            Return _FilePath
        End Get
        Set(ByVal Value As String)
            _FilePath = Value
        End Set
    End Property

    ''' <summary>
    ''' 処理
    ''' </summary>
    Public ReadOnly Property Process() As String
        Get
            Return _Process
        End Get
    End Property

    ''' <summary>
    ''' SQL
    ''' </summary>
    Public ReadOnly Property Sql() As String
        Get
            Return _Sql
        End Get
    End Property

    ''' <summary>
    ''' 帳票名
    ''' </summary>
    Public ReadOnly Property ReportName() As String
        Get
            Return _ReportName
        End Get
    End Property

    ''' <summary>
    ''' 公文書番号
    ''' </summary>
    Public ReadOnly Property DcumentNo() As String
        Get
            Return _DcumentNo
        End Get
    End Property
    ''' <summary>
    ''' 印鑑機能
    ''' </summary>
    Public ReadOnly Property HasSeal() As Boolean
        Get
            Return _HasSeal
        End Get
    End Property

    ''' <summary>
    ''' 住所
    ''' </summary>
    Public ReadOnly Property Address() As String
        Get
            Return _Address
        End Get
    End Property

    ''' <summary>
    ''' テーブルの設定なし
    ''' </summary>
    Public ReadOnly Property NoTable() As Boolean
        Get
            Return _NoTable
        End Get
    End Property

    ''' <summary>
    ''' 追加・更新・削除用のインスタンスです。
    ''' </summary>
    ''' <param name="pElectionID">選挙ID</param>
    ''' <param name="pPersonNumber">選挙人番号</param>
    Public Sub New(ByVal pElectionID As Integer, ByVal pPersonNumber As String, Optional ByVal pOnTran As Boolean = False, Optional ByVal pChangeCode As String = "")
        ' Wait, AllTable and NoTable stay False and Field stays Nothing, so a log built this way
        ' carries only the election, person, transaction flag and prior code.
        _ElectionID = pElectionID
        _PersonNumber = pPersonNumber
        _OnTran = pOnTran
        _ChangeCode = pChangeCode
    End Sub

    ''' <summary>
    ''' 待機・画面表示のインスタンスです。
    ''' </summary>
    ''' <param name="pWait">待機</param>
    ''' <param name="pField">画面ID</param>
    Public Sub New(Optional ByVal pWait As Boolean = False, Optional pField As String = "", Optional ByVal pAllTable As Boolean = False, Optional pEtc As String = "", Optional ByVal pNoTable As Boolean = False)
        ' All parameters are optional, so New() with no arguments lands here. ChangeCode and Pwd
        ' then stay Nothing, and ElectionID stays 0.
        _Wait = pWait
        _Field = pField
        _AllTable = pAllTable
        _Etc = pEtc
        _NoTable = pNoTable
    End Sub

    ''' <summary>
    ''' 帳票出力時のインスタンスです。
    ''' </summary>
    ''' <param name="pReportName">帳票名</param>
    ''' <param name="pSql">SQL</param>
    ''' <param name="pIsListPerson">対象者は一覧選択</param>
    ''' <param name="pPersonNumber">対象者を入力</param>
    Public Sub New(ByVal pReportName As String, Optional ByVal pSql As String = "", Optional ByVal pIsListPerson As Boolean = False, Optional pPersonNumber As String = "", Optional pHasSeal As Boolean = False, Optional pDcumentNo As String = "", Optional pFilePath As String = "", Optional pProcess As String = "", Optional pAddress As String = "")
        ' With pIsListPerson True and pPersonNumber left empty, PersonNumber reads "一覧".
        ' ElectionID stays 0 and ChangeCode stays Nothing.
        _ReportName = pReportName
        _Sql = pSql
        _IsListPerson = pIsListPerson
        _PersonNumber = pPersonNumber
        _HasSeal = pHasSeal
        _DcumentNo = pDcumentNo
        _FilePath = pFilePath
        _Process = pProcess
        _Address = pAddress
    End Sub

    ''' <summary>
    ''' ログインのインスタンスです。
    ''' </summary>
    ''' <param name="pLoginOk">成功</param>
    Public Sub New(ByVal pLoginOk As Boolean, ByVal pPwd As String, ByVal pErrorsCount As Integer)
        ' Only these three fields are set. The string fields without initialisers, such as Field
        ' and ChangeCode, stay Nothing.
        _LoginOk = pLoginOk
        _Pwd = pPwd
        _ErrorsCount = pErrorsCount
    End Sub
    ''' <summary>
    ''' 成功
    ''' </summary>
    Public ReadOnly Property LoginOk() As Boolean
        Get
            Return _LoginOk
        End Get
    End Property

    ''' <summary>
    ''' Pwd
    ''' </summary>
    Public ReadOnly Property Pwd() As String
        Get
            Return _Pwd
        End Get
    End Property

    ''' <summary>
    ''' エラー数
    ''' </summary>
    Public ReadOnly Property ErrorsCount() As Integer
        Get
            Return _ErrorsCount
        End Get
    End Property

    ''' <summary>
    ''' 待機
    ''' </summary>
    Public ReadOnly Property Wait() As Boolean
        Get
            Return _Wait
        End Get
    End Property

    ''' <summary>
    ''' 画面名
    ''' </summary>
    Public ReadOnly Property Field() As String
        Get
            Return _Field
        End Get
    End Property

    ''' <summary>
    ''' 全データをログ対象とする
    ''' </summary>
    Public ReadOnly Property AllTable() As Boolean
        Get
            Return _AllTable
        End Get
    End Property

    Public Property Count As Integer
        Get
            Return _Count
        End Get
        Set(value As Integer)
            _Count = value
        End Set
    End Property


    ''' <summary>
    ''' 項目名:値の追加
    ''' </summary>
    Private mDicItemValue As Dictionary(Of String, String)
    ''' <summary>
    ''' Creates the dictionary on first use. pNew clears the earlier pairs before adding, so one
    ''' call can restart the list. Dictionary.Add throws ArgumentException if the same item name is
    ''' added twice without clearing.
    ''' </summary>
    Friend Sub AddItemValue(pItem As String, pValue As String, Optional pNew As Boolean = False)
        If mDicItemValue Is Nothing Then
            mDicItemValue = New Dictionary(Of String, String)
        End If
        If pNew Then
            mDicItemValue.Clear()
        End If
        mDicItemValue.Add(pItem, pValue)
    End Sub
    ''' <summary>
    ''' Stores the number as its ToString text, for example 12 becomes "12", so it goes through the
    ''' same duplicate and clear rules.
    ''' </summary>
    Friend Sub AddItemValue(pItem As String, pValue As Integer, Optional pNew As Boolean = False)
        AddItemValue(pItem, pValue.ToString, pNew)
    End Sub
    ''' <summary>
    ''' Adds the pairs in order and never clears. If a key repeats, the exception stops the loop and
    ''' the pairs added before it stay in the dictionary.
    ''' </summary>
    Friend Sub AddItemValues(pItemValues As IEnumerable(Of KeyValuePair(Of String, String)))
        For Each ItemValue As KeyValuePair(Of String, String) In pItemValues
            AddItemValue(ItemValue.Key, ItemValue.Value)
        Next
    End Sub
    ''' <summary>
    ''' Records the report kind under the fixed item name "帳票". A second call on the same instance
    ''' throws because the key repeats.
    ''' </summary>
    Friend Sub AddItemValueReporKind(pValue As String)
        AddItemValue("帳票", pValue)
    End Sub

    Friend Function GetAllItemValues() As String
        Dim ret As String = ""
        ' If nothing was ever added, the result is an empty string. Otherwise each pair is
        ' formatted by OperationLog.GetItemValue, using the Number kind for the "件数" key and
        ' Normal for every other key. The formatted pairs are joined with single spaces in
        ' dictionary enumeration order.
        If mDicItemValue IsNot Nothing Then
            Dim Delim As String = " "
            ret = String.Join(Delim _
                            , mDicItemValue.Select(Function(ItemValue) _
                                    OperationLog.GetItemValue( _
                                        ItemValue.Key _
                                      , ItemValue.Value _
                                      , If(ItemValue.Key = "件数" _
                                         , OperationLog.eSeparationKind.Number _
                                         , OperationLog.eSeparationKind.Normal _
                                          ) _
                                    )).ToArray)
        End If
        Return ret
    End Function

    ''' <summary>
    ''' 浅いコピー
    ''' </summary>
    Public Function ShallowCopy() As OpeLogInfo
        ' MemberwiseClone copies the field references, so a copy made after items were added
        ' shares the same dictionary, and adding to either one shows in both. A copy made before
        ' the first add gets its own dictionary later.
        Return DirectCast(MemberwiseClone(), OpeLogInfo)
    End Function
End Class
End Namespace
