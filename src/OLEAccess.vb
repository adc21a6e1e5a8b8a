Imports System.Data.OleDb

''' <summary>
''' Wraps OLE DB connections to Jet databases behind numbered connection slots and recordset slots,
''' so callers work with integer handles instead of objects. Per-instance arrays hold each slot's
''' state, and a set of index maps caches each table's index columns so SELECT, UPDATE and DELETE
''' statements can be built from them. Every method indexes the arrays directly, so an out-of-range
''' slot number raises IndexOutOfRangeException, which is logged and rethrown.
''' </summary>
Public Class OLEAccess
    Inherits AccessManager

#Region " Community Trader Client Access Empty Database "

    Protected Const COMPANY_ID As String = "SK"
    Protected Const PROJECT_ID As String = "CT"
    Protected Const PROJECT_NO As String = "0820"

#End Region

#Region " OleConnection Classes "

    ''' <summary>
    ''' This is an upper bound, not a count: a VB array declared with (n) holds n + 1 elements, so
    ''' 256 - 1 = 255 gives connection slots 0 through 255.
    ''' </summary>
    Protected Const intConnectionMax As Integer = 256 - 1
    ''' <summary>
    ''' Holds one connection per slot, created and opened by OpenDatabase. Recordset slots point
    ''' back into this array through oleDataReader_Connection.
    ''' </summary>
    Protected oleConnection(intConnectionMax) As System.Data.OleDb.OleDbConnection
    ''' <summary>
    ''' Holds the database password each slot was opened with. Seek_Recordset, the Move methods,
    ''' Delete_Recordset and Update_Recordset compare it with the password literals to choose an
    ''' index map. Close_Database blanks it, and an empty value selects Index_Field_Name_SYS.
    ''' </summary>
    Protected oleConnection_Name(intConnectionMax) As String
    ''' <summary>
    ''' Data Source path passed to OpenDatabase, returned by Database_Name and blanked by
    ''' Close_Database.
    ''' </summary>
    Protected oleConnection_Source(intConnectionMax) As String

#End Region

#Region " OleDataReader Classes "

    Protected Const intDataReaderMax As Integer = 230 - 1
    ''' <summary>
    ''' Recordset slots run from 0 through 837, and the parallel arrays below share this size and
    ''' recordset number. The reader stays Nothing until Seek_Recordset, MoveFirst_Recordset or
    ''' MoveLast_Recordset first runs a query for the slot.
    ''' </summary>
    Protected oleDataReader(838 - 1) As System.Data.OleDb.OleDbDataReader
    Protected oleDataReader_Name(838 - 1) As String
    ''' <summary>
    ''' Last SQL text built for the slot. Recordset_RecordCount re-executes this text with the
    ''' parameters held in oleDataReader_Command, so the two must describe the same query.
    ''' </summary>
    Protected oleDataReader_CommandText(838 - 1) As String
    ''' <summary>
    ''' Index name set through Recordset_Index. It becomes the middle part of every index map key,
    ''' so it decides which columns drive ORDER BY and WHERE.
    ''' </summary>
    Protected oleDataReader_Index(838 - 1) As String
    ''' <summary>
    ''' Key number from which Seek_Recordset applies the caller's comparison instead of equality.
    ''' The value 0 means only the highest supplied key gets the comparison.
    ''' </summary>
    Protected oleDataReader_Index_Field(838 - 1) As Integer
    ''' <summary>
    ''' Connection slot this recordset runs on. OpenRecordset sets it and Close_Recordset resets it
    ''' to 0.
    ''' </summary>
    Protected oleDataReader_Connection(838 - 1) As Integer
    ''' <summary>
    ''' True when the most recent Read on the slot found no row. Recordset_EOF and Recordset_BOF
    ''' both return it.
    ''' </summary>
    Protected oleDataReader_EOFBOF(838 - 1) As Boolean
    ''' <summary>
    ''' Pending write mode for the slot: "AddNew", "Edit" or empty. It changes what
    ''' Recordset_Field_GetValue returns and which statement Update_Recordset builds;
    ''' Update_Recordset resets it to empty.
    ''' </summary>
    Protected oleDataReader_UPDATE(838 - 1) As String
    ''' <summary>
    ''' Command that produced the slot's current reader. Recordset_RecordCount copies its Parameters
    ''' to replay the same query.
    ''' </summary>
    Protected oleDataReader_Command(838 - 1) As System.Data.OleDb.OleDbCommand

#End Region

#Region " Field SetValue Class "

    ''' <summary>
    ''' Values staged before Update_Recordset, keyed by the recordset number, vbCr and the field
    ''' name, for example 3 &amp; vbCr &amp; "AName". The vbCr delimiter lets a prefix test tell
    ''' recordset 1 from recordset 11, because a key starting "11" &amp; vbCr does not start with
    ''' "1" &amp; vbCr.
    ''' </summary>
    Protected Field_SetValue As New System.Collections.Generic.Dictionary(Of String, Object)

#End Region

#Region " Index_Field_Name SYS Class "

    ''' <summary>
    ''' Index map used when a connection's password matches none of the listed literals. Each key is
    ''' the lowercase table name (or a four-character table prefix), vbCr, the lowercase index name,
    ''' vbCr and a 1-based column ordinal; the value is the column name. Both writers and readers
    ''' lowercase the key because the default Dictionary comparer is case-sensitive.
    ''' </summary>
    Protected Index_Field_Name_SYS As New System.Collections.Generic.Dictionary(Of String, String)

#End Region

