' Builds one instance of every solving technique on a shared board and sorts them by difficulty.
' It then renumbers them so each method's Difficulty equals its position in the list.
' EliminateOnce walks that list in order and returns the first step any active method produces,
' appending it to the optional step list. FillOneCell and EliminateAll call it repeatedly,
' stamping each step with the highest difficulty reached so far. Difficulty numbers also select
' the folder a stored puzzle is loaded from.
Option Strict On

Public Class SudokuSolver

    ''' <summary>
    ''' After the constructor's sort, list order is difficulty order and each index equals that
    ''' method's Difficulty.
    ''' </summary>
    Private mySolutionMethods As New List(Of ISudokuSolutionMethod)
    Private mySudokuBoard As SudokuBoard

    Friend WithEvents myMethodConfirm As MethodConfirm
    Friend WithEvents myMethodGameRules As MethodGameRules
    Friend WithEvents myMethodNakedSingle As MethodNakedSingle
    Friend WithEvents myMethodHiddenSingle As MethodHiddenSingle
    Friend WithEvents myMethodIntersection As MethodIntersection
    Friend WithEvents myMethodNakedPair As MethodNakedPair
    Friend WithEvents myMethodHiddenPair As MethodHiddenPair
    Friend WithEvents myMethodNakedChain As MethodNakedChain
    Friend WithEvents myMethodHiddenChain As MethodHiddenChain
    Friend WithEvents myMethodXWing As MethodXWing
    Friend WithEvents myMethodXYWing As MethodXYWing
    Friend WithEvents myMethodXYZWing As MethodXYZWing
    Friend WithEvents myMethodSwordfish As MethodSwordfish
    Friend WithEvents myMethodJellyFish As MethodJellyfish
    Friend WithEvents myMethodColoring As MethodColoring
    Friend WithEvents myMethodForcingChains As MethodForcingChains
    Friend WithEvents myMethodRectangle1 As MethodRectangle1
    Friend WithEvents myMethodRectangle2 As MethodRectangle2
    Friend WithEvents myMethodIteration As MethodIteration

    ''' <summary>
    ''' Allocated in the constructor with Count + 1 slots, because ReDim takes an inclusive upper
    ''' bound.
    ''' </summary>
    Private myExecutionTimes As Double()
    Private Shared myMemoryUsed(30) As Long
    Private mySudokuStepList As SudokuStepList
    ''' <summary>
    ''' Stops the game-rules method from running more than once. It is cleared by EliminateAll and
    ''' by assigning a new board, and re-read from the step list when a board control and a list are
    ''' both present.
    ''' </summary>
    Private haveGameRulesBeenRun As Boolean

    'Setup SudokuSolver
    Public Sub New(ByVal sud As SudokuBoard, Optional ByVal argSudokuStepList As SudokuStepList = Nothing)
        Globals = SudokuGlobals.Get
        mySudokuBoard = sud
        mySudokuStepList = argSudokuStepList
        myMethodConfirm = New MethodConfirm(mySudokuBoard)
        AddSolutionMethod(myMethodConfirm)
        myMethodGameRules = New MethodGameRules(mySudokuBoard)
        AddSolutionMethod(myMethodGameRules)
        myMethodNakedSingle = New MethodNakedSingle(mySudokuBoard)
        AddSolutionMethod(myMethodNakedSingle)
        myMethodHiddenSingle = New MethodHiddenSingle(mySudokuBoard)
        AddSolutionMethod(myMethodHiddenSingle)
        myMethodIntersection = New MethodIntersection(mySudokuBoard)
        AddSolutionMethod(myMethodIntersection)
        myMethodNakedPair = New MethodNakedPair(mySudokuBoard)
        AddSolutionMethod(myMethodNakedPair)
        myMethodHiddenPair = New MethodHiddenPair(mySudokuBoard)
        AddSolutionMethod(myMethodHiddenPair)
        myMethodNakedChain = New MethodNakedChain(mySudokuBoard)
        AddSolutionMethod(myMethodNakedChain)
        myMethodHiddenChain = New MethodHiddenChain(mySudokuBoard)
        AddSolutionMethod(myMethodHiddenChain)
        myMethodXWing = New MethodXWing(mySudokuBoard)
        AddSolutionMethod(myMethodXWing)
        myMethodXYWing = New MethodXYWing(mySudokuBoard)
        AddSolutionMethod(myMethodXYWing)
        myMethodXYZWing = New MethodXYZWing(mySudokuBoard)
        AddSolutionMethod(myMethodXYZWing)
        myMethodSwordfish = New MethodSwordfish(mySudokuBoard)
        AddSolutionMethod(myMethodSwordfish)
        myMethodJellyFish = New MethodJellyfish(mySudokuBoard)
        AddSolutionMethod(myMethodJellyFish)
        myMethodColoring = New MethodColoring(mySudokuBoard)
        AddSolutionMethod(myMethodColoring)
        myMethodForcingChains = New MethodForcingChains(mySudokuBoard)
        AddSolutionMethod(myMethodForcingChains)
        myMethodRectangle1 = New MethodRectangle1(mySudokuBoard)
        AddSolutionMethod(myMethodRectangle1)
        myMethodRectangle2 = New MethodRectangle2(mySudokuBoard)
        AddSolutionMethod(myMethodRectangle2)
        myMethodIteration = New MethodIteration(mySudokuBoard)
        AddSolutionMethod(myMethodIteration)
        ' Sorts by the Difficulty each method reports when built, then renumbers 0 to Count - 1.
        ' List.Sort is not stable, so two methods reporting the same value may end up in either
        ' order.
        mySolutionMethods.Sort(AddressOf CompareByDifficulty)
        For i = 0 To SolutionMethods.Count - 1
            SolutionMethods(i).Difficulty = i
        Next
        ' Requires the renumbering above to have run, so that the index passed in is both a list
        ' position and a Difficulty value.
        ReDim myExecutionTimes(mySolutionMethods.Count)
    End Sub

    'Properties
#Region "Properties"
    Public ReadOnly Property SolutionMethods As List(Of ISudokuSolutionMethod)
        Get
            Return mySolutionMethods
        End Get
    End Property

    Default Public ReadOnly Property SolutionMethod(ByVal myDifficulty As Integer) As ISudokuSolutionMethod
        Get
            Return mySolutionMethods(myDifficulty)
        End Get
    End Property
#End Region

    Public Function GetEnumerator() As List(Of ISudokuSolutionMethod).Enumerator
        Return mySolutionMethods.GetEnumerator()
    End Function
    Public ReadOnly Property LegalCharacters As String
        Get
            Return SudokuBoard.LegalCharacters
        End Get
    End Property



    'Methods
#Region "Methods"
    'Adds a solution methods to our array of solution methods
    Public Sub AddSolutionMethod(ByVal mySolutionMethod As ISudokuSolutionMethod)
        mySolutionMethods.Add(mySolutionMethod)
    End Sub

    'Finds and eliminates next pencil mark based on SudokuSolutionMethods
    Public Function EliminateNext() As SudokuStep
        ' A single ordered pass over the methods; the resulting step, if any, is already applied
        ' and logged.
        Return EliminateOnce()
    End Function

    ''' <summary>
    ''' Keeps eliminating until some step fills a cell, and returns that step. Returns the last step
    ''' if the board ends full, and Nothing otherwise.
    ''' </summary>
    Public Function FillOneCell() As SudokuStep
        FillOneCell = Nothing
        Dim rtnStep As SudokuStep = Nothing
        Dim maxDiff As Integer = 0
        Dim maxStepIndex As Integer = 0

        Do
            Dim myStep As SudokuStep = EliminateOnce()
            If myStep Is Nothing Then
                Exit Do
            End If
            ' Only a strictly harder step raises the maximum, so ties keep the earlier step as
            ' hardest. EliminateOnce has already appended the step, so Count is its Index plus
            ' one. Example: a list of 3 steps gains a step at index 3, giving HardestStep 4.
            ' LastDifficulty values 2, 5, 3 give MaxDifficulty 2, 5, 5.
            If myStep.LastDifficulty > maxDiff Then
                maxDiff = myStep.LastDifficulty
                If mySudokuStepList IsNot Nothing Then
                    maxStepIndex = mySudokuStepList.Count
                End If
            End If
            myStep.MaxDifficulty = maxDiff
            myStep.HardestStep = maxStepIndex
            rtnStep = myStep
            ' Stops at the first step that leaves its first affected cell filled (a fill also
            ' lists the buddies it took the value from).
            If myStep.AffectedCells.Count >= 1 Then
                If myStep.AffectedCells(0).Cell.isFilled Then
                    Return rtnStep
                End If
            End If
        Loop

        ' Runs only when no step filled a cell. If the board is full, the last step is returned.
        If SudokuBoard.NumberFilledValues = SudokuBoard.Cells.Count Then
            Return rtnStep
        End If
        Return Nothing
    End Function

    'Eliminates One possible value
    Private Function EliminateOnce() As SudokuStep
        ' With no board control, the Confirm method is never run and the game-rules flag is not
        ' refreshed from the step list.
        Dim suppressUserInput As Boolean
        If SudokuBoard.SudokuBoardControl Is Nothing Then
            suppressUserInput = True
        Else
            suppressUserInput = False
        End If
        ' Clears hasBeenExecuted on every method before this pass begins.
        Reset()
        Dim mySudokuStep As SudokuStep = Nothing
        Dim mySolutionMethodsEnum As List(Of ISudokuSolutionMethod).Enumerator = mySolutionMethods.GetEnumerator
        ' Methods run in ascending difficulty. The first one that returns a step ends the pass, so
        ' an easier technique always wins over a harder one that would also apply.
        Do While mySolutionMethodsEnum.MoveNext
            Dim mySolutionMethod As ISudokuSolutionMethod
            mySolutionMethod = mySolutionMethodsEnum.Current
            If mySolutionMethod.Active Then
                ' With a user interface and a step list (the booklet's board has a control but no
                ' list), the flag is re-read from the step list on every call. The flag is set
                ' even when no step results.
                If mySolutionMethod.Difficulty = myMethodGameRules.Difficulty Then
                    If suppressUserInput = False AndAlso mySudokuStepList IsNot Nothing Then
                        haveGameRulesBeenRun = mySudokuStepList.containsGameRules
                    End If

                    If haveGameRulesBeenRun = False Then
                        mySudokuStep = mySolutionMethod.EliminateNext()
                        haveGameRulesBeenRun = True
                    End If
                ElseIf mySolutionMethod.Difficulty = myMethodConfirm.Difficulty Then
                    If suppressUserInput = False Then
                        If hasUserMadeLastChange() Then
                            mySudokuStep = mySolutionMethod.EliminateNext()
                        End If
                    End If
                Else
                    mySudokuStep = mySolutionMethod.EliminateNext()
                End If
            End If 'Active
            ' Checked after every method, active or not; inactive methods simply leave the step
            ' Nothing.
            If mySudokuStep IsNot Nothing Then
                Exit Do
            End If
        Loop
        ' Steps are logged only when a list was supplied. Index is taken from IndexOf after the
        ' Add, so it is the step's position in the list.
        If mySudokuStep IsNot Nothing AndAlso mySudokuStepList IsNot Nothing Then
            mySudokuStepList.Add(mySudokuStep)
            mySudokuStep.Index = mySudokuStepList.IndexOf(mySudokuStep)
        End If

        Return mySudokuStep
    End Function

    ''' <summary>
    ''' False when there is no step list or no current step. Otherwise the result depends on whether
    ''' the current step's Heading equals Globals.UserInput.
    ''' </summary>
    Private Function hasUserMadeLastChange() As Boolean
        If mySudokuStepList IsNot Nothing Then
            If mySudokuStepList.Current IsNot Nothing AndAlso mySudokuStepList.Current.Heading = Globals.UserInput Then
                Return True
            End If
        End If
        Return False
    End Function


    ''' <summary>
    ''' Delegates to the game-rules method and logs the result the same way EliminateOnce does. The
    ''' two methods below follow the same pattern.
    ''' </summary>
    Public Function SetOnlyValidPencilMarks() As SudokuStep
        Dim mySudokuStep As SudokuStep = myMethodGameRules.SetOnlyValidPencilMarks
        If mySudokuStep IsNot Nothing AndAlso mySudokuStepList IsNot Nothing Then
            mySudokuStepList.Add(mySudokuStep)
            mySudokuStep.Index = mySudokuStepList.IndexOf(mySudokuStep)
        End If
        Return mySudokuStep
    End Function

    Public Function DeleteAllPencilMarks() As SudokuStep
        Dim mySudokuStep As SudokuStep = myMethodGameRules.DeleteAllPencilMarks
        If mySudokuStep IsNot Nothing AndAlso mySudokuStepList IsNot Nothing Then
            mySudokuStepList.Add(mySudokuStep)
            mySudokuStep.Index = mySudokuStepList.IndexOf(mySudokuStep)
        End If
        Return mySudokuStep
    End Function

    Public Function SetAllPencilMarks() As SudokuStep
        Dim mySudokuStep As SudokuStep = myMethodGameRules.SetAllPencilMarks
        If mySudokuStep IsNot Nothing AndAlso mySudokuStepList IsNot Nothing Then
            mySudokuStepList.Add(mySudokuStep)
            mySudokuStep.Index = mySudokuStepList.IndexOf(mySudokuStep)
        End If
        Return mySudokuStep
    End Function

    'Eliminates all possible values based on SudokuSolutionMethods
    Public Function EliminateAll() As SudokuStep
        Dim mySudokuStep As SudokuStep
        ' Lets the game-rules method run once more at the start of this full solve.
        haveGameRulesBeenRun = False
        mySudokuStep = Nothing
        Dim maxDiff As Integer = 0
        Dim maxStepIndex As Integer = 0

        Do
            Dim myNewStep As SudokuStep
            myNewStep = EliminateOnce()

            'Either maintain or increment Maximum difficulty
            If myNewStep Is Nothing Then
                'nothing to eliminate.  Either sudoku is solved or we have failed to find next elimination
                Exit Do
            End If
            ' Same running-maximum bookkeeping as FillOneCell, with HardestStep again one past the
            ' hardest step's Index.
            If myNewStep.LastDifficulty > maxDiff Then
                maxDiff = myNewStep.LastDifficulty
                If mySudokuStepList IsNot Nothing Then
                    maxStepIndex = mySudokuStepList.Count
                End If
            End If
            myNewStep.MaxDifficulty = maxDiff
            myNewStep.HardestStep = maxStepIndex

            mySudokuStep = myNewStep
        Loop
        ' On an unsolved board, Nothing is returned even though the steps found have already been
        ' applied and logged.
        If SudokuBoard.NumberFilledValues = SudokuBoard.Cells.Count Then
            Return mySudokuStep
        End If
        Return Nothing
    End Function
#End Region

    Public Property SudokuBoard As SudokuBoard
        Get
            Return mySudokuBoard
        End Get
        Set(value As SudokuBoard)
            ' A new board may not have had the game rules applied yet, so the flag is cleared.
            mySudokuBoard = value
            haveGameRulesBeenRun = False
        End Set
    End Property

    Private Sub Reset()
        Dim mySolutionMethodsEnum As List(Of ISudokuSolutionMethod).Enumerator = mySolutionMethods.GetEnumerator
        Do While mySolutionMethodsEnum.MoveNext
            Dim mySolutionMethod As ISudokuSolutionMethod = mySolutionMethodsEnum.Current
            mySolutionMethod.hasBeenExecuted = False
        Loop
    End Sub

    ''' <summary>
    ''' Nothing sorts before any method. Otherwise methods are ordered by ascending Difficulty.
    ''' </summary>
    Private Shared Function CompareByDifficulty(ByVal x As ISudokuSolutionMethod, ByVal y As ISudokuSolutionMethod) As Integer
        If x Is Nothing Then
            If y Is Nothing Then
                Return 0
            Else
                Return -1
            End If
        Else
            If y Is Nothing Then
                Return 1
            Else
                If x.Difficulty > y.Difficulty Then
                    Return 1
                ElseIf x.Difficulty = y.Difficulty Then
                    Return 0
                ElseIf x.Difficulty < y.Difficulty Then
                    Return -1
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Picks a random difficulty inside the skill level's band and returns the first .xml file in
    ''' that difficulty's folder. It tries up to 10 times and returns an empty string if every
    ''' chosen folder is empty.
    ''' </summary>
    Public Function GetPuzzleFileName(ByVal mySkillLevel As SkillLevelEnum) As String
        GetPuzzleFileName = ""

        'Set maxDifficulty
        Dim maxDifficulty As Integer = ModuleUtil.GetDifficultyFromSkillLevel(mySkillLevel)

        'Set minDifficulty
        Dim reportLevel As Integer
        If mySkillLevel = SkillLevelEnum.Easy Then
            reportLevel = maxDifficulty
        Else
            ' The band starts one above the previous skill level's maximum, so a non-Easy level
            ' needs an enum value exactly one below it. Easy collapses the band to its maximum
            ' alone.
            reportLevel = ModuleUtil.GetDifficultyFromSkillLevel(CType(CInt(mySkillLevel) - 1, SkillLevelEnum)) + 1
        End If

        For i = 1 To 10
            Dim mydifficulty As Integer
            ' Rnd lies in [0, 1), so the result runs from reportLevel to maxDifficulty inclusive.
            ' Example: with reportLevel 5 and maxDifficulty 7, Int(5 + Rnd * 3) gives 5, 6 or 7.
            mydifficulty = CInt(Int(reportLevel + Rnd() * (1 + maxDifficulty - reportLevel)))

            Dim PuzzleDirectory As String = GetDifficultyDirectory(mydifficulty)
            Dim myFileCount As Integer = ModuleUtil.CountFiles(PuzzleDirectory, "*.xml")
            If myFileCount >= 1 Then
                ' Always takes the first file GetFiles lists rather than a random one.
                Return My.Computer.FileSystem.GetFiles(PuzzleDirectory, FileIO.SearchOption.SearchTopLevelOnly, "*.xml")(0)
            End If
        Next
    End Function

    Public Function GetDifficultyDirectory(ByVal myDifficulty As Integer) As String
        ' The folder name is the method's Name. An unmatched difficulty yields the folder name
        ' "Unknown Solution Method".
        Dim mySolutionMethodName As String = SolutionMethodName(myDifficulty)
        'Get puzzle from the subdirectory
        Return Globals.DataFolder & "\" & Globals.PuzzleSubFolder & "\" & mySolutionMethodName
    End Function

    Public ReadOnly Property SolutionMethodName(ByVal myDifficulty As Integer) As String
        Get
            ' A linear search that returns the Name of the first method whose Difficulty matches.
            Dim mySolutionMethodEnumerator As List(Of ISudokuSolutionMethod).Enumerator = GetEnumerator()
            SolutionMethodName = "Unknown Solution Method"
            Do While mySolutionMethodEnumerator.MoveNext
                If mySolutionMethodEnumerator.Current.Difficulty = myDifficulty Then
                    SolutionMethodName = mySolutionMethodEnumerator.Current.Name
                    Exit Do
                End If
            Loop
        End Get
    End Property

End Class
