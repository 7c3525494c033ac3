Imports SQLgenerator

''' <summary>
''' The rules of SqlWriter and VBWriter that the program rests on: identity key, computed and timestamp
''' columns, nvarchar(MAX), a column name with a space, a table without a key and one whose key is
''' not an identity.
''' </summary>
Public Class WriterTests

    ''' <summary>
    ''' The column arrays are parallel by index, and the key is kept apart from Columns. FullName is
    ''' computed and timestamp is a timestamp column, so neither is written.
    ''' </summary>
    Private Shared Function CustomersWriter() As SqlWriter
        Return New SqlWriter With {.Table = "Customers", .HasIdentity = True,
            .PrimaryKeyColumn = {"CustomerId"}, .PrimaryKeyDataType = {"int"},
            .Columns = {"Name", "Notes", "Zip Code", "FullName", "timestamp"},
            .ColumnDataTypes = {"nvarchar(50)", "nvarchar(MAX)", "nvarchar(10)", "nvarchar(101)", "timestamp"},
            .AutoCalculatedColumns = {"FullName"}}
    End Function

    <Fact>
    Public Sub SqlWriterWithIdentityKeyComputedAndTimestampColumns()
        Dim writer As SqlWriter = CustomersWriter()

        Dim nl As String = Environment.NewLine
        ' SelectAll lists the key first, then every column in order, with the name that has a
        ' space bracketed.
        Assert.Equal("CREATE PROCEDURE sp_Customers_SelectAll" & nl & "AS" & nl & "BEGIN" & nl &
                     vbTab & "SELECT CustomerId, Name, Notes, [Zip Code], FullName, timestamp" & nl &
                     vbTab & "FROM Customers" & nl & "END" & nl, writer.SelectAllStatement)

        Dim byId As String = writer.SelectByIdStatement
        Assert.Contains(vbTab & "@CustomerId int", byId)
        Assert.Contains("WHERE CustomerId = @CustomerId", byId)

        Dim insert As String = writer.InsertStatement
        Assert.StartsWith("CREATE PROCEDURE sp_Customers_Insert", insert)
        ' Parameters are separated by a comma and vbCrLf, and each parameter name drops the space
        ' in its column name.
        Assert.Contains("@Name" & vbTab & "nvarchar(50)," & vbCrLf & vbTab & "@Notes" & vbTab & "nvarchar(MAX)," & vbCrLf & vbTab & "@ZipCode" & vbTab & "nvarchar(10)", insert)
        Assert.Contains("(Name, Notes, [Zip Code])", insert)
        Assert.Contains("(@Name, @Notes, @ZipCode)", insert)
        Assert.DoesNotContain("FullName", insert)
        Assert.DoesNotContain("timestamp", insert)
        ' Insert leaves out the identity key, the computed column and the timestamp column, and
        ' returns the new key with SCOPE_IDENTITY.
        Assert.Contains("RETURN SCOPE_IDENTITY()", insert)

        Dim update As String = writer.UpdateStatement
        ' Update takes the key first, then the columns, including @timestamp for the concurrency
        ' check, but not the computed column.
        Assert.Contains("@CustomerId" & vbTab & "int," & vbCrLf & vbTab & "@Name", update)
        Assert.Contains("@timestamp" & vbTab & "timestamp", update)
        Assert.DoesNotContain("@FullName", update)
        Assert.Contains("IF NOT EXISTS (SELECT * FROM Customers WHERE CustomerId = @CustomerId AND timestamp = @timestamp)", update)
        ' SET covers only the columns the client writes; the timestamp is compared, not assigned.
        Assert.Contains("SET Name = @Name, Notes = @Notes, [Zip Code] = @ZipCode" & nl, update)
        Assert.Contains("WHERE CustomerId = @CustomerId", update)

        Dim delete As String = writer.DeleteStatement
        Assert.Contains(vbTab & "@CustomerId" & vbTab & "int", delete)
        Assert.Contains("DELETE FROM Customers" & nl & vbTab & "WHERE CustomerId = @CustomerId", delete)

        ' The procedure name is passed in. The single parameter has a space, not a tab, between
        ' its name and type.
        Dim byColumn As String = writer.SelectByColumnStatement("SelectCustomersByName", "Name", "nvarchar(50)")
        Assert.StartsWith("CREATE PROCEDURE SelectCustomersByName", byColumn)
        Assert.Contains(vbTab & "@Name nvarchar(50)", byColumn)
        Assert.Contains("WHERE Name = @Name", byColumn)
    End Sub

    <Fact>
    Public Sub SqlWriterWithoutIdentityInsertsEveryColumnAndNamesFollowTheSettings()
        Dim settings = SQLgenerator.My.MySettings.Default
        ' Each § is replaced with the table name, so "ins_§_§" gives ins_Countries_Countries.
        settings.spinsert = "ins_§_§"
        ' With no identity and no key, Insert takes every column.
        Dim writer As New SqlWriter With {.Table = "Countries", .HasIdentity = False,
            .PrimaryKeyColumn = {}, .PrimaryKeyDataType = {},
            .Columns = {"Code", "Name"}, .ColumnDataTypes = {"nchar(2)", "nvarchar(50)"}, .AutoCalculatedColumns = {}}
        Try
            Assert.Contains(vbTab & "SELECT Code, Name" & Environment.NewLine, writer.SelectAllStatement)
            Dim insert As String = writer.InsertStatement
            Assert.StartsWith("CREATE PROCEDURE ins_Countries_Countries", insert)
            Assert.Contains("@Code" & vbTab & "nchar(2)," & vbCrLf & vbTab & "@Name" & vbTab & "nvarchar(50)", insert)
            Assert.Contains("(Code, Name)", insert)

            ' A key that is not an identity is supplied by the caller, so Insert adds it after the
            ' other columns: (Name, Code).
            writer.PrimaryKeyColumn = {"Code"}
            writer.PrimaryKeyDataType = {"nchar(2)"}
            writer.Columns = {"Name"}
            writer.ColumnDataTypes = {"nvarchar(50)"}
            insert = writer.InsertStatement
            Assert.Contains("@Name" & vbTab & "nvarchar(50)," & vbCrLf & vbTab & "@Code" & vbTab & "nchar(2)", insert)
            Assert.Contains("(Name, Code)", insert)
            Assert.Contains("(@Name, @Code)", insert)
        Finally
            ' Restores the shared default pattern even when an assertion fails.
            settings.spinsert = "sp_§_Insert"
        End Try
    End Sub

    <Fact>
    Public Sub VBWriterBusinessObjectTypesEachColumn()
        ' The table name gets an upper-case first letter. Each field's prefix and type follow the
        ' SQL type: int gives i and Integer, nvarchar gives s and String, datetime gives d and
        ' Date, bit gives b and Boolean, money gives d and Decimal, and timestamp gives o and
        ' Object. Property names drop spaces.
        Dim code As String = VBWriter.WriteVB("customers", {"CustomerId", "name", "Born", "Active", "Balance", "timestamp", "Zip Code"},
                                              {"int", "nvarchar", "datetime", "bit", "money", "timestamp", "nvarchar"})
        Assert.Contains("Public Class Customers", code)
        Assert.Contains("Private _iCustomerId As Integer", code)
        Assert.Contains("Private _sName As String", code)
        Assert.Contains("Private _dBorn As Date", code)
        Assert.Contains("Private _bActive As Boolean", code)
        Assert.Contains("Private _dBalance As Decimal", code)
        Assert.Contains("Private _oTimestamp As Object", code)
        Assert.Contains("Public Property Name() As String", code)
        Assert.Contains("Return _sName", code)
        Assert.Contains("Public Property ZipCode() As String", code)
        Assert.Contains("_sZipCode = Value", code)
    End Sub

    <Fact>
    Public Sub VBWriterDataLayerSkipsServerFilledColumns()
        Dim code As String = VBWriter.WriteDataLayer("Shop", "Customers", {"CustomerId"}, {"int"},
            {"CustomerId", "Name", "FullName", "timestamp", "Zip Code"}, {"int", "nvarchar", "nvarchar", "timestamp", "nvarchar"}, {"FullName"})
        ' The connection string comes from the setting named after the database.
        Assert.Contains("Return My.Settings.Shop", code)
        Assert.Contains("New SqlCommand(""sp_Customers_SelectAll""", code)
        ' Each read maps DBNull to Nothing before the cast to the property's type.
        Assert.Contains(".Name = CStr(If(IsDBNull(reader.Item(""Name"")), Nothing, reader.Item(""Name"")))", code)
        Assert.Contains(".Timestamp = CObj(If(IsDBNull(reader.Item(""timestamp"")), Nothing, reader.Item(""timestamp"")))", code)
        Assert.Contains("Public Shared Function SelectCustomersById(ByVal CustomerId As Integer) As Data.Customers", code)

        ' Cuts the text from InsertCustomers up to UpdateCustomers, so these assertions look at
        ' the insert method only.
        Dim insert As String = code.Substring(code.IndexOf("Function InsertCustomers"), code.IndexOf("Function UpdateCustomers") - code.IndexOf("Function InsertCustomers"))
        Assert.Contains(".AddWithValue(""@Name"", Customers.Name)", insert)
        Assert.Contains(".AddWithValue(""@ZipCode"", Customers.ZipCode)", insert)
        Assert.DoesNotContain("@FullName", insert)
        Assert.DoesNotContain("@timestamp", insert)
        ' Insert passes no key, computed or timestamp value, matching the SQL procedure's
        ' parameters.
        Assert.DoesNotContain("@CustomerId", insert)
        ' Runs from UpdateCustomers to the end, which also holds DeleteCustomers.
        Dim update As String = code.Substring(code.IndexOf("Function UpdateCustomers"))
        Assert.Contains(".AddWithValue(""@timestamp"", Customers.timestamp)", update)
        Assert.DoesNotContain("@FullName", update)
        Assert.Contains("Public Shared Sub DeleteCustomers(ByVal CustomerId As Integer)", update)

        ' Without a key, only the select-all and insert methods are written.
        Dim noKey As String = VBWriter.WriteDataLayer("Shop", "Countries", {}, {}, {"Code"}, {"nchar"}, {})
        Assert.Contains("Function InsertCountries", noKey)
        Assert.DoesNotContain("ById", noKey)
        Assert.DoesNotContain("UpdateCountries", noKey)
        Assert.DoesNotContain("DeleteCountries", noKey)
    End Sub

End Class
