' Stand-in for the Jet / ACE OLE DB provider (Windows only; Mono's System.Data.OleDb throws in
' every member): a connection to the file named by Data Source, which here is a SQLite database
' opened through Mono.Data.Sqlite. Compiled into the library where the OS is not Windows.
Imports System.IO
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb
    Public NotInheritable Class OleDbSchemaGuid
        ''' <summary>
        ''' These GUIDs are new in each run of this stub. System.Data.OleDb fixes each of these
        ''' fields to one constant GUID, so a GUID kept from elsewhere never equals them.
        ''' </summary>
        Public Shared ReadOnly Tables As Guid = Guid.NewGuid()
        Public Shared ReadOnly Indexes As Guid = Guid.NewGuid()
        Public Shared ReadOnly Columns As Guid = Guid.NewGuid()
    End Class

    Public Class OleDbConnectionStringBuilder
        Inherits Common.DbConnectionStringBuilder

        Public Property DataSource As String
            Get
                Return If(ContainsKey("Data Source"), CStr(Me("Data Source")), "")
            End Get
            Set(ByVal value As String)
                Me("Data Source") = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' This class implements only IDisposable. The System.Data.OleDb class derives from
    ''' DbConnection, so this one cannot go where a DbConnection is expected.
    ''' </summary>
    Public Class OleDbConnection
        Implements IDisposable
        Friend Sqlite As SqliteConnection
        Friend Pending As OleDbTransaction

        Public Property ConnectionString As String = ""

        Public Sub New()
        End Sub

        Public Sub New(ByVal connectionString As String)
            Me.ConnectionString = connectionString
        End Sub

        Public ReadOnly Property State As ConnectionState
            Get
                Return If(Sqlite Is Nothing, ConnectionState.Closed, ConnectionState.Open)
            End Get
        End Property

        ''' <summary>Opens the database file of Data Source; Jet, unlike SQLite, makes no new file.</summary>
        Public Sub Open()
            If Sqlite IsNot Nothing Then Throw New InvalidOperationException("The connection is already open.")
            Dim strPath As String = New OleDbConnectionStringBuilder With {.ConnectionString = ConnectionString}.DataSource.Replace("\", "/")
            ' No Provider keyword is needed or read, and a missing file gives
            ' FileNotFoundException. The OLE DB class rejects a string without Provider and
            ' reports provider errors as OleDbException.
            If Not File.Exists(strPath) Then Throw New FileNotFoundException("Could not find file '" & strPath & "'.", strPath)
            Dim cn As New SqliteConnection("Data Source=" & strPath)
            cn.Open()
            Sqlite = cn
        End Sub

        ''' <summary>Closing rolls back a pending transaction.</summary>
        Public Sub Close()
            If Sqlite Is Nothing Then Return
            Sqlite.Dispose()
            Sqlite = Nothing
            Pending = Nothing
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub

        Public Function CreateCommand() As OleDbCommand
            Return New OleDbCommand("", Me)
        End Function

        Public Function BeginTransaction() As OleDbTransaction
            If Sqlite Is Nothing Then Throw New InvalidOperationException("The connection is not open.")
            Pending = New OleDbTransaction(Me, Sqlite.BeginTransaction())
            Return Pending
        End Function

        ''' <summary>
        ''' Tables (TABLE_NAME at 2, TABLE_TYPE at 3), Indexes (INDEX_NAME at 5, COLUMN_NAME at 17,
        ''' TABLE_NAME restriction at 4, each index under the name it was created with on its table)
        ''' and Columns (TABLE_NAME restriction at 2), as OLE DB lays them out; a restriction that is
        ''' Nothing matches all.
        ''' </summary>
        Public Function GetOleDbSchemaTable(ByVal schema As Guid, ByVal restrictions As Object()) As DataTable
            Dim dt As New DataTable
            If schema = OleDbSchemaGuid.Tables Then
                ' Only four columns are given, and every row has TABLE_TYPE 'TABLE'. Jet also
                ' lists views and system tables, with more columns such as DESCRIPTION and
                ' DATE_CREATED.
                AddColumns(dt, "TABLE_CATALOG", "TABLE_SCHEMA", "TABLE_NAME", "TABLE_TYPE")
            ElseIf schema = OleDbSchemaGuid.Indexes Then
                AddColumns(dt, "TABLE_CATALOG", "TABLE_SCHEMA", "TABLE_NAME", "INDEX_CATALOG", "INDEX_SCHEMA", "INDEX_NAME", "PRIMARY_KEY", "UNIQUE", "CLUSTERED", "TYPE", "FILL_FACTOR", "INITIAL_SIZE", "NULLS", "SORT_BOOKMARKS", "AUTO_UPDATE", "NULL_COLLATION", "ORDINAL_POSITION", "COLUMN_NAME")
            ElseIf schema = OleDbSchemaGuid.Columns Then
                AddColumns(dt, "TABLE_CATALOG", "TABLE_SCHEMA", "TABLE_NAME", "COLUMN_NAME", "ORDINAL_POSITION", "TYPE_NAME")
            Else
                Throw New ArgumentException("The schema " & schema.ToString() & " is not supported.")
            End If
            For Each strTable As String In TableNames()
                If schema = OleDbSchemaGuid.Tables Then
                    If Matches(restrictions, 2, strTable) AndAlso Matches(restrictions, 3, "TABLE") Then dt.Rows.Add(Nothing, Nothing, strTable, "TABLE")
                ElseIf schema = OleDbSchemaGuid.Indexes Then
                    If Matches(restrictions, 4, strTable) Then
                        For Each index As Global.DAO.Index In Global.DAO.JetFile.ReadIndexes(Sqlite, strTable)
                            If Not Matches(restrictions, 2, index.Name) Then Continue For
                            For i As Integer = 0 To index.Fields.Count - 1
                                dt.Rows.Add(Nothing, Nothing, strTable, Nothing, Nothing, index.Name, index.Primary, index.Unique, False, 1, 100, 0, 0, False, True, 4, i + 1, index.Fields(i).Name)
                            Next
                        Next
                    End If
                Else
                    If Matches(restrictions, 2, strTable) Then
                        For Each col As DataRow In Pragma("table_info", strTable).Rows
                            If Matches(restrictions, 3, col("name")) Then dt.Rows.Add(Nothing, Nothing, strTable, col("name"), CLng(col("cid")) + 1, col("type"))
                        Next
                    End If
                End If
            Next
            Return dt
        End Function

        ''' <summary>"Indexes" only: the OLE DB index rows, one a column, TABLE_NAME, INDEX_NAME and COLUMN_NAME among them.</summary>
        Public Function GetSchema(ByVal collectionName As String) As DataTable
            ' Only "Indexes" is accepted here, where the OLE DB class also serves collections such
            ' as Tables and Columns.
            If collectionName <> "Indexes" Then Throw New ArgumentException("The schema collection " & collectionName & " is not supported.")
            Return GetOleDbSchemaTable(OleDbSchemaGuid.Indexes, Nothing)
        End Function

        Private Function TableNames() As List(Of String)
            Dim names As New List(Of String)
            For Each row As DataRow In Query("SELECT name FROM sqlite_master WHERE type = 'table' AND name NOT LIKE 'sqlite%' ORDER BY name").Rows
                names.Add(row(0))
            Next
            Return names
        End Function

        Private Function Pragma(ByVal strPragma As String, ByVal strName As String) As DataTable
            Return Query("PRAGMA " & strPragma & "(""" & strName.Replace("""", """""") & """)")
        End Function

        Private Function Query(ByVal strSQL As String) As DataTable
            If Sqlite Is Nothing Then Throw New InvalidOperationException("The connection is not open.")
            Return Global.DAO.JetFile.Rows(Sqlite, strSQL)
        End Function

        Private Shared Sub AddColumns(ByVal dt As DataTable, ByVal ParamArray names As String())
            For Each strName As String In names
                dt.Columns.Add(strName)
            Next
        End Sub

        Private Shared Function Matches(ByVal restrictions As Object(), ByVal intIndex As Integer, ByVal strValue As String) As Boolean
            If restrictions Is Nothing OrElse restrictions.Length <= intIndex OrElse restrictions(intIndex) Is Nothing Then Return True
            Return String.Equals(CStr(restrictions(intIndex)), strValue, StringComparison.OrdinalIgnoreCase)
        End Function
    End Class

    Public Class OleDbTransaction
        Private ReadOnly _connection As OleDbConnection
        Friend ReadOnly Sqlite As SqliteTransaction

        Friend Sub New(ByVal connection As OleDbConnection, ByVal transaction As SqliteTransaction)
            _connection = connection
            Sqlite = transaction
        End Sub

        Public Sub Commit()
            Sqlite.Commit()
            _connection.Pending = Nothing
        End Sub

        Public Sub Rollback()
            Sqlite.Rollback()
            _connection.Pending = Nothing
        End Sub
    End Class
End Namespace
