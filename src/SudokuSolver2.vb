' Solves a Sudoku one deduction at a time. SudokuSolver2 keeps a board and a list of
' solution-method objects sorted by Difficulty, and runs them easiest first until one produces a
' SudokuStep. Each step records the cells it changed, with their old and new values or PVs. Steps
' are appended to an optional SudokuStepList, whose cursor works like an undo/redo history: adding
' a step discards everything after the cursor. The GameRules method runs first after each public
' solve call resets hasInitializationBeenPerformed. SudokuTriplet and SudokuTripletList group
' cells and look for candidates, via their ORPVs, that belong to only one group.
Option Explicit On

Imports System.Xml

''' <summary>
''' Produces steps for one board. The public entry points reset the initialization flag and then
''' call EliminateOnce one or more times. EliminateOnce sees cells change only through the shared
''' board and sees history only through mySudokuStepList.
''' </summary>
Public Class SudokuSolver2
#Region "Declarations"
    ' 
    ' General solutionmethod controlling object
    ' contains a list of all the solutionmethods that can be applied to solve the Sudokupuzzle
    '
    Private mySolutionMethods As List(Of ISudokuSolutionMethod) = New List(Of ISudokuSolutionMethod)

    ' variable to hold a reference to the Sudokupuzzle to be solved by this object
    Private mySudokuBoard As SudokuBoard

    ' ========================================================
    ' Special methods
    ' ========================================================
    Friend WithEvents myMethodConfirm As MethodConfirm
    ''' <summary>
    ''' Like myMethodConfirm, this method is kept out of mySolutionMethods, so neither the sort nor
    ''' the enumerator in EliminateOnce ever reaches it. EliminateOnce calls it directly, at most
    ''' once after each reset of hasInitializationBeenPerformed, and the three pencil-mark commands
    ''' delegate to it.
    ''' </summary>
    Friend WithEvents myMethodGameRules As MethodGameRules

    ' ========================================================
    ' Standard methods
    ' ========================================================
    Friend WithEvents myMethodNakedSingle As MethodNakedSingle
    Friend WithEvents myMethodHiddenSingle As MethodHiddenSingle
    Friend WithEvents myMethodIntersection As MethodIntersection
    Friend WithEvents myMethodNakedPair As MethodNakedPair
    Friend WithEvents myMethodHiddenPair As MethodHiddenPair

    ' ========================================================
    ' Basic Fisherman methods
    ' ========================================================
    Friend WithEvents myMethodNakedChain As MethodNakedChain
    Friend WithEvents myMethodHiddenChain As MethodHiddenChain
    Friend WithEvents myMethodXWing As MethodXWing
    Friend WithEvents myMethodXYWing As MethodXYWing
    Friend WithEvents myMethodXYZWing As MethodXYZWing
    Friend WithEvents myMethodSwordfish As MethodSwordfish
    Friend WithEvents myMethodJellyFish As MethodJellyfish


    ' ========================================================
    ' Advanced methods
    ' ========================================================
    Friend WithEvents myMethodColoring As MethodColoring
    Friend WithEvents myMethodForcingChains As MethodForcingChains
    Friend WithEvents myMethodRectangle1 As MethodRectangle1
    Friend WithEvents myMethodRectangle2 As MethodRectangle2
    Friend WithEvents myMethodIteration As MethodIteration

    ''' <summary>
    ''' Shared by all instances, with 31 elements (indexes 0 to 30).
    ''' </summary>
    Private Shared myMemoryUsed(30) As Long

    '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    ' Added to cope with the possibility of a different execution time for
    ' each defined solutionmethod
    '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    Private myExecutionTimes() As Double

    ''' <summary>
    ''' May be Nothing. In that case steps are still returned, but they are not recorded, the
    ''' Confirm check in EliminateOnce never fires, and HardestStep stays 0.
    ''' </summary>
    Private mySudokuStepList As SudokuStepList

    ' ========================================================
    ' This variable will be set to true after the first Sudoku-game
    ' has been tried to be solved. This is so, because when using the .SolveNext-functionality
    ' only the first time we want to have the Special GameRules method to be applied. All other times
    ' we move right to the first standard method - NakedSingle. So after the first time solving
    ' the same problem and hitting the Solve button again, we'll start applying the NakedSingle-
    ' Method right away.
    ' ========================================================

    Private hasInitializationBeenPerformed As Boolean
