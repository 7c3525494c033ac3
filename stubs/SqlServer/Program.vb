' Stand-in for Microsoft SQL Server, used because no SQL Server can be had on this machine.
' Usage: SqlServer.exe <port> <script.sql>. Runs the T-SQL script (batches split at lines that
' are just GO) to build the in-memory catalog, then serves TDS clients on 127.0.0.1:<port>.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Module Program

    Function Main(args As String()) As Integer
        If args.Length < 2 Then
            Console.Error.WriteLine("usage: SqlServer.exe <port> <script.sql>")
            Return 2
        End If
        Dim port = Integer.Parse(args(0))
        RunScript(File.ReadAllText(args(1)))

        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Console.WriteLine("listening on 127.0.0.1:" & port)
        Do
            Dim client = listener.AcceptTcpClient()
            Dim worker As New Thread(AddressOf Connection.Serve)
            worker.IsBackground = True
            worker.Start(client)
        Loop
    End Function

    ' Each batch runs in one session that starts in master; errors are reported and the
    ' script goes on with the next batch, as sqlcmd does.
    Sub RunScript(text As String)
        Dim session As New Session
        Dim batch As New Text.StringBuilder
        For Each line In (text & vbLf & "GO").Replace(vbCr, "").Split(CChar(vbLf))
            If line.Trim().Equals("GO", StringComparison.OrdinalIgnoreCase) Then
                If batch.ToString().Trim() <> "" Then
                    session.Execute(New TdsOut, batch.ToString(), Nothing, False)
                    If session.Failed Then Console.WriteLine("script: " & session.LastError)
                End If
                batch.Clear()
            Else
                batch.Append(line).Append(vbLf)
            End If
        Next
    End Sub

End Module
