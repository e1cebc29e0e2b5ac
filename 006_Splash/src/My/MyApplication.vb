' Configures the application as a single instance with frmMenu as its main form, saving
' configuration on shutdown. A later launch passes its command line here, and its first argument
' is opened as a document unless a modal form is showing.
Namespace My
    Partial Friend Class MyApplication

        <Global.System.Diagnostics.DebuggerStepThroughAttribute()>
        Public Sub New()
            MyBase.New(Global.Microsoft.VisualBasic.ApplicationServices.AuthenticationMode.Windows)
            ' A second launch raises StartupNextInstance in this process instead of starting
            ' another.
            Me.IsSingleInstance = True
            Me.EnableVisualStyles = True
            Me.SaveMySettingsOnExit = True
            ' The application exits only after every open form closes, not just the main form.
            Me.ShutdownStyle = Global.Microsoft.VisualBasic.ApplicationServices.ShutdownMode.AfterAllFormsClose
        End Sub

        <Global.System.Diagnostics.DebuggerStepThroughAttribute()>
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = My.Forms.frmMenu
        End Sub

        Private Sub MyApplication_Shutdown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shutdown
            Call AM.SaveUserConfigs(False) : AM.SaveSystemConfig()
        End Sub

        Private Sub MyApplication_StartupNextInstance(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.StartupNextInstanceEventArgs) Handles Me.StartupNextInstance
            If e.CommandLine IsNot Nothing AndAlso e.CommandLine.Count > 0 Then
                StoreEvent("Open external file: " & e.CommandLine(0).ToString())
                For Each l As Form In MyBase.OpenForms
                    ' A modal form takes focus instead, and the Return also skips the load and
                    ' foreground calls below.
                    If l.Modal = True Then
                        l.Activate() : l.BringToFront()
                        Return
                    End If
                Next l

                ' Only the first argument is opened; any others are ignored.
                AM.LoadDocumentFromExternal(e.CommandLine(0))
            End If
            e.BringToForeground = True
            AM.BringToFront()
        End Sub

    End Class
End Namespace
