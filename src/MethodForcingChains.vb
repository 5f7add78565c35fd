Public Class MethodForcingChains
    Inherits MethodBaseDoubles

    Private nPOSSIBLEVALUES As Integer = PV.LegalCharacters.Length
    Private myStep As SudokuStep
    ''' <summary>
    ''' Used to avoid unneccessary string concatenations during generation
    ''' </summary>
    ''' <remarks></remarks>
    Private amGenerating As Boolean

    Public Sub New(ByVal myBoard As SudokuBoard)
        MyBase.New(myBoard)

    End Sub

    Public Overrides Property Difficulty() As Integer
        Get
            Return Globals.Difficulty_MethodForcingChains
        End Get
        Set(ByVal value As Integer)
            Globals.Difficulty_MethodForcingChains = value
        End Set
    End Property

    ''' <summary>
    ''' Tries each two-candidate cell in turn and returns the first step found, or Nothing. For each
    ''' cell, chain 1 assumes its first candidate and chain 2 assumes its second; chain 2 is
    ''' followed only when chain 1 produced no step.
    ''' </summary>
    Public Overrides Function EliminateNext() As SudokuStep
        Dim s As SudokuStep = Nothing
        myStep = Nothing


        ' Initialize
        If Me.SudokuBoard.SudokuBoardControl Is Nothing Then
            ' Without a board control, steps get no Heading, Text or Hint. They still carry
            ' LastDifficulty and the affected cells.
            amGenerating = True
        Else
            amGenerating = False
        End If
        ' The two-candidate cell list is built on the first call of this instance only and is
        ' reused afterwards.
        If Not hasBeenExecuted Then
            InitDoublePVCells()
            hasBeenExecuted = True
        End If


        ' Follow chains starting from first value then second value
        For Each myCell As SudokuCell In myDoublePVCells


            ' Create the initial object
            Dim myChain1 As SudokuForcingChain, myChain2 As SudokuForcingChain
            myChain1 = New SudokuForcingChain
            myChain1.Cell = myCell
            myChain1.TrialCellValue = myCell.PossibleValues(0)
            myChain1 = FollowChain(myChain1)
            ' FollowChain reports a step through the myStep field, not through its return value.
            ' The field is cleared once per call, and any step leaves the loop, so it is still
            ' Nothing when the next cell starts.
            s = myStep

            ' Only follow the second value if the first one has not yielded any results
            myChain2 = New SudokuForcingChain
            If s Is Nothing Then
                myChain2.Cell = myCell
                myChain2.TrialCellValue = myCell.PossibleValues(1)
                myChain2 = FollowChain(myChain2)
                s = myStep
            End If


            ' Find common nodes in the chains for both values or delete a  PV
            If s Is Nothing AndAlso (Not (myChain1 Is Nothing) And Not (myChain2 Is Nothing)) Then
                Dim myResultingChain As SudokuForcingChain
                myResultingChain = myChain1.FindCommonChain(myChain2)
                If myResultingChain IsNot Nothing Then
                    s = SetCell(myChain1, myChain2)
                End If
            End If

            ' If we found a step then this is it
            If s IsNot Nothing Then
                Exit For
            End If


        Next

        Return s
    End Function

    ''' <summary>
    ''' Follows the tree for a single starting value.
    ''' </summary>
    ''' <returns>If the return value is nothing then no step was found.  
    ''' Otherwise a step was found and the branches (possibly null) that cause a cancel out is returned.</returns>
    ''' <remarks></remarks>
    Private Function FollowChain(ByVal myChain As SudokuForcingChain) As SudokuForcingChain
        Dim myResult As SudokuForcingChain = Nothing

        Dim iCell As Integer = 0
        Dim myNewCell As SudokuCell

        Do

            ' Find a suitable buddy cell that also has the same PV
            myNewCell = FindNextMatchingBuddyCell(iCell, myChain.Cell, myChain.TrialCellValue)
            If myNewCell Is Nothing Then
                ' No cell was found.  Our branch depth is exhausted.  
                Exit Do

            Else
                Dim myNewTrialCellValue As Integer, myFoundChain As SudokuForcingChain
                Dim myBranchNew As SudokuForcingChain

                ' Another cell was found thus we add a new extension (or branch) to our chain
                myNewTrialCellValue = GetOtherValue(myNewCell, myChain.TrialCellValue)
                myBranchNew = myChain.AddChildBranch(myNewCell, myNewTrialCellValue)

                ' If we have come to a cell we already went through then we can cancel a possible value
                myFoundChain = myChain.FindInParent(myNewCell)
                If Not myFoundChain Is Nothing Then
                    ' It doesn't end there if both values are always the same
                    If myFoundChain.TrialCellValue <> myBranchNew.TrialCellValue Then
                        myStep = DeletePV(myBranchNew)
                        If myStep Is Nothing Then
                            ' nothing happend, fall through
                        Else
                            ' At least one step was created that deleted a possible value
                            Exit Do
                        End If
                    End If
                Else
                    ' We do not yet have an ending.  We will check the branch further.
                    myResult = FollowChain(myBranchNew)
                    If Not myStep Is Nothing Then
                        ' desired end has been reached
                        Exit Do

                    End If
                End If

            End If


        Loop

        Return myResult
    End Function

    ''' <summary>
    ''' Returns the candidate of a two-candidate cell that is not myValue. If myValue matches
    ''' neither, the first candidate is returned.
    ''' </summary>
    Private Function GetOtherValue(ByVal myCell As SudokuCell, ByVal myValue As Integer) As Integer
        If myValue = myCell.PossibleValues(0) Then
            Return myCell.PossibleValues(1)
        End If

        Return myCell.PossibleValues(0)

    End Function

    ''' <summary>
    ''' iCell is ByRef, so the caller resumes scanning after the returned cell and the next call
    ''' yields the next match. Returns Nothing when the list is exhausted.
    ''' </summary>
    Private Function FindNextMatchingBuddyCell(ByRef iCell As Integer, ByVal myCurrentCell As SudokuCell, ByVal iValue As Integer) As SudokuCell
        FindNextMatchingBuddyCell = Nothing
        If myDoublePVCells.Count = 0 Then
            Exit Function

        End If
        If iCell >= myDoublePVCells.Count Then
            Exit Function

        End If

        Dim myLoopCell As SudokuCell
        While iCell < myDoublePVCells.Count
            myLoopCell = myDoublePVCells(iCell)
            If myLoopCell IsNot myCurrentCell AndAlso myLoopCell.isBuddy(myCurrentCell) IsNot Nothing Then
                ' It is a buddy, but does it have the same possible values
                If myLoopCell.PossibleValues.Contains(iValue) Then
                    FindNextMatchingBuddyCell = myLoopCell
                    iCell += 1
                    Exit While
                End If
            End If

            iCell += 1
        End While

    End Function

    ''' <summary>
    ''' The contradiction disproves the starting assumption, so only the starting cell loses its
    ''' trial value. myChain supplies the involved cells.
    ''' </summary>
    Private Function DeletePV(ByVal myChain As SudokuForcingChain) As SudokuStep
        Dim s As New SudokuStep
        Dim myStartingChain As SudokuForcingChain = myChain.StartingChain
        ' TrialCellValue is zero based and is shown as the digit one higher, so 4 becomes '5'.
        ' CChar keeps only the first character, so this relies on values 0 to 8.
        Dim myStartingCellValue As Char = CChar(CStr(myStartingChain.TrialCellValue + 1))
        Dim myAct As SudokuAffectedCell

        ' Create the step
        If amGenerating = False Then
            s.Heading = Name
            s.Text = "Forcing Chain Type 1: Setting " & myChain.ToStringImplies & ".  "
            s.Text &= "But cell " & myChain.Cell.ToString & " can not be set to two values at the same time.  "
            s.Text &= "Therefore the orginal assumption that cell " & myStartingChain.Cell.ToString & "=" & myStartingCellValue & " creates a contradiction.  In other words cell " & myStartingChain.Cell.ToString & " can not be " & myStartingCellValue & ".  "
            s.Text &= LinkOpenBrowser(Globals.SudokuHelpDirectory, HelpPage(), "See Help")


            s.Hint = "Look at cell " & myChain.Cell.ToString & ".  What Possible Value can it be? or can not be?  "
            s.Hint &= LinkOpenBrowser(Globals.SudokuHelpDirectory, HelpPage(), "See Help")
        End If
        s.LastDifficulty = Difficulty


        ' The step itself
        myAct = New SudokuAffectedCell
        ' PreviousPV is read before the removal so the step can be undone.
        myAct.PreviousPV = myStartingChain.Cell.PossibleValues
        myAct.Cell = myStartingChain.Cell

        myStartingChain.Cell.PossibleValues = myStartingChain.Cell.PossibleValues.Remove(myStartingCellValue)
        myAct.NewPV = myStartingChain.Cell.PossibleValues

        ' Involved Cells
        s.InvolvedCells = myChain.ChainCells

        s.AffectedCells.Add(myAct)

        Return s
    End Function

    ''' <summary>
    ''' Sets myChainA.Cell to myChainA's trial value and lists the cells of both chains as involved.
    ''' </summary>
    Private Function SetCell(ByVal myChainA As SudokuForcingChain, ByVal myChainB As SudokuForcingChain) As SudokuStep
        Dim myCell As SudokuCell = myChainA.Cell
        Dim s As New SudokuStep
        Dim mySetValue As Char
        Dim myAct As SudokuAffectedCell

        mySetValue = CChar(CStr(myChainA.TrialCellValue + 1))
        If amGenerating = False Then
            s.Heading = Name
            s.Text = "Forcing Chain Type 2.  We have two chains starting at cell " & myChainA.StartingChain.Cell.ToString & ".  "
            s.Text &= "Chain A: " & myChainA.ToStringImplies & ".  "
            s.Text &= "Chain B: " & myChainB.ToStringImplies & ".  "
            s.Text &= "Both Chains imply that cell " & myCell.ToString & " must equal " & mySetValue & ".  "
            s.Text &= LinkOpenBrowser(Globals.SudokuHelpDirectory, HelpPage(), "See Help")


            s.Hint = "Look at cell " & myCell.ToString & ".  What Possible Value can it be? or can not be?  "
            s.Hint &= LinkOpenBrowser(Globals.SudokuHelpDirectory, HelpPage(), "See Help")
        End If
        s.LastDifficulty = Difficulty


        ' Both chains force the cell to the same value
        myAct = New SudokuAffectedCell
        ' An empty PreviousValue records that the cell was unset before this step.
        myAct.PreviousValue = ""
        myAct.PreviousPV = myCell.PossibleValues
        myAct.Cell = myCell


        myCell.CellValue = mySetValue
        ' After the cell is set, its candidates shrink to its own value.
        myCell.PossibleValues = New PV(myCell.CellValue)

        myAct.NewValue = myCell.CellValue
        myAct.NewPV = myCell.PossibleValues

        s.InvolvedCells.AddRange(myChainA.ChainCells)
        s.InvolvedCells.AddRange(myChainB.ChainCells)
        s.AffectedCells.Add(myAct)


        Return s
    End Function

    Public Overrides Property Name() As String
        Get
            Return "Forcing Chains"
        End Get
        Set(ByVal value As String)

        End Set
    End Property

    Public Overridable Function HelpPage() As String
        Return "help_forcing_chain.php"
    End Function

    Public Overrides Property Active() As Boolean
        Get
            Return Globals.Active_MethodForcingChains
        End Get
        Set(ByVal value As Boolean)
            Globals.Active_MethodForcingChains = value
        End Set
    End Property

End Class
