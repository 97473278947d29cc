' Pairs a room with the reference it came from, and maps the room's location through the transform
' of the link instance resolved from that reference. The one-argument constructor resolves the
' room from the reference, so both constructors leave Ref set for the link lookup.
Imports Autodesk.Revit
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Architecture
Public Class myRoomAndRef
    Property Room As Room
    Property Ref As Reference
    Sub New(rm As Room, rmRef As Reference)
        Room = rm
        Ref = rmRef
    End Sub
    Sub New(rmRef As Reference)
        Room = myGetElement(rmRef)
        Ref = rmRef
    End Sub
    ReadOnly Property RevLinkInsTrans As DB.Transform
        Get
            ' Identity leaves the point unchanged when no link instance is found.
            If RevLinkIns Is Nothing Then Return DB.Transform.Identity
            Return RevLinkIns.GetTotalTransform
        End Get
    End Property
    ReadOnly Property RevLinkIns As DB.RevitLinkInstance
        Get
            Return myGetLinkInstance(Ref)
        End Get
    End Property
    ReadOnly Property LocalLocation As XYZ
        Get
            Return Me.RevLinkInsTrans.OfPoint(Room.myLocation)
        End Get
    End Property
    ReadOnly Property RoomName As String
        Get
            Return Room.Name
        End Get
    End Property
End Class
