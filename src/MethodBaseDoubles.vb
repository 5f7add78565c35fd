''' <summary>
''' Base for solution methods that work on cells with exactly two candidates. Each instance keeps
''' its own board and name. The executed flag and the list of two-candidate cells are Shared, so
''' every instance of every subclass reads and writes the same copies. InitDoublePVCells replaces
''' that shared list by scanning the current board, and subclasses supply Active, Difficulty and
''' EliminateNext.
''' </summary>
Public MustInherit Class MethodBaseDoubles
    Inherits Object
    Implements ISudokuSolutionMethod

    Public MustOverride Property Active As Boolean Implements sudoku.ISudokuSolutionMethod.Active
    Public MustOverride Property Difficulty As Integer Implements sudoku.ISudokuSolutionMethod.Difficulty
    Public MustOverride Function EliminateNext() As sudoku.SudokuStep Implements sudoku.ISudokuSolutionMethod.EliminateNext

    Public Sub New(ByVal myBoard As sudoku.SudokuBoard)
        mySudokuBoard = myBoard
    End Sub


#Region " Input Variables "

    Public Property SudokuBoard() As sudoku.SudokuBoard Implements sudoku.ISudokuSolutionMethod.SudokuBoard
        Get
            Return mySudokuBoard
        End Get
        Set(ByVal value As sudoku.SudokuBoard)
            mySudokuBoard = value
        End Set
    End Property
    Private mySudokuBoard As SudokuBoard

    Private myActive As Boolean

    Public Overridable Property Name() As String Implements sudoku.ISudokuSolutionMethod.Name
        Get
            Return myName
        End Get
        Set(ByVal value As String)
            myName = value
        End Set
    End Property
    Private myName As String

#End Region

#Region " Intermediate Variables "


#Region " DoublePVCellList "



    Friend Property hasBeenExecuted() As Boolean Implements ISudokuSolutionMethod.hasBeenExecuted
        Get
            Return MethodBaseDoubles.myHasBeenExecuted
        End Get
        Set(ByVal value As Boolean)
            MethodBaseDoubles.myHasBeenExecuted = value
        End Set
    End Property
    ''' <summary>
    ''' Shared, so the hasBeenExecuted property of any instance reads and sets this one flag;
    ''' InitDoublePVCells doesn't touch it.
    ''' </summary>
    Private Shared myHasBeenExecuted As Boolean


#End Region


    Friend Shared myDoublePVCells As SudokuCellList

    Friend Sub InitDoublePVCells()
        Dim myCellsEnumerator As List(Of SudokuCell).Enumerator

        myCellsEnumerator = Me.SudokuBoard.Cells.GetEnumerator

        ' A new list is made on each call, so cells from an earlier board or scan never remain in
        ' it.
        MethodBaseDoubles.myDoublePVCells = New SudokuCellList

        Do While myCellsEnumerator.MoveNext
            ' Only unfilled cells with exactly two candidates count: an empty cell with candidates
            ' {4,7} is added, while one with {4} or {4,7,9} is not.
            If myCellsEnumerator.Current.PossibleValues.Count = 2 AndAlso myCellsEnumerator.Current.isEmpty Then
                MethodBaseDoubles.myDoublePVCells.Add(myCellsEnumerator.Current)
            End If
        Loop

    End Sub


#End Region

End Class
