''' <summary>
''' Lets the user edit the stored procedure settings and the remember-last-connection-string flag.
''' Load copies each My.Settings value into its control, and OK copies the controls back one to one,
''' so closing any other way leaves the settings unchanged.
''' </summary>
Public Class Options

    Private Sub Options_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        txtSelectAll.Text = My.Settings.spselectall
        txtSelectById.Text = My.Settings.spselectbyid
        txtInsert.Text = My.Settings.spinsert
        txtUpdate.Text = My.Settings.spupdate
        txtDelete.Text = My.Settings.spdelete
        cbRememberLastConnectionString.Checked = My.Settings.rememberlastconnectionstring

    End Sub

    ''' <summary>
    ''' OK closes the dialog through its DialogResult. Cancel changes nothing.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click

        ' This handler only assigns the values to My.Settings and does not call My.Settings.Save.
        My.Settings.spselectall = txtSelectAll.Text
        My.Settings.spselectbyid = txtSelectById.Text
        My.Settings.spinsert = txtInsert.Text
        My.Settings.spupdate = txtUpdate.Text
        My.Settings.spdelete = txtDelete.Text
        My.Settings.rememberlastconnectionstring = cbRememberLastConnectionString.Checked

    End Sub

End Class
