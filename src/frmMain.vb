' A Windows Forms window that connects to SQL Server using a connection string the user types,
' lists the databases the login can access and their user tables, and generates stored-procedure
' SQL through SqlWriter or Visual Basic code through VBWriter. Selection, checkbox, tab and
' language events lead into GenerateSQL, which reads schema metadata through the Get* helpers, and
' into ValidateButtonStates, which enables the save buttons. Every helper query shares the single
' connection cDbConnection, so btnConnect must succeed before any other handler can query.
' bLanguage picks the output kind and also changes how columns are filtered and how types are
' formatted. Output can be saved to one file, to a folder of per-table files, or run against the
' selected database.
Imports System.Data.SqlClient
Imports System.IO

Public Class frmMain
    ''' <summary>
    ''' The one connection shared by every query on this form. Several helpers switch its current
    ''' database with USE or ChangeDatabase, so after any call the current database is the last one
    ''' targeted.
    ''' </summary>
    Private cDbConnection As SqlConnection
    ''' <summary>
    ''' 0 generates SQL and 1 generates VB. It starts at 0 as a Byte default and is set by the rbSQL
    ''' and rbVB handlers. It also decides whether GetColumns drops columns and whether GetDataType
    ''' adds lengths.
    ''' </summary>
    Private bLanguage As Byte

#Region "Connection"

    ''' <summary>
    ''' txtServer holds a whole connection string, not just a server name. On success the databases
    ''' are listed and the connect button is disabled, so connecting happens once. The string is
    ''' kept in settings only when the remember option is on.
    ''' </summary>
    Private Sub btnConnect_Click(ByVal sender As System.Object, _
                                 ByVal e As System.EventArgs) _
                                 Handles btnConnect.Click


        ' The field is replaced before Open is tried. If Open fails, it holds an unopened
        ' connection, and the connect button stays enabled so the user can retry.
        cDbConnection = New SqlConnection(txtServer.Text)

        Try

            cDbConnection.Open()

            Call RetrieveDatabases()

            btnConnect.Enabled = False
            btnDeselectAllTables.Enabled = True
            btnSelectAllTables.Enabled = True

            If My.Settings.rememberlastconnectionstring = True Then
                My.Settings.lastconnectionstring = txtServer.Text
            End If

        Catch ioex As InvalidOperationException

            ' Only these two exception types are caught, and their full text is shown to the user.
            MessageBox.Show(ioex.ToString)

        Catch sqlex As SqlException

            MessageBox.Show(sqlex.ToString)

        End Try

    End Sub

    ''' <summary>
    ''' Lists every database from sys.databases and keeps only those for which HAS_DBACCESS returns
    ''' 1 for the current login. The names are sorted, then bound to cbDatabases, and that combo's
    ''' selection handler loads the tables.
    ''' </summary>
    Private Sub RetrieveDatabases()


        Dim sqlCmd As New SqlCommand
        Dim list As New List(Of String)
        Dim drReader As SqlDataReader


        With sqlCmd

            .Connection = cDbConnection
            .CommandText = "SELECT name, HAS_DBACCESS(name) AS pm FROM sys.databases"
            .CommandType = CommandType.Text

            ' The reader must be closed before the shared connection can run another command,
            ' which is why each helper closes its reader before returning.
            drReader = sqlCmd.ExecuteReader

            While drReader.Read

                If CInt(drReader("pm")) = 1 Then
                    list.Add(drReader("name").ToString)
                End If

            End While

            drReader.Close()

        End With


        list.Sort()
        ' Binding replaces the whole list, so databases from an earlier connection do not remain.
        cbDatabases.DataSource = list

    End Sub

#End Region

