''' <summary>
''' For each value, picks nChain rows in which the value has 1 to nChain positions. Their positions
''' together must span exactly nChain columns. The value is then removed from every other empty cell
''' in those columns.
''' </summary>
Public Class MethodXWing : Inherits MethodBaseValuePositions

    Private myLength As Integer
    Friend nChain As Integer
    ''' <summary>
    ''' Indexed by the SudokuCellListType passed in, so the order must match that enum's values.
    ''' </summary>
    Private sTypes() As String = {"Rows", "Columns", "Blocks"}
    Private myMatchingRowStack As Stack(Of SudokuCellList)
    Private myRows, myCols As List(Of SudokuCellList)
    Private myInvolvedColumns As List(Of SudokuCellList)
    Private amGenerating As Boolean
    Public Sub New(ByVal myBoard As SudokuBoard)
        MyBase.New(myBoard)
        ' Used both as the number of values and as the number of rows to scan. The board must have
        ' as many lines as legal characters, e.g. 9 and 9.
        myLength = SudokuBoard.LegalCharacters.Length
    End Sub
    Public Overrides Property Difficulty() As Integer
        Get
            Return ModuleMain.Globals.Difficulty_MethodXWing
        End Get
        Set(ByVal Value As Integer)
            ModuleMain.Globals.Difficulty_MethodXWing = Value
        End Set
    End Property

