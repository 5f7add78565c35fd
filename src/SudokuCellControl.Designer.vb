Option Strict On


Partial Class SudokuCellControl
    Inherits System.Windows.Forms.Control


End Class
