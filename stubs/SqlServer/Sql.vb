' Stand-in for Microsoft SQL Server, used because no SQL Server can be had on this machine.
' The T-SQL side: a small tokenizer and a parser that runs a batch statement after statement
' against the shared catalog. It knows only the statements and query shapes the client sends.
Imports System.Text

Public Class SqlErr
    Inherits Exception
    Public Number As Integer, Severity As Byte, State As Byte
    Public Sub New(number As Integer, severity As Byte, message As String, Optional state As Byte = 1)
        MyBase.New(message)
        Me.Number = number : Me.Severity = severity : Me.State = state
    End Sub
End Class

Public Class Tok
    Public Kind As Char   ' W word, Q [quoted] name, S 'string', N number, V @variable, P punctuation, E end
    Public Text As String
    Public Pos As Integer
    Public Function [Is](s As String) As Boolean
        Return Kind = "P"c AndAlso Text = s
    End Function
    Public Function Word(s As String) As Boolean
        Return Kind = "W"c AndAlso Same(Text, s)
    End Function
End Class

' Rows with named columns, each int or nvarchar (a name ending in # marks an int column).
Public Class Rows
    Public Names As String(), IsInt As Boolean()
    Public Data As New List(Of Object())
    Public Sub New(ParamArray cols As String())
        Names = cols.Select(Function(c) c.TrimEnd("#"c)).ToArray()
        IsInt = cols.Select(Function(c) c.EndsWith("#")).ToArray()
    End Sub
    Public Sub Add(ParamArray values As Object())
        Data.Add(values)
    End Sub
End Class

' An expression of a SELECT: C column, L literal, V @parameter, F function call.
Public Class Expression
    Public Kind As Char, Name As String, Value As Object
    Public Args As New List(Of Expression)
End Class

