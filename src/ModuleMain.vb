''' <summary>
''' Holds Globals, the shared settings instance from which WebSnippets takes its base address.
''' </summary>
Module ModuleMain
    Public Globals As SudokuGlobals
End Module
