''' <summary>
''' Menus which are built in code: the help menu on the start screen, and the support menu of
''' tools for distributors and support staff.
''' </summary>
Public Module Menus

    ''' <summary>
    ''' Builds a new help menu on each call, with two items wired to the handlers below. The caller
    ''' owns the returned item and places it.
    ''' </summary>
    Public Function CreateHelpMenu() As ToolStripMenuItem
        Dim mnuHelp As New ToolStripMenuItem(Strings.Item("Menu_Help", False))
        mnuHelp.DropDownItems.Add(Strings.Item("Menu_Help_Manual", False), Nothing, AddressOf OpenManual)
        mnuHelp.DropDownItems.Add(Strings.Item("Menu_Help_About", False), Nothing, AddressOf ShowAbout)
        Return mnuHelp
    End Function

    ''' <summary>
    ''' Looks only for index.html in AM.ManualFolder. When it is missing, the %0 in the message is
    ''' replaced by the full path that was tried, so the user can see where the manual is expected.
    ''' </summary>
    Private Sub OpenManual(sender As Object, e As EventArgs)
        Dim strManual As String = IO.Path.Combine(AM.ManualFolder, "index.html")
        If IO.File.Exists(strManual) Then
            AM.ShellOpen(strManual)
        Else
            MsgBox(Strings.Item("Menu_Help_Manual_Missing", False).Replace("%0", strManual))
        End If
    End Sub

    ''' <summary>
    ''' One message box shows the App text and the version on one line, and the current licence's
    ''' application name on the next.
    ''' </summary>
    Private Sub ShowAbout(sender As Object, e As EventArgs)
        MsgBox(Strings.Item("App", False) & " " & SoftwareVersion.VersionString & vbCrLf & Licence.CurrentApplication.Name, MsgBoxStyle.Information)
    End Sub

    ''' <summary>
    ''' Appends four items with fixed English texts, which do not come from Strings. Calling this
    ''' twice on the same menu lists each item twice.
    ''' </summary>
    Public Sub PopulateSupportMenu(ByVal mnuSupport As ToolStripMenuItem)
        mnuSupport.DropDownItems.Add("Create licence...", Nothing, Sub() frmCreateLicense.Display())
        mnuSupport.DropDownItems.Add("Create package...", Nothing, Sub()
                                                                         ' The package form is modal and is disposed when its
                                                                         ' dialog closes. The licence form is opened through
                                                                         ' its own Display method instead.
                                                                         Using frm As New frmCreatePackage
                                                                             frm.ShowDialog()
                                                                         End Using
                                                                     End Sub)
        mnuSupport.DropDownItems.Add("Review resources...", Nothing, AddressOf ReviewResources)
        mnuSupport.DropDownItems.Add("View error screenshot...", Nothing, AddressOf ViewErrorScreenshot)
    End Sub

    Private Sub ReviewResources(sender As Object, e As EventArgs)
        Using dlg As New FolderBrowserDialog
            dlg.Description = "Folder of worksheets to review"
            If dlg.ShowDialog() <> DialogResult.OK Then Return
            ' The review form is modeless and is not disposed here. It receives only the chosen
            ' path, so the folder dialog can be disposed once the form is shown.
            Dim frm As New frmReviewResources(dlg.SelectedPath)
            frm.Show()
        End Using
    End Sub

    Private Sub ViewErrorScreenshot(sender As Object, e As EventArgs)
        Using dlg As New OpenFileDialog
            dlg.Filter = "Images|*.png;*.jpg;*.bmp|All files|*.*"
            If dlg.ShowDialog() <> DialogResult.OK Then Return
            ' The bitmap is loaded straight from the chosen file. With the "All files" filter, a
            ' file that is not an image makes the Bitmap constructor throw.
            Dim frm As New frmShowErrorScreenshot(New Bitmap(dlg.FileName))
            frm.Show()
        End Using
    End Sub

End Module
