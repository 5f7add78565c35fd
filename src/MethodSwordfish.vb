''' <summary>
''' Runs the X-Wing search with three lines instead of two: DoXWing looks, first by rows and then by
''' columns, for a value confined to three lines whose positions span exactly three crossing lines,
''' and removes it from the other cells of those crossing lines.
''' </summary>
Public Class MethodSwordfish
    Inherits MethodXWing

#Region "Constructor"
    Public Sub New(ByVal myBoard As SudokuBoard)
        MyBase.New(myBoard)
    End Sub
#End Region

#Region "Properties"

    Public Overrides Property Difficulty() As Integer
        Get
            Return ModuleMain.Globals.Difficulty_MethodSwordfish
        End Get
        Set(ByVal value As Integer)
            ModuleMain.Globals.Difficulty_MethodSwordfish = value
        End Set
    End Property


#End Region

    Public Overrides Property Name() As String
        Get
            Return "Swordfish"
        End Get
        Set(ByVal value As String)
        End Set
    End Property

    Public Overrides Function EliminateNext() As SudokuStep
        If Not hasBeenExecuted Then
            InitValuePositions()
            hasBeenExecuted = True
        End If

        EliminateNext = Nothing
        If Not Active Then Exit Function

        ' Execution for Swordfish
        nChain = 3

        ' nChain is an inherited field that the recursive search reads for both stack depth and
        ' the allowed positions per line.
        EliminateNext = DoXWing()
    End Function

    Public Overrides Function HelpPage() As String
        Return "help_swordfish.php"
    End Function

    Public Overrides Property Active() As Boolean
        Get
            Return ModuleMain.Globals.Active_MethodSwordfish
        End Get
        Set(ByVal Value As Boolean)
            ModuleMain.Globals.Active_MethodSwordfish = Value
        End Set
    End Property
End Class
