''' <summary>
''' Finds Coloring deductions one value at a time. It follows rows, columns and blocks in which the
''' value has exactly two candidate cells, coloring linked cells alternately blue and red, so one
''' color must hold the value and the other cannot. EliminateNext drives the search and FollowChain
''' grows the chain recursively through each cell's row, column and block. The chain, the current
''' value index and the visited units live in fields that every helper reads. Colors are cleared
''' after every attempt. When the board has no control, the board is still changed, but the step
''' gets no heading, text or affected-cell records.
''' </summary>
Public Class MethodColoring
    Inherits MethodBaseValuePositions

    ''' <summary>
    ''' Number of value indexes tried, one per legal character; EliminateNext runs iValue from 0 to
    ''' this minus one.
    ''' </summary>
    Private nPOSSIBLEVALUES As Integer = PV.LegalCharacters.Length
    ''' <summary>
    ''' Every row, column and block of the board, rebuilt by the SudokuBoard setter; EliminateNext
    ''' scans it in that order to seed chains.
    ''' </summary>
    Private myRCBList As List(Of SudokuCellList)
    ''' <summary>
    ''' Value index under examination, read by every helper during one search; it is shown to the
    ''' user as iValue + 1, so index 4 appears as 5.
    ''' </summary>
    Private iValue As Integer
    ''' <summary>
    ''' Cells colored in the current chain, in the order they were added; the first two are the seed
    ''' pair that GetIntroText describes, and in a type 1 find the last one is the conflicting blank
    ''' cell.
    ''' </summary>
    Private myChain As SudokuCellList
    ''' <summary>
    ''' Units already visited for the current value; it is reset for each value, so a unit joins at
    ''' most one chain per value.
    ''' </summary>
    Private myExaminedRCBs As List(Of SudokuCellList)
    Private amGenerating As Boolean
    ' amGenerating is TRUE when the program is automatically building up the sudoku

    Public Sub New(ByVal myBoard As SudokuBoard)
        MyBase.New(myBoard)
        ' The base constructor assigns its field directly, so assigning again through the
        ' overridable property is what runs this class's setter and builds myRCBList.
        SudokuBoard = myBoard
    End Sub

    ''' <summary>
    ''' Reads and writes a global setting, so every instance shares one difficulty; SetCellValues
    ''' and FoundCellConflict copy it into each step as LastDifficulty.
    ''' </summary>
    Public Overrides Property Difficulty() As Integer
        Get
            Return ModuleMain.Globals.Difficulty_MethodColoring
        End Get
        Set(ByVal value As Integer)
            ModuleMain.Globals.Difficulty_MethodColoring = value
        End Set
    End Property

    Public Overrides Property SudokuBoard() As SudokuBoard
        Get
            Return MyBase.SudokuBoard
        End Get
        Set(ByVal value As SudokuBoard)
            ' Replacing the board rebuilds the unit list, so later searches follow the new board's
            ' rows, columns and blocks.
            MyBase.SudokuBoard = value
            myRCBList = New List(Of SudokuCellList)
            myRCBList.AddRange(SudokuBoard.Rows)
            myRCBList.AddRange(SudokuBoard.Columns)
            myRCBList.AddRange(SudokuBoard.Blocks)
        End Set
    End Property

    Public Overrides Function EliminateNext() As SudokuStep
        ' ValuePositions are built only while the flag is False; because the flag's field is
        ' Shared in the base class, later calls reuse the positions as they stand until something
        ' resets the flag.
        If hasBeenExecuted = False Then
            Me.InitValuePositions()
            hasBeenExecuted = True
        End If

        If SudokuBoard.SudokuBoardControl Is Nothing Then          ' amGenerating is true if the method executes while the Sudoku control is automatically building the sudoku
            amGenerating = True
        Else
            amGenerating = False
        End If

        ' Go through all values 1 to 9
        For iValue = 0 To nPOSSIBLEVALUES - 1
            ' Build up array of all RCBs that only have two positions of the value:
            ' Follow Chains of cells that have two positions and link breifly
            myExaminedRCBs = New List(Of SudokuCellList)
            ' A unit already pulled into an earlier chain for this value is skipped, and only a
            ' unit with exactly two candidate cells can start a chain; if no unit yields a step,
            ' the function ends returning Nothing.
            For Each myRCB As SudokuCellList In myRCBList
                If myExaminedRCBs.Contains(myRCB) = False Then
                    If myRCB.ValuePositions(iValue).Count = 2 Then
                        myChain = New SudokuCellList
                        ' Assigning to the function name sets the return value; a non-Nothing
                        ' result is a type 1 step found while the chain was still being built.
                        EliminateNext = FollowChain(myRCB)
                        If Not EliminateNext Is Nothing Then      ' SUCESS
                            ' Colors are cleared before returning so none are left on the board
                            ' for the next search; the step keeps its own lists of the cells that
                            ' were blue and red.
                            DeleteColorsFromChain()
                            Exit Function
                        Else
                            ' A chain holding only the seed pair cannot give a type 2 elimination,
                            ' so ExamineRCBsFromChain runs only when at least three cells are
                            ' linked.
                            If myChain.Count > 1 Then             ' SUCCESS
                                If myChain.Count > 2 Then
                                    EliminateNext = ExamineRCBsFromChain()
                                    If Not EliminateNext Is Nothing Then
                                        DeleteColorsFromChain()
                                        Exit Function
                                    End If
                                End If
                            End If
                        End If
                        ' Clears the colors of a chain that gave nothing, so they never carry over
                        ' into the next chain.
                        DeleteColorsFromChain()
                    End If

                End If
            Next
        Next
    End Function

    ''' <summary>
    ''' Tries the cell's row, then its column, then its block, skipping visited units, and returns
    ''' the first step that any branch produces; Nothing means the chain grew through this cell
    ''' without a contradiction.
    ''' </summary>
    Private Function FollowChain(ByVal myCell As SudokuCell) As SudokuStep
        Dim myStep As SudokuStep = Nothing

        If myExaminedRCBs.Contains(myCell.Row) = False Then
            myStep = FollowChain(myCell.Row)
            If Not myStep Is Nothing Then
                Return myStep
            End If
        End If
        If myExaminedRCBs.Contains(myCell.Column) = False Then
            myStep = FollowChain(myCell.Column)
            If Not myStep Is Nothing Then
                Return myStep
            End If
        End If
        If myExaminedRCBs.Contains(myCell.Block) = False Then
            myStep = FollowChain(myCell.Block)
            If Not myStep Is Nothing Then
                Return myStep
            End If
        End If

        Return myStep

    End Function

    Private Function FollowChain(ByVal myRCB As SudokuCellList) As SudokuStep
        Dim myStep As SudokuStep = Nothing
        Dim myLink As SudokuCellList
        ' The unit is marked visited before its count is checked, so units without exactly two
        ' candidates are not revisited for this value, and recursion through a linked cell never
        ' re-enters this unit.
        myExaminedRCBs.Add(myRCB)
        If myRCB.ValuePositions(iValue).Count = 2 Then
            ' Case 0 starts a new pair, case 1 extends the chain from the one colored cell, and
            ' case 2 means the unit already reports both colors, so nothing is added.
            Select Case NumberColoredCells(myRCB)
                Case 0
                    myLink = myRCB.GetCellsFromValuePositions(iValue)
                    ' The two cells of the seed pair receive opposite colors; which cell is blue
                    ' does not matter, because the argument needs only that exactly one color
                    ' holds the value.
                    myLink(0).CellColor = SudokuCellColor.Blue
                    myLink(1).CellColor = SudokuCellColor.Red
                    myChain.AddRange(myLink)
                    ' Grows the chain depth-first from the blue cell and then from the red cell;
                    ' the second branch runs only if the first found no contradiction.
                    myStep = FollowChain(myLink(0))
                    If myStep Is Nothing Then
                        myStep = FollowChain(myLink(1))
                        If Not myStep Is Nothing Then
                            Return myStep
                        End If
                    Else
                        Return myStep
                    End If

                Case 1
                    Dim myCompatibleCell As SudokuCell = Nothing
                    Dim myColoredCell As SudokuCell = Nothing
                    myLink = myRCB.GetCellsFromValuePositions(iValue)
                    ' One of the unit's two candidate cells carries a color; the other one becomes
                    ' the cell to link.
                    If myLink(0).CellColor <> SudokuCellColor.Blank Then
                        myColoredCell = myLink(0)
                        myCompatibleCell = myLink(1)
                    ElseIf myLink(1).CellColor <> SudokuCellColor.Blank Then
                        myColoredCell = myLink(1)
                        myCompatibleCell = myLink(0)
                    End If
                    ' If the uncolored partner already sees both colors, giving it the opposite
                    ' color would put two cells of that color in one unit. So that color cannot be
                    ' the value, and the colored cell's color must be. For example, a blue cell's
                    ' partner should turn red, but it shares a block with a red cell, so blue is
                    ' correct.
                    If isBlankCellinConflict(myCompatibleCell) Then
                        ' The conflicting cell is appended last, so GetDescriptiveText1 finds it
                        ' at the end of the chain.
                        myChain.Add(myCompatibleCell)
                        myStep = SetCellValues(myColoredCell.CellColor)
                        Return myStep
                    Else
                        ' No conflict, so the partner takes the opposite color and the search
                        ' continues from it.
                        myCompatibleCell.CellColor = OppositeColor(myColoredCell.CellColor)
                        myChain.Add(myCompatibleCell)
                        myStep = FollowChain(myCompatibleCell)
                        If Not myStep Is Nothing Then
                            Return myStep
                        End If
                    End If

                Case 2
                    myChain = myChain

                Case Else
                    ' do nothing
            End Select

        End If
        Return myStep
    End Function


    ''' <summary>
    ''' Counts colors, not cells: 0 when the unit reports neither a red nor a blue cell, 1 when it
    ''' reports one of them, 2 when it reports both.
    ''' </summary>
    Private Function NumberColoredCells(ByVal myRCB As SudokuCellList) As Integer
        Dim nNumber As Integer = 0

        If myRCB.RedCell(False) Is Nothing = False Then nNumber += 1
        If myRCB.BlueCell(False) Is Nothing = False Then nNumber += 1

        Return nNumber
    End Function
    ''' <summary>
    ''' Blue and Red swap; Blank or any other color maps to Blank.
    ''' </summary>
    Private Function OppositeColor(ByVal myColor As SudokuCellColor) As SudokuCellColor
        Dim myReturnColor As SudokuCellColor = SudokuCellColor.Blank

        If myColor = SudokuCellColor.Blue Then myReturnColor = SudokuCellColor.Red
        If myColor = SudokuCellColor.Red Then myReturnColor = SudokuCellColor.Blue

        Return myReturnColor
    End Function

    Private Sub DeleteColors()
        'deletecolors deletes ALL Colors on the Board
        For Each myRCB As SudokuCellList In myRCBList
            myRCB.BlueCell(False) = Nothing
            myRCB.RedCell(False) = Nothing
        Next myRCB
    End Sub

    ''' <summary>
    ''' Only cells in myChain are reset, so every cell that gets colored must also be in the chain,
    ''' as FollowChain and GetDescriptiveText1 ensure.
    ''' </summary>
    Private Sub DeleteColorsFromChain()
        'deletecolors deletes Colors of cells in the Chain
        For Each myCell As SudokuCell In myChain
            myCell.CellColor = SudokuCellColor.Blank
        Next myCell
    End Sub

    ''' <summary>
    ''' Builds a type 1 step: every empty chain cell of the correct color receives the value, and
    ''' that value is removed from the candidates of its empty peers.
    ''' </summary>
    Private Function SetCellValues(ByVal myCorrectColor As SudokuCellColor) As SudokuStep

        SetCellValues = New SudokuStep
        With SetCellValues
            .LastDifficulty = Me.Difficulty
            Dim myAffectedCell As SudokuAffectedCell = Nothing
            ' If it is this HintMethod that is building up the chain, ignore it
            If amGenerating = False Then
                myAffectedCell = Nothing
                .Heading = Name & " (type 1)"
                ' The text is built before any value is placed, and GetDescriptiveText1 colors the
                ' conflicting last chain cell with the opposite color; that keeps the cell out of
                ' the placement loop below and puts it among the step's colored cells.
                .Text = GetDescriptiveText1(myCorrectColor)
                .InvolvedCells = myChain.GetCopy()
                .Hint = "Look at cells " & myChain.ToStringCells() & ".  What do you notice?  "
                .Hint &= WebSnippets.LinkOpenBrowser(ModuleMain.Globals.SudokuHelpDirectory, Me.HelpPage(), "See Help")
            End If

            For Each myCell As SudokuCell In myChain
                ' Cells of the other color, filled cells and a conflict cell left blank (no text
                ' is built while generating) are skipped.
                If myCell.isEmpty AndAlso myCell.CellColor = myCorrectColor Then
                    ' Converts the index to the placed character: for iValue 2 the cell receives
                    ' "3".
                    Dim myCellValue As Char = CStr(iValue + 1)
                    If amGenerating = False Then
                        myAffectedCell = New SudokuAffectedCell
                        myAffectedCell.Cell = myCell
                        ' The value and candidates before the change are captured ahead of the
                        ' write, so the step records both sides.
                        myAffectedCell.PreviousPV = myCell.PossibleValues
                        myAffectedCell.PreviousValue = myCell.CellValue
                    End If

                    myCell.CellValue = myCellValue
                    myCell.PossibleValues = New PV(myCellValue)

                    If amGenerating = False Then
                        myAffectedCell.NewPV = myCell.PossibleValues
                        myAffectedCell.NewValue = myCell.CellValue
                        .AffectedCells.Add(myAffectedCell)
                    End If
                    ' Update PossibleValues to buddies of SudokuCell()
                    CheckBuddies(myCell, SetCellValues, myCell.CellValue)
                End If
            Next

            ' show colors of cells
            AddColoredCellsToStep(SetCellValues, myChain)

        End With

        Return SetCellValues

    End Function

    ''' <summary>
    ''' Relies on myChain(0) and myChain(1) being the seed pair, which holds because FollowChain
    ''' adds both seed cells before any other.
    ''' </summary>
    Private Function GetIntroText() As String
        Dim myText As String = "  The Coloring solution method involves looking for elements (i.e. rows, columns or blocks) "
        myText &= " that have a Possible Value in only two cells.  In this case "
        myText &= " Possible Value " & CStr(iValue + 1) & " appears in "
        myText &= GetCommonRCBString(myChain(0), myChain(1))
        myText &= " only twice.  The value is located in cells "
        myText &= myChain(0).ToString & " and " & myChain(1).ToString & ".  "
        myText &= " We then look for other elements that are linked to these two cells where the value also appears only twice.  "
        myText &= " In this way, we build up a linked chain of cells.  "
        myText &= " We then colour all the cells in this chain either red or blue as shown.  "
        myText &= " Either all the red cells must be " & CStr(iValue + 1)
        myText &= " or the  blue cells must be " & CStr(iValue + 1) & " but not both.<br><br>"

        Return myText

    End Function
    Private Function GetDescriptiveText1(ByVal myCorrectColor As SudokuCellColor) As String
        ' Indexed by the color's numeric value, so the array order must match SudokuCellColor:
        ' Blank, Blue, Red.
        Dim myColorText() As String = {"Blank", "Blue", "Red"}
        Dim myText As String

        ' build generic myText
        Dim myOppositeColor As SudokuCellColor = OppositeColor(myCorrectColor)

        ' now deal with ED of 2nd type: conflict cell
        Dim myConflictCell As SudokuCell = myChain(myChain.Count - 1)

        ' Searches the conflict cell's row, column and block for a cell of the rejected color; a
        ' later match overwrites an earlier one, so a block match wins over a column match, and a
        ' column match over a row match.
        Dim myConflictRCB As SudokuCellList = Nothing
        If myOppositeColor = SudokuCellColor.Red Then
            If myConflictCell.Row.RedCell(False) Is Nothing = False Then myConflictRCB = myConflictCell.Row
            If myConflictCell.Column.RedCell(False) Is Nothing = False Then myConflictRCB = myConflictCell.Column
            If myConflictCell.Block.RedCell(False) Is Nothing = False Then myConflictRCB = myConflictCell.Block
        Else
            If myConflictCell.Row.BlueCell(False) Is Nothing = False Then myConflictRCB = myConflictCell.Row
            If myConflictCell.Column.BlueCell(False) Is Nothing = False Then myConflictRCB = myConflictCell.Column
            If myConflictCell.Block.BlueCell(False) Is Nothing = False Then myConflictRCB = myConflictCell.Block
        End If

        Dim myConflictRCBString As String
        If myConflictRCB Is Nothing = False Then
            myConflictRCBString = myConflictRCB.ToString
        Else
            myConflictRCBString = "Unknown Element"
        End If

        ' Coloring the conflict cell here keeps SetCellValues from placing the value in it and
        ' shows it among the step's colored cells; DeleteColorsFromChain clears it afterwards
        ' because it is in the chain.
        myConflictCell.CellColor = myOppositeColor

        myText = GetIntroText()
        myText &= myConflictRCBString & " has two cells " &
            " which are both " & myColorText(myOppositeColor) & ".  "
        myText &= " According to the game rules, it is not legal for both of these cells to be " &
            CStr(iValue + 1)
        myText &= " at the same time.  Therefore none of the " &
            myColorText(myOppositeColor) & " can be " & CStr(iValue + 1)
        myText &= ".  Conversely, all the " & myColorText(myCorrectColor) &
            " cells must be " & CStr(iValue + 1) & ".  "
        myText &= WebSnippets.LinkOpenBrowser(ModuleMain.Globals.SudokuHelpDirectory, Me.HelpPage(), "See Help")

        Return myText

    End Function

    Private Function GetDescriptiveText2(ByVal myConflictCell As SudokuCell) As String
        Dim myColorText() As String = {"Blank", "Blue", "Red"}
        Dim myText As String
        Dim myBlueConflictCell As SudokuCell
        Dim myRedConflictCell As SudokuCell

        ' Takes the first blue cell from the row, else the column, else the block, and the red
        ' search below uses the same order; both are expected to exist because
        ' isBlankCellinConflict demanded both colors among these units.
        myBlueConflictCell = myConflictCell.Row.BlueCell(False)
        If myBlueConflictCell Is Nothing Then
            myBlueConflictCell = myConflictCell.Column.BlueCell(False)
            If myBlueConflictCell Is Nothing Then
                myBlueConflictCell = myConflictCell.Block.BlueCell(False)
            End If
        End If
        myRedConflictCell = myConflictCell.Row.RedCell(False)
        If myRedConflictCell Is Nothing Then
            myRedConflictCell = myConflictCell.Column.RedCell(False)
            If myRedConflictCell Is Nothing Then
                myRedConflictCell = myConflictCell.Block.RedCell(False)
            End If
        End If


        ' build generic myText
        myText = GetIntroText()
        myText &= " If the blue cells are " & CStr(iValue + 1)
        myText &= " then cell  " & myConflictCell.ToString & " can not be " & CStr(iValue + 1)
        myText &= " because " & myBlueConflictCell.ToString & " also lies in "
        myText &= GetCommonRCBString(myConflictCell, myBlueConflictCell) & ".  "
        myText &= " If the red cells are " & CStr(iValue + 1)
        myText &= " then cell  " & myConflictCell.ToString & " can not be " & CStr(iValue + 1)
        myText &= " because " & myRedConflictCell.ToString & " also lies in "
        myText &= GetCommonRCBString(myConflictCell, myRedConflictCell) & ".  "
        myText &= "  In either case, Cell " & myConflictCell.ToString & " can not be " & CStr(iValue + 1)
        myText &= "  so we can remove " & CStr(iValue + 1) & " from the cell's Possible Values.  "

        myText &= WebSnippets.LinkOpenBrowser(ModuleMain.Globals.SudokuHelpDirectory, Me.HelpPage2(), "See Help")

        Return myText

    End Function

    Private Function ExamineRCBsFromChain() As SudokuStep
        Dim myStep As SudokuStep = Nothing
        ' This local list shadows the field of the same name, so units visited while building the
        ' chain are examined again here; within one call each unit is still examined at most once.
        Dim myExaminedRCBs As New List(Of SudokuCellList)
        ' Checks each chain cell's row, column and block in that order; the first unit that yields
        ' a step ends the loop.
        For Each myCell As SudokuCell In myChain
            Dim myRCB As SudokuCellList
            myRCB = myCell.Row
            If myExaminedRCBs.Contains(myRCB) = False Then
                myStep = ExamineUncoloredCells(myRCB)
                myExaminedRCBs.Add(myRCB)
                If Not myStep Is Nothing Then
                    Exit For
                End If
            End If

            myRCB = myCell.Column
            If myExaminedRCBs.Contains(myRCB) = False Then
                myStep = ExamineUncoloredCells(myRCB)
                myExaminedRCBs.Add(myRCB)
                If Not myStep Is Nothing Then
                    Exit For
                End If
            End If

            myRCB = myCell.Block
            If myExaminedRCBs.Contains(myRCB) = False Then
                myStep = ExamineUncoloredCells(myRCB)
                myExaminedRCBs.Add(myRCB)
                If Not myStep Is Nothing Then
                    Exit For
                End If
            End If
        Next

        Return myStep

    End Function

    Private Function ExamineUncoloredCells(ByVal myRCB As SudokuCellList) As SudokuStep
        Dim myStep As SudokuStep = Nothing

        ' look at examined RCB.  If there is only one color present
        ' but we need the other color, then there must be a link to one or
        ' more blank uncolored cell.
        If myRCB.ValuePositions(iValue).Count >= 2 AndAlso NumberOfColoredCells(myRCB) = 1 Then
            ' These are the unit's candidate cells for the value; isBlankCellinConflict accepts
            ' only blank cells, so the one colored cell is skipped and only uncolored candidates
            ' can be eliminated.
            Dim myUncolored As SudokuCellList = myRCB.GetCellsFromValuePositions(iValue)
            For Each myCell As SudokuCell In myUncolored
                If isBlankCellinConflict(myCell) Then
                    myStep = FoundCellConflict(myCell)
                    Exit For
                End If
            Next
        End If

        Return myStep
    End Function


    ''' <summary>
    ''' Colors are pooled across row, column and block, so a blue cell in the row and a red cell in
    ''' the block are enough; a colored cell always gives False.
    ''' </summary>
    Private Function isBlankCellinConflict(ByVal myCell As SudokuCell) As Boolean
        Dim myReturnValue As Boolean = False
        Dim IsRed, IsBlue As Boolean
        If myCell.CellColor = SudokuCellColor.Blank Then
            If myCell.Row.BlueCell(False) Is Nothing = False Then IsBlue = True
            If myCell.Row.RedCell(False) Is Nothing = False Then IsRed = True
            If myCell.Column.BlueCell(False) Is Nothing = False Then IsBlue = True
            If myCell.Column.RedCell(False) Is Nothing = False Then IsRed = True
            If myCell.Block.BlueCell(False) Is Nothing = False Then IsBlue = True
            If myCell.Block.RedCell(False) Is Nothing = False Then IsRed = True

            myReturnValue = IsRed And IsBlue

        End If
        Return myReturnValue
    End Function

    Private Function FoundCellConflict(ByVal myCell As SudokuCell) As SudokuStep
        Dim cCellValue As Char = CStr(iValue + 1)
        FoundCellConflict = New SudokuStep
        ' The candidate is removed whether or not the board is being generated; only the
        ' explanatory part of the step depends on amGenerating.
        myCell.PossibleValues = myCell.PossibleValues.Remove(cCellValue)
        If amGenerating = False Then         ' to prevent method progressing while Sudoku Control is automatically building the sudoku
            With FoundCellConflict
                .Heading = Name & " (type 2)"
                .Text = GetDescriptiveText2(myCell)
                .Hint = "Look at cells " & myChain.ToStringCells() & ".  What do you notice?  "
                .Hint &= WebSnippets.LinkOpenBrowser(ModuleMain.Globals.SudokuHelpDirectory, Me.HelpPage2(), "See Help")
                .InvolvedCells = myChain.GetCopy()
                Dim myAffectedCell As New SudokuAffectedCell
                myAffectedCell.PreviousPV = myCell.PossibleValues.Add(cCellValue)     ' restores previous pv to inculde ln
                myAffectedCell.NewPV = myCell.PossibleValues
                myAffectedCell.Cell = myCell
                .AffectedCells.Add(myAffectedCell)
                AddColoredCellsToStep(FoundCellConflict, myChain)
            End With

        End If
        ' LastDifficulty is set in both modes, so even a step with no text carries it.
        FoundCellConflict.LastDifficulty = Me.Difficulty
        Return FoundCellConflict
    End Function

    ''' <summary>
    ''' Unlike NumberColoredCells, this counts every non-blank cell of the unit, whatever its
    ''' candidates; ExamineUncoloredCells needs exactly one.
    ''' </summary>
    Public Function NumberOfColoredCells(ByVal myRCB As SudokuCellList) As Integer
        NumberOfColoredCells = 0
        For Each myCell As SudokuCell In myRCB
            If myCell.CellColor = SudokuCellColor.Blank = False Then
                NumberOfColoredCells += 1
            End If
        Next
        Return NumberOfColoredCells
    End Function

    ''' <summary>
    ''' Help page passed to LinkOpenBrowser for type 1 steps.
    ''' </summary>
    Public Overridable Function HelpPage() As String
        Return "help_colouring.php"
    End Function

    ''' <summary>
    ''' Help page used for type 2 steps.
    ''' </summary>
    Public Overridable Function HelpPage2() As String
        Return "help_colouring2.php"
    End Function

    ''' <summary>
    ''' Fixed name used in step headings; the setter discards assignments.
    ''' </summary>
    Public Overrides Property Name() As String
        Get
            Return "Coloring"
        End Get
        Set(ByVal value As String)
        End Set
    End Property

    ''' <summary>
    ''' Stored in global settings, so every instance shares the same switch.
    ''' </summary>
    Public Overrides Property Active() As Boolean
        Get
            Return ModuleMain.Globals.Active_MethodColoring
        End Get
        Set(ByVal value As Boolean)
            ModuleMain.Globals.Active_MethodColoring = value
        End Set
    End Property

    ''' <summary>
    ''' Checks the row, then the column, then the block, and returns the first one the two cells
    ''' share; cells in the same row and block are described by their row.
    ''' </summary>
    Private Function GetCommonRCBString(ByVal myCell1 As SudokuCell, ByVal myCell2 As SudokuCell) As String
        Dim myReturnString As String = "Unknown"

        If myCell1.Row Is myCell2.Row Then Return myCell1.Row.ToString
        If myCell1.Column Is myCell2.Column Then Return myCell1.Column.ToString
        If myCell1.Block Is myCell2.Block Then Return myCell1.Block.ToString

        Return myReturnString
    End Function

    ''' <summary>
    ''' The step's blue and red lists are created only when a first cell of that color appears, so a
    ''' list stays Nothing if no chain cell has that color.
    ''' </summary>
    Private Sub AddColoredCellsToStep(ByVal mySudokuStep As SudokuStep, ByVal myChain As SudokuCellList)
        For Each myCell As SudokuCell In myChain
            If myCell.CellColor = SudokuCellColor.Blue Then
                If mySudokuStep.BlueCells Is Nothing Then
                    mySudokuStep.BlueCells = New SudokuCellList
                End If
                mySudokuStep.BlueCells.Add(myCell)
            End If
            If myCell.CellColor = SudokuCellColor.Red Then
                If mySudokuStep.RedCells Is Nothing Then
                    mySudokuStep.RedCells = New SudokuCellList
                End If
                mySudokuStep.RedCells.Add(myCell)
            End If
        Next

    End Sub


    ''' <summary>
    ''' A peer that lies in both the row and the block of the cell is recorded only once, because
    ''' after the first removal its candidates no longer contain the value.
    ''' </summary>
    Private Sub CheckBuddies(ByVal myCell As SudokuCell, ByVal myStep As SudokuStep, ByVal myCellValue As String)
        ' mark possible values in all cells of the buddies
        CheckBuddiesRCB(myCell, myStep, myCell.Row, myCellValue)
        CheckBuddiesRCB(myCell, myStep, myCell.Column, myCellValue)
        CheckBuddiesRCB(myCell, myStep, myCell.Block, myCellValue)
    End Sub

    Private Sub CheckBuddiesRCB(ByVal myCellRef As SudokuCell, ByVal myStep As SudokuStep, ByVal myRCB As SudokuCellList, ByVal myCellValue As String)

        ' mark possible values in all cells of the buddies
        ' if Cell.PossibleValues contains CellValue then remove it.

        With myRCB
            Dim myAffectedCell As SudokuAffectedCell = Nothing
            For Each myCell As SudokuCell In myRCB
                ' The placed cell itself and filled cells are skipped; only empty peers that still
                ' hold the value change.
                If myCell Is myCellRef = False And myCell.isEmpty Then
                    If myCell.PossibleValues.Contains(myCellValue) = True Then
                        If amGenerating = False Then
                            myAffectedCell = New SudokuAffectedCell
                            myAffectedCell.PreviousPV = myCell.PossibleValues
                        End If
                        myCell.PossibleValues = myCell.PossibleValues.Remove(myCellValue)
                        If amGenerating = False Then      ' to prevent method progressing while Sudoku Control is automatically building the sudoku
                            myAffectedCell.NewPV = myCell.PossibleValues
                            myAffectedCell.Cell = myCell
                            myStep.AffectedCells.Add(myAffectedCell)
                        End If
                    End If
                End If
            Next
        End With
    End Sub

End Class
