Imports System.IO
Imports Xunit

''' <summary>A caller's ADOAccess on Jet files: it sets the protected switch to OLE DB.</summary>
Public Class JetADOAccess
    Inherits gardetor.ADOAccess

    Public Sub New()
        ' Set in the constructor, so the mode is fixed before the first late-bound call that any
        ' test makes through this subclass.
        _blnSQLClient_OLEDB = False
    End Sub
End Class

''' <summary>
''' OLEDBAccess and ADOAccess are near twins with the same members: each test runs on both, the
''' second through its Jet subclass, called late-bound as a COM caller does.
''' </summary>
Public Class DAOWrapperTests
    ''' <summary>
    ''' xUnit builds a new instance for every test, so each test gets its own folder and a fresh
    ''' data.mdb from the constructor, and no test sees another test's writes.
    ''' </summary>
    Private ReadOnly _folder As String = NewFolder()
    Private ReadOnly _data As String

    ''' <summary>Table T010 with index Key00 over (a001, l002); its rows in this order in the file.</summary>
    Public Sub New()
        CloseMessageBoxes()
        ' The file order c1, a2, b1, a1 differs from the Key00 order a1, a2, b1, c1. A seek that
        ' ignored the index, or a write that hit the wrong 'a' row, therefore shows up in the
        ' asserts.
        _data = MakeDatabase(Path.Combine(_folder, "data.mdb"),
                             "CREATE TABLE T010 (a001 TEXT, l002 INTEGER, o003 DOUBLE)",
                             "CREATE INDEX Key00 ON T010 (a001, l002)",
                             "INSERT INTO T010 VALUES ('c', 1, 3.5)", "INSERT INTO T010 VALUES ('a', 2, 1.5)",
                             "INSERT INTO T010 VALUES ('b', 1, 2.5)", "INSERT INTO T010 VALUES ('a', 1, 0.5)")
    End Sub

    ''' <summary>A new wrapper with workspace 0 and the Jet file open as database 0.</summary>
    Private Function Opened(ByVal wrapper As Type) As Object
        ' The wrapper is held as Object, so every member call in these tests is resolved at run
        ' time, which needs Option Strict Off in effect for this file.
        Dim access As Object = Activator.CreateInstance(wrapper)
        Assert.True(access.CreateWorkspace(0, "ws" & wrapper.Name, "admin", ""))
        Assert.True(access.OpenDatabase(0, 0, _data))
        Return access
    End Function

    ''' <summary>Recordset 1 on T010 with index Key00.</summary>
    Private Function OnT010(ByVal wrapper As Type) As Object
        Dim access As Object = Opened(wrapper)
        Assert.True(access.OpenRecordset(1, 0, "T010"))
        ' The key values that the tests pass to Seek_Recordset follow this index's column order,
        ' a001 then l002.
        access.Recordset_Index(1) = "Key00"
        Return access
    End Function

    ''' <summary>Database 5 made at def5.mdb, with table T500 begun in it: a001 (Text 20, zero length allowed) and l002 (Long) appended.</summary>
    Private Function BeganT500(ByVal access As Object) As String
        Dim strDef5 As String = Path.Combine(_folder, "def5.mdb")
        Assert.True(access.CreateDatabase(5, 0, strDef5, ";LANGID=0x0411"))
        Assert.True(access.CreateTableDef(5, "T500"))
        ' Append_Fields and the AllowZeroLength setter take no field argument, so they act on the
        ' field from the latest CreateField. The type 10 and size 20 set here are read back in
        ' DefinitionsAreMadeInTheFile.
        Assert.True(access.CreateField("a001", 10, 20))
        access.Fields_AllowZeroLength = True
        access.Append_Fields()
        Assert.True(access.CreateField("l002", 4))
        access.Append_Fields()
        Return strDef5
    End Function

    <Theory, InlineData(GetType(gardetor.OLEDBAccess)), InlineData(GetType(JetADOAccess))>
    Public Sub WorkspaceKeepsItsNameDatabasesAndTransactions(ByVal wrapper As Type)
        Dim access As Object = Opened(wrapper)
        Assert.Equal("ws" & wrapper.Name, access.Workspace_Name(0))
        Assert.Equal(_data, access.Workspace_Databases(0)(0).Name)
        access.BeginTrans_Workspace(0)
        access.CommitTrans_Workspace(0)
        ' The commit has already ended the transaction, so this rollback must fail. It must leave
        ' exactly one entry in Errors, with number 3034 and the message text checked below.
        Assert.ThrowsAny(Of Exception)(Sub() access.Rollback_Workspace(0))
        Assert.Equal(1S, access.Errors_Count)
        Assert.Equal(3034, access.Errors_Number)
        Assert.Contains("without first beginning a transaction", access.Errors(0).Description)
        access.SystemDB = "system.mdw"
        Assert.Equal("system.mdw", access.SystemDB)
        access.Close_Workspace(0)
        Assert.Equal(0S, access.Workspace_Databases(0).Count)
    End Sub

    <Theory, InlineData(GetType(gardetor.OLEDBAccess)), InlineData(GetType(JetADOAccess))>
    Public Sub OpenDatabaseReadsTheFileAndCloseDatabaseClosesOnlyItsOwn(ByVal wrapper As Type)
        Dim access As Object = Opened(wrapper)
        access.Execute_Database(0, "INSERT INTO T010 VALUES ('d', 4, 5.5)")
        ' The rows are counted through a separate query on the file path, so the insert must have
        ' reached the file: the constructor's 4 rows plus this one give 5.
        Assert.Equal(5L, QueryScalar(_data, "SELECT COUNT(*) FROM T010"))
        Assert.Equal(_data, access.Database_Name(0))
        Dim table As Object = access.Database_TableDefs(0)("T010")
        Assert.Equal({"a001", "l002", "o003"}, DirectCast(table.Fields, IEnumerable).Cast(Of Object)().Select(Function(f) CStr(f.Name)))
        Assert.Equal({"a001", "l002"}, DirectCast(table.Indexes("Key00").Fields, IEnumerable).Cast(Of Object)().Select(Function(f) CStr(f.Name)))
        Assert.Equal("T010", access.Database_Containers(0)("Tables").Documents(0).Name)
        Assert.Equal(0S, access.Database_QueryDefs(0).Count)
        Assert.ThrowsAny(Of Exception)(Sub() access.OpenDatabase(1, 0, Path.Combine(_folder, "none.mdb")))
        Assert.True(access.OpenRecordset(1, 0, "T010"))
        Assert.True(access.OpenRecordset(2, 0, "T010"))
        Assert.True(access.OpenDatabase(2, 0, _data))
        ' Recordset 3 belongs to database 2, while recordsets 1 and 2 belong to database 0.
        ' Closing database 2 next must remove only its own recordset.
        Assert.True(access.OpenRecordset(3, 2, "T010"))
        access.Close_Database(2)
        ' Database 2 is closed, so the DELETE must throw, and the count of 5 in the file shows it
        ' never ran.
        Assert.ThrowsAny(Of Exception)(Sub() access.Execute_Database(2, "DELETE FROM T010"))
        Assert.Equal(5L, QueryScalar(_data, "SELECT COUNT(*) FROM T010"))
        Assert.Equal(1S, access.Workspace_Databases(0).Count)
        ' The collection object is read before Close_Database(0) and checked again after it, so
        ' the close must empty that same object. Its count of 2 shows that recordset 3 left along
        ' with database 2.
        Dim recordsets As Object = access.Database_Recordsets(0)
        Assert.Equal(2S, recordsets.Count)
        access.Close_Database(0)
        Assert.Equal(0S, recordsets.Count)
    End Sub

    <Theory, InlineData(GetType(gardetor.OLEDBAccess)), InlineData(GetType(JetADOAccess))>
    Public Sub SeekAndGetValueAnswerTheFirstMatchingRowInTheFile(ByVal wrapper As Type)
        Dim access As Object = OnT010(wrapper)
        Assert.Equal("Key00", access.Recordset_Index(1))
        ' In Key00 order, (a,2) is the second key; its row is the second in the file, with o003 of
        ' 1.5.
        access.Seek_Recordset(1, "=", "a", 2)
        Assert.False(access.Recordset_NoMatch(1))
        Assert.Equal(1.5, access.Recordset_Field_GetValue(1, "o003"))
        ' The '>=' seek lands on the first key at or after (b,1), which is (b,1) itself.
        access.Seek_Recordset(1, ">=", "b", 1)
        Assert.Equal({"b", "1", "2.5"}, {"a001", "l002", "o003"}.Select(Function(f) CStr(access.Recordset_Field_GetValue(1, f))))
        ' No key equals (z,9), so NoMatch must be set, and the field read must give Nothing rather
        ' than a value from the previously sought row.
        access.Seek_Recordset(1, "=", "z", 9)
        Assert.True(access.Recordset_NoMatch(1))
        Assert.Null(access.Recordset_Field_GetValue(1, "o003"))
        ' After the failed seek, MoveFirst must reach a row and a single MoveNext must reach EOF,
        ' so this recordset is expected to show one row here even though T010 holds four.
        access.MoveFirst_Recordset(1)
        Assert.False(access.Recordset_EOF(1))
        access.MoveNext_Recordset(1)
        Assert.True(access.Recordset_EOF(1))
    End Sub

    <Fact>
    Public Sub GetValueWhereTellsWhetherTheRecordsetsTableHasTheRow()
        Dim access As Object = OnT010(GetType(gardetor.OLEDBAccess))
        ' Field names and values come in pairs, with empty strings for the unused pairs; (b,1) is
        ' a row of T010 and (b,2) is not.
        Assert.True(access.Recordset_Field_GetValue_WHERE(1, "a001", "b", "l002", "1", "", "", "", ""))
        Assert.False(access.Recordset_Field_GetValue_WHERE(1, "a001", "b", "l002", "2", "", "", "", ""))
    End Sub

    <Theory, InlineData(GetType(gardetor.OLEDBAccess)), InlineData(GetType(JetADOAccess))>
    Public Sub WritesLandOnTheSoughtRowInTheFile(ByVal wrapper As Type)
        Dim access As Object = OnT010(wrapper)
        access.AddNew_Recordset(1)
        access.Recordset_Field_SetValue(1, "a001", "d")
        access.Recordset_Field_SetValue(1, "l002", 4)
        access.Recordset_Field_SetValue(1, "o003", 4.5)
        access.Update_Recordset(1)
        ' The new row (d,4) must be found by Seek through Key00, so the write has to reach the
        ' index as well as the table.
        access.Seek_Recordset(1, "=", "d", 4)
        Assert.Equal(4.5, access.Recordset_Field_GetValue(1, "o003"))

        ' Only (a,2) is edited. (a,1), which comes first in Key00, must keep its 0.5, so the edit
        ' has to land on the sought row.
        access.Seek_Recordset(1, "=", "a", 2)
        access.Edit_Recordset(1)
        access.Recordset_Field_SetValue(1, "o003", 9.5)
        access.Update_Recordset(1)
        Assert.Equal(9.5, QueryScalar(_data, "SELECT o003 FROM T010 WHERE a001 = 'a' AND l002 = 2"))
        Assert.Equal(0.5, QueryScalar(_data, "SELECT o003 FROM T010 WHERE a001 = 'a' AND l002 = 1"))

        access.Seek_Recordset(1, "=", "b", 1)
        access.Delete_Recordset(1)
        ' After (b,1) is deleted, the file holds c, a, a and the added d, which sort to a,a,c,d.
        Assert.Equal("a,a,c,d", QueryScalar(_data, "SELECT group_concat(a001) FROM (SELECT a001 FROM T010 ORDER BY a001)"))
    End Sub

    <Theory, InlineData(GetType(gardetor.OLEDBAccess)), InlineData(GetType(JetADOAccess))>
    Public Sub RollbackUndoesAWriteAndCommitKeepsIt(ByVal wrapper As Type)
        Dim access As Object = OnT010(wrapper)
        ' Rollback runs first, while o003 of row c still holds its original 3.5. The first pass
        ' therefore checks the undo, and the second checks that 7.5 is kept.
        For Each blnCommit As Boolean In {False, True}
            access.BeginTrans_Workspace(0)
            access.Seek_Recordset(1, "=", "c", 1)
            access.Edit_Recordset(1)
            access.Recordset_Field_SetValue(1, "o003", 7.5)
            access.Update_Recordset(1)
            If blnCommit Then access.CommitTrans_Workspace(0) Else access.Rollback_Workspace(0)
            Assert.Equal(If(blnCommit, 7.5, 3.5), QueryScalar(_data, "SELECT o003 FROM T010 WHERE a001 = 'c'"))
        Next
    End Sub

    <Fact>
    Public Sub ADOAccessReopenedOnTheSameTableAndIndexSeeksAgain()
        Dim access As Object = OnT010(GetType(JetADOAccess))
        access.Seek_Recordset(1, "=", "b", 1)
        ' Slot 1 is opened again on the same table, and the index is set again before the next
        ' Seek, which must still find (a,2) with o003 of 1.5.
        Assert.True(access.OpenRecordset(1, 0, "T010"))
        access.Recordset_Index(1) = "Key00"
        access.Seek_Recordset(1, "=", "a", 2)
        Assert.Equal(1.5, access.Recordset_Field_GetValue(1, "o003"))
    End Sub

    <Theory, InlineData(GetType(gardetor.OLEDBAccess)), InlineData(GetType(JetADOAccess))>
    Public Sub DefinitionsAreMadeInTheFile(ByVal wrapper As Type)
        Dim access As Object = Opened(wrapper)
        Dim strDef5 As String = BeganT500(access)
        ' Database 6 is created while T500 is still being built. The index calls below still go to
        ' T500, which is then appended to database 5.
        Assert.True(access.CreateDatabase(6, 0, Path.Combine(_folder, "def6.mdb"), ";LANGID=0x0411"))
        Assert.True(access.CreateIndex("Key00"))
        Assert.True(access.CreateIndexField("a001"))
        access.Append_IndexFields()
        access.Indexes_Primary = True
        access.Indexes_Unique = True
        Assert.Equal("Key00", access.Indexes_Name)
        access.Append_Indexes()
        access.Append_TableDefs(5)
        ' Type 10 is the same code used for the text field a001; the property starts as 'items'
        ' and is then set to 'all items'.
        Assert.True(access.CreateProperty(5, "T500", "Description", 10, "items"))
        access.Append_Properties(5, "T500")
        Assert.True(access.TableDefs_Property_SetValue(5, "T500", "Description", "all items"))
        Assert.Equal("all items", access.TableDefs_Property_GetValue(5, "T500", "Description"))
        Assert.True(access.TableDefs_Fields_AllowZeroLength(5, "T500", "a001"))
        ' Opening def5.mdb again as database 7 reads the definitions from the file, so the sizes,
        ' types and primary flag here come from disk, not from the objects built above.
        Assert.True(access.OpenDatabase(7, 0, strDef5))
        Assert.Equal(20, access.TableDefs_Fields_Size(7, "T500", "a001"))
        Assert.Equal(10S, access.TableDefs_Fields_Type(7, "T500", "a001"))
        Assert.Equal(4, access.TableDefs_Fields_Size(7, "T500", "l002"))
        Assert.True(access.TableDefs_Indexes(7, "T500")("Key00").Primary)
        ' Renaming to T501 and back leaves the name T500 in place for the calls that follow.
        access.TableDefs_Name(5, "T500") = "T501"
        access.TableDefs_Name(5, "T501") = "T500"

        Assert.True(access.CreateTableDef_CopyFrom(6, "T600", 5, "T500"))
        Assert.Equal({"a001", "l002"}, DirectCast(access.TableDefs_Fields(6, "T600"), IEnumerable).Cast(Of Object)().Select(Function(f) CStr(f.Name)))
        Assert.Equal("all items", access.TableDefs_Property_GetValue(6, "T600", "Description"))
        Assert.True(access.CreateTableDef(6, "T601"))
        Assert.True(access.CreateField("a001", 10, 20))
        access.Append_Fields()
        access.Append_TableDefs(6)
        ' T601 holds only a001, the single column of Key00 in T500, so the copied index fits; the
        ' refresh comes before the read of its Unique flag.
        Assert.True(access.CreateIndex_CopyFrom(6, "T601", 5, "T500"))
        access.Refresh_TableDefs(6)
        Assert.True(access.TableDefs_Indexes(6, "T601")("Key00").Unique)

        access.Delete_Properties(5, "T500", "Description")
        Assert.Equal(0S, access.TableDefs_Properties(5, "T500").Count)
        access.Delete_Fields(5, "T500", "l002")
        Assert.Equal(1S, access.TableDefs_Fields(5, "T500").Count)
        ' Deleting T601 a second time must fail and record error number 3265.
        access.Delete_TableDef(6, "T601")
        Assert.ThrowsAny(Of Exception)(Sub() access.Delete_TableDef(6, "T601"))
        Assert.Equal(3265, access.Errors_Number)
        access.Refresh_TableDefs(6)
        Assert.Equal(1S, access.Database_TableDefs(6).Count)

        ' QueryDefs_RecordCount must give 0 for Q600, because T600 received definitions but no
        ' rows, and 4 for Q010 over T010. Counting must leave no recordset open in database 0.
        Assert.True(access.CreateQueryDef(6, "Q600", "SELECT a001 FROM T600"))
        Assert.Equal(0, access.QueryDefs_RecordCount(6, "Q600"))
        Assert.True(access.CreateQueryDef(0, "Q010", "SELECT a001 FROM T010"))
        Assert.Equal(4, access.QueryDefs_RecordCount(0, "Q010"))
        Assert.Equal(0S, access.Database_Recordsets(0).Count)
        access.Delete_QueryDef(6, "Q600")
        Assert.Equal(0S, access.Database_QueryDefs(6).Count)
    End Sub

    <Theory, InlineData(GetType(gardetor.OLEDBAccess)), InlineData(GetType(JetADOAccess))>
    Public Sub DeletingThePrimaryKeyFreesItsColumnsAndKeepsTheRows(ByVal wrapper As Type)
        Dim access As Object = Opened(wrapper)
        Dim strDef5 As String = BeganT500(access)
        ' Key00 is the primary key over both columns and Key01 covers l002 alone, so l002 sits in
        ' two indexes.
        Assert.True(access.CreateIndex("Key00"))
        For Each strField As String In {"a001", "l002"}
            Assert.True(access.CreateIndexField(strField))
            access.Append_IndexFields()
        Next
        access.Indexes_Primary = True
        access.Indexes_Unique = True
        access.Append_Indexes()
        Assert.True(access.CreateIndex("Key01"))
        Assert.True(access.CreateIndexField("l002"))
        access.Append_IndexFields()
        access.Append_Indexes()
        access.Append_TableDefs(5)
        ' MakeDatabase writes to the same file outside the wrapper: a row in T500, a view over
        ' that table, and table T501, whose primary key Key00 is made by SQL rather than through
        ' CreateIndex.
        MakeDatabase(strDef5, "INSERT INTO T500 VALUES ('x', 1)", "CREATE VIEW Q500 AS SELECT a001 FROM T500", "CREATE TABLE T501 (a001 TEXT, CONSTRAINT Key00 PRIMARY KEY (a001))")

        access.Delete_Indexes(5, "T500", "Key00")
        access.Refresh_TableDefs(5)
        Assert.Equal({"Key01"}, DirectCast(access.TableDefs_Indexes(5, "T500"), IEnumerable).Cast(Of Object)().Select(Function(i) CStr(i.Name)))
        ' Once Key01 is also gone, l002 is in no index. Its deletion is checked both on the
        ' definitions already held and after a refresh.
        access.Delete_Indexes(5, "T500", "Key01")
        access.Delete_Fields(5, "T500", "l002")
        For Each blnRefresh As Boolean In {False, True}
            If blnRefresh Then access.Refresh_TableDefs(5)
            Assert.Equal({"a001"}, DirectCast(access.TableDefs_Fields(5, "T500"), IEnumerable).Cast(Of Object)().Select(Function(f) CStr(f.Name)))
            Assert.Equal(0S, access.TableDefs_Indexes(5, "T500").Count)
        Next
        ' The row and the view made by SQL must survive the index and field deletions.
        Assert.Equal("x", QueryScalar(strDef5, "SELECT a001 FROM Q500"))
        ' A key made as a SQL constraint must also be removable by its name through
        ' Delete_Indexes.
        access.Delete_Indexes(5, "T501", "Key00")
        access.Refresh_TableDefs(5)
        Assert.Equal(0S, access.TableDefs_Indexes(5, "T501").Count)
    End Sub

    <Theory, InlineData(GetType(gardetor.OLEDBAccess)), InlineData(GetType(JetADOAccess))>
    Public Sub RecordsetMembersComeFromTheDAORecordset(ByVal wrapper As Type)
        Dim access As Object = OnT010(wrapper)
        ' Recordset 1, opened without a type, reports all 4 rows at once.
        Assert.Equal(4, access.Recordset_RecordCount(1))
        Assert.True(access.OpenRecordset(2, 0, "T010", DAO.RecordsetTypeEnum.dbOpenDynaset))
        Assert.Equal(CShort(DAO.RecordsetTypeEnum.dbOpenDynaset), access.Recordset_Type(2))
        Assert.Equal("T010", access.Recordset_Name(2))
        Assert.Equal(3S, access.Recordset_Fields(2).Count)
        Assert.Equal(4, access.Recordset_Fields_Size(2, "l002"))
        Assert.Equal(7S, access.Recordset_Fields_Type(2, "o003"))
        ' FieldSize of a001 is expected to be 1, matching the one-letter value 'c' of the
        ' dynaset's current first row.
        Assert.Equal(1, access.Recordset_Fields_FieldSize(2, "a001"))
        ' The dynaset reports 1 before MoveLast and 4 after it at the end of the test. Its rows
        ' come in file order, starting with c.
        Assert.Equal(1, access.Recordset_RecordCount(2))
        Assert.False(access.Recordset_BOF(2))
        Dim first As Array = access.Recordset_Bookmark(2)
        ' FindFirst reaches (b,1), third in file order. MovePrevious then steps to (a,2), whose
        ' l002 comes back as the Long 2.
        access.FindFirst_Recordset(2, "a001 = 'b'")
        Assert.Equal("b", access.Recordset_Fields(2)("a001").Value)
        access.MovePrevious_Recordset(2)
        Assert.Equal(2L, access.Recordset_Fields(2)("l002").Value)
        access.Edit_Recordset(2)
        access.Recordset_Fields(2)("o003").Value = 8.5
        access.Update_Recordset(2)
        Assert.Equal(8.5, QueryScalar(_data, "SELECT o003 FROM T010 WHERE a001 = 'a' AND l002 = 2"))
        ' After Update, LastModified must equal the bookmark of the row just edited, (a,2).
        Assert.Equal(access.Recordset_Bookmark(2), access.Recordset_LastModified(2))
        ' Setting the saved bookmark returns the dynaset to its first row, c.
        access.Recordset_Bookmark(2) = first
        Assert.Equal("c", access.Recordset_Fields(2)("a001").Value)
        access.MoveLast_Recordset(2)
        Assert.Equal(4, access.Recordset_RecordCount(2))
        access.Close_Recordset(2)
        Assert.Equal(1S, access.Database_Recordsets(0).Count)
    End Sub
End Class

''' <summary>ADOAccess in its default mode, on SQL Server (the stand-in) and its catalog ctsys.</summary>
<Collection("SQL Server")>
Public Class ADOAccessSqlServerTests

    ''' <summary>
    ''' The fixture comes from the 'SQL Server' collection, so these tests share one server and do
    ''' not run in parallel with other tests in that collection.
    ''' </summary>
    Public Sub New(ByVal server As SqlServerFixture)
        CloseMessageBoxes()
        Dim setup As New gardetor.SQLAccess
        Assert.True(setup.OpenDatabase(0, 0, Path.Combine(server.DataFolder, "ctsys.mdf"), Nothing, Nothing, "", "", "", ""))
        ' The lock table is dropped and made again in each test's constructor, so every test
        ' starts with exactly the rows (u1,T010) and (u2,T020).
        setup.Execute_Database(0, "DROP TABLE IF EXISTS lock; CREATE TABLE lock (a001 nvarchar(10), a002 nvarchar(10)); INSERT INTO lock VALUES ('u1', 'T010'); INSERT INTO lock VALUES ('u2', 'T020')")
        setup.Close_Database(0)
    End Sub

    <Fact>
    Public Sub DefaultModeOpensCtsysAndLooksUpTheLockTable()
        Dim access As Object = New gardetor.ADOAccess
        Assert.True(access.CreateWorkspace(0, "ws", "sa", ""))
        Assert.True(access.OpenDatabase(0, 0, "ctsys"))
        Assert.True(access.OpenRecordset(1, 0, "lock"))
        ' All given pairs must match one row: (u2,T020) does and (u2,T010) does not. A column
        ' absent from lock gives False rather than an exception, and a single pair for u1 is
        ' enough.
        Assert.True(access.Recordset_Field_GetValue_WHERE(1, "a001", "u2", "a002", "T020", "", "", "", ""))
        Assert.False(access.Recordset_Field_GetValue_WHERE(1, "a001", "u2", "a002", "T010", "", "", "", ""))
        Assert.False(access.Recordset_Field_GetValue_WHERE(1, "a404", "u2", "", "", "", "", "", ""))
        Assert.True(access.Recordset_Field_GetValue_WHERE(1, "a001", "u1", "", "", "", "", "", ""))
        access.Close_Recordset(1)
        access.Close_Database(0)
    End Sub
End Class
