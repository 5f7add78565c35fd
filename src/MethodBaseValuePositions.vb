' Provides the common base for solution methods that reason about where each value can still go
' within a row, column or block. It keeps the board and the name, and leaves Active, Difficulty
' and EliminateNext to derived classes. InitValuePositions must run before a derived method reads
' ValuePositions. For every row list, then column list, then block list, and for every value index
' in PV.LegalCharacters, it collects into a PV the in-list positions of cells whose PossibleValues
' contain that index, and stores the result in ValuePositions. hasBeenExecuted is backed by a
' Shared field, so all derived instances share one flag.
Partial Public MustInherit Class MethodBaseValuePositions
    Implements ISudokuSolutionMethod

    Private mySudokuBoard As SudokuBoard
    Private myActive As Boolean

    Public Sub New(ByVal myBoard As SudokuBoard)
        mySudokuBoard = myBoard
    End Sub

    Public Overridable Property SudokuBoard() As SudokuBoard Implements ISudokuSolutionMethod.SudokuBoard
        Get
            Return mySudokuBoard
        End Get
        Set(ByVal value As SudokuBoard)
            mySudokuBoard = value
        End Set
    End Property

    Public MustOverride Property Active() As Boolean Implements ISudokuSolutionMethod.Active

    Public MustOverride Property Difficulty() As Integer Implements ISudokuSolutionMethod.Difficulty

    Public Overridable Property Name() As String Implements ISudokuSolutionMethod.Name
        Get
            Return myName
        End Get
        Set(ByVal value As String)
            myName = value
        End Set
    End Property

    Public Overridable Property hasBeenExecuted() As Boolean Implements ISudokuSolutionMethod.hasBeenExecuted
        Get
            Return myHasBeenExecuted
        End Get
        Set(ByVal value As Boolean)
            myHasBeenExecuted = value
        End Set
    End Property
    Private Shared myHasBeenExecuted As Boolean
    Private myName As String

    ''' <summary>
    ''' Reset ValuePositions property of each cell
    ''' </summary>
    Friend Sub InitValuePositions()
        InitValuePositionsRCB(SudokuBoard.Rows)
        InitValuePositionsRCB(SudokuBoard.Columns)
        InitValuePositionsRCB(SudokuBoard.Blocks)
    End Sub

    ''' <summary>
    ''' For each value, the positions (0-8 inside the list) of the cells that still have it as a
    ''' possible value.
    ''' </summary>
    Private Sub InitValuePositionsRCB(ByVal myRCBs As List(Of SudokuCellList))
        For Each myRCB As SudokuCellList In myRCBs
            For iValue As Integer = 0 To PV.LegalCharacters.Length - 1
                Dim myPositions As New PV("")
                For iPosition As Integer = 0 To myRCB.Count - 1
                    If myRCB(iPosition).PossibleValues.Contains(iValue) Then myPositions = myPositions.Add(iPosition)
                Next
                myRCB.ValuePositions(iValue) = myPositions
            Next
        Next
    End Sub

    Public MustOverride Function EliminateNext() As SudokuStep Implements ISudokuSolutionMethod.EliminateNext

End Class
