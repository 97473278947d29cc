' Geometry helpers and small data holders for placing tags in Revit views. bbUsingWidthandHeight
' rebuilds a view-aligned box from an instance's Width and Height parameters. setSuperFamilyIDS
' caches a family list per document in the partial class's shared superDoc and superFamilies
' fields. mylinkedID wraps a Reference and resolves its link instance and linked document against
' TopDoc, which falls back to the active document. The other classes are property bags for tag
' extents, per-instance tag rows, box origins and directions, and a tag point on a room boundary.
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI

Partial Public Class tagView
    Implements IExternalCommand

    ''' <summary>
    ''' Nine anchor positions on a three by three grid, numbered row by row from bottom-left (1) to
    ''' top-right (9), with 0 meaning no anchor.
    ''' </summary>
    Public Enum textOrigin
        None = 0
        BottomLeft = 1
        BottomCenter = 2
        BottomRight = 3
        MiddleLeft = 4
        MiddleCenter = 5
        MiddleRight = 6
        TopLeft = 7
        TopCenter = 8
        TopRight = 9
    End Enum

    ''' <summary>
    ''' Returns Nothing for a missing instance, and the model-space box when no view is given. In
    ''' every other case it returns the box Revit reports for the view, except for a vertical view
    ''' where the instance faces the view.
    ''' </summary>
    Public Shared Function bbUsingWidthandHeight(fi As FamilyInstance, v As View) As BoundingBoxXYZ
        If fi Is Nothing Then Return Nothing
        If v Is Nothing Then Return fi.BoundingBox(Nothing)
        ' Only views whose up direction is world Z are rebuilt; any other view keeps Revit's own
        ' box.
        If Not v.UpDirection.nearlyequals(XYZ.BasisZ) Then Return fi.BoundingBox(v)

        Dim width As Double = Utils.GetSetParVal(fi, "Width").mySettoNumber
        Dim height As Double = Utils.GetSetParVal(fi, "Height").mySettoNumber
        ' A width or height within 1e-8 of zero cannot give a usable rectangle, so the reported
        ' box is used instead.
        If width.nearlyequals(0, 0.00000001) Or height.nearlyequals(0, 0.00000001) Then Return fi.BoundingBox(v)
        'find the midpt of the fi bounding box in the current view
        Dim midpt = fi.BoundingBox(v).myMidPoint

        ' The rebuilt box is centred on the reported box's midpoint. For example, with midpoint
        ' (10,0,5), RightDirection (1,0,0), width 3 and height 7, p1 is (11.5,0,8.5) and p2 is
        ' (8.5,0,1.5).
        If fi.FacingOrientation.nearlyequals(v.ViewDirection) Then
            Dim p1 = midpt.Add(v.RightDirection.Multiply(width / 2)).Add(XYZ.BasisZ.Multiply(height / 2))
            Dim p2 = midpt.Subtract(v.RightDirection.Multiply(width / 2)).Subtract(XYZ.BasisZ.Multiply(height / 2))
            ' Min and Max are taken per coordinate because RightDirection can point along a
            ' negative axis, which makes p1 smaller than p2 on that axis.
            Return New BoundingBoxXYZ With {.Max = New XYZ(Math.Max(p1.X, p2.X), Math.Max(p1.Y, p2.Y), Math.Max(p1.Z, p2.Z)),
                                            .Min = New XYZ(Math.Min(p1.X, p2.X), Math.Min(p1.Y, p2.Y), Math.Min(p1.Z, p2.Z))}
        Else
            Return fi.BoundingBox(v)
        End If
    End Function


    ''' <summary>
    ''' refresh the super families collection when the document has changed
    ''' </summary>
    Public Shared Function setSuperFamilyIDS(doc As Document, Optional ByRef superfams As List(Of Element) = Nothing) As Boolean
        ' When the cached document was never set or is no longer a valid object, the list is
        ' cleared, so the block below rebinds to the given document.
        If superDoc Is Nothing OrElse superDoc.IsValidObject = False Then
            superFamilies = Nothing
        End If
        ' The list is rebuilt when it is empty or when the given document's path differs from the
        ' cached one. The return value is True only when it was rebuilt, and superfams is passed
        ' through by reference to the lookup.
        If superFamilies Is Nothing OrElse superDoc.PathName <> doc.PathName Then
            superDoc = doc
            superFamilies = Utils.getFamiliesWithNestedSharedFamilies(doc, superfams)
            Return True
        End If
        Return False
    End Function
End Class

