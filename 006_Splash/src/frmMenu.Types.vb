' Declares helper types nested in the frmMenu form: a panel with optional double buffering, a
' section enum, a structure describing external software, and a completion delegate. It also holds
' the handlers for playing a page's documents as a sequence and for entering edit mode. The
' sequence handler collects a document from each item on the current page and asks the user what
' to do when some or all items give none. It then passes the list to Misc.AM. CombinedKeyEvent
' stores key input as one Keys value, remapping it on Mac so that KeyCode and the modifier
' properties all read from those combined bits.
Imports System, System.Collections.Generic, System.ComponentModel, System.Data, System.Diagnostics
Imports System.Drawing, System.Threading, System.Windows.Forms
Imports System.Drawing.Imaging
Imports System.IO
Imports Microsoft.Win32

Partial Public Class frmMenu
    Inherits FloatingHint.ContainerForm
    Implements ILinearAnimated
    Implements IAnimationNotifyComplete

    Public Class DBPanel : Inherits Panel
        Public Sub New()
            DoubleBuffered = True
        End Sub

        ''' <summary>
        ''' Lets the caller choose double buffering; the default constructor always turns it on and
        ''' never enables transparent back colours.
        ''' </summary>
        Public Sub New(bolDB As Boolean, bolSupportTransparent As Boolean)
            DoubleBuffered = bolDB
            If bolSupportTransparent Then SetStyle(ControlStyles.SupportsTransparentBackColor, True)
        End Sub
    End Class

    Private Enum TopSections
        Info
        Resources
        Files
        Activities
        Software
        Users

        ChooseStart ' rather than one of the above
    End Enum

    Private Sub mnuSequence_Click(sender As System.Object, e As System.EventArgs) Handles mnuSequence.Click
        ' Start a sequence of the files that are contained on this page
        Dim lstDocs As New List(Of Document)
        ' Create a list of all of the active files in this page
        Dim bolFiles As Boolean = False
        For Each item As StartItem In m_objPage.Items
            Dim doc As Document = item.GetDocument
            ' An item that yields no document is left out of the sequence, and the flag records
            ' that at least one was skipped.
            If doc Is Nothing Then
                bolFiles = True
            Else
                lstDocs.Add(doc)
            End If
        Next

        If bolFiles OrElse lstDocs.Count = 0 Then
            Dim strMsg = Strings.Item("Intro_Sequence_FailedExplain", False).Trim
            ' With no documents at all there is nothing to play, so the user is only told and the
            ' handler returns. When only some failed, the user gets a Yes/No choice and the
            ' sequence goes ahead only on Yes.
            If lstDocs.Count = 0 Then
                strMsg = Strings.Item("Intro_Sequence_FailedAll", False).Trim & "  " & strMsg
                MsgBox(strMsg)
                Return
            Else
                strMsg = Strings.Item("Intro_Sequence_FailedSome", False).Trim & "  " & strMsg & Strings.Item("Intro_Sequence_FailedContinue", False).Trim

                If MsgBox(strMsg, MsgBoxStyle.YesNo) <> MsgBoxResult.Yes Then Return
            End If
        End If

        ' This warning scans every page item, including ones that gave no document, and only
        ' informs the user without stopping the sequence.
        If m_objPage.Items.Any(Function(X) TypeOf X Is StartUserFile AndAlso Path.GetExtension(DirectCast(X, StartUserFile).File).ToLower = ".splat") Then
            MsgBox(Strings.Item("Intro_Sequence_SplatFiles", False))
        End If

        Misc.AM.ShowDocumentSequence(lstDocs, m_objPage)
    End Sub

    Private Structure ExternalSoftware
        Implements IComparable(Of ExternalSoftware)
        ' Stores information on software that can be used to open user files

        Public ReadOnly Name As String
        Public ReadOnly LinkFile As String
        Public ReadOnly Image As Image

        ''' <summary>
        ''' Name is the link file's name without its extension, so "Editor.lnk" gives "Editor";
        ''' CompareTo sorts entries by that name.
        ''' </summary>
        Public Sub New(strFile As String)
            LinkFile = strFile
            Name = Path.GetFileNameWithoutExtension(LinkFile)
            Image = StartUserFile.GetFileIcon(strFile)
        End Sub

        Public Function CompareTo(other As ExternalSoftware) As Integer Implements IComparable(Of ExternalSoftware).CompareTo
            Return Name.CompareTo(other.Name)
        End Function
    End Structure

    Private Delegate Sub FNSoftwareSearchComplete(bolSuccess As Boolean)

#Region "Edit Mode"
    Private Sub mnuEditMode_Click(sender As Object, e As EventArgs) Handles mnuEditMode.Click
        m_bolToggleEditHover = True
        ' The flag is set before the call so it is already in place when the shared top-panel
        ' click handler runs; no mouse arguments are passed.
        pnlTop_MouseClick(Me, Nothing)
    End Sub
#End Region

End Class

Public Class CombinedKeyEvent
    Public Character As Char = Nothing
    Public Simulated As Boolean = False
    Public Handled As Boolean = False

    Private m_eKey As Keys

    Public Sub New(e As KeyEventArgs)
        If GUIUtilities.IsReallyMac() Then
            m_eKey = e.KeyCode

            ' On Mac, Control with a key code of 1 to 26 is turned into a letter key; for example,
            ' code 3 gives Asc("A")+2 = 67, which is Keys.C.
            If e.Control AndAlso e.KeyCode >= 1 AndAlso e.KeyCode <= 26 Then m_eKey = Asc("A") + e.KeyCode - 1
            If m_eKey = Asc("=") Then m_eKey = Keys.Oemplus
            If e.Shift Then m_eKey += Keys.Shift
            ' The Mac Alt and Control flags are swapped here, so Alt is stored as Keys.Control and
            ' Control as Keys.Alt.
            If e.Alt Then m_eKey += Keys.Control
            If e.Control Then m_eKey += Keys.Alt
        Else
            m_eKey = e.KeyData
        End If
    End Sub

    Public Sub New(eKey As Keys)
        m_eKey = eKey
    End Sub

    Public Property SuppressKeyPress As Boolean
        Get
            Return False
        End Get
        Set(value As Boolean)
        End Set
    End Property
    Public ReadOnly Property KeyCode As Keys
        Get
            ' Masking with Keys.KeyCode removes the modifier bits that were added in the
            ' constructor.
            Return m_eKey And Keys.KeyCode
        End Get
    End Property
    Public ReadOnly Property KeyData As Keys
        Get
            Return m_eKey
        End Get
    End Property
    Public ReadOnly Property Shift As Boolean
        Get
            ' The masked Keys value converts to True whenever that modifier bit is set.
            Return m_eKey And Keys.Shift
        End Get
    End Property
    Public ReadOnly Property Control As Boolean
        Get
            Return m_eKey And Keys.Control
        End Get
    End Property
    Public ReadOnly Property Alt As Boolean
        Get
            Return m_eKey And Keys.Alt
        End Get
    End Property
End Class
