' Stand-in for Microsoft SQL Server, used because no SQL Server can be had on this machine.
' The in-memory catalog shared by every connection: databases, tables with their columns, and
' procedures. Names compare without regard to case, like SQL Server's default collation.

Public Class Column
    Public Name As String
    Public TypeName As String
    Public Length As Object          ' declared length of a character or binary type, -1 for MAX
    Public IsIdentity As Boolean
    Public IsComputed As Boolean
End Class

Public Class DbObject
    Public Name As String
    Public Id As Integer
    Public IsTable As Boolean
    Public Columns As New List(Of Column)
    Public Text As String            ' a procedure's whole CREATE PROCEDURE text
End Class

Public Class Database
    Public Name As String
    Public Online As Boolean = True
    Public Objects As New List(Of DbObject)

    Public Function Find(name As String) As DbObject
        Return Objects.Find(Function(o) Same(o.Name, name))
    End Function
End Class

Public Module Catalog
    Public ReadOnly Lock As New Object
    Public ReadOnly Databases As New List(Of Database) From {New Database With {.Name = "master"}}
    Private LastId As Integer = 1000

    Public Function NextId() As Integer
        LastId += 7919
        Return LastId
    End Function

    Public Function FindDb(name As String) As Database
        Return Databases.Find(Function(d) Same(d.Name, name))
    End Function

    Public Function Same(a As String, b As String) As Boolean
        Return String.Equals(a, b, StringComparison.OrdinalIgnoreCase)
    End Function
End Module
