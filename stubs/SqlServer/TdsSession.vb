' Stand-in for the host program's SQL Server: one client connection, speaking TDS 7.4 as
' SqlClient does without encryption. It answers PRELOGIN, LOGIN7, RPC requests for stored
' procedures, transaction manager requests and attention; anything else gets an error.
Imports System.Data.SqlTypes
Imports System.Net.Sockets
Imports System.Text

Public Class TdsSession

    Private Const PacketSize As Integer = 4096
    Private Const DoneMore As Integer = &H1
    Private Const DoneError As Integer = &H2
    Private Const DoneCount As Integer = &H10
    Private Const DoneAttention As Integer = &H20
    ''' <summary>SQL_Latin1_General_CP1_CI_AS</summary>
    Private Shared ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}
    Private Shared _lastTransaction As Long

    Private ReadOnly _client As TcpClient
    Private ReadOnly _stream As NetworkStream
    Private ReadOnly _database As HostDatabase
    ''' <summary>The descriptor of the open transaction, 0 when there is none.</summary>
    Private _transaction As Long
    Private _packetId As Byte

    Public Sub New(ByVal client As TcpClient, ByVal database As HostDatabase)
        _client = client
        _stream = client.GetStream()
        _database = database
    End Sub

    Public Sub Run()
        Try
            Do
                Dim type, status As Byte
                Dim message As Byte() = ReadMessage(type, status)
                If message Is Nothing Then Exit Do
                ' A pooled connection's reset rolls back what the last user left open.
                If (status And &H8) <> 0 Then EndTransaction(False)

                Dim reply As New BinaryWriter(New MemoryStream(), Encoding.Unicode)
                Try
                    Select Case type
                        Case &H12
                            ' The client's PRELOGIN options are not read, and every client gets
                            ' the same fixed answer. SQL Server, by contrast, answers according to
                            ' what the client asked for.
                            SendPreLogin()
                            Continue Do
                        Case &H10
                            Login(message, reply)
                        Case &H3
                            Rpc(message, reply)
                        Case &HE
                            TransactionRequest(message, reply)
                        Case &H6
                            WriteDone(reply, &HFD, DoneAttention, 0, 0)
                        Case Else
                            Throw New NotSupportedException("This stand-in runs stored procedures only.")
                    End Select
                Catch ex As Exception When Not TypeOf ex Is IOException
                    reply = New BinaryWriter(New MemoryStream(), Encoding.Unicode)
                    ' Every failure is reported with this one error number and severity 16,
                    ' whatever its cause. SQL Server instead gives each kind of error its own
                    ' number.
                    WriteError(reply, 8016, ex.Message, "")
                    WriteDone(reply, &HFD, DoneError, 0, 0)
                End Try
                Send(&H4, DirectCast(reply.BaseStream, MemoryStream).ToArray())
            Loop
        Catch ex As IOException
            ' The client went away.
        Finally
            EndTransaction(False)
            _client.Close()
        End Try
    End Sub

