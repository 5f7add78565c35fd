''' <summary>
''' The exact-cover matrix of a 9x9 Sudoku: one row for each cell and value (DL_Row numbers them),
''' one column for each constraint (a cell holds one value; a row, a column and a block each hold
''' every value once). A placed value unlinks the rows it rules out and marks them free.
''' </summary>
Public Class DL_Board
    Inherits DL_Dancer

    Private myColumns(4 * SUDOKU_SIZE * SUDOKU_SIZE) As DL_Column
    Private myRows(SUDOKU_SIZE * SUDOKU_SIZE * SUDOKU_SIZE) As DL_Row
    ''' <summary>
    ''' How many placed values rule each row out; a row is linked only while this is 0.
    ''' </summary>
    Private myRuledOut(SUDOKU_SIZE * SUDOKU_SIZE * SUDOKU_SIZE) As Integer
    ''' <summary>
    ''' The zero-based value placed in each cell, or -1.
    ''' </summary>
    Private myValues(SUDOKU_SIZE - 1, SUDOKU_SIZE - 1) As Integer

    Public Sub New(ByVal myBoard As SudokuBoard)
        MyBase.New(SUDOKU_SIZE * SUDOKU_SIZE * SUDOKU_SIZE, 4 * SUDOKU_SIZE * SUDOKU_SIZE, myBoard)
        Dim j, iRow, iCol, iVal As Integer

        For j = 1 To 4 * SUDOKU_SIZE * SUDOKU_SIZE
            myColumns(j) = AddColumn()
        Next

        ' Columns 1-81 are the cells, 82-162 row and value, 163-243 column and value, 244-324
        ' block and value.
        For iRow = 0 To SUDOKU_SIZE - 1
            For iCol = 0 To SUDOKU_SIZE - 1
                myValues(iRow, iCol) = -1
                For iVal = 0 To SUDOKU_SIZE - 1
                    Dim myRow As DL_Row = AddRow(RowNumber(iRow, iCol, iVal), 1 + iRow * SUDOKU_SIZE + iCol)
                    AddRight(82 + iRow * SUDOKU_SIZE + iVal)
                    AddRight(163 + iCol * SUDOKU_SIZE + iVal)
                    AddRight(244 + myRow.iBlock * SUDOKU_SIZE + iVal)
                    myRows(myRow.i) = myRow
                Next
            Next
        Next

        For iRow = 0 To SUDOKU_SIZE - 1
            For iCol = 0 To SUDOKU_SIZE - 1
                If myBoard.Cell(iRow, iCol).isFilled Then SetValue(iRow, iCol, myBoard.Cell(iRow, iCol).iValue)
            Next
        Next
    End Sub

    Private Shared Function RowNumber(ByVal iRow As Integer, ByVal iCol As Integer, ByVal iVal As Integer) As Integer
        Return 1 + iRow * SUDOKU_SIZE * SUDOKU_SIZE + iCol * SUDOKU_SIZE + iVal
    End Function

    Default Public ReadOnly Property Item(ByVal iRow As Integer, ByVal iCol As Integer, ByVal iVal As Integer) As DL_Row
        Get
            Return myRows(RowNumber(iRow, iCol, iVal))
        End Get
    End Property

    ''' <summary>
    ''' The column of the cell's constraint; the cell's linked rows hang under it.
    ''' </summary>
    Public ReadOnly Property Cell(ByVal iRow As Integer, ByVal iCol As Integer) As DL_Column
        Get
            Return myColumns(1 + iRow * SUDOKU_SIZE + iCol)
        End Get
    End Property

    ''' <summary>
    ''' Places the zero-based value iVal in the cell: every other value of the cell and the same
    ''' value in the cell's row, column and block are ruled out.
    ''' </summary>
    Public Sub SetValue(ByVal iRow As Integer, ByVal iCol As Integer, ByVal iVal As Integer)
        ClearValue(iRow, iCol)
        myValues(iRow, iCol) = iVal
        RuleOut(iRow, iCol, iVal, 1)
    End Sub

    Public Sub ClearValue(ByVal iRow As Integer, ByVal iCol As Integer)
        If myValues(iRow, iCol) < 0 Then Exit Sub
        RuleOut(iRow, iCol, myValues(iRow, iCol), -1)
        myValues(iRow, iCol) = -1
    End Sub

    Public Sub ClearAll()
        For iRow As Integer = 0 To SUDOKU_SIZE - 1
            For iCol As Integer = 0 To SUDOKU_SIZE - 1
                ClearValue(iRow, iCol)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Adds iStep to the count of each row that the value rules out, unlinking a row when its count
    ''' leaves 0 and linking it back when the count returns to 0.
    ''' </summary>
    Private Sub RuleOut(ByVal iRow As Integer, ByVal iCol As Integer, ByVal iVal As Integer, ByVal iStep As Integer)
        Dim myPlaced As DL_Row = Me(iRow, iCol, iVal)
        For Each myRow As DL_Row In myRows
            If myRow Is Nothing OrElse myRow Is myPlaced Then Continue For
            If (myRow.iRow = iRow And myRow.iCol = iCol) Or (myRow.iVal = iVal And (myRow.iRow = iRow Or myRow.iCol = iCol Or myRow.iBlock = myPlaced.iBlock)) Then
                myRuledOut(myRow.i) += iStep
                If iStep > 0 And myRuledOut(myRow.i) = 1 Then LinkRow(myRow, False)
                If iStep < 0 And myRuledOut(myRow.i) = 0 Then LinkRow(myRow, True)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Takes each node of the row out of its column, or puts it back at the column's foot; the
    ''' order of the rows in a column does not matter to the search.
    ''' </summary>
    Private Sub LinkRow(ByVal myRow As DL_Row, ByVal isLinked As Boolean)
        Dim myNode As DL_Node = myRow.FirstNode
        Do
            If isLinked Then
                myNode.Up = myNode.Column.Up
                myNode.Down = myNode.Column
                myNode.Column.Up.Down = myNode
                myNode.Column.Up = myNode
                myNode.Column.Size += 1
            Else
                myNode.Up.Down = myNode.Down
                myNode.Down.Up = myNode.Up
                myNode.Column.Size -= 1
            End If
            myNode = myNode.Right
        Loop Until myNode Is myRow.FirstNode
        myRow.isFree = Not isLinked
    End Sub

    ''' <summary>
    ''' The same text as SudokuBoard.ToStringPVsGameRules: each cell's placed value, or the values
    ''' whose rows are still linked, padded to 10 characters, nine cells a line.
    ''' </summary>
    Public Function ToStringPVs() As String
        Dim myString As String = ""
        For iRow As Integer = 0 To SUDOKU_SIZE - 1
            For iCol As Integer = 0 To SUDOKU_SIZE - 1
                Dim myPV As New PV(PV.NewTypeEnum.None)
                For iVal As Integer = 0 To SUDOKU_SIZE - 1
                    If iVal = myValues(iRow, iCol) Or (myValues(iRow, iCol) < 0 And Not Me(iRow, iCol, iVal).isFree) Then myPV = myPV.Add(iVal)
                Next
                myString &= (myPV.ToString & "          ").Substring(0, 10)
            Next
            myString &= vbCrLf
        Next
        Return myString
    End Function

End Class