#Region " Index_Field_Name LINK Class "

    ''' <summary>
    ''' The LINK, DATA, DATB, DATC, DATD and DATE maps share this key layout. Each is chosen by its
    ''' own password literal and is shared by every connection slot opened with that literal, so it
    ''' is filled on the first such open in the instance.
    ''' </summary>
    Protected Index_Field_Name_LINK As New System.Collections.Generic.Dictionary(Of String, String)

#End Region

#Region " Index_Field_Name DATA Class "

    Protected Index_Field_Name_DATA As New System.Collections.Generic.Dictionary(Of String, String)

#End Region

#Region " Index_Field_Name DATB Class "

    Protected Index_Field_Name_DATB As New System.Collections.Generic.Dictionary(Of String, String)

#End Region

#Region " Index_Field_Name DATC Class "

    Protected Index_Field_Name_DATC As New System.Collections.Generic.Dictionary(Of String, String)

#End Region

#Region " Index_Field_Name DATD Class "

    Protected Index_Field_Name_DATD As New System.Collections.Generic.Dictionary(Of String, String)

#End Region

#Region " Index_Field_Name DATE Class "

    Protected Index_Field_Name_DATE As New System.Collections.Generic.Dictionary(Of String, String)

#End Region

#Region " OpenDatabase Method "

    ''' <summary>
    ''' Opens the connection for slot intDatabase and, the first time the matching index map is
    ''' used, caches every user table's index columns into it. intWorkspace, objOptions and
    ''' objReadOnly are not read. It returns True on success; any failure is logged and rethrown
    ''' rather than returned as False.
    ''' </summary>
    Public Overrides Function OpenDatabase(ByVal intDatabase As Integer, ByVal intWorkspace As Integer, ByVal strDatabase As String, ByVal objOptions As Object, ByVal objReadOnly As Object, ByVal strDatabasePassword As String, ByVal strWorkspace As String, ByVal strUserName As String, ByVal strPassword As String) As Boolean

        Try

            Dim oleConnectionStringBuilder As New System.Data.OleDb.OleDbConnectionStringBuilder()

            ' Builds the Jet OLE DB connection string by concatenation. strWorkspace serves as the
            ' Jet system database and strDatabasePassword as the database file password.
            oleConnectionStringBuilder.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + strDatabase + ";Password=" + strPassword + ";User ID=" + strUserName + ";Jet OLEDB:System database=" + strWorkspace + ";Jet OLEDB:Database Password=" + strDatabasePassword

            ' The new connection replaces whatever object the slot held before.
            oleConnection(intDatabase) = New System.Data.OleDb.OleDbConnection(oleConnectionStringBuilder.ConnectionString)

            ' Open runs before the slot's name and source are recorded, so a failed open leaves
            ' those two arrays as they were.
            oleConnection(intDatabase).Open()

            ' Stores the password as the slot's name; every later query-building method uses it to
            ' pick the index map.
            oleConnection_Name(intDatabase) = strDatabasePassword
            oleConnection_Source(intDatabase) = strDatabase

            Dim DBIndex_Field_Name As Dictionary(Of String, String)
            Dim blnExist As Boolean = True
            ' Stays empty, with blnExist True, unless a DATB or DATC slot range below applies, so
            ' the prefix reload further down is skipped for every other connection.
            Dim strTablePrefix As String = ""

            Select Case strDatabasePassword

                Case "<LINK_DB_PASSWORD>"

                    DBIndex_Field_Name = Index_Field_Name_LINK

                Case "<DATA_DB_PASSWORD>"

                    DBIndex_Field_Name = Index_Field_Name_DATA

                Case "<DATB_DB_PASSWORD>"

                    DBIndex_Field_Name = Index_Field_Name_DATB

                    ' For DATB connections, slots 50 to 99 work with tables whose names start T110
                    ' and slots 20 to 24 with T120. Other slots keep blnExist True.
                    Select Case intDatabase
                        Case 50 To 99
                            strTablePrefix = "T110"
                            ' Checks whether the prefix's Key00 index already has its first column
                            ' cached. For example, prefix T110 gives the key "t110" & vbCr &
                            ' "key00" & vbCr & "1".
                            blnExist = DBIndex_Field_Name.ContainsKey(strTablePrefix.ToLower() + vbCr + "Key00".ToLower() + vbCr + 1.ToString)
                        Case 20 To 24
                            strTablePrefix = "T120"
                            blnExist = DBIndex_Field_Name.ContainsKey(strTablePrefix.ToLower() + vbCr + "Key00".ToLower() + vbCr + 1.ToString)
                        Case Else
                    End Select

                Case "<DATC_DB_PASSWORD>"

                    DBIndex_Field_Name = Index_Field_Name_DATC

                    ' Same check for DATC connections: slots 100 to 149 use prefix T210 and slots
                    ' 30 to 34 use T220.
                    Select Case intDatabase
                        Case 100 To 149
                            strTablePrefix = "T210"
                            blnExist = DBIndex_Field_Name.ContainsKey(strTablePrefix.ToLower() + vbCr + "Key00".ToLower() + vbCr + 1.ToString)
                        Case 30 To 34
                            strTablePrefix = "T220"
                            blnExist = DBIndex_Field_Name.ContainsKey(strTablePrefix.ToLower() + vbCr + "Key00".ToLower() + vbCr + 1.ToString)
                        Case Else
                    End Select

                Case "<DATD_DB_PASSWORD>"

                    DBIndex_Field_Name = Index_Field_Name_DATD

                Case "<DATE_DB_PASSWORD>"

                    DBIndex_Field_Name = Index_Field_Name_DATE

                Case Else

                    DBIndex_Field_Name = Index_Field_Name_SYS

            End Select

            ' A full load runs only while the chosen map is still empty, that is, on the first
            ' open with this password. Later opens reuse the cached columns.
            If DBIndex_Field_Name.Count = 0 Then

                Dim oleSchemaTable_Tables As System.Data.DataTable
                Dim oleSchemaTable_Indexes As System.Data.DataTable

                Dim strTable_Name As String = ""

                ' The Tables rowset restriction array is catalog, schema, name, type. Filtering on
                ' "TABLE" returns user tables only, leaving out views and system tables.
                oleSchemaTable_Tables = oleConnection(intDatabase).GetOleDbSchemaTable(OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, Nothing, "TABLE"})

                For intRow As Integer = 0 To oleSchemaTable_Tables.Rows.Count - 1

                    ' Column 2 of the Tables rowset is TABLE_NAME.
                    strTable_Name = oleSchemaTable_Tables.Rows(intRow).ItemArray(2).ToString

                    ' The Indexes rowset restriction array is catalog, schema, index name, type,
                    ' table name, so the fifth entry limits rows to this table.
                    oleSchemaTable_Indexes = oleConnection(intDatabase).GetOleDbSchemaTable(OleDbSchemaGuid.Indexes, New Object() {Nothing, Nothing, Nothing, Nothing, oleSchemaTable_Tables.Rows(intRow).ItemArray(2).ToString})

                    Dim strIndex_Name As String = ""
                    Dim strIndex_Field_Name As String = ""
                    Dim intKey As Integer = 0

                    For intIndexRow As Integer = 0 To oleSchemaTable_Indexes.Rows.Count - 1

                        ' Column 5 is INDEX_NAME. The ordinal restarts at 1 when the index name
                        ' differs from the previous row and otherwise increments, so it follows
                        ' row order rather than ORDINAL_POSITION. For example, rows A and B of
                        ' Key00 followed by C of Key01 give Key00 ordinals 1 and 2 and Key01
                        ' ordinal 1.
                        If strIndex_Name <> oleSchemaTable_Indexes.Rows(intIndexRow).ItemArray(5).ToString Then

                            intKey = 1
                            strIndex_Name = oleSchemaTable_Indexes.Rows(intIndexRow).ItemArray(5).ToString

                        Else

                            intKey += 1

                        End If

                        ' Column 17 of the Indexes rowset is COLUMN_NAME.
                        strIndex_Field_Name = oleSchemaTable_Indexes.Rows(intIndexRow).ItemArray(17).ToString

                        ' Uses the full lowercase table name, so column 2 of index Key00 on table
                        ' T110Item becomes "t110item" & vbCr & "key00" & vbCr & "2".
                        ' Dictionary.Add throws ArgumentException on a duplicate key, and the
                        ' catch below then logs the error and rethrows it.
                        DBIndex_Field_Name.Add(strTable_Name.ToLower + vbCr + strIndex_Name.ToLower + vbCr + intKey.ToString, strIndex_Field_Name)

                    Next

                Next

            Else

                ' The map already has entries but the probe did not find this prefix, so only the
                ' first table whose name starts with the prefix is read.
                If Not blnExist Then

                    Dim oleSchemaTable_Tables As System.Data.DataTable
                    Dim oleSchemaTable_Indexes As System.Data.DataTable

                    Dim strTable_Name As String = ""

                    oleSchemaTable_Tables = oleConnection(intDatabase).GetOleDbSchemaTable(OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, Nothing, "TABLE"})

                    For intRow As Integer = 0 To oleSchemaTable_Tables.Rows.Count - 1

                        strTable_Name = oleSchemaTable_Tables.Rows(intRow).ItemArray(2).ToString

                        ' Substring(0, 4) throws ArgumentOutOfRangeException for a table name
                        ' shorter than four characters; the catch logs the error and rethrows it.
                        If strTable_Name.Substring(0, 4).ToLower = strTablePrefix.ToLower Then

                            oleSchemaTable_Indexes = oleConnection(intDatabase).GetOleDbSchemaTable(OleDbSchemaGuid.Indexes, New Object() {Nothing, Nothing, Nothing, Nothing, oleSchemaTable_Tables.Rows(intRow).ItemArray(2).ToString})

                            Dim strIndex_Name As String = ""
                            Dim strIndex_Field_Name As String = ""
                            Dim intKey As Integer = 0

                            For intIndexRow As Integer = 0 To oleSchemaTable_Indexes.Rows.Count - 1

                                If strIndex_Name <> oleSchemaTable_Indexes.Rows(intIndexRow).ItemArray(5).ToString Then

                                    intKey = 1
                                    strIndex_Name = oleSchemaTable_Indexes.Rows(intIndexRow).ItemArray(5).ToString

                                Else

                                    intKey += 1

                                End If

                                strIndex_Field_Name = oleSchemaTable_Indexes.Rows(intIndexRow).ItemArray(17).ToString

                                ' Stores entries under the prefix instead of the table name,
                                ' matching the four-character key that Seek_Recordset and the Move
                                ' methods build from the recordset name. For example, the first
                                ' column of Key00 on T110Item is stored under "t110" & vbCr &
                                ' "key00" & vbCr & "1".
                                DBIndex_Field_Name.Add(strTablePrefix.ToLower + vbCr + strIndex_Name.ToLower + vbCr + intKey.ToString, strIndex_Field_Name)

                            Next

                            ' Stops after the first matching table, so that table's indexes stand
                            ' for every table sharing the prefix.
                            Exit For

                        End If

                    Next

                End If

            End If

            Return True

        Catch exSystemException As Exception

            ' Every catch in this class works the same way. It writes the message to the event
            ' log, the file log and the message display as a warning with event id 1. Throw then
            ' rethrows the original exception with its stack trace, so callers still see the
            ' failure.
            _myEventlog.WriteEntry(exSystemException.Message, EventLogEntryType.Warning, 1)
            _myFilelog.Append(exSystemException.Message, EventLogEntryType.Warning, 1)
            _myMessagelog.Show(exSystemException.Message, EventLogEntryType.Warning, 1)
            Throw

        End Try

    End Function

#End Region

#Region " Close_Database Method "

    ''' <summary>
    ''' Closes and disposes the slot's connection and blanks its name and source. The disposed
    ''' object stays in the array, so the slot needs OpenDatabase again before reuse. Recordsets
    ''' bound to this slot are left as they are.
    ''' </summary>
    Public Sub Close_Database(ByVal intDatabase As Integer)

        Try

            oleConnection(intDatabase).Close()

            ' An empty name falls through to Index_Field_Name_SYS in the Select Case blocks that
            ' pick a map.
            oleConnection_Name(intDatabase) = ""
            oleConnection_Source(intDatabase) = ""

            oleConnection(intDatabase).Dispose()

        Catch exSystemException As Exception

            _myEventlog.WriteEntry(exSystemException.Message, EventLogEntryType.Warning, 1)
            _myFilelog.Append(exSystemException.Message, EventLogEntryType.Warning, 1)
            _myMessagelog.Show(exSystemException.Message, EventLogEntryType.Warning, 1)
            Throw

        End Try

    End Sub

#End Region

#Region " OpenRecordset Method "

    ''' <summary>
    ''' Records only the table, its connection slot and a plain SELECT for the recordset slot; no
    ''' query runs until Seek_Recordset, MoveFirst_Recordset or MoveLast_Recordset. objType,
    ''' objOptions and objLockEdit are not read, and the method returns True or throws.
    ''' </summary>
    Public Function OpenRecordset(ByVal intRecordset As Integer, ByVal intDatabase As Integer, ByVal strRecordset As String, _
                                  Optional ByVal objType As Object = Nothing, _
                                  Optional objOptions As Object = Nothing, _
                                  Optional objLockEdit As Object = Nothing) As Boolean

        Try

            oleDataReader_Name(intRecordset) = strRecordset
            ' strRecordset is concatenated into SQL as a table name, here and in every statement
            ' built later from oleDataReader_Name.
            oleDataReader_CommandText(intRecordset) = "SELECT * FROM " + strRecordset
            ' Gives the slot a command with no parameters, so Recordset_RecordCount can replay the
            ' plain SELECT before any seek.
            oleDataReader_Command(intRecordset) = New System.Data.OleDb.OleDbCommand
            oleDataReader_Connection(intRecordset) = intDatabase

            Return True

        Catch exSystemException As Exception

            _myEventlog.WriteEntry(exSystemException.Message, EventLogEntryType.Warning, 1)
            _myFilelog.Append(exSystemException.Message, EventLogEntryType.Warning, 1)
            _myMessagelog.Show(exSystemException.Message, EventLogEntryType.Warning, 1)
            Throw

        End Try

    End Function

#End Region

#Region " Close_Recordset Method "

    ''' <summary>
    ''' Closes the slot's reader if one is open and clears the name, SQL text and connection. The
    ''' index, Index_Field, pending mode and staged values remain, so a reused slot keeps its
    ''' earlier index until Recordset_Index is set again.
    ''' </summary>
    Public Sub Close_Recordset(ByVal intRecordset As Integer)

        Try

            If Not IsNothing(oleDataReader(intRecordset)) Then

                If Not oleDataReader(intRecordset).IsClosed Then

                    oleDataReader(intRecordset).Close()

                End If

            End If

            oleDataReader_Name(intRecordset) = ""
            oleDataReader_CommandText(intRecordset) = ""
            oleDataReader_Connection(intRecordset) = 0

        Catch exSystemException As Exception

            _myEventlog.WriteEntry(exSystemException.Message, EventLogEntryType.Warning, 1)
            _myFilelog.Append(exSystemException.Message, EventLogEntryType.Warning, 1)
            _myMessagelog.Show(exSystemException.Message, EventLogEntryType.Warning, 1)
            Throw

        End Try

    End Sub

#End Region

#Region " Recordset_Index Property "

    ''' <summary>
    ''' Default property, so obj(n) reads or sets the index name for recordset slot n. Lookups
    ''' lowercase the name, so it matches cached index names regardless of case.
    ''' </summary>
    Default Public Property Recordset_Index(ByVal intRecordset As Integer) As String

        Get

            Try

                Return oleDataReader_Index(intRecordset)

            Catch exSystemException As Exception

                _myEventlog.WriteEntry(exSystemException.Message, EventLogEntryType.Warning, 1)
                _myFilelog.Append(exSystemException.Message, EventLogEntryType.Warning, 1)
                _myMessagelog.Show(exSystemException.Message, EventLogEntryType.Warning, 1)
                Throw

            End Try

        End Get

        Set(value As String)

            Try

                oleDataReader_Index(intRecordset) = value

            Catch exSystemException As Exception

                _myEventlog.WriteEntry(exSystemException.Message, EventLogEntryType.Warning, 1)
                _myFilelog.Append(exSystemException.Message, EventLogEntryType.Warning, 1)
                _myMessagelog.Show(exSystemException.Message, EventLogEntryType.Warning, 1)
                Throw

            End Try

        End Set

    End Property

