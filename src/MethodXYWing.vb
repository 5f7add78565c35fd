''' <summary>
''' Two solving techniques, XY-Wing and XYZ-Wing, each search the cells of myDoublePVCells for a
''' wing pattern and, on the first pattern that removes something, take the shared digit out of
''' cells that see the pattern. Each returns a SudokuStep recording the change. EliminateNext builds
''' the list through InitDoublePVCells on its first call, then picks the pivot and the two wings and
''' keeps them in fields. DeletePV or CheckBlock then read those fields, so those helpers only make
''' sense right after EliminateNext has set them. Candidates are changed on the live cells as they
''' are found, and the step keeps each cell's before and after state. Explanatory text and hints are
''' built only when a board control exists, and the difficulty and active settings live in shared
''' Globals values.
''' </summary>
Public Class MethodXYWing
    Inherits MethodBaseDoubles

    Private nPOSSIBLEVALUES As Integer
    Private eCell As List(Of SudokuCell).Enumerator
    ''' <summary>
    ''' Pivot cell of the wing, with myXZcell and myYZcell as the two wings, each sharing exactly
    ''' one digit with it. These fields carry the current pattern from EliminateNext into DeletePV.
    ''' </summary>
    Private myXYcell As SudokuCell
    Private myXZcell As SudokuCell
    Private myYZcell As SudokuCell
    Private myCellBuddies As SudokuCellList
    Private iXZ As Integer
    Private iYZ As Integer
    ''' <summary>
    ''' The single digit each wing shares with the pivot. EliminateNext requires the two to differ.
    ''' </summary>
    Private myXpv As PV
    Private myYpv As PV
    ''' <summary>
    ''' Lists returned by isBuddy linking the pivot to each wing. They are compared by reference so
    ''' that the wings link to the pivot through different lists.
    ''' </summary>
    Private myXZrcb As SudokuCellList
    Private myYZrcb As SudokuCellList
    ''' <summary>
    ''' True when no board control exists. In that case DeletePV skips building Text and Hint.
    ''' </summary>
    Private amGenerating As Boolean
    Public Sub New(ByVal myBoard As SudokuBoard)
        MyBase.New(myBoard)
        nPOSSIBLEVALUES = PV.LegalCharacters.Length
    End Sub

    ''' <summary>
    ''' Backed by a shared Globals setting, so every instance reads and writes the same value.
    ''' </summary>
    Public Overrides Property Difficulty() As Integer
        Get
            Difficulty = Globals.Difficulty_MethodXYWing
        End Get
        Set(ByVal value As Integer)
            Globals.Difficulty_MethodXYWing = value
        End Set
    End Property

    ''' <summary>
    ''' Tries each cell as pivot against pairs of other cells from myDoublePVCells as wings. It
    ''' returns the first step DeletePV produces, or Nothing when no wing removes anything. The
    ''' removals are made inside DeletePV, so a returned step has already been applied to the board.
    ''' </summary>
    Public Overrides Function EliminateNext() As SudokuStep
        Dim myNewStep As SudokuStep = Nothing
        '=============================================
        ' Perform Initialization on First Execution
        '=============================================
        If Not hasBeenExecuted Then
            Me.InitDoublePVCells()
            hasBeenExecuted = True
        End If
        ' A missing board control sets amGenerating, which keeps DeletePV from building the
        ' explanatory text.
        If SudokuBoard.SudokuBoardControl Is Nothing Then
            amGenerating = True
        Else
            amGenerating = False
        End If

        '======================================================
        '     Look for Delete/s
        '======================================================

        eCell = myDoublePVCells.GetEnumerator
        While eCell.MoveNext
            myXYcell = eCell.Current
            ' The wing index runs over the whole list, so the pivot meets itself here. For a pivot
            ' {1,2}, pivot And pivot is {1,2} with Count 2, so that pairing is skipped by the next
            ' test.
            For iXZ = 0 To myDoublePVCells.Count - 1
                myXZcell = myDoublePVCells(iXZ)
                myXpv = myXZcell.PossibleValues And myXYcell.PossibleValues
                ' Exactly one shared digit is required. With pivot {1,2}, a cell {1,7} passes with
                ' X=1, while {1,2} or {3,4} gives a count of 2 or 0 and is skipped.
                If myXpv.Count <> 1 Then Continue For
                myXZrcb = myXYcell.isBuddy(myXZcell)
                ' Nothing from isBuddy means the two cells do not see each other, so the cell
                ' cannot be a wing.
                If myXZrcb Is Nothing Then Continue For

                ' Starting after iXZ tries each unordered pair of wings once per pivot. DeletePV
                ' gives the same removals whichever wing is called XZ, because it keeps only cells
                ' that see both.
                For iYZ = iXZ + 1 To myDoublePVCells.Count - 1
                    myYZcell = myDoublePVCells(iYZ)
                    myYpv = myYZcell.PossibleValues And myXYcell.PossibleValues
                    If myYpv.Count <> 1 Then Continue For
                    ' The wings must hold different pivot digits. With pivot {1,2}, wings {1,7}
                    ' and {2,7} pass, while {1,7} and {1,8} both give 1 and are skipped.
                    If myXpv = myYpv Then Continue For

                    myYZrcb = myXYcell.isBuddy(myYZcell)
                    If myYZrcb Is Nothing Then Continue For
                    ' This is a reference comparison: if both wings reach the pivot through the
                    ' very same list object, the triple is rejected.
                    If myXZrcb Is myYZrcb Then Continue For

                    '=========================================================
                    '   We have a XY-Wing
                    '=========================================================
                    myNewStep = DeletePV()
                    ' A wing that removes nothing lets the search go on; the first one that
                    ' removes a digit ends the call.
                    If Not myNewStep Is Nothing Then Return myNewStep
                Next
            Next
        End While
        ' No wing removed any candidate.
        Return Nothing
    End Function

    ''' <summary>
    ''' Collects every empty cell that sees both wings and still holds their common digit Z, removes
    ''' Z from each, and returns a step describing the removals. It returns Nothing when no cell
    ''' qualifies. It reads myXYcell, myXZcell and myYZcell as set by EliminateNext.
    ''' </summary>
    Private Function DeletePV() As SudokuStep
        Dim myCell As SudokuCell
        Dim myRCBList As SudokuCellList
        Dim pVString As String = ""
        ' Cells that see the XZ wing: its row, then its column and block appended. A cell in both
        ' a line and the block appears twice; the second visit is skipped because Z has already
        ' been removed from it.
        myRCBList = myXZcell.Row.GetCopy
        myRCBList.AddRange(myXZcell.Column)
        myRCBList.AddRange(myXZcell.Block)

        Dim myAffectedCell As SudokuAffectedCell
        Dim deletePVStep As SudokuStep = Nothing
        Dim myNewStep As New SudokuStep

        Dim eCell As List(Of SudokuCell).Enumerator = myRCBList.GetEnumerator
        While eCell.MoveNext
            myCell = eCell.Current
            ' Filled cells are skipped; only empty cells carry candidates to remove.
            If Not myCell.isEmpty Then Continue While
            Dim myCellOverlap As SudokuCellList
            ' The cell must also see the YZ wing. If the pivot is X, XZ must be Z, and if it is Y,
            ' YZ must be Z, so a cell seeing both wings can never be Z.
            myCellOverlap = myCell.isBuddy(myYZcell)
            If myCellOverlap Is Nothing Then Continue While
            ' The three pattern cells are excluded, since the pivot and the wings can appear in
            ' these lists.
            If myCell Is myXYcell Then Continue While
            If myCell Is myXZcell Then Continue While
            If myCell Is myYZcell Then Continue While

            ' Z is the digit the two wings share. With wings {1,7} and {2,7}, the And gives {7}
            ' and pVString is "7".
            pVString = (myXZcell.PossibleValues And myYZcell.PossibleValues).ToString
            ' Contains tests only the first character of pVString. An empty string gives False, so
            ' wings with no common digit remove nothing.
            If Not myCell.PossibleValues.Contains(pVString) Then Continue While
            '============================================================
            '           We have a PV to delete
            '============================================================
            deletePVStep = myNewStep

            '   Setup the Affected cell
            myAffectedCell = New SudokuAffectedCell
            ' PreviousValue and NewValue are both the current value, because only the candidates
            ' change.
            myAffectedCell.Cell = myCell
            myAffectedCell.PreviousValue = myCell.CellValue
            myAffectedCell.NewValue = myCell.CellValue
            myAffectedCell.PreviousPV = myCell.PossibleValues
            ' The live cell is changed here, before the step is returned. PV is a structure, so
            ' PreviousPV still holds the old candidates.
            myCell.PossibleValues = myCell.PossibleValues.Remove(pVString)
            myAffectedCell.NewPV = myCell.PossibleValues
            deletePVStep.AffectedCells.Add(myAffectedCell)
        End While

        '==================================================
        '       Are there any PV to Delete
        '==================================================
        If Not deletePVStep Is Nothing Then
            Dim InvolvedCells As SudokuCellList
            Dim myPV1 As PV
            Dim myPV2 As PV
            InvolvedCells = New SudokuCellList
            ' myPV1 is X, the digit the pivot shares with XZ, and myPV2 is Y, shared with YZ. Both
            ' are used only in the explanation text.
            myPV1 = myXYcell.PossibleValues And myXZcell.PossibleValues
            myPV2 = myXYcell.PossibleValues And myYZcell.PossibleValues

            ' Heading, the involved cells and LastDifficulty are set even during generation; only
            ' Text and Hint depend on a board control.
            deletePVStep.Heading = Me.Name
            InvolvedCells.Add(myXZcell)
            InvolvedCells.Add(myXYcell)
            InvolvedCells.Add(myYZcell)
            deletePVStep.InvolvedCells = InvolvedCells.GetCopy
            If Not amGenerating Then
                deletePVStep.Text = Me.Name & " found in the highlighted cells shown.  "
                deletePVStep.Text &= "If cell " & myXYcell.ToString & " is " & myPV1.ToString & " then cell " & myXZcell.ToString & " must equal " & pVString & ".  "
                deletePVStep.Text &= "Alternatively if cell " & myXYcell.ToString & " is " & myPV2.ToString & " then cell " & myYZcell.ToString & " must also equal " & pVString & ".  "
                ' This names only myAffectedCell, the last cell added by the loop, even when
                ' several cells lost Z.
                deletePVStep.Text &= "Cell " & myAffectedCell.Cell.ToString & " is a buddy to both cell " & myXZcell.ToString & " and cell " & myYZcell.ToString & " and therefore cell " & myAffectedCell.Cell.ToString & " can never be " & pVString & ".  "
                deletePVStep.Text &= WebSnippets.LinkOpenBrowser(Globals.SudokuHelpDirectory, HelpPage, "See Help")
                deletePVStep.Hint = "Please look at cells " & myXYcell.ToString & " " & myXZcell.ToString & " " & myYZcell.ToString
                deletePVStep.Hint &= ". What do you notice?  "
                deletePVStep.Hint &= WebSnippets.LinkOpenBrowser(Globals.SudokuHelpDirectory, HelpPage, "See Help")

            End If
            deletePVStep.LastDifficulty = Me.Difficulty
        End If
        Return deletePVStep
    End Function


    ''' <summary>
    ''' The setter discards its value, so the name read back is always XY-Wing.
    ''' </summary>
    Public Overrides Property Name() As String
        Get
            Name = "XY-Wing"
        End Get
        Set(ByVal value As String)

        End Set
    End Property

    ''' <summary>
    ''' Page name passed with the help directory to LinkOpenBrowser for the See Help links in Text
    ''' and Hint.
    ''' </summary>
    Public Overridable Function HelpPage() As String
        Return "help_xywing.php"
    End Function
    ''' <summary>
    ''' Shared Globals flag, so enabling or disabling applies to every instance.
    ''' </summary>
    Public Overrides Property Active() As Boolean
        Get
            Active = Globals.Active_MethodXYWing
        End Get
        Set(ByVal value As Boolean)
            Globals.Active_MethodXYWing = value
        End Set
    End Property

