<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' One test a job, through frmMain shown as the program shows its main form.
''' </summary>
Public Class FormJobTests

    <Fact>
    Public Sub StartShowsRememberedConnectionStringAndDisabledActions()
        SQLgenerator.My.MySettings.Default.rememberlastconnectionstring = True
        SQLgenerator.My.MySettings.Default.lastconnectionstring = "Data Source=remembered"
        Using form As New SQLgenerator.frmMain
            form.Show()
            Assert.Equal("Data Source=remembered", form.txtServer.Text)
            For Each button As Button In {form.btnSelectAllTables, form.btnDeselectAllTables, form.btnSaveToFile, _
                                          form.btnSaveToDatabase, form.btnSaveAllToFile, form.btnSaveAllToDatabase}
                Assert.False(button.Enabled, button.Name)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub OptionsKeepEditedPatternOnOkOnly()
        Dim settings = SQLgenerator.My.MySettings.Default
        settings.spselectall = "sp_§_SelectAll"
        Using form As New SQLgenerator.frmMain
            form.Show()
            Answer(Sub(dialog)
                       DirectCast(dialog, SQLgenerator.Options).txtSelectAll.Text = "usp_§_All"
                       Click(dialog, "OK")
                   End Sub)
            ClickLink(form.llblOptions)
            Assert.Equal("usp_§_All", settings.spselectall)
            Answer(Sub(dialog)
                       DirectCast(dialog, SQLgenerator.Options).txtSelectAll.Text = "changed"
                       Click(dialog, "Cancel")
                   End Sub)
            ClickLink(form.llblOptions)
            Assert.Equal("usp_§_All", settings.spselectall)
        End Using
        settings.spselectall = "sp_§_SelectAll"
    End Sub

End Class
