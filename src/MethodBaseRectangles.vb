
''' <summary>
''' Finds rectangles of four cells sharing a pair of candidates, scanning every row and then every
''' column and adding each find to the Shared myRectangles list that all instances see. In each
''' line, the two cells with exactly two candidates become w and x. GetYZPair then searches the two
''' crossing lines through them for y and z, using the ValuePositions of x's two candidates. The
''' four cells are kept when the two pairs' ANDPVs, combined with And, count two and the cells span
''' exactly two blocks. The steps hand data over through private fields, so GetYZPair relies on
''' InitRectanglesRC having set myRow, wCell and xCell first.
''' </summary>
Public MustInherit Class MethodBaseRectangles
    Inherits MethodBaseValuePositions


    Public Sub New(ByVal myBoard As sudoku.SudokuBoard)
        MyBase.New(myBoard)
    End Sub

#Region " InitRectangles "

    Friend Property hasRectangleInitBeenExecuted() As Boolean
        Get
            Return myHasRectangleInitBeenExecuted
        End Get
        Set(ByVal value As Boolean)
            myHasRectangleInitBeenExecuted = value
        End Set
    End Property
    ''' <summary>
    ''' Shared, like myRectangles; InitRectangles neither reads nor sets it.
    ''' </summary>
    Private Shared myHasRectangleInitBeenExecuted As Boolean

    Friend Shared myRectangles As List(Of SudokuCellList)

    Friend Sub InitRectangles()

        ' Replaced on each call, so results from an earlier board don't pile up; rows are scanned
        ' before columns, so row finds come first in the list.
        myRectangles = New List(Of SudokuCellList)

        InitRectanglesRC(Me.SudokuBoard.Rows)
        InitRectanglesRC(Me.SudokuBoard.Columns)

    End Sub

    Private Sub InitRectanglesRC(ByVal myRows As List(Of SudokuCellList))

        eRows = myRows.GetEnumerator

        Do While eRows.MoveNext

            myRow = eRows.Current
            myRectangle = New SudokuCellList
            myWXPair = New SudokuCellList

            eCell = myRow.GetEnumerator
            Do While eCell.MoveNext
                myCell = eCell.Current
                If myCell.PossibleValues.Count = 2 Then myWXPair.Add(myCell)
            Loop

            ' Only lines with exactly two two-candidate cells go on; whether w and x hold the same
            ' pair is settled later by the count test on the combined ANDPVs.
            If myWXPair.Count = 2 Then
                wCell = myWXPair.Item(0)
                xCell = myWXPair.Item(1)

                myYZPair = Me.GetYZPair()


                If myYZPair IsNot Nothing Then

                    Dim myPV As PV = myWXPair.ANDPVs And myYZPair.ANDPVs
                    If myPV.Count = 2 Then
                        myRectangle.AddRange(myWXPair)
                        myRectangle.AddRange(myYZPair)
                        ' NumBlocks 2 means the four cells lie in exactly two blocks, for example
                        ' rows 1 and 2 crossed with columns 1 and 7.
                        If myRectangle.NumBlocks = 2 Then
                            myRectangles.Add(myRectangle)
                        End If
                    End If
                End If
            End If
        Loop

    End Sub

    Private Function GetYZPair() As SudokuCellList

        Dim myYZPair As SudokuCellList = Nothing

        ' For a row the crossing lines are the columns of w and x; for a column they are the rows
        ' of w and x.
        If myRow.Type = SudokuCellListType.Row Then
            myCol1 = wCell.Column
            myCol2 = xCell.Column
        Else
            myCol1 = wCell.Row
            myCol2 = xCell.Row
        End If

        iValue1 = xCell.PossibleValues(0)
        iValue2 = xCell.PossibleValues(1)

        ' Example: w at row 1 column 2 and x at row 1 column 8; if both values share only the
        ' positions of rows 1 and 4 in both columns, y becomes the row 4 cell of column 2 and z
        ' the row 4 cell of column 8.
        myAND = myCol1.ValuePositions(iValue1) And myCol1.ValuePositions(iValue2) And myCol2.ValuePositions(iValue1) And myCol2.ValuePositions(iValue2)

        ' Reading Item(1) below requires at least two cells for both values in each crossing line.
        If myAND.Count = 2 Then
            myCells = myCol1.GetCellsFromValuePositions(myAND)
            ' Of the cells at the two positions both crossing lines share, takes the one that is
            ' not from the first pair.
            If myCells.Item(1) Is wCell Then
                yCell = myCells.Item(0)
            Else
                yCell = myCells.Item(1)
            End If

            myCells = myCol2.GetCellsFromValuePositions(myAND)
            If myCells.Item(1) Is xCell Then
                zCell = myCells.Item(0)
            Else
                zCell = myCells.Item(1)
            End If

            myYZPair = New SudokuCellList

            myYZPair.Add(yCell)
            myYZPair.Add(zCell)

        End If

        Return myYZPair

    End Function

    Private myRectangle As SudokuCellList

    Private iValue1 As Integer
    Private iValue2 As Integer

    Private myAND As PV

    Private myRow As SudokuCellList
    Private eRows As List(Of SudokuCellList).Enumerator

    Private myCells As SudokuCellList
    Private eCell As List(Of SudokuCell).Enumerator

    Private myCell As SudokuCell

    Private myWXPair As SudokuCellList
    Private myYZPair As SudokuCellList

    Private yCell As SudokuCell
    Private zCell As SudokuCell

    Private xCell As SudokuCell
    Private wCell As SudokuCell

    Private myCol1 As SudokuCellList
    Private myCol2 As SudokuCellList

#End Region

#Region " FindNextValuePositionsIN "

#End Region

End Class