#End Region

#Region " Recordset_Index_Field Property "

    ''' <summary>
    ''' Passed to Seek_Recordset_Where as intLastKey; the rule there shows how it extends the
    ''' comparison to lower-numbered keys.
    ''' </summary>
    Public Property Recordset_Index_Field(ByVal intRecordset As Integer) As Integer

        Get

            Try

                Return oleDataReader_Index_Field(intRecordset)

            Catch exSystemException As Exception

                _myEventlog.WriteEntry(exSystemException.Message, EventLogEntryType.Warning, 1)
                _myFilelog.Append(exSystemException.Message, EventLogEntryType.Warning, 1)
                _myMessagelog.Show(exSystemException.Message, EventLogEntryType.Warning, 1)
                Throw

            End Try

        End Get

        Set(value As Integer)

            Try

                oleDataReader_Index_Field(intRecordset) = value

            Catch exSystemException As Exception

                _myEventlog.WriteEntry(exSystemException.Message, EventLogEntryType.Warning, 1)
                _myFilelog.Append(exSystemException.Message, EventLogEntryType.Warning, 1)
                _myMessagelog.Show(exSystemException.Message, EventLogEntryType.Warning, 1)
                Throw

            End Try

        End Set

    End Property

#End Region

#Region " Seek_Recordset Method "

    ''' <summary>
    ''' Positions the recordset on the first row that satisfies strComparison against up to 13 key
    ''' values taken in the current index's column order, then reads that row. A key argument left
    ''' as Nothing is skipped, and so is a key whose ordinal has no cached column, both in the WHERE
    ''' clause and in the parameters.
    ''' </summary>
    Public Sub Seek_Recordset(ByVal intRecordset As Integer, ByVal strComparison As String, ByVal objKey1 As Object, Optional ByVal objKey2 As Object = Nothing, Optional ByVal objKey3 As Object = Nothing, Optional ByVal objKey4 As Object = Nothing, Optional ByVal objKey5 As Object = Nothing, Optional ByVal objKey6 As Object = Nothing, Optional ByVal objKey7 As Object = Nothing, Optional ByVal objKey8 As Object = Nothing, Optional ByVal objKey9 As Object = Nothing, Optional ByVal objKey10 As Object = Nothing, Optional ByVal objKey11 As Object = Nothing, Optional ByVal objKey12 As Object = Nothing, Optional ByVal objKey13 As Object = Nothing)

        Try

            Dim oleCmd As System.Data.OleDb.OleDbCommand
            ' The command runs on the connection slot that OpenRecordset bound to this recordset.
            oleCmd = oleConnection(oleDataReader_Connection(intRecordset)).CreateCommand

            ' Map keys use only the first four characters of the recordset name plus the index
            ' name. For example, T110Item with index Key00 gives "t110" & vbCr & "key00". Names
            ' shorter than four characters throw here.
            Dim strTableIndex As String = oleDataReader_Name(intRecordset).Substring(0, 4).ToLower

            strTableIndex += vbCr + oleDataReader_Index(intRecordset).ToLower

            Dim strWhere As String = ""
            Dim strOrder As String = ""
            Dim intKey As Integer = 1
            Dim DBIndex_Field_Name As Dictionary(Of String, String)

            ' Picks the index map from the connection's stored password, with the same mapping as
            ' OpenDatabase.
            Select Case oleConnection_Name(oleDataReader_Connection(intRecordset))

                Case "<LINK_DB_PASSWORD>"

                    DBIndex_Field_Name = Index_Field_Name_LINK

                Case "<DATA_DB_PASSWORD>"

                    DBIndex_Field_Name = Index_Field_Name_DATA

                Case "<DATB_DB_PASSWORD>"

                    DBIndex_Field_Name = Index_Field_Name_DATB

                Case "<DATC_DB_PASSWORD>"

                    DBIndex_Field_Name = Index_Field_Name_DATC

                Case "<DATD_DB_PASSWORD>"

                    DBIndex_Field_Name = Index_Field_Name_DATD

                Case "<DATE_DB_PASSWORD>"

                    DBIndex_Field_Name = Index_Field_Name_DATE

                Case Else

                    DBIndex_Field_Name = Index_Field_Name_SYS

            End Select

            Select Case strComparison

                ' For < and <= every index column sorts descending, so the first row read is the
                ' largest key not above the target, the nearest match from below. Columns are
                ' appended for ordinals 1, 2, 3 and onward until one is missing.
                Case "<", "<="

                    If DBIndex_Field_Name.ContainsKey(strTableIndex + vbCr + intKey.ToString) Then

                        strOrder = DBIndex_Field_Name.Item(strTableIndex + vbCr + intKey.ToString) + " DESC"

                        intKey += 1

                        Do While DBIndex_Field_Name.ContainsKey(strTableIndex + vbCr + intKey.ToString)

                            strOrder += ", " + DBIndex_Field_Name.Item(strTableIndex + vbCr + intKey.ToString) + " DESC"

                            intKey += 1

                        Loop

                    End If

                    strOrder = " ORDER BY " + strOrder

                Case ">", ">="

                    ' For > and >= columns sort ascending, so the first row read is the nearest
                    ' key at or above the target.
                    If DBIndex_Field_Name.ContainsKey(strTableIndex + vbCr + intKey.ToString) Then

                        strOrder = DBIndex_Field_Name.Item(strTableIndex + vbCr + intKey.ToString)

                        intKey += 1

                        Do While DBIndex_Field_Name.ContainsKey(strTableIndex + vbCr + intKey.ToString)

                            strOrder += ", " + DBIndex_Field_Name.Item(strTableIndex + vbCr + intKey.ToString)

                            intKey += 1

                        Loop

                    End If

                    strOrder = " ORDER BY " + strOrder

                ' Any other comparison, such as =, adds no ORDER BY, so the provider decides the
                ' row order.
                Case Else

            End Select

            ' blnLastKey turns True on the first key that produces a clause. Because the calls run
            ' from key 13 down, that is the highest-numbered supplied key.
            Dim blnLastKey As Boolean = False
            Dim intLastKey As Integer = oleDataReader_Index_Field(intRecordset)

            ' Calls run from key 13 down to key 1 because Seek_Recordset_Where puts each new
            ' clause in front, which leaves the final text in ascending key order.
            If objKey13 IsNot Nothing Then strWhere = Seek_Recordset_Where(strWhere, DBIndex_Field_Name, blnLastKey, intLastKey, strComparison, strTableIndex + vbCr, 13, objKey13)
            If objKey12 IsNot Nothing Then strWhere = Seek_Recordset_Where(strWhere, DBIndex_Field_Name, blnLastKey, intLastKey, strComparison, strTableIndex + vbCr, 12, objKey12)
            If objKey11 IsNot Nothing Then strWhere = Seek_Recordset_Where(strWhere, DBIndex_Field_Name, blnLastKey, intLastKey, strComparison, strTableIndex + vbCr, 11, objKey11)
            If objKey10 IsNot Nothing Then strWhere = Seek_Recordset_Where(strWhere, DBIndex_Field_Name, blnLastKey, intLastKey, strComparison, strTableIndex + vbCr, 10, objKey10)
            If objKey9 IsNot Nothing Then strWhere = Seek_Recordset_Where(strWhere, DBIndex_Field_Name, blnLastKey, intLastKey, strComparison, strTableIndex + vbCr, 9, objKey9)
            If objKey8 IsNot Nothing Then strWhere = Seek_Recordset_Where(strWhere, DBIndex_Field_Name, blnLastKey, intLastKey, strComparison, strTableIndex + vbCr, 8, objKey8)
            If objKey7 IsNot Nothing Then strWhere = Seek_Recordset_Where(strWhere, DBIndex_Field_Name, blnLastKey, intLastKey, strComparison, strTableIndex + vbCr, 7, objKey7)
            If objKey6 IsNot Nothing Then strWhere = Seek_Recordset_Where(strWhere, DBIndex_Field_Name, blnLastKey, intLastKey, strComparison, strTableIndex + vbCr, 6, objKey6)
            If objKey5 IsNot Nothing Then strWhere = Seek_Recordset_Where(strWhere, DBIndex_Field_Name, blnLastKey, intLastKey, strComparison, strTableIndex + vbCr, 5, objKey5)
            If objKey4 IsNot Nothing Then strWhere = Seek_Recordset_Where(strWhere, DBIndex_Field_Name, blnLastKey, intLastKey, strComparison, strTableIndex + vbCr, 4, objKey4)
            If objKey3 IsNot Nothing Then strWhere = Seek_Recordset_Where(strWhere, DBIndex_Field_Name, blnLastKey, intLastKey, strComparison, strTableIndex + vbCr, 3, objKey3)
            If objKey2 IsNot Nothing Then strWhere = Seek_Recordset_Where(strWhere, DBIndex_Field_Name, blnLastKey, intLastKey, strComparison, strTableIndex + vbCr, 2, objKey2)
            If objKey1 IsNot Nothing Then strWhere = Seek_Recordset_Where(strWhere, DBIndex_Field_Name, blnLastKey, intLastKey, strComparison, strTableIndex + vbCr, 1, objKey1)

            ' Parameters are added in ascending key order, matching the left-to-right order of the
            ' ? markers; OLE DB binds ? markers by position, not by name.
            Dim objKeys() As Object = {objKey1, objKey2, objKey3, objKey4, objKey5, objKey6, objKey7, objKey8, objKey9, objKey10, objKey11, objKey12, objKey13}

            For intKeyIndex As Integer = 1 To objKeys.Length

                ' Applies the same two tests as Seek_Recordset_Where (value not Nothing, column
                ' cached), so the number of parameters equals the number of markers.
                If objKeys(intKeyIndex - 1) IsNot Nothing AndAlso DBIndex_Field_Name.ContainsKey(strTableIndex + vbCr + intKeyIndex.ToString) Then

                    Add_Field_Parameter(oleCmd, DBIndex_Field_Name.Item(strTableIndex + vbCr + intKeyIndex.ToString), objKeys(intKeyIndex - 1))

                End If

            Next

            ' For example, keys 1 and 2 with ">=" and Index_Field 0 on columns ItemNo and LineNo
            ' give SELECT * FROM T110Item WHERE ItemNo = ? AND LineNo >= ? ORDER BY ItemNo,
            ' LineNo.
            oleCmd.CommandText = "SELECT * FROM " + oleDataReader_Name(intRecordset) + " WHERE " + strWhere + strOrder
            ' Stored so Recordset_RecordCount can re-run the same query.
            oleDataReader_CommandText(intRecordset) = oleCmd.CommandText

            ' Closes the slot's previous reader before replacing it, so it is not left open on the
            ' connection.
            If Not IsNothing(oleDataReader(intRecordset)) Then

                If Not oleDataReader(intRecordset).IsClosed Then

                    oleDataReader(intRecordset).Close()

                End If

            End If

            oleDataReader(intRecordset) = oleCmd.ExecuteReader()
            ' Keeps the command with its parameters so Recordset_RecordCount can replay them.
            oleDataReader_Command(intRecordset) = oleCmd

            ' Reads the first row at once. EOFBOF becomes True when nothing matched; otherwise
            ' field reads go to this row.
            oleDataReader_EOFBOF(intRecordset) = Not oleDataReader(intRecordset).Read()

        Catch exSystemException As Exception

            _myEventlog.WriteEntry(exSystemException.Message, EventLogEntryType.Warning, 1)
            _myFilelog.Append(exSystemException.Message, EventLogEntryType.Warning, 1)
            _myMessagelog.Show(exSystemException.Message, EventLogEntryType.Warning, 1)
            Throw

        End Try

    End Sub

