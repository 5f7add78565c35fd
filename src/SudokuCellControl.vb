' Draws and edits one board cell as a WinForms control. A header cell is painted as a push button
' and picks a cursor from its row and column. A normal cell paints its background, an optional
' circle or diamond behind a filled value or, when empty, a 3 by 3 grid of candidate blocks
' coloured per candidate. Block layout comes from Padding, PVPadding and PVBlockSize through
' GetPVBlockLocation, which both painting and the hit test GetPVFromLocation use, and a resize
' recomputes the block size. The value, candidate and starting-value setters first write to the
' linked SudokuCell through its NoRecursion setters, then store locally and raise events.
Option Strict On

Imports System.ComponentModel
Imports System.Drawing.Drawing2D


''' <summary>
''' Represents one Cell of the Sudokuboard.
''' </summary>
Partial Public Class SudokuCellControl

#Region " CustomEvents "

    ''' <summary>
    ''' Raised from SetCellValueNoRecursion before the new text is stored, with old and new text
    ''' each converted to a Char by CChar.
    ''' </summary>
    Public Event CellValueChanged(ByVal myCell As SudokuCellControl, ByVal myOldValue As Char, ByVal myNewValue As Char)
    ''' <summary>
    ''' Raised by the PV setter after both the linked cell and this control hold the new set; it
    ''' fires even when the new set equals the old one.
    ''' </summary>
    Public Event CellPVChanged(ByVal myCell As SudokuCellControl, ByVal myOldPV As PV, ByVal myNewPV As PV)

#End Region

#Region " Fields "

    Private myBorderWidth As Padding
    Private myPVSelectedColor As System.Drawing.Color
    Private myPVColorRemoved As System.Drawing.Color
    Private myPVColorAdded As System.Drawing.Color
    Private myPVColorStandard As System.Drawing.Color

#End Region


#Region " New Constructor "
    Public Sub New()

        ' The three marker sets start empty; while Parent is Nothing, the Refresh calls made by
        ' these setters return without painting.
        Me.PVRemoved = New PV(PV.NewTypeEnum.None)
        Me.PVAdded = New PV(PV.NewTypeEnum.None)
        Me.PVSelected = New PV(PV.NewTypeEnum.None)
        ' Goes through the PV setter, so CellPVChanged fires here with Nothing as the old set,
        ' since myPV is still unset.
        Me.PV = New PV(PV.NewTypeEnum.None)
        ' CellColor is still the control's default BackColor here, so all nine candidate colours
        ' start as that colour.
        Me.PVColorSetAll(Me.CellColor)
        Me.TextColor = System.Drawing.SystemColors.ControlText
        Me.CellCircleColor = System.Drawing.Color.LightBlue
        Me.CellDiamondColor = System.Drawing.Color.Pink

        Me.SelectedCellBorderColor = System.Drawing.SystemColors.ControlDarkDark
        Me.SelectedCellBorderThickness = 2

        Me.Padding = New Padding(2)
        Me.PVPadding = New Padding(1)
        Me.PVBlockSize = New Size(10, 10)
        Me.BackColor = Me.CellColor
        Me.AutoSize = False
        ' Starts empty, so isEmpty is True and the candidate grid is what gets painted; this
        ' passes through SetCellValueNoRecursion and raises CellValueChanged.
        Me.CellValue = ""
        ' Lets the control take focus, which Select and keyboard input depend on.
        Me.SetStyle(ControlStyles.Selectable, True)
        ' The value text is bold; PVFont takes only the family from this font and draws candidates
        ' in regular style.
        Me.Font = New Font(Me.Font, FontStyle.Bold)

        ' Centred both ways and kept for PaintText to reuse on every paint.
        myStringFormat = New StringFormat
        myStringFormat.LineAlignment = StringAlignment.Center
        myStringFormat.Alignment = StringAlignment.Center
    End Sub

#End Region

#Region " Methods "

#Region " GetPVFromLocation "

    ''' <summary>
    ''' Returns the PV value of the BlockLocation that is located at the given Location within the ClientRectangle.
    ''' </summary>
    ''' <param name="myLocation">The Location of interest.</param>
    ''' <returns>Returns -1 if the given Location is not covered by any BlockLocation within the Cell. In all other cases returns the PV Value of the Cell Location covering the given Point.</returns>
    Public Function GetPVFromLocation(ByVal myLocation As Point) As Short

        ' The candidate index 0 to 8 in reading order; the digit shown for it is index + 1.
        Dim iPVIndex As Short

        Dim valueToReturn As Short = -1

        ' Scans the blocks with the same GetPVBlockLocation that painting uses, so hit areas match
        ' the drawn blocks.
        For iLoopMiniBlockRows As Short = 0 To CShort(Me.myMiniBlockRows - 1)
            For iLoopMiniBlockColumns As Short = 0 To CShort(Me.myMiniBlockColumns - 1)

                Dim actualLocValue As Point = Me.GetPVBlockLocation(iLoopMiniBlockRows, iLoopMiniBlockColumns)

                ' Both edges count as inside, so a block spans PVBlockSize.Width + 1 pixels. With
                ' Padding 2, PVPadding 1 and 10 px blocks, column 0 covers X 3 to 13 and column 1
                ' starts at 15, so X 14 falls between blocks and gives -1.
                If myLocation.X >= actualLocValue.X Then
                    If myLocation.X <= (actualLocValue.X + Me.PVBlockSize.Width) Then

                        If myLocation.Y >= actualLocValue.Y Then
                            If myLocation.Y <= (actualLocValue.Y + Me.PVBlockSize.Height) Then
                                ' Example: the block in grid row 1, column 2 gives 1 * 3 + 2 = 5.
                                ' The row stride is myMiniBlockRows, which equals the column count
                                ' while both are 3.
                                iPVIndex = CShort(iLoopMiniBlockRows * myMiniBlockRows + iLoopMiniBlockColumns)
                                Return iPVIndex
                            End If
                        End If
                    End If
                End If
            Next
        Next
        Return valueToReturn

    End Function

