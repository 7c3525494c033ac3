' Stand-in for Microsoft SQL Server, used because no SQL Server can be had on this machine.
' The TDS 7.4 side: packets, PRELOGIN, LOGIN7, SQL batches, RPC calls of sp_executesql and the
' reply tokens (MS-TDS). Encryption is answered "not supported", so everything comes in the clear.
Imports System.IO
Imports System.Net.Sockets
Imports System.Text

' Builds the token stream of one reply.
Public Class TdsOut
    Public ReadOnly Buf As New MemoryStream
    Private ReadOnly W As New BinaryWriter(Buf)
    Private LastDone As Long = -1
    ' SQL_Latin1_General_CP1_CI_AS: LCID 0x0409, case and accent insensitive, sort id 52.
    Public Shared ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}
    Public Shared ReadOnly ServerName As String = Environment.MachineName

    Public Sub B(ParamArray v As Byte())
        Buf.Write(v, 0, v.Length)
    End Sub
    Public Sub U16(v As Integer)
        W.Write(CUShort(v))
    End Sub
    Public Sub I32(v As Integer)
        W.Write(v)
    End Sub
    Public Sub Str(s As String)
        B(Encoding.Unicode.GetBytes(s))
    End Sub
    Public Sub BVar(s As String)
        B(CByte(s.Length)) : Str(s)
    End Sub

    ' A token with a 2-byte length: Open writes the token and a placeholder, Close fills it in.
    Private Function Open(token As Byte) As Long
        B(token) : U16(0)
        Return Buf.Position
    End Function
    Private Sub Close(start As Long)
        Dim e = Buf.Position
        Buf.Position = start - 2 : U16(CInt(e - start)) : Buf.Position = e
    End Sub

    Public Sub Env(type As Byte, newValue As String, oldValue As String)
        Dim p = Open(&HE3) : B(type) : BVar(newValue) : BVar(oldValue) : Close(p)
    End Sub
    Public Sub EnvCollation()
        Dim p = Open(&HE3) : B(7, 5) : B(Collation) : B(0) : Close(p)
    End Sub
    ' ERROR (0xAA) or INFO (0xAB): number, state, class, message, server, procedure, line.
    Public Sub Message(isError As Boolean, number As Integer, state As Byte, severity As Byte, text As String, line As Integer)
        Dim p = Open(If(isError, CByte(&HAA), CByte(&HAB)))
        I32(number) : B(state, severity) : U16(text.Length) : Str(text) : BVar(ServerName) : BVar("") : I32(line)
        Close(p)
    End Sub
    Public Sub LoginAck()
        Dim p = Open(&HAD) : B(1, &H74, 0, 0, 4) : BVar("Microsoft SQL Server") : B(16, 0, 3, &HE8) : Close(p)
    End Sub
    Public Sub ReturnStatus(value As Integer)
        B(&H79) : I32(value)
    End Sub
    ' DONE (0xFD), DONEPROC (0xFE) or DONEINPROC (0xFF); status 1 = more, 2 = error, 0x10 = count.
    Public Sub Done(token As Byte, status As Integer, count As Long)
        B(token) : LastDone = Buf.Position : U16(status) : U16(If(count > 0, &HC1, 0)) : W.Write(count)
    End Sub
    ' The last DONE of a batch says no more results follow; an empty batch still gets one.
    Public Sub EndBatch()
        If LastDone < 0 Then Done(&HFD, 0, 0) : Return
        Dim e = Buf.Position
        Buf.Position = LastDone
        Dim status = Buf.ReadByte()
        Buf.Position = LastDone : B(CByte(status And Not 1)) : Buf.Position = e
    End Sub

    ' COLMETADATA, one ROW per row, then a DONE with the row count. Columns are INTN or nvarchar.
    Public Sub Result(names As String(), isInt As Boolean(), rows As List(Of Object()), doneToken As Byte)
        B(&H81) : U16(names.Length)
        For i = 0 To names.Length - 1
            I32(0) : U16(1)
            If isInt(i) Then B(&H26, 4) Else B(&HE7) : U16(8000) : B(Collation)
            BVar(names(i))
        Next
        For Each row In rows
            B(&HD1)
            For i = 0 To names.Length - 1
                If isInt(i) Then
                    If row(i) Is Nothing Then B(0) Else B(4) : I32(CInt(row(i)))
                ElseIf row(i) Is Nothing Then
                    U16(&HFFFF)
                Else
                    U16(CStr(row(i)).Length * 2) : Str(CStr(row(i)))
                End If
            Next
        Next
        Done(doneToken, &H11, rows.Count)
    End Sub