#End Region

#Region " Seek_Recordset_Where Function "

    ''' <summary>
    ''' Puts one key's clause in front of strWhere and returns the new text. The first key with a
    ''' cached column gets strComparison and sets blnLastKey through ByRef; each later,
    ''' lower-numbered key gets = unless intLastKey is positive and no greater than that key's
    ''' number. A key with no cached column leaves strWhere unchanged.
    ''' </summary>
    Private Function Seek_Recordset_Where(ByVal strWhere As String,
                                          ByVal Index_Field_Name As Dictionary(Of String, String),
                                          ByRef blnLastKey As Boolean,
                                          ByVal intLastKey As Integer,
                                          ByVal strComparison As String,
                                          ByVal strKey As String,
                                          ByVal intKey As Integer,
                                          ByVal objKey As Object) As String

        Try

            Dim strLastComparison As String = "="

            If Index_Field_Name.ContainsKey(strKey + intKey.ToString) Then

                If Not blnLastKey Then

                    blnLastKey = True
                    strLastComparison = strComparison

                Else

                    ' With comparison > and keys 3, 2, 1: if intLastKey is 1, all three get >; if
                    ' it is 2, keys 3 and 2 get > and key 1 gets =; if it is 0, only key 3 gets >.
                    If intLastKey > 0 And intLastKey <= intKey Then

                        strLastComparison = strComparison

                    End If

                End If

                If Not String.IsNullOrEmpty(strWhere) Then

                    strWhere = " AND " + strWhere

                End If

                ' For example, after key 2 produced "LineNo >= ?", key 1 compared with = produces
                ' "ItemNo = ? AND LineNo >= ?".
                strWhere = Index_Field_Name.Item(strKey + intKey.ToString) + " " + strLastComparison + " ?" + strWhere

            End If

            Return strWhere

        Catch exSystemException As Exception

            _myEventlog.WriteEntry(exSystemException.Message, EventLogEntryType.Warning, 1)
            _myFilelog.Append(exSystemException.Message, EventLogEntryType.Warning, 1)
            _myMessagelog.Show(exSystemException.Message, EventLogEntryType.Warning, 1)
            Throw

        End Try

    End Function

    ''' <summary>
    ''' Adds one positional parameter for a value compared with strField. Fields whose names begin
    ''' with a, e or m are sent as text through ToString; all others pass the object as is and let
    ''' AddWithValue infer the type. An empty field name throws on Substring, and a Nothing value
    ''' for an a, e or m field throws NullReferenceException.
    ''' </summary>
    Private Sub Add_Field_Parameter(ByVal oleCmd As System.Data.OleDb.OleDbCommand, ByVal strField As String, ByVal objValue As Object)

        Select Case strField.Substring(0, 1).ToLower

            Case "a", "e", "m"

                oleCmd.Parameters.AddWithValue("?", objValue.ToString)

            Case Else

                oleCmd.Parameters.AddWithValue("?", objValue)

        End Select

    End Sub

#End Region

#Region " Recordset_Name Property "

    ''' <summary>
    ''' Table name bound by OpenRecordset, or empty after Close_Recordset.
    ''' </summary>
    Public ReadOnly Property Recordset_Name(ByVal intRecordset As Integer) As String

        Get

            Try

                Return oleDataReader_Name(intRecordset)

            Catch exSystemException As Exception

                _myEventlog.WriteEntry(exSystemException.Message, EventLogEntryType.Warning, 1)
                _myFilelog.Append(exSystemException.Message, EventLogEntryType.Warning, 1)
                _myMessagelog.Show(exSystemException.Message, EventLogEntryType.Warning, 1)
                Throw

            End Try

        End Get

    End Property

#End Region

#Region " Recordset_NoMatch Property "

    ''' <summary>
    ''' True when the slot's last query returned no rows at all. Unlike Recordset_EOF, it does not
    ''' change as MoveNext_Recordset advances. It throws NullReferenceException if no query has run
    ''' yet for the slot.
    ''' </summary>
    Public ReadOnly Property Recordset_NoMatch(ByVal intRecordset As Integer) As Boolean

        Get

            Try

                Return Not oleDataReader(intRecordset).HasRows

            Catch exSystemException As Exception

                _myEventlog.WriteEntry(exSystemException.Message, EventLogEntryType.Warning, 1)
                _myFilelog.Append(exSystemException.Message, EventLogEntryType.Warning, 1)
                _myMessagelog.Show(exSystemException.Message, EventLogEntryType.Warning, 1)
                Throw

            End Try

        End Get

    End Property

#End Region

    ''' <summary>
    ''' Returns a field value and prefers values staged with Recordset_Field_SetValue while an
    ''' AddNew or Edit is pending. The staged-value lookup uses strField exactly as given, so its
    ''' case must match what was staged.
    ''' </summary>
    Public Function Recordset_Field_GetValue(ByVal intRecordset As Integer, ByVal strField As String) As Object

        Try

            Select Case oleDataReader_UPDATE(intRecordset)

                Case "AddNew"

                    ' A staged value wins over both the defaults and the reader, so a field set
                    ' earlier returns what was set.
                    If Field_SetValue.ContainsKey(intRecordset.ToString + vbCr + strField) Then

                        Return Field_SetValue.Item(intRecordset.ToString + vbCr + strField)

                    End If

                    ' With no staged value for a new row, the default depends on the first letter
                    ' of the field name: "" for a, e and m, today's date for d, and 0 for anything
                    ' else.
                    Select Case strField.Substring(0, 1).ToLower

                        Case "a", "e", "m"

                            Return ""

                        Case "d"

                            Return Today

                        Case Else

                            Return 0

                    End Select

                Case "Edit"

                    If Field_SetValue.ContainsKey(intRecordset.ToString + vbCr + strField) Then

                        Return Field_SetValue.Item(intRecordset.ToString + vbCr + strField)

                    End If

                    ' During an Edit, unstaged fields come from the reader's current row, which
                    ' holds the values from before the edit.
                    Return oleDataReader(intRecordset).Item(strField)

                Case Else

                    ' With no pending mode the value comes straight from the reader, so the reader
                    ' must be on a row (EOF False). A NULL column comes back as DBNull.Value.
                    Return oleDataReader(intRecordset).Item(strField)

            End Select

        Catch exSystemException As Exception

            _myEventlog.WriteEntry(exSystemException.Message, EventLogEntryType.Warning, 1)
            _myFilelog.Append(exSystemException.Message, EventLogEntryType.Warning, 1)
            _myMessagelog.Show(exSystemException.Message, EventLogEntryType.Warning, 1)
            Throw

        End Try

    End Function

    ''' <summary>
    ''' Stages a value for the pending AddNew or Edit, replacing any earlier value for the same
    ''' field. Nothing reaches the database until Update_Recordset. Values staged with no mode set
    ''' are dropped by the next AddNew_Recordset or Edit_Recordset. It returns True or throws.
    ''' </summary>
    Public Function Recordset_Field_SetValue(ByVal intRecordset As Integer, ByVal strField As String, ByRef objValue As Object) As Boolean

        Try

            ' The key holds the field name exactly as passed, and Update_Recordset uses that same
            ' text as the column name in the SQL.
            If Field_SetValue.ContainsKey(intRecordset.ToString + vbCr + strField) Then

                Field_SetValue.Item(intRecordset.ToString + vbCr + strField) = objValue

            Else

                Field_SetValue.Add(intRecordset.ToString + vbCr + strField, objValue)

            End If

            Return True

        Catch exSystemException As Exception

            _myEventlog.WriteEntry(exSystemException.Message, EventLogEntryType.Warning, 1)
            _myFilelog.Append(exSystemException.Message, EventLogEntryType.Warning, 1)
            _myMessagelog.Show(exSystemException.Message, EventLogEntryType.Warning, 1)
            Throw

        End Try

    End Function

    Protected daoSystemDB As String

    Public Property SystemDB As String

        Get

            Return daoSystemDB

        End Get

        Set(value As String)

            daoSystemDB = value

        End Set

    End Property

