Imports Xunit

Public Class AccessManagerTests
    Public Sub New()
        CloseMessageBoxes()
    End Sub

    <Fact>
    Public Sub OpenDatabaseWithNoServerWritesAllThreeLogs()
        Dim access As New gardetor.SQLAccess
        ' The server argument points at loopback port 1, so OpenDatabase is expected to throw; any
        ' exception type passes ThrowsAny.
        Dim ex = Assert.ThrowsAny(Of Exception)(Function() access.OpenDatabase(0, 0, "nocatalog.mdf", Nothing, Nothing, "", "127.0.0.1,1", "", ""))
        AssertLoggedThreeWays(ex, 0)
    End Sub
End Class
