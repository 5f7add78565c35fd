''' <summary>
''' Shared helpers for a desktop program: license and activation checks that decrypt a key with
''' ProCrypt, split it into space-separated fields with NthArg and record the results in Globals;
''' file-name and path splitting; binary, color and difficulty conversions; and hand-written string
''' routines for fields, brackets, quotes and replacement. The license routines depend on each
''' other: isActivationKeyValid writes Globals.LicenseKey in the email, computer name, date layout
''' that isLicenseValid later decrypts and checks, and the ByRef overload falls back to a new key
''' only when the stored one fails. Remove calls this class's own Replace, not the runtime's.
''' </summary>
Class ModuleUtil
    Shared Function isLicenseValid() As Boolean
        Dim MyComputerName, MyLicensedName As String
        Dim MyDate As String
        Dim myProCrypt As New ProCrypt

        'Init
        MyComputerName = UCase(My.Computer.Name)

        'Take license code and split
        ' Decrypted form: email computername expirydate
        Dim s As String = myProCrypt.decrypt(Globals.LicenseKey)
        ' Fields are split on spaces, so an email or computer name holding a space shifts the
        ' later fields; a missing field comes back as an empty string.
        Globals.Email = NthArg(s, 1, " ")
        MyLicensedName = UCase(NthArg(s, 2, " "))
        MyDate = NthArg(s, 3, " ")

        'Get expiry date
        If Not IsDate(MyDate) Then
            Globals.ExpiryDate = Date.Now.AddDays(-1)
        Else
            Globals.ExpiryDate = CDate(MyDate)
        End If

        'OK?
        If MyLicensedName = MyComputerName Then
            Globals.isLicenseValid = True
            Return True
        End If

        'Not OK
        Return False

    End Function

    ''' <summary>
    ''' Prefers the stored key: if it passes, the caller's string is overwritten with it and the new
    ''' one is ignored; otherwise the new key replaces Globals.LicenseKey and is checked, and it
    ''' stays stored even when it fails.
    ''' </summary>
    Shared Function isLicenseValid(ByRef myNewLicense As String) As Boolean

        'Check existing license
        If isLicenseValid() Then
            myNewLicense = Globals.LicenseKey
            Return True
        End If

        'Set and re-check
        Globals.LicenseKey = myNewLicense
        Return isLicenseValid()

    End Function

    ''' <summary>
    ''' The month name comes from Globals.Months by zero-based index, so March 5 of 2021 gives "5-"
    ''' &amp; Months(2) &amp; "-2021"; the result becomes the date field of the license key text
    ''' built in isActivationKeyValid.
    ''' </summary>
    Shared Function Date2String(ByVal myDate As Date) As String
        Return myDate.Day & "-" & Globals.Months(myDate.Month - 1) & "-" & myDate.Year
    End Function

    ''' <summary>
    ''' Activation key fields are email, activation date and expiry date. A key activated 10 days
    ''' ago has a limit 20 days ahead, so it passes if its expiry is also in the future; on success
    ''' it is turned into a license key bound to this computer.
    ''' </summary>
    Public Shared Function isActivationKeyValid(ByVal myActivationKey As String) As Boolean
        ' VERSION 1.1

        Dim myActivationDate, myExpiryDate As Date
        Dim myComputerName, myDecryptedKey As String
        Dim s As String
        Dim myCrypt As New ProCrypt

        Try
            'Get the current computer name
            myComputerName = UCase(My.Computer.Name)

            'Decrypt the activation key
            myDecryptedKey = myCrypt.decrypt(myActivationKey)

            'Get the email address
            Globals.Email = NthArg(myDecryptedKey, 1)

            'Get the activation date
            s = NthArg(myDecryptedKey, 2)
            ' An unreadable activation date becomes yesterday, which still passes the 30-day test,
            ' leaving the expiry date to decide.
            If IsDate(s) Then
                myActivationDate = CDate(s)
            Else
                myActivationDate = Date.Now.AddDays(-1)
            End If

            'Get the expiry date
            s = NthArg(myDecryptedKey, 3)
            If IsDate(s) Then
                myExpiryDate = CDate(s)
            Else
                myExpiryDate = Date.Now.AddDays(-1)
            End If

            'Check
            If myActivationDate.AddDays(30) > Date.Now AndAlso myExpiryDate > Date.Now Then
                'Activated for 30 days
                Globals.LicenseKey = myCrypt.encrypt(Globals.Email + " " + myComputerName + " " + Date2String(myExpiryDate))
                ' The license key stored just above holds the email, the uppercase computer name
                ' and Date2String(expiry), the layout isLicenseValid splits.
                Globals.ExpiryDate = myExpiryDate
                Globals.isLicenseValid = True
                Return True
            Else
                'Expired
                Globals.isLicenseValid = False
                ' Failure clears the email and sets the expiry to now.
                Globals.ExpiryDate = Date.Now
                Globals.Email = ""
                Return False
            End If

        Catch err As Exception
            ' Any exception thrown while decrypting or parsing ends in the same cleared state as
            ' an expired key.
            Globals.isLicenseValid = False
            Globals.ExpiryDate = Date.Now
            Globals.Email = ""
            Return False

        End Try

    End Function


    ''' <summary>
    ''' Strips everything up to the first colon, then recurses past each backslash until none is
    ''' left: "C:\a\b.txt" becomes "\a\b.txt", then "a\b.txt", then "b.txt". Only the backslash is
    ''' treated as a separator.
    ''' </summary>
    Public Shared Function GetShortName(ByVal sLongFileName As String) As String
        Dim i As Integer
        'Return just the file name from a long path (without drive designation)

        i = sLongFileName.IndexOf(":")
        If i >= 0 Then
            sLongFileName = sLongFileName.Substring(i + 1)
        End If

        i = sLongFileName.IndexOf("\")
        If i >= 0 Then
            Return GetShortName(sLongFileName.Substring(i + 1))
        Else
            Return sLongFileName
        End If

    End Function

    ''' <summary>
    ''' Returns the text before the last backslash, so "C:\a\b.txt" gives "C:\a"; a bare name with
    ''' no backslash gives the current directory instead.
    ''' </summary>
    Shared Function GetPath(ByVal sLongFileName As String) As String
        Dim i As Integer

        'Extract path from file name
        i = sLongFileName.LastIndexOf("\")
        If i >= 0 Then
            Return sLongFileName.Substring(0, i)
        Else
            Return CurDir()
        End If

    End Function

    ''' <summary>
    ''' Drops the path, then everything from the last dot: "C:\a\b.tar.gz" gives "b.tar"; a name
    ''' without a dot is returned whole.
    ''' </summary>
    Shared Function GetShortBaseFileName(ByVal sFileName As String) As String
        Dim i As Integer

        'Get just file name portion without extension
        GetShortBaseFileName = GetShortName(sFileName)

        'File name without extension
        i = GetShortBaseFileName.LastIndexOf(".")
        If i >= 0 Then
            GetShortBaseFileName = GetShortBaseFileName.Substring(0, i)
        End If

    End Function

    ''' <summary>
    ''' Writes iMaxIndex + 1 digits, most significant first, because the loop runs from 0 to
    ''' iMaxIndex inclusive: value 5 with iMaxIndex 3 gives "0101", and bits above that width are
    ''' dropped.
    ''' </summary>
    Public Shared Function BinaryString(ByVal myLong As Long, ByVal iMaxIndex As Integer) As String
        Dim s As String = ""
        Dim i As Integer

        'Convert to iMaxIndex-bit binary
        For i = 0 To iMaxIndex
            If myLong Mod 2 = 1 Then
                s = "1" & s
            Else
                s = "0" & s
            End If
            ' Int floors the halved value, shifting out the bit just written.
            myLong = Int(myLong / 2)
        Next

        Return s

    End Function

    ''' <summary>
    ''' Counts only files at the folder's top level that match the wildcard pattern, and gives 0
    ''' when the folder does not exist.
    ''' </summary>
    Public Shared Function CountFiles(ByVal myDirectory As String, Optional ByVal myExtension As String = "*.xml") As Integer
        'Return number of myExtension files in "myDirectory"
        Dim iCount As Integer = 0

        'Count
        If My.Computer.FileSystem.DirectoryExists(myDirectory) Then
            iCount = My.Computer.FileSystem.GetFiles(myDirectory, Microsoft.VisualBasic.FileIO.SearchOption.SearchTopLevelOnly, myExtension).Count
        End If

        'Return
        Return iCount

    End Function

    Public Shared Sub CreateDirectory(ByVal myDirectory As String)
        If Not My.Computer.FileSystem.DirectoryExists(myDirectory) Then
            My.Computer.FileSystem.CreateDirectory(myDirectory)
        End If
    End Sub

    ''' <summary>
    ''' Moves each channel halfway toward 255 for a lighter shade; a red of 100 becomes 100 + 77.5,
    ''' which rounds to 178 when converted for FromArgb, and alpha is fully opaque.
    ''' </summary>
    Public Shared Function HalfColor(ByVal myColor As Color) As Color
        HalfColor = Color.FromArgb(myColor.R + (255 - myColor.R) / 2, myColor.G + (255 - myColor.G) / 2, myColor.B + (255 - myColor.B) / 2)
    End Function

    ''' <summary>
    ''' Halves each channel with integer division for a darker shade, so 101 becomes 50.
    ''' </summary>
    Public Shared Function StrongColor(ByVal myColor As Color) As Color
        StrongColor = Color.FromArgb(myColor.R \ 2, myColor.G \ 2, myColor.B \ 2)
    End Function

    ''' <summary>
    ''' Only values above 1 are plural; 0 and negative counts give Singular.
    ''' </summary>
    Public Shared Function SingularOrPlural(ByVal myValue As Integer) As SingularOrPluralEnum
        If myValue > 1 Then
            Return SingularOrPluralEnum.Plural
        Else
            Return SingularOrPluralEnum.Singular
        End If
    End Function

    ''' <summary>
    ''' Maps difficulty bands to levels 0 to 4; anything unmatched, such as 0 or 10 and above, gives
    ''' 4. Traced against GetDifficultyFromSkillLevel, Easy's 2 maps to 1, Standard's 3 to 2, Hard's
    ''' 6 to 3, and both Expert's 10 and Extreme's 17 to 4.
    ''' </summary>
    Public Shared Function GetSkillLevelFromDifficulty(ByVal myDifficulty As Object) As Integer

        Select Case myDifficulty
            Case 1
                Return 0
            Case 2
                Return 1
            Case 3, 4, 5
                Return 2
            Case 6, 7, 8, 9
                Return 3
            Case Else
                Return 4

        End Select

    End Function

    ''' <summary>
    ''' Any level not listed falls out of the Select and returns the Integer default 0.
    ''' </summary>
    Public Shared Function GetDifficultyFromSkillLevel(ByVal mySkillLevel As SkillLevelEnum) As Integer
        Select Case mySkillLevel
            Case SkillLevelEnum.Easy
                Return 2
            Case SkillLevelEnum.Standard
                Return 3
            Case SkillLevelEnum.Hard
                Return 6
            Case SkillLevelEnum.Expert
                Return 10
            Case SkillLevelEnum.Extreme
                Return 17
        End Select
    End Function
    ''' <summary>
    ''' True when the running executable sits under a \bin\Debug folder.
    ''' </summary>
    Public Shared Function isVisualStudioRunning() As Boolean
        Return My.Application.Info.DirectoryPath.Contains("\bin\Debug")
    End Function

    ''' <summary>
    ''' Returns the 1-based nth field, treating a run of separators as one: in "a  b" field 2 is
    ''' "b". A missing field, or a separator that is the last character, gives "", and a leading
    ''' separator makes field 1 empty.
    ''' </summary>
    Shared Function NthArg(ByVal MyString As String, ByVal n As Integer, Optional ByVal MySep As String = " ") As String
        'This function returns the nth argument from string using MySep as separator
        '
        '4/20/98 bug fix (I hope), the code bombed out on argument n-1 for some calls...
        '
        Dim i, iLenString, iLenSep, j As Integer

        If MySep = "" Then MySep = " "
        i = 0
        iLenString = Len(MyString)
        iLenSep = Len(MySep)
        NthArg = ""

        ' For n = 1 the loop is skipped and i stays 0, so the field starts at position 1.
        Do Until n = 1
            'Look for first seperator occurance
            i = i + 1
            i = InStr(i, MyString, MySep)

            'validate first search
            Select Case i
                Case 0, Is > iLenString
                    NthArg = ""
                    Exit Function
                Case iLenString
                    If n = 2 Then
                        NthArg = ""
                    Else
                        NthArg = ""
                    End If
                    Exit Function
            End Select

            'Search for first non-separator char
            Do
                ' Steps over repeated separators so i ends on the last separator of the run.
                j = i
                i = i + iLenSep
                If Mid(MyString, i, iLenSep) <> MySep Then
                    i = j
                    Exit Do
                End If
            Loop

            'Found seperator
            n = n - 1
        Loop

        'Search for next string or end of string
        j = InStr(i + iLenSep, MyString, MySep)

        ' Both zero means n was 1 and no separator exists, so the whole string is the field. The
        ' token length below is j - i - 1.
        If j = 0 And i = 0 Then
            'Only one arg
            NthArg = MyString
        ElseIf j = 0 Then
            'return arg n
            NthArg = Right(MyString, iLenString - i + 1 - iLenSep)
        Else
            'return token
            NthArg = Mid(MyString, i + iLenSep, j - i - 1)
        End If

    End Function

    '***************************************************************************************
    '* Utilite UNTHARG
    '* Parametri:
    '*  MyString - String iz koega postaja nehaotice
    '*  n        - Indeks (ena mora biti že) Hotenega argumenta.
    '*  MySep    - Znak, s katerega smo deficirali vas argument string....
    '***************************************************************************************
    Shared Function NthArgF(ByVal MyString As String, ByVal n As Integer, Optional ByVal MySep As String = " ") As String
        'Locates appropriate element without skipping repeated separators
        Dim i, iLenString, iLenSep, j As Integer
        '
        If MySep = "" Then MySep = " "
        ' Unlike NthArg, each separator counts, so empty fields survive: in "a,,b" with "," field
        ' 2 is "" and field 3 is "b".
        i = 0
        iLenString = Len(MyString)
        iLenSep = Len(MySep)
        NthArgF = ""

        Do Until n = 1
            'Look for first seperator occurance
            i = i + 1
            i = InStr(i, MyString, MySep)
            'validate first search
            Select Case i
                Case 0, Is > iLenString
                    NthArgF = ""
                    Exit Function
                Case iLenString
                    If n = 2 Then
                        NthArgF = ""
                    Else
                        NthArgF = ""
                    End If
                    Exit Function
            End Select
            n = n - 1
        Loop

        'Search for next string or end of string
        j = InStr(i + iLenSep, MyString, MySep)

        ' The token length subtracts the full separator length, so a multi-character separator is
        ' left out of the field.
        If j = 0 And i = 0 Then
            'Only one arg (redundant)
            NthArgF = MyString
        ElseIf j = 0 Then
            'return arg n
            NthArgF = Right(MyString, iLenString - i + 1 - iLenSep)
        Else
            'return token
            NthArgF = Mid(MyString, i + iLenSep, j - i - iLenSep)
        End If

    End Function

    ''' <summary>
    ''' Each character of MyRemove is swapped for a space: "a-b_c" with "-_" gives "a b c"; an empty
    ''' MyRemove returns the text unchanged.
    ''' </summary>
    Shared Function Remove(ByVal MyString As String, ByVal MyRemove As String) As String
        'Replaces all characters in MyRemove within MyString with spaces

        Dim i As Integer
        'Init
        Remove = MyString

        For i = 1 To Len(MyRemove)
            Remove = Replace(Remove, Mid(MyRemove, i, 1), " ")
        Next

    End Function

    ''' <summary>
    ''' Keeps only bracketed parts, brackets included: "x&lt;ab&gt;y&lt;c&gt;" gives
    ''' "&lt;ab&gt;&lt;c&gt;". A left bracket sets the flag before the append below, and a right
    ''' bracket is appended explicitly because the flag is already cleared; nesting is not tracked,
    ''' so the first right bracket stops the keeping.
    ''' </summary>
    Shared Function ConstantString(ByVal MyString As String, Optional ByVal MyLeftBracket As String = "<", Optional ByVal MyRightBracket As String = ">") As String
        'Extracts all the constant text from MyString (Those inside left and right bracket)

        Dim i As Integer
        Dim s As String
        Dim Fl_Constant As Boolean

        'Init
        ConstantString = ""
        If MyLeftBracket = "" Then MyLeftBracket = "<"
        If MyRightBracket = "" Then MyRightBracket = ">"

        For i = 1 To Len(MyString)
            s = Mid(MyString, i, 1)
            If s = MyLeftBracket Then
                Fl_Constant = True
            ElseIf s = MyRightBracket Then
                Fl_Constant = False
                ConstantString = ConstantString & s
            End If
            If Fl_Constant Then ConstantString = ConstantString & s
        Next

    End Function

    ''' <summary>
    ''' Counts bracket depth through MyPosition, never below zero; in "a&lt;b&gt;c" positions 2 and
    ''' 3 are True and 4 is False. Out-of-range positions give False.
    ''' </summary>
    Shared Function InsideBrackets(ByVal MyPosition As Integer, ByVal MyString As String, Optional ByVal MyLeftBracket As String = "<", Optional ByVal MyRightBracket As String = ">") As Boolean
        'Returns True if MyPosition lies inside left and right bracket
        '
        Dim i, j As Integer
        Dim s As String
        'Init
        If MyPosition < 1 Or MyPosition > Len(MyString) Then Return False
        If MyLeftBracket = "" Then MyLeftBracket = "<"
        If MyRightBracket = "" Then MyRightBracket = ">"
        For i = 1 To MyPosition
            s = Mid(MyString, i, 1)
            If s = MyLeftBracket Then
                j = j + 1
            ElseIf s = MyRightBracket Then
                j = j - 1
                If j < 0 Then j = 0
            End If

        Next

        If j > 0 Then
            InsideBrackets = True
        Else
            InsideBrackets = False
        End If

    End Function

    ''' <summary>
    ''' Strips the quotes that open and close quoted runs and turns each doubled quote inside a run
    ''' into one: the input "ab""c" gives ab"c. Returns Object, as no type is declared.
    ''' </summary>
    Shared Function UnQuote(ByVal MyString) 'Removes all InBounds quates and doubles InBound doubles....
        Dim i, iLen As Integer
        Dim s As String
        Dim Fl_InBound As Boolean
        Dim Fl_Prev_Quote As Boolean
        'Init
        UnQuote = ""
        Fl_InBound = False
        Fl_Prev_Quote = False
        iLen = Len(MyString)
        For i = 1 To iLen
            s = Mid(MyString, i, 1)
            If s = """" Then
                If Fl_InBound Then
                    ' A quote straight after a pending one inside a run is an escaped quote;
                    ' otherwise the pending quote closes the run when a non-quote character
                    ' follows.
                    If Fl_Prev_Quote Then
                        UnQuote = UnQuote + """"
                        Fl_Prev_Quote = False
                    Else
                        Fl_Prev_Quote = True
                    End If
                Else
                    Fl_InBound = True
                End If
            Else
                If Fl_Prev_Quote Then Fl_InBound = False
                UnQuote = UnQuote + s
                Fl_Prev_Quote = False
            End If
        Next
    End Function

    ''' <summary>
    ''' Inverse of UnQuote for a single run: wraps the text in quotes and doubles each inner quote,
    ''' so a"b gives "a""b".
    ''' </summary>
    Shared Function Quote(ByVal MyString) 'Qoutes string. eases all doubles... (make a "string" visualy constant)...
        Dim i As Integer
        Dim s As String

        'Init
        Quote = """"

        For i = 1 To Len(MyString)
            s = Mid(MyString, i, 1)
            If s = """" Then
                Quote = Quote + """"""
            Else
                Quote = Quote + s
            End If
        Next

        Quote = Quote + """"
    End Function

    ''' <summary>
    ''' Case-sensitive replacement of every A with B, scanning left to right; an empty A searches
    ''' for a double quote instead, and B defaults to one space. Returns Object.
    ''' </summary>
    Shared Function Replace(ByVal MyString As String, Optional ByVal A As String = "", Optional ByVal B As String = " ")
        'Replace all instances of A with B
        Dim MyPosition, lenA, ResidualLen As Integer
        Dim Pre, Post As String
        'Init
        If A = "" Then A = """"
        lenA = Len(A)
        MyPosition = 1
        Replace = MyString

        Do Until MyPosition = 0
            'Locate
            ResidualLen = Len(Replace)
            MyPosition = InStr(MyPosition, Replace, A, vbBinaryCompare)
            If MyPosition = 0 Then
                Exit Function
            End If
            ' Leaves the count of characters after the match: in "aXbX", replacing the X at
            ' position 2 gives 4 - (1 + 2) + 1 = 2, keeping "bX".
            ResidualLen = ResidualLen - (lenA + MyPosition) + 1
            If ResidualLen < 0 Then ResidualLen = 0
            'Harvest
            Pre = Left(Replace, MyPosition - 1)
            Post = Right(Replace, ResidualLen)
            Replace = Pre + B + Post
            ' The search goes on after the inserted text, which may itself hold A.
            MyPosition = MyPosition + Len(B)
        Loop
    End Function


End Class
