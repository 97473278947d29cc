' Curtain wall scheduling helpers built on the Revit API. updMaxMin snaps a four-line boundary
' loop to given bottom and top heights, and getOffsetDistances gives each vertical edge of the
' loop an extra offset. Small holder classes carry views, faces, walls and mullion references, and
' several comparers sort them. myMullionDimClass keeps lists with one entry per RL or per
' distance, and its dimRef turns a grid line, panel line or face into a Reference, building a
' stable representation when the element sits in a linked model. Each comparer returns 0 when
' either argument is Nothing.
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.DB
Imports System.Runtime.InteropServices
Imports System.Windows.Documents
Imports System.Linq.Expressions


Partial Public Class ARCWSchedule
    Implements IExternalCommand

    Public Enum CurtainWallViewTypes
        Curtain_Wall_Int_Elev
        Curtain_Wall_Ext_Elev
        Curtain_Wall_Int_Plan
        Curtain_Wall_Ext_Plan
    End Enum

    ''' <summary>
    ''' Returns the input unchanged unless it holds exactly four curves and every one is a Line.
    ''' Otherwise each edge keeps the XY of its endpoints and takes new heights: edge 0 lies flat at
    ''' minZ, edge 1 rises from minZ to maxZ, edge 2 lies flat at maxZ and edge 3 falls back to
    ''' minZ, so the loop must be ordered bottom, side, top, side. Example: with minZ 0 and maxZ 10,
    ''' edge 1 from (5,0,0.2) to (5,0,9.8) becomes (5,0,0) to (5,0,10).
    ''' </summary>
    Public Shared Function updMaxMin(retCurves As List(Of Curve), minZ As Double, maxZ As Double) As List(Of Curve)
        'here we will assume the designer/modeller was a muppet and incorrectly specified the mins and max's
        If retCurves.Count <> 4 Then Return retCurves
        For Each cv As Curve In retCurves
            If Not TypeOf cv Is Line Then Return retCurves
        Next
        Dim retList As New List(Of Curve)
        Dim mline As Line = retCurves(0)
        Dim pnt1 As XYZ = mline.GetEndPoint(0)
        Dim pnt2 As XYZ = mline.GetEndPoint(1)
        Dim newLine As Line = Line.CreateBound(New XYZ(pnt1.X, pnt1.Y, minZ), New XYZ(pnt2.X, pnt2.Y, minZ))
        retList.Add(newLine)

        mline = retCurves(1)
        pnt1 = mline.GetEndPoint(0)
        pnt2 = mline.GetEndPoint(1)
        newLine = Line.CreateBound(New XYZ(pnt1.X, pnt1.Y, minZ), New XYZ(pnt2.X, pnt2.Y, maxZ))
        retList.Add(newLine)

        mline = retCurves(2)
        pnt1 = mline.GetEndPoint(0)
        pnt2 = mline.GetEndPoint(1)
        newLine = Line.CreateBound(New XYZ(pnt1.X, pnt1.Y, maxZ), New XYZ(pnt2.X, pnt2.Y, maxZ))
        retList.Add(newLine)

        mline = retCurves(3)
        pnt1 = mline.GetEndPoint(0)
        pnt2 = mline.GetEndPoint(1)
        newLine = Line.CreateBound(New XYZ(pnt1.X, pnt1.Y, maxZ), New XYZ(pnt2.X, pnt2.Y, minZ))
        retList.Add(newLine)
        Return retList
    End Function

    ''' <summary>
    ''' Needs at least four entries when the list is not Nothing. One distance is added for each of
    ''' the first four curves that is a Line, so any non-Line curve shortens the result and shifts
    ''' later indices. Edges pointing along +Z or -Z, within 0.001, get vViewExtension and all other
    ''' edges get 0. A loop from updMaxMin with vertical sides gives {0, e, 0, e}.
    ''' </summary>
    Public Shared Function getOffsetDistances(retcurves As List(Of Curve), vViewExtension As Double) As List(Of Double)
        Dim Dists As New List(Of Double)
        If retcurves IsNot Nothing Then
            For i = 0 To 3
                Dim crv As Line = TryCast(retcurves(i), Line)
                If crv IsNot Nothing Then
                    Dim dist As Double = 0
                    Dim dir As XYZ = crv.Direction
                    'to allow for the different offsets required depending which plan orientation we are on
                    If dir.nearlyequals(XYZ.BasisZ, 0.001) Then
                        dist = vViewExtension
                    ElseIf dir.nearlyequals(XYZ.BasisZ.Negate, 0.001) Then
                        dist = vViewExtension
                    Else
                        dist = 0
                    End If
                    Dists.Add(dist)
                End If
            Next
        End If
        Return Dists
    End Function
End Class
''' <summary>
''' Pairs an elevation view and a plan view under one mark; the constructor starts both on-sheet
''' flags as False.
''' </summary>
Public Class myPlanElevStore
    'purpose of this class is to do the following:
    'loop over all the plans
    'this could be done in a couple of ways
    'first to loop over all the plans and add the curtain walls to whatever plans they are in
    'then to loop over all the elevations and just leave them in whatever elevation there in
    'second to loop over all elevations
    'find the curtain walls then add them all to the associated plan
    Public Property Elev As View
    Public Property Plan As View
    Public Property Mark As String
    Public Sub New()
        PlanIsOnSheet = False
        ElevIsOnSheet = False
    End Sub
    Public Property PlanIsOnSheet As Boolean
    Public Property ElevIsOnSheet As Boolean
End Class
Public Class myHorizontalFaceSortClass
    Public Property Face As PlanarFace
    Public Property Distance As Double
    ''' <summary>
    ''' Reads Face.Origin, so Face must be set before RL is used.
    ''' </summary>
    Public ReadOnly Property RL As Double
        Get
            Return Face.Origin.Z
        End Get
    End Property
