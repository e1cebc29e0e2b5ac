Imports System.Drawing.Drawing2D

''' <summary>
''' Program-wide state and small helpers: the global AM, error logging, the event trail and a few
''' value and file utilities used throughout.
''' </summary>
Public Module Misc

#Region " Application "
    ''' <summary>
    ''' The one application object, made by frmMenu's constructor.
    ''' </summary>
    Friend AM As AMApplication

    ''' <summary>
    ''' The last events stored, oldest first, kept for error reports.
    ''' </summary>
    Friend ReadOnly RecentEvents As New List(Of String)
    Private Const MAXIMUMEVENTS As Integer = 50

    Public Sub StoreEvent(ByVal strEvent As String)
        SyncLock RecentEvents
            RecentEvents.Add(Now.ToString("HH:mm:ss") & " " & strEvent)
            While RecentEvents.Count > MAXIMUMEVENTS
                RecentEvents.RemoveAt(0)
            End While
        End SyncLock
        If AM IsNot Nothing Then AM.Log.WriteLine("Event: " & strEvent)
    End Sub
#End Region

#Region " Errors "
    ''' <summary>
    ''' Records an error which does not stop the program. The error goes to the log, and to the
    ''' permanent log if bolPermanent; it is kept in frmErrorReport.SubErrors for any later report,
    ''' and shown to the user if bolShow.
    ''' </summary>
    Public Sub LogSubError(ByVal strMessage As String, Optional ByVal bolPermanent As Boolean = False, Optional ByVal bolShow As Boolean = False)
        Dim strLine As String = "Sub error: " & strMessage
        Debug.WriteLine(strLine)
        If AM IsNot Nothing Then
            AM.Log.WriteLine(strLine)
            If bolPermanent Then AM.LogPermanent.WriteLine(strLine)
        End If
        SyncLock frmErrorReport.SubErrors
            frmErrorReport.SubErrors.Add(strMessage)
        End SyncLock
        If bolShow Then MsgBox(strMessage, MsgBoxStyle.Exclamation)
    End Sub

    ''' <summary>
    ''' As above for an exception; bolStack adds its stack trace to the message.
    ''' </summary>
    Public Sub LogSubError(ByVal ex As Exception, Optional ByVal bolPermanent As Boolean = False, Optional ByVal bolShow As Boolean = False, Optional ByVal bolStack As Boolean = True)
        If ex Is Nothing Then Return
        If bolStack Then
            LogSubError(ex.ToString, bolPermanent, False)
        Else
            LogSubError(ex.GetType.Name & ": " & ex.Message, bolPermanent, False)
        End If
        If bolShow Then MsgBox(ex.Message, MsgBoxStyle.Exclamation)
    End Sub

    ''' <summary>
    ''' Marks a place the code should never reach. The caller carries on with a safe value.
    ''' </summary>
    Public Sub Jabberwocky()
        LogSubError("Unexpected code path reached: " & New StackTrace(1, False).ToString, False, False)
        If Debugger.IsAttached Then Debugger.Break()
    End Sub
#End Region

#Region " Values "
    Public Function IsEmpty(ByVal ID As Guid) As Boolean
        Return ID.Equals(Guid.Empty)
    End Function

    Public Sub Swap(Of T)(ByRef a As T, ByRef b As T)
        Dim c As T = a
        a = b
        b = c
    End Sub

    Public Sub SwapList(Of T)(ByVal colList As IList(Of T), ByVal intA As Integer, ByVal intB As Integer)
        Dim c As T = colList(intA)
        colList(intA) = colList(intB)
        colList(intB) = c
    End Sub

    ''' <summary>
    ''' Nothing gives UseDefault.
    ''' </summary>
    Public Function ToTriState(ByVal bolValue As Boolean?) As TriState
        If Not bolValue.HasValue Then Return TriState.UseDefault
        Return If(bolValue.Value, TriState.True, TriState.False)
    End Function

    ''' <summary>
    ''' Replaces every character of achInvalid in strText with chReplace.
    ''' </summary>
    Public Function ReplaceCharacters(ByVal strText As String, ByVal achInvalid() As Char, ByVal chReplace As Char) As String
        If strText Is Nothing Then Return ""
        Dim sb As New System.Text.StringBuilder(strText)
        For intC As Integer = 0 To sb.Length - 1
            If Array.IndexOf(achInvalid, sb(intC)) >= 0 Then sb(intC) = chReplace
        Next
        Return sb.ToString
    End Function

    Public Function Bounds(ByVal img As Image) As Rectangle
        Return New Rectangle(0, 0, img.Width, img.Height)
    End Function

    ''' <summary>
    ''' The four control points of the Bezier which starts at point intPoint of the path.
    ''' </summary>
    Public Function GetSingleCurve(ByVal objPath As GraphicsPath, ByVal intPoint As Integer) As PointF()
        Dim aptPath() As PointF = objPath.PathPoints
        Return New PointF() {aptPath(intPoint), aptPath(intPoint + 1), aptPath(intPoint + 2), aptPath(intPoint + 3)}
    End Function

    ''' <summary>
    ''' True when the current settings ask for plain drawing; also true while no settings exist yet.
    ''' </summary>
    Public Function Low_Graphics_Safe() As Boolean
        If AM Is Nothing OrElse AM.CurrentConfig Is Nothing Then Return True
        Return AM.CurrentConfig.Low_Graphics
    End Function
#End Region

#Region " Files "
    Private ReadOnly ImageExtensions() As String = {".png", ".jpg", ".jpeg", ".gif", ".bmp", ".tif", ".tiff", ".emf", ".wmf"}

    Public Function IsImageFile(ByVal strFile As String) As Boolean
        Return ImageExtensions.Contains(IO.Path.GetExtension(strFile).ToLower)
    End Function

    Public Function DirectoryHasFiles(ByVal strFolder As String) As Boolean
        Try
            Return IO.Directory.EnumerateFileSystemEntries(strFolder).Any
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a file, logging rather than throwing on failure.
    ''' </summary>
    Public Sub SafeKill(ByVal strFile As String)
        Try
            If IO.File.Exists(strFile) Then
                IO.File.SetAttributes(strFile, IO.FileAttributes.Normal)
                IO.File.Delete(strFile)
            End If
        Catch ex As Exception
            LogSubError("SafeKill(" & strFile & "): " & ex.Message, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Turns the backslashes of a path written for Windows into this system's separator.
    ''' </summary>
    Public Function FixDirSlash(ByVal strPath As String) As String
        Return strPath.Replace("\"c, IO.Path.DirectorySeparatorChar)
    End Function
#End Region

End Module
