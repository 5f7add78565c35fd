Option Strict On

''' <summary>
''' Generates puzzles by placing random clues and checking them with DL_Board until only one
''' solution remains.
''' </summary>
Public Class SudokuGenerator2
    Inherits SudokuGenerator1

    Public Sub New(ByVal argPuzzleShortDirectoryName As String, ByVal argFilesKeep As Integer)
        MyBase.New(argPuzzleShortDirectoryName, argFilesKeep)
    End Sub

    ''' <summary>
    ''' Adds random clues until DL_Board reports exactly one solution. Returns Nothing if that does
    ''' not happen within 501 passes or once more than 45 clues are placed.
    ''' </summary>
    Public Overrides Function Generate() As SudokuBoard
        SudokuBoard.ClearAll()         'Start with a cleared SudokuBoard
        DL_Board.ClearAll()            'Start with a cleared dancing links board
        Const maxTries As Integer = 500
        Dim myTry, i As Integer
        Dim rtnBoard As SudokuBoard
        rtnBoard = Nothing

        EmptyCells = New SudokuCellList
        EmptyCells.AddRange(SudokuBoard.Cells)
        StartingCells = New SudokuCellList

        For myTry = 0 To maxTries
            If StartingCells.Count > 45 Then
                Exit For
            End If
            ' Solve(True) returns the number of solutions found. 0 means the clues contradict each
            ' other, 1 means the solution is unique, and a larger number means more clues are
            ' needed.
            i = DL_Board.Solve(True)
            Select Case i  'We use the dancing links logic because it counts solutions it finds
                Case 1   'Solution found
                    rtnBoard = SudokuBoard 'Return the puzzle, even though not entirely solved
                    Exit For
                Case 0   'Contradiction found
                    Dim myCell As SudokuCell
                    ' Only the most recently added clue is undone, so the search backs off one
                    ' clue at a time.
                    myCell = StartingCells(StartingCells.Count - 1)  'Last cell
                    RemoveCell(myCell)   'Remove last value set
                Case Else  'no contradiction found, continue adding cells
                    Dim myCellSet As SudokuCell
                    myCellSet = SetNextCell()   'Add another cell
            End Select
        Next

        Return rtnBoard
    End Function

    Friend Overrides Function GetNextValue(ByVal myCell As SudokuCell) As Integer
        Dim myValue As Integer
        ' A cell with one candidate or none is never used as a clue. The -1 tells SetNextCell to
        ' draw another cell.
        If myCell.PossibleValuesGameRules.Count <= 1 Then
            myValue = -1
        Else
            ' Rnd() is always below 1, so ix runs from 0 to Count - 1.
            Dim ix As Integer = CInt(Int(Rnd() * myCell.PossibleValuesGameRules.Count))
            Debug.Assert(myCell.PossibleValuesGameRules(ix) >= 0)
            myValue = myCell.PossibleValuesGameRules(ix)
        End If

        Return myValue
    End Function

    Private Function SetNextCell() As sudoku.SudokuCell
        Dim retval As sudoku.SudokuCell = Nothing 'Used to point to which cell to change

        ' Keeps drawing random empty cells until one accepts a value. It finishes only if some
        ' empty cell has two or more candidates.
        Do Until retval IsNot Nothing
            Dim ix As Integer = CInt(Int(Rnd() * EmptyCells.Count))
            retval = EmptyCells(ix)
            'Get next possible value
            Dim myValue As Integer = GetNextValue(retval)
            Select Case myValue
                Case Is >= 0
                    EmptyCells.RemoveAt(ix)
                    StartingCells.Add(retval)
                    ' The display cell shows value + 1, while DL_Board receives the value as
                    ' drawn. For example, a drawn 3 is shown as "4".
                    retval.CellValue = CStr(myValue + 1)
                    retval.isStartingValue = True
                    DL_Board.SetValue(retval.IROW, retval.ICOL, myValue)
                Case Else
                    retval = Nothing
            End Select
        Loop
        Return retval
    End Function

    ''' <summary>
    ''' Reverses every change SetNextCell makes to the cell, both lists and DL_Board, so the two
    ''' must be kept in step. A Nothing cell is ignored.
    ''' </summary>
    Friend Overrides Sub RemoveCell(ByVal myCell As sudoku.SudokuCell)
        If myCell Is Nothing Then
            Exit Sub
        End If
        myCell.Clear()
        myCell.isStartingValue = False
        StartingCells.Remove(myCell)
        EmptyCells.Add(myCell)
        DL_Board.ClearValue(myCell.IROW, myCell.ICOL)
    End Sub

    Private Event SudokuBoardSaved(ByVal myFileName As String)

End Class
