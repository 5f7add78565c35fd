''' <summary>
''' Builds HTML fragments that call a page script function newwindow to open a window named Help.
''' One is an anchor for an article page in a subdirectory, the other a one-button form for a path
''' appended directly to the base address. The base is taken from Globals once, at the class's first
''' use, so Globals must already be set by then.
''' </summary>
Public Class WebSnippets

    Private Shared myBaseUrl As String = Globals.ApplicationBaseUrl

    Public Shared Function LinkOpenBrowser(ByVal mySubDirectory As String, ByVal myArticle As String, ByVal myText As String) As String
        Dim myWindowName As String = "Help"
        Return ("<a href = ""javascript:newwindow('" & myBaseUrl & "/" & mySubDirectory & "/index.php?article=" & myArticle & "','" & myWindowName & "');"" > " & myText & " </a>")
    End Function

    Public Shared Function FormOpenBrowser(ByVal myUrl As String, ByVal myText As String) As String
        Dim myWindowName As String = "Help"
        Dim myString As String = "<form> "
        myString &= "<input type=button value=""" & myText & """ "
        myString &= "onClick = ""newwindow('" & myBaseUrl & myUrl & "','" & myWindowName & "');"" > "
        myString &= "</form> "
        Return (myString)
    End Function
End Class
