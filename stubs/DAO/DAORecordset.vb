' Stand-in for the DAO engine (Microsoft's COM DAO library, not on this machine): a recordset over
' the rows of a table, a saved query or a SELECT in the file. Its rows are read when it opens;
' AddNew, Edit, Update and Delete write through to the table in the file.
Imports Mono.Data.Sqlite

Namespace Global.DAO
    Public Class Recordset
        Private ReadOnly _database As DatabaseObject
        ''' <summary>The table in the file where the recordset is on one, else Nothing: only then can it be written.</summary>
        Private ReadOnly _table As String
        Private ReadOnly _rows As New DataTable
        Private _order As List(Of DataRow)
        Private _position As Integer
        Private _reached As Integer
        Private _index As String = ""
        Private _indexColumns As String() = {}
        ''' <summary>The row that AddNew or Edit prepares, until Update.</summary>
        Private _buffer As DataRow
        Private _adding As Boolean

        Public ReadOnly Property Name As String
        Public ReadOnly Property Type As Short
        Public ReadOnly Property Fields As New DaoCollection
        Public ReadOnly Property NoMatch As Boolean
        Public ReadOnly Property LastModified As Byte() = {}

        Friend Sub New(ByVal db As DatabaseObject, ByVal strName As String, ByVal shtType As Short, ByVal strKind As String)
            _database = db
            Name = strName
            Type = shtType
            Dim strSQL As String = strName
            If strKind IsNot Nothing Then
                strSQL = "SELECT * FROM " & Quote(strName)
                Fields.Items.AddRange(Field.ReadColumns(db.Connection, strName))
            End If
            If strKind = "table" Then
                _table = strName
                strSQL = "SELECT rowid, * FROM " & Quote(strName)
            End If
            _rows.Columns.Add(RowId, GetType(Long))
            Using cmd As New SqliteCommand(strSQL, db.Connection), reader As SqliteDataReader = cmd.ExecuteReader()
                Dim intFirst As Integer = If(_table Is Nothing, 0, 1)
                For i As Integer = intFirst To reader.FieldCount - 1
                    _rows.Columns.Add(reader.GetName(i), reader.GetFieldType(i))
                    If strKind Is Nothing Then Fields.Items.Add(Field.Create(reader.GetName(i), DataTypeEnum.dbText, Nothing))
                Next
                Do While reader.Read()
                    Dim values(reader.FieldCount - intFirst) As Object
                    values(0) = CLng(_rows.Rows.Count)
                    For i As Integer = 0 To reader.FieldCount - 1
                        values(i + 1 - intFirst) = reader.GetValue(i)
                    Next
                    _rows.Rows.Add(values)
                Loop
            End Using
            _rows.AcceptChanges()
            _order = _rows.Rows.Cast(Of DataRow)().ToList()
            For Each fld As Field In Fields
                fld.Recordset = Me
            Next
            Moved(0)
        End Sub

        ''' <summary>Setting the index of a table-type recordset puts its rows in that index's order and moves to the first.</summary>
        Public Property Index As String
            Get
                Return _index
            End Get
            Set(ByVal value As String)
                If Type <> RecordsetTypeEnum.dbOpenTable Then DBEngine.Fail(3251, "Operation is not supported for this type of object.")
                Dim idx As Index = ReadIndexes(_database.Connection, _table).Find(Function(i) String.Equals(i.Name, value, StringComparison.OrdinalIgnoreCase))
                If idx Is Nothing Then DBEngine.Fail(3800, "'" & value & "' is not an index in this table.")
                _index = idx.Name
                _indexColumns = idx.Fields.Items.Select(Function(fld) CStr(fld.Name)).ToArray()
                _order = _order.Where(AddressOf Live).OrderBy(Function(row) row, Comparer(Of DataRow).Create(Function(a, b) CompareKeys(a, KeysOf(b)))).ToList()
                Moved(0)
            End Set
        End Property

        Public ReadOnly Property BOF As Boolean
            Get
                Return _position < 0 OrElse Not _order.Any(AddressOf Live)
            End Get
        End Property

        Public ReadOnly Property EOF As Boolean
            Get
                Return _position >= _order.Count OrElse Not _order.Any(AddressOf Live)
            End Get
        End Property

        ''' <summary>A table-type recordset counts all its rows; a dynaset or snapshot the rows reached so far.</summary>
        Public ReadOnly Property RecordCount As Integer
            Get
                Dim intLive As Integer = _order.Where(AddressOf Live).Count()
                Return If(Type = RecordsetTypeEnum.dbOpenTable, intLive, Math.Min(intLive, _reached))
            End Get
        End Property

        ''' <summary>A row's bookmark is its rowid (its number in a query), as bytes.</summary>
        Public Property Bookmark As Byte()
            Get
                Return BitConverter.GetBytes(CLng(Current()(RowId)))
            End Get
            Set(ByVal value As Byte())
                Dim intPosition As Integer = _order.FindIndex(Function(row) Live(row) AndAlso CLng(row(RowId)) = BitConverter.ToInt64(value, 0))
                If intPosition < 0 Then DBEngine.Fail(3159, "Not a valid bookmark.")
                Moved(intPosition)
            End Set
        End Property

        Public Sub Close()
            _database.Recordsets.Items.Remove(Me)
        End Sub

        Public Sub MoveFirst()
            Moved(NextLive(-1, 1))
        End Sub

        Public Sub MoveLast()
            Moved(NextLive(_order.Count, -1))
        End Sub

        Public Sub MoveNext()
            If EOF Then DBEngine.Fail(3021, "No current record.")
            Moved(NextLive(_position, 1))
        End Sub

        Public Sub MovePrevious()
            If BOF Then DBEngine.Fail(3021, "No current record.")
            Moved(NextLive(_position, -1))
        End Sub

        ''' <summary>The first row that the criteria (a WHERE clause in DAO's syntax) select, in the recordset's order.</summary>
        Public Sub FindFirst(ByVal Criteria As String)
            Dim selected As New HashSet(Of DataRow)(_rows.Select(Criteria))
            Found(_order.FindIndex(Function(row) selected.Contains(row)))
        End Sub

        ''' <summary>
        ''' Seeks the current index of a table-type recordset: "=", "&gt;=" and "&gt;" find the first
        ''' row in index order whose keys compare so with the given ones, "&lt;" and "&lt;=" the last.
        ''' Fewer keys than index fields compare the first fields only.
        ''' </summary>
        Public Sub Seek(ByVal Comparison As String, ByVal Key1 As Object, Optional ByVal Key2 As Object = Nothing, Optional ByVal Key3 As Object = Nothing, Optional ByVal Key4 As Object = Nothing, Optional ByVal Key5 As Object = Nothing, Optional ByVal Key6 As Object = Nothing, Optional ByVal Key7 As Object = Nothing, Optional ByVal Key8 As Object = Nothing, Optional ByVal Key9 As Object = Nothing, Optional ByVal Key10 As Object = Nothing, Optional ByVal Key11 As Object = Nothing, Optional ByVal Key12 As Object = Nothing, Optional ByVal Key13 As Object = Nothing)
            If _indexColumns.Length = 0 Then DBEngine.Fail(3019, "Operation invalid without a current index.")
            Dim keys As Object() = {Key1, Key2, Key3, Key4, Key5, Key6, Key7, Key8, Key9, Key10, Key11, Key12, Key13}.TakeWhile(Function(key) key IsNot Nothing AndAlso Not TypeOf key Is Reflection.Missing).Take(_indexColumns.Length).ToArray()
            Dim test As Func(Of Integer, Boolean)
            Select Case Comparison.Trim()
                Case "=" : test = Function(c) c = 0
                Case ">=" : test = Function(c) c >= 0
                Case ">" : test = Function(c) c > 0
                Case "<=" : test = Function(c) c <= 0
                Case "<" : test = Function(c) c < 0
                Case Else
                    DBEngine.Fail(3001, "Invalid argument.")
            End Select
            Dim matches As Predicate(Of DataRow) = Function(row) Live(row) AndAlso test(CompareKeys(row, keys))
            Found(If(Comparison.Contains("<"), _order.FindLastIndex(matches), _order.FindIndex(matches)))
        End Sub

        Public Sub AddNew()
            _buffer = _rows.NewRow()
            _adding = True
        End Sub

        Public Sub Edit()
            _buffer = _rows.NewRow()
            _buffer.ItemArray = Current().ItemArray
            _adding = False
        End Sub

        ''' <summary>Writes the row that AddNew or Edit prepared into the table; an added row goes to the end, or to its place in the index.</summary>
        Public Sub Update(Optional ByVal UpdateType As Integer = 1, Optional ByVal Force As Boolean = False)
            If _buffer Is Nothing Then DBEngine.Fail(3020, "Update or CancelUpdate without AddNew or Edit.")
            If _table Is Nothing OrElse Type = RecordsetTypeEnum.dbOpenSnapshot Then DBEngine.Fail(3027, "Cannot update. Database or object is read-only.")
            Dim columns As DataColumn() = _rows.Columns.Cast(Of DataColumn)().Skip(1).ToArray()
            Dim values As Object() = columns.Select(Function(col) _buffer(col)).ToArray()
            Dim row As DataRow
            If _adding Then
                Run(_database.Connection, "INSERT INTO " & Quote(_table) & " (" & String.Join(", ", columns.Select(Function(col) Quote(col.ColumnName))) & ") VALUES (" & String.Join(", ", columns.Select(Function(col) "?")) & ")", values)
                _buffer(RowId) = Rows(_database.Connection, "SELECT last_insert_rowid()").Rows(0)(0)
                _rows.Rows.Add(_buffer)
                row = _buffer
                Dim intAt As Integer = If(_indexColumns.Length = 0, -1, _order.FindIndex(Function(r) Live(r) AndAlso CompareKeys(r, KeysOf(row)) > 0))
                _order.Insert(If(intAt < 0, _order.Count, intAt), row)
                If intAt >= 0 AndAlso intAt <= _position Then _position += 1
                _reached += 1
            Else
                row = Current()
                Run(_database.Connection, "UPDATE " & Quote(_table) & " SET " & String.Join(", ", columns.Select(Function(col) Quote(col.ColumnName) & " = ?")) & " WHERE rowid = ?", values.Concat({row(RowId)}).ToArray())
                row.ItemArray = _buffer.ItemArray
            End If
            _rows.AcceptChanges()
            _LastModified = BitConverter.GetBytes(CLng(row(RowId)))
            _buffer = Nothing
        End Sub

        ''' <summary>Deletes the current row from the table; the recordset stays where it is until it moves.</summary>
        Public Sub Delete()
            If _table Is Nothing OrElse Type = RecordsetTypeEnum.dbOpenSnapshot Then DBEngine.Fail(3027, "Cannot update. Database or object is read-only.")
            Dim row As DataRow = Current()
            Run(_database.Connection, "DELETE FROM " & Quote(_table) & " WHERE rowid = ?", row(RowId))
            row.Delete()
            _rows.AcceptChanges()
        End Sub

        Friend Function GetValue(ByVal strField As String) As Object
            Return If(_buffer, Current())(strField)
        End Function

        Friend Sub SetValue(ByVal strField As String, ByVal objValue As Object)
            If _buffer Is Nothing Then DBEngine.Fail(3020, "Update or CancelUpdate without AddNew or Edit.")
            _buffer(strField) = If(objValue, DBNull.Value)
        End Sub

        Private Function Current() As DataRow
            If BOF OrElse EOF Then DBEngine.Fail(3021, "No current record.")
            If Not Live(_order(_position)) Then DBEngine.Fail(3167, "Record is deleted.")
            Return _order(_position)
        End Function

        Private Shared Function Live(ByVal row As DataRow) As Boolean
            Return row.RowState <> DataRowState.Deleted AndAlso row.RowState <> DataRowState.Detached
        End Function

        ''' <summary>The next row that is not deleted from a position in a direction, or the end it runs into.</summary>
        Private Function NextLive(ByVal intFrom As Integer, ByVal intBy As Integer) As Integer
            Dim i As Integer = intFrom + intBy
            Do While i >= 0 AndAlso i < _order.Count AndAlso Not Live(_order(i))
                i += intBy
            Loop
            If (intFrom < 0 OrElse intFrom >= _order.Count) AndAlso (i < 0 OrElse i >= _order.Count) Then DBEngine.Fail(3021, "No current record.")
            Return i
        End Function

        Private Sub Moved(ByVal intPosition As Integer)
            _position = intPosition
            _reached = Math.Max(_reached, Math.Min(intPosition + 1, _order.Count))
        End Sub

        ''' <summary>A find or seek moves to the row it found; NoMatch tells whether there was none.</summary>
        Private Sub Found(ByVal intPosition As Integer)
            _NoMatch = intPosition < 0
            If Not _NoMatch Then Moved(intPosition)
        End Sub

        Private Function KeysOf(ByVal row As DataRow) As Object()
            Return _indexColumns.Select(Function(col) row(col)).ToArray()
        End Function

        ''' <summary>Compares a row's values of the index fields with keys, field by field.</summary>
        Private Function CompareKeys(ByVal row As DataRow, ByVal keys As Object()) As Integer
            For i As Integer = 0 To Math.Min(keys.Length, _indexColumns.Length) - 1
                Dim c As Integer = CompareValues(row(_indexColumns(i)), keys(i))
                If c <> 0 Then Return c
            Next
            Return 0
        End Function

        ''' <summary>Null sorts first; texts compare without case, numbers and dates by value.</summary>
        Private Shared Function CompareValues(ByVal a As Object, ByVal b As Object) As Integer
            Dim blnNullA As Boolean = a Is Nothing OrElse IsDBNull(a)
            Dim blnNullB As Boolean = b Is Nothing OrElse IsDBNull(b)
            If blnNullA OrElse blnNullB Then Return If(blnNullA, 0, 1) - If(blnNullB, 0, 1)
            If TypeOf a Is String AndAlso TypeOf b Is String Then Return String.Compare(a, b, StringComparison.OrdinalIgnoreCase)
            If IsNumeric(a) AndAlso IsNumeric(b) Then Return CDbl(a).CompareTo(CDbl(b))
            If IsDate(a) AndAlso IsDate(b) Then Return CDate(a).CompareTo(CDate(b))
            Return String.Compare(CStr(a), CStr(b), StringComparison.OrdinalIgnoreCase)
        End Function
    End Class
End Namespace
