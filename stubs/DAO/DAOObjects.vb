' Stand-in for the DAO engine (Microsoft's COM DAO library, not on this machine): its collections,
' table definitions, fields, indexes, properties and recordsets, kept in memory. A recordset holds
' no rows.
Namespace Global.DAO
    ''' <summary>
    ''' One collection for every collection interface of DAO.vb: items by name or by position, in
    ''' the order they were appended.
    ''' </summary>
    Public Class DaoCollection
        Implements Fields, Indexes, Properties, Databases, Containers, Documents, QueryDefs, Errors, IEnumerable
        Friend ReadOnly Items As New List(Of Object)

        Public ReadOnly Property Count As Short Implements _Collection.Count, Errors.Count
            Get
                Return CShort(Items.Count)
            End Get
        End Property

        ''' <summary>Walks a copy, so an item may be closed or deleted on the way.</summary>
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator, _Collection.GetEnumerator, Fields.GetEnumerator, Indexes.GetEnumerator, Properties.GetEnumerator, Databases.GetEnumerator, QueryDefs.GetEnumerator
            Return Items.ToArray().GetEnumerator()
        End Function

        Public Sub Append(ByVal [Object] As Object) Implements _DynaCollection.Append, Fields.Append, Indexes.Append, Properties.Append
            If Find([Object].Name) IsNot Nothing Then DBEngine.Fail(457, [Object].Name & " is already in the collection.")
            Items.Add([Object])
        End Sub

        Public Sub Delete(ByVal Name As String) Implements _DynaCollection.Delete, Fields.Delete, Indexes.Delete, Properties.Delete, QueryDefs.Delete
            Items.Remove(GetItem(Name))
        End Sub

        Friend Function Find(ByVal strName As String) As Object
            Return Items.Find(Function(o) String.Equals(o.Name, strName, StringComparison.OrdinalIgnoreCase))
        End Function

        ''' <summary>A number is a position from 0; anything else a name.</summary>
        Friend Function GetItem(ByVal vItem As Object) As Object
            Dim item As Object = Nothing
            If TypeOf vItem Is String Then
                item = Find(vItem)
            ElseIf 0 <= vItem AndAlso vItem < Items.Count Then
                item = Items(vItem)
            End If
            If item Is Nothing Then DBEngine.Fail(9, "Item " & CStr(vItem) & " is not in the collection.")
            Return item
        End Function

        ''' <summary>The default member, for late-bound callers.</summary>
        Default Public ReadOnly Property Item(ByVal vItem As Object) As Object
            Get
                Return GetItem(vItem)
            End Get
        End Property

        Private ReadOnly Property FieldsItem(ByVal vItem As Object) As Field Implements Fields.Item
            Get
                Return GetItem(vItem)
            End Get
        End Property

        Private ReadOnly Property IndexesItem(ByVal vItem As Object) As Index Implements Indexes.Item
            Get
                Return GetItem(vItem)
            End Get
        End Property

        Private ReadOnly Property PropertiesItem(ByVal vItem As Object) As [Property] Implements Properties.Item
            Get
                Return GetItem(vItem)
            End Get
        End Property

        Private ReadOnly Property DatabasesItem(ByVal vItem As Object) As Database Implements Databases.Item
            Get
                Return GetItem(vItem)
            End Get
        End Property

        Private ReadOnly Property ContainersItem(ByVal vItem As Object) As Container Implements Containers.Item
            Get
                Return GetItem(vItem)
            End Get
        End Property

        Private ReadOnly Property DocumentsItem(ByVal vItem As Object) As Document Implements Documents.Item
            Get
                Return GetItem(vItem)
            End Get
        End Property

        Private ReadOnly Property QueryDefsItem(ByVal vItem As Object) As QueryDef Implements QueryDefs.Item
            Get
                Return GetItem(vItem)
            End Get
        End Property

        Private ReadOnly Property ErrorsItem(ByVal vItem As Object) As [Error] Implements Errors.Item
            Get
                Return GetItem(vItem)
            End Get
        End Property
    End Class

    Public Class TableDefs
        Inherits DaoCollection

        Default Public Shadows ReadOnly Property Item(ByVal vItem As Object) As TableDef
            Get
                Return GetItem(vItem)
            End Get
        End Property

        ''' <summary>The definitions are kept here, so there is nothing to read again.</summary>
        Public Sub Refresh()
        End Sub
    End Class

    Public Class Recordsets
        Inherits DaoCollection

        Default Public Shadows ReadOnly Property Item(ByVal vItem As Object) As Recordset
            Get
                Return GetItem(vItem)
            End Get
        End Property
    End Class

    Public Class TableDef
        Public Property Name As String
        Public Property Attributes As Integer
        Public Property SourceTableName As String = ""
        Public Property Connect As String = ""
        Public ReadOnly Property Fields As Fields = New DaoCollection
        Public ReadOnly Property Indexes As Indexes = New DaoCollection
        Public ReadOnly Property Properties As Properties = New DaoCollection

        Public Function CreateField(Optional ByVal Name As Object = Nothing, Optional ByVal Type As Object = Nothing, Optional ByVal Size As Object = Nothing) As Field
            Return Field.Create(Name, Type, Size)
        End Function

        Public Function CreateIndex(Optional ByVal Name As Object = Nothing) As Index
            Return New Index With {.Name = CStr(Name)}
        End Function

        Public Function CreateProperty(Optional ByVal Name As Object = Nothing, Optional ByVal Type As Object = Nothing, Optional ByVal Value As Object = Nothing, Optional ByVal DDL As Object = Nothing) As [Property]
            Return PropertyObject.Create(Name, Type, Value)
        End Function
    End Class

    Public Class Field
        Public Property Name As String
        Public Property Type As Short
        Public Property Size As Integer
        Public Property AllowZeroLength As Boolean
        Public Property Required As Boolean
        Public Property DefaultValue As Object = ""
        Public ReadOnly Property Properties As Properties = New DaoCollection

        ''' <summary>The size of the value in the current row; a recordset here has no rows.</summary>
        Public ReadOnly Property FieldSize As Integer
            Get
                Return 0
            End Get
        End Property

        Friend Shared Function Create(ByVal Name As Object, ByVal Type As Object, ByVal Size As Object) As Field
            Dim fld As New Field With {.Name = CStr(Name)}
            If IsNumeric(Type) Then fld.Type = Type
            If IsNumeric(Size) Then fld.Size = Size
            Return fld
        End Function

        Public Function CreateProperty(Optional ByVal Name As Object = Nothing, Optional ByVal Type As Object = Nothing, Optional ByVal Value As Object = Nothing, Optional ByVal DDL As Object = Nothing) As [Property]
            Return PropertyObject.Create(Name, Type, Value)
        End Function
    End Class

    Public Class Index
        Public Property Name As String
        Public Property Primary As Boolean
        Public Property Required As Boolean
        Public Property Unique As Boolean
        Public Property IgnoreNulls As Boolean
        Public ReadOnly Property Fields As Fields = New DaoCollection

        Public Function CreateField(Optional ByVal Name As Object = Nothing, Optional ByVal Type As Object = Nothing, Optional ByVal Size As Object = Nothing) As Field
            Return Field.Create(Name, Type, Size)
        End Function
    End Class

    Public Class PropertyObject
        Implements [Property]

        Public Property Name As String Implements [Property].Name
        Public Property Value As Object Implements [Property].Value
        Public Property Type As Short

        Friend Shared Function Create(ByVal Name As Object, ByVal Type As Object, ByVal Value As Object) As PropertyObject
            Dim prop As New PropertyObject With {.Name = CStr(Name)}
            If IsNumeric(Type) Then prop.Type = Type
            If Not TypeOf Value Is Reflection.Missing Then prop.Value = Value
            Return prop
        End Function
    End Class

    Public Class ErrorObject
        Implements [Error]
        Private ReadOnly _number As Integer
        Private ReadOnly _description As String

        Friend Sub New(ByVal intNumber As Integer, ByVal strDescription As String)
            _number = intNumber
            _description = strDescription
        End Sub

        Public ReadOnly Property Number As Integer Implements [Error].Number
            Get
                Return _number
            End Get
        End Property

        Public ReadOnly Property Description As String Implements [Error].Description
            Get
                Return _description
            End Get
        End Property
    End Class

    ''' <summary>An open recordset: its name, type and the fields of its table, with no rows.</summary>
    Public Class Recordset
        Private ReadOnly _owner As Recordsets

        Public ReadOnly Property Name As String
        Public ReadOnly Property Type As Short
        Public ReadOnly Property Fields As Fields
        Public Property Index As String = ""
        Public ReadOnly Property NoMatch As Boolean
        Public Property Bookmark As Byte() = {}
        Public ReadOnly Property LastModified As Byte() = {}

        Friend Sub New(ByVal strName As String, ByVal shtType As Short, ByVal fields As Fields, ByVal owner As Recordsets)
            Name = strName
            Type = shtType
            Me.Fields = fields
            _owner = owner
        End Sub

        Public ReadOnly Property BOF As Boolean
            Get
                Return True
            End Get
        End Property

        Public ReadOnly Property EOF As Boolean
            Get
                Return True
            End Get
        End Property

        Public ReadOnly Property RecordCount As Integer
            Get
                Return 0
            End Get
        End Property

        Public Sub Close()
            _owner.Items.Remove(Me)
        End Sub

        ''' <summary>With no rows, moving and editing leave the recordset where it is.</summary>
        Public Sub Edit()
        End Sub

        Public Sub MoveLast()
        End Sub

        Public Sub MovePrevious()
        End Sub

        Public Sub FindFirst(ByVal Criteria As String)
            _NoMatch = True
        End Sub
    End Class
End Namespace
