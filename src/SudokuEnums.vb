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

''' <summary>
''' The Difficulty each method holds once SudokuSolver has sorted and renumbered them from the
''' defaults in SudokuGlobals (Confirm 0, Game Rules 1, ... Iteration 18).
''' </summary>
Public Enum SolutionMethodEnum
    NakedSingle_3x3 = 2
    HiddenSingle_3x3 = 3
    NakedPair_3x3 = 4
    HiddenPair_3x3 = 5
    Intersection = 6
    XWing = 7
    XYWing = 8
    NakedChain = 9
    XYZWing = 10
    UniqueRectangle1 = 11
    UniqueRectangle2 = 12
    HiddenChain = 13
    SwordFish = 14
    JellyFish = 15
    Coloring = 16
    ForcingChain = 17
End Enum
