' Builds a printable HTML booklet from saved puzzle files. GetBooklet gathers the XML files in the
' difficulty folders of the chosen solution methods, randomly trims them to the requested count,
' and renders each puzzle's starting board and solved answer through a SudokuBoardPrint. New
' creates one SudokuBoard that the board control, the solver and DL_Board all use, so each file
' read into it changes what they all see. The booklet has a title page, then one puzzle per page,
' then the answers two to a page. Write saves the result to FileName and DisplayBooklet opens it.
Imports System.IO
Imports System.Timers

Public Class SudokuBooklet

    Private mySudokuSolver As SudokuSolver
    Private mySudokuBoardControl As SudokuBoardControl
    Private mySudokuBoard As SudokuBoard
    ''' <summary>
    ''' Uses the breakhere class from the stylesheet that SudokuBoardPrint writes; the P tag is left
    ''' unclosed.
    ''' </summary>
    Public Const PAGE_BREAK As String = "<P CLASS=""breakhere"">"
    ''' <summary>
    ''' Uses the 35px P.spacer class to separate two answers that share a page.
    ''' </summary>
    Public Const SPACER As String = "<P CLASS=""spacer"">"
    Private mySudokuBoardPrint As SudokuBoardPrint
    Private myTitle As String
    Private myDL_Board As DL_Board
    Private myDescription As String
    Private myPencilMarksVisible As Boolean
    Private myShowDifficulty As Boolean

    ''' <summary>
    ''' The control, the solver and DL_Board all get this same board object; GetBooklet replaces the
    ''' DL_Board for each puzzle.
    ''' </summary>
    Public Sub New()
        mySudokuBoard = New SudokuBoard
        mySudokuBoardControl = New SudokuBoardControl
        mySudokuBoardControl.SudokuBoard = mySudokuBoard
        mySudokuSolver = New SudokuSolver(mySudokuBoard, Nothing)
        myDL_Board = New DL_Board(mySudokuBoard)
    End Sub

    Public Property Title() As String
        Get
            Return myTitle
        End Get
        Set(ByVal value As String)
            myTitle = value
        End Set
    End Property

    Public Property Description() As String
        Get
            Return myDescription
        End Get
        Set(ByVal value As String)
            myDescription = value
        End Set
    End Property

    ''' <summary>
    ''' Recomputed from Title on every read; a Nothing or empty Title gives Booklet.htm, and Title
    ''' "Easy" gives DataFolder\PrintSubFolder\Easy.htm.
    ''' </summary>
    Public ReadOnly Property FileName() As String
        Get
            Dim myBookletName As String
            myBookletName = Title
            If String.IsNullOrEmpty(myBookletName) Then
                myBookletName = "Booklet"
            End If
            Return ModuleMain.Globals.DataFolder & "\" & ModuleMain.Globals.PrintSubFolder & "\" & myBookletName & ".htm"
        End Get
    End Property

    ''' <summary>
    ''' Passed to each SudokuBoardPrint, which takes its page title and file name from it.
    ''' </summary>
    Public ReadOnly Property ShortFileName() As String
        Get
            Return GetShortName(Me.FileName)
        End Get
    End Property

    ''' <summary>
    ''' Stored on the board control, where GetPossibleValuesTable reads it to choose the pencil cell
    ''' style.
    ''' </summary>
    Public Property PencilMarkMode() As PencilMarkModeEnum
        Get
            Return mySudokuBoardControl.PencilMarkMode
        End Get
        Set(ByVal value As PencilMarkModeEnum)
            mySudokuBoardControl.PencilMarkMode = value
        End Set
    End Property

    ''' <summary>
    ''' Returns Nothing when no methods are given, or when too few saved files exist (after showing
    ''' a message). Otherwise it returns the complete booklet HTML.
    ''' </summary>
    Public Function GetBooklet(ByVal mySolutionMethods As List(Of ISudokuSolutionMethod), ByVal myNumberOfPuzzles As Integer) As System.Text.StringBuilder
        Dim myStringBuilder As System.Text.StringBuilder = Nothing

        If mySolutionMethods Is Nothing OrElse mySolutionMethods.Count = 0 Then Return Nothing
        Dim myFiles As List(Of String)
        Dim myFolder As String
        Dim myRandomIndex As Integer
        myFiles = New List(Of String)
        For Each mySolutionMethod As ISudokuSolutionMethod In mySolutionMethods
            ' Files are grouped by difficulty folder, so two methods with the same Difficulty add
            ' that folder's files twice.
            myFolder = mySudokuSolver.GetDifficultyDirectory(mySolutionMethod.Difficulty)
            ' Difficulty folders that do not exist are skipped without notice.
            If My.Computer.FileSystem.DirectoryExists(myFolder) Then
                myFiles.AddRange(My.Computer.FileSystem.GetFiles(myFolder, FileIO.SearchOption.SearchTopLevelOnly, "*.xml"))
            End If
        Next
        If myFiles.Count < myNumberOfPuzzles Then
            Dim myMessage As String
            myMessage = ""
            myMessage &= "Please run the Advanced Generator."
            myMessage &= "There are an insufficient number of saved puzzles"
            myMessage &= "for the difficulty levels that you selected."
            MsgBox(myMessage)
        Else
            ' Removes random files until exactly the requested number remain: 12 files with 5
            ' wanted means 7 removals. Rnd is in [0, 1), so the index runs from 0 to Count - 1.
            Do While myFiles.Count > myNumberOfPuzzles
                myRandomIndex = Int((Rnd() * myFiles.Count))
                myFiles.RemoveAt(myRandomIndex)
            Loop
            Dim i As Integer
            Dim mySudokuFileName As String
            Dim myBookletStringFirstPage, myBookletStringAnswers As System.Text.StringBuilder
            Dim myStringBuilderPuzzlePairHTML As System.Text.StringBuilder

            Dim myMaxDifficulty As Integer
            Dim nPuzzles As Integer
            myBookletStringFirstPage = New System.Text.StringBuilder
            myBookletStringAnswers = New System.Text.StringBuilder
            nPuzzles = 0
            Dim myCaption As String
            ' Draws the remaining files in random order, so the puzzles are shuffled as well as
            ' chosen; nPuzzles numbers them from 1.
            Do While myFiles.Count > 0
                i = CInt(Int(myFiles.Count * Rnd()))
                mySudokuFileName = myFiles(i)
                myFiles.RemoveAt(i)
                nPuzzles += 1
                mySudokuBoard.ClearAll()  'clear the board - set all values to zero
                mySudokuBoard.ReadFile(mySudokuFileName)
                ' A new printer is made for each puzzle, and its constructor rewrites
                ' stylesheet.css each time.
                mySudokuBoardPrint = New SudokuBoardPrint(Me.mySudokuBoardControl, Me.ShortFileName)
                myStringBuilderPuzzlePairHTML = New System.Text.StringBuilder
                ' EliminateNext fills in candidates before the starting board is rendered.
                ' PlayMode is set because GetSudokuTableString draws pencil marks only in that
                ' mode.
                If PencilMarksVisible Then
                    mySudokuSolver.EliminateNext()
                    mySudokuBoardControl.PencilMarkVisible = True
                    mySudokuBoardControl.Mode = SudokuBoardControl.SudokuEditModeEnum.PlayMode
                Else
                    mySudokuBoardControl.PencilMarkVisible = False
                End If
                ' The starting board has to be rendered before the solve below, because the same
                ' board object is solved in place.
                myStringBuilderPuzzlePairHTML.Append(mySudokuBoardPrint.GetSudokuTableString(SudokuBoardPrint.PrintedPuzzleTypeEnum.StartingBoard))
                ' Solve the puzzle...
                myDL_Board = New DL_Board(mySudokuBoard)
                ' The answer table rendered later in this loop shows the board as left by this
                ' solve; EliminateAll supplies the step whose MaxDifficulty feeds the caption.
                myDL_Board.Solve(True)
                Dim mySudokuStep As SudokuStep
                mySudokuStep = mySudokuSolver.EliminateAll
                myStringBuilderPuzzlePairHTML.Append(vbNewLine & "<p class=""caption"">")
                If ShowDifficulty Then
                    myMaxDifficulty = mySudokuStep.MaxDifficulty
                    ' The solver renumbers its methods by their place in SolutionMethods, so a
                    ' MaxDifficulty of 3 names SolutionMethods(3).
                    myCaption = "Max Difficulty = " & mySudokuSolver.SolutionMethods(myMaxDifficulty).Name & "; "
                    myStringBuilderPuzzlePairHTML.Append(myCaption)
                End If
                myStringBuilderPuzzlePairHTML.Append("Starting Values = " & mySudokuBoard.NumberStartingValues & "</p>")
                myStringBuilderPuzzlePairHTML.Append(vbNewLine & PAGE_BREAK & vbNewLine)

                ' Despite its name, this builder collects every puzzle's heading and page, in draw
                ' order.
                myBookletStringFirstPage.Append(vbNewLine & "<p class=""heading"">Puzzle " & nPuzzles & ", ")
                myBookletStringFirstPage.Append("<a href=""" & ModuleMain.Globals.ApplicationBaseUrl & """>" &
                                                ModuleMain.Globals.ApplicationBaseUrlNoProtocol & "</a></p>")
                myBookletStringFirstPage.Append(myStringBuilderPuzzlePairHTML)


                myBookletStringAnswers.Append(vbNewLine & "<p class=""heading"">Answer for puzzle " &
                                              nPuzzles & "</p>")
                myBookletStringAnswers.Append(mySudokuBoardPrint.GetSudokuTableString(SudokuBoardPrint.PrintedPuzzleTypeEnum.Answer))
                ' Puzzles 1 and 2 share a page: answer 1 is followed by a spacer and answer 2 by a
                ' page break.
                If nPuzzles Mod 2 = 0 Then
                    myBookletStringAnswers.Append(vbNewLine & PAGE_BREAK & vbNewLine)
                Else
                    myBookletStringAnswers.Append(vbNewLine & SPACER & vbNewLine)
                End If
                ' When isVisualStudioRunning returns True, each puzzle's page is also saved to its
                ' own file.
                If isVisualStudioRunning() Then
                    WritePartialFile(myStringBuilderPuzzlePairHTML, myMaxDifficulty, nPuzzles)
                End If

            Loop
            myStringBuilder = New System.Text.StringBuilder
            ' The page top and bottom come from the last puzzle's printer, so the HTML title is
            ' taken from ShortFileName.
            myStringBuilder.Append(mySudokuBoardPrint.GetWebPageTop)
            myStringBuilder.Append(vbNewLine & "<p class=""title"">" & Title & "</p><br><br>")
            myStringBuilder.Append(vbNewLine & "<p class=""heading"">" & Description & "</p>")
            myStringBuilder.Append(vbNewLine & PAGE_BREAK & vbNewLine)
            myStringBuilder.Append(myBookletStringFirstPage)
            myStringBuilder.Append(myBookletStringAnswers)
            myStringBuilder.Append(mySudokuBoardPrint.GetWebPageBottom)

        End If
        Return myStringBuilder

    End Function

    ''' <summary>
    ''' Writes one puzzle's page to Title_n.htm in the print folder, overwriting any earlier file of
    ''' that name.
    ''' </summary>
    Private Sub WritePartialFile(ByVal myChapter As System.Text.StringBuilder, ByVal myDifficulty As Integer, ByVal iPuzzle As Integer)
        Dim iFileNumber As Integer
        iFileNumber = FreeFile()
        Dim myFileName As String
        myFileName = ModuleMain.Globals.DataFolder & "\" & ModuleMain.Globals.PrintSubFolder & "\" & Title & "_" & iPuzzle & ".htm"
        FileOpen(iFileNumber, myFileName, OpenMode.Output)
        PrintLine(iFileNumber, myChapter.ToString)
        FileClose(iFileNumber)
    End Sub

    ''' <summary>
    ''' Returns True only when GetBooklet produced a booklet, which then overwrites FileName.
    ''' </summary>
    Public Function Write(ByVal mySolutionMethods As List(Of ISudokuSolutionMethod),
                            ByVal myNumberOfPuzzles As Integer) As Boolean
        Dim isSuccess As Boolean
        Dim myStringBuilder As System.Text.StringBuilder
        myStringBuilder = GetBooklet(mySolutionMethods, myNumberOfPuzzles)
        isSuccess = False
        If Not myStringBuilder Is Nothing Then
            Dim iFileNumber As Integer
            iFileNumber = FreeFile()

            FileOpen(iFileNumber, FileName, OpenMode.Output)
            PrintLine(iFileNumber, myStringBuilder.ToString)
            FileClose(iFileNumber)
            isSuccess = True
        End If
        Return isSuccess
    End Function

    ''' <summary>
    ''' Opens the booklet with the shell's default .htm handler, but only if Write succeeded.
    ''' </summary>
    Public Sub DisplayBooklet(ByVal mySolutionMethods As List(Of ISudokuSolutionMethod),
                                ByVal myNumberOfPuzzles As Integer)
        If Write(mySolutionMethods, myNumberOfPuzzles) Then
            System.Diagnostics.Process.Start(Me.FileName)
        End If
    End Sub

    Public ReadOnly Property SudokuSolver() As SudokuSolver
        Get
            Return mySudokuSolver
        End Get
    End Property

    Public Property PencilMarksVisible() As Boolean
        Get
            Return myPencilMarksVisible
        End Get
        Set(ByVal value As Boolean)
            myPencilMarksVisible = value
        End Set
    End Property

    Public Property ShowDifficulty() As Boolean
        Get
            Return myShowDifficulty
        End Get
        Set(ByVal value As Boolean)
            myShowDifficulty = value
        End Set
    End Property
End Class
