' Wraps the DAO engine and OLE DB connections behind numbered slots, so that COM clients can work
' with ACE database files by passing integer handles: workspaces 0 and 1, databases 0 to 512 and
' recordsets 0 to 937. Each database is opened twice, once through a DAO workspace and once as an
' OleDbConnection. Schema changes, transactions, seeks and writes go to DAO, while field reads,
' existence checks and Execute_Database run as parameterised SQL over OLE DB. Seek_Recordset
' stores the comparison and keys that Recordset_Field_GetValue later turns into a WHERE clause,
' and EOF is a flag kept here rather than the DAO recordset's own. Tables, fields, indexes and
' properties are built through shared "current object" fields, so their create, set and append
' calls must run in order, and most failures are logged with a per-method event id and rethrown.
Imports SkClasses.Common
Imports System.Data.OleDb
Imports System.Windows.Forms

''' <summary>
''' The ComClass attribute exposes the public members of this class to COM under the three GUIDs
''' below.
''' </summary>
<Microsoft.VisualBasic.ComClass(OLEDBAccess.ClassId, OLEDBAccess.InterfaceId, OLEDBAccess.EventsId)> _
Public Class OLEDBAccess

#Region "COMサービスで必要な定数"

    ' These GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "16f74444-059f-4503-a6f9-a5777d4f71f2"
    Public Const InterfaceId As String = "1823164e-cddc-4502-b60a-71b726de3467"
    Public Const EventsId As String = "7533e9d1-8e30-4273-9a7f-44229ea83cef"