End Class
Friend Class myCurtainWallClassSorter
    Implements IComparer(Of myCurtainWallClass)
    ''' <summary>
    ''' Orders by MarkPadded using VB string operators, so the order follows the project's Option
    ''' Compare setting.
    ''' </summary>
    Public Function Compare(p1 As myCurtainWallClass, p2 As myCurtainWallClass) As Integer Implements IComparer(Of myCurtainWallClass).Compare
        If p1 Is Nothing Or p2 Is Nothing Then
            Return 0
        Else
            Return If(p1.MarkPadded < p2.MarkPadded, -1, If(p1.MarkPadded > p2.MarkPadded, 1, 0))
        End If
    End Function
End Class
Friend Class myMullionDimClassRLSorter
    Implements IComparer(Of myMullionDimClass)
    Public Function Compare(p1 As myMullionDimClass, p2 As myMullionDimClass) As Integer Implements IComparer(Of myMullionDimClass).Compare
        If p1 Is Nothing Or p2 Is Nothing Then
            Return 0
        Else
            Return p1.RL.CompareTo(p2.RL)
        End If
    End Function
End Class
Friend Class myMullionDimClassDistSorter
    Implements IComparer(Of myMullionDimClass)
    Public Function Compare(p1 As myMullionDimClass, p2 As myMullionDimClass) As Integer Implements IComparer(Of myMullionDimClass).Compare
        If p1 Is Nothing Or p2 Is Nothing Then
            Return 0
        Else
            Return p1.Dist.CompareTo(p2.Dist)
        End If
    End Function
End Class
Friend Class myHorizontalFaceSorter
    Implements IComparer(Of myHorizontalFaceSortClass)
    Public Function Compare(p1 As myHorizontalFaceSortClass, p2 As myHorizontalFaceSortClass) As Integer Implements IComparer(Of myHorizontalFaceSortClass).Compare
        If p1 Is Nothing Or p2 Is Nothing Then
            Return 0
        Else
            ' Distance is the primary key. Distances that differ by no more than 1e-8 count as a
            ' tie and fall back to RL ascending. Example: distances 2.0 and 2.0 + 5e-9 tie, so the
            ' face with RL 3 sorts before the face with RL 7.
            If Not p1.Distance.nearlyequals(p2.Distance, 0.00000001) Then
                Return p1.Distance.CompareTo(p2.Distance)
            Else
                Return p1.RL.CompareTo(p2.RL)
            End If
        End If
    End Function
End Class

Public Class uniqueWallClass
    Public Property Wall As Wall
    Public Property Name As String
    Public Property Count As Integer
    Public Property Ref As Reference
