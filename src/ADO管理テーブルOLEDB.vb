''' <summary>
''' Value type grouping an OLE DB connection with table, operator, index field and value settings;
''' copies still share the connection and arrays.
''' </summary>
Public Structure ADO管理テーブルOLEDB
	Public Property connection As OleDb.OleDbConnection
	Public Property intDatabase As Integer
	Public Property テーブル名 As String
	Public Property 演算子 As String
	Public Property arrIndexFieldName As String()
	Public Property arrValue As String()
	Public Property EOF As Boolean

End Structure
