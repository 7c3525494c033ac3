Imports System.IO
Imports System.Reflection
Imports SQLgenerator

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The program's tasks, each through frmMain shown as the program shows its main form,
''' against the SQL Server stand-in; then the error paths and rules that they rest on.
''' </summary>
Public Class FormJobTests
    Implements IDisposable

    ''' <summary>
    ''' Each test gets its own server process and main form, because xUnit builds a new instance of
    ''' this class for every test and disposes it afterwards.
    ''' </summary>
    Private ReadOnly server As New StandIn
    Private ReadOnly form As New frmMain
    ''' <summary>
    ''' This is the shared default settings object, so changes made here outlive the test. Tests
    ''' that change a procedure pattern or the remember option put it back in Finally or with Reset.
    ''' </summary>
    Private ReadOnly settings As SQLgenerator.My.MySettings = SQLgenerator.My.MySettings.Default
    ''' <summary>
    ''' A fresh folder under the temp path for each test keeps one test's saved files from meeting
    ''' another's. Dispose deletes it with everything in it.
    ''' </summary>
    Private ReadOnly folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())

    Public Sub New()
        ' Set before Show, so the form starts with an empty server box and a later successful
        ' connect is remembered.
        settings.rememberlastconnectionstring = True
        settings.lastconnectionstring = ""
        form.Show()
        Directory.CreateDirectory(folder)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The form is closed before the server process is killed, which also closes its open
        ' connection (see ClosingTheWindowClosesTheConnection).
        form.Close()
        form.Dispose()
        server.Dispose()
        Directory.Delete(folder, True)
    End Sub

    ''' <summary>
    ''' Connects the form to Shop as a user would: choosing the database fills the table list, then
    ''' select-all checks every table before the named table is chosen and its code generated.
    ''' </summary>
    Private Sub Connect(Optional ByVal table As String = Nothing, Optional ByVal selectAll As Boolean = False)
        form.txtServer.Text = server.ConnectionString
        form.btnConnect.PerformClick()
        form.cbDatabases.SelectedItem = "Shop"
        If selectAll Then form.btnSelectAllTables.PerformClick()
        If table IsNot Nothing Then form.clbTables.SelectedItem = table
    End Sub

    ''' <summary>
    ''' Joins the items with commas, so one assertion checks both content and order, e.g.
    ''' "Customers,Countries".
    ''' </summary>
    Private Function Items(ByVal list As IEnumerable) As String
        Return String.Join(",", list.Cast(Of Object)())
    End Function

    ''' <summary>
    ''' A second form is needed because the shared one was shown in the constructor with an empty
    ''' remembered string. All six save and select buttons stay disabled until a connect.
    ''' </summary>
    <Fact>
    Public Sub StartShowsRememberedConnectionStringAndDisabledActions()
        settings.lastconnectionstring = "Data Source=remembered"
        Using started As New frmMain
            started.Show()
            Assert.Equal("Data Source=remembered", started.txtServer.Text)
            For Each button As Button In {started.btnSelectAllTables, started.btnDeselectAllTables, started.btnSaveToFile,
                                          started.btnSaveToDatabase, started.btnSaveAllToFile, started.btnSaveAllToDatabase}
                Assert.False(button.Enabled, button.Name)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub ConnectListsTheUsableDatabasesSorted()
        Connect()
        ' Of master, Shop, Archive and the offline Closed, Closed is missing and the rest sort
        ' without regard to case, which puts master between Archive and Shop.
        Assert.Equal("Archive,master,Shop", Items(form.cbDatabases.Items))
        Assert.False(form.btnConnect.Enabled)
        Assert.True(form.btnSelectAllTables.Enabled)
        Assert.Equal(server.ConnectionString, settings.lastconnectionstring)
    End Sub

    <Fact>
    Public Sub ConnectShowsTheErrorOfAnEmptyOrUnreachableServer()
        Dim shown As String = Nothing
        For Each connection As String In {"", "Data Source=127.0.0.1,1;User ID=sa;Password=test;Connect Timeout=2"}
            ' Answer is set up before the click because PerformClick blocks inside the modal
            ' message box; the timer then reads the box's text and closes it.
            Answer(Sub(dialog)
                       shown = MessageText(dialog)
                       Click(dialog, "OK")
                   End Sub)
            form.txtServer.Text = connection
            form.btnConnect.PerformClick()
            ' The empty string fails with InvalidOperationException, and port 1 with a two-second
            ' timeout fails with SqlException; either way the shown text begins with the
            ' exception's type name.
            Assert.StartsWith(If(connection = "", "System.InvalidOperationException", "System.Data.SqlClient.SqlException"), shown)
            Assert.True(form.btnConnect.Enabled)
            Assert.Equal(0, form.cbDatabases.Items.Count)
        Next
        ' Failed connects leave the remembered string as the constructor set it.
        Assert.Equal("", settings.lastconnectionstring)
    End Sub

    <Fact>
    Public Sub ChoosingADatabaseListsItsUserTables()
        Connect()
        ' sysdiagrams in Shop is not listed, and the order is the server's, not sorted. Archive
        ' has no tables at all.
        Assert.Equal("Customers,Countries", Items(form.clbTables.Items))
        form.cbDatabases.SelectedItem = "Archive"
        Assert.Equal(0, form.clbTables.Items.Count)
    End Sub

    <Fact>
    Public Sub ADatabaseThatCannotBeListedShowsNoPermission()
        Connect()
        ' Archive is taken offline through a separate connection after the database list was read,
        ' so only the listing of its tables fails.
        server.Query("master", "ALTER DATABASE Archive SET OFFLINE")
        form.cbDatabases.SelectedItem = "Archive"
        Assert.Equal("No permission", Items(form.clbTables.Items))
        Assert.False(form.clbTables.Enabled)
    End Sub

    <Fact>
    Public Sub SelectAllAndDeselectAllTables()
        Connect()
        form.btnSelectAllTables.PerformClick()
        Assert.Equal(2, form.clbTables.CheckedItems.Count)
        form.btnDeselectAllTables.PerformClick()
        Assert.Equal(0, form.clbTables.CheckedItems.Count)
    End Sub

    <Fact>
    Public Sub SelectingATableShowsItsCheckedProcedures()
        ' Orders is created before Connect so that it is in the table list. It has an identity key
        ' with a space in its name, a computed Total and a timestamp column RowVer.
        server.Query("Shop", "CREATE TABLE Orders ([Order Id] int IDENTITY PRIMARY KEY, Total AS CAST(1 AS money), Placed datetime, RowVer timestamp)")
        Connect("Customers")
        Dim sql As String = form.txtSQL.Text
        For Each name As String In {"SelectAll", "SelectById", "Insert", "Update", "Delete"}
            Assert.Contains("CREATE PROCEDURE sp_Customers_" & name & Environment.NewLine, sql)
        Next
        ' The key comes first and a name with a space is bracketed, while its parameter, @ZipCode,
        ' drops the space. The timestamp column feeds the concurrency check in Update.
        Assert.Contains("SELECT CustomerId, Name, Notes, [Zip Code], Label, timestamp", sql)
        Assert.Contains("@Notes" & vbTab & "nvarchar(MAX)," & vbCrLf & vbTab & "@ZipCode" & vbTab & "nvarchar(10)" & Environment.NewLine & ")", sql)
        Assert.Contains("AND timestamp = @timestamp)", sql)

        ' Unchecking a procedure regenerates the text at once, without reselecting the table.
        form.cbInsert.Checked = False
        Assert.DoesNotContain("sp_Customers_Insert", form.txtSQL.Text)
        Assert.Contains("sp_Customers_Update", form.txtSQL.Text)

        form.clbTables.SelectedItem = "Countries"
        ' Countries has a key that is not an identity; it gets SelectAll but none of the
        ' procedures that take the key.
        Assert.Contains("sp_Countries_SelectAll", form.txtSQL.Text)
        Assert.DoesNotContain("sp_Countries_SelectById", form.txtSQL.Text)
        Assert.DoesNotContain("sp_Countries_Update", form.txtSQL.Text)
        Assert.DoesNotContain("sp_Countries_Delete", form.txtSQL.Text)

        form.cbInsert.Checked = True
        form.clbTables.SelectedItem = "Orders"
        sql = form.txtSQL.Text
        ' For Orders, Insert and Update write only Placed: the identity key, the computed Total
        ' and RowVer are filled by the server.
        Assert.Contains("(" & vbCrLf & vbTab & "@Placed" & vbTab & "datetime" & Environment.NewLine & ")", sql)
        Assert.Contains(vbTab & vbTab & "(Placed)" & Environment.NewLine & vbTab & "VALUES" & Environment.NewLine & vbTab & vbTab & "(@Placed)", sql)
        Assert.Contains("SET Placed = @Placed" & Environment.NewLine & vbTab & "WHERE [Order Id] = @OrderId", sql)
        Assert.Contains("WHERE [Order Id] = @OrderId AND RowVer = @RowVer)", sql)
        Assert.Contains("FROM Orders" & Environment.NewLine & vbTab & "WHERE [Order Id] = @OrderId", sql)
        Assert.Contains("DELETE FROM Orders" & Environment.NewLine & vbTab & "WHERE [Order Id] = @OrderId", sql)
    End Sub

    <Fact>
    Public Sub ChoosingAColumnWritesSelectByColumn()
        Connect("Customers")
        form.tcCodes.SelectedTab = form.tpCustomSql
        form.cboColumns.SelectedIndex = form.cboColumns.FindStringExact("Name")
        ' The procedure name is built from the table and column names with spaces removed, as in
        ' SelectCustomersByZipCode below.
        Assert.StartsWith("CREATE PROCEDURE SelectCustomersByName" & Environment.NewLine & "(" & Environment.NewLine & vbTab & "@Name nvarchar(50)", form.txtCustomSql.Text)
        Assert.Contains("WHERE Name = @Name", form.txtCustomSql.Text)
        form.cboColumns.SelectedIndex = form.cboColumns.FindStringExact("Zip Code")
        Assert.StartsWith("CREATE PROCEDURE SelectCustomersByZipCode" & Environment.NewLine, form.txtCustomSql.Text)
        Assert.Contains("WHERE [Zip Code] = @ZipCode", form.txtCustomSql.Text)
    End Sub

    <Fact>
    Public Sub VisualBasicWritesBusinessObjectAndDataLayer()
        Connect("Customers")
        ' Visual Basic puts the business class in txtSQL and the data layer in txtCustomSql. The
        ' computed Label never becomes a parameter.
        form.rbVB.Checked = True
        Assert.Contains("Public Class Customers", form.txtSQL.Text)
        Assert.Contains("Private _iCustomerId As Integer", form.txtSQL.Text)
        Assert.Contains("Private _sNotes As String", form.txtSQL.Text)
        Assert.Contains("Public NotInheritable Class Customers", form.txtCustomSql.Text)
        Assert.Contains("Return My.Settings.Shop", form.txtCustomSql.Text)
        Assert.DoesNotContain("@Label", form.txtCustomSql.Text)

        form.rbSQL.Checked = True
        Assert.StartsWith("CREATE PROCEDURE sp_Customers_SelectAll", form.txtSQL.Text)
        ' Switching back to SQL empties the custom box until a column is chosen.
        Assert.Equal("", form.txtCustomSql.Text)
    End Sub

    <Fact>
    Public Sub SaveToFileWritesTheActiveTab()
        Connect("Customers")
        Dim file As String = Path.Combine(folder, "procedures.sql")
        ' Registered before the click, which opens the save dialog modally.
        SaveAs(file)
        form.btnSaveToFile.PerformClick()
        ' The SQL tab is active, so the file holds exactly txtSQL's text.
        Assert.Equal(form.txtSQL.Text, System.IO.File.ReadAllText(file))
    End Sub

    <Fact>
    Public Sub SaveToDatabaseCreatesTheCustomProcedureWhenConfirmed()
        Connect("Customers")
        form.tcCodes.SelectedTab = form.tpCustomSql
        form.cboColumns.SelectedIndex = form.cboColumns.FindStringExact("Name")
        ' Confirms the question the form asks before it runs the procedure on the server.
        Answer(Sub(dialog) Click(dialog, "Yes"))
        form.btnSaveToDatabase.PerformClick()
        Assert.Contains("SelectCustomersByName", server.Query("Shop", "EXECUTE sp_help"))
    End Sub

    <Fact>
    Public Sub SaveAllToFileWritesOneScriptOfEveryCheckedTable()
        Connect("Customers", selectAll:=True)
        ' Named without an extension; the form writes all.sql.
        Dim file As String = Path.Combine(folder, "all")
        SaveAs(file)
        form.btnSaveAllToFile.PerformClick()
        Dim script As String = System.IO.File.ReadAllText(file & ".sql")
        ' Seven GO separators: five procedures for Customers and two (SelectAll, Insert) for
        ' Countries.
        Assert.Equal(7, script.Split({"GO" & Environment.NewLine}, StringSplitOptions.None).Length - 1)
        Assert.Contains("CREATE PROCEDURE sp_Customers_Delete", script)
        Assert.Contains("CREATE PROCEDURE sp_Countries_Insert", script)
    End Sub

    <Fact>
    Public Sub SaveAllToFileInVisualBasicWritesAFileForEveryCheckedTable()
        Connect("Customers", selectAll:=True)
        form.rbVB.Checked = True
        form.tcCodes.SelectedTab = form.tpCustomSql
        ' With Visual Basic and the custom tab active, Save all asks for a folder and writes one
        ' file per checked table, named after the table.
        ChooseFolder(folder)
        form.btnSaveAllToFile.PerformClick()
        Assert.Contains("Public NotInheritable Class Customers", System.IO.File.ReadAllText(Path.Combine(folder, "Customers.vb")))
        Assert.Contains("Public NotInheritable Class Countries", System.IO.File.ReadAllText(Path.Combine(folder, "Countries.vb")))
    End Sub

    <Fact>
    Public Sub SaveAllProceduresToDatabaseCreatesThemOnce()
        Connect("Customers", selectAll:=True)
        Answer(Sub(dialog) Click(dialog, "Yes"))
        form.btnSaveAllToDatabase.PerformClick()
        Dim objects As List(Of String) = server.Query("Shop", "EXECUTE sp_help")
        For Each name As String In {"Customers_SelectAll", "Customers_SelectById", "Customers_Insert", "Customers_Update",
                                    "Customers_Delete", "Countries_SelectAll", "Countries_Insert"}
            Assert.Contains("sp_" & name, objects)
        Next
        ' 11 is the seven new procedures plus the three tables and ListCountries from the catalog
        ' script.
        Assert.Equal(11, objects.Count)

        Answer(Sub(dialog) Click(dialog, "Yes"))
        ' A second run tries to create the same procedures, and the SqlException escapes
        ' PerformClick; 2714 is SQL Server's error for an object name already in use.
        Assert.Equal(2714, Assert.Throws(Of SqlException)(Sub() form.btnSaveAllToDatabase.PerformClick()).Number)
    End Sub

    <Fact>
    Public Sub OptionsKeepAnEditedPatternOnOkOnly()
        Connect("Customers")
        Answer(Sub(dialog)
                   DirectCast(dialog, Options).txtSelectAll.Text = "usp_§_All"
                   Click(dialog, "OK")
               End Sub)
        ' ClickLink raises LinkClicked directly, which opens the Options dialog modally; the
        ' Answer above edits the dialog and clicks OK.
        ClickLink(form.llblOptions)
        Try
            Assert.Equal("usp_§_All", settings.spselectall)
            ' Every § in the pattern is replaced by the table name, and OK regenerates the open
            ' table's code.
            Assert.StartsWith("CREATE PROCEDURE usp_Customers_All", form.txtSQL.Text)
            Answer(Sub(dialog)
                       DirectCast(dialog, Options).txtSelectAll.Text = "changed"
                       DirectCast(dialog, Options).cbRememberLastConnectionString.Checked = False
                       Click(dialog, "Cancel")
                   End Sub)
            ClickLink(form.llblOptions)
            ' Cancel discards both edits, the pattern and the remember option.
            Assert.Equal("usp_§_All", settings.spselectall)
            Assert.True(settings.rememberlastconnectionstring)
        Finally
            ' Restores the default pattern on the shared settings even if an assertion failed.
            settings.spselectall = "sp_§_SelectAll"
        End Try
    End Sub

    <Fact>
    Public Sub TheConnectionStringIsRememberedAcrossRunsOnlyWhenTheOptionIsOn()
        Connect()
        ' Save persists the remembered string from the connect. Writing "lost" and then calling
        ' Reload shows that a new form reads the saved value, not the in-memory one.
        settings.Save()
        settings.lastconnectionstring = "lost"
        settings.Reload()
        Using restarted As New frmMain
            restarted.Show()
            Assert.Equal(server.ConnectionString, restarted.txtServer.Text)
        End Using

        ' With the option off, a connect with a different string must leave the remembered one
        ' unchanged.
        settings.rememberlastconnectionstring = False
        Using other As New frmMain
            other.Show()
            other.txtServer.Text = server.ConnectionString & ";Application Name=other"
            other.btnConnect.PerformClick()
        End Using
        Assert.Equal(server.ConnectionString, settings.lastconnectionstring)
        ' Reset returns all settings, saved ones included, to their defaults for later tests.
        settings.Reset()
    End Sub

    <Fact>
    Public Sub ButtonStatesFollowTablesTabTextAndLanguage()
        ' After a connect with select-all and Customers chosen on the SQL tab, Save to database is
        ' still off.
        Connect("Customers", selectAll:=True)
        Assert.True(form.btnSaveAllToFile.Enabled)
        Assert.True(form.btnSaveAllToDatabase.Enabled)
        Assert.True(form.btnSaveToFile.Enabled)
        Assert.False(form.btnSaveToDatabase.Enabled)

        form.tcCodes.SelectedTab = form.tpCustomSql
        ' On the custom tab, with no column chosen, there is nothing to save; choosing one enables
        ' both single-table saves.
        Assert.False(form.btnSaveToFile.Enabled)
        Assert.False(form.btnSaveAllToDatabase.Enabled)
        form.cboColumns.SelectedIndex = 0
        Assert.True(form.btnSaveToFile.Enabled)
        Assert.True(form.btnSaveToDatabase.Enabled)

        ' Visual Basic code can be saved to a file but never sent to the database.
        form.rbVB.Checked = True
        Assert.True(form.btnSaveToFile.Enabled)
        Assert.False(form.btnSaveToDatabase.Enabled)
        Assert.False(form.btnSaveAllToDatabase.Enabled)

        form.btnDeselectAllTables.PerformClick()
        form.clbTables.SelectedItem = "Countries"
        ' With no table checked, Save all is disabled even though a table is selected.
        Assert.False(form.btnSaveAllToFile.Enabled)
    End Sub

    <Fact>
    Public Sub ClosingTheWindowClosesTheConnection()
        Connect()
        ' The connection is a private field, read by reflection, and it stays open after a
        ' connect.
        Dim connection As SqlConnection = CType(GetType(frmMain).GetField("cDbConnection", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(form), SqlConnection)
        Assert.Equal(ConnectionState.Open, connection.State)
        form.Close()
        Assert.Equal(ConnectionState.Closed, connection.State)
    End Sub

End Class