''' <summary>
''' Holds one active Reference and optionally the list it came from, and derives the link instance
''' and linked document from it on each read.
''' </summary>
Public Class mylinkedID
    Private mElement As Element
    Private mReference As Reference
    Private mReferences As List(Of Reference)
    Private MYDoc As Document
    Public Sub New(ref As Reference)
        mReference = ref
    End Sub


    ''' <summary>
    ''' The whole list is kept, and its first entry becomes the active reference; an empty list
    ''' makes First throw.
    ''' </summary>
    Public Sub New(refs As IList(Of Reference))
        mReferences = refs
        mReference = refs.First
    End Sub
    ''' <summary>
    ''' Builds a reference to the element itself and also keeps the element.
    ''' </summary>
    Public Sub New(e As Element)
        mReference = New Reference(e)
        mElement = e
        If e.Document.PathName <> TopDoc.PathName Then
        End If
    End Sub
    Public Property reference As Reference
        Get
            Return mReference
        End Get
        Set(value As Reference)
            mReference = value
        End Set
    End Property
    Public ReadOnly Property ElementId As ElementId
        Get
            Return mReference.ElementId
        End Get
    End Property
    ''' <summary>
    ''' Falls back to MYactiveDoc.doc until a document is assigned, so lookups follow the active
    ''' document by default.
    ''' </summary>
    Public Property TopDoc As Document
        Get
            If MYDoc Is Nothing Then
                Return MYactiveDoc.doc
            End If
            Return MYDoc
        End Get
        Set(value As Document)
            MYDoc = value
        End Set
    End Property
    ''' <summary>
    ''' The reference's element id is looked up in TopDoc, so the reference must name an element of
    ''' that document, normally the link instance itself.
    ''' </summary>
    Public ReadOnly Property LinkInstance As RevitLinkInstance
        Get
            Return myGetElement(mReference.ElementId, TopDoc)
        End Get
    End Property
    ''' <summary>
    ''' Goes through LinkInstance, so it depends on the same TopDoc lookup succeeding.
    ''' </summary>
    Public ReadOnly Property LinkedDocument As Document
        Get
            Return LinkInstance.GetLinkDocument()
        End Get
    End Property
End Class


''' <summary>
''' Carries one tag together with its extent (Min, Max, Width, Height) and an integer orientation,
''' all set by the caller.
''' </summary>
Public Class myTagClash
    Private mTag As IndependentTag
    Private mMin As XYZ
    Private mMax As XYZ
    Private mWidth As Double
    Private mHeight As Double
    Private mOrientation As Integer

    Public Sub New()
    End Sub


    Public Property Orientation As Integer
        Get
            Return mOrientation
        End Get
        Set(value As Integer)
            mOrientation = value
        End Set
    End Property
    Public Property Width As Double
        Get
            Return mWidth
        End Get
        Set(value As Double)
            mWidth = value
        End Set
    End Property
    Public Property Height As Double
        Get
            Return mHeight
        End Get
        Set(value As Double)
            mHeight = value
        End Set
    End Property
    Public Property Min As XYZ
        Get
            Return mMin
        End Get
        Set(value As XYZ)
            mMin = value
        End Set
    End Property
    Public Property Max As XYZ
        Get
            Return mMax
        End Get
        Set(value As XYZ)
            mMax = value
        End Set
    End Property
    Public Property tag As IndependentTag
        Get
            Return mTag
        End Get
        Set(value As IndependentTag)
            mTag = value
        End Set
    End Property
