''' <summary>
''' The jobs of the main window, each through its own commands as a user gives them.
''' </summary>
Public Class FormMainTests
    Implements IDisposable
    ''' <summary>
    ''' xUnit builds a new instance of this class for each test, so every test gets its own freshly
    ''' shown window, which Dispose releases afterwards.
    ''' </summary>
    Private myForm As FormMain
    Private myBoard As SudokuBoard
    Private myControl As SudokuBoardControl

    Public Sub New()
        myForm = New FormMain
        ' ShowForm shows the window and handles its pending messages before the control and board
        ' are read, so the tests act on the control and board that the running window holds.
        ShowForm(myForm)
        myControl = myForm.SudokuBoardControl1
        myBoard = myControl.SudokuBoard
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        myForm.Dispose()
    End Sub

    ''' <summary>
    ''' Raises the cell's mouse-down and then its key-down, the same events as a click followed by a
    ''' key press on that cell.
    ''' </summary>
    Private Sub Type(ByVal iRow As Integer, ByVal iCol As Integer, ByVal myKey As Keys)
        Click(myControl(iRow, iCol))
        Press(myControl(iRow, iCol), myKey)
    End Sub

    <Fact>
    Public Sub StartJoinsTheBoardSolverAndLicenceCheck()
        Assert.Equal(Globals.ApplicationName & " - Unregistered", myForm.Text)
        Assert.Same(myControl, myBoard.SudokuBoardControl)
        Assert.Equal(SudokuBoardControl.SudokuEditModeEnum.EditMode, myControl.Mode)
        ' Pinning the count makes this test fail when an options item is added or removed.
        ' OptionsSwitchTechniquesOnAndOff also picks item 2 by its index.
        Assert.Equal(19, myForm.MenuOptions.DropDownItems.Count)
    End Sub

    <Fact>
    Public Sub TypedPuzzleIsPlayedSavedAndOpenedAgain()
        Dim myPuzzle As New SudokuBoard
        ModuleTest.DL_Test_SetupBoard(myPuzzle)
        ' Index 0 is cell (0,0), and it is not copied, so that cell keeps the new board's state
        ' for the typing below.
        For i As Integer = 1 To 80
            myBoard.Cells(i).CellValue = myPuzzle.Cells(i).CellValue
        Next
        Type(0, 0, Keys.D1)
        Assert.Equal("1", myBoard.Cell(0, 0).CellValue)
        ' In edit mode a typed digit sets the value and Delete clears it again.
        Press(myControl(0, 0), Keys.Delete)
        Assert.Equal("", myBoard.Cell(0, 0).CellValue)

        myForm.MenuPlay.PerformClick()
        Assert.True(myForm.MenuPlay.Checked)
        Assert.True(myBoard.Cell(0, 2).isStartingValue)
        ' A given stays when Delete is pressed on it in Play.
        Type(0, 2, Keys.Delete)
        Assert.Equal("3", myBoard.Cell(0, 2).CellValue)
        ' Entering Play gives each cell its solution, so the 1 typed next is the solved value and
        ' not a wrong entry.
        Assert.Equal("1", myBoard.Cell(0, 0).CellValueSolved)
        Type(0, 0, Keys.D1)
        ' GetTempFileName creates a file under a new name, and SavePuzzle writes the puzzle into
        ' it.
        Dim myFile As String = IO.Path.GetTempFileName()
        myForm.SavePuzzle(myFile)

        ' New empties the board, so everything checked after opening must have come from the file.
        myForm.MenuNew.PerformClick()
        Assert.Equal(0, myBoard.NumberFilledValues)
        ' The file keeps the mode, the player's 1 as a non-given, the given at (0,2) and the
        ' solution, and the next four checks read each of these back.
        myForm.OpenPuzzle(myFile)
        Assert.Equal(SudokuBoardControl.SudokuEditModeEnum.PlayMode, myControl.Mode)
        Assert.Equal("1", myBoard.Cell(0, 0).CellValue)
        Assert.False(myBoard.Cell(0, 0).isStartingValue)
        Assert.True(myBoard.Cell(0, 2).isStartingValue)
        Assert.Equal("1", myBoard.Cell(0, 0).CellValueSolved)
    End Sub

    <Fact>
    Public Sub SolveCommandsStepUndoAndRedo()
        myForm.OpenPuzzle(PuzzleFile())
        myForm.MenuNextStep.PerformClick()
        ' The first step only prunes candidates and the second fills a cell. In "F4" the letter is
        ' the column and the number is the row counted from 1, so F, the sixth letter, is column
        ' index 5 and 4 is row index 3.
        Assert.StartsWith("Game Rules", myForm.TextBoxStep.Text)
        myForm.MenuNextStep.PerformClick()
        Assert.StartsWith("Naked Single" & vbCrLf & vbCrLf & "Cell F4 can only be set to 1.", myForm.TextBoxStep.Text)
        Assert.Equal("1", myBoard.Cell(3, 5).CellValue)
        Assert.True(myControl(3, 5).isNewValue)

        ' Undo takes back the fill, and the step text returns to the game rules step before it;
        ' Redo then sets the 1 again.
        myForm.MenuUndo.PerformClick()
        Assert.Equal("", myBoard.Cell(3, 5).CellValue)
        Assert.StartsWith("Game Rules", myForm.TextBoxStep.Text)
        myForm.MenuRedo.PerformClick()
        Assert.Equal("1", myBoard.Cell(3, 5).CellValue)

        Dim myFilled As Integer = myBoard.NumberFilledValues
        ' Fill one cell must add exactly one filled value.
        myForm.MenuFillOneCell.PerformClick()
        Assert.Equal(myFilled + 1, myBoard.NumberFilledValues)
        ' Solving everything fills all 81 cells, and this puzzle needs no technique harder than
        ' Naked Single.
        myForm.MenuSolveAll.PerformClick()
        Assert.Equal(81, myBoard.NumberFilledValues)
        Assert.StartsWith("Solved.  The hardest technique used: Naked Single", myForm.TextBoxStep.Text)
    End Sub

    <Fact>
    Public Sub WrongDigitInPlayIsPutRightByTheNextStep()
        myForm.OpenPuzzle(PuzzleFile())
        ' As the previous test shows, the solution at (0,0) is 1, so 8 is a wrong entry.
        Type(0, 0, Keys.D8)
        ' The next step reports the wrong entry with a "Confirm" text and sets the solved value in
        ' its place.
        myForm.MenuNextStep.PerformClick()
        Assert.StartsWith("Confirm", myForm.TextBoxStep.Text)
        Assert.Equal("1", myBoard.Cell(0, 0).CellValue)
        ' There are two undos: the first takes back the step's correction and the second takes
        ' back the typed 8, so a typed value is an undo entry of its own.
        myForm.MenuUndo.PerformClick()
        Assert.Equal("8", myBoard.Cell(0, 0).CellValue)
        myForm.MenuUndo.PerformClick()
        Assert.Equal("", myBoard.Cell(0, 0).CellValue)
    End Sub

    <Fact>
    Public Sub PencilMarkCommandsShowOnTheBoard()
        myForm.OpenPuzzle(PuzzleFile())
        myForm.MenuShowPencilMarks.PerformClick()
        Assert.True(myControl(0, 0).PencilMarkVisible)
        myForm.MenuNumeric.PerformClick()
        Assert.Equal(PencilMarkModeEnum.Numeric, myControl(0, 0).PencilMarkMode)
        ' Set all gives every digit. Set only valid cuts them to 158, the same candidates the
        ' solver's game rules step finds for (0,0), and the board's PossibleValues follow what the
        ' control shows.
        myForm.MenuSetAll.PerformClick()
        Assert.Equal("123456789", myControl(0, 0).PV.ToString)
        myForm.MenuSetOnlyValid.PerformClick()
        Assert.Equal("158", myControl(0, 0).PV.ToString)
        Assert.Equal("158", myBoard.Cell(0, 0).PossibleValues.ToString)
        myForm.MenuDeleteAll.PerformClick()
        Assert.Equal("", myBoard.Cell(0, 0).PossibleValues.ToString)
        ' Turns the marks off again and goes back from numeric to graphic marks.
        myForm.MenuShowPencilMarks.PerformClick()
        myForm.MenuGraphic.PerformClick()
    End Sub

    <Fact>
    Public Sub CellMenuActsOnTheSelection()
        myForm.OpenPuzzle(PuzzleFile())
        myForm.MenuShowPencilMarks.PerformClick()
        Dim myCell As SudokuCellControl = myControl(0, 0)
        ' Mark 6 lies in block row 6 \ 3 = 2 and block column 6 Mod 3 = 0, and the point is 2
        ' pixels right of and below that block's location. A left click and then a right click at
        ' that point follow, and the right one opens the cell menu.
        Click(myCell, MarkLocation(myCell, 6))
        Click(myCell, MarkLocation(myCell, 6), MouseButtons.Right)
        Assert.True(myForm.ContextMenuCell.Visible)
        myForm.ContextMenuCell.Close()

        ' The mark at index 6 stands for the value 7, and that is the value added.
        myForm.MenuAddPencilMarks.PerformClick()
        Assert.Equal("7", myBoard.Cell(0, 0).PossibleValues.ToString)
        myForm.MenuPencilMarksBlue.PerformClick()
        Assert.Equal(Globals.ColorBlue, myCell(6))
        ' The red cell color and Clear colors both act on the selected cell, which ends up with
        ' its standard color.
        myForm.MenuCellsRed.PerformClick()
        Assert.Equal(Globals.ColorRed, myCell.CellColor)
        myForm.MenuClearColors.PerformClick()
        Assert.Equal(myCell.StandardCellColor, myCell.CellColor)
        myForm.MenuRemovePencilMarks.PerformClick()
        Assert.Equal("", myBoard.Cell(0, 0).PossibleValues.ToString)

        Type(0, 0, Keys.D1)
        ' Clearing values can be undone, and the undo brings back the typed 1.
        myForm.MenuClearValues.PerformClick()
        Assert.Equal("", myBoard.Cell(0, 0).CellValue)
        myForm.MenuUndo.PerformClick()
        Assert.Equal("1", myBoard.Cell(0, 0).CellValue)
        myForm.MenuShowPencilMarks.PerformClick()
    End Sub

    <Fact>
    Public Sub OptionsSwitchTechniquesOnAndOff()
        ' Item 2 of the options menu is the Naked Single switch. Its setting is read from Globals
        ' rather than from the window, so the second click puts it back for the tests that follow.
        Dim myItem As ToolStripMenuItem = myForm.MenuOptions.DropDownItems(2)
        Assert.Equal("Naked Single", myItem.Text)
        myItem.PerformClick()
        Assert.False(Globals.Active_MethodNakedSingle)
        myItem.PerformClick()
        Assert.True(Globals.Active_MethodNakedSingle)
    End Sub
End Class
