' Represents one master-data category as a button whose caption is built from a numeric category
' code and a name, and carries the table and field names for that master. Setting ItemCode or
' ItemName rebuilds the base caption through getItemText, and the shadowing Text property ignores
' assignments, so the caption always follows those two values. CompareTo orders buttons by
' ItemCode, so a list of them sorts by code.
Imports System.Windows.Forms

Namespace Mirenia

    ''' <summary>　マスター編集選択項目コントロール定義、マスターの情報を持つ</summary>
    Public Class ControlButtonMasterEditMenu
        Inherits ControlBasisButton
        Implements IComparable

        '/// プロパティー変数定義部


        ''' <summary>デフォルト選択の項目であるかどうか</summary>
        Private mDefaultEnabled As Boolean = False

        ''' <summary>区分コード</summary>
        Private mItemCode As Integer = Integer.MinValue

        ''' <summary>区分名称</summary>
        Private mItemName As String = String.Empty

        ''' <summary>SQLマスターテーブル指定</summary>
        Private mSqlMasterID As String = String.Empty

        ''' <summary>SQLマスター名称フィールド指定</summary>
        Private mSqlMasterName As String = String.Empty

        ''' <summary>SQLマスター表示順フィールド</summary>
        Private mSqlOrderField As String = String.Empty

        Public Sub New()
            MyBase.New()
        End Sub

        '/// プロパティー定義部

        ''' <summary>デフォルト選択の項目であるかどうか</summary>
        Public Property DefaultEnabled() As Boolean
            Get
                Return mDefaultEnabled
            End Get
            Set(Value As Boolean)
                mDefaultEnabled = Value
            End Set
        End Property

        ''' <summary>区分コード</summary>
        Public Property ItemCode() As Integer
            Get
                Return mItemCode
            End Get
            Set(ByVal Value As Integer)
                ' An unchanged value skips the caption rebuild.
                If mItemCode <> Value Then
                    mItemCode = Value
                    MyBase.Text = getItemText()
                End If
            End Set
        End Property

        ''' <summary>区分コード・名称文字列</summary>
        Public ReadOnly Property ItemCodeText() As String
            Get
                Return getItemTextCode()
            End Get
        End Property

        ''' <summary>区分名称</summary>
        Public Property ItemName() As String
            Get
                Return mItemName
            End Get
            Set(ByVal Value As String)
                ' Equals with Nothing is False, so assigning Nothing stores it; getItemText treats
                ' Nothing like an empty name.
                If Not mItemName.Equals(Value) Then
                    mItemName = Value
                    MyBase.Text = getItemText()
                End If
            End Set
        End Property

        ''' <summary>SQLマスターテーブル指定</summary>
        Public Property SqlMasterID() As String
            Get
                Return mSqlMasterID
            End Get
            Set(ByVal Value As String)
                ' Value must not be Nothing, since Trim is called on it directly; the same holds
                ' for the two setters below.
                mSqlMasterID = Value.Trim
            End Set
        End Property

        ''' <summary>SQLマスター名称フィールド指定</summary>
        Public Property SqlMasterName() As String
            Get
                Return mSqlMasterName
            End Get
            Set(ByVal Value As String)
                mSqlMasterName = Value.Trim
            End Set
        End Property

        ''' <summary>SQLマスター表示順フィールド</summary>
        Public Property SqlOrderField() As String
            Get
                Return mSqlOrderField
            End Get
            Set(ByVal Value As String)
                mSqlOrderField = Value.Trim
            End Set
        End Property

        ''' <summary>表示テキスト（区分コード・名称から生成）</summary>
        Public Overloads Property Text() As String
            Get
                Return getItemText()
            End Get
            Set(ByVal value As String)
                'Nop
            End Set
        End Property

        '/// メソッド定義部

        Public Function CompareTo(obj As Object) As Integer Implements IComparable.CompareTo
            Dim intCompare As Integer = 0
            If TypeOf obj Is ControlButtonMasterEditMenu Then
                ' An object of any other type compares as 0.
                intCompare = mItemCode.CompareTo(DirectCast(obj, ControlButtonMasterEditMenu).ItemCode)
            End If
            Return intCompare
        End Function

        Private Function getItemText() As String
            ' Code part and name are joined by one space only when both are present: code 1203
            ' with name N gives 【12－03】 N.
            Dim strResult As String = getItemTextCode()
            If Not String.IsNullOrEmpty(mItemName) Then
                If Not String.IsNullOrEmpty(strResult) Then
                    strResult &= " "
                End If
                strResult &= mItemName
            End If
            Return strResult
        End Function

        Private Function getItemTextCode() As String
            ' Codes split into hundreds and a two-digit remainder: 1203 gives 【12－03】 and 5 gives
            ' 【0－05】. Negative codes, including the unset Integer.MinValue, give an empty string,
            ' leaving only the name.
            If mItemCode >= 0 Then
                Return "【" & (mItemCode \ 100).ToString & "－" & (mItemCode Mod 100).ToString.PadLeft(2, "0"c) & "】"
            End If
            Return String.Empty
        End Function

    End Class
End Namespace
