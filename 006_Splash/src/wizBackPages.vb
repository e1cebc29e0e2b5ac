Option Strict On
Imports Splash.Core

<System.ComponentModel.ToolboxItem(False)>
Public Class wizBackPages
    Implements IWizardPage

    Private m_objState As WizardBackFileState
    Private m_objImage As Image
    Private m_bolFilling As Boolean = True ' Until displayed: Mono raises ValueChanged while InitializeComponent sets the scroll bar up

    Public Sub Display(ByVal objState As WizardState) Implements IWizardPage.Display

        ' Save the state object

        m_objState = DirectCast(objState, WizardBackFileState)

        ' Load the values into the page

        m_bolFilling = True

        scrPage.Maximum = m_objState.ImageFiles.Count
        scrPage.Value = 1

        m_bolFilling = False

        ' Called directly because Value may already be 1, in which case no event fires.
        scrPage_ValueChanged(Me, EventArgs.Empty)

        ' Discard is disabled at one image, so the list never becomes empty.
        btnDiscard.Enabled = (m_objState.ImageFiles.Count > 1)

    End Sub

    Public Sub Hiding() Implements IWizardPage.Hiding

        DiscardImage()

    End Sub

    Public Function Commit(ByVal objExistingNext As IWizardPage) As IWizardPage Implements IWizardPage.Commit

        ' If there's no next-page assigned, or it's the wrong one, set it

        If Not TypeOf objExistingNext Is wizWorksheetTools Then
            objExistingNext = New wizWorksheetTools
        End If

        DiscardImage()

        ' Return the page to use as the next one

        Return objExistingNext

    End Function

    Public ReadOnly Property IsLast As Boolean Implements IWizardPage.IsLast
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' With LargeChange 1, Value runs from 1 to Count, one above the list index.
    ''' </summary>
    Private Sub scrPage_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles scrPage.ValueChanged

        ' Update label

        If m_bolFilling = False Then

            lblPage.Text = Strings.Item("WizardBackFile_PageNumber", False).Replace("%0", scrPage.Value.ToString). _
              Replace("%1", m_objState.ImageFiles.Count.ToString)

            ' Remove old state image
            ' (this will release the last image then fetch the next)

            DiscardImage()

            ' Fetch current image

            m_objImage = Image.FromFile(m_objState.ImageFiles.Item(scrPage.Value - 1))
            m_objState.Image = m_objImage

        End If

    End Sub

    Private Sub DiscardImage()

        If Not m_objImage Is Nothing Then

            ' Only clear the state's image if it is still the one this page loaded.
            If m_objState.Image Is m_objImage Then
                m_objState.Image = Nothing
            End If

            ' Image.FromFile keeps the file locked until the image is disposed.
            m_objImage.Dispose()
            m_objImage = Nothing

        End If

    End Sub

    Private Sub btnDiscard_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDiscard.Click

        DiscardImage()

        ' Delete the image
        ' (note the offset - scroll value starts at 1)

        m_bolFilling = True

        ' The index is taken before Value moves; for example, page 3 of 3 removes index 2 and then
        ' shows page 2 of 2.
        Dim intDiscard As Integer = scrPage.Value - 1

        If scrPage.Value > 1 Then
            scrPage.Value -= 1
        End If

        scrPage.Maximum -= 1

        m_objState.ImageFiles.RemoveAt(intDiscard)

        m_bolFilling = False

        scrPage_ValueChanged(sender, e)
        btnDiscard.Enabled = (m_objState.ImageFiles.Count > 1)

    End Sub

    Private Sub btnKeepOne_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnKeepOne.Click

        DiscardImage()

        ' Capture the currently visible image

        Dim strKeep As String = m_objState.ImageFiles.Item(scrPage.Value - 1)

        ' Discard everything else

        m_objState.ImageFiles.Clear()
        m_objState.ImageFiles.Add(strKeep)

        ' Continue

        m_objState.TriggerNext()

    End Sub

End Class
