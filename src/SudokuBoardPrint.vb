' Renders the 9x9 board of a SudokuBoardControl as HTML tables styled by a generated CSS file, and
' writes, opens or prints the resulting page. Init sets the output folder and file names, creates
' the folder and writes stylesheet.css into it, so the relative stylesheet link in the page head
' resolves. GetSudokuTableString walks the 81 cells and picks a border class from each cell's
' position inside its 3x3 box. Each cell shows its value, or a nested pencil-mark table from
' GetPossibleValuesTable. Write puts one board between GetWebPageTop and GetWebPageBottom and
' saves it to FileName, and Display then opens that file. Print loads whatever is already at
' FileName into a WebBrowser, without calling Write, and the DocumentCompleted handler shows the
' print dialog.
Imports System.IO

Public Class SudokuBoardPrint

    ''' <summary>
    ''' HTML 3.2 doctype string that GetWebPageTop puts ahead of the html element.
    ''' </summary>
    Private myDocType As String
    Private myStyle As String
    Private myBody As String
    Private myTitle As String
    Private mySudokuBoardControl As SudokuBoardControl
    Private myFolder As String
    Private myPageBreak As String
    Private WithEvents myPrintDialog As PrintDialog
    Private myFileName As String
    Private myStyleFileName As String
    Private myHTML As String
    ''' <summary>
    ''' Declared WithEvents so PrintDocumentHandler receives its DocumentCompleted event; each Print
    ''' call replaces it with a new browser.
    ''' </summary>
    Private WithEvents myWebBrowser As WebBrowser

    ''' <summary>
    ''' Init runs first because it sets Folder, which the rebuilt FileName needs; only Title and
    ''' FileName then change, so the stylesheet name stays Folder\stylesheet.css whatever short name
    ''' is passed.
    ''' </summary>
    Public Sub New(ByVal mySudokuBoardControl As SudokuBoardControl, ByVal myShortFileName As String)
        Init(mySudokuBoardControl)
        Me.Title = GetShortBaseFileName(myShortFileName)
        Me.FileName = Me.Folder + "\" + Me.Title + ".htm"
        Me.Title = GetShortBaseFileName(myShortFileName)
    End Sub

    ''' <summary>
    ''' Keeps Init's defaults, so the page is written to Folder\SuDoku_Puzzle.htm.
    ''' </summary>
    Public Sub New(ByVal mySudokuBoardControl As SudokuBoardControl)
        Init(mySudokuBoardControl)
    End Sub

    Private Sub Init(ByVal mySudokuBoardControl As SudokuBoardControl)
        Me.Folder = ModuleMain.Globals.DataFolder + "\" + ModuleMain.Globals.PrintSubFolder
        Me.Title = "SuDoku_Puzzle"
        Me.FileName = Me.Folder + "\" + Me.Title + ".htm"
        Me.StyleFileName = Me.Folder + "\stylesheet.css"
        Me.SudokuBoardControl = mySudokuBoardControl
        ' The folder has to exist before WriteStyleFile writes the stylesheet into it.
        CreateDirectory(Me.Folder)
        myDocType = "<!DOCTYPE HTML PUBLIC ""-//W3C//DTD HTML 3.2//EN"">"
        myPageBreak = "<P CLASS=""breakhere"">"
        ' A relative href, which works only because the stylesheet is written to the same Folder
        ' as the page.
        myStyle = "<link href=""stylesheet.css"" rel=""stylesheet"" type=""text/css"" />"
        ' The stylesheet is regenerated and overwritten (append is False) every time an instance
        ' is constructed.
        WriteStyleFile()
    End Sub

    Private Sub WriteStyleFile()
        My.Computer.FileSystem.WriteAllText(Me.StyleFileName, GetStyleFileString, False)
    End Sub

    ''' <summary>
    ''' Builds the CSS whose class names must match those emitted by GetSudokuTableString and
    ''' GetPossibleValuesTable. Board cells are 45px and answer cells 22px. Every cell gets a thin
    ''' inner border, and a medium border on each side that faces a 3x3 box edge. With
    ''' border-collapse, neighbouring boxes then show thick lines between them.
    ''' </summary>
    Public Function GetStyleFileString() As String
        Dim myStyleSheet As String
        Dim mySuDokuTableCellWidth As Integer
        Dim myAnswerTableCellWidth As Integer
        Dim myBorderFormat As String

        myStyleSheet = ""
        mySuDokuTableCellWidth = 45
        myAnswerTableCellWidth = 22
        myBorderFormat = "medium solid blue"
        myStyleSheet &= vbNewLine & "BODY { font-family: Verdana; text-align: center; }"
        myStyleSheet &= vbNewLine & "TABLE.board { border-collapse: collapse; border: " & _
        myBorderFormat & "; margin-left:auto; margin-right:auto; text-align: center; } "
        myStyleSheet &= vbNewLine & "TABLE.answer { border-collapse: collapse; border: " & _
                    myBorderFormat & "; margin-left:auto; margin-right:auto; text-align: center; } "
        myStyleSheet &= vbNewLine & "TD { width: " & mySuDokuTableCellWidth & _
        "px; height: " & mySuDokuTableCellWidth & "px; text-align: center; padding: 0; margin: 0; }"
        ' This selector is more specific than plain TD, so its 22px size overrides the 45px one
        ' inside answer tables.
        myStyleSheet &= vbNewLine & "TABLE.answer TD {  width: " & myAnswerTableCellWidth & _
        "px; height: " & myAnswerTableCellWidth & "px; text-align: center; padding: 0; margin: 0; }"
        myStyleSheet &= vbNewLine & "TD.top-left { border: thin solid blue; border-left: " & _
        myBorderFormat & "; border-top: " & myBorderFormat & "; }"
        myStyleSheet &= vbNewLine & "TD.top { border: thin solid blue; border-top: " & _
        myBorderFormat & "; }"
        myStyleSheet &= vbNewLine & "TD.top-right { border: thin solid blue; border-top: " & _
                myBorderFormat & "; border-right: " & myBorderFormat & " ;}"
        myStyleSheet &= vbNewLine & "TD.left { border: thin solid blue; border-left: " & _
                myBorderFormat & "; }"
        myStyleSheet &= vbNewLine & "TD.middle { border: thin solid blue; }"
        myStyleSheet &= vbNewLine & "TD.right { border: thin solid blue; border-right: " & _
                myBorderFormat & "; }"
        myStyleSheet &= vbNewLine & "TD.bottom-left { border: thin solid blue; border-left: " & _
        myBorderFormat & "; border-bottom: " & myBorderFormat & "; }"
        myStyleSheet &= vbNewLine & "TD.bottom { border: thin solid blue; border-bottom: " & _
            myBorderFormat & "; }"
        myStyleSheet &= vbNewLine & "TD.bottom-right { border: thin solid blue; border-bottom: " & _
            myBorderFormat & "; border-right: " & myBorderFormat & "; }"
        myStyleSheet &= vbNewLine & "TABLE.board P { font-size: 22pt; font-family: Verdana; text-align: center; }"
        myStyleSheet &= vbNewLine & "TABLE.answer P { font-size: 12pt; font-family: Verdana; text-align: center; }"
        myStyleSheet &= vbNewLine & "P.normal {  text-decoration: none;  font-weight: normal;  }"
        myStyleSheet &= vbNewLine & "P.starting_value { color: green; font-weight: bold; }"
        ' 45 - 5 gives a 40px pencil table, so it fits inside a 45px board cell.
        myStyleSheet &= vbNewLine & "TABLE.pencil { width: " & mySuDokuTableCellWidth - 5 & "px; height: " & mySuDokuTableCellWidth - 5 & "px; } "
        myStyleSheet &= vbNewLine & "TABLE.pencil TD {  font-size: 7pt; color: gray; border: none; width: 33%; height: 33%; margin:0px; padding:0px; line-height:1em; }"
        myStyleSheet &= vbNewLine & "TD.pencil_graphic {   background-color: gray; }"
        myStyleSheet &= vbNewLine & "TD.pencil_numeric {  background-color: transparent;  }"
        myStyleSheet &= vbNewLine & "TD.pencil_unset {   }"
        ' Matches the breakhere class used by myPageBreak and by SudokuBooklet.PAGE_BREAK to start
        ' a new printed page.
        myStyleSheet &= vbNewLine & "P.breakhere {page-break-before: always; }"
        myStyleSheet &= vbNewLine & "P.spacer { height: 35px; }"
        myStyleSheet &= vbNewLine & "P.caption { font-size: 10pt; }"
        myStyleSheet &= vbNewLine & "P.heading { font-size: 12pt;}"
        myStyleSheet &= vbNewLine & "P.title { font-size: 20pt;}"
        Return myStyleSheet
    End Function

    ''' <summary>
    ''' Reads the page back from disk, so the result reflects the last Write and not the current
    ''' board; ReadAllText throws if the file has not been written yet.
    ''' </summary>
    Public Overloads Function ToString() As String
        Dim myHTML As String
        myHTML = My.Computer.FileSystem.ReadAllText(Me.FileName)
        Return myHTML
    End Function

    Public Property Title()
        Get
            Return myTitle
        End Get
        Set(ByVal value)
            myTitle = value
        End Set
    End Property

    Public Property SudokuBoardControl() As SudokuBoardControl
        Get
            Return mySudokuBoardControl
        End Get
        Set(ByVal Value As SudokuBoardControl)
            mySudokuBoardControl = Value
        End Set
    End Property

    ''' <summary>
    ''' The puzzle type only selects the table class (board or answer sizes). What each cell shows
    ''' comes from the board's current state, so an answer table needs a solved board.
    ''' </summary>
    Public Function GetSudokuTableString(ByVal myPrintedPuzzleType As PrintedPuzzleTypeEnum) As String
        Dim myBorderPosition As Integer
        Dim iCellRowType, iCellColumnType As Integer
        Dim mySudokuCellControl As SudokuCellControl
        Dim myS As String

        If myPrintedPuzzleType = PrintedPuzzleTypeEnum.StartingBoard Then
            myS = "<table class=""board"">"
        Else
            myS = "<table class=""answer"">"
        End If
        For iCellRowType = 0 To 8
            myS &= vbNewLine & "<tr>"
            For iCellColumnType = 0 To 8
                ' Position inside the 3x3 box, 0 to 8 row-major. Mod binds tighter than + and *,
                ' so row 4, column 7 gives 1*3+1 = 4 (middle), and row 2, column 3 gives 2*3+0 = 6
                ' (bottom-left).
                myBorderPosition = (iCellRowType Mod 3) * 3 + iCellColumnType Mod 3
                mySudokuCellControl = Me.SudokuBoardControl.Cell(iCellRowType, iCellColumnType)
                Select Case myBorderPosition
                    Case 0 : myS &= vbNewLine & "<td class=""top-left"">"
                    Case 1 : myS &= vbNewLine & "<td class=""top"">"
                    Case 2 : myS &= vbNewLine & "<td class=""top-right"">"
                    Case 3 : myS &= vbNewLine & "<td class=""left"">"
                    Case 4 : myS &= vbNewLine & "<td class=""middle"">"
                    Case 5 : myS &= vbNewLine & "<td class=""right"">"
                    Case 6 : myS &= vbNewLine & "<td class=""bottom-left"">"
                    Case 7 : myS &= vbNewLine & "<td class=""bottom"">"
                    Case 8 : myS &= vbNewLine & "<td class=""bottom-right"">"
                End Select
                ' isStartingValue is tested first, so a given cell always gets the green bold
                ' style rather than the normal one.
                If mySudokuCellControl.isStartingValue Then
                    myS &= "<p class=""starting_value"">" & mySudokuCellControl.CellValue & "</p>"
                ElseIf mySudokuCellControl.isFilled Then
                    myS &= "<p class=""normal"">" & mySudokuCellControl.CellValue & "</p>"
                ElseIf mySudoKuBoardControl.Mode = SudokuBoardControl.SudokuEditModeEnum.PlayMode And mySudokuCellControl.PencilMarkVisible Then
                    myS &= vbNewLine & GetPossibleValuesTable(mySudokuCellControl.PV)
                End If
                myS &= vbNewLine & "</td>"
            Next
            myS &= vbNewLine & "</tr>"
        Next
        myS &= vbNewLine & "</table>"
        Return myS
    End Function

    Public Enum PrintedPuzzleTypeEnum
        StartingBoard
        Answer
    End Enum

    ''' <summary>
    ''' Lays the candidates out as a 3x3 grid: index 0 to 8 stands for digit 1 to 9, so index 4
    ''' shows 5 in the centre. Rows open at indices 0, 3 and 6 and close at 2, 5 and 8.
    ''' </summary>
    Public Function GetPossibleValuesTable(ByVal myPV As PV) As String
        Dim myS As String
        Dim iPV As Integer
        myS = "<table class=""pencil"">"
        For iPV = 0 To 8
            If iPV Mod 3 = 0 Then
                myS &= vbNewLine & "<tr>"
            End If
            If myPV.Contains(iPV) Then
                If mySudokuBoardControl.PencilMarkMode = PencilMarkModeEnum.Graphic Then
                    ' & binds more loosely than +, so iPV + 1 is computed before concatenation
                    ' (index 0 prints "1").
                    myS &= "<td class=""pencil_graphic"">" & iPV + 1
                Else
                    myS &= "<td class=""pencil_numeric"">" & iPV + 1
                End If
            Else
                ' A non-breaking space keeps an absent candidate's cell holding its place in the
                ' grid.
                myS &= "<td class=""pencil_unset"">&nbsp;"
            End If

            myS &= vbNewLine & "</td>"
            If iPV Mod 3 = 2 Then
                myS &= vbNewLine & "</tr>"
            End If
        Next
        myS &= vbNewLine & "</table>"
        Return myS
    End Function

    Public Property FileName() As String
        Get
            Return myFileName
        End Get
        Set(ByVal Value As String)
            myFileName = Value
        End Set
    End Property

    Public Property StyleFileName() As String
        Get
            Return myStyleFileName
        End Get
        Set(ByVal Value As String)
            myStyleFileName = Value
        End Set
    End Property

    Public Property Folder() As String
        Get
            Return myFolder
        End Get
        Set(ByVal Value As String)
            myFolder = Value
        End Set
    End Property

    ''' <summary>
    ''' OpenMode.Output truncates any existing file, so every call rewrites FileName with the
    ''' starting board plus a link built from the global base URLs.
    ''' </summary>
    Public Sub Write()
        Dim iFileNumber As Integer

        iFileNumber = FreeFile()
        FileOpen(iFileNumber, Me.FileName, OpenMode.Output)
        PrintLine(iFileNumber, GetWebPageTop)
        PrintLine(iFileNumber, GetSudokuTableString(PrintedPuzzleTypeEnum.StartingBoard))
        PrintLine(iFileNumber, "<div><a href=""" & ModuleMain.Globals.ApplicationBaseUrl & """>" & ModuleMain.Globals.ApplicationBaseUrlNoProtocol & "</a></div>")
        PrintLine(iFileNumber, GetWebPageBottom)
        FileClose(iFileNumber)
    End Sub

    ''' <summary>
    ''' Leaves body and div open; the caller must append GetWebPageBottom to close them.
    ''' </summary>
    Public Function GetWebPageTop() As String
        Dim myHtml As String

        myHtml = myDocType
        myHtml &= "<html>"
        myHtml &= "<head>"
        myHtml &= "<title>" & myTitle & "</title>"
        myHtml &= myStyle
        myHtml &= "</head>"
        myHtml &= "<body><div>"
        Return myHtml
    End Function

    Public Function GetWebPageBottom() As String
        Dim myHtml As String
        myHtml = "</div></body>"
        myHtml &= "</html>"
        Return myHtml
    End Function

    Private ReadOnly Property Url() As String
        Get
            Dim myS As String
            myS = "File://" & Me.FileName
            myS = myS.Replace(" ", "%20")
            Return myS
        End Get
    End Property

    ''' <summary>
    ''' Writes first so the opened file shows the board's current state; Process.Start hands the
    ''' .htm to the shell's default handler.
    ''' </summary>
    Public Sub Display()
        Write()
        System.Diagnostics.Process.Start(Me.FileName)
    End Sub

    ''' <summary>
    ''' Loading is asynchronous, so printing happens later in PrintDocumentHandler once
    ''' DocumentCompleted fires.
    ''' </summary>
    Public Sub Print()
        myWebBrowser = New WebBrowser
        myWebBrowser.Url = New Uri(Url)

    End Sub

    ''' <summary>
    ''' The browser is disposed right after showing the print dialog; the next Print creates a fresh
    ''' one.
    ''' </summary>
    Private Sub PrintDocumentHandler(ByVal sender As Object, ByVal e As WebBrowserDocumentCompletedEventArgs) Handles myWebBrowser.DocumentCompleted

        With CType(sender, WebBrowser)
            .ShowPrintDialog()
            .Dispose()
        End With

    End Sub

End Class
