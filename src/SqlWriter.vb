' Generates T-SQL CREATE PROCEDURE scripts for one table: select-all, select by key, select by any
' column, insert, update and delete. A caller first fills in the table name, the key columns, the
' non-key columns with their data types, the computed columns and whether the key is an identity.
' It can then call any of the statement functions. Each one reads that state and returns the whole
' script as a string without changing anything. Column names are bracketed only when they contain
' a space, and parameter names are the column names with spaces removed. All procedure names
' except the by-column one come from application settings, with "§" replaced by the table name.
Imports System.Text

''' <summary>
''' The table is described by parallel arrays: entry i of PrimaryKeyColumn goes with entry i of
''' PrimaryKeyDataType, and entry i of Columns goes with entry i of ColumnDataTypes, so each pair
''' must have the same length. Every array must be assigned before a statement function runs,
''' because each one reads Length or indexes them directly; an empty array stands for none.
''' </summary>
Public Class SqlWriter

    Private _sTable As String
    Private _sPrimaryKeyColumn() As String
    Private _sPrimaryKeyDataType() As String
    ''' <summary>
    ''' Holds non-key columns only. The generators write key columns from PrimaryKeyColumn
    ''' separately, so a key listed here as well would appear twice.
    ''' </summary>
    Private _sColumns() As String
    Private _sColumnDataTypes() As String
    ''' <summary>
    ''' Entries are matched against Columns by exact, case-sensitive comparison through
    ''' Array.IndexOf. A matching column gets no insert parameter, no insert value, no update
    ''' parameter and no SET entry.
    ''' </summary>
    Private _sAutoCalculatedColumns() As String
    ''' <summary>
    ''' When True, InsertStatement leaves the key columns out of its parameters, column list and
    ''' VALUES, so the database supplies them. Only InsertStatement reads this flag.
    ''' </summary>
    Private _bHasIdentity As Boolean

    Public Property Table() As String
        Get
            Return _sTable
        End Get
        Set(ByVal Value As String)
            _sTable = Value
        End Set
    End Property

    Public Property PrimaryKeyColumn() As String()
        Get
            Return _sPrimaryKeyColumn
        End Get
        Set(ByVal Value As String())
            _sPrimaryKeyColumn = Value
        End Set
    End Property

    Public Property PrimaryKeyDataType() As String()
        Get
            Return _sPrimaryKeyDataType
        End Get
        Set(ByVal Value As String())
            _sPrimaryKeyDataType = Value
        End Set
    End Property

    Public Property HasIdentity() As Boolean
        Get
            Return _bHasIdentity
        End Get
        Set(ByVal Value As Boolean)
            _bHasIdentity = Value
        End Set
    End Property

    Public Property Columns() As String()
        Get
            Return _sColumns
        End Get
        Set(ByVal value As String())
            _sColumns = value
        End Set
    End Property

    Public Property ColumnDataTypes() As String()
        Get
            Return _sColumnDataTypes
        End Get
        Set(ByVal Value As String())
            _sColumnDataTypes = Value
        End Set
    End Property

    Public Property AutoCalculatedColumns() As String()
        Get
            Return _sAutoCalculatedColumns
        End Get
        Set(ByVal Value As String())
            _sAutoCalculatedColumns = Value
        End Set
    End Property

    ''' <summary>
    ''' Builds a procedure with no parameters that returns every key column followed by every
    ''' non-key column of the table.
    ''' </summary>
    Public Function SelectAllStatement() As String
        Dim sSQLcode As New StringBuilder
        With sSQLcode
            .AppendLine("CREATE PROCEDURE " & My.Settings.spselectall.Replace("§", Table))
            .AppendLine("AS")
            .AppendLine("BEGIN")
            .Append(vbTab & "SELECT ")
            ' The last key column ends the line only when there are no non-key columns. Otherwise
            ' it is followed by ", " so the Columns loop continues the same list. Example: keys
            ' {"Id"} and Columns {"Order Date"} give "SELECT Id, [Order Date]".
            For i As Integer = 0 To PrimaryKeyColumn.Length - 1
                If i = PrimaryKeyColumn.Length - 1 And Columns.Length = 0 Then
                    .AppendLine(FormatColumnName(PrimaryKeyColumn(i)))
                Else
                    .Append(FormatColumnName(PrimaryKeyColumn(i)) & ", ")
                End If
            Next
            For i As Integer = 0 To Columns.Length - 1
                If i = Columns.Length - 1 Then
                    .AppendLine(FormatColumnName(Columns(i)))
                Else
                    .Append(FormatColumnName(Columns(i)) & ", ")
                End If
            Next
            .AppendLine(vbTab & "FROM " & _sTable)
            .AppendLine("END")
        End With
        Return sSQLcode.ToString
    End Function

    ''' <summary>
    ''' Only the first key column becomes the parameter and the filter. With a composite key, the
    ''' WHERE clause therefore tests just PrimaryKeyColumn(0), while the select list still includes
    ''' every column.
    ''' </summary>
    Public Function SelectByIdStatement() As String
        Dim sSQLcode As New StringBuilder
        With sSQLcode
            .AppendLine("CREATE PROCEDURE " & My.Settings.spselectbyid.Replace("§", Table))
            .AppendLine("(")
            .AppendLine(vbTab & "@" & _sPrimaryKeyColumn(0).Replace(" ", "") & " " & _sPrimaryKeyDataType(0))
            .AppendLine(")")
            .AppendLine("AS")
            .AppendLine("BEGIN")
            .Append(vbTab & "SELECT ")
            For i As Integer = 0 To PrimaryKeyColumn.Length - 1
                If i = PrimaryKeyColumn.Length - 1 And Columns.Length = 0 Then
                    .AppendLine(FormatColumnName(PrimaryKeyColumn(i)))
                Else
                    .Append(FormatColumnName(PrimaryKeyColumn(i)) & ", ")
                End If
            Next
            For i As Integer = 0 To Columns.Length - 1
                If i = Columns.Length - 1 Then
                    .AppendLine(FormatColumnName(Columns(i)))
                Else
                    .Append(FormatColumnName(Columns(i)) & ", ")
                End If
            Next
            .AppendLine(vbTab & "FROM " & Table)
            .AppendLine(vbTab & "WHERE " & FormatColumnName(_sPrimaryKeyColumn(0)) & " = @" & _sPrimaryKeyColumn(0).Replace(" ", ""))
            .AppendLine("END")
        End With
        Return sSQLcode.ToString
    End Function

    Public Function SelectByColumnStatement(ByVal procedurename As String, ByVal column As String, ByVal columndatatype As String) As String
        Dim sSQLcode As New StringBuilder
        With sSQLcode
            .AppendLine("CREATE PROCEDURE " & procedurename)
            .AppendLine("(")
            .AppendLine(vbTab & "@" & column.Replace(" ", "") & " " & columndatatype)
            .AppendLine(")")
            .AppendLine("AS")
            .AppendLine("BEGIN")
            .Append(vbTab & "SELECT ")
            For i As Integer = 0 To PrimaryKeyColumn.Length - 1
                If i = PrimaryKeyColumn.Length - 1 And Columns.Length = 0 Then
                    .AppendLine(FormatColumnName(PrimaryKeyColumn(i)))
                Else
                    .Append(FormatColumnName(PrimaryKeyColumn(i)) & ", ")
                End If
            Next
            For i As Integer = 0 To Columns.Length - 1
                If i = Columns.Length - 1 Then
                    .AppendLine(FormatColumnName(Columns(i)))
                Else
                    .Append(FormatColumnName(Columns(i)) & ", ")
                End If
            Next
            .AppendLine(vbTab & "FROM " & Table)
            .AppendLine(vbTab & "WHERE " & FormatColumnName(column) & " = @" & column.Replace(" ", ""))
            .AppendLine("END")
        End With
        Return sSQLcode.ToString
    End Function

    Public Function InsertStatement() As String
        Dim sSQLcode As New StringBuilder
        With sSQLcode
            .AppendLine("CREATE PROCEDURE " & My.Settings.spinsert.Replace("§", Table))
            .Append("(")
            ' The parameters are the non-key columns, minus computed ones and timestamp columns,
            ' and, when the key is not an identity, the key columns after them. The column list
            ' and VALUES list below follow the same rule. A comma comes before every entry but the
            ' one written right after "(".
            For u As Integer = 0 To Columns.Length - 1
                If FindTimestamp(ColumnDataTypes(u)) = False And Array.IndexOf(AutoCalculatedColumns, Columns(u)) = -1 Then
                    If .ToString.EndsWith("(") Then
                        .Append(vbCrLf & vbTab & "@" & Columns(u).Replace(" ", "") & vbTab & ColumnDataTypes(u))
                    Else
                        .Append("," & vbCrLf & vbTab & "@" & Columns(u).Replace(" ", "") & vbTab & ColumnDataTypes(u))
                    End If
                End If
            Next
            If Not HasIdentity Then 'Primary Key Column is not identity column
                For u As Integer = 0 To PrimaryKeyColumn.Length - 1
                    If .ToString.EndsWith("(") Then
                        .Append(vbCrLf & vbTab & "@" & PrimaryKeyColumn(u).Replace(" ", "") & vbTab & PrimaryKeyDataType(u))
                    Else
                        .Append("," & vbCrLf & vbTab & "@" & PrimaryKeyColumn(u).Replace(" ", "") & vbTab & PrimaryKeyDataType(u))
                    End If
                Next
            End If
            ' Ends the last parameter line. If every column is skipped and the key is an identity,
            ' the parentheses enclose nothing.
            .AppendLine()
            .AppendLine(")")
            .AppendLine("AS")
            .AppendLine("BEGIN")
            .AppendLine(vbTab & "INSERT INTO " & Table)
            .Append(vbTab & vbTab & "(")
            For u As Integer = 0 To Columns.Length - 1
                If FindTimestamp(ColumnDataTypes(u)) = False And Array.IndexOf(AutoCalculatedColumns, Columns(u)) = -1 Then
                    If .ToString.EndsWith("(") Then
                        .Append(FormatColumnName(Columns(u)))
                    Else
                        .Append(", " & FormatColumnName(Columns(u)))
                    End If
                End If
            Next
            If Not HasIdentity Then 'Primary Key Column is not identity column
                For u As Integer = 0 To PrimaryKeyColumn.Length - 1
                    If .ToString.EndsWith("(") Then
                        .Append(FormatColumnName(PrimaryKeyColumn(u)))
                    Else
                        .Append(", " & FormatColumnName(PrimaryKeyColumn(u)))
                    End If
                Next
            End If
            .AppendLine(")")
            .AppendLine(vbTab & "VALUES")
            .Append(vbTab & vbTab & "(")
            For u As Integer = 0 To Columns.Length - 1
                If FindTimestamp(ColumnDataTypes(u)) = False And Array.IndexOf(AutoCalculatedColumns, Columns(u)) = -1 Then
                    If .ToString.EndsWith("(") Then
                        .Append("@" & Columns(u).Replace(" ", ""))
                    Else
                        .Append(", @" & Columns(u).Replace(" ", ""))
                    End If
                End If
            Next
            If Not HasIdentity Then 'Primary Key Column is not identity column
                For u As Integer = 0 To PrimaryKeyColumn.Length - 1
                    If .ToString.EndsWith("(") Then
                        .Append("@" & PrimaryKeyColumn(u).Replace(" ", ""))
                    Else
                        .Append(", @" & PrimaryKeyColumn(u).Replace(" ", ""))
                    End If
                Next
            End If
            .AppendLine(")")
            .AppendLine()
            ' Hands back the identity value produced in this scope as the procedure's return
            ' status.
            .AppendLine(vbTab & "RETURN SCOPE_IDENTITY()")
            .AppendLine("END")
        End With
        Return sSQLcode.ToString
    End Function

    ''' <summary>
    ''' Builds an update procedure keyed on all key columns. When any column has type timestamp, the
    ''' procedure first checks that a row with the given key still carries the timestamp value the
    ''' caller passed. If no such row exists, it returns -1 before the UPDATE runs.
    ''' </summary>
    Public Function UpdateStatement() As String
        Dim sSQLcode As New StringBuilder
        With sSQLcode
            .AppendLine("CREATE PROCEDURE " & My.Settings.spupdate.Replace("§", Table))
            .AppendLine("(")
            ' Key parameters after the first are joined by "," and a tab on the same line, while
            ' each non-key parameter starts a new line. Both loops put the comma first, so at
            ' least one key column must exist or the list would open with a stray comma.
            For i As Integer = 0 To PrimaryKeyColumn.Length - 1
                If i = 0 Then
                    .Append(vbTab & "@" & PrimaryKeyColumn(i).Replace(" ", "") & vbTab & PrimaryKeyDataType(i))
                Else
                    .Append("," & vbTab & "@" & PrimaryKeyColumn(i).Replace(" ", "") & vbTab & PrimaryKeyDataType(i))
                End If
            Next
            ' Unlike the insert, timestamp columns stay in the parameter list here, because the
            ' check below compares against them; only computed columns are left out.
            For i As Integer = 0 To Columns.Length - 1
                If Array.IndexOf(AutoCalculatedColumns, Columns(i)) = -1 Then
                    .Append("," & vbCrLf & vbTab & "@" & Columns(i).Replace(" ", "") & vbTab & ColumnDataTypes(i))
                End If
            Next
            .AppendLine()
            .AppendLine(")")
            .AppendLine("AS")
            .AppendLine("BEGIN")
            ' Example: key {"Id"}, Columns {"Name", "Row Ver"} with types {"varchar(20)",
            ' "timestamp"} give "IF NOT EXISTS (SELECT * FROM T WHERE Id = @Id AND [Row Ver] =
            ' @RowVer)" followed by "RETURN -1". The rest of the procedure is "SET Name = @Name"
            ' and "WHERE Id = @Id".
            If Array.Exists(ColumnDataTypes, AddressOf FindTimestamp) Then
                .Append(vbTab & "IF NOT EXISTS (SELECT * FROM " & Table & " WHERE ")
                For i As Integer = 0 To PrimaryKeyColumn.Length - 1
                    If i = PrimaryKeyColumn.Length - 1 Then
                        .Append(FormatColumnName(PrimaryKeyColumn(i)) & " = @" & PrimaryKeyColumn(i).Replace(" ", ""))
                    Else
                        .Append(FormatColumnName(PrimaryKeyColumn(i)) & " = @" & PrimaryKeyColumn(i).Replace(" ", "") & " AND ")
                    End If
                Next
                .Append(" AND ")
                ' FindIndex searches ColumnDataTypes, but the index is applied to Columns, which
                ' relies on the two arrays being parallel. Only the first timestamp column is
                ' checked.
                Dim l As Integer = Array.FindIndex(ColumnDataTypes, AddressOf FindTimestamp)
                .Append(FormatColumnName(Columns(l)) & " = @" & Columns(l).Replace(" ", ""))
                .AppendLine(")")
                .AppendLine(vbTab & vbTab & "RETURN -1")
                .AppendLine()
            End If
            .AppendLine(vbTab & "UPDATE " & Table)
            .Append(vbTab & "SET ")
            ' Key columns never reach the SET list because they are not in Columns. Timestamp
            ' columns and computed ones are skipped, and a comma comes before every entry but the
            ' first.
            For i As Integer = 0 To Columns.Length - 1
                If FindTimestamp(ColumnDataTypes(i)) = False And Array.IndexOf(AutoCalculatedColumns, Columns(i)) = -1 Then
                    ' The first-entry test holds only while nothing has followed "SET ". If every
                    ' column is skipped, the statement keeps an empty SET.
                    If .ToString.EndsWith("SET ") Then
                        .Append(FormatColumnName(Columns(i)) & " = @" & Columns(i).Replace(" ", ""))
                    Else
                        .Append(", " & FormatColumnName(Columns(i)) & " = @" & Columns(i).Replace(" ", ""))
                    End If
                End If
            Next
            .AppendLine()
            .Append(vbTab & "WHERE ")
            For i As Integer = 0 To PrimaryKeyColumn.Length - 1
                If i = PrimaryKeyColumn.Length - 1 Then
                    .AppendLine(FormatColumnName(PrimaryKeyColumn(i)) & " = @" & PrimaryKeyColumn(i).Replace(" ", ""))
                Else
                    .Append(FormatColumnName(PrimaryKeyColumn(i)) & " = @" & PrimaryKeyColumn(i).Replace(" ", "") & " AND ")
                End If
            Next
            .AppendLine("END")
        End With
        Return sSQLcode.ToString
    End Function

    Public Function DeleteStatement() As String
        Dim sSQLcode As New StringBuilder
        With sSQLcode
            .AppendLine("CREATE PROCEDURE " & My.Settings.spdelete.Replace("§", Table))
            .AppendLine("(")
            For i As Integer = 0 To PrimaryKeyColumn.Length - 1
                If i = PrimaryKeyColumn.Length - 1 Then
                    .AppendLine(vbTab & "@" & PrimaryKeyColumn(i).Replace(" ", "") & vbTab & PrimaryKeyDataType(i))
                Else
                    .AppendLine(vbTab & "@" & PrimaryKeyColumn(i).Replace(" ", "") & vbTab & PrimaryKeyDataType(i) & ",")
                End If
            Next
            .AppendLine(")")
            .AppendLine("AS")
            .AppendLine("BEGIN")
            .AppendLine(vbTab & "DELETE FROM " & Table)
            .Append(vbTab & "WHERE ")
            For i As Integer = 0 To PrimaryKeyColumn.Length - 1
                If i = PrimaryKeyColumn.Length - 1 Then
                    .AppendLine(FormatColumnName(PrimaryKeyColumn(i)) & " = @" & PrimaryKeyColumn(i).Replace(" ", ""))
                Else
                    .Append(FormatColumnName(PrimaryKeyColumn(i)) & " = @" & PrimaryKeyColumn(i).Replace(" ", "") & " AND ")
                End If
            Next
            .AppendLine("END")
        End With
        Return sSQLcode.ToString
    End Function

    ''' <summary>
    ''' Tests case-insensitively for the type name "timestamp", so "TimeStamp" also matches. Its
    ''' String-to-Boolean shape lets UpdateStatement pass it as the predicate for Array.Exists and
    ''' Array.FindIndex. Only that exact name matches, so a type such as "rowversion" is not treated
    ''' as a timestamp.
    ''' </summary>
    Private Shared Function FindTimestamp(ByVal s As String) As Boolean
        If s.ToLower = "timestamp" Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Brackets a name only when it contains a space. Example: "Order Date" becomes "[Order Date]",
    ''' while "Name" is returned unchanged. Names containing other characters are not bracketed.
    ''' </summary>
    Private Shared Function FormatColumnName(ByVal column As String) As String
        If column.IndexOf(" "c) = -1 Then
            Return column
        Else
            Return "[" + column + "]"
        End If
    End Function

End Class
