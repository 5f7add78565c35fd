' Models a 9x9 Sudoku board as 81 SudokuCell objects. Each cell is also referenced from one row
' list, one column list and one 3x3 block list, all built together in the constructor. Callers
' reach cells by (row, column), through the row, column and block lists, or through the flat Cells
' list, which the bulk operations walk. The board saves and loads itself as XML with one Cell
' element per cell, and loading also decides whether the game opens in edit or play mode. Text
' dumps of values, solved values and possible values support testing, and GetCopy builds a new
' board whose cells carry the same state.
Imports System.Xml

Public Class SudokuBoard
    Private Shared COLUMN_COUNT As Integer = 9
    Private Shared ROW_COUNT As Integer = 9
    ''' <summary>
    ''' Block width and height in cells. With 9 rows and 9 columns this gives 3 x 3 = 9 blocks, and
    ''' CreateCells uses these values to map each cell to its block.
    ''' </summary>
    Private Shared BLOCKS_ACROSS As Integer = 3
    Private Shared BLOCKS_DOWN As Integer = 3
    Private Shared MAXIMUM_GENERATIONS As Integer = 81
    Private Shared BOARD_BORDER_THICKNESS As Integer = 1
    Private Shared BLOCK_BORDER_THICKNESS As Integer = 0
    Private Shared TINY_GAP As Integer = 1


    ' these only used to draw sudokuBoard
    Private myRows As List(Of SudokuCellList)
    Private myColumns As List(Of SudokuCellList)
    Private myBlocks As List(Of SudokuCellList)

    ''' <summary>
    ''' Flat list of every cell. CreateCells fills it row by row, so cell (r, c) sits at index r * 9
    ''' + c.
    ''' </summary>
    Private myCells As New SudokuCellList

    Private myMode As SudokuEditModeEnum
    Private myPencilMarkMode As PencilMarkModeEnum

    Sub New()
        CreateCells()
    End Sub

    Private Sub CreateCells()

        ' initialize myBoard with an empty list of lists, set the indexes
        Randomize()
        ' All row, column and block lists must exist before any cell is made, because each new
        ' cell takes references to them through Rows, Columns and Blocks.
        myRows = New List(Of SudokuCellList)
        myColumns = New List(Of SudokuCellList)
        myBlocks = New List(Of SudokuCellList)

        ' if neccesary this is where i would insert sub sudoku logic, i think it would 
        ' insert extra boxes in this function as paralell structures to Blocks (Like jigsaw)
        ' i'm not going to write that though
        Dim rbIndex As Integer
        Dim mySudokuCell As SudokuCell

        For row As Integer = 0 To RowCount - 1
            myRows.Add(New SudokuCellList(row, SudokuCellListType.row))
        Next

        For col As Integer = 0 To ColumnCount - 1
            myColumns.Add(New SudokuCellList(col, SudokuCellListType.Column))
        Next

        For block As Integer = 0 To BlockHeight * BlockWidth - 1
            myBlocks.Add(New SudokuCellList(block, SudokuCellListType.Block))
        Next

        For row As Integer = 0 To RowCount - 1
            For col As Integer = 0 To ColumnCount - 1
                ' The block index is the block row times the blocks per row, plus the block
                ' column; VB's "/" yields a Double and Int floors it. For row 4, column 7:
                ' Int(4/3)=1, 1*3=3, plus Int(7/3)=2, giving block 5.
                rbIndex = Int(row / BlockHeight) * BlockHeight + Int(col / BlockWidth)
                ' add a new cell control to myboard

                mySudokuCell = New SudokuCell
                mySudokuCell.Row = Rows(row)
                mySudokuCell.Column = Columns(col)
                mySudokuCell.Block = Blocks(rbIndex)
                ' Cells are added in row-major order, so each row list receives its cells in
                ' column order. Cell(iRow, iCol) depends on that when it indexes a row list by
                ' column.
                myCells.Add(mySudokuCell)

                ' add ref to this cell to the three lists
                myRows(row).Add(mySudokuCell)
                myColumns(col).Add(mySudokuCell)
                myBlocks(rbIndex).Add(mySudokuCell)

            Next
        Next
    End Sub

    ' this is here for gameboards
    Private mySudokuBoardControl As SudokuBoardControl
    Property SudokuBoardControl() As SudokuBoardControl
        Get
            Return mySudokuBoardControl
        End Get
        Set(ByVal value As SudokuBoardControl)
            mySudokuBoardControl = value
        End Set
    End Property

    ReadOnly Property Cells() As List(Of SudokuCell)
        Get
            Return myCells
        End Get
    End Property

    ' used to quickly give access to the rows, columns, or blocks
    ReadOnly Property Rows() As List(Of SudokuCellList)
        Get
            Return myRows
        End Get
    End Property
    ReadOnly Property Columns() As List(Of SudokuCellList)
        Get
            Return myColumns
        End Get
    End Property
    ReadOnly Property Blocks() As List(Of SudokuCellList)
        Get
            Return myBlocks
        End Get
    End Property
    ''' <summary>
    ''' This is the default property, so board(SudokuCellListType.Column) returns the column lists
    ''' and callers can loop over all three kinds of unit with one code path. Any other enum value
    ''' returns Nothing.
    ''' </summary>
    Default ReadOnly Property RCBs(ByVal mySudokuCellListType As SudokuCellListType) As List(Of SudokuCellList)
        Get
            If mySudokuCellListType = SudokuCellListType.Row Then
                Return Rows
            ElseIf mySudokuCellListType = SudokuCellListType.Column Then
                Return Columns
            ElseIf mySudokuCellListType = SudokuCellListType.Block Then
                Return Blocks
            Else
                Return Nothing
            End If
        End Get
    End Property

    Enum RowOrColumn
        Row
        Column
    End Enum

    ''' <summary>
    ''' Looks the cell up in its row list, which relies on CreateCells having filled each row in
    ''' column order. Indexes outside 0 to 8 throw from List.Item.
    ''' </summary>
    Public Property Cell(ByVal iRow As Integer, _
                         ByVal iCol As Integer) As SudokuCell

        Get
            ' cells are stored in a list of lists.
            ' the first list has the rows, the others have the columns
            Return Me.myRows(iRow).Item(iCol)
        End Get
        Set(ByVal Value As SudokuCell)
            Me.myRows(iRow).Item(iCol) = Value
        End Set
    End Property
    ''' <summary>
    ''' Every cell gets a fresh all-values PV, discarding any narrowing done during solving. Entered
    ''' values and starting flags stay as they are.
    ''' </summary>
    Sub ResetPossibleValues()
        For Each Me_Cell As SudokuCell In myCells
            Me_Cell.PossibleValues = New PV(PV.NewTypeEnum.All)
        Next
    End Sub

    ''' <summary>
    ''' Keeps the given puzzle by emptying only non-starting cells. SudokuCell.Clear sets CellValue
    ''' to an empty string, which rescans the game-rule PVs of the cell's row, column and block.
    ''' </summary>
    Sub Clear()
        ' clear all cells that were not starting values
        For Each Me_Cell As SudokuCell In myCells
            If Not Me_Cell.isStartingValue Then
                Me_Cell.PossibleValues = New PV(PV.NewTypeEnum.None)
                Me_Cell.Clear()
            End If
        Next

    End Sub
    ''' <summary>
    ''' Unlike Clear, this empties starting cells too. SudokuCell drops the starting flag whenever
    ''' its value becomes empty, so none of the puzzle remains.
    ''' </summary>
    Sub ClearAll()
        ' clear all cells
        For Each Me_Cell As SudokuCell In myCells
            Me_Cell.PossibleValues = New PV(PV.NewTypeEnum.None)
            Me_Cell.Clear()
        Next

    End Sub

    ReadOnly Property RowCount() As Integer
        Get
            Return ROW_COUNT
        End Get
    End Property
    ReadOnly Property ColumnCount() As Integer
        Get
            Return COLUMN_COUNT
        End Get
    End Property

    ReadOnly Property BlockHeight() As Integer
        Get
            Return BLOCKS_DOWN
        End Get
    End Property
    ReadOnly Property BlockWidth() As Integer
        Get
            Return BLOCKS_ACROSS
        End Get
    End Property

    ReadOnly Property LegalCharacters() As String
        Get
            Return PV.LegalCharacters
        End Get
    End Property
    ''' <summary>
    ''' Applies each Cell element's attributes to the cell at its IROW/ICOL; cells with no element
    ''' in the file keep their current state. Returns PlayMode once any cell is read as a starting
    ''' value, otherwise EditMode, so a file with givens opens ready to play.
    ''' </summary>
    Function ReadFile(ByVal strFileName As String) As SudokuEditModeEnum
        On Error GoTo ErrorHandler
        Dim iRow As Integer
        Dim iCol As Integer
        Dim isStartingValue As Boolean
        ReadFile = SudokuEditModeEnum.EditMode
        Dim myReader As XmlTextReader = New XmlTextReader(strFileName)
        ' Stops the reader from resolving external resources while it parses the document and its
        ' DOCTYPE.
        myReader.XmlResolver = Nothing

        Do While (myReader.Read())

            Select Case myReader.NodeType
                Case XmlNodeType.Element

                    If myReader.Name.Equals("Cell") AndAlso myReader.HasAttributes Then
                        Dim sIrow As String = ""
                        Dim sIcol As String = ""
                        Dim sIsStartingValue As String = ""
                        Dim sValue As String = ""
                        Dim sPossibleValues As String = ""
                        While myReader.MoveToNextAttribute()
                            Select Case myReader.Name
                                Case "IROW"
                                    sIrow = myReader.Value
                                Case "ICOL"
                                    sIcol = myReader.Value
                                Case "Value"
                                    sValue = myReader.Value
                                Case "StartingValue"
                                    sIsStartingValue = myReader.Value
                                Case "PossibleValues"
                                    sPossibleValues = myReader.Value
                            End Select

                        End While
                        ' These implicit String-to-Integer and String-to-Boolean conversions throw
                        ' when an attribute is missing (it stays an empty string) or malformed.
                        ' The throw jumps to ErrorHandler.
                        iRow = sIrow
                        iCol = sIcol
                        isStartingValue = sIsStartingValue
                        If isStartingValue Then
                            ReadFile = SudokuEditModeEnum.PlayMode
                        End If
                        ' The value is set before the flag because SudokuCell clears the starting
                        ' flag when its value becomes empty. Assigning isStartingValue last keeps
                        ' the flag read from the file.
                        Cell(iRow, iCol).CellValue = sValue
                        Cell(iRow, iCol).PossibleValues = New PV(sPossibleValues)
                        Cell(iRow, iCol).isStartingValue = isStartingValue

                    End If

            End Select
        Loop
        myReader.Close()

        Exit Function

