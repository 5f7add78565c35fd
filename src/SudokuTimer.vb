' Measures elapsed seconds through DateAndTime.Timer, which counts the seconds since midnight.
' While the timer runs, its time is now minus tStart; StopTimer freezes that value in tEnd, and
' StartTimer shifts tStart so the paused span is skipped.
Imports System
Public Class SudokuTimer
    Private tStart As Double
    Private tEnd As Double
    Private isTimerRunning As Boolean

    Public Sub New()
        Reset()
    End Sub

    Public Sub Reset()
        tStart = DateAndTime.Timer
        tEnd = 0.0
        isTimerRunning = True
    End Sub

    ''' <summary>
    ''' While running, a read gives live elapsed seconds; when stopped, it gives the frozen tEnd.
    ''' Setting a running timer moves tStart back: a Value of 2.0 makes it read 2.0 now and keep
    ''' growing.
    ''' </summary>
    Private Property Time() As Double
        Get
            If isTimerRunning = True Then
                Return DateAndTime.Timer - tStart
            Else
                Return tEnd
            End If
        End Get
        Set(ByVal Value As Double)
            If isTimerRunning = True Then
                tStart = DateAndTime.Timer - Value
            Else
                tEnd = Value
            End If
        End Set
    End Property

    Public Sub StopTimer()
        ' stop the timer with the current time
        tEnd = DateAndTime.Timer - tStart
        isTimerRunning = False
    End Sub

    Public Sub StartTimer()
        ' restart the timer from the time it stopped at, so the stopped interval is not counted
        tStart = DateAndTime.Timer - tEnd
        isTimerRunning = True
    End Sub

    Public Shared Operator +(ByVal b1 As SudokuTimer, ByVal b2 As SudokuTimer) As SudokuTimer
        Dim tmp As New SudokuTimer()
        ' tmp is a fresh running timer, so the sum is its starting point: timers reading 3.0 and
        ' 1.5 give one that reads 4.5 and keeps counting.
        tmp.Time = b1.Time + b2.Time
        Return tmp
    End Operator

    Public Shared Operator -(ByVal b1 As SudokuTimer, ByVal b2 As SudokuTimer) As SudokuTimer
        Dim tmp As New SudokuTimer()
        tmp.Time = b1.Time - b2.Time
        Return tmp
    End Operator

    Public Shared Operator /(ByVal b1 As SudokuTimer, ByVal i As Integer) As SudokuTimer
        Dim tmp As New SudokuTimer()
        tmp.Time = b1.Time / i
        Return tmp
    End Operator

    Public Sub PrintTimer(ByVal myTimerString As String, Optional ByVal myTabPosition As Integer = 30)
    End Sub

    Public Function GetTimerString(ByVal myTimerString As String, Optional ByVal myTabPosition As Integer = 30)
        Dim t As Double
        ' A stopped timer reports the time at which it stopped.
        t = Time
        ' Pads the label on the left to myTabPosition characters, so "Solve" with 30 gets 25
        ' spaces; a label longer than the tab position makes Space throw.
        Return (Space(myTabPosition - myTimerString.Length) & myTimerString & "; Time=" & Format(t, "#0.000000000"))
    End Function

End Class