#End Region

#Region " AutoRefresh "

    ''' <summary>
    ''' Paints only when this control's AutoRefresh is on and it has a parent whose AutoRefresh is
    ''' on. Otherwise nothing is repainted, which is why setters run during construction paint
    ''' nothing.
    ''' </summary>
    Public Overrides Sub Refresh()

        If AutoRefresh _
        AndAlso Not Me.Parent Is Nothing Then

            Dim myBoard As SudokuBoardControl
            ' The parent must be a SudokuBoardControl; CType throws InvalidCastException for any
            ' other container.
            myBoard = CType(Me.Parent, SudokuBoardControl)

            If CBool(myBoard.AutoRefresh) Then
                MyBase.Refresh()
            End If

        End If
    End Sub

    Public Property AutoRefresh() As Boolean
        Get
            Return myAutoRefresh
        End Get
        Set(ByVal value As Boolean)
            myAutoRefresh = value
        End Set
    End Property

    ''' <summary>
    ''' On by default, so a cell repaints on each change unless a caller turns it off.
    ''' </summary>
    Private myAutoRefresh As Boolean = True

#End Region

#Region " SudokuCell "

    ''' <summary>
    ''' Nothing is allowed here; the CellValue, PV and isStartingValue setters then update only this
    ''' control.
    ''' </summary>
    Public Property SudokuCell() As SudokuCell
        Get
            Return Me.mySudokuCell
        End Get
        Set(ByVal myValue As SudokuCell)
            Me.mySudokuCell = myValue
        End Set
    End Property
    Private mySudokuCell As SudokuCell

#End Region