#End Region

    ''' <summary>
    ''' Every method object is built around the same board reference. Confirm and GameRules are
    ''' created but not registered, while the 17 others are appended in the order written and then
    ''' sorted by Difficulty. myExecutionTimes is then dimensioned with upper bound 17, which gives
    ''' 18 slots.
    ''' </summary>
    Public Sub New(ByVal sud As SudokuBoard, Optional ByVal argSudokuStepList As SudokuStepList = Nothing)
        SudokuGlobals.Get()
        Me.mySudokuBoard = sud
        Me.mySudokuStepList = argSudokuStepList

        ' create the solutionmethods
        ' Special methods
        Me.myMethodConfirm = New MethodConfirm(Me.mySudokuBoard)
        Me.myMethodGameRules = New MethodGameRules(Me.mySudokuBoard)

        ' Standard methods Difficulty() = 1 and upwards
        Me.myMethodNakedSingle = New MethodNakedSingle(Me.mySudokuBoard)
        Me.AddSolutionMethod(Me.myMethodNakedSingle)

        Me.myMethodHiddenSingle = New MethodHiddenSingle(Me.mySudokuBoard)
        Me.AddSolutionMethod(Me.myMethodHiddenSingle)

        Me.myMethodIntersection = New MethodIntersection(Me.mySudokuBoard)
        Me.AddSolutionMethod(Me.myMethodIntersection)

        Me.myMethodNakedPair = New MethodNakedPair(Me.mySudokuBoard)
        Me.AddSolutionMethod(Me.myMethodNakedPair)

        Me.myMethodHiddenPair = New MethodHiddenPair(Me.mySudokuBoard)
        Me.AddSolutionMethod(Me.myMethodHiddenPair)

        ' Basic Fisherman methods
        Me.myMethodNakedChain = New MethodNakedChain(Me.mySudokuBoard)
        Me.AddSolutionMethod(Me.myMethodNakedChain)
        Me.myMethodHiddenChain = New MethodHiddenChain(Me.mySudokuBoard)
        Me.AddSolutionMethod(Me.myMethodHiddenChain)
        Me.myMethodXWing = New MethodXWing(Me.mySudokuBoard)
        Me.AddSolutionMethod(Me.myMethodXWing)
        Me.myMethodXYWing = New MethodXYWing(Me.mySudokuBoard)
        Me.AddSolutionMethod(Me.myMethodXYWing)
        Me.myMethodXYZWing = New MethodXYZWing(Me.mySudokuBoard)
        Me.AddSolutionMethod(Me.myMethodXYZWing)
        Me.myMethodSwordfish = New MethodSwordfish(Me.mySudokuBoard)
        Me.AddSolutionMethod(Me.myMethodSwordfish)
        Me.myMethodJellyFish = New MethodJellyfish(Me.mySudokuBoard)
        Me.AddSolutionMethod(Me.myMethodJellyFish)

        ' Advanced methods
        Me.myMethodColoring = New MethodColoring(Me.mySudokuBoard)
        Me.AddSolutionMethod(Me.myMethodColoring)
        Me.myMethodForcingChains = New MethodForcingChains(Me.mySudokuBoard)
        Me.AddSolutionMethod(Me.myMethodForcingChains)
        Me.myMethodRectangle1 = New MethodRectangle1(Me.mySudokuBoard)
        Me.AddSolutionMethod(Me.myMethodRectangle1)
        Me.myMethodRectangle2 = New MethodRectangle2(Me.mySudokuBoard)
        Me.AddSolutionMethod(Me.myMethodRectangle2)
        Me.myMethodIteration = New MethodIteration(Me.mySudokuBoard)
        ' Registration order does not decide the run order: the sort that follows reorders the
        ' list by Difficulty. Because List.Sort is not stable, methods with equal Difficulty may
        ' end up in either order.
        Me.AddSolutionMethod(Me.myMethodIteration)
        ' ========================================================
        Me.mySolutionMethods.Sort(AddressOf CompareByDifficulty)

        ' ========================================================
        '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        ' Added to cope with the possibility of a different execution time for
        ' each defined solutionmethod. mySolutionMethods.Count additional methods
        ' are 'hard-coded', so the array has to be dimmed to mySolutionMethods.Count + 1
        '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        ReDim Me.myExecutionTimes(Me.mySolutionMethods.Count)

    End Sub
