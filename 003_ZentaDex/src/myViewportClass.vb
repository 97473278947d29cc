Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Architecture
Public Class myViewportClass
    Public Sub New()

    End Sub
    Public Property maxMinY As maxMinY
    Public Property labelHeight As Double
    Public Property width As Double
    Public Property height As Double
    Public Property midPnt As XYZ
    Public Property column As Integer
    Public Property row As Integer
    Public Property assocView As View
    Public Property room As Room
    Public Property viewport As Viewport
    Public Property bldName As String
    Public Property location As XYZ

End Class

Public Class maxMinY
    Public Property min As Double
    Public Property max As Double
End Class

Public Class myMaxMinYComparer
    Implements IComparer(Of ZentaDex.maxMinY)

    Public Function Compare(x As ZentaDex.maxMinY, y As ZentaDex.maxMinY) As Integer Implements System.Collections.Generic.IComparer(Of ZentaDex.maxMinY).Compare
        Return y.max.CompareTo(x.max) ' sorts in descending max order
    End Function
End Class


'Sort the viewports row order then column order
Public Class myViewportClassRowColumnComparer
    Implements IComparer(Of ZentaDex.myViewportClass)

    Public Function Compare(x As ZentaDex.myViewportClass, y As ZentaDex.myViewportClass) As Integer Implements System.Collections.Generic.IComparer(Of ZentaDex.myViewportClass).Compare
        If x.row <> y.row Then
            ' Column is compared only when the rows are the same.
            Return x.row.CompareTo(y.row) ' sorts in ascending row order
        End If
        Return x.column.CompareTo(y.column) ' sorts in ascending column order
    End Function
End Class

Public Class myViewportClassMinPntComparer
    Implements IComparer(Of ZentaDex.myViewportClass)

    Public Function Compare(x As ZentaDex.myViewportClass, y As ZentaDex.myViewportClass) As Integer Implements System.Collections.Generic.IComparer(Of ZentaDex.myViewportClass).Compare
        ' Rows here come from midPnt.Y, not from the row property. Both viewports need midPnt set,
        ' or this throws.
        If x.midPnt.Y <> y.midPnt.Y Then
            Return x.midPnt.Y.CompareTo(y.midPnt.Y) ' sorts in ascending row order
        End If
        Return x.midPnt.X.CompareTo(y.midPnt.X) ' sorts in ascending column order
    End Function
End Class


'Sort the viewports row order then column order
Public Class myViewportClassRowMinPtXComparer
    Implements IComparer(Of ZentaDex.myViewportClass)

    Public Function Compare(x As ZentaDex.myViewportClass, y As ZentaDex.myViewportClass) As Integer Implements System.Collections.Generic.IComparer(Of ZentaDex.myViewportClass).Compare
        If x.row <> y.row Then
            Return x.row.CompareTo(y.row) ' sorts in ascending row order
        End If
        ' If either midPnt is Nothing, this falls through to 0, so the pair counts as equal within
        ' the row.
        If x.midPnt Is Nothing Then

        ElseIf y.midPnt Is Nothing Then

        Else
            Return x.midPnt.X.CompareTo(y.midPnt.X) ' sorts in ascending column order
        End If
        Return 0
    End Function
End Class
Public Class myViewportClassRoomNumberComparer
    Implements IComparer(Of myViewportClass)

    Public Function Compare(x As ZentaDex.myViewportClass, y As ZentaDex.myViewportClass) As Integer Implements System.Collections.Generic.IComparer(Of ZentaDex.myViewportClass).Compare
        ' A viewport without a room counts as equal to any other. Room numbers compare as strings,
        ' so "10" sorts before "9".
        If x.room Is Nothing Then

        ElseIf y.room Is Nothing Then

        Else
            Return String.CompareOrdinal(x.room.Number, y.room.Number) ' sorts in ascending room number order
        End If
        Return 0
    End Function
End Class
