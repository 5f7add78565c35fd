''' <summary>
''' Checks the board against each cell's solved value and, as a solving step, repairs whatever
''' disagrees. EliminateNext scans all 81 cells. An empty cell whose candidates lack its solved
''' value gets that value added back, and a filled cell holding a different value is reset to the
''' solved value. Each change is recorded as an affected cell with its before and after state, and
''' the method returns Nothing when nothing needed changing. isCorrect applies the same two tests
''' without changing anything. Active and Difficulty live in global settings, while hasBeenExecuted
''' is held per instance.
''' </summary>
Public Class MethodConfirm
    Implements ISudokuSolutionMethod

    Private mySudokuBoard As SudokuBoard
    Private myHasBeenExecuted As Boolean

    Public Sub New(ByVal myBoard As SudokuBoard)
        mySudokuBoard = myBoard
    End Sub

    Function EliminateNext() As SudokuStep Implements ISudokuSolutionMethod.EliminateNext
        ' The step is created up front and replaced by Nothing if the scan finds nothing to
        ' correct.
        EliminateNext = New SudokuStep
        Dim myAffectedCell As SudokuAffectedCell
        With EliminateNext
            .Heading = Name
            Dim myCell As SudokuCell
            ' The loops cover a 9 by 9 board through Cell(x, y), with x and y each running from 0
            ' to 8.
            For x As Integer = 0 To 8
                For y As Integer = 0 To 8
                    myCell = mySudokuBoard.Cell(x, y)
                    ' The ElseIf means each cell is corrected at most once per scan, either in its
                    ' candidates or in its value.
                    If myCell.isEmpty = True AndAlso
                        myCell.PossibleValues.Contains(myCell.CellValueSolved) = False Then
                        ' cell is empty but is missing its correct PV, restore the correct PV
                        Dim myNewPV As PV = myCell.PossibleValues.Add(myCell.CellValueSolved)
                        ' update cell.possiblevalues
                        myAffectedCell = New SudokuAffectedCell
                        myAffectedCell.Cell = myCell
                        myAffectedCell.PreviousValue = myCell.CellValue
                        ' A candidate repair keeps the value, so the previous and new values are
                        ' equal and only the candidates differ.
                        myAffectedCell.NewValue = myCell.CellValue
                        myAffectedCell.PreviousPV = myCell.PossibleValues
                        myAffectedCell.NewPV = myNewPV
                        .AffectedCells.Add(myAffectedCell)
                        ' The cell is changed only after its previous candidates have been
                        ' captured in the affected-cell record.
                        myCell.PossibleValues = myNewPV
                    ElseIf myCell.isFilled = True AndAlso myCell.CellValue.Equals(myCell.CellValueSolved) = False Then
                        ' cell is filled and has the wrong value: reset it to correct value
                        myAffectedCell = New SudokuAffectedCell
                        myAffectedCell.Cell = myCell
                        myAffectedCell.PreviousValue = myCell.CellValue
                        myAffectedCell.NewValue = myCell.CellValueSolved
                        myAffectedCell.PreviousPV = myCell.PossibleValues
                        ' A value repair keeps the candidates as they were, so only the value
                        ' differs.
                        myAffectedCell.NewPV = myCell.PossibleValues
                        .AffectedCells.Add(myAffectedCell)
                        myCell.CellValue = myCell.CellValueSolved
                    End If
                Next y
            Next x
            If .AffectedCells.Count > 0 Then
                .Text = "There are some errors on the Sudoku Board. " & ModuleMain.Globals.ApplicationName & " will automatically correct these errors:"
                ' The hint names the first corrected cell in scan order: lowest x first, then
                ' lowest y.
                .Hint = "There are some errors on the Sudoku Board.  Are you sure cell " & .AffectedCells(0).Cell.ToString & " is correct?"
            Else
                EliminateNext = Nothing
            End If
        End With
        Return EliminateNext
    End Function

    Public Property Active() As Boolean Implements ISudokuSolutionMethod.Active
        Get
            Return ModuleMain.Globals.Active_MethodConfirm
        End Get
        Set(ByVal value As Boolean)
            ModuleMain.Globals.Active_MethodConfirm = value
        End Set
    End Property

    Public Property Difficulty() As Integer Implements ISudokuSolutionMethod.Difficulty
        Get
            Return ModuleMain.Globals.Difficulty_MethodConfirm
        End Get
        Set(ByVal value As Integer)
            ModuleMain.Globals.Difficulty_MethodConfirm = value
        End Set
    End Property

    Public Property hasBeenExecuted() As Boolean Implements ISudokuSolutionMethod.hasBeenExecuted
        Get
            Return myHasBeenExecuted
        End Get
        Set(ByVal value As Boolean)
            myHasBeenExecuted = value
        End Set
    End Property

    Public Property Name() As String Implements ISudokuSolutionMethod.Name
        Get
            Return "Confirm"
        End Get
        Set(ByVal value As String)
            ' do nothing
        End Set
    End Property

    Public Property SudokuBoard() As SudokuBoard Implements ISudokuSolutionMethod.SudokuBoard
        Get
            Return mySudokuBoard
        End Get
        Set(ByVal value As SudokuBoard)
            mySudokuBoard = value
        End Set
    End Property

    ''' <summary>
    ''' Read-only counterpart of EliminateNext: it returns False at the first mismatch and True only
    ''' after all 81 cells pass both tests.
    ''' </summary>
    Function isCorrect() As Boolean
        ' checks if Sudoku is incorrect.. i.e. the Possible Values of empty cells
        ' do not match the solution or cell values do not match solution

        For x As Integer = 0 To 8
            For y As Integer = 0 To 8
                Dim myCell As SudokuCell = mySudokuBoard.Cell(x, y)
                If myCell.isEmpty = True AndAlso
                    myCell.PossibleValues.Contains(myCell.CellValueSolved) = False Then
                    ' cell is empty but is missing its correct PV
                    Return False
                End If
                If myCell.isFilled = True AndAlso myCell.CellValue.Equals(myCell.CellValueSolved) = False Then
                    ' cell is filled and has the wrong value
                    Return False
                End If
            Next y
        Next x
        Return True

    End Function

End Class
