' Declares managed counterparts of DAO Automation types so .NET code can drive a DAO database
' engine through COM interop. It holds a field data type enumeration plus interfaces for
' databases, containers, and their table, query, index, field, property, parameter and error
' collections. Each interface is tied to its COM type by its Guid, and TypeIdentifier lets the
' runtime treat it as equivalent to a matching type declared in another assembly. Navigation runs
' from a Database into its collections, whose default Item property returns a typed element, such
' as Fields yielding Field. Strings cross as BSTRs and loosely typed arguments as VARIANTs.
Imports gardetor
Imports System.Runtime.InteropServices
Imports System.Reflection
Imports System.ComponentModel

Namespace Global.DAO
#Region "AcDataType"
    ''' <summary>
    ''' Numeric DAO field type codes; each value must equal the library's own code, because these
    ''' numbers are exchanged with the engine as plain integers and renumbering one would silently
    ''' mismatch types.
    ''' </summary>
    <TypeIdentifier("00025e01-0000-0000-c000-000000000046", "DAO.DataTypeEnum")> Public Enum DataTypeEnum
        ''' <summary>
        ''' Because True is -1 (all bits set) rather than 1, test against 0 or convert with CBool
        ''' instead of comparing with 1.
        ''' </summary>
        dbBoolean = 1       '  Boolean            -   Value  -1 = True  0 = False
        dbByte = 2          '  Byte               -   1-byte integer
        dbInteger = 3       '  Integer            -   2-byte integer
        dbLong = 4          '  Long               -   4-byte integer
        ''' <summary>
        ''' With four fixed decimals, 12.3456 is held exactly while a fifth decimal digit cannot be
        ''' kept.
        ''' </summary>
        dbCurrency = 5      '  Currency           -   64-bit Currency (4 digits past the decimal point)
        dbSingle = 6        '  Single             -   4-byte floating point Single
        dbDouble = 7        '  Double             -   8-byte floating point Double
        dbDate = 8          '  Date/Time          -   Date/Time
        dbBinary = 9        '  Binary             -   Binary – Use GetChunk and AppendChunk methods to access
        dbText = 10         '  Text               -   Text – Use Value property to access
        dbLongBinary = 11   '  Long Binary (OLE)  -   OLE Object – Use GetChunk and AppendChunk methods to access
        dbMemo = 12         '  Memo               -   Memo – Use Value property to access
        dbGUID = 15         '       GUID
        dbBigInt = 16       '       Big Int
        dbVarBinary = 17    '       Var Binary
        dbChar = 18         '       Char
        dbNumeric = 19      '       Numeric
        dbDecimal = 20      '       Decimal
        dbFloat = 21        '       Float
        dbTime = 22         '       Time
        dbTimeStamp = 23    '       TimeStamp
    End Enum
#End Region
    ''' <summary>
    ''' With no InterfaceType attribute these interfaces are treated as dual, so early-bound calls
    ''' go through vtable slots taken in declaration order after the inherited members; moving,
    ''' adding or removing a member changes which native method each call reaches.
    ''' </summary>
    <ComImport(), Guid("00000053-0000-0010-8000-00AA006D2EA4"), TypeIdentifier()> Public Interface Fields
        Inherits _DynaCollection
        ''' <summary>
        ''' DispId -4 is the standard COM new-enumerator member; the custom marshaler wraps the
        ''' returned IEnumVARIANT as an IEnumerator, so For Each works over the collection.
        ''' </summary>
        <DispId(-4)> Shadows Function GetEnumerator() As <MarshalAs(UnmanagedType.CustomMarshaler, MarshalType:="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")> IEnumerator
        ''' <summary>
        ''' The argument crosses as an IDispatch pointer, so it must be a COM object exposing that
        ''' interface, not a plain .NET value.
        ''' </summary>
        <DispId(1610809344)> Sub Append(<InAttribute(), MarshalAs(UnmanagedType.IDispatch)> ByVal [Object] As Object)
        <DispId(1610809345)> Sub Delete(<InAttribute(), MarshalAs(UnmanagedType.BStr)> ByVal Name As String)
        ''' <summary>
        ''' DispId 0 makes Item the COM default member and Default makes it the VB indexer, so
        ''' fields("Name") and fields(0) both work; vItem crosses as a VARIANT, letting either a
        ''' name or an ordinal through, and Shadows puts this Field-typed Item ahead of any
        ''' inherited one.
        ''' </summary>
        <DispId(0)> Default Shadows ReadOnly Property Item(<InAttribute(), MarshalAs(UnmanagedType.Struct)> ByVal vItem As Object) As <MarshalAs(UnmanagedType.Interface)> Field
    End Interface
    ''' <summary>
    ''' Same members and DispIds as Fields, except that Item returns Index objects.
    ''' </summary>
    <ComImport(), Guid("0000005B-0000-0010-8000-00AA006D2EA4"), TypeIdentifier()> Public Interface Indexes
        Inherits _DynaCollection
        <DispId(-4)> Shadows Function GetEnumerator() As <MarshalAs(UnmanagedType.CustomMarshaler, MarshalType:="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")> IEnumerator
        <DispId(1610809344)> Sub Append(<InAttribute(), MarshalAs(UnmanagedType.IDispatch)> ByVal [Object] As Object)
        <DispId(1610809345)> Sub Delete(<InAttribute(), MarshalAs(UnmanagedType.BStr)> ByVal Name As String)
        <DispId(0)> Default Shadows ReadOnly Property Item(<InAttribute(), MarshalAs(UnmanagedType.Struct)> ByVal vItem As Object) As <MarshalAs(UnmanagedType.Interface)> Index
    End Interface
    ''' <summary>
    ''' DefaultMember names TableDefs, which also carries DispId 0, so late-bound clients reading a
    ''' Database as a value get its TableDefs collection.
    ''' </summary>
    <ComImport(), Guid("00000071-0000-0010-8000-00AA006D2EA4"), DefaultMember("TableDefs"), TypeIdentifier()> Public Interface Database
        Inherits _DAO
        <DispId(1610809346)> ReadOnly Property Name() As <MarshalAs(UnmanagedType.BStr)> String
        <DispId(0)> ReadOnly Property TableDefs() As <MarshalAs(UnmanagedType.Interface)> TableDefs
        <DispId(1610809354)> ReadOnly Property QueryDefs() As <MarshalAs(UnmanagedType.Interface)> QueryDefs
        <DispId(1610809356)> ReadOnly Property Containers() As <MarshalAs(UnmanagedType.Interface)> Containers
        <DispId(1610809357)> ReadOnly Property Recordsets() As <MarshalAs(UnmanagedType.Interface)> Recordsets
        <DispId(1610809358)> Sub Close()
        ''' <summary>
        ''' Options is an optional VARIANT; leaving it out passes a missing marker rather than zero
        ''' or an empty string.
        ''' </summary>
        <DispId(1610809359)> Sub Execute(<InAttribute(), MarshalAs(UnmanagedType.BStr)> ByVal Query As String, <InAttribute(), OptionalAttribute(), MarshalAs(UnmanagedType.Struct)> ByVal Options As Object)
        ''' <summary>
        ''' Every argument is an optional VARIANT, so omitted ones arrive as missing and the engine
        ''' applies its own defaults.
        ''' </summary>
        <DispId(1610809363)> Function CreateTableDef(<InAttribute(), OptionalAttribute(), MarshalAs(UnmanagedType.Struct)> ByVal Name As Object, <InAttribute(), OptionalAttribute(), MarshalAs(UnmanagedType.Struct)> ByVal Attributes As Object, <InAttribute(), OptionalAttribute(), MarshalAs(UnmanagedType.Struct)> ByVal SourceTableName As Object, <InAttribute(), OptionalAttribute(), MarshalAs(UnmanagedType.Struct)> ByVal Connect As Object) As <MarshalAs(UnmanagedType.Interface)> TableDef
        <DispId(1610809368)> Function CreateQueryDef(<InAttribute(), OptionalAttribute(), MarshalAs(UnmanagedType.Struct)> ByVal Name As Object, <InAttribute(), OptionalAttribute(), MarshalAs(UnmanagedType.Struct)> ByVal SQLText As Object) As <MarshalAs(UnmanagedType.Interface)> QueryDef
        ''' <summary>
        ''' Name is the only required argument; Type, Options and LockEdit may be omitted and travel
        ''' as VARIANTs.
        ''' </summary>
        <DispId(1610809383)> Function OpenRecordset(<InAttribute(), MarshalAs(UnmanagedType.BStr)> ByVal Name As String, <InAttribute(), OptionalAttribute(), MarshalAs(UnmanagedType.Struct)> ByVal Type As Object, <InAttribute(), OptionalAttribute(), MarshalAs(UnmanagedType.Struct)> ByVal Options As Object, <InAttribute(), OptionalAttribute(), MarshalAs(UnmanagedType.Struct)> ByVal LockEdit As Object) As <MarshalAs(UnmanagedType.Interface)> Recordset
    End Interface
    ''' <summary>
    ''' Unlike Fields it declares no Append or Delete, exposing only enumeration and a
    ''' Database-typed Item.
    ''' </summary>
    <ComImport(), Guid("00000073-0000-0010-8000-00AA006D2EA4"), TypeIdentifier()> Public Interface Databases
        Inherits _Collection
        <DispId(-4)> Shadows Function GetEnumerator() As <MarshalAs(UnmanagedType.CustomMarshaler, MarshalType:="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")> IEnumerator
        <DispId(0)> Default Shadows ReadOnly Property Item(<InAttribute(), MarshalAs(UnmanagedType.Struct)> ByVal vItem As Object) As <MarshalAs(UnmanagedType.Interface)> Database
    End Interface
    <ComImport(), Guid("00000093-0000-0010-8000-00AA006D2EA4"), TypeIdentifier()> Public Interface Containers
        Inherits _Collection
        <DispId(0)> Default Shadows ReadOnly Property Item(<InAttribute(), MarshalAs(UnmanagedType.Struct)> ByVal vItem As Object) As <MarshalAs(UnmanagedType.Interface)> Container
    End Interface
    ''' <summary>
    ''' Documents is both DispId 0 and the DefaultMember, so late-bound use of a Container as a
    ''' value resolves to its Documents collection.
    ''' </summary>
    <ComImport(), Guid("00000091-0000-0010-8000-00AA006D2EA4"), DefaultMember("Documents"), TypeIdentifier()> Public Interface Container
        Inherits _DAO
        <DispId(0)> ReadOnly Property Documents() As <MarshalAs(UnmanagedType.Interface)> Documents
    End Interface
    <ComImport(), Guid("0000009B-0000-0010-8000-00AA006D2EA4"), TypeIdentifier()> Public Interface Documents
        Inherits _Collection
        <DispId(0)> Default Shadows ReadOnly Property Item(<InAttribute(), MarshalAs(UnmanagedType.Struct)> ByVal vItem As Object) As <MarshalAs(UnmanagedType.Interface)> Document
    End Interface
    ''' <summary>
    ''' Declares Delete with the same DispId as Fields but no Append of its own.
    ''' </summary>
    <ComImport(), Guid("0000007B-0000-0010-8000-00AA006D2EA4"), TypeIdentifier()> Public Interface QueryDefs
        Inherits _DynaCollection
        <DispId(-4)> Shadows Function GetEnumerator() As <MarshalAs(UnmanagedType.CustomMarshaler, MarshalType:="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")> IEnumerator
        <DispId(1610809345)> Sub Delete(<InAttribute(), MarshalAs(UnmanagedType.BStr)> ByVal Name As String)
        <DispId(0)> Default Shadows ReadOnly Property Item(<InAttribute(), MarshalAs(UnmanagedType.Struct)> ByVal vItem As Object) As <MarshalAs(UnmanagedType.Interface)> QueryDef
    End Interface
    ''' <summary>
    ''' Brackets escape the VB keyword so Property can serve as a type name; [Error] below uses the
    ''' same escape.
    ''' </summary>
    <ComImport(), Guid("00000027-0000-0010-8000-00AA006D2EA4"), DefaultMember("Value"), TypeIdentifier()> Public Interface [Property]
        Inherits _DAO
        ''' <summary>
        ''' Value is the DispId 0 default for late-bound COM clients, but VB.NET code must name it
        ''' explicitly because VB.NET default properties need parameters; as a VARIANT it accepts
        ''' any Automation-compatible type.
        ''' </summary>
        <DispId(0)> Shadows Property Value() As <MarshalAs(UnmanagedType.Struct)> Object
        <DispId(1610809346)> Shadows Property Name() As <MarshalAs(UnmanagedType.BStr)> String
    End Interface
    <ComImport(), Guid("00000029-0000-0010-8000-00AA006D2EA4"), TypeIdentifier()> Public Interface Properties
        Inherits _DynaCollection
        <DispId(-4)> Shadows Function GetEnumerator() As <MarshalAs(UnmanagedType.CustomMarshaler, MarshalType:="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")> IEnumerator
        <DispId(1610809344)> Shadows Sub Append(<InAttribute(), MarshalAs(UnmanagedType.IDispatch)> ByVal [Object] As Object)
        <DispId(1610809345)> Shadows Sub Delete(<InAttribute(), MarshalAs(UnmanagedType.BStr)> ByVal Name As String)
        <DispId(0)> Default Shadows ReadOnly Property Item(<InAttribute(), MarshalAs(UnmanagedType.Struct)> ByVal vItem As Object) As <MarshalAs(UnmanagedType.Interface)> [Property]
    End Interface
    ''' <summary>
    ''' Inherits nothing and is read-only: Number holds the error code and Description, its default
    ''' member, the message text.
    ''' </summary>
    <ComImport(), Guid("00000023-0000-0010-8000-00AA006D2EA4"), DefaultMember("Description"), TypeIdentifier()> Public Interface [Error]
        <DispId(1610743808)> ReadOnly Property Number() As Integer
        <DispId(0)> ReadOnly Property Description() As <MarshalAs(UnmanagedType.BStr)> String
    End Interface
    <ComImport(), Guid("00000025-0000-0010-8000-00AA006D2EA4"), TypeIdentifier()> Public Interface [Errors]
        Inherits _Collection
        ''' <summary>
        ''' Count is declared as a Short, so it tops out at 32767; widen it before arithmetic that
        ''' could exceed that.
        ''' </summary>
        <DispId(1610743808)> ReadOnly Property Count() As Short
        <DispId(0)> Default Shadows ReadOnly Property Item(<InAttribute(), MarshalAs(UnmanagedType.Struct)> ByVal vItem As Object) As <MarshalAs(UnmanagedType.Interface)> [Error]
    End Interface
    ''' <summary>
    ''' Item returns a Parameter looked up by a VARIANT key, either a name or an ordinal.
    ''' </summary>
    <ComImport(), Guid("00000083-0000-0010-8000-00AA006D2EA4"), TypeIdentifier()> Public Interface Parameters
        Inherits _Collection
        <DispId(0)> Default Shadows ReadOnly Property Item(<InAttribute(), MarshalAs(UnmanagedType.Struct)> ByVal vItem As Object) As <MarshalAs(UnmanagedType.Interface)> Parameter
    End Interface
    ''' <summary>
    ''' Value is read/write as a VARIANT, so whatever is assigned must convert to an Automation
    ''' type.
    ''' </summary>
    <ComImport(), Guid("00000081-0000-0010-8000-00AA006D2EA4"), DefaultMember("Value"), TypeIdentifier()> Public Interface Parameter
        Inherits _DAO
        <DispId(0)> Shadows Property Value() As <MarshalAs(UnmanagedType.Struct)> Object
    End Interface
End Namespace