#Region "Solving"
    Public Overrides Function EliminateNext() As SudokuStep
        If Not hasBeenExecuted Then
            InitValuePositions()
            hasBeenExecuted = True
        End If

        EliminateNext = Nothing
        If Not Active Then Exit Function

        'Set the general status
        If SudokuBoard.SudokuBoardControl Is Nothing Then
            amGenerating = True
        Else
            amGenerating = False
        End If

        ' Execution for X-Wing
        nChain = 2

        EliminateNext = DoXWing()
    End Function

    ''' <summary>
    ''' Rows are tried against columns first, then columns against rows. The first step found is
    ''' returned.
    ''' </summary>
    Public Function DoXWing() As SudokuStep

        ' the X-Wing execution can be made once for the Rows and then once again for the Columns
        DoXWing = EliminateRCB(SudokuCellListType.Row, SudokuCellListType.Column)
        If DoXWing IsNot Nothing Then
            ' finished with this method
            Exit Function
        End If

        ' Find the PV that is only found in two columns between two rows
        DoXWing = EliminateRCB(SudokuCellListType.Column, SudokuCellListType.Row)
        If DoXWing IsNot Nothing Then
            ' finished with this method
            Exit Function
        End If

    End Function

    Private Function ToStringRCBNames(ByVal myRCBs As List(Of SudokuCellList)) As String

        ToStringRCBNames = ""
        For nCount As Integer = 0 To myRCBs.Count - 1
            ToStringRCBNames &= " " & myRCBs.Item(nCount).ToString
        Next

    End Function

    Friend Function EliminateRCB(ByVal type1 As SudokuCellListType, ByVal type2 As SudokuCellListType) As SudokuStep

        ' Set up the list of rows in the entire sudoku
        EliminateRCB = Nothing
        myRows = Me.SudokuBoard(type1)
        myCols = Me.SudokuBoard(type2)

        ' Search down each row (range 1 to 9).
        For myValue_index As Integer = 0 To myLength - 1

            ' set up the stack to hold the number of rows
            myMatchingRowStack = New Stack(Of SudokuCellList)
            EliminateRCB = AddRowToStack(myValue_index, 0, type1, type2)  '0=Start myMatchingRowStack with [rowA(1)] and [rowB(2)]
            If EliminateRCB IsNot Nothing Then
                Exit Function       ' Found the value
            End If
        Next

    End Function

    ''' <summary>
    ''' Tries row combinations in increasing index order by recursion. Each pushed row makes the
    ''' next level start at the following index. Example, nChain 3: rows 0,1,2, then 0,1,3, and so
    ''' on.
    ''' </summary>
    Private Function AddRowToStack(ByVal iValue As Integer, ByVal myRowIndex As Integer, ByVal type1 As SudokuCellListType, ByVal type2 As SudokuCellListType) As SudokuStep

        ' This function needs to get called recursivly until myMatchingRowStack.Count = nChain, when it is then
        ' time to check the integity of the RowStack.

        AddRowToStack = Nothing
        For nRowCount As Integer = myRowIndex To myLength - 1
            Dim myRowTemp As SudokuCellList
            Dim nCountValuePositions As Integer
            Dim dValue As Char

            ' Set local variable
            myRowTemp = myRows.Item(nRowCount)
            ' This is the set of positions the value still has in the row; Count is how many there
            ' are.
            nCountValuePositions = myRowTemp.ValuePositions(iValue).Count

            ' check whether the value position exists in the row AND if it is restricted to the
            ' number of rows we are searching for
            ' http://www.websudoku.com/?level=4&set_id=1635086257
            If (nCountValuePositions > 0) And (nCountValuePositions <= nChain) Then

                ' set local variables
                dValue = PV.LegalCharacters(iValue)

                ' Continue to increase the stack
                myMatchingRowStack.Push(myRowTemp)

                ' Found enough possible rows yet?
                If myMatchingRowStack.Count = nChain Then

                    SetInvolvedColumns(iValue, type2)

                    ' Check to see whether the number of column values is equal the rows
                    If myInvolvedColumns.Count = nChain Then
                        ' further checks need to be performed to verify whether further
                        ' PVs can be removed from columns

                        ' We found a value!  Delete this PV and get out of town!
                        AddRowToStack = DeletePVs(myRows, iValue, type1, type2)
                        If AddRowToStack IsNot Nothing Then
                            Exit Function
                        End If

                    End If
                Else

                    AddRowToStack = AddRowToStack(iValue, nRowCount + 1, type1, type2)
                    If AddRowToStack IsNot Nothing Then
                        Exit Function
                    End If
                End If

                ' remove the stack entry since it was not found
                myMatchingRowStack.Pop()

            End If
        Next

    End Function

    ''' <summary>
    ''' Union of the value's positions across the stacked rows. Example: {2,6} and {2,6} give {2,6}.
    ''' </summary>
    Private Function ORPositions(ByVal iValue As Integer) As PV
        ' Gather the value positions for the value in question

        Dim myRowEnum As Stack(Of SudokuCellList).Enumerator
        Dim myRow As SudokuCellList
        Dim myValuePosition As PV

        ' set the loop control variable
        myRowEnum = myMatchingRowStack.GetEnumerator

        ' Start with a blank slate and gain additional positions as needed
        myValuePosition = New PV("")
        While myRowEnum.MoveNext
            myRow = myRowEnum.Current
            myValuePosition = myValuePosition Or myRow.ValuePositions(iValue)
        End While

        Return myValuePosition

    End Function

    ''' <summary>
    ''' These cells hold the value inside the stacked rows. DeletePVs leaves them untouched.
    ''' </summary>
    Private Function GetInvolvedCells(ByVal iValue As Integer) As SudokuCellList
        ' Write all of the cells that are involved
        Dim myRowEnum As Stack(Of SudokuCellList).Enumerator
        Dim myCellList As SudokuCellList
        Dim myCellListTemp As SudokuCellList
        Dim myInvolvedCells As SudokuCellList
        Dim myCellTemp As SudokuCell

        ' set the loop control variable
        myRowEnum = myMatchingRowStack.GetEnumerator

        ' Start with a blank slate and gain additional positions as needed
        myCellList = New SudokuCellList
        While myRowEnum.MoveNext
            myCellListTemp = myRowEnum.Current
            myInvolvedCells = myCellListTemp.GetCellsFromValuePositions(myCellListTemp.ValuePositions(iValue))  ' position of cValue in myRow 
            For Each myCellTemp In myInvolvedCells
                myCellList.Add(myCellTemp)
            Next
        End While

        Return myCellList

    End Function

    ''' <summary>
    ''' Collects the distinct type2 lists crossed by the value's positions in the stacked rows.
    ''' </summary>
    Private Sub SetInvolvedColumns(ByVal iValue As Integer, ByVal type2 As SudokuCellListType)
        ' Write all of the columns involved in the X-Wing
        Dim myRowEnum As Stack(Of SudokuCellList).Enumerator
        Dim myCellList, myCellListTemp As SudokuCellList
        Dim myInvolvedCell As SudokuCell  ' listed as involved in the x-wing
        Dim myColumnTemp As SudokuCellList

        ' set the loop control variable
        myRowEnum = myMatchingRowStack.GetEnumerator

        ' Start with a blank slate and gain additional positions as needed
        myInvolvedColumns = New List(Of SudokuCellList)
        While myRowEnum.MoveNext
            myCellListTemp = myRowEnum.Current()
            myCellList = myCellListTemp.GetCellsFromValuePositions(myCellListTemp.ValuePositions(iValue))  ' position of cValue in myRow 
            For Each myInvolvedCell In myCellList
                ' select the cell in the column identified by the row
                myColumnTemp = myInvolvedCell(type2)
                If Not myInvolvedColumns.Contains(myColumnTemp) Then
                    myInvolvedColumns.Add(myInvolvedCell(type2))
                End If
            Next
        End While

    End Sub


    ''' <summary>
    ''' Changes cell PVs as it goes. Returns the step only if at least one cell lost the value,
    ''' otherwise Nothing.
    ''' </summary>
    Private Function DeletePVs(ByVal myRows As List(Of SudokuCellList), ByVal iValue As Integer, ByVal type1 As SudokuCellListType, ByVal type2 As SudokuCellListType) As SudokuStep
        ' Gather the positions that are possible for the value in question and delete those PVs from anything else other than the current rows

        ' Call helper functions to set up the variables
        Dim myCValue As Char = PV.LegalCharacters(iValue)
        Dim myStep As SudokuStep
        Dim myAffectedCell As SudokuAffectedCell = Nothing
        Dim myInvolvedCell As SudokuCell
        Dim mxCol As List(Of SudokuCellList).Enumerator
        Dim mxCells As List(Of SudokuCell).Enumerator
        Dim mxColumn As SudokuCellList
        Dim myPV As PV

        ' initialize the variables
        myStep = Nothing

        ' Set the PV for "and"
        myPV = New PV(myCValue)

        ' Set up the involved cells
        DeletePVs = New SudokuStep
        DeletePVs.InvolvedCells = GetInvolvedCells(iValue)

        ' find all columns
        mxCol = myInvolvedColumns.GetEnumerator
        While mxCol.MoveNext

            mxColumn = mxCol.Current
            mxCells = mxColumn.GetEnumerator
            While mxCells.MoveNext
                myInvolvedCell = mxCells.Current

                '#1 this cell cannot be a cell that has already been identified 
                '#2 this cell has to be blank
                If (myInvolvedCell.isEmpty) AndAlso (Not DeletePVs.InvolvedCells.Contains(myInvolvedCell)) Then

                    ' set up an affected cell
                    myAffectedCell = New SudokuAffectedCell
                    With myAffectedCell
                        .PreviousPV = myInvolvedCell.PossibleValues
                        ' Only myCValue is taken out; the other PVs are kept.
                        .NewPV = myInvolvedCell.PossibleValues And Not myPV
                    End With

                    ' Cells that did not hold the value are not recorded.
                    If (Not myAffectedCell.PreviousPV.Equals(myAffectedCell.NewPV)) Then

                        ' remember this for printing
                        myAffectedCell.Cell = myInvolvedCell

                        ' All tests have been passed, so register the solve step to celebrate
                        myInvolvedCell.PossibleValues = myAffectedCell.NewPV

                        ' add the step to the solution
                        DeletePVs.AffectedCells.Add(myAffectedCell)
                        ' Marks that at least one cell changed; only then is the step returned.
                        myStep = DeletePVs

                    End If


                End If
            End While
        End While


        ' print documentation
        If myStep IsNot Nothing Then
            DeletePVs.LastDifficulty = Difficulty

            If Not amGenerating Then

                ' Set up the text of the step solve
                DeletePVs.Heading = Name
                DeletePVs.Text &= "The Possible Value (PV) " & myCValue
                DeletePVs.Text &= " is found in only " & nChain & " positions in " & RowStackString() & ".  "
                DeletePVs.Text &= "The value " & myCValue _
                    & " must therefore be located in these " & sTypes(type1) & " and "
                DeletePVs.Text &= " can be deleted from all other cells in the matching " & sTypes(type2) & ".  "
                DeletePVs.Text &= WebSnippets.LinkOpenBrowser(ModuleMain.Globals.SudokuHelpDirectory, HelpPage, "See Help")

                ' set up the hinting system
                DeletePVs.Hint = "Please look at " & RowStackString() & ". What do you notice?  "
                DeletePVs.Hint &= WebSnippets.LinkOpenBrowser(ModuleMain.Globals.SudokuHelpDirectory, HelpPage, "See Help")

            End If

        End If

        Return myStep

    End Function

    ''' <summary>
    ''' The stack yields the newest row first, and each row is put in front of the text. The result
    ''' follows push order, which is ascending row index.
    ''' </summary>
    Private Function RowStackString() As String
        ' Write a string based on the contents of myMatchingRowStack
        ' ie: Row 7 and Row 2 and Row 1

        Dim myRowEnum As Stack(Of SudokuCellList).Enumerator
        Dim myRow As SudokuCellList = Nothing

        RowStackString = ""
        myRowEnum = myMatchingRowStack.GetEnumerator
        While myRowEnum.MoveNext

            ' What is the next row to display?
            myRow = myRowEnum.Current

            ' Select the appropriate string to be displayed
            If RowStackString.Equals("") Then
                RowStackString = myRow.ToString
            Else
                RowStackString = myRow.ToString & " and " & RowStackString
            End If

        End While

    End Function

#End Region

    Public Overrides Property Name() As String
        Get
            Return "X-Wing"
        End Get
        Set(ByVal value As String)
        End Set
    End Property

    Public Overridable Function HelpPage() As String
        Return "help_xwing.php"
    End Function


    Public Overrides Property Active() As Boolean
        Get
            Return ModuleMain.Globals.Active_MethodXWing
        End Get
        Set(ByVal Value As Boolean)
            ModuleMain.Globals.Active_MethodXWing = Value
        End Set
    End Property

End Class
