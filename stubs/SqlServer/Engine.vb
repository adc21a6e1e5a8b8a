' Stand-in for SQL Server (not on this machine): runs the statements of one connection on SQLite
' (Mono.Data.Sqlite), one database file per catalog in the data folder. It translates only what
' the library sends: WITH (NOLOCK), sys.objects, sys.columns of object_id('T'), the IndexColumns
' and Columns procedures of GetSchema, and CREATE PROCEDURE, kept and run with its @parameters.
' An index name is unique per table, as on SQL Server: SQLite keeps it as "table.index". A bit
' column holds 0 or 1: what a write puts there ('True', 'False', any number) is made so.
Imports System.Globalization
Imports System.IO
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

''' <summary>One result set: column names, .NET types (a decimal's scale beside) and rows.</summary>
Friend Class ResultSet
    Public ReadOnly Names As New List(Of String)
    Public ReadOnly Types As New List(Of Type)
    Public ReadOnly Scales As New List(Of Integer)
    Public ReadOnly Rows As New List(Of Object())

    Public Sub AddColumn(ByVal strName As String, ByVal type As Type, Optional ByVal intScale As Integer = 0)
        Names.Add(strName)
        Types.Add(type)
        Scales.Add(intScale)
    End Sub
End Class

Friend Class Engine
    Implements IDisposable
    Private Const Procedures As String = "__procedures"
    Private Shared ReadOnly NoLock As New Regex("\s+WITH\s*\(\s*NOLOCK\s*\)", RegexOptions.IgnoreCase)
    Private Shared ReadOnly SysObjects As New Regex("\bsys\.objects\b", RegexOptions.IgnoreCase)
    Private Shared ReadOnly SysColumns As New Regex("\bsys\.columns\b.*object_id\s*\(\s*'([^']+)'\s*\)", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
    Private Shared ReadOnly CreateProcedure As New Regex("^\s*CREATE\s+PROC(?:EDURE)?\s+(?:\[?dbo\]?\.)?\[?(\w+)\]?(.*?)\bAS\b(.*)$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
    Private Shared ReadOnly TypeName As New Regex("^\s*(\w*)\s*(?:\(\s*(\w+)\s*(?:,\s*(\d+))?\s*\))?")
    Private Shared ReadOnly CreateIndex As New Regex("\bCREATE\s+(UNIQUE\s+)?(?:(?:NON)?CLUSTERED\s+)?INDEX\s+\[?(\w+)\]?\s+ON\s+(?:\[?dbo\]?\.)?\[?(\w+)\]?", RegexOptions.IgnoreCase)
    Private Shared ReadOnly WrittenTable As New Regex("^\s*(?:INSERT\s+INTO|UPDATE)\s+(?:\[?dbo\]?\.)?\[?(\w+)\]?", RegexOptions.IgnoreCase)
    Private ReadOnly _dataFolder As String
    Private _catalog As String
    Private _sqlite As SqliteConnection

    Public Sub New(ByVal dataFolder As String)
        _dataFolder = dataFolder
    End Sub

    Public Sub Use(ByVal strCatalog As String)
        Dispose()
        ' A catalog with no file gets a new empty database, because SQLite creates the file on
        ' open. SQL Server rejects a login to a database that does not exist.
        _sqlite = New SqliteConnection("Data Source=" & Path.Combine(_dataFolder, strCatalog & ".sqlite") & ";Default Timeout=30")
        _sqlite.Open()
        _catalog = strCatalog
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If _sqlite IsNot Nothing Then _sqlite.Dispose()
        _sqlite = Nothing
    End Sub

    ''' <summary>Each statement's result: a ResultSet, or the rows it changed (-1 for none counted).</summary>
    Public Function ExecuteBatch(ByVal strBatch As String, ByVal values As Dictionary(Of String, Object)) As List(Of Object)
        Dim results As New List(Of Object)
        Dim procedure As Match = CreateProcedure.Match(strBatch)
        If procedure.Success Then
            Execute("CREATE TABLE IF NOT EXISTS " & Procedures & " (name TEXT PRIMARY KEY COLLATE NOCASE, body TEXT)", Nothing)
            ' Only the name and the text after AS are kept, and the parameter list is dropped. A
            ' procedure of the same name is replaced silently, where SQL Server raises an error
            ' for an existing name unless ALTER is used.
            Execute("INSERT OR REPLACE INTO " & Procedures & " VALUES (@name, @body)", New Dictionary(Of String, Object) From {{"@name", procedure.Groups(1).Value}, {"@body", procedure.Groups(3).Value}})
            Return results
        End If
        If strBatch.IndexOf("sp_indexcolumns_managed", StringComparison.OrdinalIgnoreCase) >= 0 Then
            results.Add(IndexColumns(values))
        ElseIf strBatch.IndexOf("sp_columns_managed", StringComparison.OrdinalIgnoreCase) >= 0 Then
            results.Add(Columns(values))
        ElseIf SysColumns.IsMatch(strBatch) Then
            ' Whatever such a batch selects or filters, it gets these three columns for every
            ' column of the named table.
            results.Add(ColumnsOfTable(SysColumns.Match(strBatch).Groups(1).Value))
        Else
            ' sys.objects becomes a list of tables with only name and type 'U'. SQL Server's view
            ' also has object_id, schema_id and more.
            For Each strStatement As String In Statements(SysObjects.Replace(NoLock.Replace(strBatch, ""), "(SELECT name, 'U' AS type FROM sqlite_master WHERE type = 'table' AND name NOT LIKE 'sqlite%' AND name <> '" & Procedures & "')"))
                ' SET statements are skipped unrun, so options such as NOCOUNT change nothing
                ' here.
                If Regex.IsMatch(strStatement, "^\s*SET\s", RegexOptions.IgnoreCase) Then Continue For
                results.Add(Execute(CreateIndex.Replace(strStatement, "CREATE $1INDEX ""$3.$2"" ON $3"), values))
                If WrittenTable.IsMatch(strStatement) Then StoreBits(WrittenTable.Match(strStatement).Groups(1).Value)
            Next
        End If
        Return results
    End Function

    Public Function ExecuteProcedure(ByVal strName As String, ByVal values As Dictionary(Of String, Object)) As List(Of Object)
        Dim body As Object = Nothing
        Try
            body = DirectCast(Execute("SELECT body FROM " & Procedures & " WHERE name = @name", New Dictionary(Of String, Object) From {{"@name", strName}}), ResultSet).Rows.FirstOrDefault()?(0)
        Catch ex As SqliteException
        End Try
        If body Is Nothing Then Throw New InvalidOperationException("Could not find stored procedure '" & strName & "'.")
        Return ExecuteBatch(body, values)
    End Function

    ''' <summary>Makes each value of the table's bit columns 0 or 1: 'False' and 0 are 0, anything else not null is 1.</summary>
    Private Sub StoreBits(ByVal strTable As String)
        For Each col As Object() In Pragma("table_info", strTable)
            If TypeName.Match(CStr(col(2)).ToLowerInvariant()).Groups(1).Value <> "bit" Then Continue For
            Dim strColumn As String = """" & CStr(col(1)) & """"
            ' Any other text becomes 1 here, where SQL Server refuses a string other than 'true',
            ' 'false' or a number with a conversion error.
            Execute("UPDATE """ & strTable & """ SET " & strColumn & " = CASE WHEN lower(" & strColumn & ") = 'false' OR " & strColumn & " = 0 THEN 0 ELSE 1 END WHERE " & strColumn & " NOT IN (0, 1)", Nothing)
        Next
    End Sub

    ''' <summary>Runs one statement with the values its @names use.</summary>
    Private Function Execute(ByVal strStatement As String, ByVal values As Dictionary(Of String, Object)) As Object
        Using cmd As New SqliteCommand(strStatement, _sqlite)
            If values IsNot Nothing Then
                For Each value As KeyValuePair(Of String, Object) In values
                    If strStatement.IndexOf(value.Key, StringComparison.OrdinalIgnoreCase) >= 0 Then cmd.Parameters.Add(New SqliteParameter(value.Key, If(value.Value, DBNull.Value)))
                Next
            End If
            Using reader As SqliteDataReader = cmd.ExecuteReader()
                If reader.FieldCount = 0 Then Return If(Regex.IsMatch(strStatement, "^\s*(INSERT|UPDATE|DELETE)\b", RegexOptions.IgnoreCase), reader.RecordsAffected, -1)
                Return Read(reader)
            End Using
        End Using
    End Function

    ''' <summary>Column types come from the declared type, else from the values.</summary>
    Private Shared Function Read(ByVal reader As SqliteDataReader) As ResultSet
        Dim raw As New List(Of Object())
        Do While reader.Read()
            Dim row(reader.FieldCount - 1) As Object
            For i As Integer = 0 To reader.FieldCount - 1
                Try
                    row(i) = reader.GetValue(i)
                Catch ex As FormatException
                    row(i) = reader.GetString(i)
                End Try
                If TypeOf row(i) Is DBNull Then row(i) = Nothing
            Next
            raw.Add(row)
        Loop
        Dim result As New ResultSet
        For i As Integer = 0 To reader.FieldCount - 1
            Dim intScale As Integer = 0
            Dim type As Type = Declared(reader.GetDataTypeName(i), intScale)
            If type Is Nothing Then
                Dim values As IEnumerable(Of Object) = raw.Select(Function(r) r(i)).Where(Function(v) v IsNot Nothing)
                Dim first As Object = values.FirstOrDefault()
                If TypeOf first Is Long OrElse TypeOf first Is Integer Then
                    type = If(values.All(Function(v) TypeOf v IsNot Long OrElse (CLng(v) >= Integer.MinValue AndAlso CLng(v) <= Integer.MaxValue)), GetType(Integer), GetType(Long))
                ElseIf first Is Nothing OrElse TypeOf first Is Byte() Then
                    type = GetType(String)
                Else
                    type = first.GetType()
                End If
                If type Is GetType(Decimal) Then intScale = 4
            End If
            result.AddColumn(reader.GetName(i), type, intScale)
        Next
        For Each row As Object() In raw
            For i As Integer = 0 To row.Length - 1
                row(i) = Convert(row(i), result.Types(i))
            Next
            result.Rows.Add(row)
        Next
        Return result
    End Function

    Private Shared Function Declared(ByVal strDeclared As String, ByRef intScale As Integer) As Type
        Dim m As Match = TypeName.Match(If(strDeclared, "").ToLowerInvariant())
        Select Case m.Groups(1).Value
            Case "" : Return Nothing
            Case "int", "integer" : Return GetType(Integer)
            Case "bigint" : Return GetType(Long)
            Case "smallint" : Return GetType(Short)
            Case "tinyint" : Return GetType(Byte)
            Case "bit" : Return GetType(Boolean)
            Case "float", "double" : Return GetType(Double)
            Case "real" : Return GetType(Single)
            Case "datetime", "date", "smalldatetime", "datetime2" : Return GetType(DateTime)
            Case "decimal", "numeric", "money", "smallmoney"
                intScale = If(m.Groups(3).Success, CInt(m.Groups(3).Value), If(m.Groups(1).Value.EndsWith("money"), 4, 0))
                Return GetType(Decimal)
            Case Else : Return GetType(String)
        End Select
    End Function

    Private Shared Function Convert(ByVal value As Object, ByVal type As Type) As Object
        If value Is Nothing OrElse value.GetType() Is type Then Return value
        If type Is GetType(String) Then Return If(TypeOf value Is DateTime, CDate(value).ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture), System.Convert.ToString(value, CultureInfo.InvariantCulture))
        If type Is GetType(Boolean) Then Return System.Convert.ToDouble(value, CultureInfo.InvariantCulture) <> 0
        If type Is GetType(DateTime) AndAlso TypeOf value Is String Then Return DateTime.Parse(value, CultureInfo.InvariantCulture)
        Return System.Convert.ChangeType(value, type, CultureInfo.InvariantCulture)
    End Function

    ''' <summary>The statements of a batch: split at semicolons outside quotes and brackets, empty ones left out.</summary>
    Private Shared Function Statements(ByVal strBatch As String) As List(Of String)
        Dim list As New List(Of String)
        Dim start As Integer = 0
        Dim closing As Char = Nothing
        For i As Integer = 0 To strBatch.Length
            ' A batch is split only at semicolons, so statements that SQL Server takes one after
            ' another without a semicolon reach SQLite as a single text.
            If i = strBatch.Length OrElse (closing = Nothing AndAlso strBatch(i) = ";"c) Then
                If strBatch.Substring(start, i - start).Trim() <> "" Then list.Add(strBatch.Substring(start, i - start))
                start = i + 1
            ElseIf closing <> Nothing Then
                If strBatch(i) = closing Then closing = Nothing
            ElseIf strBatch(i) = "'"c OrElse strBatch(i) = """"c Then
                closing = strBatch(i)
            ElseIf strBatch(i) = "["c Then
                closing = "]"c
            End If
        Next
        Return list
    End Function

    Private Function TableNames() As List(Of String)
        Return DirectCast(Execute("SELECT name FROM sqlite_master WHERE type = 'table' AND name NOT LIKE 'sqlite%' AND name <> '" & Procedures & "' ORDER BY name", Nothing), ResultSet).Rows.Select(Function(r) CStr(r(0))).ToList()
    End Function

    Private Function Pragma(ByVal strPragma As String, ByVal strName As String) As List(Of Object())
        Return DirectCast(Execute("PRAGMA " & strPragma & "(""" & strName.Replace("""", """""") & """)", Nothing), ResultSet).Rows
    End Function

    Private Shared Function Matches(ByVal values As Dictionary(Of String, Object), ByVal strKey As String, ByVal strValue As String) As Boolean
        Return Not values.ContainsKey(strKey) OrElse values(strKey) Is Nothing OrElse String.Equals(CStr(values(strKey)), strValue, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>GetSchema("IndexColumns"): a row for each column of each index, in key order.</summary>
    Private Function IndexColumns(ByVal values As Dictionary(Of String, Object)) As ResultSet
        Dim result As New ResultSet
        For Each strName As String In {"constraint_catalog", "constraint_schema", "constraint_name", "table_catalog", "table_schema", "table_name", "column_name"}
            result.AddColumn(strName, GetType(String))
        Next
        result.AddColumn("ordinal_position", GetType(Integer))
        result.AddColumn("KeyType", GetType(Byte))
        result.AddColumn("index_name", GetType(String))
        For Each strTable As String In TableNames().Where(Function(t) Matches(values, "@Table", t))
            For Each index As Object() In Pragma("index_list", strTable).OrderBy(Function(r) CStr(r(1)))
                Dim strIndex As String = CStr(index(1))
                If strIndex.StartsWith(strTable & ".", StringComparison.OrdinalIgnoreCase) Then strIndex = strIndex.Substring(strTable.Length + 1)
                If Not Matches(values, "@ConstraintName", strIndex) Then Continue For
                For Each col As Object() In Pragma("index_info", CStr(index(1))).OrderBy(Function(r) CLng(r(0)))
                    ' The schema is always 'dbo' here, whatever schema SQL Server would report for
                    ' the index.
                    If Matches(values, "@Column", col(2)) Then result.Rows.Add({_catalog, "dbo", strIndex, _catalog, "dbo", strTable, col(2), CInt(col(0)) + 1, CByte(36), strIndex})
                Next
            Next
        Next
        Return result
    End Function

    ''' <summary>GetSchema("Columns"): a row for each column of each table.</summary>
    Private Function Columns(ByVal values As Dictionary(Of String, Object)) As ResultSet
        ' Only eight columns are given. SQL Server's Columns collection also has
        ' CHARACTER_MAXIMUM_LENGTH, NUMERIC_PRECISION and others.
        Dim result As New ResultSet
        For Each strName As String In {"TABLE_CATALOG", "TABLE_SCHEMA", "TABLE_NAME", "COLUMN_NAME"}
            result.AddColumn(strName, GetType(String))
        Next
        result.AddColumn("ORDINAL_POSITION", GetType(Integer))
        result.AddColumn("COLUMN_DEFAULT", GetType(String))
        result.AddColumn("IS_NULLABLE", GetType(String))
        result.AddColumn("DATA_TYPE", GetType(String))
        For Each strTable As String In TableNames().Where(Function(t) Matches(values, "@Table", t))
            For Each col As Object() In Pragma("table_info", strTable)
                If Matches(values, "@Column", col(1)) Then result.Rows.Add({_catalog, "dbo", strTable, col(1), CInt(col(0)) + 1, col(4), If(CInt(col(3)) = 0, "YES", "NO"), TypeName.Match(CStr(col(2)).ToLowerInvariant()).Groups(1).Value})
            Next
        Next
        Return result
    End Function

    ''' <summary>sys.columns of one table: name, system_type_id and max_length, as SQL Server numbers them.</summary>
    Private Function ColumnsOfTable(ByVal strTable As String) As ResultSet
        Dim result As New ResultSet
        result.AddColumn("name", GetType(String))
        result.AddColumn("system_type_id", GetType(Byte))
        result.AddColumn("max_length", GetType(Short))
        For Each col As Object() In Pragma("table_info", strTable)
            Dim m As Match = TypeName.Match(CStr(col(2)).ToLowerInvariant())
            Dim intSize As Integer = If(m.Groups(2).Value = "max", -1, If(Integer.TryParse(m.Groups(2).Value, Nothing), CInt(m.Groups(2).Value), 0))
            Dim typeId As Integer
            Dim intLength As Integer
            Select Case m.Groups(1).Value
                Case "int", "integer" : typeId = 56 : intLength = 4
                Case "bigint" : typeId = 127 : intLength = 8
                Case "smallint" : typeId = 52 : intLength = 2
                Case "tinyint" : typeId = 48 : intLength = 1
                Case "bit" : typeId = 104 : intLength = 1
                Case "float" : typeId = 62 : intLength = 8
                Case "real" : typeId = 59 : intLength = 4
                Case "datetime" : typeId = 61 : intLength = 8
                ' decimal is always 9 bytes here, where SQL Server gives 5, 9, 13 or 17 according
                ' to precision.
                Case "decimal", "numeric" : typeId = 106 : intLength = 9
                Case "varchar" : typeId = 167 : intLength = intSize
                Case "char" : typeId = 175 : intLength = intSize
                Case "nchar" : typeId = 239 : intLength = 2 * intSize
                ' Every other declared type, date, money and text among them, is reported as
                ' nvarchar here, where SQL Server gives each its own id.
                Case Else : typeId = 231 : intLength = If(intSize < 0, -1, 2 * intSize)
            End Select
            result.Rows.Add({col(1), CByte(typeId), CShort(intLength)})
        Next
        Return result
    End Function
End Class
