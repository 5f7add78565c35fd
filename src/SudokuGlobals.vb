' Keeps the program-wide settings in one lazily created instance: cell and label colours, the cell
' font, pencil-mark and highlight options, window position and size, folder names, licence fields,
' and for each solving method a difficulty rank and an active flag. The private constructor first
' assigns built-in defaults and makes sure a data folder under My Documents exists. It then reads
' globals.xml from that folder and overwrites each setting whose element it finds. Callers obtain
' the instance through Get, which builds it on the first call and returns the same object
' afterwards; nothing in this class writes the file back.
Imports System
Imports System.Drawing
Imports System.IO
Imports System.Xml
Imports System.Windows.Forms

''' <summary>
''' Because New is private, code outside the class can only obtain an instance through Get or by
''' reading the public singleton field.
''' </summary>
Class SudokuGlobals

    Private Const APPLICATION_SETTINGS As String = "ApplicationSettings"
    ''' <summary>
    ''' Three-letter month names with January at index 0, so month number m is at index m - 1.
    ''' </summary>
    Public Months As String() = {"Jan", "Feb", "Mar", "Apr", "May", "Jun", "Jul", "Aug", "Sep", "Oct", "Nov", "Dec"}
    ''' <summary>
    ''' Full path of globals.xml, built in the constructor from DataFolder and read once while the
    ''' constructor runs.
    ''' </summary>
    Private sConfigFile As String
    Public ColorPVAdded As Color
    Public ColorPVRemoved As Color
    Public ColorRed As Color
    Public ColorBlue As Color
    Public ColorPVBorderSelected As Color
    Public ColorPVBorderNormal As Color
    Public ColorPVText As Color
    Public ColorTextCellValue As Color
    Public ColorTextCellValueRemoved As Color
    Public ColorTextLabel As Color
    Public ColorTextScratchpad As Color
    Public ColorCellBorder As Color
    Public ColorBlockBorder As Color
    Public ColorTextStartingValue As Color
    Public ColorTypedText As Color
    Public ColorCellSelected As Color
    Public ColorCellBackground As Color
    Public ColorCellBlockDarker As Color
    Public ColorCellBlockLighter As Color
    Public ColorCellInvolved As Color
    Public ColorCellAffected As Color
    Public ColorCellText As Color
    Public ColorLabelBorder As Color
    Public ColorLabelUnfocused As Color
    Public ColorLabelFocused As Color
    Public ColorPencilMarks As Color
    Public ColorPencilMarksRemoved As Color
    Public ColorCellBackgroundHighlighted As Color
    ''' <summary>
    ''' Bold 12-point Tahoma by default; the configuration file has no element for it.
    ''' </summary>
    Public FontCell As Font
    Public PencilMarkMode As PencilMarkModeEnum
    Public PencilMarkVisible As Boolean
    ''' <summary>
    ''' Window geometry is stored as Single but read through CInt, so values loaded from the file
    ''' are always whole numbers.
    ''' </summary>
    Public FormMainLeft As Single
    Public FormMainTop As Single
    Public FormMainHeight As Single
    Public FormMainWidth As Single
    ''' <summary>
    ''' Defaults to 100 and, like the geometry, is loaded through CInt.
    ''' </summary>
    Public FilesKeep As Single
    Public SkillLevel As SkillLevelEnum
    ''' <summary>
    ''' Listed in the same order as SkillLevelEnum's values 0 to 4, so a SkillLevel value can serve
    ''' as the index.
    ''' </summary>
    Public SkillLevelText As String() = {"Easy", "Standard", "Hard", "Expert", "Extreme"}
    Public ExpiryDate As Date
    Public UserInput As String = "User Input"
    Public PuzzleSubFolder As String = "New Puzzles"
    Public PrintSubFolder As String = "Print"
    Public LogFolder As String = "Log"
    ''' <summary>
    ''' Kept as text; the default is the string "0", and a file value is taken exactly as written.
    ''' </summary>
    Public CurrentPuzzleFolder As String
    Public SymmetricPuzzles As Boolean
    ''' <summary>
    ''' Not loaded from the file, because the file's own location is derived from this folder.
    ''' </summary>
    Public DataFolder As String
    Public LicenseKey As String
    Public isLicenseValid As Boolean
    Public Email As String
    ''' <summary>
    ''' Assembly product name, which also names the data folder under My Documents.
    ''' </summary>
    Public ApplicationName As String = My.Application.Info.ProductName
    Public ApplicationBaseUrlNoProtocol As String = "www.puzzlesite.example/sudoku"
    ''' <summary>
    ''' Field initializers run in declaration order, so the protocol-less address above is already
    ''' set when this concatenation runs.
    ''' </summary>
    Public ApplicationBaseUrl As String = "http://" + ApplicationBaseUrlNoProtocol
    Public SudokuHelpDirectory As String = "sudoku_help"

    ''' <summary>
    ''' Rank of each solving method; defaults climb by one from -1 for Confirm to 17 for Iteration,
    ''' and the loader accepts any integer for each, including one equal to another method's rank.
    ''' </summary>
    Public Difficulty_MethodConfirm As Integer
    Public Difficulty_MethodGameRules As Integer
    Public Difficulty_MethodNakedSingle As Integer
    Public Difficulty_MethodHiddenSingle As Integer
    Public Difficulty_MethodNakedPair As Integer
    Public Difficulty_MethodHiddenPair As Integer
    Public Difficulty_MethodIntersection As Integer
    Public Difficulty_MethodXWing As Integer
    Public Difficulty_MethodXYWing As Integer
    Public Difficulty_MethodNakedChain As Integer
    Public Difficulty_MethodXYZWing As Integer
    Public Difficulty_MethodRectangle1 As Integer
    Public Difficulty_MethodRectangle2 As Integer
    Public Difficulty_MethodHiddenChain As Integer
    Public Difficulty_MethodSwordfish As Integer
    Public Difficulty_MethodJellyfish As Integer
    Public Difficulty_MethodColoring As Integer
    Public Difficulty_MethodForcingChains As Integer
    Public Difficulty_MethodIteration As Integer

    ''' <summary>
    ''' Every flag defaults to True in the constructor.
    ''' </summary>
    Public Active_MethodConfirm As Boolean
    Public Active_MethodGameRules As Boolean
    Public Active_MethodNakedSingle As Boolean
    Public Active_MethodHiddenSingle As Boolean
    Public Active_MethodNakedPair As Boolean
    Public Active_MethodHiddenPair As Boolean
    Public Active_MethodIntersection As Boolean
    Public Active_MethodXWing As Boolean
    Public Active_MethodXYWing As Boolean
    Public Active_MethodNakedChain As Boolean
    Public Active_MethodXYZWing As Boolean
    Public Active_MethodRectangle1 As Boolean
    Public Active_MethodRectangle2 As Boolean
    Public Active_MethodHiddenChain As Boolean
    Public Active_MethodSwordfish As Boolean
    Public Active_MethodJellyfish As Boolean
    Public Active_MethodColoring As Boolean
    Public Active_MethodForcingChains As Boolean
    Public Active_MethodIteration As Boolean

    ''' <summary>
    ''' Both pencil-mark highlight options default to True and can be overridden from the file.
    ''' </summary>
    Public HighlightNewPencilMarks As Boolean
    Public HighlightDeletedPencilMarks As Boolean

    ''' <summary>
    ''' The same holds for starting and new cell values.
    ''' </summary>
    Public HighlightStartingValues As Boolean
    Public HighlightNewValues As Boolean

    ''' <summary>
    ''' Computed on every read rather than stored, from the running executable's path.
    ''' </summary>
    Public ReadOnly Property InstallationFolder() As String
        Get
            ' Get the installation folder and remove any bin directory that may be part of it
            Dim szExe As String = "\bin\Debug"
            ' The result of GetPath, not the raw executable path, is what gets searched for the
            ' build-output segment below.
            Dim szInstallationFolder As String = Application.ExecutablePath()
            szInstallationFolder = GetPath(szInstallationFolder)
            If szInstallationFolder.Contains(szExe) Then
                Dim nIndex As Integer = szInstallationFolder.IndexOf(szExe)
                ' Contains is case-sensitive and only the first match is cut: a folder ending in
                ' \Game\bin\Debug becomes one ending in \Game.
                szInstallationFolder = szInstallationFolder.Remove(nIndex, szExe.Length)
            End If
            Return szInstallationFolder
        End Get
    End Property


    ''' <summary>
    ''' Order matters here: defaults come first so file values can overwrite them, DataFolder is set
    ''' before sConfigFile because the path is built from it, and the file is read last. Any
    ''' exception, whether from creating the folder or from converting an element, leaves the
    ''' constructor and so reaches the caller of Get.
    ''' </summary>
    Private Sub New()

        ' A set of default colors
        ColorPVAdded = Color.LightGreen
        ColorPVRemoved = Color.Salmon
        ColorRed = Color.Pink
        ColorBlue = Color.LightBlue


        ColorPVBorderNormal = SystemColors.Control
        ColorPVBorderSelected = SystemColors.ControlDarkDark
        ColorPVBorderNormal = SystemColors.ControlDark
        ColorPVText = SystemColors.ControlText

        ColorTextCellValue = SystemColors.GrayText
        ColorTextCellValueRemoved = Color.Red
        ColorTextLabel = SystemColors.GrayText
        ColorTextScratchpad = SystemColors.ControlText

        ColorCellBorder = SystemColors.Control
        ColorBlockBorder = SystemColors.WindowFrame
        ColorTextStartingValue = Color.Blue
        ColorTypedText = SystemColors.ControlText

        ColorCellSelected = Color.Blue
        ColorCellBackground = SystemColors.ControlLightLight
        ColorCellBlockDarker = Color.FromArgb(230, 230, 255)
        ColorCellBlockLighter = SystemColors.ControlLightLight
        ColorCellInvolved = Color.Pink
        ColorCellAffected = Color.Red
        ColorCellText = SystemColors.ControlText

        ColorLabelBorder = SystemColors.ControlDark
        ColorLabelUnfocused = SystemColors.ButtonHighlight
        ColorLabelFocused = SystemColors.ControlLight

        ColorPencilMarks = SystemColors.ControlDark
        ColorPencilMarksRemoved = Color.Red

        ColorCellBackgroundHighlighted = SystemColors.ControlLight

        FontCell = New Font(New FontFamily("Tahoma"), 12, FontStyle.Bold, GraphicsUnit.Point)

        ' Defaults
        PencilMarkVisible = False
        PencilMarkMode = PencilMarkModeEnum.Graphic
        FormMainLeft = 0
        FormMainTop = 0
        FormMainHeight = 0
        FormMainWidth = 0
        FilesKeep = 100
        SkillLevel = SkillLevelEnum.Easy
        CurrentPuzzleFolder = "0"
        SymmetricPuzzles = True
        DataFolder = ""
        LicenseKey = ""
        ExpiryDate = "1-Jan-2000"
        Email = ""

        HighlightDeletedPencilMarks = True
        HighlightNewPencilMarks = True

        HighlightStartingValues = True
        HighlightNewValues = True

        ' Try to figure out where data needs to go if there is no current defined folder
        If String.IsNullOrEmpty(DataFolder) Then
            DataFolder = My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\" & ApplicationName
            If Not My.Computer.FileSystem.DirectoryExists(DataFolder) Then
                MkDir(DataFolder)
            End If
        End If

        ' Configuration file 
        sConfigFile = DataFolder & "\globals.xml"

        ' Defaults
        Difficulty_MethodConfirm = -1
        Difficulty_MethodGameRules = 0
        Difficulty_MethodNakedSingle = 1
        Difficulty_MethodHiddenSingle = 2
        Difficulty_MethodNakedPair = 3
        Difficulty_MethodHiddenPair = 4
        Difficulty_MethodIntersection = 5
        Difficulty_MethodXWing = 6
        Difficulty_MethodXYWing = 7
        Difficulty_MethodNakedChain = 8
        Difficulty_MethodXYZWing = 9
        Difficulty_MethodRectangle1 = 10
        Difficulty_MethodRectangle2 = 11
        Difficulty_MethodHiddenChain = 12
        Difficulty_MethodSwordfish = 13
        Difficulty_MethodJellyfish = 14
        Difficulty_MethodColoring = 15
        Difficulty_MethodForcingChains = 16
        Difficulty_MethodIteration = 17

        Active_MethodConfirm = True
        Active_MethodGameRules = True
        Active_MethodNakedSingle = True
        Active_MethodHiddenSingle = True
        Active_MethodNakedPair = True
        Active_MethodHiddenPair = True
        Active_MethodIntersection = True
        Active_MethodXWing = True
        Active_MethodXYWing = True
        Active_MethodNakedChain = True
        Active_MethodXYZWing = True
        Active_MethodRectangle1 = True
        Active_MethodRectangle2 = True
        Active_MethodHiddenChain = True
        Active_MethodSwordfish = True
        Active_MethodJellyfish = True
        Active_MethodColoring = True
        Active_MethodForcingChains = True
        Active_MethodIteration = True

        Dim config As XmlTextReader

        ' Check config file, if it's there
        If (File.Exists(sConfigFile)) Then

            config = New XmlTextReader(sConfigFile)
            ' With no resolver, the reader fetches no external resources such as a referenced DTD.
            config.XmlResolver = Nothing
            Try
            ' Walks every node of the document and examines only elements, so a name matches
            ' wherever it appears regardless of nesting, and an element repeated later in the file
            ' overwrites the earlier value. Names not listed below are ignored.
            While config.Read()
                ' For each matching element, ReadString returns its text and advances the reader
                ' past it; an empty element gives an empty string, which the numeric, Boolean and
                ' date conversions below reject with an exception.
                If config.NodeType = XmlNodeType.Element Then
                    Select Case config.Name
                        Case "PencilMarkVisible"
                            ' CBool accepts the words True or False, or numeric text where "0"
                            ' gives False and any other number gives True; other text throws and
                            ' ends the load.
                            PencilMarkVisible = CBool(config.ReadString)
                        Case "PencilMarkMode"
                            ' The cast does no range check: a stored 7 becomes a
                            ' PencilMarkModeEnum value with no named member, while 1 or 2 select
                            ' Numeric or Graphic.
                            PencilMarkMode = CType(CInt(config.ReadString), PencilMarkModeEnum)
                        Case "FormMainLeft"
                            ' CInt rounds fractional text half to even: "105.6" loads as 106 and
                            ' "2.5" as 2.
                            FormMainLeft = CInt(config.ReadString)
                        Case "FormMainTop"
                            FormMainTop = CInt(config.ReadString)
                        Case "FormMainHeight"
                            FormMainHeight = CInt(config.ReadString)
                        Case "FormMainWidth"
                            FormMainWidth = CInt(config.ReadString)
                        Case "FilesKeep"
                            FilesKeep = CInt(config.ReadString)
                        Case "SkillLevel"
                            ' Same unchecked cast as PencilMarkMode; 0 to 4 map onto Easy through
                            ' Extreme.
                            SkillLevel = CType(CInt(config.ReadString), SkillLevelEnum)
                        Case "CurrentPuzzleFolder"
                            ' Stored as read, so an empty element sets an empty folder name
                            ' instead of keeping "0".
                            CurrentPuzzleFolder = config.ReadString
                        Case "SymmetricPuzzles"
                            SymmetricPuzzles = CBool(config.ReadString)
                        Case "LicenseKey"
                            LicenseKey = config.ReadString
                        Case "Expirydate"
                            ' CDate interprets the text using the current culture, so the same
                            ' file can parse differently on machines with other regional settings.
                            ExpiryDate = CDate(config.ReadString)
                        Case "Email"
                            Email = config.ReadString

                        ' Each rank goes through the same CInt rounding as the geometry values.
                        Case "Difficulty_MethodConfirm"
                            Difficulty_MethodConfirm = CInt(config.ReadString)
                        Case "Difficulty_MethodGameRules"
                            Difficulty_MethodGameRules = CInt(config.ReadString)
                        Case "Difficulty_MethodNakedSingle"
                            Difficulty_MethodNakedSingle = CInt(config.ReadString)
                        Case "Difficulty_MethodHiddenSingle"
                            Difficulty_MethodHiddenSingle = CInt(config.ReadString)
                        Case "Difficulty_MethodNakedPair"
                            Difficulty_MethodNakedPair = CInt(config.ReadString)
                        Case "Difficulty_MethodHiddenPair"
                            Difficulty_MethodHiddenPair = CInt(config.ReadString)
                        Case "Difficulty_MethodIntersection"
                            Difficulty_MethodIntersection = CInt(config.ReadString)
                        Case "Difficulty_MethodXWing"
                            Difficulty_MethodXWing = CInt(config.ReadString)
                        Case "Difficulty_MethodXYWing"
                            Difficulty_MethodXYWing = CInt(config.ReadString)
                        Case "Difficulty_MethodNakedChain"
                            Difficulty_MethodNakedChain = CInt(config.ReadString)
                        Case "Difficulty_MethodXYZWing"
                            Difficulty_MethodXYZWing = CInt(config.ReadString)
                        Case "Difficulty_MethodRectangle1"
                            Difficulty_MethodRectangle1 = CInt(config.ReadString)
                        Case "Difficulty_MethodRectangle2"
                            Difficulty_MethodRectangle2 = CInt(config.ReadString)
                        Case "Difficulty_MethodHiddenChain"
                            Difficulty_MethodHiddenChain = CInt(config.ReadString)
                        Case "Difficulty_MethodSwordfish"
                            Difficulty_MethodSwordfish = CInt(config.ReadString)
                        Case "Difficulty_MethodJellyfish"
                            Difficulty_MethodJellyfish = CInt(config.ReadString)
                        Case "Difficulty_MethodColoring"
                            Difficulty_MethodColoring = CInt(config.ReadString)
                        Case "Difficulty_MethodForcingChains"
                            Difficulty_MethodForcingChains = CInt(config.ReadString)
                        Case "Difficulty_MethodIteration"
                            Difficulty_MethodIteration = CInt(config.ReadString)

                        ' Confirm and GameRules have no case here, so their elements are ignored
                        ' and those two flags stay True.
                        Case "Active_MethodNakedSingle"
                            Active_MethodNakedSingle = CBool(config.ReadString)
                        Case "Active_MethodHiddenSingle"
                            Active_MethodHiddenSingle = CBool(config.ReadString)
                        Case "Active_MethodNakedPair"
                            Active_MethodNakedPair = CBool(config.ReadString)
                        Case "Active_MethodHiddenPair"
                            Active_MethodHiddenPair = CBool(config.ReadString)
                        Case "Active_MethodIntersection"
                            Active_MethodIntersection = CBool(config.ReadString)
                        Case "Active_MethodXWing"
                            Active_MethodXWing = CBool(config.ReadString)
                        Case "Active_MethodXYWing"
                            Active_MethodXYWing = CBool(config.ReadString)
                        Case "Active_MethodNakedChain"
                            Active_MethodNakedChain = CBool(config.ReadString)
                        Case "Active_MethodXYZWing"
                            Active_MethodXYZWing = CBool(config.ReadString)
                        Case "Active_MethodRectangle1"
                            Active_MethodRectangle1 = CBool(config.ReadString)
                        Case "Active_MethodRectangle2"
                            Active_MethodRectangle2 = CBool(config.ReadString)
                        Case "Active_MethodHiddenChain"
                            Active_MethodHiddenChain = CBool(config.ReadString)
                        Case "Active_MethodSwordfish"
                            Active_MethodSwordfish = CBool(config.ReadString)
                        Case "Active_MethodJellyfish"
                            Active_MethodJellyfish = CBool(config.ReadString)
                        Case "Active_MethodColoring"
                            Active_MethodColoring = CBool(config.ReadString)
                        Case "Active_MethodForcingChains"
                            Active_MethodForcingChains = CBool(config.ReadString)
                        Case "Active_MethodIteration"
                            Active_MethodIteration = CBool(config.ReadString)

                        ' These are read last here, but because matching is by name, the order of
                        ' elements in the file does not matter.
                        Case "HighlightNewPencilMarks"
                            HighlightNewPencilMarks = CBool(config.ReadString)
                        Case "HighlightDeletedPencilMarks"
                            HighlightDeletedPencilMarks = CBool(config.ReadString)
                        Case "HighlightStartingValues"
                            HighlightStartingValues = CBool(config.ReadString)
                        Case "HighlightNewValues"
                            HighlightNewValues = CBool(config.ReadString)
                    End Select
                End If
            End While
            Finally
                ' Closed also when an element does not convert; the exception still leaves the
                ' constructor.
                config.Close()
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Builds the instance on the first call and returns the same object after that. If the
    ''' constructor throws, singleton stays Nothing and the next call tries again, re-reading the
    ''' file.
    ''' </summary>
    Public Shared Function [Get]() As SudokuGlobals

        ' Create singleton on the first pass
        If singleton Is Nothing Then
            singleton = New SudokuGlobals
        End If
        Return singleton
    End Function

    ''' <summary>
    ''' Public and writable, so any code can replace or clear it; Get then returns the replacement,
    ''' or builds a new instance when it is Nothing.
    ''' </summary>
    Public Shared singleton As SudokuGlobals

End Class