#End Region

    ''' <summary>
    ''' Receives the message of each failure that a method logs, together with that method's own
    ''' event id, before the exception is rethrown.
    ''' </summary>
    Protected myEventlog As SkLog.SKEventLog
    ''' <summary>
    ''' The single DAO engine of this instance. SystemDB, Errors and every workspace come from it.
    ''' </summary>
    Protected ado_en As DAO.DBEngine
    ''' <summary>
    ''' Workspace slots 0 and 1, filled by CreateWorkspace. Every database call names one of these
    ''' slots by number.
    ''' </summary>
    Protected ado_ws(1) As DAO.Workspace
    ''' <summary>
    ''' Database slots 0 to 512, indexed by the caller's database number. The same number indexes
    ''' arrOleDbConnection and is the key, as a string, of the database hashtables.
    ''' </summary>
    Protected ado_db(512) As DAO.Database
    Protected Const RsMx As Integer = 229
    ''' <summary>
    ''' Recordset slots 0 to 937. The same number indexes lstADO管理テーブル and is the key, as a string,
    ''' of the recordset hashtables.
    ''' </summary>
    Protected ado_rs(937) As DAO.Recordset
    ''' <summary>
    ''' ado_tabledef through ado_querydef each hold the object currently being built. The Create*
    ''' methods fill them, and the Append_*, Indexes_* and Fields_AllowZeroLength members act on
    ''' whatever they hold, so only one definition of each kind can be in progress at a time.
    ''' </summary>
    Protected ado_tabledef As DAO.TableDef
    Protected ado_index As DAO.Index
    Protected ado_indexfield As DAO.Field
    Protected ado_field As DAO.Field
    Protected ado_property As DAO.Property
    Protected ado_querydef As DAO.QueryDef
    Protected ado_workspace_name As Hashtable
    ''' <summary>
    ''' These hashtables are keyed by the slot number as a string: a database maps to its workspace
    ''' number and its file path, and a recordset maps to its database number and its name.
    ''' Close_Database reads the recordset pair to find the recordsets that belong to a database.
    ''' </summary>
    Protected ado_database_workspace As Hashtable
    Protected ado_database_name As Hashtable
    Protected ado_recordset_database As Hashtable
    Protected ado_recordset_name As Hashtable
    ''' <summary>
    ''' Holds one OLE DB connection per database slot and is set only by OpenDatabase.
    ''' Execute_Database, the recordset queries and the index schema lookup all go through it.
    ''' </summary>
    Private arrOleDbConnection(512) As OleDbConnection
    ''' <summary>
    ''' Holds the OLE DB side of each recordset slot: its database number, connection and table
    ''' name, the index field names, the last seek keys and comparison, and the emulated EOF flag.
    ''' </summary>
    Protected lstADO管理テーブル(937) As ADO管理テーブル
    ''' <summary>
    ''' When this is True, each traced call appends a line with the time and milliseconds to
    ''' gi.dll.log, a relative path resolved against the current directory.
    ''' </summary>
    Private bln速度チェックログ書出し As Boolean = False

    ''' <summary>
    ''' Creates the DAO engine and the empty slot maps. No workspace or database exists until
    ''' CreateWorkspace, and then OpenDatabase or CreateDatabase, have run.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        myEventlog = New SkLog.SKEventLog
        ado_en = New DAO.DBEngine
        ado_workspace_name = New Hashtable
        ado_database_workspace = New Hashtable
        ado_database_name = New Hashtable
        ado_recordset_database = New Hashtable
        ado_recordset_name = New Hashtable
    End Sub

    Public Property SystemDB() As String
        Get
            Return ado_en.SystemDB
        End Get
        Set(ByVal Value As String)
            ado_en.SystemDB = Value
        End Set
    End Property

    Public ReadOnly Property Errors() As DAO.Errors
        Get
            Return ado_en.Errors
        End Get
    End Property

    Public ReadOnly Property Errors_Count() As Short
        Get
            Return ado_en.Errors.Count
        End Get
    End Property

    ''' <summary>
    ''' Reads the first error only, so it needs Errors_Count to be at least 1. With an empty
    ''' collection, Item(0) raises an error.
    ''' </summary>
    Public ReadOnly Property Errors_Number() As Integer
        Get
            Return ado_en.Errors.Item(0).Number
        End Get
    End Property

    ''' <summary>
    ''' Stores the new DAO workspace in slot intWorkspace, which must be 0 or 1, replacing whatever
    ''' the slot held. objUseType goes to DAO unchanged. On success it returns True; any failure is
    ''' logged with id 1 and rethrown, so the method never returns False.
    ''' </summary>
    Public Function CreateWorkspace(ByVal intWorkspace As Integer, ByVal strWorkspace As String, ByVal strUserName As String, ByVal strPassword As String, Optional ByVal objUseType As Object = 2) As Boolean
        Try
            If bln速度チェックログ書出し Then System.IO.File.AppendAllText("gi.dll.log", Now.ToString("yyyy/MM/dd HH:mm:ss:") & Now.Millisecond & "CreateWorkspace   " & intWorkspace & " " & strWorkspace & " " & strUserName & Environment.NewLine)
            ado_ws(intWorkspace) = ado_en.CreateWorkspace(strWorkspace, strUserName, strPassword, objUseType)
            Return True
        Catch ex As Exception
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 1)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Closes the DAO workspace but leaves the object in its slot. The OLE DB connections of
    ''' databases opened through this workspace are not closed here.
    ''' </summary>
    Public Sub Close_Workspace(ByVal intWorkspace As Integer)
        Try
            If bln速度チェックログ書出し Then System.IO.File.AppendAllText("gi.dll.log", Now.ToString("yyyy/MM/dd HH:mm:ss:") & Now.Millisecond & "Close_Workspace   " & intWorkspace & Environment.NewLine)
            ado_ws(intWorkspace).Close()
        Catch ex As Exception
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 2)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' These are DAO workspace transactions. Work done through the OLE DB connections, such as
    ''' Execute_Database and the recordset reads, is not part of them.
    ''' </summary>
    Public Sub BeginTrans_Workspace(ByVal intWorkspace As Integer)
        Try
            ado_ws(intWorkspace).BeginTrans()
        Catch ex As Exception
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 11)
            Throw
        End Try
    End Sub

    Public Sub CommitTrans_Workspace(ByVal intWorkspace As Integer)
        Try
            ado_ws(intWorkspace).CommitTrans(0)
        Catch ex As Exception
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 12)
            Throw
        End Try
    End Sub

    Public Sub Rollback_Workspace(ByVal intWorkspace As Integer)
        Try
            ado_ws(intWorkspace).Rollback()
        Catch ex As Exception
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 13)
            Throw
        End Try
    End Sub

    Public Property Workspace_Name(ByVal intWorkSpace As Integer) As String
        Get
            Return ado_ws(intWorkSpace).Name
        End Get
        Set(ByVal Value As String)
            ado_ws(intWorkSpace).Name = Value
        End Set
    End Property

    Public ReadOnly Property Workspace_Databases(ByVal intWorkSpace As Integer) As DAO.Databases
        Get
            Return ado_ws(intWorkSpace).Databases
        End Get
    End Property

    ''' <summary>
    ''' Creates a new database file through the given workspace and records its workspace number and
    ''' path under slot intDatabase. No OLE DB connection is made, so Execute_Database and the OLE
    ''' DB reads cannot use this slot until the file is opened with OpenDatabase.
    ''' </summary>
    Public Function CreateDatabase(ByVal intDatabase As Integer, ByVal intWorkspace As Integer, ByVal strDatabase As String, ByVal strConnect As String, Optional ByVal objOption As Object = Nothing) As Boolean
        Try
            ' An omitted option is passed to DAO as Type.Missing, so the COM call uses its own
            ' default instead of receiving Nothing.
            If objOption Is Nothing Then objOption = System.Type.Missing
            ado_db(intDatabase) = ado_ws(intWorkspace).CreateDatabase(strDatabase, strConnect, objOption)
            ' Adds the mapping or overwrites it, so reusing a slot number replaces the entry left
            ' by the previous database in that slot.
            If ado_database_workspace.Contains(intDatabase.ToString) Then
                ado_database_workspace(intDatabase.ToString) = intWorkspace.ToString
            Else
                ado_database_workspace.Add(intDatabase.ToString, intWorkspace.ToString)
            End If
            If ado_database_name.Contains(intDatabase.ToString) Then
                ado_database_name(intDatabase.ToString) = strDatabase
            Else
                ado_database_name.Add(intDatabase.ToString, strDatabase)
            End If
            Return True
        Catch ex As Exception
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 100)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Opens the file first as an OleDbConnection built from a fixed ACE connection string, and
    ''' then as a DAO database through workspace intWorkspace. Both are stored at slot intDatabase,
    ''' replacing any earlier objects there. It returns True, or it shows a message box, logs id 101
    ''' and rethrows.
    ''' </summary>
    Public Function OpenDatabase(ByVal intDatabase As Integer, ByVal intWorkspace As Integer, ByVal strDatabase As String, Optional ByVal objOptions As Object = False, Optional ByVal objReadOnly As Object = False, Optional ByVal objConnect As Object = Nothing) As Boolean
        Try
            Dim strConnection As String
            Dim objOleDbConnection As OleDbConnection = New OleDbConnection
            Dim strPwd As String = ""
            ' The DAO connect text is reused for OLE DB by rewriting ";PWD=" as the Jet database
            ' password keyword. For example, ";PWD=x" becomes ";Jet OLEDB:Database Password=x",
            ' which is appended to the connection string. A "PWD=" with no leading semicolon is
            ' appended unchanged, and without objConnect nothing is appended.
            If objConnect Is Nothing Then
            Else
                strPwd = objConnect.Replace(";PWD=", ";Jet OLEDB:Database Password=")
            End If
            Dim strDirectoryPath As String = System.IO.Path.GetDirectoryName(strDatabase)
            ' The provider, user and system database are fixed; only the data source path and the
            ' converted password part vary from call to call.
            strConnection = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & strDatabase & ";Password=YOUR_PASSWORD;User ID=CTﾕｰｻﾞｰ;Jet OLEDB:System database=C:\ct\sys\CTsys.mdw" & strPwd
            objOleDbConnection.ConnectionString = strConnection
            objOleDbConnection.Open()
            ' Besides this OLE DB slot, the DAO database of the same file is opened through the
            ' workspace into ado_db, for the TableDefs, QueryDefs and Recordsets members.
            arrOleDbConnection(intDatabase) = objOleDbConnection
            ado_db(intDatabase) = ado_ws(intWorkspace).OpenDatabase(strDatabase, objOptions, objReadOnly, objConnect)
            ' Assigning through the Hashtable indexer adds the key or replaces its value, so
            ' reopening a slot overwrites that slot's entries.
            ado_database_workspace(intDatabase.ToString) = intWorkspace.ToString
            ado_database_name(intDatabase.ToString) = strDatabase
            Return True
        Catch ex As Exception
            MessageBox.Show("失敗！")
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 101)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Closes the registered recordsets of this database first, then the DAO database and its OLE
    ''' DB connection, and finally removes the slot's map entries. A recordset that has no entry in
    ''' the recordset hashtables is not closed by the loop.
    ''' </summary>
    Public Sub Close_Database(ByVal intDatabase As Integer)
        Dim intRecordsetNo As Integer
        Try
            ' Each pass scans the database's Recordsets collection. Closing any recordset sets
            ' blnLoop back to False so the scan starts again, and the While ends after a pass that
            ' closes nothing.
            Dim blnLoop = False
            While blnLoop = False
                blnLoop = True
                For Each objRecordset As DAO.Recordset In ado_db(intDatabase).Recordsets
                    For Each hashEntry As DictionaryEntry In ado_recordset_name
                        ' A recordset matches only when a registered slot has the same name and
                        ' the same database number, because the same name can be open in another
                        ' database. Exit For leaves the hashtable loop at once: Close_Recordset
                        ' has just removed an entry, and continuing to enumerate a changed
                        ' Hashtable throws.
                        If hashEntry.Value = objRecordset.Name Then
                            If ado_recordset_database(hashEntry.Key) = intDatabase.ToString Then
                                ' The key is a string such as "5", and it is converted to Integer
                                ' on this assignment.
                                intRecordsetNo = hashEntry.Key
                                Close_Recordset(intRecordsetNo)
                                blnLoop = False
                                Exit For
                            End If
                        End If
                    Next
                Next
            End While
            ' ReleaseObject sets the slot to Nothing, so every later call that uses this number
            ' fails until the database is opened again.
            ado_db(intDatabase).Close()
            ReleaseObject(ado_db(intDatabase))
            ' A database made by CreateDatabase has no OLE DB connection.
            If arrOleDbConnection(intDatabase) IsNot Nothing Then arrOleDbConnection(intDatabase).Close()
            ado_database_workspace.Remove(intDatabase.ToString)
            ado_database_name.Remove(intDatabase.ToString)
        Catch ex As Exception
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 102)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Runs the SQL as a non-query on the slot's OLE DB connection, not through DAO, so the slot
    ''' must have been opened by OpenDatabase. On failure it shows the stack trace, logs id 111 and
    ''' rethrows.
    ''' </summary>
    Public Sub Execute_Database(ByVal intDatabase As Integer, ByVal strQuery As String, Optional ByVal objOptions As Object = Nothing)
        Dim cn As System.Data.OleDb.OleDbCommand
        Try
            If objOptions Is Nothing Then objOptions = System.Type.Missing
            cn = New System.Data.OleDb.OleDbCommand
            cn.Connection = arrOleDbConnection(intDatabase)
            cn.CommandText = strQuery
            cn.ExecuteNonQuery()
        Catch ex As Exception
            MessageBox.Show(ex.StackTrace.ToString)
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 111)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' These properties return live DAO objects of the slot. After Close_Database the slot holds
    ''' Nothing and they raise an error.
    ''' </summary>
    Public ReadOnly Property Database_Name(ByVal intDatabase As Integer) As String
        Get
            Return ado_db(intDatabase).Name
        End Get
    End Property

    Public ReadOnly Property Database_Recordsets(ByVal intDatabase As Integer) As DAO.Recordsets
        Get
            Return ado_db(intDatabase).Recordsets
        End Get
    End Property

    Public ReadOnly Property Database_TableDefs(ByVal intDatabase As Integer) As DAO.TableDefs
        Get
            Return ado_db(intDatabase).TableDefs
        End Get
    End Property

    ''' <summary>
    ''' Creates table strTable in database intDataBase with the indexes, fields and descriptions of
    ''' strFromTable in intFromDataBase; both numbers may name the same slot. The new TableDef is
    ''' appended to the database and also stays in ado_tabledef.
    ''' </summary>
    Public Function CreateTableDef_CopyFrom(ByVal intDataBase As Integer, ByVal strTable As String, ByVal intFromDataBase As Integer, ByVal strFromTable As String) As Boolean
        Try
            ado_tabledef = ado_db(intDataBase).CreateTableDef(strTable, Reflection.Missing.Value, Reflection.Missing.Value, Reflection.Missing.Value)
            ' The loop variables are declared As, so they are locals that shadow the class fields.
            ' The ado_index and ado_field used by the builder methods are therefore left
            ' unchanged. Each source index is rebuilt by name and field list, with Primary,
            ' Required, Unique and IgnoreNulls taken from the source.
            For Each ado_index As DAO.Index In ado_db(intFromDataBase).TableDefs.Item(strFromTable).Indexes
                Dim ado_NewIndex As DAO.Index
                ado_NewIndex = ado_tabledef.CreateIndex(ado_index.Name)
                For Each ado_field As DAO.Field In ado_index.Fields
                    Dim ado_NewField As DAO.Field
                    ado_NewField = ado_NewIndex.CreateField(ado_field.Name)
                    ado_NewIndex.Primary = ado_index.Primary
                    ado_NewIndex.Required = ado_index.Required
                    ado_NewIndex.Unique = ado_index.Unique
                    ado_NewIndex.IgnoreNulls = ado_index.IgnoreNulls
                    ado_NewIndex.Fields.Append(ado_NewField)
                Next
                ado_tabledef.Indexes.Append(ado_NewIndex)
            Next
            For Each ado_field As DAO.Field In ado_db(intFromDataBase).TableDefs.Item(strFromTable).Fields
                Dim ado_NewField As DAO.Field
                ' Each field gets the source field's type and size. AllowZeroLength is copied only
                ' for text and memo fields, while Required and DefaultValue are copied for every
                ' field.
                ado_NewField = ado_tabledef.CreateField(ado_field.Name, ado_field.Type, ado_field.Size)
                Select Case ado_field.Type
                    Case DAO.DataTypeEnum.dbText, DAO.DataTypeEnum.dbMemo
                        ado_NewField.AllowZeroLength = ado_field.AllowZeroLength
                    Case Else
                End Select
                ado_NewField.Required = ado_field.Required
                ado_NewField.DefaultValue = ado_field.DefaultValue
                ado_tabledef.Fields.Append(ado_NewField)
            Next
            ' The table is appended before the descriptions are added, so the Description
            ' properties are created on fields that already belong to the database.
            ado_db(intDataBase).TableDefs.Append(ado_tabledef)
            For Each field As DAO.Field In ado_db(intFromDataBase).TableDefs.Item(strFromTable).Fields
                Dim newfield As DAO.Field = ado_tabledef.Fields(field.Name)
                ' Description is a user-defined property that a field may lack, so the property
                ' list is scanned and only a field that has one gets a copy. Reading
                ' Properties("Description") directly would fail on a field without it.
                For Each prop As DAO.Property In field.Properties
                    If prop.Name = "Description" Then
                        Dim newprop = newfield.CreateProperty("Description", DAO.DataTypeEnum.dbText, field.Properties("Description").Value)
                        newfield.Properties.Append(newprop)
                        Exit For
                    End If
                Next
            Next

            ' DAO のテーブルに説明を入れる
            Dim propdesc = ado_db(intDataBase).TableDefs.Item(strTable).CreateProperty("Description", DAO.DataTypeEnum.dbText, ado_db(intFromDataBase).TableDefs.Item(strFromTable).Properties("Description").Value)
            ' Unlike the field descriptions, the table's Description is read without a check. If
            ' the source table has none, an error is raised after the new table has been appended,
            ' so the caller gets an exception although the table now exists.
            ado_db(intDataBase).TableDefs.Item(strTable).Properties.Append(propdesc)
            Return True
        Catch ex As Exception
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 121)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Starts a new table definition in ado_tabledef without appending it. Fields and indexes are
    ''' then added with CreateField/Append_Fields and CreateIndex/Append_Indexes, and
    ''' Append_TableDefs adds the table to the database. Attributes, SourceTableName and Connect are
    ''' set only when given; SourceTableName together with Connect describes a linked table.
    ''' </summary>
    Public Function CreateTableDef(ByVal intDataBase As Integer, ByVal strTable As String, Optional ByVal objAttributes As Object = Nothing, Optional ByVal objSourceTableName As Object = Nothing, Optional ByVal objConnect As Object = Nothing) As Boolean
        Try
            ado_tabledef = ado_db(intDataBase).CreateTableDef(strTable, Reflection.Missing.Value, Reflection.Missing.Value, Reflection.Missing.Value)
            If objAttributes Is Nothing Then
            Else
                ado_tabledef.Attributes = objAttributes
            End If
            If objSourceTableName Is Nothing Then
            Else
                ado_tabledef.SourceTableName = objSourceTableName
            End If
            If objConnect Is Nothing Then
            Else
                ado_tabledef.Connect = objConnect
            End If
            Return True
        Catch ex As Exception
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 122)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Appends ado_tabledef to the given database and then releases it, leaving ado_tabledef set to
    ''' Nothing. After this, CreateIndex and CreateField need a new CreateTableDef.
    ''' </summary>
    Public Sub Append_TableDefs(ByVal intDataBase As Integer)
        Try
            ado_db(intDataBase).TableDefs.Append(ado_tabledef)
            ReleaseObject(ado_tabledef)
        Catch ex As Exception
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 131)
            Throw
        End Try
    End Sub

    Public Sub Delete_TableDef(ByVal intDataBase As Integer, ByVal strTable As String)
        Try
            ado_db(intDataBase).TableDefs.Delete(strTable)
        Catch ex As Exception
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 132)
            Throw
        End Try
    End Sub

    Public Sub Refresh_TableDefs(ByVal intDataBase As Integer)
        Try
            ado_db(intDataBase).TableDefs.Refresh()
        Catch ex As Exception
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 133)
            Throw
        End Try
    End Sub

    Public ReadOnly Property TableDefs_Indexes(ByVal intDatabase As Integer, ByVal strTable As String) As DAO.Indexes
        Get
            Return ado_db(intDatabase).TableDefs(strTable).Indexes
        End Get
    End Property

    ''' <summary>
    ''' Creates the index on ado_tabledef, so it must come after CreateTableDef and before
    ''' Append_TableDefs. The index stays in ado_index for CreateIndexField, the Indexes_*
    ''' properties and Append_Indexes.
    ''' </summary>
    Public Function CreateIndex(ByVal strIndex As String) As Boolean
        Try
            ado_index = ado_tabledef.CreateIndex(strIndex)
            Return True
        Catch ex As Exception
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 141)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Appends the field created by the last CreateIndexField to ado_index. ado_indexfield is not
    ''' cleared by this call.
    ''' </summary>
    Public Sub Append_IndexFields()
        Try
            ado_index.Fields.Append(ado_indexfield)
        Catch ex As Exception
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 142)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Creates an index field of ado_index by name. Type and size are optional and are passed as
    ''' Type.Missing when omitted; Append_IndexFields adds the field to the index.
    ''' </summary>
    Public Function CreateIndexField(ByVal strField As String, Optional ByVal objType As Object = Nothing, Optional ByVal objSize As Object = Nothing) As Boolean
        Try
            If objType Is Nothing Then objType = System.Type.Missing
            If objSize Is Nothing Then objSize = System.Type.Missing
            ado_indexfield = ado_index.CreateField(strField, objType, objSize)
            Return True
        Catch ex As Exception
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 143)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Copies every index of the source table onto an existing target table, by name and field
    ''' list. The ado_index and ado_field here are locals, not the builder fields. If an append
    ''' fails, the indexes already added stay on the target, and the error is logged with id 144 and
    ''' rethrown.
    ''' </summary>
    Public Function CreateIndex_CopyFrom(ByVal intDataBase As Integer, ByVal strTable As String, ByVal intFromDataBase As Integer, ByVal strFromTable As String) As Boolean
        Try
            For Each ado_index As DAO.Index In ado_db(intFromDataBase).TableDefs.Item(strFromTable).Indexes
                Dim ado_NewIndex As DAO.Index
                ado_NewIndex = ado_db(intDataBase).TableDefs.Item(strTable).CreateIndex(ado_index.Name)
                For Each ado_field As DAO.Field In ado_index.Fields
                    Dim ado_NewField As DAO.Field
                    ado_NewField = ado_NewIndex.CreateField(ado_field.Name)
                    ado_NewIndex.Primary = ado_index.Primary
                    ado_NewIndex.Required = ado_index.Required
                    ado_NewIndex.Unique = ado_index.Unique
                    ado_NewIndex.IgnoreNulls = ado_index.IgnoreNulls
                    ado_NewIndex.Fields.Append(ado_NewField)
                Next
                ado_db(intDataBase).TableDefs.Item(strTable).Indexes.Append(ado_NewIndex)
            Next
            Return True
        Catch ex As Exception
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 144)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Adds ado_index to ado_tabledef and then releases it. The Indexes_* properties must therefore
    ''' be set before this call, because ado_index is Nothing afterwards.
    ''' </summary>
    Public Sub Append_Indexes()
        Try
            ado_tabledef.Indexes.Append(ado_index)
            ReleaseObject(ado_index)
        Catch ex As Exception
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 145)
            Throw
        End Try
    End Sub

    Public Sub Delete_Indexes(ByVal intDataBase As Integer, ByVal strTable As String, ByVal strIndex As String)
        Try
            ado_db(intDataBase).TableDefs.Item(strTable).Indexes.Delete(strIndex)
        Catch ex As Exception
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 146)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' These properties read and write the index under construction in ado_index, so they are valid
    ''' only between CreateIndex and Append_Indexes.
    ''' </summary>
    Public Property Indexes_Name() As String
        Get
            Return ado_index.Name
        End Get
        Set(ByVal Value As String)
            ado_index.Name = Value
        End Set
    End Property

    Public Property Indexes_Primary() As Boolean
        Get
            Return ado_index.Primary
        End Get
        Set(ByVal Value As Boolean)
            ado_index.Primary = Value
        End Set
    End Property

    Public Property Indexes_Required() As Boolean
        Get
            Return ado_index.Required
        End Get
        Set(ByVal Value As Boolean)
            ado_index.Required = Value
        End Set
    End Property

    Public Property Indexes_Unique() As Boolean
        Get
            Return ado_index.Unique
        End Get
        Set(ByVal Value As Boolean)
            ado_index.Unique = Value
        End Set
    End Property

    Public Property Indexes_IgnoreNulls() As Boolean
        Get
            Return ado_index.IgnoreNulls
        End Get
        Set(ByVal Value As Boolean)
            ado_index.IgnoreNulls = Value
        End Set
    End Property

    Public ReadOnly Property TableDefs_Fields(ByVal intDatabase As Integer, ByVal strTable As String) As DAO.Fields
        Get
            Return ado_db(intDatabase).TableDefs(strTable).Fields
        End Get
    End Property

    Public ReadOnly Property TableDefs_TableDef(ByVal intDatabase As Integer, ByVal strTable As String) As DAO.TableDef
        Get
            Return ado_db(intDatabase).TableDefs(strTable)
        End Get
    End Property

    Public Property TableDefs_Name(ByVal intDatabase As Integer, ByVal strTable As String) As String
        Get
            Return ado_db(intDatabase).TableDefs(strTable).Name
        End Get
        Set(ByVal Value As String)
            ado_db(intDatabase).TableDefs(strTable).Name = Value
        End Set
    End Property

    ''' <summary>
    ''' Creates a field on ado_tabledef and keeps it in ado_field. Fields_AllowZeroLength must be
    ''' set before Append_Fields, because Append_Fields releases the field.
    ''' </summary>
    Public Function CreateField(ByVal strField As String, Optional ByVal objType As Object = Nothing, Optional ByVal objSize As Object = Nothing) As Boolean
        Try
            If objType Is Nothing Then objType = System.Type.Missing
            If objSize Is Nothing Then objSize = System.Type.Missing
            ado_field = ado_tabledef.CreateField(strField, objType, objSize)
            Return True
        Catch ex As Exception
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 151)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Acts on ado_field, so it is valid only between CreateField and Append_Fields.
    ''' </summary>
    Public Property Fields_AllowZeroLength() As Boolean
        Get
            Return ado_field.AllowZeroLength
        End Get
        Set(ByVal Value As Boolean)
            ado_field.AllowZeroLength = Value
        End Set
    End Property

    Public Sub Append_Fields()
        Try
            ado_tabledef.Fields.Append(ado_field)
            ReleaseObject(ado_field)
        Catch ex As Exception
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 152)
            Throw
        End Try
    End Sub

    Public Sub Delete_Fields(ByVal intDataBase As Integer, ByVal strTable As String, ByVal strField As String)
        Try
            ado_db(intDataBase).TableDefs.Item(strTable).Fields.Delete(strField)
        Catch ex As Exception
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 153)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' These properties look up a field of a stored table by database, table and field name on
    ''' every access, unlike Fields_AllowZeroLength, which acts on the field being built.
    ''' </summary>
    Public Property TableDefs_Fields_Name(ByVal intDatabase As Integer, ByVal strTable As String, ByVal strField As String) As String
        Get
            Return ado_db(intDatabase).TableDefs(strTable).Fields(strField).Name
        End Get
        Set(ByVal Value As String)
            ado_db(intDatabase).TableDefs(strTable).Fields(strField).Name = Value
        End Set
    End Property

    Public Property TableDefs_Fields_Size(ByVal intDatabase As Integer, ByVal strTable As String, ByVal strField As String) As Integer
        Get
            Return ado_db(intDatabase).TableDefs(strTable).Fields(strField).Size
        End Get
        Set(ByVal Value As Integer)
            ado_db(intDatabase).TableDefs(strTable).Fields(strField).Size = Value
        End Set
    End Property

    Public ReadOnly Property TableDefs_Fields_Type(ByVal intDatabase As Integer, ByVal strTable As String, ByVal strField As String) As Short
        Get
            Return ado_db(intDatabase).TableDefs(strTable).Fields(strField).Type
        End Get
    End Property

    Public Property TableDefs_Fields_AllowZeroLength(ByVal intDatabase As Integer, ByVal strTable As String, ByVal strField As String) As Boolean
        Get
            Return ado_db(intDatabase).TableDefs(strTable).Fields(strField).AllowZeroLength
        End Get
        Set(ByVal Value As Boolean)
            ado_db(intDatabase).TableDefs(strTable).Fields(strField).AllowZeroLength = Value
        End Set
    End Property

    Public Property TableDefs_Fields_Required(ByVal intDatabase As Integer, ByVal strTable As String, ByVal strField As String) As Boolean
        Get
            Return ado_db(intDatabase).TableDefs(strTable).Fields(strField).Required
        End Get
        Set(ByVal Value As Boolean)
            ado_db(intDatabase).TableDefs(strTable).Fields(strField).Required = Value
        End Set
    End Property

    Public ReadOnly Property TableDefs_Fields_DefaultValue(ByVal intDatabase As Integer, ByVal strTable As String, ByVal strField As String) As Object
        Get
            Return ado_db(intDatabase).TableDefs(strTable).Fields(strField).DefaultValue
        End Get
    End Property

    Public ReadOnly Property TableDefs_Properties(ByVal intDatabase As Integer, ByVal strTable As String) As DAO.Properties
        Get
            Return ado_db(intDatabase).TableDefs(strTable).Properties
        End Get
    End Property

    ''' <summary>
    ''' Reads a table property by name. A property the table lacks raises an error, which reaches
    ''' the caller without being logged.
    ''' </summary>
    Public Function TableDefs_Property_GetValue(ByVal intDatabase As Integer, ByVal strTable As String, ByVal strProperty As String) As Object
        Return ado_db(intDatabase).TableDefs(strTable).Properties(strProperty).Value
    End Function

    ''' <summary>
    ''' Changes only a property that already exists; a new property needs CreateProperty followed by
    ''' Append_Properties.
    ''' </summary>
    Public Function TableDefs_Property_SetValue(ByVal intDatabase As Integer, ByVal strTable As String, ByVal strProperty As String, ByRef objValue As Object) As Boolean
        Try
            ado_db(intDatabase).TableDefs(strTable).Properties(strProperty).Value = objValue
            Return True
        Catch ex As Exception
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 161)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Creates the property on the named table and keeps it in ado_property without appending it.
    ''' Append_Properties then attaches it to the collection of the table named in that call.
    ''' </summary>
    Public Function CreateProperty(ByVal intDatabase As Integer, ByVal strTable As String, ByVal strProperty As String, Optional ByVal objType As Object = Nothing, Optional ByVal objValue As Object = Nothing, Optional ByVal objDDL As Object = Nothing) As Boolean
        Try
            If objType Is Nothing Then objType = System.Type.Missing
            If objValue Is Nothing Then objValue = System.Type.Missing
            If objDDL Is Nothing Then objDDL = System.Type.Missing
            ado_property = ado_db(intDatabase).TableDefs(strTable).CreateProperty(strProperty, objType, objValue, objDDL)
            Return True
        Catch ex As Exception
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 162)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Appends ado_property to the table's properties and releases it, leaving ado_property set to
    ''' Nothing.
    ''' </summary>
    Public Sub Append_Properties(ByVal intDatabase As Integer, ByVal strTable As String)
        Try
            ado_db(intDatabase).TableDefs(strTable).Properties.Append(ado_property)
            ReleaseObject(ado_property)
        Catch ex As Exception
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 163)
            Throw
        End Try
    End Sub

    Public Sub Delete_Properties(ByVal intDataBase As Integer, ByVal strTable As String, ByVal strName As String)
        Try
            ado_db(intDataBase).TableDefs(strTable).Properties.Delete(strName)
        Catch ex As Exception
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 164)
            Throw
        End Try
    End Sub

    Public ReadOnly Property Database_QueryDefs(ByVal intDatabase As Integer) As DAO.QueryDefs
        Get
            Return ado_db(intDatabase).QueryDefs
        End Get
    End Property

    ''' <summary>
    ''' Creates a query definition named strQuery, with SQL text when given, and keeps it in
    ''' ado_querydef.
    ''' </summary>
    Public Function CreateQueryDef(ByVal intDataBase As Integer, ByVal strQuery As String, Optional ByVal objSQLText As Object = Nothing) As Boolean
        Try
            If objSQLText Is Nothing Then objSQLText = System.Type.Missing
            ado_querydef = ado_db(intDataBase).CreateQueryDef(strQuery, objSQLText)
            Return True
        Catch ex As Exception
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 171)
            Throw
        End Try
    End Function

    Public Sub Delete_QueryDef(ByVal intDataBase As Integer, ByVal strQuery As String)
        Try
            ado_db(intDataBase).QueryDefs.Delete(strQuery)
        Catch ex As Exception
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 172)
            Throw
        End Try
    End Sub

    Public ReadOnly Property QueryDefs_RecordCount(ByVal intDatabase As Integer, ByVal strQuery As String) As Integer
        Get
            ' A snapshot's RecordCount counts only rows reached so far, so it is moved to its last
            ' row first, and closed after the count.
            Dim objRecordset As DAO.Recordset = ado_db(intDatabase).QueryDefs.Item(strQuery).OpenRecordset(DAO.RecordsetTypeEnum.dbOpenSnapshot, Reflection.Missing.Value)
            ' An empty result is at EOF at once, so MoveLast is skipped and the count is 0.
            If Not objRecordset.EOF Then objRecordset.MoveLast()
            QueryDefs_RecordCount = objRecordset.RecordCount
            objRecordset.Close()
        End Get
    End Property

    Public ReadOnly Property Database_Containers(ByVal intDatabase As Integer) As DAO.Containers
        Get
            Return ado_db(intDatabase).Containers
        End Get
    End Property

    ''' <summary>
    ''' Opens a DAO recordset on strRecordset in database intDatabase into slot intRecordset,
    ''' passing type, options and lock to DAO as given. The OLE DB queries later place strRecordset
    ''' after FROM, so they need it to be a table or query name.
    ''' </summary>
    Public Function OpenRecordset(ByVal intRecordset As Integer, ByVal intDatabase As Integer, ByVal strRecordset As String, Optional ByVal objType As Object = Nothing, Optional ByVal objOptions As Object = Nothing, Optional ByVal objLockEdit As Object = Nothing) As Boolean
        Dim strIndexFieldname() As String
        Try
            ' The DAO recordset is opened and registered for the DAO members and Close_Database;
            ' the slot records the database number, its OLE DB connection and the table name,
            ' which later queries use.
            ado_rs(intRecordset) = ado_db(intDatabase).OpenRecordset(strRecordset, objType, objOptions, objLockEdit)
            ado_recordset_name(intRecordset.ToString) = strRecordset
            ado_recordset_database(intRecordset.ToString) = intDatabase.ToString
            lstADO管理テーブル(intRecordset).intDatabase = intDatabase
            lstADO管理テーブル(intRecordset).connection = arrOleDbConnection(intDatabase)
            lstADO管理テーブル(intRecordset).テーブル名 = strRecordset
            ' Both arrays start as Nothing here. The index field names come from Recordset_Index
            ' and the key values from Seek_Recordset, so a freshly opened slot has neither.
            lstADO管理テーブル(intRecordset).arrIndexFieldName = strIndexFieldname
            lstADO管理テーブル(intRecordset).arrValue = strIndexFieldname
            If bln速度チェックログ書出し Then System.IO.File.AppendAllText("gi.dll.log", Now.ToString("yyyy/MM/dd HH:mm:ss:") & Now.Millisecond & "OpenRecordset    " & lstADO管理テーブル(intRecordset).intDatabase & " " & lstADO管理テーブル(intRecordset).テーブル名 & Environment.NewLine)
            Return True
        Catch ex As Exception
            MessageBox.Show(ex.StackTrace.ToString)
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 201)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Closes and releases the DAO recordset and drops its map entries. The slot's lstADO管理テーブル
    ''' entry keeps its connection, table, index and keys until OpenRecordset reuses the slot.
    ''' </summary>
    Public Sub Close_Recordset(ByVal intRecordset As Integer)
        Try
            ado_rs(intRecordset).Close()
            ReleaseObject(ado_rs(intRecordset))
            ado_recordset_database.Remove(intRecordset.ToString)
            ado_recordset_name.Remove(intRecordset.ToString)
        Catch ex As Exception
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 203)
            Throw
        End Try
    End Sub

    Public ReadOnly Property Recordset_Type(ByVal intRecordset As Integer) As Short
        Get
            Return ado_rs(intRecordset).Type
        End Get
    End Property

    Public ReadOnly Property Recordset_Name(ByVal intRecordset As Integer) As String
        Get
            Return ado_rs(intRecordset).Name
        End Get
    End Property

    ''' <summary>
    ''' The getter returns the DAO index name. The setter also records the index's column names,
    ''' which Seek_Recordset and the OLE DB queries need.
    ''' </summary>
    Public Property Recordset_Index(ByVal intRecordset As Integer) As String
        Get
            Return ado_rs(intRecordset).Index
        End Get
        Set(ByVal Value As String)
            Try
                Dim strIndexFieldname() As String
                ' The index columns come from the OLE DB "Indexes" schema, filtered first to this
                ' table and then to the index name. CopyToDataTable raises an error when no schema
                ' row matches the table, and that error ends in the Catch below.
                Dim indexes As DataTable = lstADO管理テーブル(intRecordset).connection.GetSchema("Indexes").Select("TABLE_NAME = '" & lstADO管理テーブル(intRecordset).テーブル名 & "'").CopyToDataTable
                Dim i As Integer = -1
                For Each row In indexes.Rows
                    ' For example, if the schema rows for index PK hold columns K1 and K2,
                    ' arrIndexFieldName becomes {K1, K2} in the order the rows arrive. A name that
                    ' matches no row leaves the array set to Nothing.
                    If row("INDEX_NAME") = Value Then
                        i += 1
                        ReDim Preserve strIndexFieldname(i)
                        strIndexFieldname(i) = row("COLUMN_NAME")
                    End If
                Next
                lstADO管理テーブル(intRecordset).arrIndexFieldName = strIndexFieldname
                ado_rs(intRecordset).Index = Value
            Catch ex As Exception
                ' An error anywhere in the setter is shown in a message box and not rethrown, so
                ' the caller is not told. The DAO Index is set only if every earlier step
                ' succeeded.
                MessageBox.Show(ex.StackTrace.ToString)
            End Try
        End Set
    End Property

    Public ReadOnly Property Recordset_NoMatch(ByVal intRecordset As Integer) As Boolean
        Get
            ' Reading NoMatch also clears the EOF flag. No row qualifies for the keys of the last
            ' Seek when Recordset_Field_GetValue returns Nothing for the first index field.
            lstADO管理テーブル(intRecordset).EOF = False
            ' The result comes from a fresh OLE DB query rather than from DAO's NoMatch, and it
            ' needs arrIndexFieldName set by Recordset_Index. A found row whose first index field
            ' is Null is returned as DBNull, not Nothing, and so counts as a match.
            Return Recordset_Field_GetValue(intRecordset, lstADO管理テーブル(intRecordset).arrIndexFieldName(0)) Is Nothing
        End Get
    End Property

    Public ReadOnly Property Recordset_BOF(ByVal intRecordset As Integer) As Boolean
        Get
            Return ado_rs(intRecordset).BOF
        End Get
    End Property

    ''' <summary>
    ''' Returns the flag kept in lstADO管理テーブル, not the DAO recordset's EOF. MoveNext_Recordset sets
    ''' the flag, and MoveFirst_Recordset and Recordset_NoMatch clear it, so a MoveFirst, read,
    ''' MoveNext loop handles one row.
    ''' </summary>
    Public ReadOnly Property Recordset_EOF(ByVal intRecordset As Integer) As Boolean
        Get
            Return lstADO管理テーブル(intRecordset).EOF
        End Get
    End Property

    Public ReadOnly Property Recordset_LastModified(ByVal intRecordset As Integer) As Array
        Get
            Return ado_rs(intRecordset).LastModified
        End Get
    End Property

    Public ReadOnly Property Recordset_RecordCount(ByVal intRecordset As Integer) As Integer
        Get
            Return ado_rs(intRecordset).RecordCount
        End Get
    End Property

    ''' <summary>
    ''' Setting the bookmark moves only the DAO recordset. The OLE DB reads still use the keys of
    ''' the last Seek_Recordset.
    ''' </summary>
    Public Property Recordset_Bookmark(ByVal intRecordset As Integer) As Array
        Get
            Return ado_rs(intRecordset).Bookmark
        End Get
        Set(ByVal Value As Array)
            ado_rs(intRecordset).Bookmark = Value
        End Set
    End Property

    Public ReadOnly Property Recordset_Fields(ByVal intRecordset As Integer) As DAO.Fields
        Get
            Return ado_rs(intRecordset).Fields
        End Get
    End Property

    Public ReadOnly Property Recordset_Fields_FieldSize(ByVal intRecordset As Integer, ByVal strField As String) As Integer
        Get
            Return ado_rs(intRecordset).Fields.Item(strField).FieldSize
        End Get
    End Property

    Public Property Recordset_Fields_Size(ByVal intRecordset As Integer, ByVal strField As String) As Integer
        Get
            Return ado_rs(intRecordset).Fields.Item(strField).Size
        End Get
        Set(ByVal Value As Integer)
            ado_rs(intRecordset).Fields.Item(strField).Size = Value
        End Set
    End Property

    Public ReadOnly Property Recordset_Fields_Type(ByVal intRecordset As Integer, ByVal strField As String) As Short
        Get
            Return ado_rs(intRecordset).Fields.Item(strField).Type
        End Get
    End Property

    ''' <summary>
    ''' Returns True when at least one row of the slot's table matches all the given field = value
    ''' pairs. It returns False when no row matches, or when anything fails, in which case the error
    ''' is shown in a message box only. A pair with a blank field or a blank value is left out, and
    ''' with no pairs left the query has no WHERE, so any row gives True.
    ''' </summary>
    Public Function Recordset_Field_GetValue_WHERE(ByVal intRecordset As Integer, ByVal strField1 As String, ByVal strValue1 As String, ByVal strField2 As String, ByVal strValue2 As String, ByVal strField3 As String, ByVal strValue3 As String, ByVal strField4 As String, ByVal strValue4 As String) As Object
        Try
            Dim objCommand As OleDbCommand
            objCommand = New OleDbCommand()
            objCommand.Connection = lstADO管理テーブル(intRecordset).connection
            Dim strSelect As String = "SELECT " & strField1
            Dim strFrom As String = " FROM " & lstADO管理テーブル(intRecordset).テーブル名
            Dim strWhere As String = ""
            ' OLE DB parameters are positional, so each ? is added in the order it appears in the
            ' text. Example: (A,"1"), (B,""), (C,"3") gives SELECT A FROM T WHERE A = ? AND C = ?
            ' with the parameters "1" and "3".
            If String.IsNullOrWhiteSpace(strField1) = False And String.IsNullOrWhiteSpace(strValue1) = False Then
                If String.IsNullOrWhiteSpace(strWhere) = False Then strWhere &= " AND "
                strWhere &= strField1 & " = ?"
                objCommand.Parameters.AddWithValue("?", strValue1)
            End If
            If String.IsNullOrWhiteSpace(strField2) = False And String.IsNullOrWhiteSpace(strValue2) = False Then
                If String.IsNullOrWhiteSpace(strWhere) = False Then strWhere &= " AND "
                strWhere &= strField2 & " = ?"
                objCommand.Parameters.AddWithValue("?", strValue2)
            End If
            If String.IsNullOrWhiteSpace(strField3) = False And String.IsNullOrWhiteSpace(strValue3) = False Then
                If String.IsNullOrWhiteSpace(strWhere) = False Then strWhere &= " AND "
                strWhere &= strField3 & " = ?"
                objCommand.Parameters.AddWithValue("?", strValue3)
            End If
            If String.IsNullOrWhiteSpace(strField4) = False And String.IsNullOrWhiteSpace(strValue4) = False Then
                If String.IsNullOrWhiteSpace(strWhere) = False Then strWhere &= " AND "
                strWhere &= strField4 & " = ?"
                objCommand.Parameters.AddWithValue("?", strValue4)
            End If
            If String.IsNullOrWhiteSpace(strWhere) = False Then
                strWhere = " WHERE " & strWhere
            End If
            objCommand.CommandText = strSelect & strFrom & strWhere
            If bln速度チェックログ書出し Then System.IO.File.AppendAllText("gi.dll.log", Now.ToString("yyyy/MM/dd HH:mm:ss:") & Now.Millisecond & "Recordset_Field_GetValue_WHERE   " & objCommand.CommandText & Environment.NewLine)

            ' Only the first Read matters: the Return inside the loop leaves at once, and the
            ' Finally block still closes the reader and disposes the command.
            Dim ado_datareader = objCommand.ExecuteReader()
            Try
                Do While ado_datareader.Read()
                    Return True
                Loop
            Finally
                ado_datareader.Close()
                objCommand.Dispose()
            End Try
        Catch ex As Exception
            MessageBox.Show(ex.StackTrace.ToString)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Reads strField from the first row that matches the keys of the last Seek_Recordset, using a
    ''' fresh OLE DB query rather than the DAO recordset's current row. It returns Nothing when no
    ''' row matches and DBNull when the column is Null.
    ''' </summary>
    Public Function Recordset_Field_GetValue(ByVal intRecordset As Integer, ByVal strField As String) As Object
        Try
            Dim objCommand As OleDbCommand
            Dim ado_datareader As OleDbDataReader
            If bln速度チェックログ書出し Then System.IO.File.AppendAllText("gi.dll.log", Now.ToString("yyyy/MM/dd HH:mm:ss:") & Now.Millisecond & " Recordset_Field_GetValue " & intRecordset & " " & strField & Environment.NewLine)
            objCommand = New OleDbCommand()
            objCommand.Connection = lstADO管理テーブル(intRecordset).connection
            Dim strSelect As String = "SELECT " & strField
            Dim strFrom As String = " FROM " & lstADO管理テーブル(intRecordset).テーブル名
            Dim strWhere As String = ""
            ' Pairs each index field with the stored key in the same position and applies the
            ' stored comparison to every field. It stops at the first empty field name and skips
            ' fields that have no stored key. Example: fields {K1, K2}, comparison "=" and keys
            ' {"A","5"} give SELECT F FROM T WHERE K1=? AND K2=?; with no keys there is no WHERE
            ' and the table's first row is read.
            For i = 0 To lstADO管理テーブル(intRecordset).arrIndexFieldName.Length - 1
                If String.IsNullOrEmpty(lstADO管理テーブル(intRecordset).arrIndexFieldName(i)) Then
                    Exit For
                End If
                If lstADO管理テーブル(intRecordset).arrValue Is Nothing Then
                    Continue For
                Else
                    If lstADO管理テーブル(intRecordset).arrValue.Length - 1 < i Then
                        Continue For
                    End If
                End If
                If String.IsNullOrWhiteSpace(strWhere) = False Then strWhere &= " AND "
                strWhere &= lstADO管理テーブル(intRecordset).arrIndexFieldName(i) & lstADO管理テーブル(intRecordset).演算子 & "?"
                ' A key that is Nothing is bound as an empty string.
                objCommand.Parameters.AddWithValue("?", If(lstADO管理テーブル(intRecordset).arrValue(i), ""))
            Next
            If String.IsNullOrWhiteSpace(strWhere) = False Then
                strWhere = " WHERE " & strWhere
            End If
            objCommand.CommandText = strSelect & strFrom & strWhere
            If bln速度チェックログ書出し Then System.IO.File.AppendAllText("gi.dll.log", Now.ToString("yyyy/MM/dd HH:mm:ss:") & Now.Millisecond & " Recordset_Field_GetValue " & objCommand.CommandText & Environment.NewLine)

            ' The query has no ORDER BY, so when more than one row qualifies, the value comes from
            ' whichever row the provider yields first.
            ado_datareader = objCommand.ExecuteReader()
            Try
                Do While ado_datareader.Read()
                    Return ado_datareader.Item(strField)
                Loop
            Finally
                ado_datareader.Close()
                objCommand.Dispose()
            End Try
            Return Nothing

        Catch ex As Exception
            MessageBox.Show(ex.StackTrace.ToString)
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 211)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Writes to the DAO recordset's current row, not through OLE DB. The row must therefore be
    ''' positioned by Seek_Recordset or another DAO move, and the change is saved only between
    ''' Edit_Recordset or AddNew_Recordset and Update_Recordset.
    ''' </summary>
    Public Function Recordset_Field_SetValue(ByVal intRecordset As Integer, ByVal strField As String, ByRef objValue As Object) As Boolean
        Try
            If bln速度チェックログ書出し Then System.IO.File.AppendAllText("gi.dll.log", Now.ToString("yyyy/MM/dd HH:mm:ss:") & Now.Millisecond & "Recordset_Field_SetValue" & strField & " " & objValue & Environment.NewLine)
            ado_rs(intRecordset).Fields(strField).Value = objValue
            Return True
        Catch ex As Exception
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 212)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Records the comparison and keys for the OLE DB reads and seeks the DAO recordset with its
    ''' current index. Recordset_Index must have been set first, so that arrIndexFieldName holds the
    ''' column names.
    ''' </summary>
    Public Sub Seek_Recordset(ByVal intRecordset As Integer, ByVal strComparison As String, ByVal objKey1 As Object, Optional ByVal objKey2 As Object = Nothing, Optional ByVal objKey3 As Object = Nothing, Optional ByVal objKey4 As Object = Nothing, Optional ByVal objKey5 As Object = Nothing, Optional ByVal objKey6 As Object = Nothing, Optional ByVal objKey7 As Object = Nothing, Optional ByVal objKey8 As Object = Nothing, Optional ByVal objKey9 As Object = Nothing, Optional ByVal objKey10 As Object = Nothing, Optional ByVal objKey11 As Object = Nothing, Optional ByVal objKey12 As Object = Nothing, Optional ByVal objKey13 As Object = Nothing)
        Dim arrValue() As String
        Try
            If bln速度チェックログ書出し Then System.IO.File.AppendAllText("gi.dll.log", Now.ToString("yyyy/MM/dd HH:mm:ss:") & Now.Millisecond & "Seek_Recordset   " & intRecordset & " " & strComparison & " " & objKey1 & Environment.NewLine)
            lstADO管理テーブル(intRecordset).演算子 = strComparison
            Dim i As Integer = 0
            ' Pairs each index field with the key argument in the same position. Only objKey1 to
            ' objKey6 are stored for the query; the loop stops at the seventh field, so objKey7 to
            ' objKey13 reach only the DAO recordset's Seek below.
            For Each fld As String In lstADO管理テーブル(intRecordset).arrIndexFieldName
                If String.IsNullOrEmpty(fld) Then
                    Exit For
                Else
                    ' Keys are stored as strings, so a numeric key 5 becomes "5". If the first
                    ' index field name is empty, the array stays Nothing and later reads run
                    ' without a WHERE.
                    ReDim Preserve arrValue(i)
                    Select Case i
                        Case 0
                            arrValue(i) = objKey1
                        Case 1
                            arrValue(i) = objKey2
                        Case 2
                            arrValue(i) = objKey3
                        Case 3
                            arrValue(i) = objKey4
                        Case 4
                            arrValue(i) = objKey5
                        Case 5
                            arrValue(i) = objKey6
                        Case Else
                            Exit For
                    End Select
                    i += 1
                End If
            Next
            lstADO管理テーブル(intRecordset).arrValue = arrValue
            ' The DAO recordset seeks the same keys, so that its members and writes act on that row.
            ado_rs(intRecordset).Seek(strComparison, objKey1, objKey2, objKey3, objKey4, objKey5, objKey6, objKey7, objKey8, objKey9, objKey10, objKey11, objKey12, objKey13)
        Catch ex As Exception
            MessageBox.Show(ex.StackTrace.ToString)
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 221)
            Throw
        End Try
    End Sub

    Public Sub MoveFirst_Recordset(ByVal intRecordset As Integer)
        Try
            ' Only clears the EOF flag. The DAO recordset is not moved, and the next OLE DB read
            ' still uses the last Seek keys.
            lstADO管理テーブル(intRecordset).EOF = False
            If bln速度チェックログ書出し Then System.IO.File.AppendAllText("gi.dll.log", Now.ToString("yyyy/MM/dd HH:mm:ss:") & Now.Millisecond & "MoveFirst_Recordset   " & intRecordset & Environment.NewLine)
        Catch ex As Exception
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 231)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Moves only the DAO recordset; the EOF flag and the stored keys are unchanged.
    ''' </summary>
    Public Sub MoveLast_Recordset(ByVal intRecordset As Integer)
        Try
            ado_rs(intRecordset).MoveLast()
        Catch ex As Exception
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 233)
            Throw
        End Try
    End Sub

    Public Sub MoveNext_Recordset(ByVal intRecordset As Integer)
        Try
            If bln速度チェックログ書出し Then System.IO.File.AppendAllText("gi.dll.log", Now.ToString("yyyy/MM/dd HH:mm:ss:") & Now.Millisecond & "MoveNext_Recordset   " & intRecordset & Environment.NewLine)
            ' Sets the flag without moving anything, so Recordset_EOF becomes True after a single
            ' MoveNext, whatever rows remain.
            lstADO管理テーブル(intRecordset).EOF = True
        Catch ex As Exception
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 235)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Moves only the DAO recordset; the OLE DB reads are unaffected.
    ''' </summary>
    Public Sub MovePrevious_Recordset(ByVal intRecordset As Integer)
        Try
            ado_rs(intRecordset).MovePrevious()
        Catch ex As Exception
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 237)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Positions the DAO recordset by a criteria string. Recordset_Field_GetValue still reads by
    ''' the keys of the last Seek_Recordset.
    ''' </summary>
    Public Sub FindFirst_Recordset(ByVal intRecordset As Integer, ByVal strCriterria As String)
        Try
            ado_rs(intRecordset).FindFirst(strCriterria)
        Catch ex As Exception
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 241)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Starts a new DAO row. Values go in with Recordset_Field_SetValue and are saved by
    ''' Update_Recordset.
    ''' </summary>
    Public Sub AddNew_Recordset(ByVal intRecordset As Integer)
        Try
            ado_rs(intRecordset).AddNew()
        Catch ex As Exception
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 251)
            Throw
        End Try
    End Sub

    Public Sub Edit_Recordset(ByVal intRecordset As Integer)
        Try
            ado_rs(intRecordset).Edit()
        Catch ex As Exception
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 252)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Returns True for every slot without consulting the recordset.
    ''' </summary>
    Public ReadOnly Property Recordset_Updatable(ByVal intRecordset As Integer) As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Both options are passed to DAO's Update unchanged.
    ''' </summary>
    Public Sub Update_Recordset(ByVal intRecordset As Integer, Optional ByVal intUpdateType As Integer = 1, Optional ByVal blnForce As Boolean = False)
        Try
            ado_rs(intRecordset).Update(intUpdateType, blnForce)
        Catch ex As Exception
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 253)
            Throw
        End Try
    End Sub

    Public Sub Delete_Recordset(ByVal intRecordset As Integer)
        Try
            ado_rs(intRecordset).Delete()
        Catch ex As Exception
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 254)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Drops this wrapper's reference to a COM object: ReleaseComObject decrements the runtime
    ''' callable wrapper's count once, and with force, FinalReleaseComObject drops it to zero.
    ''' Because the parameter is ByRef, the caller's field or array slot is then set to Nothing,
    ''' which is why closed slots read as Nothing. Values that are not COM objects are only cleared.
    ''' </summary>
    Private Sub ReleaseObject(Of T)(ByRef o As T,
        Optional ByVal force As Boolean = False)
        If o IsNot Nothing AndAlso _
         System.Runtime.InteropServices.Marshal. _
             IsComObject(o) Then
            If force Then
                System.Runtime.InteropServices.Marshal. _
                     FinalReleaseComObject(o)
            Else
                System.Runtime.InteropServices.Marshal. _
                     ReleaseComObject(o)
            End If
        End If
        o = Nothing
    End Sub

End Class
