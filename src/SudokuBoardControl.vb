' Draws and drives a 9×9 sudoku grid as a 10×10 array of cell controls, where row 0 and column 0
' hold letter and number captions, and passes edits on to a linked SudokuBoard model. Layout is
' recomputed on Load and on every resize from the client size, and Paint fills the gaps between
' play cells and draws the block lines. Mouse and keyboard input go through ProcessCellSelection
' and CellKeyDown, which keep a selection anchor and CurrentCell and raise events outward. Public
' operations act on either the selected play cells or all of them, mostly skipping starting
' values. DoStep and UndoStep apply and reverse a solver step.
Partial Public Class SudokuBoardControl

    ''' <summary>
    ''' Indices 0..9 in both dimensions give 10×10 cells: row 0 and column 0 hold captions and
    ''' (1..9, 1..9) the playable grid. The public Cell property shifts its 0-based indices by one
    ''' into this array, while ControlArray uses raw indices.
    ''' </summary>
    Private myCellArray(9, 9) As SudokuCellControl

    ''' <summary>
    ''' Holds all 100 cell controls in row-major order, captions included; it is used where caption
    ''' cells must be reached too, as in ClearSelection.
    ''' </summary>
    Private myCellList As List(Of SudokuCellControl)
    ''' <summary>
    ''' Holds only the 81 playable cells (row and column index both above 0); nearly every bulk
    ''' operation iterates this list, so caption cells are never changed by them.
    ''' </summary>
    Private myPlayCellList As List(Of SudokuCellControl)

    Private mySelected As Boolean
    Private myMouseOverColor As Color
    Private mySetValueColor As Color
    Private myCellHeaderColor As Color
    Private myCellColor1 As Color
    Private myCellColor2 As Color
    Private myCellTextColor As Color
    Private myInvolvedCellColor As Color
    Private myBlockBorderColor As Color
    Private myCellBorderColor As Color
    Private myStartingValueCircleColor As Color
    Private myAffectedCellColor As Color
    ''' <summary>
    ''' Anchor for Shift-click. It is set by a plain or Ctrl click on a play cell but not by caption
    ''' clicks or Shift-clicks, so repeated Shift-clicks all extend from the same corner.
    ''' </summary>
    Private myTopLeftCell As SudokuCellControl
    ''' <summary>
    ''' Cell and mark of the last plain or Ctrl click that landed on a pencil mark; together they
    ''' anchor the mark range used by PVBlockSelect.
    ''' </summary>
    Private myTopLeftPVCell As SudokuCellControl
    Private myTopLeftPV As PV
    Private myPVColorStandard As Color
    Private myPVSelectedColor As Color
    Private myPVColorRemoved As Color
    Private myToolTip As ToolTip

#Region "Events"
    ''' <summary>
    ''' Raised by ProcessCellSelection with the cell that became CurrentCell; plain keyboard moves
    ''' between play cells do not raise it.
    ''' </summary>
    Public Event CellSelected(ByVal myCell As SudokuCellControl)
    'This event is raised when the value in a cell object changes,
    ' passing the old and new values.
    ' possible causes for this include:
    '   Keyboard input, 
    '   computational adjustment (ie from UpdateAffectedCells function)
    '   Clear actions.
    Public Event CellValueChanged(ByVal myCell As SudokuCellControl, ByVal myOldValue As String, ByVal myNewValue As String)

    ''' <summary>
    ''' Relayed unchanged from any cell's own CellPVChanged event.
    ''' </summary>
    Public Event CellPVChanged(ByVal myCell As SudokuCellControl, ByVal myOldPV As PV, ByVal myNewPV As PV)
    'This event is raised when the user changes the value or the possible values of a cell,
    ' passing the old and new values.
    ' possible causes for this include:
    '   Keyboard input, 
    '   Clear actions.
    Public Event CellChangedByUser(ByVal myCell As SudokuCellControl, ByVal myOldValue As String, ByVal myNewValue As String, ByVal myOldPV As PV, ByVal myNewPV As PV)

    ''' <summary>
    ''' Raised on every mouse down on any cell, whatever the button, after selection has been
    ''' processed.
    ''' </summary>
    Public Event CellClicked(ByVal myCell As SudokuCellControl, ByVal e As MouseEventArgs)
    ''' <summary>
    ''' Raised by ProcessCellSelection right after CellSelected and carries no arguments; listeners
    ''' read the selection from the cells.
    ''' </summary>
    Public Event SelectedCellsChangedByUser()
#End Region

