''' <summary>
''' Logging detail levels as integers, from NONE at 0 through SEVERE up to FINEST at 7.
''' </summary>
Public Enum DebugLevel As Integer
    NONE = 0
    SEVERE = 1
    WARNING = 2
    INFO = 3
    CONFIG = 4
    FINE = 5
    FINER = 6
    FINEST = 7
End Enum
