' Stand-in for SQL Server (not the real server): the outgoing side of a TDS connection. Tokens are
' written into a buffer that leaves as packets of the negotiated size (type 4, tabular result).
Imports System.IO

Friend Class TdsOut
    Private ReadOnly net As Stream
    Private ReadOnly buf As New MemoryStream()
    Public ReadOnly W As BinaryWriter
    Public PacketSize As Integer = 4096
    Private packetId As Byte = 1

    Public Sub New(ByVal net As Stream)
        Me.net = net
        W = New BinaryWriter(buf, Encoding.Unicode)
    End Sub

    ''' <summary>Sends whole packets from the buffer; with last = True also the rest, marked end of message.</summary>
    Public Sub Flush(ByVal last As Boolean)
        W.Flush()
        Dim data = buf.GetBuffer()
        Dim total = CInt(buf.Length), pos = 0, room = PacketSize - 8
        While total - pos > room OrElse (last AndAlso (pos < total OrElse total = 0))
            Dim n = Math.Min(room, total - pos)
            Dim eom = last AndAlso pos + n = total
            Dim hdr As Byte() = {4, CByte(If(eom, 1, 0)), CByte((n + 8) >> 8), CByte((n + 8) And &HFF), 0, 0, packetId, 0}
            packetId = CByte((packetId + 1) And &HFF)
            net.Write(hdr, 0, 8) : net.Write(data, pos, n)
            pos += n
            If eom Then Exit While
        End While
        Dim rest = total - pos
        Buffer.BlockCopy(data, pos, data, 0, rest)
        buf.SetLength(rest) : buf.Position = rest
        If last Then net.Flush()
    End Sub

    Public Sub Spill()
        If buf.Length >= PacketSize Then Flush(False)
    End Sub

    ''' <summary>US_VARCHAR: character count (USHORT) and UCS-2 text.</summary>
    Public Shared Sub WriteUS(ByVal w As BinaryWriter, ByVal s As String)
        s = If(s, "")
        w.Write(CUShort(s.Length)) : w.Write(Encoding.Unicode.GetBytes(s))
    End Sub
    ''' <summary>B_VARCHAR: character count (BYTE) and UCS-2 text.</summary>
    Public Shared Sub WriteB(ByVal w As BinaryWriter, ByVal s As String)
        s = If(s, "")
        If s.Length > 255 Then s = s.Substring(0, 255)
        w.Write(CByte(s.Length)) : w.Write(Encoding.Unicode.GetBytes(s))
    End Sub

    ''' <summary>A token with a USHORT length: the body is built by fill.</summary>
    Public Sub Token(ByVal type As Byte, ByVal fill As Action(Of BinaryWriter))
        Dim ms As New MemoryStream()
        Dim bw As New BinaryWriter(ms, Encoding.Unicode)
        fill(bw) : bw.Flush()
        W.Write(type) : W.Write(CUShort(ms.Length)) : W.Write(ms.ToArray())
    End Sub

    Public Sub EnvChange(ByVal type As Byte, ByVal newValue As String, ByVal oldValue As String)
        Token(&HE3, Sub(b)
                        b.Write(type) : WriteB(b, newValue) : WriteB(b, oldValue)
                    End Sub)
    End Sub
    Public Sub EnvChangeBytes(ByVal type As Byte, ByVal newValue As Byte(), ByVal oldValue As Byte())
        Token(&HE3, Sub(b)
                        b.Write(type)
                        b.Write(CByte(newValue.Length)) : b.Write(newValue)
                        b.Write(CByte(oldValue.Length)) : b.Write(oldValue)
                    End Sub)
    End Sub

    ''' <summary>ERROR (0xAA) or INFO (0xAB).</summary>
    Public Sub Message(ByVal tok As Byte, ByVal number As Integer, ByVal state As Byte, ByVal severity As Byte, ByVal text As String, Optional ByVal proc As String = "", Optional ByVal line As Integer = 1)
        Token(tok, Sub(b)
                         b.Write(number) : b.Write(state) : b.Write(severity)
                         WriteUS(b, text) : WriteB(b, "SQLSTANDIN") : WriteB(b, proc) : b.Write(line)
                     End Sub)
    End Sub

    ''' <summary>DONE (0xFD), DONEPROC (0xFE) or DONEINPROC (0xFF).</summary>
    Public Sub Done(ByVal token As Byte, ByVal status As Integer, ByVal curCmd As Integer, ByVal count As Long)
        W.Write(token) : W.Write(CUShort(status)) : W.Write(CUShort(curCmd)) : W.Write(count)
    End Sub
End Class