#Region "New and Dispose"
    ''' <summary>
    ''' CreateCells must run before Mode and CurrentCell are set, because both read the cell lists
    ''' and the array; the Mode setter here clears values and marks on the still-empty cells.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        CreateCells()

        AutoRefresh = True

        'Default Properties
        Me.Padding = New Padding(1)
        Mode = SudokuEditModeEnum.EditMode
        CellMargins = 2
        Me.Margin = New Padding(3, 3, 3, 3)
        ' Replaces the FixedSingle border set inside CreateCells, so the control ends up with no
        ' border.
        Me.BorderStyle = Windows.Forms.BorderStyle.None

        'Other variable settings.
        myRowHeadingPercentSize = 0.5
        ' Row captions get half a play cell's width and column captions 70% of its height.
        ' RecommendCellSize divides by these values, so they must be set before the first
        ' ResizeBoard.
        myColumnHeadingPercentSize = 0.7

        'Select one of the cells so athat there is always a current cell.
        Me.CurrentCell = myCellArray(0, 0)

        myToolTip = New ToolTip
    End Sub

    ''' <summary>
    ''' Formatting runs at Load rather than in the constructor; ResizeBoard then lays the cells out
    ''' for the initial size, and later resizes arrive through SizeChanged.
    ''' </summary>
    Private Sub SudokuBoardControl_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        FormatCells()
        ResizeBoard()
    End Sub

    ''' <summary>
    ''' Builds every cell once, wires its events to the board's handlers and records its array
    ''' position in RowIndex and ColumnIndex, which the selection and keyboard code later compare.
    ''' </summary>
    Private Sub CreateCells()

        myCellList = New List(Of SudokuCellControl)
        myPlayCellList = New List(Of SudokuCellControl)

        BorderStyle = Windows.Forms.BorderStyle.FixedSingle

        Dim myNewCell As SudokuCellControl
        For i As Int16 = 0 To UBound(myCellArray)
            For j As Int16 = 0 To UBound(myCellArray, 2)
                myNewCell = New SudokuCellControl
                With myNewCell
                    AddHandler .KeyDown, AddressOf CellKeyDown
                    AddHandler .MouseDown, AddressOf CellMouseDown
                    AddHandler .MouseUp, AddressOf CellMouseUp
                    AddHandler .CellValueChanged, AddressOf Cell_CellValueChanged
                    AddHandler .CellPVChanged, AddressOf Cell_CellPVChanged
                    AddHandler .MouseHover, AddressOf CellMouseHover

                    .RowIndex = i
                    .ColumnIndex = j
                End With

                'Add the new cell to the cell lists.
                myCellList.Add(myNewCell)
                ' Cells in the caption row and caption column go only into myCellList.
                If i > 0 And j > 0 Then
                    myPlayCellList.Add(myNewCell)
                End If

                'Same Cell for myCellArray
                myCellArray(i, j) = myNewCell
                ' Adding the cell to Controls gives it its parent; its position and size are set
                ' later by ResizeBoard.
                Controls.Add(myNewCell)

            Next
        Next

    End Sub

#End Region

#Region "Current Cell"
    Private myCurrentCell As SudokuCellControl

    ''' <summary>
    ''' Setting this focuses and repaints the new cell but leaves selection alone, so callers set
    ''' Selected themselves. A Nothing value fails on the Focus call.
    ''' </summary>
    Public Property CurrentCell() As SudokuCellControl
        Get
            Return myCurrentCell
        End Get
        Set(ByVal value As SudokuCellControl)
            myCurrentCell = value
            myCurrentCell.Focus()
            myCurrentCell.Refresh()
        End Set
    End Property

    ''' <summary>
    ''' Forwards each cell's CellValueChanged with the same arguments, so listeners need to
    ''' subscribe only once, on the board.
    ''' </summary>
    Private Sub Cell_CellValueChanged(ByVal myCell As SudokuCellControl, ByVal myOldValue As String, ByVal myNewValue As String)
        RaiseEvent CellValueChanged(myCell, myOldValue, myNewValue)
    End Sub

    Private Sub Cell_CellPVChanged(ByVal myCell As SudokuCellControl, ByVal myOldPV As PV, ByVal myNewPV As PV)
        RaiseEvent CellPVChanged(myCell, myOldPV, myNewPV)
    End Sub

    Private Sub CellMouseHover(ByVal myCell As SudokuCellControl, ByVal e As EventArgs)
    End Sub
#End Region

#Region "Format Cells"
    ''' <summary>
    ''' Sets cell types, the alternating block shading and the caption texts. Loop indices are raw
    ''' array indices, so play cells start at 1.
    ''' </summary>
    Private Sub FormatCells()
        Dim myCell As SudokuCellControl

        Dim iCell, iRow, iCol, iIntegerQuotient, iMod3 As Int16

        'Loop through all cells in the spreadsheet and set
        ' colors and formulas.
        'Format Cell Block Colors
        myCell = myCellArray(0, 0)
        myCell.Type = SudokuCellControl.CellTypeEnum.HeaderCell
        For iRow = 1 To UBound(myCellArray)
            For iCol = 1 To UBound(myCellArray, 2)
                iCell = Int(iRow / 3) * 3 + Int(iCol / 3)

                ' The block number is (row-1)\3 * 3 + (col-1)\3, counting 0 to 8 left to right and
                ' top to bottom. Example: row 5, column 7 gives 1*3 + 2 = 5, which is odd and so
                ' shaded darker. Even blocks 0, 2, 4, 6 and 8 are lighter, which gives a
                ' checkerboard of blocks.
                iIntegerQuotient = Int(((iRow - 1) / 3))
                iMod3 = Int(((iCol - 1) / 3))
                iCell = (iIntegerQuotient * 3) + iMod3

                myCell = myCellArray(iRow, iCol)
                myCell.Type = SudokuCellControl.CellTypeEnum.NormalCell
                If iCell Mod 2 = 0 Then
                    myCell.StandardCellColor = Globals.ColorCellBlockLighter
                Else
                    myCell.StandardCellColor = Globals.ColorCellBlockDarker
                End If
                myCell.ResetCellColor()

                myCell.TextColor = Globals.ColorCellText

            Next
        Next

        'Format Headers
        For iCol = 1 To UBound(myCellArray, 2)
            myCell = myCellArray(0, iCol)
            myCell.Type = SudokuCellControl.CellTypeEnum.HeaderCell
            ' Column captions run from A to I: column 1 gives Chr(65 + 0) = "A" and column 9 gives
            ' "I". Row captions below run from 1 to 9, and the corner cell (0,0) gets no text.
            myCell.Text = Chr(Asc("A") + iCol - 1)
        Next
        For iRow = 1 To UBound(myCellArray)
            myCell = myCellArray(iRow, 0)
            myCell.Type = SudokuCellControl.CellTypeEnum.HeaderCell
            myCell.Text = CStr(iRow)
        Next
    End Sub
#End Region

#Region "Paint"
    ''' <summary>
    ''' Fills one rectangle behind all play cells, from the top-left of cell (1,1) to the
    ''' bottom-right of (9,9), each widened by CellMargins; this colour shows through the margin
    ''' gaps as thin borders. myLowerRight holds right and bottom coordinates, not a size, because
    ''' FromLTRB reads it that way.
    ''' </summary>
    Private Sub PaintCellBorders(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)
        'Paint borders between cells.
        Dim myBrush As New SolidBrush(Globals.ColorCellBorder)

        Dim myUpperLeft As Point
        With myUpperLeft
            .X = ControlArray(1, 1).Location.X - CellMargins
            .Y = ControlArray(1, 1).Location.Y - CellMargins
        End With

        Dim myLowerRight As Size
        With myLowerRight
            .Width = ControlArray(9, 9).Location.X + ControlArray(9, 9).Size.Width + CellMargins
            .Height = ControlArray(9, 9).Location.Y + ControlArray(9, 9).Size.Height + CellMargins
        End With

        e.Graphics.FillRectangle(myBrush, Rectangle.FromLTRB(myUpperLeft.X, myUpperLeft.Y, myLowerRight.Width, myLowerRight.Height))
        myBrush.Dispose()
    End Sub

    ''' <summary>
    ''' Draws the two vertical and two horizontal lines that separate the 3×3 blocks, at the leading
    ''' edges of array columns and rows 4 and 7, with a pen as wide as CellMargins.
    ''' </summary>
    Private Sub PaintBlockBorders(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim myLine As New Pen(Globals.ColorBlockBorder, CellMargins)

        ' Move first line left by 1/2 cell margin and make 
        ' line extend nearly from corner to corner.
        Dim myLocation1, myLocation2 As Point

        'First vertical line
        myLocation1 = ControlArray(1, 4).Location
        ' Shifting by half the margin centres the line in the gap before the cell. With
        ' CellMargins 2, the 2-pixel line sits 1 pixel left of column 4's edge and fills the gap.
        myLocation1.X -= CellMargins / 2.0
        myLocation2 = ControlArray(9, 4).Location
        myLocation2.X -= CellMargins / 2
        myLocation2.Y += ControlArray(9, 4).Height
        e.Graphics.DrawLine(myLine, myLocation1, myLocation2)

        'Second Vertical line
        myLocation1 = ControlArray(1, 7).Location
        myLocation1.X -= CellMargins / 2.0
        myLocation2 = ControlArray(9, 7).Location
        myLocation2.X -= CellMargins / 2.0
        myLocation2.Y += ControlArray(9, 7).Height
        e.Graphics.DrawLine(myLine, myLocation1, myLocation2)

        'First horizontal line
        myLocation1 = ControlArray(4, 1).Location
        myLocation1.Y -= CellMargins / 2.0
        myLocation2 = ControlArray(4, 9).Location
        myLocation2.Y -= CellMargins / 2.0
        myLocation2.X += ControlArray(4, 9).Width
        e.Graphics.DrawLine(myLine, myLocation1, myLocation2)

        'Second horizontal line
        myLocation1 = ControlArray(7, 1).Location
        myLocation1.Y -= CellMargins / 2.0
        myLocation2 = ControlArray(7, 9).Location
        myLocation2.Y -= CellMargins / 2.0
        myLocation2.X += ControlArray(7, 9).Width
        e.Graphics.DrawLine(myLine, myLocation1, myLocation2)
        myLine.Dispose()

    End Sub

    ''' <summary>
    ''' Cell borders are painted first so the block lines lie on top of them; both read cell
    ''' locations and so rely on ResizeBoard having run.
    ''' </summary>
    Private Sub SudokuBoardControl_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        PaintCellBorders(sender, e)
        PaintBlockBorders(sender, e)
    End Sub
#End Region

#Region "Resize"
    Private Sub SudokuBoardControl_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SizeChanged
        ResizeBoard()
    End Sub

    ''' <summary>
    ''' Lays out all 100 cells row by row from the top-left inside Padding, then sets fonts. Each
    ''' row starts at CellMargins + Padding.Left and each cell is followed by one margin, which
    ''' matches the ColumnCount + 1 margins that RecommendCellSize subtracts.
    ''' </summary>
    Private Sub ResizeBoard()
        Dim iCol, iRow As Int16
        Dim myCell As SudokuCellControl

        Dim myLocation As Point
        Dim myCellSize, mySuggestedSize As Size

        'Font Size of each cell
        Dim myFont As Font
        Dim iFontSize As Int16

        'Enforce a minimum size on the control.
        If Me.ClientSize.Width < 150 Then
            Me.ClientSize = New Size(150, Me.Size.Height)
        End If
        If Me.ClientSize.Height < 150 Then
            Me.ClientSize = New Size(Me.Size.Width, 150)
        End If

        ' These are the sizes of a full play cell; the caption row and caption column are scaled
        ' from them below.
        mySuggestedSize = RecommendCellSize(Me.ClientSize)

        'Initialize location
        With myLocation
            .Y = CellMargins + Me.Padding.Top
            .X = CellMargins + Me.Padding.Left
        End With

        'Loop through all the cells in the sudoku board and set the 
        ' sizes and locations of each.
        For iRow = 0 To UBound(myCellArray)
            'Set the column heading width for sudoku solution positions.

            'Make the 'column headings' a different size
            If iRow = 0 Then
                With myCellSize
                    .Width = mySuggestedSize.Width
                    ' Row 0 is the column-caption row, drawn at myColumnHeadingPercentSize of a
                    ' play cell's height, for example 0.7 * 39 ≈ 27 pixels.
                    .Height = mySuggestedSize.Height * myColumnHeadingPercentSize
                End With
            Else 'Column Mins all the same size
                With myCellSize
                    .Width = mySuggestedSize.Width
                    .Height = mySuggestedSize.Height
                End With
            End If

            'Calculate and set size of each cell
            For iCol = 0 To UBound(myCellArray, 2)
                myCell = myCellArray(iRow, iCol)
                ' Entries set to Nothing through the Cell or ControlArray setters are skipped, and
                ' the running location does not advance for them.
                If Not myCell Is Nothing Then
                    'Set the widths of the headings
                    If iCol = 0 Then
                        'Set the width of the row headings, although they are the same as the 'play cells'
                        ' they will be a little smaller as determined by the property
                        myCellSize.Width = mySuggestedSize.Width * myRowHeadingPercentSize
                    Else
                        'otherwise make the cell widths all the same as the height.
                        myCellSize.Width = mySuggestedSize.Width
                    End If

                    'Set cell sizes and locations.
                    myCell.Size = myCellSize
                    ' Location is a running point. After column 0 and after columns 1 to 8, X
                    ' moves right by the cell width plus a margin. After column 9, Y moves down by
                    ' the row height plus a margin and X returns to the left edge.
                    myCell.Location = myLocation

                    'Increment horizontal and vertical locations
                    If iCol = 0 Then
                        myLocation.X = myLocation.X + CellMargins + myCellSize.Width
                    ElseIf iCol = 9 Then
                        myLocation.Y = myLocation.Y + CellMargins + myCellSize.Height
                        myLocation.X = CellMargins + Me.Padding.Left
                    Else
                        'Increment the horizontal position.
                        myLocation.X = myLocation.X + CellMargins + myCellSize.Width
                    End If
                End If

            Next

        Next

        'Set Fonts
        iFontSize = myCellSize.Height / 2.5

        ' The font height comes from myCellSize as the last row left it, a full play-cell height:
        ' 39 / 2.5 = 15.6, which rounds to 16 pixels. Play cells, row captions and column captions
        ' each get their own Font object of that size, and the corner cell ends with the
        ' column-caption one.
        myFont = New Font(Font.FontFamily, iFontSize, FontStyle.Regular, GraphicsUnit.Pixel)
        For iRow = 1 To UBound(myCellArray)
            For iCol = 1 To UBound(myCellArray, 2)
                myCell = myCellArray(iRow, iCol)
                If Not myCell Is Nothing Then
                    myCell.Font = myFont
                End If
            Next
        Next

        myFont = New Font(Font.FontFamily, iFontSize, FontStyle.Regular, GraphicsUnit.Pixel)
        For iRow = 0 To UBound(myCellArray)
            myCell = myCellArray(iRow, 0)
            If Not myCell Is Nothing Then
                myCell.Font = myFont
            End If
        Next

        myFont = New Font(Font.FontFamily, iFontSize, FontStyle.Regular, GraphicsUnit.Pixel)
        For iCol = 0 To UBound(myCellArray, 2)
            myCell = myCellArray(0, iCol)
            If Not myCell Is Nothing Then
                myCell.Font = myFont
            End If
        Next

    End Sub

    ''' <summary>
    ''' Repainting is skipped while AutoRefresh is off, so a batch update such as InvertPV from
    ''' CellKeyDown can turn it off, change many cells and then call Refresh once.
    ''' </summary>
    Public Overrides Sub Refresh()
        If CBool(AutoRefresh) Then
            MyBase.Refresh()
        End If
    End Sub

    Private myAutoRefresh As Boolean
    ''' <summary>
    ''' Declared without a type, so it holds an Object; Refresh converts it with CBool.
    ''' </summary>
    Public Property AutoRefresh
        Get
            Return myAutoRefresh
        End Get
        Set(ByVal value)
            myAutoRefresh = value
        End Set
    End Property

    Private myCellMargins As Int16

    ''' <summary>
    ''' Pixel gap left around every cell. It is also the width of the block-border pen and appears
    ''' in both size formulas.
    ''' </summary>
    Public Property CellMargins() As Int16
        Get
            Return myCellMargins
        End Get
        Set(ByVal value As Int16)
            myCellMargins = value
        End Set
    End Property

    ''' <summary>
    ''' Width of the row-caption column as a fraction of a play cell's width.
    ''' </summary>
    Private myRowHeadingPercentSize As Single

    ''' <summary>
    ''' Height of the column-caption row as a fraction of a play cell's height.
    ''' </summary>
    Private myColumnHeadingPercentSize As Single

    ''' <summary>
    ''' Snaps a proposed size to one that the layout fills exactly. It derives the cell size as
    ''' ResizeBoard would, then rebuilds the width from 9.5 cell widths (9 play cells plus a
    ''' half-width caption column), 11 margins and both paddings, and the height likewise from 9.7
    ''' cell heights. Example: 400×400 with padding 1 and margins 2 gives cells 40×39 and a result
    ''' of 40*9.5 + 22 + 2 = 404 by 39*9.7 + 22 + 2 ≈ 402.
    ''' </summary>
    Public Function RecommendedSize(ByVal myRecommendedSize As Size) As Size
        Dim myCellSize As Size
        myCellSize = RecommendCellSize(myRecommendedSize)

        Dim mySize As Size
        Dim myWidth As Single
        myWidth = myCellSize.Width * (ColumnCount - 1 + myRowHeadingPercentSize) + CellMargins * (ColumnCount + 1) + Me.Padding.Left
        mySize.Width = myWidth + Me.Padding.Right
        Dim myheight As Single
        myheight = myCellSize.Height * (RowCount - 1 + myColumnHeadingPercentSize) + CellMargins * (RowCount + 1)
        mySize.Height = myheight + Me.Padding.Top + Me.Padding.Bottom
        Return mySize
    End Function

    ''' <summary>
    ''' Divides the space left after padding and the ColumnCount + 1 margins by the number of cell
    ''' widths, counting the caption column as myRowHeadingPercentSize of one. Example: width 400,
    ''' padding 1 on each side, margin 2 gives (400 - 2 - 22) / 9.5 ≈ 39.6, stored as 40 in the
    ''' integer Size. Height 400 gives (400 - 2 - 22) / 9.7 ≈ 38.8, stored as 39.
    ''' </summary>
    Private Function RecommendCellSize(ByVal mySuggestedSize As Size) As Size
        Dim myCellSize As Size

        'Calculate Size of Each Cell.  Height and width of each cell will be the same.
        myCellSize.Width = (mySuggestedSize.Width - Padding.Left - Padding.Right - CellMargins * (ColumnCount + 1)) / ((ColumnCount - 1) + myRowHeadingPercentSize)
        myCellSize.Height = (mySuggestedSize.Height - Padding.Top - Padding.Bottom - CellMargins * (RowCount + 1)) / ((RowCount - 1) + myColumnHeadingPercentSize)

        Return myCellSize
    End Function

#End Region

#Region "Mouse Events"
    Private myLocationOfMouseDown As Point

    'This cell will be used in circumstances where it may be common to have a mouse up
    ' event on a cell without a mouse down event on the same cell.  For example, if
    ' a mouse down event is on a cell in another board control.  In this case, we can
    ' test whether a mouse up event should be treated as a mouse click (as opposed to
    ' a mouse drag).
    Private myCellOfMouseDown As SudokuCellControl

    ''' <summary>
    ''' Pressing a non-left button over a cell that is already selected leaves an existing
    ''' multi-cell selection intact; elsewhere every press reselects from the cell under the
    ''' pointer.
    ''' </summary>
    Private Sub CellMouseDown(ByVal myCell As SudokuCellControl, ByVal e As MouseEventArgs)
        'Whenever a mouse down event occurs, it is assumed that it is a 'change the current selection of cells'
        ' event.  Later, CellMouseUp() will determine if this is a cell click event.

        If e.Button = Windows.Forms.MouseButtons.Left Then
            ProcessCellSelection(myCell, e.Location)
        Else 'Also process cell selection for the right mouse button, but only if the cell is not selected.
            If Not myCell.Selected Then
                ProcessCellSelection(myCell, e.Location)
            End If
        End If
        ' Raised after selection, so handlers see the updated selection and CurrentCell.
        RaiseEvent CellClicked(myCell, e)
    End Sub

    Private Sub CellMouseUp(ByVal myCell As SudokuCellControl, ByVal e As MouseEventArgs)
    End Sub

    ''' <summary>
    ''' A plain click selects the cell, and the pencil mark under the pointer where marks show. Shift
    ''' extends the selection to the block from the first corner, Ctrl adds to it. A header cell
    ''' selects its row or its column, the corner cell all cells. The cell becomes CurrentCell.
    ''' </summary>
    Private Sub ProcessCellSelection(ByVal myCell As SudokuCellControl, ByVal myLocation As Point)
        Dim isShift As Boolean = (Control.ModifierKeys And Keys.Shift) = Keys.Shift
        Dim isControl As Boolean = (Control.ModifierKeys And Keys.Control) = Keys.Control
        Dim myPV As New PV(PV.NewTypeEnum.None)
        ' -1 means the pointer is not on a pencil mark. A mark is looked up only in an empty play
        ' cell while marks are shown.
        Dim iPV As Short = -1
        If myCell.Type = SudokuCellControl.CellTypeEnum.NormalCell AndAlso PencilMarkVisible AndAlso myCell.isEmpty Then
            iPV = myCell.GetPVFromLocation(myLocation)
            If iPV >= 0 Then myPV = New PV(iPV)
        End If

        If myCell.Type = SudokuCellControl.CellTypeEnum.HeaderCell Then
            ' ClearSelection skips the caption cell itself, which is then marked selected below.
            If Not isControl Then ClearSelection(myCell)
            For Each myPlayCell As SudokuCellControl In myPlayCellList
                ' A column caption has RowIndex 0 and so matches every row of its column, and a
                ' row caption matches its row; the corner cell (0,0) matches all 81 play cells.
                ' With Ctrl held, these are added to the existing selection.
                If (myCell.RowIndex = 0 OrElse myPlayCell.RowIndex = myCell.RowIndex) AndAlso _
                   (myCell.ColumnIndex = 0 OrElse myPlayCell.ColumnIndex = myCell.ColumnIndex) Then myPlayCell.Selected = True
            Next
            myCell.Selected = True
        ElseIf isShift AndAlso Not myTopLeftCell Is Nothing Then
            ' The anchor stays where it was, so a second Shift-click replaces the first block
            ' rather than growing from the new corner. Marks are range-selected only when both
            ' this click and an earlier anchoring click landed on marks.
            SelectCellBlock(myTopLeftCell, myCell)
            If iPV >= 0 AndAlso Not myTopLeftPVCell Is Nothing Then PVBlockSelect(myTopLeftPVCell, myTopLeftPV, myCell, myPV)
        Else
            If isControl Then
                ' With no mark under the pointer myPV is empty, so the OR leaves the cell's
                ' selected marks unchanged.
                myCell.PVSelected = myCell.PVSelected Or myPV
            Else
                ClearSelection(myCell)
                myCell.PVSelected = myPV
            End If
            myCell.Selected = True
            ' Every plain or Ctrl click on a play cell moves the Shift anchor here; the mark
            ' anchor moves only when a mark was hit.
            myTopLeftCell = myCell
            If iPV >= 0 Then
                myTopLeftPVCell = myCell
                myTopLeftPV = myPV
            End If
        End If

        ' Set after the selection changes, so the focused cell repaints in its new state before
        ' the events go out.
        CurrentCell = myCell
        RaiseEvent CellSelected(myCell)
        RaiseEvent SelectedCellsChangedByUser()
    End Sub

    ''' <summary>
    ''' Builds one PV holding every mark from the lower to the higher of the two anchor marks (index
    ''' 0 of each). It then ORs that PV into the selected marks of each selected cell whose IROW and
    ''' ICOL lie inside the rectangle of the two cells. Example: marks 7 and 3 give the range 3, 4,
    ''' 5, 6, 7, whichever corner comes first. Cells outside the rectangle keep their marks.
    ''' </summary>
    Private Sub PVBlockSelect(ByVal myTopLeftPVCell As SudokuCellControl, ByVal myTopLeftPV As PV, ByVal myBottomRightPVCell As SudokuCellControl, ByVal myBottomRightPV As PV)
        'Select all the possible value some cells
        ' for all cells with top left corner (iRow1, iCol1)
        ' and bottom right corner (iRow2, iCol2)
        Dim iRow1, iRow2, iCol1, iCol2, iPV1, iPV2, iPVCurrent, iRow, iCol As Integer
        Dim myPV As New PV(PV.NewTypeEnum.None)
        Dim myCurrentCell As SudokuCellControl

        'Determine top left and bottom right corners.
        If myTopLeftPV(0) <= myBottomRightPV(0) Then
            iPV1 = myTopLeftPV(0)
            iPV2 = myBottomRightPV(0)
        Else
            iPV2 = myTopLeftPV(0)
            iPV1 = myBottomRightPV(0)
        End If

        For iPVCurrent = iPV1 To iPV2
            myPV = myPV.Add(iPVCurrent)
        Next

        ' Corners may come in either order; sorting rows and columns here lets the test below use
        ' plain ranges.
        If myTopLeftPVCell.IROW <= myBottomRightPVCell.IROW Then
            iRow1 = myTopLeftPVCell.IROW
            iRow2 = myBottomRightPVCell.IROW
        Else
            iRow2 = myTopLeftPVCell.IROW
            iRow1 = myBottomRightPVCell.IROW
        End If

        If myTopLeftPVCell.ICOL <= myBottomRightPVCell.ICOL Then
            iCol1 = myTopLeftPVCell.ICOL
            iCol2 = myBottomRightPVCell.ICOL
        Else
            iCol2 = myTopLeftPVCell.ICOL
            iCol1 = myBottomRightPVCell.ICOL
        End If

        For iRow = 0 To 8
            For iCol = 0 To 8
                ' Loops 0 to 8 because Cell shifts indices by one. Only cells that SelectCellBlock
                ' has already selected are affected.
                myCurrentCell = Me.Cell(iRow, iCol)
                If myCurrentCell.Selected Then
                    If iRow >= iRow1 And iRow <= iRow2 And iCol >= iCol1 And iCol <= iCol2 Then
                        myCurrentCell.PVSelected = myCurrentCell.PVSelected Or myPV
                    End If
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Selects each play cell inside the rectangle between the anchor and the given cell and
    ''' unselects every other play cell; caption cells are left as they are. Each axis is tested in
    ''' both directions, so the anchor may lie below or to the right of the clicked cell. The corner
    ''' actually read is the field myTopLeftCell, which ProcessCellSelection passes in anyway.
    ''' </summary>
    Private Sub SelectCellBlock(ByVal myTopLeftCell As SudokuCellControl, ByVal myBottomRightCell As SudokuCellControl)
        'Select all the cells within the rectangular block with 
        ' corners at CellPoint1 and CellPoint2
        Dim myCurrentCell As SudokuCellControl

        'Find with each cell is in the cell block.
        For Each myCurrentCell In myPlayCellList
            If (myCurrentCell.RowIndex >= Me.myTopLeftCell.RowIndex And myCurrentCell.RowIndex <= myBottomRightCell.RowIndex) Or _
            (myCurrentCell.RowIndex <= Me.myTopLeftCell.RowIndex And myCurrentCell.RowIndex >= myBottomRightCell.RowIndex) Then
                If (myCurrentCell.ColumnIndex >= Me.myTopLeftCell.ColumnIndex And myCurrentCell.ColumnIndex <= myBottomRightCell.ColumnIndex) _
                Or (myCurrentCell.ColumnIndex <= Me.myTopLeftCell.ColumnIndex And myCurrentCell.ColumnIndex >= myBottomRightCell.ColumnIndex) Then
                    myCurrentCell.Selected = True
                Else
                    myCurrentCell.Selected = False
                End If
            Else
                myCurrentCell.Selected = False
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns True only when at least one cell had selected pencil marks to clear; cells that were
    ''' merely selected do not affect the result. Caption cells are covered too, through myCellList.
    ''' The exempt cell keeps both its selection and its selected marks.
    ''' </summary>
    Public Function ClearSelection(Optional ByVal myExceptCell As SudokuCellControl = Nothing) As Boolean
        'Unselect all cells and clear the 'selected' possible values
        ' in all cells.
        ClearSelection = False
        Dim myCurrentCell As SudokuCellControl
        For Each myCurrentCell In myCellList

            If myCurrentCell Is myExceptCell Then
                'Skip the except cell because we don't want to clear the
                ' selection for this cell.
            Else
                If myCurrentCell.PVSelected.Count > 0 Then
                    ClearSelection = True
                    myCurrentCell.PVSelected = New PV(PV.NewTypeEnum.None)
                End If

                If myCurrentCell.Selected Then
                    myCurrentCell.Selected = False
                End If
            End If

        Next
    End Function

    ''' <summary>
    ''' Unlike ClearSelection, this leaves cells selected and only empties their selected marks, and
    ''' only on cells that are selected.
    ''' </summary>
    Public Sub ClearSelectedPVFromSelectedCells()
        'Clear what they have selected.
        Dim myCurrentCell As SudokuCellControl
        For Each myCurrentCell In myCellList
            If myCurrentCell.Selected Then
                If myCurrentCell.PVSelected.isSet Then
                    myCurrentCell.PVSelected = New PV(PV.NewTypeEnum.None)
                End If
            End If
        Next
    End Sub

#End Region

#Region "Keyboard"

    ''' <summary>
    ''' Handles navigation, clearing, digit entry and Ctrl/Shift+digit mark toggling for the current
    ''' cell. Navigation branches only choose myTargetCell, and the shared block at the end moves
    ''' the selection. Moves inside the caption row or column call ProcessCellSelection and return
    ''' instead, so they select a whole row or column.
    ''' </summary>
    Private Sub CellKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        'Some keys are handled in the process key command press event.  This is because the process key event reads
        ' the values for numbers and letters.  However, other values like the direction keys are read as key down, rather 
        ' than key press events.
        Dim iKeyValue As Integer = e.KeyCode
        Dim myTargetCell As SudokuCellControl = Nothing
        Dim myCh As String
        Dim myOldSolutionValue As String
        Dim mySolutionCell As SudokuCell
        ' Keys.D1 to Keys.D9 have the codes of the characters "1" to "9", so myCh is the digit
        ' typed; the other branches ignore it.
        myCh = ChrW(iKeyValue)

        Dim myCurrentCell As SudokuCellControl
        myCurrentCell = CurrentCell

        If e.KeyCode = Windows.Forms.Keys.Down And (Not (e.Control Or e.Shift)) Then
            'Go down one cell
            If myCurrentCell.RowIndex < Me.RowCount - 1 Then
                ' RowIndex is a raw array index, so RowCount - 1 = 9 is the last play row. A row
                ' caption moves to the next row caption, which selects that row.
                If myCurrentCell.ColumnIndex = 0 Then
                    'Left Column
                    myTargetCell = ControlArray(myCurrentCell.RowIndex + 1, 0)
                    ProcessCellSelection(myTargetCell, myTargetCell.Location)
                    Exit Sub
                Else
                    'Printable Column
                    myTargetCell = Me(myCurrentCell.IROW + 1, myCurrentCell.ICOL)
                End If
            End If

        ElseIf e.KeyCode = Windows.Forms.Keys.Down And (e.Control Or e.Shift) Or e.KeyCode = Windows.Forms.Keys.Next Then
            'Go down to bottom.
            If myCurrentCell.RowIndex < Me.RowCount - 1 Then
                If myCurrentCell.ColumnIndex = 0 Then
                    myTargetCell = ControlArray(Me.RowCount - 1, 0)
                    ProcessCellSelection(myTargetCell, myTargetCell.Location)
                    Exit Sub
                Else
                    ' 8 is the last 0-based play row for Me(...) and equals array row 9.
                    myTargetCell = Me(8, myCurrentCell.ICOL)
                End If
            End If

        ElseIf e.KeyCode = Windows.Forms.Keys.Up And (Not (e.Control Or e.Shift)) Then
            ' RowIndex must be above 1, so Up never leaves the first play row for the
            ' column-caption row.
            If myCurrentCell.RowIndex > 1 Then
                If myCurrentCell.ColumnIndex = 0 Then
                    myTargetCell = Me.ControlArray(myCurrentCell.RowIndex - 1, 0)
                    ProcessCellSelection(myTargetCell, myTargetCell.Location)
                    Exit Sub
                Else
                    myTargetCell = Me(myCurrentCell.IROW - 1, myCurrentCell.ICOL)
                End If
            End If

        ElseIf e.KeyCode = Windows.Forms.Keys.Up And (e.Control Or e.Shift) Or e.KeyCode = Windows.Forms.Keys.Prior Then
            'Go up to top.
            If myCurrentCell.RowIndex > 1 Then
                If myCurrentCell.ColumnIndex = 0 Then
                    myTargetCell = Me.ControlArray(1, 0)
                    ProcessCellSelection(myTargetCell, myTargetCell.Location)
                    Exit Sub
                Else
                    ' Me(0, ...) is array row 1, the first play row.
                    myTargetCell = Me(0, myCurrentCell.ICOL)
                End If
            End If

        ElseIf e.KeyCode = Windows.Forms.Keys.Left And (Not (e.Control Or e.Shift)) Then
            'Go left one cell
            If myCurrentCell.ColumnIndex > 1 Then
                If myCurrentCell.RowIndex = 0 Then
                    myTargetCell = Me.ControlArray(0, myCurrentCell.ColumnIndex - 1)
                    ProcessCellSelection(myTargetCell, myTargetCell.Location)
                    Exit Sub
                Else
                    myTargetCell = Me(myCurrentCell.IROW, myCurrentCell.ICOL - 1)
                End If
            End If

        ElseIf e.KeyCode = Windows.Forms.Keys.Left And (e.Control Or e.Shift) Or e.KeyCode = Windows.Forms.Keys.Home Then
            'Go to beginning of line
            If myCurrentCell.ColumnIndex > 1 Then
                If myCurrentCell.RowIndex = 0 Then
                    myTargetCell = Me.ControlArray(0, 1)
                    ProcessCellSelection(myTargetCell, myTargetCell.Location)
                    Exit Sub
                Else
                    ' Home goes to the first play column, array column 1; plain Left also stops
                    ' there because ColumnIndex must exceed 1.
                    myTargetCell = Me(myCurrentCell.IROW, 0)
                End If
            End If

        ElseIf e.KeyCode = Windows.Forms.Keys.Right And (Not (e.Control Or e.Shift)) Then
            'Go right one cell
            If myCurrentCell.ColumnIndex < Me.ColumnCount - 1 Then
                If myCurrentCell.RowIndex = 0 Then
                    myTargetCell = Me.ControlArray(0, myCurrentCell.ColumnIndex + 1)
                    ProcessCellSelection(myTargetCell, myTargetCell.Location)
                    Exit Sub
                Else
                    myTargetCell = Me(myCurrentCell.IROW, myCurrentCell.ICOL + 1)
                End If
            End If

        ElseIf e.KeyCode = Windows.Forms.Keys.Right And (e.Control Or e.Shift) Or e.KeyCode = Windows.Forms.Keys.End Then
            'Go to the end of the line.

            If myCurrentCell.ColumnIndex < Me.ColumnCount - 1 Then
                If myCurrentCell.RowIndex = 0 Then
                    ' Array column 9 in the caption row is the caption "I".
                    myTargetCell = Me.ControlArray(0, 9)
                    ProcessCellSelection(myTargetCell, myTargetCell.Location)
                    Exit Sub
                Else
                    ' End goes to the last play column, array column 9.
                    myTargetCell = Me(myCurrentCell.IROW, 8)
                End If
            End If

        ElseIf (e.KeyCode = Windows.Forms.Keys.Delete Or e.KeyCode = Windows.Forms.Keys.Back) And Not myCurrentCell.isStartingValue Then
            'Clear Current Cell; a starting value is left to the branch below.
            If myCurrentCell.IROW >= 0 AndAlso myCurrentCell.ICOL >= 0 Then
                ' The old value is captured first so the event can report it; the PV is passed as
                ' both old and new because only the value changes.
                myOldSolutionValue = myCurrentCell.CellValue
                myCurrentCell.CellValue = ""
                If myOldSolutionValue <> myCurrentCell.CellValue Then  'Only fire the event if the value changed
                    RaiseEvent CellChangedByUser(myCurrentCell, myOldSolutionValue, "", myCurrentCell.PV, myCurrentCell.PV)
                End If
            End If

        ElseIf myCurrentCell.isStartingValue Then  'starting value cell has been selected.  
            'We won't allow them to change this value.  Do not process any direction key
            ' strokes or enter a number.
        ElseIf e.KeyCode >= Windows.Forms.Keys.D1 And _
           e.KeyCode <= Windows.Forms.Keys.D9 And _
           (Not (e.Control Or e.Shift)) Then
            ' A digit equal to the current value is ignored. A cell that reaches this branch is
            ' never a starting value, because the branch above takes that case; arrows are tested
            ' earlier still, so they still move off a starting-value cell.
            If Not myCurrentCell.CellValue.Equals(myCh) Then
                If myCurrentCell.IROW >= 0 AndAlso myCurrentCell.ICOL >= 0 Then
                    myOldSolutionValue = myCurrentCell.CellValue
                    ' Reads the linked model cell, so SudokuBoard must be assigned before digits
                    ' are typed. The rule check below runs only outside PlayMode, and an illegal
                    ' digit leaves the cell unchanged.
                    mySolutionCell = mySudokuBoard.Cell(myCurrentCell.IROW, myCurrentCell.ICOL)

                    'Only change the value if the value is a legal value.
                    If Mode <> SudokuEditModeEnum.PlayMode Then
                        If Not mySolutionCell.PossibleValuesGameRules.Contains(myCh) Then
                            MsgBox("Value is illegal.  Please review the Game Rules.")
                            Exit Sub
                        End If
                    End If
                    myCurrentCell.CellValue = myCh
                    ' Parsed as (old = new) = False, which is true when the value differs.
                    If myOldSolutionValue = myCurrentCell.CellValue = False Then  'Only fire event if value changed
                        RaiseEvent CellChangedByUser(myCurrentCell, myOldSolutionValue, myCh, myCurrentCell.PV, myCurrentCell.PV)
                    End If
                End If
            End If

        ElseIf e.KeyCode >= Windows.Forms.Keys.D1 And _
              e.KeyCode <= Windows.Forms.Keys.D9 And _
              (e.Control Or e.Shift) Then
            'Invert this PV
            If PencilMarkVisible AndAlso Mode = SudokuEditModeEnum.PlayMode Then
                ' Repainting is held off while InvertPV changes each selected cell and is then
                ' done once. Toggling requires PlayMode and visible marks; otherwise
                ' Ctrl/Shift+digit does nothing.
                AutoRefresh = False
                InvertPV(OperationScopeEnum.Selection, ChangeTypeEnum.UserChange, myCh)
                AutoRefresh = True
                Refresh()
            End If
        End If

        If Not (myTargetCell Is Nothing) Then
            ' Only the previous current cell is unselected and loses its selected marks; other
            ' cells selected earlier stay selected.
            myCurrentCell.PVSelected = New PV(PV.NewTypeEnum.None)
            myCurrentCell.Selected = False
            myTargetCell.Selected = True
            myTargetCell.Focus()
            ' Setting CurrentCell also focuses and repaints the target. CellSelected is not raised
            ' for these moves.
            CurrentCell = myTargetCell
        End If

    End Sub
#End Region

#Region "Properties that apply to all cells."
    ''' <summary>
    ''' Counts the caption row, so it is 10, not 9; the keyboard limits and the size formulas use it
    ''' that way.
    ''' </summary>
    Public ReadOnly Property RowCount() As Int16
        Get
            RowCount = 1 + UBound(myCellArray, 1)
        End Get
    End Property

    Public ReadOnly Property ColumnCount() As Int16
        Get
            ColumnCount = 1 + UBound(myCellArray, 2)
        End Get
    End Property

#Region "Pencil Mark Visibility"
    Private myPencilMarkVisible As Boolean
    ''' <summary>
    ''' Stored here for ProcessCellSelection and CellKeyDown and pushed to each play cell; caption
    ''' cells are not given the setting.
    ''' </summary>
    Public Property PencilMarkVisible() As Boolean
        Get
            PencilMarkVisible = myPencilMarkVisible
        End Get
        Set(ByVal value As Boolean)
            myPencilMarkVisible = value
            For Each myCell As SudokuCellControl In myPlayCellList
                myCell.PencilMarkVisible = value
            Next
        End Set
    End Property
#End Region

#Region "Pencil Mark Decoration Mode"
    Private myPencilMarkMode As PencilMarkModeEnum

    ''' <summary>
    ''' Pushed to each of the 81 play cells on every set.
    ''' </summary>
    Public Property PencilMarkMode() As PencilMarkModeEnum
        Get
            Return myPencilMarkMode
        End Get
        Set(ByVal value As PencilMarkModeEnum)
            myPencilMarkMode = value
            For Each myCell As SudokuCellControl In myPlayCellList
                myCell.PencilMarkMode = value
            Next
        End Set
    End Property
#End Region

#Region "Cells"

    ''' <summary>
    ''' Board-facing, 0-based access: Me(0, 0) is array cell (1, 1), the top-left play cell, and
    ''' Me(8, 8) is (9, 9). An index of -1 reaches the caption row or column, and 9 or above falls
    ''' outside the array.
    ''' </summary>
    Default Public Property Cell(ByVal iRow As Int16, ByVal iCol As Int16) As SudokuCellControl
        Get
            Cell = myCellArray(iRow + 1, iCol + 1)
        End Get
        Set(ByVal value As SudokuCellControl)
            myCellArray(iRow + 1, iCol + 1) = value
        End Set
    End Property

    ''' <summary>
    ''' Raw array access that includes the captions, used by painting and by caption navigation.
    ''' </summary>
    Private Property ControlArray(ByVal iRow As Int16, ByVal iCol As Int16) As SudokuCellControl
        Get
            ControlArray = myCellArray(iRow, iCol)
        End Get
        Set(ByVal value As SudokuCellControl)
            myCellArray(iRow, iCol) = value
        End Set
    End Property
#End Region

#Region "Edit Mode"
    Private myMode As SudokuEditModeEnum
    ''' <summary>
    ''' Switching modes converts between given values and entries. Going into PlayMode, filled cells
    ''' are first marked as starting values, so the clear that follows keeps them and empties only
    ''' the rest. Going into EditMode, non-starting entries are cleared first and then the givens
    ''' are unmarked, so they become editable. Swapping the order in either branch would clear the
    ''' givens as well. Both paths then drop step decoration and the pencil marks on starting cells.
    ''' </summary>
    Public Property Mode() As SudokuEditModeEnum
        Get
            Return myMode
        End Get
        Set(ByVal value As SudokuEditModeEnum)
            myMode = value
            If myMode = SudokuEditModeEnum.PlayMode Then
                SetStartingValues(True)
                ClearCellValues(OperationScopeEnum.All, ChangeTypeEnum.ProgrammaticChange)
            Else
                ClearCellValues(OperationScopeEnum.All, ChangeTypeEnum.ProgrammaticChange)
                SetStartingValues(False)
            End If
            ClearCellDecoration(OperationScopeEnum.All)
            ClearAllPVs()
        End Set
    End Property
#End Region
#End Region

#Region "Do Step"
    ''' <summary>
    ''' Applies a solver step. It resets all decoration, writes each affected cell's new value and
    ''' marks, and records the difference for display, then colours cells. Later colourings win, so
    ''' a cell listed as both involved and red ends up red.
    ''' </summary>
    Public Sub DoStep(ByVal myStep As SudokuStep)
        'Go forward to the next step
        ClearCellDecoration(OperationScopeEnum.All)

        Dim myAffectedCell As SudokuAffectedCell
        Dim myCell As SudokuCellControl

        Dim mySudokuCell As SudokuCell
        Dim myDefaultColor As Color = ModuleUtil.HalfColor(Globals.ColorCellAffected)

        myCell = Nothing
        mySudokuCell = Nothing

        If Not myStep Is Nothing Then


            For Each myAffectedCell In myStep.AffectedCells
                myCell = Me(myAffectedCell.Cell.IROW, myAffectedCell.Cell.ICOL)
                ' The value is written only when it differs, and a cell that ends up filled is
                ' flagged as new.
                If Not myAffectedCell.PreviousValue.Equals(myAffectedCell.NewValue) Then
                    'Update only on value change
                    myCell.CellValue = myAffectedCell.NewValue
                    If myCell.isFilled Then
                        myCell.isNewValue = True
                    End If
                End If
                ' Removed marks are those in the previous set but not in the new one, and added
                ' marks the reverse. Example: previous {1,4,7} and new {1,7,9} give removed {4}
                ' and added {9}.
                myCell.PVRemoved = myAffectedCell.PreviousPV And Not myAffectedCell.NewPV
                myCell.PVAdded = myAffectedCell.NewPV And Not myAffectedCell.PreviousPV
                myCell.PV = myAffectedCell.NewPV
            Next

            If Not myStep.InvolvedCells Is Nothing Then
                For Each mySudokuCell In myStep.InvolvedCells
                    myCell = Me(mySudokuCell.IROW, mySudokuCell.ICOL)
                    myCell.CellColor = Globals.ColorCellInvolved
                Next
            End If

            If Not myStep.BlueCells Is Nothing Then
                If myStep.BlueCells.Count > 0 Then
                    For Each mySudokuCell In myStep.BlueCells
                        myCell = Me(mySudokuCell.IROW, mySudokuCell.ICOL)
                        myCell.CellColor = Color.Blue
                    Next
                End If
            End If

            If Not myStep.RedCells Is Nothing Then
                If myStep.RedCells.Count > 0 Then
                    For Each mySudokuCell In myStep.RedCells
                        myCell = Me(mySudokuCell.IROW, mySudokuCell.ICOL)
                        myCell.CellColor = Color.Red
                    Next
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reverses a step applied by DoStep by restoring each affected cell's previous value and
    ''' marks, so the same step must be passed. Blue and red colours are cleared by the opening
    ''' ClearCellDecoration, and involved cells are reset again explicitly.
    ''' </summary>
    Public Sub UndoStep(ByVal myCurrentStep As SudokuStep)
        'Go back to the current step.
        ClearCellDecoration(OperationScopeEnum.All)

        If Not myCurrentStep Is Nothing Then
            Dim myAffectedCell As SudokuAffectedCell
            Dim myCell As SudokuCellControl
            For Each myAffectedCell In myCurrentStep.AffectedCells
                myCell = Me(myAffectedCell.Cell.IROW, myAffectedCell.Cell.ICOL)
                ' Repainting is held off while both value and marks are restored, so each cell is
                ' drawn once in its final state.
                myCell.AutoRefresh = False
                myCell.CellValue = myAffectedCell.PreviousValue
                myCell.PV = myAffectedCell.PreviousPV
                myCell.isNewValue = False
                myCell.AutoRefresh = True
                myCell.Refresh()
            Next
            Dim mySudokuCell As SudokuCell = Nothing

            If Not myCurrentStep.InvolvedCells Is Nothing Then
                For Each mySudokuCell In myCurrentStep.InvolvedCells
                    myCell = Me(mySudokuCell.IROW, mySudokuCell.ICOL)
                    myCell.ResetCellColor()
                Next
            End If

        End If

    End Sub

#End Region

    Private mySudokuBoard As SudokuBoard
    ''' <summary>
    ''' Links both ways: the model gets this control, and each 0-based model cell and control cell
    ''' point at each other. It must be given a non-Nothing board, which the setter dereferences at
    ''' once, and this must happen before digit entry in CellKeyDown.
    ''' </summary>
    Public Property SudokuBoard() As SudokuBoard
        Get
            Return mySudokuBoard
        End Get
        Set(ByVal value As SudokuBoard)
            mySudokuBoard = value
            mySudokuBoard.SudokuBoardControl = Me
            Dim iRow, iCol As Integer
            For iRow = 0 To 8
                For iCol = 0 To 8
                    Me(iRow, iCol).SudokuCell = Me.SudokuBoard.Cell(iRow, iCol)
                    mySudokuBoard.Cell(iRow, iCol).SudokuCellControl = Me(iRow, iCol)
                Next
            Next
        End Set
    End Property

    ''' <summary>
    ''' True as soon as any play cell has a selected mark; with none it returns the default False.
    ''' </summary>
    Public ReadOnly Property isPVSelected() As Boolean
        Get
            For Each myCell As SudokuCellControl In myPlayCellList
                If myCell.PVSelected.isSet Then
                    isPVSelected = True
                    Exit For
                End If
            Next
        End Get
    End Property

#Region "Clears"
#Region "Clear Values"

    ''' <summary>
    ''' Selection limits an operation to selected play cells and All applies it to every play cell;
    ''' most operations skip starting-value cells either way.
    ''' </summary>
    Public Enum OperationScopeEnum
        Selection
        All
    End Enum

    Public Enum RowOrColumn
        Row
        Column
    End Enum
    Public Enum SudokuEditModeEnum
        EditMode
        PlayMode
    End Enum

#End Region

#Region "Clear Values"
#Region "Clear Values"
    ''' <summary>
    ''' Clears the removed-mark decoration on play cells in scope and leaves starting values as they
    ''' are; ClearPVAdded below does the same for added marks.
    ''' </summary>
    Public Sub ClearPVRemoved(ByVal myScope As OperationScopeEnum)
        For Each mySolutionCell In myPlayCellList
            If mySolutionCell.Selected Or myScope = OperationScopeEnum.All Then
                If Not mySolutionCell.isStartingValue Then
                    mySolutionCell.PVRemoved = New PV(PV.NewTypeEnum.None)

                End If
            End If
        Next
    End Sub
    Public Sub ClearPVAdded(ByVal myScope As OperationScopeEnum)
        For Each mySolutionCell In myPlayCellList
            If mySolutionCell.Selected Or myScope = OperationScopeEnum.All Then
                If Not mySolutionCell.isStartingValue Then
                    mySolutionCell.PVAdded = New PV(PV.NewTypeEnum.None)

                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Fully empties each non-starting play cell in scope: value, selected, removed and added
    ''' marks, the new flag, pencil marks, mark colours and cell colour. Starting values are never
    ''' touched. With UserChange, CellChangedByUser is raised for each such cell, even one that was
    ''' already empty.
    ''' </summary>
    Public Sub ClearCellValues(ByVal myScope As OperationScopeEnum, ByVal myChangeType As ChangeTypeEnum)
        Dim myPV As PV
        Dim myValue As String

        For Each mySolutionCell In myPlayCellList
            If Not mySolutionCell.isStartingValue Then
                If (mySolutionCell.Selected And myScope = OperationScopeEnum.Selection) OrElse myScope = OperationScopeEnum.All Then
                    mySolutionCell.AutoRefresh = False
                    ' Taken before the clear, so the event reports the old value.
                    myValue = mySolutionCell.CellValue
                    mySolutionCell.Clear()
                    mySolutionCell.PVSelected = New PV(PV.NewTypeEnum.None)
                    mySolutionCell.PVRemoved = New PV(PV.NewTypeEnum.None)
                    mySolutionCell.PVAdded = New PV(PV.NewTypeEnum.None)
                    mySolutionCell.isNewValue = False
                    ' Pencil marks are saved before being emptied so the event reports the old
                    ' set.
                    myPV = mySolutionCell.PV
                    mySolutionCell.PV = New PV(PV.NewTypeEnum.None)
                    mySolutionCell.PVColorClearAll()
                    mySolutionCell.ResetCellColor()
                    mySolutionCell.AutoRefresh = True
                    mySolutionCell.Refresh()
                    If myChangeType = ChangeTypeEnum.UserChange Then
                        RaiseEvent CellChangedByUser(mySolutionCell, myValue, "", myPV, mySolutionCell.PV)
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Resets every play cell, starting values included, whose flag is removed first; no events are
    ''' raised.
    ''' </summary>
    Public Sub ClearAllCellValues()
        For Each mySolutionCell In myPlayCellList
            mySolutionCell.AutoRefresh = False
            mySolutionCell.isStartingValue = False
            mySolutionCell.Clear()
            mySolutionCell.PVSelected = New PV(PV.NewTypeEnum.None)
            mySolutionCell.PVRemoved = New PV(PV.NewTypeEnum.None)
            mySolutionCell.isNewValue = False
            mySolutionCell.PV = New PV(PV.NewTypeEnum.None)
            mySolutionCell.PVColorClearAll()
            mySolutionCell.ResetCellColor()
            mySolutionCell.AutoRefresh = True
            mySolutionCell.Refresh()
        Next
    End Sub

    ''' <summary>
    ''' Empties pencil marks only on starting-value cells; other cells keep theirs.
    ''' </summary>
    Public Sub ClearAllPVs()
        For Each mySolutionCell In myPlayCellList
            If mySolutionCell.isStartingValue Then
                mySolutionCell.AutoRefresh = False
                mySolutionCell.PV = New PV(PV.NewTypeEnum.None)
                mySolutionCell.AutoRefresh = True
                mySolutionCell.Refresh()
            End If
        Next
    End Sub
#End Region
#End Region

#Region "Starting Values"
    ''' <summary>
    ''' Sets or clears the starting flag on filled play cells only; empty cells keep whatever flag
    ''' they have.
    ''' </summary>
    Public Sub SetStartingValues(ByVal isStartingValue As Boolean)
        For Each mySolutionCell In myPlayCellList
            If mySolutionCell.isFilled Then
                mySolutionCell.isStartingValue = isStartingValue
            End If
        Next
    End Sub

#End Region

#Region "PV"
    Public Enum ChangeTypeEnum
        UserChange
        ProgrammaticChange
    End Enum

    ''' <summary>
    ''' Adds (myChecked True) or removes (False, the default) each cell's selected marks to or from
    ''' its pencil marks, for non-starting cells in scope. Example: marks {2,5,8} with {5} selected
    ''' stay {2,5,8} when adding and become {2,8} when removing. With UserChange an event is raised
    ''' for every cell in scope, changed or not, with its value as both old and new.
    ''' </summary>
    Public Sub SetPV(ByVal myScope As OperationScopeEnum, ByVal myChangeType As ChangeTypeEnum, Optional ByVal myChecked As Boolean = False)
        Dim myPV As PV
        For Each mySolutionCell As SudokuCellControl In myPlayCellList
            If (mySolutionCell.Selected Or myScope = OperationScopeEnum.All) And Not mySolutionCell.isStartingValue Then
                myPV = mySolutionCell.PV
                If myChecked Then
                    mySolutionCell.PV = mySolutionCell.PV Or mySolutionCell.PVSelected
                Else
                    mySolutionCell.PV = mySolutionCell.PV And Not mySolutionCell.PVSelected
                End If
                If myChangeType = ChangeTypeEnum.UserChange Then
                    RaiseEvent CellChangedByUser(mySolutionCell, mySolutionCell.CellValue, mySolutionCell.CellValue, myPV, mySolutionCell.PV)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Toggles the single mark s by XOR on non-starting cells in scope. Example: marks {3,6} with s
    ''' "6" become {3}, and with s "2" they become {2,3,6}.
    ''' </summary>
    Public Sub InvertPV(ByVal myScope As OperationScopeEnum, ByVal myChangeType As ChangeTypeEnum, ByVal s As String)
        Dim myPV As PV
        For Each mySolutionCell In myPlayCellList
            If (mySolutionCell.Selected Or myScope = OperationScopeEnum.All) And Not mySolutionCell.isStartingValue Then
                myPV = mySolutionCell.PV
                mySolutionCell.PV = mySolutionCell.PV Xor New PV(s)

                If myChangeType = ChangeTypeEnum.UserChange Then
                    RaiseEvent CellChangedByUser(mySolutionCell, mySolutionCell.CellValue, mySolutionCell.CellValue, myPV, mySolutionCell.PV)
                End If
            End If
        Next
    End Sub

#End Region

#Region "Clear Decoration"
    ''' <summary>
    ''' Removes step decoration: added and removed marks, mark colours, the new-value flag and the
    ''' cell colour. Unlike most operations here, it includes starting-value cells.
    ''' </summary>
    Public Sub ClearCellDecoration(ByVal myScope As OperationScopeEnum)
        For Each mySolutionCell In myPlayCellList
            If mySolutionCell.Selected Or myScope = OperationScopeEnum.All Then
                mySolutionCell.AutoRefresh = False
                mySolutionCell.PVRemoved = New PV(PV.NewTypeEnum.None)
                mySolutionCell.PVAdded = New PV(PV.NewTypeEnum.None)
                mySolutionCell.PVColorClearAll()
                mySolutionCell.isNewValue = False
                mySolutionCell.ResetCellColor()
                mySolutionCell.AutoRefresh = True
                mySolutionCell.Refresh()

            End If
        Next
    End Sub
#End Region

#Region "Clear PV"
    ''' <summary>
    ''' Removes the selected marks from the pencil marks by using SetPV's default unchecked mode.
    ''' </summary>
    Public Sub ClearPV(ByVal myScope As OperationScopeEnum, ByVal myChangeType As ChangeTypeEnum)
        'Clear all selected PV
        SetPV(myScope, myChangeType)
    End Sub
#End Region

#Region "Clear Cell Color"
    ''' <summary>
    ''' Clears mark colours on non-starting cells in scope only.
    ''' </summary>
    Public Sub ClearPVColor(ByVal myScope As OperationScopeEnum)
        For Each mySolutionCell In myPlayCellList
            If (mySolutionCell.Selected Or myScope = OperationScopeEnum.All) And Not mySolutionCell.isStartingValue Then
                mySolutionCell.PVColorClearAll()
            End If
        Next
    End Sub
#End Region

#Region "Clear Cell Color"
    Public Sub ClearCellColor(ByVal myScope As OperationScopeEnum)
        For Each mySolutionCell In myPlayCellList
            If (mySolutionCell.Selected Or myScope = OperationScopeEnum.All) And Not mySolutionCell.isStartingValue Then
                mySolutionCell.ResetCellColor()

            End If
        Next
    End Sub
#End Region

#Region "Set PV Color"
    ''' <summary>
    ''' Colours each selected mark of a cell through the cell's default indexer, one mark at a time
    ''' with repainting held off; cells with no selected marks are just repainted.
    ''' </summary>
    Public Sub SetPVColor(ByVal myScope As OperationScopeEnum, ByVal myColor As Color)
        Dim iPV As Integer
        For Each mySolutionCell In myPlayCellList
            If (mySolutionCell.Selected Or myScope = OperationScopeEnum.All) And Not mySolutionCell.isStartingValue Then
                mySolutionCell.AutoRefresh = False
                For Each iPV In mySolutionCell.PVSelected
                    mySolutionCell(iPV) = myColor
                Next
                mySolutionCell.AutoRefresh = True
                mySolutionCell.Refresh()
            End If
        Next
    End Sub
#End Region

#Region "Set Cell Color"
    Public Sub SetCellColor(ByVal myScope As OperationScopeEnum, ByVal myColor As Color)
        For Each mySolutionCell In myPlayCellList
            If (mySolutionCell.Selected Or myScope = OperationScopeEnum.All) And Not mySolutionCell.isStartingValue Then
                mySolutionCell.CellColor = myColor
            End If
        Next
    End Sub
#End Region

#Region "Fill Starting Cells"
    ''' <summary>
    ''' Play cells are all NormalCell after FormatCells, so the type test matters only before Load.
    ''' </summary>
    Public Sub Filled2StartingValues()
        'Turn FILLED VALUES into STARTING VALUES.
        For Each myCurrentSolutionCell In myPlayCellList
            If myCurrentSolutionCell.Type = SudokuCellControl.CellTypeEnum.NormalCell Then
                If myCurrentSolutionCell.isFilled Then
                    myCurrentSolutionCell.isStartingValue = True
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Unmarks every play cell, filled or not.
    ''' </summary>
    Public Sub Starting2FilledValues()
        'Turn STARTING VALUES into FILLED VALUES.
        For Each myCurrentSolutionCell In myPlayCellList
            If myCurrentSolutionCell.Type = SudokuCellControl.CellTypeEnum.NormalCell Then
                myCurrentSolutionCell.isStartingValue = False
            End If
        Next
    End Sub
#End Region
#End Region
End Class
