' Stand-in for the Jet / ACE OLE DB provider: commands, parameters, readers and the data adapter,
' handing each statement to SQLite through Mono.Data.Sqlite. "?" marks bind by position, and
' Jet's #date# literals become quoted ISO text. Compiled into the library where the OS is not
' Windows.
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
            Return New OleDbDataReader(Prepare().ExecuteReader())
        End Function

        ''' <summary>The first column of the first row, or Nothing when there is no row.</summary>
        Public Function ExecuteScalar() As Object
            Using reader As OleDbDataReader = ExecuteReader()
                Return If(reader.Read(), reader.Item(0), Nothing)
            End Using
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

        Private Function Prepare() As SqliteCommand
            If Connection Is Nothing OrElse Connection.Sqlite Is Nothing Then Throw New InvalidOperationException("The command needs an open connection.")
            If Connection.Pending IsNot Nothing AndAlso Transaction IsNot Connection.Pending Then Throw New InvalidOperationException("The connection has a pending transaction that the command does not take.")
            Dim cmd As New SqliteCommand(JetDate.Replace(CommandText, AddressOf IsoDate), Connection.Sqlite)
            For Each parameter As OleDbParameter In Parameters
                cmd.Parameters.Add(New SqliteParameter With {.Value = If(parameter.Value, DBNull.Value)})
            Next
            Return cmd
        End Function

        Private Shared Function IsoDate(ByVal m As Match) As String
            Dim dtmDate As DateTime
            If Not DateTime.TryParse(m.Groups(1).Value, dtmDate) Then Return m.Value
            Return "'" & dtmDate.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) & "'"
        End Function
    End Class

    Public Class OleDbDataReader
        Implements IDisposable
        Friend ReadOnly Sqlite As SqliteDataReader

        Friend Sub New(ByVal reader As SqliteDataReader)
            Sqlite = reader
        End Sub

        Default Public ReadOnly Property Item(ByVal name As String) As Object
            Get
                Return Sqlite.GetValue(Sqlite.GetOrdinal(name))
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal ordinal As Integer) As Object
            Get
                Return Sqlite.GetValue(ordinal)
            End Get
        End Property

        Public ReadOnly Property HasRows As Boolean
            Get
                Return Sqlite.HasRows
            End Get
        End Property

        Public ReadOnly Property IsClosed As Boolean
            Get
                Return Sqlite.IsClosed
            End Get
        End Property

        Public Function Read() As Boolean
            Return Sqlite.Read()
        End Function

        Public Sub Close()
            Sqlite.Close()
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
                Using reader As OleDbDataReader = SelectCommand.ExecuteReader()
                    dataTable.Load(reader.Sqlite)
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
