' Finds the first empty cell, in board order, that has exactly one candidate. It sets the cell to
' that value, removes the value from empty cells in its row, column and block, and records each
' change in the returned step. Without a SudokuBoardControl, buddy changes are still made but not
' recorded or explained. Otherwise the text adds one sentence per excluded value, naming a buddy
' cell that holds the value when one is found. That buddy is sought in the first of row, column or
' block whose game-rule candidates lack the value.
Partial Public Class MethodNakedSingle
    Implements ISudokuSolutionMethod
    Private myActive As Boolean
    Private mySudokuBoard As SudokuBoard
    Private amGenerating As Boolean

    Sub New(ByVal myBoard As SudokuBoard)
        Me.SudokuBoard = myBoard
    End Sub


    Public Property Difficulty() As Integer Implements ISudokuSolutionMethod.Difficulty
        Get
            Return ModuleMain.Globals.Difficulty_MethodNakedSingle
        End Get
        Set(ByVal Value As Integer)
            ModuleMain.Globals.Difficulty_MethodNakedSingle = Value
        End Set
    End Property

    Public Function EliminateNext() As SudokuStep Implements ISudokuSolutionMethod.EliminateNext
        Dim mySudokuStep As SudokuStep = Nothing
        Dim nCell As Integer

        If Not Active Then
            Exit Function
        End If

        For nCell = 0 To mySudokuBoard.Cells.Count - 1
            Dim myCell As SudokuCell = mySudokuBoard.Cells(nCell)
            If myCell.isEmpty Then
                If myCell.PossibleValues.Count = 1 Then
                    mySudokuStep = CellFound(myCell)
                    Exit For
                End If
            End If
        Next nCell
        Return mySudokuStep
    End Function

    ''' <summary>
    ''' Sets the cell to its only possible value and removes that value from its buddies.
    ''' </summary>
    Private Function CellFound(ByVal myCell As SudokuCell) As SudokuStep
        Dim myStep As New SudokuStep
        Dim myAffectedCell As New SudokuAffectedCell
        Dim myValue As String = myCell.PossibleValues.ToString

        amGenerating = mySudokuBoard.SudokuBoardControl Is Nothing
        myStep.LastDifficulty = Difficulty
        myAffectedCell.Cell = myCell
        myAffectedCell.PreviousValue = myCell.CellValue
        myAffectedCell.NewValue = myValue
        myAffectedCell.PreviousPV = myCell.PossibleValues
        myAffectedCell.NewPV = myCell.PossibleValues
        myStep.AffectedCells.Add(myAffectedCell)
        If Not amGenerating Then
            Dim myNotPV As PV = Not myCell.PossibleValues
            myStep.Heading = Name
            myStep.Text = "Cell " & myCell.ToString & " can only be set to " & myValue & ".  "
            For i As Short = 0 To myNotPV.Count - 1
                myStep.Text &= GetBuddyCellText(myAffectedCell, myNotPV, i) & "  "
            Next
            myStep.Hint = "Look at cell " & myCell.ToString & ".  Which values do its buddy cells leave it?  "
        End If
        myCell.CellValue = myValue
        CheckBuddies(myCell, myStep, myValue)
        Return myStep
    End Function

    Private Function GetBuddyCellText(ByVal myAffectedCell As SudokuAffectedCell, ByVal myNotPV As PV, ByVal i As Short) As String
        Dim myReferenceCell As SudokuCell = Nothing
        Dim Value As Char = myNotPV.ToString.Chars(i)
        GetBuddyCellText = "Cell " & myAffectedCell.Cell.ToString & " can not be set to " & Value
        myReferenceCell = FindBuddyCellWithValue(myAffectedCell.Cell, Value)
        If Not myReferenceCell Is Nothing Then
            GetBuddyCellText = GetBuddyCellText & " because buddy cell " & myReferenceCell.ToString & " already has this value."
        End If
    End Function

    Private Function FindBuddyCellWithValue(ByVal myReferenceCell As SudokuCell, ByVal myValue As Char) As SudokuCell
        FindBuddyCellWithValue = Nothing
        If Not myReferenceCell.Row.PossibleValuesGameRules.Contains(myValue) Then
            Return FindBuddyCellWithValue(myReferenceCell.Row, myValue)
        End If
        If Not myReferenceCell.Column.PossibleValuesGameRules.Contains(myValue) Then
            Return FindBuddyCellWithValue(myReferenceCell.Column, myValue)
        End If
        If Not myReferenceCell.Block.PossibleValuesGameRules.Contains(myValue) Then
            Return FindBuddyCellWithValue(myReferenceCell.Block, myValue)
        End If
    End Function
    Private Function FindBuddyCellWithValue(ByVal myReferenceCellList As SudokuCellList, ByVal myValue As Char) As SudokuCell
        FindBuddyCellWithValue = Nothing
        For Each myCell As SudokuCell In myReferenceCellList
            If myCell.CellValue.Equals(myValue) Then
                Return myCell
            End If
        Next
    End Function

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
            Return ModuleMain.Globals.Active_MethodNakedSingle
        End Get
        Set(ByVal Value As Boolean)
            ModuleMain.Globals.Active_MethodNakedSingle = Value
        End Set
    End Property

    Public Property Name() As String Implements ISudokuSolutionMethod.Name
        Get
            Return "Naked Single"
        End Get
        Set(ByVal Value As String)

        End Set
    End Property

    Private Sub CheckBuddies(ByVal myCell As SudokuCell, ByVal myStep As SudokuStep, ByVal myCellValue As String)
        CheckBuddiesRCB(myCell, myStep, myCell.Row, myCellValue)
        CheckBuddiesRCB(myCell, myStep, myCell.Column, myCellValue)
        CheckBuddiesRCB(myCell, myStep, myCell.Block, myCellValue)
    End Sub

    Private Sub CheckBuddiesRCB(ByVal myCellRef As SudokuCell, ByVal myStep As SudokuStep, ByVal myRCB As SudokuCellList, ByVal myCellValue As String)
        Dim myAffectedCell As SudokuAffectedCell = Nothing

        For Each myCell As SudokuCell In myRCB
            If Not myCell Is myCellRef And myCell.isEmpty Then
                If myCell.PossibleValues.Contains(myCellValue) Then
                    If Not amGenerating Then
                        myAffectedCell = New SudokuAffectedCell
                        myAffectedCell.PreviousPV = myCell.PossibleValues
                    End If
                    myCell.PossibleValues = myCell.PossibleValues.Remove(myCellValue)
                    If Not amGenerating Then
                        myAffectedCell.NewPV = myCell.PossibleValues
                        myAffectedCell.Cell = myCell
                        myStep.AffectedCells.Add(myAffectedCell)
                    End If
                End If
            End If
        Next
    End Sub

    Private myHasBeenExecuted As Boolean
    Public Property hasBeenExecuted() As Boolean Implements ISudokuSolutionMethod.hasBeenExecuted
        Get
            Return myHasBeenExecuted
        End Get
        Set(ByVal value As Boolean)
            myHasBeenExecuted = value
        End Set
    End Property
End Class
