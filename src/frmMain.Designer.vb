<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.scMain = New System.Windows.Forms.SplitContainer
        Me.llblOptions = New System.Windows.Forms.LinkLabel
        Me.gbLanguage = New System.Windows.Forms.GroupBox
        Me.rbVB = New System.Windows.Forms.RadioButton
        Me.rbSQL = New System.Windows.Forms.RadioButton
        Me.gbProcedures = New System.Windows.Forms.GroupBox
        Me.cbDelete = New System.Windows.Forms.CheckBox
        Me.cbUpdate = New System.Windows.Forms.CheckBox
        Me.cbInsert = New System.Windows.Forms.CheckBox
        Me.cbSelectById = New System.Windows.Forms.CheckBox
        Me.cbSelectAll = New System.Windows.Forms.CheckBox
        Me.cbDatabases = New System.Windows.Forms.ComboBox
        Me.lblDatabases = New System.Windows.Forms.Label
        Me.btnConnect = New System.Windows.Forms.Button
        Me.txtServer = New System.Windows.Forms.TextBox
        Me.lblServer = New System.Windows.Forms.Label
        Me.tcCodes = New System.Windows.Forms.TabControl
        Me.tpStandardProcedures = New System.Windows.Forms.TabPage
        Me.txtSQL = New System.Windows.Forms.TextBox
        Me.tpCustomSql = New System.Windows.Forms.TabPage
        Me.txtCustomSql = New System.Windows.Forms.TextBox
        Me.pnlColumnSelect = New System.Windows.Forms.Panel
        Me.lblColumn = New System.Windows.Forms.Label
        Me.cboColumns = New System.Windows.Forms.ComboBox
        Me.btnSaveAllToDatabase = New System.Windows.Forms.Button
        Me.btnSaveAllToFile = New System.Windows.Forms.Button
        Me.btnSaveToDatabase = New System.Windows.Forms.Button
        Me.btnSaveToFile = New System.Windows.Forms.Button
        Me.btnDeselectAllTables = New System.Windows.Forms.Button
        Me.btnSelectAllTables = New System.Windows.Forms.Button
        Me.lblTables = New System.Windows.Forms.Label
        Me.clbTables = New System.Windows.Forms.CheckedListBox
        Me.scMain.Panel1.SuspendLayout()
        Me.scMain.Panel2.SuspendLayout()
        Me.scMain.SuspendLayout()
        Me.gbLanguage.SuspendLayout()
        Me.gbProcedures.SuspendLayout()
        Me.tcCodes.SuspendLayout()
        Me.tpStandardProcedures.SuspendLayout()
        Me.tpCustomSql.SuspendLayout()
        Me.pnlColumnSelect.SuspendLayout()
        Me.SuspendLayout()
        '
        'scMain
        '
        Me.scMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.scMain.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.scMain.IsSplitterFixed = True
        Me.scMain.Location = New System.Drawing.Point(0, 0)
        Me.scMain.Margin = New System.Windows.Forms.Padding(4)
        Me.scMain.Name = "scMain"
        Me.scMain.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'scMain.Panel1
        '
        Me.scMain.Panel1.Controls.Add(Me.llblOptions)
        Me.scMain.Panel1.Controls.Add(Me.gbLanguage)
        Me.scMain.Panel1.Controls.Add(Me.gbProcedures)
        Me.scMain.Panel1.Controls.Add(Me.cbDatabases)
        Me.scMain.Panel1.Controls.Add(Me.lblDatabases)
        Me.scMain.Panel1.Controls.Add(Me.btnConnect)
        Me.scMain.Panel1.Controls.Add(Me.txtServer)
        Me.scMain.Panel1.Controls.Add(Me.lblServer)
        '
        'scMain.Panel2
        '
        Me.scMain.Panel2.Controls.Add(Me.tcCodes)
        Me.scMain.Panel2.Controls.Add(Me.btnSaveAllToDatabase)
        Me.scMain.Panel2.Controls.Add(Me.btnSaveAllToFile)
        Me.scMain.Panel2.Controls.Add(Me.btnSaveToDatabase)
        Me.scMain.Panel2.Controls.Add(Me.btnSaveToFile)
        Me.scMain.Panel2.Controls.Add(Me.btnDeselectAllTables)
        Me.scMain.Panel2.Controls.Add(Me.btnSelectAllTables)
        Me.scMain.Panel2.Controls.Add(Me.lblTables)
        Me.scMain.Panel2.Controls.Add(Me.clbTables)
        Me.scMain.Size = New System.Drawing.Size(1114, 703)
        Me.scMain.SplitterDistance = 100
        Me.scMain.SplitterWidth = 1
        Me.scMain.TabIndex = 0
        '
        'llblOptions
        '
        Me.llblOptions.AutoSize = True
        Me.llblOptions.Location = New System.Drawing.Point(416, 55)
        Me.llblOptions.Name = "llblOptions"
        Me.llblOptions.Size = New System.Drawing.Size(57, 17)
        Me.llblOptions.TabIndex = 7
        Me.llblOptions.TabStop = True
        Me.llblOptions.Text = "Options"
        Me.llblOptions.VisitedLinkColor = System.Drawing.Color.Blue
        '
        'gbLanguage
        '
        Me.gbLanguage.Controls.Add(Me.rbVB)
        Me.gbLanguage.Controls.Add(Me.rbSQL)
        Me.gbLanguage.Location = New System.Drawing.Point(495, 10)
        Me.gbLanguage.Margin = New System.Windows.Forms.Padding(4)
        Me.gbLanguage.Name = "gbLanguage"
        Me.gbLanguage.Padding = New System.Windows.Forms.Padding(4)
        Me.gbLanguage.Size = New System.Drawing.Size(128, 86)
        Me.gbLanguage.TabIndex = 6
        Me.gbLanguage.TabStop = False
        Me.gbLanguage.Text = "Language"
        '
        'rbVB
        '
        Me.rbVB.AutoSize = True
        Me.rbVB.Location = New System.Drawing.Point(9, 54)
        Me.rbVB.Margin = New System.Windows.Forms.Padding(4)
        Me.rbVB.Name = "rbVB"
        Me.rbVB.Size = New System.Drawing.Size(105, 21)
        Me.rbVB.TabIndex = 1
        Me.rbVB.TabStop = True
        Me.rbVB.Text = "Visual Basic"
        Me.rbVB.UseVisualStyleBackColor = True
        '
        'rbSQL
        '
        Me.rbSQL.AutoSize = True
        Me.rbSQL.Checked = True
        Me.rbSQL.Location = New System.Drawing.Point(9, 25)
        Me.rbSQL.Margin = New System.Windows.Forms.Padding(4)
        Me.rbSQL.Name = "rbSQL"
        Me.rbSQL.Size = New System.Drawing.Size(57, 21)
        Me.rbSQL.TabIndex = 0
        Me.rbSQL.TabStop = True
        Me.rbSQL.Text = "SQL"
        Me.rbSQL.UseVisualStyleBackColor = True
        '
        'gbProcedures
        '
        Me.gbProcedures.Controls.Add(Me.cbDelete)
        Me.gbProcedures.Controls.Add(Me.cbUpdate)
        Me.gbProcedures.Controls.Add(Me.cbInsert)
        Me.gbProcedures.Controls.Add(Me.cbSelectById)
        Me.gbProcedures.Controls.Add(Me.cbSelectAll)
        Me.gbProcedures.Location = New System.Drawing.Point(631, 10)
        Me.gbProcedures.Margin = New System.Windows.Forms.Padding(4)
        Me.gbProcedures.Name = "gbProcedures"
        Me.gbProcedures.Padding = New System.Windows.Forms.Padding(4)
        Me.gbProcedures.Size = New System.Drawing.Size(338, 86)
        Me.gbProcedures.TabIndex = 5
        Me.gbProcedures.TabStop = False
        Me.gbProcedures.Text = "Procedures"
        '
        'cbDelete
        '
        Me.cbDelete.AutoSize = True
        Me.cbDelete.Checked = True
        Me.cbDelete.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbDelete.Location = New System.Drawing.Point(254, 25)
        Me.cbDelete.Margin = New System.Windows.Forms.Padding(4)
        Me.cbDelete.Name = "cbDelete"
        Me.cbDelete.Size = New System.Drawing.Size(71, 21)
        Me.cbDelete.TabIndex = 4
        Me.cbDelete.Text = "Delete"
        Me.cbDelete.UseVisualStyleBackColor = True
        '
        'cbUpdate
        '
        Me.cbUpdate.AutoSize = True
        Me.cbUpdate.Checked = True
        Me.cbUpdate.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbUpdate.Location = New System.Drawing.Point(148, 54)
        Me.cbUpdate.Margin = New System.Windows.Forms.Padding(4)
        Me.cbUpdate.Name = "cbUpdate"
        Me.cbUpdate.Size = New System.Drawing.Size(76, 21)
        Me.cbUpdate.TabIndex = 3
        Me.cbUpdate.Text = "Update"
        Me.cbUpdate.UseVisualStyleBackColor = True
        '
        'cbInsert
        '
        Me.cbInsert.AutoSize = True
        Me.cbInsert.Checked = True
        Me.cbInsert.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbInsert.Location = New System.Drawing.Point(148, 25)
        Me.cbInsert.Margin = New System.Windows.Forms.Padding(4)
        Me.cbInsert.Name = "cbInsert"
        Me.cbInsert.Size = New System.Drawing.Size(65, 21)
        Me.cbInsert.TabIndex = 2
        Me.cbInsert.Text = "Insert"
        Me.cbInsert.UseVisualStyleBackColor = True
        '
        'cbSelectById
        '
        Me.cbSelectById.AutoSize = True
        Me.cbSelectById.Checked = True
        Me.cbSelectById.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbSelectById.Location = New System.Drawing.Point(9, 54)
        Me.cbSelectById.Margin = New System.Windows.Forms.Padding(4)
        Me.cbSelectById.Name = "cbSelectById"
        Me.cbSelectById.Size = New System.Drawing.Size(104, 21)
        Me.cbSelectById.TabIndex = 1
        Me.cbSelectById.Text = "Select By Id"
        Me.cbSelectById.UseVisualStyleBackColor = True
        '
        'cbSelectAll
        '
        Me.cbSelectAll.AutoSize = True
        Me.cbSelectAll.Checked = True
        Me.cbSelectAll.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbSelectAll.Location = New System.Drawing.Point(9, 25)
        Me.cbSelectAll.Margin = New System.Windows.Forms.Padding(4)
        Me.cbSelectAll.Name = "cbSelectAll"
        Me.cbSelectAll.Size = New System.Drawing.Size(88, 21)
        Me.cbSelectAll.TabIndex = 0
        Me.cbSelectAll.Text = "Select All"
        Me.cbSelectAll.UseVisualStyleBackColor = True
        '
        'cbDatabases
        '
        Me.cbDatabases.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cbDatabases.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cbDatabases.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbDatabases.FormattingEnabled = True
        Me.cbDatabases.Location = New System.Drawing.Point(139, 52)
        Me.cbDatabases.Margin = New System.Windows.Forms.Padding(4)
        Me.cbDatabases.Name = "cbDatabases"
        Me.cbDatabases.Size = New System.Drawing.Size(225, 24)
        Me.cbDatabases.TabIndex = 4
        '
        'lblDatabases
        '
        Me.lblDatabases.AutoSize = True
        Me.lblDatabases.Location = New System.Drawing.Point(17, 55)
        Me.lblDatabases.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblDatabases.Name = "lblDatabases"
        Me.lblDatabases.Size = New System.Drawing.Size(76, 17)
        Me.lblDatabases.TabIndex = 3
        Me.lblDatabases.Text = "Databases"
        '
        'btnConnect
        '
        Me.btnConnect.Location = New System.Drawing.Point(373, 10)
        Me.btnConnect.Margin = New System.Windows.Forms.Padding(4)
        Me.btnConnect.Name = "btnConnect"
        Me.btnConnect.Size = New System.Drawing.Size(100, 28)
        Me.btnConnect.TabIndex = 2
        Me.btnConnect.Text = "Connect"
        Me.btnConnect.UseVisualStyleBackColor = True
        '
        'txtServer
        '
        Me.txtServer.Location = New System.Drawing.Point(139, 13)
        Me.txtServer.Margin = New System.Windows.Forms.Padding(4)
        Me.txtServer.Name = "txtServer"
        Me.txtServer.Size = New System.Drawing.Size(225, 22)
        Me.txtServer.TabIndex = 1
        '
        'lblServer
        '
        Me.lblServer.Location = New System.Drawing.Point(17, 16)
        Me.lblServer.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblServer.Name = "lblServer"
        Me.lblServer.Size = New System.Drawing.Size(114, 17)
        Me.lblServer.TabIndex = 0
        Me.lblServer.Text = "Connectionstring"
        '
        'tcCodes
        '
        Me.tcCodes.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tcCodes.Controls.Add(Me.tpStandardProcedures)
        Me.tcCodes.Controls.Add(Me.tpCustomSql)
        Me.tcCodes.Location = New System.Drawing.Point(271, 12)
        Me.tcCodes.Name = "tcCodes"
        Me.tcCodes.SelectedIndex = 0
        Me.tcCodes.Size = New System.Drawing.Size(837, 541)
        Me.tcCodes.TabIndex = 10
        '
        'tpStandardProcedures
        '
        Me.tpStandardProcedures.Controls.Add(Me.txtSQL)
        Me.tpStandardProcedures.Location = New System.Drawing.Point(4, 25)
        Me.tpStandardProcedures.Name = "tpStandardProcedures"
        Me.tpStandardProcedures.Padding = New System.Windows.Forms.Padding(3)
        Me.tpStandardProcedures.Size = New System.Drawing.Size(829, 512)
        Me.tpStandardProcedures.TabIndex = 0
        Me.tpStandardProcedures.Text = "Sql Procedures"
        Me.tpStandardProcedures.UseVisualStyleBackColor = True
        '
        'txtSQL
        '
        Me.txtSQL.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtSQL.Location = New System.Drawing.Point(3, 3)
        Me.txtSQL.Margin = New System.Windows.Forms.Padding(4)
        Me.txtSQL.Multiline = True
        Me.txtSQL.Name = "txtSQL"
        Me.txtSQL.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtSQL.Size = New System.Drawing.Size(823, 506)
        Me.txtSQL.TabIndex = 9
        '
        'tpCustomSql
        '
        Me.tpCustomSql.Controls.Add(Me.txtCustomSql)
        Me.tpCustomSql.Controls.Add(Me.pnlColumnSelect)
        Me.tpCustomSql.Location = New System.Drawing.Point(4, 25)
        Me.tpCustomSql.Name = "tpCustomSql"
        Me.tpCustomSql.Padding = New System.Windows.Forms.Padding(3)
        Me.tpCustomSql.Size = New System.Drawing.Size(829, 512)
        Me.tpCustomSql.TabIndex = 1
        Me.tpCustomSql.Text = "Custom Sql"
        Me.tpCustomSql.UseVisualStyleBackColor = True
        '
        'txtCustomSql
        '
        Me.txtCustomSql.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtCustomSql.Location = New System.Drawing.Point(3, 33)
        Me.txtCustomSql.Multiline = True
        Me.txtCustomSql.Name = "txtCustomSql"
        Me.txtCustomSql.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtCustomSql.Size = New System.Drawing.Size(823, 476)
        Me.txtCustomSql.TabIndex = 0
        '
        'pnlColumnSelect
        '
        Me.pnlColumnSelect.Controls.Add(Me.lblColumn)
        Me.pnlColumnSelect.Controls.Add(Me.cboColumns)
        Me.pnlColumnSelect.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlColumnSelect.Location = New System.Drawing.Point(3, 3)
        Me.pnlColumnSelect.Name = "pnlColumnSelect"
        Me.pnlColumnSelect.Size = New System.Drawing.Size(823, 30)
        Me.pnlColumnSelect.TabIndex = 3
        '
        'lblColumn
        '
        Me.lblColumn.AutoSize = True
        Me.lblColumn.Location = New System.Drawing.Point(4, 6)
        Me.lblColumn.Name = "lblColumn"
        Me.lblColumn.Size = New System.Drawing.Size(55, 17)
        Me.lblColumn.TabIndex = 2
        Me.lblColumn.Text = "Column"
        '
        'cboColumns
        '
        Me.cboColumns.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboColumns.FormattingEnabled = True
        Me.cboColumns.Location = New System.Drawing.Point(65, 3)
        Me.cboColumns.Name = "cboColumns"
        Me.cboColumns.Size = New System.Drawing.Size(230, 24)
        Me.cboColumns.TabIndex = 1
        '
        'btnSaveAllToDatabase
        '
        Me.btnSaveAllToDatabase.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSaveAllToDatabase.Location = New System.Drawing.Point(863, 561)
        Me.btnSaveAllToDatabase.Margin = New System.Windows.Forms.Padding(4)
        Me.btnSaveAllToDatabase.Name = "btnSaveAllToDatabase"
        Me.btnSaveAllToDatabase.Size = New System.Drawing.Size(235, 28)
        Me.btnSaveAllToDatabase.TabIndex = 9
        Me.btnSaveAllToDatabase.Text = "Save all procedures to database"
        Me.btnSaveAllToDatabase.UseVisualStyleBackColor = True
        '
        'btnSaveAllToFile
        '
        Me.btnSaveAllToFile.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSaveAllToFile.Location = New System.Drawing.Point(725, 561)
        Me.btnSaveAllToFile.Margin = New System.Windows.Forms.Padding(4)
        Me.btnSaveAllToFile.Name = "btnSaveAllToFile"
        Me.btnSaveAllToFile.Size = New System.Drawing.Size(131, 28)
        Me.btnSaveAllToFile.TabIndex = 9
        Me.btnSaveAllToFile.Text = "Save all to file"
        Me.btnSaveAllToFile.UseVisualStyleBackColor = True
        '
        'btnSaveToDatabase
        '
        Me.btnSaveToDatabase.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnSaveToDatabase.Location = New System.Drawing.Point(379, 561)
        Me.btnSaveToDatabase.Margin = New System.Windows.Forms.Padding(4)
        Me.btnSaveToDatabase.Name = "btnSaveToDatabase"
        Me.btnSaveToDatabase.Size = New System.Drawing.Size(159, 28)
        Me.btnSaveToDatabase.TabIndex = 9
        Me.btnSaveToDatabase.Text = "Save to database"
        Me.btnSaveToDatabase.UseVisualStyleBackColor = True
        '
        'btnSaveToFile
        '
        Me.btnSaveToFile.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnSaveToFile.Enabled = False
        Me.btnSaveToFile.Location = New System.Drawing.Point(271, 561)
        Me.btnSaveToFile.Margin = New System.Windows.Forms.Padding(4)
        Me.btnSaveToFile.Name = "btnSaveToFile"
        Me.btnSaveToFile.Size = New System.Drawing.Size(100, 28)
        Me.btnSaveToFile.TabIndex = 9
        Me.btnSaveToFile.Text = "Save to file"
        Me.btnSaveToFile.UseVisualStyleBackColor = True
        '
        'btnDeselectAllTables
        '
        Me.btnDeselectAllTables.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnDeselectAllTables.Location = New System.Drawing.Point(143, 561)
        Me.btnDeselectAllTables.Margin = New System.Windows.Forms.Padding(4)
        Me.btnDeselectAllTables.Name = "btnDeselectAllTables"
        Me.btnDeselectAllTables.Size = New System.Drawing.Size(120, 28)
        Me.btnDeselectAllTables.TabIndex = 7
        Me.btnDeselectAllTables.Text = "Deselect all"
        Me.btnDeselectAllTables.UseVisualStyleBackColor = True
        '
        'btnSelectAllTables
        '
        Me.btnSelectAllTables.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnSelectAllTables.Location = New System.Drawing.Point(15, 561)
        Me.btnSelectAllTables.Margin = New System.Windows.Forms.Padding(4)
        Me.btnSelectAllTables.Name = "btnSelectAllTables"
        Me.btnSelectAllTables.Size = New System.Drawing.Size(120, 28)
        Me.btnSelectAllTables.TabIndex = 7
        Me.btnSelectAllTables.Text = "Select all"
        Me.btnSelectAllTables.UseVisualStyleBackColor = True
        '
        'lblTables
        '
        Me.lblTables.AutoSize = True
        Me.lblTables.Location = New System.Drawing.Point(17, 12)
        Me.lblTables.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblTables.Name = "lblTables"
        Me.lblTables.Size = New System.Drawing.Size(51, 17)
        Me.lblTables.TabIndex = 6
        Me.lblTables.Text = "Tables"
        '
        'clbTables
        '
        Me.clbTables.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.clbTables.FormattingEnabled = True
        Me.clbTables.IntegralHeight = False
        Me.clbTables.Location = New System.Drawing.Point(16, 33)
        Me.clbTables.Margin = New System.Windows.Forms.Padding(4)
        Me.clbTables.Name = "clbTables"
        Me.clbTables.Size = New System.Drawing.Size(247, 520)
        Me.clbTables.TabIndex = 5
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1114, 703)
        Me.Controls.Add(Me.scMain)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MinimumSize = New System.Drawing.Size(980, 605)
        Me.Name = "frmMain"
        Me.Text = "SQLGenerator"
        Me.scMain.Panel1.ResumeLayout(False)
        Me.scMain.Panel1.PerformLayout()
        Me.scMain.Panel2.ResumeLayout(False)
        Me.scMain.Panel2.PerformLayout()
        Me.scMain.ResumeLayout(False)
        Me.gbLanguage.ResumeLayout(False)
        Me.gbLanguage.PerformLayout()
        Me.gbProcedures.ResumeLayout(False)
        Me.gbProcedures.PerformLayout()
        Me.tcCodes.ResumeLayout(False)
        Me.tpStandardProcedures.ResumeLayout(False)
        Me.tpStandardProcedures.PerformLayout()
        Me.tpCustomSql.ResumeLayout(False)
        Me.tpCustomSql.PerformLayout()
        Me.pnlColumnSelect.ResumeLayout(False)
        Me.pnlColumnSelect.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents scMain As System.Windows.Forms.SplitContainer
    Friend WithEvents btnConnect As System.Windows.Forms.Button
    Friend WithEvents txtServer As System.Windows.Forms.TextBox
    Friend WithEvents lblServer As System.Windows.Forms.Label
    Friend WithEvents clbTables As System.Windows.Forms.CheckedListBox
    Friend WithEvents cbDatabases As System.Windows.Forms.ComboBox
    Friend WithEvents lblDatabases As System.Windows.Forms.Label
    Friend WithEvents lblTables As System.Windows.Forms.Label
    Friend WithEvents btnDeselectAllTables As System.Windows.Forms.Button
    Friend WithEvents btnSelectAllTables As System.Windows.Forms.Button
    Friend WithEvents gbProcedures As System.Windows.Forms.GroupBox
    Friend WithEvents cbInsert As System.Windows.Forms.CheckBox
    Friend WithEvents cbSelectById As System.Windows.Forms.CheckBox
    Friend WithEvents cbSelectAll As System.Windows.Forms.CheckBox
    Friend WithEvents cbDelete As System.Windows.Forms.CheckBox
    Friend WithEvents cbUpdate As System.Windows.Forms.CheckBox
    Friend WithEvents btnSaveToFile As System.Windows.Forms.Button
    Friend WithEvents btnSaveToDatabase As System.Windows.Forms.Button
    Friend WithEvents btnSaveAllToDatabase As System.Windows.Forms.Button
    Friend WithEvents btnSaveAllToFile As System.Windows.Forms.Button
    Friend WithEvents gbLanguage As System.Windows.Forms.GroupBox
    Friend WithEvents rbVB As System.Windows.Forms.RadioButton
    Friend WithEvents rbSQL As System.Windows.Forms.RadioButton
    Friend WithEvents llblOptions As System.Windows.Forms.LinkLabel
    Friend WithEvents tcCodes As System.Windows.Forms.TabControl
    Friend WithEvents tpStandardProcedures As System.Windows.Forms.TabPage
    Friend WithEvents txtSQL As System.Windows.Forms.TextBox
    Friend WithEvents tpCustomSql As System.Windows.Forms.TabPage
    Friend WithEvents lblColumn As System.Windows.Forms.Label
    Friend WithEvents cboColumns As System.Windows.Forms.ComboBox
    Friend WithEvents txtCustomSql As System.Windows.Forms.TextBox
    Friend WithEvents pnlColumnSelect As System.Windows.Forms.Panel

End Class
