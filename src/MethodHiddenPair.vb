''' <summary>
''' Searches for hidden pairs: it sets nChain to 2 and runs the inherited row, column and block
''' search. It keeps its own difficulty, name, help page and Active flag in Globals, and the
''' inherited step text picks up the overridden Name and HelpPage.
''' </summary>
Public Class MethodHiddenPair
    Inherits MethodHiddenChain

    Public Sub New(ByVal myBoard As SudokuBoard)
        MyBase.New(myBoard)
        Difficulty = Globals.Difficulty_MethodHiddenPair

    End Sub

    Public Overrides Property Difficulty() As Integer
        Get
            Return Globals.Difficulty_MethodHiddenPair
        End Get
        Set(ByVal value As Integer)
            Globals.Difficulty_MethodHiddenPair = value
        End Set
    End Property


    Public Overrides Property Name() As String
        Get
            Return "Hidden Pair"
        End Get
        Set(ByVal value As String)

        End Set
    End Property

    Public Overrides Function EliminateNext() As SudokuStep
        Dim s As SudokuStep

        If Not hasBeenExecuted Then
            InitValuePositions()
            hasBeenExecuted = True
        End If

        s = Nothing
        If Active = False Then
            Return s
        End If


        ' DoChain is called directly, so only pairs are searched here; the base class's passes for
        ' three and four values never run.
        nChain = 2
        s = MyBase.DoChain()

        Return s
    End Function

    Public Overrides Function HelpPage() As String
        Return "help_hidden_pair.php"
    End Function

    Public Overrides Property Active() As Boolean
        Get
            Return Globals.Active_MethodHiddenPair
        End Get
        Set(ByVal value As Boolean)
            Globals.Active_MethodHiddenPair = value
        End Set
    End Property


End Class
