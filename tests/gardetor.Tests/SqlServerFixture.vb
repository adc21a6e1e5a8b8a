Imports Xunit

''' <summary>Starts the SQL Server stand-in on this machine for the tests that need it, and stops it after them.</summary>
Public Class SqlServerFixture
    Implements IDisposable
    Public ReadOnly DataFolder As String = NewFolder()
    Private ReadOnly _server As New SqlServerStandIn.Server(DataFolder, SqlServerStandIn.Server.DefaultPort)

    Public Sub New()
        _server.Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _server.Stop()
    End Sub
End Class

<CollectionDefinition("SQL Server")>
Public Class SqlServerCollection
    Implements ICollectionFixture(Of SqlServerFixture)
End Class