Public Class Session
    Public Db As String = "master"
    Public Failed As Boolean, LastError As String
    Private Output As TdsOut, Pars As Dictionary(Of String, Object), InRpc As Boolean
    Private Tks As List(Of Tok), P As Integer, Src As String, Start As Integer

    ' Runs a batch (or the statement of an sp_executesql call), writing the reply tokens to out.
    ' The first error stops the batch. A USE inside sp_executesql holds for that call only.
    Public Sub Execute(out As TdsOut, text As String, params As Dictionary(Of String, Object), rpc As Boolean)
        Output = out : Pars = params : InRpc = rpc : Src = text : Failed = False : Tks = Nothing : P = 0 : Start = 0
        Dim startDb = Db
        ' Every batch of every connection runs under the one catalog lock, so unlike SQL Server no
        ' two requests ever execute at the same time.
        SyncLock Catalog.Lock
            Try
                Tks = Tokenize(text)
                While P < Tks.Count
                    Start = P
                    If Tks(P).Is(";") Then P += 1 Else Statement()
                End While
            Catch ex As Exception
                Dim e = TryCast(ex, SqlErr)
                ' Any other .NET exception, such as a failed number conversion, is reported as
                ' error 50000 with the .NET message, which SQL Server itself would not send.
                If e Is Nothing Then e = New SqlErr(50000, 16, ex.Message)
                Failed = True : LastError = "Msg " & e.Number & ": " & e.Message
                Output.Message(True, e.Number, e.State, e.Severity, e.Message, LineAt())
                Output.Done(DoneToken, 3, 0)
            End Try
        End SyncLock
        If rpc AndAlso Not Same(Db, startDb) Then Output.Env(1, startDb, Db) : Db = startDb
        If Not rpc Then Output.EndBatch()
    End Sub

    Private Function DoneToken() As Byte
        Return If(InRpc, CByte(&HFF), CByte(&HFD))
    End Function

    Private Sub Done()
        Output.Done(DoneToken, 1, 0)
    End Sub

    Private Function LineAt() As Integer
        Dim pos = If(Tks Is Nothing, 0, Tk(Start).Pos)
        Return Src.Substring(0, pos).Count(Function(c) c = vbLf) + 1
    End Function

    Private Function Tk(i As Integer) As Tok
        If i < Tks.Count Then Return Tks(i)
        Return New Tok With {.Kind = "E"c, .Text = "", .Pos = Src.Length}
    End Function

    Private Function CurDb() As Database
        Return FindDb(Db)
    End Function

    Private Sub Statement()
        Dim t = Tk(P), t2 = Tk(P + 1)
        If t.Word("USE") Then
            P += 1 : UseDb(Name()) : Done()
        ElseIf t.Word("CREATE") AndAlso t2.Word("DATABASE") Then
            P += 2
            Dim n = Name()
            If FindDb(n) IsNot Nothing Then Throw New SqlErr(1801, 16, "Database '" & n & "' already exists. Choose a different database name.", 3)
            Databases.Add(New Database With {.Name = n}) : Done()
        ElseIf t.Word("CREATE") AndAlso t2.Word("TABLE") Then
            P += 2 : CreateTable() : Done()
        ElseIf t.Word("CREATE") AndAlso (t2.Word("PROCEDURE") OrElse t2.Word("PROC")) Then
            P += 2
            Dim proc = NewObject(Name(), False)
            ' The body is not parsed or checked here. The text from CREATE to the end of the batch
            ' is stored as it is, whereas SQL Server compiles the procedure and rejects a body
            ' with bad syntax.
            proc.Text = Src.Substring(t.Pos) : P = Tks.Count
            CurDb().Objects.Add(proc) : Done()
        ElseIf t.Word("ALTER") AndAlso t2.Word("DATABASE") Then
            P += 2
            Dim n = Name()
            If Not (Tk(P).Word("SET") AndAlso Tk(P + 1).Word("OFFLINE")) Then Unsupported()
            If FindDb(n) Is Nothing Then Throw New SqlErr(911, 16, "Database '" & n & "' does not exist. Make sure that the name is entered correctly.")
            FindDb(n).Online = False : P += 2 : Done()
        ElseIf t.Word("EXEC") OrElse t.Word("EXECUTE") Then
            P += 1 : Exec()
        ElseIf t.Word("SELECT") Then
            P += 1 : SelectStmt()
        Else
            ' Any other statement, such as INSERT, UPDATE, DELETE or DECLARE, fails here with
            ' error 50000, where SQL Server would run it.
            Unsupported()
        End If
    End Sub

    Private Sub Unsupported()
        Dim s = Src.Substring(Tk(Start).Pos)
        Dim e = s.IndexOfAny({CChar(vbCr), CChar(vbLf)})
        If e >= 0 Then s = s.Substring(0, e)
        Throw New SqlErr(50000, 16, "Statement not supported by this stand-in: " & s.Trim())
    End Sub

    Private Sub Syntax()
        Dim near = If(P >= Tks.Count AndAlso P > 0, Tks(Tks.Count - 1), Tk(P))
        Throw New SqlErr(102, 15, "Incorrect syntax near '" & near.Text & "'.")
    End Sub

    Private Sub Expect(s As String)
        If Not Tk(P).Is(s) Then Syntax()
        P += 1
    End Sub

    ' A dotted name such as [dbo].[Customers]; Name gives its last part.
    Private Function Parts() As List(Of String)
        Dim r As New List(Of String)
        Do
            If Tk(P).Kind <> "W"c AndAlso Tk(P).Kind <> "Q"c Then Syntax()
            r.Add(Tks(P).Text) : P += 1
            If Not Tk(P).Is(".") Then Return r
            P += 1
        Loop
    End Function

    Private Function Name() As String
        Dim r = Parts()
        Return r(r.Count - 1)
    End Function

    Private Sub UseDb(n As String)
        Dim d = FindDb(n)
        If d Is Nothing Then Throw New SqlErr(911, 16, "Database '" & n & "' does not exist. Make sure that the name is entered correctly.")
        If Not d.Online Then Throw New SqlErr(942, 14, "Database '" & d.Name & "' cannot be opened because it is offline.", 4)
        Output.Env(1, d.Name, Db)
        Output.Message(False, 5701, 2, 0, "Changed database context to '" & d.Name & "'.", LineAt())
        Db = d.Name
    End Sub

    Private Function NewObject(n As String, isTable As Boolean) As DbObject
        If CurDb().Find(n) IsNot Nothing Then Throw New SqlErr(2714, 16, "There is already an object named '" & n & "' in the database.", 6)
        Return New DbObject With {.Name = n, .Id = NextId(), .IsTable = isTable}
    End Function

    ' CREATE TABLE name ( column or constraint, ... )
    Private Sub CreateTable()
        Dim tb = NewObject(Name(), True)
        Expect("(")
        Do
            Dim a = P, depth = 0
            Do Until depth = 0 AndAlso (Tk(P).Is(",") OrElse Tk(P).Is(")"))
                If Tk(P).Kind = "E"c Then Syntax()
                If Tk(P).Is("(") Then depth += 1
                If Tk(P).Is(")") Then depth -= 1
                P += 1
            Loop
            ColumnDef(tb, a, P - 1)
            P += 1
        Loop Until Tks(P - 1).Is(")")
        CurDb().Objects.Add(tb)
    End Sub

    ' One item of CREATE TABLE, tokens a to z: name type[(n|MAX|p,s)] [IDENTITY[(s,i)]] ..., or
    ' name AS expr (computed, typed by an outer CAST(... AS type), else sql_variant).
    Private Sub ColumnDef(tb As DbObject, a As Integer, z As Integer)
        If z < a Then Syntax()
        For Each k In {"CONSTRAINT", "PRIMARY", "UNIQUE", "FOREIGN", "CHECK", "INDEX"}
            If Tks(a).Word(k) Then Return
        Next
        ' A computed column without an outer CAST is typed sql_variant here, while SQL Server
        ' derives its type from the expression.
        Dim c As New Column With {.Name = Tks(a).Text, .TypeName = "sql_variant"}
        If Tks(a + 1).Word("AS") Then
            c.IsComputed = True
            Dim x = a + 2
            While z > x AndAlso (Tks(z).Word("PERSISTED") OrElse Tks(z).Word("NULL") OrElse Tks(z).Word("NOT"))
                z -= 1
            End While
            While Tks(x).Is("(") AndAlso Match(x) = z
                x += 1 : z -= 1
            End While
            If Tks(x).Word("CAST") AndAlso Tks(x + 1).Is("(") AndAlso Match(x + 1) = z Then
                Dim depth = 0, at = -1
                For i = x + 2 To z - 1
                    If Tks(i).Is("(") Then depth += 1
                    If Tks(i).Is(")") Then depth -= 1
                    If depth = 0 AndAlso Tks(i).Word("AS") Then at = i
                Next
                If at > 0 Then TypeAt(at + 1, c)
            End If
        Else
            TypeAt(a + 1, c)
            For i = a + 2 To z
                If Tks(i).Word("IDENTITY") Then c.IsIdentity = True
            Next
        End If
        tb.Columns.Add(c)
    End Sub

    Private Function Match(i As Integer) As Integer
        Dim depth = 0
        For j = i To Tks.Count - 1
            If Tks(j).Is("(") Then depth += 1
            If Tks(j).Is(")") Then depth -= 1 : If depth = 0 Then Return j
        Next
        Return -1
    End Function

    Private Sub TypeAt(i As Integer, c As Column)
        If Tk(i).Kind <> "W"c AndAlso Tk(i).Kind <> "Q"c Then P = i : Syntax()
        ' Any word is taken as the type name without a check, whereas SQL Server rejects a type it
        ' does not know.
        c.TypeName = Tks(i).Text.ToLowerInvariant()
        If Array.IndexOf({"char", "varchar", "nchar", "nvarchar", "binary", "varbinary"}, c.TypeName) < 0 Then Return
        c.Length = 1
        If Tk(i + 1).Is("(") Then c.Length = If(Tk(i + 2).Word("MAX"), -1, CInt(Tk(i + 2).Text))
    End Sub

    ' EXECUTE sp_help | sp_columns table
    Private Sub Exec()
        Dim n = Name()
        Dim r As Rows
        If Same(n, "sp_help") Then
            r = New Rows("Name", "Owner", "Object_type")
            For Each o In CurDb().Objects
                r.Add(o.Name, "dbo", If(o.IsTable, "user table", "stored procedure"))
            Next
        ElseIf Same(n, "sp_columns") Then
            If Tk(P).Kind = "V"c AndAlso Tk(P + 1).Is("=") Then P += 2
            Dim table = If(Tk(P).Kind = "W"c OrElse Tk(P).Kind = "Q"c, Name(), CStr(Eval(Primary(), Nothing, Nothing)))
            ' SQL Server's sp_columns returns many more columns, such as precision, length and
            ' nullability, while this result has only these six.
            r = New Rows("TABLE_QUALIFIER", "TABLE_OWNER", "TABLE_NAME", "COLUMN_NAME", "TYPE_NAME", "ORDINAL_POSITION#")
            Dim tb = CurDb().Find(table)
            If tb IsNot Nothing AndAlso tb.IsTable Then
                For i = 0 To tb.Columns.Count - 1
                    Dim c = tb.Columns(i)
                    r.Add(Db, "dbo", tb.Name, c.Name, c.TypeName & If(c.IsIdentity, " identity", ""), i + 1)
                Next
            End If
        ElseIf CurDb().Find(n) IsNot Nothing Then
            Unsupported() : Return
        Else
            Throw New SqlErr(2812, 16, "Could not find stored procedure '" & n & "'.", 62)
        End If
        Output.Result(r.Names, r.IsInt, r.Data, DoneToken)
    End Sub

    ' SELECT expr [AS name], ... [FROM source] [WHERE expr = expr [AND ...]]
    Private Sub SelectStmt()
        Dim items As New List(Of Expression), names As New List(Of String)
        Do
            Dim e = Primary()
            Dim title = If(e.Kind = "C"c, e.Name, "")
            If Tk(P).Word("AS") Then P += 1 : title = Name()
            items.Add(e) : names.Add(title)
            If Not Tk(P).Is(",") Then Exit Do
            P += 1
        Loop
        Dim src As Rows = Nothing
        If Tk(P).Word("FROM") Then P += 1 : src = Source(String.Join(".", Parts()))
        Dim conds As New List(Of Expression())
        If Tk(P).Word("WHERE") Then
            P += 1
            Do
                Dim l = Primary()
                Expect("=")
                conds.Add({l, Primary()})
                IsIntExpr(l, src) : IsIntExpr(conds.Last()(1), src)
                If Not Tk(P).Word("AND") Then Exit Do
                P += 1
            Loop
        End If
        Dim r As New Rows(names.ToArray())
        r.IsInt = items.Select(Function(e) IsIntExpr(e, src)).ToArray()
        Dim input = If(src Is Nothing, New List(Of Object()) From {New Object() {}}, src.Data)
        For Each row In input
            If conds.All(Function(c) Equal(Eval(c(0), src, row), Eval(c(1), src, row))) Then
                r.Data.Add(items.Select(Function(e) Eval(e, src, row)).ToArray())
            End If
        Next
        Output.Result(r.Names, r.IsInt, r.Data, DoneToken)
    End Sub

    Private Function Primary() As Expression
        Dim t = Tk(P)
        Select Case t.Kind
            Case "V"c : P += 1 : Return New Expression With {.Kind = "V"c, .Name = t.Text}
            Case "S"c : P += 1 : Return New Expression With {.Kind = "L"c, .Value = t.Text}
            Case "N"c : P += 1 : Return New Expression With {.Kind = "L"c, .Value = CInt(t.Text)}
            Case "W"c, "Q"c
                If t.Word("NULL") Then P += 1 : Return New Expression With {.Kind = "L"c}
                If t.Kind = "Q"c OrElse Not Tk(P + 1).Is("(") Then Return New Expression With {.Kind = "C"c, .Name = Name()}
                P += 2
                Dim f As New Expression With {.Kind = "F"c, .Name = t.Text.ToUpperInvariant()}
                Do Until Tk(P).Is(")")
                    f.Args.Add(Primary())
                    If Tk(P).Is(",") Then
                        P += 1
                    ElseIf Not Tk(P).Is(")") Then
                        Syntax()
                    End If
                Loop
                P += 1
                Return f
        End Select
        Syntax()
        Return Nothing
    End Function

    ' The catalog views a FROM clause can read.
    Private Function Source(n As String) As Rows
        Dim r As Rows
        If Same(n, "sys.databases") Then
            ' Only three of sys.databases' columns are given, and database_id is the list position
            ' plus one, so the first database the script creates gets 2, which SQL Server keeps
            ' for tempdb.
            r = New Rows("name", "database_id#", "state_desc")
            For i = 0 To Databases.Count - 1
                r.Add(Databases(i).Name, i + 1, If(Databases(i).Online, "ONLINE", "OFFLINE"))
            Next
        ElseIf Same(n, "INFORMATION_SCHEMA.COLUMNS") Then
            ' Only twelve of the view's columns are given, and the precision, radix and scale
            ' columns are always NULL, where SQL Server fills them for numeric and date types.
            r = New Rows("TABLE_CATALOG", "TABLE_SCHEMA", "TABLE_NAME", "COLUMN_NAME", "ORDINAL_POSITION#", "DATA_TYPE",
                         "CHARACTER_MAXIMUM_LENGTH#", "CHARACTER_OCTET_LENGTH#", "NUMERIC_PRECISION#",
                         "NUMERIC_PRECISION_RADIX#", "NUMERIC_SCALE#", "DATETIME_PRECISION#")
            For Each tb In CurDb().Objects.Where(Function(x) x.IsTable)
                For i = 0 To tb.Columns.Count - 1
                    Dim c = tb.Columns(i)
                    Dim octets = c.Length
                    If octets IsNot Nothing AndAlso CInt(octets) > 0 AndAlso c.TypeName.StartsWith("n") Then octets = CInt(octets) * 2
                    r.Add(Db, "dbo", tb.Name, c.Name, i + 1, c.TypeName, c.Length, octets, Nothing, Nothing, Nothing, Nothing)
                Next
            Next
        Else
            Throw New SqlErr(208, 16, "Invalid object name '" & n & "'.")
        End If
        Return r
    End Function

    Private Function Column(n As String, src As Rows) As Integer
        Dim i = If(src Is Nothing, -1, Array.FindIndex(src.Names, Function(x) Same(x, n)))
        If i < 0 Then Throw New SqlErr(207, 16, "Invalid column name '" & n & "'.")
        Return i
    End Function

    ' Checks an expression and tells whether it gives an int (else nvarchar).
    Private Function IsIntExpr(e As Expression, src As Rows) As Boolean
        Select Case e.Kind
            Case "C"c : Return src.IsInt(Column(e.Name, src))
            Case "F"c
                If Array.IndexOf({"HAS_DBACCESS", "OBJECT_ID", "COLUMNPROPERTY"}, e.Name) < 0 Then
                    Throw New SqlErr(195, 15, "'" & e.Name & "' is not a recognized built-in function name.")
                End If
                e.Args.ForEach(Sub(a) IsIntExpr(a, src))
                Return True
        End Select
        Dim v = Eval(e, src, Nothing)
        Return v Is Nothing OrElse TypeOf v Is Integer
    End Function

    Private Function Eval(e As Expression, src As Rows, row As Object()) As Object
        Select Case e.Kind
            Case "L"c : Return e.Value
            Case "C"c : Return row(Column(e.Name, src))
            Case "V"c
                If Pars Is Nothing OrElse Not Pars.ContainsKey(e.Name) Then
                    Throw New SqlErr(137, 15, "Must declare the scalar variable """ & e.Name & """.", 2)
                End If
                Return Pars(e.Name)
        End Select
        Dim a = e.Args.Select(Function(x) Eval(x, src, row)).ToList()
        If a.Contains(Nothing) Then Return Nothing
        Select Case e.Name & "/" & a.Count
            Case "HAS_DBACCESS/1"
                Dim d = FindDb(CStr(a(0)))
                If d Is Nothing Then Return Nothing
                Return If(d.Online, 1, 0)
            Case "OBJECT_ID/1"
                ' Only the last part of a dotted name is looked up, and always in the current
                ' database, so a database prefix that SQL Server would follow is ignored here.
                Dim o = CurDb().Find(CStr(a(0)).Split("."c).Last().Trim("["c, "]"c))
                If o Is Nothing Then Return Nothing
                Return o.Id
            Case "COLUMNPROPERTY/3"
                Dim o = CurDb().Objects.Find(Function(x) x.IsTable AndAlso x.Id = CInt(a(0)))
                ' Only the IsComputed property is answered; the other COLUMNPROPERTY properties
                ' give NULL here.
                If o Is Nothing OrElse Not Same(CStr(a(2)), "IsComputed") Then Return Nothing
                Dim c = o.Columns.Find(Function(x) Same(x.Name, CStr(a(1))))
                If c Is Nothing Then Return Nothing
                Return If(c.IsComputed, 1, 0)
        End Select
        Throw New SqlErr(174, 15, "The " & e.Name.ToLowerInvariant() & " function requires another number of arguments.")
    End Function

    Private Shared Function Equal(a As Object, b As Object) As Boolean
        If a Is Nothing OrElse b Is Nothing Then Return False
        ' An int compared with a string is compared as text without regard to case, so '01' = 1 is
        ' false here, while SQL Server converts the string to int and finds them equal.
        If TypeOf a Is String OrElse TypeOf b Is String Then Return Same(a.ToString(), b.ToString())
        Return CLng(a) = CLng(b)
    End Function

    Public Shared Function Tokenize(s As String) As List(Of Tok)
        Dim r As New List(Of Tok), i = 0
        While i < s.Length
            Dim c = s(i)
            Dim nx = If(i + 1 < s.Length, s(i + 1), " "c)
            If Char.IsWhiteSpace(c) Then
                i += 1
            ElseIf c = "-"c AndAlso nx = "-"c Then
                i = s.IndexOf(vbLf, i)
                If i < 0 Then i = s.Length
            ElseIf c = "/"c AndAlso nx = "*"c Then
                i = s.IndexOf("*/", i + 2)
                i = If(i < 0, s.Length, i + 2)
            Else
                Dim t As New Tok With {.Pos = i}
                If "[""'".IndexOf(c) >= 0 OrElse ((c = "N"c OrElse c = "n"c) AndAlso nx = "'"c) Then
                    If nx = "'"c AndAlso c <> "'"c Then i += 1 : c = "'"c
                    Dim close = If(c = "["c, "]"c, c)
                    t.Kind = If(c = "'"c, "S"c, "Q"c)
                    Dim sb As New StringBuilder
                    i += 1
                    Do
                        Dim j = s.IndexOf(close, i)
                        If j < 0 Then Throw New SqlErr(105, 15, "Unclosed quotation mark after the character string '" & s.Substring(i) & "'.")
                        sb.Append(s, i, j - i)
                        i = j + 1
                        If i >= s.Length OrElse s(i) <> close Then Exit Do
                        sb.Append(close) : i += 1
                    Loop
                    t.Text = sb.ToString()
                ElseIf Char.IsLetterOrDigit(c) OrElse "_@#$".IndexOf(c) >= 0 Then
                    Dim j = i
                    While j < s.Length AndAlso (Char.IsLetterOrDigit(s(j)) OrElse "_@#$".IndexOf(s(j)) >= 0)
                        j += 1
                    End While
                    t.Text = s.Substring(i, j - i)
                    t.Kind = If(c = "@"c, "V"c, If(Char.IsDigit(c), "N"c, "W"c))
                    i = j
                Else
                    t.Kind = "P"c : t.Text = c : i += 1
                End If
                r.Add(t)
            End If
        End While
        Return r
    End Function
End Class
