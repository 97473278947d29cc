' Describes a section or elevation view together with the plan line it was cut along, and projects
' that line into sheet space by rotating it by the negative of mwDir's angle and scaling it by
' 1/view scale. The sheet line's normal then decides whether a callout is needed and which
' rotation code to use. ViewSect and ID share one backing field, so setting either one changes
' what the other returns.
Imports Autodesk.Revit
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI

Public Class mySectClass
    Private mSect As DB.ViewSection
    Property EleMarker As DB.ElevationMarker
    Property MaxLineOffset As Double = 0
    Property ViewSect As DB.ViewSection
        Get
            Return mSect
        End Get
        Set(value As DB.ViewSection)
            mSect = value
        End Set
    End Property

    ''' <summary>
    ''' A callout is required when the sheet-line normal fails the right-angle test against X, or
    ''' when it matches negative Y; only the remaining orientations avoid one.
    ''' </summary>
    Public ReadOnly Property requiresCallout As Boolean
        Get
            If Not ShtLineNorm.isAtRightAngles(XYZ.BasisX) Then
                Return True
            End If
            If ShtLineNorm.nearlyequals(XYZ.BasisY.Negate) Then Return True
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Rotation code 0, 1 or 2, keyed to the sheet-line normal; every callout case returns 0.
    ''' </summary>
    Public ReadOnly Property shtRotationAngle As Double
        Get
            If Not requiresCallout Then
                If ShtLineNorm.nearlyequals(XYZ.BasisY) Then Return 0
                If ShtLineNorm.nearlyequals(XYZ.BasisX) Then Return 1
                If ShtLineNorm.nearlyequals(XYZ.BasisX.Negate) Then Return 2
            End If
            Return 0
        End Get
    End Property

    Public ReadOnly Property shtHeight As Double
        Get
            ' Crop height scaled to sheet size, e.g. a height of 10 at scale 50 gives 0.2.
            Dim ht1 As Double = ViewSect.CropBoxHeight * (1 / ViewSect.Scale)
            Dim ht2 As Double = ViewSect.Outline.Max.V
            Dim ht3 As Double = ViewSect.Outline.Min.V
            Return ht1
        End Get
    End Property

    Property CallOut As DB.ViewSection
    Property Line As DB.Line
    Property SubLines As List(Of DB.Line)
    Public ReadOnly Property LineNorm As DB.XYZ
        Get
            Return Line.Normal
        End Get
    End Property
    Property mwDir As DB.XYZ
    Public ReadOnly Property mwRotAngle As Double
        Get
            If mwDir IsNot Nothing Then
                Return mwDir.vectorToAngle()
            Else
                Return 0
            End If
        End Get
    End Property
    Public ReadOnly Property ShtLine As DB.Line
        Get
            ' Without mwDir there is no rotation to apply, so no sheet line is produced.
            If mwDir Is Nothing Then Return Nothing
            Dim rAng As Double = mwDir.vectorToAngle
            Dim pt1 As XYZ = Line.GetEndPoint(0)
            Dim pt2 As XYZ = Line.GetEndPoint(1)
            ' Example: if vectorToAngle gives π/2, endpoint (0,10,0) rotates to (10,0,0), and at
            ' scale 100 it becomes (0.1,0,0).
            Dim rot As DB.Transform = DB.Transform.CreateRotation(XYZ.BasisZ, -rAng)
            Dim mlt As Double = 1 / ViewSect.Scale
            Dim spt1 As XYZ = rot.OfPoint(pt1).Multiply(mlt)
            Dim spt2 As XYZ = rot.OfPoint(pt2).Multiply(mlt)
            Return Line.CreateBound(spt1, spt2)
        End Get
    End Property
    Public ReadOnly Property shtLineDirec As DB.XYZ
        Get
            Return ShtLine.Direction
        End Get
    End Property
    Public ReadOnly Property ShtLineNorm As DB.XYZ
        Get
            Return ShtLine.Normal
        End Get
    End Property
    Property Face As DB.Face
    Private mID As DB.ElementId
    Public Property ID As DB.ElementId
        Get
            ' A resolved view's own Id takes precedence over the stored one.
            If mSect IsNot Nothing Then Return mSect.Id
            Return mID
        End Get
        Set(value As DB.ElementId)
            mID = value
            mSect = myGetElement(mID)
        End Set
    End Property
End Class
