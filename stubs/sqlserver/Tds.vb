' Stand-in for SQL Server, for this project's tests and runs: the TDS 7.4 wire format
' (MS-TDS) it speaks to System.Data.SqlClient: packets, response tokens, RPC parameters.

''' <summary>Reads and writes TDS packets on one connection.</summary>
Class TdsChannel
    Private ReadOnly net As NetworkStream
    Private packetId As Byte
    ''' <summary>
    ''' Every packet this stub sends is cut at a fixed 4096 bytes, whatever packet size the client
    ''' asked for at login, where SQL Server uses the size agreed at login.
    ''' </summary>
    Const PacketSize As Integer = 4096

    Sub New(stream As NetworkStream)
        net = stream
    End Sub

    ''' <summary>Reads one message (packets up to the end-of-message flag); Nothing when the peer closed.</summary>
    Function ReadMessage(ByRef type As Byte) As Byte()
        Dim body As New MemoryStream
        Dim header(7) As Byte
        Do
            If Not Fill(header) Then Return Nothing
            type = header(0)
            Dim data(header(2) * 256 + header(3) - 9) As Byte
            If Not Fill(data) Then Return Nothing
            body.Write(data, 0, data.Length)
            If (header(1) And 1) = 1 Then Return body.ToArray()
        Loop
    End Function

    Private Function Fill(buf As Byte()) As Boolean
        Dim got = 0
        While got < buf.Length
            Dim n = net.Read(buf, got, buf.Length - got)
            If n <= 0 Then Return False
            got += n
        End While
        Return True
    End Function

    ''' <summary>Sends a message as tabular-result packets (type 4) of at most PacketSize bytes.</summary>
    Sub Send(payload As Byte())
        Dim pos = 0
        Do
            Dim n = Math.Min(PacketSize - 8, payload.Length - pos)
            Dim last = pos + n >= payload.Length
            packetId = CByte((packetId + 1) Mod 256)
            ' Bytes 4 and 5 are the SPID. This stub reports session 51 on every connection, where
            ' SQL Server gives each session its own number.
            Dim packet As Byte() = {4, CByte(If(last, 1, 0)), CByte((n + 8) \ 256), CByte((n + 8) Mod 256), 0, 51, packetId, 0}
            ReDim Preserve packet(n + 7)
            Array.Copy(payload, pos, packet, 8, n)
            net.Write(packet, 0, packet.Length)
            pos += n
        Loop Until pos >= payload.Length
    End Sub
End Class

''' <summary>Builds a response: the TDS tokens, little-endian.</summary>
Class TdsWriter
    Inherits BinaryWriter
    ' SQL_Latin1_General_CP1_CI_AS
    Public Shared ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}

    Sub New()
        MyBase.New(New MemoryStream(), Encoding.Unicode)
    End Sub

    Function ToArray() As Byte()
        Flush()
        Return CType(BaseStream, MemoryStream).ToArray()
    End Function

    Sub BVarChar(s As String)
        Write(CByte(s.Length)) : Write(Encoding.Unicode.GetBytes(s))
    End Sub

    ''' <summary>A token with a 2-byte length before its body.</summary>
    Sub Token(type As Byte, body As TdsWriter)
        Dim b = body.ToArray()
        Write(type) : Write(CUShort(b.Length)) : Write(b)
    End Sub

    Sub EnvChange(kind As Byte, newValue As String, oldValue As String)
        Dim b As New TdsWriter
        b.Write(kind) : b.BVarChar(newValue) : b.BVarChar(oldValue)
        Token(&HE3, b)
    End Sub

    Sub LoginAck()
        Dim b As New TdsWriter
        b.Write(CByte(1))
        b.Write(New Byte() {&H74, 0, 0, &H4}) ' TDS 7.4
        b.BVarChar("Microsoft SQL Server")
        b.Write(New Byte() {11, 0, 0, 0})
        Token(&HAD, b)
    End Sub

    Sub CollationChange()
        Dim b As New TdsWriter
        b.Write(CByte(7)) : b.Write(CByte(5)) : b.Write(Collation) : b.Write(CByte(0))
        Token(&HE3, b)
    End Sub

    Sub SqlError(number As Integer, message As String)
        Dim b As New TdsWriter
        b.Write(number) : b.Write(CByte(1)) : b.Write(CByte(16))
        b.Write(CUShort(message.Length)) : b.Write(Encoding.Unicode.GetBytes(message))
        b.BVarChar("127.0.0.1") : b.BVarChar("") : b.Write(1)
        Token(&HAA, b)
    End Sub

    ''' <summary>DONE (&HFD), DONEPROC (&HFE) or DONEINPROC (&HFF).</summary>
    Sub Done(type As Byte, status As Integer, count As Long)
        Write(type) : Write(CUShort(status)) : Write(CUShort(0)) : Write(count)
    End Sub

    Sub ResultSet(res As StatementResult)
        Write(CByte(&H81)) : Write(CUShort(res.Columns.Count))
        For Each c In res.Columns
            Write(0) : Write(CUShort(1)) ' user type; flags: nullable
            Select Case c.SqlType
                Case "int" : Write(CByte(&H26)) : Write(CByte(4))
                Case "bigint" : Write(CByte(&H26)) : Write(CByte(8))
                Case "float" : Write(CByte(&H6D)) : Write(CByte(8))
                Case "datetime" : Write(CByte(&H6F)) : Write(CByte(8))
                Case Else : Write(CByte(&HE7)) : Write(CUShort(8000)) : Write(Collation)
            End Select
            BVarChar(c.Name)
        Next
        For Each row In res.Rows
            Write(CByte(&HD1))
            For i = 0 To row.Length - 1
                Dim v = row(i)
                Select Case res.Columns(i).SqlType
                    Case "int", "bigint", "float", "datetime"
                        If v Is Nothing Then
                            Write(CByte(0))
                        ElseIf TypeOf v Is DateTime Then
                            Dim d = CDate(v)
                            Write(CByte(8)) : Write((d.Date - #1/1/1900#).Days)
                            Write(CInt(Math.Min(Math.Round(d.TimeOfDay.TotalMilliseconds * 0.3), 25919999)))
                        ElseIf res.Columns(i).SqlType = "int" Then
                            Write(CByte(4)) : Write(CInt(v))
                        ElseIf res.Columns(i).SqlType = "bigint" Then
                            Write(CByte(8)) : Write(CLng(v))
                        Else
                            Write(CByte(8)) : Write(CDbl(v))
                        End If
                    Case Else
                        If v Is Nothing Then
                            Write(CUShort(&HFFFF))
                        Else
                            Dim s = Encoding.Unicode.GetBytes(CStr(v))
                            Write(CUShort(Math.Min(s.Length, 8000))) : Write(s, 0, Math.Min(s.Length, 8000))
                        End If
                End Select
            Next
        Next
    End Sub
End Class

''' <summary>Reads an RPC request: procedure name and the parameters' names and values.</summary>
Module TdsRpc
    ReadOnly Latin1 As Encoding = Encoding.GetEncoding(28591)

    Function ReadRpc(msg As Byte(), ByRef proc As String) As List(Of KeyValuePair(Of String, Object))
        Dim r As New BinaryReader(New MemoryStream(msg))
        r.BaseStream.Position = r.ReadInt32() ' skip ALL_HEADERS
        Dim nameLen = r.ReadUInt16()
        If nameLen = &HFFFF Then
            ' Of the numbered system procedures, only ID 10 is known here and the rest are named
            ' proc#. SQL Server runs them all.
            proc = If(r.ReadUInt16() = 10, "sp_executesql", "proc#")
        Else
            proc = Encoding.Unicode.GetString(r.ReadBytes(nameLen * 2))
        End If
        r.ReadUInt16() ' option flags
        Dim list As New List(Of KeyValuePair(Of String, Object))
        While r.BaseStream.Position < r.BaseStream.Length
            Dim name = Encoding.Unicode.GetString(r.ReadBytes(r.ReadByte() * 2))
            r.ReadByte() ' status flags
            list.Add(New KeyValuePair(Of String, Object)(name, ReadValue(r)))
        End While
        Return list
    End Function

    ''' <summary>One parameter's TYPE_INFO and value, for the types SqlClient infers from .NET values.</summary>
    Private Function ReadValue(r As BinaryReader) As Object
        Dim t = r.ReadByte()
        Select Case t
            Case &H26, &H68, &H6D, &H6F ' INTN, BITN, FLTN, DATETIMN
                r.ReadByte()
                Dim b = r.ReadBytes(r.ReadByte())
                If b.Length = 0 Then Return Nothing
                Select Case t
                    Case &H68 : Return b(0) <> 0
                    Case &H6D : Return If(b.Length = 4, CDbl(BitConverter.ToSingle(b, 0)), BitConverter.ToDouble(b, 0))
                    Case &H6F
                        If b.Length = 4 Then Return #1/1/1900#.AddDays(BitConverter.ToUInt16(b, 0)).AddMinutes(BitConverter.ToUInt16(b, 2))
                        Return #1/1/1900#.AddDays(BitConverter.ToInt32(b, 0)).AddMilliseconds(Math.Round(BitConverter.ToUInt32(b, 4) / 0.3))
                    Case Else
                        Select Case b.Length
                            Case 1 : Return CInt(b(0))
                            Case 2 : Return CInt(BitConverter.ToInt16(b, 0))
                            Case 4 : Return BitConverter.ToInt32(b, 0)
                            Case Else : Return BitConverter.ToInt64(b, 0)
                        End Select
                End Select
            Case &HE7, &HEF, &HA7, &HAF ' NVARCHAR, NCHAR, VARCHAR, CHAR
                Dim maxLen = r.ReadUInt16()
                r.ReadBytes(5) ' collation
                Dim b As Byte()
                If maxLen = &HFFFF Then ' (max): partly length-prefixed chunks
                    If r.ReadUInt64() = UInt64.MaxValue Then Return Nothing
                    Dim ms As New MemoryStream
                    Do
                        Dim n = r.ReadInt32()
                        If n = 0 Then Exit Do
                        ms.Write(r.ReadBytes(n), 0, n)
                    Loop
                    b = ms.ToArray()
                Else
                    Dim n = r.ReadUInt16()
                    If n = &HFFFF Then Return Nothing
                    b = r.ReadBytes(n)
                End If
                Return If(t = &HE7 Or t = &HEF, Encoding.Unicode, Latin1).GetString(b)
            Case &H63, &H23 ' NTEXT, TEXT
                r.ReadInt32() : r.ReadBytes(5)
                Dim n = r.ReadInt32()
                If n < 0 Then Return Nothing
                Return If(t = &H63, Encoding.Unicode, Latin1).GetString(r.ReadBytes(n))
            Case Else
                ' Parameter types outside these cases throw here, while SQL Server accepts every
                ' type SqlClient sends.
                Throw New NotSupportedException("parameter type 0x" & Hex(t) & " is not supported by this stand-in")
        End Select
    End Function
End Module
