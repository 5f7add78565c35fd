' Writes debug messages at graded levels to a text file in a Debug subfolder of the application's
' data folder. It also stores the chosen threshold level in the application settings. The
' constructor empties the file, builds the shared list of level names, reads the saved level and
' logs a start line. Each later LogMessage call opens the file for append, writes one
' column-aligned line and closes it. Level names and DebugLevel values match by position in the
' shared string array.
Imports System.IO

Public Class DDebug
    Private myFileLongName As String
    Private myLogLevel As Integer
    Private myFileNumber As Integer
    Private Shared myDebugLevelList As List(Of String)
    Private Shared myDebugLevelsString() As String = New String() {"NONE", "SEVERE", "WARNING", "INFO", "CONFIG", "FINE", "FINER", "FINEST"}
    Public Sub New(ByVal myShortFileName As String)
        Dim DebugFolderString As String = Globals.DataFolder & "\Debug"
        If Directory.Exists(DebugFolderString) = False Then
            Directory.CreateDirectory(DebugFolderString)
        End If
        myFileLongName = DebugFolderString & "\" & myShortFileName
        ' Opening in Output mode and closing at once empties any earlier log of the same name, so
        ' each instance starts a fresh file.
        myFileNumber = FreeFile()
        FileOpen(myFileNumber, myFileLongName, OpenMode.Output)
        FileClose(myFileNumber)

        ' The list is shared, so every constructor call rebuilds it, and the property returns
        ' Nothing until a first instance exists.
        myDebugLevelList = New List(Of String)
        Dim I As Integer
        For I = 0 To myDebugLevelsString.Length - 1
            myDebugLevelList.Add(myDebugLevelsString(I))
        Next
        ' Val turns a missing or non-numeric setting into 0, the position of "NONE".
        myLogLevel = Val(GetSetting(Application.ProductName, "Debug", "DebugLevel", "0"))
        Me.LogMessage(Me, DebugLevel.INFO, "Debug File Started at " & Format$(Now, "dd-MM-yy hh:mm:ss"))
    End Sub
    Public Shared ReadOnly Property DebugLevelList() As List(Of String)
        Get
            Return myDebugLevelList
        End Get
    End Property
    ''' <summary>
    ''' The match is exact and case-sensitive, so "INFO" gives the level at position 3, while "info"
    ''' or an unknown name falls back to NONE.
    ''' </summary>
    Public Shared Function GetDebugLevelFromString(ByVal myDLevelString As String) As DebugLevel
        Dim returnValue As DebugLevel
        returnValue = DebugLevel.NONE
        Dim I As Integer
        For I = 0 To myDebugLevelsString.Length - 1
            If myDLevelString = myDebugLevelsString(I) Then
                Return CType(I, DebugLevel)
            End If
        Next
        Return returnValue
    End Function
    Public Sub Assert(ByVal myReferenceClass As Object, ByVal myTest As Boolean, ByVal myMessage As String)
        If myTest = False Then
            LogMessage(myReferenceClass, DebugLevel.SEVERE, myMessage)
            ' The failure is only logged, and the caller keeps running.
            LogMessage(Me, DebugLevel.SEVERE, "Assertion Failed.  Stopping...")
        End If
    End Sub
    Public Shared Function GetDebugStringFromLevel(ByVal myDLevel As DebugLevel) As String
        Dim returnValue As String
        ' The level is used as an array index, so a value outside 0 to 7 throws.
        returnValue = myDebugLevelsString(myDLevel)
        Return returnValue
    End Function
    Public Sub LogMessage(ByVal myReferenceClass As Object, ByVal myLogLevel As DebugLevel, ByVal myLogMessage As String)
        ' Lower positions are more severe, so with the threshold at INFO, WARNING is written and
        ' FINE is dropped.
        If myLogLevel <= Me.LogLevel Then
            FileOpen(myFileNumber, myFileLongName, OpenMode.Append)
            ' TAB(9) and TAB(25) place the source name at column 9 and the message at column 25.
            PrintLine(myFileNumber, myLogLevel.ToString, TAB(9), TypeName(myReferenceClass), TAB(25), myLogMessage)
            FileClose(myFileNumber)
        End If
    End Sub
    ''' <summary>
    ''' This overload writes the given name instead of the object's type name.
    ''' </summary>
    Public Sub LogMessage(ByVal myReferenceClass As String, ByVal myLogLevel As DebugLevel, ByVal myLogMessage As String)
        If myLogLevel <= Me.LogLevel Then
            FileOpen(myFileNumber, myFileLongName, OpenMode.Append)
            PrintLine(myFileNumber, myLogLevel.ToString, TAB(9), myReferenceClass, TAB(25), myLogMessage)
            FileClose(myFileNumber)
        End If
    End Sub
    Public Property LogLevel() As DebugLevel
        Get
            Dim returnValue As DebugLevel
            returnValue = CType(myLogLevel, DebugLevel)
            Return returnValue
        End Get
        Set(ByVal Value As DebugLevel)
            myLogLevel = Value
            ' The level is saved so the next instance starts at it.
            SaveSetting(Application.ProductName, "Debug", "DebugLevel", myLogLevel)

        End Set
    End Property
    Public Property LogLevelString() As String
        Get
            LogLevelString = GetDebugStringFromLevel(Me.myLogLevel)
        End Get
        Set(ByVal Value As String)
            LogLevel = GetDebugLevelFromString(Value)
        End Set
    End Property
    Public Function ReadAllText() As String
        ' The whole file can be read between writes because each LogMessage closes it.
        Return File.ReadAllText(myFileLongName)
    End Function
End Class