#Region " PV "

    Private Sub PaintPossibleValues(ByVal e As System.Windows.Forms.PaintEventArgs)

        ' Candidates are drawn only for empty cells while pencil marks are visible; a filled cell
        ' or hidden marks leave the grid unpainted.
        If Me.isEmpty And Me.PencilMarkVisible Then

            Dim iPVIndex As Short
            Dim myPVBrush As SolidBrush
            Dim myPVRemovedBrush As SolidBrush
            Dim myPVAddedBrush As SolidBrush
            Dim myPVText As Char
            Dim myFont As Font
            Dim myBorderPen As Pen = New Pen(System.Drawing.SystemColors.ControlDark)
            Dim mySelectedPen As Pen = New Pen(ModuleMain.Globals.ColorPVBorderSelected)
            Dim myPVBlockRectangle As Rectangle = New Rectangle(0, 0, 0, 0)
            Dim strFormat As StringFormat

            myPVBrush = New SolidBrush(ModuleMain.Globals.ColorPVText)
            myPVRemovedBrush = New SolidBrush(ModuleMain.Globals.ColorPVRemoved)
            myPVAddedBrush = New SolidBrush(ModuleMain.Globals.ColorPVAdded)

            myFont = PVFont()

            strFormat = New StringFormat
            strFormat.LineAlignment = StringAlignment.Center
            strFormat.Alignment = StringAlignment.Center

            For iLoopMiniBlockRows As Short = 0 To CShort(Me.myMiniBlockRows - 1)
                For iLoopMiniBlockColumns As Short = 0 To CShort(Me.myMiniBlockColumns - 1)

                    ' Grid row 2, column 0 gives index 6 and text '7'; PV.Contains and
                    ' PVSelected.Contains are tested with that digit character.
                    iPVIndex = CShort(iLoopMiniBlockRows * myMiniBlockRows + iLoopMiniBlockColumns)
                    myPVText = CChar(CStr(iPVIndex + 1))

                    myPVBlockRectangle = New Rectangle(Me.GetPVBlockLocation(iLoopMiniBlockRows, iLoopMiniBlockColumns), Me.PVBlockSize)

                    ' Each block's fill starts from its own entry in the candidate colour array,
                    ' so added and removed highlights show on that candidate only.
                    Dim myBrush As SolidBrush = New SolidBrush(Me.PVColor(iPVIndex))

                    ' With the matching global highlight switched off, an added or removed colour
                    ' is painted as the plain cell colour. Color equality also compares whether a
                    ' colour is named, so only a colour equal to the global value in that sense is
                    ' swapped.
                    If myBrush.Color = ModuleMain.Globals.ColorPVAdded And Not ModuleMain.Globals.HighlightNewPencilMarks Then
                        myBrush.Color = Me.CellColor
                    ElseIf myBrush.Color = ModuleMain.Globals.ColorPVRemoved And Not ModuleMain.Globals.HighlightDeletedPencilMarks Then
                        myBrush.Color = Me.CellColor
                    End If

                    If Me.PV.Contains(myPVText) Then

                        ' Graphic mode marks a present candidate with a bordered box; any other
                        ' mode writes its digit over the fill.
                        If PencilMarkMode = PencilMarkModeEnum.Graphic Then
                            e.Graphics.FillRectangle(myBrush, myPVBlockRectangle)
                            e.Graphics.DrawRectangle(myBorderPen, myPVBlockRectangle)
                        Else
                            e.Graphics.FillRectangle(myBrush, myPVBlockRectangle)
                            e.Graphics.DrawString(CStr(myPVText),
                                     myFont,
                                     myPVBrush,
                                     myPVBlockRectangle,
                                     strFormat)
                        End If

                    Else
                        ' An absent candidate still gets its fill, so removed-candidate
                        ' highlighting shows in an empty block.
                        e.Graphics.FillRectangle(myBrush, myPVBlockRectangle)
                    End If

                    ' Drawn after the fill and text, so the selection outline stays on top.
                    If Me.PVSelected.Contains(myPVText) Then e.Graphics.DrawRectangle(mySelectedPen, myPVBlockRectangle)
                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' In the MouseEnter handler RowIndex 0 is the top header row; IROW subtracts one from this
    ''' value.
    ''' </summary>
    Public Property RowIndex As Short
        Get
            Return myRowIndex
        End Get
        Set(ByVal myValue As Short)
            myRowIndex = myValue
        End Set
    End Property
    Private myRowIndex As Short

    Public Property ColumnIndex As Short
        Get
            Return myColumnIndex
        End Get
        Set(ByVal myValue As Short)
            myColumnIndex = myValue
        End Set
    End Property
    Private myColumnIndex As Short

    Public ReadOnly Property IROW() As Short
        Get
            ' Example: RowIndex 1 gives IROW 0, so the first row after the header row maps to
            ' index 0.
            Return CShort(myRowIndex - 1)
        End Get
    End Property

    Public ReadOnly Property ICOL() As Short
        Get
            Return CShort(myColumnIndex - 1)
        End Get
    End Property

#Region " Cell Circle Color "

    Public Property CellCircleColor() As System.Drawing.Color
        Get
            Return Me.myCellCircleColor
        End Get
        Set(ByVal myValue As System.Drawing.Color)
            Me.myCellCircleColor = myValue
        End Set
    End Property
    Private myCellCircleColor As System.Drawing.Color

#End Region

#Region " Cell Diamond Color "

    Public Property CellDiamondColor() As System.Drawing.Color
        Get
            Return Me.myCellDiamondColor
        End Get
        Set(ByVal myValue As System.Drawing.Color)
            Me.myCellDiamondColor = myValue
        End Set
    End Property
    Private myCellDiamondColor As System.Drawing.Color

#End Region

#End Region

