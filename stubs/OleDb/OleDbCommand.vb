' Stand-in for the Jet / ACE OLE DB provider: commands, parameters, readers and the data adapter,
' handing each statement to SQLite through Mono.Data.Sqlite. "?" marks bind by position, Jet's
' #date# literals, read as Jet reads them (month first, whatever the culture), become quoted ISO
' text, an index is created under its table's name as the DAO stand-in keeps it, and a SELECT
' from one table without ORDER BY reads the table in one order whatever columns it selects
' (SQLite may read an index instead, in another): that of the index its WHERE compares, as Jet's,
' else the order written. Compiled into the library where the OS is not Windows.
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb
    Public Class OleDbParameter
        Public Property ParameterName As String
        Public Property Value As Object
    End Class

    Public Class OleDbParameterCollection
        Inherits List(Of OleDbParameter)

        Public Function AddWithValue(ByVal parameterName As String, ByVal value As Object) As OleDbParameter
            Dim parameter As New OleDbParameter With {.ParameterName = parameterName, .Value = value}
            Add(parameter)
            Return parameter
        End Function
    End Class

    Public Class OleDbCommand
        Implements IDisposable
        Private Shared ReadOnly JetDate As New Regex("#([^#'\r\n]+)#")
        Private Shared ReadOnly CreateIndex As New Regex("\bCREATE\s+(UNIQUE\s+)?INDEX\s+\[?(\w+)\]?\s+ON\s+\[?(\w+)\]?", RegexOptions.IgnoreCase)
        Private Shared ReadOnly FromOneTable As New Regex("^(\s*SELECT\s.+?\sFROM\s+)\[?(\w+)\]?(\s+WHERE\s.*)?$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)

        Public Property CommandText As String = ""
        Public Property Connection As OleDbConnection
        Public Property Transaction As OleDbTransaction
        Public ReadOnly Property Parameters As New OleDbParameterCollection

        Public Sub New()
        End Sub

        Public Sub New(ByVal cmdText As String, ByVal connection As OleDbConnection)
            CommandText = cmdText
            Me.Connection = connection
        End Sub

        Public Function ExecuteNonQuery() As Integer
            Using cmd As SqliteCommand = Prepare()
                Return cmd.ExecuteNonQuery()
            End Using
        End Function

        Public Function ExecuteReader() As OleDbDataReader
            Using cmd As SqliteCommand = Prepare()
                Return New OleDbDataReader(cmd.ExecuteReader())
            End Using
        End Function

        ''' <summary>The first column of the first row, or Nothing when there is no row.</summary>
        Public Function ExecuteScalar() As Object
            Using reader As OleDbDataReader = ExecuteReader()
                Return If(reader.Read(), reader.Item(0), Nothing)
            End Using
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

        Friend Function Prepare() As SqliteCommand
            If Connection Is Nothing OrElse Connection.Sqlite Is Nothing Then Throw New InvalidOperationException("The command needs an open connection.")
            If Connection.Pending IsNot Nothing AndAlso Transaction IsNot Connection.Pending Then Throw New InvalidOperationException("The connection has a pending transaction that the command does not take.")
            Dim strSQL As String = CreateIndex.Replace(JetDate.Replace(CommandText, AddressOf IsoDate), "CREATE $1INDEX ""$3.$2"" ON $3")
            Dim m As Match = FromOneTable.Match(strSQL)
            If m.Success AndAlso Not Regex.IsMatch(strSQL, "\bORDER\s+BY\b", RegexOptions.IgnoreCase) Then
                Using tables As New SqliteCommand("SELECT COUNT(*) FROM sqlite_master WHERE type = 'table' AND name = ? COLLATE NOCASE", Connection.Sqlite)
                    tables.Parameters.Add(New SqliteParameter With {.Value = m.Groups(2).Value})
                    If CLng(tables.ExecuteScalar()) > 0 Then strSQL = m.Groups(1).Value & m.Groups(2).Value & " NOT INDEXED" & m.Groups(3).Value & IndexOrder(m.Groups(2).Value, m.Groups(3).Value)
                End Using
            End If
            Dim cmd As New SqliteCommand(strSQL, Connection.Sqlite)
            For Each parameter As OleDbParameter In Parameters
                cmd.Parameters.Add(New SqliteParameter With {.Value = If(parameter.Value, DBNull.Value)})
            Next
            Return cmd
        End Function

        ''' <summary>
        ''' " ORDER BY" the columns of the index whose leading columns the WHERE compares most (the first
        ''' by name among equals), as Jet reads a restricted table through it; "" where none starts
        ''' with a compared column, and the rows come in the order written.
        ''' </summary>
        Private Function IndexOrder(ByVal strTable As String, ByVal strWhere As String) As String
            Dim compared As New HashSet(Of String)(Regex.Matches(strWhere, "(\w+)\s*[<>=]").Cast(Of Match)().Select(Function(c) c.Groups(1).Value), StringComparer.OrdinalIgnoreCase)
            Dim strOrder As String = ""
            Dim intBest As Integer = 0
            For Each index As Global.DAO.Index In Global.DAO.JetFile.ReadIndexes(Connection.Sqlite, strTable).OrderBy(Function(i) i.Name, StringComparer.OrdinalIgnoreCase)
                Dim intLeading As Integer = index.Fields.Items.TakeWhile(Function(fld) compared.Contains(fld.Name)).Count()
                If intLeading > intBest Then
                    intBest = intLeading
                    strOrder = " ORDER BY " & index.ColumnList & ", rowid"
                End If
            Next
            Return strOrder
        End Function

        Private Shared Function IsoDate(ByVal m As Match) As String
            Dim dtmDate As DateTime
            If Not DateTime.TryParse(m.Groups(1).Value, CultureInfo.InvariantCulture, DateTimeStyles.None, dtmDate) Then Return m.Value
            Return "'" & dtmDate.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) & "'"
        End Function
    End Class

    ''' <summary>
    ''' Reads all rows of the result when it opens, so that a reader left open holds no lock or
    ''' snapshot of the file, and HasRows keeps what it was then, as an OLE DB reader's does.
    ''' </summary>
    Public Class OleDbDataReader
        Implements IDisposable
        Private ReadOnly _names As New List(Of String)
        Private ReadOnly _rows As New List(Of Object())
        Private _position As Integer = -1

        Friend Sub New(ByVal reader As SqliteDataReader)
            Using reader
                For i As Integer = 0 To reader.FieldCount - 1
                    _names.Add(reader.GetName(i))
                Next
                Do While reader.Read()
                    Dim values(reader.FieldCount - 1) As Object
                    reader.GetValues(values)
                    _rows.Add(values)
                Loop
            End Using
        End Sub

        Default Public ReadOnly Property Item(ByVal name As String) As Object
            Get
                Return Item(_names.FindIndex(Function(n) String.Equals(n, name, StringComparison.OrdinalIgnoreCase)))
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal ordinal As Integer) As Object
            Get
                Return _rows(_position)(ordinal)
            End Get
        End Property

        Public ReadOnly Property HasRows As Boolean
            Get
                Return _rows.Count > 0
            End Get
        End Property

        Public ReadOnly Property IsClosed As Boolean

        Public Function Read() As Boolean
            _position += 1
            Return _position < _rows.Count
        End Function

        Public Sub Close()
            _IsClosed = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub
    End Class

    Public Class OleDbDataAdapter
        Implements IDisposable

        Public Property SelectCommand As OleDbCommand

        Public Function Fill(ByVal dataSet As DataSet, ByVal srcTable As String) As Integer
            If Not dataSet.Tables.Contains(srcTable) Then dataSet.Tables.Add(srcTable)
            Return Fill(dataSet.Tables(srcTable))
        End Function

        ''' <summary>Opens a closed connection for the query and closes it again, as a data adapter does.</summary>
        Public Function Fill(ByVal dataTable As DataTable) As Integer
            Dim connection As OleDbConnection = SelectCommand.Connection
            Dim blnOpened As Boolean = connection.State = ConnectionState.Closed
            If blnOpened Then connection.Open()
            Try
                Dim intCount As Integer = dataTable.Rows.Count
                Using cmd As SqliteCommand = SelectCommand.Prepare(), reader As SqliteDataReader = cmd.ExecuteReader()
                    dataTable.Load(reader)
                End Using
                Return dataTable.Rows.Count - intCount
            Finally
                If blnOpened Then connection.Close()
            End Try
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class
End Namespace
