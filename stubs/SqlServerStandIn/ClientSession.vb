' SqlServerStandIn: a stand-in for Microsoft SQL Server that speaks just the TDS that Mono's
' SqlClient uses and runs each statement on SQLite. This file: one client connection
' (pre-login, login, SQL batches and sp_executesql RPCs).

''' <summary>A statement failure sent back as a SQL Server error with this number and class 16.</summary>
Public Class StandInError
    Inherits Exception
    Public ReadOnly Number As Integer

    Sub New(number As Integer, message As String)
        MyBase.New(message)
        Me.Number = number
    End Sub
End Class

''' <summary>Serves one client connection on its own thread.</summary>
Public Class ClientSession
    ' PRELOGIN answer: VERSION, ENCRYPTION 2 (not supported), INSTOPT, THREADID (empty), MARS off.
    ' Each option: token, offset and length big-endian from the payload start.
    Private Shared ReadOnly PreLoginAnswer As Byte() = {
        0, 0, 26, 0, 6, 1, 0, 32, 0, 1, 2, 0, 33, 0, 1, 3, 0, 34, 0, 0, 4, 0, 34, 0, 1, &HFF,
        15, 0, 7, &HD0, 0, 0, 2, 0, 0}

    Private ReadOnly client As TcpClient
    Private ReadOnly user As String, password As String
    Private ReadOnly database As SqliteBackend

    Sub New(client As TcpClient, user As String, password As String, database As SqliteBackend)
        Me.client = client
        Me.user = user
        Me.password = password
        Me.database = database
    End Sub

    Sub Run()
        client.NoDelay = True ' replies go out at once, not after the client's delayed ACK
        Dim stream = client.GetStream()
        Try
            Do
                Dim request = ReadMessage(stream)
                If request Is Nothing Then Exit Do
                Dim reply As New TokenWriter
                Dim loggedIn = True
                Try
                    Select Case request.Type
                        Case &H12 : reply.Raw(PreLoginAnswer)
                        Case &H10 : loggedIn = Login(request.Payload, reply)
                        Case &H1 : SqlBatch(request.Payload, reply)
                        Case &H3 : RemoteCall(request.Payload, reply)
                        Case Else : Throw New StandInError(50000, "Unsupported TDS packet type " & request.Type)
                    End Select
                Catch ex As Exception
                    Dim number = If(TypeOf ex Is StandInError, CType(ex, StandInError).Number, 50000)
                    Console.Error.WriteLine("error " & number & ": " & ex.Message)
                    reply.Clear()
                    reply.ErrorToken(number, 16, Left(ex.Message, 2000))
                    reply.Done(If(request.Type = &H3, &HFE, &HFD), 2, 0, 0)
                End Try
                SendReply(stream, reply.ToArray())
                If Not loggedIn Then Exit Do
            Loop
        Catch ex As IOException
            ' The client went away.
        Catch ex As Exception
            Console.Error.WriteLine("connection failed: " & ex.ToString())
        Finally
            client.Close()
        End Try
    End Sub

    ' LOGIN7: the user, password and database come as offset/length pairs (in characters).
    Private Function Login(p As Byte(), reply As TokenWriter) As Boolean
        Dim loginUser = Encoding.Unicode.GetString(LoginField(p, 40))
        Dim passwordBytes = LoginField(p, 44)
        For i = 0 To passwordBytes.Length - 1
            Dim b = passwordBytes(i) Xor &HA5
            passwordBytes(i) = CByte(((b << 4) Or (b >> 4)) And &HFF)
        Next
        Dim integratedSecurity = (p(25) And &H80) <> 0
        If integratedSecurity OrElse loginUser <> user OrElse Encoding.Unicode.GetString(passwordBytes) <> password Then
            Console.Error.WriteLine("login refused for user '" & loginUser & "'")
            reply.ErrorToken(18456, 14, "Login failed for user '" & loginUser & "'.")
            reply.Done(&HFD, 2, 0, 0)
            Return False
        End If
        Dim databaseName = Encoding.Unicode.GetString(LoginField(p, 68))
        reply.EnvChangeText(1, If(databaseName = "", "master", databaseName), "master")
        reply.EnvChange(7, TokenWriter.Collation, {})
        reply.LoginAck("SqlServerStandIn")
        reply.EnvChangeText(4, CStr(PacketSize), CStr(PacketSize))
        reply.Done(&HFD, 0, 0, 0)
        Return True
    End Function

    Private Shared Function LoginField(p As Byte(), at As Integer) As Byte()
        Dim offset = BitConverter.ToUInt16(p, at), length = BitConverter.ToUInt16(p, at + 2) * 2
        Dim field(length - 1) As Byte
        Array.Copy(p, offset, field, 0, length)
        Return field
    End Function

    ' SQL batch: the statement text follows ALL_HEADERS.
    Private Sub SqlBatch(p As Byte(), reply As TokenWriter)
        Dim r = RequestReader(p)
        Dim sql = ReadText(r, (p.Length - r.BaseStream.Position) \ 2)
        database.Execute(sql, New List(Of KeyValuePair(Of String, Object)), reply, False)
    End Sub

    ' RPC: only sp_executesql (ProcID 10): statement, declaration list, then the parameters.
    Private Sub RemoteCall(p As Byte(), reply As TokenWriter)
        Dim r = RequestReader(p)
        Dim nameLength = r.ReadUInt16()
        Dim procedure = If(nameLength = &HFFFF, CStr(r.ReadUInt16()), ReadText(r, nameLength))
        If procedure <> "10" AndAlso Not procedure.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase) Then
            Throw New StandInError(2812, "Could not find stored procedure '" & procedure & "'.")
        End If
        r.ReadUInt16() ' option flags
        Dim values As New List(Of KeyValuePair(Of String, Object))
        While r.BaseStream.Position < p.Length
            Dim name = ReadText(r, r.ReadByte())
            r.ReadByte() ' status
            values.Add(New KeyValuePair(Of String, Object)(name, ReadValue(r)))
        End While
        database.Execute(CStr(values(0).Value), values.Skip(2).ToList(), reply, True)
    End Sub

    ' One parameter's TYPE_INFO and value; Nothing for NULL.
    Private Shared Function ReadValue(r As BinaryReader) As Object
        Dim type = r.ReadByte()
        Select Case type
            Case &HE7 ' NVARCHAR
                r.ReadUInt16() ' max length
                r.ReadBytes(5) ' collation
                Dim length = r.ReadUInt16()
                Return If(length = &HFFFF, Nothing, ReadText(r, length \ 2))
            Case &H26, &H68, &H6F, &H6A, &H6C ' INTN, BITN, DATETIMEN, DECIMALN, NUMERICN
                r.ReadByte() ' max length
                Dim scale = 0
                If type = &H6A OrElse type = &H6C Then
                    r.ReadByte() ' precision
                    scale = r.ReadByte()
                End If
                Dim length = r.ReadByte()
                If length = 0 Then Return Nothing
                Dim b = r.ReadBytes(length)
                Select Case type
                    Case &H26
                        Dim wide(7) As Byte
                        Array.Copy(b, wide, length)
                        Dim value = BitConverter.ToInt64(wide, 0)
                        Return If(length = 1, value, value << (64 - length * 8) >> (64 - length * 8))
                    Case &H68 : Return b(0) <> 0
                    Case &H6F
                        Dim ms = Math.Round(BitConverter.ToUInt32(b, 4) * 10.0 / 3.0)
                        Return New Date(1900, 1, 1).AddDays(BitConverter.ToInt32(b, 0)).AddMilliseconds(ms)
                    Case Else
                        Dim magnitude(15) As Byte
                        Array.Copy(b, 1, magnitude, 0, length - 1)
                        Return New Decimal(BitConverter.ToInt32(magnitude, 0), BitConverter.ToInt32(magnitude, 4),
                                           BitConverter.ToInt32(magnitude, 8), b(0) = 0, CByte(scale))
                End Select
        End Select
        Throw New StandInError(50000, "Unsupported parameter type 0x" & type.ToString("X2"))
    End Function
End Class
