''' <summary>
''' A tree of trial assignments, in which each node pairs a cell with a trial value and links to its
''' parent and to the children created by AddChildBranch. Parent links let any node walk back to the
''' root, which ToString, ToStringImplies, StartingChain and ChainCells all do. Find searches a
''' node's own subtree first and then, through FindInParent, its ancestors and their other subtrees.
''' FindCommonChain uses Find to locate the first node of one tree whose cell the other tree's
''' search also reaches.
''' </summary>
Public Class SudokuForcingChain
    Private myParentBranch As SudokuForcingChain
    Private myCell As SudokuCell
    Private myTrialCellValue As Integer
    ''' <summary>
    ''' Children are added only by AddChildBranch, so a node made by New or GetCopy starts with
    ''' none.
    ''' </summary>
    Private mySubBranches As New List(Of SudokuForcingChain)

    Public Property ParentBranch() As SudokuForcingChain
        Get
            Return myParentBranch
        End Get
        Set(ByVal Value As SudokuForcingChain)
            myParentBranch = Value
        End Set
    End Property

    Public Property Cell() As SudokuCell
        Get
            Return myCell
        End Get
        Set(ByVal Value As SudokuCell)
            myCell = Value
        End Set
    End Property

    Public Property TrialCellValue() As Integer
        Get
            Return myTrialCellValue
        End Get
        Set(ByVal Value As Integer)
            myTrialCellValue = Value
        End Set
    End Property

    ''' <summary>
    ''' Links the child in both directions: Me becomes its parent and it joins Me's children. Later
    ''' upward walks and downward searches therefore both see it.
    ''' </summary>
    Public Function AddChildBranch(ByVal myCell As SudokuCell, ByVal iTrialValue As Integer) As SudokuForcingChain
        Dim myChildBranch As New SudokuForcingChain
        myChildBranch.TrialCellValue = iTrialValue
        myChildBranch.Cell = myCell
        myChildBranch.ParentBranch = Me
        mySubBranches.Add(myChildBranch)
        Return myChildBranch
    End Function

    ''' <summary>
    ''' Walks from this node up to the root, so the cells are listed leaf first and separated by
    ''' spaces. Every node on the way needs a non-Nothing Cell. The function is declared without
    ''' Overrides, so it is reached only through a SudokuForcingChain-typed reference.
    ''' </summary>
    Public Function ToString() As String
        Dim myString As String = ""

        Dim currentChildBranch As SudokuForcingChain = Me
        Do
            myString += currentChildBranch.Cell.ToString
            If currentChildBranch.ParentBranch Is Nothing Then
                Exit Do
            End If
            currentChildBranch = currentChildBranch.ParentBranch
            myString += " "
        Loop
        Return myString
    End Function
    ''' <summary>
    ''' Each node's text is put in front while climbing, so the result reads root first. For a root
    ''' on cell A with trial 0 and a child on cell B with trial 2, calling this on the child gives
    ''' "A=x implies B=y", where x and y are the legal characters at indexes 0 and 2.
    ''' </summary>
    Public Function ToStringImplies() As String
        Dim myString As String = ""

        Dim currentChildBranch As SudokuForcingChain = Me
        Dim trial As Char
        Do
            trial = PV.LegalCharacters(currentChildBranch.TrialCellValue)
            myString = currentChildBranch.Cell.ToString + "=" + trial + myString

            If currentChildBranch.ParentBranch Is Nothing Then
                Exit Do
            End If
            currentChildBranch = currentChildBranch.ParentBranch
            myString = " implies " + myString
        Loop
        Return myString
    End Function

    ''' <summary>
    ''' The root of the tree, reached by following parent links until one is Nothing.
    ''' </summary>
    Public ReadOnly Property StartingChain() As SudokuForcingChain
        Get
            ' Return first chain.
            Dim myChildBranch As SudokuForcingChain = Me
            Do
                If myChildBranch.ParentBranch Is Nothing Then Exit Do
                myChildBranch = myChildBranch.ParentBranch
            Loop
            Return myChildBranch
        End Get
    End Property

    Public Function Find(ByVal myCell As SudokuCell) As SudokuForcingChain
        ' First, search self's children. If not found, then look at self's parent's children. (If not found, i.e. my parent is a TrialCellValue=0, then search parent's parent's children.)
        Dim myChildBranch As SudokuForcingChain = FindInSubBranch(Me, myCell)
        ' The node's own subtree includes the node itself, so a match on Me's cell returns Me.
        If myChildBranch Is Nothing Then
            myChildBranch = FindInParent(myCell)
        End If
        Return myChildBranch
    End Function
    ''' <summary>
    ''' Climbs one ancestor at a time and returns an ancestor on the cell at once. An ancestor with
    ''' more than one child has each child subtree searched, except the one just climbed out of, so
    ''' the nearest branches are searched first. Passing the root without a match returns Nothing.
    ''' </summary>
    Public Function FindInParent(ByVal myCell As SudokuCell) As SudokuForcingChain
        ' Search my parent and friends
        Dim myBranch As SudokuForcingChain = Nothing
        Dim myMySelf As SudokuForcingChain = Me
        Do Until myMySelf.ParentBranch Is Nothing
            Dim myParentSelf As SudokuForcingChain = myMySelf.ParentBranch
            If (myParentSelf.Cell Is myCell) Then
                Return myParentSelf
            ElseIf myParentSelf.SubBranches.Count > 1 Then
                'There's another branch here. Search it
                Dim iter As List(Of SudokuForcingChain).Enumerator = myParentSelf.SubBranches.GetEnumerator
                While iter.MoveNext
                    If (iter.Current Is myMySelf) = False Then
                        Dim mySibling As SudokuForcingChain = iter.Current
                        myBranch = FindInSubBranch(mySibling, myCell)
                        If myBranch Is Nothing = False Then
                            ' Exit Do leaves both the While loop and the outer loop, and the match
                            ' from the other subtree is returned.
                            Exit Do
                        End If
                    End If
                End While

            End If
            myMySelf = myParentSelf
        Loop
        Return myBranch
    End Function
    ''' <summary>
    ''' Depth-first, pre-order search: the node itself, then each child subtree in order. The first
    ''' match is returned.
    ''' </summary>
    Public Shared Function FindInSubBranch(ByVal mySubBranch As SudokuForcingChain, ByVal myCell As SudokuCell) As SudokuForcingChain
        Dim myChildBranch As SudokuForcingChain = Nothing
        If mySubBranch.Cell Is myCell Then Return mySubBranch
        For Each chain As SudokuForcingChain In mySubBranch.SubBranches
            myChildBranch = FindInSubBranch(chain, myCell)
            If myChildBranch Is Nothing = False Then Exit For
        Next
        Return myChildBranch
    End Function
    ''' <summary>
    ''' Depth-first search over this node's subtree, visiting children in order. It returns the
    ''' first node whose cell the other chain's Find reaches, searching that chain's subtree and
    ''' then its ancestors' other branches. It returns Nothing if no cell in the subtree is reached.
    ''' </summary>
    Public Function FindCommonChain(ByVal myOtherChain As SudokuForcingChain) As SudokuForcingChain
        ' Find the chain holding this cell in the list of Active/Inactive chains
        Dim myCommonChain As SudokuForcingChain = Nothing
        Dim myStartingChain As SudokuForcingChain = Me
        ' Returns this node when the other chain's tree contains its cell, else the first such
        ' node below it.
        Dim myMatchingChain As SudokuForcingChain = myOtherChain.Find(myStartingChain.Cell)

        If myMatchingChain Is Nothing = False Then
            myOtherChain = myMatchingChain
            Return myStartingChain
        End If

        For Each mysubchain As SudokuForcingChain In myStartingChain.SubBranches
            myCommonChain = mysubchain.FindCommonChain(myOtherChain)
            If myCommonChain Is Nothing = False Then
                Exit For
            End If
        Next
        Return myCommonChain
    End Function


    Public Sub New()
    End Sub
    Public ReadOnly Property SubBranches() As List(Of SudokuForcingChain)
        Get
            Return mySubBranches
        End Get
    End Property
    ''' <summary>
    ''' Shallow copy of one node: same cell, trial value and parent, but no children. The parent
    ''' does not list the copy among its children.
    ''' </summary>
    Public Function GetCopy() As SudokuForcingChain
        Dim myChain As New SudokuForcingChain
        myChain.TrialCellValue = Me.TrialCellValue
        myChain.Cell = Me.Cell
        myChain.ParentBranch = Me.ParentBranch
        Return myChain
    End Function
    ''' <summary>
    ''' Each cell is inserted at the front while climbing, so the list runs from the root down to
    ''' this node.
    ''' </summary>
    Public ReadOnly Property ChainCells() As SudokuCellList
        Get
            Dim myCells As New SudokuCellList
            Dim myChain As SudokuForcingChain = Me
            Do
                myCells.Insert(0, myChain.Cell)
                If myChain.ParentBranch Is Nothing Then Exit Do
                myChain = myChain.ParentBranch
            Loop
            Return myCells
        End Get
    End Property
End Class
