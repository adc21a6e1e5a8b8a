' A caller of the library, on data it makes: a Jet catalog and database read through DataAccess
' and OLEAccess, a SQL Server catalog through SQLAccess (the server that README starts), and a
' table made through OLEDBAccess on the DAO engine.
Imports System.IO

''' <summary>Reads the first row of a filled table, as ConvertSQL's callers do.</summary>
Class TableReader
    Inherits ConvertSQL

    Public Function FirstRow(ByVal strTableName As String) As String()
        Dim strData() As String = Nothing
        DataTableToArray(ds_Data.Tables(strTableName), strData)
        Return strData
    End Function
End Class

Module Program
    Sub Main()
        Dim strFolder As String = Path.Combine(Path.GetTempPath(), "gardetor-example-" & Process.GetCurrentProcess().Id)
        Directory.CreateDirectory(strFolder)
        Dim strCatalog As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ctsys.mdb")
        Dim strData As String = Path.Combine(strFolder, "data.mdb")
        File.WriteAllBytes(strCatalog, New Byte() {})
        File.WriteAllBytes(strData, New Byte() {})

        ' The catalog beside the executable names the database of table T010.
        Dim access As New DataAccess
        access.ExecuteNonQuery("S000", "CREATE TABLE S000 (A000 TEXT, A011 TEXT)", strCatalog)
        Dim ole As New OLEAccess
        ole.OpenDatabase(0, 0, strCatalog, Nothing, Nothing, "", "", "", "")
        ole.OpenRecordset(0, 0, "S000")
        ole.AddNew_Recordset(0)
        ole.Recordset_Field_SetValue(0, "A000", "T010")
        ole.Recordset_Field_SetValue(0, "A011", strData)
        ole.Update_Recordset(0)
        ole.Close_Database(0)
        access.ExecuteNonQuery("T010", "CREATE TABLE T010 (a001 TEXT, l002 INTEGER, o003 DOUBLE)")
        access.ExecuteNonQuery("T010", "CREATE INDEX Key00 ON T010 (a001)")

        ' OLEAccess: add rows, seek one and change it, then walk the index.
        ole = New OLEAccess
        ole.OpenDatabase(1, 0, strData, Nothing, Nothing, "<DATA_DB_PASSWORD>", "", "", "")
        ole.OpenRecordset(1, 1, "T010")
        ole.Recordset_Index(1) = "Key00"
        For Each strKey As String In {"b", "a"}
            ole.AddNew_Recordset(1)
            ole.Recordset_Field_SetValue(1, "a001", strKey)
            ole.Recordset_Field_SetValue(1, "l002", Asc(strKey) - 96)
            ole.Recordset_Field_SetValue(1, "o003", 0.5)
            ole.Update_Recordset(1)
        Next
        ole.Seek_Recordset(1, "=", "b")
        Console.WriteLine("OLEAccess seek b: l002 = " & ole.Recordset_Field_GetValue(1, "l002").ToString())
        ole.Edit_Recordset(1)
        ole.Recordset_Field_SetValue(1, "o003", 2.5)
        ole.Update_Recordset(1)
        ole.MoveFirst_Recordset(1)
        Do Until ole.Recordset_EOF(1)
            Console.WriteLine("OLEAccess row: " & ole.Recordset_Field_GetValue(1, "a001").ToString() & " " & ole.Recordset_Field_GetValue(1, "l002").ToString() & " " & ole.Recordset_Field_GetValue(1, "o003").ToString())
            ole.MoveNext_Recordset(1)
        Loop
        ole.Close_Database(1)

        Dim reader As New TableReader
        reader.SelectCommandFill("T010", "SELECT a001, l002, o003 FROM T010 ORDER BY a001 DESC")
        Console.WriteLine("DataAccess first row: " & String.Join(" ", reader.FirstRow("T010")))

        ' SQLAccess on the SQL Server that README starts: a table, two rows, a seek.
        Dim sql As New SQLAccess
        sql.OpenDatabase(0, 0, "example.mdf", Nothing, Nothing, "SKDATA0820", "", "", "")
        sql.Execute_Database(0, "DROP TABLE IF EXISTS T010")
        sql.Execute_Database(0, "CREATE TABLE T010 (L000 int, A001 nvarchar(10))")
        sql.Execute_Database(0, "CREATE UNIQUE INDEX aaaaaT010_PK ON T010 (L000)")
        sql.OpenRecordset(1, 0, "T010")
        For Each intKey As Integer In {1, 2}
            sql.AddNew_Recordset(1)
            sql.Recordset_Field_SetValue(1, "L000", intKey)
            sql.Recordset_Field_SetValue(1, "A001", "row" & intKey)
            sql.Update_Recordset(1)
        Next
        sql.Close_Database(0)
        sql = New SQLAccess
        sql.OpenDatabase(0, 0, "example.mdf", Nothing, Nothing, "SKDATA0820", "", "", "")
        sql.OpenRecordset(1, 0, "T010")
        sql.Recordset_Index(1) = "Key00"
        sql.Seek_Recordset(1, "=", 2)
        Console.WriteLine("SQLAccess seek 2: A001 = " & sql.Recordset_Field_GetValue(1, "A001").ToString())
        sql.Close_Database(0)

        ' OLEDBAccess: a table made in a new file through the DAO engine.
        Dim definitions As Object = New OLEDBAccess
        definitions.CreateWorkspace(0, "example", "admin", "")
        definitions.CreateDatabase(2, 0, Path.Combine(strFolder, "definitions.mdb"), ";LANGID=0x0411")
        definitions.CreateTableDef(2, "T500")
        definitions.CreateField("a001", 10, 20)
        definitions.Append_Fields()
        definitions.CreateField("l002", 4)
        definitions.Append_Fields()
        definitions.Append_TableDefs(2)
        For Each field As Object In definitions.TableDefs_Fields(2, "T500")
            Console.WriteLine("OLEDBAccess field: " & field.Name & " type " & field.Type & " size " & field.Size)
        Next
        Directory.Delete(strFolder, True)
    End Sub
End Module
