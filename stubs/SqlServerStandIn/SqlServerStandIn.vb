' Stand-in for SQL Server, which this machine cannot have. It listens on 127.0.0.1 at the port
' given on its command line, speaks as much TDS as SqlClient needs to log in and run batches,
' writes each SQL batch it receives to standard output, answers a SELECT with an empty result
' set of one NVARCHAR column and any other batch with DONE. It keeps no data.
' Start: mono SqlServerStandIn.exe PORT
Imports System.Net
Imports System.Net.Sockets
Imports System.Text

Module SqlServerStandIn

    Private Const PreLoginPacket As Byte = &H12
    Private Const Login7Packet As Byte = &H10
    Private Const SqlBatchPacket As Byte = &H1
    Private Const ResponsePacket As Byte = &H4
    Private Const EndOfMessage As Byte = &H1

    Sub Main(ByVal arguments() As String)
        Dim listener As New TcpListener(IPAddress.Loopback, CInt(arguments(0)))
        listener.Start()
        Console.WriteLine("Listening on 127.0.0.1," & arguments(0))
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            Dim session As New Threading.Thread(Sub() Serve(client))
            session.IsBackground = True
            session.Start()
        Loop
    End Sub

    Private Sub Serve(ByVal client As TcpClient)
        Using client
            Dim stream As NetworkStream = client.GetStream()
            Try
                Do
                    Dim packetType As Byte
                    Dim message() As Byte = ReadMessage(stream, packetType)
                    Select Case packetType
                        Case PreLoginPacket
                            Send(stream, PreLoginResponse())
                        Case Login7Packet
                            Send(stream, LoginAck().Concat(Done(0, 0)))
                        Case SqlBatchPacket
                            ' The text follows the ALL_HEADERS block, whose first DWORD is its length.
                            Dim headersLength As Integer = BitConverter.ToInt32(message, 0)
                            Dim batch As String = Encoding.Unicode.GetString(message, headersLength, message.Length - headersLength)
                            SyncLock Console.Out
                                Console.WriteLine(batch)
                            End SyncLock
                            If batch.TrimStart().StartsWith("SELECT", StringComparison.OrdinalIgnoreCase) Then
                                Send(stream, ColumnMetadata().Concat(Done(&H10, &HC1)))
                            Else
                                Send(stream, Done(0, 0))
                            End If
                        Case Else
                            Send(stream, Done(0, 0))
                    End Select
                Loop
            Catch ex As IOException
                ' The client closed the connection.
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Joins the payloads of a message's packets, up to the one flagged end-of-message.
    ''' </summary>
    Private Function ReadMessage(ByVal stream As Stream, ByRef packetType As Byte) As Byte()
        Dim message As New List(Of Byte)
        Dim header() As Byte
        Do
            header = ReadExactly(stream, 8)
            packetType = header(0)
            message.AddRange(ReadExactly(stream, (header(2) * 256 + header(3)) - 8))
        Loop Until (header(1) And EndOfMessage) <> 0
        Return message.ToArray()
    End Function

    Private Function ReadExactly(ByVal stream As Stream, ByVal count As Integer) As Byte()
        Dim buffer(count - 1) As Byte
        Dim offset As Integer = 0
        While offset < count
            Dim read As Integer = stream.Read(buffer, offset, count - offset)
            If read = 0 Then
                Throw New EndOfStreamException()
            End If
            offset += read
        End While
        Return buffer
    End Function

    Private Sub Send(ByVal stream As Stream, ByVal payload As IEnumerable(Of Byte))
        Dim length As Integer = payload.Count() + 8
        Dim header() As Byte = {ResponsePacket, EndOfMessage, CByte(length \ 256), CByte(length Mod 256), 0, 0, 1, 0}
        Dim packet() As Byte = header.Concat(payload).ToArray()
        stream.Write(packet, 0, packet.Length)
    End Sub

    ''' <summary>
    ''' VERSION, ENCRYPTION (not supported), INSTOPT (instance matches) and MARS (off).
    ''' </summary>
    Private Function PreLoginResponse() As Byte()
        Dim options()() As Byte = {New Byte() {11, 0, 0, 0, 0, 0}, New Byte() {2}, New Byte() {0}, New Byte() {0}}
        Dim optionTokens() As Byte = {0, 1, 2, 4}
        Dim table As New List(Of Byte)
        Dim offset As Integer = options.Length * 5 + 1
        For i As Integer = 0 To options.Length - 1
            table.AddRange({optionTokens(i), 0, CByte(offset), 0, CByte(options(i).Length)})
            offset += options(i).Length
        Next
        table.Add(&HFF)
        Return table.Concat(options.SelectMany(Function(o) o)).ToArray()
    End Function

    ''' <summary>
    ''' LOGINACK for TDS 7.4 (SQL Server 2012).
    ''' </summary>
    Private Function LoginAck() As Byte()
        Dim name() As Byte = Encoding.Unicode.GetBytes("SqlServerStandIn")
        Dim body As New List(Of Byte) From {1, &H74, 0, 0, 4, CByte(name.Length \ 2)}
        body.AddRange(name)
        body.AddRange({11, 0, 0, 0})
        Return New Byte() {&HAD}.Concat(BitConverter.GetBytes(CUShort(body.Count))).Concat(body).ToArray()
    End Function

    ''' <summary>
    ''' One nullable, unnamed NVARCHAR(4000) column.
    ''' </summary>
    Private Function ColumnMetadata() As Byte()
        Return {&H81, 1, 0, 0, 0, 0, 0, 1, 0, &HE7, &H40, &H1F, 9, 4, &HD0, 0, &H34, 0}
    End Function

    Private Function Done(ByVal status As UShort, ByVal command As UShort) As Byte()
        Return New Byte() {&HFD}.Concat(BitConverter.GetBytes(status)).Concat(BitConverter.GetBytes(command)).Concat(New Byte(7) {}).ToArray()
    End Function

End Module