#Region " Recordset_MoveFirst Method "

    ''' <summary>
    ''' Re-queries the table ordered ascending by every cached column of the current index and reads
    ''' the first row. Any WHERE from an earlier seek is dropped.
    ''' </summary>
    Public Sub MoveFirst_Recordset(ByVal intRecordset As Integer)

        Try

            Dim oleCmd As System.Data.OleDb.OleDbCommand
            oleCmd = oleConnection(oleDataReader_Connection(intRecordset)).CreateCommand

            ' The map key uses the first four characters of the table name, as in Seek_Recordset.
            Dim strTableIndex As String = oleDataReader_Name(intRecordset).Substring(0, 4).ToLower

            If strTableIndex.Length > 4 Then

                oleCmd.CommandText = strTableIndex

            Else

                strTableIndex += vbCr + oleDataReader_Index(intRecordset).ToLower

                Dim strOrder As String = ""
                Dim intKey As Integer = 1
                Dim DBIndex_Field_Name As Dictionary(Of String, String)

                Select Case oleConnection_Name(oleDataReader_Connection(intRecordset))

                    Case "<LINK_DB_PASSWORD>"

                        DBIndex_Field_Name = Index_Field_Name_LINK

                    Case "<DATA_DB_PASSWORD>"

                        DBIndex_Field_Name = Index_Field_Name_DATA

                    Case "<DATB_DB_PASSWORD>"

                        DBIndex_Field_Name = Index_Field_Name_DATB

                    Case "<DATC_DB_PASSWORD>"

                        DBIndex_Field_Name = Index_Field_Name_DATC

                    Case "<DATD_DB_PASSWORD>"

                        DBIndex_Field_Name = Index_Field_Name_DATD

                    Case "<DATE_DB_PASSWORD>"

                        DBIndex_Field_Name = Index_Field_Name_DATE

                    Case Else

                        DBIndex_Field_Name = Index_Field_Name_SYS

                End Select

                ' Collects columns by ordinal 1, 2, 3 and onward until the first gap. For example,
                ' ItemNo and LineNo give ORDER BY ItemNo, LineNo.
                If DBIndex_Field_Name.ContainsKey(strTableIndex + vbCr + intKey.ToString) Then

                    strOrder = DBIndex_Field_Name.Item(strTableIndex + vbCr + intKey.ToString)

                    intKey += 1

                    Do While DBIndex_Field_Name.ContainsKey(strTableIndex + vbCr + intKey.ToString)

                        strOrder += ", " + DBIndex_Field_Name.Item(strTableIndex + vbCr + intKey.ToString)

                        intKey += 1

                    Loop

                End If

                ' The new text replaces the stored query, and the new command has no parameters,
                ' so Recordset_RecordCount then counts the whole table.
                oleCmd.CommandText = "SELECT * FROM " + oleDataReader_Name(intRecordset) + " ORDER BY " + strOrder

            End If

            oleDataReader_CommandText(intRecordset) = oleCmd.CommandText

            If Not IsNothing(oleDataReader(intRecordset)) Then

                If Not oleDataReader(intRecordset).IsClosed Then

                    oleDataReader(intRecordset).Close()

                End If

            End If

            oleDataReader(intRecordset) = oleCmd.ExecuteReader()
            oleDataReader_Command(intRecordset) = oleCmd

            ' EOFBOF is True for an empty table.
            oleDataReader_EOFBOF(intRecordset) = Not oleDataReader(intRecordset).Read()

        Catch exSystemException As Exception

            _myEventlog.WriteEntry(exSystemException.Message, EventLogEntryType.Warning, 1)
            _myFilelog.Append(exSystemException.Message, EventLogEntryType.Warning, 1)
            _myMessagelog.Show(exSystemException.Message, EventLogEntryType.Warning, 1)
            Throw

        End Try

    End Sub

#End Region

#Region " Recordset_MoveLast Method "

    ''' <summary>
    ''' Same query as MoveFirst_Recordset but with every column descending, so the first row read is
    ''' the last in index order and MoveNext_Recordset then walks backward through the index.
    ''' </summary>
    Public Sub MoveLast_Recordset(ByVal intRecordset As Integer)

        Try

            Dim oleCmd As System.Data.OleDb.OleDbCommand
            oleCmd = oleConnection(oleDataReader_Connection(intRecordset)).CreateCommand

            Dim strTableIndex As String = oleDataReader_Name(intRecordset).Substring(0, 4).ToLower

            If strTableIndex.Length > 4 Then

                oleCmd.CommandText = strTableIndex

            Else

                strTableIndex += vbCr + oleDataReader_Index(intRecordset).ToLower

                Dim strOrder As String = ""
                Dim intKey As Integer = 1
                Dim DBIndex_Field_Name As Dictionary(Of String, String)

                Select Case oleConnection_Name(oleDataReader_Connection(intRecordset))

                    Case "<LINK_DB_PASSWORD>"

                        DBIndex_Field_Name = Index_Field_Name_LINK

                    Case "<DATA_DB_PASSWORD>"

                        DBIndex_Field_Name = Index_Field_Name_DATA

                    Case "<DATB_DB_PASSWORD>"

                        DBIndex_Field_Name = Index_Field_Name_DATB

                    Case "<DATC_DB_PASSWORD>"

                        DBIndex_Field_Name = Index_Field_Name_DATC

                    Case "<DATD_DB_PASSWORD>"

                        DBIndex_Field_Name = Index_Field_Name_DATD

                    Case "<DATE_DB_PASSWORD>"

                        DBIndex_Field_Name = Index_Field_Name_DATE

                    Case Else

                        DBIndex_Field_Name = Index_Field_Name_SYS

                End Select

                If DBIndex_Field_Name.ContainsKey(strTableIndex + vbCr + intKey.ToString) Then

                    ' For example, ItemNo and LineNo give ORDER BY ItemNo DESC, LineNo DESC.
                    strOrder = DBIndex_Field_Name.Item(strTableIndex + vbCr + intKey.ToString) + " DESC"

                    intKey += 1

                    Do While DBIndex_Field_Name.ContainsKey(strTableIndex + vbCr + intKey.ToString)

                        strOrder += ", " + DBIndex_Field_Name.Item(strTableIndex + vbCr + intKey.ToString) + " DESC"

                        intKey += 1

                    Loop

                End If

                oleCmd.CommandText = "SELECT * FROM " + oleDataReader_Name(intRecordset) + " ORDER BY " + strOrder

            End If

            oleDataReader_CommandText(intRecordset) = oleCmd.CommandText

            If Not IsNothing(oleDataReader(intRecordset)) Then

                If Not oleDataReader(intRecordset).IsClosed Then

                    oleDataReader(intRecordset).Close()

                End If

            End If

            oleDataReader(intRecordset) = oleCmd.ExecuteReader()

            oleDataReader_Command(intRecordset) = oleCmd

            oleDataReader_EOFBOF(intRecordset) = Not oleDataReader(intRecordset).Read()

        Catch exSystemException As Exception

            _myEventlog.WriteEntry(exSystemException.Message, EventLogEntryType.Warning, 1)
            _myFilelog.Append(exSystemException.Message, EventLogEntryType.Warning, 1)
            _myMessagelog.Show(exSystemException.Message, EventLogEntryType.Warning, 1)
            Throw

        End Try

    End Sub

#End Region

#Region " Recordset_MoveNext Method "

    ''' <summary>
    ''' Advances the forward-only reader by one row. After the last row, Read returns False and
    ''' EOFBOF becomes True.
    ''' </summary>
    Public Sub MoveNext_Recordset(ByVal intRecordset As Integer)

        Try

            oleDataReader_EOFBOF(intRecordset) = Not oleDataReader(intRecordset).Read()

        Catch exSystemException As Exception

            _myEventlog.WriteEntry(exSystemException.Message, EventLogEntryType.Warning, 1)
            _myFilelog.Append(exSystemException.Message, EventLogEntryType.Warning, 1)
            _myMessagelog.Show(exSystemException.Message, EventLogEntryType.Warning, 1)
            Throw

        End Try

    End Sub

#End Region

#Region " Recordset_MovePrevious Method "

    Public Sub MovePrevious_Recordset(ByVal intRecordset As Integer)

        Try

            oleDataReader_EOFBOF(intRecordset) = Not oleDataReader(intRecordset).Read()

        Catch exSystemException As Exception

            _myEventlog.WriteEntry(exSystemException.Message, EventLogEntryType.Warning, 1)
            _myFilelog.Append(exSystemException.Message, EventLogEntryType.Warning, 1)
            _myMessagelog.Show(exSystemException.Message, EventLogEntryType.Warning, 1)
            Throw

        End Try

    End Sub

#End Region

#Region " Recordset_EOF Property "

    ''' <summary>
    ''' Returns the result of the most recent Read by Seek_Recordset, a Move method or
    ''' MoveNext_Recordset.
    ''' </summary>
    Public ReadOnly Property Recordset_EOF(ByVal intRecordset As Integer) As Boolean

        Get

            Try

                Return oleDataReader_EOFBOF(intRecordset)

            Catch exSystemException As Exception

                _myEventlog.WriteEntry(exSystemException.Message, EventLogEntryType.Warning, 1)
                _myFilelog.Append(exSystemException.Message, EventLogEntryType.Warning, 1)
                _myMessagelog.Show(exSystemException.Message, EventLogEntryType.Warning, 1)
                Throw

            End Try

        End Get

    End Property

#End Region

#Region " Recordset_BOF Property "

    Public ReadOnly Property Recordset_BOF(ByVal intRecordset As Integer) As Boolean

        Get

            Try

                Return oleDataReader_EOFBOF(intRecordset)

            Catch exSystemException As Exception

                _myEventlog.WriteEntry(exSystemException.Message, EventLogEntryType.Warning, 1)
                _myFilelog.Append(exSystemException.Message, EventLogEntryType.Warning, 1)
                _myMessagelog.Show(exSystemException.Message, EventLogEntryType.Warning, 1)
                Throw

            End Try

        End Get

    End Property

#End Region

