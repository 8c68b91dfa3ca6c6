' Completes CDB for an OLE DB file database. The constructor creates OleDb connection and adapter
' objects, and SetConnection builds the provider string from the file path in ConServer and the
' password in ConPassword. Commands and parameters are new OleDb objects on each request.
Option Explicit On
Option Compare Binary

Imports System.Data.Common

Namespace Mirenia
Public Class CDB_Jet
    Inherits CDB

    Sub New()
        MyBase.New()
        ' Both objects start unconfigured, so SetConnection must run before the connection is
        ' opened.
        MyDbType = DbTypeEnum.Jet
        MyConnection = New System.Data.OleDb.OleDbConnection
        MyDataAdapter = New System.Data.OleDb.OleDbDataAdapter
    End Sub

    Public Overrides Sub SetConnection()
        Dim cns As String

        cns = "Provider=Microsoft.Jet.OLEDB.4.0;"
        cns = cns + "Data Source=" + ConServer + ";"
        cns = cns + "Jet OLEDB:Database Password=" + ConPassword + ";"

        MyConnection.ConnectionString = cns

    End Sub

    Public Overrides ReadOnly Property MyCommand() As DbCommand
        Get
            ' Empty command text; the caller sets CommandText before executing.
            Return New System.Data.OleDb.OleDbCommand("", MyConnection)
        End Get
    End Property

    Public Overrides ReadOnly Property MyParameter() As DbParameter
        Get
            Return New System.Data.OleDb.OleDbParameter
        End Get
    End Property

    ''' <summary>
    ''' NOW() yields date and time, while DATE() below yields the date alone.
    ''' </summary>
    Public Overrides ReadOnly Property ValueUpdateTime() As String
        Get
            Return "NOW()"
        End Get
    End Property

    Public Overrides ReadOnly Property ValueServerDate() As String
        Get
            Return "DATE()"
        End Get
    End Property

    ''' <summary>
    ''' ReadCommitted here, where the SqlServer form uses Serializable.
    ''' </summary>
    Public Overrides Function IsolationLevel() As IsolationLevel
        Return System.Data.IsolationLevel.ReadCommitted
    End Function
End Class
End Namespace
