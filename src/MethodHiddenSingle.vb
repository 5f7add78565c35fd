Partial Public Class MethodHiddenSingle
    Inherits MethodBaseValuePositions


    Private amGenerating As Boolean

    Public Sub New(ByVal myBoard As SudokuBoard)
        MyBase.New(myBoard)
    End Sub

    Public Overrides Property Difficulty() As Integer
        Get
            Return Globals.Difficulty_MethodHiddenSingle
        End Get
        Set(ByVal value As Integer)
            Globals.Difficulty_MethodHiddenSingle = value
        End Set
    End Property

    Public Overrides Function EliminateNext() As SudokuStep
        Dim s As SudokuStep

        If Not hasBeenExecuted Then
            InitValuePositions()
            hasBeenExecuted = True
        End If

        s = Nothing
        If Active = False Then
            Return s
        End If

        ' Rows
        s = EliminateRCB(Me.SudokuBoard.Rows)
        If Not s Is Nothing Then
            Return s
        End If

        ' Columns
        s = EliminateRCB(Me.SudokuBoard.Columns)
        If Not s Is Nothing Then
            Return s
        End If

        ' Blocks
        s = EliminateRCB(Me.SudokuBoard.Blocks)

        Return s
    End Function

    ''' <summary>
    ''' Returns the first hidden single, a value with exactly one possible position in a unit. The
    ''' loops are fixed at 9 units and 9 values.
    ''' </summary>
    Private Function EliminateRCB(ByVal myRows As List(Of SudokuCellList)) As SudokuStep
        Dim s As SudokuStep = Nothing
        Dim myRowIndex As Integer


        Dim myValue As Char
        Dim myRCBIndex As Integer
        Dim myStartRCBIndex As Integer = 0
        Dim myPVIndex As Integer
        Dim myStartPVIndex As Integer = 0
        Dim myRow As SudokuCellList
        Dim myCell As SudokuCell

        ' For all rows outer loop
        For myRCBIndex = myStartRCBIndex To 8
            myRow = myRows(myRCBIndex)

            ' For all other entries
            For myPVIndex = 0 To 8

                ' Don't skip an entry because of pvindex zero
                If myRCBIndex = myStartRCBIndex And myPVIndex = 0 Then
                    myPVIndex = myStartPVIndex
                End If

                Dim myValuePositions As PV
                myValuePositions = myRow.ValuePositions(myPVIndex)

                If myValuePositions.Count = 1 Then
                    ' Hey find which cell in the row it is
                    myRowIndex = myRow.ValuePositions(myPVIndex)(0)
                    myCell = myRow.Item(myRowIndex)
                    ' Only an empty cell can be set; a single position on a filled cell gives no
                    ' step.
                    If myCell.isEmpty Then
                        myValue = Me.SudokuBoard.LegalCharacters(myPVIndex)
                        s = CellFound(myRow, myCell, myValue)
                        Return s

                    End If
                End If

            Next
        Next

        Return s

    End Function

    ''' <summary>
    ''' Sets the only cell of the unit that can hold the value, and removes the value from its
    ''' buddies.
    ''' </summary>
    Private Function CellFound(ByVal myRow As SudokuCellList, ByVal myCell As SudokuCell, ByVal myValue As Char) As SudokuStep
        Dim myStep As New SudokuStep
        Dim myAffectedCell As New SudokuAffectedCell

        amGenerating = Me.SudokuBoard.SudokuBoardControl Is Nothing
        myStep.LastDifficulty = Difficulty
        myAffectedCell.Cell = myCell
        myAffectedCell.PreviousValue = myCell.CellValue
        myAffectedCell.NewValue = myValue
        myAffectedCell.PreviousPV = myCell.PossibleValues
        myAffectedCell.NewPV = New PV(myValue)
        myStep.AffectedCells.Add(myAffectedCell)
        If Not amGenerating Then
            myStep.Heading = Name
            myStep.Text = "In " & myRow.ToString & " the value " & myValue & " can only go in cell " & myCell.ToString & ".  "
            For Each myOtherCell As SudokuCell In myRow
                If Not myOtherCell Is myCell Then myStep.Text &= GetScanningText(myOtherCell, myValue) & "  "
            Next
            myStep.Hint = "Look at " & myRow.ToString & ".  Where can the value " & myValue & " go?  "
        End If
        myCell.PossibleValues = myAffectedCell.NewPV
        myCell.CellValue = myValue
        CheckBuddies(myCell, myStep, myValue)
        Return myStep
    End Function

    ''' <summary>
    ''' Builds an explanation of why a cell cannot take cValue. If no buddy holds the value, the
    ''' sentence ends without a reason.
    ''' </summary>
    Private Function GetScanningText(ByVal myCellinRCB As SudokuCell, ByVal cValue As Char) As String
        Dim myCellBuddy As SudokuCell = Nothing
        Dim s As String

        s = "Cell " & myCellinRCB.ToString & " can not be set to " & cValue
        If myCellinRCB.isFilled Then
            ' Found it was already solved
            s &= " because it is already set to " & myCellinRCB.CellValue & ".   "
        Else
            ' Found it because of another cell
            myCellBuddy = FindBuddyCellWithValue(myCellinRCB, cValue)
            If Not myCellBuddy Is Nothing Then
                s &= " because buddy cell " & myCellBuddy.ToString & " already has this value."

            End If
        End If
        Return s

    End Function

    ''' <summary>
    ''' Checks the row, then the column, then the block. The first unit whose rule-based candidates
    ''' lack the value is searched for the cell holding it. Returns Nothing if all three still allow
    ''' the value.
    ''' </summary>
    Private Function FindBuddyCellWithValue(ByVal myReferenceCell As SudokuCell, ByVal myValue As Char) As SudokuCell
        Dim myCellBuddy As SudokuCell = Nothing

        ' Try and find the cell with the same value in the same row, then col then block
        If myReferenceCell.Row.PossibleValuesGameRules.Contains(myValue) = False Then
            ' Oooh!  No more possible values for the Row.  The cell is already solved.  In this case we assume that some other method has changed the PVs so we are not certain we can find the PV.
            Return FindBuddyCellWithValue(myReferenceCell.Row, myValue)

        Else
            If myReferenceCell.Column.PossibleValuesGameRules.Contains(myValue) = False Then

                ' Oooh!  No more possible values for the Column.  The cell is already solved.  In this case we assume that some other method has changed the PVs so we are not certain we can find the PV.
                Return FindBuddyCellWithValue(myReferenceCell.Column, myValue)

            Else
                If myReferenceCell.Block.PossibleValuesGameRules.Contains(myValue) = False Then

                    ' Oooh!  No more possible values for the block.  The cell is already solved.  In this case we assume that some other method has changed the PVs so we are not certain we can find the PV.
                    Return FindBuddyCellWithValue(myReferenceCell.Block, myValue)

                End If
            End If
        End If

        Return myCellBuddy
    End Function

    ''' <summary>
    ''' Returns the first cell in the list whose value equals myValue, or Nothing.
    ''' </summary>
    Private Function FindBuddyCellWithValue(ByVal myReferenceCellList As SudokuCellList, ByVal myValue As Char) As SudokuCell
        Dim myCell As SudokuCell
        Dim myCellBuddy As SudokuCell = Nothing

        ' Try and find the cell with the same value in the list
        For Each myCell In myReferenceCellList
            If myCell.CellValue.Equals(myValue) Then
                myCellBuddy = myCell
                Exit For
            End If
        Next
        Return myCellBuddy
    End Function

    Public Overrides Property Name() As String
        Get
            Return "Hidden Single"
        End Get
        Set(ByVal value As String)

        End Set
    End Property

    ''' <summary>
    ''' Removes the value from empty buddies in the row, column and block. A cell shared by two of
    ''' these is visited twice, but the Contains check means it loses the value and is recorded only
    ''' once.
    ''' </summary>
    Private Sub CheckBuddies(ByVal myCell As SudokuCell, ByVal myStep As SudokuStep, ByVal myCellValue As String)

        CheckBuddiesRCB(myCell, myStep, myCell.Row, myCellValue)
        CheckBuddiesRCB(myCell, myStep, myCell.Column, myCellValue)
        CheckBuddiesRCB(myCell, myStep, myCell.Block, myCellValue)
    End Sub

    Private Sub CheckBuddiesRCB(ByVal myCellRef As SudokuCell, ByVal myStep As SudokuStep, ByVal myRCB As SudokuCellList, ByVal myCellValue As String)

        Dim myCellBuddy As SudokuCell
        Dim mySudokuAffectedCell As SudokuAffectedCell = Nothing
        ' Go through RCB to change possible values
        For Each myCellBuddy In myRCB
            If Not myCellBuddy Is myCellRef And myCellBuddy.isEmpty Then
                If myCellBuddy.PossibleValues.Contains(myCellValue) Then
                    ' OK this appeared to be a buddy:  delete the pv.
                    If amGenerating = False Then
                        mySudokuAffectedCell = New SudokuAffectedCell
                        mySudokuAffectedCell.PreviousPV = myCellBuddy.PossibleValues
                    End If
                    myCellBuddy.PossibleValues = myCellBuddy.PossibleValues.Remove(myCellValue)
                    If amGenerating = False Then
                        mySudokuAffectedCell.NewPV = myCellBuddy.PossibleValues
                        mySudokuAffectedCell.Cell = myCellBuddy
                        myStep.AffectedCells.Add(mySudokuAffectedCell)

                    End If
                End If
            End If
        Next
    End Sub

    Public Overrides Property Active() As Boolean
        Get
            Return Globals.Active_MethodHiddenSingle
        End Get
        Set(ByVal value As Boolean)
            Globals.Active_MethodHiddenSingle = value
        End Set
    End Property


End Class
