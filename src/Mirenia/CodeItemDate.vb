Namespace Mirenia
''' <summary>
''' コード名称のアイテム（日付）
''' </summary>
''' <remarks>各コントロールによくある拡大名称とコードの更新</remarks>
Public Class CodeItemDate

    ' デフォルト値
    Private Const DEFAULT_IS_JP As Boolean = True
    Private Const DEFAULT_FORMAT As String = "gy年M月d日"

    Private mText As String
    Private mCode As Date
    Private mIsJP As Boolean
    Private mFormat As String


    ''' <summary>
    ''' コード名称のアイテム（日付）の構築
    ''' </summary>
    ''' <param name="datCode">日付コード</param>
    ''' <param name="bolIsJP">True = 元号表示，False = 西暦表示</param>
    ''' <param name="strFormat">
    ''' 日付表示書式
    ''' </param>
    Public Sub New(ByRef datCode As Date _
                 , ByRef bolIsJP As Boolean _
                 , ByRef strFormat As String)
        mCode = datCode
        mIsJP = bolIsJP
        mFormat = strFormat
        ' The text is built once here. Setting Code later does not change Text or ToString.
        mText = createText()
    End Sub


    ''' <summary>
    ''' コード項目（日付コード）を取得または設定します
    ''' </summary>
    ''' <value>コード項目</value>
    ''' <returns>日付コードを返します</returns>
    Public Property Code As Date
        Get
            Return mCode
        End Get
        Set(value As Date)
            mCode = value
        End Set
    End Property

    ''' <summary>
    ''' 日付表示書式を取得します
    ''' </summary>
    ''' <value>日付表示書式</value>
    ''' <returns>日付表示書式を返します</returns>
    Public Property Format As String
        Get
            Return mFormat
        End Get
        Set(value As String)
        End Set
    End Property

    ''' <summary>
    ''' 元号表示かどうかを取得します
    ''' </summary>
    ''' <value>元号表示かどうか</value>
    ''' <returns>元号表示かどうかを返します</returns>
    Public Property IsJP As Boolean
        Set(value As Boolean)
        End Set
        Get
            Return mIsJP
        End Get
    End Property

    ''' <summary>
    ''' 選択した項目の一位置に表示する文字列を取得します
    ''' </summary>
    ''' <returns>選択した項目の一位置に表示する文字列を返します</returns>
    Public ReadOnly Property ItemText As String
        Get
            Return ToString()
        End Get
    End Property


    Public Property Text As String
        Set(value As String)
            '何もしません
        End Set
        Get
            Return mText
        End Get
    End Property


    ''' <summary>
    ''' 自身のコピーを行います
    ''' </summary>
    ''' <returns></returns>
    Public Function Clone() As CodeItemDate
        ' The copy rebuilds its text from the current Code, so it can differ from this item's
        ' Text.
        Return New CodeItemDate(Code, IsJP, Format)
    End Function


    ''' <summary>
    ''' 選択した項目の文字列表現（ToStringの代行）を返します。
    ''' </summary>
    ''' <returns>選択した項目の文字列表現を返します。</returns>
    Public Overrides Function ToString() As String
        Return mText
    End Function

    ''' <summary>
    ''' コントロールに渡すための文字列表現を返します
    ''' </summary>
    ''' <returns>コントロールに渡すための文字列表現を返します</returns>
    Private Function createText() As String
        ' Date.MinValue and Date.MaxValue mean no date and give empty text. For example, an unset
        ' Date shows as "".
        If mCode > Date.MinValue AndAlso mCode < Date.MaxValue Then
            If AppGlobal.Format IsNot Nothing Then
                ' AppGlobal.Format is reached only when mFormat is not Nothing or empty. No
                ' format, or no AppGlobal.Format, ends in Date.ToString().
                If Not String.IsNullOrEmpty(mFormat) Then
                    If mIsJP Then
                        Return AppGlobal.Format.ToJP(mCode, mFormat)
                    Else
                        Return AppGlobal.Format.ToGG(mCode, mFormat)
                    End If
                End If
            End If

            Return mCode.ToString()
        End If

        Return String.Empty
    End Function
End Class
End Namespace