#Region "Database - Tables"

    ''' <summary>
    ''' Switches the shared connection to the chosen database with USE, then runs sp_help. The name
    ''' is bracket-quoted with any ] doubled, so a database named a]b is sent as [a]]b]. The USE
    ''' stays in effect on the connection for later commands.
    ''' </summary>
    Private Sub cbDatabases_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbDatabases.SelectedIndexChanged

        Dim cmdReader As New SqlCommand
        Dim list As New List(Of String)
        Dim drReader As SqlDataReader = Nothing

        With cmdReader

            .Connection = cDbConnection
            .CommandText = "USE [" & cbDatabases.SelectedValue.ToString.Replace("]", "]]") & "]" & _
                            Environment.NewLine & _
                            "EXECUTE sp_help"
            .CommandType = CommandType.Text

            Try

                drReader = cmdReader.ExecuteReader

                While drReader.Read

                    ' Keeps only rows reported as "user table", and drops dtproperties and
                    ' sysdiagrams by name even though they carry that type.
                    If drReader("Object_type").ToString = "user table" And _
                        Not (drReader("Name").ToString = "dtproperties" Or _
                                    drReader("Name").ToString = "sysdiagrams") Then
                        list.Add(drReader("Name").ToString)
                    End If

                End While

                ' Both outputs belonged to the previous database's table, so they are cleared.
                txtSQL.Text = String.Empty
                txtCustomSql.Text = String.Empty

                ' The list is re-enabled because a permission failure on an earlier database may
                ' have disabled it.
                clbTables.Enabled = True
                clbTables.Items.Clear()
                clbTables.Items.AddRange(list.ToArray)

                If clbTables.Items.Count > 0 Then

                    btnSelectAllTables.Enabled = True
                    btnDeselectAllTables.Enabled = True

                Else

                    btnSelectAllTables.Enabled = False
                    btnDeselectAllTables.Enabled = False

                End If


            Catch sqlex As SqlException

                ' A SqlException with this ErrorCode replaces the table list with a single
                ' disabled "No permission" entry. Any other SqlException is shown in full instead.
                If sqlex.ErrorCode = -2146232060 Then

                    clbTables.Items.Clear()
                    clbTables.Items.Add("No permission", False)
                    clbTables.Enabled = False

                Else

                    MessageBox.Show(sqlex.ToString)

                End If

            Finally

                ' drReader starts as Nothing, so this test tells whether ExecuteReader got as far
                ' as opening a reader before the failure.
                If Not drReader Is Nothing Then
                    drReader.Close()
                End If

                ' Runs on both the success and the failure path, so the buttons match whatever the
                ' table list now holds.
                Call ValidateButtonStates()

            End Try

        End With

    End Sub

#End Region

    Private Sub btnDeselectAllTables_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDeselectAllTables.Click

        ' The save-all buttons depend on the checked count, so button states are refreshed once
        ' after the loop.
        For iIndex As Integer = 0 To clbTables.Items.Count - 1

            clbTables.SetItemChecked(iIndex, False)

        Next

        Call ValidateButtonStates()

    End Sub

    Private Sub btnSelectAllTables_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelectAllTables.Click

        For iIndex As Integer = 0 To clbTables.Items.Count - 1

            clbTables.SetItemChecked(iIndex, True)

        Next

        Call ValidateButtonStates()

    End Sub

    ''' <summary>
    ''' Highlighting a table, as distinct from checking it, fills cboColumns with name and type
    ''' pairs and regenerates the output for that table.
    ''' </summary>
    Private Sub clbTables_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles clbTables.SelectedIndexChanged

        ' Clearing the list while a table is selected raises this event with no selected item.
        If clbTables.SelectedItem Is Nothing Then Exit Sub

        Dim sDatabase As String = cbDatabases.Text
        Dim sTable As String = clbTables.SelectedItem.ToString
        ' Each GetDataType call is its own round trip. A table with n columns costs n + 1 queries
        ' here, and again inside GenerateSQL.
        Dim sColumns() As String = GetColumns(sDatabase, sTable)
        Dim liDatatypes As New List(Of String)
        Dim datatype As ColumnDataType


        For Each sColumn As String In sColumns

            liDatatypes.Add(GetDataType(sDatabase, sTable, sColumn))

        Next

        ' Clearing the items resets SelectedIndex to -1. In SQL mode, GenerateSQL below therefore
        ' leaves the custom procedure empty until a column is chosen.
        cboColumns.Items.Clear()

        ' Column names and types are paired by index. This relies on liDatatypes having been filled
        ' in the same order as sColumns.
        For iIndex As Integer = 0 To sColumns.Length - 1

            datatype = New ColumnDataType(sColumns(iIndex), liDatatypes.Item(iIndex))
            cboColumns.Items.Add(datatype)

        Next

        txtCustomSql.Text = String.Empty
        GenerateSQL()
        ValidateButtonStates()


    End Sub

#Region "Query - Generate SQL"

    ''' <summary>
    ''' Builds output for the highlighted table, not the checked ones. It collects the columns,
    ''' computed columns, each column's type, the identity columns and their types. With bLanguage 0
    ''' it fills SqlWriter and writes the procedures for the current tab. With bLanguage 1 it fills
    ''' both text boxes from VBWriter.
    ''' </summary>
    Private Sub GenerateSQL()


        Dim liDatatypes As New List(Of String)
        Dim liPKDatatype As New List(Of String)
        Dim sPrimaryKey() As String

        ' With nothing highlighted, the existing text in both boxes is left unchanged.
        If clbTables.SelectedItems.Count > 0 Then

            Dim sSelectedTable As String = clbTables.SelectedItem.ToString
            Dim sDatabase As String = cbDatabases.Text
            Dim sColumns() As String = GetColumns(sDatabase, sSelectedTable)
            Dim sAutoComputedColumns() As String = GetAutoCalculatedColumns(sDatabase, sSelectedTable, sColumns)

            For Each sColumn As String In sColumns

                liDatatypes.Add(GetDataType(sDatabase, sSelectedTable, sColumn))

            Next

            ' The key passed to the writers is the list of identity columns found by GetIdentity.
            ' A table with no identity column gets an empty key, so the select-by-id, update and
            ' delete procedures are skipped below.
            sPrimaryKey = GetIdentity(sDatabase, sSelectedTable)

            For Each sColumn As String In sPrimaryKey
                liPKDatatype.Add(GetDataType(sDatabase, sSelectedTable, sColumn))
            Next


            ' Only 0 and 1 are handled. Any other value produces no output.
            Select Case bLanguage

                Case 0

                    Dim sqlWriter As New SqlWriter

                    With sqlWriter

                        .Table = sSelectedTable
                        .Columns = sColumns
                        .ColumnDataTypes = liDatatypes.ToArray
                        ' HasIdentity comes from IsIdentityAvailable, which tests for any space in
                        ' TYPE_NAME. That is a broader test than GetIdentity's
                        ' EndsWith("identity").
                        .HasIdentity = IsIdentityAvailable(sDatabase, sSelectedTable)
                        .PrimaryKeyColumn = sPrimaryKey
                        .PrimaryKeyDataType = liPKDatatype.ToArray
                        .AutoCalculatedColumns = sAutoComputedColumns

                    End With

                    If tcCodes.SelectedTab Is tpStandardProcedures Then

                        ' The text is rebuilt from empty. Each chosen procedure is appended and
                        ' followed by a line holding only GO, so each procedure sits in its own
                        ' batch.
                        txtSQL.Text = String.Empty

                        If cbSelectAll.Checked Then

                            txtSQL.Text &= sqlWriter.SelectAllStatement
                            txtSQL.Text &= Environment.NewLine & "GO" & Environment.NewLine

                        End If

                        ' Select-by-id needs both HasIdentity and a non-empty key. Here update and
                        ' delete need only a non-empty key, whereas both save-all paths also
                        ' require HasIdentity for update.
                        If cbSelectById.Checked = True And sqlWriter.HasIdentity = True And sqlWriter.PrimaryKeyColumn.Length > 0 Then

                            txtSQL.Text &= sqlWriter.SelectByIdStatement
                            txtSQL.Text &= Environment.NewLine & "GO" & Environment.NewLine

                        End If

                        If cbInsert.Checked Then

                            txtSQL.Text &= sqlWriter.InsertStatement
                            txtSQL.Text &= Environment.NewLine & "GO" & Environment.NewLine

                        End If

                        If cbUpdate.Checked = True And sqlWriter.PrimaryKeyColumn.Length > 0 Then

                            txtSQL.Text &= sqlWriter.UpdateStatement
                            txtSQL.Text &= Environment.NewLine & "GO" & Environment.NewLine

                        End If

                        If cbDelete.Checked And sqlWriter.PrimaryKeyColumn.Length > 0 Then

                            txtSQL.Text &= sqlWriter.DeleteStatement
                            txtSQL.Text &= Environment.NewLine & "GO" & Environment.NewLine

                        End If

                    ElseIf tcCodes.SelectedTab Is tpCustomSql And Not cboColumns.SelectedIndex = -1 Then

                        ' The custom procedure is generated only on the custom tab and only when a
                        ' column is chosen. In the example, column "Customer Id" is passed
                        ' unchanged as the column name, while the spaces are stripped only from
                        ' the procedure name.
                        Dim datatype As ColumnDataType = CType(cboColumns.SelectedItem, ColumnDataType)
                        ' The procedure name is built from the table and column, with the column's
                        ' spaces stripped. Table Orders with column Customer Id gives
                        ' "SelectOrdersByCustomerId".
                        txtCustomSql.Text = sqlWriter.SelectByColumnStatement("Select" & sSelectedTable & "By" & datatype.Column.Replace(" ", ""), datatype.Column, datatype.DataType)

                    End If

                Case 1

                    ' In VB mode both boxes are regenerated whatever the tab. txtSQL receives the
                    ' business object and txtCustomSql receives the data layer, matching the tab
                    ' captions set in rbVB_CheckedChanged.
                    txtSQL.Text = VBWriter.WriteVB(sSelectedTable, sColumns, liDatatypes.ToArray)
                    txtCustomSql.Text = VBWriter.WriteDataLayer(sDatabase, sSelectedTable, sPrimaryKey, liPKDatatype.ToArray, sColumns, liDatatypes.ToArray, sAutoComputedColumns)

            End Select

        End If

    End Sub

    ''' <summary>
    ''' Returns column names in the order sp_columns reports them. The table is passed as a
    ''' parameter, while the database goes through the bracket-quoted USE, because USE cannot take a
    ''' parameter. In SQL mode it drops any column whose TYPE_NAME contains a space. For example,
    ''' "int identity" is dropped, so identity columns are absent from the column list there. In VB
    ''' mode every column is kept.
    ''' </summary>
    Private Function GetColumns(ByVal Database As String, ByVal Table As String) As String()

        Dim liColumns As New List(Of String)
        Dim cmdReader As New SqlCommand
        Dim drReader As SqlDataReader


        With cmdReader

            .Connection = cDbConnection
            .CommandText = "USE [" & Database.Replace("]", "]]") & "]" & _
                            Environment.NewLine & _
                            "EXECUTE sp_columns @Table"
            .CommandType = CommandType.Text
            .Parameters.AddWithValue("@Table", Table)


            drReader = cmdReader.ExecuteReader
            While drReader.Read

                If bLanguage = 1 Or drReader("TYPE_NAME").ToString.IndexOf(" "c) = -1 Then

                    liColumns.Add(drReader("Column_name").ToString)

                End If

            End While

            drReader.Close()

        End With

        Return liColumns.ToArray

    End Function

    ''' <summary>
    ''' Sends one query per column, asking COLUMNPROPERTY for IsComputed. It returns the names of
    ''' the columns that report 1. It selects the database with ChangeDatabase instead of USE, but
    ''' the effect on the shared connection is the same.
    ''' </summary>
    Private Function GetAutoCalculatedColumns(ByVal Database As String, ByVal Table As String, ByVal Columns() As String) As String()

        Dim liAutoCalculatedColumns As New List(Of String)
        Dim cmdReader As New SqlCommand
        Dim drReader As SqlDataReader

        With cmdReader
            .Connection = cDbConnection
            .Connection.ChangeDatabase(Database)
            .CommandType = CommandType.Text
            For Each Column As String In Columns
                .CommandText = "SELECT COLUMNPROPERTY(OBJECT_ID(@Table),@Column,'IsComputed')"
                ' The same command is reused for each column, so its parameters must be cleared
                ' before they are added again.
                .Parameters.Clear()
                .Parameters.AddWithValue("@Table", Table)
                .Parameters.AddWithValue("@Column", Column)
                drReader = cmdReader.ExecuteReader
                While drReader.Read
                    ' COLUMNPROPERTY yields NULL when the table or column cannot be resolved. A
                    ' DBNull value gives an empty string from ToString, so the check skips it
                    ' before GetInt32, which would throw on DBNull.
                    If Not String.IsNullOrEmpty(drReader(0).ToString()) AndAlso drReader.GetInt32(0) = 1 Then
                        liAutoCalculatedColumns.Add(Column)
                    End If

                End While
                drReader.Close()
            Next
        End With

        Return liAutoCalculatedColumns.ToArray()
    End Function

    ''' <summary>
    ''' Returns True as soon as any column's TYPE_NAME contains a space, and stops reading at that
    ''' point. A table with no columns reported returns False.
    ''' </summary>
    Private Function IsIdentityAvailable(ByVal Database As String, ByVal Table As String) As Boolean

        Dim cmdReader As New SqlCommand
        Dim bHasIdentity As Boolean = False
        Dim drReader As SqlDataReader
        Dim sTypeName As String

        With cmdReader

            .Connection = cDbConnection
            .CommandText = _
                        "USE [" & Database.Replace("]", "]]") & "]" & Environment.NewLine & _
                        "EXECUTE sp_columns @Table"
            .CommandType = CommandType.Text
            .Parameters.AddWithValue("@Table", Table)

            drReader = .ExecuteReader
            While drReader.Read

                sTypeName = drReader("TYPE_NAME").ToString

                If sTypeName.IndexOf(" "c) <> -1 Then
                    bHasIdentity = True
                    Exit While
                End If

            End While

            drReader.Close()

        End With

        Return bHasIdentity

    End Function

    ''' <summary>
    ''' Collects the names of the columns whose TYPE_NAME ends with "identity", such as "int
    ''' identity". It returns an empty array when there are none, which disables the key-based
    ''' procedures in the callers.
    ''' </summary>
    Private Function GetIdentity(ByVal Database As String, ByVal Table As String) As String()

        Dim liColumns As New List(Of String)
        Dim cmdReader As New SqlCommand
        Dim drReader As SqlDataReader


        With cmdReader

            .Connection = cDbConnection
            .CommandText = "USE [" & Database.Replace("]", "]]") & "]" & Environment.NewLine & "EXECUTE sp_columns @Table"
            .CommandType = CommandType.Text
            .Parameters.AddWithValue("@Table", Table)

            drReader = .ExecuteReader
            While drReader.Read

                If drReader("TYPE_NAME").ToString.EndsWith("identity") Then

                    liColumns.Add(drReader("COLUMN_NAME").ToString)

                End If

            End While

            drReader.Close()

        End With

        Return liColumns.ToArray

    End Function


    ''' <summary>
    ''' Looks up the type in INFORMATION_SCHEMA.COLUMNS by table name and column name only. If
    ''' several rows match, the loop keeps the last one read. If none match, it returns an empty
    ''' string.
    ''' </summary>
    Private Function GetDataType(ByVal Database As String, ByVal Table As String, ByVal ColumnName As String) As String

        Dim cmdReader As New SqlCommand
        Dim sDataType As String = ""
        Dim drReader As SqlDataReader

        With cmdReader

            .Connection = cDbConnection
            .CommandText = "USE [" & Database.Replace("]", "]]") & "]" & Environment.NewLine & _
                            "SELECT DATA_TYPE, CHARACTER_MAXIMUM_LENGTH, CHARACTER_OCTET_LENGTH, NUMERIC_PRECISION, NUMERIC_PRECISION_RADIX, NUMERIC_SCALE, DATETIME_PRECISION FROM INFORMATION_SCHEMA.COLUMNS" & _
                             " WHERE TABLE_NAME = @Table AND COLUMN_NAME = @Column"
            .CommandType = CommandType.Text
            .Parameters.AddWithValue("@Table", Table)
            .Parameters.AddWithValue("@Column", ColumnName)

            drReader = cmdReader.ExecuteReader

            While drReader.Read

                sDataType = drReader("DATA_TYPE").ToString

                ' Only in SQL mode, nvarchar, nchar and varbinary get a length.
                ' CHARACTER_MAXIMUM_LENGTH of -1 gives "nvarchar(MAX)", and 50 gives
                ' "nvarchar(50)". Every other type, and every type in VB mode, is returned as the
                ' bare DATA_TYPE.
                If (sDataType = "nvarchar" Or _
                    sDataType = "nchar" Or _
                    sDataType = "varbinary") And bLanguage = 0 Then

                    If CInt(drReader("CHARACTER_MAXIMUM_LENGTH")) = -1 Then

                        sDataType &= "(MAX)"

                    Else

                        sDataType &= "(" & drReader("CHARACTER_MAXIMUM_LENGTH").ToString & ")"

                    End If

                End If

            End While

            drReader.Close()

        End With

        Return sDataType

    End Function

    Private Sub cboColumns_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboColumns.SelectedIndexChanged
        ' Choosing a column regenerates the custom select-by-column procedure.
        GenerateSQL()
    End Sub

    ''' <summary>
    ''' One handler serves all five procedure checkboxes. The output is rebuilt, then the buttons
    ''' are rechecked against the new text.
    ''' </summary>
    Private Sub CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbDelete.CheckedChanged, cbInsert.CheckedChanged, cbSelectAll.CheckedChanged, cbSelectById.CheckedChanged, cbUpdate.CheckedChanged

        Me.GenerateSQL()
        Me.ValidateButtonStates()
    End Sub

    ''' <summary>
    ''' Pairs a column name with its formatted type so cboColumns can hold both. ToString returns
    ''' only the column, so the combo shows names alone.
    ''' </summary>
    Public Class ColumnDataType

        Private sColumn As String
        Public Property Column() As String
            Get
                Return sColumn
            End Get
            Set(ByVal Value As String)
                sColumn = Value
            End Set
        End Property


        Private sDataType As String
        Public Property DataType() As String
            Get
                Return sDataType
            End Get
            Set(ByVal Value As String)
                sDataType = Value
            End Set
        End Property

        ''' <summary>
        ''' Leaves both fields Nothing, in which case ToString returns Nothing.
        ''' </summary>
        Public Sub New()

        End Sub

        Public Sub New(ByVal column As String, ByVal datatype As String)

            sColumn = column
            sDataType = datatype

        End Sub


        Public Overrides Function ToString() As String

            Return Column

        End Function

    End Class

