' Bundles an OleDb connection and reader with table and index-key settings.
Imports System.Data.OleDb

''' <summary>
''' As a Structure, assignment copies it, so edits to a copy miss the original.
''' </summary>
Public Structure ADO管理テーブル
    Public Property connection As OleDbConnection
    Public Property dataReader As OleDbDataReader
    Public Property intDatabase As Integer
    Public Property テーブル名 As String
    Public Property インデックスキー名 As String
    Public Property 前回と同じテーブル As Boolean
    Public Property 演算子 As String
    Public Property arrIndexFieldName As String()
    Public Property arrValue As String()
    Public Property EOF As Boolean
End Structure
