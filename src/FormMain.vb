''' <summary>
''' The main window: one board, its control, a step list and a solver, joined here, with the
''' commands that drive them. The current step's heading, text and hint show beside the board.
''' </summary>
Public Class FormMain

    Private mySudokuBoard As SudokuBoard
    Private mySudokuStepList As SudokuStepList
    Private mySudokuSolver As SudokuSolver
    Private myFileName As String = ""
    Private myDebug As DDebug
    Private myGenerator As SudokuGenerator1

    ''' <summary>
    ''' The window builds its own global settings here, and the sizing, the board, the solver and
    ''' the menu items below all read from them.
    ''' </summary>
    Public Sub New()
        ' WebSnippets reads Globals when it first loads, so it is set before anything else.
        Globals = SudokuGlobals.Get()
        InitializeComponent()

        ' A saved width or height of 0 counts as not saved, so the designer's size is kept unless
        ' both are set.
        If Globals.FormMainWidth <> 0 AndAlso Globals.FormMainHeight <> 0 Then Me.Size = New Size(Globals.FormMainWidth, Globals.FormMainHeight)
        ' A saved position of exactly (0,0) keeps the default start position; otherwise
        ' StartPosition must be Manual, or Windows Forms ignores the Location set here.
        If Globals.FormMainLeft <> 0 OrElse Globals.FormMainTop <> 0 Then
            Me.StartPosition = FormStartPosition.Manual
            Me.Location = New Point(Globals.FormMainLeft, Globals.FormMainTop)
        End If

        myDebug = New DDebug("Debug.txt")
        ' The same board object goes to the control and to the solver, and SetMode hands it to the
        ' solver again.
        mySudokuBoard = New SudokuBoard
        mySudokuStepList = New SudokuStepList
        SudokuBoardControl1.SudokuBoard = mySudokuBoard
        SudokuBoardControl1.PencilMarkVisible = Globals.PencilMarkVisible
        SudokuBoardControl1.PencilMarkMode = Globals.PencilMarkMode
        ' The solver gets the step list created just above, so the list must exist first.
        mySudokuSolver = New SudokuSolver(mySudokuBoard, mySudokuStepList)

        ' One checkable item for each solution method; its Tag holds the method, so
        ' MenuOption_CheckedChanged can switch that method's Active flag without a lookup.
        For Each myMethod As ISudokuSolutionMethod In mySudokuSolver.SolutionMethods
            Dim myItem As New ToolStripMenuItem(myMethod.Name)
            myItem.CheckOnClick = True
            myItem.Checked = myMethod.Active
            myItem.Tag = myMethod
            AddHandler myItem.CheckedChanged, AddressOf MenuOption_CheckedChanged
            MenuOptions.DropDownItems.Add(myItem)
        Next
        ' The Tag holds the level's index, which MenuSkillLevelItem_Click stores in
        ' Globals.SkillLevel and UpdateMenuChecks compares against it.
        For i As Integer = 0 To Globals.SkillLevelText.Length - 1
            Dim myItem As New ToolStripMenuItem(Globals.SkillLevelText(i))
            myItem.Tag = i
            AddHandler myItem.Click, AddressOf MenuSkillLevelItem_Click
            MenuSkillLevel.DropDownItems.Add(myItem)
        Next
        ' Debug level items carry no Tag; their text is the level string itself, which both the
        ' click handler and UpdateMenuChecks use.
        For Each myLevel As String In DDebug.DebugLevelList
            Dim myItem As New ToolStripMenuItem(myLevel)
            AddHandler myItem.Click, AddressOf MenuDebugLevelItem_Click
            MenuDebugLevel.DropDownItems.Add(myItem)
        Next

        ModuleUtil.isLicenseValid()
        ShowLicense()
        ' This runs last because it walks the skill and debug items added above.
        UpdateMenuChecks()
    End Sub