End Class

''' <summary>
''' Finds XYZ-Wings: two list cells that share exactly one digit Z, plus a pivot whose candidates
''' equal their union and which sees both. CheckBlock then removes Z from cells in the pivot's block
''' that see all three.
''' </summary>
Public Class MethodXYZWing
    Inherits MethodBaseDoubles

    Private nPOSSIBLEVALUES As Integer
    Private eCell As List(Of SudokuCell).Enumerator
    Private myXYZcell As SudokuCell
    Private myXZcell As SudokuCell
    Private myYZcell As SudokuCell
    Private myCellBuddies As SudokuCellList
    Private iXZ As Integer
    Private iYZ As Integer
    ''' <summary>
    ''' myXYZpv is the union of the wings' candidates and myZpv is their intersection. myXpv and
    ''' myYpv are the pivot digits outside YZ and outside XZ.
    ''' </summary>
    Private myXYZpv As PV
    Private myXpv As PV
    Private myYpv As PV
    Private myZpv As PV
    Private myXZrcb As SudokuCellList
    Private myYZrcb As SudokuCellList
    Private iCell1 As Integer
    Private iCell2 As Integer
    ''' <summary>
    ''' Single digits used in the text; cZ is also the digit CheckBlock removes.
    ''' </summary>
    Private cX As Char
    Private cY As Char
    Private cZ As Char
    Private amGenerating As Boolean

    Public Sub New(ByVal myBoard As SudokuBoard)
        MyBase.New(myBoard)
        nPOSSIBLEVALUES = PV.LegalCharacters.Length
    End Sub

    Public Overrides Property Difficulty() As Integer
        Get
            Difficulty = Globals.Difficulty_MethodXYZWing
        End Get
        Set(ByVal value As Integer)
            Globals.Difficulty_MethodXYZWing = value
        End Set
    End Property

    ''' <summary>
    ''' Tries each unordered pair of list cells as the two wings and stops at the first step
    ''' CheckBlock returns. It returns Nothing when no pattern removed a digit.
    ''' </summary>
    Public Overrides Function EliminateNext() As SudokuStep
        Dim myNewStep As SudokuStep = Nothing
        '=============================================
        ' Perform Initialization on First Execution
        '=============================================
        If Not hasBeenExecuted Then
            Me.InitDoublePVCells()
            hasBeenExecuted = True
        End If
        If SudokuBoard.SudokuBoardControl Is Nothing Then
            amGenerating = True
        Else
            amGenerating = False
        End If

        '======================================================
        '     Look for Delete/s
        '======================================================
        For iCell1 = 0 To myDoublePVCells.Count - 2
            For iCell2 = iCell1 + 1 To myDoublePVCells.Count - 1
                myXZcell = myDoublePVCells(iCell1)
                myYZcell = myDoublePVCells(iCell2)
                ' Example: wings {1,5} and {2,5} give Z={5}, and the pivot must hold exactly
                ' {1,2,5}.
                myZpv = myXZcell.PossibleValues And myYZcell.PossibleValues
                myXYZpv = myXZcell.PossibleValues Or myYZcell.PossibleValues
                If myZpv.Count = 1 Then
                    '============================================
                    '   We have a potential
                    '============================================
                    '   Check possibilities in row of the column cell
                    '
                    myXYZcell = myXZcell.Row.Item(myYZcell.Column.Index)
                    ' The cell on XZ's row and YZ's column sees XZ by row and YZ by column. It
                    ' counts as a pivot only if it is empty and holds exactly the union.
                    If myXYZcell.isEmpty Then
                        If myXYZpv = myXYZcell.PossibleValues Then
                            ' The pivot must also share a block with one wing. The other wing is
                            ' passed as the outside cell, and its row or column selects which
                            ' block cells to clear.
                            If myXZcell.Block Is myXYZcell.Block Then
                                myNewStep = CheckBlock(myXYZcell.Block, myYZcell)
                            ElseIf myYZcell.Block Is myXYZcell.Block Then
                                myNewStep = CheckBlock(myXYZcell.Block, myXZcell)
                            End If
                        End If  ' We have a successful find
                    End If
                    ' Second pivot position, on XZ's column and YZ's row, tried only when the
                    ' first gave no step.
                    If myNewStep Is Nothing Then
                        myXYZcell = myXZcell.Column.Item(myYZcell.Row.Index)
                        If myXYZcell.isEmpty Then
                            If myXYZpv = myXYZcell.PossibleValues Then
                                If myXZcell.Block Is myXYZcell.Block Then
                                    myNewStep = CheckBlock(myXYZcell.Block, myYZcell)
                                ElseIf myYZcell.Block Is myXYZcell.Block Then
                                    myNewStep = CheckBlock(myXYZcell.Block, myXZcell)
                                End If
                            End If  ' We have a successful find
                        End If
                    End If
                    ' When both wings share a block, any other empty cell of that block holding
                    ' exactly the union can be the pivot. Here the pivot itself is passed, so the
                    ' cells cleared are block cells on the pivot's row or column.
                    If myNewStep Is Nothing AndAlso myXZcell.Block Is myYZcell.Block Then
                        ' The loop variable is the myXYZcell field, so CheckBlock reads the
                        ' current candidate pivot.
                        For Each myXYZcell In myXZcell.Block
                            If myXYZcell.isEmpty Then
                                If myXYZpv = myXYZcell.PossibleValues Then
                                    If Not myXYZcell Is myXZcell Then
                                        If Not myXYZcell Is myYZcell Then
                                            myNewStep = CheckBlock(myXYZcell.Block, myXYZcell)
                                            If myNewStep IsNot Nothing Then Exit For
                                        End If
                                    End If
                                End If  ' We have a successful find
                            End If
                        Next
                    End If
                End If  ' We found a cell with common possible values
                ' GoTo leaves both loops at once, keeping the first step found.
                If Not myNewStep Is Nothing Then GoTo endStep
            Next
        Next

