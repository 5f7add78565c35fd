''' <summary>
''' Builds a sparse exact-cover matrix of circular doubly linked nodes and searches it in the
''' dancing-links style. Callers build it by calling AddColumn for each column, then for each row
''' AddRow followed by AddRight calls; each node joins the bottom of its column and the row ring
''' opened by the last node added. Solve runs the recursive Search, which picks the column with
''' fewest nodes, covers it, tries each of its rows and relinks everything on the way back. Search
''' stops trying rows once two solutions are counted, and when a board was given each solution's
''' rows are written to it as solved cell values. DL_Row decodes a row index into grid row, column,
''' value and block on a 9x9 grid.
''' </summary>
Public Class DL_Dancer

    ''' <summary>
    ''' Root header whose Left/Right ring holds the uncovered columns; h.Right Is h means every
    ''' column is covered.
    ''' </summary>
    Friend h As DL_Column
    ''' <summary>
    ''' Entry k is the row node chosen at search depth k, so entries 0 to k-1 form the current
    ''' partial solution.
    ''' </summary>
    Private mySolution() As DL_Node

    Private myNumRows As Integer
    Private myNumCols As Integer
    ''' <summary>
    ''' AddRight links its new node to the right of this one, so AddRight is only meaningful after
    ''' AddRow or another AddRight for the same row.
    ''' </summary>
    Private myLastNodeAdded As DL_Node
    Private RowData() As String
    Private isRandom As Boolean
    Private mySudokuBoard As SudokuBoard
    Friend Const SUDOKU_SIZE As Integer = 9

    Sub New(ByVal argNumRows As Integer, ByVal argNumCols As Integer, Optional argSudokuBoard As SudokuBoard = Nothing)
        Init(argNumRows, argNumCols)
        mySudokuBoard = argSudokuBoard
    End Sub

    ''' <summary>
    ''' The header is its own neighbour and column, so the column ring starts empty; its DL_Row
    ''' index 0 skips the grid decoding.
    ''' </summary>
    Private Sub Init(ByVal argNumRows As Integer, ByVal argNumCols As Integer)
        NumRows = argNumRows
        NumCols = argNumCols
        Dim R As New DL_Row(0)
        h = New DL_Column(0, R)
        h.Left = h
        h.Right = h
        h.Column = h
        h.i = 0
    End Sub

    ''' <summary>
    ''' Moving columns around changes the order SetColumntoSmallestColumn scans them in, so ties
    ''' between equal sizes break differently.
    ''' </summary>
    Sub ShuffleColumns()

        Dim iSwap As Integer

        For iSwap = 1 To 2000
            Dim C1 As DL_Column = GetRandomColumn()
            Dim C2 As DL_Column = GetRandomColumn()
            If C1 Is C2 Then Continue For
            ' C1 is taken out of the header list and put back to the right of C2, and its old and
            ' new neighbours are linked to match.
            Dim OldLeft As DL_Column = C1.Left
            Dim OldRight As DL_Column = C1.Right
            OldLeft.Right = OldRight
            OldRight.Left = OldLeft
            C1.Left = C2
            C1.Right = C2.Right
            C2.Right.Left = C1
            C2.Right = C1
        Next
    End Sub

    Sub PrintMatrix()
        Dim ThisRow As DL_Node
        Dim N As DL_Node
        Dim i As Integer
        Dim j As Integer
        Dim Val(myNumRows, myNumCols) As String
        Dim val1 As String
        Dim Line As String
        Dim ColumnInUse(myNumCols) As Boolean
        Dim RowInUse(myNumRows) As Boolean

        ' With no columns left there is nothing to draw.
        If h.Right Is h Then Exit Sub
        For i = 1 To myNumRows
            For j = 1 To myNumCols
                Val(i, j) = "."
            Next j
        Next i

        ThisRow = h.Right

        Do
            N = ThisRow
            Do
                val1 = Val(N.i, N.j)
                If N Is ThisRow Then
                    val1 = "-"
                Else
                    val1 = "1"
                End If
                Val(N.i, N.j) = val1
                ColumnInUse(N.j) = True
                RowInUse(N.i) = True
                N = N.Down
            Loop Until N Is ThisRow
            ThisRow = ThisRow.Right
        Loop Until ThisRow Is h

        Dim Msg As String = "=====Matrix=====" & vbCrLf
        ' Each column's Name gets a trailing "-" and is cut to its last 5 characters, one
        ' character per header line; e.g. "0,12" becomes "0,12-", printed as 0 / , / 1 / 2 / -.
        For i = 0 To 4
            Line = Left("          ", 8)
            N = h.Right
            Do
                Dim t2 As String
                t2 = "      " & N.Name & "-"
                t2 = Right(t2, 5)
                Line &= t2.Chars(i)
                N = N.Right
            Loop Until N Is h
            Msg &= Line & vbCrLf
        Next

        For i = 1 To myNumRows
            Line = Right("        " & i & ")", 8)
            For j = 1 To myNumCols
                If ColumnInUse(j) Then
                    Line &= Val(i, j)
                End If
            Next j
            If RowInUse(i) Then Msg &= Line & vbCrLf
        Next i
        Msg &= "===== End  =====" & vbCrLf
    End Sub

    ''' <summary>
    ''' Once two solutions are counted, no further rows are tried at any depth, so Solve returns 0,
    ''' 1 or 2.
    ''' </summary>
    Const yesBreakSecond As Boolean = True
    ''' <summary>
    ''' Search restores every link it removes, so the matrix is unchanged after Solve returns,
    ''' including after the early stop.
    ''' </summary>
    Public Function Solve(Optional CopySolutionToBoard As Boolean = True) As Integer
        Me.CopySolutionToBoard = CopySolutionToBoard
        nSolution = 0
        ReDim mySolution(0 To NumRows)
        Search(0)
        Return nSolution
    End Function
    ''' <summary>
    ''' These are instance fields shared by every level of Search rather than locals, so a deeper
    ''' call overwrites them and each level must reload them after recursing.
    ''' </summary>
    Private Column As DL_Column
    Private Row As DL_Node
    Private RightNode As DL_Node
    Private LeftNode As DL_Node
    Private TempColumn As DL_Column
    Private nSolution As Integer
    Private CopySolutionToBoard As Boolean
    Private Sub Search(ByVal k As Integer)

        ' k rows have been chosen and together they cover every column exactly once.
        If h.Right Is h Then 'All items are covered
            nSolution = nSolution + 1
            If CopySolutionToBoard Then
                GetSolution(mySolution, k, nSolution)
            End If
        Else
            ' A chosen column of size 0 has no rows, so the loop below never runs and this branch
            ' is abandoned at once.
            SetColumntoSmallestColumn()
            Cover(Column)

            Row = Column.Down
            Do Until Row Is Column
                If (yesBreakSecond AndAlso nSolution >= 2) Then Exit Do

                mySolution(k) = Row 'Include r into part. solution.

                RightNode = Row.Right
                Do Until RightNode Is Row
                    Cover(RightNode.Column)
                    RightNode = RightNode.Right  'j = j + 1
                Loop

                Search(k + 1) 'reCurse

                ' The recursive call overwrote the shared Row and Column fields, so both are
                ' reloaded from this depth's entry before undoing.
                Row = mySolution(k) 'r <- S[k]
                Column = Row.Column     'c <- column[r]

                ' Columns are uncovered right to left, the reverse of the covering order, so each
                ' Uncover sees links exactly as its Cover left them.
                LeftNode = Row.Left    'j <- left[r]
                Do Until LeftNode Is Row
                    Uncover(LeftNode.Column)
                    LeftNode = LeftNode.Left   'j = left(j)
                Loop

                Row = Row.Down  'r <- down[r]
            Loop

            Uncover(Column)
        End If

    End Sub

    ''' <summary>
    ''' The strict "&lt;" keeps the leftmost of equal sizes; with sizes 3, 2, 2 the second column is
    ''' picked.
    ''' </summary>
    Private Sub SetColumntoSmallestColumn()
        Column = h.Right
        TempColumn = h.Right
        Do Until TempColumn Is h
            If TempColumn.Size < Column.Size Then Column = TempColumn
            TempColumn = TempColumn.Right
         Loop
    End Sub

    ''' <summary>
    ''' Counts the columns still in the header ring, so covered columns are not included.
    ''' </summary>
    Private Function ColumnCount() As Integer
        Dim nCol As Integer
        Dim c As DL_Column = h.Right
        Do Until c Is h
            nCol += 1
            c = c.Right
        Loop
        ColumnCount = nCol
    End Function

    Private Function GetRandomColumn() As DL_Column
        ' Int(Rnd(1) * NumCols) gives 0 to NumCols-1, so i runs 1 to NumCols steps from h.Right.
        Dim i As Integer = 1 + Int(Rnd(1) * NumCols)
        GetRandomColumn = h.Right
        Do While i > 0
            i -= 1
            GetRandomColumn = GetRandomColumn.Right
        Loop
        ' Landing on the header wraps to the first column; with three columns, i = 1 gives the
        ' second, i = 2 the third and i = 3 the first.
        If GetRandomColumn Is h Then GetRandomColumn = h.Right
    End Function

    Sub PrintSolution(ByVal k As Integer)

        Dim m As String = ""
        For i As Integer = 0 To k - 1
            Dim RowNode As DL_Node = mySolution(i)
            m &= "Row " & RowNode.i & "="
            If Not RowNode Is Nothing Then
                Dim N As DL_Node = RowNode
                Do
                    m &= N.Column.Name & " "
                    N = N.Right
                Loop Until N Is RowNode
            Else
                m &= "Nothing "
            End If
            m &= "," & vbTab
        Next
        ' Cancel stops in the debugger; OK just continues.
        If MsgBoxResult.Cancel = MsgBox(m, MsgBoxStyle.OkCancel) Then
            Debugger.Break()
        End If

    End Sub


    ''' <summary>
    ''' Only the other nodes of each row are unlinked; the column's own nodes keep their Up/Down
    ''' links, which is what lets Uncover walk them back.
    ''' </summary>
    Private Sub Cover(ByVal ColumnToCover As DL_Column)
        '        c.R.L <- c.L
        '        c.L .R <- c.R
        ColumnToCover.Right.Left = ColumnToCover.Left
        ColumnToCover.Left.Right = ColumnToCover.Right

        Dim RowNode As DL_Node = ColumnToCover.Down
        Do Until RowNode Is ColumnToCover
            Dim N As DL_Node = RowNode.Right
            Do Until N Is RowNode
                N.Up.Down = N.Down
                N.Down.Up = N.Up

                N.Column.Size -= 1
                N = N.Right
            Loop
            RowNode = RowNode.Down
        Loop

    End Sub

    ''' <summary>
    ''' Rows are walked bottom up and nodes right to left, the exact reverse of Cover, so every
    ''' node's Up and Down still point at the neighbours it had when it was removed.
    ''' </summary>
    Private Sub Uncover(ByVal ColumnToUncover As DL_Column)
        Dim RowNode As DL_Node = ColumnToUncover.Up
        Do Until RowNode Is ColumnToUncover
            Dim N As DL_Node = RowNode.Left
            Do Until N Is RowNode
                N.Up.Down = N
                N.Down.Up = N

                N.Column.Size += 1
                N = N.Left
            Loop
            RowNode = RowNode.Up
        Loop
        ColumnToUncover.Right.Left = ColumnToUncover
        ColumnToUncover.Left.Right = ColumnToUncover
    End Sub

    ''' <summary>
    ''' The new node forms a one-node row ring and is inserted just above the header of column j,
    ''' i.e. at the bottom of that column.
    ''' </summary>
    Public Function AddRow(ByVal i As Integer, ByVal j As Integer) As DL_Row
        Dim c1 As DL_Column = FindColumn(j)

        Dim r As New DL_Row(i)
        Dim n As New DL_Node(r)
        r.FirstNode = n
        n.Left = n
        n.Right = n
        n.Up = c1.Up
        n.Down = c1
        n.Column = c1
        c1.Up.Down = n
        c1.Up = n
        c1.Size += 1
        myLastNodeAdded = n
        Return r

    End Function

    ''' <summary>
    ''' If no column has index j, the walk ends back at h and h is returned.
    ''' </summary>
    Private Function FindColumn(ByVal j As Integer) As DL_Column
        Dim c As DL_Column = h.Right
        Do
            If c.j = j Then Exit Do
            c = c.Right
        Loop Until c Is h
        Return c
    End Function

    ''' <summary>
    ''' The new column's index is one more than the index of the column currently last in the ring,
    ''' and it is inserted just before h.
    ''' </summary>
    Public Function AddColumn() As DL_Column
        Dim cNew As New DL_Column(h.Left.j + 1, h.Row)
        cNew.Left = h.Left
        cNew.Right = h
        cNew.Up = cNew
        cNew.Down = cNew
        cNew.Column = cNew
        cNew.Size = 0
        h.Left.Right = cNew
        h.Left = cNew
        myLastNodeAdded = cNew
        Return cNew
    End Function

    Public Sub AddRight(ByVal j As Integer)
        Dim c As DL_Column = FindColumn(j)
        Dim n As New DL_Node(myLastNodeAdded.Row)       'Added functionality: adds new node to Row data structure.
        n.Row = myLastNodeAdded.Row
        n.Left = myLastNodeAdded
        ' Taking the old right neighbour keeps the row ring circular, because the new node is
        ' always placed right after the last node added.
        n.Right = myLastNodeAdded.Right
        n.Up = c.Up
        n.Down = c
        n.Column = c
        c.Up.Down = n
        c.Up = n
        c.Size += 1
        myLastNodeAdded.Right.Left = n
        myLastNodeAdded.Right = n
        myLastNodeAdded = n
    End Sub

    Property NumRows() As Integer
        Set(ByVal Value As Integer)
            myNumRows = Value
        End Set
        Get
            Return myNumRows
        End Get
    End Property

    Property NumCols() As Integer
        Set(ByVal Value As Integer)
            myNumCols = Value
        End Set
        Get
            Return myNumCols
        End Get
    End Property

    ''' <summary>
    ''' Writes iVal + 1 as the 1-based digit into cell (iRow, iCol) for each chosen row; each later
    ''' solution writes over the cells the earlier one wrote.
    ''' </summary>
    Private Sub GetSolution(mySolution() As DL_Node, ByVal k As Integer, ByVal nSolution As Integer)
        If mySudokuBoard Is Nothing Then Exit Sub
        For i As Integer = 0 To k - 1
            Dim N As DL_Node = mySolution(i)
            mySudokuBoard.Cell(N.iRow, N.iCol).CellValueSolved = N.iVal + 1
        Next
    End Sub

