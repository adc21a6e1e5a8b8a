Imports Xunit

<Collection("SQL Server")>
Public Class SQLAccessTests
    Private ReadOnly _access As New gardetor.SQLAccess

    Public Sub New(ByVal server As SqlServerFixture)
    End Sub

    <Fact>
    Public Sub Smoke()
        Assert.True(_access.OpenDatabase(0, 0, "c:\data\smoke.mdf", Nothing, Nothing, "SKDATA0820", "", "", ""))
        _access.Execute_Database(0, "CREATE TABLE T010 (l000 int, a001 nvarchar(10), o002 float)")
        _access.Execute_Database(0, "CREATE UNIQUE INDEX aaaaaT010_PK ON T010 (l000)")
        Assert.Equal(1, _access.Execute_Database(0, "INSERT INTO T010 VALUES (1, 'x', 1.5)"))
        _access.Close_Database(0)
        Assert.True(_access.OpenDatabase(0, 0, "c:\data\smoke.mdf", Nothing, Nothing, "SKDATA0820", "", "", ""))
        Assert.True(_access.OpenRecordset(1, 0, "T010"))
        _access.Recordset_Index(1) = "Key00"
        _access.Seek_Recordset(1, "=", 1)
        Assert.Equal("x", _access.Recordset_Field_GetValue(1, "a001"))
    End Sub
End Class
