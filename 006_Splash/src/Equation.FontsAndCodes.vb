' Provides the drawing, font, copy and file side of an equation, plus a "#" code-entry mode that
' looks up typed short codes and turns them into symbols, glyphs, verbs or typed text.
' GetCachedFont builds fonts per nesting level and glyph type, caches them until ReleaseDraw, and
' loads the glyph family on demand through EnsureGlyphSupport. Save and Load, like CopyFrom,
' rebuild fragments in two passes: every fragment is created first and only then relinked into
' this equation. Code entry runs StartCode, then CodeKey for each key, which calls UpdateCodes to
' filter and lay out the list and InsertCode or LoseCode to finish. The code-entry state lives in
' Shared fields, so only one code session exists at a time across all equations.
Option Explicit On
Option Strict On

Imports System.Drawing.Imaging

Partial Public Class Equation
  Inherits w

  ''' <summary>
  ''' Font cache keyed by glyph type times 100 plus the clamped nesting level; emptied and disposed
  ''' by ReleaseDraw.
  ''' </summary>
  Private ReadOnly m_colFonts As Dictionary(Of Integer, Font)
  ''' <summary>
  ''' Scale step between nesting levels: each level up multiplies the font size by 1.3, each level
  ''' down divides by it.
  ''' </summary>
  Private Const FONTRATIO As Single = 1.3F

  Partial Private MustInherit Class EquationFragment
    Inherits Fragment
    ''' <summary>
    ''' Base class for the pieces of an equation, linked as a tree through Children and Parent;
    ''' subclasses supply measuring, child placement and caret navigation in and out of themselves.
    ''' </summary>
    Public Const CONTINUATION As Integer = 0
    Protected Const SELF As Integer = -1

    Public Children() As EquationFragment
    Public Parent As EquationFragment
    Protected Equation As Equation
    Public TotalBounds As RectangleF

    Public MustOverride ReadOnly Property FragmentType() As Types
    Public MustOverride Function ChildRequired(ByVal intIndex As Integer) As Boolean
    Public MustOverride Function NavigateOut(ByVal eDirection As Direction, ByVal objChild As EquationFragment, ByVal objLocation As TextLocation, Optional ByVal bolWantTextStep As Boolean = False) As VerbResult
    Public MustOverride Function NavigateIn(ByVal eDirection As Direction, ByVal objLocation As TextLocation, Optional ByVal bolWantTextStep As Boolean = False) As VerbResult

    Protected MustOverride Sub PlaceChildren()
    Protected MustOverride Function MeasureSelf(ByVal gr As Graphics) As SizeF
  End Class

  ''' <summary>
  ''' Code-entry state shared by every equation: the loaded code table, the filtered list, the
  ''' measured column sizes, the scroll and selection indexes, and the text typed after "#".
  ''' </summary>
  Private Shared m_objGlyph As FontFamily
  Private Shared m_ptrGlyphData As IntPtr
  Private Shared m_colCodes As Dictionary(Of String, Code)
  Private Shared g_colDisplayedCodes As List(Of Code)
  Private Shared g_szCode As SizeF
  Private Shared g_szDescription As SizeF
  Private Shared g_intCodesVisible As Integer ' in fact is only the number of lines currently visible
  Private Const MAXCODESVISIBLE As Integer = 10
  Private Shared g_ptHashLocation As PointF
  ''' <summary>
  ''' Index in g_colDisplayedCodes of the item shown in the top row of the list.
  ''' </summary>
  Private Shared g_intCodeFirstVisible As Integer
  ''' <summary>
  ''' Index in g_colDisplayedCodes of the highlighted item, or -1 when the list is empty or absent.
  ''' </summary>
  Private Shared g_intCodeSelected As Integer
  ''' <summary>
  ''' Once set, the list is drawn above the hash point; only StartCode clears it, so the list stays
  ''' above for the rest of that session.
  ''' </summary>
  Private Shared g_bolCodeAbove As Boolean
  Private Shared g_strCodeTyped As String

  ''' <summary>
  ''' Returns a shared font for a nesting level and glyph type. The size is TextStyle.Size times
  ''' 1.3^level, divided by sngSizeReduce, which defaults to DPI/25.4 when zero or negative.
  ''' Example: size 12, level 2, 96 DPI gives 12 * 1.69 / 3.78, about 5.37. Callers must not dispose
  ''' the result.
  ''' </summary>
  Private Function GetCachedFont(ByVal intLevel As Integer, ByVal eType As GlyphTypes, ByVal sngSizeReduce As Single) As Font
    Dim intKey As Integer = CInt(eType) * 100

    intLevel = Math.Max(intLevel, -4) ' Size Limited to 2.5pt

    ' The divisor is not part of the key, so a cached font keeps the divisor it was first made
    ' with. With the level clamped at -4, keys of different types stay apart while levels stay
    ' below 96.
    If m_colFonts.ContainsKey(intLevel + intKey) Then
      Return m_colFonts(intLevel + intKey)
    Else
      Dim sngSize As Single = Me.TextStyle.Size
      If intLevel <> 0 Then sngSize = CSng(sngSize * Math.Pow(FONTRATIO, intLevel))

      If sngSizeReduce <= 0 Then sngSizeReduce = 1.0F * GUIUtilities.SystemDPI / 25.4F
      sngSize /= sngSizeReduce

      Dim objFont As Font
      Select Case eType
        Case GlyphTypes.Standard
          With Me.TextStyle
            If .Face = "" Then
              objFont = New Font(FontFamily.GenericSansSerif, sngSize, .Style)
            Else
              objFont = New Font(.Face, sngSize, .Style)
            End If
          End With
        Case GlyphTypes.SymbolFont
          objFont = New Font("Symbol", sngSize, Me.TextStyle.Style)
        Case GlyphTypes.TimesItalic
          objFont = New Font("Times New Roman", sngSize, FontStyle.Italic)
        ' The glyph family is loaded lazily the first time a font of this type is needed.
        Case GlyphTypes.Other
          EnsureGlyphSupport()
          objFont = New Font(m_objGlyph, sngSize, Me.TextStyle.Style)
        Case Else
          Throw New ArgumentException
      End Select
      m_colFonts.Add(intLevel + intKey, objFont)
      Return objFont
    End If
  End Function

  ''' <summary>
  ''' Loads the glyph family once: first from the installed fonts by name, otherwise from the
  ''' "glyph" data held in memory.
  ''' </summary>
  Private Shared Sub EnsureGlyphSupport()
    If m_objGlyph Is Nothing Then
      Using objInstalledCollection As New Drawing.Text.InstalledFontCollection
        Dim arFonts As FontFamily() = objInstalledCollection.Families
        m_objGlyph = arFonts.FirstOrDefault(Function(X) X.Name.Equals("xCambria Math", StringComparison.InvariantCultureIgnoreCase))

        If m_objGlyph Is Nothing Then ' Splash font not installed
          Dim objCustomGlyph As New Drawing.Text.PrivateFontCollection
          Dim arFont As Byte() = Licence.Encryption.GetEncryptedFile("glyph")
          ' The unmanaged copy is kept in a Shared pointer and never freed, so the font data stays
          ' valid for as long as the family is in use.
          m_ptrGlyphData = System.Runtime.InteropServices.Marshal.AllocCoTaskMem(arFont.Length)
          System.Runtime.InteropServices.Marshal.Copy(arFont, 0, m_ptrGlyphData, arFont.Length)
          objCustomGlyph.AddMemoryFont(m_ptrGlyphData, arFont.Length)
          m_objGlyph = objCustomGlyph.Families(0)
        End If
      End Using
    End If
  End Sub

  ''' <summary>
  ''' Draws one character from the glyph family at size 18, centred in a 32 by 32 square at the
  ''' origin of gr.
  ''' </summary>
  Public Shared Sub RenderSampleGlyph(ByVal gr As Graphics, ByVal ch As Char)
    EnsureGlyphSupport()
    Using objFont As New Font(m_objGlyph, 18)
      gr.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAlias
      gr.DrawString(ch, objFont, Brushes.Black, New Rectangle(0, 0, 32, 32), GUIUtilities.StringFormatCentreCentre)
    End Using
  End Sub

  ''' <summary>
  ''' Returns a new size-14 font from the glyph family; the caller owns it and must dispose it.
  ''' </summary>
  Friend Shared Function GetGlyphSupport() As Object
    EnsureGlyphSupport()
    Return New Font(m_objGlyph, 14)
  End Function

  Protected Overrides Sub InternalDraw(ByVal gr As Canvas, ByVal objResources As DrawResources)
    If objResources.TextBoundsPen IsNot Nothing Then gr.Rectangle(Me.Bounds, objResources.TextBoundsPen, Nothing)
    If m_colFragments IsNot Nothing Then
      For Each objFragment As EquationFragment In m_colFragments
        objFragment.Draw(gr, objResources)
      Next
    End If
  End Sub

  Protected Overrides Sub ReleaseDraw()
    MyBase.ReleaseDraw()

    ' GetCachedFont recreates these fonts on the next request.
    For Each objFont As Font In m_colFonts.Values
      objFont.Dispose()
    Next
    m_colFonts.Clear()
  End Sub

  ''' <summary>
  ''' Copies the origin, bounds and fragments of another equation; objOther must be an Equation, or
  ''' the DirectCast throws.
  ''' </summary>
  Public Overrides Sub CopyFrom(objOther As Datum, ByVal eDepth As CopyDepth, ByVal mapID As Mapping)
    MyBase.CopyFrom(objOther, eDepth, mapID)
    With DirectCast(objOther, Equation)
      m_ptOrigin = .m_ptOrigin
      m_rctBounds = .Bounds
      CopyFragmentsFrom(DirectCast(objOther, Equation))
    End With
  End Sub

  ''' <summary>
  ''' Replaces this equation's fragments with clones of another's. The first pass creates every
  ''' shallow clone, and the second relinks them, so each relink call runs only after the whole new
  ''' list exists.
  ''' </summary>
  Private Sub CopyFragmentsFrom(ByVal objOther As Equation)
    With objOther
      m_colFragments = New List(Of Fragment)
      Dim colUnlinked As New List(Of EquationFragment.UnlinkedFragment)

      For intNewEquation As Integer = 0 To .m_colFragments.Count - 1
        Dim objUnlinked As EquationFragment.UnlinkedFragment = DirectCast(.m_colFragments(intNewEquation), EquationFragment).ShallowClone
        colUnlinked.Add(objUnlinked)
        m_colFragments.Add(objUnlinked.Fragment)
      Next
      For intOtherFragment As Integer = 0 To .m_colFragments.Count - 1
        colUnlinked(intOtherFragment).Fragment.RelinkIntoEquation(colUnlinked(intOtherFragment), Me)
      Next
    End With
  End Sub

  ''' <summary>
  ''' Writes the base data, the origin, the fragment count, then each fragment in list order; Load
  ''' reads the same layout back.
  ''' </summary>
  Public Overrides Sub Save(writer As DataWriter)
    MyBase.Save(writer)

    writer.Write(m_ptOrigin)
    writer.Write(m_colFragments.Count)

    For intFragment As Integer = 0 To m_colFragments.Count - 1
      DirectCast(m_colFragments(intFragment), EquationFragment).Save(writer)
    Next
  End Sub

  ''' <summary>
  ''' Mirrors Save: reads the origin and count, loads each fragment unlinked, then relinks all of
  ''' them into this equation in a second pass, after the full list is built.
  ''' </summary>
  Public Overrides Sub Load(reader As DataReader)
    MyBase.Load(reader)

    m_ptOrigin = reader.ReadPointF()
    Dim colUnlinks As New List(Of EquationFragment.UnlinkedFragment)
    Dim intCount As Integer = reader.ReadInt32
    m_colFragments = New List(Of Fragment)

    For intFragment As Integer = 0 To intCount - 1
      Dim objUnlink As EquationFragment.UnlinkedFragment = EquationFragment.Load(reader)
      colUnlinks.Add(objUnlink)
      m_colFragments.Add(objUnlink.Fragment)
    Next

    For intFragment As Integer = 0 To intCount - 1
      DirectCast(m_colFragments(intFragment), EquationFragment).RelinkIntoEquation(colUnlinks(intFragment), Me)
    Next
  End Sub

  ''' <summary>
  ''' Finds the nearest equation in the same container on one vertical side: intDirection -1 looks
  ''' above, +1 below. Returns Nothing when the parent is not an IShapeContainer or nothing
  ''' qualifies.
  ''' </summary>
  Private Function FindPreviousEquation(ByVal intDirection As Integer) As Equation
    Dim objPrevious As Equation
    If Not TypeOf Parent Is IShapeContainer Then
      objPrevious = Nothing
    Else
      objPrevious = Nothing
      For Each objEquation As Equation In CType(Parent, IShapeContainer).OfType(Of Equation)()
        Dim ptEquation As PointF = Geometry.Centre(objEquation.Bounds)

        ' A candidate must lie on the requested side; this equation itself has a sign of 0 and so
        ' never qualifies.
        If Math.Sign(ptEquation.Y - Geometry.Centre(Bounds).Y) = intDirection Then
          ' The two must overlap horizontally: the candidate's centre falls within this equation's
          ' width, or this equation's centre falls within the candidate's width.
          If ptEquation.X >= Bounds.X AndAlso ptEquation.X <= Bounds.Right OrElse
            (Geometry.Centre(Bounds).X >= objEquation.Bounds.X AndAlso (Geometry.Centre(Bounds).X <= objEquation.Bounds.Right)) Then

            ' A candidate replaces the current best when it lies between the best and this
            ' equation. Example looking up (-1), with our centre at y 100: best at 50, candidate
            ' at 80, sign(80-50) = +1 = -(-1), so 80 wins.
            If objPrevious Is Nothing OrElse Math.Sign(ptEquation.Y - Geometry.Centre(objPrevious.Bounds).Y) = -intDirection Then
              objPrevious = objEquation
            End If
          End If
        End If
      Next
    End If
    Return objPrevious
  End Function

  ''' <summary>
  ''' Loads the code table once from "EquationCodes.csv". The first line is a header; each row holds
  ''' the code, the action type name, the action data and the description. Rows of type NotImp are
  ''' skipped.
  ''' </summary>
  Public Shared Sub EnsureCodesLoaded()
    If m_colCodes Is Nothing Then
      m_colCodes = New Dictionary(Of String, Code)
      ' Counts data lines from 1, not counting the header, and is used in the error message.
      Dim intLine As Integer = 0
      Try
        Dim arContents As Byte() = Licence.Encryption.GetEncryptedFile("EquationCodes.csv")
        Using objStream As New IO.MemoryStream(arContents)
          Using objReader As New IO.StreamReader(objStream)
            objReader.ReadLine()
            Dim strLine As String = objReader.ReadLine
            While strLine IsNot Nothing
              intLine += 1
              Dim arFields As String() = SplitCSVLine(strLine)
              Dim strHash As String = arFields(0)
              ' Codes are stored lower-cased, so two rows differing only in case count as
              ' duplicates and stop loading.
              If m_colCodes.ContainsKey(strHash.ToLower) Then
                Throw New Exception("Codes file already contains code '" + strHash + "'.  (Codes are not case sensitive to the so the same code cannot be used both in upper and lower case)")
              End If

              Dim eAction As ActionTypes = CType([Enum].Parse(GetType(ActionTypes), arFields(1)), ActionTypes)
              If eAction <> ActionTypes.NotImp Then
                Dim strAction As String = arFields(2)
                ' For glyph, symbol and Times italic rows, data such as "x41" is read as a hex
                ' character code and stored as that one character ("A").
                If (eAction = ActionTypes.Glyph Or eAction = ActionTypes.Symbol Or eAction = ActionTypes.TimesItalic) AndAlso
                  strAction.StartsWith("x") AndAlso strAction.Length > 1 Then
                  strAction = ChrW(Int32.Parse(strAction.ToLower.Substring(1), Globalization.NumberStyles.HexNumber))
                End If
                m_colCodes.Add(strHash.ToLower, New Code With {.Hash = strHash.ToLower, .Description = arFields(3), .ActionData = strAction, .ActionType = eAction})
              End If
              strLine = objReader.ReadLine()
            End While
          End Using
        End Using
      Catch ex As Exception When Not AM.IsDebug
        LogSubError(ex, False, False, False)
        MsgBox("Error loading equation codes file at line " + intLine.ToString + ": " + ex.Message)
      End Try
    End If
  End Sub

  ''' <summary>
  ''' Splits one CSV line into fields. A quoted field ends at a closing quote, and a doubled quote
  ''' inside adds one quote. Example: a,"b ""c""",d gives a, b "c" and d. A trailing comma adds no
  ''' empty field, and an empty line gives an empty array.
  ''' </summary>
  Friend Shared Function SplitCSVLine(ByVal strLine As String) As String()
    Dim colItems As New List(Of String)
    Dim intIndex As Integer = 0
    Dim objBuilder As New System.Text.StringBuilder
    While intIndex < strLine.Length
      Dim strEndStr As String = ","
      If strLine(intIndex) = ControlChars.Quote Then
        intIndex += 1
        strEndStr = ControlChars.Quote
      End If
      While intIndex < strLine.Length AndAlso strLine(intIndex) <> strEndStr
        objBuilder.Append(strLine(intIndex))
        intIndex += 1
      End While
      ' Steps past the delimiter that ended the field.
      intIndex += 1
      ' A quote right after the closing quote is a doubled quote: one quote is kept, and the field
      ' carries on, because the outer loop sees the second quote and re-enters quoted mode.
      If strEndStr = ControlChars.Quote AndAlso intIndex < strLine.Length AndAlso strLine(intIndex) = ControlChars.Quote Then
        objBuilder.Append(ControlChars.Quote)
      Else
        If strEndStr = ControlChars.Quote Then intIndex += 1 ' Throw away ","
        colItems.Add(objBuilder.ToString)
        objBuilder.Length = 0
      End If
    End While
    Return colItems.ToArray
  End Function

  ''' <summary>
  ''' True while a "#" code is being typed in this equation; an empty string already counts as in
  ''' code.
  ''' </summary>
  Private ReadOnly Property InCode() As Boolean
    Get
      Return HasCaret AndAlso g_strCodeTyped IsNot Nothing
    End Get
  End Property

  ''' <summary>
  ''' Ends code entry: repaints the area the hash and list boxes covered, clears the shared state
  ''' and removes the palette exclusion.
  ''' </summary>
  Private Sub LoseCode()
    ' Checked before g_strCodeTyped is cleared below; once it is cleared, InCode is False.
    If InCode Then Parent.NotifyIndirectChange(Me, IShapeParent.ChangeAffects.UpdatePrompts)
    If Not g_rctCodesBox.IsEmpty AndAlso Parent IsNot Nothing Then
      Dim rctChanged As RectangleF = g_rctCodesBox
      Geometry.Extend(rctChanged, g_rctHashBox)
      Parent.NotifyIndirectChange(Me, IShapeParent.ChangeAffects.RepaintNeeded, rctChanged)
    End If
    g_strCodeTyped = Nothing
    g_colDisplayedCodes = Nothing
    m_rctBounds = Nothing
    g_rctCodesBox = RectangleF.Empty
    g_rctHashBox = RectangleF.Empty
    Parent.NotifyIndirectChange(Me, IShapeParent.ChangeAffects.SetPaletteExclusion, RectangleF.Empty)
  End Sub

  ''' <summary>
  ''' Begins code entry at the caret. The typed text starts as empty rather than Nothing, which
  ''' makes InCode true.
  ''' </summary>
  Private Function StartCode(ByVal objFromView As EditableView) As VerbResult
    EnsureCodesLoaded()
    g_strCodeTyped = ""
    g_colDisplayedCodes = Nothing
    g_ptHashLocation = Caret.Location
    g_bolCodeAbove = False
    UpdateCodes(objFromView)
    CaretInvalidate(Caret)
    Return VerbResult.Continuing
  End Function

  ''' <summary>
  ''' Moves the selection by intDelta and scrolls so it stays visible. The top row shows a scroll-up
  ''' arrow whenever g_intCodeFirstVisible &gt; 0, and the bottom row shows a scroll-down arrow
  ''' while more items remain below.
  ''' </summary>
  Private Sub CodeListMove(ByVal intDelta As Integer)
    If g_colDisplayedCodes IsNot Nothing Then
      Dim intNewLine As Integer = g_intCodeSelected + intDelta

      If intNewLine >= 0 AndAlso intNewLine < g_colDisplayedCodes.Count Then
        g_intCodeSelected = intNewLine
        ' When the selection reaches the top row, the window shifts so one item above it is still
        ' in view, except at item 0.
        If intNewLine < g_intCodeFirstVisible + 1 Then
          g_intCodeFirstVisible = If(intNewLine > 0, intNewLine - 1, intNewLine)
        End If
        ' Last row that can show the selection; one less when the bottom row is a scroll-down
        ' arrow. Example: 15 items, 10 rows, first 0, moving to 9: the limit is 8, so first
        ' becomes 0 then 1, and item 9 shows on row 8.
        Dim intVisibleLimit As Integer = g_intCodeFirstVisible + g_intCodesVisible - 1
        If g_intCodeFirstVisible < g_colDisplayedCodes.Count - g_intCodesVisible Then intVisibleLimit -= 1
        If intNewLine > intVisibleLimit Then
          g_intCodeFirstVisible = intNewLine - g_intCodesVisible + 1
          If g_intCodeFirstVisible < g_colDisplayedCodes.Count - g_intCodesVisible + 1 Then g_intCodeFirstVisible += 1
        End If
        Parent.NotifyIndirectChange(Me, IShapeParent.ChangeAffects.RepaintNeeded, g_rctCodesBox)
      End If
    End If
  End Sub

  ''' <summary>
  ''' Handles a key during code entry; returns Unchanged when the key is not used, so the caller can
  ''' handle it.
  ''' </summary>
  Private Function CodeKey(ByVal eKey As Keys, ByVal ch As Char, ByVal objFromView As EditableView) As VerbResult
    Select Case eKey
      Case Keys.Back
        If g_strCodeTyped = "" Then
          LoseCode()
        Else
          g_strCodeTyped = g_strCodeTyped.Substring(0, g_strCodeTyped.Length - 1)
          UpdateCodes(objFromView)
        End If
        Return VerbResult.Continuing
      Case Keys.Up
        CodeListMove(-1)
        Return VerbResult.Continuing
      Case Keys.Down
        CodeListMove(+1)
        Return VerbResult.Continuing
      Case Keys.Escape
        LoseCode()
        Return VerbResult.Continuing
      ' Tab or Enter inserts only when an item is selected or exactly one matches; otherwise it
      ' falls through to the character handling below.
      Case Keys.Tab, Keys.Enter
        If g_colDisplayedCodes IsNot Nothing AndAlso (g_intCodeSelected >= 0 OrElse g_colDisplayedCodes.Count = 1) Then
          InsertCode()
          Return VerbResult.Continuing
        End If
    End Select

    Select Case ch
      Case "#"c
        ' "#" with nothing typed yet cancels the code and types a literal "#".
        If g_strCodeTyped = "" Then
          LoseCode()
          Return TextType("#")
        ElseIf g_colDisplayedCodes IsNot Nothing AndAlso (g_intCodeSelected >= 0 OrElse g_colDisplayedCodes.Count = 1) Then
          InsertCode()
          Return VerbResult.Continuing
        End If
      Case "a"c To "z"c, "0"c To "9"c, "*"c, " "c
        g_strCodeTyped &= ch
        UpdateCodes(objFromView)
        Return VerbResult.Continuing
    End Select

    Return VerbResult.Unchanged
  End Function

  ''' <summary>
  ''' Filters the code list for the typed text and lays out the hash box and the list box. The order
  ''' is an exact code match, then "*" for every code, then a code prefix, then, for 3 or more
  ''' characters, text found in the description. Afterwards the selection is reset to the first
  ''' item.
  ''' </summary>
  Private Sub UpdateCodes(ByVal objFromView As EditableView)
    Dim strSearch As String = g_strCodeTyped.ToLower
    ' This font comes from the GetCachedFont cache and is not disposed here.
    Dim fntHash As Font = GetCachedFont(CaretEquationFragment.TextLevel, GlyphTypes.Standard, -1)
    Dim gr As NetCanvas = NetCanvas.MeasurementInstance
    ' The hash box shows "#" plus the typed text, measured without wrapping.
    Dim szHash As SizeF = gr.MeasureString("#" & g_strCodeTyped, fntHash, 100000, Nothing)
    g_rctHashBox = New RectangleF(g_ptHashLocation, szHash)

    If strSearch = "" Then
      g_rctCodesBox = RectangleF.Empty
      g_colDisplayedCodes = Nothing
    Else
      Using fntCodes As Font = GetHashBoxFont()
        g_colDisplayedCodes = (From X As Code In m_colCodes.Values
                              Where X.Hash = strSearch).ToList
        If strSearch = "*" Then  ' Go to "View all codes" list
          g_colDisplayedCodes = m_colCodes.Values.ToList
        ElseIf g_colDisplayedCodes.Count = 0 Then
          g_colDisplayedCodes = (From X As Code In m_colCodes.Values
                                 Where X.Hash.StartsWith(strSearch)).ToList
          If g_colDisplayedCodes.Count = 0 And strSearch.Length >= 3 Then
            ' The search text is lower-cased, but descriptions are compared as stored, with a
            ' case-sensitive IndexOf.
            g_colDisplayedCodes = (From X As Code In m_colCodes.Values
                                   Where X.Description.IndexOf(strSearch) <> -1).ToList
          End If
        End If
        ' Sorting relies on the ordering that Code defines.
        g_colDisplayedCodes.Sort()
        g_szCode = SizeF.Empty
        g_szDescription = SizeF.Empty
        ' At most 10 rows are shown; the rest are reached by scrolling.
        g_intCodesVisible = Math.Min(g_colDisplayedCodes.Count, MAXCODESVISIBLE)
        If g_colDisplayedCodes.Count > 0 Then
          For Each objCode As Code In g_colDisplayedCodes
            g_szCode = Geometry.Max(g_szCode, gr.MeasureString(objCode.Hash, fntCodes, 100000, Nothing))
            g_szDescription = Geometry.Max(g_szDescription, gr.MeasureString(objCode.Description, fntCodes, 100000, Nothing))
          Next
          ' Both columns share one row height, the taller of the two, so code and description rows
          ' line up.
          g_szCode.Height = Math.Max(g_szCode.Height, g_szDescription.Height)
          g_szDescription.Height = g_szCode.Height
          g_rctCodesBox = New RectangleF(g_ptHashLocation.X, g_ptHashLocation.Y + szHash.Height, g_szCode.Width + g_szDescription.Width + 1, g_szCode.Height * g_intCodesVisible)
        Else
          ' No match: the box shows an unknown-code prompt, plus a search hint when fewer than 3
          ' characters are typed, wrapped to a width of at least 60.
          g_rctCodesBox.Location = Geometry.BottomLeft(g_rctHashBox)
          Dim strUnknownPrompt As String = Strings.Item("HashCode_Unknown", False)
          If strSearch.Length < 3 Then strUnknownPrompt += " " + Strings.Item("HashCode_Unknown_Search", False)
          Dim sngMaxWidth As Single = Math.Max(60, Math.Min(Me.TextStyle.Size, 22) * 4)
          g_rctCodesBox.Size = gr.MeasureString(strUnknownPrompt, fntCodes, sngMaxWidth, Nothing)
        End If
      End Using
      Dim rctView As RectangleF = objFromView.ViewableArea()

      ' The box is shifted left to stay inside the view, and flipped above the hash point if it
      ' would run off the bottom.
      If g_rctCodesBox.Right > rctView.Right Then
        g_rctCodesBox.X = g_rctCodesBox.X - (g_rctCodesBox.Right - rctView.Right)
      End If
      If g_rctCodesBox.Bottom > rctView.Bottom Then
        g_bolCodeAbove = True
      End If
      If g_bolCodeAbove Then
        g_rctCodesBox.Y = g_ptHashLocation.Y - g_rctCodesBox.Height
      End If
      Parent.NotifyIndirectChange(Me, IShapeParent.ChangeAffects.RepaintNeeded, rctView)
    End If
    g_intCodeFirstVisible = 0
    g_intCodeSelected = CInt(If(g_colDisplayedCodes Is Nothing OrElse g_colDisplayedCodes.Count = 0, -1, 0))
    m_rctBounds = Nothing
    Parent.NotifyIndirectChange(Me, IShapeParent.ChangeAffects.SetPaletteExclusion, g_rctCodesBox)
    Parent.NotifyIndirectChange(Me, IShapeParent.ChangeAffects.UpdatePrompts)
  End Sub

  ''' <summary>
  ''' Paints the hash box in blue on white, then either the code list with its highlighted row and
  ''' scroll arrows, or the unknown-code prompt in red on bisque.
  ''' </summary>
  Private Sub DrawCodes(ByVal gr As Canvas, ByVal objResources As DrawResources)
    Dim hdrFont As Font = GetCachedFont(CaretEquationFragment.TextLevel, GlyphTypes.Standard, -1)
    Using HashBrush As Fill = gr.CreateFill(Color.Blue)
      gr.Rectangle(g_rctHashBox, Nothing, gr.WhiteBrush)
      gr.DrawString("#" + g_strCodeTyped, hdrFont, HashBrush, g_rctHashBox, GUIUtilities.StringFormatCentreLeftNoWrap)
    End Using

    Using fntCodes As Font = GetHashBoxFont()
      If g_colDisplayedCodes IsNot Nothing AndAlso g_colDisplayedCodes.Count > 0 Then
        Using penBorder As Stroke = gr.CreateStroke(Color.Blue, 0.2)
          Using brSearch As Fill = gr.CreateFill(Color.AliceBlue)
            Dim rctCode As New RectangleF(g_rctCodesBox.Location, g_szCode)
            Dim rctDescription As New RectangleF(g_rctCodesBox.X + g_szCode.Width + 1, g_rctCodesBox.Y, g_szDescription.Width, g_szDescription.Height)
            gr.Rectangle(g_rctCodesBox, penBorder, brSearch)
            Dim sngBorderInCode As Single = g_rctCodesBox.X + g_szCode.Width + 0.5F
            gr.DrawLine(sngBorderInCode, g_rctCodesBox.Y, sngBorderInCode, g_rctCodesBox.Bottom, penBorder)
            ' Rows stand for items starting at g_intCodeFirstVisible; a row showing a scroll arrow
            ' draws no item.
            For I1 As Integer = 0 To g_intCodesVisible - 1
              If I1 = g_intCodeSelected - g_intCodeFirstVisible Then
                Using objBrush As Fill = gr.CreateFill(Color.FromArgb(172, 202, 255))
                  gr.Rectangle(rctCode, Nothing, objBrush)
                  gr.Rectangle(rctDescription, Nothing, objBrush)
                End Using
              End If
              If (I1 = 0 AndAlso g_intCodeFirstVisible > 0) OrElse (I1 = g_intCodesVisible - 1 AndAlso g_intCodeFirstVisible < g_colDisplayedCodes.Count - g_intCodesVisible) Then
                ' Draw a "scrollable" prompt
                Dim strImage As String = If(I1 = 0, "ListScrollUp", "ListScrollDown")
                Dim rctDraw As RectangleF = RectangleF.Union(rctCode, rctDescription)
                ' The arrow image is a square as tall as the row, centred across both columns.
                rctDraw.X = Geometry.Centre(rctDraw).X - (rctDraw.Height / 2)
                rctDraw.Width = rctDraw.Height
                gr.DrawImage(strImage, 24, rctDraw)
              Else
                Dim objCode As Code = g_colDisplayedCodes(I1 + g_intCodeFirstVisible)
                gr.DrawString(objCode.Hash, fntCodes, gr.BlackBrush, rctCode, GUIUtilities.StringFormatCentreLeftNoWrap)
                gr.DrawString(objCode.Description, fntCodes, gr.BlackBrush, rctDescription, GUIUtilities.StringFormatCentreLeftNoWrap)
              End If
              rctCode.Y += rctCode.Height
              rctDescription.Y += rctDescription.Height
            Next
          End Using
        End Using
      ElseIf g_strCodeTyped.Length > 0 Then
        Using penBorder As Stroke = gr.CreateStroke(Color.Red, 0.2)
          Using brSearch As Fill = gr.CreateFill(Color.Bisque)
            gr.Rectangle(g_rctCodesBox, penBorder, brSearch)
            Dim strUnknownPrompt As String = Strings.Item("HashCode_Unknown", False)
            If g_strCodeTyped.Length < 3 Then strUnknownPrompt += " " + Strings.Item("HashCode_Unknown_Search", False)
            gr.DrawString(strUnknownPrompt, fntCodes, gr.BlackBrush, g_rctCodesBox, GUIUtilities.StringFormatCentreLeft)
          End Using
        End Using
      End If
    End Using
  End Sub

  ''' <summary>
  ''' Builds a new font for the code list, one step smaller than the caret level's text; callers own
  ''' and dispose it.
  ''' </summary>
  Private Function GetHashBoxFont() As Font
    Dim sngSize As Single = Me.TextStyle.Size
    ' Unlike GetCachedFont, this does not clamp the level. The size is capped at 22 before the DPI
    ' divisor and is then divided by FONTRATIO. Size 10 at level 0 and 96 DPI gives 10 / 3.78 /
    ' 1.3, about 2.04.
    sngSize = CSng(sngSize * Math.Pow(FONTRATIO, CaretEquationFragment.TextLevel))
    sngSize = CSng(Math.Min(sngSize, 22))
    Dim sngSizeReduce As Single = 1.0F * GUIUtilities.SystemDPI / 25.4F
    sngSize /= sngSizeReduce
    Return New Font(FontFamily.GenericSansSerif, sngSize / FONTRATIO)
  End Function

  ''' <summary>
  ''' Performs the chosen code. When only one item matches it is used even if nothing is selected.
  ''' </summary>
  Private Sub InsertCode()
    Dim objCode As Code = If(g_colDisplayedCodes.Count = 1, g_colDisplayedCodes(0), g_colDisplayedCodes(g_intCodeSelected))
    ' The code is read before LoseCode, which sets the displayed list to Nothing.
    LoseCode()
    Select Case objCode.ActionType
      Case ActionTypes.Verb
        ' For verb codes the action data is a number, converted to a main-form verb.
        AM.PerformAction(New Config.Action(CType(CInt(objCode.ActionData), frmMain.Verbs)), EditableView.ClickPosition.Sources.Irrelevant)
      Case ActionTypes.Symbol ' Symbol
        AM.PerformAction(New Config.Action(Parameters.Action_Symbol, objCode.ActionData), EditableView.ClickPosition.Sources.Irrelevant)
      Case ActionTypes.Glyph ' Glyph
        AM.PerformAction(New Config.Action(Parameters.Action_Glyph, objCode.ActionData), EditableView.ClickPosition.Sources.Irrelevant)
      Case ActionTypes.TimesItalic
        AM.PerformAction(New Config.Action(Parameters.Action_TimesItalic, objCode.ActionData), EditableView.ClickPosition.Sources.Irrelevant)
      Case ActionTypes.Type
        ' Type codes enter their data one character at a time, as if typed.
        For Each ch As Char In objCode.ActionData
          TextType(ch)
        Next
      Case ActionTypes.Matrix
        Dim objAction As New Config.Action(Parameters.Action_Matrix, objCode.ActionData)
        AM.PerformAction(objAction, EditableView.ClickPosition.Sources.Irrelevant)
      Case Else
        LogSubError("Unexpected code type: " + objCode.ActionType.ToString, False, False)
    End Select
  End Sub

  ''' <summary>
  ''' Returns no prompts for pointer access. Otherwise, while a code is typed, it offers scroll (for
  ''' more than one item), select (when an item is selected), "#" (when nothing is typed yet) and
  ''' cancel; with only a caret it offers starting a code.
  ''' </summary>
  Public Overrides Function GetPrompts() As List(Of Prompt)
    If AM.CurrentConfig.AccessMethod = Config.AccessMethods.Pointer Then
      Return Nothing
    Else
      Dim colPrompts As New List(Of Prompt)
      If InCode Then
        If g_colDisplayedCodes IsNot Nothing AndAlso g_colDisplayedCodes.Count > 1 Then
          colPrompts.Add(New Prompt(ShapeVerbs.Info, "Prompts_EquationCode_Scroll", "Prompts_Vertical_Scroll", ""))
        End If
        If g_intCodeSelected >= 0 Then
          colPrompts.Add(New Prompt(ShapeVerbs.Info, "Prompts_EquationCode_Select", "TabForwards", ""))
        End If
        If g_strCodeTyped.Length = 0 Then
          colPrompts.Add(New Prompt(ShapeVerbs.Info, "Prompts_EquationCode_Hash", "Prompts_Hash", ""))
        End If
        colPrompts.Add(New Prompt(ShapeVerbs.Cancel, "EquationCode_Cancel", "Cancel_All", ""))
      ElseIf HasCaret Then
        colPrompts.Add(New Prompt(ShapeVerbs.Choose, "EquationCode_Start", "Hash", ""))
      End If
      Return colPrompts
    End If
  End Function
End Class
