<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Options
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
        Me.lblSelectAll = New System.Windows.Forms.Label
        Me.txtSelectAll = New System.Windows.Forms.TextBox
        Me.lblSelectById = New System.Windows.Forms.Label
        Me.txtSelectById = New System.Windows.Forms.TextBox
        Me.lblInsert = New System.Windows.Forms.Label
        Me.txtInsert = New System.Windows.Forms.TextBox
        Me.lblUpdate = New System.Windows.Forms.Label
        Me.txtUpdate = New System.Windows.Forms.TextBox
        Me.lblDelete = New System.Windows.Forms.Label
        Me.txtDelete = New System.Windows.Forms.TextBox
        Me.lblTableName = New System.Windows.Forms.Label
        Me.cbRememberLastConnectionString = New System.Windows.Forms.CheckBox
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'lblSelectAll
        '
        Me.lblSelectAll.AutoSize = True
        Me.lblSelectAll.Location = New System.Drawing.Point(12, 18)
        Me.lblSelectAll.Name = "lblSelectAll"
        Me.lblSelectAll.Size = New System.Drawing.Size(100, 17)
        Me.lblSelectAll.TabIndex = 0
        Me.lblSelectAll.Text = "Select All"
        '
        'txtSelectAll
        '
        Me.txtSelectAll.Location = New System.Drawing.Point(120, 15)
        Me.txtSelectAll.Name = "txtSelectAll"
        Me.txtSelectAll.Size = New System.Drawing.Size(220, 22)
        Me.txtSelectAll.TabIndex = 1
        '
        'lblSelectById
        '
        Me.lblSelectById.AutoSize = True
        Me.lblSelectById.Location = New System.Drawing.Point(12, 48)
        Me.lblSelectById.Name = "lblSelectById"
        Me.lblSelectById.Size = New System.Drawing.Size(100, 17)
        Me.lblSelectById.TabIndex = 2
        Me.lblSelectById.Text = "Select By Id"
        '
        'txtSelectById
        '
        Me.txtSelectById.Location = New System.Drawing.Point(120, 45)
        Me.txtSelectById.Name = "txtSelectById"
        Me.txtSelectById.Size = New System.Drawing.Size(220, 22)
        Me.txtSelectById.TabIndex = 3
        '
        'lblInsert
        '
        Me.lblInsert.AutoSize = True
        Me.lblInsert.Location = New System.Drawing.Point(12, 78)
        Me.lblInsert.Name = "lblInsert"
        Me.lblInsert.Size = New System.Drawing.Size(100, 17)
        Me.lblInsert.TabIndex = 4
        Me.lblInsert.Text = "Insert"
        '
        'txtInsert
        '
        Me.txtInsert.Location = New System.Drawing.Point(120, 75)
        Me.txtInsert.Name = "txtInsert"
        Me.txtInsert.Size = New System.Drawing.Size(220, 22)
        Me.txtInsert.TabIndex = 5
        '
        'lblUpdate
        '
        Me.lblUpdate.AutoSize = True
        Me.lblUpdate.Location = New System.Drawing.Point(12, 108)
        Me.lblUpdate.Name = "lblUpdate"
        Me.lblUpdate.Size = New System.Drawing.Size(100, 17)
        Me.lblUpdate.TabIndex = 6
        Me.lblUpdate.Text = "Update"
        '
        'txtUpdate
        '
        Me.txtUpdate.Location = New System.Drawing.Point(120, 105)
        Me.txtUpdate.Name = "txtUpdate"
        Me.txtUpdate.Size = New System.Drawing.Size(220, 22)
        Me.txtUpdate.TabIndex = 7
        '
        'lblDelete
        '
        Me.lblDelete.AutoSize = True
        Me.lblDelete.Location = New System.Drawing.Point(12, 138)
        Me.lblDelete.Name = "lblDelete"
        Me.lblDelete.Size = New System.Drawing.Size(100, 17)
        Me.lblDelete.TabIndex = 8
        Me.lblDelete.Text = "Delete"
        '
        'txtDelete
        '
        Me.txtDelete.Location = New System.Drawing.Point(120, 135)
        Me.txtDelete.Name = "txtDelete"
        Me.txtDelete.Size = New System.Drawing.Size(220, 22)
        Me.txtDelete.TabIndex = 9
        '
        'lblTableName
        '
        Me.lblTableName.AutoSize = True
        Me.lblTableName.Location = New System.Drawing.Point(117, 165)
        Me.lblTableName.Name = "lblTableName"
        Me.lblTableName.Size = New System.Drawing.Size(140, 17)
        Me.lblTableName.TabIndex = 10
        Me.lblTableName.Text = "§ = table name"
        '
        'cbRememberLastConnectionString
        '
        Me.cbRememberLastConnectionString.AutoSize = True
        Me.cbRememberLastConnectionString.Location = New System.Drawing.Point(15, 195)
        Me.cbRememberLastConnectionString.Name = "cbRememberLastConnectionString"
        Me.cbRememberLastConnectionString.Size = New System.Drawing.Size(260, 21)
        Me.cbRememberLastConnectionString.TabIndex = 11
        Me.cbRememberLastConnectionString.Text = "Remember last connection string"
        Me.cbRememberLastConnectionString.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.Location = New System.Drawing.Point(134, 230)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(100, 28)
        Me.btnOK.TabIndex = 12
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(240, 230)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(100, 28)
        Me.btnCancel.TabIndex = 13
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'Options
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(355, 270)
        Me.Controls.Add(Me.lblSelectAll)
        Me.Controls.Add(Me.txtSelectAll)
        Me.Controls.Add(Me.lblSelectById)
        Me.Controls.Add(Me.txtSelectById)
        Me.Controls.Add(Me.lblInsert)
        Me.Controls.Add(Me.txtInsert)
        Me.Controls.Add(Me.lblUpdate)
        Me.Controls.Add(Me.txtUpdate)
        Me.Controls.Add(Me.lblDelete)
        Me.Controls.Add(Me.txtDelete)
        Me.Controls.Add(Me.lblTableName)
        Me.Controls.Add(Me.cbRememberLastConnectionString)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Options"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Options"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblSelectAll As System.Windows.Forms.Label
    Friend WithEvents txtSelectAll As System.Windows.Forms.TextBox
    Friend WithEvents lblSelectById As System.Windows.Forms.Label
    Friend WithEvents txtSelectById As System.Windows.Forms.TextBox
    Friend WithEvents lblInsert As System.Windows.Forms.Label
    Friend WithEvents txtInsert As System.Windows.Forms.TextBox
    Friend WithEvents lblUpdate As System.Windows.Forms.Label
    Friend WithEvents txtUpdate As System.Windows.Forms.TextBox
    Friend WithEvents lblDelete As System.Windows.Forms.Label
    Friend WithEvents txtDelete As System.Windows.Forms.TextBox
    Friend WithEvents lblTableName As System.Windows.Forms.Label
    Friend WithEvents cbRememberLastConnectionString As System.Windows.Forms.CheckBox
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button

End Class