#Region "Packets"

    ''' <summary>
    ''' Reads the packets of one message; Nothing when the connection is closed.
    ''' </summary>
    Private Function ReadMessage(ByRef type As Byte, ByRef status As Byte) As Byte()
        Dim message As New MemoryStream()
        Dim header(7) As Byte
        Dim first As Boolean = True
        Do
            If Not ReadExactly(header) Then Return Nothing
            If first Then
                type = header(0)
                status = header(1)
                first = False
            End If
            Dim payload(((CInt(header(2)) << 8) Or header(3)) - 9) As Byte
            If Not ReadExactly(payload) Then Return Nothing
            message.Write(payload, 0, payload.Length)
            If (header(1) And &H1) <> 0 Then Return message.ToArray()
        Loop
    End Function

    Private Function ReadExactly(ByVal buffer As Byte()) As Boolean
        Dim offset As Integer = 0
        While offset < buffer.Length
            Dim count As Integer = _stream.Read(buffer, offset, buffer.Length - offset)
            If count = 0 Then Return False
            offset += count
        End While
        Return True
    End Function

    Private Sub Send(ByVal type As Byte, ByVal data As Byte())
        Dim offset As Integer = 0
        Do
            Dim count As Integer = Math.Min(PacketSize - 8, data.Length - offset)
            Dim last As Boolean = offset + count = data.Length
            Dim length As Integer = count + 8
            _packetId = CByte((_packetId + 1) And &HFF)
            Dim header As Byte() = {type, CByte(If(last, 1, 0)), CByte(length >> 8), CByte(length And &HFF), 0, 0, _packetId, 0}
            _stream.Write(header, 0, 8)
            _stream.Write(data, offset, count)
            offset += count
            If last Then Exit Do
        Loop
    End Sub

#End Region

#Region "Requests"

    ''' <summary>
    ''' Version 14.0, encryption not supported, the default instance, no MARS.
    ''' </summary>
    Private Sub SendPreLogin()
        Send(&H4, New Byte() {
            0, 0, 21, 0, 6,
            1, 0, 27, 0, 1,
            2, 0, 28, 0, 1,
            4, 0, 29, 0, 1,
            &HFF,
            14, 0, 0, 0, 0, 0,
            2,
            0,
            0})
    End Sub

    ''' <summary>
    ''' Any login is accepted, into the database it names.
    ''' </summary>
    Private Sub Login(ByVal message As Byte(), ByVal reply As BinaryWriter)
        ' The named database is not checked to exist, and every name reaches the same
        ' HostDatabase. SQL Server refuses a login to a database it does not have.
        Dim database As String = Encoding.Unicode.GetString(message, BitConverter.ToUInt16(message, 68), BitConverter.ToUInt16(message, 70) * 2)
        If database.Length = 0 Then database = "master"

        WriteEnvChange(reply, 1, UnicodeValue(database), UnicodeValue("master"))
        WriteEnvChange(reply, 7, Collation, New Byte() {})
        WriteEnvChange(reply, 4, UnicodeValue(PacketSize.ToString()), UnicodeValue(PacketSize.ToString()))

        Const programName As String = "Microsoft SQL Server"
        reply.Write(CByte(&HAD))
        reply.Write(CUShort(1 + 4 + 1 + programName.Length * 2 + 4))
        reply.Write(CByte(1))
        reply.Write(New Byte() {&H74, 0, 0, &H4})
        WriteBVarChar(reply, programName)
        reply.Write(New Byte() {14, 0, 0, 0})
        WriteDone(reply, &HFD, 0, 0, 0)
    End Sub

    Private Sub Rpc(ByVal message As Byte(), ByVal reply As BinaryWriter)
        Dim reader As New BinaryReader(New MemoryStream(message), Encoding.Unicode)
        reader.BaseStream.Position = reader.ReadInt32() ' ALL_HEADERS
        Dim nameLength As Integer = reader.ReadUInt16()
        Dim name As String = If(nameLength = &HFFFF, "sp_" & reader.ReadUInt16(), Encoding.Unicode.GetString(reader.ReadBytes(nameLength * 2)))
        reader.ReadUInt16() ' option flags

        Dim parameters As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        While reader.BaseStream.Position < message.Length
            Dim parameterName As String = ReadBVarChar(reader)
            ' The status byte is used only for its default-value bit. An output parameter gets no
            ' value sent back, unlike in SQL Server.
            Dim status As Byte = reader.ReadByte()
            Dim value As Object = ReadValue(reader)
            ' A parameter sent as Nothing asks for the procedure's default, here NULL.
            If (status And &H2) <> 0 Then value = DBNull.Value
            parameters(parameterName.TrimStart("@"c)) = value
        End While

        ' Pending changes sit in the one DataSet that every session shares, so there is no
        ' isolation as in SQL Server. Other connections see those changes, a later call from
        ' outside any transaction writes them to the file, and one session's commit or rollback
        ' applies to every pending change.
        Dim result As Object = _database.Execute(name, parameters, _transaction <> 0)
        If result Is Nothing Then
            WriteError(reply, 2812, "Could not find stored procedure '" & name & "'.", name)
            WriteDone(reply, &HFE, DoneError, 0, 0)
            Return
        End If

        If TypeOf result Is DataTable Then
            WriteTable(reply, DirectCast(result, DataTable))
        Else
            WriteDone(reply, &HFF, DoneMore Or DoneCount, &HC5, CInt(result))
        End If
        reply.Write(CByte(&H79))
        reply.Write(0)
        WriteDone(reply, &HFE, 0, 0, 0)
    End Sub

    ''' <summary>
    ''' Begin (5), commit (7) and rollback (8).
    ''' </summary>
    Private Sub TransactionRequest(ByVal message As Byte(), ByVal reply As BinaryWriter)
        Dim request As Integer = BitConverter.ToUInt16(message, BitConverter.ToInt32(message, 0))
        Select Case request
            Case 5
                EndTransaction(False)
                _transaction = Threading.Interlocked.Increment(_lastTransaction)
                WriteEnvChange(reply, 8, BitConverter.GetBytes(_transaction), New Byte() {})
            Case 7, 8
                Dim descriptor As Byte() = BitConverter.GetBytes(_transaction)
                EndTransaction(request = 7)
                WriteEnvChange(reply, CByte(request + 2), New Byte() {}, descriptor)
            Case Else
                Throw New NotSupportedException("Transaction request " & request & " is not supported.")
        End Select
        WriteDone(reply, &HFD, 0, 0, 0)
    End Sub

    Private Sub EndTransaction(ByVal commit As Boolean)
        If _transaction <> 0 Then
            _database.EndTransaction(commit)
            _transaction = 0
        End If
    End Sub

