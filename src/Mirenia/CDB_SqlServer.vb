' Completes CDB for SqlClient. The constructor creates SqlConnection and SqlDataAdapter objects,
' and SetConnection builds the connection string from server, user, password and database. The SQL
' date fragments are GETDATE-based expressions.
Namespace Mirenia
Public Class CDB_SqlServer
    Inherits CDB

    Sub New()
        MyBase.New()
        MyDbType = DbTypeEnum.SqlServer
        MyConnection = New System.Data.SqlClient.SqlConnection
        MyDataAdapter = New System.Data.SqlClient.SqlDataAdapter
    End Sub

    Public Overrides Sub SetConnection()
        Dim cns As String

        ' Unlike the Jet form, this needs ConUserID and ConDatabase set as well.
        cns = "Server=" + ConServer + ";"
        cns = cns + "User ID=" + ConUserID + ";"
        cns = cns + "Password=" + ConPassword + ";"
        cns = cns + "database=" + ConDatabase + ";"

        MyConnection.ConnectionString = cns

    End Sub

    Public Overrides ReadOnly Property MyCommand() As System.Data.Common.DbCommand
        Get
            ' New command on every read, bound to MyConnection with empty text.
            Return New System.Data.SqlClient.SqlCommand("", MyConnection)
        End Get
    End Property

    Public Overrides ReadOnly Property MyParameter() As System.Data.Common.DbParameter
        Get
            Return New System.Data.SqlClient.SqlParameter
        End Get
    End Property

    Public Overrides ReadOnly Property ValueUpdateTime() As String
        Get
            Return "GetDate()"
        End Get
    End Property

    Public Overrides ReadOnly Property ValueServerDate() As String
        Get
            ' Style 111 renders GETDATE() as yyyy/mm/dd text, and converting it back gives today
            ' at midnight, the same date-only result as DATE() in the Jet form.
            Return "CONVERT(datetime, CONVERT(varchar, GETDATE(), 111))"
        End Get
    End Property

    Public Overrides Function IsolationLevel() As System.Data.IsolationLevel
        ' Serializable, the strictest level, where the Jet form uses ReadCommitted.
        Return System.Data.IsolationLevel.Serializable
    End Function
End Class
End Namespace