#Region "Properties"
    Public ReadOnly Property SolutionMethods() As List(Of ISudokuSolutionMethod)
        Get
            Return Me.mySolutionMethods
        End Get
    End Property

    ''' <summary>
    ''' This indexes by position in the sorted list, not by searching for a Difficulty. An argument
    ''' of 1 returns the easiest method. The result matches a method's own Difficulty only when
    ''' difficulties run 1, 2, 3 without gaps, and values outside 1..Count throw.
    ''' </summary>
    Default Public ReadOnly Property SolutionMethod(ByVal myDifficulty As Integer) As ISudokuSolutionMethod
        Get
            Return Me.mySolutionMethods(myDifficulty - 1)
        End Get
    End Property
#End Region
    Public Function GetEnumerator() As List(Of ISudokuSolutionMethod).Enumerator
        Return Me.mySolutionMethods.GetEnumerator
    End Function

    Public ReadOnly Property LegalCharacters() As String
        Get
            Return Me.SudokuBoard.LegalCharacters
        End Get
    End Property

    ''' <summary>
    ''' Appends without re-sorting. A method added after construction is therefore tried last by
    ''' EliminateOnce, whatever its Difficulty, and myExecutionTimes is not resized for it.
    ''' </summary>
    Public Sub AddSolutionMethod(ByVal mySolutionMethod As ISudokuSolutionMethod)
        Me.mySolutionMethods.Add(mySolutionMethod)
    End Sub

    ''' <summary>
    ''' Clearing the flag makes the following pass try GameRules before any listed method, so
    ''' exactly one step comes from GameRules if it has one.
    ''' </summary>
    Public Function EliminateNext() As SudokuStep
        Me.hasInitializationBeenPerformed = False

        Return Me.EliminateOnce
    End Function

    ''' <summary>
    ''' Repeats single passes until a step changes exactly one cell and leaves it filled, and
    ''' returns that step. Only the first pass can return a GameRules step, because that pass sets
    ''' the flag and later passes start straight at the easiest listed method.
    ''' </summary>
    Public Function FillOneCell() As SudokuStep
        Dim myItem As SudokuStep = Nothing

        '   Return the next one or more elimilations that result in a definite cell fill
        '   pass 1 returns GameRules results if any
        '   pass N returns any other method
        Me.hasInitializationBeenPerformed = False
        myItem = Nothing

        Dim myStep As SudokuStep
        Dim myHighestMaxDifficulty As Integer = 0
        Dim myHardestStep As Integer = 0

        Do
            myStep = EliminateOnce()

            If myStep Is Nothing Then Exit Do

            ' Only a strictly harder step moves the marker. Example: with an empty list and
            ' LastDifficulty values 1, 3, 2, the first step sets max 1 and HardestStep 1, the
            ' second sets max 3 and HardestStep 2, and the third keeps 3 and 2. HardestStep is the
            ' list Count just after the add, so it is one more than that step's index.
            If myStep.LastDifficulty > myHighestMaxDifficulty Then
                myHighestMaxDifficulty = myStep.LastDifficulty
                If Not Me.mySudokuStepList Is Nothing Then
                    myHardestStep = Me.mySudokuStepList.Count
                End If

            End If
            myStep.MaxDifficulty = myHighestMaxDifficulty
            myStep.HardestStep = myHardestStep
            myItem = myStep

            ' A step with several affected cells, or one that only removes candidates, does not
            ' end the search. Each such step is still recorded and the loop continues.
            If myStep.AffectedCells.Count = 1 AndAlso myStep.AffectedCells(0).Cell.isFilled Then
                ' found it !!
                GoTo Exit_Function
            End If
        Loop

        ' No single fill was found; if the board is nevertheless full, its last step is returned.
        If Me.SudokuBoard.NumberFilledValues = Me.SudokuBoard.Cells.Count Then
            Return myItem
        End If

        Return Nothing

