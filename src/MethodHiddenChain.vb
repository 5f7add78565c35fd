' Finds hidden chains. In a row, column or block, if nChain values can together appear in only
' nChain cells, those cells must hold just those values, so every other possible value is removed
' from them. EliminateNext tries sets of three, then sets of four, scanning rows, then columns,
' then blocks, and returns the first step that changes a cell. The base class's InitValuePositions
' builds the per-unit value positions once, on the first call. The unit being searched is shared
' through myRow, and MethodHiddenPair reuses DoChain with nChain set to 2.
Partial Public Class MethodHiddenChain
    Inherits MethodBaseValuePositions

    ''' <summary>
    ''' Number of legal values; it bounds the value indexes used with ValuePositions.
    ''' </summary>
    Private nPOSSIBLEVALUES As Integer = PV.LegalCharacters.Length
    ''' <summary>
    ''' Friend so a subclass can choose the chain size before calling DoChain.
    ''' </summary>
    Friend nChain As Integer
    ''' <summary>
    ''' Set by EliminateRCB before each search and read by the recursive AddValueToList.
    ''' </summary>
    Private myRow As SudokuCellList
    Private myValueList As PV
    Private amGenerating As Boolean

    Public Sub New(ByVal myBoard As SudokuBoard)
        MyBase.New(myBoard)
        Me.SudokuBoard = myBoard
    End Sub

    Public Overrides Property Difficulty() As Integer
        Get
            Return Globals.Difficulty_MethodHiddenChain
        End Get
        Set(ByVal value As Integer)
            Globals.Difficulty_MethodHiddenChain = value
        End Set
    End Property

    Public Overrides Function EliminateNext() As SudokuStep
        Dim s As SudokuStep

        If Me.SudokuBoard.SudokuBoardControl Is Nothing Then
            amGenerating = True
        Else
            amGenerating = False
        End If

        ' Value positions are built only on the first call; hasBeenExecuted stops them being
        ' rebuilt later.
        If Not hasBeenExecuted Then
            InitValuePositions()
            hasBeenExecuted = True
        End If

        s = Nothing
        If Active = False Then
            Return s
        End If

        ' Do the chain of three first
        nChain = 3
        s = DoChain()
        If Not s Is Nothing Then
            Return s
        End If

        ' Then do the chain of four
        nChain = 4
        s = DoChain()

        Return s
    End Function

    ''' <summary>
    ''' Uses whatever nChain holds and returns the first step found, searching rows, then columns,
    ''' then blocks.
    ''' </summary>
    Friend Overridable Function DoChain() As SudokuStep
        Dim s As SudokuStep = Nothing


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
    ''' Tries each unit of the list in turn and returns the first step found.
    ''' </summary>
    Private Function EliminateRCB(ByVal myRows As List(Of SudokuCellList)) As SudokuStep
        Dim s As SudokuStep = Nothing
        For i As Integer = 0 To myRows.Count - 1
            myRow = myRows(i)
            ' Starts each unit with an empty value set from the first value index.
            s = AddValueToList(New PV(""), 0)
            If Not s Is Nothing Then Exit For
        Next
        Return s
    End Function

    ''' <summary>
    ''' Builds value sets in ascending order: it adds value i, recurses from i+1 until the set has
    ''' nChain members, then tests it. With nChain 3 the sets run {1,2,3}, {1,2,4} and onward.
    ''' Values with no position in the unit are skipped.
    ''' </summary>
    Private Function AddValueToList(ByVal argValueList As PV, ByRef myIndex As Integer) As SudokuStep
        Dim s As SudokuStep = Nothing
        Dim myValueList As PV
        Dim myTempValue As Char
        Dim i As Integer
        myValueList = argValueList


        ' For all other entries
        For i = myIndex To nPOSSIBLEVALUES - 1

            ' Add the new value to the list
            If myRow.ValuePositions(i).Count > 0 Then
                myTempValue = PV.LegalCharacters(i)
                myValueList = myValueList.Add(myTempValue)
                If myValueList.Count = nChain Then
                    ' Perfect.  We have identified the numbers that chain in the chain...

                    ' Now see if we can OR them together for the right length and positions
                    Dim myHiddenOR As PV
                    myHiddenOR = ORPositions(myValueList, myRow)

                    ' If the values' positions cover exactly nChain cells, the values are confined
                    ' there. For example, values 2,5,7 at positions {0,3}, {3,8} and {0,8} give
                    ' the union {0,3,8}, which has a count of 3.
                    If myHiddenOR.Count = nChain Then
                        ' Well done... we have found a chain

                        ' Delete other PVs from the combinations
                        s = DeletePVs(myRow, myValueList, myHiddenOR)
                        ' If DeletePVs removed nothing, the search goes on with the next
                        ' combination.
                        If Not s Is Nothing Then
                            Exit For
                        End If

                    End If
                Else
                    ' Go deeper into the orginal loop
                    s = AddValueToList(myValueList, i + 1)
                    If Not s Is Nothing Then
                        Exit For
                    End If
                End If

                ' We will not need the value anymore
                myValueList = myValueList.Remove(myTempValue)

            End If
        Next
        Return s

    End Function

    ''' <summary>
    ''' Returns the union of the unit positions of every value in the list.
    ''' </summary>
    Private Function ORPositions(ByVal myValueList As PV, ByVal myRow As SudokuCellList) As PV
        Dim myOrValue As Integer
        Dim myOR As New PV("")

        ' For all other entries
        For Each myOrValue In myValueList
            myOR = myOR Or myRow.ValuePositions(myOrValue)
        Next

        ' Return the combined positions
        Return myOR

    End Function

    Private Function DeletePVs(ByVal myRow As SudokuCellList, ByVal myValueList As PV, ByVal myORPositions As PV) As SudokuStep
        Dim s As SudokuStep = Nothing
        Dim myAct As SudokuAffectedCell = Nothing
        Dim myCell As SudokuCell
        Dim mySudokuStep As New SudokuStep
        ' The involved cells are exactly the chain's cells, taken from the combined positions.
        mySudokuStep.InvolvedCells = myRow.GetCellsFromValuePositions(myORPositions)

        ' Create the step
        If amGenerating = False Then
            mySudokuStep.Heading = Name
            mySudokuStep.Text = "Possible Values (PVs) " & myValueList.ToString & " Found in " & myRow.ToString & ".  "
            mySudokuStep.Text &= "These PVs form a " & Name & ".  "
            mySudokuStep.Text &= LinkOpenBrowser(Globals.SudokuHelpDirectory, HelpPage(), "See Help")

            mySudokuStep.Hint = "Look at " & myRow.ToString & ".  Can you eliminate some Possible Values?  "
            mySudokuStep.Hint &= LinkOpenBrowser(Globals.SudokuHelpDirectory, HelpPage(), "See Help")
        End If
        mySudokuStep.LastDifficulty = Difficulty

        ' Delete all other PVs from the other cells elements
        For Each myCell In mySudokuStep.InvolvedCells

            ' Get inverse of valueList
            Dim myOtherPV As PV
            If myCell.isEmpty Then
                ' These are the cell's values outside the chain. Removing them leaves the cell's
                ' values that are in the chain. For example, a cell with {1,2,5,9} and chain
                ' {2,5,7} keeps {2,5}.
                myOtherPV = myCell.PossibleValues And Not myValueList

                ' Delete PVs from cell
                myAct = New SudokuAffectedCell
                myAct.PreviousPV = myCell.PossibleValues
                myAct.NewPV = myCell.PossibleValues And Not myOtherPV

                ' Only cells that actually change are recorded. If no cell changes, s stays
                ' Nothing, so a chain with nothing to remove gives no step.
                If Not myAct.PreviousPV.Equals(myAct.NewPV) Then
                    myAct.Cell = myCell
                    myCell.PossibleValues = myAct.NewPV
                    mySudokuStep.AffectedCells.Add(myAct)
                    s = mySudokuStep
                End If
            End If
        Next

        Return s
    End Function

    ''' <summary>
    ''' Overridable, so a subclass's help link appears in the step text.
    ''' </summary>
    Public Overridable Function HelpPage() As String
        Return "help_hidden_chain.php"
    End Function

    Public Overrides Property Name() As String
        Get
            Return "Hidden Chain"
        End Get
        Set(ByVal value As String)

        End Set
    End Property

    Public Overrides Property Active() As Boolean
        Get
            Return Globals.Active_MethodHiddenChain
        End Get
        Set(ByVal value As Boolean)
            Globals.Active_MethodHiddenChain = value
        End Set
    End Property


End Class
