''' <summary>
''' Numbering starts at 1, so an uninitialised value of 0 names no mode.
''' </summary>
Public Enum PencilMarkModeEnum
    Numeric = 1
    Graphic = 2
End Enum

Public Enum SingularOrPluralEnum
    Singular = 0
    Plural = 1
End Enum

''' <summary>
''' Values double as indexes into SudokuGlobals.SkillLevelText.
''' </summary>
Public Enum SkillLevelEnum
    Easy = 0
    Standard = 1
    Hard = 2
    Expert = 3
    Extreme = 4
End Enum

Public Enum SudokuCellColor
    Blank = 0
    Blue = 1
    Red = 2
End Enum

Public Enum SudokuCellListType
    Row = 0
    Column = 1
    Block = 2
    Other = 3
End Enum

Public Enum SudokuEditModeEnum
    EditMode
    PlayMode
End Enum
