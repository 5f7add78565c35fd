''' <summary>
''' The main window's collection, print, booklet, registration and debug log commands.
''' </summary>
Public Class CommandTests
    Implements IDisposable
    ''' <summary>
    ''' Each test gets a fresh main window, since xUnit builds one instance per test and calls
    ''' Dispose after it.
    ''' </summary>
    Private myForm As FormMain

    Public Sub New()
        myForm = New FormMain
        ShowForm(myForm)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        myForm.Dispose()
    End Sub

    ''' <summary>
    ''' Generates as the window does, until the Naked Single folder holds n puzzles.
    ''' </summary>
    Private Function NakedSingleFolder(ByVal n As Integer) As String
        ' The generator is built with the same subfolder and keep count the window uses, so its
        ' files land where New Puzzle looks.
        Dim myGenerator As New SudokuGenerator1(Globals.PuzzleSubFolder, Globals.FilesKeep)
        Dim myFolder As String = myGenerator.SudokuSolver.GetDifficultyDirectory(SolutionMethodEnum.NakedSingle_3x3)
        ' Each GenerateAndSave may file its puzzle under another difficulty, so the loop counts
        ' only this folder. If the folder already holds n files, nothing is generated.
        Do While ModuleUtil.CountFiles(myFolder) < n
            myGenerator.GenerateAndSave()
        Loop
        Return myFolder
    End Function

    <Fact>
    Public Sub GeneratedPuzzleIsLoadedByNewPuzzleAtItsLevel()
        Dim myFolder As String = NakedSingleFolder(1)
        ' The test expects Easy to make New Puzzle draw from the Naked Single folder, so the
        ' loaded board must match the first file there.
        Globals.SkillLevel = SkillLevelEnum.Easy
        myForm.MenuNewPuzzle.PerformClick()
        Dim myBoard As SudokuBoard = myForm.SudokuBoardControl1.SudokuBoard
        Assert.Equal(SudokuBoardControl.SudokuEditModeEnum.PlayMode, myForm.SudokuBoardControl1.Mode)
        Dim myFile As New SudokuBoard
        myFile.ReadFile(My.Computer.FileSystem.GetFiles(myFolder)(0))
        Assert.Equal(myFile.ToString, myBoard.ToString)
        ' All 81 cells carry a solved value, so the loaded puzzle comes with its full solution.
        Assert.Equal(81, myBoard.NumberSolvedValues)
    End Sub

    <Fact>
    Public Sub PrintLeavesThePageAndItsStylesheet()
        Dim myFile As String = PuzzleFile()
        myForm.OpenPuzzle(myFile)
        myForm.MenuPrint.PerformClick()
        ' The page is named after the current file.
        Dim myFolder As String = Globals.DataFolder & "\" & Globals.PrintSubFolder
        Dim myPage As String = IO.File.ReadAllText(myFolder & "\" & IO.Path.GetFileNameWithoutExtension(myFile) & ".htm")
        Assert.Contains("stylesheet.css", myPage)
        Assert.True(IO.File.Exists(myFolder & "\stylesheet.css"))
        ' Only paragraphs of class starting_value that hold one digit from 1 to 9 are counted, one
        ' for each starting value printed.
        Assert.Equal(34, System.Text.RegularExpressions.Regex.Matches(myPage, "<p class=""starting_value"">[1-9]</p>").Count)
    End Sub

    <Fact>
    Public Sub BookletHoldsTheAskedPuzzlesAndAnswers()
        NakedSingleFolder(2)
        Dim myBooklet As New SudokuBooklet With {.Title = "Test Booklet", .ShowDifficulty = True}
        Dim myMethods As List(Of ISudokuSolutionMethod) = New SudokuSolver(New SudokuBoard).SolutionMethods
        ' GetRange(2, 1) passes only the third solution method, and Write is asked for two
        ' puzzles. The page then names puzzle 2 and its answer, has no puzzle 3, and shows the
        ' difficulty line that ShowDifficulty turns on.
        Assert.True(myBooklet.Write(myMethods.GetRange(2, 1), 2))
        Dim myPage As String = IO.File.ReadAllText(myBooklet.FileName)
        Assert.Contains("Puzzle 2,", myPage)
        Assert.DoesNotContain("Puzzle 3,", myPage)
        Assert.Contains("Answer for puzzle 2", myPage)
        Assert.Contains("Max Difficulty = Naked Single;", myPage)
    End Sub

    <Fact>
    Public Sub MadeUpActivationKeyIsRefused()
        Assert.False(ModuleUtil.isActivationKeyValid("ABCD-1234-EFGH-5678"))
        Assert.False(Globals.isLicenseValid)
        Assert.False(ModuleUtil.isLicenseValid("ABCD-1234-EFGH-5678"))
        ' With no valid license, the window title carries the Unregistered suffix.
        Assert.Equal(Globals.ApplicationName & " - Unregistered", myForm.Text)
    End Sub

    <Fact>
    Public Sub DebugLogHoldsTheStepsAtInfoAndNoneAtNone()
        Dim myLog As String = Globals.DataFolder & "\Debug\Debug.txt"
        myForm.OpenPuzzle(PuzzleFile())
        ' The level is chosen the way a user would choose it, by clicking the drop-down item whose
        ' text is INFO.
        For Each myItem As ToolStripMenuItem In myForm.MenuDebugLevel.DropDownItems
            If myItem.Text = "INFO" Then myItem.PerformClick()
        Next
        myForm.MenuNextStep.PerformClick()
        Assert.Contains("INFO", IO.File.ReadAllText(myLog))
        Assert.Contains("Game Rules: The rules of Sudoku", IO.File.ReadAllText(myLog))

        ' The first item of the level menu is taken as the none level. The log is read before the
        ' next step and must be unchanged after it.
        CType(myForm.MenuDebugLevel.DropDownItems(0), ToolStripMenuItem).PerformClick()
        Dim myText As String = IO.File.ReadAllText(myLog)
        myForm.MenuNextStep.PerformClick()
        Assert.Equal(myText, IO.File.ReadAllText(myLog))
    End Sub

    ''' <summary>
    ''' The self test's timings: a stopped timer keeps its time, and started again it leaves out
    ''' the pause.
    ''' </summary>
    <Fact>
    Public Sub StoppedTimerKeepsItsTimeAndLeavesOutThePause()
        Dim myTimer As New SudokuTimer
        Threading.Thread.Sleep(100)
        ' Stopping after about 100 ms freezes the reading, so the 300 ms pause that follows must
        ' not change it.
        myTimer.StopTimer()
        Dim myStopped As String = myTimer.GetTimerString("Solve")
        Threading.Thread.Sleep(300)
        Assert.Equal(myStopped, myTimer.GetTimerString("Solve"))
        myTimer.StartTimer()
        ' The number after the equals sign is the elapsed seconds. Starting again resumes from the
        ' stopped time, so the reading stays near 0.1 rather than reaching 0.4.
        Assert.InRange(CDbl(myTimer.GetTimerString("Solve").Split("="c)(1)), 0.1, 0.3)
    End Sub

    ''' <summary>
    ''' Collects the failed assertions of the code under test.
    ''' </summary>
    Private Class AssertionRecorder
        Inherits TraceListener
        Public Failures As New List(Of String)
        ''' <summary>
        ''' Fail keeps only the message. Write and WriteLine must be overridden on a TraceListener,
        ''' and here they drop all other trace text.
        ''' </summary>
        Public Overrides Sub Fail(ByVal myMessage As String, ByVal myDetail As String)
            Failures.Add(myMessage)
        End Sub
        Public Overrides Sub Write(ByVal myMessage As String)
        End Sub
        Public Overrides Sub WriteLine(ByVal myMessage As String)
        End Sub
    End Class

    <Fact>
    Public Sub SelfTestRunsEverySectionToItsEnd()
        Dim myRecorder As New AssertionRecorder
        EnterSourceFolder()
        Trace.Listeners.Add(myRecorder)
        Try
            ModuleTest.test()
        Finally
            ' Trace.Listeners is shared by the whole process, so the recorder is removed even when
            ' the self test throws. This keeps it from catching later tests' failures.
            Trace.Listeners.Remove(myRecorder)
        End Try
        ' The first commit's expected text for its PHP test vector is not the text that vector
        ' holds, so that one assertion fails; every other section passes.
        Assert.Equal(New String() {"Failed to decrypt a string that was encrypted in php."}, myRecorder.Failures.ToArray())
    End Sub
End Class
