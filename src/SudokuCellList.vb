' A list of board cells that also carries per-group solving data: a table of value positions, the
' values allowed by the game rules, row, column and block intersection triplets, a rank and two
' highlighted cells. Value-position slots are reached either by a legal character, which is mapped
' to a slot index through its position in PV.LegalCharacters, or by that index directly.
' GetCellsFromValuePositions turns a slot's entries back into cells of this list. The constructor
' must run before any slot is used, because it sizes the slot array. Besides its list role, the
' class works as a stack and offers union and intersection of its cells' possible values,
' concatenation and row-major sorting.
Partial Public Class SudokuCellList
    Inherits List(Of SudokuCell)

    ''' <summary>
    ''' Assigned only by the constructor. The Index and ToString properties only read it.
    ''' </summary>
    Private myIndex As Integer
    ''' <summary>
    ''' Starts out allowing every value, set in the constructor. Only the PossibleValuesGameRules
    ''' property reads or replaces it here.
    ''' </summary>
    Private myPossibleValuesGameRules As PV
    ''' <summary>
    ''' non-nothing if the number of intersecting cells is 0 (not 1).
    ''' </summary>
    Private myBlueCell As SudokuCell
    ''' <summary>
    ''' Highlighted cell. The RedCell setter keeps this cell's CellColor in step with it unless
    ''' PreventRecursion is passed.
    ''' </summary>
    Private myRedCell As SudokuCell


    ''' <summary>
    ''' ToString labels column lists with the letter at the column's index, so index 0 gives "A". A
    ''' column index must stay in 0 to 25 to have a letter.
    ''' </summary>
    Private Const ALPHABET As String = "ABCDEFGHIJKLMNOPQRSTUVWXYZ"
    ''' <summary>
    ''' One PV per legal character, sized in the constructor. Each slot's entries are used as
    ''' indexes into this list by GetCellsFromValuePositions.
    ''' </summary>
    Private myValuePositions() As PV
    ''' <summary>
    ''' These three fields are reached only through Intersections, keyed by the type of the other
    ''' group.
    ''' </summary>
    Private myXBlocks As SudokuTripletList
    Private myXRows As SudokuTripletList
    Private myXColumns As SudokuTripletList
    Private myRank As Integer
    ''' <summary>
    ''' Set in the constructor. ToString uses it to choose a letter for columns and a 1-based number
    ''' for other types.
    ''' </summary>
    Public [Type] As SudokuCellListType
    ''' <summary>
    ''' The type name followed by a space, built by GetListType in the constructor and used as the
    ''' prefix of ToString.
    ''' </summary>
    Public TypeString As String

    ''' <summary>
    ''' The slot index is the character's position in PV.LegalCharacters. An illegal character reads
    ''' as Nothing and its write is ignored, so this overload never indexes outside the array.
    ''' </summary>
    Public Property [ValuePositions](ByVal myChar As Char) As PV
        Get
            Dim myValuePosition As PV = Nothing
            If (PV.isLegal(myChar)) Then
                myValuePosition = myValuePositions(PV.LegalCharacters.IndexOf(myChar))
            End If
            Return myValuePosition
        End Get
        Set(ByVal Value As PV)
            If (PV.isLegal(myChar)) Then
                myValuePositions(PV.LegalCharacters.IndexOf(myChar)) = Value
            End If
        End Set
    End Property
    ''' <summary>
    ''' With PreventRecursion False, the setter blanks the old red cell's color and paints the new
    ''' one red, and setting Nothing just blanks the old cell. Passing True only stores the
    ''' reference and leaves both cells' colors untouched.
    ''' </summary>
    Public Property RedCell(Optional ByVal PreventRecursion As Boolean = False) As SudokuCell
        Get
            Return myRedCell
        End Get
        Set(ByVal Value As SudokuCell)
            If (PreventRecursion) Then
                myRedCell = Value
            Else
                If (myRedCell Is Nothing = False) Then myRedCell.CellColor = SudokuCellColor.Blank
                myRedCell = Value
                If (myRedCell Is Nothing = False) Then myRedCell.CellColor = SudokuCellColor.Red
            End If

        End Set
    End Property
    ''' <summary>
    ''' Works like RedCell, but with blue. The two fields are independent, so if one cell is set
    ''' through both, the color from the later setter is the one it keeps.
    ''' </summary>
    Public Property BlueCell(Optional ByVal PreventRecursion As Boolean = False) As SudokuCell
        Get
            Return myBlueCell
        End Get
        Set(ByVal Value As SudokuCell)
            If (PreventRecursion) Then
                myBlueCell = Value
            Else
                If (myBlueCell Is Nothing = False) Then myBlueCell.CellColor = SudokuCellColor.Blank
                myBlueCell = Value
                If (myBlueCell Is Nothing = False) Then myBlueCell.CellColor = SudokuCellColor.Blue
            End If

        End Set
    End Property

    ''' <summary>
    ''' This index overload does no range check, so myValueIndex must be in 0 to
    ''' PV.LegalCharacters.Length - 1.
    ''' </summary>
    Public Property [ValuePositions](ByVal myValueIndex As Integer) As PV
        Get
            Return myValuePositions(myValueIndex)
        End Get
        Set(ByVal Value As PV)
            myValuePositions(myValueIndex) = Value
        End Set
    End Property
    Public Property Rank() As Integer
        Get
            Return myRank
        End Get
        Set(ByVal Value As Integer)
            myRank = Value
        End Set
    End Property
    ''' <summary>
    ''' Counts the distinct blocks among the cells by collecting each cell's Block once. For
    ''' example, a row whose nine cells lie in three blocks gives 3.
    ''' </summary>
    Public ReadOnly Property NumBlocks() As Integer
        Get
            Dim myBlocks As New List(Of SudokuCellList)
            For Each myCell As SudokuCell In Me
                If myBlocks.Contains(myCell.Block) = False Then
                    myBlocks.Add(myCell.Block)
                End If
            Next
            Return myBlocks.Count
        End Get
    End Property
    ''' <summary>
    ''' Each type of intersecting group has its own field, and this property reads or replaces the
    ''' field for the given type.
    ''' </summary>
    Public Property Intersections(ByVal Type1 As SudokuCellListType) As SudokuTripletList
        Get
            Select Case Type1
                Case SudokuCellListType.Row
                    Return myXRows
                Case SudokuCellListType.Column
                    Return myXColumns
                Case SudokuCellListType.Block
                    Return myXBlocks
            End Select
            ' Reached when Type1 is Other, so the getter gives Nothing and the setter stores
            ' nothing.
            Return Nothing
        End Get
        Set(ByVal Value As SudokuTripletList)
            Select Case Type1
                Case SudokuCellListType.Row
                    myXRows = Value
                Case SudokuCellListType.Column
                    myXColumns = Value
                Case SudokuCellListType.Block
                    myXBlocks = Value
            End Select
        End Set
    End Property

#Region "Not SuudokuBoard.OriginalSudokuCellList"
    ''' <summary>
    ''' AddRowBlockColumn relies on myIndex for order. Therefore this should be first.
    ''' </summary>
    ''' <value>Only used bu SudokuBoard.OriginalSudokuCellList</value>
    ''' <remarks>Put this first so that the order of Add is the correct Index value (0-8).</remarks>
    Public ReadOnly Property Index() As Integer
        Get
            Return myIndex
        End Get
    End Property
    Public Property PossibleValuesGameRules() As PV
        Get
            Return myPossibleValuesGameRules
        End Get
        Set(ByVal Value As PV)
            myPossibleValuesGameRules = Value
        End Set
    End Property
    ''' <summary>
    ''' A list made this way gets index 0 and type Other, so its ToString gives "Other 1".
    ''' </summary>
    Public Sub New()
        Me.New(0, SudokuCellListType.Other)
    End Sub

    ''' <summary>
    ''' A new list allows every value, and holds one value-position slot for each legal character.
    ''' </summary>
    Public Sub New(ByVal myNewIndex As Integer, ByVal myType As SudokuCellListType)
        myIndex = myNewIndex
        [Type] = myType
        TypeString = GetListType(myType) & " "
        ' One slot per legal character. Each slot stays Nothing until it is assigned.
        ReDim myValuePositions(PV.LegalCharacters.Length - 1)
        myPossibleValuesGameRules = New PV(PV.NewTypeEnum.All)
    End Sub

    ''' <summary>
    ''' An enum value not listed below yields an empty string.
    ''' </summary>
    Public Overloads Shared Function GetListType(ByVal myType As SudokuCellListType) As String
        Dim mystr As String = ""
        Select Case myType
            Case SudokuCellListType.Block
                mystr = "Block"
            Case SudokuCellListType.Row
                mystr = "Row"
            Case SudokuCellListType.Column
                mystr = "Column"
            Case SudokuCellListType.Other
                mystr = "Other"
        End Select
        Return mystr
    End Function
    ''' <summary>
    ''' Here myValue is a slot index, and that slot must already hold a PV. Each of the slot's
    ''' entries is a position in this list; for example, a slot holding 0 and 4 returns a new list
    ''' with Me(0) and Me(4).
    ''' </summary>
    Public Function GetCellsFromValuePositions(ByVal myValue As Integer) As SudokuCellList
        Dim myBlock1 As New SudokuCellList
        Dim i As Integer, myPosition As Integer
        For i = 0 To myValuePositions(myValue).Count - 1
            myPosition = myValuePositions(myValue)(i)
            myBlock1.Add(Me(myPosition))
        Next i
        Return myBlock1
    End Function

    ''' <summary>
    ''' Shallow copy: the new list holds the same cell objects, but it gets index 0, type Other,
    ''' fresh empty slots and no colored cells.
    ''' </summary>
    Public Function GetCopy() As SudokuCellList
        Dim myBlock1 As New SudokuCellList
        For Each myCell1 As SudokuCell In Me
            myBlock1.Add(myCell1)
        Next
        Return myBlock1
    End Function
    ''' <summary>
    ''' The parameter hides the field of the same name. Each item of the caller's PV is used as an
    ''' index into this list.
    ''' </summary>
    Public Function GetCellsFromValuePositions(ByVal myValuePositions As PV) As SudokuCellList
        Dim myBlock1 As New SudokuCellList
        For Each i As Integer In myValuePositions
            Dim myCell As SudokuCell = Me(i)
            myBlock1.Add(myCell)
        Next

        Return myBlock1
    End Function
    ''' <summary>
    ''' Joins the cells with single spaces and no trailing space. An empty list gives "".
    ''' </summary>
    Public Function ToStringCells() As String
        Dim mystr As String = ""
        Dim i As Integer
        For i = 0 To Me.Count - 1
            mystr += Me(i).ToString
            If i < Me.Count - 1 Then
                mystr += " "
            End If
        Next i
        Return mystr
    End Function
    ''' <summary>
    ''' Columns get a letter and other types a 1-based number: column index 2 gives "Column C" and
    ''' row index 2 gives "Row 3". This is a property, not an override of Object.ToString, so it is
    ''' reached only through a SudokuCellList-typed reference.
    ''' </summary>
    Public ReadOnly Property [ToString]() As String
        Get
            Dim myStr As String
            Select Case Type
                Case SudokuCellListType.Column
                    myStr = TypeString & ALPHABET.Chars(Index)
                Case Else
                    myStr = TypeString & (Index + 1)
            End Select
            Return myStr
        End Get
    End Property

    ''' <summary>
    ''' Compares the two lists element by element, by reference and in order. The same lists in a
    ''' different order count as unequal, and two empty lists count as equal.
    ''' </summary>
    Public Overloads Shared Function Equal(ByVal myList1 As List(Of SudokuCellList), ByVal myList2 As List(Of SudokuCellList)) As Boolean
        If (myList1.Count = myList2.Count) Then
            Dim i As Integer
            For i = 0 To myList1.Count - 1
                If ((myList1(i) Is myList2(i)) = False) Then
                    Return False
                End If
            Next i
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' For each entry of myValuePosition, takes the cell at that position in myRow and asks it for
    ''' its group of type2. The result can hold one group more than once; for example, two positions
    ''' in the same block give that block twice.
    ''' </summary>
    Public Shared Function GetMatchingRCBs(ByVal myRow As SudokuCellList, ByVal myValuePosition As PV, ByVal type2 As SudokuCellListType) As List(Of SudokuCellList)
        Dim myList As New List(Of SudokuCellList)
        Dim i, j As Integer
        Dim myCell1 As SudokuCell
        For j = 0 To myValuePosition.Count - 1
            i = myValuePosition(j)
            myCell1 = myRow(i)
            myList.Add(myCell1(type2))
        Next
        Return myList
    End Function

    ''' <summary>
    ''' Builds a new Other list from b1's cells followed by b2's cells, keeping duplicates. Neither
    ''' operand is changed.
    ''' </summary>
    Public Shared Operator +(ByVal b1 As SudokuCellList, ByVal b2 As SudokuCellList) As SudokuCellList
        Dim myBlock As New SudokuCellList
        Dim i As Integer
        For i = 0 To b1.Count - 1
            myBlock.Add(b1(i))
        Next i
        For i = 0 To b2.Count - 1
            myBlock.Add(b2(i))
        Next i
        Return myBlock
    End Operator

    ''' <summary>
    ''' Reading needs a non-empty list. Writing to an empty list appends the value instead of
    ''' replacing an item.
    ''' </summary>
    Public Property LastItem() As SudokuCell
        Get
            Return Me(Me.Count - 1)
        End Get
        Set(ByVal Value As SudokuCell)
            If (Count = 0) Then
                Add(Value)
            Else
                Me(Count - 1) = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Returns the index of the first empty cell after and including myIndex. Returns -1 if none found.
    ''' </summary>
    Public Function GetNextEmptyCell(ByVal myIndex As Integer) As Integer
        ' The myIndex parameter hides the field of the same name. A start at or past Count skips
        ' the loop and returns -1.
        For i As Integer = myIndex To Me.Count - 1
            If Me(i).isEmpty Then
                Return i
            End If
        Next
        Return -1
    End Function