#Region " Selected "

    ''' <summary>
    ''' Returning True for every key means arrow, Tab and Enter keys reach this control's key events
    ''' instead of moving focus or being handled by the form.
    ''' </summary>
    Protected Overrides Function IsInputKey(ByVal k As System.Windows.Forms.Keys) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Focuses the control and then marks it selected, which repaints it with the selection border.
    ''' </summary>
    Public Overloads Sub [Select]()
        MyBase.Select()
        Me.Selected = True
    End Sub

    Public Property Selected() As Boolean
        Get
            Return Me.mySelected
        End Get
        Set(ByVal value As Boolean)
            ' Repaints only on a real change, so setting the same value twice does nothing.
            If Me.mySelected <> value Then
                Me.mySelected = value
                Me.Refresh()
            End If
        End Set
    End Property
    Private mySelected As Boolean

#End Region

#Region " PV "

    Public Property PV() As PV
        Get
            Return myPV
        End Get
        Set(ByVal myValue As PV)
            ' Captured before either side changes, so the event carries the previous set.
            Dim myOldPV As PV = Me.PV
            ' The linked cell is written through its SetPVNoRecursion and this control through its
            ' own, not through either PV property.
            If Me.SudokuCell IsNot Nothing Then Me.SudokuCell.SetPVNoRecursion(myValue)
            Me.SetPVNoRecursion(myValue)
            RaiseEvent CellPVChanged(Me, myOldPV, myValue)
        End Set
    End Property
    Private myPV As PV

    ''' <summary>
    ''' Stores the set without touching the linked cell or raising CellPVChanged. It repaints only
    ''' while pencil marks are visible, since only then are candidates drawn.
    ''' </summary>
    Public Sub SetPVNoRecursion(ByVal myValue As PV)
        myPV = myValue
        If Me.PencilMarkVisible Then Refresh()
    End Sub

#End Region

#Region " Cell Header "

    ''' <summary>
    ''' Copied into BackColor only when Type is set to HeaderCell; changing it later doesn't
    ''' recolour an existing header until Type is set again.
    ''' </summary>
    Public Property CellHeaderColor() As System.Drawing.Color
        Get
            Return Me.myCellHeaderColor
        End Get
        Set(ByVal myValue As System.Drawing.Color)
            Me.myCellHeaderColor = myValue
            Me.Refresh()
        End Set
    End Property
    Private myCellHeaderColor As System.Drawing.Color

#End Region

#Region " Color "

#Region " Color Text "

    ''' <summary>
    ''' Alias for ForeColor, which PaintText uses for values that are not starting values.
    ''' </summary>
    Public Property TextColor() As System.Drawing.Color
        Get
            Return MyBase.ForeColor
        End Get
        Set(ByVal myValue As System.Drawing.Color)
            MyBase.ForeColor = myValue
            Me.Refresh()
        End Set
    End Property

#End Region

#Region " Color Cell "

    Public Property CellColor() As System.Drawing.Color
        Get
            Return Me.BackColor
        End Get
        Set(ByVal myValue As System.Drawing.Color)
            ' All nine candidate colours are reset to the new colour first, so any added or
            ' removed highlighting is dropped.
            Me.PVColorSetAll(myValue)
            Me.BackColor = myValue
            Me.Refresh()
        End Set
    End Property

#End Region

#Region " Default Color Cell "

    Public Property StandardCellColor() As System.Drawing.Color
        Get
            Return Me.myStandardCellColor
        End Get
        Set(ByVal myValue As System.Drawing.Color)
            Me.myStandardCellColor = myValue
            Me.Refresh()
        End Set
    End Property
    Private myStandardCellColor As System.Drawing.Color

    ''' <summary>
    ''' Goes through CellColor, so this also clears the candidate highlight colours.
    ''' </summary>
    Public Sub ResetCellColor()
        Me.CellColor = Me.StandardCellColor
    End Sub

#End Region

#Region " Selected Cell Border "

    Public Property SelectedCellBorderThickness() As Short
        Get
            Return Me.mySelectedCellBorderThickness
        End Get
        Set(ByVal myValue As Short)
            Me.mySelectedCellBorderThickness = myValue
            Me.Refresh()
        End Set
    End Property
    Private mySelectedCellBorderThickness As Short

#End Region

#End Region

#Region " New "

#Region " Added PV "

    ''' <summary>
    ''' Only the candidates in the new set are recoloured, and colours set by an earlier set stay
    ''' until reset. While pencil marks are hidden the set is stored without recolouring, and
    ''' showing the marks later doesn't apply it.
    ''' </summary>
    Public Property PVAdded() As PV
        Get
            Return Me.myPVAdded
        End Get
        Set(ByVal myValue As PV)
            Me.myPVAdded = myValue
            If Me.PencilMarkVisible Then
                ' Each integer the set yields is used directly as an index into the nine-entry
                ' colour array, so it has to be 0 to 8.
                For Each myPV As Integer In Me.myPVAdded
                    Me.PVColor(myPV) = ModuleMain.Globals.ColorPVAdded
                Next myPV
                Me.Refresh()
            End If
        End Set
    End Property
    Private myPVAdded As PV

#End Region

#Region " Removed PV "

    ''' <summary>
    ''' Works like PVAdded but with the removed colour; for a candidate in both sets, the colour
    ''' from whichever setter ran last wins.
    ''' </summary>
    Public Property PVRemoved() As PV
        Get
            Return Me.myPVRemoved
        End Get
        Set(ByVal myValue As PV)
            Me.myPVRemoved = myValue
            If Me.PencilMarkVisible Then
                For Each myPV As Integer In Me.myPVRemoved
                    Me.PVColor(myPV) = ModuleMain.Globals.ColorPVRemoved
                Next myPV
                Me.Refresh()
            End If
        End Set
    End Property
    Private myPVRemoved As PV

#End Region

#Region " Filled Cell "

    Public ReadOnly Property isFilled() As Boolean
        Get
            ' Nothing and the empty string both count as not filled; isEmpty below is the exact
            ' opposite.
            If String.IsNullOrEmpty(Me.CellValue) Then
                Return False
            End If
            Return True
        End Get
    End Property

#End Region

