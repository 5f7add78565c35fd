' Finds rectangles where two corners hold the same three candidates and another corner holds two
' of them, and removes the third candidate from the other cells of the row or column (and block)
' that the two triple cells share. EliminateNext walks the rectangles built by the base class,
' DeletePV builds the step and its text, and GetAffectedCells strips the value from cells as it
' records them. DeletePV and GetAffectedCells read the rectangle and key cells from fields, so
' EliminateNext must set those first. Each call returns the first step that changes at least one
' cell, or Nothing.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.Collections.Generic

Public Class MethodRectangle2 : Inherits MethodBaseRectangles

    Private myRectangle As SudokuCellList
    Private zPV As PV
    Private eRows As List(Of SudokuCellList).Enumerator
    Private zCell, yCell, wCell As SudokuCell
    Private myCell As SudokuCell
    Private myPV As PV
    ''' <summary>
    ''' True when the board has no display control; DeletePV then skips building the heading, text
    ''' and hint.
    ''' </summary>
    Private amGenerating As Boolean
    Public Sub New(ByVal myBoard As SudokuBoard)
        MyBase.New(myBoard)
    End Sub

    Public Overrides Property Difficulty() As Integer
        Get
            ' Difficulty and Active are kept in shared global settings, so every instance reads
            ' and writes the same values.
            Return ModuleMain.Globals.Difficulty_MethodRectangle2
        End Get
        Set(ByVal Value As Integer)
            ModuleMain.Globals.Difficulty_MethodRectangle2 = Value
        End Set
    End Property

    Public Overrides Property hasBeenExecuted() As Boolean
        Get
            ' Reports executed only when both the value-position setup and the rectangle setup
            ' have run; the setter sets or resets both flags together.
            Return MyBase.hasBeenExecuted And hasRectangleInitBeenExecuted
        End Get
        Set(ByVal value As Boolean)
            MyBase.hasBeenExecuted = value
            hasRectangleInitBeenExecuted = value
        End Set
    End Property

    Public Overrides Function EliminateNext() As SudokuStep
        ' The first call, or a call after a reset, builds the value positions and rectangles
        ' before the Active check, so this setup runs even when the method is inactive.
        If Not hasBeenExecuted Then
            InitValuePositions()
            InitRectangles()
            hasBeenExecuted = True
        End If

        EliminateNext = Nothing
        If Not Active Then Exit Function

        'Set the general status
        If SudokuBoard.SudokuBoardControl Is Nothing Then
            amGenerating = True
        Else
            amGenerating = False
        End If

        ' Check each rectangles
        eRows = myRectangles.GetEnumerator
        While eRows.MoveNext

            myRectangle = eRows.Current()

            ' pvDiagnally shows in [2] and [3]
            Dim xPV As PV = myRectangle(2).PossibleValues
            ' Cells 2 and 3 must each hold exactly three candidates, and the And below must keep
            ' all three, so both hold the same set, e.g. {1,2,7} and {1,2,7}.
            If (xPV.Count = 3 And myRectangle(3).PossibleValues.Count = 3) Then

                ' Check [2] and [3] for commonality
                myPV = myRectangle(2).PossibleValues And myRectangle(3).PossibleValues

                ' If there are 3 Possible Values that are the same in each then these are the
                ' Possible Values holding true for a Rectangle
                If myPV.Count = 3 Then

                    ' Save the common cell
                    yCell = myRectangle(2)
                    zCell = myRectangle(3)
                    ' Cell 0's candidates are subtracted from zCell in DeletePV to find the value
                    ' to remove.
                    wCell = myRectangle(0)

                    ' Is compares references, so the row or column object the two triple cells
                    ' share is searched; if they share neither, this rectangle yields nothing.
                    If zCell.Row Is yCell.Row Then
                        EliminateNext = DeletePV(yCell.Row)
                    ElseIf yCell.Column Is zCell.Column Then
                        EliminateNext = DeletePV(yCell.Column)
                    End If

                    ' A Nothing from DeletePV means no other cell held the value, so the loop
                    ' moves on to the next rectangle.
                    If EliminateNext IsNot Nothing Then
                        Exit Function
                    End If
                End If
            End If
        End While

    End Function

    Private Function DeletePV(ByVal myRow As SudokuCellList) As SudokuStep

        DeletePV = New SudokuStep
        Dim cDeletePV As Char
        Dim myAffectedCells As List(Of SudokuAffectedCell)
        Dim myStr As String = ".  "

        ' Get the PV to be deleted
        myPV = zCell.PossibleValues And Not wCell.PossibleValues
        cDeletePV = CType(myPV.ToString, Char)

        ' Get all affected cells
        myAffectedCells = GetAffectedCells(myRow, cDeletePV)
        DeletePV.AffectedCells.AddRange(myAffectedCells)

        ' Are there additional affected cells in the other direction.  If so - they need to show up
        ' in the same solve step
        If zCell.Block Is yCell.Block Then
            myAffectedCells = GetAffectedCells(zCell.Block, cDeletePV)
            DeletePV.AffectedCells.AddRange(myAffectedCells)
            myStr = " and " & zCell.Block.ToString & ".  "
        End If

        ' Were there any affected cells?
        If DeletePV.AffectedCells.Count > 0 Then

            Dim dValue1, dValue2 As Char
            ' Set the variable
            dValue1 = wCell.PossibleValues.ToString.Chars(0)
            dValue2 = wCell.PossibleValues.ToString.Chars(1)

            If Not amGenerating Then
                With DeletePV
                    .Heading = Name
                    .Text = ""

                    .Text &= "We know that Sudoku puzzles printed in newspapers and all puzzles generated by this program "
                    .Text &= "have only one unique solution.  We can use this knowledge to our advantage.  "
                    .Text &= "There are almost two Naked Pairs in cells  (" & myRectangle.ToStringCells
                    .Text &= ") holding possible values (PVs) " & dValue1 & " and " & dValue2 & ".  "
                    .Text &= "However, we can't allow all four cells to hold "
                    .Text &= "PVs of only " & dValue1 & " and " & dValue2 & " otherwise we could swap the "
                    .Text &= dValue1 & " and the " & dValue2 & " and still have a valid solution.  "
                    .Text &= "Therefore either cell " & zCell.ToString & " or cell " & yCell.ToString & " <em>must</em> be " & cDeletePV & ".  "
                    .Text &= "Therefore value " & cDeletePV & " can be removed " _
                        & " from the other cells in " & myRow.ToString & myStr
                    .Text &= WebSnippets.LinkOpenBrowser(ModuleMain.Globals.SudokuHelpDirectory, HelpPage, "See Help")

                    .Hint = "Please look at cells " & myRectangle.ToStringCells
                    .Hint &= ". What do you notice?  "
                    .Hint &= WebSnippets.LinkOpenBrowser(ModuleMain.Globals.SudokuHelpDirectory, HelpPage, "See Help")

                End With
            End If

            DeletePV.LastDifficulty = Difficulty
            ' SortCells reorders the rectangle list in place before its copy is stored as the
            ' step's involved cells.
            myRectangle.SortCells()
            DeletePV.InvolvedCells = myRectangle.GetCopy

        Else
            ' No nAffectedCells!  Do not return a step
            DeletePV = Nothing
        End If

        Exit Function
    End Function

    Private Function GetAffectedCells(ByVal myRow As SudokuCellList, ByVal cDelete As Char) As List(Of SudokuAffectedCell)
        ' Eliminate PV in the remaining cells

        ' Variable for a solving step
        Dim myAffectedCell As SudokuAffectedCell
        Dim myAffectedCells As New List(Of SudokuAffectedCell)

        ' set the loop control variable for eliminating
        For Each myCell As SudokuCell In myRow

            ' only search empty cells which are not in the naked pairs
            If myCell.isEmpty And (Not myCell Is yCell) And (Not myCell Is zCell) Then

                ' Delete the PV if it is contained in the cell
                If myCell.PossibleValues.Contains(cDelete) Then

                    ' Set up the data structure for the current deleted PVs
                    myAffectedCell = New SudokuAffectedCell
                    myAffectedCell.Cell = myCell
                    myAffectedCell.PreviousValue = myCell.CellValue
                    myAffectedCell.NewValue = myCell.CellValue
                    myAffectedCell.PreviousPV = myCell.PossibleValues
                    ' The cell's candidates change right away, so the board is already updated
                    ' when the step is returned; the cell value itself stays the same.
                    myCell.PossibleValues = myCell.PossibleValues.Remove(cDelete)
                    myAffectedCell.NewPV = myCell.PossibleValues

                    myAffectedCells.Add(myAffectedCell)

                End If

            End If
        Next

        Return myAffectedCells

    End Function

    Public Overrides Property Name() As String
        Get
            Return "Rectangle2"
        End Get
        Set(ByVal value As String)
        End Set
    End Property

    Public Overridable Function HelpPage() As String
        Return "help_rectangle2.php"
    End Function

    Public Overrides Property Active() As Boolean
        Get
            Return ModuleMain.Globals.Active_MethodRectangle2
        End Get
        Set(ByVal Value As Boolean)
            ModuleMain.Globals.Active_MethodRectangle2 = Value
        End Set
    End Property


End Class