#End Region

#Region "Values"

    ''' <summary>
    ''' A parameter value of the types SqlClient sends for Integer, Boolean, Date, Decimal and
    ''' String values, and for DBNull.
    ''' </summary>
    Private Shared Function ReadValue(ByVal reader As BinaryReader) As Object
        Dim type As Byte = reader.ReadByte()
        Select Case type
            Case &H26, &H68, &H6F ' INTN, BITN, DATETIMN
                reader.ReadByte()
                Select Case reader.ReadByte()
                    Case 0
                        Return DBNull.Value
                    Case 1
                        Return If(type = &H68, CObj(reader.ReadByte() <> 0), CObj(CInt(reader.ReadByte())))
                    Case 2
                        Return CInt(reader.ReadInt16())
                    Case 4
                        Return reader.ReadInt32()
                    Case Else
                        If type = &H6F Then Return New SqlDateTime(reader.ReadInt32(), reader.ReadInt32()).Value
                        Return reader.ReadInt64()
                End Select
            Case &H6A, &H6C ' DECIMALN, NUMERICN
                reader.ReadByte()
                Dim precision As Byte = reader.ReadByte()
                Dim scale As Byte = reader.ReadByte()
                Dim length As Integer = reader.ReadByte()
                If length = 0 Then Return DBNull.Value
                Dim positive As Boolean = reader.ReadByte() = 1
                Dim digits(15) As Byte
                reader.Read(digits, 0, length - 1)
                Return New SqlDecimal(precision, scale, positive, BitConverter.ToInt32(digits, 0), BitConverter.ToInt32(digits, 4), BitConverter.ToInt32(digits, 8), BitConverter.ToInt32(digits, 12)).Value
            Case &HE7, &HEF ' NVARCHAR, NCHAR
                Dim maxLength As Integer = reader.ReadUInt16()
                reader.ReadBytes(5)
                Dim data As Byte()
                If maxLength = &HFFFF Then
                    data = ReadPlp(reader)
                Else
                    Dim length As Integer = reader.ReadUInt16()
                    data = If(length = &HFFFF, Nothing, reader.ReadBytes(length))
                End If
                If data Is Nothing Then Return DBNull.Value
                Return Encoding.Unicode.GetString(data)
            Case Else
                ' Any other parameter type fails the whole request, such as float or varbinary,
                ' which SQL Server would accept.
                Throw New NotSupportedException(String.Format("Parameter type 0x{0:X2} is not supported.", type))
        End Select
    End Function

    Private Shared Function ReadPlp(ByVal reader As BinaryReader) As Byte()
        If reader.ReadUInt64() = ULong.MaxValue Then Return Nothing
        Dim data As New MemoryStream()
        Do
            Dim chunk As Integer = reader.ReadInt32()
            If chunk = 0 Then Return data.ToArray()
            data.Write(reader.ReadBytes(chunk), 0, chunk)
        Loop
    End Function

    ''' <summary>
    ''' COLMETADATA, the rows, and DONEINPROC with the row count. Columns are sent as int, bit,
    ''' decimal(38,2), datetime or nvarchar(max), by their .NET type.
    ''' </summary>
    Private Shared Sub WriteTable(ByVal writer As BinaryWriter, ByVal table As DataTable)
        writer.Write(CByte(&H81))
        writer.Write(CUShort(table.Columns.Count))
        For Each column As DataColumn In table.Columns
            writer.Write(0)
            ' Every column is declared nullable, whatever the table allows. SQL Server reports
            ' each column's actual nullability.
            writer.Write(CUShort(1)) ' nullable
            Select Case Type.GetTypeCode(column.DataType)
                Case TypeCode.Int32
                    writer.Write(New Byte() {&H26, 4})
                Case TypeCode.Boolean
                    writer.Write(New Byte() {&H68, 1})
                Case TypeCode.Decimal
                    writer.Write(New Byte() {&H6A, 17, 38, 2})
                Case TypeCode.DateTime
                    writer.Write(New Byte() {&H6F, 8})
                Case Else
                    writer.Write(CByte(&HE7))
                    writer.Write(UShort.MaxValue)
                    writer.Write(Collation)
            End Select
            WriteBVarChar(writer, column.ColumnName)
        Next

        For Each row As DataRow In table.Rows
            writer.Write(CByte(&HD1))
            For Each column As DataColumn In table.Columns
                WriteValue(writer, column.DataType, row(column))
            Next
        Next
        WriteDone(writer, &HFF, DoneMore Or DoneCount, &HC1, table.Rows.Count)
    End Sub

    Private Shared Sub WriteValue(ByVal writer As BinaryWriter, ByVal type As Type, ByVal value As Object)
        Dim isNull As Boolean = IsDBNull(value)
        Select Case Type.GetTypeCode(type)
            Case TypeCode.Int32
                writer.Write(CByte(If(isNull, 0, 4)))
                If Not isNull Then writer.Write(CInt(value))
            Case TypeCode.Boolean
                writer.Write(CByte(If(isNull, 0, 1)))
                If Not isNull Then writer.Write(CBool(value))
            Case TypeCode.Decimal
                writer.Write(CByte(If(isNull, 0, 17)))
                If Not isNull Then
                    Dim number As SqlDecimal = SqlDecimal.ConvertToPrecScale(New SqlDecimal(CDec(value)), 38, 2)
                    writer.Write(CByte(If(number.IsPositive, 1, 0)))
                    For Each part As Integer In number.Data
                        writer.Write(part)
                    Next
                End If
            Case TypeCode.DateTime
                writer.Write(CByte(If(isNull, 0, 8)))
                If Not isNull Then
                    Dim time As New SqlDateTime(CDate(value))
                    writer.Write(time.DayTicks)
                    writer.Write(time.TimeTicks)
                End If
            Case Else
                If isNull Then
                    writer.Write(ULong.MaxValue)
                Else
                    Dim data As Byte() = Encoding.Unicode.GetBytes(Convert.ToString(value))
                    writer.Write(CULng(data.Length))
                    If data.Length > 0 Then
                        writer.Write(data.Length)
                        writer.Write(data)
                    End If
                    writer.Write(0)
                End If
        End Select
    End Sub

