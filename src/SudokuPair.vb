' Holds a list of cells, normally two, along with a candidate set. It can test whether another
' group holds the same two cells, or whether its own two cells carry equal candidates.
Option Strict On
Public Class SudokuPair
    Inherits List(Of SudokuCell)

    Public PossibleValues As PV

    Public Function AreCellsSame(ByVal myPair As SudokuPair) As Boolean
        AreCellsSame = False
        ' True only when both groups have exactly two entries and hold the very same cell objects
        ' in the same order, so the same cells listed in reverse order do not match.
        If Me.Count = 2 And myPair.Count = 2 AndAlso (Me(0) Is myPair(0) And Me(1) Is myPair(1)) Then
            Return True
        End If
    End Function

    Public Function isPair() As Boolean
        isPair = False
        If Me.Count = 2 Then
            ' A missing cell leaves the result False. Otherwise the two cells must have equal
            ' PossibleValues, compared with Equals.
            If Me(0) Is Nothing Or Me(1) Is Nothing Then
            Else
                If Me(0).PossibleValues.Equals(Me(1).PossibleValues) Then
                    Return True
                End If
            End If
        End If
    End Function

    Public ReadOnly Property ToString As String
        Get
            Dim rtnString As String = ""
            For Each mySudokuCell As SudokuCell In Me
                ' Joins each cell's text with single spaces; TrimEnd drops the trailing one, so an
                ' empty group yields an empty string.
                rtnString = rtnString & mySudokuCell.ToString & " "
            Next
            rtnString = rtnString.TrimEnd(CChar(" "))
            Return rtnString
        End Get
    End Property

End Class
