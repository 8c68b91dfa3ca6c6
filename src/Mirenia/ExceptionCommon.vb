Namespace Mirenia
    ''' <summary>
    ''' 共通エラー(エラー処理種別＝制御指定)
    ''' </summary>
    Public Class ExceptionCommon
        Inherits MessageDialogErrorException

#Region "コンストラクタ"
        ''' <summary>
        ''' コンストラクタ
        ''' </summary>
        ''' <param name="strMessage">エラーメッセージ</param>
        Public Sub New(ByRef strMessage As String)
            ' Every overload passes its arguments unchanged to MessageDialogErrorException, and
            ' this class adds no state of its own.
            MyBase.New(strMessage)
        End Sub
        ''' <summary>
        ''' コンストラクタ
        ''' </summary>
        ''' <param name="strMessage">エラーメッセージ</param>
        ''' <param name="expError">例外クラス</param>
        Public Sub New(ByRef strMessage As String, ByVal expError As System.Exception)
            ' Because the message and SQL parameters are ByRef, VB passes a literal or expression
            ' argument through a temporary.
            MyBase.New(strMessage, expError)
        End Sub
        ''' <summary>
        ''' コンストラクタ
        ''' </summary>
        ''' <param name="strMessage">エラーメッセージ</param>
        ''' <param name="expError">例外クラス</param>
        ''' <param name="strSQL">データベースに発行していたSQL</param>
        Public Sub New(ByRef strMessage As String, ByVal expError As System.Exception, ByRef strSQL As String)
            MyBase.New(strMessage, expError, strSQL)
        End Sub
        ''' <summary>
        ''' コンストラクタ
        ''' </summary>
        ''' <param name="strMessage">エラーメッセージ</param>
        ''' <param name="intDatabaseIndex">エラー発生時、操作していたデータベース</param>
        Public Sub New(ByRef strMessage As String, ByRef intDatabaseIndex As Integer)
            ' The database index overloads leave out the SQL text. Use the four-argument form when
            ' both the SQL and the database are known.
            MyBase.New(strMessage, intDatabaseIndex)
        End Sub
        ''' <summary>
        ''' コンストラクタ
        ''' </summary>
        ''' <param name="strMessage">エラーメッセージ</param>
        ''' <param name="expError">例外クラス</param>
        ''' <param name="intDatabaseIndex">エラー発生時、操作していたデータベース</param>
        Public Sub New(ByRef strMessage As String, ByVal expError As System.Exception, ByRef intDatabaseIndex As Integer)
            MyBase.New(strMessage, expError, intDatabaseIndex)
        End Sub
        ''' <summary>
        ''' コンストラクタ
        ''' </summary>
        ''' <param name="strMessage">エラーメッセージ</param>
        ''' <param name="expError">例外クラス</param>
        ''' <param name="strSQL">データベースに発行していたSQL</param>
        ''' <param name="intDatabaseIndex">エラー発生時、操作していたデータベース</param>
        Public Sub New(ByRef strMessage As String, ByVal expError As System.Exception, ByRef strSQL As String, ByRef intDatabaseIndex As Integer)
            MyBase.New(strMessage, expError, strSQL, intDatabaseIndex)
        End Sub
#End Region

        ''' <summary>
        ''' エラー処理種別を判断するための定数を返します
        ''' </summary>
        Public Overrides ReadOnly Property ActionKind As ErrorActionKind
            Get
                ' ActionKind is the only member overridden here, so it alone sets this error apart
                ' from its sibling classes. It returns COMMON.
                Return ErrorActionKind.COMMON
            End Get
        End Property
    End Class
End Namespace
