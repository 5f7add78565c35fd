''' <summary>
''' The step-by-step solver on a board joined to a board control, as the main window joins them.
''' </summary>
Public Class SolverTests
    Private myBoard As SudokuBoard
    Private myStepList As SudokuStepList
    Private mySolver As SudokuSolver

    Public Sub New()
        Globals = SudokuGlobals.Get()
        myBoard = New SudokuBoard
        Dim myControl As New SudokuBoardControl
        myControl.SudokuBoard = myBoard
        myStepList = New SudokuStepList
        mySolver = New SudokuSolver(myBoard, myStepList)
    End Sub

    <Fact>
    Public Sub SolvesStepByStepWithTexts()
        ModuleTest.DL_Test_SetupBoard(myBoard)
        Dim myStep As SudokuStep = mySolver.EliminateNext()
        Assert.Equal("Game Rules", myStep.Heading)
        Assert.Equal("1", myBoard.Cell(3, 5).PossibleValues.ToString)
        Assert.Equal("158", myBoard.Cell(0, 0).PossibleValues.ToString)

        myStep = mySolver.EliminateNext()
        Assert.Equal("Naked Single", myStep.Heading)
        Assert.Equal("1", myBoard.Cell(3, 5).CellValue)
        Assert.Equal(2, myStep.LastDifficulty)
        Assert.StartsWith("Cell F4 can only be set to 1.  Cell F4 can not be set to 2 because buddy cell A4 already has this value.", myStep.Text)
        Assert.Same(myBoard.Cell(3, 5), myStep.AffectedCells(0).Cell)
        Assert.Equal("1", myStep.AffectedCells(0).NewValue)
        ' The value is taken from the buddies, and each buddy that loses it is listed.
        For i As Integer = 1 To myStep.AffectedCells.Count - 1
            Assert.False(myStep.AffectedCells(i).NewPV.Contains("1"))
            Assert.True(myStep.AffectedCells(i).PreviousPV.Contains("1"))
        Next

        myStep = mySolver.EliminateAll()
        Assert.Equal("153984762" & vbCrLf, myBoard.ToString.Substring(0, 11))
        Assert.Equal(81, myBoard.NumberFilledValues)
        Assert.Equal(CInt(SolutionMethodEnum.NakedSingle_3x3), myStep.MaxDifficulty)
        Assert.Equal("Naked Single", mySolver.SolutionMethodName(myStep.MaxDifficulty))
    End Sub

    <Fact>
    Public Sub FillOneCellStopsAtTheFirstFilledCell()
        ModuleTest.DL_Test_SetupBoard(myBoard)
        Dim myFilled As Integer = myBoard.NumberFilledValues
        Dim myStep As SudokuStep = mySolver.FillOneCell()
        Assert.Equal(myFilled + 1, myBoard.NumberFilledValues)
        Assert.True(myStep.AffectedCells(0).Cell.isFilled)
        Assert.Equal(2, myStepList.Count)
    End Sub

    <Fact>
    Public Sub UnsolvedBoardGivesNothing()
        ' With every technique but the game rules switched off nothing can be filled.
        For Each myMethod As ISudokuSolutionMethod In mySolver.SolutionMethods
            If myMethod.Difficulty > 1 Then myMethod.Active = False
        Next
        Try
            ModuleTest.DL_Test_SetupBoard(myBoard)
            Assert.Null(mySolver.EliminateAll())
            Assert.Equal("Game Rules", myStepList.Current.Heading)
        Finally
            For Each myMethod As ISudokuSolutionMethod In mySolver.SolutionMethods
                myMethod.Active = True
            Next
        End Try
    End Sub
End Class
