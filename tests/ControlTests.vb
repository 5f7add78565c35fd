''' <summary>
''' The board control: selection by mouse and keyboard, the new-value diamond, the header cursors.
''' </summary>
Public Class ControlTests
    Implements IDisposable
    Private myForm As Form
    Private myControl As SudokuBoardControl
    Private myBoard As SudokuBoard

    Public Sub New()
        Globals = SudokuGlobals.Get()
        myForm = New Form With {.ClientSize = New Size(420, 420)}
        ' Pencil marks are made visible so that a click can land on a single mark rather than only
        ' on the cell.
        myControl = New SudokuBoardControl With {.Dock = DockStyle.Fill, .PencilMarkVisible = True}
        myForm.Controls.Add(myControl)
        myBoard = New SudokuBoard
        myControl.SudokuBoard = myBoard
        ShowForm(myForm)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        myForm.Dispose()
    End Sub

    ''' <summary>
    ''' Counts only the 81 board cells and leaves out the headers at index -1.
    ''' </summary>
    Private Function SelectedCount() As Integer
        Dim n As Integer
        For iRow As Integer = 0 To 8
            For iCol As Integer = 0 To 8
                If myControl(iRow, iCol).Selected Then n += 1
            Next
        Next
        Return n
    End Function

    <Fact>
    Public Sub PlainClickSelectsOneCellAndTheMarkUnderThePointer()
        Dim myCell As SudokuCellControl = myControl(2, 3)
        Dim mySelectedCell As SudokuCellControl = Nothing
        AddHandler myControl.CellSelected, Sub(c) mySelectedCell = c
        ' The first click selects (0,0), so a single selected cell afterwards shows that a plain
        ' click replaces the selection.
        Click(myControl(0, 0))
        Click(myCell, MarkLocation(myCell, 4))
        Assert.Same(myCell, myControl.CurrentCell)
        Assert.Same(myCell, mySelectedCell)
        Assert.Equal(1, SelectedCount())
        ' Mark index 4 is the fifth mark, so the click selects candidate 5.
        Assert.Equal("5", myCell.PVSelected.ToString)

        ' A filled cell shows no marks, so a click selects the cell alone.
        myBoard.Cell(4, 4).CellValue = "7"
        Click(myControl(4, 4), MarkLocation(myControl(4, 4), 4))
        ' The click on the filled cell also clears the earlier cell's selection and its selected
        ' mark.
        Assert.False(myCell.Selected)
        Assert.Equal("", myCell.PVSelected.ToString)
        Assert.Equal("", myControl(4, 4).PVSelected.ToString)
    End Sub

    <Fact>
    Public Sub HeadersSelectTheirRowColumnOrTheWholeBoard()
        Dim myHeaderC As SudokuCellControl = myControl(-1, 2)
        Click(myHeaderC)
        ' A column header selects the nine cells of its column while the header itself stays the
        ' current cell.
        Assert.Equal(9, SelectedCount())
        Assert.True(myControl(8, 2).Selected)
        Assert.Same(myHeaderC, myControl.CurrentCell)

        ' Arrow keys move along the header row.
        Press(myHeaderC, Keys.Right)
        ' The header moved right to column 3, so column 3's cells replaced column 2's in the
        ' selection.
        Assert.True(myControl(0, 3).Selected)
        Assert.False(myControl(0, 2).Selected)
        Assert.Equal(9, SelectedCount())

        Click(myControl(4, -1))
        Assert.Equal(9, SelectedCount())
        Assert.True(myControl(4, 8).Selected)
        Click(myControl(-1, -1))
        ' The corner header at (-1,-1) selects all 81 cells.
        Assert.Equal(81, SelectedCount())
    End Sub

    <Fact>
    Public Sub ValuePlacedByAStepShowsItsDiamond()
        Dim myStep As New SudokuStep
        myStep.AffectedCells.Add(New SudokuAffectedCell With {.Cell = myBoard.Cell(1, 1), .NewValue = "4"})
        ' DoStep applies the affected cell's NewValue and marks that cell as newly placed.
        myControl.DoStep(myStep)
        Dim myCell As SudokuCellControl = myControl(1, 1)
        Assert.True(myCell.isNewValue)
        Dim myBitmap As New Bitmap(myCell.Width, myCell.Height)
        myCell.DrawToBitmap(myBitmap, New Rectangle(0, 0, myCell.Width, myCell.Height))
        ' The point halfway across and a quarter of the way down lies inside the diamond, while
        ' the point one eighth in from the top left corner lies outside it. The two pixels must
        ' therefore differ in colour.
        Assert.Equal(myCell.CellDiamondColor.ToArgb, myBitmap.GetPixel(myCell.Width \ 2, myCell.Height \ 4).ToArgb)
        Assert.NotEqual(myCell.CellDiamondColor.ToArgb, myBitmap.GetPixel(myCell.Width \ 8, myCell.Height \ 8).ToArgb)
    End Sub

    <Fact>
    Public Sub HeadersLoadTheirCursors()
        For Each myCell As SudokuCellControl In {myControl(-1, -1), myControl(-1, 4), myControl(4, -1)}
            Enter(myCell)
            ' Each header, whether corner, column or row, sets a cursor of its own on entry, while
            ' a board cell keeps the default.
            Assert.NotEqual(Cursors.Default, myCell.Cursor)
        Next
        Enter(myControl(4, 4))
        Assert.Equal(Cursors.Default, myControl(4, 4).Cursor)
    End Sub
End Class
