' Stand-in for the practice's x.isynet SQL Server, which can't be had here. It listens on 127.0.0.1 on
' the port given on its command line and speaks the part of TDS (MS-TDS) that SqlClient under Mono
' uses for WebServiceClient's calls: PRELOGIN without encryption, LOGIN7 with user name and password,
' SQL batches and RPC sp_executesql with NVARCHAR parameters. The SQL itself runs unchanged on
' MariaDB's isynet database through MySqlConnector, logged in with the same user name and password;
' integer columns come back as INTN, all others as NVARCHAR.
Imports System.Net
Imports System.Net.Sockets
Imports MySqlConnector

Module Program

    Private Const MariaDbServer = "Server=127.0.0.1;Port=3306;Database=isynet"

    ' Packet types (MS-TDS 2.2.3.1.1) and tokens (2.2.7).
    Private Const SqlBatch As Byte = 1, Rpc As Byte = 3, TabularResult As Byte = 4, Login7 As Byte = 16, PreLogin As Byte = 18
    Private Const ColMetadata As Byte = &H81, RowToken As Byte = &HD1, DoneToken As Byte = &HFD, DoneProc As Byte = &HFE,
                  DoneInProc As Byte = &HFF, ReturnStatus As Byte = &H79, ErrorToken As Byte = &HAA,
                  LoginAck As Byte = &HAD, EnvChange As Byte = &HE3
    Private Const IntN As Byte = &H26, NVarChar As Byte = &HE7
    ' Latin1_General_CI_AS, the collation the string columns and the session report.
    Private ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}

    Sub Main(args As String())
        Dim listener As New TcpListener(IPAddress.Loopback, Integer.Parse(args(0)))
        listener.Start()
        Console.WriteLine("x.isynet stand-in listening on 127.0.0.1:" & args(0))
        Do
            Dim client = listener.AcceptTcpClient()
            Dim session As New Threading.Thread(Sub() Serve(client)) With {.IsBackground = True}
            session.Start()
        Loop
    End Sub

    Private Sub Serve(client As TcpClient)
        Dim stream = client.GetStream()
        Dim mariaDb As MySqlConnection = Nothing
        Try
            Do
                Dim type As Byte
                Dim message = ReadMessage(stream, type)
                If message Is Nothing Then Exit Do
                Select Case type
                    Case PreLogin
                        Send(stream, PreLoginResponse())
                    Case Login7
                        mariaDb = LogIn(message, stream)
                        If mariaDb Is Nothing Then Exit Do
                    Case SqlBatch
                        Dim headersLength = BitConverter.ToInt32(message, 0)
                        Dim sql = Encoding.Unicode.GetString(message, headersLength, message.Length - headersLength)
                        Send(stream, Execute(mariaDb, sql, New List(Of MySqlParameter), False))
                    Case Rpc
                        Dim sql As String = Nothing
                        Dim parameters = ReadExecuteSql(message, sql)
                        Send(stream, Execute(mariaDb, sql, parameters, True))
                    Case Else
                        ' Any other packet type, such as an attention (cancel) request, ends the
                        ' session here, whereas SQL Server answers an attention with a DONE token
                        ' carrying the attention flag.
                        Throw New InvalidDataException("TDS packet type " & type & " is not supported.")
                End Select
            Loop
        Catch ex As Exception
            Console.WriteLine("Session ended: " & ex.Message)
        Finally
            mariaDb?.Dispose()
            client.Close()
        End Try
    End Sub

    ''' <summary>
    ''' One client message: the bodies of its packets up to the one marked end of message; Nothing once
    ''' the client has closed the connection.
    ''' </summary>
    Private Function ReadMessage(stream As Stream, ByRef type As Byte) As Byte()
        Dim body As New MemoryStream()
        Do
            Dim header = ReadBytes(stream, 8)
            If header Is Nothing Then Return Nothing
            type = header(0)
            Dim data = ReadBytes(stream, header(2) * 256 + header(3) - 8)
            If data Is Nothing Then Return Nothing
            body.Write(data, 0, data.Length)
            If (header(1) And 1) = 1 Then Return body.ToArray()
        Loop
    End Function

    Private Function ReadBytes(stream As Stream, count As Integer) As Byte()
        Dim buffer(count - 1) As Byte
        Dim read = 0
        While read < count
            Dim n = stream.Read(buffer, read, count - read)
            If n = 0 Then Return Nothing
            read += n
        End While
        Return buffer
    End Function

    ''' <summary>
    ''' Sends a tabular result in packets of at most 4096 bytes.
    ''' </summary>
    Private Sub Send(stream As Stream, data As Byte())
        Dim offset = 0
        Dim packetId As Byte = 1
        Do
            ' Packets are always cut at 4096 bytes, whatever packet size LOGIN7 asked for, and no
            ' packet-size ENVCHANGE is sent at login. SQL Server confirms the agreed size and
            ' splits its replies by that size.
            Dim count = Math.Min(4088, data.Length - offset)
            Dim last = offset + count = data.Length
            Dim packet(count + 7) As Byte
            packet(0) = TabularResult
            packet(1) = If(last, CByte(1), CByte(0))
            packet(2) = CByte((count + 8) >> 8)
            packet(3) = CByte((count + 8) And 255)
            packet(6) = packetId
            Array.Copy(data, offset, packet, 8, count)
            stream.Write(packet, 0, packet.Length)
            offset += count
            packetId = CByte((packetId + 1) And 255)
            If last Then Exit Do
        Loop
    End Sub

    ''' <summary>
    ''' Options VERSION, ENCRYPTION (not supported, so no TLS follows), INSTOPT (instance accepted) and
    ''' MARS (off), each pointing at its data behind the terminator.
    ''' </summary>
    Private Function PreLoginResponse() As Byte()
        Dim data As Byte()() = {New Byte() {15, 0, 7, 208, 0, 0}, New Byte() {2}, New Byte() {0}, New Byte() {0}}
        Dim table As New MemoryStream()
        Dim values As New MemoryStream()
        Dim offset = data.Length * 5 + 1
        For i = 0 To data.Length - 1
            table.Write({CByte(i), CByte(offset >> 8), CByte(offset And 255), 0, CByte(data(i).Length)}, 0, 5)
            values.Write(data(i), 0, data(i).Length)
            offset += data(i).Length
        Next
        table.WriteByte(&HFF)
        values.WriteTo(table)
        Return table.ToArray()
    End Function

    ''' <summary>
    ''' Opens MariaDB with the LOGIN7 user name and password. Answers LOGINACK or, when MariaDB refuses,
    ''' the login-failed error, after which the session ends.
    ''' </summary>
    Private Function LogIn(packet As Byte(), stream As Stream) As MySqlConnection
        Dim user = Encoding.Unicode.GetString(packet, BitConverter.ToUInt16(packet, 40), BitConverter.ToUInt16(packet, 42) * 2)
        ' The password travels with each byte's nibbles swapped and then XORed with A5 (MS-TDS 2.2.6.4).
        Dim scrambled = packet.Skip(BitConverter.ToUInt16(packet, 44)).Take(BitConverter.ToUInt16(packet, 46) * 2)
        Dim password = Encoding.Unicode.GetString(scrambled.Select(Function(b) CByte((((b Xor &HA5) << 4) Or ((b Xor &HA5) >> 4)) And 255)).ToArray())
        ' The database named in LOGIN7 is not read, so every session works on isynet. SQL Server
        ' would open the database that was requested.
        Dim connection As New MySqlConnection(MariaDbServer & ";User ID=" & user & ";Password=" & password)
        Dim reply As New TokenWriter()
        Try
            connection.Open()
        Catch ex As MySqlException
            connection.Dispose()
            reply.ErrorMessage(18456, 14, "Login failed for user '" & user & "'. " & ex.Message)
            reply.Done(DoneToken, 2, 0, 0)
            Send(stream, reply.ToArray())
            Return Nothing
        End Try
        reply.Token(EnvChange, Sub(w) w.EnvChangeText(1, "isynet"))
        reply.Token(EnvChange, Sub(w)
                                   w.Byte(7) : w.Byte(5) : w.Bytes(Collation) : w.Byte(0)
                               End Sub)
        reply.Token(LoginAck, Sub(w)
                                  w.Byte(1) : w.Bytes({&H74, 0, 0, 4}) : w.BVarChar("x.isynet stand-in") : w.Bytes({1, 0, 0, 0})
                              End Sub)
        reply.Done(DoneToken, 0, 0, 0)
        Send(stream, reply.ToArray())
        Return connection
    End Function

    ''' <summary>
    ''' Reads an RPC call of sp_executesql: its statement, the parameter declaration, then the values.
    ''' </summary>
    Private Function ReadExecuteSql(message As Byte(), ByRef sql As String) As List(Of MySqlParameter)
        Dim reader As New BinaryReader(New MemoryStream(message), Encoding.Unicode)
        reader.ReadBytes(reader.ReadInt32() - 4)
        If reader.ReadUInt16() <> &HFFFF OrElse reader.ReadUInt16() <> 10 Then
            Throw New InvalidDataException("Only RPC sp_executesql is supported.")
        End If
        ' The RPC option flags are read and dropped, so a request such as no-metadata has no
        ' effect here, unlike on SQL Server.
        reader.ReadUInt16()
        Dim parameters As New List(Of MySqlParameter)
        While reader.BaseStream.Position < message.Length
            Dim name = New String(reader.ReadChars(reader.ReadByte()))
            ' The parameter status flags are ignored, so an output parameter is passed as a plain
            ' input and no RETURNVALUE token comes back, as SQL Server would send.
            reader.ReadByte()
            parameters.Add(New MySqlParameter(name, ReadValue(reader)))
        End While
        sql = CStr(parameters(0).Value)
        Return parameters.Skip(2).ToList()
    End Function

    Private Function ReadValue(reader As BinaryReader) As Object
        Dim type = reader.ReadByte()
        If type = IntN Then
            reader.ReadByte()
            Select Case reader.ReadByte()
                Case 0 : Return DBNull.Value
                Case 1 : Return reader.ReadByte()
                Case 2 : Return reader.ReadInt16()
                Case 4 : Return reader.ReadInt32()
                Case Else : Return reader.ReadInt64()
            End Select
        ElseIf type = NVarChar Then
            Dim maxLength = reader.ReadUInt16()
            reader.ReadBytes(5)
            If maxLength <> &HFFFF Then
                Dim length = reader.ReadUInt16()
                Return If(length = &HFFFF, DBNull.Value, CObj(Encoding.Unicode.GetString(reader.ReadBytes(length))))
            End If
            ' NVARCHAR(MAX) comes in chunks ending with a chunk of length 0.
            If reader.ReadUInt64() = UInt64.MaxValue Then Return DBNull.Value
            Dim text As New MemoryStream()
            Dim chunk = reader.ReadInt32()
            While chunk > 0
                text.Write(reader.ReadBytes(chunk), 0, chunk)
                chunk = reader.ReadInt32()
            End While
            Return Encoding.Unicode.GetString(text.ToArray())
        End If
        Throw New InvalidDataException("Parameter type " & type & " is not supported.")
    End Function

    ''' <summary>
    ''' Runs the SQL on MariaDB and answers its rows, or MariaDB's error as an ERROR token.
    ''' </summary>
    Private Function Execute(mariaDb As MySqlConnection, sql As String, parameters As List(Of MySqlParameter), isRpc As Boolean) As Byte()
        Dim reply As New TokenWriter()
        Dim status As UShort = &H10
        Dim rows As Long = 0
        Try
            Using command As New MySqlCommand(sql, mariaDb)
                command.Parameters.AddRange(parameters.ToArray())
                ' Only the first result set is sent, because NextResult is never called. SQL
                ' Server would also return the result sets of any later statements in the batch.
                Using result = command.ExecuteReader()
                    Dim isInteger = Enumerable.Range(0, result.FieldCount).Select(Function(i) {GetType(Integer), GetType(Long), GetType(Short), GetType(SByte), GetType(Byte), GetType(UInteger), GetType(UShort)}.Contains(result.GetFieldType(i))).ToArray()
                    reply.Token(ColMetadata, Sub(w)
                                                 w.UShort(CUShort(result.FieldCount))
                                                 For i = 0 To result.FieldCount - 1
                                                     w.Bytes({0, 0, 0, 0, 1, 0})
                                                     If isInteger(i) Then
                                                         w.Byte(IntN) : w.Byte(8)
                                                     Else
                                                         w.Byte(NVarChar) : w.UShort(8000) : w.Bytes(Collation)
                                                     End If
                                                     w.BVarChar(result.GetName(i))
                                                 Next
                                             End Sub)
                    While result.Read()
                        rows += 1
                        reply.Token(RowToken, Sub(w)
                                                  For i = 0 To result.FieldCount - 1
                                                      If result.IsDBNull(i) Then
                                                          If isInteger(i) Then w.Byte(0) Else w.UShort(&HFFFF)
                                                      ElseIf isInteger(i) Then
                                                          w.Byte(8) : w.Bytes(BitConverter.GetBytes(Convert.ToInt64(result.GetValue(i))))
                                                      Else
                                                          Dim text = Encoding.Unicode.GetBytes(Convert.ToString(result.GetValue(i)))
                                                          w.UShort(CUShort(text.Length)) : w.Bytes(text)
                                                      End If
                                                  Next
                                              End Sub)
                    End While
                End Using
            End Using
        Catch ex As MySqlException
            ' The number is MariaDB's own error code, not the number SQL Server gives for the same
            ' failure.
            reply.ErrorMessage(ex.Number, 16, ex.Message)
            status = 2
        End Try
        If isRpc Then
            reply.Done(DoneInProc, status, &HC1, rows)
            reply.Token(ReturnStatus, Sub(w) w.Bytes({0, 0, 0, 0}))
            reply.Done(DoneProc, 0, &HE0, 0)
        Else
            reply.Done(DoneToken, status, &HC1, rows)
        End If
        Return reply.ToArray()
    End Function

    ''' <summary>
    ''' Builds a token stream in TDS's little-endian layout.
    ''' </summary>
    Private Class TokenWriter
        Private ReadOnly data As New MemoryStream()

        Public Sub [Byte](value As Byte)
            data.WriteByte(value)
        End Sub

        Public Sub Bytes(values As Byte())
            data.Write(values, 0, values.Length)
        End Sub

        Public Sub [UShort](value As UShort)
            Bytes(BitConverter.GetBytes(value))
        End Sub

        Public Sub BVarChar(text As String)
            [Byte](CByte(text.Length)) : Bytes(Encoding.Unicode.GetBytes(text))
        End Sub

        Public Sub EnvChangeText(type As Byte, value As String)
            [Byte](type) : BVarChar(value) : [Byte](0)
        End Sub

        ''' <summary>
        ''' A token whose USHORT length precedes its contents, or, for COLMETADATA, ROW and
        ''' RETURNSTATUS, which carry no length, the contents alone.
        ''' </summary>
        Public Sub Token(type As Byte, contents As Action(Of TokenWriter))
            Dim body As New TokenWriter()
            contents(body)
            [Byte](type)
            If type = EnvChange OrElse type = LoginAck OrElse type = ErrorToken Then [UShort](CUShort(body.data.Length))
            body.data.WriteTo(data)
        End Sub

        Public Sub ErrorMessage(number As Integer, severity As Byte, text As String)
            Token(ErrorToken, Sub(w)
                                  w.Bytes(BitConverter.GetBytes(number)) : w.Byte(1) : w.Byte(severity)
                                  w.UShort(CUShort(text.Length)) : w.Bytes(Encoding.Unicode.GetBytes(text))
                                  ' The state (1), the server name and the line number (1) are
                                  ' fixed here. SQL Server reports the real state and the line of
                                  ' the batch where the error arose.
                                  w.BVarChar("ISYNET") : w.BVarChar("") : w.Bytes({1, 0, 0, 0})
                              End Sub)
        End Sub

        Public Sub Done(type As Byte, status As UShort, command As UShort, rows As Long)
            [Byte](type) : [UShort](status) : [UShort](command) : Bytes(BitConverter.GetBytes(rows))
        End Sub

        Public Function ToArray() As Byte()
            Return data.ToArray()
        End Function
    End Class

End Module
