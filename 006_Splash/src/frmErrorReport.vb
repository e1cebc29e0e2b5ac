''' <summary>
''' Reports an error which the program did not handle. The report (the error, the sub errors and
''' events logged before it, the log and a screenshot) is written to the ErrorReports folder of
''' the shared folder, and its text shown to the user, who may carry on or close the program.
''' </summary>
Public Class frmErrorReport
    Inherits Form

    ''' <summary>
    ''' Errors logged since the last user action, included in the next report.
    ''' </summary>
    Public Shared ReadOnly SubErrors As New List(Of String)

    Public Enum OnceErrorContexts
        Startup
    End Enum
    Private Shared ReadOnly g_colReported As New List(Of OnceErrorContexts)

    Private ReadOnly txtReport As New TextBox With {.Dock = DockStyle.Fill, .Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Both, .WordWrap = False}
    Private ReadOnly lblExplain As New Label With {.Dock = DockStyle.Top, .Height = 48}
    Private ReadOnly pnlButtons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 36, .FlowDirection = FlowDirection.RightToLeft}
    Private ReadOnly btnContinue As New Button With {.AutoSize = True, .DialogResult = DialogResult.OK}
    Private ReadOnly btnQuit As New Button With {.AutoSize = True, .DialogResult = DialogResult.Abort}

    Private Sub New(ByVal strReport As String, ByVal strFile As String)
        Text = Strings.Item("Error_Title", False)
        lblExplain.Text = Strings.Item("Error_Explain", False).Replace("%0", strFile)
        btnContinue.Text = Strings.Item("Error_Continue", False)
        btnQuit.Text = Strings.Item("Quit", False)
        txtReport.Text = strReport
        ClientSize = New Size(640, 420)
        StartPosition = FormStartPosition.CenterScreen
        pnlButtons.Controls.AddRange(New Control() {btnQuit, btnContinue})
        Controls.AddRange(New Control() {txtReport, pnlButtons, lblExplain})
        AcceptButton = btnContinue
    End Sub

    Public Shared Sub UnhandledException(ByVal sender As Object, ByVal e As UnhandledExceptionEventArgs)
        ProcessErrorReport("Unhandled exception", e.ExceptionObject.ToString, True)
    End Sub

    Public Shared Sub ThreadException(ByVal sender As Object, ByVal e As Threading.ThreadExceptionEventArgs)
        If TypeOf e.Exception Is UserException Then
            MsgBox(Strings.Translate(e.Exception.Message))
        Else
            ProcessErrorReport("Thread exception", e.Exception.ToString, True)
        End If
    End Sub

    ''' <summary>
    ''' Reports the error only the first time it happens in that context during this run.
    ''' </summary>
    Public Shared Sub ReportErrorOnce(ByVal eContext As OnceErrorContexts, ByVal ex As Exception)
        If g_colReported.Contains(eContext) Then
            LogSubError(ex, False, False, True)
            Return
        End If
        g_colReported.Add(eContext)
        ProcessErrorReport(eContext.ToString & " error", ex.ToString, True)
    End Sub

    ''' <summary>
    ''' Writes the report and, with bolShow, shows it. Returns the file written, or "".
    ''' </summary>
    Public Shared Function ProcessErrorReport(ByVal strMessage As String, ByVal strDetail As String, ByVal bolShow As Boolean) As String
        Dim sb As New System.Text.StringBuilder
        sb.AppendLine(strMessage).AppendLine(strDetail)
        sb.AppendLine().AppendLine("Version " & SoftwareVersion.VersionString & ", " & Environment.OSVersion.ToString)
        SyncLock SubErrors
            If SubErrors.Count > 0 Then sb.AppendLine().AppendLine("Sub errors:").AppendLine(String.Join(vbCrLf, SubErrors))
        End SyncLock
        SyncLock RecentEvents
            sb.AppendLine().AppendLine("Events:").AppendLine(String.Join(vbCrLf, RecentEvents))
        End SyncLock
        Dim strFile As String = ""
        Try
            If AM IsNot Nothing Then
                Dim strFolder As String = IO.Path.Combine(AM.SharedFolder, "ErrorReports")
                IO.Directory.CreateDirectory(strFolder)
                strFile = IO.Path.Combine(strFolder, Now.ToString("yyyyMMdd-HHmmss"))
                sb.AppendLine().AppendLine("Log:").AppendLine(AM.Log.GetEntireContent)
                IO.File.WriteAllText(strFile & ".txt", sb.ToString)
                SaveScreenshot(strFile & ".png")
                strFile &= ".txt"
                AM.LogPermanent.WriteLine("Error report: " & strFile & ": " & strMessage)
            End If
        Catch ex As Exception
            Debug.WriteLine("Error report could not be written: " & ex.Message)
        End Try
        If bolShow Then
            Using frm As New frmErrorReport(sb.ToString, strFile)
                If frm.ShowDialog() = DialogResult.Abort Then End
            End Using
        End If
        Return strFile
    End Function

    Private Shared Sub SaveScreenshot(ByVal strFile As String)
        Try
            Dim rctScreen As Rectangle = Screen.PrimaryScreen.Bounds
            Using bmp As New Bitmap(rctScreen.Width, rctScreen.Height)
                Using gr As Graphics = Graphics.FromImage(bmp)
                    gr.CopyFromScreen(rctScreen.Location, Point.Empty, rctScreen.Size)
                End Using
                bmp.Save(strFile, Imaging.ImageFormat.Png)
            End Using
        Catch ex As Exception
            Debug.WriteLine("No screenshot: " & ex.Message)
        End Try
    End Sub

End Class