endStep:

        Return myNewStep
    End Function

    ''' <summary>
    ''' Removes Z from each empty cell of myBlock, other than the three pattern cells, that shares a
    ''' row or column with myCellOutSideBlock. It returns Nothing when no such cell held Z.
    ''' </summary>
    Private Function CheckBlock(ByVal myBlock As SudokuCellList, _
                                ByVal myCellOutSideBlock As SudokuCell) As SudokuStep

        Dim myNewStep As SudokuStep = Nothing
        Dim myNewStep2 As New SudokuStep
        ' Z is a single digit here, so its one-character string converts to the Char.
        cZ = myZpv.ToString

        For Each myCell In myBlock
            If Not myCell.isEmpty Then Continue For  ' Can't be an XYZ cell if filled with a value
            If Not myCell Is myXYZcell Then
                If Not myCell Is myXZcell Then
                    If Not myCell Is myYZcell Then
                        If myCell.Row.Index = myCellOutSideBlock.Row.Index _
                        OrElse myCell.Column.Index = myCellOutSideBlock.Column.Index Then
                            '============================================
                            '       Examine which cells can have the
                            '       pv necessary to be deleted
                            '============================================
                            If myCell.PossibleValues.Contains(cZ) Then
                                '============================================
                                '       We Have a cell that has the pv
                                '============================================
                                Dim myAffectedCell As New SudokuAffectedCell
                                myAffectedCell.Cell = myCell
                                ' The affected-cell record keeps the candidates before and after
                                ' the removal; the value is unchanged.
                                myAffectedCell.PreviousPV = myCell.PossibleValues
                                myAffectedCell.PreviousValue = myCell.CellValue
                                myAffectedCell.NewValue = myCell.CellValue
                                myCell.PossibleValues = myCell.PossibleValues.Remove(cZ)
                                myAffectedCell.NewPV = myCell.PossibleValues
                                myNewStep2.AffectedCells.Add(myAffectedCell)

                                ' myNewStep stays Nothing until the first removal, which tells the
                                ' caller whether this block produced anything.
                                myNewStep = myNewStep2  ' We have at least 1 PV to be removed
                            End If
                        End If
                    End If
                End If
            End If
        Next
        '=================================================================
        ' Does the cell being examined have an PV to be removed
        '=================================================================
        If Not myNewStep Is Nothing Then

            ' Print the steps
            myXpv = myXYZcell.PossibleValues And Not myYZcell.PossibleValues
            ' Example: pivot {1,2,5}, XZ {1,5} and YZ {2,5}. Pivot And Not YZ gives {1} as X, and
            ' pivot And Not XZ gives {2} as Y.
            myYpv = myXYZcell.PossibleValues And Not myXZcell.PossibleValues
            cX = myXpv.ToString
            cY = myYpv.ToString

            myNewStep.InvolvedCells = New SudokuCellList
            myNewStep.InvolvedCells.Add(myXYZcell)
            myNewStep.InvolvedCells.Add(myXZcell)
            myNewStep.InvolvedCells.Add(myYZcell)

            ' Unlike XY-Wing, Heading is also left unset during generation.
            If Not amGenerating Then
                myNewStep.Heading = Me.Name
                myNewStep.Text = "If cell " & myXZcell.ToString & "=" & cX & ", then cells " & myXYZcell.ToString
                myNewStep.Text &= " and " & myYZcell.ToString & " form a Naked Pair and one of these cells must equal " & cZ & ".  "
                myNewStep.Text &= "Similarly, if cell " & myYZcell.ToString & "=" & cY & ", then cells " & myXYZcell.ToString
                myNewStep.Text &= " and " & myXZcell.ToString & " form a Naked Pair and one of these cells must equal " & cZ & ".  "
                myNewStep.Text &= "In either case, one of the cells " & myNewStep.InvolvedCells.toStringCells & " must equal " & cZ & ".  "
                myNewStep.Text &= "Therefore any cell that is a buddy to all three cells cannot be " & cZ & ".  "
                myNewStep.Text &= WebSnippets.LinkOpenBrowser(Globals.SudokuHelpDirectory, HelpPage, "See Help")
                myNewStep.Hint = "Please look at cells " & myXZcell.ToString & " " & myYZcell.ToString & " " & myXYZcell.ToString &
                    ". What do you notice?  " & WebSnippets.LinkOpenBrowser(Globals.SudokuHelpDirectory, HelpPage, "See Help")

            End If
            myNewStep.LastDifficulty = Difficulty
        End If
        Return myNewStep
    End Function

    ''' <summary>
    ''' The setter discards its value, so the name read back is always XYZ-Wing.
    ''' </summary>
    Public Overrides Property Name() As String
        Get
            Name = "XYZ-Wing"
        End Get
        Set(ByVal value As String)

        End Set
    End Property

    Public Overridable Function HelpPage() As String
        Return "help_xyzwing.php"
    End Function
    ''' <summary>
    ''' Shared Globals flag, so enabling or disabling applies to every instance.
    ''' </summary>
    Public Overrides Property Active() As Boolean
        Get
            Active = Globals.Active_MethodXYZWing
        End Get
        Set(ByVal value As Boolean)
            Globals.Active_MethodXYZWing = value
        End Set
    End Property

End Class
