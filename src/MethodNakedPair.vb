''' <summary>
''' Reuses the MethodNakedChain search with nChain fixed at 2. DoChain tries rows, then columns,
''' then blocks, looking for two empty cells whose candidates together hold exactly two values. It
''' strikes those values from the unit's other empty cells. Nothing is returned when the method is
''' inactive or no pair changes a cell.
''' </summary>
Public Class MethodNakedPair
    Inherits MethodNakedChain

    Sub New(ByVal myBoard As SudokuBoard)
        MyBase.New(myBoard)
    End Sub

    Public Overrides Property Difficulty() As Integer
        Get
            Return ModuleMain.Globals.Difficulty_MethodNakedPair
        End Get
        Set(ByVal Value As Integer)
            ModuleMain.Globals.Difficulty_MethodNakedPair = Value
        End Set
    End Property

    Public Overrides Function HelpPage() As String
        Return "help_naked_pair.php"
    End Function

    Public Overrides Property Name() As String
        Get
            Return "Naked Pair"
        End Get
        Set(ByVal Value As String)

        End Set
    End Property

    Public Overrides Function EliminateNext() As SudokuStep
        Dim mySudokuStep As SudokuStep = Nothing
        If Not Active Then
            Exit Function
        End If
        nChain = 2
        mySudokuStep = DoChain()

        Return mySudokuStep
    End Function

    Public Overrides Property Active() As Boolean
        Get
            Return ModuleMain.Globals.Active_MethodNakedPair
        End Get
        Set(ByVal Value As Boolean)
            ModuleMain.Globals.Active_MethodNakedPair = Value
        End Set
    End Property
End Class
