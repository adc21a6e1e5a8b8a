''' <summary>
''' An empty class with no members and no declared base type.
''' </summary>
Public Class DataAccess_DataTable

End Class
