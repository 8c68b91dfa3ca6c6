' Holds a row parameter key as a value type carrying c_id, c_key and c_skey, with Name backed by
' the public _name field.
Namespace Mirenia
Friend Structure SencomParamKey
    Implements IDataRowParamKey

    Public _name As String
    Public c_id As String
    Public c_key As String
    Public c_skey As String
    ''' <summary>
    ''' Unlike _name, this field is reachable only through ValueColumn, so code outside the
    ''' structure cannot set it directly.
    ''' </summary>
    Private _valueColumn As String
    Public Property Name As String Implements IDataRowParamKey.Name
        Get
            Return _name
        End Get
        Set(ByVal value As String)
            Me._name = value
        End Set
    End Property
    Public Property ValueColumn As String Implements IDataRowParamKey.ValueColumn
        Get
            Return _valueColumn
        End Get
        Set(ByVal value As String)
            Me._valueColumn = value
        End Set
    End Property
End Structure
End Namespace
