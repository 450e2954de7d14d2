' SqlServerStandIn: a stand-in for Microsoft SQL Server that speaks just the TDS that Mono's
' SqlClient uses and runs each statement on SQLite. This file: TDS packets, reading request
' payloads and writing reply tokens.

''' <summary>One request: the packet type, the first packet's status and the joined payload.</summary>
Public Class TdsMessage
    Public Type As Byte
    Public Status As Byte
    Public Payload As Byte()
End Class

Public Module TdsPackets
    Public Const PacketSize As Integer = 4096

    ' Reads packets until one has the end-of-message bit; Nothing when the client has gone.
    Public Function ReadMessage(s As Stream) As TdsMessage
        Dim message As New TdsMessage, body As New MemoryStream, header(7) As Byte, first = True
        Do
            If Not ReadFully(s, header) Then Return Nothing
            If first Then
                message.Type = header(0)
                message.Status = header(1)
                first = False
            End If
            Dim data(header(2) * 256 + header(3) - 8 - 1) As Byte
            If Not ReadFully(s, data) Then Return Nothing
            body.Write(data, 0, data.Length)
        Loop While (header(1) And 1) = 0
        message.Payload = body.ToArray()
        Return message
    End Function

    Private Function ReadFully(s As Stream, buffer As Byte()) As Boolean
        Dim done = 0
        While done < buffer.Length
            Dim n = s.Read(buffer, done, buffer.Length - done)
            If n <= 0 Then Return False
            done += n
        End While
        Return True
    End Function

    ' Sends a reply (packet type 4) in packets of the negotiated size.
    Public Sub SendReply(s As Stream, payload As Byte())
        Dim offset = 0, id = 1
        Do
            Dim n = Math.Min(PacketSize - 8, payload.Length - offset)
            Dim last = offset + n >= payload.Length
            Dim packet As Byte() = {4, If(last, 1, 0), (n + 8) >> 8, (n + 8) And &HFF, 0, 0, id And &HFF, 0}
            Array.Resize(packet, n + 8)
            Array.Copy(payload, offset, packet, 8, n)
            s.Write(packet, 0, packet.Length)
            offset += n
            id += 1
            If last Then Exit Do
        Loop
        s.Flush()
    End Sub

    ' A little-endian reader over a request payload, past its ALL_HEADERS (first int32: total length).
    Public Function RequestReader(payload As Byte()) As BinaryReader
        Dim r As New BinaryReader(New MemoryStream(payload))
        r.BaseStream.Position = r.ReadInt32()
        Return r
    End Function

    Public Function ReadText(r As BinaryReader, chars As Integer) As String
        Return Encoding.Unicode.GetString(r.ReadBytes(chars * 2))
    End Function
End Module

''' <summary>Builds a reply out of TDS tokens.</summary>
Public Class TokenWriter
    Public Shared ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}
    Private ReadOnly buffer As New MemoryStream

    Sub Raw(bytes As Byte())
        buffer.Write(bytes, 0, bytes.Length)
    End Sub

    Sub U8(value As Integer)
        buffer.WriteByte(CByte(value And &HFF))
    End Sub

    Sub U16(value As Integer)
        Raw(BitConverter.GetBytes(CUShort(value And &HFFFF)))
    End Sub

    Sub I32(value As Integer)
        Raw(BitConverter.GetBytes(value))
    End Sub

    Sub I64(value As Long)
        Raw(BitConverter.GetBytes(value))
    End Sub

    Sub BVarChar(text As String)
        U8(text.Length)
        Raw(Encoding.Unicode.GetBytes(text))
    End Sub

    Function ToArray() As Byte()
        Return buffer.ToArray()
    End Function

    Sub Clear()
        buffer.SetLength(0)
    End Sub

    ' DONE 0xFD, DONEPROC 0xFE or DONEINPROC 0xFF.
    Sub Done(token As Integer, status As Integer, curCmd As Integer, rowCount As Long)
        U8(token) : U16(status) : U16(curCmd) : I64(rowCount)
    End Sub

    ' ENVCHANGE with B_VARBYTE values (charSize 1) or B_VARCHAR values (charSize 2).
    Sub EnvChange(type As Integer, newValue As Byte(), oldValue As Byte(), Optional charSize As Integer = 1)
        U8(&HE3) : U16(3 + newValue.Length + oldValue.Length) : U8(type)
        U8(newValue.Length \ charSize) : Raw(newValue)
        U8(oldValue.Length \ charSize) : Raw(oldValue)
    End Sub

    Sub EnvChangeText(type As Integer, newValue As String, oldValue As String)
        EnvChange(type, Encoding.Unicode.GetBytes(newValue), Encoding.Unicode.GetBytes(oldValue), 2)
    End Sub

    Sub LoginAck(program As String)
        U8(&HAD) : U16(1 + 4 + 1 + program.Length * 2 + 4) : U8(1)
        Raw({&H74, 0, 0, 4}) : BVarChar(program) : Raw({15, 0, 7, &HD0})
    End Sub

    Sub ErrorToken(number As Integer, severity As Integer, message As String)
        Const Server As String = "SqlServerStandIn"
        U8(&HAA) : U16(4 + 1 + 1 + 2 + message.Length * 2 + 1 + Server.Length * 2 + 1 + 4)
        I32(number) : U8(1) : U8(severity)
        U16(message.Length) : Raw(Encoding.Unicode.GetBytes(message))
        BVarChar(Server) : BVarChar("") : I32(1)
    End Sub

    Sub ReturnStatus(value As Integer)
        U8(&H79) : I32(value)
    End Sub
End Class
