<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The board model: game-rule candidates kept by the rows, columns and blocks, and the puzzle file.
''' </summary>
Public Class BoardTests
    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test first refreshes the shared Globals.
    ''' The assembly attribute above keeps tests from running at once over that shared state.
    ''' </summary>
    Public Sub New()
        Globals = SudokuGlobals.Get()
    End Sub

    <Fact>
    Public Sub SetAndClearGiveBackTheGameRuleCandidates()
        Dim myBoard As New SudokuBoard
        Dim myStart As String = myBoard.ToStringPVsGameRules
        ' A value at (0,0) takes its digit from the candidates of its row, as (0,5) shows, and of
        ' its block, as (2,2) shows. It does not take it from (4,4), which shares neither.
        myBoard.Cell(0, 0).CellValue = "1"
        Assert.False(myBoard.Cell(0, 5).PossibleValuesGameRules.Contains("1"))
        Assert.False(myBoard.Cell(2, 2).PossibleValuesGameRules.Contains("1"))
        Assert.True(myBoard.Cell(4, 4).PossibleValuesGameRules.Contains("1"))
        ' Changing the value gives 1 back to the row and takes 2 from the column, as (8,0) shows.
        myBoard.Cell(0, 0).CellValue = "2"
        Assert.True(myBoard.Cell(0, 5).PossibleValuesGameRules.Contains("1"))
        Assert.False(myBoard.Cell(8, 0).PossibleValuesGameRules.Contains("2"))
        myBoard.Cell(0, 0).Clear()
        Assert.Equal(myStart, myBoard.ToStringPVsGameRules)

        ModuleTest.DL_Test_SetupBoard(myBoard)
        ' ClearAll must drop the setup's starting values as well as their effect on the
        ' candidates.
        myBoard.ClearAll()
        Assert.Equal(myStart, myBoard.ToStringPVsGameRules)
        Assert.Equal(0, myBoard.NumberStartingValues)
    End Sub

    <Fact>
    Public Sub FileRoundTripKeepsValuesCandidatesAndMode()
        Dim myFile As String = IO.Path.GetTempFileName()
        Dim myBoard As New SudokuBoard
        ModuleTest.DL_Test_SetupBoard(myBoard)
        myBoard.Cell(0, 0).CellValue = "1"
        myBoard.Cell(0, 1).PossibleValues = New PV("58")
        myBoard.WriteFile(myFile)

        Dim myRead As New SudokuBoard
        ' The written board holds starting values, so reading it back returns play mode. The
        ' cleared board with one value set, written below, reads back in edit mode.
        Assert.Equal(SudokuEditModeEnum.PlayMode, myRead.ReadFile(myFile))
        Assert.Equal(myBoard.ToString, myRead.ToString)
        Assert.Equal("58", myRead.Cell(0, 1).PossibleValues.ToString)
        Assert.True(myRead.Cell(0, 2).isStartingValue)
        Assert.False(myRead.Cell(0, 0).isStartingValue)
        Assert.Equal(myBoard.ToStringPVsGameRules, myRead.ToStringPVsGameRules)

        myBoard.ClearAll()
        myBoard.Cell(4, 4).CellValue = "7"
        myBoard.WriteFile(myFile)
        Assert.Equal(SudokuEditModeEnum.EditMode, New SudokuBoard().ReadFile(myFile))
        IO.File.Delete(myFile)
    End Sub

    ''' <summary>
    ''' The text helpers go on after what they put in, even where it holds what they look for.
    ''' </summary>
    <Fact>
    Public Sub ReplaceAndRemoveEndWhenTheNewTextHoldsTheOld()
        Assert.Equal("a  b", ModuleUtil.Replace("a b", " ", "  "))
        ' The comma gives way to a space and the existing space stays, so the expected text has
        ' single spaces.
        Assert.Equal("a b c", ModuleUtil.Remove("a,b c", ", "))
    End Sub
End Class
