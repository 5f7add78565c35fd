''' <summary>
''' Runs the inherited DoXWing search with nChain set to 4. The first call, whether active or not,
''' runs InitValuePositions and sets hasBeenExecuted so that setup happens only once. While inactive
''' it returns Nothing. Difficulty, Active, Name and HelpPage use this class's own settings.
''' </summary>
Public Class MethodJellyfish
    Inherits MethodXWing

    Sub New(ByVal myBoard As SudokuBoard)
        MyBase.New(myBoard)
    End Sub

    Public Overrides Property Difficulty() As Integer
        Get
            Return ModuleMain.Globals.Difficulty_MethodJellyfish
        End Get
        Set(ByVal Value As Integer)
            ModuleMain.Globals.Difficulty_MethodJellyfish = Value
        End Set
    End Property

    Public Overrides Property Name() As String
        Get
            Return "Jellyfish"
        End Get
        Set(ByVal value As String)

        End Set
    End Property

    Public Overrides Function EliminateNext() As SudokuStep
        If Not hasBeenExecuted Then
            InitValuePositions()
            hasBeenExecuted = True
        End If
        Dim mySudokuStep As SudokuStep = Nothing
        If Active Then
            nChain = 4
            mySudokuStep = DoXWing()
        End If
        Return mySudokuStep
    End Function

    Public Overrides Function HelpPage() As String
        Return "help_jellyfish.php"
    End Function

    Public Overrides Property Active() As Boolean
        Get
            Return ModuleMain.Globals.Active_MethodJellyfish
        End Get
        Set(ByVal value As Boolean)
            ModuleMain.Globals.Active_MethodJellyfish = value
        End Set
    End Property
End Class
