''' <summary>
''' A text log file. With a maximum size of 0 the file is started afresh on each run; otherwise
''' lines are appended, and once the file passes the maximum its older half is dropped.
''' </summary>
Public Class CLogFile
    Implements ILogger

    Private ReadOnly m_strFile As String
    Private ReadOnly m_intMaximumSize As Integer
    Private ReadOnly m_objLock As New Object

    Public Sub New(ByVal strFile As String, ByVal intMaximumSize As Integer)
        m_strFile = strFile
        m_intMaximumSize = intMaximumSize
        If intMaximumSize = 0 Then
            IO.File.WriteAllText(m_strFile, "")
        Else
            ' The file is created empty if missing so that the length check and line reading in
            ' TrimToSize have a file to work on.
            If Not IO.File.Exists(m_strFile) Then IO.File.WriteAllText(m_strFile, "")
            TrimToSize()
        End If
    End Sub

    Public Property TimeStampEx As ILogger.TimeStamps = ILogger.TimeStamps.Time Implements ILogger.TimeStampEx
    Public Property Indent As Integer Implements ILogger.Indent

    Public Sub WriteLine(ByVal str As String) Implements ILogger.WriteLine
        ' Any TimeStamps value other than Time or Date leaves the line without a stamp.
        Dim strStamp As String = ""
        Select Case TimeStampEx
            Case ILogger.TimeStamps.Time : strStamp = Now.ToString("HH:mm:ss") & " "
            Case ILogger.TimeStamps.Date : strStamp = Now.ToString("yyyy-MM-dd HH:mm:ss") & " "
        End Select
        ' The lock keeps the append, the size check and any trim of one call together, and keeps
        ' GetEntireContent from reading between them.
        SyncLock m_objLock
            Try
                ' Each Indent level adds two spaces and a negative Indent counts as 0, so Indent 2
                ' gives four spaces after the stamp.
                IO.File.AppendAllText(m_strFile, strStamp & New String(" "c, Math.Max(0, Indent) * 2) & str & Environment.NewLine)
                If m_intMaximumSize > 0 AndAlso New IO.FileInfo(m_strFile).Length > m_intMaximumSize Then TrimToSize()
            Catch ex As IO.IOException
                Debug.WriteLine("Log write failed: " & ex.Message)
            End Try
        End SyncLock
    End Sub

    Public Function GetEntireContent() As String Implements ILogger.GetEntireContent
        SyncLock m_objLock
            Return IO.File.ReadAllText(m_strFile)
        End SyncLock
    End Function

    Private Sub TrimToSize()
        ' Trimming halves the line count, not the bytes: 7 lines skip 3 and keep the 4 newest. One
        ' pass may still leave the file above the maximum, in which case the next WriteLine trims
        ' again; a file of one long line is never shortened.
        If m_intMaximumSize <= 0 OrElse New IO.FileInfo(m_strFile).Length <= m_intMaximumSize Then Return
        Dim astrLines() As String = IO.File.ReadAllLines(m_strFile)
        IO.File.WriteAllLines(m_strFile, astrLines.Skip(astrLines.Length \ 2))
    End Sub

End Class