#Region "Display"
    Private Sub ShowLicense()
        ' The title shows the licensee and expiry, or "Unregistered"; MenuRegister_Click calls
        ' this again after a key is entered.
        If Globals.isLicenseValid Then
            Me.Text = Globals.ApplicationName & " - Licensed to " & Globals.Email & " until " & Date2String(Globals.ExpiryDate)
        Else
            Me.Text = Globals.ApplicationName & " - Unregistered"
        End If
    End Sub

    ''' <summary>
    ''' The checks are taken from the control and Globals rather than from the menus' own state, so
    ''' this is called after every change of mode, level or pencil mark setting.
    ''' </summary>
    Private Sub UpdateMenuChecks()
        MenuEdit.Checked = (SudokuBoardControl1.Mode = SudokuEditModeEnum.EditMode)
        MenuPlay.Checked = (SudokuBoardControl1.Mode = SudokuEditModeEnum.PlayMode)
        MenuShowPencilMarks.Checked = SudokuBoardControl1.PencilMarkVisible
        MenuNumeric.Checked = (SudokuBoardControl1.PencilMarkMode = PencilMarkModeEnum.Numeric)
        MenuGraphic.Checked = (SudokuBoardControl1.PencilMarkMode = PencilMarkModeEnum.Graphic)
        For Each myItem As ToolStripMenuItem In MenuSkillLevel.DropDownItems
            ' Tag is an Object holding the index, so this comparison is done by value at run time.
            myItem.Checked = (myItem.Tag = Globals.SkillLevel)
        Next
        For Each myItem As ToolStripMenuItem In MenuDebugLevel.DropDownItems
            myItem.Checked = (myItem.Text = myDebug.LogLevelString)
        Next
    End Sub

    ''' <summary>
    ''' Shows the step on the board and its texts beside it.
    ''' </summary>
    Private Sub ShowStep(ByVal myStep As SudokuStep)
        ' The board is updated before the text, so both show the same step.
        SudokuBoardControl1.DoStep(myStep)
        ShowStepText(myStep)
    End Sub

    Private Sub ShowStepText(ByVal myStep As SudokuStep)
        ' Nothing blanks the text box; SetMode uses this when it starts afresh.
        If myStep Is Nothing Then
            TextBoxStep.Text = ""
        Else
            ' Heading, text and hint are separated by blank lines, but only heading and text are
            ' written to the log at INFO level.
            TextBoxStep.Text = myStep.Heading & vbCrLf & vbCrLf & myStep.Text & vbCrLf & vbCrLf & myStep.Hint
            myDebug.LogMessage(Me, DebugLevel.INFO, myStep.Heading & ": " & myStep.Text)
        End If
    End Sub
#End Region

#Region "File"
    ''' <summary>
    ''' Play mode marks every filled cell as a starting value, Edit mode clears the others; the
    ''' second read puts back the file's own values, starting values and pencil marks.
    ''' </summary>
    Friend Sub OpenPuzzle(ByVal myFile As String)
        SetMode(mySudokuBoard.ReadFile(myFile))
        mySudokuBoard.ReadFile(myFile)
        ' The file name is remembered so that Save writes back to it without asking.
        myFileName = myFile
    End Sub

    Private Sub MenuNew_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuNew.Click
        ' New clears the board, returns to Edit mode and forgets the file name, so the next Save
        ' asks for one.
        mySudokuBoard.ClearAll()
        SetMode(SudokuEditModeEnum.EditMode)
        myFileName = ""
    End Sub

    Private Sub MenuOpen_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuOpen.Click
        OpenFileDialog1.InitialDirectory = Globals.DataFolder
        If OpenFileDialog1.ShowDialog() = DialogResult.OK Then OpenPuzzle(OpenFileDialog1.FileName)
    End Sub

    Private Sub MenuSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuSave.Click
        ' With no file name yet, Save behaves as Save As.
        If myFileName = "" Then
            MenuSaveAs_Click(sender, e)
        Else
            SavePuzzle(myFileName)
        End If
    End Sub

    Private Sub MenuSaveAs_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuSaveAs.Click
        SaveFileDialog1.InitialDirectory = Globals.DataFolder
        If SaveFileDialog1.ShowDialog() = DialogResult.OK Then SavePuzzle(SaveFileDialog1.FileName)
    End Sub

    Friend Sub SavePuzzle(ByVal myFile As String)
        ' The name is stored before writing, so a later Save goes to the same file.
        myFileName = myFile
        mySudokuBoard.WriteFile(myFile)
    End Sub

    Private Function GetBoardPrint() As SudokuBoardPrint
        ' Only the file's name, without its folder, is passed to the print as a title; with no
        ' file there is none.
        If myFileName = "" Then Return New SudokuBoardPrint(SudokuBoardControl1)
        Return New SudokuBoardPrint(SudokuBoardControl1, IO.Path.GetFileName(myFileName))
    End Function

    Private Sub MenuPrint_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuPrint.Click
        Dim myPrint As SudokuBoardPrint = GetBoardPrint()
        ' The page is written first and then printed.
        myPrint.Write()
        myPrint.Print()
    End Sub

    Private Sub MenuPrintPreview_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuPrintPreview.Click
        Dim myPrint As SudokuBoardPrint = GetBoardPrint()
        ' Display is passed as an action, so ShowPage can fall back to opening the written file if
        ' the system's opener fails.
        ShowPage(AddressOf myPrint.Display, myPrint.FileName)
    End Sub

    ''' <summary>
    ''' Writes and opens a page. Mono's shell execute finds xdg-open but does not run it, so where
    ''' the system's opener refuses the page it goes to xdg-open directly.
    ''' </summary>
    Private Sub ShowPage(ByVal myShow As Action, ByVal myFile As String)
        Try
            myShow()
        Catch ex As System.ComponentModel.Win32Exception
            ' Backslashes become the platform's separator, and the path is quoted so a name with
            ' spaces stays one argument.
            Process.Start("xdg-open", """" & myFile.Replace("\", IO.Path.DirectorySeparatorChar) & """")
        End Try
    End Sub

    Private Sub MenuBooklet_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuBooklet.Click
        ' A cancelled box returns an empty string, which IsNumeric rejects; a decimal entry such
        ' as 4.6 passes, and CInt rounds it to 5.
        Dim myNumber As String = InputBox("How many puzzles should the booklet hold?", "Booklet", "4")
        If Not IsNumeric(myNumber) Then Exit Sub
        Dim myBooklet As New SudokuBooklet
        myBooklet.Title = Globals.ApplicationName & " Booklet"
        myBooklet.Description = "Puzzles from the collection, with their answers at the end."
        myBooklet.PencilMarksVisible = SudokuBoardControl1.PencilMarkVisible
        myBooklet.PencilMarkMode = SudokuBoardControl1.PencilMarkMode
        myBooklet.ShowDifficulty = True
        ' The lambda defers building the booklet until ShowPage runs it inside its Try, so a
        ' refused opener is handled there too.
        ShowPage(Sub() myBooklet.DisplayBooklet(mySudokuSolver.SolutionMethods, CInt(myNumber)), myBooklet.FileName)
    End Sub

    Private Sub MenuExit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuExit.Click
        Me.Close()
    End Sub

    Private Sub FormMain_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        ' Switching the generator off on close stops its loop; it is Nothing if generation never
        ' started.
        If Not myGenerator Is Nothing Then myGenerator.Enabled = False
    End Sub
#End Region

#Region "Mode"
    ''' <summary>
    ''' Play mode solves the board, so that Confirm can compare the player's values with the
    ''' solution.
    ''' </summary>
    Private Sub SetMode(ByVal myMode As SudokuEditModeEnum)
        ' Old steps belong to the previous board state, so the list is cleared and the solver
        ' rebound before the text is blanked.
        SudokuBoardControl1.Mode = myMode
        mySudokuStepList.Clear()
        mySudokuSolver.SudokuBoard = mySudokuBoard
        ShowStepText(Nothing)
        If myMode = SudokuEditModeEnum.PlayMode Then
            ' A throwaway DL_Board is built from the current board just to count solutions; any
            ' count other than 0 or 2, such as 1, passes without a message.
            Select Case New DL_Board(mySudokuBoard).Solve(True)
                Case 0
                    MsgBox("This puzzle has no solution.")
                Case 2
                    MsgBox("This puzzle has more than one solution.")
            End Select
        End If
        UpdateMenuChecks()
    End Sub

    Private Sub MenuEdit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuEdit.Click
        SetMode(SudokuEditModeEnum.EditMode)
    End Sub

    Private Sub MenuPlay_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuPlay.Click
        SetMode(SudokuEditModeEnum.PlayMode)
    End Sub

    ''' <summary>
    ''' Each change the user makes becomes a step, which Undo takes back and after which the
    ''' solver runs Confirm.
    ''' </summary>
    Private Sub SudokuBoardControl1_CellChangedByUser(ByVal myCell As SudokuCellControl, ByVal myOldValue As String, ByVal myNewValue As String, ByVal myOldPV As PV, ByVal myNewPV As PV) Handles SudokuBoardControl1.CellChangedByUser
        ' The old and new values and pencil marks are both kept, so Undo can restore the cell and
        ' Redo can replay the change.
        Dim myStep As New SudokuStep
        Dim myAffectedCell As New SudokuAffectedCell
        myStep.Heading = Globals.UserInput
        myStep.Text = "Cell " & myCell.SudokuCell.ToString & " changed by the user."
        myAffectedCell.Cell = myCell.SudokuCell
        myAffectedCell.PreviousValue = myOldValue
        myAffectedCell.NewValue = myNewValue
        myAffectedCell.PreviousPV = myOldPV
        myAffectedCell.NewPV = myNewPV
        myStep.AffectedCells.Add(myAffectedCell)
        ' The step is only added to the list, not shown, because the control already displays the
        ' user's change.
        mySudokuStepList.Add(myStep)
    End Sub
#End Region

#Region "Puzzle"
    Private Sub MenuSkillLevelItem_Click(ByVal sender As Object, ByVal e As EventArgs)
        Globals.SkillLevel = CType(sender, ToolStripMenuItem).Tag
        UpdateMenuChecks()
    End Sub

    Private Sub MenuNewPuzzle_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuNewPuzzle.Click
        ' An empty or Nothing file name means the collection has no puzzle of that level.
        Dim myFile As String = mySudokuSolver.GetPuzzleFileName(Globals.SkillLevel)
        If String.IsNullOrEmpty(myFile) Then
            MsgBox("There are no puzzles of this skill level yet.  Please generate puzzles first.")
        Else
            OpenPuzzle(myFile)
        End If
    End Sub

    Private Sub MenuGenerate_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuGenerate.Click
        ' Started once the menu has closed, so that the menus work while it runs.
        Me.BeginInvoke(New MethodInvoker(AddressOf GeneratePuzzles))
    End Sub

    ''' <summary>
    ''' Runs until Stop; GenerateLots lets the window work between puzzles.
    ''' </summary>
    Friend Sub GeneratePuzzles()
        ' Symmetric puzzles use the first generator, all others the second; both write into the
        ' same subfolder with the same number of files kept.
        If Globals.SymmetricPuzzles Then
            myGenerator = New SudokuGenerator1(Globals.PuzzleSubFolder, Globals.FilesKeep)
        Else
            myGenerator = New SudokuGenerator2(Globals.PuzzleSubFolder, Globals.FilesKeep)
        End If
        ' Only Stop stays live while GenerateLots runs; it returns once the generator is disabled,
        ' and the menus are restored after it.
        MenuGenerate.Enabled = False
        MenuStop.Enabled = True
        TextBoxStep.Text = "Generating puzzles..."
        myGenerator.GenerateLots()
        MenuGenerate.Enabled = True
        MenuStop.Enabled = False

        Dim myReport As String = "Puzzles in the collection:" & vbCrLf
        ' The report lists, for each solution method's difficulty, the name and saved count the
        ' generator gives, using the generator's own solver.
        For Each myMethod As ISudokuSolutionMethod In myGenerator.SudokuSolver.SolutionMethods
            myReport &= myGenerator.SolutionMethodName(myMethod.Difficulty) & ": " & myGenerator.NumPuzzlesSaved(myMethod.Difficulty) & vbCrLf
        Next
        TextBoxStep.Text = myReport
    End Sub

    Private Sub MenuStop_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuStop.Click
        ' MenuStop is enabled only inside GeneratePuzzles, after myGenerator has been set.
        myGenerator.Enabled = False
    End Sub
