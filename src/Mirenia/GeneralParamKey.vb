' Holds a row parameter key as a value type carrying ID and CodeI, with Name and ValueColumn read
' and written through public backing fields.
Namespace Mirenia
Friend Structure GeneralParamKey
    Implements IDataRowParamKey

    Public _Name As String
    Public _ValueColumn As String
    Public ID As String
    Public CodeI As Byte

    ''' <summary>
    ''' Assigning through an IDataRowParamKey reference changes only the boxed copy, not the
    ''' original variable.
    ''' </summary>
    Public Property Name As String Implements IDataRowParamKey.Name
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            Me._Name = value
        End Set
    End Property
    Public Property ValueColumn As String Implements IDataRowParamKey.ValueColumn
        Get
            Return _ValueColumn
        End Get
        Set(ByVal value As String)
            Me._ValueColumn = value
        End Set
    End Property
End Structure
End Namespace
