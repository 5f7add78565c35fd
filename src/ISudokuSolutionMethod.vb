Imports Microsoft.VisualBasic
' Interface class for the various solution methods
''' <summary>
''' Contract for one solving technique. Callers set SudokuBoard, then call EliminateNext repeatedly,
''' each call returning one step.
''' </summary>
Public Interface ISudokuSolutionMethod

    ' Called for each iteration, returns the next step found
    Function EliminateNext() As SudokuStep

    ' Initializes the method with a board (value_board or pv_board, whichever appropriate)
    Property SudokuBoard() As SudokuBoard

    ' Get or Set the Difficulty of the method, a (negative) integer
    Property Difficulty() As Integer

    ' Name of the method
    Property Name() As String

    ' Specifies if this method is active in the solution (if it will be called)
    Property Active() As Boolean

    ' Cleared by the solver before each search, so the method initializes again on its next call
    Property hasBeenExecuted() As Boolean

End Interface
