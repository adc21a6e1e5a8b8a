Imports Xunit

Public Class AccessManagerTests
    <Fact>
    Public Sub OpenDatabaseWithNoServerWritesAllThreeLogs()
        Dim access As New gardetor.SQLAccess
        Using closer As New MessageBoxCloser
            Dim ex = Assert.ThrowsAny(Of Exception)(Function() access.OpenDatabase(0, 0, "nocatalog.mdf", Nothing, Nothing, "", "127.0.0.1,1", "", ""))
            AssertLoggedThreeWays(ex, 0)
        End Using
    End Sub
End Class
