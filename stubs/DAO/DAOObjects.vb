' Stand-in for the DAO engine (Microsoft's COM DAO library, not on this machine): its collections,
' table definitions, fields, indexes and properties. Once a table definition is in a database, its
' fields and indexes are those of the table in the file, and changing them changes the file.
Imports System.Text.RegularExpressions

Namespace Global.DAO
    ''' <summary>
    ''' One collection for every collection interface of DAO.vb: items by name or by position, in
    ''' the order they were appended.
    ''' </summary>
    Public Class DaoCollection
        Implements Fields, Indexes, Properties, Databases, Containers, Documents, QueryDefs, Errors, IEnumerable
        Friend ReadOnly Items As New List(Of Object)

        Public ReadOnly Property Count As Short Implements _Collection.Count, Errors.Count
            Get
                Return CShort(Items.Count)
            End Get
        End Property

        ''' <summary>Walks a copy, so an item may be closed or deleted on the way.</summary>
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator, _Collection.GetEnumerator, Fields.GetEnumerator, Indexes.GetEnumerator, Properties.GetEnumerator, Databases.GetEnumerator, QueryDefs.GetEnumerator
            Return Items.ToArray().GetEnumerator()
        End Function

        Public Overridable Sub Append(ByVal [Object] As Object) Implements _DynaCollection.Append, Fields.Append, Indexes.Append, Properties.Append
            If Find([Object].Name) IsNot Nothing Then DBEngine.Fail(3367, "Cannot append. An object with that name already exists in the collection.")
            Items.Add([Object])
        End Sub

        Public Overridable Sub Delete(ByVal Name As String) Implements _DynaCollection.Delete, Fields.Delete, Indexes.Delete, Properties.Delete, QueryDefs.Delete
            Items.Remove(GetItem(Name))
        End Sub

        Friend Function Find(ByVal strName As String) As Object
            Return Items.Find(Function(o) String.Equals(o.Name, strName, StringComparison.OrdinalIgnoreCase))
        End Function

        ''' <summary>A number is a position from 0; anything else a name.</summary>
        Friend Function GetItem(ByVal vItem As Object) As Object
            Dim item As Object = Nothing
            If TypeOf vItem Is String Then
                item = Find(vItem)
            ElseIf 0 <= vItem AndAlso vItem < Items.Count Then
                item = Items(vItem)
            End If
            If item Is Nothing Then DBEngine.Fail(3265, "Item not found in this collection.")
            Return item
        End Function

        ''' <summary>The default member, for late-bound callers.</summary>
        Default Public ReadOnly Property Item(ByVal vItem As Object) As Object
            Get
                Return GetItem(vItem)
            End Get
        End Property

        Private ReadOnly Property FieldsItem(ByVal vItem As Object) As Field Implements Fields.Item
            Get
                Return GetItem(vItem)
            End Get
        End Property

        Private ReadOnly Property IndexesItem(ByVal vItem As Object) As Index Implements Indexes.Item
            Get
                Return GetItem(vItem)
            End Get
        End Property

        Private ReadOnly Property PropertiesItem(ByVal vItem As Object) As [Property] Implements Properties.Item
            Get
                Return GetItem(vItem)
            End Get
        End Property

        Private ReadOnly Property DatabasesItem(ByVal vItem As Object) As Database Implements Databases.Item
            Get
                Return GetItem(vItem)
            End Get
        End Property

        Private ReadOnly Property ContainersItem(ByVal vItem As Object) As Container Implements Containers.Item
            Get
                Return GetItem(vItem)
            End Get
        End Property

        Private ReadOnly Property DocumentsItem(ByVal vItem As Object) As Document Implements Documents.Item
            Get
                Return GetItem(vItem)
            End Get
        End Property

        Private ReadOnly Property QueryDefsItem(ByVal vItem As Object) As QueryDef Implements QueryDefs.Item
            Get
                Return GetItem(vItem)
            End Get
        End Property

        Private ReadOnly Property ErrorsItem(ByVal vItem As Object) As [Error] Implements Errors.Item
            Get
                Return GetItem(vItem)
            End Get
        End Property
    End Class

    ''' <summary>The tables of a database: appending one creates it in the file, deleting drops it.</summary>
    Public Class TableDefs
        Inherits DaoCollection
        Private ReadOnly _database As DatabaseObject

        Friend Sub New(ByVal db As DatabaseObject)
            _database = db
        End Sub

        Default Public Shadows ReadOnly Property Item(ByVal vItem As Object) As TableDef
            Get
                Return GetItem(vItem)
            End Get
        End Property

        ''' <summary>Reads the definitions from the file again; properties made in memory are lost.</summary>
        Public Sub Refresh()
            Items.Clear()
            For Each row As DataRow In Rows(_database.Connection, "SELECT name FROM sqlite_master WHERE type = 'table' AND name NOT LIKE 'sqlite%' ORDER BY name").Rows
                Dim td As New TableDef With {.Name = row("name")}
                For Each fld As Field In Field.ReadColumns(_database.Connection, td.Name)
                    fld.TableDef = td
                    td.Fields.Items.Add(fld)
                Next
                td.Indexes.Items.AddRange(ReadIndexes(_database.Connection, td.Name))
                td.Database = _database
                Items.Add(td)
            Next
        End Sub

        ''' <summary>The table is created with its fields, its primary key as a named constraint, and its other indexes.</summary>
        Public Overrides Sub Append(ByVal [Object] As Object)
            Dim td As TableDef = [Object]
            ' A TableDef with Connect and SourceTableName set is still created here as a local
            ' table from its own Fields, and without fields it fails with 3264. DAO appends such a
            ' TableDef as a link to the source table, and that link needs no fields of its own.
            ' Attributes is also ignored here.
            If Find(td.Name) Is Nothing Then
                If td.Fields.Count = 0 Then DBEngine.Fail(3264, "No field defined--cannot append TableDef or Index.")
                Dim columns As List(Of String) = td.Fields.Items.Cast(Of Field)().Select(Function(fld) fld.Definition).ToList()
                For Each index As Index In td.Indexes.Items.Where(Function(i) i.Primary)
                    columns.Add("CONSTRAINT " & Quote(index.Name) & " PRIMARY KEY (" & index.ColumnList & ")")
                Next
                Run(_database.Connection, "CREATE TABLE " & Quote(td.Name) & " (" & String.Join(", ", columns) & ")")
                For Each index As Index In td.Indexes.Items.Where(Function(i) Not i.Primary)
                    index.Create(_database.Connection, td.Name)
                Next
                td.Database = _database
            End If
            MyBase.Append(td)
        End Sub

        Public Overrides Sub Delete(ByVal Name As String)
            Dim td As TableDef = GetItem(Name)
            Run(_database.Connection, "DROP TABLE " & Quote(td.Name))
            Items.Remove(td)
        End Sub
    End Class

    ''' <summary>The saved queries of a database; deleting one drops its view.</summary>
    Public Class QueryDefList
        Inherits DaoCollection
        Private ReadOnly _database As DatabaseObject

        Friend Sub New(ByVal db As DatabaseObject)
            _database = db
        End Sub

        Public Overrides Sub Delete(ByVal Name As String)
            Dim qd As QueryDef = GetItem(Name)
            Run(_database.Connection, "DROP VIEW " & Quote(qd.Name))
            Items.Remove(qd)
        End Sub
    End Class

    Public Class Recordsets
        Inherits DaoCollection

        Default Public Shadows ReadOnly Property Item(ByVal vItem As Object) As Recordset
            Get
                Return GetItem(vItem)
            End Get
        End Property
    End Class

    ''' <summary>The fields or the indexes of a table definition; once the table is in a file, they change it.</summary>
    Public Class TableDefItems
        Inherits DaoCollection
        Private ReadOnly _tableDef As TableDef

        Friend Sub New(ByVal td As TableDef)
            _tableDef = td
        End Sub

        Public Overrides Sub Append(ByVal [Object] As Object)
            Dim db As DatabaseObject = _tableDef.Database
            If TypeOf [Object] Is Field Then DirectCast([Object], Field).TableDef = _tableDef
            If db IsNot Nothing AndAlso Find([Object].Name) Is Nothing Then
                If TypeOf [Object] Is Index Then
                    DirectCast([Object], Index).Create(db.Connection, _tableDef.Name)
                Else
                    Run(db.Connection, "ALTER TABLE " & Quote(_tableDef.Name) & " ADD COLUMN " & DirectCast([Object], Field).Definition)
                End If
            End If
            MyBase.Append([Object])
        End Sub

        Public Overrides Sub Delete(ByVal Name As String)
            Dim item As Object = GetItem(Name)
            Dim db As DatabaseObject = _tableDef.Database
            Dim index As Index = TryCast(item, Index)
            If db IsNot Nothing Then
                If index IsNot Nothing AndAlso index.Primary AndAlso (index.StoredName Is Nothing OrElse index.StoredName.StartsWith("sqlite_autoindex_")) Then
                    DropPrimaryKey(db.Connection)
                ElseIf index IsNot Nothing Then
                    Run(db.Connection, "DROP INDEX " & Quote(index.StoredName))
                Else
                    Run(db.Connection, "ALTER TABLE " & Quote(_tableDef.Name) & " DROP COLUMN " & Quote(item.Name))
                End If
            End If
            Items.Remove(item)
        End Sub

        ''' <summary>
        ''' SQLite cannot drop a PRIMARY KEY constraint: the table is made again without it under a
        ''' new name, takes the rows, and takes the old one's name (leaving the queries on it as they
        ''' are) and its other indexes.
        ''' </summary>
        Private Sub DropPrimaryKey(ByVal cn As Mono.Data.Sqlite.SqliteConnection)
            Dim strNew As String = Quote(_tableDef.Name & ".new")
            Dim strSQL As String = CStr(Rows(cn, "SELECT sql FROM sqlite_master WHERE type = 'table' AND name = ? COLLATE NOCASE", _tableDef.Name).Rows(0)(0))
            strSQL = Regex.Replace(strSQL, ",\s*(CONSTRAINT\s+(""[^""]*""|\S+)\s+)?PRIMARY\s+KEY\s*\([^)]*\)", "", RegexOptions.IgnoreCase)
            Run(cn, Regex.Replace(strSQL, "^CREATE\s+TABLE\s+(""[^""]*""|\[[^\]]*\]|[^\s(]+)", "CREATE TABLE " & strNew, RegexOptions.IgnoreCase))
            Run(cn, "INSERT INTO " & strNew & " SELECT * FROM " & Quote(_tableDef.Name))
            Dim indexes As DataTable = Rows(cn, "SELECT sql FROM sqlite_master WHERE type = 'index' AND tbl_name = ? COLLATE NOCASE AND sql IS NOT NULL", _tableDef.Name)
            Run(cn, "DROP TABLE " & Quote(_tableDef.Name))
            Run(cn, "PRAGMA legacy_alter_table = ON; ALTER TABLE " & strNew & " RENAME TO " & Quote(_tableDef.Name) & "; PRAGMA legacy_alter_table = OFF")
            For Each row As DataRow In indexes.Rows
                Run(cn, row("sql"))
            Next
        End Sub
    End Class

    Public Class TableDef
        Private _name As String

        Public Property Attributes As Integer
        Public Property SourceTableName As String = ""
        Public Property Connect As String = ""
        Public ReadOnly Property Fields As TableDefItems
        Public ReadOnly Property Indexes As TableDefItems
        Public ReadOnly Property Properties As New DaoCollection
        ''' <summary>The database whose file holds the table, once it is appended or read.</summary>
        Friend Property Database As DatabaseObject

        Public Sub New()
            Fields = New TableDefItems(Me)
            Indexes = New TableDefItems(Me)
        End Sub

        ''' <summary>Renaming a table in a file renames it there.</summary>
        Public Property Name As String
            Get
                Return _name
            End Get
            Set(ByVal value As String)
                If Database IsNot Nothing Then Run(Database.Connection, "ALTER TABLE " & Quote(_name) & " RENAME TO " & Quote(value))
                _name = value
            End Set
        End Property

        Public Function CreateField(Optional ByVal Name As Object = Nothing, Optional ByVal Type As Object = Nothing, Optional ByVal Size As Object = Nothing) As Field
            Return Field.Create(Name, Type, Size)
        End Function

        Public Function CreateIndex(Optional ByVal Name As Object = Nothing) As Index
            Return New Index With {.Name = CStr(Name)}
        End Function

        Public Function CreateProperty(Optional ByVal Name As Object = Nothing, Optional ByVal Type As Object = Nothing, Optional ByVal Value As Object = Nothing, Optional ByVal DDL As Object = Nothing) As [Property]
            Return PropertyObject.Create(Name, Type, Value)
        End Function
    End Class

    ''' <summary>A field of a table definition, of an index or of a recordset, whose Value is that of the recordset's current row.</summary>
    Public Class Field
        ''' <summary>DAO's type numbers 1 to 12 by the column type written for them, and their sizes.</summary>
        Private Shared ReadOnly TypeNames As String() = {"", "BIT", "BYTE", "SMALLINT", "INTEGER", "CURRENCY", "REAL", "DOUBLE", "DATETIME", "BINARY", "TEXT", "LONGBINARY", "MEMO"}
        Private Shared ReadOnly TypeSizes As Integer() = {0, 1, 1, 2, 4, 8, 4, 8, 8, 255, 255, 0, 0}
        Private Shared ReadOnly OtherTypeNames As New Dictionary(Of String, Short)(StringComparer.OrdinalIgnoreCase) From {
            {"BOOLEAN", 1}, {"YESNO", 1}, {"TINYINT", 2}, {"SHORT", 3}, {"INT", 4}, {"LONG", 4}, {"COUNTER", 4}, {"AUTOINCREMENT", 4},
            {"MONEY", 5}, {"SINGLE", 6}, {"FLOAT", 7}, {"NUMERIC", 7}, {"DATE", 8}, {"TIME", 8}, {"VARBINARY", 9},
            {"VARCHAR", 10}, {"CHAR", 10}, {"NVARCHAR", 10}, {"BLOB", 11}, {"IMAGE", 11}, {"LONGTEXT", 12}, {"NTEXT", 12}}
        Private _name As String

        Public Property Type As Short
        Public Property Size As Integer
        Public Property AllowZeroLength As Boolean
        Public Property Required As Boolean
        Public Property DefaultValue As Object = ""
        Public ReadOnly Property Properties As New DaoCollection
        Friend Property TableDef As TableDef
        Friend Property Recordset As Recordset

        ''' <summary>Renaming a field of a table in a file renames its column.</summary>
        Public Property Name As String
            Get
                Return _name
            End Get
            Set(ByVal value As String)
                If TableDef IsNot Nothing AndAlso TableDef.Database IsNot Nothing Then Run(TableDef.Database.Connection, "ALTER TABLE " & Quote(TableDef.Name) & " RENAME COLUMN " & Quote(_name) & " TO " & Quote(value))
                _name = value
            End Set
        End Property

        Public Property Value As Object
            Get
                Return Recordset.GetValue(_name)
            End Get
            Set(ByVal value As Object)
                Recordset.SetValue(_name, value)
            End Set
        End Property

        ''' <summary>The length of the value in the current row.</summary>
        Public ReadOnly Property FieldSize As Integer
            Get
                Dim objValue As Object = Value
                Return If(IsDBNull(objValue), 0, If(TypeOf objValue Is Byte(), CType(objValue, Byte()).Length, Len(CStr(objValue))))
            End Get
        End Property

        ''' <summary>The column as CREATE TABLE and ADD COLUMN take it.</summary>
        Friend ReadOnly Property Definition As String
            Get
                ' Definition writes no DEFAULT clause and ignores AllowZeroLength. A DefaultValue
                ' or AllowZeroLength set before the field is appended therefore never reaches the
                ' file, unlike DAO, where the engine fills in the default on new rows and enforces
                ' the zero-length rule.
                Dim strType As String = If(Type > 0 AndAlso Type < TypeNames.Length, TypeNames(Type), "TEXT")
                If strType = "TEXT" Then strType &= "(" & If(Size > 0, Size, 255) & ")"
                Return Quote(_name) & " " & strType & If(Required, " NOT NULL", "")
            End Get
        End Property

        Friend Shared Function Create(ByVal Name As Object, ByVal Type As Object, ByVal Size As Object) As Field
            Dim fld As New Field With {.Name = CStr(Name)}
            If IsNumeric(Type) Then fld.Type = Type
            fld.Size = If(IsNumeric(Size), Size, TypeSizes(If(fld.Type > 0 AndAlso fld.Type < TypeSizes.Length, fld.Type, 10)))
            Return fld
        End Function

        ''' <summary>The columns of a table or view in the file: each type from the declared type, the size of a text from its length.</summary>
        Friend Shared Function ReadColumns(ByVal cn As Mono.Data.Sqlite.SqliteConnection, ByVal strTable As String) As List(Of Field)
            Dim columns As New List(Of Field)
            For Each col As DataRow In Rows(cn, "PRAGMA table_info(" & Quote(strTable) & ")").Rows
                Dim m As Match = Regex.Match(CStr(col("type")), "^\s*(\w*)\s*(?:\(\s*(\d+))?")
                Dim shtType As Short = Array.IndexOf(TypeNames, m.Groups(1).Value.ToUpperInvariant())
                If shtType < 1 AndAlso Not OtherTypeNames.TryGetValue(m.Groups(1).Value, shtType) Then shtType = 10
                Dim fld As Field = Create(col("name"), shtType, If(m.Groups(2).Success AndAlso TypeSizes(shtType) = 255, m.Groups(2).Value, Nothing))
                fld.Required = CLng(col("notnull")) = 1
                fld.DefaultValue = If(IsDBNull(col("dflt_value")), "", col("dflt_value"))
                columns.Add(fld)
            Next
            Return columns
        End Function

        Public Function CreateProperty(Optional ByVal Name As Object = Nothing, Optional ByVal Type As Object = Nothing, Optional ByVal Value As Object = Nothing, Optional ByVal DDL As Object = Nothing) As [Property]
            Return PropertyObject.Create(Name, Type, Value)
        End Function
    End Class

    Public Class Index
        Public Property Name As String
        Public Property Primary As Boolean
        Public Property Required As Boolean
        Public Property Unique As Boolean
        Public Property IgnoreNulls As Boolean
        Public ReadOnly Property Fields As New DaoCollection
        ''' <summary>The name of the index in the file.</summary>
        Friend Property StoredName As String

        Public Function CreateField(Optional ByVal Name As Object = Nothing, Optional ByVal Type As Object = Nothing, Optional ByVal Size As Object = Nothing) As Field
            Return Field.Create(Name, Type, Size)
        End Function

        Friend ReadOnly Property ColumnList As String
            Get
                Return String.Join(", ", Fields.Items.Select(Function(fld) Quote(fld.Name)))
            End Get
        End Property

        ''' <summary>Creates the index on the table in the file; a primary key added later is a unique index there.</summary>
        Friend Sub Create(ByVal cn As Mono.Data.Sqlite.SqliteConnection, ByVal strTable As String)
            If Fields.Count = 0 Then DBEngine.Fail(3264, "No field defined--cannot append TableDef or Index.")
            StoredName = strTable & "." & Name
            ' The index's Required and IgnoreNulls are not written to the file, so Null keys are
            ' taken as in any SQLite index. In DAO, Required makes the index refuse Null keys, and
            ' IgnoreNulls leaves rows with Null keys out of the index.
            Run(cn, "CREATE " & If(Unique OrElse Primary, "UNIQUE ", "") & "INDEX " & Quote(StoredName) & " ON " & Quote(strTable) & " (" & ColumnList & ")")
        End Sub
    End Class

    Public Class PropertyObject
        Implements [Property]

        Public Property Name As String Implements [Property].Name
        Public Property Value As Object Implements [Property].Value
        Public Property Type As Short

        Friend Shared Function Create(ByVal Name As Object, ByVal Type As Object, ByVal Value As Object) As PropertyObject
            Dim prop As New PropertyObject With {.Name = CStr(Name)}
            If IsNumeric(Type) Then prop.Type = Type
            If Not TypeOf Value Is Reflection.Missing Then prop.Value = Value
            Return prop
        End Function
    End Class

    Public Class ErrorObject
        Implements [Error]
        Private ReadOnly _number As Integer
        Private ReadOnly _description As String

        Friend Sub New(ByVal intNumber As Integer, ByVal strDescription As String)
            _number = intNumber
            _description = strDescription
        End Sub

        Public ReadOnly Property Number As Integer Implements [Error].Number
            Get
                Return _number
            End Get
        End Property

        Public ReadOnly Property Description As String Implements [Error].Description
            Get
                Return _description
            End Get
        End Property
    End Class

End Namespace
