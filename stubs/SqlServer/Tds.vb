' Stand-in for SQL Server (not on this machine): the TDS side of one stream (MS-TDS 7.4).
' PRELOGIN (no encryption, MARS as asked), LOGIN7 (any login is taken; the Initial Catalog is
' chosen), SQL batches, RPC (sp_executesql and stored procedures) and attention; results go back
' as COLMETADATA, ROW, DONE, ERROR, ENVCHANGE and LOGINACK tokens.
Imports System.IO
Imports System.Text

Friend Class Session
    Private Const PacketSize As Integer = 4096
    Private ReadOnly _connection As Connection
    Private ReadOnly _message As New MemoryStream
    Private _packetId As Byte

    Public ReadOnly Property Id As Integer
    Public Property SentSeq As Integer
    Public Property ReceivedSeq As Integer

    Public Sub New(ByVal connection As Connection, ByVal intId As Integer)
        _connection = connection
        Id = intId
    End Sub

    ''' <summary>Collects the packets of one message; the last one (status bit 1) hands it on.</summary>
    Public Sub Receive(ByVal type As Byte, ByVal status As Byte, ByVal data As Byte())
        _message.Write(data, 0, data.Length)
        If (status And 1) = 0 Then Return
        Dim message As Byte() = _message.ToArray()
        _message.SetLength(0)
        Dim reply As New TokenWriter
        Select Case type
            Case &H12 : PreLogin(message, reply)
            Case &H10 : Login(message, reply)
            Case &H1 : Batch(message, reply)
            Case &H3 : Rpc(message, reply)
            Case &H6 : reply.Done(&H20, 0, 0, TokenWriter.DoneToken)
            Case Else : reply.Fail("The stand-in does not take TDS messages of type " & type & ".", TokenWriter.DoneToken, True)
        End Select
        SendMessage(reply.ToArray())
    End Sub

    Private Sub SendMessage(ByVal message As Byte())
        Dim intOffset As Integer = 0
        Do
            Dim intLength As Integer = Math.Min(PacketSize - 8, message.Length - intOffset)
            Dim blnLast As Boolean = intOffset + intLength = message.Length
            Dim packet(intLength + 7) As Byte
            packet(0) = 4
            packet(1) = If(blnLast, CByte(1), CByte(0))
            packet(2) = CByte((intLength + 8) >> 8)
            packet(3) = CByte((intLength + 8) And &HFF)
            packet(5) = 51
            _packetId = CByte((_packetId + 1) And &HFF)
            packet(6) = _packetId
            Array.Copy(message, intOffset, packet, 8, intLength)
            _connection.Send(Me, packet)
            intOffset += intLength
            If blnLast Then Return
        Loop
    End Sub

    ''' <summary>Answers version 11.0, no encryption, and MARS on when the client asks for it.</summary>
    Private Shared Sub PreLogin(ByVal message As Byte(), ByVal reply As TokenWriter)
        Dim blnMars As Boolean = False
        For i As Integer = 0 To message.Length - 5 Step 5
            If message(i) = &HFF Then Exit For
            Dim intOffset As Integer = (CInt(message(i + 1)) << 8) Or message(i + 2)
            If message(i) = 4 AndAlso message(i + 4) > 0 Then blnMars = message(intOffset) = 1
        Next
        reply.Bytes(0, 0, 26, 0, 6, 1, 0, 32, 0, 1, 2, 0, 33, 0, 1, 3, 0, 34, 0, 0, 4, 0, 34, 0, 1, &HFF)
        reply.Bytes(11, 0, &HB, &HB8, 0, 0, 2, 0, If(blnMars, CByte(1), CByte(0)))
    End Sub

    Private Sub Login(ByVal message As Byte(), ByVal reply As TokenWriter)
        Dim strDatabase As String = Encoding.Unicode.GetString(message, BitConverter.ToUInt16(message, 68), 2 * BitConverter.ToUInt16(message, 70))
        Try
            _connection.Engine.Use(If(strDatabase = "", "master", strDatabase))
        Catch ex As Exception
            reply.Fail(ex.Message, TokenWriter.DoneToken, True)
            Return
        End Try
        reply.EnvChange(1, If(strDatabase = "", "master", strDatabase), "master")
        reply.Byte(&HE3)
        reply.Word(8)
        reply.Bytes(7, 5, 9, 4, &HD0, 0, &H34, 0)
        Dim ack As New TokenWriter
        ack.Bytes(1, &H74, 0, 0, 4)
        ack.BVarChar("Microsoft SQL Server")
        ack.Bytes(11, 0, &HB, &HB8)
        reply.Byte(&HAD)
        reply.Word(ack.Length)
        reply.Bytes(ack.ToArray())
        ' The packet size sent back is always this stub's own 4096, whatever size the client asked
        ' for in LOGIN7, where SQL Server grants the size the client requested within its limits.
        reply.EnvChange(4, PacketSize.ToString(), PacketSize.ToString())
        reply.Done(0, 0, 0, TokenWriter.DoneToken)
    End Sub

    Private Sub Batch(ByVal message As Byte(), ByVal reply As TokenWriter)
        Dim intStart As Integer = BitConverter.ToInt32(message, 0)
        Run(reply, TokenWriter.DoneToken, Function() _connection.Engine.ExecuteBatch(Encoding.Unicode.GetString(message, intStart, message.Length - intStart), New Dictionary(Of String, Object)))
    End Sub

    ''' <summary>sp_executesql (proc id 10, or by name) runs its statement with the named values; any other name is a stored procedure.</summary>
    Private Sub Rpc(ByVal message As Byte(), ByVal reply As TokenWriter)
        Dim reader As New RequestReader(message, BitConverter.ToInt32(message, 0))
        Dim strProcedure As String
        Dim nameLength As Integer = reader.Word()
        If nameLength = &HFFFF Then
            strProcedure = If(reader.Word() = 10, "sp_executesql", "")
        Else
            strProcedure = reader.Text(nameLength)
        End If
        reader.Word()
        Dim values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Dim positional As New List(Of Object)
        Do While Not reader.AtEnd
            Dim strName As String = reader.Text(reader.Byte())
            reader.Byte()
            Dim value As Object = reader.Value()
            If strName = "" Then positional.Add(value) Else values(strName) = value
        Loop
        If strProcedure.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase) Then
            Dim strStatement As String = If(values.ContainsKey("@stmt"), values("@stmt"), positional(0))
            Run(reply, TokenWriter.DoneInProcToken, Function() _connection.Engine.ExecuteBatch(strStatement, values))
        Else
            Run(reply, TokenWriter.DoneInProcToken, Function() _connection.Engine.ExecuteProcedure(strProcedure, values))
        End If
        ' The procedure's return status is always 0 here, where SQL Server sends the value the
        ' procedure actually returned.
        reply.Byte(&H79)
        reply.Int(0)
        reply.Done(0, 0, 0, TokenWriter.DoneProcToken)
    End Sub

    ''' <summary>Writes each statement's result set or row count; an error ends the message.</summary>
    Private Shared Sub Run(ByVal reply As TokenWriter, ByVal doneToken As Byte, ByVal execute As Func(Of List(Of Object)))
        Dim results As List(Of Object)
        Try
            results = execute()
        Catch ex As Exception
            reply.Fail(ex.Message, doneToken, doneToken = TokenWriter.DoneToken)
            Return
        End Try
        If results.Count = 0 Then results.Add(-1)
        For i As Integer = 0 To results.Count - 1
            Dim intStatus As Integer = If(i < results.Count - 1 OrElse doneToken <> TokenWriter.DoneToken, 1, 0)
            If TypeOf results(i) Is ResultSet Then
                Dim result As ResultSet = results(i)
                reply.Result(result)
                reply.Done(intStatus Or &H10, &HC1, result.Rows.Count, doneToken)
            Else
                reply.Done(If(results(i) < 0, intStatus, intStatus Or &H10), 0, Math.Max(CInt(results(i)), 0), doneToken)
            End If
        Next
    End Sub