Exit_Function:
        Return myItem
    End Function ' FillOneCell

    ''' <summary>
    ''' Returns at most one step per call, and returns Nothing only when Confirm, GameRules (if not
    ''' yet run) and every active listed method all yield nothing. A fresh enumerator is taken on
    ''' each call, so the search always restarts from the easiest method.
    ''' </summary>
    Private Function EliminateOnce() As SudokuStep

        ' Deze functie moet één keer uitgevoerd worden en 
        ' de cel(len) die dooreen eliminatie gevuld kunnen worden, terug geven.

        ' Start with the initialization, if it hasn't been performed already.

        Dim RunningUnderSolveNext As Boolean
        If Me.SudokuBoard.SudokuBoardControl Is Nothing Then
            RunningUnderSolveNext = True
        Else
            RunningUnderSolveNext = False
        End If

        ' Clears hasBeenExecuted on the listed methods before this pass. Confirm and GameRules are
        ' not in the list, so they are not touched here.
        Me.Reset()

        ' Set myStep to Nothing at the start
        Dim myStep As SudokuStep = Nothing

        Dim myMethodEnumerator As List(Of ISudokuSolutionMethod).Enumerator = Me.mySolutionMethods.GetEnumerator

        Do

            ' This is checked on every loop turn. While the step under the cursor has the
            ' UserInput heading and no step has been found, Confirm is asked before GameRules or
            ' any listed method.
            If Not Me.mySudokuStepList Is Nothing AndAlso Not Me.mySudokuStepList.Current Is Nothing Then
                If Me.mySudokuStepList.Current.Heading = Globals.UserInput Then
                    myStep = Me.myMethodConfirm.EliminateNext()
                End If
            End If

            If myStep Is Nothing Then
                ' GameRules runs once per reset of the flag. The flag is set even when GameRules
                ' returns Nothing, so the next turn moves on to the listed methods.
                If Not Me.hasInitializationBeenPerformed Then
                    myStep = Me.myMethodGameRules.EliminateNext()
                    Me.hasInitializationBeenPerformed = True
                Else
                    If Not myMethodEnumerator.MoveNext Then Exit Do

                    Dim myMethod As ISudokuSolutionMethod = myMethodEnumerator.Current
                    ' Inactive methods are passed over, and the loop simply advances the
                    ' enumerator on the next turn.
                    If myMethod.Active Then

                        myStep = myMethod.EliminateNext()

                    End If
                End If
            End If

            If Not myStep Is Nothing Then
                If Me.mySudokuStepList Is Nothing Then
                    Exit Do
                End If
                ' SudokuStepList.Add drops any steps after the cursor before appending. Index,
                ' already set by Add, is then set again from IndexOf, which finds the first
                ' occurrence of this same object.
                Me.mySudokuStepList.Add(myStep)
                myStep.Index = Me.mySudokuStepList.IndexOf(myStep)
                Exit Do
            End If

        Loop

        Return myStep

    End Function

    ''' <summary>
    ''' The three pencil-mark commands bypass EliminateOnce. Each takes GameRules' step and records
    ''' it only when both the step and the step list exist.
    ''' </summary>
    Public Function SetOnlyValidPencilMarks() As SudokuStep
        Dim myStep As SudokuStep = Me.myMethodGameRules.SetOnlyValidPencilMarks

        If Not myStep Is Nothing AndAlso Not Me.mySudokuStepList Is Nothing Then
            Me.mySudokuStepList.Add(myStep)
            myStep.Index = Me.mySudokuStepList.IndexOf(myStep)
        End If

        Return myStep

    End Function

    Public Function DeleteAllPencilMarks() As SudokuStep
        Dim myStep As SudokuStep = Me.myMethodGameRules.DeleteAllPencilMarks

        If Not myStep Is Nothing AndAlso Not Me.mySudokuStepList Is Nothing Then
            Me.mySudokuStepList.Add(myStep)
            myStep.Index = Me.mySudokuStepList.IndexOf(myStep)
        End If

        Return myStep

    End Function

    Public Function SetAllPencilMarks() As SudokuStep

        Dim myStep As SudokuStep = Me.myMethodGameRules.SetAllPencilMarks

        If Not myStep Is Nothing AndAlso Not Me.mySudokuStepList Is Nothing Then
            Me.mySudokuStepList.Add(myStep)
            myStep.Index = Me.mySudokuStepList.IndexOf(myStep)
        End If

        Return myStep

    End Function

    ''' <summary>
    ''' Runs passes until none yields a step, keeping the same MaxDifficulty and HardestStep
    ''' bookkeeping as FillOneCell. Returns the last step only if the board ended up completely
    ''' filled, and otherwise Nothing, even though the intermediate steps remain recorded and
    ''' applied.
    ''' </summary>
    Public Function EliminateAll() As SudokuStep

        '   Return the last in the series of eliminations
        Me.hasInitializationBeenPerformed = False
        Dim myItem As SudokuStep = Nothing

        Dim myStep As SudokuStep
        Dim myHighestMaxDifficulty As Integer = 0
        Dim myHardestStep As Integer = 0
        Do
            myStep = EliminateOnce()
            If myStep Is Nothing Then Exit Do
            If myStep.LastDifficulty > myHighestMaxDifficulty Then
                myHighestMaxDifficulty = myStep.LastDifficulty
                If Not Me.mySudokuStepList Is Nothing Then
                    myHardestStep = Me.mySudokuStepList.Count
                End If
            End If
            myStep.MaxDifficulty = myHighestMaxDifficulty
            myStep.HardestStep = myHardestStep
            myItem = myStep
        Loop

        If Me.SudokuBoard.NumberFilledValues = Me.SudokuBoard.Cells.Count Then
            Return myItem
        End If

        Return Nothing

    End Function

    ''' <summary>
    ''' The method objects received the board in the constructor, and this setter does not hand the
    ''' new board to them.
    ''' </summary>
    Public Property SudokuBoard() As SudokuBoard
        Get
            Return Me.mySudokuBoard
        End Get
        Set(ByVal Value As SudokuBoard)
            Me.mySudokuBoard = Value
        End Set
    End Property

    ''' <summary>
    ''' Called at the start of every EliminateOnce, so each pass treats every listed method as not
    ''' yet executed.
    ''' </summary>
    Private Sub Reset()
        Dim myMethodEnumerator As List(Of ISudokuSolutionMethod).Enumerator = Me.mySolutionMethods.GetEnumerator
        Do While myMethodEnumerator.MoveNext
            Dim myMethod As ISudokuSolutionMethod = myMethodEnumerator.Current
            myMethod.hasBeenExecuted = False
        Loop
    End Sub

    ''' <summary>
    ''' Sorts ascending by Difficulty, with Nothing placed before any method. Two Nothing entries,
    ''' or two equal difficulties, compare as 0.
    ''' </summary>
    Private Shared Function CompareByDifficulty(ByVal x As ISudokuSolutionMethod, ByVal y As ISudokuSolutionMethod) As Integer
        'compare two methods by its difficulty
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
    End Function 'CompareByDifficulty

    ''' <summary>
    ''' Picks a puzzle from a folder named after a solution method whose Difficulty lies in the band
    ''' for this skill level. Returns an empty string when ten random attempts all hit folders
    ''' without xml files.
    ''' </summary>
    Public Function GetPuzzleFileName(ByVal mySkillLevel As SkillLevelEnum) As String
        'returns the name of one of the puzzles to be used
        Dim myDifficulty As Integer = GetDifficultyFromSkillLevel(mySkillLevel)
        Dim myDifficultyLevelBottomLimit As Integer

        ' Easy uses a single difficulty. Every other level starts one above the difficulty of the
        ' preceding enum value, so neighbouring levels do not overlap.
        If mySkillLevel = SkillLevelEnum.Easy Then
            myDifficultyLevelBottomLimit = CInt(myDifficulty)
        Else
            myDifficultyLevelBottomLimit = GetDifficultyFromSkillLevel(CType(mySkillLevel - 1, SkillLevelEnum)) + 1
        End If

        Dim myPuzzleFileName As String = ""

        ' Each attempt draws an integer from bottom to top inclusive. With bottom 4 and top 6, 4 +
        ' Rnd()*3 lies in [4, 7), and Int gives 4, 5 or 6.
        For i As Integer = 1 To 10
            'take a random puzzle of the given difficulty

            Dim myDifficultyLevel As Integer = Int(myDifficultyLevelBottomLimit + Rnd() * (1 + myDifficulty - myDifficultyLevelBottomLimit))

            Dim myFolderName As String = GetDifficultyDirectory(myDifficultyLevel)

            If CountFiles(myFolderName, "*.xml") >= 1 Then
                ' Takes the first xml file that GetFiles returns, not a random one; only the
                ' folder is chosen at random.
                myPuzzleFileName = My.Computer.FileSystem.GetFiles(myFolderName, FileIO.SearchOption.SearchTopLevelOnly, "*.xml")(0)
                Exit For
            End If

        Next
        GetPuzzleFileName = myPuzzleFileName

    End Function

    ''' <summary>
    ''' Builds DataFolder\PuzzleSubFolder\&lt;method name&gt;. A difficulty that no method has
    ''' yields a folder named "Unknown Solution Method".
    ''' </summary>
    Public Function GetDifficultyDirectory(ByVal myDifficulty As Integer) As String
        Dim mySolutionMethodName As String = Me.SolutionMethodName(myDifficulty)
        Return Globals.DataFolder & "\" & Globals.PuzzleSubFolder & "\" & mySolutionMethodName
    End Function

    ''' <summary>
    ''' Linear search returning the first method whose Difficulty matches, so with equal
    ''' difficulties the one that sorted first wins.
    ''' </summary>
    Public ReadOnly Property SolutionMethodName(ByVal myDifficulty As Integer) As String
        Get
            Dim myEnumerator As List(Of ISudokuSolutionMethod).Enumerator = GetEnumerator()
            Dim myName As String = "Unknown Solution Method"
            Do While myEnumerator.MoveNext
                If myEnumerator.Current.Difficulty = myDifficulty Then
                    myName = myEnumerator.Current.Name
                    Exit Do
                End If
            Loop
            Return myName
        End Get
    End Property

End Class 'sudokusolver

''' <summary>
''' One solver deduction. Heading and Text describe it, AffectedCells holds the before and after
''' values, and the cell lists mark the cells to highlight.
''' </summary>
Public Class SudokuStep
    Public Index As Integer
    Public Text As String
    Public Heading As String
    Public Hint As String
    ''' <summary>
    ''' LastDifficulty is the producing method's difficulty. MaxDifficulty and HardestStep are
    ''' filled in by FillOneCell and EliminateAll with the running maximum so far and the list Count
    ''' at which it was reached.
    ''' </summary>
    Public LastDifficulty As Integer
    Public MaxDifficulty As Integer
    ''' <summary>
    ''' At most one entry per cell is kept, because the Update overloads look up an existing entry
    ''' by reference before adding a new one.
    ''' </summary>
    Public AffectedCells As New System.Collections.Generic.List(Of SudokuAffectedCell)
    Public InvolvedCells As SudokuCellList
    Public BlueCells As SudokuCellList
    Public RedCells As SudokuCellList
    Public HardestStep As Integer
    ' Er wordt over dezelfde puzzle meerdere malen een poging gedaan om de stappen van de solver te tonen
    ' zodat de kandidaat in sommige eliminaties moeilijkere methodes aangewend zal worden. Als voor dezelfde puzzle al onderzocht werd of er een
    ' kandidaat is, dan hoeven de easy methods niet meer opnieuw uitgevoerd te worden. Daarom zullen we alle eliminaties die reeds onderzocht
    ' werden, bijhouden in de variabele isComplete
    Public isComplete As Boolean
    Public isUserChange As Boolean

    ''' <summary>
    ''' Declared Overloads rather than Overrides, so this text appears only when the call is made
    ''' through a SudokuStep-typed reference.
    ''' </summary>
    Public Overloads Function ToString() As String
        Dim myString As String = "Heading=" & Me.Heading & vbCrLf
        myString &= "Text=" & Me.Text & vbCrLf
        myString &= "AffectedCells.Count=" & Me.AffectedCells.Count & vbCrLf
        Dim myAffectedCellEnumerator As System.Collections.Generic.List(Of SudokuAffectedCell).Enumerator = Me.AffectedCells.GetEnumerator
        Do While myAffectedCellEnumerator.MoveNext
            Dim myAffectedCell As SudokuAffectedCell = myAffectedCellEnumerator.Current
            myString &= "Affected Cell=" & myAffectedCell.Tostring & vbCrLf
        Loop
        Return myString
    End Function

    ''' <summary>
    ''' Applies the single-cell overload to each cell in the list, with the same previous and new
    ''' values.
    ''' </summary>
    Public Sub Update(ByVal myCellList As SudokuCellList, ByVal myPreviousCellValue As String, _
                      ByVal myNewCellValue As String)
        'usage:
        'used internally by solutionmethods
        '
        'purposes:
        '<1> the affectedcells for this step can be configured
        '    this procedure will set the new value for the cell
        'Finds the SudokuAffectedCell-object for a given SudokuCell
        Dim mySudokuAffectedCell As SudokuAffectedCell = Nothing

        Dim myCellEnumerator As List(Of SudokuCell).Enumerator = myCellList.GetEnumerator
        Do While myCellEnumerator.MoveNext
            Me.Update(myCellEnumerator.Current, myPreviousCellValue, myNewCellValue)
        Loop
    End Sub

    ''' <summary>
    ''' If the cell is already recorded, its original PreviousValue is kept and only NewValue is
    ''' replaced. Example: "5" to "" and then "" to "3" within one step records Previous "5" and New
    ''' "3". When two entries hold the same cell, the last one is used.
    ''' </summary>
    Public Sub Update(ByVal myCell As SudokuCell, ByVal myPreviousCellValue As String, _
                          ByVal myNewCellValue As String)
        'usage:
        'used internally by solutionmethods
        '
        'purposes:
        '<1> the affectedcells for this step can be configured
        '    this procedure will set the new value for the cell
        'Finds the SudokuAffectedCell-object for a given SudokuCell
        Dim mySudokuAffectedCell As SudokuAffectedCell = Nothing

        Dim mySudokuAffectedCellEnumerator As List(Of SudokuAffectedCell).Enumerator = Me.AffectedCells.GetEnumerator()
        Do While mySudokuAffectedCellEnumerator.MoveNext()
            If mySudokuAffectedCellEnumerator.Current.Cell Is myCell Then
                mySudokuAffectedCell = mySudokuAffectedCellEnumerator.Current
            End If
        Loop
        If mySudokuAffectedCell Is Nothing Then
            mySudokuAffectedCell = New SudokuAffectedCell
            mySudokuAffectedCell.Cell = myCell
            Me.AffectedCells.Add(mySudokuAffectedCell)
        Else
            myPreviousCellValue = mySudokuAffectedCell.PreviousValue
        End If

        mySudokuAffectedCell.NewValue = myNewCellValue
        mySudokuAffectedCell.PreviousValue = myPreviousCellValue

    End Sub

    Public Sub Update(ByVal myCellList As SudokuCellList, ByVal myPreviousPVs As PV, _
                      ByVal myNewPVs As PV)

        Dim mySudokuAffectedCell As SudokuAffectedCell = Nothing

        Dim myCellEnumerator As List(Of SudokuCell).Enumerator = myCellList.GetEnumerator
        Do While myCellEnumerator.MoveNext
            Me.Update(myCellEnumerator.Current, myPreviousPVs, myNewPVs)
        Loop

    End Sub

    ''' <summary>
    ''' Same merging rule as the value overload, applied to PVs: the first PreviousPV recorded for a
    ''' cell survives later updates.
    ''' </summary>
    Public Sub Update(ByVal myCell As SudokuCell, ByVal myPreviousPVs As PV, _
                      ByVal myNewPVs As PV)

        'Finds the SudokuAffectedCell-object for a given SudokuCell
        Dim mySudokuAffectedCell As SudokuAffectedCell = Nothing

        Dim mySudokuAffectedCellEnumerator As List(Of SudokuAffectedCell).Enumerator = Me.AffectedCells.GetEnumerator()

        Do While mySudokuAffectedCellEnumerator.MoveNext()
            If mySudokuAffectedCellEnumerator.Current.Cell Is myCell Then _
                mySudokuAffectedCell = mySudokuAffectedCellEnumerator.Current
        Loop

        If mySudokuAffectedCell Is Nothing Then
            mySudokuAffectedCell = New SudokuAffectedCell
            mySudokuAffectedCell.Cell = myCell
            Me.AffectedCells.Add(mySudokuAffectedCell)
        Else
            myPreviousPVs = mySudokuAffectedCell.PreviousPV
        End If

        mySudokuAffectedCell.NewPV = myNewPVs
        mySudokuAffectedCell.PreviousPV = myPreviousPVs

    End Sub

    ''' <summary>
    ''' Returns True if any affected cell whose value changed is a buddy of myCell, or if every
    ''' affected cell is a buddy. An empty AffectedCells also returns True.
    ''' </summary>
    Public Function isBuddyCell(ByVal myCell As SudokuCell) As Boolean
        Dim isBuddy As Boolean
        Dim myBuddieship As Boolean = True

        For Each myAffectedCell As SudokuAffectedCell In Me.AffectedCells
            isBuddy = Not myAffectedCell.Cell.isBuddy(myCell) Is Nothing ' not nothing = isbuddy
            ' VB string comparison treats Nothing as "", so cells updated only through the PV
            ' overloads count as unchanged here and matter only through the all-buddies rule.
            If myAffectedCell.NewValue <> myAffectedCell.PreviousValue And isBuddy Then
                Return True
            Else
                myBuddieship = myBuddieship And isBuddy
            End If
        Next

        If myBuddieship Then
            Return True
        End If

        Return False

    End Function

End Class 'SudokuStep

''' <summary>
''' Step history with a cursor, where iCurrent = -1 means before the first step. Add, Clear and
''' DeleteLastStep keep the cursor consistent; the Clear and Add shadows run only through
''' SudokuStepList-typed references.
''' </summary>
Public Class SudokuStepList
    Inherits System.Collections.Generic.List(Of SudokuStep)
    Private iCurrent As Integer

    Public Sub New()
        Me.iCurrent = -1
    End Sub

    ''' <summary>
    ''' From index 0 it moves to -1 and still returns True, after which Current is Nothing.
    ''' </summary>
    Public Function MoveBack() As Boolean
        If Me.iCurrent < 0 Then Return False
        Me.iCurrent -= 1
        Return True
    End Function 'MoveBack

    Public ReadOnly Property Current() As SudokuStep
        Get
            If Me.iCurrent < 0 Then Return Nothing
            Return Me.Item(Me.iCurrent)
        End Get
    End Property

    Public ReadOnly Property Previous() As SudokuStep
        Get
            If Me.iCurrent < 1 Then Return Nothing
            Return Me.Item(Me.iCurrent - 1)
        End Get
    End Property

    Public Function MoveNext() As Boolean
        If Not Me.isNext Then Return False
        Me.iCurrent += 1
        Return True
    End Function 'MoveNext

    Public Sub Reset()
        Me.iCurrent = -1
    End Sub 'Reset

    Public Function MoveLast() As Boolean
        If Not (Me.Count) < 1 Then
            Me.iCurrent = (Me.Count) - 1
            Return True
        End If
        Return False
    End Function 'MoveLast

    ''' <summary>
    ''' Throws on an empty list. The cursor is pulled back only when it pointed at the removed last
    ''' step.
    ''' </summary>
    Public Sub DeleteLastStep()
        'removes the last step from the SudokuStepList
        'used for restoring the Intersection-step
        Me.RemoveAt(Me.Count - 1)
        If Me.iCurrent > Me.Count - 1 Then _
            Me.iCurrent -= 1
    End Sub 'DeleteLastStep

    ''' <summary>
    ''' Redo history is discarded. Example: with 5 steps and the cursor at 2, RemoveRange(3, 2)
    ''' removes indexes 3 and 4, and the new step lands at 3 with the cursor and Index both set to
    ''' 3.
    ''' </summary>
    Public Overloads Sub Add(ByVal myStep As SudokuStep)
        If Me.iCurrent < Me.Count - 1 Then
            Me.RemoveRange(Me.iCurrent + 1, Me.Count - 1 - Me.iCurrent)
        End If

        MyBase.Add(myStep)
        Me.iCurrent += 1
        myStep.Index = Me.iCurrent
    End Sub

    Private Function isNext() As Boolean
        If Me.iCurrent + 1 < Me.Count Then
            Return True
        Else
            Return False
        End If
    End Function

    Private Function isPrevious() As Boolean
        If Me.iCurrent > 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Shadows List.Clear so that the cursor returns to -1 along with the items.
    ''' </summary>
    Public Overloads Sub Clear()
        MyBase.Clear()
        Me.iCurrent = -1
    End Sub

    ''' <summary>
    ''' Looks only at steps up to the cursor, so steps after it are ignored. With the cursor at -1
    ''' the loop does not run and the result is False.
    ''' </summary>
    Public Function containsGameRules() As Boolean

        For myStepCounter As Integer = 0 To Me.iCurrent
            If Me.Item(myStepCounter).LastDifficulty = Globals.Difficulty_MethodGameRules Then Return True
        Next

        Return False

    End Function

End Class 'SudokuStepList

''' <summary>
''' A group of cells with an optional Block list. ToString returns each cell's text surrounded by
''' spaces.
''' </summary>
Public Class SudokuTriplet
    Inherits System.Collections.Generic.List(Of SudokuCell)
    Public Block As SudokuCellList

    Public ReadOnly Property ToString() As String
        Get
            Dim myString, myCellString As String
            myString = " "
            Dim myCellEnumerator As List(Of SudokuCell).Enumerator = Me.GetEnumerator
            Do While myCellEnumerator.MoveNext
                myCellString = myCellEnumerator.Current.ToString
                myString &= myCellString & " "
            Loop
            Return myString
        End Get
    End Property

    Public Function GetSudokuCellList() As SudokuCellList
        'returns the SudokuCells contained in this SudokuTiplet object
        ' instantiate an sudokucelllist-object for new selected cells
        Dim mySelectedSudokuCells As New SudokuCellList

        Dim myCellEnumerator As List(Of SudokuCell).Enumerator = Me.GetEnumerator
        Do While myCellEnumerator.MoveNext
            mySelectedSudokuCells.Add(myCellEnumerator.Current)
        Loop
        Return mySelectedSudokuCells
    End Function

    ''' <summary>
    ''' ORs the PossibleValues of the empty cells only, starting from PV(""). A triplet whose cells
    ''' are all filled therefore yields PV("").
    ''' </summary>
    Public Function ORPV() As PV

        Dim myORPV As New PV("")

        Dim myCellEnumerator As List(Of SudokuCell).Enumerator = Me.GetEnumerator
        Do While myCellEnumerator.MoveNext
            Dim myCell As SudokuCell = myCellEnumerator.Current
            If myCell.isEmpty Then
                myORPV = (myORPV Or myCell.PossibleValues)
            End If
        Loop
        Return myORPV
    End Function

    Public Function GetFirstFilledCell() As SudokuCell
        Dim myCellEnumerator As List(Of SudokuCell).Enumerator = Me.GetEnumerator
        Do While myCellEnumerator.MoveNext
            If myCellEnumerator.Current.isFilled Then
                Return myCellEnumerator.Current
            End If
        Loop
        Return Nothing
    End Function

End Class 'SudokuTriplet

''' <summary>
''' PV holds the result of the last Find call; when a Find returns nothing, it holds whatever that
''' call computed last.
''' </summary>
Public Class SudokuTripletList
    Inherits List(Of SudokuTriplet)
    Public PV As PV

    Public ReadOnly Property ToString() As String
        Get
            Dim myString As String = "PV=" & Me.PV.ToString & ", "
            Dim myTripletEnumerator As List(Of SudokuTriplet).Enumerator = Me.GetEnumerator
            Do While myTripletEnumerator.MoveNext
                Dim myTripletString As String = myTripletEnumerator.Current.ToString
                myString &= myTripletString & ", "
            Loop
            Return myString
        End Get
    End Property

    ''' <summary>
    ''' For each triplet, ORs the ORPVs of all other triplets and sets PV to its own ORPV And Not
    ''' that total. The first triplet with a non-empty PV is returned. Works for any number of
    ''' triplets, and returns Nothing (leaving PV unchanged) when the list is empty.
    ''' </summary>
    Public Function FindSingleTripletPV2() As SudokuTriplet

        Dim myORPV As PV
        Dim myTotalORPV As PV
        Dim mySudokuTriplet As SudokuTriplet = Nothing
        Dim myTarget As SudokuTriplet = Nothing
        Dim myTripletEnumerator As List(Of SudokuTriplet).Enumerator = Me.GetEnumerator

        Do While myTripletEnumerator.MoveNext
            myTotalORPV = New PV("")
            mySudokuTriplet = myTripletEnumerator.Current
            Dim myTripletEnumerator2 As List(Of SudokuTriplet).Enumerator = Me.GetEnumerator

            Do While myTripletEnumerator2.MoveNext
                Dim myTriplet As SudokuTriplet = myTripletEnumerator2.Current
                If mySudokuTriplet Is myTriplet Then Continue Do
                myORPV = myTriplet.ORPV
                myTotalORPV = myTotalORPV Or myORPV ' The PV's of all other cells
            Loop

            Me.PV = mySudokuTriplet.ORPV And Not myTotalORPV
            If Me.PV.Count > 0 Then
                myTarget = mySudokuTriplet
                Exit Do
            End If
        Loop

        Return myTarget

    End Function

    ''' <summary>
    ''' Uses only the first three triplets and throws if fewer exist. When two of them have ORPVs
    ''' with Count 2 that are Equal, PV becomes that shared value and the remaining third triplet is
    ''' returned. Example: if items 0 and 1 match, item 2 is returned.
    ''' </summary>
    Public Function FindTrain() As SudokuTriplet
        ' case 3:sudoku

        Dim myORPV1, myORPV2, myORPV3 As PV
        Dim myTarget As SudokuTriplet

        myORPV1 = Item(0).ORPV
        myORPV2 = Item(1).ORPV
        myORPV3 = Item(2).ORPV
        myTarget = New SudokuTriplet

        If myORPV1.Count = 2 And myORPV2.Count = 2 And myORPV1.Equals(myORPV2) Then
            Me.PV = myORPV1
            Return Item(2)
        End If
        If myORPV2.Count = 2 And myORPV3.Count = 2 And myORPV2.Equals(myORPV3) Then
            Me.PV = myORPV2
            Return Item(0)
        End If
        If myORPV3.Count = 2 And myORPV1.Count = 2 And myORPV3.Equals(myORPV1) Then
            Me.PV = myORPV3
            Return Item(1)
        End If

        ' The no-match result is a new empty triplet rather than Nothing, and PV is left as it
        ' was.
        Return myTarget

    End Function

    ''' <summary>
    ''' The fixed three-triplet form of FindSingleTripletPV2: each triplet in turn is tested against
    ''' the Or of the other two, and the first with a non-empty result is returned.
    ''' </summary>
    Public Function FindSingleTripletPV() As SudokuTriplet

        '   Case 2: see the documentation in btncmdPencilSingle_Sudoku.pdf
        Dim myORPV1, myORPV2, myORPV3 As PV
        Dim mySudokuTriplet As SudokuTriplet = Nothing

        myORPV1 = Item(0).ORPV
        myORPV2 = Item(1).ORPV
        myORPV3 = Item(2).ORPV
        '
        mySudokuTriplet = Nothing

        Me.PV = (myORPV1 And Not (myORPV2 Or myORPV3))
        If Me.PV.Count > 0 Then Return Item(0)
        Me.PV = (myORPV2 And Not (myORPV1 Or myORPV3))
        If Me.PV.Count > 0 Then Return Item(1)
        Me.PV = (myORPV3 And Not (myORPV1 Or myORPV2))
        If Me.PV.Count > 0 Then Return Item(2)

        ' Reached only when all three tests are empty. The method returns Nothing, and PV keeps
        ' the third test's empty result.
        Return mySudokuTriplet

    End Function

End Class 'SudokuTripletList
