' Draws a reaction arrow inside an equation and moves the caret through its children, and declares
' helper types: a code record ordered by its hash, plus enumerations for direction, glyph style
' and action kind. The arrow style sits in a read-only field that Draw reads. For vertical
' movement, moving up passes through child 2 before child 1, and moving down from child 1 reaches
' child 2, which is created on demand.
Option Strict On

Imports System
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
Imports System.Xml.Linq

Partial Public Class Equation
    Inherits w


    Partial Private Class ReactionFragment
        Inherits EquationFragment

        ''' <summary>
        ''' Arrow style; Draw picks the arrowheads from it and, for equilibrium, draws two lines.
        ''' </summary>
        Private ReadOnly m_eType As EquationFragment.Types

        ''' <summary>
        ''' Entering upward goes to child 2 through CreateChild. Entering in any other direction is
        ''' handed to child 1's own NavigateIn.
        ''' </summary>
        Public Overrides Function NavigateIn(ByVal eDirection As Equation.Direction, ByVal objLocation As w.TextLocation, Optional ByVal bolWantTextStep As Boolean = False) As w.VerbResult
            If eDirection = Direction.Up Then
                Return CreateChild(2, eDirection)
            Else
                Return Children(1).NavigateIn(eDirection, objLocation, False)
            End If
        End Function
        Public Overrides Function NavigateOut(ByVal eDirection As Equation.Direction, ByVal objChild As EquationFragment, ByVal objLocation As w.TextLocation, Optional ByVal bolWantTextStep As Boolean = False) As w.VerbResult
            Dim intChildIndex As Integer = Array.IndexOf(Children, objChild)

            ' The two special cases form a vertical step between children 1 and 2. All other moves
            ' go to DefaultNavigateOut.
            If intChildIndex = 2 And eDirection = Direction.Up Then
                Return Children(1).NavigateIn(Direction.Up, objLocation, False)
            ElseIf intChildIndex = 1 And eDirection = Direction.Down Then
                Return CreateChild(2, Direction.Down)
            Else
                Return DefaultNavigateOut(eDirection, intChildIndex, objLocation, False)
            End If
        End Function
        Public Overrides Sub Draw(ByVal gr As Canvas, ByVal objResources As w.DrawResources)
            ' Without a pen nothing is drawn.
            If objResources.MainPen Is Nothing Then Return

            Dim sngMidY As Single = Geometry.Centre(Me.Bounds).Y
            If m_eType = Equation.EquationFragment.Types.EquationReactionEquilibrium Then
                sngMidY -= 1.5F
            End If

            gr.DrawLine(Bounds.X, sngMidY, Bounds.Right, sngMidY, objResources.MainPen)

            Select Case m_eType
                Case EquationFragment.Types.EquationReactionRight
                    gr.DrawLine(Bounds.Right, sngMidY, Bounds.Right - 3, sngMidY - 3, objResources.MainPen)
                    gr.DrawLine(Bounds.Right, sngMidY, Bounds.Right - 3, sngMidY + 3, objResources.MainPen)
                Case EquationFragment.Types.EquationReactionLeft
                    gr.DrawLine(Bounds.X, sngMidY, Bounds.X + 3, sngMidY - 3, objResources.MainPen)
                    gr.DrawLine(Bounds.X, sngMidY, Bounds.X + 3, sngMidY + 3, objResources.MainPen)
                Case EquationFragment.Types.EquationReactionEquilibrium
                    ' Equilibrium arrowheads are single strokes. The upper line's stroke rises at
                    ' the right end, and the lower line's stroke falls at the left end.
                    gr.DrawLine(Bounds.Right, sngMidY, Bounds.Right - 3, sngMidY - 3, objResources.MainPen)
                    sngMidY += 3
                    gr.DrawLine(Bounds.X, sngMidY, Bounds.Right, sngMidY, objResources.MainPen)
                    gr.DrawLine(Bounds.X, sngMidY, Bounds.X + 3, sngMidY + 3, objResources.MainPen)
            End Select
        End Sub
        ''' <summary>
        ''' Only index 0 returns 0; every other index returns -1.
        ''' </summary>
        Public Overrides Function IsDeleteableStructural(ByVal intFromIndex As Integer) As Integer
            If intFromIndex = 0 Then
                Return 0
            Else
                Return -1
            End If
        End Function
    End Class


    Private Structure Code
        Implements IComparable(Of Code)

        Public Hash As String
        Public ActionType As Equation.ActionTypes
        Public ActionData As String
        Public Description As String

        ''' <summary>
        ''' Orders by Hash alone, so codes with equal hashes compare as equal. A Nothing Hash
        ''' throws.
        ''' </summary>
        Public Function CompareTo(ByVal other As Equation.Code) As Integer Implements IComparable(Of Equation.Code).CompareTo
            Return Hash.CompareTo(other.Hash)
        End Function
    End Structure


    Public Enum Direction
        Right
        Left
        Up
        Down
    End Enum

    Private Enum GlyphTypes
        Standard
        SymbolFont
        Other
        TimesItalic
    End Enum

    Public Enum ActionTypes
        Symbol
        Verb
        Type
        NotImp
        Matrix
        Glyph
        TimesItalic
    End Enum
End Class
