''' <summary>
''' Holds a set of Sudoku digits 1 to 9 as a 9-bit mask in an Int16, where bit i stands for
''' LegalCharacters(i), so digit 5 is bit 4. Constructors and the private Set overloads build masks
''' from chars, strings or bit indices. And, Or, Xor and Not act as intersection, union, symmetric
''' difference and complement of the sets. As a structure it is copied on assignment, so Add and
''' Remove return new values, and callers assign the result back. Text, counting, indexing and
''' enumeration all walk the bits from low to high.
''' </summary>
Public Structure PV
    Private myPossibleValues As Int16
    Private Shared LEGAL_CHARACTERS As String = "123456789"
    ''' <summary>
    ''' 511 is 2^9 - 1, the mask holding all nine digits.
    ''' </summary>
    Private Shared ALL_POSSIBLES As Int16 = 511 'all 9 bits set to 1
    Public Enum NewTypeEnum
        All
        None
    End Enum
    Public Sub New(ByVal myType As NewTypeEnum)
        myPossibleValues = 0
        If myType = NewTypeEnum.All Then myPossibleValues = ALL_POSSIBLES
    End Sub

    Public Function GetEnumerator() As System.Collections.IEnumerator
        Return New Enumerator(Me)
    End Function

    ''' <summary>
    ''' Enumerates the bit indices of the digits present, as boxed Int16 values, not the digit
    ''' characters; {2,5} yields 1 then 4.
    ''' </summary>
    Public Class Enumerator
        Implements System.Collections.IEnumerator

        Private myPVs As PV
        Private i As Int16

        Public Sub New(ByVal argPVs As PV)
            myPVs = argPVs
            Reset()
        End Sub

        Public ReadOnly Property Current() As Object Implements System.Collections.IEnumerator.Current
            Get
                ' Before the first MoveNext, i is -1, so Current is Nothing.
                If i < 0 Then Return Nothing
                Return i
            End Get
        End Property

        ''' <summary>
        ''' Advances i to the next set bit and returns True, or returns False once i passes 8.
        ''' </summary>
        Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
            MoveNext = False
            Do
                i += 1
                If (myPVs.myPossibleValues And (1 << i)) Then Return True
            Loop Until i > 8   ' Number of PVs
        End Function

        Public Sub Reset() Implements System.Collections.IEnumerator.Reset
            i = -1
        End Sub

    End Class       ' End Class Enumerator

    Public Shared ReadOnly Property LegalCharacters() As String
        Get
            Return LEGAL_CHARACTERS
        End Get
    End Property

    ''' <summary>
    ''' True only for a one-character string found in LegalCharacters; Nothing and "" give False.
    ''' </summary>
    Public Shared Function isLegal(ByVal sChar As String) As Boolean
        Dim bLegalValue As Boolean

        bLegalValue = False

        If Not String.IsNullOrEmpty(sChar) AndAlso sChar.Length = 1 AndAlso LegalCharacters.Contains(sChar) Then
            bLegalValue = True
        End If

        Return bLegalValue
    End Function

    ''' <summary>
    ''' Builds the digits in ascending order by shifting the mask right. Mask 18, bits 1 and 4,
    ''' gives "25", and an empty set gives an empty string.
    ''' </summary>
    Public ReadOnly Property ToString() As String
        Get
            Dim sText As String = ""
            Dim iBit As Int16
            Dim i As Int16 = myPossibleValues
            iBit = 0
            While i > 0
                If (i And 1) Then
                    sText &= LegalCharacters(iBit)
                End If
                i >>= 1
                iBit += 1
            End While
            Return sText
        End Get
    End Property

    ''' <summary>
    ''' Lays the nine digits out as three lines of three, with a space between columns and a blank
    ''' for each missing digit.
    ''' </summary>
    Public ReadOnly Property ToStringLong() As String
        Get
            Dim sText As String = ""

            For i As Integer = 0 To LegalCharacters.Length - 1
                If i Mod 3 <> 0 Then
                    sText &= " "
                Else
                    If (i <> 0) Then sText &= vbNewLine
                End If
                If (myPossibleValues And (1 << i)) Then
                    sText &= LegalCharacters(i)
                Else
                    sText &= " "
                End If
            Next
            Return sText
        End Get
    End Property

    ''' <summary>
    ''' Both numeric Set overloads replace the whole mask with the single bit i.
    ''' </summary>
    Private Overloads Sub [Set](ByVal i As Int16)
        myPossibleValues = (1 << i)
    End Sub
    Private Overloads Sub [Set](ByVal i As Integer)
        myPossibleValues = (1 << i)
    End Sub
    ''' <summary>
    ''' Only '1' to '9' set a bit, with '1' as bit 0; other chars leave the mask as it was.
    ''' </summary>
    Private Overloads Sub [Set](ByVal c As Char)
        Dim i As Int16
        i = Convert.ToInt16(c)
        If i >= Asc("1") And i <= Asc("9") Then [Set](i - Asc("1"))
    End Sub
    ''' <summary>
    ''' Clears the mask, then ORs in each digit of s. Other characters are ignored, so "3a3" gives
    ''' {3}, and Nothing gives an empty set.
    ''' </summary>
    Private Overloads Sub [Set](ByVal s As String)
        Dim i As Int16
        Dim sChar As Char
        myPossibleValues = 0
        If s Is Nothing Then Exit Sub

        For Each sChar In s
            i = Convert.ToInt16(sChar)
            If i >= Asc("1") And i <= Asc("9") Then
                myPossibleValues = myPossibleValues Or (1 << (i - Asc("1")))
            End If
        Next
    End Sub
    Public Overloads Function Contains(ByVal sChar As Char) As Boolean
        Contains = False
        If myPossibleValues And (1 << (AscW(sChar) - Asc("1"))) Then Return True
    End Function
    ''' <summary>
    ''' Only the first character is tested; an empty string gives False.
    ''' </summary>
    Public Overloads Function Contains(ByVal sChar As String) As Boolean
        Dim c As Char
        If sChar.Length >= 1 Then
            c = sChar(0)
            Return Me.Contains(c)
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' These overloads take a bit index, not a digit, so Contains(0) tests digit 1.
    ''' </summary>
    Public Overloads Function Contains(ByVal i As Int16) As Boolean
        Contains = False
        If (myPossibleValues And (1 << (i))) Then Return True
    End Function
    Public Overloads Function Contains(ByVal i As Integer) As Boolean
        Contains = False
        If (myPossibleValues And (1 << (i))) Then Return True
    End Function

    ''' <summary>
    ''' Counts set bits by shifting the mask right until it reaches zero.
    ''' </summary>
    Public ReadOnly Property Count() As Integer
        Get
            Count = 0
            Dim i As Int16 = myPossibleValues
            While i > 0
                If i And 1 Then Count += 1
                i >>= 1
            End While
        End Get
    End Property

    ''' <summary>
    ''' Returns the bit index of the iIndex-th digit present, counting from zero, or -1 if there are
    ''' fewer. For {2,5,9}, Item(1) is 4.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal iIndex As Integer) As Integer
        Get
            Dim iCount As Int16 = 0
            For i As Int16 = 0 To LegalCharacters.Length - 1
                If ((myPossibleValues) And (1 << i)) Then
                    If iCount = iIndex Then Return i
                    iCount = iCount + 1
                End If
            Next
            Return -1
        End Get
    End Property
    ''' <summary>
    ''' Removes each character in turn, so "27" drops both 2 and 7.
    ''' </summary>
    Public Overloads Function Remove(ByVal sVal As String) As PV
        Remove = Me
        For Each c As Char In sVal
            Remove = Remove.Remove(c)
        Next
    End Function
    ''' <summary>
    ''' Non-digit chars return the set unchanged.
    ''' </summary>
    Public Overloads Function Remove(ByVal sVal As Char) As PV
        Remove = Me
        If PV.isLegal(sVal) Then
            Dim BitVal As New PV(sVal)
            Remove.myPossibleValues = myPossibleValues And Not BitVal.myPossibleValues
        End If
    End Function
    ''' <summary>
    ''' The numeric Remove overloads take a bit index, so Remove(0) drops digit 1.
    ''' </summary>
    Public Overloads Function Remove(ByVal iVal As Int16) As PV
        Return New PV(NewTypeEnum.None) With {.myPossibleValues = myPossibleValues And Not (1 << iVal)}
    End Function
    Public Overloads Function Remove(ByVal iVal As Integer) As PV
        Return New PV(NewTypeEnum.None) With {.myPossibleValues = myPossibleValues And Not (1 << iVal)}
    End Function
    Public Overloads Function Add(ByVal s As String) As PV
        Add = Me
        For Each c As Char In s
            Add = Add.Add(c)
        Next
    End Function
    ''' <summary>
    ''' VB subtracts before shifting, so this shifts by i - 49. 49 is the code of '1', so '1' sets
    ''' bit 0.
    ''' </summary>
    Public Overloads Function Add(ByVal c As Char) As PV
        Add = Me
        Dim i As Int16 = AscW(c)
        If i >= Asc("1") And i <= Asc("9") Then
            Add.myPossibleValues = myPossibleValues Or (1 << i - 49)
        End If
    End Function
    Public Overloads Function Add(ByVal iVal As Int16) As PV
        Add = Me
        Add.myPossibleValues = myPossibleValues Or (1 << iVal)
    End Function
    Public Overloads Function Add(ByVal iVal As Integer) As PV
        Add = Me
        Add.myPossibleValues = myPossibleValues Or (1 << iVal)
    End Function
    Public Sub New(ByVal c As Char)
        [Set](c)
    End Sub

    Public Sub New(ByVal s As String)
        [Set](s)
    End Sub

    Public Sub New(ByVal i As Int16)
        [Set](i)
    End Sub
    Public Sub New(ByVal i As Integer)
        [Set](i)
    End Sub

    Public Shared Operator And(ByVal b1 As PV, ByVal b2 As PV) As PV
        ' Bitwise AND
        Return New PV(NewTypeEnum.None) With {.myPossibleValues = b1.myPossibleValues And b2.myPossibleValues}
    End Operator

    Public Shared Operator Or(ByVal b1 As PV, ByVal b2 As PV) As PV
        ' Bitwise OR
        Return New PV(NewTypeEnum.None) With {.myPossibleValues = b1.myPossibleValues Or b2.myPossibleValues}
    End Operator

    Public Shared Operator Xor(ByVal b1 As PV, ByVal b2 As PV) As PV
        'Bitwise XOR or exclusive or operation
        Return New PV(NewTypeEnum.None) With {.myPossibleValues = b1.myPossibleValues Xor b2.myPossibleValues}
    End Operator

    Public Shared Operator =(ByVal b1 As PV, ByVal b2 As PV) As Boolean
        ' Assert that the members are the same by default
        Return b1.myPossibleValues = b2.myPossibleValues
    End Operator

    Public Shared Operator <>(ByVal b1 As PV, ByVal b2 As PV) As Boolean
        ' Assert that the members are different by default
        Return b1.myPossibleValues <> b2.myPossibleValues
    End Operator

    ''' <summary>
    ''' Complements within the nine legal bits only, so Not {1,2} is {3,...,9}.
    ''' </summary>
    Public Shared Operator Not(ByVal b1 As PV) As PV
        ' One's complement (or bitwise complement) 
        Dim myPV As New PV(PV.NewTypeEnum.All)
        myPV.myPossibleValues = myPV.myPossibleValues And Not b1.myPossibleValues 'Only legal possible values
        Return myPV
    End Operator

    Public Overloads Function Equals(ByVal myPossV As PV) As Boolean
        Equals = False
        If myPossibleValues = myPossV.myPossibleValues Then Return True
    End Function

    Public Function isEmpty() As Boolean
        Return (myPossibleValues = 0)
    End Function

    Public Function isSet() As Boolean
        Return (myPossibleValues > 0)
    End Function

End Structure