' Any runtime error in the read loop lands here. The user is told which XML line failed, the
' reader is closed, and the function returns the mode set so far; cells read before the error stay
' changed.
ErrorHandler:

        MsgBox("The open file has illegal format on line " & myReader.LineNumber)
        myReader.Close()
        Exit Function

    End Function

    ''' <summary>
    ''' Writes one Row element per board row, each holding nine Cell elements with the attributes
    ''' ReadFile looks for; ReadFile skips the Row wrappers. A Nothing file name returns without
    ''' writing.
    ''' </summary>
    Sub WriteFile(ByVal strFileName As String)
        ' Create new XmlTextWriter on fileName without specific encoding
        If strFileName Is Nothing Then
            Exit Sub
        End If
        ' Passing Nothing as the encoding makes XmlTextWriter write UTF-8 and omit the encoding
        ' declaration.
        Dim writer As New XmlTextWriter(strFileName, Nothing)
        Dim mySudokuCell As SudokuCell
        Dim iRow As Integer
        Dim iCol As Integer

        'open document
        writer.Formatting = Formatting.Indented
        writer.WriteStartDocument(False)
        writer.WriteDocType("Sudoku", Nothing, Nothing, "<!ENTITY h 'Sudoku'>")
        writer.WriteComment("Zenletix Sudoku game file")
        writer.WriteStartElement("SudokuBoard")
        'write values
        For iRow = 0 To RowCount - 1
            writer.WriteStartElement("Row")
            For iCol = 0 To ColumnCount - 1
                mySudokuCell = Cell(iRow, iCol)
                writer.WriteStartElement("Cell")
                writer.WriteAttributeString("IROW", mySudokuCell.IROW)
                writer.WriteAttributeString("ICOL", mySudokuCell.ICOL)
                writer.WriteAttributeString("Value", mySudokuCell.CellValue.ToString)
                writer.WriteAttributeString("StartingValue", mySudokuCell.isStartingValue)
                writer.WriteAttributeString("PossibleValues", mySudokuCell.PossibleValues.ToString)
                writer.WriteEndElement()
            Next
            writer.WriteEndElement()
        Next

        'write the close tag for the root element
        writer.Flush()
        writer.Close()

    End Sub

    ''' <summary>
    ''' Counts the puzzle's givens: cells that are both filled and flagged as starting values.
    ''' </summary>
    Function NumberStartingValues() As Integer
        NumberStartingValues = 0
        For Each mySudokuCell As SudokuCell In myCells
            If (mySudokuCell.isFilled AndAlso mySudokuCell.isStartingValue) Then
                NumberStartingValues += 1
            End If
        Next
    End Function
    Function NumberFilledValues() As Integer
        NumberFilledValues = 0
        For Each mySudokuCell As SudokuCell In myCells
            If mySudokuCell.isFilled Then
                NumberFilledValues += 1
            End If
        Next
    End Function
    ''' <summary>
    ''' Counts cells whose stored solved value passes PV.isLegal, independent of what is currently
    ''' entered in the cell.
    ''' </summary>
    ReadOnly Property NumberSolvedValues() As Integer
        Get
            NumberSolvedValues = 0
            For Each mySudokuCell As SudokuCell In myCells
                If PV.isLegal(mySudokuCell.CellValueSolved) Then
                    NumberSolvedValues += 1
                End If
            Next
        End Get
    End Property
    ''' <summary>
    ''' Produces nine lines of nine characters, one line per row, with 0 for each empty cell.
    ''' </summary>
    Function ToString() As String
        Dim iRow As Single
        Dim iCol As Single
        Dim mySudokuCell As SudokuCell
        ToString = ""
        For iRow = 0 To 8
            For iCol = 0 To 8
                mySudokuCell = Cell(iRow, iCol)
                If mySudokuCell.isFilled Then
                    ToString &= mySudokuCell.CellValue
                Else
                    ToString &= "0"
                End If
            Next
            ToString &= vbCrLf
        Next
    End Function

    ''' <summary>
    ''' Same layout as ToString but built from the solved values; Nothing or an empty string prints
    ''' as 0.
    ''' </summary>
    Function ToStringSolved() As String
        Dim iRow As Single
        Dim iCol As Single
        Dim mySudokuCell As SudokuCell
        ToStringSolved = ""
        For iRow = 0 To 8
            For iCol = 0 To 8
                mySudokuCell = Cell(iRow, iCol)
                If mySudokuCell.CellValueSolved IsNot Nothing AndAlso Not mySudokuCell.CellValueSolved.Equals("") Then
                    ToStringSolved &= mySudokuCell.CellValueSolved
                Else
                    ToStringSolved &= "0"
                End If
            Next
            ToStringSolved &= vbCrLf
        Next
    End Function
    ''' <summary>
    ''' Each cell becomes a fixed 10-character column. Filled cells show a PV built from their value
    ''' and empty cells show their PossibleValues, padded with spaces and cut to 10 characters, so
    ''' longer PV strings are truncated.
    ''' </summary>
    Function ToStringPVs() As String
        Dim iRow As Integer
        Dim iCol As Integer
        Dim mySudokuCell As SudokuCell
        Dim myPV As PV
        Dim mystring As String
        ToStringPVs = ""
        For iRow = 0 To 8
            For iCol = 0 To 8
                mySudokuCell = Cell(iRow, iCol)
                If mySudokuCell.isFilled Then
                    myPV = New PV(mySudokuCell.CellValue)
                Else
                    myPV = mySudokuCell.PossibleValues
                End If
                mystring = myPV.ToString & "          "
                ToStringPVs &= mystring.Substring(0, 10)
            Next
            ToStringPVs &= vbCrLf
        Next
    End Function

    ' used for testing. show a sudokuCell with PVs limited by game rules
    Function ToStringPVsGameRules() As String
        Dim iRow As Integer
        Dim iCol As Integer
        Dim mySudokuCell As SudokuCell
        Dim myPV As PV
        Dim mystring As String
        ToStringPVsGameRules = ""
        For iRow = 0 To 8
            For iCol = 0 To 8
                mySudokuCell = Cell(iRow, iCol)
                If mySudokuCell.isFilled Then
                    myPV = New PV(mySudokuCell.CellValue)
                Else
                    ' Empty cells show the intersection of their row, column and block game-rule
                    ' PVs rather than their own PossibleValues.
                    myPV = mySudokuCell.PossibleValuesGameRules
                End If
                mystring = myPV.ToString & "          "
                ToStringPVsGameRules &= mystring.Substring(0, 10)
            Next
            ToStringPVsGameRules &= vbCrLf
        Next
    End Function
    Public Function GetCopy() As SudokuBoard
        Dim iRow As Integer
        Dim iCol As Integer

        ' The new board builds its own 81 cells and unit lists, so only per-cell state needs
        ' copying. Setting CellValue on the copy also narrows the copy's game-rule PVs.
        GetCopy = New SudokuBoard


        For iRow = 0 To 8
            For iCol = 0 To 8
                GetCopy.Cell(iRow, iCol).CellValue = Cell(iRow, iCol).CellValue
                GetCopy.Cell(iRow, iCol).isStartingValue = Cell(iRow, iCol).isStartingValue
                GetCopy.Cell(iRow, iCol).PossibleValues = Cell(iRow, iCol).PossibleValues
            Next
        Next

        Return GetCopy

    End Function

End Class