#Region "Stack Functions"
    ''' <summary>
    ''' The end of the list is the top of the stack, so Push appends there and Pop and Peek read the
    ''' last item. Pop and Peek need a non-empty list.
    ''' </summary>
    Public Function Pop() As SudokuCell
        Dim myCell1 As SudokuCell = Me(Me.Count - 1)
        Me.RemoveAt(Me.Count - 1)
        Return myCell1
    End Function
    Public Function Peek() As SudokuCell
        Return Me(Me.Count - 1)
    End Function
    Public Sub Push(ByVal myCell As SudokuCell)
        Me.Add(myCell)
    End Sub
#End Region

#End Region
    ''' <summary>
    ''' Union of every cell's possible values, starting from an empty PV, so an empty list gives the
    ''' empty PV.
    ''' </summary>
    Public ReadOnly Property ORPVs() As PV
        Get
            Dim myPV As New PV("")
            For Each myCell As SudokuCell In Me
                myPV = myPV Or myCell.PossibleValues
            Next
            Return myPV
        End Get
    End Property
    ''' <summary>
    ''' Intersection that starts from all values, so an empty list gives all values rather than
    ''' none.
    ''' </summary>
    Public ReadOnly Property ANDPVs() As PV
        Get
            Dim myPV As New PV(PV.NewTypeEnum.All)
            For Each myCell As SudokuCell In Me
                myPV = myPV And myCell.PossibleValues
            Next
            Return myPV
        End Get
    End Property


    ''' <summary>
    ''' Keeps this list's order and returns each empty cell that mySuppliedList does not contain.
    ''' </summary>
    Public ReadOnly Property EmptyCellsNotInList(ByVal mySuppliedList As SudokuCellList) As SudokuCellList
        Get
            Dim myList As New SudokuCellList
            For Each myCell As SudokuCell In Me
                If myCell.isEmpty Then
                    If mySuppliedList.Contains(myCell) = False Then
                        myList.Add(myCell)
                    End If
                End If
            Next
            Return myList
        End Get
    End Property
    ''' <summary>
    ''' Sorts in place into row-major order using Compare.
    ''' </summary>
    Public Sub SortCells()
        Dim b As Comparison(Of SudokuCell) = New System.Comparison(Of SudokuCell)(AddressOf Compare)
        Me.Sort(b)
    End Sub
    Private Shared Function Compare(ByVal x As SudokuCell, ByVal y As SudokuCell) As Integer
        If x Is Nothing Then
            If y Is Nothing Then
                ' Si les 2 sont nulles on considere qu'il sont égaux
                Return 0
            Else
                ' Nulle au plus petit
                Return -1
            End If
        Else
            If y Is Nothing Then
                ' Nulle au plus petit
                Return 1
            Else
                ' Row-major key: row 2, column 3 gives 21, which sorts after row 1, column 8 (17).
                ' The key assumes nine columns.
                Dim x1 As Integer = (x.IROW * 9) + x.ICOL
                Dim y1 As Integer = (y.IROW * 9) + y.ICOL

                If x1 > y1 Then Return 1
                If x1 = y1 Then Return 0
                If x1 < y1 Then Return -1
            End If
        End If

    End Function

End Class
