''' <summary>
''' Finds values in a row, column or block that can only go where it meets a second unit. Those
''' values are then removed from the other empty cells of that second unit.
''' </summary>
Public Class MethodIntersection
    Implements ISudokuSolutionMethod
    Private mySudokuBoard As SudokuBoard
    Private myLength As Integer
    Private myActive As Boolean
    ''' <summary>
    ''' Shared, so every instance of this class reads and writes one flag through hasBeenExecuted.
    ''' </summary>
    Private Shared myHasBeenExecuted As Boolean
    Private Property hasBeenExecuted() As Boolean Implements ISudokuSolutionMethod.hasBeenExecuted
        Get
            Return myHasBeenExecuted
        End Get
        Set(ByVal value As Boolean)
            myHasBeenExecuted = value
        End Set
    End Property

    ''' <summary>
    ''' Set at the start of each EliminateNext call. It is True when the board has no
    ''' SudokuBoardControl, and DeletePossibleValues then skips the heading, text and hint.
    ''' </summary>
    Private amGenerating As Boolean

    ''' <summary>
    ''' Assigning through the SudokuBoard property runs its setter, which builds the Intersections
    ''' tables. myLength must be read afterwards, because mySudokuBoard is only set inside that
    ''' setter.
    ''' </summary>
    Sub New(ByVal myBoard As SudokuBoard)
        Me.SudokuBoard = myBoard
        myLength = mySudokuBoard.LegalCharacters.Length
    End Sub

    ''' <summary>
    ''' Returns the first step found. It returns Nothing when the method is inactive or when none of
    ''' the four searches changes a cell.
    ''' </summary>
    Public Function EliminateNext() As SudokuStep Implements ISudokuSolutionMethod.EliminateNext
        Dim mySudokuStep As SudokuStep = Nothing
        If Not Active Then
            Exit Function
        End If
        If Me.SudokuBoard.SudokuBoardControl Is Nothing Then
            amGenerating = True
        Else
            amGenerating = False
        End If
        ' The four pairings are tried in a fixed order. Each one must match a pairing prepared in
        ' the SudokuBoard setter, since EliminateRCB reads only the Intersections entries built
        ' there.
        mySudokuStep = EliminateRCB(Me.SudokuBoard.Rows, SudokuCellListType.Block)

        If mySudokuStep Is Nothing Then
            mySudokuStep = EliminateRCB(Me.SudokuBoard.Blocks, SudokuCellListType.Row)
        End If

        If mySudokuStep Is Nothing Then
            mySudokuStep = EliminateRCB(Me.SudokuBoard.Columns, SudokuCellListType.Block)
        End If

        If mySudokuStep Is Nothing Then
            mySudokuStep = EliminateRCB(Me.SudokuBoard.Blocks, SudokuCellListType.Column)
        End If

        Return mySudokuStep
    End Function

    Public Property Difficulty() As Integer Implements ISudokuSolutionMethod.Difficulty
        Get
            Return ModuleMain.Globals.Difficulty_MethodIntersection
        End Get
        Set(ByVal Value As Integer)
            ModuleMain.Globals.Difficulty_MethodIntersection = Value
        End Set
    End Property

    Public ReadOnly Property Length() As Integer
        Get
            Return myLength
        End Get
    End Property

    Public Property SudokuBoard() As SudokuBoard Implements ISudokuSolutionMethod.SudokuBoard
        Get
            Return mySudokuBoard
        End Get
        Set(ByVal value As SudokuBoard)
            mySudokuBoard = value
            InitIntersections(mySudokuBoard.Rows, SudokuCellListType.Block)
            InitIntersections(mySudokuBoard.Blocks, SudokuCellListType.Row)
            InitIntersections(mySudokuBoard.Columns, SudokuCellListType.Block)
            InitIntersections(mySudokuBoard.Blocks, SudokuCellListType.Column)
        End Set
    End Property

    Private Function EliminateRCB(ByVal myRows As List(Of SudokuCellList), ByVal Type2 As SudokuCellListType) As SudokuStep
        Dim mySudokuStep As SudokuStep = Nothing
        ' The first unit's Type is used to name the first unit of every intersection found, so
        ' myRows must not be empty.
        Dim Type1 As SudokuCellListType = myRows(0).Type
        For Each myRCB As SudokuCellList In myRows
            Dim myTL As SudokuTripletList = myRCB.Intersections(Type2)
            ' A triplet picked here has its list's PV passed on as the values to strike from the
            ' rest of the Type2 unit.
            Dim myTriplet As SudokuTriplet = myTL.FindSingleTripletPV
            If Not myTriplet Is Nothing Then
                mySudokuStep = DeletePossibleValues(myTL.PV, myTriplet, Type1, Type2)
                ' A triplet whose removals change no cell gives Nothing, so the scan goes on with
                ' the next unit.
                If Not mySudokuStep Is Nothing Then
                    Return mySudokuStep
                End If
            End If
        Next
        Return mySudokuStep
    End Function

    Private Function DeletePossibleValues(ByVal myPV As PV, ByVal myTriplet As SudokuTriplet, ByVal Type1 As SudokuCellListType, ByVal Type2 As SudokuCellListType) As SudokuStep
        Dim myAffectedCell As SudokuAffectedCell = Nothing

        Dim myStep As New SudokuStep
        Dim myPrefix As String
        ' The result stays Nothing unless at least one cell loses a value, even though myStep
        ' already holds text.
        DeletePossibleValues = Nothing
        If Not amGenerating Then
            myStep.Heading = Name
            If myPV.Count <= 1 Then
                myPrefix = " is "
            Else
                myPrefix = " are "
            End If
            ' Both unit names come from the triplet's first cell: its unit of Type1 and its unit
            ' of Type2.
            myStep.Text &= "Possible Values " & myPV.ToString & myPrefix & "confined to the <em>Intersection</em> of " & myTriplet(0)(Type1).ToString & " and " & myTriplet(0)(Type2).ToString & ".  "

            myStep.Text &= WebSnippets.LinkOpenBrowser(ModuleMain.Globals.SudokuHelpDirectory, HelpPage, "See Help")

            myStep.Hint = "Look at cells " & myTriplet.ToString & ".  What do you notice?  "
            myStep.Hint &= WebSnippets.LinkOpenBrowser(ModuleMain.Globals.SudokuHelpDirectory, HelpPage, "See Help")

        End If

        myStep.LastDifficulty = Difficulty
        myStep.InvolvedCells = myTriplet.GetSudokuCellList
        ' Only empty cells of the second unit that lie outside the triplet are changed.
        For Each myCell As SudokuCell In myTriplet(0)(Type2)
            If myCell.isEmpty AndAlso Not myTriplet.Contains(myCell) Then
                ' Example: a cell with candidates 1, 4, 7 and myPV holding 4 and 5 gives a reduced
                ' set of 4, so its new candidates are 1 and 7. A cell sharing no value with myPV
                ' stays out of the step.
                Dim myReducedPV As PV = myCell.PossibleValues And myPV
                If myReducedPV.Count > 0 Then
                    myAffectedCell = New SudokuAffectedCell
                    myAffectedCell.PreviousPV = myCell.PossibleValues
                    myAffectedCell.NewPV = myCell.PossibleValues And Not myReducedPV
                    myAffectedCell.Cell = myCell
                    myCell.PossibleValues = myAffectedCell.NewPV
                    myStep.AffectedCells.Add(myAffectedCell)
                    DeletePossibleValues = myStep
                End If
            End If
        Next
    End Function

    ''' <summary>
    ''' Zeroes the elements from index 1 up to the upper bound; element 0 keeps its value.
    ''' </summary>
    Private Sub Zero(ByVal myIntArray() As Integer)
        Dim i As Integer
        For i = 1 To UBound(myIntArray)
            myIntArray(i) = 0
        Next i
    End Sub

    Public Property Active() As Boolean Implements ISudokuSolutionMethod.Active
        Get
            Return ModuleMain.Globals.Active_MethodIntersection
        End Get
        Set(ByVal Value As Boolean)
            ModuleMain.Globals.Active_MethodIntersection = Value
        End Set
    End Property

    Public Overridable Property Name() As String Implements ISudokuSolutionMethod.Name
        Get
            Return "Intersection"
        End Get
        Set(ByVal Value As String)

        End Set
    End Property

    ''' <summary>
    ''' For each unit in myRows, builds one triplet per unit of Type2 and puts every cell in the
    ''' triplet indexed by its Type2 unit. Triplets left empty are then dropped. Example: if a row's
    ''' cells fall in three of nine blocks, three triplets remain and six are removed.
    ''' </summary>
    Private Sub InitIntersections(ByVal myRows As List(Of SudokuCellList), ByVal Type2 As SudokuCellListType)
        Dim myCol As List(Of SudokuCellList) = Me.SudokuBoard(Type2)
        For Each myRCB As SudokuCellList In myRows
            Dim myIntersectionTripletList As New SudokuTripletList
            For Each myColIntersection As SudokuCellList In myCol
                Dim myIntersectionTriplet As New SudokuTriplet
                myIntersectionTripletList.Add(myIntersectionTriplet)
            Next
            myRCB.Intersections(Type2) = myIntersectionTripletList
            Dim CellIndex1 As Integer
            Dim myTriplet As SudokuTriplet
            For Each myCell As SudokuCell In myRCB
                myTriplet = New SudokuTriplet
                ' The list holds one triplet per unit of Type2, so each cell's Type2 Index must
                ' lie within that count.
                CellIndex1 = myCell(Type2).Index
                myIntersectionTripletList(CellIndex1).Block = myCell.Block
                myIntersectionTripletList(CellIndex1).Add(myCell)
            Next
' Empty triplets are removed only after all cells are placed, because placement relies on
' positions matching unit indices. The loop restarts after each removal instead of going on over
' the changed list.
RemoveEmpty:
            For Each myTriplet In myIntersectionTripletList
                If myTriplet.Count = 0 Then
                    myIntersectionTripletList.Remove(myTriplet)
                    GoTo RemoveEmpty
                End If
            Next
        Next
    End Sub

    Public Overridable Function HelpPage() As String
        Return "help_intersection.php"
    End Function
End Class