#Region " Recordset_RecordCount Property "

    ''' <summary>
    ''' Counts rows by re-running the slot's stored SQL on a separate command and reading to the
    ''' end, so the slot's own reader keeps its position. The cost grows with the number of rows
    ''' returned.
    ''' </summary>
    Public ReadOnly Property Recordset_RecordCount(ByVal intRecordset As Integer) As Integer

        Get

            Try

                Dim oleCmd As System.Data.OleDb.OleDbCommand = oleConnection(oleDataReader_Connection(intRecordset)).CreateCommand

                ' Empty text, as Close_Recordset leaves it, makes ExecuteReader throw; the catch
                ' logs the error and rethrows it.
                Dim strSQL As String = oleDataReader_CommandText(intRecordset)

                oleCmd.CommandText = strSQL
                ' Copies each parameter's name and value instead of moving the object, because an
                ' OleDbParameter held by one command's collection cannot be added to another.
                ' Copying in collection order keeps the positional binding intact.
                For Each oleParameter As System.Data.OleDb.OleDbParameter In oleDataReader_Command(intRecordset).Parameters
                    oleCmd.Parameters.AddWithValue(oleParameter.ParameterName, oleParameter.Value)
                Next
                Dim oleDtr As System.Data.OleDb.OleDbDataReader = oleCmd.ExecuteReader
                oleCmd.Dispose()

                Dim intCount As Integer

                ' intCount starts at 0, so an empty result returns 0.
                Do While oleDtr.Read
                    intCount += 1
                Loop
                oleDtr.Close()

                Return intCount

            Catch exSystemException As Exception

                _myEventlog.WriteEntry(exSystemException.Message, EventLogEntryType.Warning, 1)
                _myFilelog.Append(exSystemException.Message, EventLogEntryType.Warning, 1)
                _myMessagelog.Show(exSystemException.Message, EventLogEntryType.Warning, 1)
                Throw

            End Try

        End Get

    End Property

#End Region

#Region " Database_Name Property "

    ''' <summary>
    ''' Returns the Data Source path stored by OpenDatabase, or an empty string after
    ''' Close_Database.
    ''' </summary>
    Public ReadOnly Property Database_Name(ByVal intDatabase As Integer) As String

        Get

            Try

                Return oleConnection_Source(intDatabase)

            Catch exSystemException As Exception

                _myEventlog.WriteEntry(exSystemException.Message, EventLogEntryType.Warning, 1)
                _myFilelog.Append(exSystemException.Message, EventLogEntryType.Warning, 1)
                _myMessagelog.Show(exSystemException.Message, EventLogEntryType.Warning, 1)
                Throw

            End Try

        End Get

    End Property

#End Region

#Region " Delete_Recordset Method "

    ''' <summary>
    ''' Deletes the reader's current row by matching every cached column of the current index
    ''' against that row's values. A non-unique index therefore deletes every row that shares those
    ''' values. The reader is not re-read afterwards and still holds the deleted row's values.
    ''' </summary>
    Public Sub Delete_Recordset(ByVal intRecordset As Integer)

        Try

            Dim oleCmd As System.Data.OleDb.OleDbCommand
            oleCmd = oleConnection(oleDataReader_Connection(intRecordset)).CreateCommand

            Dim strTableIndex As String
            ' Builds the same four-character table and index key as Seek_Recordset.
            strTableIndex = oleDataReader_Name(intRecordset).Substring(0, 4).ToLower
            strTableIndex += vbCr + oleDataReader_Index(intRecordset).ToLower

            Dim strOrder As String = ""
            Dim intKey As Integer = 1
            Dim DBIndex_Field_Name As Dictionary(Of String, String)

            Select Case oleConnection_Name(oleDataReader_Connection(intRecordset))

                Case "<LINK_DB_PASSWORD>"

                    DBIndex_Field_Name = Index_Field_Name_LINK

                Case "<DATA_DB_PASSWORD>"

                    DBIndex_Field_Name = Index_Field_Name_DATA

                Case "<DATB_DB_PASSWORD>"

                    DBIndex_Field_Name = Index_Field_Name_DATB

                Case "<DATC_DB_PASSWORD>"

                    DBIndex_Field_Name = Index_Field_Name_DATC

                Case "<DATD_DB_PASSWORD>"

                    DBIndex_Field_Name = Index_Field_Name_DATD

                Case "<DATE_DB_PASSWORD>"

                    DBIndex_Field_Name = Index_Field_Name_DATE

                Case Else

                    DBIndex_Field_Name = Index_Field_Name_SYS

            End Select

            If DBIndex_Field_Name.ContainsKey(strTableIndex + vbCr + intKey.ToString) Then

                strOrder = DBIndex_Field_Name.Item(strTableIndex + vbCr + intKey.ToString)

                intKey += 1

                Do While DBIndex_Field_Name.ContainsKey(strTableIndex + vbCr + intKey.ToString)

                    strOrder += ", " + DBIndex_Field_Name.Item(strTableIndex + vbCr + intKey.ToString)

                    intKey += 1

                Loop

            End If

            ' Rebuilds the WHERE clause from ordinal 1, using the same walk that stops at the
            ' first missing ordinal.
            Dim strWhere As String = ""

            intKey = 1

            If DBIndex_Field_Name.ContainsKey(strTableIndex + vbCr + intKey.ToString) Then

                strWhere = DBIndex_Field_Name.Item(strTableIndex + vbCr + intKey.ToString) + " = ?"
                ' The parameter value is read from the reader's current row for that column, so
                ' the reader must be on a row; with EOF True this throws.
                Add_Field_Parameter(oleCmd, DBIndex_Field_Name.Item(strTableIndex + vbCr + intKey.ToString), _
                                    oleDataReader(intRecordset).Item(DBIndex_Field_Name.Item(strTableIndex + vbCr + intKey.ToString)))

                intKey += 1

                Do While DBIndex_Field_Name.ContainsKey(strTableIndex + vbCr + intKey.ToString)

                    strWhere += " AND " + _
                                DBIndex_Field_Name.Item(strTableIndex + vbCr + intKey.ToString) + " = ?"
                    Add_Field_Parameter(oleCmd, DBIndex_Field_Name.Item(strTableIndex + vbCr + intKey.ToString), _
                                        oleDataReader(intRecordset).Item(DBIndex_Field_Name.Item(strTableIndex + vbCr + intKey.ToString)))

                    intKey += 1

                Loop

            End If

            ' For example, index columns ItemNo and LineNo give DELETE FROM T110Item WHERE ItemNo
            ' = ? AND LineNo = ?, with both values taken from the current row.
            oleCmd.CommandText = "DELETE FROM " + oleDataReader_Name(intRecordset) + " WHERE " + strWhere

            Dim intCount As Integer = oleCmd.ExecuteNonQuery()

            oleCmd.Dispose()

        Catch exSystemException As Exception

            _myEventlog.WriteEntry(exSystemException.Message, EventLogEntryType.Warning, 1)
            _myFilelog.Append(exSystemException.Message, EventLogEntryType.Warning, 1)
            _myMessagelog.Show(exSystemException.Message, EventLogEntryType.Warning, 1)
            Throw

        End Try

    End Sub

#End Region

#Region " Recordset_AddNew Method "

    ''' <summary>
    ''' Starts a new row for the slot. It drops the slot's staged values and sets the mode to
    ''' AddNew, after which Recordset_Field_GetValue returns defaults until fields are staged.
    ''' </summary>
    Public Sub AddNew_Recordset(ByVal intRecordset As Integer)

        Try

            Dim alUpdate As New System.Collections.Generic.Dictionary(Of String, String)
            ' Matching keys go into a separate dictionary first because removing from
            ' Field_SetValue while enumerating its Keys would throw InvalidOperationException. A
            ' key matches only if it starts with the slot number followed by vbCr.
            For Each strUpdate As String In Field_SetValue.Keys

                If strUpdate.IndexOf(intRecordset.ToString + vbCr) = 0 Then
                    alUpdate.Add(strUpdate, strUpdate)
                End If

            Next
            For Each strUpdate As String In alUpdate.Keys
                Field_SetValue.Remove(strUpdate)
            Next
            ' The mode is set only after the staged values have been cleared.
            oleDataReader_UPDATE(intRecordset) = "AddNew"

        Catch exSystemException As Exception

            _myEventlog.WriteEntry(exSystemException.Message, EventLogEntryType.Warning, 1)
            _myFilelog.Append(exSystemException.Message, EventLogEntryType.Warning, 1)
            _myMessagelog.Show(exSystemException.Message, EventLogEntryType.Warning, 1)
            Throw

        End Try

    End Sub

#End Region

#Region " Recordset_Edit Method "

    ''' <summary>
    ''' Starts an edit of the current row. It clears the slot's staged values and sets the mode to
    ''' Edit, so reads return staged values over the reader's row.
    ''' </summary>
    Public Sub Edit_Recordset(ByVal intRecordset As Integer)

        Try

            Dim alUpdate As New System.Collections.Generic.Dictionary(Of String, String)
            For Each strUpdate As String In Field_SetValue.Keys

                If strUpdate.IndexOf(intRecordset.ToString + vbCr) = 0 Then
                    alUpdate.Add(strUpdate, strUpdate)
                End If

            Next
            For Each strUpdate As String In alUpdate.Keys
                Field_SetValue.Remove(strUpdate)
            Next
            oleDataReader_UPDATE(intRecordset) = "Edit"

        Catch exSystemException As Exception

            _myEventlog.WriteEntry(exSystemException.Message, EventLogEntryType.Warning, 1)
            _myFilelog.Append(exSystemException.Message, EventLogEntryType.Warning, 1)
            _myMessagelog.Show(exSystemException.Message, EventLogEntryType.Warning, 1)
            Throw

        End Try

    End Sub

#End Region

