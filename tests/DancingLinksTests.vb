''' <summary>
''' DL_Board, the exact-cover matrix behind the uniqueness check and the generators.
''' </summary>
Public Class DancingLinksTests
    ''' <summary>
    ''' The 81 digits of the setup puzzle's one solution, row by row, as the indexes i \ 9 and i Mod
    ''' 9 below read them.
    ''' </summary>
    Private Const SOLUTION As String = "153984762842736159697512834238671495974325618516849327765493281381257946429168573"

    Public Sub New()
        Globals = SudokuGlobals.Get()
    End Sub

    <Fact>
    Public Sub SetClearAndSolveKeepTheMatrixInStep()
        Dim myBoard As New SudokuBoard
        ModuleTest.DL_Test_SetupBoard(myBoard)
        Dim myMatrix As New DL_Board(myBoard)
        Dim myStart As String = myMatrix.ToStringPVs
        ' A matrix built from a board starts with exactly the candidates the game rules give that
        ' board.
        Assert.Equal(myBoard.ToStringPVsGameRules, myStart)
        Assert.Equal(324, myMatrix.h.Left.j)

        ' Digits are zero based here, so 0 places a 1, as Val(SOLUTION(i)) - 1 below shows.
        myMatrix.SetValue(0, 0, 0)
        Assert.True(ModuleTest.DL_CheckStructure(myMatrix))
        Assert.True(myMatrix(0, 1, 0).isFree)
        Assert.True(myMatrix(0, 0, 4).isFree)
        Assert.False(myMatrix(0, 0, 0).isFree)
        myMatrix.ClearValue(0, 0)
        ' Clearing a value must restore every removed link, so the text matches the start exactly.
        Assert.Equal(myStart, myMatrix.ToStringPVs)

        ' Removing the given at (0,2) still leaves one solution. Solve(True) writes that solution
        ' into the board and uncovers all it covered, so the candidates come back unchanged.
        myMatrix.ClearValue(0, 2)
        Dim myBefore As String = myMatrix.ToStringPVs
        Assert.Equal(1, myMatrix.Solve(True))
        Assert.Equal(SOLUTION, myBoard.ToStringSolved.Replace(vbCrLf, ""))
        Assert.Equal(myBefore, myMatrix.ToStringPVs)
        Assert.True(ModuleTest.DL_CheckStructure(myMatrix))
    End Sub

    <Fact>
    Public Sub FollowsTheBoardValueByValueInAnyOrder()
        Dim myBoard As New SudokuBoard
        Dim myMatrix As New DL_Board(myBoard)
        For i As Integer = 0 To 80
            ' Board and matrix get the same value at each step, and their candidates must agree
            ' after every step, not only at the end.
            myBoard.Cell(i \ 9, i Mod 9).CellValue = SOLUTION(i)
            myMatrix.SetValue(i \ 9, i Mod 9, Val(SOLUTION(i)) - 1)
            Assert.Equal(myBoard.ToStringPVsGameRules, myMatrix.ToStringPVs)
        Next
        ' Cleared in the order they were placed, not the reverse.
        For i As Integer = 0 To 80
            myBoard.Cell(i \ 9, i Mod 9).Clear()
            myMatrix.ClearValue(i \ 9, i Mod 9)
            Assert.Equal(myBoard.ToStringPVsGameRules, myMatrix.ToStringPVs)
            ' The full structure check runs only on every twentieth step.
            If i Mod 20 = 0 Then Assert.True(ModuleTest.DL_CheckStructure(myMatrix))
        Next
    End Sub

    <Fact>
    Public Sub CountsNoneOneOrMoreSolutions()
        Dim myBoard As New SudokuBoard
        Dim myMatrix As New DL_Board(myBoard)
        ' An empty board has many solutions, and the test expects Solve to report 2 as its answer
        ' for more than one.
        Assert.Equal(2, myMatrix.Solve(True))
        ModuleTest.DL_Test_SetupBoard(myBoard)
        myMatrix = New DL_Board(myBoard)
        Assert.Equal(1, myMatrix.Solve(True))
        ' Shuffled columns keep the header ring linked both ways and change no count.
        myMatrix.ShuffleColumns()
        Assert.True(ModuleTest.DL_CheckStructure(myMatrix))
        Assert.Equal(1, myMatrix.Solve(True))
        ' Digit index 8 puts a 9 where the solution holds a 1, so no solution remains.
        myMatrix.SetValue(0, 0, 8)
        Assert.Equal(0, myMatrix.Solve(True))
        myMatrix.ClearAll()
        ' ClearAll must leave the same candidates as a matrix built from an empty board.
        Assert.Equal(New DL_Board(New SudokuBoard).ToStringPVs, myMatrix.ToStringPVs)
        Assert.True(ModuleTest.DL_CheckStructure(myMatrix))
    End Sub

    <Fact>
    Public Sub GeneratorSavesAPuzzleWithOneSolution()
        Dim myGenerator As New SudokuGenerator2(Globals.PuzzleSubFolder, 1000)
        Dim myFile As String = ""
        ' An empty name means the pass saved nothing, so the loop runs until a puzzle is kept.
        Do While myFile = ""
            myFile = myGenerator.GenerateAndSave()
        Loop
        Dim myBoard As New SudokuBoard
        Assert.Equal(SudokuEditModeEnum.PlayMode, myBoard.ReadFile(myFile))
        ' Every filled cell is a starting value, so the saved puzzle holds no solved cells.
        Assert.Equal(myBoard.NumberStartingValues, myBoard.NumberFilledValues)
        Assert.Equal(1, New DL_Board(myBoard).Solve(True))
        ' The file must lie in the directory of the difficulty the generator reports for it.
        Assert.StartsWith(myGenerator.SudokuSolver.GetDifficultyDirectory(myGenerator.DifficultySaved), myFile)
    End Sub
End Class
