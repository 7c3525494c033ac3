Imports System.Reflection

''' <summary>
''' Answers the modal dialog that the program opens, from a Windows Forms timer running in its loop.
''' </summary>
Friend Module Dialogs

    Friend Sub Answer(ByVal action As Action(Of Form))
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick, Sub()
                                   For Each dialog As Form In Application.OpenForms
                                       If dialog.Modal Then
                                           timer.Dispose()
                                           action(dialog)
                                           Exit For
                                       End If
                                   Next
                               End Sub
        timer.Start()
    End Sub

    ''' <summary>Clicks the button whose text, without its accelerator, is text.</summary>
    Friend Sub Click(ByVal dialog As Control, ByVal text As String)
        FindControl(Of Button)(dialog, Function(b) b.Text.Replace("&", "") = text).PerformClick()
    End Sub

    Friend Function FindControl(Of T As Control)(ByVal parent As Control, ByVal match As Func(Of T, Boolean)) As T
        For Each child As Control In parent.Controls
            If TypeOf child Is T AndAlso match(DirectCast(child, T)) Then Return DirectCast(child, T)
            Dim found As T = FindControl(child, match)
            If found IsNot Nothing Then Return found
        Next
        Return Nothing
    End Function

    ''' <summary>Answers the save dialog with fileName.</summary>
    Friend Sub SaveAs(ByVal fileName As String)
        Answer(Sub(dialog)
                   FindControl(Of ComboBox)(dialog, Function(c) c.DropDownStyle <> ComboBoxStyle.DropDownList).Text = fileName
                   Click(dialog, "Save")
               End Sub)
    End Sub

    ''' <summary>Answers the folder dialog with folder.</summary>
    Friend Sub ChooseFolder(ByVal folder As String)
        Answer(Sub(dialog)
                   Dim tree As TreeView = FindControl(Of TreeView)(dialog, Function(t) True)
                   Dim browser As Object = tree.GetType().GetField("parentDialog", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(tree)
                   GetType(FolderBrowserDialog).GetField("selectedPath", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(browser, folder)
                   Click(dialog, "OK")
               End Sub)
    End Sub

    ''' <summary>The text that a message box shows.</summary>
    Friend Function MessageText(ByVal dialog As Form) As String
        Return CStr(dialog.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(dialog))
    End Function

    ''' <summary>Raises LinkClicked as a click on the link does.</summary>
    Friend Sub ClickLink(ByVal link As LinkLabel)
        GetType(LinkLabel).GetMethod("OnLinkClicked", BindingFlags.Instance Or BindingFlags.NonPublic) _
            .Invoke(link, {New LinkLabelLinkClickedEventArgs(link.Links(0))})
    End Sub

End Module
