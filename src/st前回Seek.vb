''' <summary>
''' Bundles an Integer, six Object-typed keys and a hasRows flag into one Structure, copied whole on
''' assignment.
''' </summary>
Public Structure st前回Seek
    Public Property intRecordset As Integer
    Public Property objKey1 As Object
    Public Property objKey2 As Object
    Public Property objKey3 As Object
    Public Property objKey4 As Object
    Public Property objKey5 As Object
    Public Property objKey6 As Object
    Public Property hasRows As Boolean
End Structure
