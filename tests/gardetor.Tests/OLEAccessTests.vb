Imports System.IO
Imports Xunit

''' <summary>
''' Every test gets a new instance, so database 0 and recordset 1 on T010 with Key00 are opened
''' afresh on a new data file. T010's rows go in out of Key00 order, so index order, a1 a2 b1 c3,
''' differs from insertion order.
''' </summary>
Public Class OLEAccessTests
    Private ReadOnly _folder As String = NewFolder()
    Private ReadOnly _data As String
    Private ReadOnly _access As New gardetor.OLEAccess

    ''' <summary>Table T010 with index Key00 over (a001, l002), opened as database 0 and recordset 1 on it.</summary>
    Public Sub New()
        CloseMessageBoxes()
        _data = MakeDatabase(Path.Combine(_folder, "data.mdb"),
                             "CREATE TABLE T010 (a001 TEXT, l002 INTEGER, d003 DATETIME, o004 DOUBLE, i005 SMALLINT)",
                             "CREATE INDEX Key00 ON T010 (a001, l002)",
                             "INSERT INTO T010 VALUES ('a', 1, '2026-01-01 00:00:00', 1.5, 10)",
                             "INSERT INTO T010 VALUES ('c', 3, '2026-01-04 00:00:00', 4.5, 40)",
                             "INSERT INTO T010 VALUES ('b', 1, '2026-01-03 00:00:00', 3.5, 30)",
                             "INSERT INTO T010 VALUES ('a', 2, '2026-01-02 00:00:00', 2.5, 20)")
        ' OpenDatabase puts the file in database slot 0, and OpenRecordset opens T010 as recordset
        ' slot 1 on that database. Later calls address them only by these numbers.
        Assert.True(_access.OpenDatabase(0, 0, _data, Nothing, Nothing, "<DATA_DB_PASSWORD>", "", "", ""))
        Assert.True(_access.OpenRecordset(1, 0, "T010"))
        ' Seeks, moves and counts on recordset 1 follow the index named here.
        _access.Recordset_Index(1) = "Key00"
    End Sub

    ''' <summary>Runs the statements on database 0, then opens the table as recordset 1 of a new OLEAccess (which reads the new indexes), on index Key00.</summary>
    Private Function ReopenedOn(ByVal strTable As String, ByVal ParamArray statements As String()) As gardetor.OLEAccess
        ' The statements go through _access, so the new table and its indexes are in the file
        ' before the second OLEAccess opens it.
        For Each strSQL As String In statements
            _access.Execute_Database(0, strSQL)
        Next
        Dim other As New gardetor.OLEAccess
        Assert.True(other.OpenDatabase(0, 0, _data, Nothing, Nothing, "<DATA_DB_PASSWORD>", "", "", ""))
        Assert.True(other.OpenRecordset(1, 0, strTable))
        other.Recordset_Index(1) = "Key00"
        Return other
    End Function

    ''' <summary>a001 and l002 of each row from the current one to EOF.</summary>
    Private Shared Function RowsToEOF(ByVal access As gardetor.OLEAccess) As List(Of String)
        Dim values As New List(Of String)
        ' The loop stops at EOF, so the caller must position the recordset first, by a seek or
        ' MoveFirst. Each entry joins a001 and l002, as in "a1".
        Do Until access.Recordset_EOF(1)
            values.Add(access.Recordset_Field_GetValue(1, "a001") & access.Recordset_Field_GetValue(1, "l002"))
            access.MoveNext_Recordset(1)
        Loop
        Return values
    End Function

    <Fact>
    Public Sub OpenDatabaseNamesTheDatabaseAndCloses()
        ' Database_Name gives the opened path while the database is open and an empty string after
        ' Close_Database. SystemDB reads back the value set.
        Assert.Equal(_data, _access.Database_Name(0))
        _access.SystemDB = "system.mdw"
        Assert.Equal("system.mdw", _access.SystemDB)
        _access.Close_Database(0)
        Assert.Equal("", _access.Database_Name(0))
    End Sub

    <Fact>
    Public Sub DatabasesOfOneFamilyShareTheFirstOnesIndexColumns()
        ' Slots 50 to 52 each get their own file, whose T110 has the same Key00 on a001 and one
        ' row 'k' with l002 equal to the slot number. A seek for 'k' in slot 51 must therefore
        ' give 51, which shows each slot reads its own file even where the index columns are the
        ' same.
        For intDatabase As Integer = 50 To 52
            Dim strPath As String = MakeDatabase(Path.Combine(_folder, intDatabase & ".mdb"),
                                                 "CREATE TABLE T110 (a001 TEXT, l002 INTEGER)",
                                                 "CREATE INDEX Key00 ON T110 (a001)",
                                                 "INSERT INTO T110 VALUES ('k', " & intDatabase & ")")
            Assert.True(_access.OpenDatabase(intDatabase, 0, strPath, Nothing, Nothing, "<DATB_DB_PASSWORD>", "", "", ""))
            Assert.True(_access.OpenRecordset(intDatabase, intDatabase, "T110"))
            _access.Recordset_Index(intDatabase) = "Key00"
            _access.Seek_Recordset(intDatabase, "=", "k")
            Assert.Equal(CLng(intDatabase), _access.Recordset_Field_GetValue(intDatabase, "l002"))
        Next
    End Sub

    <Fact>
    Public Sub EachTableReadsItsOwnIndexOfTheSameName()
        ' T060's Key00 is on l002 alone, unlike T010's on (a001, l002). Seeking above 6 finds l002
        ' 7, row g, only when T060's own index is used.
        Dim other As gardetor.OLEAccess = ReopenedOn("T060", "CREATE TABLE T060 (a001 TEXT, l002 INTEGER)", "CREATE INDEX Key00 ON T060 (l002)",
                                                     "INSERT INTO T060 VALUES ('f', 6)", "INSERT INTO T060 VALUES ('g', 7)")
        other.Seek_Recordset(1, ">", 6)
        Assert.Equal("g", other.Recordset_Field_GetValue(1, "a001"))
    End Sub

    <Fact>
    Public Sub SeekReadsItsRowsInTheOrderOfTheIndexItsWhereCompares()
        ' T020's rows go in as c3, a2, b1, a1. The seek on a leaves only the matching rows, a1
        ' then a2 in Key00 order, and RowsToEOF stops after them. Key02 starts with the same
        ' columns and does not change that order.
        Dim other As gardetor.OLEAccess = ReopenedOn("T020", "CREATE TABLE T020 (a001 TEXT, l002 INTEGER, o003 DOUBLE)", "CREATE INDEX Key00 ON T020 (a001, l002)",
                                                     "CREATE INDEX Key01 ON T020 (l002)", "CREATE INDEX Key02 ON T020 (a001, l002, o003)",
                                                     "INSERT INTO T020 VALUES ('c', 3, 1)", "INSERT INTO T020 VALUES ('a', 2, 2)",
                                                     "INSERT INTO T020 VALUES ('b', 1, 3)", "INSERT INTO T020 VALUES ('a', 1, 4)")
        other.Seek_Recordset(1, "=", "a")
        Assert.Equal({"a1", "a2"}, RowsToEOF(other))
        ' Key01 is on l002 alone, and only row a2 has l002 = 2.
        other.Recordset_Index(1) = "Key01"
        other.Seek_Recordset(1, "=", 2)
        Assert.Equal("a", other.Recordset_Field_GetValue(1, "a001"))
    End Sub

    <Fact>
    Public Sub SeekFindsTheFirstRowInIndexOrderForEachComparison()
        ' Seek takes the operator, then key values in Key00 column order. ("a", 2) is the full key
        ' of row a2, whose o004 is 2.5.
        _access.Seek_Recordset(1, "=", "a", 2)
        Assert.False(_access.Recordset_NoMatch(1))
        Assert.False(_access.Recordset_EOF(1))
        Assert.Equal(2.5, _access.Recordset_Field_GetValue(1, "o004"))
        _access.Seek_Recordset(1, ">=", "b")
        Assert.Equal("b", _access.Recordset_Field_GetValue(1, "a001"))
        ' For ">" the current row is the first above the key in index order, so a2 comes after a1.
        ' For "<" and "<=" it is the last matching row: below b are a1 and a2, giving a2. At or
        ' below (c, 3) all four rows match, giving c3 with i005 40, and one MoveNext then reaches
        ' EOF while NoMatch stays False.
        _access.Seek_Recordset(1, ">", "a", 1)
        Assert.Equal({"a", "2"}, {_access.Recordset_Field_GetValue(1, "a001"), _access.Recordset_Field_GetValue(1, "l002").ToString()})
        _access.Seek_Recordset(1, "<", "b")
        Assert.Equal({"a", "2"}, {_access.Recordset_Field_GetValue(1, "a001"), _access.Recordset_Field_GetValue(1, "l002").ToString()})
        _access.Seek_Recordset(1, "<=", "c", 3)
        Assert.Equal(40S, _access.Recordset_Field_GetValue(1, "i005"))
        _access.MoveNext_Recordset(1)
        Assert.True(_access.Recordset_EOF(1))
        Assert.False(_access.Recordset_NoMatch(1))
        ' A seek with no match sets NoMatch and leaves the recordset at both EOF and BOF.
        _access.Seek_Recordset(1, "=", "z")
        Assert.True(_access.Recordset_NoMatch(1))
        Assert.True(_access.Recordset_EOF(1))
        Assert.True(_access.Recordset_BOF(1))
        Assert.Equal("T010", _access.Recordset_Name(1))
        Assert.Equal("Key00", _access.Recordset_Index(1))
        ' Recordset_Index_Field reads back what is set, and Close_Recordset clears the name to an
        ' empty string.
        _access.Recordset_Index_Field(1) = 1
        Assert.Equal(1, _access.Recordset_Index_Field(1))
        _access.Close_Recordset(1)
        Assert.Equal("", _access.Recordset_Name(1))
    End Sub

    <Fact>
    Public Sub MovesWalkTheIndexOrderAndCountTheRows()
        ' The count covers the rows the recordset holds now: all 4 at first, then 2 after the seek
        ' on a leaves a1 and a2.
        Assert.Equal(4, _access.Recordset_RecordCount(1))
        _access.MoveFirst_Recordset(1)
        Assert.Equal({"a1", "a2", "b1", "c3"}, RowsToEOF(_access))
        ' MoveLast lands on c3 and MovePrevious on b1, walking the index order backwards.
        _access.MoveLast_Recordset(1)
        Assert.Equal("c", _access.Recordset_Field_GetValue(1, "a001"))
        _access.MovePrevious_Recordset(1)
        Assert.Equal("b", _access.Recordset_Field_GetValue(1, "a001"))
        _access.Seek_Recordset(1, "=", "a")
        Assert.Equal(2, _access.Recordset_RecordCount(1))
    End Sub

    <Fact>
    Public Sub AddNewEditAndDeleteWriteTheRows()
        ' Day-first dates, which Jet does not read.
        WithDayFirstDates(
            Sub()
                _access.AddNew_Recordset(1)
                ' The value d' holds a quote, and the date is set while day-first dates are in
                ' force. The reads through QueryScalar show both were written as given.
                _access.Recordset_Field_SetValue(1, "a001", "d'")
                _access.Recordset_Field_SetValue(1, "l002", 5)
                _access.Recordset_Field_SetValue(1, "d003", #12/15/2026#)
                _access.Recordset_Field_SetValue(1, "o004", 6.5)
                Assert.Equal("d'", _access.Recordset_Field_GetValue(1, "a001"))
                ' i005 is never set, so it reads 0 before Update.
                Assert.Equal(0, _access.Recordset_Field_GetValue(1, "i005"))
                _access.Update_Recordset(1)
                Assert.Equal(#12/15/2026#, QueryScalar(_data, "SELECT d003 FROM T010 WHERE a001 = 'd''' AND l002 = 5 AND o004 = 6.5"))

                ' The new row is found again by its full key (d', 5) and edited in place, and the
                ' SQL reads confirm o004 and the new date.
                _access.Seek_Recordset(1, "=", "d'", 5)
                _access.Edit_Recordset(1)
                _access.Recordset_Field_SetValue(1, "o004", 7.5)
                _access.Recordset_Field_SetValue(1, "d003", #3/1/2026#)
                Assert.Equal(7.5, _access.Recordset_Field_GetValue(1, "o004"))
                Assert.Equal("d'", _access.Recordset_Field_GetValue(1, "a001"))
                _access.Update_Recordset(1)
                Assert.Equal(7.5, QueryScalar(_data, "SELECT o004 FROM T010 WHERE a001 = 'd'''"))
                Assert.Equal(#3/1/2026#, QueryScalar(_data, "SELECT d003 FROM T010 WHERE a001 = 'd'''"))
            End Sub)

        ' Deleting a2 leaves 4 seeded rows plus 1 added minus 1 deleted, 4 rows, none with key (a,
        ' 2).
        _access.Seek_Recordset(1, "=", "a", 2)
        _access.Delete_Recordset(1)
        Assert.Equal(4L, QueryScalar(_data, "SELECT COUNT(*) FROM T010"))
        Assert.Equal(0L, QueryScalar(_data, "SELECT COUNT(*) FROM T010 WHERE a001 = 'a' AND l002 = 2"))
    End Sub

    <Fact>
    Public Sub ExecuteDatabaseRunsAStatementAndColumnsListTheTable()
        ' S001 has no index, so it is opened straight away as recordset 2 without a reopened
        ' OLEAccess. Recordset_Columns returns a DataTable whose COLUMN_NAME column lists a001
        ' then l002.
        _access.Execute_Database(0, "CREATE TABLE S001 (a001 TEXT, l002 INTEGER)")
        Assert.True(_access.OpenRecordset(2, 0, "S001"))
        Dim columns As DataTable = _access.Recordset_Columns(2)
        Assert.Equal({"a001", "l002"}, columns.Rows.Cast(Of DataRow)().Select(Function(r) r("COLUMN_NAME").ToString()))
    End Sub

    <Fact>
    Public Sub SeekOnAMissingTableThrowsAfterWritingTheLogs()
        ' OpenRecordset returns True even for the missing T404. The failure appears only at the
        ' seek, which throws, and AssertLoggedThreeWays checks the logs with 1.
        Assert.True(_access.OpenRecordset(3, 0, "T404"))
        _access.Recordset_Index(3) = "Key00"
        Dim ex = Assert.ThrowsAny(Of Exception)(Sub() _access.Seek_Recordset(3, "=", "a"))
        AssertLoggedThreeWays(ex, 1)
    End Sub
End Class
