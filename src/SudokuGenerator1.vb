''' <summary>
''' Builds Sudoku puzzles and saves the ones still needed for each difficulty. Generate places
''' random starting values in pairs of cells that mirror each other through the centre, keeping a
''' DL_Board in step through SetValue and ClearValue. It stops when DL_Board.Solve returns 1, backs
''' off when it returns 0 and otherwise adds another pair. GenerateAndSave then runs the
''' SudokuSolver over the board and writes the puzzle under the highest difficulty used if that
''' difficulty still needs files. GenerateLots repeats this until Enabled is turned off, and the
''' saved-file counts start from the XML files already on disk.
''' </summary>
Public Class SudokuGenerator1
    Private myPuzzleShortDirectoryName As String
    ''' <summary>
    ''' Cap on saved files per difficulty, checked by MoreFilesNeeded.
    ''' </summary>
    Private myFilesKeep As Integer
    Private mySudokuboard As SudokuBoard
    Private mySudokuSolver As SudokuSolver
    ''' <summary>
    ''' Both count arrays are sized NumSolutionMethods + 1 and indexed by difficulty, so a
    ''' difficulty must be in 0 to NumSolutionMethods.
    ''' </summary>
    Private myNumPuzzlesDiscarded() As Integer
    Private myNumPuzzlesSaved() As Integer
    ''' <summary>
    ''' Holds the same starting values as the board, kept in step by SetNextPair and RemoveCell.
    ''' Generate reads its Solve result after each change.
    ''' </summary>
    Private myDL_Board As DL_Board

    ''' <summary>
    ''' Cells where the value has been removed but not added to the list of unique solved puzzle. (Restore the value when we are searching for a new puzzle.)
    ''' </summary>
    Private myEmptyCells As New SudokuCellList

    ''' <summary>
    ''' StartingCells: cells that have a starting Value in the Sudoko Puzzle found in the file. 
    '''                     (If there are any empty cells in this list, they are discarded.)
    ''' </summary>
    Private myStartingCells As New SudokuCellList

    ''' <summary>
    ''' Checked before each pass of GenerateLots; setting it False stops the loop after the current
    ''' puzzle.
    ''' </summary>
    Private myEnabled As Boolean
    Private myFileSavedLongName As String
    Private mySudokuStep As SudokuStep
    Private myDifficultySaved As Integer

    Public Event SudokuBoardSaved(ByVal myFileName As String)

    ''' <summary>
    ''' Randomize seeds Rnd, which GetNextValue and SetNextPair use. The solver must exist before
    ''' the arrays are sized, because NumSolutionMethods reads it; UpdateNumPuzzlesSaved then fills
    ''' the counts from disk.
    ''' </summary>
    Public Sub New(ByVal argPuzzleShortDirectoryName As String, ByVal argFilesKeep As Integer)
        Randomize()
        myPuzzleShortDirectoryName = argPuzzleShortDirectoryName
        myFilesKeep = argFilesKeep
        mySudokuboard = New SudokuBoard
        myDL_Board = New DL_Board(mySudokuboard)
        mySudokuSolver = New SudokuSolver(mySudokuboard, Nothing)
        ReDim myNumPuzzlesDiscarded(NumSolutionMethods)
        ReDim myNumPuzzlesSaved(NumSolutionMethods)
        myEnabled = True
        UpdateNumPuzzlesSaved()
    End Sub
    Friend Property StartingCells() As SudokuCellList
        Get
            Return myStartingCells
        End Get
        Set(ByVal Value As SudokuCellList)
            myStartingCells = Value
        End Set
    End Property
    Friend Property EmptyCells() As SudokuCellList
        Get
            Return myEmptyCells
        End Get
        Set(ByVal Value As SudokuCellList)
            myEmptyCells = Value
        End Set
    End Property
    Friend Property DL_Board() As DL_Board
        Get
            Return myDL_Board
        End Get
        Set(ByVal Value As DL_Board)
            myDL_Board = Value
        End Set
    End Property
    Friend Property SudokuBoard() As SudokuBoard
        Get
            Return mySudokuboard
        End Get
        Set(ByVal Value As SudokuBoard)
            mySudokuboard = Value
        End Set
    End Property

    ''' <summary>
    ''' Raises SudokuBoardSaved after every attempt, even when the name is empty. DoEvents lets
    ''' handlers run between puzzles, which is where Enabled can be turned off.
    ''' </summary>
    Public Overridable Sub GenerateLots()
        Dim myFileSaved As String
        Dim timeFrom As Double
        Dim timeElapsedTotal As Double = DateAndTime.Timer
        Do While Enabled
            timeFrom = DateAndTime.Timer
            myFileSaved = GenerateAndSave()
            Dim timeElapsed As Double = DateAndTime.Timer - timeFrom

            RaiseEvent SudokuBoardSaved(myFileSaved)
            Application.DoEvents()
        Loop
    End Sub
    Public Overridable Function GenerateAndSave() As String
        Dim timer As New SudokuTimer
        Dim myGeneratedBoard As SudokuBoard = Generate()
        timer.PrintTimer("Generate", 30)
        If (myGeneratedBoard Is Nothing = False) Then
            timer.Reset()
            ' The solver works on mySudokuboard, the same object Generate returned. The step's
            ' MaxDifficulty chooses the save directory.
            mySudokuStep = mySudokuSolver.EliminateAll
            timer.PrintTimer("EliminateAll", 30)
            timer.Reset()
            myGeneratedBoard.Clear()
            timer.PrintTimer("Clear", 30)
            timer.Reset()
            ' A puzzle that is not saved returns "", not the name of the last file saved.
            FileSaved = ""
            If (mySudokuStep Is Nothing) = False Then
                SaveSudokuBoardIfKeeper(mySudokuStep.MaxDifficulty)
            End If
            timer.PrintTimer("SaveSudokuBoardIfKeeper", 30)
            Return FileSaved
        Else
            Return ""
        End If
    End Function
    ''' <summary>
    ''' Resets both boards, marks every cell as empty and none as starting, and then tries pairs of
    ''' cells until DL_Board.Solve returns 1.
    ''' </summary>
    Public Overridable Function Generate() As SudokuBoard
        mySudokuboard.ClearAll()
        myDL_Board.ClearAll()
        '' The solved SudokuBoard
        Dim myFirstSudokuBoard As SudokuBoard = Nothing
        Dim i As Integer
        Dim MAX_LOOPS As Integer = 500
        myEmptyCells = New SudokuCellList
        myEmptyCells.AddRange(mySudokuboard.Cells)
        myStartingCells = New SudokuCellList
        ' With i running 0 to MAX_LOOPS there are 501 passes. More than 45 starting cells, or
        ' running out of passes, ends the search with Nothing.
        For i = 0 To MAX_LOOPS
            If (myStartingCells.Count() > 45) Then Exit For
            Dim solved As Integer = myDL_Board.Solve(True)
            Select Case solved
                Case 1
                    ' The live board itself is returned, not a copy.
                    myFirstSudokuBoard = mySudokuboard
                    Exit For
                Case 0
                    ' Backs off the last placement. A centre cell (4,4) is its own mirror and was
                    ' placed alone, so only it is removed; otherwise the two last starting cells
                    ' are removed. With fewer than two starting cells the search ends with
                    ' Nothing.
                    If (myStartingCells.Count < 2) Then
                        Exit For
                    End If

                    Dim myCell1 As SudokuCell = myStartingCells.Item(myStartingCells.Count - 1)
                    RemoveCell(myCell1)
                    If (myCell1.IROW = 4) And (myCell1.ICOL = 4) Then
                    Else
                        myCell1 = myStartingCells.Item(myStartingCells.Count - 1)
                        RemoveCell(myCell1)
                    End If
                Case Else
                    ' Adds another mirrored pair; the returned pair is not used here.
                    Dim myPair As SudokuPair = SetNextPair()
            End Select


        Next
        Return myFirstSudokuBoard
    End Function

    ''' <summary>
    ''' Returns a random entry of the cell's game-rule PV, which callers treat as zero-based by
    ''' storing CellValue as value + 1. A PV with one entry or none gives -1, so such a cell is
    ''' never given a value.
    ''' </summary>
    Friend Overridable Function GetNextValue(ByVal myCell As SudokuCell) As Integer
        Dim nextValue As Integer
        If myCell.PossibleValuesGameRules.Count <= 1 Then Return -1
        Dim index As Integer = Int(Rnd() * myCell.PossibleValuesGameRules.Count)
        nextValue = myCell.PossibleValuesGameRules(index)
        Return nextValue
    End Function

    ''' <summary>
    ''' Chooses a random empty cell and its mirror through the centre, so row r, column c pairs with
    ''' row 8 - r, column 8 - c; for example, (1,2) pairs with (7,6). A value is picked for each
    ''' cell and recorded on the board and on the DL_Board. If either cell gives -1, the function
    ''' returns Nothing.
    ''' </summary>
    Private Function SetNextPair() As SudokuPair
        Dim index As Integer
        Dim myCell1 As SudokuCell
        Dim myCell2 As SudokuCell
        Dim myPair As SudokuPair = Nothing
        Dim valueCell1 As Integer
        Dim valueCell2 As Integer
        Dim iMirrorRow As Integer, iMirrorCol As Integer
        Do While myPair Is Nothing
            ' Int(Rnd() * Count) falls in 0 to Count - 1 when the list is not empty.
            index = Int(Rnd() * myEmptyCells.Count())
            myCell1 = myEmptyCells.Item(index)
            iMirrorRow = 8 - myCell1.IROW
            iMirrorCol = 8 - myCell1.ICOL
            myCell2 = mySudokuboard.Cell(iMirrorRow, iMirrorCol)


            valueCell1 = GetNextValue(myCell1)
            valueCell2 = GetNextValue(myCell2)
            If (valueCell1 >= 0) And (valueCell2 >= 0) Then
                myPair = New SudokuPair
                myStartingCells.Add(myCell1)
                myEmptyCells.RemoveAt(index)
                ' The board stores one-based values, while DL_Board is given the zero-based value.
                myCell1.CellValue = valueCell1 + 1
                myCell1.isStartingValue = True
                myDL_Board.SetValue(myCell1.IROW, myCell1.ICOL, valueCell1)

                myPair.Add(myCell1)

                ' The centre cell is its own mirror, so it is added only once.
                If (myCell1 Is myCell2 = False) Then

                    myStartingCells.Add(myCell2)
                    myEmptyCells.Remove(myCell2)
                    myCell2.CellValue = valueCell2 + 1
                    myCell2.isStartingValue = True

                    myDL_Board.SetValue(myCell2.IROW, myCell2.ICOL, valueCell2)
                    myPair.Add(myCell2)
                End If

            Else
                If (valueCell1 < 0) Or (valueCell2 < 0) Then
                    myPair = Nothing
                    Exit Do
                Else

                    myPair = Nothing

                End If

            End If

        Loop
        Return myPair
    End Function
    ''' <summary>
    ''' Undoes one placement in all three records: the cell's value, the starting and empty lists,
    ''' and the DL_Board. A Nothing cell is ignored.
    ''' </summary>
    Friend Overridable Sub RemoveCell(ByVal myCell As SudokuCell)
        If (myCell Is Nothing) = False Then
            myCell.Clear()
            myCell.isStartingValue = False
            myStartingCells.Remove(myCell)
            myEmptyCells.Add(myCell)
            myDL_Board.ClearValue(myCell.IROW, myCell.ICOL)
        End If
    End Sub
    ''' <summary>
    ''' Returns the number of puzzles of Difficulty "myDifficulty".
    ''' </summary>
    ''' <remarks>1 <= myDifficulty <= NumDifficultyTypes</remarks>
    Default Public Property NumPuzzlesSaved(ByVal myDifficulty As Integer) As Integer
        Get
            Return myNumPuzzlesSaved(myDifficulty)
        End Get
        Set(ByVal Value As Integer)
            myNumPuzzlesSaved(myDifficulty) = Value
        End Set
    End Property
    Public Property NumPuzzlesDiscarded(ByVal myDifficulty As Integer) As Integer
        Get
            Return myNumPuzzlesDiscarded(myDifficulty)
        End Get
        Set(ByVal Value As Integer)
            myNumPuzzlesDiscarded(myDifficulty) = Value
        End Set
    End Property
    ''' <summary>
    ''' Also the top index of both count arrays.
    ''' </summary>
    Public ReadOnly Property NumSolutionMethods() As Integer
        Get
            Return mySudokuSolver.SolutionMethods.Count
        End Get
    End Property
    ''' <summary>
    ''' Counts the *.xml files in each solution method's difficulty directory. Methods that share a
    ''' difficulty write the same directory's count to the same slot.
    ''' </summary>
    Public Sub UpdateNumPuzzlesSaved()
        Dim myPath As String
        Dim myList As List(Of ISudokuSolutionMethod).Enumerator = mySudokuSolver.SolutionMethods.GetEnumerator
        Dim myCount As Integer
        Do While myList.MoveNext
            Dim myDifficulty As Integer = myList.Current.Difficulty
            myPath = GetDifficultyDirectory(myDifficulty)
            myCount = CountFiles(myPath, "*.xml")
            NumPuzzlesSaved(myDifficulty) = myCount
        Loop
    End Sub

    ''' <summary>
    ''' Returns the name of the first solver method with this difficulty, or the fallback name when
    ''' none matches.
    ''' </summary>
    Public ReadOnly Property SolutionMethodName(ByVal myDifficulty As Integer) As String
        Get
            Dim solutionMethods As List(Of ISudokuSolutionMethod).Enumerator = mySudokuSolver.GetEnumerator
            Dim myName As String = "Unknown Solution Method"
            Do While solutionMethods.MoveNext
                If (solutionMethods.Current.Difficulty = myDifficulty) Then
                    myName = solutionMethods.Current.Name
                    Exit Do
                End If
            Loop
            Return myName
        End Get
    End Property

    Public Property Enabled() As Boolean
        Get
            Return myEnabled
        End Get
        Set(ByVal Value As Boolean)
            myEnabled = Value
        End Set
    End Property
    ''' <summary>
    ''' Saves only while MoreFilesNeeded holds, and otherwise counts a discard. The file name is the
    ''' starting-cell count, a 12-hour timestamp and the fractional milliseconds of Timer; for
    ''' example, a Timer of 123.4567 gives 456, written as "456".
    ''' </summary>
    Friend Function SaveSudokuBoardIfKeeper(ByVal myDifficulty As Integer) As Boolean
        If MoreFilesNeeded(myDifficulty) Then
            Dim myDirectoryName As String = GetDifficultyDirectory(myDifficulty)

            CreateDirectory(myDirectoryName)

            DifficultySaved = myDifficulty
            Dim milli As Double = DateAndTime.Timer
            milli = milli - Int(milli)
            milli = Int(milli * 1000)
            FileSaved = myDirectoryName & "\" & myStartingCells.Count & " " & Format(Now, "yyyy-MM-dd-hh-mm-ss ") & Format(milli, "000") & ".xml"

            mySudokuboard.WriteFile(FileSaved)
            NumPuzzlesSaved(myDifficulty) += 1
            Return True
        Else
            NumPuzzlesDiscarded(myDifficulty) += 1
            Return False
        End If
    End Function
    Public Property FileSaved() As String
        Get
            Return myFileSavedLongName
        End Get
        Set(ByVal Value As String)
            myFileSavedLongName = Value
        End Set
    End Property
    ''' <summary>
    ''' Me(myDifficulty) goes through the default property NumPuzzlesSaved. A count at or above
    ''' myFilesKeep means that difficulty is full.
    ''' </summary>
    Private ReadOnly Property MoreFilesNeeded(ByVal myDifficulty) As Boolean
        Get
            If Me(myDifficulty) >= myFilesKeep Then Return False
            Return True
        End Get
    End Property
    Public Property DifficultySaved() As Integer
        Get
            Return myDifficultySaved
        End Get
        Set(ByVal Value As Integer)
            myDifficultySaved = Value
        End Set
    End Property
    ''' <summary>
    ''' Number of starting cells now on the board, the same number that begins each saved file's
    ''' name.
    ''' </summary>
    Public ReadOnly Property NumCells() As Integer
        Get
            Return myStartingCells.Count
        End Get
    End Property
    Public Function GetPuzzleFileName(ByVal mySkillLevel As Integer) As String
        Return SudokuSolver.GetPuzzleFileName(mySkillLevel)
    End Function

    Private Function GetDifficultyDirectory(ByVal myDifficulty As Integer) As String
        Return SudokuSolver.GetDifficultyDirectory(myDifficulty)
    End Function
    Public Function LowestDifficultyThatRequiresMoreFiles() As Integer
        Dim i As Integer
        ' Compares against Globals.FilesKeep. Difficulties start at 1, so slot 0 is passed over. If
        ' every slot is full, the loop ends with i one past the upper bound, so six slots (0 to 5)
        ' return 6.
        For i = 1 To UBound(myNumPuzzlesSaved)
            If (myNumPuzzlesSaved(i) < Globals.FilesKeep) Then
                Return i
            End If
        Next
        Return i
    End Function
    Public ReadOnly Property SudokuSolver() As SudokuSolver
        Get
            Return mySudokuSolver
        End Get
    End Property


End Class
