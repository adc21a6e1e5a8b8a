' Wraps OLE DB access to password-protected Jet databases in which each table name maps to its own
' database file and password. The file path comes from a lookup table in ctsys.mdb in the
' application folder, and the password comes from the name's leading characters; both are merged
' into one connection template. Callers either drive the shared connection in order
' (ConnectionOpen, BeginTransaction or CreateCommand, ExecuteNonQueryOnly, commit or rollback,
' ConnectionClose) or call SelectCommandFill and ExecuteNonQuery, which use a private connection
' per call. Every public method logs exceptions to the event log and returns False.
Imports System.IO
Imports SkClasses.Common.SkLog

Public Class DataAccess
    '===============================================================================
    '　定数
    '===============================================================================
    Public Const ClassId As String = "182acf05-7e2e-46c0-8cc7-cb26096f8c7c"
    Public Const InterfaceId As String = "b5ac6791-ad91-4587-9dd8-91d625743950"
    Public Const EventsId As String = "38807b64-63e0-462f-ab13-72634584ae79"

    '===============================================================================
    '　変数
    '===============================================================================
    Protected myEventlog As SKEventLog
    ''' <summary>
    ''' Shared connection for the stateful calls. ConnectionOpen sets its connection string and
    ''' opens it, and BeginTransaction, CreateCommand and SelectCommandFillOnly all build on it.
    ''' </summary>
    Protected odcn As System.Data.OleDb.OleDbConnection
    Protected odda As System.Data.OleDb.OleDbDataAdapter
    ''' <summary>
    ''' Set only by BeginTransaction and Nothing until then, so calling CommitTransaction or
    ''' RollbackTransaction first throws inside its Try, logs and returns False.
    ''' </summary>
    Protected odtr As System.Data.OleDb.OleDbTransaction
    ''' <summary>
    ''' Starts with no connection, so ExecuteNonQueryOnly fails until CreateCommand or
    ''' BeginTransaction replaces it with a command bound to odcn.
    ''' </summary>
    Protected odcm As System.Data.OleDb.OleDbCommand
    ''' <summary>
    ''' Template only: DataSourceSet overwrites Data Source and the Jet database password on every
    ''' use, while the user ID and the workgroup file ctsys.mdw in the application folder carry over
    ''' as written.
    ''' </summary>
    Protected ConnectionString As String = "Provider=Microsoft.Jet.OLEDB.4.0;" & _
        "Data Source=?;" & _
        "Password=<USER_PASSWORD>;" & _
        "User ID=CTﾕｰｻﾞｰ;" & _
        "Jet OLEDB:System database=" & My.Application.Info.DirectoryPath & "\ctsys.mdw;" & _
        "Jet OLEDB:Database Password=?"                                                         'ｺﾈｸｼｮﾝｽﾄﾘﾝｸﾞ
    ''' <summary>
    ''' Collects one DataTable per fill call, keyed by the table name passed in. Adding a name that
    ''' is already present throws, so each name can be filled only once per instance.
    ''' </summary>
    Protected ds_Data As DataSet
    ''' <summary>
    ''' Holds the view built by the most recent RowFilterView call; each call replaces it.
    ''' </summary>
    Protected dv_Data As DataView

    '===============================================================================
    '　ルーチン
    '===============================================================================
    '-------------------------------------------------------------------------------
    'オーナード　変数初期化
    '-------------------------------------------------------------------------------
    Public Sub New()
        ' The event log is created here so that the catch block of every method can write to it;
        ' odtr stays Nothing until a transaction starts.
        Me.myEventlog = New SKEventLog
        Me.odcn = New System.Data.OleDb.OleDbConnection()
        Me.odda = New System.Data.OleDb.OleDbDataAdapter()
        Me.odcm = New System.Data.OleDb.OleDbCommand()
        Me.ds_Data = New System.Data.DataSet
    End Sub

    '-------------------------------------------------------------------------------
    'データベースコネクションオープン
    '-------------------------------------------------------------------------------
    Public Function ConnectionOpen(ByVal strTableName As String,
                                   Optional ByRef strDataBasePath As String = Nothing) As Boolean
        Try
            ' strDataBasePath is ByRef, so a caller that passes a variable holding Nothing gets
            ' the looked-up path back. If the lookup finds nothing, the variable receives an empty
            ' string and the Open below fails and is logged.
            If strDataBasePath Is Nothing Then                                  'ﾊﾟｽの指定がない時
                strDataBasePath = TableDataBasePathGet(strTableName)            'ｿｰｽﾃｰﾌﾞﾙﾊﾟｽの取得
            End If
            Me.odcn.ConnectionString = DataSourceSet(Me.ConnectionString,       'ｺﾈｸｼｮﾝ文字列の設定
                                                     strTableName,
                                                     strDataBasePath)
            Me.odcn.Open()                                                      'ｺﾈｸｼｮﾝのｵｰﾌﾟﾝ
            Return True
        Catch ex As Exception
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 1)       '例外時処理
            Return False
        End Try
    End Function

    '-------------------------------------------------------------------------------
    'コマンド生成時トランザクション開始
    '-------------------------------------------------------------------------------
    Public Function BeginTransaction() As Boolean
        Try
            ' Each call replaces both odcm and odtr. The connection must already be open, because
            ' starting a transaction on a closed connection throws, which is logged with ID 2.
            Me.odcm = Me.odcn.CreateCommand()                                   'コマンドインスタンス作成
            Me.odtr = Me.odcn.BeginTransaction()                                'ﾄﾗﾝｻﾞｸｼｮﾝの実行
            ' Statements run through ExecuteNonQueryOnly after this point belong to odtr until
            ' CommitTransaction or RollbackTransaction ends it.
            Me.odcm.Transaction = Me.odtr                                       'ｺﾏﾝﾄﾞへﾄﾗﾝｻﾞｸｼｮﾝの設定
            Return True
        Catch ex As Exception
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 2)       '例外時処理
            Return False
        End Try
    End Function

    '-------------------------------------------------------------------------------
    'コマンド生成
    '-------------------------------------------------------------------------------
    Public Function CreateCommand() As Boolean
        Try
            Me.odcm = Me.odcn.CreateCommand()                                   'コマンドインスタンス作成
            Return True
        Catch ex As Exception
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 3)       '例外時処理
            Return False
        End Try
    End Function

    '-------------------------------------------------------------------------------
    'Add,Update,Delete実行のみ（結果値を返さない）
    '-------------------------------------------------------------------------------
    Public Function ExecuteNonQueryOnly(ByVal strCommandText As String) As Boolean
        Try
            ' Reuses the single command object, so successive calls each run one statement on the
            ' same connection and, after BeginTransaction, inside the same transaction.
            Me.odcm.CommandText = strCommandText                                'ｺﾏﾝﾄﾞにｺﾏﾝﾄﾞ文の設定
            Me.odcm.ExecuteNonQuery()                                           'Add,Update,Delete実行
            Return True
        Catch ex As Exception
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 4)       '例外時処理
            Return False
        End Try
    End Function

    '-------------------------------------------------------------------------------
    'コマンドコメット
    '-------------------------------------------------------------------------------
    Public Function CommitTransaction() As Boolean
        Try
            ' A transaction that has already been committed or rolled back cannot be ended again;
            ' a second call throws and returns False.
            Me.odtr.Commit()                                                    'ｺﾐｯﾄ処理
            Return True
        Catch ex As Exception
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 5)       '例外時処理
            Return False
        End Try
    End Function
    Public Function RollbackTransaction() As Boolean
        Try
            Me.odtr.Rollback()                                                    'ﾛｰﾙﾊﾞｯｸ処理
            Return True
        Catch ex As Exception
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 6)       '例外時処理
            Return False
        End Try
    End Function

    '-------------------------------------------------------------------------------
    'データベースコネクションクローズ
    '-------------------------------------------------------------------------------
    Public Function ConnectionClose() As Boolean
        Try
            ' Closing an already closed connection does nothing, so this can run in cleanup after
            ' a failed open. Closing also rolls back any uncommitted transaction on odcn.
            If Not (Me.odcn Is Nothing) Then
                Me.odcn.Close()                                                 'ｺﾈｸｼｮﾝのｸﾛｰｽﾞ
            End If
            Return True
        Catch ex As Exception
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 7)       '例外時処理
            Return False
        End Try
    End Function

    '-------------------------------------------------------------------------------
    'データテーブル面設定と値データの取得の済ます
    '-------------------------------------------------------------------------------
    Public Function SelectCommandFill(ByVal strTableName As String,
                                      ByVal strCommandText As String,
                                      Optional ByRef strDataBasePath As String = Nothing) As Boolean
        ' A private connection and adapter, disposed in Finally, so this method neither needs nor
        ' disturbs odcn or any transaction on it.
        Dim conn As New System.Data.OleDb.OleDbConnection
        Dim oda As New System.Data.OleDb.OleDbDataAdapter
        Try
            Dim dt As New System.Data.DataTable
            ' The table is added before the path lookup and stays in ds_Data even if a later step
            ' fails, so a second call with the same name throws at this Add.
            dt = Me.ds_Data.Tables.Add(strTableName)                                                   'データテーブルを追加
            If strDataBasePath Is Nothing Then                                  'ﾊﾟｽの指定がない時
                strDataBasePath = TableDataBasePathGet(strTableName)            'ｿｰｽﾃｰﾌﾞﾙﾊﾟｽの取得
            End If
            conn.ConnectionString = DataSourceSet(Me.ConnectionString,          'ｺﾈｸｼｮﾝ文字列の設定
                                                  strTableName,
                                                  strDataBasePath)
            oda.SelectCommand = New System.Data.OleDb.OleDbCommand(strCommandText, conn)               'DataAdapterにコマンド文を設定
            ' Fill opens the closed private connection itself, loads the rows into the table just
            ' added under strTableName, and closes the connection again.
            oda.Fill(ds_Data, strTableName)
            Return True
        Catch ex As Exception
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 8)       '例外時処理
            Return False
        Finally
            oda.Dispose()
            conn.Dispose()
        End Try
    End Function

    Public Function SelectCommandFillOnly(ByVal strTableName As String,
                                          ByVal strCommandText As String) As Boolean
        Try
            Dim dt As New System.Data.DataTable
            dt = Me.ds_Data.Tables.Add(strTableName)                                                   'データテーブルを追加
            ' Runs on the shared odcn, whose connection string must already have been set by
            ' ConnectionOpen. Fill opens it if it is closed and leaves it in the state it found.
            Me.odda.SelectCommand = New System.Data.OleDb.OleDbCommand(strCommandText, Me.odcn)        'DataAdapterにコマンド文を設定
            Me.odda.Fill(Me.ds_Data.Tables(strTableName))
            Return True
        Catch ex As Exception
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 8)       '例外時処理
            Return False
        Finally
        End Try
    End Function

    '-------------------------------------------------------------------------------
    'Add,Update,Delete実行（結果値を返さない）
    '-------------------------------------------------------------------------------
    Public Function ExecuteNonQuery(ByVal strTableName As String,
                                    ByVal strCommandText As String,
                                    Optional ByVal strDataBasePath As String = Nothing) As Boolean
        ' Each call opens, uses and closes its own connection, so statements run here are never
        ' part of a transaction started on odcn.
        Dim conn As New System.Data.OleDb.OleDbConnection                                               'ｺﾈｸｼｮﾝｵﾌﾞｼﾞｪｸｼｮﾝの生成
        Dim cmd As New System.Data.OleDb.OleDbCommand                                                   'ｺﾏﾝﾄﾞｵﾌﾞｼﾞｪｸｼｮﾝの生成
        Try
            ' strDataBasePath is ByVal here, so unlike in ConnectionOpen and SelectCommandFill the
            ' looked-up path is not passed back to the caller.
            If strDataBasePath Is Nothing Then                                  'ﾊﾟｽの指定がない時
                strDataBasePath = TableDataBasePathGet(strTableName)            'ｿｰｽﾃｰﾌﾞﾙﾊﾟｽの取得
            End If
            conn.ConnectionString = DataSourceSet(Me.ConnectionString,          'ｺﾈｸｼｮﾝ文字列の設定
                                                  strTableName,
                                                  strDataBasePath)
            cmd = conn.CreateCommand()                                          'ｺﾏﾝﾄﾞｵﾌﾞｼﾞｪｸｼｮﾝの生成
            cmd.CommandText = strCommandText                                    'ｺﾏﾝﾄﾞにｺﾏﾝﾄﾞ文の設定
            conn.Open()                                                         'ｺﾈｸｼｮﾝのｵｰﾌﾟﾝ
            cmd.ExecuteNonQuery()                                               'Add,Update,Delete実行
            conn.Close()                                                        'ｺﾈｸｼｮﾝのｸﾛｰｽﾞ
            Return True
        Catch ex As Exception
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 9)       '例外時処理
            Return False
        Finally
            ' Dispose also closes the connection when ExecuteNonQuery threw before Close was
            ' reached.
            conn.Dispose()
            cmd.Dispose()
        End Try
    End Function

    '-------------------------------------------------------------------------------
    'アクセスレポートファイルとテーブル名からパスワードを設定
    '-------------------------------------------------------------------------------
    Protected Function DataSourceSet(ByVal strConnection As String,
                                     ByVal strTableName As String,
                                     ByVal strDataBasePath As String) As String
        Dim cnb As New System.Data.OleDb.OleDbConnectionStringBuilder
        Try
            ' Starts from the template so the user ID and workgroup file carry over. For example,
            ' a name starting "T2" with path P yields the template with Data Source set to P and
            ' the password DataBasePassWord picks for digit 2.
            cnb.ConnectionString = strConnection
            cnb.DataSource = strDataBasePath
            ' An empty name, or the name "T" alone, makes DataBasePassWord throw. The exception is
            ' caught below and logged with ID 10, and an empty connection string is returned,
            ' which the caller's Open or Fill then rejects.
            cnb("Jet OLEDB:Database Password") = DataBasePassWord(strTableName)  'データベースパスワードの取得
            Return cnb.ConnectionString
        Catch ex As Exception
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 10)      '例外時処理
            Return ""
        Finally
        End Try
    End Function

    '-------------------------------------------------------------------------------
    'テーブル名からソーステーブルのパスを取得
    '-------------------------------------------------------------------------------
    Protected Function TableDataBasePathGet(ByVal strTableName As String) As String
        Dim conn As New System.Data.OleDb.OleDbConnection
        Dim cmd As New System.Data.OleDb.OleDbCommand
        Try
            ' The lookup reads column A011 of table S000 from the row whose A000 equals the table
            ' name.
            Dim strColumn As String = "A011"                                    'ｿｰｽﾃｰﾌﾞﾙﾊﾟｽ列名の設定
            Dim strDataBaseDirectory As String = My.Application.Info.DirectoryPath
            Dim strDataBasePath As String
            Dim strReturn As String
            ' The lookup database sits in the application folder; when that file is missing, the
            ' method returns an empty string without querying.
            strDataBasePath = strDataBaseDirectory & "\ctsys.mdb"                      'アクセスレポートフォルダ設定
            If Not File.Exists(strDataBasePath) Then                                   'ﾌｧｲﾙの存在のﾁｪｯｸ
                strReturn = ""
            Else
                Dim cnb As New System.Data.OleDb.OleDbConnectionStringBuilder
                cnb.ConnectionString = Me.ConnectionString                         'ﾃﾞｰﾀｿｰｽの設定
                cnb.DataSource = strDataBasePath
                ' The lookup file uses its own fixed password rather than one chosen by
                ' DataBasePassWord.
                cnb("Jet OLEDB:Database Password") = "<SYSTEM_DB_PASSWORD>"
                conn.ConnectionString = cnb.ConnectionString                       'ｺﾈｸｼｮﾝ文字列設定
                cmd = conn.CreateCommand()                                              'ｺﾏﾝﾄﾞを生成
                ' OLE DB binds ? placeholders by position, so the parameter name added below plays
                ' no part in matching; passing the table name as a parameter keeps it out of the
                ' SQL text.
                cmd.CommandText = "SELECT " & strColumn &
                                  " FROM(S000) WHERE (A000 = ?)"                        'ｺﾏﾝﾄﾞにｺﾏﾝﾄﾞ文の設定
                cmd.Parameters.AddWithValue("@A000", strTableName)
                conn.Open()                                                             'ｺﾈｸｼｮﾝのｵｰﾌﾟﾝ
                ' When no row matches, ExecuteScalar returns Nothing, which File.Exists treats as
                ' a missing file, so the result becomes an empty string.
                strReturn = CType(cmd.ExecuteScalar(), String)                      'Select文実行
                conn.Close()                                                            'ｺﾈｸｼｮﾝのｸﾛｰｽﾞ
                ' A path is returned only if that file exists at the time of the call; an entry
                ' pointing to a missing file yields an empty string.
                If Not File.Exists(strReturn) Then                                      '保存ファイルが存在していない場合
                    strReturn = ""                                                      'char.Emplyへ
                End If
            End If
            Return strReturn
        Catch ex As Exception
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 11)      '例外時処理
            Return ""
        Finally
            conn.Dispose()
            cmd.Dispose()
        End Try
    End Function

    '-------------------------------------------------------------------------------
    'テーブル名の最初の文字によりパスワードを設定
    '-------------------------------------------------------------------------------
    Protected Function DataBasePassWord(ByVal strTableName As String) As String
        ' The first character picks the password group, and for "T" the second character picks one
        ' of five passwords. For example, a name starting "T3" takes the password for digit 3,
        ' names starting "C" or "U" share one password, and any other start gets an empty
        ' password.
        Select Case strTableName.Substring(0, 1)
            Case "T"
                Select Case strTableName.Substring(1, 1)
                    Case "0" : Return "<DATA_DB_PASSWORD_0>"
                    Case "1" : Return "<DATA_DB_PASSWORD_1>"
                    Case "2" : Return "<DATA_DB_PASSWORD_2>"
                    Case "3" : Return "<DATA_DB_PASSWORD_3>"
                    Case "4" : Return "<DATA_DB_PASSWORD_4>"
                    ' A "T" name whose second character is not a digit from 0 to 4 gets an empty
                    ' password.
                    Case Else : Return ""
                End Select
            Case "C", "U" : Return "<LINK_DB_PASSWORD>"
            Case Else : Return ""
        End Select
    End Function

    '-------------------------------------------------------------------------------
    'データテーブルの先頭行を配列に格納
    '-------------------------------------------------------------------------------
    Protected Function DataTableToArray(ByVal dt As DataTable,
                                        ByRef strData() As String) As Boolean
        Dim ls As New List(Of String)
        Try
            ' Only the first row is copied, one string per column in column order, with DBNull
            ' values becoming empty strings. An empty table yields an empty array and still
            ' returns True.
            If 0 < dt.Rows.Count Then                                           'データテーブル内に先頭行にデータが有る時
                For Each col As DataColumn In dt.Columns                        '各列で繰り返す
                    ls.Add(dt.Rows(0).Item(col).ToString)                       '列データを一次配列に格納
                Next col
            End If
            strData = ls.ToArray                                                'リストを配列に移し変える
            Return True
        Catch ex As Exception
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 12)      '例外時処理
            Return False
        End Try
    End Function

    Public Function RowFilterView(ByVal strTableName As String,
                                  ByVal strRowFilter As String) As Boolean
        Try
            ' The view exposes the current rows of the named table that match strRowFilter,
            ' unsorted; a caller can pass dv_Data to DataViewToArray to read the first matching
            ' row.
            Me.dv_Data = New DataView(Me.ds_Data.Tables(strTableName), strRowFilter, "", DataViewRowState.CurrentRows)
            Return True
        Catch ex As Exception
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 13)      '例外時処理
            Return False
        Finally
        End Try
    End Function

    Protected Function DataViewToArray(ByVal dv As DataView,
                                        ByRef strData() As String) As Boolean
        Dim ls As New List(Of String)
        Try
            If 0 < dv.Count Then                                           'データビュー内に先頭行にデータが有る時
                ' The column count comes from the underlying table, so every column of the first
                ' row the view exposes is copied. An empty view yields an empty array and still
                ' returns True.
                Dim intColumnCount As Integer = dv.Table.Columns.Count - 1
                For i As Integer = 0 To intColumnCount
                    ls.Add(dv.Item(0).Item(i).ToString)                       '列データを一次配列に格納
                Next i
            End If
            strData = ls.ToArray                                                'リストを配列に移し変える
            Return True
        Catch ex As Exception
            myEventlog.WriteEntry(ex.Message, EventLogEntryType.Error, 14)      '例外時処理
            Return False
        End Try
    End Function
End Class
