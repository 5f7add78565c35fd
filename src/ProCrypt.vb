Option Strict Off
Option Explicit On

'
' PROCRYPT - Crypto
'

Class ProCrypt

    Private c64 As String 'contains 64 different characters to be used in the scrambling
    Private myBytes() As Integer 'bytes to be encoded or decoded

    Public Sub New()
        'note you can change the order of the characters in c64, but once
        'set, you cannot change it; if you do, decryption will fail
        '
        c64 = "c2fk&oKr@zCAaF9HqL6PSZe8G!t#m*Nn3iy5BxY?XhVg7%djpwM4QuWJEbRsvUTD"

    End Sub

    Public Sub encode(ByVal myText As String)
        'Create an array (myBytes) for the myText, converting each character in myText
        'to corresponding "byte" number, 0-255.
        '
        Dim size, iChr As Integer
        size = myText.Length
        ReDim myBytes(size - 1)
        For iChr = 0 To size - 1
            myBytes(iChr) = Asc(myText(iChr))
        Next
        print_array()
    End Sub

    Public Sub print_array()
        '
        'This sub builds a listing of the contents of the myBytes array. This is here if you want to
        'look at the myBytes array. It's not essential.
        '
        Dim MyResults As String, i, size As Integer
        MyResults = "myBytes = "

        size = myBytes.Length
        For i = 0 To size - 1
            MyResults = MyResults & " " & myBytes(i) & " "
        Next
    End Sub


    Public Function decode() As String
        'Decode bytes into string
        '

        Try
            Dim size, iChr As Integer
            size = myBytes.Length

            decode = ""
            For iChr = 0 To size - 1
                decode = decode & Chr(myBytes(iChr))
            Next
        Catch
            Return Nothing

        End Try

    End Function

    Public Sub shuffle()
        'This sub scrambles the bytes in myBytes.

        Dim size As Integer 'stores the size of the arrays
        Dim i As Integer 'current element in the array
        Dim c1 As Integer 'index of the element to swap with
        Dim j As Integer
        Dim byte1, byte2, byte3, byte4 As Byte
        Dim CCHHRR As String
        Dim newByte1, newByte2, newByte3, newByte4 As Integer

        'set size equal to the number of elements in the array
        size = myBytes.Length

        CCHHRR = ""
        If size >= 4 Then
            For i = 0 To size - 4 Step 4
                CCHHRR = CCHHRR & i & ", "
                byte1 = myBytes(i)
                byte2 = myBytes(i + 1)
                byte3 = myBytes(i + 2)
                byte4 = myBytes(i + 3)
                newByte1 = 1 * byte1 + 3 * byte3
                newByte2 = 1 * byte2 + 3 * byte4
                newByte3 = 2 * byte1 + 7 * byte3
                newByte4 = 2 * byte2 + 7 * byte4
                myBytes(i) = newByte1
                myBytes(i + 1) = newByte2
                myBytes(i + 2) = newByte3
                myBytes(i + 3) = newByte4
            Next
        End If
        print_array()
        For i = 0 To size - 1

            'take a number from the character table
            c1 = Asc(c64(i Mod (c64.Length)))

            'c1 Mod size gives an index that works for arrays of any size
            c1 = c1 Mod size

            'Swap the bytes
            j = myBytes(i)

            myBytes(i) = myBytes(c1)
            myBytes(c1) = j

        Next
        print_array()


    End Sub

    Public Sub unshuffle()
        '
        Dim size As Integer 'stores the size of the arrays
        Dim i As Integer 'current element in the array
        Dim c1 As Integer 'index of the element to swap with
        Dim j As Integer
        Dim byte1, byte2, byte3, byte4 As Integer
        Dim CCHHRR As String
        Dim newByte1, newByte2, newByte3, newByte4 As Integer

        size = myBytes.Length


        print_array()

        'Undo the swaps in reverse order
        For i = size - 1 To 0 Step -1

            'take a number from the character table
            c1 = Asc(c64(i Mod (c64.Length)))

            'c1 Mod size gives an index that works for arrays of any size
            c1 = c1 Mod size

            'Swap the bytes back
            j = myBytes(c1)
            myBytes(c1) = myBytes(i)
            myBytes(i) = j

        Next
        print_array()

        'CRYPTO4
        CCHHRR = ""
        If size >= 4 Then
            For i = size - size Mod 4 - 4 To 0 Step -4
                CCHHRR = CCHHRR & i & ", "
                byte1 = myBytes(i)
                byte2 = myBytes(i + 1)
                byte3 = myBytes(i + 2)
                byte4 = myBytes(i + 3)

                newByte1 = 7 * byte1 + -3 * byte3
                newByte2 = 7 * byte2 + -3 * byte4
                newByte3 = -2 * byte1 + 1 * byte3
                newByte4 = -2 * byte2 + 1 * byte4

                myBytes(i) = newByte1
                myBytes(i + 1) = newByte2
                myBytes(i + 2) = newByte3
                myBytes(i + 3) = newByte4
            Next
        End If
        print_array()

    End Sub

    Public Function bytes2text() As Object
        '
        '    This function prepares myBytes for writing. It takes each number in the
        '    myBytes array and converts it to two numbers, 0-63.
        '    These two numbers are interpreted as an "index" to the c64 string. The
        '    resulting characters are then scrambled.
        '
        Dim i, c, size, k As Integer
        Dim c1, c2, m As Char
        Dim sText As String = ""
        size = myBytes.Length
        If (size >= 4) Then

            For i = 0 To size - 1

                c = myBytes(i)

                c1 = c64(Int(c / 64))
                c2 = c64(c Mod 64)
                sText = sText & c1 & c2

            Next

        End If

        size = sText.Length
        For i = 0 To size - 1

            k = Asc(c64(i Mod c64.Length))
            k = k Mod size

            m = sText(i)
            sText = StringInsert(sText, i, sText(k))
            sText = StringInsert(sText, k, m)

        Next
        '
        Return sText
    End Function

    'String inserter for bytes2text
    Private Function StringInsert(ByVal myString As String, ByVal i As Integer, ByVal myChar As Char) As String

        Dim sBefore As String = ""
        If myString = "" Then Return ""
        If i = 0 Then
            sBefore = "" 'Nothing before
        Else
            sBefore = myString.Substring(0, i)
        End If

        Dim sAfter As String = ""
        If i >= myString.Length - 1 Then
            sAfter = "" 'Nothing after
        Else
            sAfter = myString.Substring(i + 1, myString.Length - i - 1)
        End If

        Dim sString As String = sBefore & myChar & sAfter
        Return sString

    End Function

    Public Sub text2bytes(ByVal myText As String)
        'This sub unscrambles the text. It then
        'takes each two characters in myText and converts them back into a
        'number for the myBytes array.
        '
        Dim i, c, d, e, size, k As Integer
        Dim g As String
        Dim c1 As Char
        '
        size = myText.Length

        For i = size - 1 To 0 Step -1

            k = Asc(c64(i Mod c64.Length))
            k = k Mod size
            c1 = myText(k)
            myText = StringInsert(myText, k, myText(i))
            myText = StringInsert(myText, i, c1)

        Next
        '
        myText = myText.Replace("-", "")
        myText = myText.Replace(" ", "")

        g = ""
        size = myText.Length
        ReDim myBytes((size / 2) - 1)
        '
        If size >= 4 Then

            For i = 0 To size - 1 Step 2

                c1 = myText(i)

                c = c64.IndexOf(c1)

                c1 = myText(i + 1)
                '
                d = c64.IndexOf(c1)

                e = 64 * c + d

                myBytes(i / 2) = e

            Next

        End If
        print_array()

    End Sub


    Public Function encrypt(ByVal myText As String) As String
        'Output an encryted string

        encode(myText)
        shuffle()
        Return bytes2text()

    End Function

    Public Function decrypt(ByVal myText As String) As String
        'Return decrypted string

        'Remove garbage
        myText = myText.Replace(vbLf, "")
        myText = myText.Replace(vbCr, "")
        myText = myText.Replace(" ", "")

        'Decrypt
        text2bytes(myText)
        unshuffle()
        Return decode()

    End Function

End Class
