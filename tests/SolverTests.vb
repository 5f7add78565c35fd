''' <summary>
''' The step-by-step solver on a board joined to a board control, as the main window joins them.
''' </summary>
Public Class SolverTests
    Private myBoard As SudokuBoard
    ''' <summary>
    ''' The solver appends its steps to this list, so a test can read Count and Current from it.
    ''' </summary>
    Private myStepList As SudokuStepList
    Private mySolver As SudokuSolver

    ''' <summary>
    ''' Globals is set and the working folder is moved to src first, so the self test's puzzle and
    ''' the Test folder files can be found.
    ''' </summary>
    Public Sub New()
        Globals = SudokuGlobals.Get()
        EnterSourceFolder()
        myBoard = New SudokuBoard
        Dim myControl As New SudokuBoardControl
        ' Only the board is kept; the control is dropped once it is joined to the board.
        myControl.SudokuBoard = myBoard
        myStepList = New SudokuStepList
        ' The solver and this test share myStepList, so the steps the solver records are visible
        ' to the assertions.
        mySolver = New SudokuSolver(myBoard, myStepList)
    End Sub

    <Fact>
    Public Sub SolvesStepByStepWithTexts()
        ModuleTest.DL_Test_SetupBoard(myBoard)
        ' The first step only applies the game rules: it leaves 1 as the sole candidate of F4,
        ' which is cell (3,5), and 1, 5 and 8 at (0,0).
        Dim myStep As SudokuStep = mySolver.EliminateNext()
        Assert.Equal("Game Rules", myStep.Heading)
        Assert.Equal("1", myBoard.Cell(3, 5).PossibleValues.ToString)
        Assert.Equal("158", myBoard.Cell(0, 0).PossibleValues.ToString)

        ' The second step fills F4 from its single candidate. A4 is row index 3, column index 0,
        ' in the same row as F4, so the 2 it holds rules 2 out for F4.
        myStep = mySolver.EliminateNext()
        Assert.Equal("Naked Single", myStep.Heading)
        Assert.Equal("1", myBoard.Cell(3, 5).CellValue)
        Assert.Equal(2, myStep.LastDifficulty)
        Assert.StartsWith("Cell F4 can only be set to 1.  Cell F4 can not be set to 2 because buddy cell A4 already has this value.", myStep.Text)
        ' Affected cell 0 is the filled cell with its new value, and the entries after it are its
        ' buddies.
        Assert.Same(myBoard.Cell(3, 5), myStep.AffectedCells(0).Cell)
        Assert.Equal("1", myStep.AffectedCells(0).NewValue)
        ' The value is taken from the buddies, and each buddy that loses it is listed.
        For i As Integer = 1 To myStep.AffectedCells.Count - 1
            Assert.False(myStep.AffectedCells(i).NewPV.Contains("1"))
            Assert.True(myStep.AffectedCells(i).PreviousPV.Contains("1"))
        Next

        ' EliminateAll runs on to the end. The board text starts with the first row, nine digits
        ' followed by vbCrLf, so Substring(0, 11) takes 9 + 2 characters. MaxDifficulty is the
        ' hardest technique used, and SolutionMethodName turns it into its name.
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
        ' Exactly one cell is filled, and the list then holds two steps: the game rules step and
        ' the step that filled the cell.
        Dim myStep As SudokuStep = mySolver.FillOneCell()
        Assert.Equal(myFilled + 1, myBoard.NumberFilledValues)
        Assert.True(myStep.AffectedCells(0).Cell.isFilled)
        Assert.Equal(2, myStepList.Count)
    End Sub

    <Fact>
    Public Sub UnsolvedBoardGivesNothing()
        ' With every technique but the game rules switched off nothing can be filled.
        For Each myMethod As ISudokuSolutionMethod In mySolver.SolutionMethods
            ' Only methods of difficulty 1 or less stay on.
            If myMethod.Difficulty > 1 Then myMethod.Active = False
        Next
        ' The Finally block turns every method back on even when an assertion fails.
        Try
            ModuleTest.DL_Test_SetupBoard(myBoard)
            ' With nothing fillable, EliminateAll returns Nothing, yet the game rules step it made
            ' is still the current entry in the list.
            Assert.Null(mySolver.EliminateAll())
            Assert.Equal("Game Rules", myStepList.Current.Heading)
        Finally
            For Each myMethod As ISudokuSolutionMethod In mySolver.SolutionMethods
                myMethod.Active = True
            Next
        End Try
    End Sub

    <Fact>
    Public Sub HiddenSingleExplainsTheOtherCellsOfTheUnit()
        myBoard.ReadFile(ModuleTest.TestFolder() & "\hidden_single.xml")
        Dim myStep As SudokuStep
        ' Steps are taken until the first Hidden Single step comes up.
        Do
            myStep = mySolver.EliminateNext()
        Loop Until myStep.Heading = "Hidden Single"
        ' Group 2 captures the value, and \2 makes the explanation name that same value, as in "In
        ' Row 4 the value 7 can only go in cell C4.  Cell A4 can not be set to 7".
        Assert.Matches("^In (Row|Column|Block) . the value (.) can only go in cell ..\.  Cell .. can not be set to \2", myStep.Text)
        Assert.True(myStep.AffectedCells(0).Cell.isFilled)
    End Sub

    ''' <summary>
    ''' ModuleTest's Method_Test and Solve_Test checks: on each file the technique finds its step
    ''' on the candidates as read, and a full solve needs it at its hardest.
    ''' </summary>
    <Theory>
    <InlineData("naked_single.xml", GetType(MethodNakedSingle), SolutionMethodEnum.NakedSingle_3x3)>
    <InlineData("hidden_single.xml", GetType(MethodHiddenSingle), SolutionMethodEnum.HiddenSingle_3x3)>
    <InlineData("naked_pair.xml", GetType(MethodNakedPair), SolutionMethodEnum.NakedPair_3x3)>
    <InlineData("hidden_pair.xml", GetType(MethodHiddenPair), SolutionMethodEnum.HiddenPair_3x3)>
    <InlineData("intersection.xml", GetType(MethodIntersection), SolutionMethodEnum.Intersection)>
    <InlineData("xwing.xml", GetType(MethodXWing), SolutionMethodEnum.XWing)>
    <InlineData("xywing.xml", GetType(MethodXYWing), SolutionMethodEnum.XYWing)>
    <InlineData("naked_chain.xml", GetType(MethodNakedChain), SolutionMethodEnum.NakedChain)>
    <InlineData("xyzwing.xml", GetType(MethodXYZWing), SolutionMethodEnum.XYZWing)>
    <InlineData("rectangle1.xml", GetType(MethodRectangle1), SolutionMethodEnum.UniqueRectangle1)>
    <InlineData("rectangle2.xml", GetType(MethodRectangle2), SolutionMethodEnum.UniqueRectangle2)>
    <InlineData("hidden_chain.xml", GetType(MethodHiddenChain), SolutionMethodEnum.HiddenChain)>
    <InlineData("swordfish.xml", GetType(MethodSwordfish), SolutionMethodEnum.SwordFish)>
    <InlineData("jellyfish.xml", GetType(MethodJellyfish), SolutionMethodEnum.JellyFish)>
    <InlineData("coloring.xml", GetType(MethodColoring), SolutionMethodEnum.Coloring)>
    <InlineData("forcing_chain.xml", GetType(MethodForcingChains), SolutionMethodEnum.ForcingChain)>
    Public Sub EachTechniqueFindsItsStep(ByVal myFile As String, ByVal myType As Type, ByVal myDifficulty As SolutionMethodEnum)
        Dim myPath As String = ModuleTest.TestFolder() & "\" & myFile
        Dim myRead As New SudokuBoard
        myRead.ReadFile(myPath)
        ' CreateInstance calls the technique's constructor that takes a board, so one test body
        ' serves every technique type.
        Dim myMethod As ISudokuSolutionMethod = Activator.CreateInstance(myType, myRead)
        myMethod.hasBeenExecuted = False
        Assert.NotNull(myMethod.EliminateNext())

        ' The file is read again, so the full solve starts from the file and not from what the
        ' single step changed.
        myRead = New SudokuBoard
        myRead.ReadFile(myPath)
        ' No step list is passed here, and only the returned step's MaxDifficulty is checked.
        Dim myStep As SudokuStep = New SudokuSolver(myRead, Nothing).EliminateAll()
        Assert.NotNull(myStep)
        ' The full solve must need this technique as its hardest, so an easier technique must not
        ' finish the puzzle first.
        Assert.Equal(CInt(myDifficulty), myStep.MaxDifficulty)
    End Sub

    ''' <summary>
    ''' A unique rectangle whose crossing lines hold both values of the pair only at its own cells,
    ''' and a value of a block confined to one row, which then leaves the rest of that row. Neither
    ''' step removes a solution value.
    ''' </summary>
    <Theory>
    <InlineData("rectangle2_both_values.xml", GetType(MethodRectangle2))>
    <InlineData("intersection_pointing.xml", GetType(MethodIntersection))>
    Public Sub StepKeepsTheSolutionValues(ByVal myFile As String, ByVal myType As Type)
        myBoard.ReadFile(ModuleTest.TestFolder() & "\" & myFile)
        ' The check below compares against each cell's CellValueSolved, read after this solve has
        ' returned 1.
        Assert.Equal(1, New DL_Board(myBoard).Solve(True))
        Dim myMethod As ISudokuSolutionMethod = Activator.CreateInstance(myType, myBoard)
        myMethod.hasBeenExecuted = False
        Dim myStep As SudokuStep = myMethod.EliminateNext()
        Assert.NotNull(myStep)
        ' Every affected cell must keep its solved value among its new candidates.
        For Each myCell As SudokuAffectedCell In myStep.AffectedCells
            Assert.True(myCell.NewPV.Contains(myCell.Cell.CellValueSolved))
        Next
    End Sub

    <Fact>
    Public Sub XYWingNamesTheCellThatLosesTheValue()
        myBoard.ReadFile(ModuleTest.TestFolder() & "\xywing.xml")
        Dim myMethod As ISudokuSolutionMethod = New MethodXYWing(myBoard)
        myMethod.hasBeenExecuted = False
        Dim myStep As SudokuStep = myMethod.EliminateNext()
        ' The last affected cell is the one that the text must name as a buddy to both.
        Dim myCell As SudokuCell = myStep.AffectedCells(myStep.AffectedCells.Count - 1).Cell
        Assert.Contains("Cell " & myCell.ToString & " is a buddy to both", myStep.Text)
    End Sub

    <Fact>
    Public Sub IterationSolvesThenRevealsOneCellAtATime()
        myBoard.ReadFile(ModuleTest.TestFolder() & "\naked_single.xml")
        Dim myIteration As New MethodIteration(myBoard)
        ' SolveByIteration reports success, yet the filled count stays at the number of givens.
        Assert.True(myIteration.SolveByIteration())
        Assert.Equal(myBoard.NumberStartingValues, myBoard.NumberFilledValues)
        ' Each EliminateNext then reveals one more cell, set to its solved value.
        Dim myStep As SudokuStep = myIteration.EliminateNext()
        Assert.Equal(myBoard.NumberStartingValues + 1, myBoard.NumberFilledValues)
        Assert.Equal(myStep.AffectedCells(0).Cell.CellValueSolved, myStep.AffectedCells(0).Cell.CellValue)
    End Sub

    ''' <summary>
    ''' Both trees of a forcing chain are searched for a cell that they share, from the root down.
    ''' </summary>
    <Fact>
    Public Sub ForcingChainFindsTheBranchBothTreesShare()
        Dim myRoot As New SudokuForcingChain With {.Cell = myBoard.Cell(0, 0)}
        ' myRoot's tree runs from (0,0) to (0,1) to (0,2), and myOther's runs from (1,0) to (0,2).
        Dim myShared As SudokuForcingChain = myRoot.AddChildBranch(myBoard.Cell(0, 1), 1).AddChildBranch(myBoard.Cell(0, 2), 2)
        Dim myOther As New SudokuForcingChain With {.Cell = myBoard.Cell(1, 0)}
        myOther.AddChildBranch(myBoard.Cell(0, 2), 3)
        ' The match is by cell: the two (0,2) branches carry 2 and 3, yet the one found is the
        ' branch in myRoot's tree. A tree that shares no cell gives Nothing.
        Assert.Same(myShared, myRoot.FindCommonChain(myOther))
        Assert.Null(myRoot.FindCommonChain(New SudokuForcingChain With {.Cell = myBoard.Cell(8, 8)}))
    End Sub

    ''' <summary>
    ''' A unique rectangle is made of the cells at the two places both crossing lines share; here a
    ''' third cell of a crossing line also holds the value.
    ''' </summary>
    <Fact>
    Public Sub RectangleRemovesOnlyFromItsOwnCells()
        ' One digit per cell index, with 0 for an empty cell.
        Dim myPuzzle As String = "001000680408002000000000902007006209000700000209400100000800007000600408065007000"
        For i As Integer = 0 To 80
            ' Each nonzero Char is set as that cell's value, and cells marked 0 are left
            ' untouched.
            If myPuzzle(i) <> "0" Then myBoard.Cells(i).CellValue = myPuzzle(i)
        Next
        ' Solve(True) returns 1 here, and ToStringSolved below then gives the solution to compare
        ' against.
        Assert.Equal(1, New DL_Board(myBoard).Solve(True))
        Assert.NotNull(mySolver.EliminateAll())
        ' After the full solve the board must equal the solution, so no step removed a solution
        ' value.
        Assert.Equal(myBoard.ToStringSolved, myBoard.ToString)
    End Sub
End Class
