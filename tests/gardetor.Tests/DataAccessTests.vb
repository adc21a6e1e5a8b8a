Imports System.IO
Imports Xunit

''' <summary>A caller's subclass, as ConvertSQL's callers write them, to reach the protected members.</summary>
Public Class CatalogReader
    Inherits gardetor.ConvertSQL

    ''' <summary>
    ''' Reads the inherited ds_Data table of the given name through DataTableToArray, and fails the
    ''' calling test if that conversion returns False. The tests expect the first row's values as
    ''' strings, e.g. {"x", "1"} for T010 ordered by l002.
    ''' </summary>
    Public Function FirstRow(ByVal strTableName As String) As String()
        Dim strData() As String = Nothing
        Assert.True(DataTableToArray(ds_Data.Tables(strTableName), strData))
        Return strData
    End Function

    ''' <summary>
    ''' Does the same for dv_Data, which RowFilterView fills, so after T010 is filtered on l002 &gt;
    ''' 1 it yields {"y", "2"}.
    ''' </summary>
    Public Function FirstViewRow() As String()
        Dim strData() As String = Nothing
        Assert.True(DataViewToArray(dv_Data, strData))
        Return strData
    End Function
End Class

''' <summary>
''' Each test gets a new instance, so the constructor rebuilds the catalog and Dispose deletes it.
''' The catalog has one fixed place beside the executable, shared by every instance.
''' </summary>
Public Class DataAccessTests
    Implements IDisposable
    Private ReadOnly _folder As String = NewFolder()
    Private ReadOnly _catalog As String
    Private ReadOnly _data As String

    ''' <summary>A data database with table T010, and the catalog beside the executable that points to it.</summary>
    Public Sub New()
        _data = MakeDatabase(Path.Combine(_folder, "data.mdb"),
                             "CREATE TABLE T010 (a001 TEXT, l002 INTEGER)",
                             "INSERT INTO T010 VALUES ('x', 1)", "INSERT INTO T010 VALUES ('y', 2)")
        ' ConnectionOpen finds a table's file through ctsys.mdb beside the executable, so the file
        ' is deleted first and each test sees only the two rows made below.
        _catalog = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ctsys.mdb")
        File.Delete(_catalog)
        ' S000 maps a table name (A000) to its database file (A011). T010 maps to the real data
        ' file, and T099 to gone.mdb, which is never created, so the two failing cases differ.
        MakeDatabase(_catalog, "CREATE TABLE S000 (A000 TEXT, A011 TEXT)",
                     "INSERT INTO S000 VALUES ('T010', '" & _data & "')",
                     "INSERT INTO S000 VALUES ('T099', '" & Path.Combine(_folder, "gone.mdb") & "')")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Removes the catalog so no later test finds these rows.
        File.Delete(_catalog)
    End Sub

    <Fact>
    Public Sub ConnectionOpenFindsTheTablesDatabaseInTheCatalog()
        Dim access As New gardetor.DataAccess
        Dim strPath As String = Nothing
        ' The path found for T010 comes back through the second argument, which starts as Nothing
        ' and must equal the data file afterward.
        Assert.True(access.ConnectionOpen("T010", strPath))
        Assert.Equal(_data, strPath)
        Assert.True(access.ConnectionClose())
    End Sub

    <Fact>
    Public Sub ConnectionOpenFailsForATableWithoutCatalogRowOrFile()
        Dim access As New gardetor.DataAccess
        Dim strMissing As String = Nothing
        ' T020 has no catalog row, and T099 has a row whose file is missing. Both return False and
        ' set the path to an empty string, and the missing file is logged as event 1 with the
        ' file-not-found message.
        Assert.False(access.ConnectionOpen("T020", strMissing))
        Assert.Equal("", strMissing)
        Dim strGone As String = Nothing
        Assert.False(access.ConnectionOpen("T099", strGone))
        Assert.Equal("", strGone)
        Assert.True(EventLogged(1, "Could not find file"))
    End Sub

    <Fact>
    Public Sub CommitKeepsAndRollbackDropsTheRows()
        Dim access As New gardetor.DataAccess
        ' The opened connection carries both transactions: the committed insert stays and the
        ' rolled-back delete is undone. The count, read afresh through QueryScalar after closing,
        ' is 2 seeded rows plus 1 inserted, 3.
        Assert.True(access.ConnectionOpen("T010"))
        Assert.True(access.BeginTransaction())
        Assert.True(access.ExecuteNonQueryOnly("INSERT INTO T010 VALUES ('z', 3)"))
        Assert.True(access.CommitTransaction())
        Assert.True(access.BeginTransaction())
        Assert.True(access.ExecuteNonQueryOnly("DELETE FROM T010"))
        Assert.True(access.RollbackTransaction())
        Assert.True(access.ConnectionClose())
        Assert.Equal(3L, QueryScalar(_data, "SELECT COUNT(*) FROM T010"))
    End Sub

    <Fact>
    Public Sub CommitWithoutTransactionFailsWithItsOwnEventId()
        Dim access As New gardetor.DataAccess
        ' No connection or transaction is open, so both calls return False and a null-reference
        ' message is logged as event 5. The delete never reaches the file, which keeps its 2 rows.
        Assert.False(access.CommitTransaction())
        Assert.False(access.ExecuteNonQueryOnly("DELETE FROM T010"))
        Assert.True(EventLogged(5, "Object reference"))
        Assert.Equal(2L, QueryScalar(_data, "SELECT COUNT(*) FROM T010"))
    End Sub

    <Fact>
    Public Sub SelectCommandFillAndRowFilterViewGiveTheFirstRows()
        Dim access As New CatalogReader
        ' SelectCommandFill opens T010 through its catalog row and fills ds_Data's table T010. A
        ' second fill of the same table with a narrower column list returns False and logs event 8
        ' naming T010.
        Assert.True(access.SelectCommandFill("T010", "SELECT a001, l002 FROM T010 ORDER BY l002"))
        Assert.Equal({"x", "1"}, access.FirstRow("T010"))
        ' RowFilterView filters the filled T010 into dv_Data, and only row y has l002 above 1.
        Assert.True(access.RowFilterView("T010", "l002 > 1"))
        Assert.Equal({"y", "2"}, access.FirstViewRow())
        Assert.False(access.SelectCommandFill("T010", "SELECT a001 FROM T010"))
        Assert.True(EventLogged(8, "T010"))
    End Sub

    <Fact>
    Public Sub SelectCommandFillOnlyRunsOnTheOpenConnection()
        Dim access As New CatalogReader
        ' SelectCommandFillOnly runs on the connection opened here and fills a ds_Data table named
        ' Rows, which need not be a database table name. The condition l002 = 2 leaves only y.
        Assert.True(access.ConnectionOpen("T010", _data))
        Assert.True(access.SelectCommandFillOnly("Rows", "SELECT a001 FROM T010 WHERE l002 = 2"))
        Assert.Equal({"y"}, access.FirstRow("Rows"))
        Assert.True(access.ConnectionClose())
    End Sub

    <Fact>
    Public Sub ExecuteNonQueryRunsOneStatementOnItsOwnConnection()
        Dim access As New gardetor.DataAccess
        ' ExecuteNonQuery opens its own connection from T010's catalog row, and QueryScalar then
        ' sees the UPDATE. The same call on the missing T404 returns False and logs event 9 naming
        ' T404.
        Assert.True(access.ExecuteNonQuery("T010", "UPDATE T010 SET a001 = 'w' WHERE l002 = 1"))
        Assert.Equal("w", QueryScalar(_data, "SELECT a001 FROM T010 WHERE l002 = 1"))
        Assert.False(access.ExecuteNonQuery("T010", "UPDATE T404 SET a001 = 'w'"))
        Assert.True(EventLogged(9, "T404"))
    End Sub
End Class