#Region " Recordset_Update Method "

    ''' <summary>
    ''' Writes the pending AddNew or Edit from the slot's staged values, then clears the mode.
    ''' intUpdateType and blnForce are not read. Staged values stay in Field_SetValue until the next
    ''' AddNew_Recordset or Edit_Recordset clears them.
    ''' </summary>
    Public Sub Update_Recordset(ByVal intRecordset As Integer, Optional ByVal intUpdateType As Integer = 1, Optional ByVal blnForce As Boolean = False)

        Try

            Dim oleCmd As System.Data.OleDb.OleDbCommand
            oleCmd = oleConnection(oleDataReader_Connection(intRecordset)).CreateCommand()

            Dim intCount As Integer

            Select Case oleDataReader_UPDATE(intRecordset)

                Case "AddNew"
                    Dim strInsert_Field As String = ""
                    Dim strInsert_Value As String = ""
                    ' Builds the column list and the value list in a single pass so they stay
                    ' aligned. Dictionary key order sets the column order, and both lists follow
                    ' it.
                    For Each strUpdate As String In Field_SetValue.Keys
                        If strUpdate.IndexOf(intRecordset.ToString + vbCr) = 0 Then
                            ' The field name is the key with the slot number and vbCr removed; for
                            ' example, 3 & vbCr & "AName" gives AName.
                            Dim strSeekField As String = strUpdate.Substring((intRecordset.ToString + vbCr).Length)
                            ' A staged Nothing is skipped entirely, so that column is left out of
                            ' the statement.
                            If Not Field_SetValue.Item(strUpdate) Is Nothing Then
                                ' The first accepted field is written without a leading comma and
                                ' later ones with ", ".
                                If String.IsNullOrEmpty(strInsert_Field) Then
                                    ' The first letter of the field name sets the type: a, e, m
                                    ' text; d date; i Short; s Single; o Double; l Long; c
                                    ' Decimal; y Byte. For the typed letters, a value that does
                                    ' not parse is skipped. The value branch below applies the
                                    ' same test, so a skipped column also gets no value.
                                    Select Case strSeekField.Substring(0, 1).ToLower
                                        Case "a", "e", "m"
                                            strInsert_Field = strSeekField
                                        Case "d"
                                            Dim strField_SetValue As String = Field_SetValue.Item(strUpdate).ToString
                                            Dim dtmDate As DateTime
                                            ' TryParse uses the current culture, so whether a text
                                            ' such as a date is accepted depends on the machine's
                                            ' regional settings.
                                            If DateTime.TryParse(strField_SetValue, dtmDate) Then
                                                strInsert_Field = strSeekField
                                            End If
                                        Case "i"
                                            Dim strField_SetValue As String = Field_SetValue.Item(strUpdate).ToString
                                            Dim stiShort As Short
                                            If Short.TryParse(strField_SetValue, stiShort) Then
                                                strInsert_Field = strSeekField
                                            End If
                                        Case "s"
                                            Dim strField_SetValue As String = Field_SetValue.Item(strUpdate).ToString
                                            Dim sngFloat As Single
                                            If Single.TryParse(strField_SetValue, sngFloat) Then
                                                strInsert_Field = strSeekField
                                            End If
                                        Case "o"
                                            Dim strField_SetValue As String = Field_SetValue.Item(strUpdate).ToString
                                            Dim dblDouble As Double
                                            If Double.TryParse(strField_SetValue, dblDouble) Then
                                                strInsert_Field = strSeekField
                                            End If
                                        Case "l"
                                            Dim strField_SetValue As String = Field_SetValue.Item(strUpdate).ToString
                                            Dim lngLong As Long
                                            If Long.TryParse(strField_SetValue, lngLong) Then
                                                strInsert_Field = strSeekField
                                            End If
                                        Case "c"
                                            Dim strField_SetValue As String = Field_SetValue.Item(strUpdate).ToString
                                            Dim decDecimal As Decimal
                                            If Decimal.TryParse(strField_SetValue, decDecimal) Then
                                                strInsert_Field = strSeekField
                                            End If
                                        Case "y"
                                            Dim strField_SetValue As String = Field_SetValue.Item(strUpdate).ToString
                                            Dim bytByte As Byte
                                            If Byte.TryParse(strField_SetValue, bytByte) Then
                                                strInsert_Field = strSeekField
                                            End If
                                        ' Other prefixes are always included, and their values are
                                        ' bound as positional parameters below.
                                        Case Else
                                            strInsert_Field = strSeekField
                                    End Select
                                Else
                                    Select Case strSeekField.Substring(0, 1).ToLower
                                        Case "a", "e", "m"
                                            strInsert_Field += ", " + strSeekField
                                        Case "d"
                                            Dim strField_SetValue As String = Field_SetValue.Item(strUpdate).ToString
                                            Dim dtmDate As DateTime
                                            If DateTime.TryParse(strField_SetValue, dtmDate) Then
                                                strInsert_Field += ", " + strSeekField
                                            End If
                                        Case "i"
                                            Dim strField_SetValue As String = Field_SetValue.Item(strUpdate).ToString
                                            Dim stiShort As Short
                                            If Short.TryParse(strField_SetValue, stiShort) Then
                                                strInsert_Field += ", " + strSeekField
                                            End If
                                        Case "s"
                                            Dim strField_SetValue As String = Field_SetValue.Item(strUpdate).ToString
                                            Dim sngFloat As Single
                                            If Single.TryParse(strField_SetValue, sngFloat) Then
                                                strInsert_Field += ", " + strSeekField
                                            End If
                                        Case "o"
                                            Dim strField_SetValue As String = Field_SetValue.Item(strUpdate).ToString
                                            Dim dblDouble As Double
                                            If Double.TryParse(strField_SetValue, dblDouble) Then
                                                strInsert_Field += ", " + strSeekField
                                            End If
                                        Case "l"
                                            Dim strField_SetValue As String = Field_SetValue.Item(strUpdate).ToString
                                            Dim lngLong As Long
                                            If Long.TryParse(strField_SetValue, lngLong) Then
                                                strInsert_Field += ", " + strSeekField
                                            End If
                                        Case "c"
                                            Dim strField_SetValue As String = Field_SetValue.Item(strUpdate).ToString
                                            Dim decDecimal As Decimal
                                            If Decimal.TryParse(strField_SetValue, decDecimal) Then
                                                strInsert_Field += ", " + strSeekField
                                            End If
                                        Case "y"
                                            Dim strField_SetValue As String = Field_SetValue.Item(strUpdate).ToString
                                            Dim bytByte As Byte
                                            If Byte.TryParse(strField_SetValue, bytByte) Then
                                                strInsert_Field += ", " + strSeekField
                                            End If
                                        Case Else
                                            strInsert_Field += ", " + strSeekField
                                    End Select
                                End If
                                If String.IsNullOrEmpty(strInsert_Value) Then
                                    Select Case strSeekField.Substring(0, 1).ToLower
                                        Case "a", "e", "m"
                                            ' Text is written inline as a quoted literal with
                                            ' single quotes doubled; for example, O'Neil becomes
                                            ' 'O''Neil'.
                                            Dim strField_SetValue As String = Replace(Field_SetValue.Item(strUpdate).ToString, "'", "''")
                                            strInsert_Value = "'" + strField_SetValue + "'"
                                        Case "d"
                                            Dim strField_SetValue As String = Field_SetValue.Item(strUpdate).ToString
                                            Dim dtmDate As DateTime
                                            If DateTime.TryParse(strField_SetValue, dtmDate) Then
                                                ' Dates are written as Jet #yyyy-MM-dd HH:mm:ss#
                                                ' literals formatted with the invariant culture, so
                                                ' the SQL text does not depend on the machine's date
                                                ' format.
                                                strInsert_Value = "#" + dtmDate.ToString("yyyy-MM-dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture) + "#"
                                            End If
                                        Case "i"
                                            Dim strField_SetValue As String = Field_SetValue.Item(strUpdate).ToString
                                            Dim stiShort As Short
                                            If Short.TryParse(strField_SetValue, stiShort) Then
                                                ' Numbers are inserted as the staged text itself,
                                                ' not as the parsed value.
                                                strInsert_Value = strField_SetValue
                                            End If
                                        Case "s"
                                            Dim strField_SetValue As String = Field_SetValue.Item(strUpdate).ToString
                                            Dim sngFloat As Single
                                            If Single.TryParse(strField_SetValue, sngFloat) Then
                                                strInsert_Value = strField_SetValue
                                            End If
                                        Case "o"
                                            Dim strField_SetValue As String = Field_SetValue.Item(strUpdate).ToString
                                            Dim dblDouble As Double
                                            If Double.TryParse(strField_SetValue, dblDouble) Then
                                                strInsert_Value = strField_SetValue
                                            End If
                                        Case "l"
                                            Dim strField_SetValue As String = Field_SetValue.Item(strUpdate).ToString
                                            Dim lngLong As Long
                                            If Long.TryParse(strField_SetValue, lngLong) Then
                                                strInsert_Value = strField_SetValue
                                            End If
                                        Case "c"
                                            Dim strField_SetValue As String = Field_SetValue.Item(strUpdate).ToString
                                            Dim decDecimal As Decimal
                                            If Decimal.TryParse(strField_SetValue, decDecimal) Then
                                                strInsert_Value = strField_SetValue
                                            End If
                                        Case "y"
                                            Dim strField_SetValue As String = Field_SetValue.Item(strUpdate).ToString
                                            Dim bytByte As Byte
                                            If Byte.TryParse(strField_SetValue, bytByte) Then
                                                strInsert_Value = strField_SetValue
                                            End If
                                        Case Else
                                            ' Only this branch uses a parameter, and parameters
                                            ' are added in the order their ? markers appear in the
                                            ' value list.
                                            strInsert_Value = "?"
                                            oleCmd.Parameters.AddWithValue("?", Field_SetValue.Item(strUpdate))
                                    End Select
                                Else
                                    Select Case strSeekField.Substring(0, 1).ToLower
                                        Case "a", "e", "m"
                                            Dim strField_SetValue As String = Replace(Field_SetValue.Item(strUpdate).ToString, "'", "''")
                                            strInsert_Value += ", '" + strField_SetValue + "'"
                                        Case "d"
                                            Dim strField_SetValue As String = Field_SetValue.Item(strUpdate).ToString
                                            Dim dtmDate As DateTime
                                            If DateTime.TryParse(strField_SetValue, dtmDate) Then
                                                strInsert_Value += ", #" + dtmDate.ToString("yyyy-MM-dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture) + "#"
                                            End If
                                        Case "i"
                                            Dim strField_SetValue As String = Field_SetValue.Item(strUpdate).ToString
                                            Dim stiShort As Short
                                            If Short.TryParse(strField_SetValue, stiShort) Then
                                                strInsert_Value += ", " + strField_SetValue
                                            End If
                                        Case "s"
                                            Dim strField_SetValue As String = Field_SetValue.Item(strUpdate).ToString
                                            Dim sngFloat As Single
                                            If Single.TryParse(strField_SetValue, sngFloat) Then
                                                strInsert_Value += ", " + strField_SetValue
                                            End If
                                        Case "o"
                                            Dim strField_SetValue As String = Field_SetValue.Item(strUpdate).ToString
                                            Dim dblDouble As Double
                                            If Double.TryParse(strField_SetValue, dblDouble) Then
                                                strInsert_Value += ", " + strField_SetValue
                                            End If
                                        Case "l"
                                            Dim strField_SetValue As String = Field_SetValue.Item(strUpdate).ToString
                                            Dim lngLong As Long
                                            If Long.TryParse(strField_SetValue, lngLong) Then
                                                strInsert_Value += ", " + strField_SetValue
                                            End If
                                        Case "c"
                                            Dim strField_SetValue As String = Field_SetValue.Item(strUpdate).ToString
                                            Dim decDecimal As Decimal
                                            If Decimal.TryParse(strField_SetValue, decDecimal) Then
                                                strInsert_Value += ", " + strField_SetValue
                                            End If
                                        Case "y"
                                            Dim strField_SetValue As String = Field_SetValue.Item(strUpdate).ToString
                                            Dim bytByte As Byte
                                            If Byte.TryParse(strField_SetValue, bytByte) Then
                                                strInsert_Value += ", " + strField_SetValue
                                            End If
                                        Case Else
                                            strInsert_Value += ", ?"
                                            oleCmd.Parameters.AddWithValue("?", Field_SetValue.Item(strUpdate))
                                    End Select
                                End If
                            End If
                        End If
                    Next
                    ' For example, staged AName = O'Neil, lQty = 5 and lBad = x give INSERT INTO
                    ' T110Item (AName, lQty) VALUES ('O''Neil', 5). lBad is skipped because x does
                    ' not parse as Long.
                    oleCmd.CommandText = "INSERT INTO " + oleDataReader_Name(intRecordset) + " (" + strInsert_Field + ") VALUES (" + strInsert_Value + ")"

                Case "Edit"
                    Dim strUpdate_Set As String = ""
                    ' Builds the SET list with the same type and parse rules as the insert, each
                    ' accepted field written as name = value.
                    For Each strUpdate As String In Field_SetValue.Keys
                        If strUpdate.IndexOf(intRecordset.ToString + vbCr) = 0 Then
                            Dim strSeekField As String = strUpdate.Substring((intRecordset.ToString + vbCr).Length)
                            ' A staged Nothing is skipped, so that column keeps its stored value.
                            If Not Field_SetValue.Item(strUpdate) Is Nothing Then
                                If String.IsNullOrEmpty(strUpdate_Set) Then
                                    Select Case strSeekField.Substring(0, 1).ToLower
                                        Case "a", "e", "m"
                                            Dim strField_SetValue As String = Replace(Field_SetValue.Item(strUpdate).ToString, "'", "''")
                                            strUpdate_Set = strSeekField + " = '" + strField_SetValue + "'"
                                        Case "d"
                                            Dim strField_SetValue As String = Field_SetValue.Item(strUpdate).ToString
                                            Dim dtmDate As DateTime
                                            If DateTime.TryParse(strField_SetValue, dtmDate) Then
                                                strUpdate_Set = strSeekField + " = #" + dtmDate.ToString("yyyy-MM-dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture) + "#"
                                            End If
                                        Case "i"
                                            Dim strField_SetValue As String = Field_SetValue.Item(strUpdate).ToString
                                            Dim stiShort As Short
                                            If Short.TryParse(strField_SetValue, stiShort) Then
                                                strUpdate_Set = strSeekField + " = " + strField_SetValue
                                            End If
                                        Case "s"
                                            Dim strField_SetValue As String = Field_SetValue.Item(strUpdate).ToString
                                            Dim sngFloat As Single
                                            If Single.TryParse(strField_SetValue, sngFloat) Then
                                                strUpdate_Set = strSeekField + " = " + strField_SetValue
                                            End If
                                        Case "o"
                                            Dim strField_SetValue As String = Field_SetValue.Item(strUpdate).ToString
                                            Dim dblDouble As Double
                                            If Double.TryParse(strField_SetValue, dblDouble) Then
                                                strUpdate_Set = strSeekField + " = " + strField_SetValue
                                            End If
                                        Case "l"
                                            Dim strField_SetValue As String = Field_SetValue.Item(strUpdate).ToString
                                            Dim lngLong As Long
                                            If Long.TryParse(strField_SetValue, lngLong) Then
                                                strUpdate_Set = strSeekField + " = " + strField_SetValue
                                            End If
                                        Case "c"
                                            Dim strField_SetValue As String = Field_SetValue.Item(strUpdate).ToString
                                            Dim decDecimal As Decimal
                                            If Decimal.TryParse(strField_SetValue, decDecimal) Then
                                                strUpdate_Set = strSeekField + " = " + strField_SetValue
                                            End If
                                        Case "y"
                                            Dim strField_SetValue As String = Field_SetValue.Item(strUpdate).ToString
                                            Dim bytByte As Byte
                                            If Byte.TryParse(strField_SetValue, bytByte) Then
                                                strUpdate_Set = strSeekField + " = " + strField_SetValue
                                            End If
                                        Case Else
                                            ' Parameters added here come before the WHERE
                                            ' parameters added below, matching the order of ?
                                            ' markers in SET ... WHERE ....
                                            strUpdate_Set = strSeekField + " = ?"
                                            oleCmd.Parameters.AddWithValue("?", Field_SetValue.Item(strUpdate))
                                    End Select
                                Else
                                    Select Case strSeekField.Substring(0, 1).ToLower
                                        Case "a", "e", "m"
                                            Dim strField_SetValue As String = Replace(Field_SetValue.Item(strUpdate).ToString, "'", "''")
                                            strUpdate_Set += ", " + strSeekField + " = '" + strField_SetValue + "'"
                                        Case "d"
                                            Dim strField_SetValue As String = Field_SetValue.Item(strUpdate).ToString
                                            Dim dtmDate As DateTime
                                            If DateTime.TryParse(strField_SetValue, dtmDate) Then
                                                strUpdate_Set += ", " + strSeekField + " = #" + dtmDate.ToString("yyyy-MM-dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture) + "#"
                                            End If
                                        Case "i"
                                            Dim strField_SetValue As String = Field_SetValue.Item(strUpdate).ToString
                                            Dim stiShort As Short
                                            If Short.TryParse(strField_SetValue, stiShort) Then
                                                strUpdate_Set += ", " + strSeekField + " = " + strField_SetValue
                                            End If
                                        Case "s"
                                            Dim strField_SetValue As String = Field_SetValue.Item(strUpdate).ToString
                                            Dim sngFloat As Single
                                            If Single.TryParse(strField_SetValue, sngFloat) Then
                                                strUpdate_Set += ", " + strSeekField + " = " + strField_SetValue
                                            End If
                                        Case "o"
                                            Dim strField_SetValue As String = Field_SetValue.Item(strUpdate).ToString
                                            Dim dblDouble As Double
                                            If Double.TryParse(strField_SetValue, dblDouble) Then
                                                strUpdate_Set += ", " + strSeekField + " = " + strField_SetValue
                                            End If
                                        Case "l"
                                            Dim strField_SetValue As String = Field_SetValue.Item(strUpdate).ToString
                                            Dim lngLong As Long
                                            If Long.TryParse(strField_SetValue, lngLong) Then
                                                strUpdate_Set += ", " + strSeekField + " = " + strField_SetValue
                                            End If
                                        Case "c"
                                            Dim strField_SetValue As String = Field_SetValue.Item(strUpdate).ToString
                                            Dim decDecimal As Decimal
                                            If Decimal.TryParse(strField_SetValue, decDecimal) Then
                                                strUpdate_Set += ", " + strSeekField + " = " + strField_SetValue
                                            End If
                                        Case "y"
                                            Dim strField_SetValue As String = Field_SetValue.Item(strUpdate).ToString
                                            Dim bytByte As Byte
                                            If Byte.TryParse(strField_SetValue, bytByte) Then
                                                strUpdate_Set += ", " + strSeekField + " = " + strField_SetValue
                                            End If
                                        Case Else
                                            strUpdate_Set += ", " + strSeekField + " = ?"
                                            oleCmd.Parameters.AddWithValue("?", Field_SetValue.Item(strUpdate))
                                    End Select
                                End If
                            End If
                        End If
                    Next
                    ' Identifies the row to update the same way Delete_Recordset does: every
                    ' cached column of the current index must equal the reader's current row
                    ' values.
                    Dim strTableIndex As String
                    strTableIndex = oleDataReader_Name(intRecordset).Substring(0, 4).ToLower
                    strTableIndex += vbCr + oleDataReader_Index(intRecordset).ToLower

                    Dim strWhere As String = ""
                    Dim intKey As Integer = 1
                    Dim DBIndex_Field_Name As Dictionary(Of String, String)

                    Select Case oleConnection_Name(oleDataReader_Connection(intRecordset))

                        Case "<LINK_DB_PASSWORD>"

                            DBIndex_Field_Name = Index_Field_Name_LINK

                        Case "<DATA_DB_PASSWORD>"

                            DBIndex_Field_Name = Index_Field_Name_DATA

                        Case "<DATB_DB_PASSWORD>"

                            DBIndex_Field_Name = Index_Field_Name_DATB

                        Case "<DATC_DB_PASSWORD>"

                            DBIndex_Field_Name = Index_Field_Name_DATC

                        Case "<DATD_DB_PASSWORD>"

                            DBIndex_Field_Name = Index_Field_Name_DATD

                        Case "<DATE_DB_PASSWORD>"

                            DBIndex_Field_Name = Index_Field_Name_DATE

                        Case Else

                            DBIndex_Field_Name = Index_Field_Name_SYS

                    End Select

                    If DBIndex_Field_Name.ContainsKey(strTableIndex + vbCr + intKey.ToString) Then

                        strWhere = DBIndex_Field_Name.Item(strTableIndex + vbCr + intKey.ToString) + " = ?"
                        ' Key values come from the reader row as it was read, not from staged
                        ' values, so an edit that changes a key column still finds the original
                        ' row.
                        Add_Field_Parameter(oleCmd, DBIndex_Field_Name.Item(strTableIndex + vbCr + intKey.ToString), _
                                            oleDataReader(intRecordset).Item(DBIndex_Field_Name.Item(strTableIndex + vbCr + intKey.ToString)))

                        intKey += 1

                        Do While DBIndex_Field_Name.ContainsKey(strTableIndex + vbCr + intKey.ToString)

                            strWhere += " AND " + _
                                        DBIndex_Field_Name.Item(strTableIndex + vbCr + intKey.ToString) + " = ?"
                            Add_Field_Parameter(oleCmd, DBIndex_Field_Name.Item(strTableIndex + vbCr + intKey.ToString), _
                                                oleDataReader(intRecordset).Item(DBIndex_Field_Name.Item(strTableIndex + vbCr + intKey.ToString)))

                            intKey += 1

                        Loop

                    End If

                    ' For example, staged lQty = 7 with index columns ItemNo and LineNo gives
                    ' UPDATE T110Item SET lQty = 7 WHERE ItemNo = ? AND LineNo = ?.
                    oleCmd.CommandText = "UPDATE " + oleDataReader_Name(intRecordset) + " SET " + strUpdate_Set + " WHERE " + strWhere

                Case Else

            End Select

            intCount = oleCmd.ExecuteNonQuery()

            oleCmd.Dispose()

            ' Clearing the mode makes Recordset_Field_GetValue read from the reader again. The
            ' reader still holds the row as it was before the update until the slot is re-queried.
            oleDataReader_UPDATE(intRecordset) = ""

        Catch exSystemException As Exception

            _myEventlog.WriteEntry(exSystemException.Message, EventLogEntryType.Warning, 1)
            _myFilelog.Append(exSystemException.Message, EventLogEntryType.Warning, 1)
            _myMessagelog.Show(exSystemException.Message, EventLogEntryType.Warning, 1)
            Throw

        End Try

    End Sub

#End Region

#Region " Execute_Database Method "

    ''' <summary>
    ''' Runs SQL text as given on a connection slot with no parameters, discards the affected-row
    ''' count and disposes the command.
    ''' </summary>
    Public Sub Execute_Database(ByVal intDatabase As Integer, ByVal strQuery As String)

        Try

            Dim oleCmd As System.Data.OleDb.OleDbCommand
            oleCmd = oleConnection(intDatabase).CreateCommand()

            oleCmd.CommandText = strQuery

            Dim intCount As Integer = oleCmd.ExecuteNonQuery()

            oleCmd.Dispose()

        Catch exSystemException As Exception

            _myEventlog.WriteEntry(exSystemException.Message, EventLogEntryType.Warning, 1)
            _myFilelog.Append(exSystemException.Message, EventLogEntryType.Warning, 1)
            _myMessagelog.Show(exSystemException.Message, EventLogEntryType.Warning, 1)
            Throw

        End Try

    End Sub

#End Region

#Region " Recordset_Columns Property "

    ''' <summary>
    ''' Returns the provider's Columns schema rowset for the slot's table, one row per column.
    ''' </summary>
    Public ReadOnly Property Recordset_Columns(ByVal intRecordset As Integer) As System.Data.DataTable

        Get

            Try

                Dim intDatabase As Integer = oleDataReader_Connection(intRecordset)
                Dim strTable_Name As String = oleDataReader_Name(intRecordset)

                ' The Columns restriction array is catalog, schema, table, column, so only the
                ' third entry filters and every column of the table is returned.
                Dim oleSchemaTable_Columns As System.Data.DataTable = _
                    oleConnection(intDatabase).GetOleDbSchemaTable(OleDbSchemaGuid.Columns, New Object() {Nothing, Nothing, strTable_Name, Nothing})

                Return oleSchemaTable_Columns

            Catch exSystemException As Exception

                _myEventlog.WriteEntry(exSystemException.Message, EventLogEntryType.Warning, 1)
                _myFilelog.Append(exSystemException.Message, EventLogEntryType.Warning, 1)
                _myMessagelog.Show(exSystemException.Message, EventLogEntryType.Warning, 1)
                Throw

            End Try

        End Get

    End Property

#End Region

End Class
