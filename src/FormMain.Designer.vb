<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.MenuStripMain = New System.Windows.Forms.MenuStrip()
        Me.MenuFile = New System.Windows.Forms.ToolStripMenuItem("&File")
        Me.MenuNew = New System.Windows.Forms.ToolStripMenuItem("&New")
        Me.MenuOpen = New System.Windows.Forms.ToolStripMenuItem("&Open...")
        Me.MenuSave = New System.Windows.Forms.ToolStripMenuItem("&Save")
        Me.MenuSaveAs = New System.Windows.Forms.ToolStripMenuItem("Save &As...")
        Me.MenuPrint = New System.Windows.Forms.ToolStripMenuItem("&Print")
        Me.MenuPrintPreview = New System.Windows.Forms.ToolStripMenuItem("Print Pre&view")
        Me.MenuBooklet = New System.Windows.Forms.ToolStripMenuItem("&Booklet...")
        Me.MenuExit = New System.Windows.Forms.ToolStripMenuItem("E&xit")
        Me.MenuMode = New System.Windows.Forms.ToolStripMenuItem("&Mode")
        Me.MenuEdit = New System.Windows.Forms.ToolStripMenuItem("&Edit")
        Me.MenuPlay = New System.Windows.Forms.ToolStripMenuItem("&Play")
        Me.MenuPuzzle = New System.Windows.Forms.ToolStripMenuItem("&Puzzle")
        Me.MenuSkillLevel = New System.Windows.Forms.ToolStripMenuItem("&Skill Level")
        Me.MenuNewPuzzle = New System.Windows.Forms.ToolStripMenuItem("&New Puzzle")
        Me.MenuGenerate = New System.Windows.Forms.ToolStripMenuItem("&Generate Puzzles")
        Me.MenuStop = New System.Windows.Forms.ToolStripMenuItem("S&top Generating")
        Me.MenuSolve = New System.Windows.Forms.ToolStripMenuItem("&Solve")
        Me.MenuNextStep = New System.Windows.Forms.ToolStripMenuItem("&Next Step")
        Me.MenuFillOneCell = New System.Windows.Forms.ToolStripMenuItem("&Fill One Cell")
        Me.MenuSolveAll = New System.Windows.Forms.ToolStripMenuItem("&Solve")
        Me.MenuUndo = New System.Windows.Forms.ToolStripMenuItem("&Undo")
        Me.MenuRedo = New System.Windows.Forms.ToolStripMenuItem("&Redo")
        Me.MenuPencilMarks = New System.Windows.Forms.ToolStripMenuItem("Pencil Mar&ks")
        Me.MenuShowPencilMarks = New System.Windows.Forms.ToolStripMenuItem("&Show")
        Me.MenuNumeric = New System.Windows.Forms.ToolStripMenuItem("&Numeric")
        Me.MenuGraphic = New System.Windows.Forms.ToolStripMenuItem("&Graphic")
        Me.MenuSetAll = New System.Windows.Forms.ToolStripMenuItem("Set &All")
        Me.MenuSetOnlyValid = New System.Windows.Forms.ToolStripMenuItem("Set Only &Valid")
        Me.MenuDeleteAll = New System.Windows.Forms.ToolStripMenuItem("&Delete All")
        Me.MenuView = New System.Windows.Forms.ToolStripMenuItem("&View")
        Me.MenuOptions = New System.Windows.Forms.ToolStripMenuItem("&Options")
        Me.MenuHelp = New System.Windows.Forms.ToolStripMenuItem("&Help")
        Me.MenuRegister = New System.Windows.Forms.ToolStripMenuItem("&Register...")
        Me.MenuDebugLevel = New System.Windows.Forms.ToolStripMenuItem("&Debug Level")
        Me.MenuSelfTest = New System.Windows.Forms.ToolStripMenuItem("Self &Test")
        Me.ContextMenuCell = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.MenuClearValues = New System.Windows.Forms.ToolStripMenuItem("Clear &Values")
        Me.MenuAddPencilMarks = New System.Windows.Forms.ToolStripMenuItem("&Add Pencil Marks")
        Me.MenuRemovePencilMarks = New System.Windows.Forms.ToolStripMenuItem("&Remove Pencil Marks")
        Me.MenuCellsRed = New System.Windows.Forms.ToolStripMenuItem("Color Cells Red")
        Me.MenuCellsBlue = New System.Windows.Forms.ToolStripMenuItem("Color Cells Blue")
        Me.MenuPencilMarksRed = New System.Windows.Forms.ToolStripMenuItem("Color Pencil Marks Red")
        Me.MenuPencilMarksBlue = New System.Windows.Forms.ToolStripMenuItem("Color Pencil Marks Blue")
        Me.MenuClearColors = New System.Windows.Forms.ToolStripMenuItem("&Clear Colors")
        Me.SudokuBoardControl1 = New sudoku.SudokuBoardControl()
        Me.TextBoxStep = New System.Windows.Forms.TextBox()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.MenuStripMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenuStripMain
        '
        Me.MenuStripMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuFile, Me.MenuMode, Me.MenuPuzzle, Me.MenuSolve, Me.MenuPencilMarks, Me.MenuView, Me.MenuHelp})
        Me.MenuFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuNew, Me.MenuOpen, Me.MenuSave, Me.MenuSaveAs, New System.Windows.Forms.ToolStripSeparator(), Me.MenuPrint, Me.MenuPrintPreview, Me.MenuBooklet, New System.Windows.Forms.ToolStripSeparator(), Me.MenuExit})
        Me.MenuMode.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuEdit, Me.MenuPlay})
        Me.MenuPuzzle.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuSkillLevel, Me.MenuNewPuzzle, New System.Windows.Forms.ToolStripSeparator(), Me.MenuGenerate, Me.MenuStop})
        Me.MenuSolve.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuNextStep, Me.MenuFillOneCell, Me.MenuSolveAll, New System.Windows.Forms.ToolStripSeparator(), Me.MenuUndo, Me.MenuRedo})
        Me.MenuPencilMarks.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuShowPencilMarks, Me.MenuNumeric, Me.MenuGraphic, New System.Windows.Forms.ToolStripSeparator(), Me.MenuSetAll, Me.MenuSetOnlyValid, Me.MenuDeleteAll})
        Me.MenuView.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuOptions})
        Me.MenuHelp.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuRegister, Me.MenuDebugLevel, Me.MenuSelfTest})
        Me.MenuStop.Enabled = False
        Me.MenuShowPencilMarks.CheckOnClick = True
        Me.MenuStripMain.Location = New System.Drawing.Point(0, 0)
        Me.MenuStripMain.Name = "MenuStripMain"
        '
        'ContextMenuCell
        '
        Me.ContextMenuCell.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuClearValues, Me.MenuAddPencilMarks, Me.MenuRemovePencilMarks, New System.Windows.Forms.ToolStripSeparator(), Me.MenuCellsRed, Me.MenuCellsBlue, Me.MenuPencilMarksRed, Me.MenuPencilMarksBlue, Me.MenuClearColors})
        Me.ContextMenuCell.Name = "ContextMenuCell"
        '
        'SudokuBoardControl1
        '
        Me.SudokuBoardControl1.Dock = System.Windows.Forms.DockStyle.Left
        Me.SudokuBoardControl1.Name = "SudokuBoardControl1"
        Me.SudokuBoardControl1.Size = New System.Drawing.Size(440, 440)
        Me.SudokuBoardControl1.TabIndex = 0
        '
        'TextBoxStep
        '
        Me.TextBoxStep.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TextBoxStep.Multiline = True
        Me.TextBoxStep.Name = "TextBoxStep"
        Me.TextBoxStep.ReadOnly = True
        Me.TextBoxStep.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TextBoxStep.TabIndex = 1
        Me.TextBoxStep.TabStop = False
        '
        'OpenFileDialog1 and SaveFileDialog1
        '
        Me.OpenFileDialog1.Filter = "Sudoku puzzles (*.xml)|*.xml"
        Me.SaveFileDialog1.Filter = "Sudoku puzzles (*.xml)|*.xml"
        '
        'FormMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(760, 464)
        Me.Controls.Add(Me.TextBoxStep)
        Me.Controls.Add(Me.SudokuBoardControl1)
        Me.Controls.Add(Me.MenuStripMain)
        Me.MainMenuStrip = Me.MenuStripMain
        Me.Name = "FormMain"
        Me.MenuStripMain.ResumeLayout(False)
        Me.MenuStripMain.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MenuStripMain As System.Windows.Forms.MenuStrip
    Friend WithEvents MenuFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuNew As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuOpen As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuSave As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuSaveAs As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuPrint As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuPrintPreview As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuBooklet As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuExit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuMode As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuEdit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuPlay As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuPuzzle As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuSkillLevel As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuNewPuzzle As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuGenerate As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuStop As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuSolve As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuNextStep As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuFillOneCell As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuSolveAll As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuUndo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuRedo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuPencilMarks As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuShowPencilMarks As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuNumeric As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuGraphic As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuSetAll As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuSetOnlyValid As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuDeleteAll As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuView As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuOptions As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuHelp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuRegister As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuDebugLevel As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuSelfTest As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContextMenuCell As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents MenuClearValues As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuAddPencilMarks As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuRemovePencilMarks As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuCellsRed As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuCellsBlue As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuPencilMarksRed As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuPencilMarksBlue As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuClearColors As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SudokuBoardControl1 As sudoku.SudokuBoardControl
    Friend WithEvents TextBoxStep As System.Windows.Forms.TextBox
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog

End Class
