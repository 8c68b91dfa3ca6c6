Imports System.Windows.Forms

''' <summary>The Login job on the SQL Server stand-in.</summary>
Public Class LoginTests
    Implements IDisposable

    Private ReadOnly sql As StandIn

    Public Sub New()
        ProgramFolder.Prepare()
        sql = New StandIn()
        StandIn.ResetAppGlobal()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        StandIn.ResetAppGlobal()
        sql.Dispose()
    End Sub

    <Fact>
    Public Sub Smoke()
        AppGlobal.DB.CreatConnection(0)
        Dim t = AppGlobal.DB.GetDataTable("SELECT TOP 1 * FROM SENCOM;")
        Assert.True(t.Rows.Count > 0)
    End Sub
End Class
