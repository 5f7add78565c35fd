''' <summary>
''' Finds nChain empty cells in one unit whose candidates together number exactly nChain. Those
''' values are removed from the unit's other empty cells.
''' </summary>
Public Class MethodNakedChain
    Implements ISudokuSolutionMethod
    Private nPOSSIBLEVALUES As Integer = PV.LegalCharacters.Length
    Private mySudokuBoard As SudokuBoard
    Private myRow As SudokuCellList
    ''' <summary>
    ''' myRow and myChain are fields that the recursion in AddCell2Chain shares, so only one search
    ''' can run at a time.
    ''' </summary>
    Private myChain As SudokuCellList
    Private myActive As Boolean
    Friend nChain As Integer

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

    Public Overridable Function EliminateNext() As SudokuStep Implements ISudokuSolutionMethod.EliminateNext
        Dim mySudokuStep As SudokuStep = Nothing
        If Me.SudokuBoard.SudokuBoardControl Is Nothing Then
            amGenerating = True
        Else
            amGenerating = False
        End If

        If Not Active Then Exit Function
        ' Triples are tried before quads. The pair subclass sets nChain itself.
        nChain = 3
        mySudokuStep = DoChain()

        If mySudokuStep Is Nothing Then
            nChain = 4
            mySudokuStep = DoChain()
        End If

        Return mySudokuStep
    End Function

    '   check if any row, column or block contains 3 cells whose PV have only 3 non-empty elements.
    '   this connection must be restricted to these 3 cells.  therefore the possible values of
    '   these 3 cells may be removed from all other cells within the model

    Friend Overridable Function DoChain() As SudokuStep
        DoChain = Nothing

        DoChain = EliminateRCB(Me.SudokuBoard.Rows)
        If Not DoChain Is Nothing Then Exit Function

        DoChain = EliminateRCB(Me.SudokuBoard.Columns)
        If Not DoChain Is Nothing Then Exit Function

        DoChain = EliminateRCB(Me.SudokuBoard.Blocks)
    End Function

    Friend Function EliminateRCB(ByVal myRows As List(Of SudokuCellList)) As SudokuStep
        EliminateRCB = Nothing
        For Each myRow In myRows
            myChain = New SudokuCellList
            ' can there be a chain here?
            If myRow.PossibleValuesGameRules.Count > nChain Then
                EliminateRCB = AddCell2Chain(0)
                '  stop searching if first solution has been found
                If Not EliminateRCB Is Nothing Then Exit For
            End If
        Next
    End Function

    ''' <summary>
    ''' Every call shown passes an expression, so changes to myIndex do not reach the caller.
    ''' </summary>
    Private Function AddCell2Chain(ByRef myIndex As Integer) As SudokuStep
        AddCell2Chain = Nothing
        ' The chain length on entry is restored before returning, so the caller's chain is left
        ' unchanged.
        Dim iLast As Integer = myChain.Count
        Do
            myIndex = myRow.GetNextEmptyCell(myIndex)
            '  myIndex >= 0 = empty cell found
            '  myIndex = -1 = no empty cell found - swap back
            If myIndex >= 0 Then
                Dim myCell As SudokuCell = myRow.Item(myIndex)
                ' An empty cell with fewer than two candidates is passed over, and the scan goes on
                ' with the next cell.
                If myCell.PossibleValues.Count >= 2 Then
                    '   ok, this cell has 2 or more PV
                    '   we want to see which PV are covered by this cell
                    myChain.Add(myRow.Item(myIndex))
                    ' Example: {1,2}, {2,3} and {1,3} join to {1,2,3}, which has 3 values for 3
                    ' cells, so they form a chain.
                    If myChain.Count = Me.nChain Then
                        ' this is a chain; check the result
                        If myChain.ORPVs.Count = Me.nChain Then
                            ' yes, this is a chain; look for cells that can be eliminated
                            AddCell2Chain = DeletePVs(myChain, myRow)
                            If Not AddCell2Chain Is Nothing Then Exit Do
                        End If
                    Else
                        ' try the next cell
                        AddCell2Chain = Me.AddCell2Chain(myIndex + 1)
                        If Not AddCell2Chain Is Nothing Then
                            Exit Do
                        End If
                    End If
                Else
                    AddCell2Chain = Nothing
                    myIndex = myIndex + 1
                    Continue Do
                End If
            Else
                AddCell2Chain = Nothing
                Exit Do
            End If

            '   try with a smaller nChain by simply dropping off the last chain element
            '   the remaining (nChain - 1) elements may again be the start of a chain (3,2 or 2,3)
            '   this recursive procedure allows for different combinations to be found

            '   it might be possible that the chain to be discarded is a smaller chain. 
            '   the next procedure call will try to continue with this discarded chain

            myChain.Pop()
            myIndex = myIndex + 1
        Loop
        Do While myChain.Count > iLast
            myChain.Pop()
        Loop
    End Function

    ''' <summary>
    ''' Returns Nothing if no cell loses a value. The text is built even in that case.
    ''' </summary>
    Private Function DeletePVs(ByVal myChain As SudokuCellList, ByVal myRow As SudokuCellList) As SudokuStep
        Dim myStep As New SudokuStep
        myStep.LastDifficulty = Difficulty
        If Not amGenerating Then
            myStep.Heading = Name
            myStep.Text = Name & " found in cells " & myChain.ToStringCells & " in " & myRow.ToString & ".  "
            myStep.Text &= WebSnippets.LinkOpenBrowser(ModuleMain.Globals.SudokuHelpDirectory, HelpPage, "See Help")
            myStep.InvolvedCells = myChain.GetCopy
            myStep.Hint = "Look at " & myRow.ToString & ".  Can you eliminate some Possible Values?  "
            myStep.Hint &= WebSnippets.LinkOpenBrowser(ModuleMain.Globals.SudokuHelpDirectory, HelpPage, "See Help")

        End If
        Dim myAffectedCell As SudokuAffectedCell
        DeletePVs = Nothing
        Dim myPVs = myChain.ORPVs
        For Each myCell As SudokuCell In myRow
            If myCell.isEmpty AndAlso Not myChain.Contains(myCell) Then
                myAffectedCell = New SudokuAffectedCell
                myAffectedCell.PreviousPV = myCell.PossibleValues
                ' Example: with the chain {1,2,3}, the cell {1,4,5} becomes {4,5}.
                myAffectedCell.NewPV = myCell.PossibleValues And Not myPVs
                myAffectedCell.Cell = myCell
                ' Only cells that actually lose a value are recorded and changed.
                If Not myAffectedCell.PreviousPV.Equals(myAffectedCell.NewPV) Then
                    myCell.PossibleValues = myAffectedCell.NewPV
                    myStep.AffectedCells.Add(myAffectedCell)
                    DeletePVs = myStep
                End If
            End If
        Next
    End Function

    Public Overridable Property Difficulty() As Integer Implements ISudokuSolutionMethod.Difficulty
        Get
            Return ModuleMain.Globals.Difficulty_MethodNakedChain
        End Get
        Set(ByVal Value As Integer)
            ModuleMain.Globals.Difficulty_MethodNakedChain = Value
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

    Public Overridable Property Active() As Boolean Implements ISudokuSolutionMethod.Active
        Get
            Return ModuleMain.Globals.Active_MethodNakedChain
        End Get
        Set(ByVal Value As Boolean)
            ModuleMain.Globals.Active_MethodNakedChain = Value
        End Set
    End Property

    Public Overridable Function HelpPage() As String
        Return "help_naked_chain.php"
    End Function

    Public Overridable Property Name() As String Implements ISudokuSolutionMethod.Name
        Get
            Return "Naked Chain"
        End Get
        Set(ByVal Value As String)

        End Set
    End Property

End Class