End Class

''' <summary>Builds a response message of TDS tokens.</summary>
Friend Class TokenWriter
    Public Const DoneToken As Byte = &HFD
    Public Const DoneProcToken As Byte = &HFE
    Public Const DoneInProcToken As Byte = &HFF
    Private ReadOnly _buffer As New MemoryStream

    Public ReadOnly Property Length As Integer
        Get
            Return CInt(_buffer.Length)
        End Get
    End Property

    Public Function ToArray() As Byte()
        Return _buffer.ToArray()
    End Function

    Public Sub [Byte](ByVal value As Integer)
        _buffer.WriteByte(CByte(value And &HFF))
    End Sub

    Public Sub Bytes(ByVal ParamArray values As Byte())
        _buffer.Write(values, 0, values.Length)
    End Sub

    Public Sub Word(ByVal value As Integer)
        Bytes(BitConverter.GetBytes(CUShort(value And &HFFFF)))
    End Sub

    Public Sub Int(ByVal value As Integer)
        Bytes(BitConverter.GetBytes(value))
    End Sub

    Public Sub BVarChar(ByVal value As String)
        [Byte](value.Length)
        Bytes(Encoding.Unicode.GetBytes(value))
    End Sub

    Public Sub EnvChange(ByVal type As Byte, ByVal newValue As String, ByVal oldValue As String)
        [Byte](&HE3)
        Word(3 + 2 * (newValue.Length + oldValue.Length))
        [Byte](type)
        BVarChar(newValue)
        BVarChar(oldValue)
    End Sub

    Public Sub Done(ByVal status As Integer, ByVal curCmd As Integer, ByVal rowCount As Long, ByVal token As Byte)
        [Byte](token)
        Word(status)
        Word(curCmd)
        Bytes(BitConverter.GetBytes(rowCount))
    End Sub

    ''' <summary>An ERROR token (class 16), so the client throws SqlException, and the DONE that ends the statement.</summary>
    Public Sub Fail(ByVal message As String, ByVal doneToken As Byte, ByVal blnFinal As Boolean)
        If message.Length > 2000 Then message = message.Substring(0, 2000)
        [Byte](&HAA)
        Word(4 + 1 + 1 + 2 + 2 * message.Length + 1 + 2 * 10 + 1 + 4)
        ' Every error gets the same error number, state, class, server name and line number, where
        ' SQL Server reports those of the actual error, so a client cannot tell errors apart by
        ' number here.
        Int(50000)
        Bytes(1, 16)
        Word(message.Length)
        Bytes(Encoding.Unicode.GetBytes(message))
        BVarChar("SQLEXPRESS")
        [Byte](0)
        Int(1)
        Done(If(blnFinal, 2, 3), 0, 0, doneToken)
    End Sub

    ''' <summary>COLMETADATA, then a ROW token for each row.</summary>
    Public Sub Result(ByVal result As ResultSet)
        [Byte](&H81)
        Word(result.Names.Count)
        For i As Integer = 0 To result.Names.Count - 1
            Int(0)
            Word(9)
            Dim type As Type = result.Types(i)
            If type Is GetType(String) Then
                ' Every string column is declared with one fixed nvarchar size and collation,
                ' where SQL Server declares the column's own type, length and collation.
                Bytes(&HE7, &H40, &H1F, 9, 4, &HD0, 0, &H34)
            ElseIf type Is GetType(Decimal) Then
                ' Every decimal column is declared with the same precision and length, and only
                ' the scale comes from the column, where SQL Server declares the column's own
                ' precision.
                Bytes(&H6A, 17, 38, CByte(result.Scales(i)))
            Else
                Bytes(TypeCode(type), FixedLength(type))
            End If
            BVarChar(result.Names(i))
        Next
        For Each row As Object() In result.Rows
            [Byte](&HD1)
            For i As Integer = 0 To row.Length - 1
                Value(result.Types(i), result.Scales(i), row(i))
            Next
        Next
    End Sub

    Private Shared Function TypeCode(ByVal type As Type) As Byte
        If type Is GetType(Boolean) Then Return &H68
        If type Is GetType(Double) OrElse type Is GetType(Single) Then Return &H6D
        If type Is GetType(DateTime) Then Return &H6F
        Return &H26
    End Function

    Private Shared Function FixedLength(ByVal type As Type) As Byte
        If type Is GetType(Boolean) OrElse type Is GetType(Byte) Then Return 1
        If type Is GetType(Short) Then Return 2
        If type Is GetType(Integer) OrElse type Is GetType(Single) Then Return 4
        Return 8
    End Function

    Private Sub Value(ByVal type As Type, ByVal intScale As Integer, ByVal value As Object)
        If type Is GetType(String) Then
            If value Is Nothing Then
                Word(&HFFFF)
            Else
                Dim text As String = CStr(value)
                ' Text longer than 4000 characters is cut here, where SQL Server returns a long
                ' nvarchar value whole.
                If text.Length > 4000 Then text = text.Substring(0, 4000)
                Word(2 * text.Length)
                Bytes(Encoding.Unicode.GetBytes(text))
            End If
        ElseIf value Is Nothing Then
            [Byte](0)
        ElseIf type Is GetType(Decimal) Then
            Dim bits As Integer() = Decimal.GetBits(Decimal.Round(CDec(value) * CDec(Math.Pow(10, intScale))))
            Bytes(17, If(CDec(value) < 0, CByte(0), CByte(1)))
            For Each part As Integer In {bits(0), bits(1), bits(2), 0}
                Int(part)
            Next
        ElseIf type Is GetType(DateTime) Then
            Dim dtmValue As DateTime = value
            [Byte](8)
            Int(CInt((dtmValue.Date - New DateTime(1900, 1, 1)).TotalDays))
            Int(CInt(Math.Round(dtmValue.TimeOfDay.TotalMilliseconds * 0.3)))
        Else
            Dim intLength As Integer = FixedLength(type)
            [Byte](intLength)
            Select Case True
                Case type Is GetType(Boolean) : [Byte](If(CBool(value), 1, 0))
                Case type Is GetType(Byte) : [Byte](CByte(value))
                Case type Is GetType(Short) : Bytes(BitConverter.GetBytes(CShort(value)))
                Case type Is GetType(Integer) : Int(CInt(value))
                Case type Is GetType(Single) : Bytes(BitConverter.GetBytes(CSng(value)))
                Case type Is GetType(Double) : Bytes(BitConverter.GetBytes(CDbl(value)))
                Case Else : Bytes(BitConverter.GetBytes(CLng(value)))
            End Select
        End If
    End Sub
End Class

''' <summary>Reads an RPC request: names, and parameter values by their TYPE_INFO.</summary>
Friend Class RequestReader
    Private ReadOnly _data As Byte()
    Private _position As Integer

    Public Sub New(ByVal data As Byte(), ByVal intStart As Integer)
        _data = data
        _position = intStart
    End Sub

    Public ReadOnly Property AtEnd As Boolean
        Get
            Return _position >= _data.Length
        End Get
    End Property

    Public Function [Byte]() As Integer
        _position += 1
        Return _data(_position - 1)
    End Function

    Public Function Word() As Integer
        _position += 2
        Return BitConverter.ToUInt16(_data, _position - 2)
    End Function

    Private Function Take(ByVal intCount As Integer) As Byte()
        Dim bytes(intCount - 1) As Byte
        Array.Copy(_data, _position, bytes, 0, intCount)
        _position += intCount
        Return bytes
    End Function

    Public Function Text(ByVal intChars As Integer) As String
        Return Encoding.Unicode.GetString(Take(2 * intChars))
    End Function

    ''' <summary>A parameter's TYPE_INFO and value, as a .NET value or Nothing for NULL.</summary>
    Public Function Value() As Object
        Dim type As Integer = [Byte]()
        Select Case type
            Case &HE7, &HEF, &HA7, &HAF, &HA5, &HAD
                Dim intMax As Integer = Word()
                If type <> &HA5 AndAlso type <> &HAD Then Take(5)
                Dim bytes As Byte() = If(intMax = &HFFFF, PartlyLengthPrefixed(), Prefixed(Word(), &HFFFF))
                If bytes Is Nothing Then Return Nothing
                If type = &HE7 OrElse type = &HEF Then Return Encoding.Unicode.GetString(bytes)
                If type = &HA7 OrElse type = &HAF Then Return Encoding.GetEncoding(1252).GetString(bytes)
                Return bytes
            Case &H26, &H68, &H6D, &H6F, &H24
                [Byte]()
                Dim bytes As Byte() = Prefixed([Byte](), 0)
                If bytes Is Nothing Then Return Nothing
                Select Case type
                    Case &H68 : Return bytes(0) <> 0
                    Case &H6D : Return If(bytes.Length = 4, CDbl(BitConverter.ToSingle(bytes, 0)), BitConverter.ToDouble(bytes, 0))
                    Case &H6F : Return New DateTime(1900, 1, 1).AddDays(BitConverter.ToInt32(bytes, 0)).AddMilliseconds(Math.Round(BitConverter.ToInt32(bytes, 4) / 0.3))
                    Case &H24 : Return New Guid(bytes)
                    Case Else
                        Select Case bytes.Length
                            Case 1 : Return CInt(bytes(0))
                            Case 2 : Return CInt(BitConverter.ToInt16(bytes, 0))
                            Case 4 : Return BitConverter.ToInt32(bytes, 0)
                            Case Else : Return BitConverter.ToInt64(bytes, 0)
                        End Select
                End Select
            Case &H6A, &H6C
                [Byte]()
                [Byte]()
                Dim intScale As Integer = [Byte]()
                Dim bytes As Byte() = Prefixed([Byte](), 0)
                If bytes Is Nothing Then Return Nothing
                Dim parts(3) As Integer
                Buffer.BlockCopy(bytes, 1, parts, 0, Math.Min(12, bytes.Length - 1))
                Return New Decimal(parts(0), parts(1), parts(2), bytes(0) = 0, CByte(intScale))
            Case Else
                ' Parameter types other than those above are refused here, such as date or
                ' datetime2, which SQL Server accepts.
                Throw New NotSupportedException("The stand-in does not take parameters of TDS type " & type & ".")
        End Select
    End Function

    ''' <summary>The bytes after a length, or Nothing where the length is the NULL one.</summary>
    Private Function Prefixed(ByVal intLength As Integer, ByVal intNull As Integer) As Byte()
        If intLength = intNull Then Return Nothing
        Return Take(intLength)
    End Function

    Private Function PartlyLengthPrefixed() As Byte()
        Dim total As ULong = BitConverter.ToUInt64(Take(8), 0)
        If total = ULong.MaxValue Then Return Nothing
        Dim bytes As New MemoryStream
        Do
            Dim intChunk As Integer = BitConverter.ToInt32(Take(4), 0)
            If intChunk = 0 Then Return bytes.ToArray()
            bytes.Write(Take(intChunk), 0, intChunk)
        Loop
    End Function
End Class
