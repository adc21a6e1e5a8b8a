' Stand-in for the DAO engine (Microsoft's COM DAO library, not on this machine): the engine, its
' workspaces and the definitions of their databases, kept in memory. It keeps what the code puts
' in and holds no rows, so every recordset of it is empty. Compiled into the library beside
' src/DAO/DAO.vb, whose interfaces it implements.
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

    ''' <summary>
    ''' The engine is one per process, as DAO's is: every instance shares the databases by name and
    ''' the Errors of the last failed call.
    ''' </summary>
    Public Class DBEngine
        Private Shared ReadOnly Stored As New Dictionary(Of String, DatabaseObject)(StringComparer.OrdinalIgnoreCase)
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

        Friend Shared Function Database(ByVal strName As String, ByVal blnCreate As Boolean) As DatabaseObject
            SyncLock Stored
                If blnCreate OrElse Not Stored.ContainsKey(strName) Then Stored(strName) = New DatabaseObject(strName)
                Return Stored(strName)
            End SyncLock
        End Function
    End Class

    Public Class Workspace
        Private ReadOnly _databases As New DaoCollection
        Private _level As Integer

        Public Property Name As String

        Public ReadOnly Property Databases As Databases
            Get
                Return _databases
            End Get
        End Property

        Public Sub BeginTrans()
            _level += 1
        End Sub

        Public Sub CommitTrans(Optional ByVal Options As Object = Nothing)
            EndTrans()
        End Sub

        Public Sub Rollback()
            EndTrans()
        End Sub

        Private Sub EndTrans()
            If _level = 0 Then DBEngine.Fail(5, "No transaction is pending in workspace " & Name & ".")
            _level -= 1
        End Sub

        Public Function CreateDatabase(ByVal Name As String, ByVal Connect As String, Optional ByVal [Option] As Object = Nothing) As Database
            Return Opened(DBEngine.Database(Name, True))
        End Function

        Public Function OpenDatabase(ByVal Name As String, Optional ByVal Options As Object = Nothing, Optional ByVal [ReadOnly] As Object = Nothing, Optional ByVal Connect As Object = Nothing) As Database
            Return Opened(DBEngine.Database(Name, False))
        End Function

        Private Function Opened(ByVal db As DatabaseObject) As DatabaseObject
            If Not _databases.Items.Contains(db) Then _databases.Items.Add(db)
            Return db
        End Function
    End Class

    ''' <summary>DAO.vb's Database: table and query definitions, and the recordsets open on it.</summary>
    Public Class DatabaseObject
        Implements Database
        Private ReadOnly _queryDefs As New DaoCollection

        Public ReadOnly Property Name As String Implements Database.Name
        Public ReadOnly Property TableDefs As New TableDefs Implements Database.TableDefs
        Public ReadOnly Property Containers As Containers = New DaoCollection Implements Database.Containers
        Public ReadOnly Property Recordsets As New Recordsets Implements Database.Recordsets

        Friend Sub New(ByVal strName As String)
            Name = strName
        End Sub

        Public ReadOnly Property QueryDefs As QueryDefs Implements Database.QueryDefs
            Get
                Return _queryDefs
            End Get
        End Property

        Public Sub Close() Implements Database.Close
            Recordsets.Items.Clear()
        End Sub

        ''' <summary>Holds no rows, so a statement has nothing to run on.</summary>
        Public Sub Execute(ByVal Query As String, <Runtime.InteropServices.Optional> ByVal Options As Object) Implements Database.Execute
        End Sub

        Public Function CreateTableDef(<Runtime.InteropServices.Optional> ByVal Name As Object, <Runtime.InteropServices.Optional> ByVal Attributes As Object, <Runtime.InteropServices.Optional> ByVal SourceTableName As Object, <Runtime.InteropServices.Optional> ByVal Connect As Object) As TableDef Implements Database.CreateTableDef
            Dim td As New TableDef
            If TypeOf Name Is String Then td.Name = Name
            If IsNumeric(Attributes) Then td.Attributes = Attributes
            If TypeOf SourceTableName Is String Then td.SourceTableName = SourceTableName
            If TypeOf Connect Is String Then td.Connect = Connect
            Return td
        End Function

        Public Function CreateQueryDef(<Runtime.InteropServices.Optional> ByVal Name As Object, <Runtime.InteropServices.Optional> ByVal SQLText As Object) As QueryDef Implements Database.CreateQueryDef
            Dim qd As New QueryDef(Me)
            If TypeOf Name Is String Then qd.Name = Name
            If TypeOf SQLText Is String Then qd.SQL = SQLText
            ' A named definition is saved in the database at once.
            If Not String.IsNullOrEmpty(qd.Name) Then _queryDefs.Append(qd)
            Return qd
        End Function

        Public Function OpenRecordset(ByVal Name As String, <Runtime.InteropServices.Optional> ByVal Type As Object, <Runtime.InteropServices.Optional> ByVal Options As Object, <Runtime.InteropServices.Optional> ByVal LockEdit As Object) As Recordset Implements Database.OpenRecordset
            Dim td As TableDef = TableDefs.Find(Name)
            Dim rs As New Recordset(Name, If(IsNumeric(Type), Type, RecordsetTypeEnum.dbOpenTable), If(td Is Nothing, New DaoCollection, td.Fields), Recordsets)
            Recordsets.Items.Add(rs)
            Return rs
        End Function
    End Class

    Public Class QueryDef
        Private ReadOnly _database As DatabaseObject

        Public Property Name As String
        Public Property SQL As String

        Friend Sub New(ByVal db As DatabaseObject)
            _database = db
        End Sub

        Public Function OpenRecordset(Optional ByVal Type As Object = Nothing, Optional ByVal Options As Object = Nothing) As Recordset
            Return _database.OpenRecordset(Name, Type, Options, Reflection.Missing.Value)
        End Function
    End Class

    Public Class Document
        Public Property Name As String
    End Class
End Namespace
