' Reads delimited text one record per line, with a header row that names the columns. OpenFile or
' AttachFile parses the header, optionally choosing the separator, and fills the header list and
' the name-to-index map. Each record then begins with StartLine, after which fields are taken in
' order with GetField or GetNumberField, or all at once with ProcessLine2 for lookup by StringItem
' and NumericItem. All parsing shares one cursor made of the current line, the position in it and
' the EOL flag, so fields are read strictly left to right and a line cannot be read twice.
Imports System.IO

Public Class CSVFile
    Private m_file As StreamReader
    Private m_strCompleteLine As String
    Private m_intPosition As Integer = 0
    Private m_intLine As Integer
    Private m_colHeaders As List(Of String) = New List(Of String)
    Private m_hashHeaders As Dictionary(Of String, Integer) = New Dictionary(Of String, Integer)
    Private m_colValues As List(Of String) = New List(Of String)
    Private m_strSep As Char
    Private m_bolOpen As Boolean

    ''' <summary>
    ''' EOF becomes true only when a read finds no further line; EOL becomes true once the cursor
    ''' has passed the last field of the current line, after which GetField returns empty strings.
    ''' </summary>
    Public EOF As Boolean = False
    Public EOL As Boolean = False
    Public OriginalHeaderLine As String = ""
    Public IgnoreEmptyLines As Boolean = True
    Public TrimSpaces As Boolean = True
    Public RemoveNullChar As Boolean = True
    Public CheckExcessiveLineLength As Boolean = True

    Public Sub New()
        m_strSep = ","c
    End Sub

    Public Sub OpenFile(ByVal strFileName As String, Optional ByVal bolDoHeaderLine As Boolean = True)
        ' Text is decoded with the system default code page. If reading the header fails, the
        ' stream is closed before the exception is passed on.
        Dim strem As New StreamReader(New FileStream(strFileName, FileMode.Open, FileAccess.Read), System.Text.Encoding.Default)
        Try
            AttachFile(strem, bolDoHeaderLine)
        Catch
            strem.Close()
            Throw
        End Try
    End Sub

    Public Sub AttachFile(ByVal str As StreamReader, Optional ByVal bolDoHeaderLine As Boolean = True)

        m_file = str

        m_intLine = 0
        ' EOL starts true so GetField returns nothing until pvGetLine has loaded a line and reset
        ' it.
        EOL = True

        If bolDoHeaderLine Then
            pvGetLine()

            OriginalHeaderLine = m_strCompleteLine

            ' check if we're supposed to pick the separator
            If m_strSep = "*"c Then
                Dim intNumTabs As Integer = m_strCompleteLine.Length - m_strCompleteLine.Replace(ControlChars.Tab, "").Length
                Dim intNumCommas As Integer = m_strCompleteLine.Length - m_strCompleteLine.Replace(",", "").Length
                Dim intNumPipes As Integer = m_strCompleteLine.Length - m_strCompleteLine.Replace("|", "").Length

                ' A pipe wins only if it strictly outnumbers both commas and tabs, and a tie
                ' between commas and tabs goes to the comma; e.g. a|b|c,d has 2 pipes and 1 comma,
                ' giving a pipe, while a<tab>b,c gives a comma.
                If intNumPipes > intNumCommas AndAlso intNumPipes > intNumTabs Then
                    m_strSep = "|"c
                ElseIf intNumCommas >= intNumTabs Then
                    m_strSep = ","c
                Else
                    m_strSep = ControlChars.Tab
                End If
            End If
            ProcessHeaders()
        ElseIf m_strSep = "*" Then
            Throw New Exception("Separator can only be * if the header line is processed")
        End If

        ' The header text is dropped here, so OriginalLine is empty until the first StartLine.
        m_strCompleteLine = ""
        m_bolOpen = True
    End Sub

    Public Sub CloseFile()
        m_bolOpen = False
        If m_file IsNot Nothing Then m_file.Close()
        Me.Finalize()
    End Sub

    Private Sub ProcessHeaders()

        ' Lines over 2000 characters are cut to 1990 and a warning is passed to Misc.LogSubError,
        ' so header parsing still runs on the start of the line.
        If CheckExcessiveLineLength AndAlso m_strCompleteLine.Length > 2000 Then
            ' crop the line as it's completely out of proportion and this usually means that we have a binary file.
            m_strCompleteLine = m_strCompleteLine.Substring(0, 1990) ' Enought to process the first line
            Misc.LogSubError("First line of file is too long - this file is probably not a valid CSV file.", False, False)
        End If

        Try
            ' Duplicate names become xx plus the column index, e.g. Id,Name,Id gives Id, Name,
            ' xx2; a blank field in the middle gets the same kind of name, while the empty read
            ' that ends a line after a trailing separator adds no column. Any exception here is
            ' reported and replaced by a generic one.
            While Not Me.EOL
                Dim var As String = Trim(Me.GetField())
                If Not var = "" Then
                    If m_hashHeaders.ContainsKey(var) Then
                        var = "xx" & m_colHeaders.Count.ToString
                    End If
                    m_hashHeaders.Add(var, m_colHeaders.Count)
                    m_colHeaders.Add(var)
                Else
                    If Not EOL Then
                        Misc.LogSubError("Blank/missing header field! - CSV file may be corrupt.  File may not contain blank columns / or blank headers", False, False)
                        var = "xx" & m_colHeaders.Count.ToString
                        m_hashHeaders.Add(var, m_colHeaders.Count)
                        m_colHeaders.Add(var)
                    End If
                End If
            End While
        Catch ex As Exception
            Misc.LogSubError("Invalid column headers in CSV file", False, False)
            Throw New Exception("Invalid CSV file headers")
        End Try
    End Sub

    Public Sub ProcessLine2()
        ' Must follow StartLine, which clears the values; it reads exactly one field per header,
        ' so extra fields on the line are ignored and missing ones come back empty because
        ' GetField returns an empty string once EOL is set.
        For i As Int32 = 0 To m_colHeaders.Count - 1
            m_colValues.Add(Me.GetField())
        Next
    End Sub

    Public Function StringItem(ByVal varKey As Object) As String

        ' -1 is accepted as FindHeader's not-found result and gives an empty string instead of an
        ' index error.
        If IsNumeric(varKey) AndAlso CType(varKey, Int32) = -1 Then Return ""
        Dim intIndex As Integer = ResolveKey2(varKey)
        Return m_colValues(intIndex)
    End Function


    Public Function NumericItem(ByVal varKey As Object, Optional ByVal intDefault As Int32 = -1) As Double
        ' The fact that this routine returns a double avoids a conversion in VB (since all numbers are converted to doubles for internal use, it also reduces object creation
        ' Therefore, in very large files it will be VERY much faster (4%)
        Dim intIndex As Integer = ResolveKey2(varKey)
        Dim strValue As String = m_colValues.Item(intIndex)
        If Not strValue = "" Then
            If Not IsNumeric(strValue) Then
                ' Generate an error, and return the default
                Misc.LogSubError("Field (" & m_colHeaders.Item(intIndex) & ") in CSV file does not contain a number when it should, at line " & m_intLine & ": " & m_strCompleteLine, False, False)
                Return intDefault
            Else
                Return CType(strValue, Double)
            End If
        Else
            Return intDefault
        End If
    End Function

    Private Function ResolveKey2(ByVal varKey As Object) As Integer
        ' Any key IsNumeric accepts, including a string such as "3", is taken as a zero-based
        ' column index; any other key must be an exact header name or the dictionary lookup
        ' throws.
        If IsNumeric(varKey) Then Return CType(varKey, Integer)
        Return m_hashHeaders.Item(CType(varKey, String))
    End Function


    ' if the Header is preceeded by a *, then this means tha we accept the column if it is preceeded by anything, if not, then it has to be at the beginning
    Public Function FindHeader(ByVal strName As String, Optional ByVal bolRequired As Boolean = True, Optional ByVal bolExceptionIfMissing As Boolean = False) As Integer
        Dim bolWildCardStart As Boolean = False

        If strName.StartsWith("*") Then
            bolWildCardStart = True
            strName = strName.Substring(1)
        End If

        For intCounter As Integer = 0 To m_colHeaders.Count - 1
            ' InStr with text compare ignores case; without the star the name must start the
            ' header, with it the name may appear anywhere. For header Total Amount, Amount gives
            ' position 7 and no match, while *Amount matches. The first matching column wins.
            Dim intPosition As Integer = InStr(1, m_colHeaders.Item(intCounter), strName, CompareMethod.Text)
            If intPosition = 1 OrElse (bolWildCardStart And intPosition > 1) Then
                Return intCounter
            End If
        Next

        If bolExceptionIfMissing Then
            Throw New Exception("Column name beginning " & strName & "* not found in CSV file")
        End If

        If bolRequired Then
            Misc.LogSubError("Column name beginning " & strName & "* not found in CSV file", False, False)
        End If
        Return -1
    End Function

    Public Function FindHeader(ByVal strNames() As String, Optional ByVal bolRequired As Boolean = True, Optional ByVal strReportName As String = "") As Integer

        ' Alternative names are tried in order with reporting off, so at most one message is
        ' reported when none matches.
        For intCounter As Integer = 0 To strNames.Length - 1
            Dim intResult As Int32 = FindHeader(strNames(intCounter), False, False)
            If intResult >= 0 Then Return intResult
        Next

        If bolRequired Then
            If strReportName = "" Then
                strReportName = strNames(0) & "*"
            End If
            Misc.LogSubError("Column for " & strReportName & " not found in CSV file", False, False)
        End If
        Return -1
    End Function


    Public Sub StartLine()
        pvGetLine()
        m_colValues.Clear()
    End Sub

    Public Function GetNumberField() As Double
        Dim strValue As String = GetField()
        ' An empty field gives 0 and a non-numeric one gives -1, unlike NumericItem, which returns
        ' its default in both cases.
        If Not strValue = "" Then
            If Not IsNumeric(strValue) Then
                Return -1
            Else
                Return CType(strValue, Double)
            End If
        Else
            Return 0
        End If
    End Function

    Public Function GetField() As String
        Dim strItem As String = ""

        If EOL Then Return ""

        ' Once the cursor reaches the end of the line, this call only sets EOL and returns an
        ' empty string.
        If m_intPosition >= m_strCompleteLine.Length Then
            EOL = True
        ElseIf m_strCompleteLine.Chars(m_intPosition) = """"c Then
            ' If it's a quoted string (then read up to terminating quote)

            Dim intNextQuotePos As Integer = m_strCompleteLine.IndexOf(""""c, m_intPosition + 1)

            If intNextQuotePos < 0 Then
                m_intPosition = m_strCompleteLine.Length
                EOL = True
                Return ""
            End If

            ' The quoted value ends at the very next quote character, so it cannot contain a quote
            ' but may contain the separator. For "a,b",c the closing quote is at 4, the value is
            ' a,b and the cursor moves to 6, past the quote and the comma.
            strItem = m_strCompleteLine.Substring(m_intPosition + 1, intNextQuotePos - 1 - m_intPosition)

            If m_strCompleteLine.Length > intNextQuotePos + 1 Then
                ' Anything other than the separator right after the closing quote is rejected with
                ' an exception.
                If Not m_strCompleteLine.Chars(intNextQuotePos + 1) = m_strSep Then
                    Throw New System.Exception("Invalid CSV file: Terminating quote not followed by " & "comma" & " or end of line, at line " & m_intLine)
                End If
                m_intPosition = intNextQuotePos + 2
            Else
                m_intPosition = m_strCompleteLine.Length
                EOL = True
            End If
        Else
            ' Not a quoted string - try and read up to next
            Dim iCommaPos As Integer = m_strCompleteLine.IndexOf(m_strSep, m_intPosition)
            ' Without a further separator the rest of the line is the last field. A line ending in
            ' a separator leaves the cursor at its end, so the next call sets EOL and returns an
            ' empty string.
            If iCommaPos < 0 Then
                strItem = Me.Remainder
                m_intPosition = m_strCompleteLine.Length
                EOL = True
            Else
                strItem = m_strCompleteLine.Substring(m_intPosition, iCommaPos - m_intPosition)
                m_intPosition = iCommaPos + 1
            End If
        End If

        If TrimSpaces Then strItem = Trim(strItem)
        Return strItem
    End Function

    Private Sub pvGetLine()
        m_strCompleteLine = ""
        Dim bolNotGotLine As Boolean = True
        Me.m_intPosition = 0

        Do While bolNotGotLine

            m_strCompleteLine = m_file.ReadLine

            ' At the end of the input the line is left empty and EOF is set, and EOL keeps its
            ' previous value.
            If m_strCompleteLine Is Nothing Then
                m_strCompleteLine = ""
                EOF = True
                Exit Sub
            End If

            ' The count includes skipped lines, so LineNumber is the physical line number of the
            ' current record.
            m_intLine = m_intLine + 1

            ' Only lines whose very first character is # are skipped, since this check runs before
            ' trimming.
            If m_strCompleteLine.StartsWith("#") Then
                ' comment line or blank - ignore it
                m_strCompleteLine = ""
            End If


            If m_strCompleteLine = " " Then
                m_strCompleteLine = ""
            End If


            If RemoveNullChar Then
                m_strCompleteLine = Replace(m_strCompleteLine, Chr(0), "")

                ' Lines made only of spaces and commas are dropped, but only when RemoveNullChar
                ' is also set; a line of only tabs or pipes is kept at this step.
                If IgnoreEmptyLines AndAlso Len(Replace(Replace(m_strCompleteLine, " ", ""), ",", "")) = 0 Then m_strCompleteLine = ""

            End If

            If TrimSpaces Then m_strCompleteLine = Trim(m_strCompleteLine)

            If Not m_strCompleteLine = "" Then bolNotGotLine = False

        Loop

        Me.EOL = False
    End Sub

    Public Property Separator() As String
        Get
            Return m_strSep
        End Get
        Set(ByVal Value As String)
            m_strSep = Value
        End Set
    End Property

    Private Function Remainder() As String
        If m_intPosition >= m_strCompleteLine.Length Then Return ""
        Return m_strCompleteLine.Substring(m_intPosition)
    End Function


    Public ReadOnly Property OriginalLine() As String
        Get
            Return m_strCompleteLine
        End Get
    End Property

    Public ReadOnly Property LineNumber() As Integer
        Get
            Return m_intLine
        End Get
    End Property

    ''' <summary>
    ''' Header1 is the default property and takes a 1-based index, unlike the zero-based indexes
    ''' used by StringItem and FindHeader.
    ''' </summary>
    Default Public ReadOnly Property Header1(ByVal intIndex1 As Integer) As String
        Get
            Return m_colHeaders.Item(intIndex1 - 1)
        End Get
    End Property

    Public ReadOnly Property EnumerateHeaders() As System.Collections.IEnumerable
        Get
            ' Returns the header list itself, so changes to it change the column names.
            Return m_colHeaders
        End Get
    End Property

    Public ReadOnly Property HeaderCount() As Integer
        Get
            Return m_colHeaders.Count
        End Get
    End Property

    Public Sub DiscardLine()
        ' Moving the cursor to the end makes later GetField calls return empty strings until the
        ' next StartLine.
        Me.m_intPosition = Me.m_strCompleteLine.Length
        Me.EOL = True
    End Sub
End Class