#Region " Empty Cell "

    Public ReadOnly Property isEmpty() As Boolean
        Get
            If String.IsNullOrEmpty(Me.CellValue) Then
                Return True
            End If
            Return False
        End Get
    End Property

#End Region


#Region " PV Mode "

    ''' <summary>
    ''' Graphic draws a bordered box for each present candidate; any other value draws its digit.
    ''' </summary>
    Public Property PencilMarkMode() As PencilMarkModeEnum
        Get
            Return Me.myPencilMarkMode
        End Get
        Set(ByVal myValue As PencilMarkModeEnum)
            Me.myPencilMarkMode = myValue
            Me.Refresh()
        End Set
    End Property
    Private myPencilMarkMode As PencilMarkModeEnum

    ''' <summary>
    ''' Off by default, which keeps the constructor's PVAdded and PVRemoved from recolouring and
    ''' hides the candidate grid.
    ''' </summary>
    Public Property PencilMarkVisible() As Boolean
        Get
            Return myPencilMarkVisible
        End Get
        Set(ByVal myValue As Boolean)
            myPencilMarkVisible = myValue
            Me.Refresh()
        End Set
    End Property
    Private myPencilMarkVisible As Boolean

    ''' <summary>
    ''' Three by three blocks. The index formulas use myMiniBlockRows as the row stride, and
    ''' CalcPVBlockSize and RecommendNewSize divide by a fixed 3, so both counts have to stay 3.
    ''' </summary>
    Private myMiniBlockRows As Short = 3
    Private myMiniBlockColumns As Short = 3

#End Region

#Region " Invert PV"
    ''' <summary>
    ''' Uses PV's Not operator and assigns through the PV property, so the linked cell is updated
    ''' and CellPVChanged is raised.
    ''' </summary>
    Public Sub InvertPencilMarks()
        Me.PV = Not Me.PV
        Me.Refresh()
    End Sub

#End Region

#Region " PV Font "

    Private Function PVFont() As Font
        ' A pixel-sized font at block height divided by 1.2, so a 10 px block gives text about 8.3
        ' px high. A new Font is built on each call.
        Return New Font(Me.Font.FontFamily, CSng(Me.PVBlockSize.Height / 1.2), FontStyle.Regular, GraphicsUnit.Pixel)
    End Function

#End Region

#End Region

#Region " Padding "

    ''' <summary>
    ''' Changing it moves every block but doesn't recompute PVBlockSize; that only happens on the
    ''' next Resize.
    ''' </summary>
    Public Property PVPadding() As Padding
        Get
            Return myPVPadding
        End Get
        Set(ByVal myValue As Padding)
            If myPVPadding <> myValue Then Refresh()
            myPVPadding = myValue
            Refresh()
        End Set
    End Property

    Private myPVPadding As Padding

#End Region

#Region " Block Size "

    ''' <summary>
    ''' Set from the cell size on every Resize, which overwrites any value a caller assigned.
    ''' </summary>
    Public Property PVBlockSize() As Size
        Get
            Return myPVBlockSize
        End Get
        Set(ByVal myValue As Size)
            ' Stored before the repaint, so the repaint uses the new size.
            Dim isChanged As Boolean = myPVBlockSize <> myValue
            myPVBlockSize = myValue
            If isChanged Then Refresh()
        End Set
    End Property
    Private myPVBlockSize As Size

#End Region

#Region " Get Block Location "

    ''' <summary>
    ''' iRow and iCol run 0 to 2. With Padding 2, PVPadding 1 and 10 px blocks, column 2 gives X = 2
    ''' + 2 * 12 + 1 = 27, and that block ends at 37.
    ''' </summary>
    Public Function GetPVBlockLocation(ByVal iRow As Short, ByVal iCol As Short) As Point
        Dim myLocation As Point = New Point

        myLocation.X = (MyBase.Padding.Left + iCol * (PVPadding.Left + PVBlockSize.Width + PVPadding.Right)) + PVPadding.Left
        myLocation.Y = (MyBase.Padding.Top + iRow * (PVPadding.Top + PVBlockSize.Height + PVPadding.Bottom)) + PVPadding.Top

        Return myLocation
    End Function

#End Region

#Region " Resize "

    Private Sub SudokuCellControl_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LostFocus
        Me.Refresh()
    End Sub

    Private Sub SudokuCellControl_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseEnter
        ' Header cells load a cursor from resources named relative to this type. SE.Cur is for the
        ' corner at row and column 0, Down.Cur for the other top-row headers, and Right.Cur for
        ' headers in any other row.
        If Me.Type = CellTypeEnum.HeaderCell Then
            If Me.RowIndex = 0 Then
                If Me.ColumnIndex = 0 Then
                    Me.Cursor = New Cursor(Me.GetType(), "SE.Cur")
                Else
                    Me.Cursor = New Cursor(Me.GetType(), "Down.Cur")
                End If
            Else
                Me.Cursor = New Cursor(Me.GetType(), "Right.Cur")
            End If
        Else
            Me.Cursor = Cursors.Default
        End If
    End Sub

    Private Sub SudokuCellControl_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseLeave
        Me.Cursor = Cursors.Default
    End Sub

    Private Sub SudokuCellControl_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' Example: a 40 by 40 cell with Padding 2 and PVPadding 1 gets (40 - 10) / 3 = 10 px
        ' blocks; the PVBlockSize setter repaints only if that size changed.
        Me.PVBlockSize = Me.CalcPVBlockSize(Me.Size)
        Me.Refresh()
    End Sub