#End Region

#Region "Tokens"

    Private Shared Function UnicodeValue(ByVal text As String) As Byte()
        Return New Byte() {CByte(text.Length)}.Concat(Encoding.Unicode.GetBytes(text)).ToArray()
    End Function

    ''' <summary>
    ''' Text values are given with their character count, binary ones without their length.
    ''' </summary>
    Private Shared Sub WriteEnvChange(ByVal writer As BinaryWriter, ByVal type As Byte, ByVal newValue As Byte(), ByVal oldValue As Byte())
        Dim binary As Boolean = type >= 7
        writer.Write(CByte(&HE3))
        writer.Write(CUShort(1 + newValue.Length + oldValue.Length + If(binary, 2, 0)))
        writer.Write(type)
        If binary Then writer.Write(CByte(newValue.Length))
        writer.Write(newValue)
        If binary Then writer.Write(CByte(oldValue.Length))
        writer.Write(oldValue)
    End Sub

    Private Shared Sub WriteError(ByVal writer As BinaryWriter, ByVal number As Integer, ByVal text As String, ByVal procedure As String)
        Const server As String = "localhost"
        writer.Write(CByte(&HAA))
        writer.Write(CUShort(4 + 1 + 1 + 2 + text.Length * 2 + 1 + server.Length * 2 + 1 + procedure.Length * 2 + 4))
        writer.Write(number)
        writer.Write(CByte(1)) ' state
        writer.Write(CByte(16)) ' class
        writer.Write(CUShort(text.Length))
        writer.Write(Encoding.Unicode.GetBytes(text))
        WriteBVarChar(writer, server)
        WriteBVarChar(writer, procedure)
        writer.Write(1) ' line
    End Sub

    Private Shared Sub WriteDone(ByVal writer As BinaryWriter, ByVal token As Byte, ByVal status As Integer, ByVal command As Integer, ByVal count As Integer)
        writer.Write(token)
        writer.Write(CUShort(status))
        writer.Write(CUShort(command))
        writer.Write(CLng(count))
    End Sub

    Private Shared Sub WriteBVarChar(ByVal writer As BinaryWriter, ByVal text As String)
        writer.Write(UnicodeValue(text))
    End Sub

    Private Shared Function ReadBVarChar(ByVal reader As BinaryReader) As String
        Return Encoding.Unicode.GetString(reader.ReadBytes(reader.ReadByte() * 2))
    End Function

#End Region

End Class
