Imports System.IO
Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' Starts the SQL Server stand-in (stubs/SqlServer) with mono on a free port of 127.0.0.1, with
''' the test's own catalog script, and stops it again.
''' </summary>
Friend NotInheritable Class StandIn
    Implements IDisposable

    ''' <summary>
    ''' Batches are split at GO. Shop holds two user tables plus sysdiagrams and a procedure;
    ''' Archive is empty; Closed goes offline at once, so it is never usable.
    ''' </summary>
    Private Const Script As String = "CREATE DATABASE Shop
GO
USE Shop
CREATE TABLE Customers (CustomerId int IDENTITY(1,1) PRIMARY KEY, Name nvarchar(50) NOT NULL, Notes nvarchar(MAX),
    [Zip Code] nvarchar(10), Label AS CAST(Name AS nvarchar(60)), timestamp timestamp)
CREATE TABLE Countries (Code nchar(2) PRIMARY KEY, Name nvarchar(50))
CREATE TABLE sysdiagrams (diagram_id int IDENTITY PRIMARY KEY, name nvarchar(128))
CREATE PROCEDURE ListCountries AS SELECT Code FROM Countries
GO
CREATE DATABASE Archive
GO
CREATE DATABASE Closed
ALTER DATABASE Closed SET OFFLINE
"

    Private ReadOnly server As Process
    Private ReadOnly scriptFile As String = Path.GetTempFileName()
    Friend ReadOnly ConnectionString As String

    Friend Sub New()
        ' Port 0 lets the operating system pick a free port. The listener is stopped so the server
        ' process can bind that port.
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim port As Integer = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        File.WriteAllText(scriptFile, Script)
        server = Process.Start(New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SqlServer.exe") & """ " & port & " """ & scriptFile & """") With {
            .UseShellExecute = False, .RedirectStandardOutput = True})
        ' Blocks until the process prints a line starting with "listening". A null line means its
        ' output ended, so the process stopped before it was ready.
        Do
            Dim line As String = server.StandardOutput.ReadLine()
            If line Is Nothing Then Throw New InvalidOperationException("The stand-in did not start.")
            If line.StartsWith("listening") Then Exit Do
        Loop
        ConnectionString = "Data Source=127.0.0.1," & port & ";User ID=sa;Password=test"
    End Sub

    ''' <summary>Runs a batch in a database on a connection of its own; returns the first column.</summary>
    Friend Function Query(ByVal database As String, ByVal sql As String) As List(Of String)
        Dim values As New List(Of String)
        Using connection As New SqlConnection(ConnectionString & ";Initial Catalog=" & database)
            connection.Open()
            Using reader As SqlDataReader = New SqlCommand(sql, connection).ExecuteReader()
                While reader.Read()
                    values.Add(reader(0).ToString())
                End While
            End Using
        End Using
        Return values
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' WaitForExit makes sure the process is gone before the script file is deleted.
        server.Kill()
        server.WaitForExit()
        File.Delete(scriptFile)
    End Sub

End Class
