Imports System.Data.SqlClient
Imports System.IO

''' <summary>
''' Wraps SQL Server access behind numbered slots. Connection slots are opened by OpenDatabase.
''' Recordset slots remember a table name, a connection slot, an index name and an open
''' SqlDataReader. Callers position a recordset with Seek_Recordset, MoveFirst_Recordset or
''' Fill_DataTable and read columns with Recordset_Field_GetValue. They change rows through
''' AddNew_Recordset or Edit_Recordset, then Recordset_Field_SetValue, then Update_Recordset. WHERE
''' and ORDER BY text is built from index column names cached per database group in the
''' Index_Field_Name dictionaries. Most Try blocks log the exception to three base-class logs and
''' rethrow it.
''' </summary>
Public Class SQLAccess : Inherits AccessManager

    ''' <summary>
    ''' When True, Seek_Recordset, Seek_DataTable, Delete_Recordset and Update_Recordset append
    ''' elapsed milliseconds and the executed text to "SQL Server実行結果ログ.txt". That relative path
    ''' resolves against the process's current directory.
    ''' </summary>
    Public bln実行結果検証ログ書き出し As Boolean = False
    ''' <summary>
    ''' Batch flag read by Delete_Recordset and Update_Recordset. While it is True, types 通常 and
    ''' 実行しない queue their statement in _strUpdateSQL instead of executing it, and 実行_解放 runs the
    ''' whole queue as one command.
    ''' </summary>
    Public _bln一括更新モード As Boolean = False
    ''' <summary>
    ''' Queue of statements for batch mode, each appended after a ";" separator. It is cleared only
    ''' when an 実行_解放 call executes it.
    ''' </summary>
    Dim _strUpdateSQL As String = ""
    ''' <summary>
    ''' Values passed as intUpdateType or intDeleteType. In batch mode, 0 and 1 build a statement
    ''' and queue it. 2 builds nothing and runs the queued text, or returns at once when the queue
    ''' is blank.
    ''' </summary>
    Public Enum UpdateType
        通常 = 0
        実行しない = 1
        実行_解放 = 2
    End Enum
    ''' <summary>
    ''' When above zero, Recordset_Field_GetValue outside AddNew and Edit mode reads from this
    ''' slot's reader instead, with the column name prefixed by the table name. It applies to every
    ''' slot until it is set back to 0.
    ''' </summary>
    Public Property intRecordSetクエリ As Integer = 0
    Public Property seek用sql文 As String

    ' SQL Server情報
    Protected Const COMPANY_ID As String = "SK"
    Protected Const PROJECT_ID As String = "CT"
    Protected Const PROJECT_NO As String = "0820"
    ''' <summary>
    ''' Defaults used by OpenDatabase when its workspace, user name or password argument is empty.
    ''' </summary>
    Protected sqlDataSource As String = "(local)\SQLEXPRESS"
    Protected sqlUserID As String = "sa"
    Protected sqlPassword As String = "YOUR_SQL_PASSWORD"
    ''' <summary>
    ''' A VB array bound is the last index, so connection slots run from 0 to 500, which is 501
    ''' slots. The three string arrays below are parallel to this one and indexed by the same slot
    ''' number.
    ''' </summary>
    Public Const intConnectionMax As Integer = 500
    Public sqlConnection(intConnectionMax) As SqlConnection
    Protected sqlConnection_Catalog(intConnectionMax) As String
    Protected sqlConnection_Name(intConnectionMax) As String
    Protected sqlConnection_Source(intConnectionMax) As String
    ''' <summary>
    ''' Every recordset array below is declared with upper bound 229 + 608 = 837, giving slots 0 to
    ''' 837. Because all of them share that bound, a slot number valid for one array is valid for
    ''' all.
    ''' </summary>
    Protected Const intDataReaderMax As Integer = 229
    ''' <summary>
    ''' One open reader per recordset slot. Several of them can be open on one connection at once,
    ''' which is why OpenDatabase enables MultipleActiveResultSets.
    ''' </summary>
    Protected sqlDataReader(intDataReaderMax + 608) As SqlDataReader
    ''' <summary>
    ''' Slot most recently filled by Fill_DataTable; stays -1 until the first successful fill.
    ''' </summary>
    Public _intDataSet As Integer = -1
    Public blnWorkDataReader_EOFBOF As Boolean = False
    Protected sqlDataReader_work As SqlDataReader
    ''' <summary>
    ''' Result table per slot, filled by Fill_DataTable and searched in memory by Seek_DataTable.
    ''' </summary>
    Public _dataTable(intDataReaderMax + 608) As DataTable
    ''' <summary>
    ''' Row chosen by Seek_DataTable, or Nothing when none matched. DataSet_Field_GetValue,
    ''' get_DataSet_NoMatch and Delete_Recordset in data-set mode read it.
    ''' </summary>
    Protected _dataRow(intDataReaderMax + 608) As Object
    ''' <summary>
    ''' Table or view name per slot. Its first four characters, lowercased, begin every index
    ''' dictionary key built for the slot.
    ''' </summary>
    Protected sqlDataReader_Name(intDataReaderMax + 608) As String
    ''' <summary>
    ''' Last SQL text run for the slot. Recordset_RecordCount executes it again to count rows.
    ''' </summary>
    Protected sqlDataReader_CommandText(intDataReaderMax + 608) As String
    Protected sqlDataReader_Command(intDataReaderMax + 608) As SqlCommand
    ''' <summary>
    ''' Index name per slot, such as "Key00", lowercased into the dictionary key. It is set through
    ''' the default property Recordset_Index.
    ''' </summary>
    Protected sqlDataReader_Index(intDataReaderMax + 608) As String
    ''' <summary>
    ''' Key position that the seek comparison applies to. get_Seek_Recordset_Where and
    ''' dataReader_Row_照合 read it as intLastKey.
    ''' </summary>
    Protected sqlDataReader_Index_Field(intDataReaderMax + 608) As Integer
    ''' <summary>
    ''' Connection slot number that each recordset slot runs its commands on. OpenRecordset sets it.
    ''' </summary>
    Protected sqlDataReader_Connection(intDataReaderMax + 608) As Integer
    ''' <summary>
    ''' True when the last Read on the slot found no row. The seek and move methods set it, and
    ''' Recordset_EOF returns it.
    ''' </summary>
    Protected sqlDataReader_EOFBOF(intDataReaderMax + 608) As Boolean
    ''' <summary>
    ''' Edit state per slot: "AddNew", "Edit" or empty. It decides what Recordset_Field_GetValue
    ''' returns and what Update_Recordset builds, and it is emptied at the end of Update_Recordset.
    ''' </summary>
    Protected sqlDataReader_UPDATE(intDataReaderMax + 608) As String
    ''' <summary>
    ''' Pending column values keyed by slot number, vbCr and column name, for example "3" &amp; vbCr
    ''' &amp; "A001". AddNew_Recordset and Edit_Recordset drop a slot's entries, and
    ''' Update_Recordset turns them into SQL.
    ''' </summary>
    Protected Field_SetValue As New Dictionary(Of String, Object)
    ''' <summary>
    ''' Index column names, one dictionary per database group, chosen by the value stored in
    ''' sqlConnection_Name. A key is table, vbCr, lowercased index name, vbCr, key position, and its
    ''' value is the column at that position. Every connection slot of the same group shares the
    ''' dictionary, so OpenDatabase reads the full schema only while it is empty.
    ''' </summary>
    Protected Index_Field_Name_SYS As New Dictionary(Of String, String)
    Protected Index_Field_Name_LINK As New Dictionary(Of String, String)
    Protected Index_Field_Name_DATA As New Dictionary(Of String, String)
    Protected Index_Field_Name_DATB As New Dictionary(Of String, String)
    Protected Index_Field_Name_DATC As New Dictionary(Of String, String)
    Protected Index_Field_Name_DATD As New Dictionary(Of String, String)
    Protected Index_Field_Name_DATE As New Dictionary(Of String, String)
    Protected daoSystemDB As String
    ''' <summary>
    ''' Keys and row outcome of the last three-key probe made by Seek_DataReader. A repeated probe
    ''' with the same keys and no rows can then return without a query.
    ''' </summary>
    Private 前回Seek情報 As st前回Seek = Nothing

    ''' <summary>
    ''' Scans the slots in order and returns the first non-empty connection whose current database
    ''' equals the name, compared with the = operator. Returns Nothing when no slot matches.
    ''' </summary>
    Public Function getSqlConnection(dataBaseName As String) As SqlConnection
        For Each cnt As SqlConnection In sqlConnection
            If IsNothing(cnt) Then Continue For
            If cnt.Database = dataBaseName Then Return cnt
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Builds a connection string for the named catalog on the local SQLEXPRESS instance, with SQL
    ''' authentication and MARS enabled. Unlike OpenDatabase, it opens nothing and leaves the slot
    ''' arrays untouched.
    ''' </summary>
    Public Function Get_ConnectionString(dataBaseName As String) As String
        Return "Data Source=.\SQLEXPRESS;Initial Catalog=" & dataBaseName & ";Integrated Security=False;User ID=sa;Password=YOUR_SQL_PASSWORD;MultipleActiveResultSets=True"
    End Function

    ''' <summary>
    ''' Opens a connection into slot intDatabase and, on first use of its database group, loads that
    ''' group's index column map from the server schema. The catalog is the file name of strDatabase
    ''' without folder or extension, so "D:\work\Sales.mdb" gives "Sales". Non-empty strWorkspace,
    ''' strUserName and strPassword override the defaults. Returns True, or logs and rethrows.
    ''' </summary>
    Public Overrides Function OpenDatabase(intDatabase As Integer,
                                           intWorkspace As Integer,
                                           strDatabase As String,
                                           objOptions As Object,
                                           objReadOnly As Object,
                                           strDatabasePassword As String,
                                           strWorkspace As String,
                                           strUserName As String,
                                           strPassword As String
                                           ) As Boolean
        Try
            Dim ConnectionString As New SqlConnectionStringBuilder
            If String.IsNullOrEmpty(strWorkspace) Then
                ConnectionString.DataSource = sqlDataSource
            Else
                ConnectionString.DataSource = strWorkspace
            End If
            ConnectionString.IntegratedSecurity = False
            ' MARS lets each recordset slot keep its own reader open on the same connection while
            ' other commands run beside it. Recordset_RecordCount is one such command.
            ConnectionString.MultipleActiveResultSets = True
            If String.IsNullOrEmpty(strUserName) Then
                ConnectionString.UserID = sqlUserID
            Else
                ConnectionString.UserID = strUserName
            End If
            If String.IsNullOrEmpty(strPassword) Then
                ConnectionString.Password = sqlPassword
            Else
                ConnectionString.Password = strPassword
            End If
            Dim strInitialCatalog As String = Path.GetFileNameWithoutExtension(strDatabase)
            ConnectionString.InitialCatalog = strInitialCatalog
            ' The slot is overwritten with the new connection object.
            sqlConnection(intDatabase) = New SqlConnection(ConnectionString.ConnectionString)
            sqlConnection(intDatabase).Open()

            sqlConnection_Catalog(intDatabase) = strInitialCatalog
            ' strDatabasePassword is kept as the group name. getIndex_Field_Name and the other
            ' lookups compare it against the SK… names to pick a dictionary.
            sqlConnection_Name(intDatabase) = strDatabasePassword
            sqlConnection_Source(intDatabase) = strDatabase
            ' インデックスフィールド名情報を読み込む
            Dim Index_Field_Name As Dictionary(Of String, String)
            Dim blnFind As Boolean = True
            Dim strTablePrefix As String = ""
            ' Picks the dictionary for the group. For SKDATB0820 and SKDATC0820 the slot number
            ' also picks a table prefix: T110 for 50–99, T120 for 20–24, T210 for 100–149, T220
            ' for 30–34. blnFind becomes False when no entry exists yet for that prefix's Key00 at
            ' position 0. Other slot numbers leave blnFind True.
            Select Case strDatabasePassword
                Case "SKLINK0820" : Index_Field_Name = Index_Field_Name_LINK
                Case "SKDATA0820" : Index_Field_Name = Index_Field_Name_DATA
                Case "SKDATB0820"
                    Index_Field_Name = Index_Field_Name_DATB
                    Select Case intDatabase
                        Case 50 To 99
                            strTablePrefix = "T110" : blnFind = Index_Field_Name.ContainsKey(strTablePrefix.ToLower & vbCr & "Key00".ToLower & vbCr & 0.ToString)
                        Case 20 To 24
                            strTablePrefix = "T120" : blnFind = Index_Field_Name.ContainsKey(strTablePrefix.ToLower & vbCr & "Key00".ToLower & vbCr & 0.ToString)
                        Case Else
                    End Select
                Case "SKDATC0820"
                    Index_Field_Name = Index_Field_Name_DATC
                    Select Case intDatabase
                        Case 100 To 149
                            strTablePrefix = "T210" : blnFind = Index_Field_Name.ContainsKey(strTablePrefix.ToLower & vbCr & "Key00".ToLower & vbCr & 0.ToString)
                        Case 30 To 34
                            strTablePrefix = "T220" : blnFind = Index_Field_Name.ContainsKey(strTablePrefix.ToLower & vbCr & "Key00".ToLower & vbCr & 0.ToString)
                        Case Else
                    End Select
                Case "SKDATD0820" : Index_Field_Name = Index_Field_Name_DATD
                Case "SKDATE0820" : Index_Field_Name = Index_Field_Name_DATE
                Case Else : Index_Field_Name = Index_Field_Name_SYS
            End Select
            ' An empty dictionary means the group was never loaded. Reads the IndexColumns schema
            ' collection and adds one entry per row, keyed by the full lowercased table name.
            ' Columns 5, 2, 6 and 7 of each row are taken as table, index, column and key
            ' position. Dictionary.Add throws on a repeated key, and the Catch rethrows it.
            If Index_Field_Name.Count = 0 Then
                Dim dsIndex As DataTable = sqlConnection(intDatabase).GetSchema("IndexColumns")
                Dim strTableName As String = ""
                Dim strIndex_Name As String = ""
                Dim strIndex_Field_Name As String = ""
                Dim strKey As String = ""
                For ix As Integer = 0 To dsIndex.Rows.Count - 1
                    strTableName = dsIndex.Rows(ix).ItemArray(5).ToString() ''  テーブル名
                    strIndex_Name = dsIndex.Rows(ix).ItemArray(2).ToString() '' インデックス名
                    ' A primary-key index whose name follows the "aaaaa" + table + "_PK" pattern
                    ' is stored as Key00. Callers can then address it by that fixed name whatever
                    ' the table.
                    If strIndex_Name = "aaaaa" & strTableName & "_PK" Then strIndex_Name = "Key00"
                    strIndex_Field_Name = dsIndex.Rows(ix).ItemArray(6).ToString() '' インデックスフィールド名
                    strKey = dsIndex.Rows(ix).ItemArray(7).ToString() ''  キーセグメント
                    Index_Field_Name.Add(strTableName.ToLower & vbCr & strIndex_Name.ToLower & vbCr & strKey, strIndex_Field_Name)
                Next
                dsIndex.Dispose()
            ElseIf blnFind = False Then
                Dim dsIndex As DataTable = sqlConnection(intDatabase).GetSchema("IndexColumns")
                Dim strTableName As String = ""
                Dim strIndex_Name As String = ""
                Dim strIndex_Field_Name As String = ""
                Dim strKey As String = ""
                For ix As Integer = 0 To dsIndex.Rows.Count - 1
                    strTableName = dsIndex.Rows(ix).ItemArray(5).ToString() ''  テーブル名
                    If strTableName.Substring(0, 4).ToLower = strTablePrefix.ToLower Then
                        strIndex_Name = dsIndex.Rows(ix).ItemArray(2).ToString() '' インデックス名
                        If strIndex_Name = "aaaaa" & strTableName & "_PK" Then strIndex_Name = "Key00"
                        strIndex_Field_Name = dsIndex.Rows(ix).ItemArray(6).ToString() '' インデックスフィールド名
                        strKey = dsIndex.Rows(ix).ItemArray(7).ToString() ''  キーセグメント
                        If Not Index_Field_Name.ContainsKey(strTablePrefix.ToLower & vbCr & strIndex_Name.ToLower & vbCr & strKey) Then Index_Field_Name.Add(strTablePrefix.ToLower & vbCr & strIndex_Name.ToLower & vbCr & strKey, strIndex_Field_Name)
                    End If
                Next
            End If
            Return True
        Catch ex As Exception
            ' Logs the message to the event log, the file log and the message log, all from the
            ' base class. Throw then rethrows the original exception with its stack trace. The
            ' same pattern recurs throughout the class.
            _myEventlog.WriteEntry(ex.Message, EventLogEntryType.Warning)
            _myFilelog.Append(ex.Message, EventLogEntryType.Warning)
            _myMessagelog.Show(ex.Message, EventLogEntryType.Warning)
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Closes and disposes the connection and blanks its catalog, name and source. The array still
    ''' holds the disposed object. An empty slot raises NullReferenceException, which is logged and
    ''' rethrown.
    ''' </summary>
    Public Sub Close_Database(intDatabase As Integer)
        Try
            sqlConnection(intDatabase).Close()
            sqlConnection_Catalog(intDatabase) = ""
            sqlConnection_Name(intDatabase) = ""
            sqlConnection_Source(intDatabase) = ""
            sqlConnection(intDatabase).Dispose()
        Catch ex As Exception
            _myEventlog.WriteEntry(ex.Message, EventLogEntryType.Warning)
            _myFilelog.Append(ex.Message, EventLogEntryType.Warning)
            _myMessagelog.Show(ex.Message, EventLogEntryType.Warning)
            Throw
        End Try
    End Sub
    '*****************************************************************************************
    '   テーブルのオープン       引数テーブルのオープン
    '*****************************************************************************************
    Public Overloads Function OpenRecordset(intRecordset As Integer, intDatabase As Integer, strRecordset As String,
                                            Optional objType As Object = Nothing, Optional objOptions As Object = Nothing, Optional objLockEdit As Object = Nothing) As Boolean
        ' Only records the table name, a SELECT * text and the connection slot. No query runs
        ' until a seek, move or fill method uses the slot.
        Try
            sqlDataReader_Name(intRecordset) = strRecordset
            sqlDataReader_CommandText(intRecordset) = "SELECT * FROM " & strRecordset
            sqlDataReader_Connection(intRecordset) = intDatabase
            Return True
        Catch ex As Exception
            _myEventlog.WriteEntry(ex.Message, EventLogEntryType.Warning)
            _myFilelog.Append(ex.Message, EventLogEntryType.Warning)
            _myMessagelog.Show(ex.Message, EventLogEntryType.Warning)
            Throw
        End Try
    End Function
    '*****************************************************************************************
    '   テーブルのクローズ
    '*****************************************************************************************
    Public Sub Close_Recordset(intRecordset As Integer)
        ' Closes the slot's reader if one is open and blanks its name and command text. The
        ' connection slot, index name and edit state keep their values.
        Try
            If Not IsNothing(sqlDataReader(intRecordset)) Then
                If Not sqlDataReader(intRecordset).IsClosed Then sqlDataReader(intRecordset).Close()
            End If
            sqlDataReader_Name(intRecordset) = ""
            sqlDataReader_CommandText(intRecordset) = ""
        Catch ex As Exception
            _myEventlog.WriteEntry(ex.Message, EventLogEntryType.Warning)
            _myFilelog.Append(ex.Message, EventLogEntryType.Warning)
            _myMessagelog.Show(ex.Message, EventLogEntryType.Warning)
            Throw
        End Try
    End Sub
    '*****************************************************************************************
    '   テーブルのIndex     現在のインデックス
    '*****************************************************************************************
    Default Public Property Recordset_Index(intRecordset As Integer) As String
        Get
            ' This is the default property, so obj(3) reads or sets slot 3's index name. An index
            ' outside 0 to 837 throws IndexOutOfRangeException, which is logged and rethrown.
            Try
                Return sqlDataReader_Index(intRecordset)
            Catch ex As Exception
                _myEventlog.WriteEntry(ex.Message, EventLogEntryType.Warning)
                _myFilelog.Append(ex.Message, EventLogEntryType.Warning)
                _myMessagelog.Show(ex.Message, EventLogEntryType.Warning)
                Throw
            End Try
        End Get
        Set(value As String)
            Try
                sqlDataReader_Index(intRecordset) = value
            Catch ex As Exception
                _myEventlog.WriteEntry(ex.Message, EventLogEntryType.Warning)
                _myFilelog.Append(ex.Message, EventLogEntryType.Warning)
                _myMessagelog.Show(ex.Message, EventLogEntryType.Warning)
                Throw
            End Try
        End Set
    End Property
    '*****************************************************************************************
    '   テーブルのIndex     現在のインデックスフィールド数
    '*****************************************************************************************
    Public Property Recordset_Index_Field(intRecordset As Integer) As Integer
        Get
            ' The position stored here becomes intLastKey in get_Seek_Recordset_Where and the
            ' required last matched position in dataReader_Row_照合.
            Try
                Return sqlDataReader_Index_Field(intRecordset)
            Catch ex As Exception
                _myEventlog.WriteEntry(ex.Message, EventLogEntryType.Warning)
                _myFilelog.Append(ex.Message, EventLogEntryType.Warning)
                _myMessagelog.Show(ex.Message, EventLogEntryType.Warning)
                Throw
            End Try
        End Get
        Set(value As Integer)
            Try
                sqlDataReader_Index_Field(intRecordset) = value
            Catch ex As Exception
                _myEventlog.WriteEntry(ex.Message, EventLogEntryType.Warning)
                _myFilelog.Append(ex.Message, EventLogEntryType.Warning)
                _myMessagelog.Show(ex.Message, EventLogEntryType.Warning)
                Throw
            End Try
        End Set
    End Property

    '*****************************************************************************************
    '   読み込み専用セット(テーブル)のシークの実行
    '   データ転送先セット
    '*****************************************************************************************
    Public Overloads Sub Fill_DataTable(ByVal intRecordset As Integer,
                                        ByVal strComparison As String,
                                        ByVal objKey1 As Object,
                                        Optional ByVal objKey2 As Object = Nothing,
                                        Optional ByVal objKey3 As Object = Nothing,
                                        Optional ByVal objKey4 As Object = Nothing,
                                        Optional ByVal objKey5 As Object = Nothing,
                                        Optional ByVal objKey6 As Object = Nothing,
                                        Optional ByVal objKey7 As Object = Nothing,
                                        Optional ByVal objKey8 As Object = Nothing,
                                        Optional ByVal objKey9 As Object = Nothing,
                                        Optional ByVal objKey10 As Object = Nothing,
                                        Optional ByVal objKey11 As Object = Nothing,
                                        Optional ByVal objKey12 As Object = Nothing,
                                        Optional ByVal objKey13 As Object = Nothing)
        ' Builds the same WHERE and ORDER BY as Seek_Recordset, then loads the whole result into a
        ' fresh DataTable for in-memory lookups by Seek_DataTable. The slot is recorded in
        ' _intDataSet.
        Try
            Dim cmd As SqlCommand = sqlConnection(sqlDataReader_Connection(intRecordset)).CreateCommand
            Dim strWhere As String = get_Seek_Recordset_Where(intRecordset, strComparison, objKey1, objKey2, objKey3, objKey4, objKey5, objKey6, objKey7, objKey8, objKey9, objKey10, objKey11, objKey12, objKey13)
            Dim Index_Field_Name As Dictionary(Of String, String) = getIndex_Field_Name(intRecordset)
            Dim strOrder As String = get_Seek_Recordset_Order(intRecordset, strComparison, Index_Field_Name, objKey1, objKey2, objKey3, objKey4, objKey5, objKey6, objKey7, objKey8, objKey9, objKey10, objKey11, objKey12, objKey13)
            ' WITH (NOLOCK) reads without taking shared locks, so rows from uncommitted
            ' transactions can appear in the result.
            cmd.CommandText = "SELECT * FROM " & sqlDataReader_Name(intRecordset) & " WITH (NOLOCK) WHERE " & strWhere & strOrder
            Dim da As New SqlDataAdapter(cmd)
            _dataTable(intRecordset) = New DataTable
            da.Fill(_dataTable(intRecordset))
            _intDataSet = intRecordset
            cmd.Dispose()
        Catch ex As Exception
            ' This Catch does not rethrow: after logging, the caller continues. _dataTable may
            ' already hold a new empty table while _intDataSet still names the previous slot.
            _myEventlog.WriteEntry(ex.Message, EventLogEntryType.Warning)
            _myFilelog.Append(ex.Message, EventLogEntryType.Warning)
            _myMessagelog.Show(ex.Message, EventLogEntryType.Warning)
        End Try
    End Sub
    '*****************************************************************************************
    '   読み込み専用セット(クエリ)のシークの実行
    '*****************************************************************************************
    Public Sub Seek_Recordset_SQL(intRecordset As Integer, strSQL As String)
        ' Runs caller-supplied SQL text on the slot's connection and leaves the reader on its
        ' first row; EOFBOF is True when there is none. The text is stored as the slot's command
        ' text, so Recordset_RecordCount later counts this query's rows.
        Try
            Dim cmd As SqlCommand = sqlConnection(sqlDataReader_Connection(intRecordset)).CreateCommand
            cmd.CommandText = strSQL
            sqlDataReader_CommandText(intRecordset) = cmd.CommandText
            sqlDataReader_Command(intRecordset) = cmd
            ' Any reader still open in the slot is closed before ExecuteReader stores the new one.
            If Not IsNothing(sqlDataReader(intRecordset)) Then
                If Not sqlDataReader(intRecordset).IsClosed Then
                    sqlDataReader_Command(intRecordset).Cancel()
                    sqlDataReader(intRecordset).Close()
                    sqlDataReader_Command(intRecordset).Dispose()
                End If
            End If
            sqlDataReader(intRecordset) = cmd.ExecuteReader()
            sqlDataReader_EOFBOF(intRecordset) = Not sqlDataReader(intRecordset).Read()
            If sqlDataReader(intRecordset).HasRows Then
            Else
            End If
        Catch ex As Exception
            _myEventlog.WriteEntry(ex.Message, EventLogEntryType.Warning)
            _myFilelog.Append(ex.Message, EventLogEntryType.Warning)
            _myMessagelog.Show(ex.Message, EventLogEntryType.Warning)
            Throw
        End Try
    End Sub
    '*****************************************************************************************
    '   読み込み専用セットのシークの実行
    '*****************************************************************************************
    Public Overloads Sub Seek_Recordset(intRecordset As Integer,
                                        ByVal strComparison As String,
                                        ByVal objKey1 As Object,
                                        Optional ByVal objKey2 As Object = Nothing,
                                        Optional ByVal objKey3 As Object = Nothing,
                                        Optional ByVal objKey4 As Object = Nothing,
                                        Optional ByVal objKey5 As Object = Nothing,
                                        Optional ByVal objKey6 As Object = Nothing,
                                        Optional ByVal objKey7 As Object = Nothing,
                                        Optional ByVal objKey8 As Object = Nothing,
                                        Optional ByVal objKey9 As Object = Nothing,
                                        Optional ByVal objKey10 As Object = Nothing,
                                        Optional ByVal objKey11 As Object = Nothing,
                                        Optional ByVal objKey12 As Object = Nothing,
                                        Optional ByVal objKey13 As Object = Nothing)
        ' Positions the slot's reader on the first row that satisfies the comparison over the
        ' current index's columns, ordered along that index. Keys are positional: objKey1 is index
        ' column 1. A Nothing key is left out, and an array key becomes an OR list. Reopens the
        ' connection if it is not open, and closes the reader when no row is found.
        Try
            If Not (sqlConnection(sqlDataReader_Connection(intRecordset)).State = ConnectionState.Open) Then sqlConnection(sqlDataReader_Connection(intRecordset)).Open()
            ' Booleans become -1 or 0, so they reach SQL as bare numbers through ToSqlLiteral
            ' rather than as quoted 'True' or 'False'.
            booleanToInteger(objKey1)
            booleanToInteger(objKey2)
            booleanToInteger(objKey3)
            booleanToInteger(objKey4)
            booleanToInteger(objKey5)
            booleanToInteger(objKey6)
            booleanToInteger(objKey7)
            booleanToInteger(objKey8)
            booleanToInteger(objKey9)
            booleanToInteger(objKey10)
            booleanToInteger(objKey11)
            booleanToInteger(objKey12)
            booleanToInteger(objKey13)
            Dim dtmStart As Date = Date.Now
            Dim cmd As SqlCommand = sqlConnection(sqlDataReader_Connection(intRecordset)).CreateCommand
            ' Counting the dictionary entries that start with "table" & vbCr & "index" gives the
            ' number of columns in the current index.
            Dim strKey As String = createIndexKey(intRecordset)
            Dim Index_Field_Name As Dictionary(Of String, String) = getIndex_Field_Name(intRecordset)
            Dim intIndexFild As Integer = 0
            For Each kvp As KeyValuePair(Of String, String) In Index_Field_Name
                If kvp.Key.StartsWith(strKey) Then intIndexFild += 1
            Next
            ' For a 3-, 4- or 5-column index, the key for the last column is inspected. When the
            ' caller left it Nothing, a strict ">" or "<" is widened to ">=" or "<=". For example,
            ' a three-column index sought with ">" and two keys becomes key1 = a AND key2 >= b, so
            ' rows equal on key2 are included. Other column counts keep the non-Nothing starting
            ' value, so no widening happens.
            Dim objSeekKey As Object = "初期値"
            Select Case intIndexFild
                Case 3 : objSeekKey = objKey3
                Case 4 : objSeekKey = objKey4
                Case 5 : objSeekKey = objKey5
            End Select
            If objSeekKey Is Nothing Then
                Select Case strComparison
                    Case ">" : strComparison = ">="
                    Case "<" : strComparison = "<="
                End Select
            End If
            Dim strOrder As String = get_Seek_Recordset_Order(intRecordset, strComparison, Index_Field_Name, objKey1, objKey2, objKey3, objKey4, objKey5, objKey6, objKey7, objKey8, objKey9, objKey10, objKey11, objKey12, objKey13)
            Dim strWhere As String = get_Seek_Recordset_Where(intRecordset, strComparison, objKey1, objKey2, objKey3, objKey4, objKey5, objKey6, objKey7, objKey8, objKey9, objKey10, objKey11, objKey12, objKey13)

            ' The text is kept in sqlDataReader_CommandText so that Recordset_RecordCount can
            ' rerun exactly this query.
            cmd.CommandText = "SELECT * FROM " & sqlDataReader_Name(intRecordset) & " WITH (NOLOCK) WHERE " & strWhere & strOrder

            sqlDataReader_CommandText(intRecordset) = cmd.CommandText
            sqlDataReader_Command(intRecordset) = cmd
            If Not IsNothing(sqlDataReader(intRecordset)) Then
                If Not sqlDataReader(intRecordset).IsClosed Then
                    sqlDataReader_Command(intRecordset).Cancel()
                    sqlDataReader(intRecordset).Close()
                    sqlDataReader_Command(intRecordset).Dispose()
                End If
            End If
            ' A new reader replaces the slot's reader, so any position held in the old one is
            ' lost.
            sqlDataReader(intRecordset) = cmd.ExecuteReader()
            If bln実行結果検証ログ書き出し Then
                ' The elapsed time runs from dtmStart and covers key conversion, SQL building and
                ' ExecuteReader.
                Dim timeTaken As TimeSpan = Date.Now - dtmStart
                System.IO.File.AppendAllText("SQL Server実行結果ログ.txt", vbCrLf & timeTaken.TotalMilliseconds & vbTab & cmd.CommandText)
            End If
            ' The first row is read at once, so after a seek the reader already sits on the match
            ' and field reads need no extra Read.
            sqlDataReader_EOFBOF(intRecordset) = Not sqlDataReader(intRecordset).Read()

            If sqlDataReader(intRecordset).HasRows Then
            Else
                ' Closing the reader here makes get_Recordset_NoMatch return True, and
                ' Seek_DataReader detects the empty result through IsClosed.
                sqlDataReader(intRecordset).Close()
            End If
        Catch ex As Exception
            _myEventlog.WriteEntry(ex.Message, EventLogEntryType.Warning)
            _myFilelog.Append(ex.Message, EventLogEntryType.Warning)
            _myMessagelog.Show(ex.Message, EventLogEntryType.Warning)
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Positions the slot on rows matching L000, L001, L002 and I000 in two steps. A three-key seek
    ''' decides whether any row exists, then a four-key seek positions the reader. The three keys
    ''' and the outcome are cached, so consecutive calls with the same keys and no rows return False
    ''' at once with EOFBOF set. True means the four-key seek ran; get_Recordset_NoMatch tells
    ''' whether it found a row.
    ''' </summary>
    Public Function Seek_DataReader(intRecordset As Integer,
                                            ByVal strComparison As String,
                                            ByVal int件数チェック位置 As Integer,
                                            ByVal L000 As Integer,
                                            ByVal L001 As Integer,
                                            ByVal L002 As Integer,
                                            ByVal I000 As Integer,
                                            ByVal A001 As String
                                            ) As Boolean
        ' The cached keys are compared as values. objKey1 stays Nothing until the first probe
        ' stores the keys.
        If 前回Seek情報.objKey1 IsNot Nothing AndAlso L000 = 前回Seek情報.objKey1 AndAlso L001 = 前回Seek情報.objKey2 AndAlso L002 = 前回Seek情報.objKey3 Then
            If Not 前回Seek情報.hasRows Then
                sqlDataReader_EOFBOF(intRecordset) = True
                Return False
            End If
        Else
            ' Passing only three keys makes the probe filter on the index's first three columns.
            Seek_Recordset(intRecordset, strComparison, L000, L001, L002)
            前回Seek情報.objKey1 = L000
            前回Seek情報.objKey2 = L001
            前回Seek情報.objKey3 = L002
            ' Seek_Recordset closes the reader when its query returns no rows, so a closed reader
            ' means the probe was empty.
            If sqlDataReader(intRecordset).IsClosed Then
                前回Seek情報.hasRows = False
                sqlDataReader_EOFBOF(intRecordset) = True
                Return False
            End If
            If sqlDataReader(intRecordset).HasRows Then
                前回Seek情報.hasRows = True
            Else
                前回Seek情報.hasRows = False
                sqlDataReader_EOFBOF(intRecordset) = True
                Return False
            End If
        End If
        ' This runs whenever rows are known to exist. A call with a cache hit costs one query, and
        ' a call with new keys costs two.
        Seek_Recordset(intRecordset, strComparison, L000, L001, L002, I000)
        Return True
    End Function
    ''' <summary>
    ''' Scans forward from the reader's current row for a row whose L000, L001, L002, I000 and A001
    ''' all equal the arguments, and returns True leaving the reader on it. Rows passed over are
    ''' consumed, because a forward-only reader cannot go back. A closed, empty or finished reader,
    ''' or a scan that runs out, sets EOFBOF True and returns False.
    ''' </summary>
    Public Function Seek_DataReader2(intRecordset As Integer,
                                     ByVal strComparison As String,
                                     ByVal L000 As Integer,
                                     ByVal L001 As Integer,
                                     ByVal L002 As Integer,
                                     ByVal I000 As Integer,
                                     ByVal A001 As String
                                     ) As Boolean
        Dim blnFound As Boolean
        If Not sqlDataReader(intRecordset).IsClosed Then
            ' EOFBOF False means the seek's Read succeeded, so the reader already points at a row
            ' that can be compared before any further Read.
            If sqlDataReader(intRecordset).HasRows AndAlso Not sqlDataReader_EOFBOF(intRecordset) Then
                ' The row that the Seek read is compared first, then the rows after it.
                Dim reader = sqlDataReader(intRecordset)
                Do
                    ' The = between Object values and arguments is late bound, so integer columns
                    ' compare numerically and the A001 column compares as text.
                    If reader("L000") = L000 AndAlso reader("L001") = L001 AndAlso reader("L002") = L002 AndAlso
                        reader("I000") = I000 AndAlso reader("A001") = A001 Then
                        blnFound = True
                        Return blnFound
                    End If
                Loop While reader.Read()
            Else
            End If
        End If
        ' Reached after an unsuccessful scan or with no usable reader; marks the slot as past its
        ' end.
        sqlDataReader_EOFBOF(intRecordset) = True
        Return blnFound
    End Function
    ''' <summary>
    ''' Searches the DataTable filled by Fill_DataTable in memory. It always matches L000 to L002,
    ''' adds I000 when that is given, and adds A001 only when both I000 and A001 are given. The loop
    ''' does not stop at a match, so _dataRow ends up holding the last matching row: if rows 2 and 5
    ''' match, row 5 is kept. The slot must have been filled first.
    ''' </summary>
    Public Function Seek_DataTable(intRecordset As Integer,
                                   ByVal strComparison As String,
                                   ByVal L000 As Integer,
                                   ByVal L001 As Integer,
                                   ByVal L002 As Integer,
                                   Optional ByVal I000 As Integer? = Nothing,
                                   Optional ByVal A001 As String = Nothing
                                   ) As Boolean
        Dim blnFound As Boolean = False
        Dim dtmStart As Date = Date.Now
        _dataRow(intRecordset) = Nothing
        ' Each call clears _dataRow first, so a search with no match leaves it Nothing and
        ' get_DataSet_NoMatch returns True.
        For Each row In _dataTable(intRecordset).Rows
            If I000 Is Nothing Then
                If row("L000") = L000 AndAlso row("L001") = L001 AndAlso row("L002") = L002 Then
                    _dataRow(intRecordset) = row
                    blnFound = True
                End If
            ElseIf A001 Is Nothing Then
                If row("L000") = L000 AndAlso row("L001") = L001 AndAlso row("L002") = L002 AndAlso row("I000") = I000 Then
                    _dataRow(intRecordset) = row
                    blnFound = True
                End If
            Else
                If row("L000") = L000 AndAlso row("L001") = L001 AndAlso row("L002") = L002 AndAlso row("I000") = I000 AndAlso row("A001") = A001 Then
                    _dataRow(intRecordset) = row
                    blnFound = True
                End If
            End If
        Next
        If bln実行結果検証ログ書き出し Then
            Dim timeTaken As TimeSpan = Date.Now - dtmStart
            ' The log line records the slot's table name, the comparison and how many rows were
            ' scanned.
            System.IO.File.AppendAllText("SQL Server実行結果ログ.txt", vbCrLf & timeTaken.TotalMilliseconds & vbTab & "Seek_DataTable" & vbTab & get_Recordset_Name(intRecordset) & vbTab & strComparison & vbTab & _dataTable(intRecordset).Rows.Count & "件")
        End If
        Return blnFound
    End Function
    ''  仮　現在のindex名から14文字をPKとしキーを見つける
    Private Function createIndexKey(intRecordset As Integer) As String
        ' Builds the first two parts of an index dictionary key: table "T110ABC" with index
        ' "Key00" gives "t110" & vbCr & "key00". Callers append vbCr and a position. A name
        ' shorter than four characters makes Substring throw, and an index name never set makes
        ' ToLower throw.
        Dim strKey As String = sqlDataReader_Name(intRecordset).Substring(0, 4).ToLower
        strKey &= vbCr & sqlDataReader_Index(intRecordset).ToLower()
        Return strKey
    End Function
    ''  インデックスフィールド名回収
    Private Function getIndex_Field_Name(intRecordset As Integer) As Dictionary(Of String, String)
        Dim Index_Field_Name As Dictionary(Of String, String)
        ' Chooses the group dictionary from the name stored for the recordset's connection slot,
        ' using the same mapping as OpenDatabase. Any other name maps to the SYS dictionary.
        Select Case sqlConnection_Name(sqlDataReader_Connection(intRecordset))
            Case "SKLINK0820" : Index_Field_Name = Index_Field_Name_LINK
            Case "SKDATA0820" : Index_Field_Name = Index_Field_Name_DATA
            Case "SKDATB0820" : Index_Field_Name = Index_Field_Name_DATB
            Case "SKDATC0820" : Index_Field_Name = Index_Field_Name_DATC
            Case "SKDATD0820" : Index_Field_Name = Index_Field_Name_DATD
            Case "SKDATE0820" : Index_Field_Name = Index_Field_Name_DATE
            Case Else : Index_Field_Name = Index_Field_Name_SYS
        End Select

        Return Index_Field_Name
    End Function
    ''  Where文作成
    Public Function get_Seek_Recordset_Where(intRecordset As Integer,
                                             ByVal strComparison As String,
                                             ByVal objKey1 As Object,
                                             Optional ByVal objKey2 As Object = Nothing,
                                             Optional ByVal objKey3 As Object = Nothing,
                                             Optional ByVal objKey4 As Object = Nothing,
                                             Optional ByVal objKey5 As Object = Nothing,
                                             Optional ByVal objKey6 As Object = Nothing,
                                             Optional ByVal objKey7 As Object = Nothing,
                                             Optional ByVal objKey8 As Object = Nothing,
                                             Optional ByVal objKey9 As Object = Nothing,
                                             Optional ByVal objKey10 As Object = Nothing,
                                             Optional ByVal objKey11 As Object = Nothing,
                                             Optional ByVal objKey12 As Object = Nothing,
                                             Optional ByVal objKey13 As Object = Nothing
                                             ) As String
        ' Turns the positional keys into a WHERE body over the current index's columns. Keys are
        ' handled from 13 down to 1 and each new clause is prepended, so the text reads in index
        ' order. The first non-Nothing key met gets strComparison; the others get "=" unless their
        ' position equals Recordset_Index_Field. With Index_Field 0, columns L000 and L001, keys 3
        ' and 5 and ">=", the result is " (L000 = 3)  AND  (L001 >= 5)  ".
        Dim strWhere As String = ""
        Dim blnLastKey As Boolean = False
        Dim intLastKey As Integer = sqlDataReader_Index_Field(intRecordset)
        ''  仮　現在のindex名から14文字をPKとしキーを見つける
        Dim strKey As String = createIndexKey(intRecordset)

        ''  インデックスフィールド名回収
        Dim Index_Field_Name As Dictionary(Of String, String) = getIndex_Field_Name(intRecordset)

        If Not objKey13 Is Nothing Then strWhere = Seek_Recordset_Where(strWhere, Index_Field_Name, blnLastKey, intLastKey, strComparison, strKey & vbCr, 13, objKey13)
        If Not objKey12 Is Nothing Then strWhere = Seek_Recordset_Where(strWhere, Index_Field_Name, blnLastKey, intLastKey, strComparison, strKey & vbCr, 12, objKey12)
        If Not objKey11 Is Nothing Then strWhere = Seek_Recordset_Where(strWhere, Index_Field_Name, blnLastKey, intLastKey, strComparison, strKey & vbCr, 11, objKey11)
        If Not objKey10 Is Nothing Then strWhere = Seek_Recordset_Where(strWhere, Index_Field_Name, blnLastKey, intLastKey, strComparison, strKey & vbCr, 10, objKey10)
        If Not objKey9 Is Nothing Then strWhere = Seek_Recordset_Where(strWhere, Index_Field_Name, blnLastKey, intLastKey, strComparison, strKey & vbCr, 9, objKey9)
        If Not objKey8 Is Nothing Then strWhere = Seek_Recordset_Where(strWhere, Index_Field_Name, blnLastKey, intLastKey, strComparison, strKey & vbCr, 8, objKey8)
        If Not objKey7 Is Nothing Then strWhere = Seek_Recordset_Where(strWhere, Index_Field_Name, blnLastKey, intLastKey, strComparison, strKey & vbCr, 7, objKey7)
        If Not objKey6 Is Nothing Then strWhere = Seek_Recordset_Where(strWhere, Index_Field_Name, blnLastKey, intLastKey, strComparison, strKey & vbCr, 6, objKey6)
        If Not objKey5 Is Nothing Then strWhere = Seek_Recordset_Where(strWhere, Index_Field_Name, blnLastKey, intLastKey, strComparison, strKey & vbCr, 5, objKey5)
        If Not objKey4 Is Nothing Then strWhere = Seek_Recordset_Where(strWhere, Index_Field_Name, blnLastKey, intLastKey, strComparison, strKey & vbCr, 4, objKey4)
        If Not objKey3 Is Nothing Then strWhere = Seek_Recordset_Where(strWhere, Index_Field_Name, blnLastKey, intLastKey, strComparison, strKey & vbCr, 3, objKey3)
        If Not objKey2 Is Nothing Then strWhere = Seek_Recordset_Where(strWhere, Index_Field_Name, blnLastKey, intLastKey, strComparison, strKey & vbCr, 2, objKey2)
        If Not objKey1 Is Nothing Then strWhere = Seek_Recordset_Where(strWhere, Index_Field_Name, blnLastKey, intLastKey, strComparison, strKey & vbCr, 1, objKey1)

        Return strWhere
    End Function
    ''' <summary>
    ''' Turns True into -1 and False into 0, the values CInt gives for Booleans in VB. Any other
    ''' type, including Nothing, is left unchanged. ByRef makes the change visible in the caller's
    ''' variable.
    ''' </summary>
    Public Sub booleanToInteger(ByRef objKey As Object)
        If TypeOf objKey Is Boolean Then
            If CType(objKey, Boolean) Then
                objKey = -1
            Else
                objKey = 0
            End If
        End If
    End Sub
    ''  OrderBy文作成
    Public Function get_Seek_Recordset_Order(intRecordset As Integer,
                                          ByVal strComparison As String,
                                          ByVal Index_Field_Name As Dictionary(Of String, String),
                                          ByVal objKey1 As Object,
                                          Optional ByVal objKey2 As Object = Nothing,
                                          Optional ByVal objKey3 As Object = Nothing,
                                          Optional ByVal objKey4 As Object = Nothing,
                                          Optional ByVal objKey5 As Object = Nothing,
                                          Optional ByVal objKey6 As Object = Nothing,
                                          Optional ByVal objKey7 As Object = Nothing,
                                          Optional ByVal objKey8 As Object = Nothing,
                                          Optional ByVal objKey9 As Object = Nothing,
                                          Optional ByVal objKey10 As Object = Nothing,
                                          Optional ByVal objKey11 As Object = Nothing,
                                          Optional ByVal objKey12 As Object = Nothing,
                                          Optional ByVal objKey13 As Object = Nothing
                                          ) As String
        ' Builds " ORDER BY" over the current index's columns from position 1 up to the first
        ' missing position. Order is descending for "<" and "<=", ascending for ">", ">=" and "=",
        ' and the result is empty for any other comparison. A column whose key at positions 2 to 5
        ' is a String() or Integer() moves to the front. Columns L000, L001, L002 with objKey2 an
        ' Integer() and ">=" give " ORDER BY L001,L000, L002".
        Dim strOrder As String = ""
        ''  仮　現在のindex名から14文字をPKとしキーを見つける
        Dim strKey As String = createIndexKey(intRecordset)
        Dim intKey As Integer = 1
        Select Case strComparison
            ' Descending order makes the first row read the nearest one below the key, matching a
            ' backward seek.
            Case "<", "<="
                If Index_Field_Name.ContainsKey(strKey & vbCr & intKey.ToString()) Then
                    strOrder = Index_Field_Name(strKey & vbCr & intKey.ToString()) & " DESC"
                    intKey += 1
                    Do While Index_Field_Name.ContainsKey(strKey & vbCr & intKey.ToString())
                        Dim objKey As Object
                        Select Case intKey
                            Case 1
                                objKey = objKey1
                            Case 2
                                objKey = objKey2
                            Case 3
                                objKey = objKey3
                            Case 4
                                objKey = objKey4
                            Case 5
                                objKey = objKey5
                        End Select
                        ' Or evaluates both TypeOf tests. Neither throws on Nothing, which simply
                        ' counts as not an array.
                        If TypeOf (objKey) Is String() Or TypeOf (objKey) Is Integer() Then
                            strOrder = Index_Field_Name(strKey & vbCr & intKey.ToString()) & " DESC," & strOrder
                        Else
                            strOrder = strOrder & ", " & Index_Field_Name(strKey & vbCr & intKey.ToString()) & " DESC"
                        End If
                        intKey += 1
                    Loop
                End If
                strOrder = " ORDER BY " & strOrder
            Case ">", ">=", "="
                If Index_Field_Name.ContainsKey(strKey & vbCr & intKey.ToString()) Then
                    strOrder = Index_Field_Name(strKey & vbCr & intKey.ToString())
                    intKey += 1
                    Do While Index_Field_Name.ContainsKey(strKey & vbCr & intKey.ToString())
                        Dim objKey As Object
                        Select Case intKey
                            Case 1
                                objKey = objKey1
                            Case 2
                                objKey = objKey2
                            Case 3
                                objKey = objKey3
                            Case 4
                                objKey = objKey4
                            Case 5
                                objKey = objKey5
                        End Select
                        If TypeOf (objKey) Is String() Or TypeOf (objKey) Is Integer() Then
                            strOrder = Index_Field_Name(strKey & vbCr & intKey.ToString()) & "," & strOrder
                        Else
                            strOrder = strOrder & ", " & Index_Field_Name(strKey & vbCr & intKey.ToString())
                        End If

                        intKey += 1
                    Loop
                End If
                strOrder = " ORDER BY " & strOrder
            Case Else
        End Select
        Return strOrder
    End Function

    Public Function dataReader_Row_照合(intRecordset As Integer,
                                        dataReader_Row As Object,
                                        ByVal strComparison As String,
                                        ByVal objKey1 As Object,
                                        Optional ByVal objKey2 As Object = Nothing,
                                        Optional ByVal objKey3 As Object = Nothing,
                                        Optional ByVal objKey4 As Object = Nothing,
                                        Optional ByVal objKey5 As Object = Nothing,
                                        Optional ByVal objKey6 As Object = Nothing,
                                        Optional ByVal objKey7 As Object = Nothing,
                                        Optional ByVal objKey8 As Object = Nothing,
                                        Optional ByVal objKey9 As Object = Nothing,
                                        Optional ByVal objKey10 As Object = Nothing,
                                        Optional ByVal objKey11 As Object = Nothing,
                                        Optional ByVal objKey12 As Object = Nothing,
                                        Optional ByVal objKey13 As Object = Nothing
                                     ) As Boolean
        ' Checks a row against keys 1 to 5 through the current index's columns. Any given key that
        ' differs returns False. A full match returns True only when the last given key's position
        ' equals Recordset_Index_Field. With Index_Field 2, matching keys 1 and 2 give True, while
        ' a matching key 1 alone gives 1 ≠ 2 and False. A given key with no index column throws
        ' KeyNotFoundException.
        Dim intLastKey As Integer = sqlDataReader_Index_Field(intRecordset)
        ''  仮　現在のindex名から14文字をPKとしキーを見つける
        Dim strKey As String = createIndexKey(intRecordset)

        ''  インデックスフィールド名回収
        Dim Index_Field_Name As Dictionary(Of String, String) = getIndex_Field_Name(intRecordset)
        Dim blnLastKey As Boolean = False
        Dim intKey As Integer = 0
        If Not objKey1 Is Nothing Then
            ' dataReader_Row is late bound, so anything indexable by column name works here, such
            ' as a SqlDataReader or a DataRow.
            If dataReader_Row(Index_Field_Name(strKey & vbCr & 1)) = objKey1 Then
                intKey = 1
            Else
                Return False
            End If
        End If
        If Not objKey2 Is Nothing Then
            If dataReader_Row(Index_Field_Name(strKey & vbCr & 2)) = objKey2 Then
                intKey = 2
            Else
                Return False
            End If
        End If
        If Not objKey3 Is Nothing Then
            If dataReader_Row(Index_Field_Name(strKey & vbCr & 3)) = objKey3 Then
                intKey = 3
            Else
                Return False
            End If
        End If
        If Not objKey4 Is Nothing Then
            If dataReader_Row(Index_Field_Name(strKey & vbCr & 4)) = objKey4 Then
                intKey = 4
            Else
                Return False
            End If
        End If
        If Not objKey5 Is Nothing Then
            If dataReader_Row(Index_Field_Name(strKey & vbCr & 5)) = objKey5 Then
                intKey = 5
            Else
                Return False
            End If
        End If

        If intLastKey = intKey Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Prepends the clause for one key position to strWhere. blnLastKey is ByRef and shared across
    ''' one get_Seek_Recordset_Where, so only the first key that has an index column gets
    ''' strComparison. Later keys get "=" unless intKey equals intLastKey. A position with no index
    ''' column adds nothing.
    ''' </summary>
    Private Function Seek_Recordset_Where(strWhere As String, Index_Field_Name As Dictionary(Of String, String), ByRef blnLastKey As Boolean, intLastKey As Integer, strComparison As String, strKey As String, intKey As Integer, objKey As Object) As String
        Try
            Dim strconjunction As String = "="
            If Index_Field_Name.ContainsKey(strKey & intKey.ToString()) Then
                If Not blnLastKey Then
                    If intLastKey > 0 Then
                        blnLastKey = True
                        strconjunction = strComparison
                    Else
                        blnLastKey = True
                        strconjunction = strComparison
                    End If
                Else
                    If intLastKey > 0 And intLastKey = intKey Then
                        strconjunction = strComparison
                    Else
                    End If
                End If
                If Not String.IsNullOrEmpty(strWhere) Then strWhere = " AND " & strWhere
                Dim ORWHERE As String = " ("
                ' Array keys always use "=". For example, {"A","B"} on column A001 gives " (A001 =
                ' 'A' OR A001 = 'B') ".
                If TypeOf (objKey) Is String() Then
                    Dim objKeyArr As String() = objKey
                    For iz As Integer = 0 To objKeyArr.Length - 1
                        If iz > 0 Then ORWHERE &= " OR "
                        ORWHERE &= columnName_Value_Where文(Index_Field_Name, strKey, intKey, objKeyArr(iz), "=")
                    Next
                ElseIf TypeOf (objKey) Is Integer() Then
                    Dim objKeyArr As Integer() = objKey
                    For iz As Integer = 0 To objKeyArr.Length - 1
                        If iz > 0 Then ORWHERE &= " OR "
                        ORWHERE &= columnName_Value_Where文(Index_Field_Name, strKey, intKey, objKeyArr(iz), "=")
                    Next
                Else
                    ORWHERE &= columnName_Value_Where文(Index_Field_Name, strKey, intKey, objKey, strconjunction)
                End If
                ORWHERE &= ") "
                strWhere = ORWHERE & " " & strWhere
            End If
            Return strWhere
        Catch ex As Exception
            _myEventlog.WriteEntry(ex.Message, EventLogEntryType.Warning)
            _myFilelog.Append(ex.Message, EventLogEntryType.Warning)
            _myMessagelog.Show(ex.Message, EventLogEntryType.Warning)
            Throw
        End Try
    End Function
    ''' <summary>
    ''' The column's first letter picks the literal form. For a, e and m the text is quoted with '
    ''' doubled, for d a date is formatted, and anything else goes through ToSqlLiteral. objKey is a
    ''' String parameter, so numbers arrive as text, and dates are parsed back by CDate with the
    ''' current culture.
    ''' </summary>
    Private Function columnName_Value_Where文(Index_Field_Name As Dictionary(Of String, String), strKey As String, intKey As Integer, objKey As String, ByVal strConjunction As String) As String

        Dim Where文 As String = ""
        Select Case Index_Field_Name(strKey & intKey.ToString()).Substring(0, 1).ToLower
            Case "a", "e", "m"   ''   文字列
                Return Index_Field_Name(strKey & intKey.ToString()) & " " & strConjunction & " '" & Replace(objKey.ToString, "'", "''") & "'"
            Case "d"   ''   日付
                ' SQL Server reads the "yyyy-MM-ddTHH:mm:ss" form the same way under any language
                ' or DATEFORMAT setting, and InvariantCulture keeps the separators fixed.
                Return Index_Field_Name(strKey & intKey.ToString()) & " " & strConjunction & " '" & CDate(objKey).ToString("yyyy-MM-ddTHH:mm:ss", Globalization.CultureInfo.InvariantCulture) & "'"
            Case Else    ''   その他（選択科目はこれにあたる）
                Return Index_Field_Name(strKey & intKey.ToString()) & " " & strConjunction & " " & ToSqlLiteral(objKey)
        End Select
    End Function
    ''' <summary>
    ''' Text that parses as a decimal number in the invariant culture is emitted bare; anything else
    ''' is quoted with ' doubled. "12.5" gives 12.5, "-1" gives -1 and "O'Neil" gives 'O''Neil'.
    ''' "1,000" gives '1,000', because NumberStyles.Float allows no thousands separator. Nothing
    ''' gives ''.
    ''' </summary>
    Private Function ToSqlLiteral(objValue As Object) As String
        Dim s As String = If(objValue Is Nothing, "", objValue.ToString)
        Dim d As Decimal
        If Decimal.TryParse(s, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, d) Then Return s
        Return "'" & s.Replace("'", "''") & "'"
    End Function

    '*****************************************************************************************
    '   ストアド プロシージャー名
    '*****************************************************************************************
    Public Overloads Sub Stored_Procedure(intRecordset As Integer,
                                          ByVal strComparison As String,
                                          ByVal objKey1 As Object,
                                          Optional ByVal objKey2 As Object = Nothing,
                                          Optional ByVal objKey3 As Object = Nothing,
                                          Optional ByVal objKey4 As Object = Nothing,
                                          Optional ByVal objKey5 As Object = Nothing,
                                          Optional ByVal objKey6 As Object = Nothing,
                                          Optional ByVal objKey7 As Object = Nothing,
                                          Optional ByVal objKey8 As Object = Nothing,
                                          Optional ByVal objKey9 As Object = Nothing,
                                          Optional ByVal objKey10 As Object = Nothing,
                                          Optional ByVal objKey11 As Object = Nothing,
                                          Optional ByVal objKey12 As Object = Nothing,
                                          Optional ByVal objKey13 As Object = Nothing)
        ' Runs the stored procedure named by strComparison. Each non-Nothing key is passed as a
        ' parameter named "@" plus the index column at that position, and keys without an index
        ' column are dropped. The reader is left on the first row with EOFBOF set, as after a
        ' seek.
        Try
            Dim cmd As SqlCommand = sqlConnection(sqlDataReader_Connection(intRecordset)).CreateCommand
            Dim strKey As String = sqlDataReader_Name(intRecordset).Substring(0, 4).ToLower
            strKey &= vbCr & sqlDataReader_Index(intRecordset).ToLower()
            ''  インデックスフィールド名回収
            Dim Index_Field_Name As Dictionary(Of String, String)
            Select Case sqlConnection_Name(sqlDataReader_Connection(intRecordset))
                Case "SKLINK0820" : Index_Field_Name = Index_Field_Name_LINK
                Case "SKDATA0820" : Index_Field_Name = Index_Field_Name_DATA
                Case "SKDATB0820" : Index_Field_Name = Index_Field_Name_DATB
                Case "SKDATC0820" : Index_Field_Name = Index_Field_Name_DATC
                Case "SKDATD0820" : Index_Field_Name = Index_Field_Name_DATD
                Case "SKDATE0820" : Index_Field_Name = Index_Field_Name_DATE
                Case Else : Index_Field_Name = Index_Field_Name_SYS
            End Select

            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = strComparison
            ' Stored-procedure parameters are matched by name, so adding them from 13 down to 1
            ' does not change which value each procedure parameter receives.
            If Not objKey13 Is Nothing Then Stored_Procedure_Parameter(cmd, Index_Field_Name, strKey & vbCr, 13, objKey13)
            If Not objKey12 Is Nothing Then Stored_Procedure_Parameter(cmd, Index_Field_Name, strKey & vbCr, 12, objKey12)
            If Not objKey11 Is Nothing Then Stored_Procedure_Parameter(cmd, Index_Field_Name, strKey & vbCr, 11, objKey11)
            If Not objKey10 Is Nothing Then Stored_Procedure_Parameter(cmd, Index_Field_Name, strKey & vbCr, 10, objKey10)
            If Not objKey9 Is Nothing Then Stored_Procedure_Parameter(cmd, Index_Field_Name, strKey & vbCr, 9, objKey9)
            If Not objKey8 Is Nothing Then Stored_Procedure_Parameter(cmd, Index_Field_Name, strKey & vbCr, 8, objKey8)
            If Not objKey7 Is Nothing Then Stored_Procedure_Parameter(cmd, Index_Field_Name, strKey & vbCr, 7, objKey7)
            If Not objKey6 Is Nothing Then Stored_Procedure_Parameter(cmd, Index_Field_Name, strKey & vbCr, 6, objKey6)
            If Not objKey5 Is Nothing Then Stored_Procedure_Parameter(cmd, Index_Field_Name, strKey & vbCr, 5, objKey5)
            If Not objKey4 Is Nothing Then Stored_Procedure_Parameter(cmd, Index_Field_Name, strKey & vbCr, 4, objKey4)
            If Not objKey3 Is Nothing Then Stored_Procedure_Parameter(cmd, Index_Field_Name, strKey & vbCr, 3, objKey3)
            If Not objKey2 Is Nothing Then Stored_Procedure_Parameter(cmd, Index_Field_Name, strKey & vbCr, 2, objKey2)
            If Not objKey1 Is Nothing Then Stored_Procedure_Parameter(cmd, Index_Field_Name, strKey & vbCr, 1, objKey1)

            sqlDataReader_CommandText(intRecordset) = cmd.CommandText
            If Not IsNothing(sqlDataReader(intRecordset)) Then
                If Not sqlDataReader(intRecordset).IsClosed Then sqlDataReader(intRecordset).Close()
            End If
            sqlDataReader(intRecordset) = cmd.ExecuteReader()
            cmd.Dispose()
            sqlDataReader_EOFBOF(intRecordset) = Not sqlDataReader(intRecordset).Read()
        Catch ex As Exception
            _myEventlog.WriteEntry(ex.Message, EventLogEntryType.Warning)
            _myFilelog.Append(ex.Message, EventLogEntryType.Warning)
            _myMessagelog.Show(ex.Message, EventLogEntryType.Warning)
            Throw
        End Try
    End Sub
    Private Sub Stored_Procedure_Parameter(ByRef sqlCommand As SqlCommand, Index_Field_Name As Dictionary(Of String, String), strKey As String, intKey As Integer, objKey As Object)
        ' The parameter type comes from the column's first letter: a, e, m and unlisted letters
        ' give Char, d gives DateTime, and l gives Int. The value is assigned as given, and
        ' SqlClient converts it.
        Try
            Dim strconjunction As String = "="
            If Index_Field_Name.ContainsKey(strKey & intKey.ToString()) Then
                Select Case Index_Field_Name(strKey & intKey.ToString()).Substring(0, 1).ToLower
                    Case "a", "e", "m"   ''   文字列
                        sqlCommand.Parameters.Add("@" & Index_Field_Name(strKey & intKey.ToString()), SqlDbType.Char)
                    Case "d"   ''   日付
                        sqlCommand.Parameters.Add("@" & Index_Field_Name(strKey & intKey.ToString()), SqlDbType.DateTime)
                    Case "l"   ''   long
                        sqlCommand.Parameters.Add("@" & Index_Field_Name(strKey & intKey.ToString()), SqlDbType.Int)
                    Case Else   ''  その他（選択科目はこれにあたる）
                        sqlCommand.Parameters.Add("@" & Index_Field_Name(strKey & intKey.ToString()), SqlDbType.Char)
                End Select
                sqlCommand.Parameters("@" & Index_Field_Name(strKey & intKey.ToString())).Value = objKey
            End If
        Catch ex As Exception
            _myEventlog.WriteEntry(ex.Message, EventLogEntryType.Warning)
            _myFilelog.Append(ex.Message, EventLogEntryType.Warning)
            _myMessagelog.Show(ex.Message, EventLogEntryType.Warning)
            Throw
        End Try
    End Sub

    '*****************************************************************************************
    '   テーブル　名前
    '*****************************************************************************************
    Public ReadOnly Property get_Recordset_Name(intRecordset As Integer) As String
        Get
            Try
                Return sqlDataReader_Name(intRecordset)
            Catch ex As Exception
                _myEventlog.WriteEntry(ex.Message, EventLogEntryType.Warning)
                _myFilelog.Append(ex.Message, EventLogEntryType.Warning)
                _myMessagelog.Show(ex.Message, EventLogEntryType.Warning)
                Throw
            End Try
        End Get
    End Property
    '*****************************************************************************************
    '   テーブル　該当なし
    '*****************************************************************************************
    Public ReadOnly Property get_DataSet_NoMatch(intRecordset As Integer) As Boolean
        Get
            ' True when the last Seek_DataTable on the slot matched nothing, and also before any
            ' Seek_DataTable has run on it.
            If _dataRow(intRecordset) Is Nothing Then Return True
            Return False
        End Get
    End Property
    Public ReadOnly Property get_Recordset_NoMatch(intRecordset As Integer) As Boolean
        Get
            Try
                ' A closed reader counts as no match; this covers a seek that found nothing and a
                ' slot closed by Close_Recordset. Otherwise HasRows decides. HasRows stays True
                ' once the query returned rows, even after MoveNext passes the last row, so use
                ' Recordset_EOF to detect the end.
                With sqlDataReader(intRecordset)
                    Return If(.IsClosed = True, True, Not .HasRows)
                End With
            Catch ex As Exception
                _myEventlog.WriteEntry(ex.Message, EventLogEntryType.Warning)
                _myFilelog.Append(ex.Message, EventLogEntryType.Warning)
                _myMessagelog.Show(ex.Message, EventLogEntryType.Warning)
                Throw
            End Try
        End Get
    End Property
    '*****************************************************************************************
    '   値の取得（データセット）
    '*****************************************************************************************
    Public Function DataSet_Field_GetValue(intRecordset As Integer, strField As String) As Object
        ' Returns Nothing when no row was matched instead of throwing. Otherwise returns the
        ' column value, which is DBNull.Value for a SQL NULL.
        If _dataRow(intRecordset) Is Nothing Then Return Nothing
        Return _dataRow(intRecordset)(strField)
    End Function
    '*****************************************************************************************
    '   値の取得（テーブル）
    '*****************************************************************************************
    Public Function Recordset_Field_GetValue(intRecordset As Integer, strField As String) As Object
        ' In AddNew mode, returns the pending value or a default chosen by the column's first
        ' letter: "" for a, e and m, today's date for d, 0 otherwise. In Edit mode, returns the
        ' pending value or the current row's value. Otherwise reads the current row, or, when
        ' intRecordSetクエリ is above zero, that slot's column table + "_" + field. Table "T110" and
        ' field "L000" read "T110_L000".
        Try
            Select Case sqlDataReader_UPDATE(intRecordset)
                Case "AddNew"
                    If Field_SetValue.ContainsKey(intRecordset.ToString & vbCr & strField) Then Return Field_SetValue(intRecordset.ToString & vbCr & strField)
                    Select Case strField.Substring(0, 1).ToLower
                        Case "a", "e", "m" : Return "" '   文字列
                        Case "d" : Return Today() '   日付
                        Case Else : Return 0    '  その他（選択科目はこれにあたる）
                    End Select
                Case "Edit"
                    If Field_SetValue.ContainsKey(intRecordset.ToString & vbCr & strField) Then Return Field_SetValue(intRecordset.ToString & vbCr & strField)
                    Return sqlDataReader(intRecordset).Item(strField)
                Case Else
                    If intRecordSetクエリ > 0 Then
                        strField = Me.get_Recordset_Name(intRecordset) & "_" & strField
                        Return sqlDataReader(intRecordSetクエリ).Item(strField)
                    Else
                        Return sqlDataReader(intRecordset).Item(strField)
                    End If
            End Select
        Catch ex As Exception
            _myEventlog.WriteEntry(ex.Message, EventLogEntryType.Warning)
            _myFilelog.Append(ex.Message, EventLogEntryType.Warning)
            _myMessagelog.Show(ex.Message, EventLogEntryType.Warning)
            Throw
        End Try
    End Function
    '*****************************************************************************************
    ' PKeyKey値の設定
    '*****************************************************************************************
    Public Function Recordset_Field_SetValue(intRecordset As Integer, strField As String, ByRef objValue As Object) As Boolean
        ' Stores or replaces the pending value for the slot and column; nothing reaches the
        ' database until Update_Recordset. A Nothing value is kept but left out when
        ' Update_Recordset builds its SQL. The method returns True or rethrows.
        Try
            '''   値の設定
            If Field_SetValue.ContainsKey(intRecordset.ToString & vbCr & strField) Then
                Field_SetValue(intRecordset.ToString & vbCr & strField) = objValue
            Else
                '''   値の設定の追加
                Field_SetValue.Add(intRecordset.ToString & vbCr & strField, objValue)
            End If
            Return True
        Catch ex As Exception
            _myEventlog.WriteEntry(ex.Message, EventLogEntryType.Warning)
            _myFilelog.Append(ex.Message, EventLogEntryType.Warning)
            _myMessagelog.Show(ex.Message, EventLogEntryType.Warning)
            Throw
        End Try
    End Function
    '*****************************************************************************************
    '       ワークスペース
    '*****************************************************************************************
    Public Property SystemDB() As String
        Set(Value As String)
            daoSystemDB = Value
        End Set
        Get
            SystemDB = daoSystemDB
        End Get
    End Property
    Public Sub MoveFirst_Recordset(intRecordset As Integer)
        ' Queries the whole table again, ordered ascending by every column of the current index,
        ' and leaves the reader on the first row. EOFBOF is True when the table is empty. Each
        ' call runs a new query rather than rewinding the existing reader.
        Try
            Dim cmd As SqlCommand = sqlConnection(sqlDataReader_Connection(intRecordset)).CreateCommand
            Dim strKey As String = sqlDataReader_Name(intRecordset).Substring(0, 4).ToLower
            If strKey.Length > 4 Then
                cmd.CommandText = strKey
            Else
                strKey &= vbCr & sqlDataReader_Index(intRecordset).ToLower()
                Dim strOrder As String = ""
                Dim intKey As Integer = 1
                Dim Index_Field_Name As Dictionary(Of String, String)
                Select Case sqlConnection_Name(sqlDataReader_Connection(intRecordset))
                    Case "SKLINK0820" : Index_Field_Name = Index_Field_Name_LINK
                    Case "SKDATA0820" : Index_Field_Name = Index_Field_Name_DATA
                    Case "SKDATB0820" : Index_Field_Name = Index_Field_Name_DATB
                    Case "SKDATC0820" : Index_Field_Name = Index_Field_Name_DATC
                    Case "SKDATD0820" : Index_Field_Name = Index_Field_Name_DATD
                    Case "SKDATE0820" : Index_Field_Name = Index_Field_Name_DATE
                    Case Else : Index_Field_Name = Index_Field_Name_SYS
                End Select
                ''  仮　現在のindex名から14文字をPKとしキーを見つける
                If Index_Field_Name.ContainsKey(strKey & vbCr & intKey.ToString()) Then
                    strOrder = Index_Field_Name(strKey & vbCr & intKey.ToString())
                    intKey += 1
                    ' Positions continue from 1 until the first missing one, so entries for 1, 2
                    ' and 3 give "L000, L001, L002".
                    Do While Index_Field_Name.ContainsKey(strKey & vbCr & intKey.ToString())
                        strOrder = strOrder & ", " & Index_Field_Name(strKey & vbCr & intKey.ToString())
                        intKey += 1
                    Loop
                End If
                cmd.CommandText = "SELECT * FROM " & sqlDataReader_Name(intRecordset) & " WITH (NOLOCK) ORDER BY " & strOrder
            End If
            sqlDataReader_CommandText(intRecordset) = cmd.CommandText
            If Not IsNothing(sqlDataReader(intRecordset)) Then
                If Not sqlDataReader(intRecordset).IsClosed Then sqlDataReader(intRecordset).Close()
            End If
            ' Replacing the reader discards any seek position the slot had.
            sqlDataReader(intRecordset) = cmd.ExecuteReader()
            cmd.Dispose()
            sqlDataReader_EOFBOF(intRecordset) = Not sqlDataReader(intRecordset).Read()
        Catch ex As Exception
            _myEventlog.WriteEntry(ex.Message, EventLogEntryType.Warning)
            _myFilelog.Append(ex.Message, EventLogEntryType.Warning)
            _myMessagelog.Show(ex.Message, EventLogEntryType.Warning)
            Throw
        End Try
    End Sub
    Public Sub MoveLast_Recordset(intRecordset As Integer)
        ' Builds the same query with every index column DESC. The first row read is then the
        ' table's last in index order, and moving forward afterwards walks backwards through the
        ' index.
        Try

            Dim cmd As SqlCommand = sqlConnection(sqlDataReader_Connection(intRecordset)).CreateCommand
            Dim strKey As String = sqlDataReader_Name(intRecordset).Substring(0, 4).ToLower
            If strKey.Length > 4 Then
                cmd.CommandText = strKey
            Else
                strKey &= vbCr & sqlDataReader_Index(intRecordset).ToLower()
                Dim strOrder As String = ""
                Dim intKey As Integer = 1
                Dim Index_Field_Name As Dictionary(Of String, String)
                Select Case sqlConnection_Name(sqlDataReader_Connection(intRecordset))
                    Case "SKLINK0820" : Index_Field_Name = Index_Field_Name_LINK
                    Case "SKDATA0820" : Index_Field_Name = Index_Field_Name_DATA
                    Case "SKDATB0820" : Index_Field_Name = Index_Field_Name_DATB
                    Case "SKDATC0820" : Index_Field_Name = Index_Field_Name_DATC
                    Case "SKDATD0820" : Index_Field_Name = Index_Field_Name_DATD
                    Case "SKDATE0820" : Index_Field_Name = Index_Field_Name_DATE
                    Case Else : Index_Field_Name = Index_Field_Name_SYS
                End Select
                ''  仮　現在のindex名から14文字をPKとしキーを見つける
                If Index_Field_Name.ContainsKey(strKey & vbCr & intKey.ToString()) Then
                    strOrder = Index_Field_Name(strKey & vbCr & intKey.ToString()) & " DESC"
                    intKey += 1
                    Do While Index_Field_Name.ContainsKey(strKey & vbCr & intKey.ToString())
                        strOrder = strOrder & ", " & Index_Field_Name(strKey & vbCr & intKey.ToString()) & " DESC"
                        intKey += 1
                    Loop
                End If
                cmd.CommandText = "SELECT * FROM " & sqlDataReader_Name(intRecordset) & " WITH (NOLOCK) ORDER BY " & strOrder
            End If
            sqlDataReader_CommandText(intRecordset) = cmd.CommandText
            If Not IsNothing(sqlDataReader(intRecordset)) Then
                If Not sqlDataReader(intRecordset).IsClosed Then sqlDataReader(intRecordset).Close()
            End If
            sqlDataReader(intRecordset) = cmd.ExecuteReader()
            cmd.Dispose()
            sqlDataReader_EOFBOF(intRecordset) = Not sqlDataReader(intRecordset).Read()
        Catch ex As Exception
            _myEventlog.WriteEntry(ex.Message, EventLogEntryType.Warning)
            _myFilelog.Append(ex.Message, EventLogEntryType.Warning)
            _myMessagelog.Show(ex.Message, EventLogEntryType.Warning)
            Throw
        End Try
    End Sub
    '******************************************************************************
    '   Recordset   MoveNext　次のレコードに
    '******************************************************************************
    Public Sub MoveNext_Recordset(intRecordset As Integer)
        ' Advances one row and sets EOFBOF when no row remains. On a closed reader, Read throws
        ' InvalidOperationException, which is logged and rethrown.
        Try
            sqlDataReader_EOFBOF(intRecordset) = Not sqlDataReader(intRecordset).Read()
        Catch ex As Exception
            _myEventlog.WriteEntry(ex.Message, EventLogEntryType.Warning)
            _myFilelog.Append(ex.Message, EventLogEntryType.Warning)
            _myMessagelog.Show(ex.Message, EventLogEntryType.Warning)
            Throw
        End Try
    End Sub
    '******************************************************************************
    '   Recordset   MovePrevious
    '******************************************************************************
    Public Sub MovePrevious_Recordset(intRecordset As Integer)
        Try
            sqlDataReader_EOFBOF(intRecordset) = Not sqlDataReader(intRecordset).Read()
        Catch ex As Exception
            _myEventlog.WriteEntry(ex.Message, EventLogEntryType.Warning)
            _myFilelog.Append(ex.Message, EventLogEntryType.Warning)
            _myMessagelog.Show(ex.Message, EventLogEntryType.Warning)
            Throw
        End Try
    End Sub

    Public ReadOnly Property Recordset_EOF(intRecordset As Integer) As Boolean
        Get
            ' Returns the flag set by the last Read on the slot, whether from a seek, a move or
            ' Stored_Procedure.
            Try
                Return sqlDataReader_EOFBOF(intRecordset)
            Catch ex As Exception
                _myEventlog.WriteEntry(ex.Message, EventLogEntryType.Warning)
                _myFilelog.Append(ex.Message, EventLogEntryType.Warning)
                _myMessagelog.Show(ex.Message, EventLogEntryType.Warning)
                Throw
            End Try
        End Get
    End Property
    Public ReadOnly Property Recordset_BOF(intRecordset As Integer) As Boolean
        Get
            Try
                Return sqlDataReader_EOFBOF(intRecordset)
            Catch ex As Exception
                _myEventlog.WriteEntry(ex.Message, EventLogEntryType.Warning)
                _myFilelog.Append(ex.Message, EventLogEntryType.Warning)
                _myMessagelog.Show(ex.Message, EventLogEntryType.Warning)
                Throw
            End Try
        End Get
    End Property
    Public ReadOnly Property Recordset_RecordCount(intRecordset As Integer) As Integer
        Get
            ' Runs the slot's stored command text again on a separate reader and counts the rows
            ' one by one. The cost grows with the result size, and the slot's own reader position
            ' is untouched. For a slot only opened with OpenRecordset the text is SELECT * FROM
            ' the table, which gives the table's row count.
            Try
                Dim cmd As SqlCommand = sqlConnection(sqlDataReader_Connection(intRecordset)).CreateCommand
                cmd.CommandText = sqlDataReader_CommandText(intRecordset)
                ' A second reader can be open on the connection beside the slot's own only because
                ' OpenDatabase enabled MARS.
                Dim Recordset As SqlDataReader = cmd.ExecuteReader()
                cmd.Dispose()
                Dim intCount As Integer

                While Recordset.Read()
                    intCount += 1
                End While
                Recordset.Close()
                Return intCount
            Catch ex As Exception
                _myEventlog.WriteEntry(ex.Message, EventLogEntryType.Warning)
                _myFilelog.Append(ex.Message, EventLogEntryType.Warning)
                _myMessagelog.Show(ex.Message, EventLogEntryType.Warning)
                Throw
            End Try
        End Get
    End Property
    Public ReadOnly Property Database_Catalog(intDatabase As Integer) As String
        Get
            ' Catalog derived from the file name at open time; blank after Close_Database.
            Try
                Return sqlConnection_Catalog(intDatabase)
            Catch ex As Exception
                _myEventlog.WriteEntry(ex.Message, EventLogEntryType.Warning)
                _myFilelog.Append(ex.Message, EventLogEntryType.Warning)
                _myMessagelog.Show(ex.Message, EventLogEntryType.Warning)
                Throw
            End Try
        End Get
    End Property
    Public ReadOnly Property Database_Name(intDatabase As Integer) As String
        Get
            ' Returns the full strDatabase argument given to OpenDatabase, not the catalog.
            Try
                Return sqlConnection_Source(intDatabase)
            Catch ex As Exception
                _myEventlog.WriteEntry(ex.Message, EventLogEntryType.Warning)
                _myFilelog.Append(ex.Message, EventLogEntryType.Warning)
                _myMessagelog.Show(ex.Message, EventLogEntryType.Warning)
                Throw
            End Try
        End Get
    End Property
    ' テーブル定義
    Private Function GetSchema_IndexColumns(intDatabase As Integer)
        Try

            Dim List As New List(Of Models.dbTableDef)
            If sqlConnection.Count > intDatabase Then
                Dim cmd As SqlCommand = sqlConnection(intDatabase).CreateCommand
                cmd.CommandText = " SELECT     i.name AS index_name     ,o.name AS table_name     ,col.name AS column_name " +
               "FROM     sysindexkeys ik     ,sysobjects o     ,syscolumns col     ,sysindexes i " +
               "WHERE         ik.id = o.id     AND ik.id = col.id     AND ik.colid = col.colid     AND ik.id = i.id     " +
               "AND ik.indid = i.indid     AND o.xtype = 'U' " +
               "ORDER BY     i.name     ,ik.id     ,ik.indid     ,ik.keyno"
                Dim reader = cmd.ExecuteReader()

                While reader.Read()
                    List.Add(New Models.dbTableDef(reader("name")))
                End While
                reader.Close()
            End If
            Return List
        Catch ex As Exception
            Return New List(Of Models.dbTableDef)
        End Try
    End Function

    ' テーブル定義
    Public ReadOnly Property Database_TableDefs(intDatabase As Integer) As List(Of Models.dbTableDef)
        Get
            ' Lists the user tables (sys.objects type 'U') of the connection slot. The Count test
            ' only checks the index against the array length of 501, not that the slot holds a
            ' connection. An empty slot or any query failure returns an empty list without
            ' logging.
            Try

                Dim List As New List(Of Models.dbTableDef)
                If sqlConnection.Count > intDatabase Then
                    Dim cmd As SqlCommand = sqlConnection(intDatabase).CreateCommand
                    cmd.CommandText = "SELECT name FROM sys.objects WHERE type = 'U'"
                    Dim reader = cmd.ExecuteReader()

                    While reader.Read()
                        List.Add(New Models.dbTableDef(reader("name")))
                    End While
                    reader.Close()
                End If
                Return List
            Catch ex As Exception
                Return New List(Of Models.dbTableDef)
            End Try
        End Get
    End Property

    Public Function Recordset_Fields_Size(intRecordset, strField) As Integer
        ' Calls Recordset_Fields, so each call runs one sys.columns query, and returns the
        ' column's max_length. The result is 0 when the column is absent or the query fails.
        ' max_length counts bytes and is -1 for (max) types, so an nvarchar(10) column reports 20.
        Dim ListField As List(Of Models.dbTableDef) = Me.Recordset_Fields(intRecordset)
        For Each field In ListField
            If field.Name = strField Then Return field.Size
        Next
        Return 0
    End Function
    ''  フィールド定義
    Public ReadOnly Property Recordset_Fields(intRecordset As Integer) As List(Of Models.dbTableDef)
        Get
            Try
                ' Collects column name, type id and byte length for the slot's table from
                ' sys.columns. object_id of a missing table is NULL, so no rows match and the list
                ' comes back empty.
                Dim List As New List(Of Models.dbTableDef)
                Dim db = sqlDataReader_Connection(intRecordset)
                If sqlConnection.Count > db Then
                    Dim cmd As SqlCommand = sqlConnection(db).CreateCommand
                    cmd.CommandText = "select * from sys.columns where object_id = object_id('" & get_Recordset_Name(intRecordset) & "')"
                    Dim reader = cmd.ExecuteReader()

                    While reader.Read()
                        Dim FieldDef = New Models.dbTableDef(reader("name"))
                        FieldDef.Type = reader("system_type_id")
                        FieldDef.Size = reader("max_length")
                        List.Add(FieldDef)
                    End While
                    reader.Close()
                    cmd.Dispose()
                End If
                Return List
            Catch ex As Exception
                Return New List(Of Models.dbTableDef)
            End Try
        End Get
    End Property
    '******************************************************************************
    '   Recordset   削除　現在のレコードを削除
    '******************************************************************************
    Public Sub Delete_Recordset(intRecordset As Integer, Optional intDeleteType As Integer = 0, Optional blnSQL_DataSet As Boolean = False)
        ' Deletes the current row with an equality WHERE over every column of the current index.
        ' Values come from the reader's current row, or from _dataRow when blnSQL_DataSet is True.
        ' In batch mode, types 通常 and 実行しない queue the statement. 実行_解放 skips building, runs the
        ' queued text, and returns early when the queue is blank.
        Try
            Dim dtmStart As Date = Date.Now, cmd As SqlCommand
            Select Case intDeleteType
                ' In batch mode no command is created for 通常, because the statement is only
                ' queued.
                Case UpdateType.通常 : If Not _bln一括更新モード Then cmd = sqlConnection(sqlDataReader_Connection(intRecordset)).CreateCommand
                Case UpdateType.実行しない
                Case UpdateType.実行_解放
                    If String.IsNullOrWhiteSpace(_strUpdateSQL) Then Exit Sub
                    cmd = sqlConnection(sqlDataReader_Connection(intRecordset)).CreateCommand
            End Select
            Dim strSql As String = ""
            If intDeleteType = UpdateType.実行_解放 Then
            Else
                Dim strKey As String = sqlDataReader_Name(intRecordset).Substring(0, 4).ToLower
                strKey &= vbCr & sqlDataReader_Index(intRecordset).ToLower()
                Dim Index_Field_Name As Dictionary(Of String, String)
                Select Case sqlConnection_Name(sqlDataReader_Connection(intRecordset))
                    Case "SKLINK0820" : Index_Field_Name = Index_Field_Name_LINK
                    Case "SKDATA0820" : Index_Field_Name = Index_Field_Name_DATA
                    Case "SKDATB0820" : Index_Field_Name = Index_Field_Name_DATB
                    Case "SKDATC0820" : Index_Field_Name = Index_Field_Name_DATC
                    Case "SKDATD0820" : Index_Field_Name = Index_Field_Name_DATD
                    Case "SKDATE0820" : Index_Field_Name = Index_Field_Name_DATE
                    Case Else : Index_Field_Name = Index_Field_Name_SYS
                End Select
                Dim strWhere As String = ""
                Dim intKey As Integer = 1
                If Index_Field_Name.ContainsKey(strKey & vbCr & intKey.ToString()) Then
                    Dim strField As String = Index_Field_Name(strKey & vbCr & intKey.ToString())
                    Dim strValue As String
                    If blnSQL_DataSet Then
                        ' Values pass through ToString first, so a date column is parsed again by
                        ' CDate with the current culture before being formatted.
                        strValue = _dataRow(intRecordset)(strField).ToString
                    Else
                        strValue = sqlDataReader(intRecordset)(strField).ToString
                    End If
                    Select Case strField.Substring(0, 1).ToLower
                        Case "a", "e", "m"   ''   文字列
                            strWhere = strField & " = '" & Replace(strValue, "'", "''") & "'"
                        Case "d"   ''   日付
                            strWhere = strField & " = '" & CDate(strValue).ToString("yyyy-MM-ddTHH:mm:ss", Globalization.CultureInfo.InvariantCulture) & "'"
                        Case Else    ''   その他（選択科目はこれにあたる）
                            strWhere = strField & " = " & ToSqlLiteral(strValue)
                    End Select
                    intKey += 1
                    ' Every index position present in the dictionary is added with AND, e.g. "L000
                    ' = 3 AND L001 = 5 AND A001 = 'X'".
                    Do While Index_Field_Name.ContainsKey(strKey & vbCr & intKey.ToString())
                        strField = Index_Field_Name(strKey & vbCr & intKey.ToString())
                        If blnSQL_DataSet Then
                            strValue = _dataRow(intRecordset)(strField).ToString
                        Else
                            strValue = sqlDataReader(intRecordset)(strField).ToString
                        End If
                        Select Case strField.Substring(0, 1).ToLower
                            Case "a", "e", "m"   ''   文字列
                                strWhere &= " AND " & strField & " = '" & Replace(strValue, "'", "''") & "'"
                            Case "d"   ''   日付
                                strWhere &= " AND " & strField & " = '" & CDate(strValue).ToString("yyyy-MM-ddTHH:mm:ss", Globalization.CultureInfo.InvariantCulture) & "'"
                            Case Else    ''   その他（選択科目はこれにあたる）
                                strWhere &= " AND " & strField & " = " & ToSqlLiteral(strValue)
                        End Select
                        intKey += 1
                    Loop
                End If
                strSql = "DELETE FROM " & sqlDataReader_Name(intRecordset) & " WHERE " & strWhere
            End If
            Dim blnActiveUP As Boolean = False
            If _bln一括更新モード Then
                Select Case intDeleteType
                    Case UpdateType.通常, UpdateType.実行しない
                        ' Deletes and updates queued from any slot accumulate in this one string.
                        ' They run together on the connection of whichever slot makes the 実行_解放
                        ' call.
                        _strUpdateSQL &= ";" & strSql
                    Case UpdateType.実行_解放
                        cmd.CommandText = _strUpdateSQL
                        _strUpdateSQL = ""
                        blnActiveUP = True
                End Select
            Else
                cmd.CommandText = strSql
                blnActiveUP = True
            End If
            If blnActiveUP Then
                Dim intAffected As Integer = cmd.ExecuteNonQuery()
                If bln実行結果検証ログ書き出し Then
                    Dim timeTaken As TimeSpan = Date.Now - dtmStart
                    System.IO.File.AppendAllText("SQL Server実行結果ログ.txt", vbCrLf & timeTaken.TotalMilliseconds & vbTab & cmd.CommandText)
                End If
                cmd.Dispose()
            End If

        Catch ex As Exception
            _myEventlog.WriteEntry(ex.Message, EventLogEntryType.Warning)
            _myFilelog.Append(ex.Message, EventLogEntryType.Warning)
            _myMessagelog.Show(ex.Message, EventLogEntryType.Warning)
            Throw
        End Try
    End Sub
    '******************************************************************************
    '   Recordset   追加　新しいレコードの作成
    '******************************************************************************
    Public Sub AddNew_Recordset(intRecordset As Integer)
        ' Drops the slot's pending values and sets "AddNew" mode. The prefix includes vbCr, so
        ' clearing slot 3 leaves slot 31's keys alone. Keys are collected first and removed
        ' afterwards, because a Dictionary cannot be changed while it is enumerated.
        Try
            Dim KeysDiscard As New Dictionary(Of String, String)
            For Each key As String In Field_SetValue.Keys
                If key.IndexOf(intRecordset.ToString & vbCr) = 0 Then
                    KeysDiscard.Add(key, key)
                End If
            Next
            For Each key As String In KeysDiscard.Keys
                Field_SetValue.Remove(key)
            Next
            sqlDataReader_UPDATE(intRecordset) = "AddNew"

        Catch ex As Exception
            _myEventlog.WriteEntry(ex.Message, EventLogEntryType.Warning)
            _myFilelog.Append(ex.Message, EventLogEntryType.Warning)
            _myMessagelog.Show(ex.Message, EventLogEntryType.Warning)
            Throw
        End Try
    End Sub
    Public Function CreateTableDef(intDataBase As Integer, strTable As String, Optional ByVal objAttributes As Object = Nothing, Optional ByVal objSourceTableName As String = "", Optional ByVal objConnect As String = "") As Models.dbTableDef
        ' Only fills a Models.dbTableDef in memory; nothing is sent to the database. On failure it
        ' logs and returns Nothing instead of rethrowing.
        Try
            Dim table As New Models.dbTableDef()
            table.TABME_NAME = strTable 'テープル名
            table.Attributes = objAttributes 'テープル属性 属性を定数で指定(dbAttachSavePWD)
            table.SourceTableName = objSourceTableName '元のテーブル名
            table.Connect = objConnect ' 接続パラメータ
            Return table
        Catch ex As Exception
            _myEventlog.WriteEntry(ex.Message, EventLogEntryType.Warning)
            _myFilelog.Append(ex.Message, EventLogEntryType.Warning)
            _myMessagelog.Show(ex.Message, EventLogEntryType.Warning)
            Return Nothing
        End Try
    End Function

    Public Sub Append_TableDefs(intDataBase As Integer, tabledef As Models.dbTableDef)
        Try

        Catch ex As Exception
            _myEventlog.WriteEntry(ex.Message, EventLogEntryType.Warning)
            _myFilelog.Append(ex.Message, EventLogEntryType.Warning)
            _myMessagelog.Show(ex.Message, EventLogEntryType.Warning)
            Throw
        End Try
    End Sub
    Public Sub CreateViewDef(intDatabase As Integer, strViewName As String, strSQL As String)
        ' Sends "CREATE VIEW name AS sql" through Execute_Database. A failure is shown in a
        ' message box, logged by both methods, and surfaces as ApplicationException.
        Try
            Dim DefSql As String = "CREATE VIEW " & strViewName & " AS " & strSQL & "; "
            Execute_Database(intDatabase, DefSql)
        Catch ex As Exception
            _myEventlog.WriteEntry(ex.Message, EventLogEntryType.Warning)
            _myFilelog.Append(ex.Message, EventLogEntryType.Warning)
            _myMessagelog.Show(ex.Message, EventLogEntryType.Warning)
            Throw
        End Try
    End Sub
    Public Sub DeleteViewDef(intDatabase As Integer, strViewName As String)
        ' DROP VIEW IF EXISTS succeeds when the view is absent, so it can run before CreateViewDef
        ' to recreate a view.
        Try
            Dim DefSql As String = "DROP VIEW IF EXISTS " & strViewName & ";"
            Execute_Database(intDatabase, DefSql)
        Catch ex As Exception
            _myEventlog.WriteEntry(ex.Message, EventLogEntryType.Warning)
            _myFilelog.Append(ex.Message, EventLogEntryType.Warning)
            _myMessagelog.Show(ex.Message, EventLogEntryType.Warning)
            Throw
        End Try
    End Sub
    Public Function Table_RecordCount(intDatabase As Integer, strTableName As String) As Integer
        Try
            ' ExecuteScalar returns COUNT(*) as an Object holding an Integer, which is converted
            ' implicitly on return.
            Dim cmd As SqlCommand = sqlConnection(intDatabase).CreateCommand
            cmd.CommandText = "SELECT COUNT(*) FROM " & strTableName
            Return cmd.ExecuteScalar()
        Catch ex As Exception
            _myEventlog.WriteEntry(ex.Message, EventLogEntryType.Warning)
            _myFilelog.Append(ex.Message, EventLogEntryType.Warning)
            _myMessagelog.Show(ex.Message, EventLogEntryType.Warning)
            Throw
        End Try
    End Function
    '******************************************************************************
    '   Recordset   編集　現在のレコードを編集モード
    '******************************************************************************
    Public Sub Edit_Recordset(intRecordset As Integer)
        ' Clears the slot's pending values like AddNew_Recordset, then sets "Edit" mode. Reads
        ' then return pending values over the current row, and Update_Recordset builds an UPDATE
        ' for that row. Seek the row first, because the WHERE is taken from the reader's current
        ' values.
        Try
            Dim KeysDiscard As New Dictionary(Of String, String)
            For Each key As String In Field_SetValue.Keys
                If key.IndexOf(intRecordset.ToString & vbCr) = 0 Then KeysDiscard.Add(key, key)
            Next
            For Each key As String In KeysDiscard.Keys
                Field_SetValue.Remove(key)
            Next
            sqlDataReader_UPDATE(intRecordset) = "Edit"

        Catch ex As Exception
            _myEventlog.WriteEntry(ex.Message, EventLogEntryType.Warning)
            _myFilelog.Append(ex.Message, EventLogEntryType.Warning)
            _myMessagelog.Show(ex.Message, EventLogEntryType.Warning)
            Throw
        End Try
    End Sub
    '******************************************************************************
    '   Recordset   更新　現在のレコードの更新
    '   intUpdateType   0 : 通常
    '                       1 : 更新　実行しない
    '                       2 : 更新　実行　解放処理する
    '******************************************************************************
    Public Sub Update_Recordset(intRecordset As Integer, Optional intUpdateType As Integer = 0, Optional blnForce As Boolean = False)
        ' Builds an INSERT in AddNew mode or an UPDATE in Edit mode from the slot's pending
        ' values. It runs or queues the statement like Delete_Recordset, then clears the edit
        ' mode. Only entries with a four-character column name and a non-Nothing value are used. A
        ' value that does not parse as the type named by the column's first letter is left out.
        Try
            Dim dtmStart As Date = Date.Now, cmd As SqlCommand
            Select Case intUpdateType
                ' In batch mode no command is created for 通常, because the statement is only
                ' queued.
                Case UpdateType.通常 : If Not _bln一括更新モード Then cmd = sqlConnection(sqlDataReader_Connection(intRecordset)).CreateCommand
                Case UpdateType.実行しない
                Case UpdateType.実行_解放
                    If String.IsNullOrWhiteSpace(_strUpdateSQL) Then Exit Sub
                    cmd = sqlConnection(sqlDataReader_Connection(intRecordset)).CreateCommand
            End Select

            Dim strSql As String = ""
            ' 実行_解放 skips SQL building entirely and only runs the queue.
            If intUpdateType = UpdateType.実行_解放 Then
            Else
                Select Case sqlDataReader_UPDATE(intRecordset)
                    Case "AddNew"
                        Dim strA As String = "", strV As String = ""
                        For Each kvp As KeyValuePair(Of String, Object) In Field_SetValue
                            If kvp.Key.IndexOf(intRecordset.ToString() & vbCr) = 0 Then
                                ' The column name is the key after "slot" & vbCr, so "3" & vbCr &
                                ' "L000" gives "L000". Names of other lengths, such as
                                ' "T110_L000", are skipped.
                                Dim FieldName As String = kvp.Key.Substring((intRecordset.ToString() & vbCr).Length)
                                If FieldName.Length = 4 Then
                                    If kvp.Value IsNot Nothing Then
                                        ' The column list and the value list apply the same parse
                                        ' test to each entry. A column therefore enters strA
                                        ' exactly when its value enters strV, and the two lists
                                        ' stay aligned.
                                        If String.IsNullOrEmpty(strA) Then
                                            Select Case FieldName.Substring(0, 1).ToLower
                                                Case "a", "e", "m"   ''   文字列
                                                    strA = FieldName
                                                Case "d"   ''   日付
                                                    ' First letters map to parse types: d Date, i Int16,
                                                    ' s Single, o Double, l Int64, c Decimal, y Byte. An
                                                    ' "i" value of 40000 fails Int16.TryParse, so that
                                                    ' column is omitted.
                                                    Dim s1 As String = kvp.Value.ToString, s2 As Date
                                                    If Date.TryParse(s1, s2) Then strA = FieldName
                                                Case "i"   ''   整数
                                                    Dim s1 As String = kvp.Value.ToString, s2 As Int16
                                                    If Int16.TryParse(s1, s2) Then strA = FieldName
                                                Case "s"   ''   単精度浮動小数点数
                                                    Dim s1 As String = kvp.Value.ToString, s2 As Single
                                                    If Single.TryParse(s1, s2) Then strA = FieldName
                                                Case "o"   ''   倍精度浮動小数点数
                                                    Dim s1 As String = kvp.Value.ToString, s2 As Double
                                                    If Double.TryParse(s1, s2) Then strA = FieldName
                                                Case "l"   ''   long
                                                    Dim s1 As String = kvp.Value.ToString, s2 As Int64
                                                    If Int64.TryParse(s1, s2) Then strA = FieldName
                                                Case "c"   ''   10進数
                                                    Dim s1 As String = kvp.Value.ToString, s2 As Decimal
                                                    If Decimal.TryParse(s1, s2) Then strA = FieldName
                                                Case "y"   ''   Bytes
                                                    Dim s1 As String = kvp.Value.ToString, s2 As Byte
                                                    If Byte.TryParse(s1, s2) Then strA = FieldName
                                                Case Else   ''   その他（選択科目はこれにあたる）
                                                    strA = FieldName
                                            End Select
                                        Else
                                            Select Case FieldName.Substring(0, 1).ToLower
                                                Case "a", "e", "m"   ''   文字列
                                                    strA &= ", " & FieldName
                                                Case "d"   ''   日付
                                                    Dim s1 As String = kvp.Value.ToString, s2 As Date
                                                    If Date.TryParse(s1, s2) Then strA &= ", " & FieldName
                                                Case "i"   ''   整数
                                                    Dim s1 As String = kvp.Value.ToString, s2 As Int16
                                                    If Int16.TryParse(s1, s2) Then strA &= ", " & FieldName
                                                Case "s"   ''   単精度浮動小数点数
                                                    Dim s1 As String = kvp.Value.ToString, s2 As Single
                                                    If Single.TryParse(s1, s2) Then strA &= ", " & FieldName
                                                Case "o"   ''   倍精度浮動小数点数
                                                    Dim s1 As String = kvp.Value.ToString, s2 As Double
                                                    If Double.TryParse(s1, s2) Then strA &= ", " & FieldName
                                                Case "l"   ''   long
                                                    Dim s1 As String = kvp.Value.ToString, s2 As Int64
                                                    If Int64.TryParse(s1, s2) Then strA &= ", " & FieldName
                                                Case "c"   ''   10進数
                                                    Dim s1 As String = kvp.Value.ToString, s2 As Decimal
                                                    If Decimal.TryParse(s1, s2) Then strA &= ", " & FieldName
                                                Case "y"   ''   Bytes
                                                    Dim s1 As String = kvp.Value.ToString, s2 As Byte
                                                    If Byte.TryParse(s1, s2) Then strA &= ", " & FieldName
                                                Case Else   ''   その他（選択科目はこれにあたる）
                                                    strA &= ", " & FieldName
                                            End Select
                                        End If
                                        If String.IsNullOrEmpty(strV) Then
                                            Select Case FieldName.Substring(0, 1).ToLower
                                                Case "a", "e", "m"   ''   文字列
                                                    Dim s1 As String = Replace(kvp.Value.ToString, "'", "''")
                                                    strV = "'" & s1 & "'"
                                                Case "d"   ''   日付
                                                    Dim s1 As String = kvp.Value.ToString, s2 As Date
                                                    ' Dates are written in the ISO form. Numbers that
                                                    ' pass their parse are written as their original
                                                    ' text, so "1.5" for an "o" column goes in
                                                    ' unchanged.
                                                    If Date.TryParse(s1, s2) Then strV = "'" & s2.ToString("yyyy-MM-ddTHH:mm:ss", Globalization.CultureInfo.InvariantCulture) & "'"
                                                Case "i"   ''   整数
                                                    Dim s1 As String = kvp.Value.ToString, s2 As Int16
                                                    If Int16.TryParse(s1, s2) Then strV = s1
                                                Case "s"   ''   単精度浮動小数点数
                                                    Dim s1 As String = kvp.Value.ToString, s2 As Single
                                                    If Single.TryParse(s1, s2) Then strV = s1
                                                Case "o"   ''   倍精度浮動小数点数
                                                    Dim s1 As String = kvp.Value.ToString, s2 As Double
                                                    If Double.TryParse(s1, s2) Then strV = s1
                                                Case "l"   ''   long
                                                    Dim s1 As String = kvp.Value.ToString, s2 As Int64
                                                    If Int64.TryParse(s1, s2) Then strV = s1
                                                Case "c"   ''   10進数
                                                    Dim s1 As String = kvp.Value.ToString, s2 As Decimal
                                                    If Decimal.TryParse(s1, s2) Then strV = s1
                                                Case "y"   ''   Bytes
                                                    Dim s1 As String = kvp.Value.ToString, s2 As Byte
                                                    If Byte.TryParse(s1, s2) Then strV = s1
                                                Case Else   ''   その他（選択科目はこれにあたる）
                                                    strV = ToSqlLiteral(kvp.Value)
                                            End Select
                                        Else
                                            Select Case FieldName.Substring(0, 1).ToLower
                                                Case "a", "e", "m"   ''   文字列
                                                    Dim s1 As String = Replace(kvp.Value.ToString, "'", "''")
                                                    strV &= ", " & "'" & s1 & "'"
                                                Case "d"   ''   日付
                                                    Dim s1 As String = kvp.Value.ToString, s2 As Date
                                                    If Date.TryParse(s1, s2) Then strV &= ", " & "'" & s2.ToString("yyyy-MM-ddTHH:mm:ss", Globalization.CultureInfo.InvariantCulture) & "'"
                                                Case "i"   ''   整数
                                                    Dim s1 As String = kvp.Value.ToString, s2 As Int16
                                                    If Int16.TryParse(s1, s2) Then strV &= ", " & s1
                                                Case "s"   ''   単精度浮動小数点数
                                                    Dim s1 As String = kvp.Value.ToString, s2 As Single
                                                    If Single.TryParse(s1, s2) Then strV &= ", " & s1
                                                Case "o"   ''   倍精度浮動小数点数
                                                    Dim s1 As String = kvp.Value.ToString, s2 As Double
                                                    If Double.TryParse(s1, s2) Then strV &= ", " & s1
                                                Case "l"   ''   long
                                                    Dim s1 As String = kvp.Value.ToString, s2 As Int64
                                                    If Int64.TryParse(s1, s2) Then strV &= ", " & s1
                                                Case "c"   ''   10進数
                                                    Dim s1 As String = kvp.Value.ToString, s2 As Decimal
                                                    If Decimal.TryParse(s1, s2) Then strV &= ", " & s1
                                                Case "y"   ''   Bytes
                                                    Dim s1 As String = kvp.Value.ToString, s2 As Byte
                                                    If Byte.TryParse(s1, s2) Then strV &= ", " & s1
                                                Case Else   ''   その他（選択科目はこれにあたる）
                                                    strV &= ", " & ToSqlLiteral(kvp.Value)
                                            End Select
                                        End If
                                    End If
                                End If
                            End If
                        Next
                        ' A slot with no usable pending values yields an empty column list and
                        ' value list.
                        strSql = "INSERT INTO " & sqlDataReader_Name(intRecordset) & " (" & strA & ") VALUES (" & strV & ")"
                    Case "Edit"
                        Dim strS As String = ""
                        For Each kvp As KeyValuePair(Of String, Object) In Field_SetValue
                            If kvp.Key.IndexOf(intRecordset.ToString() & vbCr) = 0 Then
                                Dim FieldName As String = kvp.Key.Substring((intRecordset.ToString() & vbCr).Length)
                                If FieldName.Length = 4 Then
                                    If kvp.Value IsNot Nothing Then
                                        If String.IsNullOrEmpty(strS) Then
                                            Select Case FieldName.Substring(0, 1).ToLower
                                                Case "a", "e", "m"   ''   文字列
                                                    Dim s1 As String = Replace(kvp.Value.ToString, "'", "''")
                                                    strS = FieldName & " = " & "'" & s1 & "'"
                                                ' Date.TryParse uses the current culture, so a
                                                ' day/month text can be read either way depending on
                                                ' the machine's settings.
                                                Case "d"   ''   日付
                                                    Dim s1 As String = kvp.Value.ToString, s2 As Date
                                                    If Date.TryParse(s1, s2) Then strS = FieldName & " = " & "'" & s2.ToString("yyyy-MM-ddTHH:mm:ss", Globalization.CultureInfo.InvariantCulture) & "'"
                                                Case "i"   ''   整数
                                                    Dim s1 As String = kvp.Value.ToString, s2 As Int16
                                                    If Int16.TryParse(s1, s2) Then strS = FieldName & " = " & s1
                                                Case "s"   ''   単精度浮動小数点数
                                                    Dim s1 As String = kvp.Value.ToString, s2 As Single
                                                    If Single.TryParse(s1, s2) Then strS = FieldName & " = " & s1
                                                Case "o"   ''   倍精度浮動小数点数
                                                    Dim s1 As String = kvp.Value.ToString, s2 As Double
                                                    If Double.TryParse(s1, s2) Then strS = FieldName & " = " & s1
                                                Case "l"   ''   long
                                                    Dim s1 As String = kvp.Value.ToString, s2 As Int64
                                                    If Int64.TryParse(s1, s2) Then strS = FieldName & " = " & s1
                                                Case "c"   ''   10進数
                                                    Dim s1 As String = kvp.Value.ToString, s2 As Decimal
                                                    If Decimal.TryParse(s1, s2) Then strS = FieldName & " = " & s1
                                                Case "y"   ''   Bytes
                                                    Dim s1 As String = kvp.Value.ToString, s2 As Byte
                                                    If Byte.TryParse(s1, s2) Then strS = FieldName & " = " & s1
                                                Case Else   ''   その他（選択科目はこれにあたる）
                                                    strS = FieldName & " = " & ToSqlLiteral(kvp.Value)
                                            End Select
                                        Else
                                            Select Case FieldName.Substring(0, 1).ToLower
                                                Case "a", "e", "m"   ''   文字列
                                                    Dim s1 As String = Replace(kvp.Value.ToString, "'", "''")
                                                    strS &= ", " & FieldName & " = " & "'" & s1 & "'"
                                                Case "d"   ''   日付
                                                    Dim s1 As String = kvp.Value.ToString, s2 As Date
                                                    If Date.TryParse(s1, s2) Then strS &= ", " & FieldName & " = " & "'" & s2.ToString("yyyy-MM-ddTHH:mm:ss", Globalization.CultureInfo.InvariantCulture) & "'"
                                                Case "i"   ''   整数
                                                    Dim s1 As String = kvp.Value.ToString, s2 As Int16
                                                    If Int16.TryParse(s1, s2) Then strS &= ", " & FieldName & " = " & s1
                                                Case "s"   ''   単精度浮動小数点数
                                                    Dim s1 As String = kvp.Value.ToString, s2 As Single
                                                    If Single.TryParse(s1, s2) Then strS &= ", " & FieldName & " = " & s1
                                                Case "o"   ''   倍精度浮動小数点数
                                                    Dim s1 As String = kvp.Value.ToString, s2 As Double
                                                    If Double.TryParse(s1, s2) Then strS &= ", " & FieldName & " = " & s1
                                                Case "l"   ''   long
                                                    Dim s1 As String = kvp.Value.ToString, s2 As Int64
                                                    If Int64.TryParse(s1, s2) Then strS &= ", " & FieldName & " = " & s1
                                                Case "c"   ''   10進数
                                                    Dim s1 As String = kvp.Value.ToString, s2 As Decimal
                                                    If Decimal.TryParse(s1, s2) Then strS &= ", " & FieldName & " = " & s1
                                                Case "y"   ''   Bytes
                                                    Dim s1 As String = kvp.Value.ToString, s2 As Byte
                                                    If Byte.TryParse(s1, s2) Then strS &= ", " & FieldName & " = " & s1
                                                Case Else   ''   その他（選択科目はこれにあたる）
                                                    strS &= ", " & FieldName & " = " & ToSqlLiteral(kvp.Value)
                                            End Select
                                        End If
                                    End If
                                End If
                            End If
                        Next

                        ' The WHERE comes from the reader's current row, not from the pending
                        ' values, so a changed key column still targets the row as it was read.
                        Dim strKey As String = sqlDataReader_Name(intRecordset).Substring(0, 4).ToLower
                        strKey &= vbCr & sqlDataReader_Index(intRecordset).ToLower()
                        Dim Index_Field_Name As Dictionary(Of String, String)
                        Select Case sqlConnection_Name(sqlDataReader_Connection(intRecordset))
                            Case "SKLINK0820" : Index_Field_Name = Index_Field_Name_LINK
                            Case "SKDATA0820" : Index_Field_Name = Index_Field_Name_DATA
                            Case "SKDATB0820" : Index_Field_Name = Index_Field_Name_DATB
                            Case "SKDATC0820" : Index_Field_Name = Index_Field_Name_DATC
                            Case "SKDATD0820" : Index_Field_Name = Index_Field_Name_DATD
                            Case "SKDATE0820" : Index_Field_Name = Index_Field_Name_DATE
                            Case Else : Index_Field_Name = Index_Field_Name_SYS
                        End Select

                        Dim strWhere As String = ""
                        Dim intKey As Integer = 1

                        ''  仮　現在のindex名から14文字をPKとしキーを見つける
                        If Index_Field_Name.ContainsKey(strKey & vbCr & intKey.ToString()) Then
                            ''  段取り　データリーダーの項目名を回収する
                            Dim strField As String = Index_Field_Name(strKey & vbCr & intKey.ToString())
                            Select Case strField.Substring(0, 1).ToLower
                                Case "a", "e", "m"   ''   文字列
                                    strWhere = Index_Field_Name(strKey & vbCr & intKey.ToString()) & " = '" & Replace(sqlDataReader(intRecordset).Item(Index_Field_Name(strKey & vbCr & intKey.ToString())).ToString, "'", "''") & "'"
                                Case "d"   ''   日付
                                    strWhere = Index_Field_Name(strKey & vbCr & intKey.ToString()) & " = '" & CDate(sqlDataReader(intRecordset).Item(Index_Field_Name(strKey & vbCr & intKey.ToString()))).ToString("yyyy-MM-ddTHH:mm:ss", Globalization.CultureInfo.InvariantCulture) & "'"
                                Case Else    ''   その他（選択科目はこれにあたる）
                                    strWhere = Index_Field_Name(strKey & vbCr & intKey.ToString()) & " = " & ToSqlLiteral(sqlDataReader(intRecordset).Item(Index_Field_Name(strKey & vbCr & intKey.ToString())))
                            End Select
                            intKey += 1
                            ' Every index position present in the dictionary joins the WHERE with
                            ' AND.
                            Do While Index_Field_Name.ContainsKey(strKey & vbCr & intKey.ToString())
                                Select Case Index_Field_Name(strKey & vbCr & intKey.ToString()).Substring(0, 1).ToLower
                                    Case "a", "e", "m"   ''   文字列
                                        strWhere &= " AND " & Index_Field_Name(strKey & vbCr & intKey.ToString()) & " = '" & Replace(sqlDataReader(intRecordset).Item(Index_Field_Name(strKey & vbCr & intKey.ToString())).ToString, "'", "''") & "'"
                                    Case "d"   ''   日付
                                        strWhere &= " AND " & Index_Field_Name(strKey & vbCr & intKey.ToString()) & " = '" & CDate(sqlDataReader(intRecordset).Item(Index_Field_Name(strKey & vbCr & intKey.ToString()))).ToString("yyyy-MM-ddTHH:mm:ss", Globalization.CultureInfo.InvariantCulture) & "'"
                                    Case Else    ''   その他（選択科目はこれにあたる）
                                        strWhere &= " AND " & Index_Field_Name(strKey & vbCr & intKey.ToString()) & " = " & ToSqlLiteral(sqlDataReader(intRecordset).Item(Index_Field_Name(strKey & vbCr & intKey.ToString())))
                                End Select
                                intKey += 1
                            Loop
                        End If
                        ' Pending A001 = "X" on table T110 whose index column L000 reads 5 gives
                        ' "UPDATE T110 SET A001 = 'X' WHERE L000 = 5". Several columns appear in
                        ' the dictionary's enumeration order.
                        strSql = "UPDATE " & sqlDataReader_Name(intRecordset) & " SET " & strS & " WHERE " & strWhere
                    Case Else

                End Select
            End If
            Dim blnActiveUP As Boolean = False
            If _bln一括更新モード Then
                Select Case intUpdateType
                    Case UpdateType.通常, UpdateType.実行しない
                        ' This is the same queue Delete_Recordset uses, so deletes and updates
                        ' keep their call order in the batch.
                        _strUpdateSQL &= ";" & strSql
                    Case UpdateType.実行_解放
                        cmd.CommandText = _strUpdateSQL
                        _strUpdateSQL = ""
                        blnActiveUP = True
                End Select
            Else
                cmd.CommandText = strSql
                blnActiveUP = True
            End If
            If blnActiveUP Then
                Dim intAffected As Integer = cmd.ExecuteNonQuery()
                If bln実行結果検証ログ書き出し Then
                    Dim timeTaken As TimeSpan = Date.Now - dtmStart
                    System.IO.File.AppendAllText("SQL Server実行結果ログ.txt", vbCrLf & timeTaken.TotalMilliseconds & vbTab & cmd.CommandText)
                End If
                cmd.Dispose()
            End If
            ' Resetting here makes later reads return the reader's values. An early Exit Sub on an
            ' empty queue, or an exception, leaves the mode unchanged.
            sqlDataReader_UPDATE(intRecordset) = ""
        Catch ex As Exception
            _myEventlog.WriteEntry(ex.Message, EventLogEntryType.Warning)
            _myFilelog.Append(ex.Message, EventLogEntryType.Warning)
            _myMessagelog.Show(ex.Message, EventLogEntryType.Warning)
            Throw
        End Try
    End Sub

    Public Function Execute_Database(intDatabase As Integer, strQuery As String) As Integer
        ' Runs a statement without a result set and returns the affected row count. The count is
        ' -1 for statements such as CREATE VIEW that report none. On failure it shows the full
        ' exception in a message box, logs the message, and throws an ApplicationException holding
        ' only that message.
        Try
            Dim cmd As SqlCommand = sqlConnection(intDatabase).CreateCommand
            cmd.CommandText = strQuery
            Dim intAffected As Integer = cmd.ExecuteNonQuery()
            cmd.Dispose()
            Return intAffected
        Catch ex As Exception
            MessageBox.Show(ex.ToString & vbCrLf & ex.Message)
            _myEventlog.WriteEntry(ex.Message, EventLogEntryType.Warning)
            _myFilelog.Append(ex.Message, EventLogEntryType.Warning)
            _myMessagelog.Show(ex.Message, EventLogEntryType.Warning)
            Throw New ApplicationException(ex.Message)
        End Try
    End Function

    Public ReadOnly Property Recordset_Columns(intRecordset As Integer) As DataTable
        Get
            ' GetSchema's Columns restrictions are catalog, owner, table and column. Nothing
            ' leaves catalog and owner open, so same-named tables in other schemas also appear.
            Try
                Dim intdataBase As Integer = sqlDataReader_Connection(intRecordset)
                Dim tableName As String = sqlDataReader_Name(intRecordset)
                Return sqlConnection(intdataBase).GetSchema("Columns", {Nothing, Nothing, tableName})
            Catch ex As Exception
                _myEventlog.WriteEntry(ex.Message, EventLogEntryType.Warning)
                _myFilelog.Append(ex.Message, EventLogEntryType.Warning)
                _myMessagelog.Show(ex.Message, EventLogEntryType.Warning)
                Throw
            End Try
        End Get
    End Property
End Class
