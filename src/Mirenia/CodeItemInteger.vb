' Holds an integer code with a display name for list controls such as ComboBox, which show the
' item's ToString. The display is either the name alone or the code, zero-padded to Place digits,
' followed by Separate and the name. The constructor assigns through the properties, so a Nothing
' string becomes empty and a negative Place becomes 0. Clone rebuilds a copy the same way.
Namespace Mirenia
''' <summary>
''' コード名称のアイテム
''' </summary>
''' <remarks>各コントロールによくある拡大名称とコードの更新</remarks>
Public Class CodeItemInteger

    Private Const DEFAULT_SEPARATE As String = " "

    Private mText As String
    Private mCode As Integer
    Private mTextWithCode As Boolean
    Private mSeparate As String
    ''' <summary>
    ''' Minimum width of the shown code. PadLeft never truncates, so code 1234 with Place 3 stays
    ''' "1234".
    ''' </summary>
    Private mPlace As Integer


    ''' <summary>
    ''' コード名称のアイテムの構築
    ''' </summary>
    ''' <param name="strText">名称</param>
    ''' <param name="intCode">コード</param>
    ''' <param name="bolTextWithCode">True = 名称とコード表示，False = コードのみ表示</param>
    ''' <param name="strSeparate">
    ''' コードと名称の区切り文字列
    ''' すでに値が存在する場合，設定する必要はありません
    ''' </param>
    ''' <param name="intPlace">コードの桁数</param>
    Public Sub New(Optional ByRef strText As String = "" _
                 , Optional ByRef intCode As Integer = 0 _
                 , Optional ByRef bolTextWithCode As Boolean = False _
                 , Optional ByRef strSeparate As String = DEFAULT_SEPARATE _
                 , Optional ByRef intPlace As Integer = 0)

        ' Assigning through the properties rather than the fields applies their normalisation to
        ' constructor arguments too.
        Text = strText
        Code = intCode
        TextWithCode = bolTextWithCode
        Separate = strSeparate
        Place = intPlace

    End Sub

    ''' <summary>
    ''' コード項目を取得または設定します
    ''' </summary>
    ''' <value>コード項目</value>
    ''' <returns>コード項目を返します</returns>
    Public Property Code As Integer
        Get
            Return mCode
        End Get
        Set(value As Integer)
            mCode = value
        End Set
    End Property

    ''' <summary>
    ''' 選択した項目の一位置に表示する文字列を取得します
    ''' </summary>
    ''' <returns>選択した項目の一位置に表示する文字列を返します</returns>
    Public ReadOnly Property ItemText As String
        Get
            ' Delegates to ToString, so ItemText and the text shown in a list always match.
            Return ToString()
        End Get
    End Property


    Public Property Place As Integer
        Get
            Return mPlace
        End Get
        Set(value As Integer)
            ' Clamped because String.PadLeft throws on a negative width.
            If value < 0 Then value = 0

            mPlace = value
        End Set
    End Property

    ''' <summary>
    ''' コードの区切り文字列の変更を行います
    ''' </summary>
    ''' <value>コード名称のアイテム項目の区切り文字列</value>
    ''' <returns>区切り文字列を返します</returns>
    Public Property Separate As String
        Get
            Return mSeparate
        End Get
        Set(value As String)
            ' Nothing is stored as empty so the concatenation in ToString never deals with
            ' Nothing.
            If value Is Nothing Then value = String.Empty

            mSeparate = value
        End Set
    End Property

    ''' <summary>
    ''' 項目名の設定または取得を行います
    ''' </summary>
    ''' <value>項目名</value>
    ''' <returns>項目名を返します</returns>
    Public Property Text As String
        Get
            Return mText
        End Get
        Set(value As String)
            If value Is Nothing Then value = String.Empty

            mText = value
        End Set
    End Property

    ''' <summary>
    ''' 項目名の表示方法を取得または設定します
    ''' </summary>
    ''' <value>項目名の表示方法</value>
    ''' <returns>項目名の表示方法を返します</returns>
    Public Property TextWithCode As Boolean
        Get
            Return mTextWithCode
        End Get
        Set(value As Boolean)
            mTextWithCode = value

        End Set
    End Property


    ''' <summary>
    ''' 自身のコピーを行います
    ''' </summary>
    ''' <returns></returns>
    Public Function Clone() As CodeItemInteger
        ' Goes through the constructor, so the copy passes the same normalisation. Every field is
        ' a value type or a string, so the copy shares no mutable state.
        Return New CodeItemInteger(Text, Code, TextWithCode, Separate, Place)
    End Function

    ''' <summary>
    ''' 選択した項目の文字列表現（ToStringの代行）を返します。
    ''' </summary>
    ''' <returns>選択した項目の文字列表現を返します。</returns>
    ''' <remarks>ComboBoxの表示に使われるためOverridesする必要があります</remarks>
    Public Overrides Function ToString() As String
        ' Built on each call, so property changes after construction show immediately. Example:
        ' Code 7, Place 3, Separate " " and Text "Apple" give "007 Apple"; with TextWithCode False
        ' the result is "Apple".
        If mTextWithCode Then
            Return mCode.ToString.PadLeft(mPlace, "0"c) & mSeparate & mText
        Else
            Return mText
        End If
    End Function


End Class
End Namespace
