' Stand-in for the DAO engine (Microsoft's COM DAO library, not on this machine): the engine, its
' workspaces and databases over the same files as stubs/OleDb, which here are SQLite databases
' opened through Mono.Data.Sqlite. Tables, indexes and queries (as views) live in the file;
' properties made with CreateProperty stay in memory. Failures carry DAO's error numbers.
' Compiled into the library beside src/DAO/DAO.vb, whose interfaces it implements.
Imports System.IO
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace Global.DAO
    Public Interface _DAO
    End Interface

    Public Interface _Collection
        ReadOnly Property Count() As Short
        Function GetEnumerator() As IEnumerator
    End Interface

    Public Interface _DynaCollection
        Inherits _Collection
        Sub Append(ByVal [Object] As Object)
        Sub Delete(ByVal Name As String)
    End Interface

    Public Enum RecordsetTypeEnum
        dbOpenTable = 1
        dbOpenDynaset = 2
        dbOpenSnapshot = 4
    End Enum

    ''' <summary>The engine is one per process, as DAO's is: every instance shares the Errors of the last failed call.</summary>
    Public Class DBEngine
        Private Shared ReadOnly LastErrors As New DaoCollection
        Private Shared _systemDB As String = ""

        Public Property SystemDB As String
            Get
                Return _systemDB
            End Get
            Set(ByVal value As String)
                _systemDB = value
            End Set
        End Property

        Public ReadOnly Property Errors As Errors
            Get
                Return LastErrors
            End Get
        End Property

        Public Function CreateWorkspace(ByVal Name As String, ByVal UserName As String, ByVal Password As String, Optional ByVal UseType As Object = Nothing) As Workspace
            Return New Workspace With {.Name = Name}
        End Function

        ''' <summary>Puts the error into Errors, in place of the last one, and throws it.</summary>
        Friend Shared Sub Fail(ByVal intNumber As Integer, ByVal strDescription As String)
            SyncLock LastErrors
                LastErrors.Items.Clear()
                LastErrors.Items.Add(New ErrorObject(intNumber, strDescription))
            End SyncLock
            Throw New ApplicationException(strDescription)
        End Sub
    End Class

    ''' <summary>A session: its open databases and the transactions that span them.</summary>
    Public Class Workspace
        Private ReadOnly _databases As New DaoCollection
        Private ReadOnly _transactions As New Stack(Of DatabaseObject())

        Public Property Name As String

        Public ReadOnly Property Databases As Databases
            Get
                Return _databases
            End Get
        End Property

        ''' <summary>Every database open now takes part; nested transactions are savepoints.</summary>
        Public Sub BeginTrans()
            Dim dbs As DatabaseObject() = _databases.Items.Cast(Of DatabaseObject)().ToArray()
            For Each db As DatabaseObject In dbs
                Run(db.Connection, "SAVEPOINT dao")
            Next
            _transactions.Push(dbs)
        End Sub

        Public Sub CommitTrans(Optional ByVal Options As Object = Nothing)
            For Each db As DatabaseObject In EndTrans()
                Run(db.Connection, "RELEASE dao")
            Next
        End Sub

        Public Sub Rollback()
            For Each db As DatabaseObject In EndTrans()
                Run(db.Connection, "ROLLBACK TO dao")
                Run(db.Connection, "RELEASE dao")
            Next
        End Sub

        ''' <summary>The databases of the innermost transaction that are still open.</summary>
        Private Function EndTrans() As IEnumerable(Of DatabaseObject)
            If _transactions.Count = 0 Then DBEngine.Fail(3034, "You tried to commit or rollback a transaction without first beginning a transaction.")
            Return _transactions.Pop().Where(Function(db) db.Connection IsNot Nothing)
        End Function

        Public Function CreateDatabase(ByVal Name As String, ByVal Connect As String, Optional ByVal [Option] As Object = Nothing) As Database
            If File.Exists(FilePath(Name)) Then DBEngine.Fail(3204, "Database already exists.")
            Return Opened(Name)
        End Function

        Public Function OpenDatabase(ByVal Name As String, Optional ByVal Options As Object = Nothing, Optional ByVal [ReadOnly] As Object = Nothing, Optional ByVal Connect As Object = Nothing) As Database
            If Not File.Exists(FilePath(Name)) Then DBEngine.Fail(3024, "Could not find file '" & Name & "'.")
            Return Opened(Name)
        End Function

        ''' <summary>
        ''' Each open is its own database object on its own connection. (The file keeps SQLite's
        ''' rollback journal: Mono.Data.Sqlite sets it at every open, and stubs/OleDb's readers
        ''' hold no lock that would keep out these writes.)
        ''' </summary>
        Private Function Opened(ByVal strName As String) As DatabaseObject
            Dim cn As New SqliteConnection("Data Source=" & FilePath(strName))
            cn.Open()
            Dim db As New DatabaseObject(strName, cn, Me)
            _databases.Items.Add(db)
            Return db
        End Function

        Friend Sub Closed(ByVal db As DatabaseObject)
            _databases.Items.Remove(db)
        End Sub

        Public Sub Close()
            For Each db As DatabaseObject In _databases
                db.Close()
            Next
        End Sub

        Private Shared Function FilePath(ByVal strName As String) As String
            Return strName.Replace("\", "/")
        End Function
    End Class

    ''' <summary>DAO.vb's Database: the definitions in the file, and the recordsets open on it.</summary>
    Public Class DatabaseObject
        Implements Database
        Private ReadOnly _workspace As Workspace
        Private ReadOnly _tableDefs As New TableDefs(Me)
        Private _tableDefsRead As Boolean

        Public ReadOnly Property Name As String Implements Database.Name
        Public ReadOnly Property Recordsets As New Recordsets Implements Database.Recordsets
        Friend Property Connection As SqliteConnection

        Friend Sub New(ByVal strName As String, ByVal cn As SqliteConnection, ByVal ws As Workspace)
            Name = strName
            Connection = cn
            _workspace = ws
        End Sub

        Public ReadOnly Property TableDefs As TableDefs Implements Database.TableDefs
            Get
                If Not _tableDefsRead Then _tableDefs.Refresh()
                _tableDefsRead = True
                Return _tableDefs
            End Get
        End Property

        ''' <summary>The queries kept in the file, as views.</summary>
        Public ReadOnly Property QueryDefs As QueryDefs Implements Database.QueryDefs
            Get
                Dim defs As New QueryDefList(Me)
                For Each row As DataRow In Rows(Connection, "SELECT name FROM sqlite_master WHERE type = 'view' ORDER BY name").Rows
                    defs.Items.Add(New QueryDef(Me) With {.Name = row("name")})
                Next
                Return defs
            End Get
        End Property

        ''' <summary>The Tables container: a document for each table of the file.</summary>
        Public ReadOnly Property Containers As Containers Implements Database.Containers
            Get
                Dim tables As New ContainerObject With {.Name = "Tables"}
                For Each td As TableDef In TableDefs
                    tables.Documents.Items.Add(New Document With {.Name = td.Name})
                Next
                Dim all As New DaoCollection
                all.Items.Add(tables)
                Return all
            End Get
        End Property

        Public Sub Close() Implements Database.Close
            If Connection Is Nothing Then Return
            Recordsets.Items.Clear()
            _workspace.Closed(Me)
            Connection.Dispose()
            Connection = Nothing
        End Sub

        Public Sub Execute(ByVal Query As String, <Runtime.InteropServices.Optional> ByVal Options As Object) Implements Database.Execute
            Run(Connection, Query)
        End Sub

        Public Function CreateTableDef(<Runtime.InteropServices.Optional> ByVal Name As Object, <Runtime.InteropServices.Optional> ByVal Attributes As Object, <Runtime.InteropServices.Optional> ByVal SourceTableName As Object, <Runtime.InteropServices.Optional> ByVal Connect As Object) As TableDef Implements Database.CreateTableDef
            Dim td As New TableDef
            If TypeOf Name Is String Then td.Name = Name
            If IsNumeric(Attributes) Then td.Attributes = Attributes
            If TypeOf SourceTableName Is String Then td.SourceTableName = SourceTableName
            If TypeOf Connect Is String Then td.Connect = Connect
            Return td
        End Function

        ''' <summary>A named query is saved in the file at once, as a view.</summary>
        Public Function CreateQueryDef(<Runtime.InteropServices.Optional> ByVal Name As Object, <Runtime.InteropServices.Optional> ByVal SQLText As Object) As QueryDef Implements Database.CreateQueryDef
            Dim qd As New QueryDef(Me)
            If TypeOf Name Is String Then qd.Name = Name
            If TypeOf SQLText Is String Then qd.SQL = SQLText
            If Not String.IsNullOrEmpty(qd.Name) Then
                If Kind(qd.Name) IsNot Nothing Then DBEngine.Fail(3012, "Object '" & qd.Name & "' already exists.")
                Run(Connection, "CREATE VIEW " & Quote(qd.Name) & " AS " & qd.SQL)
            End If
            Return qd
        End Function

        ''' <summary>A table opens as a table-type recordset unless a type is given, a query as a dynaset; any other name is taken for SQL.</summary>
        Public Function OpenRecordset(ByVal Name As String, <Runtime.InteropServices.Optional> ByVal Type As Object, <Runtime.InteropServices.Optional> ByVal Options As Object, <Runtime.InteropServices.Optional> ByVal LockEdit As Object) As Recordset Implements Database.OpenRecordset
            Dim strKind As String = Kind(Name)
            Dim shtType As Short = If(IsNumeric(Type), CShort(Type), If(strKind = "table", RecordsetTypeEnum.dbOpenTable, RecordsetTypeEnum.dbOpenDynaset))
            If shtType = RecordsetTypeEnum.dbOpenTable AndAlso strKind <> "table" Then DBEngine.Fail(3219, "Invalid operation.")
            Dim rs As New Recordset(Me, Name, shtType, strKind)
            Recordsets.Items.Add(rs)
            Return rs
        End Function

        ''' <summary>"table" or "view" where the file holds that name, else Nothing.</summary>
        Friend Function Kind(ByVal strName As String) As String
            Dim dt As DataTable = Rows(Connection, "SELECT type FROM sqlite_master WHERE name = ? COLLATE NOCASE AND type IN ('table', 'view')", strName)
            Return If(dt.Rows.Count = 0, Nothing, CStr(dt.Rows(0)(0)))
        End Function
    End Class

    Public Class QueryDef
        Private ReadOnly _database As DatabaseObject
        Private _sql As String

        Public Property Name As String

        Friend Sub New(ByVal db As DatabaseObject)
            _database = db
        End Sub

        ''' <summary>A saved query's SQL is read back from its view.</summary>
        Public Property SQL As String
            Get
                If _sql Is Nothing AndAlso Not String.IsNullOrEmpty(Name) Then
                    Dim dt As DataTable = Rows(_database.Connection, "SELECT sql FROM sqlite_master WHERE type = 'view' AND name = ? COLLATE NOCASE", Name)
                    If dt.Rows.Count > 0 Then _sql = Regex.Replace(CStr(dt.Rows(0)(0)), "^CREATE\s+VIEW\s+.+?\s+AS\s+", "", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
                End If
                Return _sql
            End Get
            Set(ByVal value As String)
                _sql = value
            End Set
        End Property

        Public Function OpenRecordset(Optional ByVal Type As Object = Nothing, Optional ByVal Options As Object = Nothing) As Recordset
            Return _database.OpenRecordset(If(String.IsNullOrEmpty(Name), SQL, Name), Type, Options, Reflection.Missing.Value)
        End Function
    End Class

    Public Class ContainerObject
        Implements Container

        Public Property Name As String
        Public ReadOnly Property Documents As New DaoCollection

        Private ReadOnly Property ContainerDocuments As Documents Implements Container.Documents
            Get
                Return Documents
            End Get
        End Property
    End Class

    Public Class Document
        Public Property Name As String
    End Class

    ''' <summary>The SQL that the objects of this stand-in run on their file.</summary>
    Friend Module JetFile
        ''' <summary>The first column of a recordset's rows: the row's rowid, or its number where it has none.</summary>
        Friend Const RowId As String = "__rowid"

        Friend Function Quote(ByVal strName As String) As String
            Return """" & strName.Replace("""", """""") & """"
        End Function

        Friend Sub Run(ByVal cn As SqliteConnection, ByVal strSQL As String, ByVal ParamArray values As Object())
            Using cmd As SqliteCommand = Command(cn, strSQL, values)
                cmd.ExecuteNonQuery()
            End Using
        End Sub

        Friend Function Rows(ByVal cn As SqliteConnection, ByVal strSQL As String, ByVal ParamArray values As Object()) As DataTable
            Dim dt As New DataTable
            Using cmd As SqliteCommand = Command(cn, strSQL, values), reader As SqliteDataReader = cmd.ExecuteReader()
                dt.Load(reader)
            End Using
            Return dt
        End Function

        Friend Function Command(ByVal cn As SqliteConnection, ByVal strSQL As String, ByVal values As Object()) As SqliteCommand
            If cn Is Nothing Then DBEngine.Fail(3420, "Object invalid or no longer set.")
            Dim cmd As New SqliteCommand(strSQL, cn)
            For Each value As Object In values
                cmd.Parameters.Add(New SqliteParameter With {.Value = If(value, DBNull.Value)})
            Next
            Return cmd
        End Function

        ''' <summary>
        ''' The indexes of a table as DAO sees them. An index name is unique per table in Jet and per
        ''' file in SQLite, so an index is kept under "table.index"; a primary key is the table's
        ''' named PRIMARY KEY constraint.
        ''' </summary>
        Friend Function ReadIndexes(ByVal cn As SqliteConnection, ByVal strTable As String) As List(Of Index)
            Dim indexes As New List(Of Index)
            For Each row As DataRow In Rows(cn, "PRAGMA index_list(" & Quote(strTable) & ")").Select("", "name")
                Dim index As New Index With {.StoredName = row("name"), .Unique = CLng(row("unique")) = 1, .Primary = CStr(row("origin")) = "pk"}
                If index.Primary Then
                    Dim m As Match = Regex.Match(CStr(Rows(cn, "SELECT sql FROM sqlite_master WHERE type = 'table' AND name = ?", strTable).Rows(0)(0)), "CONSTRAINT\s+""?([^""\s]+)""?\s+PRIMARY\s+KEY", RegexOptions.IgnoreCase)
                    index.Name = If(m.Success, m.Groups(1).Value, "PrimaryKey")
                ElseIf index.StoredName.StartsWith(strTable & ".", StringComparison.OrdinalIgnoreCase) Then
                    index.Name = index.StoredName.Substring(strTable.Length + 1)
                Else
                    index.Name = index.StoredName
                End If
                For Each col As DataRow In Rows(cn, "PRAGMA index_info(" & Quote(index.StoredName) & ")").Select("", "seqno")
                    index.Fields.Items.Add(New Field With {.Name = col("name")})
                Next
                indexes.Add(index)
            Next
            Return indexes
        End Function
    End Module
End Namespace
