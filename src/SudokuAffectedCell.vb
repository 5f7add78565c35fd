''' <summary>
''' Records one cell's change in a step: its possible values and its value, before and after, which
''' Tostring joins into one line.
''' </summary>
Public Class SudokuAffectedCell
    Public Cell As SudokuCell
    Public PreviousPV As PV
    Public NewPV As PV
    Public PreviousValue As String = ""
    Public NewValue As String = ""

    Public Overrides Function Tostring() As String
        Dim sToString As String

        sToString = Cell.ToString & ", "
        sToString = sToString & "PV:" & PreviousPV.ToString & "=>" & NewPV.ToString & ", "
        sToString = sToString & "Value:" & PreviousValue.ToString & "=>" & NewValue.ToString & ", "

        Return sToString
    End Function
End Class
