''' <summary>
''' Runs self-checks and timing loops over the Sudoku pieces: candidate sets (PV), the board and its
''' cells, the linked-node board (DL_Board) and its solver, the puzzle generator, each solving
''' method, the full solver and the string encryptor. The test routine calls them in sequence,
''' printing a header before each, and most checks compare a string rendering of state before and
''' after an operation through Debug.Assert. DL_Test_SetupBoard loads one fixed puzzle that the
''' board and DL tests share, and TestFolder finds the XML puzzles used by Method_Test and
''' Solve_Test. Timing routines divide the elapsed seconds by the loop count, so each printed figure
''' is a per-call average.
''' </summary>
Module ModuleTest


    '*******************************************************************************************************************************************
    '*******************************************************************************************************************************************
    '*******************************************************************************************************************************************
    Public Sub Encryption_Test()
        ' The instance made here is replaced by the New on the next assignment, so only the second
        ' one is used.
        Dim objEncrypt As New ProCrypt
        Dim strEncrypted As String
        Dim strDecrypted As String

        objEncrypt = New ProCrypt()
        ' Round trip: whatever encrypt produces must decrypt back to the same plain text, or the
        ' assertion below fires.
        strEncrypted = objEncrypt.encrypt("sampleuser1")
        Debug.Print("Encrypted=" & strEncrypted)
        strDecrypted = objEncrypt.decrypt(strEncrypted)
        Debug.Print("Decrypted=" & strDecrypted)
        Debug.Assert(strDecrypted = "sampleuser1", "Encrypt and then decrypt failed")

        Debug.Print("+++++++++++++++++++++++++++++")

        ' Fixed ciphertext that was not made by encrypt in this run, so the check below tests that
        ' decrypt accepts input from a separate encoder.
        Dim cEncrypted As String = "uo3H4qFFsiFSMJKoH%9KKrmKZsKjjHkHKUHoFHxrKKUF99h%sFk@2KsCKrCro@uxH2Tr"
        Dim cDecrypted As String = objEncrypt.decrypt(cEncrypted)
        Debug.Print("Decrypted=" & cDecrypted)
        Debug.Assert(cDecrypted = "sample.user@mail.example", "Failed to decrypt a string that was encrypted in php.")
    End Sub
    '*******************************************************************************************************************************************
    '*******************************************************************************************************************************************
    '*******************************************************************************************************************************************
    Public Sub Gen_Test()

        Dim NumberOfPuzzles As Integer = 10
        Dim strFileName As String
        ' The generator is built once and reused, so every GenerateAndSave call in the loop goes
        ' to the same "Puzzles2" target.
        Dim myGen As New SudokuGenerator2("Puzzles2", NumberOfPuzzles)
        Dim start_time As Double
        Dim elapsedtime As Double
        Dim endtime As Double = DateAndTime.Timer
        Debug.Print("Attempting to generate " & NumberOfPuzzles & " puzzles")
        For i As Integer = 0 To NumberOfPuzzles - 1
            ' Each attempt is timed on its own, so the printed time covers one generation and
            ' save.
            start_time = DateAndTime.Timer


            ' An empty or Nothing result means no puzzle was saved on this attempt; the loop keeps
            ' going instead of stopping.
            strFileName = myGen.GenerateAndSave()
            elapsedtime = DateAndTime.Timer - start_time
            If String.IsNullOrEmpty(strFileName) Then
                Debug.Print("Normal Failure to Generate a puzzle; Time=" & Format(elapsedtime, "#0.000000000") & _
                    ", failure may occur if directory is full")
            Else
                Debug.Print(strFileName & "; Time=" & Format(elapsedtime, "#0.000000000"))
            End If
        Next i
    End Sub

    '*******************************************************************************************************************************************
    '*******************************************************************************************************************************************
    '*******************************************************************************************************************************************
    Public Sub Board_Test()
        Dim myBoard As New SudokuBoard
        Dim cTestString As String
        Dim cTestBoard As String

        ' Snapshot of the empty board's game-rule candidates, used as the reference for both
        ' checks.
        cTestString = myBoard.ToStringPVsGameRules
        ' Setting and then clearing one cell must leave every candidate set exactly as it was,
        ' including those of the cell's row, column and box peers.
        myBoard.Cell(0, 0).CellValue = "1"
        myBoard.Cell(0, 0).Clear()
        cTestBoard = myBoard.ToStringPVsGameRules
        Debug.Assert(cTestString.Equals(cTestBoard), "SudokuBoard: Clear failed!")

        myBoard = New SudokuBoard
        ' Fresh board, so the reference string again describes a completely empty grid.
        cTestString = myBoard.ToStringPVsGameRules
        DL_Test_SetupBoard(myBoard)
        ' ClearAll after loading the shared puzzle must give the same rendering as a board that
        ' was never filled.
        myBoard.ClearAll()
        cTestBoard = myBoard.ToStringPVsGameRules
        Debug.Assert(cTestString.Equals(cTestBoard), "SudokuBoard: ClearAll failed!")

    End Sub
    '*******************************************************************************************************************************************
    '*******************************************************************************************************************************************
    '*******************************************************************************************************************************************

    '*******************************************************************************************************************************************
    '*******************************************************************************************************************************************
    '*******************************************************************************************************************************************
    Public Sub test()
        ' Loads the shared Globals before any test runs, so every later routine sees the same
        ' settings.
        Globals = SudokuGlobals.Get()
        'PV Test and time program
        Debug.Print(vbCrLf & "PV_Test ========================================")
        ' The order below runs the cheap unit checks first and the file-based method and solver
        ' checks later; DL_Test appears twice, so its checks run twice.
        PV_Test()
        Debug.Print(vbCrLf & "PV_Time ========================================")
        PV_Time()

        'SudokuBoard Class 
        Debug.Print(vbCrLf & "Board_Test ========================================")
        Board_Test()

        'DL_Board Class
        Debug.Print(vbCrLf & "DL_Test ========================================")
        DL_Test()
        Debug.Print(vbCrLf & "DL_Time ========================================")
        DL_Time()

        'Generator
        Debug.Print(vbCrLf & "Gen_Test ========================================")
        Gen_Test()

        'SudokuCell
        Debug.Print(vbCrLf & "Cell_Test ========================================")
        Cell_Test()

        'DL_Dancer Class
        Debug.Print(vbCrLf & "DL_Test ========================================")
        DL_Test()

        'Solution Methods
        Debug.Print(vbCrLf & "Method_Test ========================================")
        Method_Test()
        'Solving
        Debug.Print(vbCrLf & "Solve_Test ========================================")
        Solve_Test()

        Debug.Print(vbCrLf & "Encryption ========================================")
        Encryption_Test()

        Debug.Print(vbCrLf & "==================== End ====================")
    End Sub

    '*******************************************************************************************************************************************
    '*******************************************************************************************************************************************
    '*******************************************************************************************************************************************
    Public Sub PV_Test()
        ' Candidate sets are written as ascending digit strings; cNum1Not is the complement of
        ' cNum1 within 1 to 9, since 12378 plus 4569 covers every digit once.
        Dim cNum1 As String = "12378"
        Dim cNum2 As String = "1237"
        Dim cNum3 As String = "123578"
        Dim cNum1Not As String = "4569"

        ' An empty string must give an empty set that renders as an empty string.
        Dim pv1 As New PV("")
        Debug.Assert(pv1.ToString.Equals(""), "PV.New(""""), Failed!")

        'Testing PV.Add
        pv1 = pv1.Add(cNum1)
        Debug.Assert(pv1.ToString.Equals(cNum1), "PV.Add, Failed!")

        'Testing the PV.Not
        pv1 = New PV(cNum1)
        ' Not gives the complement over 1 to 9: from 12378 the missing digits are 4, 5, 6 and 9.
        Dim pv1NotTestString As String = (Not pv1).ToString
        Debug.Assert(pv1NotTestString.Equals(cNum1Not), "PV.Not, Failed!")

        'Testing the PV.Count
        Debug.Assert(pv1.Count = cNum1.Length, "PV.Count, Failed!")

        'Testing the PV.Remove and Add
        pv1 = New PV(cNum1)
        ' Remove returns a new set and leaves pv1 unchanged: the Add check below expects 8 still
        ' present, giving 123578 rather than 12357.
        Debug.Assert(pv1.Remove("8").ToString.Equals(cNum2), _
            "PV.Remove(""8""), Failed!, pv.Remove(""8"").ToString = " & pv1.Remove(8).ToString)
        ' Adding 5 to the unchanged 12378 slots it into ascending order, giving 123578.
        Debug.Assert(pv1.Add("5").ToString.Equals(cNum3), _
            "PV.Add(""5""), Failed! pv.Add(""5"").ToString = " & pv1.Add(5).ToString)

        'Testing the PV.Contains
        pv1 = New PV(cNum1)
        ' 0 is never a member because the digits run from 1 to 9; 5 is simply absent from 12378.
        Debug.Assert(pv1.Contains("0") = False, "pv.Contains(""0"") = false failed!")
        Debug.Assert(pv1.Contains("1") = True, "pv.Contains(""1"") = true failed!")
        Debug.Assert(pv1.Contains("5") = False, "pv.Contains(""5"") = false failed!")

        'Testing PV.Or, AND, Xor
        Dim pv2 As New PV("1234")
        ' With pv1 = 12378 and pv2 = 1234: Or is the union 123478, And the common part 123, Xor
        ' the digits in only one set, 4 from pv2 plus 7 and 8 from pv1, giving 478.
        Debug.Assert((pv1 Or pv2).ToString.Equals("123478"), "OR Failed!")
        Debug.Assert((pv1 And pv2).ToString.Equals("123"), "AND Failed!")
        Debug.Assert((pv1 Xor pv2).ToString.Equals("478"), "XOR Failed!")

        'Testing PV.Item
        Debug.Assert(pv1.Item(0) = 0, "pv.Item(0)) = 0 Failed!")
        ' The asserts expect Item(n) to return the zero-based digit of the n-th member in
        ' ascending order: in 12378 member 3 is the digit 7, so Item(3) is 6.
        Debug.Assert(pv1.Item(1) = 1, "pv.Item(1)) = 1 Failed!")
        Debug.Assert(pv1.Item(2) = 2, "pv.Item(2)) = 2 Failed!")
        Debug.Assert(pv1.Item(3) = 6, "pv.Item(3)) = 6 Failed!")
    End Sub
    '*******************************************************************************************************************************************
    '*******************************************************************************************************************************************
    '*******************************************************************************************************************************************
    Private Sub PV_Time()
        Dim lmyBoolean As Boolean
        Dim x As Integer
        Dim pv1 As PV
        Dim pv2 As PV
        Dim pv3 As PV
        Dim cString As String
        Dim myTime As Double
        Dim myDouble As Double

        ' Each block takes the Timer value in seconds before and after 100000 calls and divides by
        ' the count, so the printed figure is seconds per call.
        myDouble = DateAndTime.Timer()
        For x = 1 To 100000
            pv1 = New PV(PV.NewTypeEnum.All)
        Next x
        myTime = (DateAndTime.Timer - myDouble) / 100000
        Debug.Print("                Time for PV.New=" & Format(myTime, "#0.000000000"))

        myDouble = DateAndTime.Timer
        pv1 = New PV(PV.NewTypeEnum.All)
        For x = 1 To 100000
            lmyBoolean = pv1.Contains("9")
        Next x
        myTime = (DateAndTime.Timer() - myDouble) / 100000
        Debug.Print("           Time for PV.Contains=" & Format(myTime, "#0.000000000"))

        myDouble = DateAndTime.Timer()
        pv1 = New PV(PV.NewTypeEnum.All)
        For x = 1 To 100000
            ' Measures only the cost of assigning the PV variable, as a baseline for the other
            ' figures.
            pv3 = pv1
        Next x
        myTime = (DateAndTime.Timer() - myDouble) / 100000
        Debug.Print("                Time for PV.Get=" & Format(myTime, "#0.000000000"))

        myDouble = DateAndTime.Timer()
        pv1 = New PV(PV.NewTypeEnum.All)
        pv2 = New PV(PV.NewTypeEnum.None)
        For x = 1 To 100000
            ' And with an empty set always yields an empty set, so this times the operator itself
            ' rather than the size of its result.
            pv3 = pv2 And pv1
        Next x
        myTime = (DateAndTime.Timer() - myDouble) / 100000
        Debug.Print("                Time for PV.And=" & Format(myTime, "#0.000000000"))

        myDouble = DateAndTime.Timer()
        pv1 = New PV(PV.NewTypeEnum.All)
        pv2 = New PV(PV.NewTypeEnum.None)
        For x = 1 To 100000
            ' pv2 is set up but not used here; only ToString of the full set is timed.
            cString = pv1.ToString
        Next x
        myTime = (DateAndTime.Timer() - myDouble) / 100000
        Debug.Print("           Time for PV.Tostring=" & Format(myTime, "#0.000000000"))
    End Sub
    '*******************************************************************************************************************************************
    '*******************************************************************************************************************************************
    '*******************************************************************************************************************************************
    Private Sub DL_Test()
        ' The SudokuBoard holds the puzzle cells; the DL_Board built from it keeps the linked-node
        ' view that the later checks compare against it.
        Dim myBoard As New SudokuBoard
        Dim myDL_Board As DL_Board
        Dim x As Integer, y As Integer
        Dim myBoardString As String, myMatrixString As String
        Dim mySolution As String
        Dim myActualSolution As String

        'This is the Populates the Board in Worldview
        DL_Test_SetupBoard(myBoard)

        'Create and populate the Links class
        myDL_Board = New DL_Board(myBoard)
        ' h is the root column header; printing its left neighbour's j shows that the header ring
        ' was linked when the board was built.
        Debug.Print("h.left.j=" & CStr(myDL_Board.h.Left.j))

        'Print the board to the Debug Window
        Debug.Print(vbCrLf & "===== myBoard.ToString =====")
        myBoardString = myBoard.ToString
        Debug.Print(myBoardString)

        'Print the links to the Debug Window
        Debug.Print(vbCrLf & "===== myDL_Board.ToString =====")
        myMatrixString = myDL_Board.ToString
        Debug.Print(myMatrixString)

        'Print of the Full Boards - As PV's
        Debug.Print(vbCrLf & "===== myDL_Board.ToStringPVs =====")
        Dim myPVMatrixString As String = myDL_Board.ToStringPVs
        Debug.Print(myPVMatrixString)

        'Set a PV Postion to a number 1 at Cell(0,0)
        Debug.Print(vbCrLf & "===== Setting Cell(0,0) = 1 =====")
        ' The third argument is a zero-based digit, so 0 places the number 1 in Cell(0,0).
        myDL_Board.SetValue(0, 0, 0)
        Dim myMatrixString01 As String = myDL_Board.ToString
        Debug.Print(myMatrixString01)

        'Print of the Full Boards - As PV's
        Dim myPVMatrixString01 As String = myDL_Board.ToStringPVs
        Debug.Print(myPVMatrixString01)

        'Check that the links for the Toroid structure are correct
        Debug.Print(vbCrLf & "===== Checking Structure =====")
        ' After SetValue the header ring, the node links, the column sizes and the per-cell row
        ' counts must all still be consistent.
        Debug.Assert(DL_CheckStructure(myDL_Board) = True, "Matrix Structure is incorrect!")

        'Remove number 1 from PV Cell(0,0), the board should be same as start of the test
        Debug.Print(vbCrLf & "===== Clearing Cell(0,0) =====")
        ' Clearing the value placed above must undo SetValue exactly, which the assertion that
        ' follows checks through the candidate rendering.
        myDL_Board.ClearValue(0, 0)
        Dim myMatrixString02 As String = myDL_Board.ToString
        Debug.Print(myMatrixString02)

        Dim myPVMatrixString02 As String = myDL_Board.ToStringPVs
        Debug.Print(myPVMatrixString02)

        'Check that the board has returned to it start position
        Debug.Assert(myPVMatrixString.Equals(myPVMatrixString02), "Clearing the Cell(0,0) failed!")

        'Remove number 8 from PV Cell(0,2), but it doesn't exist anymore in a Game Rule PV
        Debug.Print(vbCrLf & "===== Clearing Cell(0,2) =====")
        ' Cell(0,2) holds a starting value in the shared puzzle; the new rendering becomes the
        ' reference for the post-solve check further down.
        myDL_Board.ClearValue(0, 2)
        myMatrixString02 = myDL_Board.ToString
        Debug.Print(myMatrixString02)

        myPVMatrixString02 = myDL_Board.ToStringPVs
        Debug.Print(myPVMatrixString02)

        'Solve the Board and compare solutions
        Debug.Print(vbCrLf & "===== myBoard.ToStringSolved =====")
        ' Solve is expected to write its answer into myBoard, which the next line reads back as
        ' digit rows.
        myDL_Board.Solve(True)
        myActualSolution = myBoard.ToStringSolved
        Debug.Print(myActualSolution)

        'The expected solution
        mySolution = "153984762" & vbCrLf
        mySolution &= "842736159" & vbCrLf
        mySolution &= "697512834" & vbCrLf
        mySolution &= "238671495" & vbCrLf
        mySolution &= "974325618" & vbCrLf
        mySolution &= "516849327" & vbCrLf
        mySolution &= "765493281" & vbCrLf
        mySolution &= "381257946" & vbCrLf
        mySolution &= "429168573" & vbCrLf

        Debug.Assert(myActualSolution.Equals(mySolution), "DL_Dancer: Solve Failed!")

        Debug.Print(vbCrLf & "===== This is the final position after solving =====")
        myMatrixString02 = myDL_Board.ToStringPVs
        Debug.Print(myMatrixString02)
        Debug.Print(vbCrLf & "===== This is initial position =====")
        Debug.Print(myPVMatrixString02)
        ' Solve must undo every placement it tried, so the candidate rendering after solving
        ' equals the one taken just before Solve.
        Debug.Assert(myMatrixString02.Equals(myPVMatrixString02), "DL_Dancer: Board not returned to it's starting position!")

        ' The full solution again, entered cell by cell below so both boards can be compared after
        ' every single placement.
        Dim myPuzzle(8) As String
        myPuzzle(0) = "153984762"
        myPuzzle(1) = "842736159"
        myPuzzle(2) = "697512834"
        myPuzzle(3) = "238671495"
        myPuzzle(4) = "974325618"
        myPuzzle(5) = "516849327"
        myPuzzle(6) = "765493281"
        myPuzzle(7) = "381257946"
        myPuzzle(8) = "429168573"

        'Generate the Board Cells and PVs
        myBoard.ClearAll()
        ' The DL_Board is rebuilt from the emptied board, so it starts with no values placed.
        myDL_Board = New DL_Board(myBoard)

        'Add all the numbers to the Board
        For x = 0 To 8
            For y = 0 To 8
                ' The same digit goes into both representations, so after each step their
                ' candidate renderings must match.
                myBoard.Cell(x, y).CellValue = CStr(myPuzzle(x)(y))
                ' Val turns the digit character into 1 to 9 and subtracting 1 gives the zero-based
                ' index SetValue takes, e.g. '5' becomes 4.
                myDL_Board.SetValue(x, y, CInt(Val(myPuzzle(x)(y))) - 1)
                ' The Boolean result is ignored here; any link fault still prints its diagnostic
                ' to the Debug window.
                DL_CheckStructure(myDL_Board)
                Debug.Assert(myBoard.ToStringPVsGameRules.Equals(myDL_Board.ToStringPVs), "Add Failed")
            Next y
        Next x


        'Remove all the numbers from the Board
        For x = 0 To 8
            For y = 0 To 8
                ' Cells are cleared in the same row-major order they were filled, and both boards
                ' must agree after every removal.
                myBoard.Cell(x, y).Clear()
                myDL_Board.ClearValue(x, y)
                DL_CheckStructure(myDL_Board)
                ' Both renderings are printed before the assertion, so a mismatch can be compared
                ' side by side in the Debug window.
                If myBoard.ToStringPVsGameRules.Equals(myDL_Board.ToStringPVs) = False Then
                    Debug.Print("myBoard.ToStringPVsGameRules")
                    Debug.Print(myBoard.ToStringPVsGameRules)
                    Debug.Print("myDL_Board.ToStringPVs")
                    Debug.Print(myDL_Board.ToStringPVs)
                End If
                Debug.Assert(myBoard.ToStringPVsGameRules.Equals(myDL_Board.ToStringPVs), "Remove Failed")

            Next y
        Next x
    End Sub

    '*******************************************************************************************************************************************
    '*******************************************************************************************************************************************
    '*******************************************************************************************************************************************
    Private Sub DL_Time()
        Dim x As Integer
        Dim myDouble As Double
        Dim myTime As Double

        Dim myBoard As New SudokuBoard

        'This is the Populates the Board in Worldview
        DL_Test_SetupBoard(myBoard)
        Dim myDL_Board As New DL_Board(myBoard)


        'Solve()
        myDouble = DateAndTime.Timer
        ' Solve runs 1000 times on the same DL_Board, which works only because each Solve returns
        ' the node structure to its starting position.
        For x = 1 To 1000
            myDL_Board.Solve(True)
        Next x
        myTime = (DateAndTime.Timer - myDouble) / 1000
        Debug.Print("         myDL_Board.Solve(True)=" & Format(myTime, "#0.000000000"))

        'ClearAll()
        myDouble = DateAndTime.Timer
        ' The figure covers ClearAll plus the refill of the SudokuBoard, since both run inside the
        ' timed loop.
        For x = 1 To 1000
            myDL_Board.ClearAll()
            DL_Test_SetupBoard(myBoard)
        Next x
        myTime = (DateAndTime.Timer - myDouble) / 1000

        Debug.Print("          myDL_Board.ClearAll()=" & Format(myTime, "#0.000000000"))

        'SetValue() & DL_Board.ClearValue()
        myDL_Board.ClearAll()
        DL_Test_SetupBoard(myBoard)
        myDouble = DateAndTime.Timer
        ' Each iteration places and then removes the same value, so the structure is the same at
        ' the start of every pass.
        For x = 1 To 1000
            myDL_Board.SetValue(0, 0, 0)
            myDL_Board.ClearValue(0, 0)
        Next x
        myTime = (DateAndTime.Timer - myDouble) / 1000
        Debug.Print("   myDL_Board.SetValue(0, 0, 0)=" & Format(myTime, "#0.000000000"))


        'doevents
        myDL_Board.ClearAll()
        DL_Test_SetupBoard(myBoard)
        myDouble = DateAndTime.Timer
        ' DoEvents is timed as a reference cost for processing pending window messages.
        For x = 1 To 1000
            Application.DoEvents()
        Next x
        myTime = (DateAndTime.Timer - myDouble) / 1000
        Debug.Print("         Application.DoEvents()=" & Format(myTime, "#0.000000000"))

    End Sub
    '*******************************************************************************************************************************************
    '*******************************************************************************************************************************************
    '*******************************************************************************************************************************************
    Public Sub DL_Test_SetupBoard(myBoard As SudokuBoard)
        ' Rows of the puzzle as nine-character strings read left to right; each must hold exactly
        ' nine characters, or the indexing below goes past its end.
        Dim myPuzzle(8) As String
        Dim myCharacter As Char
        Dim x As Integer
        Dim y As Integer

        myPuzzle(0) = "003900760"
        myPuzzle(1) = "040006009"
        myPuzzle(2) = "607010004"
        myPuzzle(3) = "200670090"
        myPuzzle(4) = "004305600"
        myPuzzle(5) = "010049007"
        myPuzzle(6) = "700090201"
        myPuzzle(7) = "300200040"
        myPuzzle(8) = "029008500"

        'Populate the board with the puzzle
        For x = 0 To 8
            For y = 0 To 8
                myCharacter = myPuzzle(x)(y)
                ' A "0" marks an empty cell and clears it; any other digit becomes a given value.
                If CStr(myCharacter) = "0" Then
                    myBoard.Cell(x, y).Clear()
                Else
                    myBoard.Cell(x, y).CellValue = CStr(myCharacter)
                    ' Givens are flagged as starting values so they are told apart from numbers
                    ' placed later.
                    myBoard.Cell(x, y).isStartingValue = True
                End If
            Next
        Next
    End Sub

    '*******************************************************************************************************************************************
    '*******************************************************************************************************************************************
    '*******************************************************************************************************************************************
    Public Function DL_CheckStructure(myMatrix As DL_Board) As Boolean
        ' Checks the DL_Board links in three passes: the header ring, each column's vertical ring
        ' and size, then the node count of every cell; it returns False at the first broken link
        ' and True when all pass.
        Dim myNode As DL_Node
        Dim myStart As DL_Column
        Dim myEnd As DL_Column
        Dim foundh As Boolean = False
        Dim x As Integer
        Dim y As Integer
        Dim z As Integer
        Dim count As Integer
        Dim myBoardNode As DL_Node
        Dim myCellNode As DL_Node

        'Scan the column headers and check that h is reached
        'The bounds of the check will be Column A to Column h and then back to Column A
        X = 0
        ' With no root header there is nothing to walk, so the check fails at once.
        If myMatrix.h Is Nothing Then
            Debug.Print("myMatrix.h is nothing.")
            Return False
        End If
        myEnd = myMatrix.h
        ' The walk starts at the first column after the root and should reach the root before
        ' coming back to where it started.
        myStart = CType(myMatrix.h.Right, DL_Column)

        myNode = myStart
        ' The step counter stops the walk after about 1000 moves if the right links form a loop
        ' that never passes the root.
        Do
            'Solution should be found before reaching myMatrix.h
            If myNode Is myEnd Then
                foundh = True
                Exit Do
            End If

            ' A missing right link means the ring is broken, so the walk cannot go on.
            If myNode.Right Is Nothing Then
                Debug.Print("Column(" & myNode.ToString & ").Right is nothing.")
                Return False
            End If
            myNode = myNode.Right
            X = X + 1
        Loop Until (myNode Is myStart) Or (x > 1000)

        ' A missing root is only reported here; the later passes still run and decide the result.
        If foundh = False Then
            Debug.Print("h not found in solution.")
        End If

        'Check the Link structure of all the columns
        'x is the # of nodes in the board
        'count is the # of nodes in the column
        X = 0
        ' Columns are visited right to left, from the root's left neighbour round until the root
        ' comes back.
        myStart = CType(myEnd.Left, DL_Column)
        Do Until myStart Is myEnd
            myCellNode = myStart.Down
            count = 0

            ' Parses as (myStart Is myCellNode) = False, so the walk goes down the column until it
            ' returns to the header.
            Do While myStart Is myCellNode = False

                'Check the Links for the Cell
                If myCellNode.Down Is Nothing Then
                    Debug.Print("Node(" & myCellNode.ToString & ").Down is nothing.")
                    Return False
                End If

                If myCellNode.Up Is Nothing Then
                    Debug.Print("Node(" & myCellNode.ToString & ").Up is nothing.")
                    Return False
                End If

                If myCellNode.Left Is Nothing Then
                    Debug.Print("Node(" & myCellNode.ToString & ").Left is nothing.")
                    Return False
                End If

                If myCellNode.Right Is Nothing Then
                    Debug.Print("Node(" & myCellNode.ToString & ").Right is nothing.")
                    Return False
                End If
                If myCellNode.Column Is Nothing Then
                    Debug.Print("Node(" & myCellNode.ToString & ").Column is nothing.")
                    Return False
                End If
                ' x counts nodes across all columns, while count below counts those in the current
                ' column only.
                X = X + 1

                'Calculate the Number of nodes in the column
                myCellNode = myCellNode.Down
                ' A total above 4000 nodes is taken as a down ring that never returns to its
                ' header, and the check stops.
                If x > 4000 Then
                    Debug.Print("x is greater than 4000")
                    Return False
                End If
                count = count + 1
            Loop

            'Check the Size
            If myStart.Size <> count Then
                ' The column's stored Size must equal the number of nodes actually linked below
                ' it, e.g. 3 nodes walked but Size 4 fails.
                Debug.Print("The Size of Column " & myStart.Name() & "is " & myStart.Size & ". It should be " & count)
                Return False
            End If

            ' Moving left keeps the walk going in the same direction as the starting step.
            myStart = CType(myStart.Left, DL_Column)
        Loop

        'Check all the Cells in the board have 9 nodes
        For X = 0 To 8
            ' Each of the 81 cells has 9 possible digits, each either marked free or present as a
            ' node linked under the cell.
            For Y = 0 To 8
                Dim countFree As Integer = 0
                Dim countIncludes As Integer = 0
                For Z = 0 To 8

                    ' The three-index default property of the board gives the entry for cell (X,
                    ' Y) and zero-based digit Z.
                    If myMatrix(X, Y, Z).IsFree = True Then countFree = countFree + 1
                Next Z

                'Get the First Cell in the board
                myBoardNode = myMatrix.Cell(X, Y)

                'Page through all the cell's nodes and count
                myCellNode = myBoardNode.Down
                ' The cell's nodes form a ring through Down links that starts and ends at the node
                ' Cell returns.
                Do Until myCellNode Is myBoardNode
                    countIncludes = countIncludes + 1
                    myCellNode = myCellNode.Down
                Loop

                ' Free and linked must add up to 9: 4 free plus 5 linked passes, 4 plus 4 fails.
                If (countFree + countIncludes) <> 9 Then
                    Debug.Print("The number of Free rows is " & CStr(countFree) & " and the number of includes rows is " & CStr(countIncludes))
                    Return False
                End If
            Next Y
        Next X

        ' Reached only when every header, node and cell check passed.
        Return True
    End Function
    '*******************************************************************************************************************************************
    '*******************************************************************************************************************************************
    '*******************************************************************************************************************************************
    Public Sub Cell_Test()
        Dim myCell As New SudokuCell

        'Test isEmpty
        myCell.CellValue = ""
        ' An empty string value must count as empty and not as filled.
        Debug.Assert(myCell.IsEmpty = True, "SudokuCell.isEmpty method failed!")
        Debug.Assert(myCell.IsFilled = False, "SudokuCell.isFilled method failed!")
    End Sub
    '*******************************************************************************************************************************************
    '*******************************************************************************************************************************************
    '*******************************************************************************************************************************************
    Public Sub Solve_Test()
        ' Each file below is paired with the method expected as the hardest one the full solver
        ' needs for that puzzle.
        Globals = SudokuGlobals.Get()
        Solve_Test_Method("naked_single.xml", SolutionMethodEnum.NakedSingle_3x3)
        Solve_Test_Method("hidden_single.xml", SolutionMethodEnum.HiddenSingle_3x3)
        Solve_Test_Method("naked_pair.xml", SolutionMethodEnum.NakedPair_3x3)
        Solve_Test_Method("hidden_pair.xml", SolutionMethodEnum.HiddenPair_3x3)
        Solve_Test_Method("intersection.xml", SolutionMethodEnum.Intersection)

        Solve_Test_Method("xwing.xml", SolutionMethodEnum.XWing)

        Solve_Test_Method("xywing.xml", SolutionMethodEnum.XYWing)
        Solve_Test_Method("naked_chain.xml", SolutionMethodEnum.NakedChain)
        Solve_Test_Method("xyzwing.xml", SolutionMethodEnum.XYZWing)
        Solve_Test_Method("rectangle1.xml", SolutionMethodEnum.UniqueRectangle1)
        Solve_Test_Method("rectangle2.xml", SolutionMethodEnum.UniqueRectangle2)
        Solve_Test_Method("hidden_chain.xml", SolutionMethodEnum.HiddenChain)
        Solve_Test_Method("swordfish.xml", SolutionMethodEnum.SwordFish)
        Solve_Test_Method("jellyfish.xml", SolutionMethodEnum.JellyFish)

        Solve_Test_Method("coloring.xml", SolutionMethodEnum.Coloring)

        Solve_Test_Method("forcing_chain.xml", SolutionMethodEnum.ForcingChain)
    End Sub
    '*******************************************************************************************************************************************
    '*******************************************************************************************************************************************
    '*******************************************************************************************************************************************
    Private Sub Solve_Test_Method(myPuzzleFile As String, myDifficulty As Integer)
        ' Puzzle files are looked up in the Test folder found by TestFolder.
        Dim cPuzzleFile As String = TestFolder() & "\" & myPuzzleFile

        Dim mySudokuBoard As New SudokuBoard
        Dim mySudokuStep As SudokuStep
        Dim cError As Integer

        'Read the file
        mySudokuBoard.ReadFile(cPuzzleFile)

        'Give it to the solver
        Dim mySolver As New SudokuSolver(mySudokuBoard, Nothing)

        'Solve
        mySudokuStep = mySolver.EliminateAll()

        ' A Nothing step, or a step whose MaxDifficulty differs from the expected method, sets
        ' cError to 0, which turns into False and fires the assertion; a match gives 1, which
        ' turns into True.
        If mySudokuStep Is Nothing OrElse mySudokuStep.MaxDifficulty <> myDifficulty Then
            cError = 0
        Else
            cError = 1
        End If

        Debug.Assert(cError, myPuzzleFile & " - EliminateAll - Failed!")
        Debug.Print(myPuzzleFile & " - ElmininateAll Succeeded!")
    End Sub
    '*******************************************************************************************************************************************
    '*******************************************************************************************************************************************
    '*******************************************************************************************************************************************

    Public Sub Method_Test()
        Dim mySudokuBoard As SudokuBoard
        Dim mySudokuMethod As ISudokuSolutionMethod
        Dim cFileName As String
        Dim mySudokuBoard2 As SudokuBoard

        'See how quickly we can read many files
        Dim mySudokuTimerBig As New SudokuTimer
        Dim mySudokuTimerEach As SudokuTimer
        Dim i As Integer
        ' Reads the same file 100 times to measure parsing; the timer started when it was created,
        ' so dividing by 100 gives the average for one read.
        For i = 1 To 100
            cFileName = TestFolder() & "\naked_single.xml"
            mySudokuBoard2 = New SudokuBoard
            mySudokuBoard2.ReadFile(cFileName)
        Next i
        mySudokuTimerBig.StopTimer()
        mySudokuTimerEach = mySudokuTimerBig / 100
        mySudokuTimerEach.PrintTimer("mySudokuBoard.ReadFile", 30)

        'Create a board and a method to test
        mySudokuBoard = New SudokuBoard

        'NakedSingle
        mySudokuMethod = New MethodNakedSingle(mySudokuBoard)
        ' Each method object is built on a placeholder board; Method_Test_Method swaps in a
        ' freshly read board on every pass.
        Method_Test_Method(100, "naked_single.xml", mySudokuMethod)

        'HiddenSingle
        mySudokuMethod = New MethodHiddenSingle(mySudokuBoard)
        Method_Test_Method(100, "hidden_single.xml", mySudokuMethod)

        'NakedPair
        mySudokuMethod = New MethodNakedPair(mySudokuBoard)
        Method_Test_Method(100, "naked_pair.xml", mySudokuMethod)

        'HiddenPair
        mySudokuMethod = New MethodHiddenPair(mySudokuBoard)
        Method_Test_Method(100, "hidden_pair.xml", mySudokuMethod)

        'Intersection
        mySudokuMethod = New MethodIntersection(mySudokuBoard)
        Method_Test_Method(100, "intersection.xml", mySudokuMethod)

        'X-Wing
        mySudokuMethod = New MethodXWing(mySudokuBoard)
        Method_Test_Method(100, "xwing.xml", mySudokuMethod)

        'XY-Wing
        mySudokuMethod = New MethodXYWing(mySudokuBoard)
        Method_Test_Method(100, "xywing.xml", mySudokuMethod)

        'Naked Chain
        mySudokuMethod = New MethodNakedChain(mySudokuBoard)
        Method_Test_Method(100, "naked_chain.xml", mySudokuMethod)

        'XYZ-Wing
        mySudokuMethod = New MethodXYZWing(mySudokuBoard)
        Method_Test_Method(100, "xyzwing.xml", mySudokuMethod)

        'Unique Rectangle 1
        mySudokuMethod = New MethodRectangle1(mySudokuBoard)
        Method_Test_Method(100, "rectangle1.xml", mySudokuMethod)

        'Unique Rectangle 2
        mySudokuMethod = New MethodRectangle2(mySudokuBoard)
        Method_Test_Method(100, "rectangle2.xml", mySudokuMethod)

        'Hidden Chain
        mySudokuMethod = New MethodHiddenChain(mySudokuBoard)
        Method_Test_Method(100, "hidden_chain.xml", mySudokuMethod)

        'Swordfish
        mySudokuMethod = New MethodSwordfish(mySudokuBoard)
        Method_Test_Method(100, "swordfish.xml", mySudokuMethod)

        'Jellyfish
        mySudokuMethod = New MethodJellyfish(mySudokuBoard)
        Method_Test_Method(100, "jellyfish.xml", mySudokuMethod)

        'Coloring
        mySudokuMethod = New MethodColoring(mySudokuBoard)
        Method_Test_Method(100, "coloring.xml", mySudokuMethod)

        'Forcing Chain
        mySudokuMethod = New MethodForcingChains(mySudokuBoard)
        Method_Test_Method(100, "forcing_chain.xml", mySudokuMethod)
    End Sub

    '*******************************************************************************************************************************************
    '*******************************************************************************************************************************************
    '*******************************************************************************************************************************************
    Private Sub Method_Test_Method(ByVal nTimes As Integer, _
        myPuzzleFile As String, myMethod As ISudokuSolutionMethod)
        Dim mySudokuBoard As SudokuBoard
        Dim mySudokuStep As SudokuStep
        Dim i As Integer
        Dim usedMemoryBefore As Long
        Dim usedMemoryAfter As Long

        'Clear memory
        Debug.Print(vbCr) 'Force memory to show up in test window
        ' Collecting before measuring keeps garbage left from earlier tests out of the starting
        ' memory figure.
        System.GC.Collect()
        usedMemoryBefore = System.GC.GetTotalMemory(False)

        ' The timer starts on creation, so it covers the file reads as well as the eliminations.
        Dim mySudokuTimer As New SudokuTimer

        ' The name is widened to a full path once, before the loop.
        myPuzzleFile = TestFolder() & "\" & myPuzzleFile

        'Loop nTimes
        For i = 1 To nTimes

            'Create a new board each time, so that there will be many PV objects created
            mySudokuBoard = New SudokuBoard
            ' A fresh board per pass means new cell and candidate objects each time, so the memory
            ' figure reflects what the method and boards allocate.
            mySudokuBoard.ReadFile(myPuzzleFile)

            'Give the same solution method each board
            myMethod.SudokuBoard = mySudokuBoard
            myMethod.HasBeenExecuted = False 'Allows use of the same MethodSolution class again - doesn't force garbage collection
            ' Each board must give at least one elimination from this method, or the assertion
            ' fires.
            mySudokuStep = myMethod.EliminateNext
            Debug.Assert(mySudokuStep Is Nothing = False, "mySudokuStep for " & myMethod.Name & "  is nothing")
        Next i

        'Print how long it took to eliminate I times. ()
        mySudokuTimer.StopTimer()
        ' Dividing by nTimes turns the total into the average time for one read plus one
        ' elimination.
        mySudokuTimer /= nTimes
        Debug.Print(CStr((mySudokuTimer.GetTimerString(myMethod.Name & "=", 30))))
        ' Releasing the locals before collecting lets that garbage be reclaimed, so the after
        ' figure counts only what is still reachable.
        mySudokuTimer = Nothing
        mySudokuBoard = Nothing
        mySudokuStep = Nothing
        System.GC.Collect()
        usedMemoryAfter = System.GC.GetTotalMemory(False)
        ' The difference between the two collected totals is printed as the memory attributed to
        ' this method.
        Debug.Print("Total Memory used is: " & usedMemoryAfter & _
            ", Memory used for " & myMethod.Name & " is " & usedMemoryAfter - usedMemoryBefore)

    End Sub
    '*******************************************************************************************************************************************
    '*******************************************************************************************************************************************
    '*******************************************************************************************************************************************
    Public Function TestFolder() As String
        Dim cTestFolder As String
        cTestFolder = CurDir()
        ' Removing "\bin\Debug" moves from the build output folder up to the project folder, e.g.
        ' C:\proj\bin\Debug becomes C:\proj and then C:\proj\Test.
        cTestFolder = cTestFolder.Replace("\bin\Debug", "")
        ' When the current folder has no "\bin\Debug", the Test folder is simply looked for under
        ' the current folder.
        cTestFolder &= "\Test"
        Return cTestFolder
    End Function


End Module