#End Region

#Region "Save To..."

    ''' <summary>
    ''' The dialog's extension and filter follow the language radio. It writes the text of the
    ''' current tab, overwriting any existing file at the chosen path.
    ''' </summary>
    Private Sub btnSaveToFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSaveToFile.Click

        Dim sfdSaveDialog As New Windows.Forms.SaveFileDialog
        Dim swWriter As StreamWriter

        With sfdSaveDialog
            .AddExtension = True

            If rbSQL.Checked Then

                .DefaultExt = ".sql"
                .Filter = "Sql file|*.sql"

            Else

                .DefaultExt = ".vb"
                .Filter = "Visual Basic file|*.vb"

            End If

            If .ShowDialog(Me) = Windows.Forms.DialogResult.OK Then

                swWriter = New StreamWriter(.FileName)

                If tcCodes.SelectedTab Is tpStandardProcedures Then
                    swWriter.Write(txtSQL.Text)

                ElseIf tcCodes.SelectedTab Is tpCustomSql Then

                    swWriter.Write(txtCustomSql.Text)

                End If

                swWriter.Close()

            End If

        End With

    End Sub

    Private Sub btnSaveToDatabase_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSaveToDatabase.Click

        ' Runs the custom text as a single command against the selected database after
        ' confirmation. ValidateButtonStates enables this button only on the custom tab in SQL
        ' mode.
        If MessageBox.Show("Are you sure?", "SQLgenerator", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then

            Dim cmdWriter As New SqlCommand
            Dim sDatabase As String = cbDatabases.SelectedValue.ToString

            With cmdWriter

                .Connection = cDbConnection
                ' Earlier USE or ChangeDatabase calls may have left the shared connection on
                ' another database, so it is switched explicitly first.
                .Connection.ChangeDatabase(sDatabase)
                .CommandType = CommandType.Text
                .CommandText = txtCustomSql.Text
                .ExecuteNonQuery()

            End With

        End If

    End Sub

    ''' <summary>
    ''' Works on the checked tables, not the highlighted one. SQL mode writes every chosen procedure
    ''' for every checked table into one file. VB mode writes one .vb file per table into a chosen
    ''' folder, with the content chosen by the current tab. One SqlWriter is reused, and all its
    ''' inputs are reassigned for each table so nothing carries over.
    ''' </summary>
    Private Sub btnSaveAllToFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSaveAllToFile.Click

        Dim sqlWriter As New SqlWriter

        ' SQL style
        If bLanguage = 0 Then

            Dim fdSaveTo As New Windows.Forms.SaveFileDialog
            With fdSaveTo

                .AddExtension = True
                .DefaultExt = ".sql"

                If .ShowDialog(Me) = Windows.Forms.DialogResult.OK Then

                    Dim swWriter As New StreamWriter(.FileName)
                    Dim sSelectedDatabase As String = cbDatabases.Text
                    Dim sColumns() As String
                    Dim sColumn As String
                    Dim liColumnDataTypes As List(Of String)
                    Dim sPrimarykey() As String
                    Dim liPrimaryKeyDataTypes As List(Of String)

                    ' Each checked table is written with the same procedure rules as GenerateSQL.
                    ' The one difference is that update here also needs HasIdentity.
                    For Each sSelectedTable As String In clbTables.CheckedItems

                        sColumns = GetColumns(sSelectedDatabase, sSelectedTable)

                        ' Datatype for each column
                        liColumnDataTypes = New List(Of String)

                        For Each sColumn In sColumns

                            liColumnDataTypes.Add(GetDataType(sSelectedDatabase, sSelectedTable, sColumn))

                        Next

                        sPrimarykey = GetIdentity(sSelectedDatabase, sSelectedTable)
                        liPrimaryKeyDataTypes = New List(Of String)

                        For Each sKeyColumn As String In sPrimarykey

                            liPrimaryKeyDataTypes.Add(GetDataType(sSelectedDatabase, sSelectedTable, sKeyColumn))

                        Next

                        Dim sAutoCalculatedColumns() As String = GetAutoCalculatedColumns(sSelectedDatabase, sSelectedTable, sColumns)
                        With sqlWriter

                            .Table = sSelectedTable
                            .Columns = sColumns
                            .ColumnDataTypes = liColumnDataTypes.ToArray
                            .HasIdentity = IsIdentityAvailable(sSelectedDatabase, sSelectedTable)
                            .PrimaryKeyColumn = sPrimarykey
                            .PrimaryKeyDataType = liPrimaryKeyDataTypes.ToArray
                            .AutoCalculatedColumns = sAutoCalculatedColumns

                        End With

                        If cbSelectAll.Checked Then

                            swWriter.Write(sqlWriter.SelectAllStatement)
                            swWriter.WriteLine("GO")

                        End If

                        If cbSelectById.Checked = True And sqlWriter.HasIdentity = True And sqlWriter.PrimaryKeyColumn.Length > 0 Then

                            swWriter.Write(sqlWriter.SelectByIdStatement)
                            swWriter.WriteLine("GO")

                        End If

                        If cbInsert.Checked Then

                            swWriter.Write(sqlWriter.InsertStatement)
                            swWriter.WriteLine("GO")

                        End If

                        If cbUpdate.Checked = True And sqlWriter.HasIdentity = True And sqlWriter.PrimaryKeyColumn.Length > 0 Then

                            swWriter.Write(sqlWriter.UpdateStatement)
                            swWriter.WriteLine("GO")

                        End If

                        If cbDelete.Checked And sqlWriter.PrimaryKeyColumn.Length > 0 Then

                            swWriter.Write(sqlWriter.DeleteStatement)
                            swWriter.WriteLine("GO")

                        End If

                    Next

                    swWriter.Close()

                End If

            End With

            ' VB
        ElseIf bLanguage = 1 Then

            Dim fdBrowseTo As New Windows.Forms.FolderBrowserDialog
            With fdBrowseTo

                .RootFolder = Environment.SpecialFolder.Desktop
                .ShowNewFolderButton = True

                If .ShowDialog(Me) = DialogResult.OK Then

                    Dim swWriter As StreamWriter
                    For Each sSelectedTable As String In clbTables.CheckedItems

                        ' The file path is the chosen folder, a backslash and the table name. An
                        ' existing file of that name is overwritten.
                        swWriter = New StreamWriter(.SelectedPath & "\" & sSelectedTable & ".vb")

                        ' This uses SelectedValue where the SQL branch uses cbDatabases.Text. Both
                        ' come from the same bound list of names.
                        Dim sSelectedDatabase As String = cbDatabases.SelectedValue.ToString
                        Dim sColumns() As String = GetColumns(sSelectedDatabase, sSelectedTable)
                        Dim liColumnDataTypes As New List(Of String)
                        For Each sColumn As String In sColumns

                            liColumnDataTypes.Add(GetDataType(sSelectedDatabase, sSelectedTable, sColumn))

                        Next

                        Dim sPrimaryKey() As String = GetIdentity(sSelectedDatabase, sSelectedTable)
                        Dim liPrimaryKeyDataType As New List(Of String)
                        For Each sKeyColumn As String In sPrimaryKey

                            liPrimaryKeyDataType.Add(GetDataType(sSelectedDatabase, sSelectedTable, sKeyColumn))

                        Next

                        Dim sAutoCalculatedColumns() As String = GetAutoCalculatedColumns(sSelectedDatabase, sSelectedTable, sColumns)

                        If tcCodes.SelectedTab Is tpStandardProcedures Then
                            swWriter.Write(VBWriter.WriteVB(sSelectedTable, sColumns, liColumnDataTypes.ToArray))
                        Else
                            swWriter.Write(VBWriter.WriteDataLayer(sSelectedDatabase, sSelectedTable, sPrimaryKey, liPrimaryKeyDataType.ToArray, sColumns, liColumnDataTypes.ToArray, sAutoCalculatedColumns))
                        End If
                        swWriter.Close()

                    Next

                End If


            End With

        End If

    End Sub

    ''' <summary>
    ''' Runs each chosen procedure for every checked table as its own ExecuteNonQuery. No GO
    ''' separators are needed, because GO is a client batch marker and not T-SQL. ChangeDatabase
    ''' runs once up front. The later helper USE statements target the same database, so the
    ''' connection stays on it.
    ''' </summary>
    Private Sub btnSaveAllToDatabase_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSaveAllToDatabase.Click
        If MessageBox.Show("Are you sure?", "SQLgenerator", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then

            Dim cmdWriter As New SqlCommand

            Dim sqlWriter As New SqlWriter
            Dim sDatabase As String = cbDatabases.SelectedValue.ToString

            With cmdWriter

                .Connection = cDbConnection
                .Connection.ChangeDatabase(sDatabase)
                .CommandType = CommandType.Text

            End With

            Dim sColumns() As String
            Dim sColumn As String
            Dim liColumnDataTypes As List(Of String)
            Dim sPrimarykey() As String
            Dim liPrimaryKeyDataTypes As List(Of String)

            For Each sSelectedTable As String In clbTables.CheckedItems

                sColumns = GetColumns(sDatabase, sSelectedTable)

                ' Datatype for each column
                liColumnDataTypes = New List(Of String)

                For Each sColumn In sColumns

                    liColumnDataTypes.Add(GetDataType(sDatabase, sSelectedTable, sColumn))

                Next

                Dim sAutoCalculatedColumns() As String = GetAutoCalculatedColumns(sDatabase, sSelectedTable, sColumns)

                sPrimarykey = GetIdentity(sDatabase, sSelectedTable)
                liPrimaryKeyDataTypes = New List(Of String)

                For Each sKeyColumn As String In sPrimarykey

                    liPrimaryKeyDataTypes.Add(GetDataType(sDatabase, sSelectedTable, sKeyColumn))

                Next

                With sqlWriter

                    .Table = sSelectedTable
                    .Columns = sColumns
                    .ColumnDataTypes = liColumnDataTypes.ToArray
                    .HasIdentity = IsIdentityAvailable(sDatabase, sSelectedTable)
                    .PrimaryKeyColumn = sPrimarykey
                    .PrimaryKeyDataType = liPrimaryKeyDataTypes.ToArray
                    .AutoCalculatedColumns = sAutoCalculatedColumns

                End With

                If cbSelectAll.Checked = True Then

                    With cmdWriter

                        .CommandText = sqlWriter.SelectAllStatement
                        .ExecuteNonQuery()

                    End With

                End If

                If cbSelectById.Checked = True And sqlWriter.HasIdentity = True And sqlWriter.PrimaryKeyColumn.Length > 0 Then

                    With cmdWriter

                        .CommandText = sqlWriter.SelectByIdStatement
                        .ExecuteNonQuery()

                    End With

                End If

                If cbInsert.Checked = True Then

                    With cmdWriter

                        .CommandText = sqlWriter.InsertStatement
                        .ExecuteNonQuery()

                    End With

                End If

                If cbUpdate.Checked = True And sqlWriter.HasIdentity = True And sqlWriter.PrimaryKeyColumn.Length > 0 Then

                    With cmdWriter

                        .CommandText = sqlWriter.UpdateStatement
                        .ExecuteNonQuery()

                    End With

                End If

                If cbDelete.Checked = True And sqlWriter.PrimaryKeyColumn.Length > 0 Then

                    With cmdWriter

                        .CommandText = sqlWriter.DeleteStatement
                        .ExecuteNonQuery()

                    End With

                End If

            Next

        End If

    End Sub

#End Region

#Region " Language "

    Private Sub rbVB_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbVB.CheckedChanged

        If rbVB.Checked = True Then

            ' bLanguage is set before GenerateSQL so that the regeneration uses the VB rules. The
            ' column picker and the procedure checkboxes are hidden or disabled because VB mode
            ' ignores them.
            bLanguage = 1
            tpCustomSql.Text = "Data Layer"
            tpStandardProcedures.Text = "Business Object"
            pnlColumnSelect.Visible = False

            gbProcedures.Enabled = False

            GenerateSQL()
            ValidateButtonStates()

        End If
    End Sub
    Private Sub rbSQL_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbSQL.CheckedChanged

        ' Both radios raise CheckedChanged on a switch, and only the one becoming checked acts.
        ' txtCustomSql is cleared here because it held the VB data layer.
        If rbSQL.Checked = True Then

            bLanguage = 0
            tpCustomSql.Text = "Custom SQL"
            tpStandardProcedures.Text = "Procedures"
            txtCustomSql.Text = ""
            pnlColumnSelect.Visible = True

            gbProcedures.Enabled = True

            GenerateSQL()
            ValidateButtonStates()

        End If

    End Sub

#End Region

#Region "Form Events"

    ''' <summary>
    ''' Closes the shared connection if one was created and is still open.
    ''' </summary>
    Private Sub frmMain_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

        If cDbConnection IsNot Nothing Then

            If cDbConnection.State = ConnectionState.Open Then
                cDbConnection.Close()
            End If

        End If

    End Sub

    Private Sub txtSQL_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSQL.TextChanged
        ' The save-to-file state depends on whether txtSQL is empty.
        Call ValidateButtonStates()
    End Sub

    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' A saved connection string is restored only when the remember setting is on and the value
        ' is not empty.
        If My.Settings.rememberlastconnectionstring = True And My.Settings.lastconnectionstring <> String.Empty Then

            txtServer.Text = My.Settings.lastconnectionstring

        End If

        ' Every selection and save button starts disabled. They are enabled later by connecting,
        ' selecting a database or table, and ValidateButtonStates.
        btnDeselectAllTables.Enabled = False
        btnSelectAllTables.Enabled = False
        btnSaveAllToDatabase.Enabled = False
        btnSaveAllToFile.Enabled = False
        btnSaveToDatabase.Enabled = False
        btnSaveToFile.Enabled = False

    End Sub

    Private Sub llblOptions_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles llblOptions.LinkClicked

        Dim opOptions As New Options
        opOptions.ShowDialog(Me)
        ' The dialog is disposed explicitly because a form shown with ShowDialog is not disposed
        ' when it closes. The output is then regenerated.
        opOptions.Dispose()

        Call GenerateSQL()

    End Sub

    ''' <summary>
    ''' Runs when the user switches tabs.
    ''' </summary>
    Private Sub tcCodes_Selected(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TabControlEventArgs) Handles tcCodes.Selected

        ' In SQL mode GenerateSQL writes a different box depending on the tab, so switching tabs
        ' regenerates the output and rechecks the buttons.
        Call GenerateSQL()
        Call ValidateButtonStates()

    End Sub

    Private Sub txtCustomSql_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtCustomSql.TextChanged

        ' Only acts on the custom tab. Save-to-database follows the SQL radio, because only SQL
        ' text can be run.
        If tcCodes.SelectedTab Is tpCustomSql Then

            If txtCustomSql.Text = String.Empty Then

                btnSaveToDatabase.Enabled = False
                btnSaveToFile.Enabled = False

            Else

                btnSaveToDatabase.Enabled = rbSQL.Checked
                btnSaveToFile.Enabled = True

            End If

        End If

    End Sub

#End Region

    ''' <summary>
    ''' Enables buttons from the current state. Save-all-to-database needs checked tables, the
    ''' Procedures tab and SQL mode. Save-all-to-file needs only checked tables. Save-to-database
    ''' needs non-empty custom text, the custom tab and SQL mode. Save-to-file needs non-empty text
    ''' in the box of the current tab.
    ''' </summary>
    Private Sub ValidateButtonStates()

        If clbTables.CheckedItems.Count > 0 And _
             (tcCodes.SelectedTab Is tpStandardProcedures And _
               rbSQL.Checked) Then
            btnSaveAllToDatabase.Enabled = True
        Else
            btnSaveAllToDatabase.Enabled = False
        End If

        If clbTables.CheckedItems.Count > 0 Then
            btnSaveAllToFile.Enabled = True
        Else
            btnSaveAllToFile.Enabled = False
        End If

        If txtCustomSql.Text <> String.Empty And _
          (tcCodes.SelectedTab Is tpCustomSql And _
            rbSQL.Checked) Then
            btnSaveToDatabase.Enabled = True
        Else
            btnSaveToDatabase.Enabled = False
        End If

        If (txtSQL.Text <> String.Empty And _
          tcCodes.SelectedTab Is tpStandardProcedures) _
          Or (txtCustomSql.Text <> String.Empty And _
          tcCodes.SelectedTab Is tpCustomSql) Then
            btnSaveToFile.Enabled = True
        Else
            btnSaveToFile.Enabled = False
        End If
    End Sub


End Class