#End Region

#Region "Solve"
    ''' <summary>
    ''' Shows the step found, or tells the user there is none.
    ''' </summary>
    Private Function ShowStepOrSay(ByVal myStep As SudokuStep, ByVal myMessage As String) As Boolean
        ' The return value tells the caller whether a step was shown, so it can add to the text.
        If myStep Is Nothing Then MsgBox(myMessage) Else ShowStep(myStep)
        Return myStep IsNot Nothing
    End Function

    Private Sub MenuNextStep_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuNextStep.Click
        ShowStepOrSay(mySudokuSolver.EliminateNext(), "No further step was found.")
    End Sub

    Private Sub MenuFillOneCell_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuFillOneCell.Click
        ShowStepOrSay(mySudokuSolver.FillOneCell(), "No cell could be filled.")
    End Sub

    Private Sub MenuSolveAll_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuSolveAll.Click
        Dim myStep As SudokuStep = mySudokuSolver.EliminateAll()
        If ShowStepOrSay(myStep, "The puzzle could not be solved.") Then
            ' The summary goes in front of the text ShowStep just wrote; the step's MaxDifficulty
            ' names the hardest technique used.
            TextBoxStep.Text = "Solved.  The hardest technique used: " & mySudokuSolver.SolutionMethodName(myStep.MaxDifficulty) & vbCrLf & vbCrLf & TextBoxStep.Text
        End If
    End Sub

    Private Sub MenuUndo_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuUndo.Click
        ' The control must undo the current step before the list moves back; the text then shows
        ' the step that is now current.
        SudokuBoardControl1.UndoStep(mySudokuStepList.Current)
        mySudokuStepList.MoveBack()
        ShowStepText(mySudokuStepList.Current)
    End Sub

    Private Sub MenuRedo_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuRedo.Click
        ' Redo shows a step only when the list had one to move forward to.
        If mySudokuStepList.MoveNext() Then ShowStep(mySudokuStepList.Current)
    End Sub
#End Region

#Region "Pencil Marks"
    Private Sub MenuShowPencilMarks_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuShowPencilMarks.Click
        ' The choice is kept in Globals, which New reads when setting up the control.
        Globals.PencilMarkVisible = MenuShowPencilMarks.Checked
        SudokuBoardControl1.PencilMarkVisible = Globals.PencilMarkVisible
    End Sub

    Private Sub MenuPencilMarkMode_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuNumeric.Click, MenuGraphic.Click
        ' Any sender other than MenuNumeric is MenuGraphic, so it selects Graphic.
        If sender Is MenuNumeric Then Globals.PencilMarkMode = PencilMarkModeEnum.Numeric Else Globals.PencilMarkMode = PencilMarkModeEnum.Graphic
        SudokuBoardControl1.PencilMarkMode = Globals.PencilMarkMode
        UpdateMenuChecks()
    End Sub

    Private Sub MenuSetAll_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuSetAll.Click
        ' Pencil mark commands go through the solver, which returns a step the board then shows.
        ShowStep(mySudokuSolver.SetAllPencilMarks())
    End Sub

    Private Sub MenuSetOnlyValid_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuSetOnlyValid.Click
        ShowStep(mySudokuSolver.SetOnlyValidPencilMarks())
    End Sub

    Private Sub MenuDeleteAll_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuDeleteAll.Click
        ShowStep(mySudokuSolver.DeleteAllPencilMarks())
    End Sub
#End Region

#Region "Cell menu"
    Private Sub SudokuBoardControl1_CellClicked(ByVal myCell As SudokuCellControl, ByVal e As MouseEventArgs) Handles SudokuBoardControl1.CellClicked
        ' Only the right button opens the cell menu, placed at the click point within the cell
        ' control.
        If e.Button = MouseButtons.Right Then ContextMenuCell.Show(myCell, e.Location)
    End Sub

    Private Sub MenuClearValues_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuClearValues.Click
        ' The cell menu commands act on the selected cells only.
        SudokuBoardControl1.ClearCellValues(SudokuBoardControl.OperationScopeEnum.Selection, SudokuBoardControl.ChangeTypeEnum.UserChange)
    End Sub

    Private Sub MenuAddPencilMarks_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuAddPencilMarks.Click
        SudokuBoardControl1.SetPV(SudokuBoardControl.OperationScopeEnum.Selection, SudokuBoardControl.ChangeTypeEnum.UserChange, True)
    End Sub

    Private Sub MenuRemovePencilMarks_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuRemovePencilMarks.Click
        SudokuBoardControl1.ClearPV(SudokuBoardControl.OperationScopeEnum.Selection, SudokuBoardControl.ChangeTypeEnum.UserChange)
    End Sub

    Private Sub MenuCellColor_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuCellsRed.Click, MenuCellsBlue.Click
        SudokuBoardControl1.SetCellColor(SudokuBoardControl.OperationScopeEnum.Selection, If(sender Is MenuCellsRed, Globals.ColorRed, Globals.ColorBlue))
    End Sub

    Private Sub MenuPencilMarkColor_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuPencilMarksRed.Click, MenuPencilMarksBlue.Click
        SudokuBoardControl1.SetPVColor(SudokuBoardControl.OperationScopeEnum.Selection, If(sender Is MenuPencilMarksRed, Globals.ColorRed, Globals.ColorBlue))
    End Sub

    Private Sub MenuClearColors_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuClearColors.Click
        ' Clearing colours removes both the cell colour and the pencil mark colour of the
        ' selection.
        SudokuBoardControl1.ClearCellColor(SudokuBoardControl.OperationScopeEnum.Selection)
        SudokuBoardControl1.ClearPVColor(SudokuBoardControl.OperationScopeEnum.Selection)
    End Sub
#End Region

#Region "View and Help"
    Private Sub MenuOption_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim myItem As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
        ' The Tag was set in New to the method this item controls.
        CType(myItem.Tag, ISudokuSolutionMethod).Active = myItem.Checked
    End Sub

    Private Sub MenuRegister_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuRegister.Click
        Dim myKey As String = InputBox("Please enter your activation key.", "Register")
        ' An empty entry, as from Cancel, does nothing.
        If myKey = "" Then Exit Sub
        If ModuleUtil.isActivationKeyValid(myKey) Then
            MsgBox("Thank you.  The activation key was accepted until " & Date2String(Globals.ExpiryDate) & ".")
        Else
            MsgBox("The activation key was not accepted.")
        End If
        ' The title is refreshed whether or not the key was accepted.
        ShowLicense()
    End Sub

    Private Sub MenuDebugLevelItem_Click(ByVal sender As Object, ByVal e As EventArgs)
        myDebug.LogLevelString = CType(sender, ToolStripMenuItem).Text
        UpdateMenuChecks()
    End Sub

    Private Sub MenuSelfTest_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuSelfTest.Click
        ' The message appears only after the tests return.
        ModuleTest.test()
        MsgBox("The self test has run to its end.")
    End Sub
#End Region

End Class
