''' <summary>
''' Recomputes each empty cell's possible values from the game rules and records every difference as
''' one solving step. It also offers three pencil-mark commands: fill all, clear all, and fill only
''' the values the rules allow. Each method changes the cells of the constructor's board directly
''' and returns a step holding every changed cell's previous and new possible values, so the change
''' can be shown or replayed. Active and Difficulty read and write Globals, so every instance shares
''' them. Time spent in EliminateNext adds up in the first slot of myExecutionTimes, which
''' ExecutionTimes reports.
''' </summary>
Public Class MethodGameRules
    Implements ISudokuSolutionMethod

    Private mySudokuBoard As SudokuBoard
    Private myLength As Integer
    Private tBefore As Double
    Private tAfter As Double
    ''' <summary>
    ''' Two slots are declared, but only index 0 is ever written or read here.
    ''' </summary>
    Private myExecutionTimes(1) As Double
    Private myHasBeenExecuted As Boolean
    Private amGenerating As Boolean

    Public Sub New(ByVal myBoard As SudokuBoard)

        ' Save the reference and length
        mySudokuBoard = myBoard
        myLength = mySudokuBoard.LegalCharacters.Length

        ' This writes the shared Globals flag, so building any instance switches the method back
        ' on everywhere.
        Active = True
    End Sub

    Public Function EliminateNext() As SudokuStep Implements ISudokuSolutionMethod.EliminateNext
        Dim s As SudokuStep = Nothing

        ' Returning Nothing means no step, and callers then move on to another method.
        If Active = False Then
            Return s
        End If

        ' New Sudoku Step.  Since this step is performed once for every single cell at the very beginning we will only give it once.
        tBefore = DateAndTime.Timer
        Dim myAction As SudokuAffectedCell
        Dim myCell As SudokuCell
        Dim myPVList As PV
        Dim myStep As New SudokuStep
        Dim amGenerating As Boolean

        ' With no board control attached there is no display, so the explanatory text and hint are
        ' skipped to save work.
        If Me.SudokuBoard.SudokuBoardControl Is Nothing Then
            amGenerating = True
        Else
            amGenerating = False
        End If
        myStep.Heading = Name
        If amGenerating = False Then
            myStep.Text = "The rules of Sudoku state that each possible value 1-9 must only appear once in each row, column or 3x3 block.  " & _
             "We can therefore cross out certain possible values from each cell. " & LinkOpenBrowser(Globals.SudokuHelpDirectory, "help_game_rules.php", "See Help")
            myStep.LastDifficulty = Difficulty
            myStep.Hint = "Use the pencil marks and look at each element (i.e. row, block or column) "
            myStep.Hint &= "and cross out all values that already appear in the element. " & LinkOpenBrowser(Globals.SudokuHelpDirectory, "help_game_rules.php", "See Help")
        End If

        ' For each empty cell calculate the possible values according to the game rules and then compare them with those it has.
        For Each myCell In Me.SudokuBoard.Cells
            If myCell.isEmpty Then
                myPVList = myCell.PossibleValuesGameRules

                ' The list is replaced whenever it differs in any way, so values the rules allow
                ' but that were removed earlier come back as well.
                If Not myCell.PossibleValues.Equals(myPVList) Then

                    ' We found a cell where the PV is longer than it should be


                    ' Create the action
                    myAction = New SudokuAffectedCell
                    myAction.PreviousPV = myCell.PossibleValues
                    myAction.NewPV = myPVList
                    myAction.Cell = myCell
                    myStep.AffectedCells.Add(myAction)

                    ' Change the PV of the cell
                    myCell.PossibleValues = myPVList

                    ' All changed cells go into the one myStep, and s points to it only once a
                    ' cell has changed. For example, three changed cells give one step with three
                    ' affected cells, and no changes give Nothing.
                    s = myStep

                End If ' PV has been cropped
            End If ' cell is empty
        Next ' cell in all cell
        tAfter = DateAndTime.Timer
        ' The time adds up across calls instead of being reset.
        myExecutionTimes(0) += tAfter - tBefore

        Return s

    End Function

    Public Property Difficulty() As Integer Implements ISudokuSolutionMethod.Difficulty
        Get
            Return Globals.Difficulty_MethodGameRules
        End Get
        Set(ByVal value As Integer)
            Globals.Difficulty_MethodGameRules = value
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

    Public Property Active() As Boolean Implements ISudokuSolutionMethod.Active
        Get
            Return Globals.Active_MethodGameRules
        End Get
        Set(ByVal value As Boolean)
            Globals.Active_MethodGameRules = value
        End Set
    End Property

    Public Property Name() As String Implements ISudokuSolutionMethod.Name
        Get
            Return "Game Rules"
        End Get
        Set(ByVal value As String)

        End Set
    End Property

    Public Function ExecutionTimes() As String
        ' Return a string containing all execution times.
        Return "MehtodGameRules: Execution Time =" & myExecutionTimes(0) & vbCrLf
    End Function

    ''' <summary>
    ''' Returns a step even when nothing changed, with an empty AffectedCells list. Heading
    ''' UserInput and difficulty 0 mark it as a user action, not a solving method.
    ''' </summary>
    Public Function SetAllPencilMarks() As SudokuStep
        ' This function sets all the possible values to all the empty cells.
        Dim s As New SudokuStep
        Dim myCell As SudokuCell
        Dim myPV As PV
        Dim myAct As SudokuAffectedCell

        s.Heading = Globals.UserInput
        s.Text = "Set All Pencil Marks"
        s.LastDifficulty = 0

        For Each myCell In Me.SudokuBoard.Cells
            If myCell.isEmpty Then
                ' A new PV is made for each cell, so no two cells are given the same instance.
                myPV = New PV(PV.NewTypeEnum.All)
                ' Cells that already have every value are skipped, so the step lists only real
                ' changes.
                If Not myCell.PossibleValues.Equals(myPV) Then
                    myAct = New SudokuAffectedCell
                    myAct.PreviousPV = myCell.PossibleValues
                    myAct.NewPV = myPV
                    myAct.Cell = myCell
                    s.AffectedCells.Add(myAct)
                    myCell.PossibleValues = myPV
                End If
            End If
        Next

        Return s
    End Function

    Public Function DeleteAllPencilMarks() As SudokuStep
        ' This function removes all the possible values from all the empty cells.
        Dim s As New SudokuStep
        Dim myCell As SudokuCell
        Dim myPV As PV
        Dim myAct As SudokuAffectedCell

        s.Heading = Globals.UserInput
        s.Text = "Delete all Pencil Marks"
        s.LastDifficulty = 0

        For Each myCell In Me.SudokuBoard.Cells
            If myCell.isEmpty Then
                ' Filled cells are left alone; only empty cells lose their marks.
                myPV = New PV(PV.NewTypeEnum.None)
                If Not myCell.PossibleValues.Equals(myPV) Then
                    myAct = New SudokuAffectedCell
                    myAct.PreviousPV = myCell.PossibleValues
                    myAct.NewPV = myPV
                    myAct.Cell = myCell
                    s.AffectedCells.Add(myAct)
                    myCell.PossibleValues = myPV
                End If
            End If
        Next


        Return s
    End Function

    Public Function SetOnlyValidPencilMarks() As SudokuStep
        ' This function sets only the possible values to all the empty cells according to what the game rules allow
        Dim s As New SudokuStep
        Dim myCell As SudokuCell
        Dim myPV As PV
        Dim myAct As SudokuAffectedCell

        s.Heading = Globals.UserInput
        s.Text = "Set only Valid Pencil Marks"
        s.LastDifficulty = 0

        For Each myCell In Me.SudokuBoard.Cells
            If myCell.isEmpty Then
                myPV = New PV(PV.NewTypeEnum.All)
                ' All And the rules list keeps only rule-allowed legal values. Unlike
                ' EliminateNext, this always returns a step, even one with no changes.
                myPV = myPV And myCell.PossibleValuesGameRules
                If Not myCell.PossibleValues.Equals(myPV) Then
                    myAct = New SudokuAffectedCell
                    myAct.PreviousPV = myCell.PossibleValues
                    myAct.NewPV = myPV
                    myAct.Cell = myCell
                    s.AffectedCells.Add(myAct)
                    myCell.PossibleValues = myPV
                End If
            End If
        Next

        Return s
    End Function

    ''' <summary>
    ''' Only stores the flag; none of this class's methods reads it.
    ''' </summary>
    Private Property hasBeenExecuted() As Boolean Implements ISudokuSolutionMethod.hasBeenExecuted
        Get
            hasBeenExecuted = myHasBeenExecuted
        End Get
        Set(ByVal value As Boolean)
            myHasBeenExecuted = value
        End Set
    End Property

End Class
