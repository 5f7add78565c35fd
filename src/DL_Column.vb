''' <summary>
''' DL_Column stores just the node for the column and the size
''' </summary>
Public Class DL_Column
    Inherits DL_Node

#Region " Variables "
    Public Size As Integer
    Private myJ As Integer
#End Region

#Region " Public properties"
    ''' <summary>  Column Index </summary>
    ''' <remarks> In the searching phase, we will simply choose the first column that comes</remarks>
    Public Overrides ReadOnly Property j() As Integer
        Get
            j = Me.myJ
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            ' Index 0 displays as "h"; every other index displays its digits.
            If j = 0 Then
                Name = "h"
            Else
                Name = CStr(j)
            End If
        End Get
    End Property
#End Region

#Region " Constructor "
    ''' <summary> Create new dl_column with the column index</summary>
    Public Sub New(ByVal argJ As Integer, ByVal myRow As DL_Row)
        MyBase.New(myRow)
        ' The index is set only here and j has no setter, so it never changes.
        myJ = argJ

    End Sub
#End Region

    ''' <summary>
    ''' Unlike Name, this always returns the number, so index 0 gives "0", not "h".
    ''' </summary>
    Public Overrides Function ToString() As String
        ToString = CStr(j)
    End Function
End Class
'***************************************************************************************
