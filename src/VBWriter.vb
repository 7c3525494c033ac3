''' <summary>
''' Generates Visual Basic source text from a table name, its column names and their SQL Server type
''' names. WriteVB emits a Data namespace class with one backing field and property per column.
''' WriteDataLayer emits a DataAccess class whose shared methods call stored procedures through
''' SqlClient and fill or read those Data objects, so both must be given the same table and columns
''' for the generated names to line up. Both build text in a StringBuilder, indent it with Tab, and
''' map SQL type names through GetVBDataType and GetConvertDataType, which must stay in step. The
''' select-by-id, update and delete methods are emitted only when at least one primary key column is
''' given.
''' </summary>
Public Class VBWriter

#Region "Write VB class file"

    ''' <summary>
    ''' Columns and ColumnDataTypes are parallel arrays: item i of one describes item i of the
    ''' other. Table and every column name must be non-empty, or Substring(0, 1) throws. Spaces are
    ''' stripped from the names, so "Zip Code" gives the property ZipCode.
    ''' </summary>
    Public Shared Function WriteVB(ByVal Table As String, ByVal Columns As String(), ByVal ColumnDataTypes As String()) As String
        Dim sbCode As New System.Text.StringBuilder
        Dim i As Integer
        Dim datatype As String

        With sbCode
            .AppendLine("Namespace Data")
            .AppendLine(Tab(1) & "Public Class " & Table.Substring(0, 1).ToUpper & Table.Substring(1))

            For i = 0 To Columns.Length - 1
                ' The field name is an underscore, the lowercased first letter of the VB type,
                ' then the column name with a capital first letter and no spaces; for "zip code"
                ' of type int this gives _iZipcode. The same expression is rebuilt in the getter
                ' and setter below, so all three places must change together.
                sbCode.AppendLine(Tab(2) & "Private _" & GetVBDataType(ColumnDataTypes(i)).Substring(0, 1).ToLower & Columns(i).Substring(0, 1).ToUpper & Columns(i).Substring(1).Replace(" ", "") & " As " & GetVBDataType(ColumnDataTypes(i)))
            Next
            .AppendLine()

            .AppendLine(Tab(2) & "Public Sub New()")
            .AppendLine(Tab(2) & "End Sub")
            .AppendLine()

            For i = 0 To Columns.Length - 1
                datatype = GetVBDataType(ColumnDataTypes(i))
                ' The property name drops spaces without capitalising later words, so "zip code"
                ' becomes Zipcode, and WriteDataLayer's Capitalletter(column without spaces)
                ' produces the same name.
                .AppendLine(Tab(2) & "Public Property " & Columns(i).Substring(0, 1).ToUpper & Columns(i).Substring(1).Replace(" ", "") & "() As " & datatype)
                .AppendLine(Tab(3) & "Get")
                .AppendLine(Tab(4) & "Return _" & datatype.Substring(0, 1).ToLower & Columns(i).Substring(0, 1).ToUpper & Columns(i).Substring(1).Replace(" ", ""))
                .AppendLine(Tab(3) & "End Get")
                .AppendLine(Tab(3) & "Set(ByVal Value As " & datatype & ")")
                .AppendLine(Tab(4) & "_" & datatype.Substring(0, 1).ToLower & Columns(i).Substring(0, 1).ToUpper & Columns(i).Substring(1).Replace(" ", "") & " = Value")
                .AppendLine(Tab(3) & "End Set")
                .AppendLine(Tab(2) & "End Property")
                .AppendLine()
            Next

            .AppendLine(Tab(1) & "End Class")
            .AppendLine("End Namespace")
        End With

        Return sbCode.ToString()
    End Function
#End Region

#Region "Writes database datalayer class file"

    Public Shared Function WriteDataLayer(ByVal Database As String, ByVal Table As String, ByVal primaryKeyColumn As String(), ByVal primaryKeyDataType As String(), ByVal Columns As String(), ByVal ColumnDataTypes As String(), ByVal AutoCalculatedColumns As String()) As String

        Dim sbCode As New System.Text.StringBuilder
        Dim i As Integer, j As Integer, k As Integer, l As Integer, m As Integer

        With sbCode
            .AppendLine("Imports System.Data.SqlClient")
            .AppendLine()
            .AppendLine("Namespace DataAccess")
            ' The class is NotInheritable and gets the private constructor emitted below, so
            ' callers use only its shared methods.
            .AppendLine(Tab(1) & "Public NotInheritable Class " & Capitalletter(Table))
            .AppendLine()

            .AppendLine(Tab(2) & "Private Shared Function connectionstring() As String")
            ' The generated project must have a settings entry named exactly as the Database
            ' argument, because the connection string is read from it.
            .AppendLine(Tab(3) & "Return My.Settings." & Database)
            .AppendLine(Tab(2) & "End Function")
            .AppendLine()

            .AppendLine(Tab(2) & "Private Sub New()")
            .AppendLine(Tab(2) & "End Sub")
            .AppendLine()

            .AppendLine(Tab(2) & "Public Shared Function SelectAll" & Capitalletter(Table) & "() As List(Of Data." & Capitalletter(Table) & ")")
            .AppendLine(Tab(3) & "Dim l" & Capitalletter(Table) & " As New List(Of Data." & Capitalletter(Table) & ")")
            ' The stored procedure name comes from a setting in this program in which each "§" is
            ' replaced by the raw table name; for example, a setting "sel§" with table "Orders"
            ' gives "selOrders".
            .AppendLine(Tab(3) & "Dim command As New SqlCommand(""" & My.Settings.spselectall.Replace("§", Table) & """, New SqlConnection(connectionstring))")
            .AppendLine()
            .AppendLine(Tab(3) & "Command.CommandType = CommandType.StoredProcedure")
            .AppendLine(Tab(3) & "Command.Connection.Open()")
            ' CloseConnection makes closing the reader also close the connection, which is why the
            ' generated code calls only reader.Close() afterwards.
            .AppendLine(Tab(3) & "Dim reader As SqlDataReader = Command.ExecuteReader(CommandBehavior.CloseConnection)")
            .AppendLine()
            .AppendLine(Tab(3) & "While reader.Read")
            ' The row variable is the table's first letter in lowercase, so table "Customer" gives
            ' a variable named c.
            .AppendLine(Tab(4) & "Dim " & Table.ToLower.Substring(0, 1) & " As New Data." & Capitalletter(Table))
            .AppendLine()
            .AppendLine(Tab(4) & "With " & Table.ToLower.Substring(0, 1))
            For i = 0 To Columns.Length - 1
                ' reader.Item is read by the column name as stored, spaces included, while the
                ' property name has them removed. A DBNull becomes Nothing before conversion, so a
                ' null int becomes 0, a null bit False, a null datetime Date.MinValue, and a null
                ' string stays Nothing.
                .AppendLine(Tab(5) & "." & Capitalletter(Columns(i).Replace(" ", "")) & " = " & GetConvertDataType(ColumnDataTypes(i)) & "(If(IsDBNull(reader.Item(""" & Columns(i) & """)), Nothing, reader.Item(""" & Columns(i) & """)))")
            Next
            .AppendLine(Tab(4) & "End With")
            .AppendLine()
            .AppendLine(Tab(4) & "l" & Capitalletter(Table) & ".Add(" & Table.ToLower.Substring(0, 1) & ")")
            .AppendLine(Tab(3) & "End While")
            .AppendLine(Tab(3) & "reader.Close()")
            .AppendLine()
            .AppendLine(Tab(3) & "Return l" & Capitalletter(Table))
            .AppendLine(Tab(2) & "End Function")
            .AppendLine()

            If primaryKeyColumn.Length > 0 Then
                ' Only the first key column becomes the lookup parameter, even when several are
                ' passed.
                .AppendLine(Tab(2) & "Public Shared Function Select" & Capitalletter(Table) & "ById(ByVal " & primaryKeyColumn(0).Replace(" ", "") & " As " & GetVBDataType(primaryKeyDataType(0)) & ") As Data." & Capitalletter(Table))
                .AppendLine(Tab(3) & "Dim " & Table.ToLower.Substring(0, 1) & " As New Data." & Capitalletter(Table))
                .AppendLine(Tab(3) & "Dim command As New SqlCommand(""" & My.Settings.spselectbyid.Replace("§", Table) & """, New SqlConnection(connectionstring))")
                .AppendLine()
                .AppendLine(Tab(3) & "Command.CommandType = CommandType.StoredProcedure")
                ' Parameter names are "@" plus the column name without its spaces, so they must
                ' match the stored procedure's parameter names.
                .AppendLine(Tab(3) & "Command.Parameters.AddWithValue(""@" & primaryKeyColumn(0).Replace(" ", "") & """, " & primaryKeyColumn(0).Replace(" ", "") & ")")
                .AppendLine(Tab(3) & "Command.Connection.Open()")
                .AppendLine(Tab(3) & "Dim reader As SqlDataReader = Command.ExecuteReader(CommandBehavior.CloseConnection)")
                .AppendLine()
                ' Every returned row is copied into the same object, so the last row wins, and
                ' with no rows the method returns the new object with its default property values.
                .AppendLine(Tab(3) & "While reader.Read")
                .AppendLine(Tab(4) & "With " & Table.ToLower.Substring(0, 1))
                For i = 0 To Columns.Length - 1
                    .AppendLine(Tab(5) & "." & Capitalletter(Columns(i).Replace(" ", "")) & " = " & GetConvertDataType(ColumnDataTypes(i)) & "(If(IsDBNull(reader.Item(""" & Columns(i) & """)), Nothing, reader.Item(""" & Columns(i) & """)))")
                Next
                .AppendLine(Tab(4) & "End With")
                .AppendLine(Tab(3) & "End While")
                .AppendLine(Tab(3) & "reader.Close()")
                .AppendLine()
                .AppendLine(Tab(3) & "Return " & Table.ToLower.Substring(0, 1))
                .AppendLine(Tab(2) & "End Function")
                .AppendLine()
            End If

            .AppendLine(Tab(2) & "Public Shared Function Insert" & Capitalletter(Table) & "(ByVal " & Capitalletter(Table) & " As Data." & Capitalletter(Table) & ") As Integer")
            .AppendLine(Tab(3) & "Dim c As New Data." & Capitalletter(Table))
            .AppendLine(Tab(3) & "Dim iResult As Integer")
            .AppendLine(Tab(3) & "Dim command As New SqlCommand(""" & My.Settings.spinsert.Replace("§", Table) & """, New SqlConnection(connectionstring))")
            .AppendLine()
            .AppendLine(Tab(3) & "Command.CommandType = CommandType.StoredProcedure")
            .AppendLine(Tab(3) & "With Command.Parameters")
            For j = 0 To Columns.Length - 1
                ' Timestamp columns, the key (identity) columns and the auto-calculated columns are
                ' left out because the server fills them. The match uses Array.IndexOf, so names
                ' must be equal exactly, including case.
                If ColumnDataTypes(j) <> "timestamp" And Array.IndexOf(AutoCalculatedColumns, Columns(j)) = -1 And Array.IndexOf(primaryKeyColumn, Columns(j)) = -1 Then
                    ' The property is referenced by the column name with spaces removed but not
                    ' capitalised; this still binds because Visual Basic names are
                    ' case-insensitive.
                    .AppendLine(Tab(4) & ".AddWithValue(""@" & Columns(j).Replace(" ", "") & """, " & Capitalletter(Table) & "." & Columns(j).Replace(" ", "") & ")")
                End If
            Next
            ' The ReturnValue parameter receives the procedure's RETURN status, which is only
            ' available after ExecuteNonQuery, so the read below must come after execution.
            .AppendLine(Tab(4) & ".Add(""@RETURN_VALUE"", SqlDbType.Int).Direction = ParameterDirection.ReturnValue")
            .AppendLine(Tab(3) & "End With")
            .AppendLine(Tab(3) & "Command.Connection.Open()")
            .AppendLine(Tab(3) & "Command.ExecuteNonQuery()")
            .AppendLine(Tab(3) & "iResult = CInt(Command.Parameters(""@RETURN_VALUE"").Value)")
            ' No reader is involved here, so the connection has to be closed explicitly.
            .AppendLine(Tab(3) & "Command.Connection.Close()")
            .AppendLine()
            .AppendLine(Tab(3) & "Return iResult")
            .AppendLine(Tab(2) & "End Function")

            If primaryKeyColumn.Length > 0 Then
                .AppendLine()
                ' The parameter is named with the table as given, while the body refers to it
                ' through Capitalletter(Table); the two differ only in case, which Visual Basic
                ' ignores.
                .AppendLine(Tab(2) & "Public Shared Function Update" & Capitalletter(Table) & "(ByVal " & Table & " As Data." & Capitalletter(Table) & ") As Integer")
                .AppendLine(Tab(3) & "Dim c As New " & Capitalletter(Table))
                .AppendLine(Tab(3) & "Dim iResult As Integer")
                .AppendLine(Tab(3) & "Dim command As New SqlCommand(""" & My.Settings.spupdate.Replace("§", Table) & """, New SqlConnection(connectionstring))")
                .AppendLine()
                .AppendLine(Tab(3) & "Command.CommandType = CommandType.StoredProcedure")
                .AppendLine(Tab(3) & "With Command.Parameters")
                For k = 0 To Columns.Length - 1
                    ' Unlike insert, update keeps key and timestamp columns as parameters and
                    ' excludes only auto-calculated ones, matched by exact, case-sensitive name.
                    If Array.IndexOf(AutoCalculatedColumns, Columns(k)) = -1 Then
                        .AppendLine(Tab(4) & ".AddWithValue(""@" & Columns(k).Replace(" ", "") & """, " & Capitalletter(Table) & "." & Columns(k).Replace(" ", "") & ")")
                    End If
                Next
                .AppendLine(Tab(4) & ".Add(""@RETURN_VALUE"", SqlDbType.Int).Direction = ParameterDirection.ReturnValue")
                .AppendLine(Tab(3) & "End With")
                .AppendLine(Tab(3) & "Command.Connection.Open()")
                .AppendLine(Tab(3) & "Command.ExecuteNonQuery()")
                .AppendLine(Tab(3) & "iResult = CInt(Command.Parameters(""@RETURN_VALUE"").Value)")
                .AppendLine(Tab(3) & "Command.Connection.Close()")
                .AppendLine()
                .AppendLine(Tab(3) & "Return iResult")
                .AppendLine(Tab(2) & "End Function")
                .AppendLine()

                .Append(Tab(2) & "Public Shared Sub Delete" & Capitalletter(Table) & "(")
                ' A separator is appended after every key except the last, so keys OrderId int and
                ' LineNo int give "(ByVal OrderId As Integer, ByVal LineNo As Integer)".
                For l = 0 To primaryKeyColumn.Length - 1
                    .Append("ByVal " & primaryKeyColumn(l).Replace(" ", "") & " As " & GetVBDataType(primaryKeyDataType(l)))
                    If l < primaryKeyColumn.Length - 1 Then
                        .Append(", ")
                    End If
                Next
                .AppendLine(")")
                .AppendLine(Tab(3) & "Dim command As New SqlCommand(""" & My.Settings.spdelete.Replace("§", Table) & """, New SqlConnection(connectionstring))")
                .AppendLine()
                .AppendLine(Tab(3) & "With command")
                .AppendLine(Tab(4) & ".CommandType = CommandType.StoredProcedure")
                ' One parameter per key column, in the same order as the method signature, each
                ' named "@" plus the key without spaces.
                For m = 0 To primaryKeyColumn.Length - 1
                    .AppendLine(Tab(4) & ".Parameters.AddWithValue(""@" & primaryKeyColumn(m).Replace(" ", "") & """, " & primaryKeyColumn(m).Replace(" ", "") & ")")
                Next
                .AppendLine(Tab(4) & ".Connection.Open()")
                .AppendLine(Tab(4) & ".ExecuteNonQuery()")
                .AppendLine(Tab(4) & ".Connection.Close()")
                .AppendLine(Tab(3) & "End With")
                .AppendLine(Tab(2) & "End Sub")
            End If

            .AppendLine(Tab(1) & "End Class")
            .AppendLine("End Namespace")
        End With

        Return sbCode.ToString()
    End Function
#End Region

#Region "Helpers"

    ''' <summary>
    ''' Unrecognised SQL type names fall through to String. Each case here has a matching conversion
    ''' in GetConvertDataType, for example bit gives Boolean and CBool, so a type added to one
    ''' function must be added to the other.
    ''' </summary>
    Private Shared Function GetVBDataType(ByVal Datatype As String) As String
        Select Case Datatype
            Case "bit" : Return "Boolean"
            Case "nvarchar", "ntext", "text", "char", "nchar", "varchar" : Return "String"
            Case "int", "smallint", "tinyint" : Return "Integer"
            Case "smalldatetime", "datetime" : Return "Date"
            Case "money" : Return "Decimal"
            Case "timestamp", "varbinary" : Return "Object"
            Case Else : Return "String"
        End Select
    End Function

    ''' <summary>
    ''' The conversion is wrapped around the nullable reader value, so the function chosen here must
    ''' accept Nothing as input.
    ''' </summary>
    Private Shared Function GetConvertDataType(ByVal Datatype As String) As String
        Select Case Datatype
            Case "bit" : Return "CBool"
            Case "nvarchar", "ntext", "text", "char", "nchar", "varchar" : Return "CStr"
            Case "int", "smallint", "tinyint" : Return "CInt"
            Case "smalldatetime", "datetime" : Return "CDate"
            Case "money" : Return "CDec"
            Case "timestamp", "varbinary" : Return "CObj"
            Case Else : Return "CStr"
        End Select
    End Function

    ''' <summary>
    ''' Builds one tab character per indentation level; a number of zero or less returns an empty
    ''' string.
    ''' </summary>
    Private Shared Function Tab(ByVal number As Integer) As String
        Tab = ""
        For i As Integer = 1 To number
            Tab = Tab & vbTab
        Next
    End Function

    ''' <summary>
    ''' Only the first character is upper-cased and the rest is kept as is, so "customer orders"
    ''' becomes "Customer orders". An empty word makes Substring throw.
    ''' </summary>
    Private Shared Function Capitalletter(ByVal word As String) As String
        Capitalletter = word.Substring(0, 1).ToUpper & word.Substring(1)
    End Function
#End Region

End Class