End Class
''' <summary>
''' Per-instance placement data for tagging: the instance, its tag point, an offset, and two row
''' values (a Double Row and an Integer CalcRow).
''' </summary>
Public Class myFamilyInstanceforTags
    Private mFamInstance As FamilyInstance
    ''' <summary>
    ''' The tag point starts at the origin (0,0,0), not Nothing, so reads before assignment return a
    ''' point.
    ''' </summary>
    Private mTagPnt As XYZ = New XYZ
    Private mOffset As Double = 0.0#
    Private mRow As Double = 0.0#
    Private mCalcRow As Integer = 0
    Private _Reference As Reference
    Public Sub New()
    End Sub

    Public Property CalcRow() As Integer
        Get
            Return mCalcRow
        End Get
        Set(ByVal value As Integer)
            mCalcRow = value
        End Set
    End Property
    Public Property Row() As Double
        Get
            Return mRow
        End Get
        Set(ByVal value As Double)
            mRow = value
        End Set
    End Property
    Public Property Offset() As Double
        Get
            Return mOffset
        End Get
        Set(ByVal value As Double)
            mOffset = value
        End Set
    End Property
    Public Property familyInstance() As FamilyInstance
        Get
            Return mFamInstance
        End Get
        Set(ByVal value As FamilyInstance)
            mFamInstance = value
        End Set
    End Property
    Public Property tagPnt() As XYZ
        Get
            Return mTagPnt
        End Get
        Set(ByVal value As XYZ)
            mTagPnt = value
        End Set
    End Property

    Public Property Reference As Reference
        Get
            Return _Reference
        End Get
        Set(value As Reference)
            _Reference = value
        End Set
    End Property

    ''' <summary>
    ''' Resolved from Reference on every read, so it follows later changes to Reference.
    ''' </summary>
    Public ReadOnly Property LinkIns As RevitLinkInstance
        Get
            Return myGetLinkInstance(Reference)
        End Get
    End Property


End Class
''' <summary>
''' Describes an anchor point on a box, with horizontal, vertical and midpoint directions and the
''' textOrigin that the point represents.
''' </summary>
Public Class myBoundingboxOriginsandVectors
    Private mOriginPt As XYZ
    Private mHorizontalDirection As XYZ
    Private mVerticalDirection As XYZ
    Private mMidptDirection As XYZ
    Private mOrigin As tagView.textOrigin
    Public Sub New()

    End Sub

    Public Property OriginPt() As XYZ
        Get
            Return mOriginPt
        End Get
        Set(ByVal value As XYZ)
            mOriginPt = value
        End Set
    End Property
    Public Property HorizontalDirection() As XYZ
        Get
            Return mHorizontalDirection
        End Get
        Set(ByVal value As XYZ)
            mHorizontalDirection = value
        End Set
    End Property
    Public Property VerticalDirection() As XYZ
        Get
            Return mVerticalDirection
        End Get
        Set(ByVal value As XYZ)
            mVerticalDirection = value
        End Set
    End Property
    Public Property MidptDirection() As XYZ
        Get
            Return mMidptDirection
        End Get
        Set(ByVal value As XYZ)
            mMidptDirection = value
        End Set
    End Property
    Public Property Origin() As tagView.textOrigin
        Get
            Return mOrigin
        End Get
        Set(ByVal value As tagView.textOrigin)
            mOrigin = value
        End Set
    End Property
End Class

''' <summary>
''' The isValid flag and the OutOfRange flag tell callers whether Reference, Curve and Location were
''' filled in.
''' </summary>
Public Class myRoomWallTagPoint
    Public Property isValid As Boolean
    Public Property OutOfRange As Boolean
    Public Property ElementBoundingBox As BoundingBoxXYZ
    Public Property Room As Architecture.Room
    Public Property Ceiling As Ceiling
    Public Property Floor As Floor

    Public Property Element As Element
    Public Property Transform As Transform
    Public Property Reference As Reference
    Public Property RevitLinkInstance As RevitLinkInstance

    Public Property Wall As Wall
    Public Property FaceWall As FaceWall
    Public Property Location As XYZ
    Public Property Curve As Curve
    Public Property Segment As BoundarySegment

    ''' <summary>
    ''' A tag point on one room boundary segment: the point of the segment's curve nearest the room's
    ''' middle, at the room's mid height. isElev is kept for the caller's later choice of view.
    ''' </summary>
    Public Sub New(ble As Element, bs As BoundarySegment, link As RevitLinkInstance, isElev As Boolean, rpz As Double, rmMid As XYZ, rm As Architecture.Room, tr As Transform)
        Element = ble
        Segment = bs
        Room = rm
        RevitLinkInstance = link
        Wall = TryCast(ble, Wall)
        FaceWall = TryCast(ble, FaceWall)
        ' An explicit transform takes priority, then the link's total transform, then identity for
        ' elements in the host document.
        Transform = If(tr, If(link Is Nothing, Transform.Identity, link.GetTotalTransform))
        isValid = ble IsNot Nothing AndAlso bs IsNot Nothing
        ' When the element or segment is missing, the constructor returns early, leaving
        ' Reference, ElementBoundingBox, Curve and Location as Nothing.
        If Not isValid Then Exit Sub
        Reference = New Reference(ble)
        ElementBoundingBox = ble.BoundingBox(Nothing)
        Curve = bs.GetCurve
        ' Projects the room midpoint onto the boundary curve; a Nothing result is recorded as
        ' OutOfRange, and Location then stays Nothing.
        Dim pr As IntersectionResult = Curve.Project(rmMid)
        OutOfRange = pr Is Nothing
        ' Keeps the projected X and Y but replaces Z with the given height. For example, a
        ' projection at (4,2,0) with rpz 6 gives a Location of (4,2,6); no transform is applied
        ' here.
        If Not OutOfRange Then Location = New XYZ(pr.XYZPoint.X, pr.XYZPoint.Y, rpz)
    End Sub

End Class
