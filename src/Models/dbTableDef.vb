' Holds one table definition: its names, source table, connection text, attributes, data type and
' string length.
Namespace Models
Public Class dbTableDef
    Public Property Name As String
    Public Property TABME_NAME As String
    Public Property Attributes As Object
    Public Property SourceTableName As String
    Public Property Connect As String
    ''' <summary>データタイプ</summary>
    Public Property Type As Integer
    ''' <summary>文字列長</summary>
    Public Property Size As Integer

    Public Sub New()

    End Sub
    ''' <summary>
    ''' Sets both Name and TABME_NAME to the given name.
    ''' </summary>
    Public Sub New(argName As String)
        TABME_NAME = argName
        Name = argName
    End Sub
End Class
End Namespace