End Class

Public Class DL_FreeList
    Public Node As DL_Node
    Private FreeList As DL_FreeList

End Class

''' <summary>
''' Each node sits in a vertical column ring and a horizontal row ring; j comes from its column,
''' while i and the grid numbers come from its shared DL_Row.
''' </summary>
Public Class DL_Node
    Public Right, Left, Up, Down As DL_Node
    Public Column As DL_Column
    Public Row As DL_Row
    Public Overridable ReadOnly Property j() As Integer
        Get
            Return Column.j
        End Get
    End Property
    Public Overridable ReadOnly Property iRow() As Integer
        Get
            Return Row.iRow
        End Get
    End Property

    Public Overridable ReadOnly Property iCol() As Integer
        Get
            Return Row.iCol
        End Get
    End Property
    Public Overridable ReadOnly Property iVal() As Integer
        Get
            Return Row.iVal
        End Get
    End Property

    Public Overridable ReadOnly Property iBlock() As Integer
        Get
            Return Row.iBlock
        End Get
    End Property

    ''' <summary>
    ''' Row index then column index, e.g. "5,12".
    ''' </summary>
    Public Overridable ReadOnly Property Name() As String
        Get
            Return CStr(Me.i) & "," & CStr(j)
        End Get
    End Property

    Public Property i() As Integer
        Set(ByVal Value As Integer)
            Row.i = Value
        End Set
        Get
            Return Row.i
        End Get
    End Property

    Public Sub New(ByVal myRow As DL_Row)
        MyBase.New()
        Row = myRow
    End Sub
    Public Overrides Function ToString() As String
        Return CStr(i) & "," & CStr(j)
    End Function

End Class
Public Class DL_Row
    Public iCol, iRow, iVal, iBlock As Integer
    Public isFree, isStartingValue As Boolean
    Public i As Integer
    Public FirstNode As DL_Node
    Public Sub New(ByVal argI As Integer)
        i = argI

        ' Index 0, used by the header, leaves all grid fields at 0.
        If argI > 0 Then
            Const myNumColumns As Integer = 9 ^ 2
            Const myNumRows As Integer = 9
            Const myNumvalues As Integer = 9
            ' With r = argI - 1: iRow = r \ 81, iCol = (r mod 81) \ 9, iVal = r mod 9. For argI =
            ' 100, r = 99 gives row 1, column 2, value 0 and block 0. For argI = 729 it gives 8,
            ' 8, 8 and block 8.
            iRow = Int((argI - 1) / myNumColumns)
            iCol = Int(((argI - 1) Mod myNumColumns) / myNumRows)
            iVal = (argI - 1) Mod myNumvalues
            iBlock = Int(iRow / 3) * 3 + Int(iCol / 3)
        End If
    End Sub
    Function ToString() As String
        ' Fields are stored 0-based and shown 1-based here.
        Return "DL_Row(" & CStr(iRow + 1) & "," & CStr(iCol + 1) & "," & CStr(iVal + 1) & ")"
    End Function
End Class
