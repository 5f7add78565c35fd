''' <summary>
''' One square of the board. It knows its row, column and block lists, and optionally mirrors its
''' state to a SudokuCellControl.
''' </summary>
Public Class SudokuCell

    ' each cell is a starting value or it is not
    Private myIsStartingValue As Boolean
    Public Property isStartingValue() As Boolean
        Get
            Return myIsStartingValue
        End Get
        Set(ByVal value As Boolean)
            ' The control is updated through its NoRecursion setter so it does not call this
            ' property again.
            If Not SudokuCellControl Is Nothing Then
                SudokuCellControl.SetisStartingValueNoRecursion(value)
            End If
            myIsStartingValue = value
        End Set
    End Property
    ''' <summary>
    ''' Sets only the field and leaves SudokuCellControl untouched.
    ''' </summary>
    Public Sub SetisStartingValueNoRecursion(ByVal value As Boolean)
        myIsStartingValue = value
    End Sub

    ' each cell knows the lists of cells it is in
    ' order is Row, Columns, Block
    Private myRow As SudokuCellList
    Private myColumn As SudokuCellList
    Private myBlock As SudokuCellList

    Private mySudokuCellControl As SudokuCellControl
    Property SudokuCellControl() As SudokuCellControl
        Get
            Return mySudokuCellControl
        End Get
        Set(ByVal value As SudokuCellControl)
            mySudokuCellControl = value
        End Set
    End Property

    Private myCellValue As String = ""
    Private Shared myLegalCharacters As String = PV.LegalCharacters()
    Private Shared ALPHABET As String = "ABCDEFGHIJKLMNOPQRSTUVWXYZ"

    Private myPreviousCellValue As String
    Private myPreviousCellValueForGameRules As String

    Private myPossibleValues As PV
    Private myPossibleValuesGenerator As PV
    Private myPossibleValuesRemoved As PV
    Private myCellValueSolved As String
    Private myRank As Integer
    Private myCellColor As SudokuCellColor
    Private myPencilMarkMode As PencilMarkModeEnum


    ''' <summary>
    ''' Declared without a type, so Rank returns Object.
    ''' </summary>
    Public ReadOnly Property Rank()
        Get
            Return myRank
        End Get
    End Property

    ''' <summary>
    ''' Packs the three list ranks into one number, largest first. For example, ranks 4, 7 and 2
    ''' give 7 * 100 + 4 * 10 + 2 = 742. Digits stay separate only while each list rank is 0 to 9.
    ''' </summary>
    Public Sub SetRank()

        Dim myVals As List(Of Integer)

        myVals = New List(Of Integer)
        myVals.Add(Me.Row.Rank)
        myVals.Add(Me.Column.Rank)
        myVals.Add(Me.Block.Rank)
        myVals.Sort()
        myRank = myVals(2) * 100 + myVals(1) * 10 + myVals(0)
        Return

    End Sub
    ' used to fill set all peers to limited PVs
    Default ReadOnly Property RCB(ByVal mySudokuCellListType As SudokuCellListType) As SudokuCellList
        Get
            If mySudokuCellListType = SudokuCellListType.Row Then
                Return Row
            ElseIf mySudokuCellListType = SudokuCellListType.Column Then
                Return Column
            ElseIf mySudokuCellListType = SudokuCellListType.Block Then
                Return Block
            Else
                Return Nothing
            End If
        End Get
    End Property


    Public Property CellValueSolved() As String
        Get
            Return myCellValueSolved

        End Get
        Set(ByVal value As String)
            myCellValueSolved = value
        End Set
    End Property
    ''' <summary>
    ''' The old colour's entry in all three lists is cleared before the new colour is applied, so a
    ''' recoloured cell does not stay registered under its former colour.
    ''' </summary>
    Property CellColor() As SudokuCellColor
        Get
            Return myCellColor
        End Get
        Set(ByVal value As SudokuCellColor)
            ' first clear the board of that color
            If myCellColor = SudokuCellColor.Blue Then
                Row.BlueCell(True) = Nothing
                Column.BlueCell(True) = Nothing
                Block.BlueCell(True) = Nothing
            ElseIf myCellColor = SudokuCellColor.Red Then
                Row.RedCell(True) = Nothing
                Column.RedCell(True) = Nothing
                Block.RedCell(True) = Nothing
            End If


            myCellColor = value
            If (myCellColor = SudokuCellColor.Blue) Then
                Row.BlueCell(True) = Me
                Column.BlueCell(True) = Me
                Block.BlueCell(True) = Me
            ElseIf myCellColor = SudokuCellColor.Red Then
                Row.RedCell(True) = Me
                Column.RedCell(True) = Me
                Block.RedCell(True) = Me
            End If

        End Set
    End Property

    Public Property iValue() As Integer
        Get
            ' Zero-based digit index, so "5" gives 4. An empty or non-numeric value gives Val = 0,
            ' hence -1.
            Return Val((CellValue)) - 1
        End Get
        Set(ByVal value As Integer)

        End Set
    End Property
    ' the value of a cell is the value the cell is set at
    Public Property CellValue() As String
        Get
            Return myCellValue
        End Get
        Set(ByVal value As String)
            ' The control is updated first, then the model through SetCellValueNoRecursion.
            If Not SudokuCellControl Is Nothing Then
                SudokuCellControl.SetCellValueNoRecursion(value)
            End If
            SetCellValueNoRecursion(value)
        End Set
    End Property

    Public Sub SetCellValueNoRecursion(ByVal myValue As String)

        ' if illegal character, set value to ""
        If Not PV.isLegal(myValue) Then myValue = ""

        ' if the cell does not have the game value do the stuff that follows
        ' otherwise just refresh the display of the sudokuBoardControl. This is done in SudokuBoardControl.SetGameValues()
        If Not myCellValue.Equals(myValue) Then

            ' The old value is saved before myCellValue is overwritten, so it can be restored to
            ' the peers' limits or used to decide whether a rescan is needed.
            myPreviousCellValueForGameRules = myCellValue
            ' set the game value to new value and set the display
            myCellValue = myValue

            ' myIsStarting values gets cleared when the cell is set to empty
            If String.IsNullOrEmpty(myValue) Then isStartingValue = False

            ' this code is called if there is not just an initial value now present
            If Not String.IsNullOrEmpty(myPreviousCellValueForGameRules) Then
                ' clear the old cell value and set new cell values according to game rules
                ' remove the value from this cells peers to limit their possible values
                If String.IsNullOrEmpty(myValue) Then
                    ' current cell value is cleared
                    ' reset possibleValues in this cells peers by rescanning for filled neighbors

                    With Row
                        ' The row limit is rebuilt from all values, minus every filled cell's
                        ' value. myCellValue is already "" at this point, so this cell's old value
                        ' is not removed again. FilledNeighbor.Row is the same list as Row.
                        .PossibleValuesGameRules = New PV(PV.NewTypeEnum.All)
                        For Each FilledNeighbor As SudokuCell In Row
                            If FilledNeighbor.isFilled Then
                                FilledNeighbor.Row.PossibleValuesGameRules = FilledNeighbor.Row.PossibleValuesGameRules.Remove(FilledNeighbor.CellValue)
                            End If
                        Next
                    End With

                    With Column
                        .PossibleValuesGameRules = New PV(PV.NewTypeEnum.All)
                        For Each FilledNeighbor As SudokuCell In Column
                            If FilledNeighbor.isFilled Then
                                FilledNeighbor.Column.PossibleValuesGameRules = FilledNeighbor.Column.PossibleValuesGameRules.Remove(FilledNeighbor.CellValue)
                            End If
                        Next
                    End With
                    With Block
                        .PossibleValuesGameRules = New PV(PV.NewTypeEnum.All)
                        For Each FilledNeighbor As SudokuCell In Block
                            If FilledNeighbor.isFilled Then
                                FilledNeighbor.Block.PossibleValuesGameRules = FilledNeighbor.Block.PossibleValuesGameRules.Remove(FilledNeighbor.CellValue)
                            End If
                        Next
                    End With

                Else
                    ' this cell got a new value.
                    ' give the previous value back to the peer PVs
                    Row.PossibleValuesGameRules = Row.PossibleValuesGameRules.Add(myPreviousCellValueForGameRules)
                    ' For a change such as "3" to "7", the old 3 is given back here and the 7 is
                    ' removed further down, in all three lists.
                    Column.PossibleValuesGameRules = Column.PossibleValuesGameRules.Add(myPreviousCellValueForGameRules)
                    Block.PossibleValuesGameRules = Block.PossibleValuesGameRules.Add(myPreviousCellValueForGameRules)
                End If
            End If



            ' Runs for both a first value and a changed value, after any give-back above.
            If Not String.IsNullOrEmpty(myCellValue) Then
                ' remove this possible Value from the peerCells possible values limits
                Row.PossibleValuesGameRules = Row.PossibleValuesGameRules.Remove(myCellValue)
                Column.PossibleValuesGameRules = Column.PossibleValuesGameRules.Remove(myCellValue)
                Block.PossibleValuesGameRules = Block.PossibleValuesGameRules.Remove(myCellValue)
                ' if myNewValue is illegal character, the Remove method just won't do anything to the peer Possible Values
            End If
        End If

    End Sub

    Public Property Row() As SudokuCellList
        Get
            Return myRow
        End Get
        Set(ByVal value As SudokuCellList)
            myRow = value
        End Set
    End Property
    Public Property Column() As SudokuCellList
        Get
            Return myColumn
        End Get
        Set(ByVal value As SudokuCellList)
            myColumn = value
        End Set
    End Property
    Public Property Block() As SudokuCellList
        Get
            Return myBlock
        End Get
        Set(ByVal value As SudokuCellList)
            myBlock = value
        End Set
    End Property

    ReadOnly Property isEmpty() As Boolean
        Get
            If String.IsNullOrEmpty(CellValue) Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    ' two cells can be buddies in a row, column ,box, or any other structure
    ReadOnly Property isBuddy(ByVal myPotentialBuddy As SudokuCell) As SudokuCellList
        Get
            ' Checked in the order row, column, block; the first shared list is returned. A cell
            ' compared with itself returns its row.
            If myRow Is myPotentialBuddy.Row Then Return myRow
            If myColumn Is myPotentialBuddy.Column Then Return myColumn
            If myBlock Is myPotentialBuddy.Block Then Return Block

            Return Nothing
        End Get
    End Property
    ''' <summary>
    ''' Both Nothing and "" count as not filled.
    ''' </summary>
    ReadOnly Property isFilled() As Boolean
        Get
            If String.IsNullOrEmpty(CellValue) Then
                Return False
            Else
                Return True
            End If
        End Get
    End Property

    ReadOnly Property IROW() As Integer
        Get
            ' Without a row list this gives 0, the same as the first row. ICOL and IBLOCK do the
            ' same.
            If Me.Row Is Nothing Then Return 0 Else Return Me.Row.Index

        End Get
    End Property

    ReadOnly Property SCOL() As String
        Get
            ' Column index 0 gives "A" and 8 gives "I"; only the first nine letters are reachable
            ' on a 9x9 board.
            Return ALPHABET(ICOL)
        End Get
    End Property

    ReadOnly Property ICOL() As Integer
        Get
            If Me.Column Is Nothing Then Return 0 Else Return Me.Column.Index
        End Get
    End Property

    ReadOnly Property SROW() As String
        Get
            ' One-based row label, so index 0 gives "1".
            Return IROW() + 1
        End Get

    End Property
    ReadOnly Property IBLOCK() As Integer
        Get
            If Me.Block Is Nothing Then Return 0 Else Return Me.Block.Index
        End Get

    End Property
    ReadOnly Property SBLOCK() As String
        Get
            Return (IBLOCK)
        End Get
    End Property


    ''' <summary>
    ''' Goes through the CellValue property so the control and the peers' game-rule limits are
    ''' updated; the starting flag is dropped as well.
    ''' </summary>
    Sub Clear()
        CellValue() = ""
    End Sub


    ' the current solving state of the cell.
    Public Property PossibleValues() As PV
        Get
            Return myPossibleValues
        End Get
        Set(ByVal value As PV)
            ' The field is assigned both before and after notifying the control, so it ends up
            ' holding value.
            myPossibleValues = value
            If Not SudokuCellControl Is Nothing Then
                SudokuCellControl.SetPVNoRecursion(value)
            End If
            myPossibleValues = value
        End Set
    End Property
    Public Sub SetPVNoRecursion(ByVal value As PV)
        myPossibleValues = value
    End Sub

    ' PVgenerator is only used to create randomized initial values
    Public Property PossibleValuesGenerator() As PV
        Get
            Return myPossibleValuesGenerator
        End Get
        Set(ByVal value As PV)
            ' only set it different...or asked to
            If Not Me.myPossibleValuesGenerator.Equals(value) Then
                myPossibleValuesGenerator = value
            End If
        End Set
    End Property

    ReadOnly Property ToString() As String
        Get
            ' Board coordinate such as "C5" for column index 2, row index 4.
            Return (SCOL() & SROW())
        End Get
    End Property

    Sub Test()
    End Sub

    ReadOnly Property PossibleValuesGameRules() As PV
        Get
            ' A cell keeps no limit of its own. The limit is derived on each read from its row,
            ' column and block lists, so a change in any peer shows up at once.
            Return Row.PossibleValuesGameRules And Column.PossibleValuesGameRules _
                            And Block.PossibleValuesGameRules
        End Get
    End Property

End Class