End Class
''' <summary>
''' Ties a view to its rotation angle, name, mark, wall and dimensions; hasBeenRotated starts False.
''' </summary>
Public Class myCropBoxRotatorClass
    Public Property hasBeenRotated As Boolean = False
    Public Property view As View
    Public Property angle As Double
    Public Property name As String
    Public Property Mark As String
    ''' <summary>
    ''' When no list has been assigned, each read returns a new empty list that is never stored, so
    ''' items added to it are lost. Assign a list through the setter first.
    ''' </summary>
    Public Property Dims As List(Of Dimension)
        Get
            If mdims IsNot Nothing Then Return mdims
            Return New List(Of Dimension)
        End Get
        Set(value As List(Of Dimension))
            mdims = value
        End Set
    End Property
    Private mdims As List(Of Dimension)
    Public Property Wall As Wall
End Class
Public Class myMullionDimClass
    Public Property Dist As Double
    Public Property Ref As Reference
    Public Property Face As Face
    Public Property PanelLine As Line 'in cases where the face really is a line
    Public Property CurtainGridLine As CurtainGridLine
    Public ReadOnly Property PlanarFace As PlanarFace
        Get
            Return TryCast(Face, PlanarFace)
        End Get
    End Property
    Public Property FamInst As FamilyInstance
    ''' <summary>
    ''' Uses the Z of the planar face's centroid first, then the panel line's origin Z. With neither
    ''' set, the getter reaches its end without a Return and yields 0.
    ''' </summary>
    Public ReadOnly Property RL As Double
        Get
            If PlanarFace IsNot Nothing Then
                Return PlanarFace.myCentroid.Z
            ElseIf PanelLine IsNot Nothing Then
                Return PanelLine.Origin.Z
            End If
        End Get
    End Property
    ''' <summary>
    ''' A planar face decides the result, even when PanelLine is also set. Without a planar face, a
    ''' panel line counts as horizontal when its endpoint Z values agree within 1e-8. With neither,
    ''' the getter yields False.
    ''' </summary>
    Public ReadOnly Property isHorizontal As Boolean
        Get
            Dim pf As PlanarFace = TryCast(Face, PlanarFace)
            If pf IsNot Nothing Then
                If pf.FaceNormal.nearlyequals(XYZ.BasisZ, 0.001, False, True) Then Return True
                Return False
            End If
            Dim pLine = PanelLine
            If pLine IsNot Nothing Then
                If pLine.GetEndPoint(0).Z.nearlyequals(pLine.GetEndPoint(1).Z, 0.00000001) Then
                    Return True
                Else
                    Return False
                End If
            End If
        End Get
    End Property
    Public ReadOnly Property FamSymbol As FamilySymbol
        Get
            Return FamInst.Symbol
        End Get
    End Property
    Public Property RevLinkIns As RevitLinkInstance

    ''' <summary>
    ''' Stops at the first entry whose Dist is within 1e-8 of val and hands it back through mmdRef;
    ''' when nothing matches, mmdRef keeps the value it came in with.
    ''' </summary>
    Public Shared Function myContainsDist(lv As List(Of myMullionDimClass), val As Double, Optional ByRef mmdRef As myMullionDimClass = Nothing) As Boolean
        For Each mmd As myMullionDimClass In lv
            If mmd.Dist.nearlyequals(val, 0.00000001) Then
                mmdRef = mmd
                Return True
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' Works like myContainsDist but matches on RL, so it inherits RL's 0 for entries with neither
    ''' a planar face nor a panel line.
    ''' </summary>
    Public Shared Function myContainsRL(lv As List(Of myMullionDimClass), val As Double, Optional ByRef mmdRef As myMullionDimClass = Nothing) As Boolean
        For Each mmd As myMullionDimClass In lv
            If mmd.RL.nearlyequals(val, 0.00000001) Then
                mmdRef = mmd
                Return True
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' Builds a new list in which every entry matching mm1 on both RL and Dist, within 1e-8, is
    ''' swapped for mm2, then reassigns the ByRef list. The caller's variable gets the new object,
    ''' while any other holder of the old list still sees the old contents.
    ''' </summary>
    Public Shared Function myReplace(ByRef lv As List(Of myMullionDimClass), mm1 As myMullionDimClass, mm2 As myMullionDimClass) As Boolean
        Dim ret As New List(Of myMullionDimClass)
        Dim didReplace As Boolean = False
        For Each itm As myMullionDimClass In lv
            If itm.RL.nearlyequals(mm1.RL, 0.00000001) AndAlso itm.Dist.nearlyequals(mm1.Dist, 0.00000001) Then
                ret.Add(mm2)
                didReplace = True
            Else
                ret.Add(itm)
            End If
        Next
        lv = ret
        Return didReplace
    End Function

    ''' <summary>
    ''' Keeps one entry per RL. When an entry at the same RL already exists, mmd replaces it only if
    ''' the existing Dist is greater, so the smallest distance wins. Example: with (RL 3, Dist 5) in
    ''' the list, adding (RL 3, Dist 2) replaces it, while adding (RL 3, Dist 7) changes nothing.
    ''' </summary>
    Public Shared Function myAddReplaceBasedOnRLandDistance(ByRef lv As List(Of myMullionDimClass), mmd As myMullionDimClass)
        Dim mmdRef As myMullionDimClass = Nothing
        If myContainsRL(lv, mmd.RL, mmdRef) Then
            If mmdRef.Dist.myGreaterThan(mmd.Dist, 0.00000001) Then
                myReplace(lv, mmdRef, mmd)
            End If
        Else
            lv.Add(mmd)
        End If
    End Function

    ''' <summary>
    ''' Mirror of the method above: keeps one entry per distance, and the entry with the lower RL
    ''' wins.
    ''' </summary>
    Public Shared Function myAddReplaceBasedOnDistanceAndRL(ByRef lv As List(Of myMullionDimClass), mmd As myMullionDimClass)
        Dim mmdRef As myMullionDimClass = Nothing
        If myContainsDist(lv, mmd.Dist, mmdRef) Then
            If mmdRef.RL.myGreaterThan(mmd.RL, 0.00000001) Then
                myReplace(lv, mmdRef, mmd)
            End If
        Else
            lv.Add(mmd)
        End If
    End Function

    ''' <summary>
    ''' Priority order is grid line, then panel line, then face. A host-document face reference, or
    ''' Nothing, is returned when none of the first two is set.
    ''' </summary>
    Public ReadOnly Property dimRef As Reference
        Get
            If CurtainGridLine IsNot Nothing Then
                If RevLinkIns Is Nothing Then
                    ' Host grid line: the stable string is its UniqueId followed by ":0:LINEAR",
                    ' parsed against the grid line's own document.
                    Dim sr As String = $"{CurtainGridLine.UniqueId}:{0}:{"LINEAR"}"
                    Return Reference.ParseFromStableRepresentation(CurtainGridLine.Document, sr)
                Else
                    ' Linked grid line: the link instance UniqueId and the RVTLINK marker come
                    ' before the grid line's element id, and the string is parsed against
                    ' MYactiveDoc.doc.
                    Dim sr As String = $"{RevLinkIns.UniqueId}:0:RVTLINK:{CurtainGridLine.Id}:0:LINEAR"
                    Return Reference.ParseFromStableRepresentation(MYactiveDoc.doc, sr)
                End If
            ElseIf PanelLine IsNot Nothing Then
                'case of external walls with attached mullions that are perpendicular to and cause new begin/end coordinates of panel curve
                If RevLinkIns Is Nothing Then
                    Return PanelLine.Reference
                Else
                    Return PanelLine.Reference.CreateLinkReference(RevLinkIns)
                End If
            ElseIf RevLinkIns Is Nothing Then
                If Face IsNot Nothing Then
                    Return Face.Reference
                End If
                Return Nothing
            Else
                'this bit is to pick up linked instance panel reference
                'seems a bit convoluted but it works!
                Dim ss As String = Face.Reference.CreateLinkReference(RevLinkIns).ConvertToStableRepresentation(MYactiveDoc.doc)
                ' Converts the face's link reference to its stable string and splits it on colons.
                ' Fields 0, 2, 4 and 5 are then reused around an INSTANCE marker and the family
                ' symbol id, so FamInst must be set and the string must have at least six fields.
                Dim vals As String() = ss.Split(":"c)
                Dim sr As String = $"{vals(0)}:0:RVTLINK:{vals(2)}:0:INSTANCE:{FamSymbol.Id}:{vals(4)}:{vals(5)}"
                Return Reference.ParseFromStableRepresentation(MYactiveDoc.doc, sr)
            End If
        End Get
    End Property
End Class
''' <summary>
''' Pairs a wall reference with the wall so references can be grouped or sorted by the wall's mark.
''' </summary>
Public Class mySortWallRefsbyMark
    Public Property Ref As Reference
    Public Property Wall As Wall
    Public ReadOnly Property Mark As String
        Get
            Dim parFound As Boolean = False
            ' Calls Utils.GetSetParVal on every read, passing the parameter name "Mark" and
            ' "NotSet"; the returned string becomes the mark.
            Return Utils.GetSetParVal(Wall, "Mark", "NotSet", False, Nothing, False, Nothing, False, -1, parFound, False, Nothing, False, False)
        End Get
    End Property
End Class
