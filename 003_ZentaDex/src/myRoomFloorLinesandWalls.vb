' Holds one Revit Line together with the wall element IDs and boundary segments tied to it, each
' exposed through a read/write property backed by a private field.
Imports Autodesk.Revit.DB

Public Class myRoomFloorLinesandWalls
    Private mline As Line
    ''' <summary>
    ''' Both lists start empty so callers can Add at once; setting a property replaces the list
    ''' instance.
    ''' </summary>
    Private mIDS As New List(Of ElementId)
    Private mSegs As New List(Of BoundarySegment)

    Public Property Line As Line
        Get
            Line = mline
        End Get
        Set(value As Line)
            mline = value
        End Set
    End Property
    Property WallIDs As List(Of ElementId)
        Get
            WallIDs = mIDS
        End Get
        Set(value As List(Of ElementId))
            mIDS = value
        End Set
    End Property
    Property BoundarySegments As List(Of BoundarySegment)
        Get
            BoundarySegments = mSegs
        End Get
        Set(value As List(Of BoundarySegment))
            mSegs = value
        End Set
    End Property
End Class