End Class

' One client connection, served on its own thread.
Public Module Connection
    Private LastSpid As Integer = 50

    Public Sub Serve(state As Object)
        Dim client = CType(state, TcpClient)
        Dim s = client.GetStream()
        Dim session As New Session
        Dim loginDb = "master"
        Dim spid = Threading.Interlocked.Increment(LastSpid)
        Try
            Do
                Dim type As Byte, reset As Boolean
                Dim m = ReadMessage(s, type, reset)
                If m Is Nothing Then Exit Do
                If reset Then session.Db = loginDb
                Dim o As New TdsOut
                Select Case type
                    Case &H12 ' PRELOGIN: VERSION, ENCRYPTION = ENCRYPT_NOT_SUP, INSTOPT, MARS = off
                        o.B(0, 0, 21, 0, 6, 1, 0, 27, 0, 1, 2, 0, 28, 0, 1, 4, 0, 29, 0, 1, &HFF)
                        o.B(16, 0, 3, &HE8, 0, 0, 2, 0, 0)
                    Case &H10 ' LOGIN7: any login is accepted; only the database is read
                        Dim db = Encoding.Unicode.GetString(m, BitConverter.ToUInt16(m, 68), BitConverter.ToUInt16(m, 70) * 2)
                        If db = "" Then db = "master"
                        Dim found As Database
                        SyncLock Catalog.Lock
                            found = FindDb(db)
                        End SyncLock
                        If found Is Nothing OrElse Not found.Online Then
                            o.Message(True, 4060, 1, 11, "Cannot open database """ & db & """ requested by the login. The login failed.", 1)
                            o.Done(&HFD, 2, 0)
                            Send(s, o.Buf.ToArray(), spid)
                            Exit Do
                        End If
                        loginDb = found.Name : session.Db = loginDb
                        o.Env(1, loginDb, "master")
                        o.Message(False, 5701, 2, 0, "Changed database context to '" & loginDb & "'.", 1)
                        o.EnvCollation() : o.LoginAck() : o.Env(4, "4096", "4096") : o.Done(&HFD, 0, 0)
                    Case &H1 ' SQL batch: ALL_HEADERS, then the text
                        Dim h = BitConverter.ToInt32(m, 0)
                        session.Execute(o, Encoding.Unicode.GetString(m, h, m.Length - h), Nothing, False)
                    Case &H3
                        Rpc(m, session, o)
                    Case &H6 ' attention: the request has been answered already
                        o.Done(&HFD, &H20, 0)
                    Case Else
                        o.Message(True, 50000, 1, 16, "Request type " & type & " not supported by this stand-in.", 1)
                        o.Done(&HFD, 2, 0)
                End Select
                Send(s, o.Buf.ToArray(), spid)
            Loop
        Catch ex As Exception ' a broken connection ends only this connection
        Finally
            client.Close()
        End Try
    End Sub

    ' RPC: ALL_HEADERS, procedure (name or id 10 = sp_executesql), option flags, parameters.
    Private Sub Rpc(m As Byte(), session As Session, o As TdsOut)
        Dim p = BitConverter.ToInt32(m, 0)
        Dim name As String
        Dim n As Integer = BitConverter.ToUInt16(m, p) : p += 2
        If n = &HFFFF Then
            n = BitConverter.ToUInt16(m, p) : p += 2
            name = If(n = 10, "sp_executesql", "procedure id " & n)
        Else
            name = Encoding.Unicode.GetString(m, p, n * 2) : p += n * 2
        End If
        p += 2
        Dim values As New List(Of Object)
        Dim pars As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Try
            While p < m.Length
                n = m(p)
                Dim pname = Encoding.Unicode.GetString(m, p + 1, n * 2)
                p += 2 + n * 2
                Dim v = ReadValue(m, p)
                If values.Count >= 2 Then pars(pname) = v
                values.Add(v)
            End While
        Catch ex As SqlErr
            o.Message(True, ex.Number, 1, 16, ex.Message, 1) : o.Done(&HFE, 2, 0)
            Return
        End Try
        If Not name.ToLowerInvariant().EndsWith("sp_executesql") OrElse values.Count = 0 Then
            o.Message(True, 2812, 62, 16, "Could not find stored procedure '" & name & "'.", 1) : o.Done(&HFE, 2, 0)
            Return
        End If
        session.Execute(o, CStr(values(0)), pars, True)
        o.ReturnStatus(0)
        o.Done(&HFE, If(session.Failed, 2, 0), 0)
    End Sub

    ' One parameter value: TYPE_INFO, then the value (NULL comes back as Nothing). The client
    ' sends strings as nvarchar, nvarchar(max) (PLP, in chunks) or ntext.
    Private Function ReadValue(m As Byte(), ByRef p As Integer) As Object
        Dim type = m(p) : p += 1
        Select Case type
            Case &HE7, &HEF ' nvarchar, nchar; a maximum length of 0xFFFF means PLP
                Dim max As Integer = BitConverter.ToUInt16(m, p) : p += 7
                If max <> &HFFFF Then
                    Dim len As Integer = BitConverter.ToUInt16(m, p) : p += 2
                    If len = &HFFFF Then Return Nothing
                    Return Encoding.Unicode.GetString(Cut(m, p, len))
                End If
                If BitConverter.ToUInt64(m, p) = UInt64.MaxValue Then p += 8 : Return Nothing
                p += 8
                Dim ms As New MemoryStream
                Do
                    Dim chunk = BitConverter.ToInt32(m, p) : p += 4
                    If chunk = 0 Then Return Encoding.Unicode.GetString(ms.ToArray())
                    ms.Write(m, p, chunk) : p += chunk
                Loop
            Case &H63 ' ntext
                p += 9
                Dim len = BitConverter.ToInt32(m, p) : p += 4
                If len = -1 Then Return Nothing
                Return Encoding.Unicode.GetString(Cut(m, p, len))
            Case &H26 ' INTN
                Dim len = m(p + 1) : p += 2
                Dim v As Long = 0
                For i = len - 1 To 0 Step -1
                    v = (v << 8) Or m(p + i)
                Next
                p += len
                If len = 0 Then Return Nothing
                Return CInt(v)
        End Select
        Throw New SqlErr(50000, 16, "Parameter type " & type & " not supported by this stand-in.")
    End Function

    Private Function Cut(m As Byte(), ByRef p As Integer, len As Integer) As Byte()
        Dim r(len - 1) As Byte
        Array.Copy(m, p, r, 0, len) : p += len
        Return r
    End Function

    ' Reads one message, which may span several packets (status bit 1 = end of message).
    Private Function ReadMessage(s As Stream, ByRef type As Byte, ByRef reset As Boolean) As Byte()
        Dim ms As New MemoryStream
        Dim h(7) As Byte
        Do
            If Not Fill(s, h) Then Return Nothing
            If ms.Length = 0 Then type = h(0) : reset = (h(1) And &H18) <> 0
            Dim d(((CInt(h(2)) << 8) Or h(3)) - 9) As Byte
            If Not Fill(s, d) Then Return Nothing
            ms.Write(d, 0, d.Length)
            If (h(1) And 1) <> 0 Then Return ms.ToArray()
        Loop
    End Function

    Private Function Fill(s As Stream, buf As Byte()) As Boolean
        Dim got = 0
        While got < buf.Length
            Dim k = s.Read(buf, got, buf.Length - got)
            If k <= 0 Then Return False
            got += k
        End While
        Return True
    End Function

    ' Sends a reply in packets of at most 4096 bytes (the packet size announced at login).
    Private Sub Send(s As Stream, data As Byte(), spid As Integer)
        Dim pos = 0, id = 1
        Do
            Dim n = Math.Min(4096 - 8, data.Length - pos)
            Dim last = pos + n >= data.Length
            Dim pk(n + 7) As Byte
            pk(0) = 4 : pk(1) = If(last, CByte(1), CByte(0))
            pk(2) = CByte((n + 8) >> 8) : pk(3) = CByte((n + 8) And 255)
            pk(4) = CByte(spid >> 8) : pk(5) = CByte(spid And 255) : pk(6) = CByte(id And 255)
            Array.Copy(data, pos, pk, 8, n)
            s.Write(pk, 0, pk.Length)
            pos += n : id += 1
            If last Then Exit Do
        Loop
        s.Flush()
    End Sub
End Module
