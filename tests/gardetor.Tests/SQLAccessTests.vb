Imports System.IO
Imports Xunit

''' <summary>
''' Tests in the SQL Server collection do not run in parallel with one another. The constructor
''' takes the SqlServerFixture whose DataFolder holds the database files.
''' </summary>
<Collection("SQL Server")>
Public Class SQLAccessTests
    ''' <summary>
    ''' The field is not ReadOnly because the constructor replaces it with a fresh SQLAccess after
    ''' creating the table.
    ''' </summary>
    Private _access As New gardetor.SQLAccess
    ''' <summary>
    ''' A GUID in N format is 32 hex digits with no hyphens. The leading c makes the catalog name
    ''' start with a letter, and each test instance gets its own catalog.
    ''' </summary>
    Private ReadOnly _catalog As String = "c" & Guid.NewGuid().ToString("N")
    Private ReadOnly _database As String

    ''' <summary>
    ''' A new catalog with table T010, made through Execute_Database as a caller would, opened as
    ''' database 0 (with the default server and login), and recordset 1 on T010 with index Key00.
    ''' </summary>
    Public Sub New(ByVal server As SqlServerFixture)
        CloseMessageBoxes()
        _database = Path.Combine(server.DataFolder, _catalog & ".mdf")
        ' The catalog is named after the file, so OpenDatabase on <catalog>.mdf gives a
        ' Database_Catalog equal to _catalog.
        Assert.True(_access.OpenDatabase(0, 0, _database, Nothing, Nothing, "SKDATA0820", "", "", ""))
        ' The unique index aaaaaT010_PK on (L000, L001, L002, I000) is the one that
        ' Recordset_Index "Key00" selects below, as the four-key seeks show. Key01 is on B003,
        ' which holds -1 or 0.
        _access.Execute_Database(0, "CREATE TABLE T010 (L000 int, L001 int, L002 int, I000 smallint, A001 nvarchar(10), O002 float, B003 smallint)")
        _access.Execute_Database(0, "CREATE UNIQUE INDEX aaaaaT010_PK ON T010 (L000, L001, L002, I000)")
        _access.Execute_Database(0, "CREATE INDEX Key01 ON T010 (B003)")
        ' In index order the keys are a (1,1,1,1), b (1,1,1,2), c (1,1,2,1), d (1,2,1,1) and e
        ' (2,1,1,1). B003 is -1 for a, c and e.
        _access.Execute_Database(0, "INSERT INTO T010 VALUES (1, 1, 1, 1, 'a', 1.5, -1); INSERT INTO T010 VALUES (1, 1, 1, 2, 'b', 2.5, 0); " &
                                    "INSERT INTO T010 VALUES (1, 1, 2, 1, 'c', 3.5, -1); INSERT INTO T010 VALUES (1, 2, 1, 1, 'd', 4.5, 0); INSERT INTO T010 VALUES (2, 1, 1, 1, 'e', 5.5, -1)")
        ' Reopened, so the index dictionary is read with the table in place.
        _access.Close_Database(0)
        _access = New gardetor.SQLAccess
        Assert.True(_access.OpenDatabase(0, 0, _database, Nothing, Nothing, "SKDATA0820", "", "", ""))
        Assert.True(_access.OpenRecordset(1, 0, "T010"))
        _access.Recordset_Index(1) = "Key00"
    End Sub

    ''' <summary>
    ''' Reads the field from the current row to EOF, so a seek must come first. The values are
    ''' compared as strings.
    ''' </summary>
    Private Function Values(ByVal strField As String) As List(Of String)
        Dim list As New List(Of String)
        Do Until _access.Recordset_EOF(1)
            list.Add(_access.Recordset_Field_GetValue(1, strField).ToString())
            _access.MoveNext_Recordset(1)
        Loop
        Return list
    End Function

    ''' <summary>Runs the statements on database 0, then opens the table as recordset 1 of a new SQLAccess (which reads the new indexes), on the index.</summary>
    Private Function ReopenedOn(ByVal strTable As String, ByVal strIndex As String, ByVal strSQL As String) As gardetor.SQLAccess
        ' strSQL runs through _access first, so the table exists when the new SQLAccess opens it
        ' and reads its indexes.
        _access.Execute_Database(0, strSQL)
        Dim other As New gardetor.SQLAccess
        Assert.True(other.OpenDatabase(0, 0, _database, Nothing, Nothing, "SKDATA0820", "", "", ""))
        Assert.True(other.OpenRecordset(1, 0, strTable))
        other.Recordset_Index(1) = strIndex
        Return other
    End Function

    <Fact>
    Public Sub OpenDatabaseConnectsToTheCatalogOfTheFileName()
        ' Database_Name is the .mdf path and Database_Catalog is its name without the extension.
        ' sqlConnection(0) is the very object getSqlConnection returns for that catalog, and the
        ' connection string names it as Initial Catalog.
        Assert.Equal(_database, _access.Database_Name(0))
        Assert.Equal(_catalog, _access.Database_Catalog(0))
        Assert.Same(_access.sqlConnection(0), _access.getSqlConnection(_catalog))
        Assert.Contains("Initial Catalog=" & _catalog & ";", _access.Get_ConnectionString(_catalog))
        _access.SystemDB = "system.mdw"
        Assert.Equal("system.mdw", _access.SystemDB)
        ' Closing leaves the connection object in slot 0 but Closed, and clears the catalog name
        ' to an empty string.
        _access.Close_Database(0)
        Assert.Equal(ConnectionState.Closed, _access.sqlConnection(0).State)
        Assert.Equal("", _access.Database_Catalog(0))
    End Sub

    <Fact>
    Public Sub DatabasesOfOneFamilyShareTheFirstOnesIndexColumns()
        ' Each slot from 50 to 52 gets its own catalog, named after the test's own plus _50 to
        ' _52, created through a separate SQLAccess with an empty password. Its T110 has a key
        ' index on A000 alone and L001 holds the slot number, so seeking 'k' in slot 52 must
        ' return 52.
        For intDatabase As Integer = 50 To 52
            Dim strDatabase As String = _database.Replace(".mdf", "_" & intDatabase & ".mdf")
            Dim setup As New gardetor.SQLAccess
            Assert.True(setup.OpenDatabase(0, 0, strDatabase, Nothing, Nothing, "", "", "", ""))
            setup.Execute_Database(0, "CREATE TABLE T110 (A000 nvarchar(10), L001 int); CREATE UNIQUE INDEX aaaaaT110_PK ON T110 (A000); INSERT INTO T110 VALUES ('k', " & intDatabase & ")")
            setup.Close_Database(0)
            Assert.True(_access.OpenDatabase(intDatabase, 0, strDatabase, Nothing, Nothing, "SKDATB0820", "", "", ""))
            Assert.True(_access.OpenRecordset(intDatabase, intDatabase, "T110"))
            _access.Recordset_Index(intDatabase) = "Key00"
            _access.Seek_Recordset(intDatabase, "=", "k")
            Assert.Equal(intDatabase, _access.Recordset_Field_GetValue(intDatabase, "L001"))
        Next
    End Sub

    <Fact>
    Public Sub SeekComparesTheIndexKeysInIndexOrder()
        ' With all four keys (1,1,1,2) only b matches, and Values stops after it, so a seek
        ' narrows the rows rather than only positioning.
        _access.Seek_Recordset(1, "=", 1, 1, 1, 2)
        Assert.False(_access.get_Recordset_NoMatch(1))
        Assert.Equal({"b"}, Values("A001"))
        ' On these rows, ">" on the full key (1,1,1,1) leaves only b, while ">" on three keys
        ' (1,1,1) leaves a, b and c. "<" on (1,1,1,2) leaves only a.
        _access.Seek_Recordset(1, ">", 1, 1, 1, 1)
        Assert.Equal({"b"}, Values("A001"))
        _access.Seek_Recordset(1, ">", 1, 1, 1)
        Assert.Equal({"a", "b", "c"}, Values("A001"))
        _access.Seek_Recordset(1, "<", 1, 1, 1, 2)
        Assert.Equal({"a"}, Values("A001"))
        ' For "<=" the current row is the last matching one in index order: a, b and c match
        ' (1,1), so the row is c.
        _access.Seek_Recordset(1, "<=", 1, 1)
        Assert.Equal("c", _access.Recordset_Field_GetValue(1, "A001"))
        ' An array as a key matches any of its values, here L002 of 1 or 2, giving a, b and c. The
        ' order is not asserted, so the values are sorted.
        _access.Seek_Recordset(1, "=", 1, 1, New Integer() {1, 2})
        Assert.Equal({"a", "b", "c"}, Values("A001").OrderBy(Function(v) v))
        _access.Recordset_Index(1) = "Key01"
        ' On Key01 the Boolean True matches B003 = -1, which gives rows a, c and e.
        _access.Seek_Recordset(1, "=", True)
        Assert.Equal({"a", "c", "e"}, Values("A001").OrderBy(Function(v) v))
        ' No row has B003 = 9, so NoMatch, EOF and BOF are all set.
        _access.Seek_Recordset(1, "=", 9)
        Assert.True(_access.get_Recordset_NoMatch(1))
        Assert.True(_access.Recordset_EOF(1))
        Assert.True(_access.Recordset_BOF(1))
        Assert.Equal("T010", _access.get_Recordset_Name(1))
        ' Close_Recordset clears the recorded table name.
        _access.Close_Recordset(1)
        Assert.Equal("", _access.get_Recordset_Name(1))
    End Sub

    <Fact>
    Public Sub EachTableReadsItsOwnIndexOfTheSameName()
        ' T020's Key01 is on A001, while T010's is on B003. Seeking "x" finds L000 7 only through
        ' T020's own index.
        Dim other As gardetor.SQLAccess = ReopenedOn("T020", "Key01", "CREATE TABLE T020 (L000 int, A001 nvarchar(10)); CREATE INDEX Key01 ON T020 (A001); INSERT INTO T020 VALUES (7, 'x')")
        other.Seek_Recordset(1, "=", "x")
        Assert.Equal(7, other.Recordset_Field_GetValue(1, "L000"))
    End Sub

    <Fact>
    Public Sub QueryRecordsetAnswersForTheTablesFields()
        ' No table Q010 exists; recordset 5 only holds the query that Seek_Recordset_SQL runs. The
        ' alias T010_A001 joins table and field name. With intRecordSetクエリ set to 5, a read of
        ' A001 on recordset 1 returns the query's e, the one row with L000 = 2.
        Assert.True(_access.OpenRecordset(5, 0, "Q010"))
        _access.Seek_Recordset_SQL(5, "SELECT A001 AS T010_A001 FROM T010 WHERE L000 = 2")
        Assert.False(_access.Recordset_EOF(5))
        _access.intRecordSetクエリ = 5
        Assert.Equal("e", _access.Recordset_Field_GetValue(1, "A001"))
    End Sub

    <Fact>
    Public Sub SeekDataReaderRemembersAKeyWithoutRows()
        ' The added row z has key (0,0,0,1). In these calls the value after the operator is 0,
        ' followed by the four key values and then A001's value.
        _access.Execute_Database(0, "INSERT INTO T010 VALUES (0, 0, 0, 1, 'z', 0.5, 0)")
        Assert.True(_access.Seek_DataReader(1, "=", 0, 0, 0, 0, 1, "z"))
        Assert.True(_access.Seek_DataReader(1, "=", 0, 1, 1, 1, 2, "b"))
        Assert.Equal("b", _access.Recordset_Field_GetValue(1, "A001"))
        ' No row has key (9,9,9,1), so the call returns False. After T010 is dropped, the same
        ' call still returns False without throwing and leaves EOF set.
        Assert.False(_access.Seek_DataReader(1, "=", 0, 9, 9, 9, 1, ""))
        _access.Execute_Database(0, "DROP TABLE T010")
        Assert.False(_access.Seek_DataReader(1, "=", 0, 9, 9, 9, 1, ""))
        Assert.True(_access.Recordset_EOF(1))
    End Sub

    <Fact>
    Public Sub SeekDataReader2AndRowMatchFindTheRowsOfTheKeys()
        ' Seek_DataReader2 takes the four keys and then A001 after the operator. Here a, b and c
        ' are each found, with b found after Seek_DataReader has read it. No row has (1,1,2,1)
        ' with z, so that call returns False and leaves EOF set.
        _access.Seek_Recordset(1, "=", 1, 1)
        Assert.True(_access.Seek_DataReader2(1, "=", 1, 1, 1, 1, "a"))
        Assert.True(_access.Seek_DataReader(1, "=", 0, 1, 1, 1, 2, "b"))
        Assert.True(_access.Seek_DataReader2(1, "=", 1, 1, 1, 2, "b"))
        _access.Seek_Recordset(1, "=", 1, 1)
        Assert.True(_access.Seek_DataReader2(1, "=", 1, 1, 2, 1, "c"))
        _access.Seek_Recordset(1, "=", 1, 1)
        Assert.False(_access.Seek_DataReader2(1, "=", 1, 1, 2, 1, "z"))
        Assert.True(_access.Recordset_EOF(1))
        ' _dataTable(1) gets the one row with L000 = 2, which is e with key (2,1,1,1). With
        ' Recordset_Index_Field at 2, dataReader_Row_照合 matches that row against (2, 1) but not
        ' (2, 2), and returns False for the single value 2.
        _access.Fill_DataTable(1, "=", 2)
        _access.Recordset_Index_Field(1) = 2
        Assert.True(_access.dataReader_Row_照合(1, _access._dataTable(1).Rows(0), "=", 2, 1))
        Assert.False(_access.dataReader_Row_照合(1, _access._dataTable(1).Rows(0), "=", 2, 2))
        Assert.False(_access.dataReader_Row_照合(1, _access._dataTable(1).Rows(0), "=", 2))
    End Sub

    <Fact>
    Public Sub FillDataTableAndSeekDataTableFindRowsInMemory()
        ' Fill_DataTable loads the rows matching (1,1), which are a, b and c, into _dataTable(1),
        ' and Seek_DataTable then finds rows among them.
        _access.Fill_DataTable(1, "=", 1, 1)
        Assert.Equal(3, _access._dataTable(1).Rows.Count)
        ' Fewer keys than the index has are allowed: (1,1,2) finds c, and (1,1,1,2) finds b with
        ' O002 2.5.
        Assert.True(_access.Seek_DataTable(1, "=", 1, 1, 2))
        Assert.Equal("c", _access.DataSet_Field_GetValue(1, "A001"))
        Assert.True(_access.Seek_DataTable(1, "=", 1, 1, 1, 2))
        Assert.Equal(2.5, _access.DataSet_Field_GetValue(1, "O002"))
        ' A fifth value is compared with A001, so (1,1,1,1,"a") matches. With "z" instead, the
        ' DataSet NoMatch is set and DataSet_Field_GetValue then returns Nothing.
        Assert.True(_access.Seek_DataTable(1, "=", 1, 1, 1, 1, "a"))
        Assert.False(_access.get_DataSet_NoMatch(1))
        Assert.False(_access.Seek_DataTable(1, "=", 1, 1, 1, 1, "z"))
        Assert.True(_access.get_DataSet_NoMatch(1))
        Assert.Null(_access.DataSet_Field_GetValue(1, "A001"))
    End Sub

    <Fact>
    Public Sub StoredProcedureRunsWithTheKeysAsParameters()
        ' The procedure is made through Execute_Database. Stored_Procedure passes 2 for @L000 and
        ' leaves its rows on recordset 1, here e.
        _access.Execute_Database(0, "CREATE PROCEDURE P010 @L000 int AS SELECT * FROM T010 WHERE L000 = @L000")
        _access.Stored_Procedure(1, "P010", 2)
        Assert.False(_access.Recordset_EOF(1))
        Assert.Equal("e", _access.Recordset_Field_GetValue(1, "A001"))
    End Sub

    <Fact>
    Public Sub MovesWalkTheIndexOrderAndCountTheRows()
        ' Move order follows the unique key: (1,1,1,1) < (1,1,1,2) < (1,1,2,1) < (1,2,1,1) <
        ' (2,1,1,1) gives a to e. After the seek on (1,1) the count is 3, for a, b and c.
        Assert.Equal(5, _access.Recordset_RecordCount(1))
        _access.MoveFirst_Recordset(1)
        Assert.Equal({"a", "b", "c", "d", "e"}, Values("A001"))
        _access.MoveLast_Recordset(1)
        Assert.Equal("e", _access.Recordset_Field_GetValue(1, "A001"))
        _access.MovePrevious_Recordset(1)
        Assert.Equal("d", _access.Recordset_Field_GetValue(1, "A001"))
        _access.Seek_Recordset(1, "=", 1, 1)
        Assert.Equal(3, _access.Recordset_RecordCount(1))
    End Sub

    <Fact>
    Public Sub AddNewEditAndDeleteWriteTheRows()
        ' B004 and D005 are added after the constructor opened recordset 1 on T010. AddNew still
        ' writes them, and the later seek reads them back.
        _access.Execute_Database(0, "ALTER TABLE T010 ADD B004 bit")
        _access.Execute_Database(0, "ALTER TABLE T010 ADD D005 datetime")
        ' Day-first dates, which a server of the default language reads month first.
        WithDayFirstDates(
            Sub()
                _access.AddNew_Recordset(1)
                For Each field In {New With {.Name = "L000", .Value = CObj(3)}, New With {.Name = "L001", .Value = CObj(1)}, New With {.Name = "L002", .Value = CObj(1)}, New With {.Name = "I000", .Value = CObj(1)}, New With {.Name = "A001", .Value = CObj("f")}, New With {.Name = "B004", .Value = CObj(True)}, New With {.Name = "D005", .Value = CObj(#3/1/2026#)}}
                    _access.Recordset_Field_SetValue(1, field.Name, field.Value)
                Next
                Assert.Equal("f", _access.Recordset_Field_GetValue(1, "A001"))
                ' O002 is never set, so it reads 0 before Update.
                Assert.Equal(0, _access.Recordset_Field_GetValue(1, "O002"))
                _access.Update_Recordset(1)
                ' The 5 seeded rows plus f make 6.
                Assert.Equal(6, _access.Table_RecordCount(0, "T010"))

                _access.Seek_Recordset(1, "=", 3, 1, 1, 1)
                _access.Edit_Recordset(1)
                ' The quote in g' and the date set under day-first settings both come back
                ' unchanged through a new seek on (3,1,1,1).
                _access.Recordset_Field_SetValue(1, "A001", "g'")
                Assert.Equal("g'", _access.Recordset_Field_GetValue(1, "A001"))
                _access.Update_Recordset(1)
                _access.Seek_Recordset(1, "=", 3, 1, 1, 1)
                Assert.Equal("g'", _access.Recordset_Field_GetValue(1, "A001"))
                Assert.Equal(True, _access.Recordset_Field_GetValue(1, "B004"))
                Assert.Equal(#3/1/2026#, _access.Recordset_Field_GetValue(1, "D005"))
            End Sub)
        ' True was stored in the bit column as 1, so comparing it with -1 finds no row and
        ' recordset 2 is at EOF.
        _access.Seek_Recordset_SQL(2, "SELECT * FROM T010 WHERE B004 = -1")
        Assert.True(_access.Recordset_EOF(2))

        ' The first delete removes the current row of recordset 1, the one found by the last seek.
        ' The second, with 0 and True, follows Seek_DataTable finding e, and the count drops from
        ' 6 to 4.
        _access.Delete_Recordset(1)
        _access.Fill_DataTable(1, "=", 2)
        Assert.True(_access.Seek_DataTable(1, "=", 2, 1, 1))
        _access.Delete_Recordset(1, 0, True)
        Assert.Equal(4, _access.Table_RecordCount(0, "T010"))
    End Sub

    <Fact>
    Public Sub ADateKeyIsSoughtEditedAndDeletedWithDayFirstDates()
        ' Key00 selects T020's unique index aaaaaT020_PK on the datetime column D000.
        Dim access As gardetor.SQLAccess = ReopenedOn("T020", "Key00", "CREATE TABLE T020 (D000 datetime, A001 nvarchar(10)); CREATE UNIQUE INDEX aaaaaT020_PK ON T020 (D000)")
        WithDayFirstDates(
            Sub()
                ' Under day-first settings the row is written, sought by its date, edited and
                ' deleted, and the table ends empty. So the key date goes to the server and back
                ' unchanged each way.
                access.AddNew_Recordset(1)
                access.Recordset_Field_SetValue(1, "D000", #3/1/2026#)
                access.Recordset_Field_SetValue(1, "A001", "h")
                access.Update_Recordset(1)
                access.Seek_Recordset(1, "=", #3/1/2026#)
                access.Edit_Recordset(1)
                access.Recordset_Field_SetValue(1, "A001", "i")
                access.Update_Recordset(1)
                access.Seek_Recordset(1, "=", #3/1/2026#)
                Assert.Equal("i", access.Recordset_Field_GetValue(1, "A001"))
                access.Delete_Recordset(1)
                Assert.Equal(0, access.Table_RecordCount(0, "T020"))
            End Sub)
    End Sub

    <Fact>
    Public Sub BatchModeGathersUpdatesAndRunsThemAtOnce()
        ' With _bln一括更新モード set, Update_Recordset with 0 or 1 writes nothing, so the count stays 5.
        ' Update_Recordset with 2 then writes both gathered rows, giving 7.
        _access._bln一括更新モード = True
        For intKey As Integer = 3 To 4
            _access.AddNew_Recordset(1)
            _access.Recordset_Field_SetValue(1, "L000", intKey)
            _access.Recordset_Field_SetValue(1, "A001", "n" & intKey)
            _access.Update_Recordset(1, If(intKey = 3, 0, 1))
        Next
        Assert.Equal(5, _access.Table_RecordCount(0, "T010"))
        _access.Update_Recordset(1, 2)
        Assert.Equal(7, _access.Table_RecordCount(0, "T010"))
    End Sub

    <Fact>
    Public Sub DefinitionsViewsAndColumnsComeFromTheCatalog()
        ' Rows a, b, c and d have L000 = 1, so the view counts 4. Once the view is deleted,
        ' Database_TableDefs lists only T010.
        _access.CreateViewDef(0, "V010", "SELECT * FROM T010 WHERE L000 = 1")
        Assert.Equal(4, _access.Table_RecordCount(0, "V010"))
        _access.DeleteViewDef(0, "V010")
        Assert.Equal({"T010"}, _access.Database_TableDefs(0).Select(Function(t) t.Name))
        ' Recordset_Fields lists T010's columns in their declared order as dbTableDef items.
        Dim fields As List(Of gardetor.Models.dbTableDef) = _access.Recordset_Fields(1)
        Assert.Equal({"L000", "L001", "L002", "I000", "A001", "O002", "B003"}, fields.Select(Function(f) f.Name))
        Assert.Equal(56, fields(0).Type)
        ' A001 is nvarchar(10), which takes two bytes per character, so its size is 20.
        ' Recordset_Columns has one row per column, 7 in all, and CreateTableDef returns an object
        ' whose TABME_NAME is the given name.
        Assert.Equal(20, _access.Recordset_Fields_Size(1, "A001"))
        Assert.Equal(7, _access.Recordset_Columns(1).Rows.Count)
        Assert.Equal("T999", _access.CreateTableDef(0, "T999").TABME_NAME)
    End Sub

    <Fact>
    Public Sub ExecuteDatabaseErrorShowsLogsAndThrows()
        ' The statement on the missing T404 raises an ApplicationException whose message names the
        ' table, and AssertLoggedThreeWays checks the logs for it with 0.
        Dim ex = Assert.Throws(Of ApplicationException)(Function() _access.Execute_Database(0, "UPDATE T404 SET A001 = 'x'"))
        Assert.Contains("T404", ex.Message)
        AssertLoggedThreeWays(ex, 0)
    End Sub
End Class
