''' <summary>
''' Progress of a download of several files (stages) with a known total size. Increment and
''' RetryPause may be called from another thread; Cancel is set when the user cancels.
''' </summary>
Public Class frmDownloadProgress
    Inherits Form

    Private ReadOnly prgBytes As New ProgressBar With {.Dock = DockStyle.Top, .Height = 24}
    Private ReadOnly lblStatus As New Label With {.Dock = DockStyle.Top, .Height = 40}
    Private ReadOnly btnCancel As New Button With {.Dock = DockStyle.Bottom}
    Private ReadOnly m_intStages As Integer
    Private m_intStagesDone As Integer

    ''' <summary>
    ''' Set by the cancel button; the download stops at its next check.
    ''' </summary>
    Public Cancel As Boolean = False

    Public Sub New(ByVal intStages As Integer, ByVal intTotalBytes As Integer)
        m_intStages = intStages
        Text = Strings.Item("Download_Title", False)
        btnCancel.Text = Strings.Item("Cancel", False)
        prgBytes.Maximum = Math.Max(1, intTotalBytes)
        lblStatus.Text = Strings.Item("Download_Progress", False).Replace("%0", "0").Replace("%1", intStages.ToString)
        ClientSize = New Size(360, 100)
        StartPosition = FormStartPosition.CenterScreen
        FormBorderStyle = FormBorderStyle.FixedDialog
        Controls.AddRange(New Control() {btnCancel, lblStatus, prgBytes})
        AddHandler btnCancel.Click, Sub() Cancel = True
    End Sub

    ''' <summary>
    ''' intStages more files complete and intBytes more bytes received.
    ''' </summary>
    Public Sub Increment(ByVal intStages As Integer, ByVal intBytes As Integer)
        If InvokeRequired Then
            BeginInvoke(New Action(Of Integer, Integer)(AddressOf Increment), intStages, intBytes)
            Return
        End If
        m_intStagesDone += intStages
        prgBytes.Value = Math.Min(prgBytes.Maximum, prgBytes.Value + intBytes)
        lblStatus.Text = Strings.Item("Download_Progress", False).Replace("%0", m_intStagesDone.ToString).Replace("%1", m_intStages.ToString)
    End Sub

    ''' <summary>
    ''' Waits before retry number intRetry (from 0), half a second longer each time.
    ''' </summary>
    Public Sub RetryPause(ByVal intRetry As Integer)
        Misc.AM.Log.WriteLine("Download retry " & (intRetry + 1).ToString)
        Threading.Thread.Sleep(500 * (intRetry + 1))
    End Sub

End Class
