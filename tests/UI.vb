''' <summary>
''' Shows the windows under test and raises a cell's mouse and key events as Windows Forms does for
''' a real click or key press.
''' </summary>
Module UI
    Private Sub Raise(ByVal myControl As Control, ByVal myName As String, ByVal myArgs As EventArgs)
        GetType(Control).GetMethod(myName, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(myControl, New Object() {myArgs})
    End Sub

    Public Sub Click(ByVal myCell As SudokuCellControl, Optional ByVal myLocation As Point = Nothing, Optional ByVal myButton As MouseButtons = MouseButtons.Left)
        Raise(myCell, "OnMouseDown", New MouseEventArgs(myButton, 1, myLocation.X, myLocation.Y, 0))
    End Sub

    Public Sub Press(ByVal myCell As SudokuCellControl, ByVal myKey As Keys)
        Raise(myCell, "OnKeyDown", New KeyEventArgs(myKey))
    End Sub

    Public Sub Enter(ByVal myCell As SudokuCellControl)
        Raise(myCell, "OnMouseEnter", EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' The point inside pencil mark i (0 to 8) of a cell.
    ''' </summary>
    Public Function MarkLocation(ByVal myCell As SudokuCellControl, ByVal i As Short) As Point
        Return myCell.GetPVBlockLocation(i \ 3, i Mod 3) + New Size(2, 2)
    End Function

    Public Function ShowForm(ByVal myForm As Form) As Form
        myForm.Show()
        Application.DoEvents()
        Return myForm
    End Function

    ''' <summary>
    ''' The self test's puzzle, as a file the window can open.
    ''' </summary>
    Public Function PuzzleFile() As String
        Dim myBoard As New SudokuBoard
        ModuleTest.DL_Test_SetupBoard(myBoard)
        Dim myFile As String = IO.Path.GetTempFileName()
        myBoard.WriteFile(myFile)
        Return myFile
    End Function

    ''' <summary>
    ''' The runner starts in the test assembly's folder; the self test looks for its Test folder
    ''' in the working directory, which the program has as src/.
    ''' </summary>
    Public Sub EnterSourceFolder()
        Dim myFolder As String = IO.Path.GetDirectoryName(New Uri(GetType(UI).Assembly.CodeBase).LocalPath)
        ChDir(IO.Path.GetFullPath(IO.Path.Combine(myFolder, "..", "..", "..", "..", "src")))
    End Sub
End Module
