Option Explicit On

Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

''' <summary>
''' The ComClass attribute takes its class, interface and events identifiers from the three
''' constants below, so a COM client registered against them finds this class only while those
''' values stay unchanged.
''' </summary>
<Microsoft.VisualBasic.ComClass(ADOAccess.ClassId, ADOAccess.InterfaceId, ADOAccess.EventsId)> Public Class ADOAccess

    'The following GUIDs are used to identify the classes, interfaces, and event interfaces.
    '<==== MAKE SURE TO REPLACE THEM IF YOU REUSE THIS PROJECT ====>
    '
    Public Const ClassId As String = "56BA9109-0258-4072-B80B-290FF18B9FFC"
    Public Const InterfaceId As String = "6FDC1A09-7587-4CAB-8A3B-BC6D8B61703E"
    Public Const EventsId As String = "B12D16F1-2B51-4D3A-8632-80DA3BA86779"
    '
    '<==== MAKE SURE TO REPLACE THEM IF YOU REUSE THIS PROJECT ====>

#Region "プライベート変数"
    '***************************************************************************************************

    Protected _blnSQLClient_OLEDB As Boolean = True
    'ｴﾗｰﾛｸﾞｵﾌﾞｼﾞｪｸﾄ
    Protected myEventlog As SkClasses.Common.SkLog.SKEventLog

    'ADO専用オブジェクト 
    Protected ado_en As DAO.DBEngine                        ' Microsoft DAO 6.0 Object Library.DBEngine クラス の新しいインスタンスを初期化します。
    '【ADO】データ群トレイ
    '  .ワークスペース 
    Protected ado_ws(1) As DAO.Workspace
    '  .データベース 
    Protected ado_db(512) As DAO.Database
    '  .レコードセット
    Protected Const RsMx As Integer = 229
    ''' <summary>
    ''' Recordset numbers run from 0 to 937; lstADO管理テーブル is declared with the same bound, so one
    ''' number addresses both the DAO recordset here and its handle state there.
    ''' </summary>
    Protected ado_rs(937) As DAO.Recordset
    '  .テーブル定義
    Protected ado_tabledef As DAO.TableDef
    '  .インデックス
    Protected ado_index As DAO.Index
    '  .インデックスフィールド
    Protected ado_indexfield As DAO.Field
    '  .フィールド
    Protected ado_field As DAO.Field
    '  .プロパティ
    Protected ado_property As DAO.Property
    'クエリ定義
    Protected ado_querydef As DAO.QueryDef
    '-----ADO関係用
    ' ADOワークスペース名称
    Protected ado_workspace_name As Hashtable
    ' ADOワークスペース⇔データベース
    Protected ado_database_workspace As Hashtable
    ' ADOデータベース名称
    Protected ado_database_name As Hashtable
    ' ADOレコードセットデータベース
    Protected ado_recordset_database As Hashtable
    ' ADOレコードセット
    Protected ado_recordset_name As Hashtable
    ''' <summary>
    ''' One OleDb connection per database number, parallel to ado_db (both bound 512, so numbers 0
    ''' to 512); only the OleDb branch of OpenDatabase fills a slot, and OpenRecordset copies it
    ''' into the recordset handle for later reads.
    ''' </summary>
    Private arrOleDbConnection(512) As System.Data.OleDb.OleDbConnection
    ''' <summary>
    ''' A single command shared by the whole instance; it is created without a connection, the
    ''' SqlClient branch of OpenDatabase attaches one on its first call and reuses it afterwards,
    ''' and Recordset_Field_GetValue_WHERE runs its reader on it.
    ''' </summary>
    Private commandSQL As System.Data.SqlClient.SqlCommand = New System.Data.SqlClient.SqlCommand()

    ' ADO管理テーブル
    Protected lstADO管理テーブル(937) As ADO管理テーブル

    '256速度チェック用
    Private bln速度チェックログ書出し As Boolean = False

    '***************************************************************************************************
#End Region

    ''' <summary>
    ''' Sets up the event log writer, the DAO engine and the five empty name tables; nothing is
    ''' connected until CreateWorkspace and OpenDatabase are called.
    ''' </summary>
    Public Sub New()

        'ｴﾗｰﾛｸﾞｵﾌﾞｼﾞｪｸﾄ
        myEventlog = New SkClasses.Common.SkLog.SKEventLog

        ' Microsoft DAO 6.0 Object Library.DBEngine クラス の新しいインスタンスを初期化します。
        ado_en = New DAO.DBEngine

        ' ADOワークスペース名称
        ado_workspace_name = New Hashtable
        ' ADOワークスペース⇔データベース
        ado_database_workspace = New Hashtable
        ' ADOデータベース名称
        ado_database_name = New Hashtable
        ' ADOレコードセットデータベース
        ado_recordset_database = New Hashtable
        ' ADOレコードセット
        ado_recordset_name = New Hashtable

    End Sub

#Region "ADO機能群＞ADOエンジン"
    '★　ADO - ADOエンジン用

    'プロパティ ...System Database ファイルのパスを指定します。
    'GET System Database ファイルのパスを指定します。
    'SET System Database ファイルのパスを指定します。
    Public Property SystemDB() As String
        Get
            SystemDB = ado_en.SystemDB
        End Get
        Set(value As String)
            ado_en.SystemDB = value
        End Set
    End Property

    'Errors ...DBEngine オブジェクトの Errors コレクションの参照を返します。
    'GET DBEngine オブジェクトの Errors コレクションの参照を返します。
    Public ReadOnly Property Errors() As DAO.Errors
        Get
            Errors = ado_en.Errors
        End Get
    End Property

    '添え字は 0 から始まります。
    'Errors_Count ...オブジェクトが属しているコレクション内のオブジェクトの数を戻り値として返します。（読み取り専用です。）
    'GET Errors.Count オブジェクトが属しているコレクション内のオブジェクトの数を戻り値として返します。（読み取り専用です。）
    Public ReadOnly Property Errors_Count() As Short
        Get
            Errors_Count = ado_en.Errors.Count
        End Get
    End Property

    '[添え字 0（ゼロ）指定で固定]
    '例: NumberStr = ado_en.Errors.Item(0).Number
    'Errors_Number ...オブジェクトの Number プロパティの値を戻り値として返します。
    'GET Errors.Number オブジェクトの Number プロパティの値を戻り値として返します。（読み取り専用です。）
    Public ReadOnly Property Errors_Number() As Integer
        Get
            ' Reads the first entry of the engine's Errors collection, so it raises an error when
            ' that collection is empty; check Errors_Count first.
            Errors_Number = ado_en.Errors(0).Number
        End Get
    End Property
#End Region

#Region "ADO機能群＞Workspace"
    '★　ADO - Workspace用


    'Workspace コレクションにオブジェクトを追加します。追加が成功すると、True を返します。
    Public Function CreateWorkspace(intWorkspace As Integer,
                                    strWorkspace As String,
                                    strUserName As String,
                                    strPassword As String,
                                      Optional objUseType As Object = 2) _
                                  As Boolean
        Try
            ' The timing line is appended to a log file in the current directory only while
            ' bln速度チェックログ書出し is True; that field starts False, and the same guard wraps the other
            ' timing lines.
            If bln速度チェックログ書出し Then File.AppendAllText("gi.dll.log", Now.ToString("yyyy/MM/dd HH:mm:ss:") & Now.Millisecond & "CreateWorkspace   " & intWorkspace & " " & strWorkspace & " " & strUserName & "" & Environment.NewLine)
            ' ado_ws is declared with upper bound 1, so only workspace numbers 0 and 1 exist; any
            ' other number raises IndexOutOfRangeException, which the Catch logs and rethrows.
            ' Reusing a number replaces the slot's reference without closing the earlier
            ' workspace.
            ado_ws(intWorkspace) = ado_en.CreateWorkspace(strWorkspace, strUserName, strPassword, objUseType)

            CreateWorkspace = True
        Catch ex As Exception
            ' Each wrapper logs under its own event id (1 here, 2 for Close_Workspace, and so on),
            ' so the log shows which call failed; the bare Throw then passes the same exception on
            ' with its stack intact.
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 1)
            Throw
        End Try
    End Function

    Public Sub Close_Workspace(intWorkspace As Integer)
        Try
            If bln速度チェックログ書出し Then File.AppendAllText("gi.dll.log", Now.ToString("yyyy/MM/dd HH:mm:ss:") & Now.Millisecond & "Close_Workspace   " & intWorkspace & Environment.NewLine)
            ' Closing leaves the slot holding the closed workspace and does not touch the name
            ' tables, so databases registered against this workspace number stay listed until
            ' Close_Database runs.
            ado_ws(intWorkspace).Close()

        Catch ex As Exception
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 2)
            Throw
        End Try
    End Sub

    'WorkSpace.BeginTrans
    Public Sub BeginTrans_Workspace(intWorkspace As Integer)
        Try
            ' The transaction covers DAO work in this workspace only; statements sent by
            ' Execute_Database or Recordset_Field_GetValue travel over their own OleDb or
            ' SqlClient connections and are not part of it.
            ado_ws(intWorkspace).BeginTrans()
        Catch ex As Exception
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 11)
            Throw
        End Try
    End Sub

    'WorkSpace.CommitTrans
    Public Sub CommitTrans_Workspace(intWorkspace As Integer)
        Try
            ado_ws(intWorkspace).CommitTrans()
        Catch ex As Exception
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 12)
            Throw
        End Try
    End Sub

    'WorkSpace.Rollback
    Public Sub Rollback_Workspace(intWorkspace As Integer)
        Try
            ado_ws(intWorkspace).Rollback()
        Catch ex As Exception
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 13)
            Throw
        End Try
    End Sub

    'プロパティ ...Workspace の名前を指定します。読み取り専用です。
    'GET Workspace の名前を指定します。読み取り専用です。
    'SET Workspace の名前を指定します。読み取り専用です。
    Public Property Workspace_Name(intWorkSpace As Integer) As String
        Get
            Workspace_Name = ado_ws(intWorkSpace).Name
        End Get
        Set(value As String)
            ado_ws(intWorkSpace).Name = value
        End Set
    End Property

    'プロパティ ...Databases コレクション への参照を表します。
    'GET Databases コレクション への参照を表します。
    Public ReadOnly Property Workspace_Databases(intWorkSpace As Integer) As DAO.Databases
        Get
            Workspace_Databases = ado_ws(intWorkSpace).Databases
        End Get
    End Property
#End Region

#Region "ADO機能群＞Database"
    '★　ADO - Database用

    '新規作成 & 接続
    Public Function CreateDatabase(intDatabase As Integer,
                                   intWorkspace As Integer,
                                   strDatabase As String,
                                   strConnect As String,
                                     Optional objOption As Object = Nothing) As Boolean
        Try
            'ADOデータベース生成 
            If objOption Is Nothing Then objOption = System.Type.Missing
            ' System.Type.Missing makes COM interop omit the optional argument so DAO applies its
            ' own default, where Nothing would send an empty value instead; the other optional
            ' parameters in this class use the same substitution.
            ado_db(intDatabase) = ado_ws(intWorkspace).CreateDatabase(strDatabase, strConnect, objOption)

            ' ADOワークスペース⇔データベース
            If ado_database_workspace.Contains(intDatabase.ToString) = True Then
                ado_database_workspace(intDatabase.ToString) = intWorkspace.ToString
            Else
                ado_database_workspace.Add(intDatabase.ToString, intWorkspace.ToString)
            End If
            ' ADOデータベース名称
            If ado_database_name.Contains(intDatabase.ToString) = True Then
                ado_database_name(intDatabase.ToString) = strDatabase
            Else
                ado_database_name.Add(intDatabase.ToString, strDatabase)
            End If
            CreateDatabase = True
        Catch ex As Exception
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 100)
            Throw
        End Try
    End Function

    'Open
    Public Function OpenDatabase(intDatabase As Integer,
                                 intWorkspace As Integer,
                                 strDatabase As String,
                                   Optional objOptions As Object = False,
                                   Optional objReadOnly As Object = False,
                                   Optional objConnect As Object = Nothing) As Boolean
        Try
            ' _blnSQLClient_OLEDB picks the back end: True, its initial value, uses one shared
            ' SqlClient connection and opens no DAO database; False opens an OleDb connection and
            ' a DAO database for this number. Close_Database, OpenRecordset and Close_Recordset
            ' branch on the same flag, so it has to keep its value between opening and closing.
            If _blnSQLClient_OLEDB = True Then
                ' The connection is opened only on the first call. Later calls reuse it whatever
                ' intDatabase or strDatabase they pass, and strDatabase is only recorded in the
                ' name table below.
                If Me.commandSQL.Connection Is Nothing Then

                    Dim connection As System.Data.SqlClient.SqlConnection = New System.Data.SqlClient.SqlConnection()
                    ' The connection string is fixed here; no argument of this method changes it.
                    connection.ConnectionString = "Data Source=localhost;Data Source=.\SQLExpress;Initial Catalog=ctsys;User ID=sa;Password=<password>;"
                    connection.Open()

                    Me.commandSQL.Connection = connection
                Else

                End If
            Else

                Dim objAccDBdb As System.Data.OleDb.OleDbConnection

                '生成（構築）
                objAccDBdb = New System.Data.OleDb.OleDbConnection

                '接続プロパティの設定
                Dim strExPasssWord As String = ""
                ' The system database path is fixed and is joined into the connection string below
                ' as its Jet OLEDB:System database entry.
                Dim strExSystemDB As String = "C:\ct\sys\CTsys.mdw"

                If objConnect Is Nothing Then
                Else
                    ' A DAO-style connect string carries the database password after the ";PWD="
                    ' marker; replacing that marker gives the OLE DB property name, and its
                    ' leading semicolon separates it from the system database entry it is appended
                    ' to. When objConnect is Nothing, nothing is appended.
                    strExPasssWord = objConnect.Replace(";PWD=", ";Jet OLEDB:Database Password=")
                End If
                objAccDBdb.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;" &
                                              "Data Source=" & strDatabase & ";" &
                                              "Password=<password>;" &
                                              "User ID=CTﾕｰｻﾞｰ;" &
                                              "Jet OLEDB:System database=" & strExSystemDB &
                                                strExPasssWord
                'データベースの接続オープン
                objAccDBdb.Open()
                ' The connection is kept under the database number for OpenRecordset and
                ' Execute_Database; opening the same number again replaces the reference without
                ' closing the earlier connection.
                arrOleDbConnection(intDatabase) = objAccDBdb
                ' The DAO database of the same file is opened through the workspace into ado_db
                ' and registered as CreateDatabase does, for the Database_* and TableDef members.
                ado_db(intDatabase) = ado_ws(intWorkspace).OpenDatabase(strDatabase, objOptions, objReadOnly, objConnect)
            End If
            ' Assigning through the Hashtable indexer adds the key when it is absent and replaces
            ' it otherwise, the same result as the Contains/Add pairs in CreateDatabase; both back
            ' ends register the number here.
            ado_database_workspace(intDatabase.ToString) = intWorkspace.ToString
            ado_database_name(intDatabase.ToString) = strDatabase
            OpenDatabase = True

        Catch ex As Exception
            ' MessageBox.Show is modal, so the failure is logged and rethrown only after the user
            ' closes the box.
            MessageBox.Show("失敗！")
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 101)
            Throw
        End Try
    End Function

    'Close ---データベースオブジェクトを閉じます。
    Public Sub Close_Database(intDatabase As Integer)
        Try
            ''ADOデータベースクローズ
            ' On SQL Server no DAO database or recordset was opened, so the scan is skipped.
            Dim blnClosed As Boolean = _blnSQLClient_OLEDB
            Dim intRecordsetNo As Integer
            ' Closing a recordset changes both the DAO Recordsets collection and the name tables,
            ' so blnClosed is set False after each close and the scan starts again; a full pass
            ' that closes nothing ends the loop.
            While blnClosed = False
                blnClosed = True
                For Each objRecordset As DAO.Recordset In ado_db(intDatabase).Recordsets
                    For Each hashEntry As DictionaryEntry In ado_recordset_name
                        ' A DAO recordset is matched to a recordset number when its Name equals
                        ' the text passed to OpenRecordset and that number's database entry is
                        ' this database; numbers opened on other databases with the same source
                        ' stay open.
                        If hashEntry.Value = objRecordset.Name Then
                            If ado_recordset_database(hashEntry.Key) = intDatabase.ToString Then
                                intRecordsetNo = hashEntry.Key
                                Call Close_Recordset(intRecordsetNo)
                                blnClosed = False
                                ' Exit For leaves the Hashtable enumeration right after
                                ' Close_Recordset removed entries from it, because enumerating a
                                ' changed Hashtable any further throws InvalidOperationException.
                                Exit For
                            End If
                        End If
                    Next
                Next
            End While
            ' The DAO database exists only in OleDb mode, so only then is it closed; ReleaseObject
            ' on the next line accepts a Nothing slot.
            If Not _blnSQLClient_OLEDB Then ado_db(intDatabase).Close()
            ' ReleaseObject takes the slot ByRef, so ado_db(intDatabase) is Nothing afterwards and
            ' the Database_* members fail for this number until it is opened again.
            ReleaseObject(ado_db(intDatabase), False)
            ' The OleDb connection of the handle is closed with it; CreateDatabase and SQL Server
            ' open none.
            If arrOleDbConnection(intDatabase) IsNot Nothing Then arrOleDbConnection(intDatabase).Close()

            ''ADOデータベース名称
            ado_database_workspace.Remove(intDatabase.ToString)
            ' ADOデータベース
            ado_database_name.Remove(intDatabase.ToString)

        Catch ex As Exception
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 102)
            Throw
        End Try
    End Sub

    '選択クエリを実行します。 追加クエリや削除クエリ、作成クエリなど、レコードを返さないクエリを実行します。
    '失敗した場合、Execute メソッドは Fail を戻り値として返します。
    Public Sub Execute_Database(intDatabase As Integer, strQuery As String, Optional objOptions As Object = Nothing)
        Try
            If objOptions Is Nothing Then objOptions = System.Type.Missing

            ''ADOデータベース実行 
            ' OleDbCommand オブジェクトのインスタンスを生成する 
            Dim objCmd = New System.Data.OleDb.OleDbCommand

            ' SQL 文を実行する OleDbConnection のインスタンスを設定する 
            objCmd.Connection = arrOleDbConnection(intDatabase)

            ' 実行する SQL 文を設定する 
            objCmd.CommandText = strQuery

            ' The statement runs on the OleDb connection stored for this database number by
            ' OpenDatabase in OleDb mode, so it is outside any DAO workspace transaction, and its
            ' affected-row count is discarded.
            objCmd.ExecuteNonQuery()

        Catch ex As Exception
            ' The stack trace is shown in a modal box before the exception is logged and rethrown.
            MessageBox.Show(ex.StackTrace.ToString)
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 111)
            Throw
        End Try
    End Sub

    '"DatabaseName の変数への参照を返します。
    Public ReadOnly Property Database_Name(intDatabase As Integer) As String
        Get
            ' Database_Name, Database_Recordsets and Database_TableDefs read the DAO database in
            ' the slot, which exists only after CreateDatabase or an OleDb-mode OpenDatabase and
            ' is Nothing again after Close_Database.
            Database_Name = ado_db(intDatabase).Name
        End Get
    End Property

    '"Recordsets の変数への参照を返します。
    Public ReadOnly Property Database_Recordsets(intDatabase As Integer) As DAO.Recordsets
        Get
            Database_Recordsets = ado_db(intDatabase).Recordsets
        End Get
    End Property

    '"TableDefs の変数への参照を返します。
    Public ReadOnly Property Database_TableDefs(intDatabase As Integer) As DAO.TableDefs
        Get
            Database_TableDefs = ado_db(intDatabase).TableDefs
        End Get
    End Property

#End Region

#Region "ADO機能群＞TableDef"
    '★　ADO - TableDef用

    '新しい TableDef オブジェクトを生成して返します。
    Public Function CreateTableDef_CopyFrom(intDataBase As Integer,
                                            strTable As String,
                                            intFromDataBase As Integer,
                                            strFromTable As String) As Boolean

        Try
            ' Builds the new table in ado_tabledef, the same field CreateTableDef uses, so any
            ' pending definition started there is replaced; Missing.Value leaves the other
            ' CreateTableDef arguments at DAO's defaults.
            ado_tabledef = ado_db(intDataBase).CreateTableDef(strTable, Reflection.Missing.Value, Reflection.Missing.Value, Reflection.Missing.Value)
            ' Indexes of the source table are copied before its fields; each new index gets the
            ' field names of the source index and is then appended to the definition.
            For Each IndexFrom As DAO.Index In ado_db(intFromDataBase).TableDefs.Item(strFromTable).Indexes
                Dim IndexTo As DAO.Index = ado_tabledef.CreateIndex(IndexFrom.Name)
                For Each FieldFrom As DAO.Field In IndexFrom.Fields
                    Dim FieldTo As DAO.Field = IndexTo.CreateField(FieldFrom.Name)
                    ' The four flags are copied inside the field loop, so they are set once per
                    ' index field with the same values, and an index without fields is appended
                    ' with DAO's default flags.
                    IndexTo.Primary = IndexFrom.Primary
                    IndexTo.Required = IndexFrom.Required
                    IndexTo.Unique = IndexFrom.Unique
                    IndexTo.IgnoreNulls = IndexFrom.IgnoreNulls

                    IndexTo.Fields.Append(FieldTo)

                Next
                ado_tabledef.Indexes.Append(IndexTo)
            Next
            For Each PropertyFrom As DAO.Field In ado_db(intFromDataBase).TableDefs.Item(strFromTable).Fields
                Dim PropertyTo As DAO.Field = ado_tabledef.CreateField(PropertyFrom.Name, PropertyFrom.Type, PropertyFrom.Size)
                ' Field type and size come from CreateField. AllowZeroLength is copied only for
                ' the two type codes listed, while Required and DefaultValue are copied for every
                ' field.
                Select Case PropertyFrom.Type
                    Case 10, 12
                        PropertyTo.AllowZeroLength = PropertyFrom.AllowZeroLength
                End Select
                PropertyTo.Required = PropertyFrom.Required
                PropertyTo.DefaultValue = PropertyFrom.DefaultValue
                ado_tabledef.Fields.Append(PropertyTo)
            Next
            ' Appending writes the definition, with its indexes and fields, to the target database
            ' in one step.
            ado_db(intDataBase).TableDefs.Append(ado_tabledef)

            '以下の処理はテーブル作成後でないと処理できない
            For Each FieldFrom As DAO.Field In ado_db(intFromDataBase).TableDefs.Item(strFromTable).Fields
                Dim FieldTo As DAO.Field = ado_tabledef.Fields(FieldFrom.Name)
                ' The Properties collection is scanned by name instead of reading
                ' Properties("Description") directly, because DAO raises an error for a property
                ' that does not exist; source fields without a description are skipped.
                For Each Prop As DAO.Property In FieldFrom.Properties
                    If Prop.Name = "Description" Then
                        ' FieldTo comes from the stored table's Fields, so the new property is
                        ' attached to the saved field.
                        Dim PropertieNew As DAO.Property = FieldTo.CreateProperty("Description", DAO.DataTypeEnum.dbText, FieldFrom.Properties("Description").Value)
                        FieldTo.Properties.Append(PropertieNew)
                        Exit For
                    End If
                Next
            Next

            'テーブル作成後
            Dim prpTableNew As DAO.Property
            ' The table's description is read directly, so the source table must have one; if it
            ' does not, the error is logged and rethrown after the new table has already been
            ' appended, and the function does not return True.
            prpTableNew = ado_db(intDataBase).TableDefs.Item(strTable).CreateProperty("Description", DAO.DataTypeEnum.dbText, ado_db(intFromDataBase).TableDefs.Item(strFromTable).Properties("Description").Value)
            ado_db(intDataBase).TableDefs.Item(strTable).Properties.Append(prpTableNew)

            CreateTableDef_CopyFrom = True
        Catch ex As Exception
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 121)
            Throw
        End Try
    End Function

    '新しい TableDef オブジェクトを生成して返します。
    Public Function CreateTableDef(intDataBase As Integer,
                                   strTable As String,
                                     Optional objAttributes As Object = Nothing,
                                     Optional objSourceTableName As Object = Nothing,
                                     Optional objConnect As Object = Nothing) As Boolean
        Try

            ' Starts a pending table in ado_tabledef; nothing is saved until Append_TableDefs.
            ' CreateField, CreateIndex and their Append calls all work on this pending table, so
            ' they must run between this call and Append_TableDefs.
            ado_tabledef = ado_db(intDataBase).CreateTableDef(strTable, Reflection.Missing.Value, Reflection.Missing.Value, Reflection.Missing.Value)

            ' Each optional setting is applied only when it is passed; a Nothing argument leaves
            ' the DAO default.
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

            CreateTableDef = True
        Catch ex As Exception
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 122)
            Throw
        End Try
    End Function

    'Append
    Public Sub Append_TableDefs(intDataBase As Integer)
        Try
            ' ado_tabledef is appended to the given database, then released and set to Nothing, so
            ' the next schema build must start with CreateTableDef again.
            ado_db(intDataBase).TableDefs.Append(ado_tabledef)

            ''処理終了
            ReleaseObject(ado_tabledef, False)

        Catch ex As Exception
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 131)
            Throw
        End Try
    End Sub


    '[テーブルデリート] TableDefs オブジェクトから Tabledef オブジェクトを削除します。
    Public Sub Delete_TableDef(intDataBase As Integer, strTable As String)
        Try
            ado_db(intDataBase).TableDefs.Delete(strTable)
        Catch ex As Exception
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 132)
            Throw
        End Try
    End Sub

    'TableDefs コレクションの内容を最新情報に更新します
    Public Sub Refresh_TableDefs(intDataBase As Integer)
        Try
            ado_db(intDataBase).TableDefs.Refresh()
        Catch ex As Exception
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 133)
            Throw
        End Try
    End Sub
#End Region

#Region "ADO機能群＞Index"
    '★　ADO - Index用


    ''プロパティ ...[Index] コレクションの参照を表します。
    'GET [Index] コレクションの参照を表します。
    '  .インデックス参照
    Public ReadOnly Property TableDefs_Indexes(intDatabase As Integer, strTable As String) As DAO.Indexes
        Get
            TableDefs_Indexes = ado_db(intDatabase).TableDefs(strTable).Indexes
        End Get
    End Property

    'インデックス作成
    Public Function CreateIndex(strIndex As String) As Boolean
        Try
            ' Needs a pending table from CreateTableDef or CreateTableDef_CopyFrom; the index
            ' waits in ado_index until Append_Indexes.
            ado_index = ado_tabledef.CreateIndex(strIndex)
            CreateIndex = True
        Catch ex As Exception
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 141)
            Throw
        End Try

    End Function

    'インデックス（フィールドズプロパテ）にインデックスフィールドのオブジェクト追加
    Public Sub Append_IndexFields()
        Try
            ' Adds the field built by CreateIndexField to the pending index. ado_indexfield is not
            ' released here, so it still refers to that field afterwards.
            ado_index.Fields.Append(ado_indexfield)
        Catch ex As Exception
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 142)
            Throw
        End Try
    End Sub

    'インデックスフィールド作成
    Public Function CreateIndexField(strField As String, Optional objType As Object = Nothing, Optional objSize As Object = Nothing) As Boolean
        Try
            If objType Is Nothing Then objType = System.Type.Missing
            If objSize Is Nothing Then objSize = System.Type.Missing
            ' An index field needs only a name; type and size are passed as Missing when they are
            ' omitted.
            ado_indexfield = ado_index.CreateField(strField, objType, objSize)
            CreateIndexField = True
        Catch ex As Exception
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 143)
            Throw
        End Try

    End Function

    'インデックス作成からコピーイン
    Public Function CreateIndex_CopyFrom(intDataBase As Integer, strTable As String, intFromDataBase As Integer, strFromTable As String) As Boolean
        Try
            ' Works on tables already stored in both databases, so indexes can be copied after
            ' Append_TableDefs has cleared ado_tabledef; the flags are copied per field, as in
            ' CreateTableDef_CopyFrom.
            For Each IndexFrom As DAO.Index In ado_db(intFromDataBase).TableDefs.Item(strFromTable).Indexes
                Dim IndexTo As DAO.Index = ado_db(intDataBase).TableDefs.Item(strTable).CreateIndex(IndexFrom.Name)
                For Each FieldFrom As DAO.Field In IndexFrom.Fields
                    Dim FieldTo As DAO.Field = IndexTo.CreateField(FieldFrom.Name)
                    IndexTo.Primary = IndexFrom.Primary
                    IndexTo.Required = IndexFrom.Required
                    IndexTo.Unique = IndexFrom.Unique
                    IndexTo.IgnoreNulls = IndexFrom.IgnoreNulls

                    IndexTo.Fields.Append(FieldTo)

                Next
                ado_db(intDataBase).TableDefs.Item(strTable).Indexes.Append(IndexTo)
            Next
            CreateIndex_CopyFrom = True
        Catch ex As Exception
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 144)
            Throw
        End Try
    End Function

    'インデックスをコレクションへ接続
    Public Sub Append_Indexes()
        Try
            ' Appends the pending index to the pending table and releases it; Indexes_Name and the
            ' other Indexes_* properties act on ado_index, so they must be set before this call.
            ado_tabledef.Indexes.Append(ado_index)
            ReleaseObject(ado_index, False)
        Catch ex As Exception
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 145)
            Throw
        End Try
    End Sub

    'インデックス削除
    Public Sub Delete_Indexes(intDataBase As Integer, strTable As String, strIndex As String)
        Try
            ado_db(intDataBase).TableDefs(strTable).Indexes.Delete(strIndex)
        Catch ex As Exception
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 146)
            Throw
        End Try
    End Sub

    'プロパティ ...Index オブジェクトを指定する名前を表します。
    'GET Index オブジェクトを指定する名前を表します。
    'SET Index オブジェクトを指定する名前を表します。
    Public Property Indexes_Name() As String
        Get
            Indexes_Name = ado_index.Name
        End Get
        Set(value As String)
            ado_index.Name = value
        End Set
    End Property

    'プロパティ ...Index が Primary キーを表しているかどうかを示します。
    'GET Index が Primary キーを表しているかどうかを示します。
    'SET Index が Primary キーを表しているかどうかを示します。
    Public Property Indexes_Primary() As Boolean
        Get
            Indexes_Primary = ado_index.Primary
        End Get
        Set(value As Boolean)
            ado_index.Primary = value
        End Set
    End Property

    'プロパティ ...Index が必要かどうかを示します。
    'GET Index が必要かどうかを示します。
    'SET Index が必要かどうかを示します。
    Public Property Indexes_Required() As Boolean
        Get
            Indexes_Required = ado_index.Required
        End Get
        Set(value As Boolean)
            ado_index.Required = value
        End Set
    End Property

    'プロパティ ...Index が一意であるかどうかを示します。
    'GET Index が一意であるかどうかを示します。
    'SET Index が一意であるかどうかを示します。
    Public Property Indexes_Unique() As Boolean
        Get
            Indexes_Unique = ado_index.Unique
        End Get
        Set(value As Boolean)
            ado_index.Unique = value
        End Set
    End Property

    'プロパティ ...インデクスの所有する全てのフィールドにヌルフィールドがあろうとも、システムにインデックスエントリを生成させるかどうかを示します。
    'GET この Index オブジェクトの参照が、全てヌルのフィールドを含むレコードを Index 内で無視するかどうかを示します。
    'SET Index にこの値を設定すると、この Index が、全てヌルのフィールドを含むレコードを Index 内で無視するかどうかを指定します。
    Public Property Indexes_IgnoreNulls() As Boolean
        Get
            Indexes_IgnoreNulls = ado_index.IgnoreNulls
        End Get
        Set(value As Boolean)
            ado_index.IgnoreNulls = value
        End Set
    End Property
#End Region

#Region "ADO機能群＞Field"
    '★　ADO - TableDef - Field用


    'プロパティ ...Fields コレクションの参照を表します。
    'GET Fields コレクションの参照を返します。
    '  .フィールド参照
    Public ReadOnly Property TableDefs_Fields(intDatabase As Integer, strTable As String) As DAO.Fields
        Get
            TableDefs_Fields = ado_db(intDatabase).TableDefs(strTable).Fields
        End Get
    End Property

    'プロパティ ...テーブルの定義を表します。
    'GET テーブルの定義を表します。
    Public ReadOnly Property TableDefs_TableDef(intDatabase As Integer, strTable As String) As DAO.TableDef
        Get
            TableDefs_TableDef = ado_db(intDatabase).TableDefs(strTable)
        End Get
    End Property

    'プロパティ ...テーブルのフィールドの名前を表します。
    'GET フィールドの名前を表します。
    'SET --Field オブジェクトを生成する場合は、Name 引数を使ってこのプロパティの値を設定します。
    Public Property TableDefs_Name(intDatabase As Integer, strTable As String) As String
        Get
            ' The table is looked up by strTable, so after a new name is set, later calls must
            ' pass the new name.
            TableDefs_Name = ado_db(intDatabase).TableDefs(strTable).Name
        End Get
        Set(ByVal value As String)
            ado_db(intDatabase).TableDefs(strTable).Name = value
        End Set
    End Property


    'テーブルフィールド（プロパテ付き）作成
    Public Function CreateField(strField As String, Optional objType As Object = Nothing, Optional objSize As Object = Nothing) As Boolean
        Try
            If objType Is Nothing Then objType = System.Type.Missing
            If objSize Is Nothing Then objSize = System.Type.Missing
            ' The field waits in ado_field until Append_Fields; Fields_AllowZeroLength reads and
            ' writes this pending field, so it must be set before the append.
            ado_field = ado_tabledef.CreateField(strField, objType, objSize)
            CreateField = True
        Catch ex As Exception
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 151)
            Throw
        End Try

    End Function

    'プロパティ ...
    'GET
    'SET --Field オブジェクトを生成する場合は、Name 引数を使ってこのプロパティの値を設定します。
    Public Property Fields_AllowZeroLength() As Boolean
        Get
            Fields_AllowZeroLength = ado_field.AllowZeroLength
        End Get
        Set(value As Boolean)
            ado_field.AllowZeroLength = value
        End Set
    End Property

    'テーブルにフィールドのオブジェクトを追加する
    Public Sub Append_Fields()
        Try
            ' Appends to the pending table and releases ado_field, leaving it Nothing.
            ado_tabledef.Fields.Append(ado_field)
            ReleaseObject(ado_field, False)
        Catch ex As Exception
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 152)
            Throw
        End Try
    End Sub

    'Delete
    Public Sub Delete_Fields(intDataBase As Integer, strTable As String, strField As String)
        Try
            ado_db(intDataBase).TableDefs(strTable).Fields.Delete(strField)

        Catch ex As Exception
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 153)
            Throw
        End Try
    End Sub

    'プロパティ ...テーブル・フィールドの名前を表します。
    'GET テーブル・フィールドの名前を表します。
    'SET テーブル・フィールドの名前を表します。
    Public Property TableDefs_Fields_Name(intDatabase As Integer, strTable As String, strField As String) As String
        Get
            TableDefs_Fields_Name = ado_db(intDatabase).TableDefs(strTable).Fields(strField).Name
        End Get
        Set(value As String)
            ado_db(intDatabase).TableDefs(strTable).Fields(strField).Name = value
        End Set
    End Property

    '[テーブル定義] [フィールド作成] フィールドのタイプに基づいて、フィールドのサイズを設定します。
    'GET
    'SET [フィールドサイズ取得] 優先します。 "フィールドのサイズをバイト単位で表します。
    Public Property TableDefs_Fields_Size(intDatabase As Integer, strTable As String, ByVal strField As String) As Integer
        Get
            ' Size and the other TableDefs_Fields_* members address a stored table's field by
            ' name, not the pending ado_field.
            TableDefs_Fields_Size = ado_db(intDatabase).TableDefs(strTable).Fields(strField).Size
        End Get
        Set(value As Integer)
            ado_db(intDatabase).TableDefs(strTable).Fields(strField).Size = value
        End Set
    End Property

    '[テーブル定義] [フィールドタイプ] 指定したフィールドのタイプを取得します。
    'GET
    Public ReadOnly Property TableDefs_Fields_Type(intDatabase As Integer, strTable As String, ByVal strField As String) As Short
        Get
            TableDefs_Fields_Type = ado_db(intDatabase).TableDefs(strTable).Fields(strField).Type
        End Get
    End Property

    'プロパティ ... 
    'GET 
    'SET --Field オブジェクトを生成する場合は、Name 引数を使ってこのプロパティの値を設定します。
    Public Property TableDefs_Fields_AllowZeroLength(intDatabase As Integer, strTable As String, ByVal strField As String) As Boolean
        Get
            TableDefs_Fields_AllowZeroLength = ado_db(intDatabase).TableDefs(strTable).Fields(strField).AllowZeroLength
        End Get
        Set(value As Boolean)
            ado_db(intDatabase).TableDefs(strTable).Fields(strField).AllowZeroLength = value

        End Set
    End Property

    'プロパティ ...
    'GET
    'SET
    Public Property TableDefs_Fields_Required(intDatabase As Integer, strTable As String, strField As String) As Boolean
        Get
            TableDefs_Fields_Required = ado_db(intDatabase).TableDefs(strTable).Fields(strField).Required
        End Get
        Set(value As Boolean)
            ado_db(intDatabase).TableDefs(strTable).Fields(strField).Required = value
        End Set
    End Property

    'プロパティ ...
    'GET
    Public ReadOnly Property TableDefs_Fields_DefaultValue(intDatabase As Integer, strTable As String, ByVal strField As String) As Object
        Get
            TableDefs_Fields_DefaultValue = ado_db(intDatabase).TableDefs(strTable).Fields(strField).DefaultValue
        End Get
    End Property

#End Region

#Region "ADO機能群＞TableDefsプロパテ"
    '★　ADO - TableDef - プロパテ用

    Public ReadOnly Property TableDefs_Properties(intDatabase As Integer, strTable As String) As DAO.Properties
        Get
            TableDefs_Properties = ado_db(intDatabase).TableDefs(strTable).Properties
        End Get
    End Property

    '指定したテーブル定義データベースオブジェクトの指定したプロパティの値を取得する
    Public Function TableDefs_Property_GetValue(intDatabase As Integer, strTable As String, strProperty As String) As Object
        ' This getter has no Try block, so a missing table or property reaches the caller without
        ' an event-log entry.
        TableDefs_Property_GetValue = ado_db(intDatabase).TableDefs(strTable).Properties(strProperty).Value
    End Function

    '指定したテーブル定義データベースオブジェクトの指定したプロパティの値を保存する
    Public Function TableDefs_Property_SetValue(intDatabase As Integer, strTable As String, strProperty As String, ByRef objValue As Object) As Boolean
        Try
            ado_db(intDatabase).TableDefs(strTable).Properties(strProperty).Value = objValue
            TableDefs_Property_SetValue = True
        Catch ex As Exception
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 161)
            Throw
        End Try
    End Function

    'プロパティ作成
    Public Function CreateProperty(intDatabase As Integer, strTable As String, strProperty As String, Optional objType As Object = Nothing, Optional objValue As Object = Nothing, Optional objDDL As Object = Nothing) As Boolean
        Try
            If objType Is Nothing Then objType = System.Type.Missing
            If objValue Is Nothing Then objValue = System.Type.Missing
            If objDDL Is Nothing Then objDDL = System.Type.Missing
            ' The property is built against the named stored table and kept in ado_property until
            ' Append_Properties, which appends it to the table named in that call.
            ado_property = ado_db(intDatabase).TableDefs(strTable).CreateProperty(strProperty, objType, objValue, objDDL)
            CreateProperty = True
        Catch ex As Exception
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 162)
            Throw
        End Try
    End Function

    'プロパテ（テーブル）にプロパテをコレクションへ接続
    Public Sub Append_Properties(intDatabase As Integer, strTable As String)
        Try
            ' After the append ado_property is released and set to Nothing, so each property needs
            ' its own CreateProperty call.
            ado_db(intDatabase).TableDefs(strTable).Properties.Append(ado_property)
            ReleaseObject(ado_property, False)
        Catch ex As Exception
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 163)
            Throw
        End Try
    End Sub

    'プロパティー削除
    Public Sub Delete_Properties(intDataBase As Integer, strTable As String, strName As String)
        Try
            ado_db(intDataBase).TableDefs(strTable).Properties.Delete(strName)
        Catch ex As Exception
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 164)
            Throw
        End Try
    End Sub
#End Region

#Region "ADO機能群＞QueryDef"
    '★　ADO - QueryDef用


    ''プロパティ ...[Database]コレクションの参照を表します。
    'GET [Database]コレクションの参照を表します。
    Public ReadOnly Property Database_QueryDefs(intDatabase As Integer) As DAO.QueryDefs
        Get
            Database_QueryDefs = ado_db(intDatabase).QueryDefs
        End Get

    End Property

    Public Function CreateQueryDef(intDataBase As Integer, strQuery As String, Optional objSQLText As Object = Nothing) As Boolean
        Try
            If objSQLText Is Nothing Then objSQLText = System.Type.Missing
            ' The query definition is held in ado_querydef; when objSQLText is omitted, Missing
            ' leaves the SQL text at DAO's default.
            ado_querydef = ado_db(intDataBase).CreateQueryDef(strQuery, objSQLText)
            CreateQueryDef = True
        Catch ex As Exception
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 171)
            Throw
        End Try
    End Function

    'Delete 
    Public Sub Delete_QueryDef(intDataBase As Integer, strQuery As String)
        Try
            ado_db(intDataBase).QueryDefs.Delete(strQuery)

        Catch ex As Exception
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 172)
            Throw
        End Try
    End Sub

    '"仮　Recordset オブジェクトを戻り値として返し、その QueryDef オブジェクトの SQL ソースを実行します。
    Public ReadOnly Property QueryDefs_RecordCount(intDatabase As Integer, strQuery As String) As Integer
        Get
            ' A snapshot counts only the rows reached, so it is moved to its last row first, and
            ' closed after the count.
            Dim objRecordset As DAO.Recordset = ado_db(intDatabase).QueryDefs(strQuery).OpenRecordset(DAO.RecordsetTypeEnum.dbOpenSnapshot)
            ' On an empty result EOF is already True, so MoveLast, which errors on an empty
            ' recordset, is skipped and the count is 0.
            If Not objRecordset.EOF Then objRecordset.MoveLast()
            QueryDefs_RecordCount = objRecordset.RecordCount
            objRecordset.Close()
        End Get
    End Property

#End Region

#Region "ADO機能群＞Recordset"
    '★　ADO - Recordset用


    'Database の Containers コレクションの参照を返します。
    Public ReadOnly Property Database_Containers(intDatabase As Integer) As DAO.Containers
        Get
            Database_Containers = ado_db(intDatabase).Containers
        End Get
    End Property

    'オープンレコードセットオブジェクト生成 （OPEN)
    Public Function OpenRecordset(intRecordset As Integer,
                                  intDatabase As Integer,
                                  strRecordset As String,
                                    Optional objType As Object = Nothing,
                                    Optional objOptions As Object = Nothing,
                                    Optional objLockEdit As Object = Nothing) As Boolean
        Try

            ' On a Jet file the DAO recordset is opened and registered for the DAO members and
            ' Close_Database.
            If Not _blnSQLClient_OLEDB Then ado_rs(intRecordset) = ado_db(intDatabase).OpenRecordset(strRecordset, objType, objOptions, objLockEdit)
            ' The name and database tables are filled in both modes so Close_Database can match
            ' this number to its database; the values are numbers as text, so recordset 12 on
            ' database 3 stores "12" with "3".
            ado_recordset_name(intRecordset.ToString) = strRecordset
            ado_recordset_database(intRecordset.ToString) = intDatabase.ToString
            ' The handle also records its database number, the OleDb connection in that database
            ' slot, and the table name, and later Recordset_Index, Seek_Recordset and
            ' Recordset_Field_GetValue build their SQL from these.
            lstADO管理テーブル(intRecordset).intDatabase = intDatabase
            lstADO管理テーブル(intRecordset).connection = arrOleDbConnection(intDatabase)

            ' 前回と同じテーブル records whether this number is being reopened on the table it held before.
            ' For example, slot 5 opened on T1 and then again on T1 gives True and keeps its index
            ' columns, while opening it on T2 gives False. The first open compares against
            ' Nothing, which Visual Basic treats as an empty string, so any non-empty name gives
            ' False.
            If lstADO管理テーブル(intRecordset).テーブル名 = strRecordset Then
                lstADO管理テーブル(intRecordset).前回と同じテーブル = True
            Else
                lstADO管理テーブル(intRecordset).前回と同じテーブル = False
            End If
            lstADO管理テーブル(intRecordset).テーブル名 = strRecordset
            Dim arrStrTemp() As String
            ' arrStrTemp is never assigned, so the arrays are cleared to Nothing: the key values
            ' always, so that those of an earlier Seek do not carry over, and the index columns
            ' when the table changed, as the Recordset_Index setter reads them again only then.
            If Not lstADO管理テーブル(intRecordset).前回と同じテーブル Then lstADO管理テーブル(intRecordset).arrIndexFieldName = arrStrTemp
            lstADO管理テーブル(intRecordset).arrValue = arrStrTemp

            If bln速度チェックログ書出し Then File.AppendAllText("gi.dll.log", Now.ToString("yyyy/MM/dd HH:mm:ss:") & Now.Millisecond & "OpenRecordset    " & lstADO管理テーブル(intRecordset).intDatabase & " " & lstADO管理テーブル(intRecordset).テーブル名 & "" & Environment.NewLine)

            OpenRecordset = True
        Catch ex As Exception
            MessageBox.Show(ex.StackTrace.ToString)
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 201)
            Throw
        End Try
    End Function

    'Recordsetオブジェクト群終了
    Public Sub Close_Recordset(intRecordset As Integer)
        Try
            'ADO面終了処理
            If Not _blnSQLClient_OLEDB Then ado_rs(intRecordset).Close()

            ' The DAO object is released and the name entries dropped, but lstADO管理テーブル is left as
            ' it is, so the next OpenRecordset on this number can compare the table name and keep
            ' the cached index columns.
            ReleaseObject(ado_rs(intRecordset), False)

            ' ADOレコードセットデータベース
            ado_recordset_database.Remove(intRecordset.ToString)
            ' ADOレコードセット
            ado_recordset_name.Remove(intRecordset.ToString)

        Catch ex As Exception
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 203)
            Throw
        End Try
    End Sub

    'プロパティ：レコードセットオブジェクトの Type を表します。（読み取り専用)
    'GET RecordsetType の値を取得
    Public ReadOnly Property Recordset_Type(intRecordset As Integer) As Short
        Get
            Recordset_Type = ado_rs(intRecordset).Type
        End Get
    End Property

    'プロパティ：レコードセットオブジェクトの Name を表します。（読み取り専用)
    'GET RecordsetName の値を取得
    Public ReadOnly Property Recordset_Name(intRecordset As Integer) As String
        Get
            Recordset_Name = ado_rs(intRecordset).Name
        End Get
    End Property

    'プロパティ：現在のテーブルタイプまたはテーブルベースのレコードセットオブジェクトに対してアクティブな Index オブジェクトの名前を表します。
    'GET
    'SET
    Public Property Recordset_Index(intRecordset As Integer) As String
        Get
            ' The getter reports the DAO recordset's active index, not the name cached in the
            ' handle.
            Recordset_Index = ado_rs(intRecordset).Index
        End Get
        Set(value As String)
            Dim strIndexFieldName() As String
            Try
                ' Schema lookup is skipped when the same table was reopened and the index name is
                ' unchanged; the column list cached by the earlier call is reused.
                If Not lstADO管理テーブル(intRecordset).前回と同じテーブル Or
                    lstADO管理テーブル(intRecordset).インデックスキー名 <> value Then

                    ' The Indexes schema of the OleDb connection lists one row per index column.
                    ' The rows are filtered to this table, and CopyToDataTable raises
                    ' InvalidOperationException when none match, which the Catch below reports.
                    Dim dtIndexes As DataTable = lstADO管理テーブル(intRecordset).connection.GetSchema("Indexes").Select("TABLE_NAME = '" & lstADO管理テーブル(intRecordset).テーブル名 & "'").CopyToDataTable
                    Dim intCNT As Integer = -1
                    For Each row As Object In dtIndexes.Rows
                        ' Only rows of the requested index are kept, in the order the schema rows
                        ' arrive, and that order decides which Seek key pairs with which column.
                        If row("INDEX_NAME") = value Then
                            intCNT += 1
                            ' The array grows by one for each matching row, so a three-column
                            ' index ends with length 3; with no matching row it stays Nothing, and
                            ' Nothing is what gets cached.
                            ReDim Preserve strIndexFieldName(intCNT)
                            strIndexFieldName(intCNT) = row("COLUMN_NAME")
                        End If
                    Next
                    lstADO管理テーブル(intRecordset).インデックスキー名 = value
                    lstADO管理テーブル(intRecordset).arrIndexFieldName = strIndexFieldName
                End If
                ' The index is also set on the DAO recordset so that its Seek uses the same index.
                ado_rs(intRecordset).Index = value

            Catch ex As Exception
                ' Errors here are only shown, not logged or rethrown, so the caller carries on,
                ' with the earlier column list still cached when the lookup failed.
                MessageBox.Show(ex.StackTrace.ToString)
            End Try

        End Set
    End Property

    'プロパティ：探しているレコードを検索する処理のステータスを指定します。（読み取り専用)
    'GET 探しているレコードを検索する処理のステータスを指定します。（読み取り専用)
    Public ReadOnly Property Recordset_NoMatch(intRecordset As Integer) As Boolean
        Get
            ' Reading this property clears the EOF flag of the handle as a side effect. The result
            ' is True when no row matches the keys of the last Seek.
            lstADO管理テーブル(intRecordset).EOF = False
            ' Runs the parameterised query of Recordset_Field_GetValue on the first index column,
            ' where no row gives Nothing and so True. A matching row whose value is NULL returns
            ' DBNull.Value, which is not Nothing, so it counts as a match. Recordset_Index must
            ' have run first, since arrIndexFieldName(0) is read.
            Recordset_NoMatch = Recordset_Field_GetValue(intRecordset, lstADO管理テーブル(intRecordset).arrIndexFieldName(0)) Is Nothing
        End Get
    End Property

    'プロパティ：最終レコードの前に挿入ポイントがある場合、True を返します。（読み取り専用)
    'GET 最終レコードの前に挿入ポイントがある場合、True を返します。（読み取り専用)
    Public ReadOnly Property Recordset_BOF(intRecordset As Integer) As Boolean
        Get
            Recordset_BOF = ado_rs(intRecordset).BOF
        End Get
    End Property

    'プロパティ：最終レコードの後に挿入ポイントがある場合、True を返します。（読み取り専用) --End Of File
    'GET 最終レコードの後に挿入ポイントがある場合、True を返します。（読み取り専用)
    ' EOF=真の場合、行カーソルは最終行より後に位置決めされている。この状態では、新しい行をデータセットに追加できるが、データ編集メソッド(Alter,Update)は実行できない。- この状態からすると BOF と EOF が同時に真になることもある(最終行で全行を削除した後など）。
    ' BOF=真の場合、行カーソルは先頭行より前に位置決めされている。MoveNextを実行すると、行カーソルは第1行に移動する。しかし、MovePrevやSkipを実行すると、実行時エラーが発生する当然。
    Public ReadOnly Property Recordset_EOF(intRecordset As Integer) As Boolean
        Get
            ' EOF comes from the handle, not from DAO: MoveFirst_Recordset and Recordset_NoMatch
            ' clear it and MoveNext_Recordset sets it. A loop of MoveFirst, then read while not
            ' EOF, then MoveNext, therefore runs its body once.
            Recordset_EOF = lstADO管理テーブル(intRecordset).EOF
        End Get
    End Property

    'プロパティ：複数ユーザー間で共有されるデータベースに最後の更新を行ったユーザーのブックマークを含む配列を返します。（読み取り専用)
    'GET 複数ユーザー間で共有されるデータベースに最後の更新を行ったユーザーのブックマークを含む配列を返します。（読み取り専用)
    Public ReadOnly Property Recordset_LastModified(intRecordset As Integer) As Array
        Get
            Recordset_LastModified = ado_rs(intRecordset).LastModified
        End Get
    End Property

    'プロパティ：レコードセットオブジェクト内のレコードの数を表します。（読み取り専用)
    'GET レコードセットオブジェクト内のレコードの数を表します。（読み取り専用)
    Public ReadOnly Property Recordset_RecordCount(intRecordset As Integer) As Integer
        Get
            ' Unlike QueryDefs_RecordCount, no MoveLast is done first, so for a non-table
            ' recordset the value covers only the rows DAO has reached so far.
            Recordset_RecordCount = ado_rs(intRecordset).RecordCount
        End Get
    End Property

    'プロパティ：個々のレコードのブックマークを表します。---減らしにくいプロパテ
    ' GET個々のレコードのブックマークを表します。---減らしにくいプロパテ
    Public Property Recordset_Bookmark(intRecordset As Integer) As Array
        Get
            Recordset_Bookmark = ado_rs(intRecordset).Bookmark
        End Get
        Set(value As Array)
            ado_rs(intRecordset).Bookmark = value
        End Set
    End Property

    'プロパティ⇒Fieldsコンテナの内容を表します。（読み取り専用)
    '   .フィールド参照
    '   .プロパテーコンテナ参照
    ' GET Fields コンテナの内容を表します。（読み取り専用)
    Public ReadOnly Property Recordset_Fields(intRecordset As Integer) As DAO.Fields
        Get
            Recordset_Fields = ado_rs(intRecordset).Fields
        End Get
    End Property

    'プロパティ：フィールドまたは TableDef テーブルに設定されている最大のフィールドサイズをバイト単位で表します。
    ' GET フィールドサイズを取得
    Public ReadOnly Property Recordset_Fields_FieldSize(intRecordset As Integer, ByVal strField As String) As Integer
        Get
            Recordset_Fields_FieldSize = ado_rs(intRecordset).Fields(strField).FieldSize
        End Get
    End Property

    'Size プロパティ：指定したフィールドのサイズをセットします。　値はFieldSizeEnum の型を返します。
    ' GET フィールドサイズを取得
    ' SET [フィールドサイズ設定] フィールドのデータがフィールドのサイズより長い場合、あとで行った変更が失われます。その後、フィールドのサイズを更新すると、変更が失われる前に入力されていたデータが戻ります。
    Public Property Recordset_Fields_Size(intRecordset As Integer, ByVal strField As String) As Integer
        Get
            Recordset_Fields_Size = ado_rs(intRecordset).Fields(strField).Size
        End Get
        Set(value As Integer)
            ado_rs(intRecordset).Fields(strField).Size = value
        End Set
    End Property

    'プロパティ：指定したフィールドのデータ型を表します。このプロパティは DataTypeEnum の型を返します。（読み取り専用)
    'GET フィールドタイプを取得
    Public ReadOnly Property Recordset_Fields_Type(intRecordset As Integer, ByVal strField As String) As Short
        Get
            Recordset_Fields_Type = ado_rs(intRecordset).Fields(strField).Type
        End Get
    End Property

    'デットロックを避けるが上手な条件指定方法
    Public Function Recordset_Field_GetValue_WHERE(intRecordset As Integer, strField1 As String, strValue1 As String, strField2 As String, strValue2 As String, strField3 As String, strValue3 As String, strField4 As String, strValue4 As String) As Boolean
        ' sqlReader starts as Nothing, which the first pass of the loop below checks so the reader
        ' is opened only once.
        Dim sqlReader As System.Data.SqlClient.SqlDataReader
        Try
            Dim strScript1 As String = "SELECT " & strField1
            Dim strScript2 As String = " FROM " & lstADO管理テーブル(intRecordset).テーブル名
            Dim strScript3 As String = ""
            If Not String.IsNullOrWhiteSpace(strField1) And Not String.IsNullOrWhiteSpace(strValue1) Then
                If Not String.IsNullOrWhiteSpace(strScript3) Then
                    strScript3 = strScript3 & " AND "
                End If
                strScript3 = strScript3 & strField1 & " = '" & strValue1 & "'"
            End If
            If Not String.IsNullOrWhiteSpace(strField2) And Not String.IsNullOrWhiteSpace(strValue2) Then
                If Not String.IsNullOrWhiteSpace(strScript3) Then
                    strScript3 = strScript3 & " AND "
                End If
                strScript3 = strScript3 & strField2 & " = '" & strValue2 & "'"
            End If
            If Not String.IsNullOrWhiteSpace(strField3) And Not String.IsNullOrWhiteSpace(strValue3) Then
                If Not String.IsNullOrWhiteSpace(strScript3) Then
                    strScript3 = strScript3 & " AND "
                End If
                strScript3 = strScript3 & strField3 & " = '" & strValue3 & "'"
            End If
            If Not String.IsNullOrWhiteSpace(strField4) And Not String.IsNullOrWhiteSpace(strValue4) Then
                If Not String.IsNullOrWhiteSpace(strScript3) Then
                    strScript3 = strScript3 & " AND "
                End If
                strScript3 = strScript3 & strField4 & " = '" & strValue4 & "'"
            End If
            If Not String.IsNullOrWhiteSpace(strScript3) Then
                strScript3 = " WHERE " & strScript3
            End If

            ' blnReturn becomes True at the first row that matches every given pair and stays True
            ' through the remaining passes.
            Dim blnReturn As Boolean = False
            File.AppendAllText("gi.dll.log", Now.ToString("yyyy/MM/dd HH:mm:ss:") & Now.Millisecond & " SqlDataReader テスト開始！ " & intRecordset & " " & Environment.NewLine)
            ' The reader scans every row of the lock table and the comparison happens in .NET; the
            ' shared command needs the SqlClient connection opened by OpenDatabase.
            commandSQL.CommandText = "SELECT * FROM lock"

            Dim i As Integer = 0
            ' The loop tests i after each pass, so it runs 101 times, with i from 0 to 100.
            Do
                ' The reader is created only on the first pass; later passes call Read on the same
                ' reader, carrying on after the row where the previous pass stopped, and once the
                ' rows run out they return at once.
                If sqlReader Is Nothing Then
                    sqlReader = commandSQL.ExecuteReader()
                End If

                While sqlReader.Read()
                    ' A pair takes part only when both its field name and its value are non-blank;
                    ' a pair that fails skips to the next row with Continue While, and with every
                    ' pair blank the first row read matches.
                    If Not String.IsNullOrWhiteSpace(strField1) And Not String.IsNullOrWhiteSpace(strValue1) Then
                        If sqlReader(strField1) = strValue1 Then
                        Else
                            Continue While
                        End If
                    End If
                    If Not String.IsNullOrWhiteSpace(strField2) And Not String.IsNullOrWhiteSpace(strValue2) Then
                        If sqlReader(strField2) = strValue2 Then
                        Else
                            Continue While
                        End If
                    End If
                    If Not String.IsNullOrWhiteSpace(strField3) And Not String.IsNullOrWhiteSpace(strValue3) Then
                        If sqlReader(strField3) = strValue3 Then
                        Else
                            Continue While
                        End If
                    End If
                    If Not String.IsNullOrWhiteSpace(strField4) And Not String.IsNullOrWhiteSpace(strValue4) Then
                        If sqlReader(strField4) = strValue4 Then
                        Else
                            Continue While
                        End If
                    End If
                    blnReturn = True

                    ' Exit While stops reading at the first match and leaves the reader open for
                    ' the next pass.
                    Exit While
                End While

                i = i + 1
            Loop While i <= 100

            File.AppendAllText("gi.dll.log", Now.ToString("yyyy/MM/dd HH:mm:ss:") & Now.Millisecond & " SqlDataReader テスト完了！ " & intRecordset & " " & Environment.NewLine)
            ' Closing the reader frees the shared connection for the next ExecuteReader call.
            sqlReader.Close()
            MessageBox.Show(" SqlDataReader テスト完了！")

            Recordset_Field_GetValue_WHERE = blnReturn

        Catch ex As Exception
            ' The shared command takes no other reader while this one is open.
            If sqlReader IsNot Nothing Then sqlReader.Close()
            MessageBox.Show(ex.Message.ToString)
            ' Errors are shown and turned into False without logging or rethrowing, so a failure
            ' looks the same to the caller as no match.
            Return False
        End Try
    End Function

    'フィールド値を取得する
    Public Function Recordset_Field_GetValue(intRecordset As Integer, ByVal strField As String) As Object
        Try
            If bln速度チェックログ書出し Then File.AppendAllText("gi.dll.log", Now.ToString("yyyy/MM/dd HH:mm:ss:") & Now.Millisecond & " Recordset_Field_GetValue " & intRecordset & " " & strField & Environment.NewLine)

            ''OleDbCommand オブジェクトのインスタンスを生成する 
            Dim objCmd = New System.Data.OleDb.OleDbCommand

            ' SQL 文を実行する OleDbConnection のインスタンスを設定する 
            objCmd.Connection = lstADO管理テーブル(intRecordset).connection

            ' 実行する SQL 文を設定する 
            Dim strSelect1 As String = "SELECT " & strField
            Dim strFrom1 As String = " FROM " & lstADO管理テーブル(intRecordset).テーブル名
            Dim strWhere1 As String = ""
            ' The WHERE clause comes from the handle: index columns from Recordset_Index, and key
            ' values and operator from the last Seek_Recordset. arrIndexFieldName must be set,
            ' since its Length is read; arrValue may be Nothing, for example right after
            ' OpenRecordset, and then every column is skipped and the query returns the table's
            ' first row.
            For i As Integer = 0 To lstADO管理テーブル(intRecordset).arrIndexFieldName.Length - 1
                ' An empty column name ends the list early.
                If String.IsNullOrEmpty(lstADO管理テーブル(intRecordset).arrIndexFieldName(i)) Then Exit For
                If lstADO管理テーブル(intRecordset).arrValue Is Nothing Then
                    Continue For
                End If
                ' Columns beyond the stored keys are skipped; Seek stores at most six keys, so a
                ' seven-column index contributes only its first six columns.
                If lstADO管理テーブル(intRecordset).arrValue.Length - 1 < i Then
                    Continue For
                End If
                If Not String.IsNullOrWhiteSpace(strWhere1) Then
                    strWhere1 = strWhere1 & " AND "
                End If
                ' The same operator text from Seek_Recordset joins every column, so ">=" gives
                ' A>=? AND B>=?.
                strWhere1 = strWhere1 & lstADO管理テーブル(intRecordset).arrIndexFieldName(i) & lstADO管理テーブル(intRecordset).演算子 & "?"
                ' OleDb binds ? placeholders by position, so the @p names are ignored and the
                ' order of AddWithValue must match the column order; appending "" turns a Nothing
                ' key into an empty string.
                objCmd.Parameters.AddWithValue("@p" & i, lstADO管理テーブル(intRecordset).arrValue(i) & "")
            Next
            If Not String.IsNullOrWhiteSpace(strWhere1) Then
                strWhere1 = " WHERE " & strWhere1
            End If
            ' For example, index columns A and B, Seek("=", 10, "X"), then reading field Qty on
            ' table T gives SELECT Qty FROM T WHERE A=? AND B=? with parameters "10" and "X".
            objCmd.CommandText = strSelect1 & strFrom1 & strWhere1

            If bln速度チェックログ書出し Then File.AppendAllText("gi.dll.log", Now.ToString("yyyy/MM/dd HH:mm:ss:") & Now.Millisecond & " Recordset_Field_GetValue " & objCmd.CommandText & Environment.NewLine)

            ' ExecuteReader needs the handle's OleDb connection to be open, which holds only when
            ' OpenDatabase ran in OleDb mode for the database number given to OpenRecordset.
            Dim sqlReader = objCmd.ExecuteReader()

            Try
                While sqlReader.Read()
                    ' Only the first row is used; the Return inside the loop still runs the
                    ' Finally block, so the reader and command are closed whether a row was found
                    ' or not.
                    Return sqlReader.Item(strField)
                End While
            Finally
                sqlReader.Close()
                objCmd.Dispose()
            End Try
            ' No row gives Nothing, which Recordset_NoMatch relies on; a NULL column value comes
            ' back as DBNull.Value instead.
            Return Nothing

        Catch ex As Exception
            MessageBox.Show(ex.StackTrace.ToString)
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 211)
            Throw
        End Try
    End Function

    'フィールド値を設定する
    Public Function Recordset_Field_SetValue(intRecordset As Integer, ByVal strField As String, ByRef objValue As Object) As Boolean
        Try
            If bln速度チェックログ書出し Then File.AppendAllText("gi.dll.log", Now.ToString("yyyy/MM/dd HH:mm:ss:") & Now.Millisecond & "Recordset_Field_SetValue" & strField & " " & objValue & Environment.NewLine)
            ' Writes go to the DAO recordset's current row, not to the OleDb query path used for
            ' reads, so Recordset_Field_GetValue sees a written value only after Update_Recordset
            ' has stored it.
            ado_rs(intRecordset).Fields(strField).Value = objValue
            Recordset_Field_SetValue = True
        Catch ex As Exception
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 212)
            Throw
        End Try
    End Function

    '優先してください。 Seek メソッド｢等号(=)または(<>)｣の場合、インデックスフィールド（複数ある場合は先頭のひとつ以外）に Null 値が含まれていると、エラーが発生します。
    Public Sub Seek_Recordset(intRecordset As Integer,
                              strComparison As String,
                              objKey1 As Object,
                              Optional objKey2 As Object = Nothing,
                              Optional objKey3 As Object = Nothing,
                              Optional objKey4 As Object = Nothing,
                              Optional objKey5 As Object = Nothing,
                              Optional objKey6 As Object = Nothing,
                              Optional objKey7 As Object = Nothing,
                              Optional objKey8 As Object = Nothing,
                              Optional objKey9 As Object = Nothing,
                              Optional objKey10 As Object = Nothing,
                              Optional objKey11 As Object = Nothing,
                              Optional objKey12 As Object = Nothing,
                              Optional objKey13 As Object = Nothing)
        Try
            If bln速度チェックログ書出し Then File.AppendAllText("gi.dll.log", Now.ToString("yyyy/MM/dd HH:mm:ss:") & Now.Millisecond & "Seek_Recordset   " & intRecordset & " " & strComparison & " " & objKey1 & "" & Environment.NewLine)
            ' The comparison text is stored as given and later placed between each column name and
            ' its placeholder in Recordset_Field_GetValue.
            lstADO管理テーブル(intRecordset).演算子 = strComparison
            Dim intCnt As Integer = 0
            Dim strIndexValue() As String
            ' One key is taken per cached index column, in column order, stopping at the first
            ' empty name; arrIndexFieldName must have been filled by Recordset_Index, since For
            ' Each over Nothing fails.
            For Each strIndexFieldName As String In lstADO管理テーブル(intRecordset).arrIndexFieldName
                If String.IsNullOrEmpty(strIndexFieldName) Then Exit For
                ' ReDim Preserve grows the key array by one for each column while keeping the
                ' earlier keys.
                ReDim Preserve strIndexValue(intCnt)
                Select Case intCnt
                    Case 0
                        ' Assigning to a String element converts each key to text, so 10 becomes
                        ' "10" and an omitted key becomes Nothing; the query later sends every key
                        ' as a string parameter.
                        strIndexValue(intCnt) = objKey1
                    Case 1
                        strIndexValue(intCnt) = objKey2
                    Case 2
                        strIndexValue(intCnt) = objKey3
                    Case 3
                        strIndexValue(intCnt) = objKey4
                    Case 4
                        strIndexValue(intCnt) = objKey5
                    Case 5
                        strIndexValue(intCnt) = objKey6
                    ' Only objKey1 to objKey6 are used for the query, and objKey7 onward reach only
                    ' the DAO recordset's Seek. On an index with more than six columns the array
                    ' stops at six entries, so the query skips the remaining columns.
                    Case Else
                        Exit For
                End Select
                intCnt += 1
            Next
            ' The new array replaces the previous Seek's keys. The handle state is stored before
            ' the DAO Seek below, so it stays updated even if that call throws.
            lstADO管理テーブル(intRecordset).arrValue = strIndexValue
            ' The DAO recordset seeks the same keys, so that its members and writes act on that row.
            ado_rs(intRecordset).Seek(strComparison, objKey1, objKey2, objKey3, objKey4, objKey5, objKey6, objKey7, objKey8, objKey9, objKey10, objKey11, objKey12, objKey13)

        Catch ex As Exception
            MessageBox.Show(ex.StackTrace.ToString)
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 221)
            Throw
        End Try
    End Sub

    'Recordset の最初のレコードを見つけ、ポインタをそこへ移動します。 
    Public Sub MoveFirst_Recordset(intRecordset As Integer)
        Try
            ' Only the handle's EOF flag is cleared; the DAO cursor does not move, and reads keep
            ' taking the first row that matches the last Seek.
            lstADO管理テーブル(intRecordset).EOF = False

            If bln速度チェックログ書出し Then File.AppendAllText("gi.dll.log", Now.ToString("yyyy/MM/dd HH:mm:ss:") & Now.Millisecond & "MoveFirst_Recordset   " & intRecordset & Environment.NewLine)
        Catch ex As Exception
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 231)
            Throw
        End Try
    End Sub

    'Recordset の最後のレコードを見つけ、ポインタをそこへ移動します。 
    Public Sub MoveLast_Recordset(intRecordset As Integer)
        Try
            ' Unlike MoveFirst_Recordset and MoveNext_Recordset, this moves the DAO cursor and
            ' leaves the handle's EOF flag as it was.
            ado_rs(intRecordset).MoveLast()
        Catch ex As Exception
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 233)
            Throw
        End Try
    End Sub

    ' Recordset の 1 つ先のレコードを見つけ、ポインタをそこへ移動します。
    Public Sub MoveNext_Recordset(intRecordset As Integer)
        Try
            If bln速度チェックログ書出し Then File.AppendAllText("gi.dll.log", Now.ToString("yyyy/MM/dd HH:mm:ss:") & Now.Millisecond & "MoveNext_Recordset   " & intRecordset & Environment.NewLine)
            ' Sets the handle's EOF flag without moving any cursor, so a caller looping on
            ' Recordset_EOF sees each Seek as a result of at most one row.
            lstADO管理テーブル(intRecordset).EOF = True
        Catch ex As Exception
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 235)
            Throw
        End Try
    End Sub

    ' Recordset の 1 つ前のレコードを見つけ、ポインタをそこへ移動します。
    Public Sub MovePrevious_Recordset(intRecordset As Integer)
        Try
            ' Moves the DAO cursor only; the handle's EOF flag and the read query are not
            ' affected.
            ado_rs(intRecordset).MovePrevious()
        Catch ex As Exception
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 237)
            Throw
        End Try
    End Sub

    ' SETの際に、指定したレコードセットオブジェクトでレコードを検索します。
    Public Sub FindFirst_Recordset(intRecordset As Integer, strCriterria As String)
        Try
            ' FindFirst runs on the DAO recordset only; the key values used by
            ' Recordset_Field_GetValue stay those of the last Seek.
            ado_rs(intRecordset).FindFirst(strCriterria)
        Catch ex As Exception
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 241)
            Throw
        End Try
    End Sub

    'Recordset オブジェクトに新しいレコードを作成します。---FYI　新しいレコードのUpdateは不要
    Public Sub AddNew_Recordset(intRecordset As Integer)
        Try
            ' Starts a new row on the DAO recordset, whose fields Recordset_Field_SetValue then
            ' writes.
            ado_rs(intRecordset).AddNew()
        Catch ex As Exception
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 251)
            Throw
        End Try
    End Sub

    'Recordset オブジェクトの現在のレコードを編集します。---FYI　Editしたままの場合、反映されないのでUpdateを忘れないように！
    Public Sub Edit_Recordset(intRecordset As Integer)
        Try
            ' Opens the DAO recordset's current row, the one positioned by Seek_Recordset or a DAO
            ' move, for changes through Recordset_Field_SetValue.
            ado_rs(intRecordset).Edit()
        Catch ex As Exception
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 252)
            Throw
        End Try
    End Sub

    'プロパティ：Recordset オブジェクトが更新可能な場合 True を返します。（読み取り専用)
    'GET Recordset オブジェクトが更新可能な場合 True を返します。（読み取り専用)
    Public ReadOnly Property Recordset_Updatable(intRecordset As Integer) As Boolean
        Get
            ' Returns True for every handle without asking DAO.
            Recordset_Updatable = True
        End Get
    End Property

    'Recordset オブジェクトの中にあるレコードを更新します。
    Public Sub Update_Recordset(intRecordset As Integer, Optional intUpdateType As Integer = 1, Optional blnForce As Boolean = False)
        Try
            ' Both arguments go straight to the DAO Update call, with defaults of 1 and False.
            ado_rs(intRecordset).Update(intUpdateType, blnForce)
        Catch ex As Exception
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 253)
            Throw
        End Try
    End Sub

    '[非]レコードセット削除
    Public Sub Delete_Recordset(intRecordset As Integer)
        Try
            ' Deletes the DAO recordset's current row; the handle's keys and EOF flag stay as they
            ' were.
            ado_rs(intRecordset).Delete()
        Catch ex As Exception
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 254)
            Throw
        End Try
    End Sub

#End Region

#Region "ADO機能群＞オブジェクト不可視化"
    '★　レコードセットオブジェクト不可視化

    '指定したオブジェクトを不可視化する
    Private Sub ReleaseObject(Of T)(ByRef o As T, Optional ByVal force As Boolean = False)
        ' Generic with a ByRef parameter, so passing an array element such as ado_db(n) clears
        ' that slot itself; Nothing is ignored.
        If Not o Is Nothing Then
            ' Only runtime-callable wrappers are released; any other object is just dropped.
            If Marshal.IsComObject(o) Then
                If force Then
                    Marshal.FinalReleaseComObject(o)
                Else
                    ' ReleaseComObject lowers the wrapper's reference count by one, whereas
                    ' FinalReleaseComObject drops it to zero; every call in this class passes
                    ' False.
                    Marshal.ReleaseComObject(o)
                End If
            End If
            o = Nothing
        End If
    End Sub

#End Region

#Region "＊＝＝＝＝＝＝＝＝＝＝＝＝＝＝＝＝＝＝＜旧　gKey＞＝＝＝＝＝＝＝＝＝＝＝＝＝＝＝＝＝＝＝＝＝＝＝＝＝＝＝＝＝＝＝＝＊"

#End Region
End Class
