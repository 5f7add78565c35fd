''' <summary>
''' Solves the board by backtracking, then hands out the solution one cell per EliminateNext call.
''' SolveByIteration walks the empty cells in board order and gives each the first character of its
''' game-rule candidates, removing that value so a later step back tries the next one. A cell with
''' none left is cleared and the previous cell is retried. Success copies every cell value into
''' CellValueSolved and clears the board; failure shows a message. EliminateNext fills the first
''' empty cell having a solved value and strikes that value from empty buddies in its row, column
''' and block.
''' </summary>
Public Class MethodIteration
    Implements ISudokuSolutionMethod
    Private myActive As Boolean
    Private mySudokuBoard As SudokuBoard

    Private myHasBeenExecuted As Boolean
    Private Property hasBeenExecuted() As Boolean Implements ISudokuSolutionMethod.hasBeenExecuted
        Get
            Return myHasBeenExecuted
        End Get
        Set(ByVal value As Boolean)
            myHasBeenExecuted = value
        End Set
    End Property

    Private amGenerating As Boolean

    Sub New(ByVal myBoard As SudokuBoard)
        mySudokuBoard = myBoard
    End Sub

    Public Function SolveByIteration() As Boolean
        Dim CellValue As String
        Dim Success As Boolean = False
        mySudokuBoard.Clear()
        Dim CellsArray As New List(Of SudokuCell)
        Dim nCount As Integer = -1
        Dim myCell As SudokuCell
        For Each myCell In mySudokuBoard.Cells
            If myCell.isEmpty Then
                CellsArray.Add(myCell)
            End If
        Next myCell
Solve:
        If nCount <= CellsArray.Count - 2 Then
            nCount = nCount + 1
            myCell = CellsArray(nCount)
            myCell.PossibleValues = myCell.PossibleValuesGameRules()
            Do While myCell.PossibleValues.Count = 0
                '  no PVs left for this cell; need to go back
                myCell.Clear()
                If nCount >= 1 Then
                    myCell = CellsArray(nCount - 1)
                    nCount = nCount - 1
                Else
                    '  puzzle can not be solved
                    '  let the user know and terminate the solution process
                    MsgBox("Puzzle can't be solved")
                    GoTo EndPoint
                End If
            Loop
            CellValue = myCell.PossibleValues.ToString.Chars(0)
            With myCell
                .PossibleValues = .PossibleValues.Remove(CellValue)
                .CellValue = CellValue
            End With
            GoTo Solve
        Else
            '  all cells have values - we have a solution
            Success = True
            ' Every cell is copied, givens included. The cells filled here are emptied again, so
            ' that EliminateNext can reveal them.
            CopyToCellValueSolved()
            mySudokuBoard.Clear()
        End If
EndPoint:
        Return Success
    End Function

    Private Sub CopyToCellValueSolved()
        For Each myCell As SudokuCell In mySudokuBoard.Cells
            myCell.CellValueSolved = myCell.CellValue
        Next
    End Sub

    Public Property Active() As Boolean Implements ISudokuSolutionMethod.Active
        Get
            Return ModuleMain.Globals.Active_MethodIteration
        End Get
        Set(ByVal Value As Boolean)
            ModuleMain.Globals.Active_MethodIteration = Value
        End Set
    End Property

    Public Property Difficulty As Integer Implements ISudokuSolutionMethod.Difficulty
        Get
            Return ModuleMain.Globals.Difficulty_MethodIteration
        End Get
        Set(ByVal Value As Integer)
            ModuleMain.Globals.Difficulty_MethodIteration = Value
        End Set
    End Property

    Public Function EliminateNext() As SudokuStep Implements ISudokuSolutionMethod.EliminateNext
        Dim mySudokuStep As SudokuStep = Nothing

        If Not Active Then
            Exit Function
        End If
        Dim myAffectedCell As SudokuAffectedCell = Nothing

        Dim myStep As New SudokuStep

        If Me.SudokuBoard.SudokuBoardControl Is Nothing Then
            amGenerating = True
        Else
            amGenerating = False
        End If

        For Each myCell As SudokuCell In mySudokuBoard.Cells
            If myCell.isEmpty And Not String.IsNullOrEmpty(myCell.CellValueSolved) Then
                myStep.LastDifficulty = Difficulty
                myAffectedCell = New SudokuAffectedCell
                myAffectedCell.Cell = myCell
                myAffectedCell.PreviousValue = myCell.CellValue
                myAffectedCell.NewValue = myCell.CellValueSolved
                myAffectedCell.PreviousPV = myCell.PossibleValues
                myCell.PossibleValues = New PV(myCell.CellValueSolved)
                myAffectedCell.NewPV = myCell.PossibleValues
                myStep.AffectedCells.Add(myAffectedCell)
                If Not amGenerating Then
                    myStep.Heading = Name
                    myStep.Text = myCell.ToString & " Solved by Iteration.  "
                    myStep.Hint = "This puzzle can only be solved by iteration.  "
                    myStep.Hint &= "Please look at View=>Options and make sure that all Solution methods are switched on.  "
                    myStep.Hint &= "Alternatively, please load a different puzzle that <em>can</em> be solved by logic only.  "
                    myStep.Hint &= WebSnippets.LinkOpenBrowser(ModuleMain.Globals.SudokuHelpDirectory, HelpPage, "See Help")
                End If
                myCell.CellValue = myAffectedCell.NewValue
                CheckBuddies(myCell, myStep, myCell.CellValue)

                mySudokuStep = myStep
                Exit For
            End If
        Next
        Return mySudokuStep
    End Function

    Public Property Name() As String Implements ISudokuSolutionMethod.Name
        Get
            Return "Iteration"
        End Get
        Set(ByVal Value As String)

        End Set
    End Property

    Public Property SudokuBoard() As SudokuBoard Implements ISudokuSolutionMethod.SudokuBoard
        Get
            Return mySudokuBoard
        End Get
        Set(ByVal value As SudokuBoard)
            mySudokuBoard = value
        End Set
    End Property

    Private Sub CheckBuddies(ByVal myCell As SudokuCell, ByVal myStep As SudokuStep, ByVal myCellValue As String)
        CheckBuddiesRCB(myCell, myStep, myCell.Row, myCellValue)
        CheckBuddiesRCB(myCell, myStep, myCell.Column, myCellValue)
        CheckBuddiesRCB(myCell, myStep, myCell.Block, myCellValue)
    End Sub

    Private Sub CheckBuddiesRCB(ByVal myCellRef As SudokuCell, ByVal myStep As SudokuStep, ByVal myRCB As SudokuCellList, ByVal myCellValue As String)
        Dim myAffectedCell As SudokuAffectedCell
        For Each myCell As SudokuCell In myRCB
            If Not myCell Is myCellRef And myCell.isEmpty Then
                If myCell.PossibleValues.Contains(myCellValue) Then
                    myAffectedCell = New SudokuAffectedCell
                    myAffectedCell.PreviousPV = myCell.PossibleValues
                    myCell.PossibleValues = myCell.PossibleValues.Remove(myCellValue)
                    myAffectedCell.NewPV = myCell.PossibleValues
                    myAffectedCell.Cell = myCell
                    myStep.AffectedCells.Add(myAffectedCell)
                End If
            End If
        Next
    End Sub

    Public Overridable Function HelpPage() As String
        Return "help_iteration.php"
    End Function
End Class