#End Region

#Region " RecommendNewSize "

    ''' <summary>
    ''' Rounds the requested size to one that holds whole blocks, so the result can differ from the
    ''' request. A request of 41 gives blocks of CInt(31 / 3) = 10 and returns 40, while 42 gives
    ''' CInt(32 / 3) = 11 and returns 43.
    ''' </summary>
    Public Function RecommendNewSize(ByVal myRecommendedCellSize As Size) As Size

        Dim myNewPVBlockSize As Size = Me.CalcPVBlockSize(myRecommendedCellSize)
        Dim myRecommendedPVAndPVPadding As Size

        ' Example: a 40 px wide cell with Padding 2 and PVPadding 1 gets 10 px blocks, and this
        ' returns 30 + 6 + 4 = 40.
        myRecommendedPVAndPVPadding.Width = (myNewPVBlockSize.Width * 3) _
                                  + ((PVPadding.Left + PVPadding.Right) * 3) _
                                  + MyBase.Padding.Left + MyBase.Padding.Right
        myRecommendedPVAndPVPadding.Height = (myNewPVBlockSize.Height * 3) _
                                  + ((PVPadding.Top + PVPadding.Bottom) * 3) _
                                  + MyBase.Padding.Top + MyBase.Padding.Bottom

        Return myRecommendedPVAndPVPadding

    End Function

#End Region

#Region " Calc Block Size "

    ''' <summary>
    ''' Subtracts three left and three right PVPaddings plus the cell Padding, divides by 3 and
    ''' rounds with CInt; a cell smaller than these paddings gives a negative size.
    ''' </summary>
    Public Function CalcPVBlockSize(ByVal myCellSize As Size) As Size

        Return New Size(CInt((myCellSize.Width - ((PVPadding.Left * 3) _
                                              + (PVPadding.Right * 3) _
                                              + MyBase.Padding.Left _
                                              + MyBase.Padding.Right)) / 3), _
                        CInt((myCellSize.Height - ((PVPadding.Top * 3) _
                                              + (PVPadding.Bottom * 3) _
                                              + MyBase.Padding.Top _
                                              + MyBase.Padding.Bottom)) / 3))

    End Function

#End Region

#Region " PV Selected "

    ''' <summary>
    ''' Candidates in this set get an outline in the global selected-border colour; the setter
    ''' always repaints, even for the same set.
    ''' </summary>
    Public Property PVSelected() As PV
        Get
            Return myPVSelected
        End Get
        Set(ByVal myValue As PV)
            myPVSelected = myValue
            Me.Refresh()
        End Set
    End Property
    Private myPVSelected As PV

#End Region

#Region " SelectedCell Border Color "

    Public Property SelectedCellBorderColor() As System.Drawing.Color
        Get
            Return Me.mySelectedCellBorderColor
        End Get
        Set(ByVal myValue As System.Drawing.Color)
            If Me.mySelectedCellBorderColor <> myValue Then Refresh()
            Me.mySelectedCellBorderColor = myValue
            Me.Refresh()
        End Set
    End Property

    Private mySelectedCellBorderColor As System.Drawing.Color

#End Region

#Region " OnPaint "

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)

        ' Type has only the two values tested here, so exactly one of the two branches runs.
        If Me.Type = CellTypeEnum.HeaderCell Then
            Dim myButtonState As VisualStyles.PushButtonState

            myButtonState = Windows.Forms.VisualStyles.PushButtonState.Normal
            ' Header cells show their Text on a normal push button and never draw candidates.
            ButtonRenderer.DrawButton(e.Graphics, Me.ClientRectangle, Me.Text, Me.Font, False, myButtonState)

            If Me.Focused Then PaintFocusedCell(e)
            If Me.Selected Then PaintSelectedCell(e)
        End If

        If Me.Type = CellTypeEnum.NormalCell Then

            Me.PaintBackground(e)
            If Me.isFilled Then
                ' A starting value's circle takes precedence over a new value's diamond, and each
                ' shape also needs its global highlight switch; the text is drawn afterwards, on
                ' top.
                If Me.isStartingValue And ModuleMain.Globals.HighlightStartingValues Then
                    Me.PaintCircle(e)
                ElseIf Me.isNewValue And ModuleMain.Globals.HighlightNewValues Then
                    Me.PaintDiamond(e)
                End If
                Me.PaintText(e)
            Else
                Me.PaintPossibleValues(e)
            End If

            ' Focus and selection are painted last, so they sit over the value or the candidates.
            If Me.Focused Then PaintFocusedCell(e)
            If Me.Selected Then PaintSelectedCell(e)
        End If

    End Sub

#Region " Paint Background "

    Private Sub PaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim myBrush As SolidBrush
        myBrush = New SolidBrush(Me.BackColor)
        e.Graphics.FillRectangle(myBrush, Me.ClientRectangle)
        myBrush.Dispose()
    End Sub

#End Region

#Region " Paint Circle "

    Private Sub PaintCircle(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim myRectangle As Rectangle = Me.ClientRectangle
        ' The circle covers 70 percent of each side and is centred, so a 40 px cell gets a 28 px
        ' circle starting 6 px in.
        myRectangle.Width = CInt(myRectangle.Width * 0.7)
        myRectangle.Height = CInt(myRectangle.Height * 0.7)
        myRectangle.X = CInt(myRectangle.X + ((Me.Width - myRectangle.Width) / 2))
        myRectangle.Y = CInt(myRectangle.Y + ((Me.Height - myRectangle.Height) / 2))
        Dim myBrush As SolidBrush
        myBrush = New SolidBrush(Me.CellCircleColor)
        Dim myBorder As Pen = New Pen(System.Drawing.SystemColors.ControlText)
        e.Graphics.FillEllipse(myBrush, myRectangle)
        e.Graphics.DrawEllipse(myBorder, myRectangle)
        myBrush.Dispose()
        myBorder.Dispose()
    End Sub
#End Region

#Region " Paint Diamond "

    Private Sub PaintDiamond(ByVal e As System.Windows.Forms.PaintEventArgs)
        ' The corners touch the middle of each side of the cell, 15 percent in from its edges.
        Dim myDX As Integer = CInt(Me.Width * 0.15)
        Dim myDY As Integer = CInt(Me.Height * 0.15)
        ' Example: a 40 by 40 cell gives myDX 6 and corners at (20, 6), (34, 20), (20, 34) and (6,
        ' 20).
        Dim myPoints As Point() = {New Point(Me.Width \ 2, myDY), New Point(Me.Width - myDX, Me.Height \ 2), _
                                   New Point(Me.Width \ 2, Me.Height - myDY), New Point(myDX, Me.Height \ 2)}
        e.Graphics.FillPolygon(New SolidBrush(Me.CellDiamondColor), myPoints)
        e.Graphics.DrawPolygon(New Pen(System.Drawing.SystemColors.ControlText), myPoints)
    End Sub
#End Region

#Region " Paint Text "

    Private Sub PaintText(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim myBrush As SolidBrush
        ' Starting values use the global starting-value colour; all other values use ForeColor,
        ' which TextColor sets.
        If Me.isStartingValue Then
            myBrush = New SolidBrush(ModuleMain.Globals.ColorTextStartingValue)
        Else
            myBrush = New SolidBrush(Me.ForeColor)
        End If
        e.Graphics.DrawString(Me.CellValue,
                             Me.Font,
                             myBrush,
                             Me.ClientRectangle,
                             myStringFormat)
        myBrush.Dispose()
    End Sub

    Private myStringFormat As StringFormat

#End Region

#Region " Paint Select "

    Private Sub PaintSelectedCell(ByVal e As System.Windows.Forms.PaintEventArgs)

        Dim myBorderwidth As Short
        Dim myBorderPen As Pen

        ' The border is drawn 3 px inside the edge for header cells and 2 px for normal cells,
        ' always with a 2 px ControlDarkDark pen; a 40 px normal cell gets a rectangle from 2 to
        ' 38.
        If Me.Type = CellTypeEnum.HeaderCell Then
            ' Selected
            myBorderPen = New Pen(System.Drawing.SystemColors.ControlDarkDark, 2)
            myBorderPen.DashStyle = System.Drawing.Drawing2D.DashStyle.Solid
            myBorderwidth = 3

        Else
            ' Normal
            myBorderPen = New Pen(System.Drawing.SystemColors.ControlDarkDark, 2)
            myBorderPen.DashStyle = System.Drawing.Drawing2D.DashStyle.Solid
            myBorderwidth = 2

        End If

        Dim myRectangle As Rectangle = MyBase.ClientRectangle
        myRectangle.X = myRectangle.X + myBorderwidth
        myRectangle.Y = myRectangle.Y + myBorderwidth
        myRectangle.Width = myRectangle.Width - 2 * myBorderwidth
        myRectangle.Height = myRectangle.Height - 2 * myBorderwidth

        e.Graphics.DrawRectangle(myBorderPen, myRectangle)
        myBorderPen.Dispose()

    End Sub

#End Region

#Region " Paint Focus "
    Private Sub PaintFocusedCell(ByVal e As System.Windows.Forms.PaintEventArgs)
    End Sub

#End Region

#End Region

#Region " Type "

    Public Enum CellTypeEnum
        HeaderCell = 0
        NormalCell = 1
    End Enum

    Public Property Type() As CellTypeEnum
        Get
            Return Me.myType
        End Get
        Set(ByVal myValue As CellTypeEnum)
            Me.myType = myValue
            ' Switching to HeaderCell takes the header colour and clears the candidates through
            ' the PV property, so the linked cell is cleared too and CellPVChanged is raised.
            If Me.Type = CellTypeEnum.HeaderCell Then
                Me.BackColor = Me.CellHeaderColor
                Me.PV = New PV(PV.NewTypeEnum.None)
            Else
                Me.BackColor = Me.CellColor
            End If
            Me.Refresh()
        End Set
    End Property
    Private myType As CellTypeEnum


    ''' <summary>
    ''' Declared Overloads rather than Overrides, so only calls through a SudokuCellControl
    ''' reference reach it; row 3, column 5 gives R3C5.
    ''' </summary>
    Public Overloads Function ToString() As String
        Return "R" & Me.RowIndex & "C" & Me.ColumnIndex
    End Function

#End Region

#Region " Starting Value "

    Public Property isStartingValue() As Boolean
        Get
            Return Me.myIsStartingValue
        End Get
        Set(ByVal myValue As Boolean)
            ' Mirrors the flag to the linked cell through its no-recursion setter;
            ' SetisStartingValueNoRecursion is the matching entry that changes only this control.
            If Me.SudokuCell IsNot Nothing Then Me.SudokuCell.SetisStartingValueNoRecursion(myValue)
            Me.myIsStartingValue = myValue
            Me.Refresh()
        End Set
    End Property
    Private myIsStartingValue As Boolean

    Public Sub SetisStartingValueNoRecursion(ByVal myValue As Boolean)
        Me.myIsStartingValue = myValue
        Me.Refresh()
    End Sub

#End Region

#Region " New Value "

    Public Property isNewValue() As Boolean
        Get
            Return Me.myIsNewValue
        End Get
        Set(ByVal myValue As Boolean)
            ' Repaints only on a change, and isn't mirrored to the linked cell.
            If Me.myIsNewValue <> myValue Then
                Me.myIsNewValue = myValue
                Me.Refresh()
            End If
        End Set
    End Property
    Private myIsNewValue As Boolean

#End Region

#Region " Clear Cell "

    Public Sub Clear()
        ' Goes through CellValue, so the linked cell is cleared too and CellValueChanged is
        ' raised.
        Me.CellValue = ""
    End Sub
#End Region

#Region " PV Color "

    Public Sub PVColorSetAll(ByVal myColor As System.Drawing.Color)
        ' Refresh runs inside the loop, so one call can request nine repaints; PVColorClearAll
        ' resets to CellColor with a single repaint.
        For iLoop As Integer = 0 To 8
            myPVColor(iLoop) = myColor
            Me.Refresh()
        Next
    End Sub

    ''' <summary>
    ''' iVal is the candidate index 0 to 8; any other value throws IndexOutOfRangeException.
    ''' </summary>
    Public Sub PVColorReset(ByVal iVal As Integer)
        myPVColor(iVal) = Me.CellColor
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Nine entries, indices 0 to 8, since the array bound 8 is the last index; they hold default
    ''' Color values until the constructor sets them.
    ''' </summary>
    Private myPVColor() As System.Drawing.Color = New System.Drawing.Color(8) {}

    ''' <summary>
    ''' Default property, so callers can write cell(i) for candidate index i; every write repaints.
    ''' </summary>
    Default Public Property PVColor(ByVal iVal As Integer) As System.Drawing.Color
        Get
            Return Me.myPVColor(iVal)
        End Get
        Set(ByVal myValue As System.Drawing.Color)
            myPVColor(iVal) = myValue
            Me.Refresh()
        End Set
    End Property

    Public Sub PVColorClearAll()
        For iLoop As Integer = 0 To 8
            myPVColor(iLoop) = Me.CellColor
        Next
        Me.Refresh()
    End Sub

#End Region

#Region " CellValue "

    Public Property CellValue() As String
        Get
            Return Me.myCellValue
        End Get
        Set(ByVal myValue As String)
            ' The linked cell gets the value through its SetCellValueNoRecursion, and this control
            ' then stores it through its own.
            If Me.SudokuCell IsNot Nothing Then Me.SudokuCell.SetCellValueNoRecursion(myValue)
            Me.SetCellValueNoRecursion(myValue)
        End Set
    End Property

    Public Sub SetCellValueNoRecursion(ByVal myValue As String)
        ' Raised before the field changes, so handlers reading CellValue still see the old text;
        ' it fires even when the value is unchanged.
        RaiseEvent CellValueChanged(Me, CChar(Me.CellValue), CChar(myValue))
        Me.myCellValue = myValue
        Me.Refresh()
    End Sub

    Private myCellValue As String


#End Region

#End Region

End Class
