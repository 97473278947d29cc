' Adds shared helpers to the partial tagView class for placing Revit independent tags and choosing
' offset positions for them. CreateIndependentTag creates a tag at the element's model
' bounding-box midpoint, through the link transform when the element lives in a linked document.
' It then measures element and tag in one orientation and places the tag in one of three ways:
' near a room edge with a clash search in plan views, from a chosen bounding-box origin in other
' views without a leader, or with a leader routed beside the section box. Each move is committed
' and a fresh transaction opened, either the caller's t when tlocal is True or the class's own
' through transStop and transStart, so a transaction must already be running. moveWallTagPlanPt
' and moveTagPlanPt turn a step index into a shifted point, along a wall curve or across the tag's
' orientation.
Imports System.Math
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports Autodesk.Revit
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.DB.Plumbing
Imports Autodesk.Revit.DB.Structure
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Selection
Imports Autodesk.Revit.DB.ExtensibleStorage
Imports Autodesk.Revit.UI.Events
Imports Autodesk.Windows
Imports System.Runtime.InteropServices
Imports DocumentFormat.OpenXml.Office.CustomUI

Partial Public Class tagView
    Implements IExternalCommand


    '''<summary>
    ''' Creates an Independent Tag for a given element without a leader. For columns when in a plan view, it will be centered on the column: 
    ''' When it is not possible to place the tag with the original origin point, a given direction is added towards it. The minimum width and height 
    ''' of the tag must be known.
    '''</summary>
    ''' <param name="ele">Element to tag</param>
    ''' <param name="v">Host view of element</param>
    ''' <param name="document">Control document</param>
    ''' <param name="failure">Failure information for debugging</param>
    ''' <param name="tagRotation">Whether or not to rotate the tag to horizontal or vertical</param>
    ''' <param name="roomBorder">Border distance for room (used to account for color fills) if tagging a door</param>
    ''' <returns></returns>
    Public Shared Function CreateIndependentTag(ByVal ele As Element, ByVal v As View,
                                                Optional ByVal document As Document = Nothing,
                                                Optional ByVal hasleader As Boolean = True,
                                                Optional ByVal myTextOrigin As textOrigin = textOrigin.None,
                                                Optional ByRef failure As String = "",
                                                Optional ByVal tagRotation As tagRot = tagRot.Free,
                                                Optional ByVal roomBorder As Double = 0,
                                                Optional ByVal cats As List(Of Category) = Nothing,
                                                Optional ByVal rms As List(Of Room) = Nothing,
                                                Optional ByVal t As Transaction = Nothing,
                                                Optional ByVal tlocal As Boolean = False,
                                                Optional ByVal allfams As List(Of FamilyInstance) = Nothing,
                                                Optional ByRef retClashMoveFailed As Boolean = False,
                                                Optional ByVal tagMd As TagMode = TagMode.TM_ADDBY_CATEGORY,
                                                Optional ByVal minZofView As Double = -9999,
                                                Optional ByVal detectClashes As Boolean = True,
                                                Optional ByVal includeSideOn As Boolean = False,
                                                Optional ByRef noTag As Boolean = False,
                                                Optional ByVal elementRef As Reference = Nothing) As IndependentTag

        ' Maps each textOrigin to a bounding-box origin point with its horizontal and vertical
        ' directions; filled only when myTextOrigin is not None, otherwise it stays Nothing when
        ' later passed to the clash searches.
        Dim tOris As SortedList(Of textOrigin, myBoundingboxOriginsandVectors)
        ' Direction of the room-edge move; assigned only inside the nearest-edge Select Case.
        Dim allelepts As XYZ


        Dim op As TagOrientation = TagOrientation.Horizontal
        Dim obo As myBoundingboxOriginsandVectors = Nothing
        Dim tbo As myBoundingboxOriginsandVectors = Nothing
        Dim gT As Autodesk.Revit.DB.Transform

        ' A leader forces MiddleCenter, so leadered tags always go through the bounding-box origin
        ' branch below.
        If hasleader = True Then
            myTextOrigin = textOrigin.MiddleCenter
        End If
        Dim elew As Double = 0
        Dim eleh As Double = 0

        ' Stays True for sections and elevations; plan views, whose view direction is +Z or -Z,
        ' set it False below.
        Dim isHorizontalView As Boolean = True '1 = horizontal, 0 = vertical

        '1) place element's bounding box bottomleft point at origin point (when horizontal, vertical when vertical)
        '2) if room tag, run through doors and place one by one at bottomleft point of element's bounding box

        Dim hasclash As Boolean = False

        If v.ViewDirection.IsAlmostEqualTo(New XYZ(0, 0, 1), 0.001) Or v.ViewDirection.IsAlmostEqualTo(New XYZ(0, 0, -1), 0.001) Then
            isHorizontalView = False
        End If




        Dim famInst As FamilyInstance
        Dim bb As BoundingBoxXYZ

        If Not myTextOrigin = textOrigin.None Then
            famInst = TryCast(ele, FamilyInstance)

            ' In non-plan views, unless includeSideOn is set, a family instance is rejected with a
            ' failure note when its facing orientation differs from the view direction; linked
            ' instances have their facing turned by the link transform before comparing.
            If includeSideOn = False And isHorizontalView = True Then
                If ele.Document.IsLinked = False Then
                    If Not famInst Is Nothing Then 'only do this for families

                        If famInst.FacingOrientation.Normalize.IsAlmostEqualTo(v.ViewDirection, 0.001) = False Then
                            failure &= ele.Name & "{Ignoring side on element}"
                            Return Nothing
                        End If
                    End If
                Else
                    ' For a linked element the link instance comes from elementRef; if either it
                    ' or the family instance is missing, the side-on check is skipped.
                    Dim els As RevitLinkInstance = ExtensionsModule.myGetLinkInstance(elementRef)
                    If Not famInst Is Nothing AndAlso Not els Is Nothing Then

                        If Not els.GetTransform.OfVector(famInst.FacingOrientation).Normalize.IsAlmostEqualTo(v.ViewDirection, 0.001) Then
                            failure &= ele.Name & "{Ignoring side on element}"
                            Return Nothing
                        End If
                    End If
                End If
            End If


            ' Family instances are measured from their symbol's box via
            ' getFamilyInstanceBoundingBoxUsingSymbol, other elements from their box in the view;
            ' a missing box returns Nothing without a failure note.
            If Not famInst Is Nothing Then
                bb = getFamilyInstanceBoundingBoxUsingSymbol(ele, v, isHorizontalView)
            Else
                bb = ele.get_BoundingBox(v)
            End If
            If bb Is Nothing Then
                Return Nothing
            End If
            tOris = myGetOriginPoints(bb, v.RightDirection)

            ' obo is the requested origin and tbo the top centre; both are later offset by the
            ' tag's half size.
            obo = tOris(myTextOrigin)
            tbo = tOris(textOrigin.TopCenter)
            Dim mbo As myBoundingboxOriginsandVectors = tOris(textOrigin.MiddleCenter)

            ' In non-plan views sizes come from the symbol box with the flag Not isHorizontalView
            ' (False); plan views use the element's own box in the view.
            If isHorizontalView Then
                elew = myBBWidth(bb, Not isHorizontalView)
                eleh = myBBHeight(bb, Not isHorizontalView)
            Else
                Dim bb2 As BoundingBoxXYZ = ele.get_BoundingBox(v)
                elew = myBBWidth(bb2)
                eleh = myBBHeight(bb2)
            End If
        Else
            ' Reached only when hasleader is False and no origin was requested: sizes are still
            ' measured but bb, tOris and obo stay Nothing.
            Dim bb2 As BoundingBoxXYZ = getFamilyInstanceBoundingBoxUsingSymbol(ele, v, isHorizontalView)
            If isHorizontalView Then
                elew = myBBWidth(bb2, Not isHorizontalView)
                eleh = myBBHeight(bb2, Not isHorizontalView)
            Else
                Dim bb3 As BoundingBoxXYZ = ele.get_BoundingBox(v)
                elew = myBBWidth(bb3)
                eleh = myBBHeight(bb3)
            End If
        End If

        ' Model-space box midpoint in the element's own document coordinates; the tag is created
        ' here and most later moves are taken relative to it.
        Dim atMidpoint As XYZ = myMidPoint(ele.get_BoundingBox(Nothing))


        ' Identity for host elements; replaced by the link's total transform so the midpoint lands
        ' in host coordinates.
        gT = Autodesk.Revit.DB.Transform.Identity

        'sample by ele id
        Dim myLinkInstance As RevitLinkInstance = ExtensionsModule.myGetLinkInstance(elementRef)
        Dim tag1 As IndependentTag = Nothing
        Try
            If ele.Document.IsLinked = False Then 'host
                Dim elRef1 As Reference = New Reference(ele)

                tag1 = independenttag.Create(v.Document, v.Id, New Reference(ele), hasleader, tagMd, op, gT.OfPoint(atMidpoint))
            Else
                ' Without elementRef, each link instance holding the element is tried and the tag
                ' is created for the first whose link reference resolves to that instance's Id; if
                ' none matches, tag1 stays Nothing.
                If elementRef Is Nothing Then
                    For Each lnk In Utils.getRevitLinkInstancesOfElement(ele, v.Document)
                        gT = lnk.GetTotalTransform
                        Dim elRef1 As Reference = New Reference(ele).CreateLinkReference(lnk)

                        If elRef1.ElementId.IntegerValue = lnk.Id.IntegerValue Then
                            tag1 = independenttag.Create(v.Document, v.Id, elRef1, hasleader, tagMd, op, gT.OfPoint(atMidpoint))
                            Exit For
                        End If
                    Next
                Else
                    ' With elementRef the reference is used as given and only its link's transform
                    ' is looked up.
                    gT = myGetLinkInstance(elementRef).GetTotalTransform
                    tag1 = independenttag.Create(v.Document, v.Id, elementRef, hasleader, tagMd, op, gT.OfPoint(atMidpoint))
                End If
            End If

            If Not tag1 Is Nothing Then
                myRotateTag(tag1, tagRotation) 'rotate tag if necessary
            End If
            ' Without clash detection the function returns straight after creation and rotation,
            ' so all placement logic below runs only when detectClashes is True.
            If detectClashes = False Then
                Return tag1
            End If
        Catch ex As Exception
            ' A creation error mentioning "no loaded tag" only sets noTag; any other message is
            ' appended to failure; both return Nothing.
            If ex.Message.contains("no loaded tag") Then

                noTag = True

            Else


                failure &= ex.Message & "}"


            End If
            Return Nothing
        End Try
        Dim tbb As BoundingBoxXYZ

        tbb = tag1.get_BoundingBox(v)

        'They host view direction affects orientation of the tag so we need to always measure the tag's width and height in the same orientation
        'that we initially measured the element
        Dim tw = myBBWidth(tbb, Not isHorizontalView)
        Dim th = myBBHeight(tbb, Not isHorizontalView)

        ' Example: tw 1.2 and elew 1.0 give 1.2 > 1.1, True; tw 1.05 gives False, so the tag is
        ' treated as fitting alongside the element.
        Dim tag_w_ge_eleW = (tw / elew) > 1.1 'to avoid horizontal linear tags fitting say for example a square door which it usually 
        'won't and so is forced to go north/south. 10% tolerance 1.1.

        'if tag rot is horiz then this should remain false. The naming convention of tagrot is reversed , ie the tag family when set to SetRotation=1
        'is set so a Set method parameter is floating allowing us to set the rotation, TagOrientation.Horizontal =0 and the 
        'tag with SetRotation=0 is a fixed parameter with the value of 1

        If tagRotation = tagRot.Vertical Then
            tag_w_ge_eleW = True
        End If
        If tagRotation = tagRot.Horizontal Then
            tag_w_ge_eleW = False
        End If

        ' Plan-view placement: optional rotation, a room-edge nudge, then a clash search.
        If isHorizontalView = False Then
            'With steel framing indeps ie trusses, for example, setting the rotation parameter will automatically make the tag change rotation
            ' when set as a linear tag and will therefore distort the original tw and th. So these need to be remeasured.
            If tagRotation = tagRot.Vertical Or (tagRotation = tagRot.Free And tw > elew And th > elew And tw < th) Then
                Dim rottag As Parameter = tag1.get_Parameter(BuiltInParameter.TAG_ROTATION_PARAM)

                If Not rottag.IsReadOnly Then
                    rottag.Set(1)
                    bb = tag1.get_BoundingBox(v)
                    Dim et As Double = tw
                    tw = th
                    th = et
                End If

            End If

            ' 999 is passed to clashDetectPlan as the room area when no room is found or the tag
            ' already fits inside the element.
            Dim rmarea As Double = 999
            ' The room nudge runs only when the tag is wider or taller than the element.
            If elew < tw Or eleh < th Then
                Dim roo As Room = myGetRoom(TryCast(ele, FamilyInstance), roomType.Room)
                If Not roo Is Nothing Then

                    Dim tol As Double = 0
                    ' Distances from the element midpoint to each of the four room lines pick the
                    ' nearest edge; rvc(0) and rvc(2) push along the up axis, rvc(1) and rvc(3)
                    ' along the right axis.
                    Dim rvc As Line() = getRoomBoundingBoxinView(roo, v, tol)
                    Dim rbb As BoundingBoxXYZ = roo.get_BoundingBox(v)

                    Dim dtxline As Double = XYZMath.DistToSegment(atMidpoint, rvc(0))
                    Dim dtyline As Double = XYZMath.DistToSegment(atMidpoint, rvc(1))
                    Dim dtxline1 As Double = XYZMath.DistToSegment(atMidpoint, rvc(2))
                    Dim dtyline1 As Double = XYZMath.DistToSegment(atMidpoint, rvc(3))

                    Dim mindist As Double = Math.Min(dtxline, dtyline)
                    mindist = Math.Min(mindist, dtxline1)
                    mindist = Math.Min(mindist, dtyline1)

                    Dim tgrot As Integer = 0
                    Dim tagDist As Double = 0
                    ' The tag is pushed only when the nearest edge lies within 1 plus roomBorder
                    ' of the midpoint.
                    If mindist < 1 + roomBorder Then
                        ' Case Is = compares against each distance in order, so on a tie the
                        ' earlier line wins; up-axis cases set rotation 1 and use heights,
                        ' right-axis cases use widths.
                        Select Case mindist
                            Case Is = dtxline
                                allelepts = v.UpDirection
                                tgrot = 1
                                tagDist = th + eleh
                            Case Is = dtyline
                                allelepts = v.RightDirection.Negate
                                tagDist = tw + elew

                            Case Is = dtxline1
                                allelepts = v.UpDirection.Negate
                                tgrot = 1
                                tagDist = th + eleh

                            Case Is = dtyline1
                                allelepts = v.RightDirection
                                tagDist = tw + elew
                        End Select

                        ' Vertical forces rotation 1; Horizontal leaves the parameter untouched;
                        ' Free applies the edge choice.
                        If tagRotation = tagRot.Vertical Then
                            tgrot = 1
                        End If
                        If tagRotation <> tagRot.Horizontal Then
                            Dim rottag As Parameter = tag1.get_Parameter(BuiltInParameter.TAG_ROTATION_PARAM)
                            If Not rottag.IsReadOnly Then
                                rottag.Set(tgrot)
                            End If
                        End If


                        tw = myBBWidth(tag1.Get_BoundingBox(v), Not isHorizontalView)

                        ' Example: th 0.5 and eleh 0.3 give tagDist 0.8 and a move of 0.8/2 + 0.15
                        ' = 0.55; the move never drops below 0.2.
                        ElementTransformUtils.MoveElement(document, tag1.Id, allelepts.Multiply(Max(0.2, (tagDist / 2) + 0.15)))
                    End If
                    rmarea = roo.Area
                Else
                    Debug.Print("Unable to find family room: " & ele.Id.ToString)
                End If
                ' Committing and restarting after each move repeats throughout; the later steps
                ' read the tag's head position and bounding box, which the commit brings up to
                ' date.
                If tlocal Then
                    t.Commit()
                    t.Start()
                Else
                    transStop()
                    transStart("TagView")
                End If
            End If

            If detectClashes Then
                ' The plan clash search starts from the current head; hasclash is read back
                ' afterwards, and on a clash the tag stays put and retClashMoveFailed is set.
                Dim eleloc As XYZ = tag1.TagHeadPosition

                Dim newpt As XYZ = clashDetectPlan(v, eleloc, tag1, tOris, allfams, hasclash, rmarea)

                If hasclash = True Then
                    retClashMoveFailed = True
                End If
                If hasclash = False Then
                    ElementTransformUtils.MoveElement(document, tag1.Id, newpt - eleloc)
                End If
                If tlocal Then
                    t.Commit()
                    t.Start()
                Else
                    transStop()
                    transStart("TagView")
                End If
            End If
        Else

            ' Non-plan placement without a leader depends on obo, so it needs a requested origin.
            If hasleader = False Then
                If Not obo Is Nothing Then

                    ' Horizontal placement is used when the tag fits within 10% of the element
                    ' width or its rotation parameter is read-only.
                    If tag_w_ge_eleW = False Or tag1.get_Parameter(BuiltInParameter.TAG_ROTATION_PARAM).IsReadOnly = True Then

                        ' Example: tw 1.0 and th 0.4 put the tag 0.6 along the origin's horizontal
                        ' and 0.3 along its vertical direction.
                        Dim movvec As XYZ = obo.OriginPt + (obo.HorizontalDirection.Multiply(tw / 2 + 0.1)) + (obo.VerticalDirection.Multiply(th / 2 + 0.1))

                        'does the tag fit at that location?
                        If detectClashes = False Then
                            ElementTransformUtils.MoveElement(document, tag1.Id, movvec - atMidpoint)

                            If tlocal Then
                                t.Commit()
                                t.Start()
                            Else
                                transStop()

                                transStart("TagView")
                            End If
                        Else
                            ' With clash detection the search starts at the origin itself; the
                            ' move is applied only when the result is at or above minZofView,
                            ' whose default -9999 admits any height.
                            movvec = obo.OriginPt

                            Dim newloc As XYZ = clashDetect(v, movvec, tag1, tOris, allfams, hasclash)
                            If newloc.Z >= minZofView Then
                                ElementTransformUtils.MoveElement(document, tag1.Id, newloc - atMidpoint)
                            End If
                            If hasclash = True Then
                                retClashMoveFailed = True
                            End If

                            If tlocal Then
                                t.Commit()
                                t.Start()
                            Else
                                transStop()
                                transStart("TagView")
                            End If
                        End If
                    ElseIf eleh < tw Then
                        'Check where tag is, if naturally vertical then rotate and move to furthest from mid point
                        Dim bb2 As BoundingBoxXYZ = ele.get_BoundingBox(Nothing)
                        Dim mid As XYZ = (bb2.Max + bb2.Min) / 2
                        Dim bot As XYZ = New XYZ(mid.X, mid.Y, bb2.Max.Z)
                        Dim topBo As XYZ = tOris(textOrigin.TopCenter).OriginPt
                        ' Places the rotated tag below the top centre by half its length plus 0.1,
                        ' along the negated vertical direction.
                        Dim movvec As XYZ = topBo + (tbo.VerticalDirection.Negate.Multiply(tw / 2 + 0.1))

                        tag1.get_Parameter(BuiltInParameter.TAG_ROTATION_PARAM).Set(1)
                        ElementTransformUtils.MoveElement(document, tag1.Id, movvec - atMidpoint)

                        If tlocal Then
                            t.Commit()
                            t.Start()
                        Else
                            transStop()

                            transStart("TagView")
                        End If

                        If detectClashes Then
                            Dim ishor As Boolean = False
                            ' The tag already sits at movvec, so the clash result is applied as an
                            ' offset from movvec instead of atMidpoint.
                            Dim newloc As XYZ = clashDetect(v, movvec, tag1, tOris, allfams, ishor)
                            If newloc.Z >= minZofView Then
                                ElementTransformUtils.MoveElement(document, tag1.Id, newloc - movvec)
                            End If
                            If ishor = True Then
                                retClashMoveFailed = True
                            End If

                            If tlocal Then
                                t.Commit()
                                t.Start()
                            Else
                                transStop()
                                transStart("TagView")
                            End If
                        End If
                    Else
                        ' The element is at least as tall as the tag's width, so the tag is turned
                        ' vertical and left at the midpoint.
                        tag1.get_Parameter(BuiltInParameter.TAG_ROTATION_PARAM).Set(1)

                        If tlocal Then
                            t.Commit()
                            t.Start()
                        Else
                            transStop()

                            transStart("TagView")
                        End If

                        If detectClashes Then
                            Dim ishor As Boolean = False
                            Dim newloc As XYZ = clashDetect(v, atMidpoint, tag1, tOris, allfams, ishor)
                            ' Here the result must lie strictly above minZofView; the other
                            ' branches also accept equality.
                            If newloc.Z > minZofView Then
                                ElementTransformUtils.MoveElement(document, tag1.Id, newloc - atMidpoint)
                            End If
                            If ishor = True Then
                                retClashMoveFailed = True
                            End If

                            If tlocal Then
                                t.Commit()
                                t.Start()
                            Else
                                transStop()

                                transStart("TagView")
                            End If
                        End If

                    End If

                Else
                    writelog("Tag moving failed for: " & ele.Name & ", ID: " & ele.Id.IntegerValue.ToString &
                       ", OriVec is nothing")
                End If
            Else
                'Add leader end offset upwards to avoid potential clash with another tag leader sharing the same endpoint
                'Then repetitively move up the tag attached to leader until clash is resolved

                Dim ospbbc As BoundingBoxXYZ = Nothing
                Dim ospbbp As String = ""

                ' Fills ospbbc with the section view's box; the leader is routed to whichever side
                ' of that box is nearer.
                ExtensionsModule.myViewMidPtandBB(TryCast(v, ViewSection), ospbbp, ospbbc, 0)

                ' Both box corners are flattened to the element's Z so only plan distance picks
                ' the side.
                Dim spMinDo As XYZ = New XYZ(ospbbc.Min.X, ospbbc.Min.Y, atMidpoint.Z)
                Dim spMaxDo As XYZ = New XYZ(ospbbc.Max.X, ospbbc.Max.Y, atMidpoint.Z)
                Dim glbMinDo As Double = XYZMath.FindDistance(atMidpoint, spMinDo, False)
                Dim glbMaxDo As Double = XYZMath.FindDistance(atMidpoint, spMaxDo, False)
                Dim shortestDist As Double = Math.Min(glbMinDo, glbMaxDo)

                Dim dirDo As XYZ = v.RightDirection
                Dim mSpPo As XYZ = spMaxDo
                ' When the min corner is nearer, the leader runs in -RightDirection and anchors at
                ' that corner.
                If glbMinDo < glbMaxDo Then
                    dirDo = v.RightDirection.Negate
                    mSpPo = spMinDo
                End If

                ' Example with tw 1.0: the elbow sits 0.2 beyond the box side, the head 0.7
                ' beyond, and the free leader end on the element midpoint.
                tag1.LeaderEndCondition = LeaderEndCondition.Free
                Dim leaderBendPt As XYZ = mSpPo + (dirDo * 0.2)
                Dim taggedRef As Reference = tag1.GetTaggedReferences.First
                tag1.SetLeaderElbow(taggedRef, leaderBendPt)
                Dim leaderTagPt As XYZ = mSpPo + (dirDo * (tw / 2 + 0.2))
                tag1.TagHeadPosition = leaderTagPt
                tag1.SetLeaderEnd(taggedRef, atMidpoint)

                ' Against each other tag in turn: while its head is within th in Z and within tw*2
                ' overall, this tag rises by th + 0.2 and the test repeats; earlier tags are not
                ' rechecked after a later rise.
                Dim vntags As List(Of IndependentTag) = getTagsinView(v)
                For Each vntag In vntags
                    Do
                        If Not vntag.Id.Equals(tag1.Id) Then
                            If nearlyequals(vntag.TagHeadPosition.Z, tag1.TagHeadPosition.Z, th) Then 'if tag on same z level at all
                                If nearlyequals(vntag.TagHeadPosition, tag1.TagHeadPosition, tw * 2) Then
                                    ElementTransformUtils.MoveElement(document, tag1.Id, New XYZ(0, 0, th + 0.2))
                                    Continue Do
                                End If
                            End If
                        End If
                        Exit Do
                    Loop
                Next


            End If


        End If

        ' The tag is returned even when a clash move failed; callers read retClashMoveFailed for
        ' that.
        Return tag1
    End Function


    ''' <summary>
    ''' Shifts pt by the vector between the curve's midpoint and a point further along the curve,
    ''' for stepping wall tags apart; index 0 returns pt unchanged.
    ''' </summary>
    Public Shared Function moveWallTagPlanPt(ByVal pt As XYZ, ByVal tag As IndependentTag, ByVal v As View, ByVal ind As Integer, ByVal c As Curve) As XYZ
        If ind = 0 Then
            Return pt
        End If

        Dim bb As BoundingBoxXYZ = tag.get_BoundingBox(v)
        Dim width As Double = myBBWidth(bb)
        Dim height As Double = myBBHeight(bb)
        ' The step uses the tag's larger box side times the index's size, so offset grows with
        ' |ind| and is then multiplied by ind again for the parameter shift.
        Dim offset As Double = Max(width, height) * Abs(ind)

        Dim lstp As Double = c.GetEndParameter(0)
        Dim lenp As Double = c.GetEndParameter(1)

        Dim midc As XYZ = c.Evaluate(0.5, True)

        ' Example: end parameters 0 and 10, tag 0.8 by 0.3, ind 1: offset 0.8, target 5.8, inside
        ' the limits 0.4 and 9.6; ind 2 gives offset 1.6 and target 8.2, still inside 0.8 and 9.2.
        Dim nlepa As Double = ((lstp + lenp) / 2) + (offset * ind)
        ' A target within half an offset of either end returns pt unshifted.
        If nlepa > (lenp - offset / 2) Then
            Return pt
        End If

        If nlepa < lstp + offset / 2 Then
            Return pt
        End If

        ' The midpoint is evaluated at normalized 0.5 while the target uses the raw parameter;
        ' their difference is added to pt.
        Dim vec As XYZ = c.Evaluate((lstp + lenp) / 2 + offset * ind, False).Subtract(midc)

        Return pt.Add(vec)

    End Function

    ''' <summary>
    ''' Indexes 1 to 4 step the tag one or two slots to either side of pt across its reading
    ''' direction; index 0, or a view whose right direction is not at a square angle, returns pt
    ''' unchanged.
    ''' </summary>
    Public Shared Function moveTagPlanPt(ByVal pt As XYZ, ByVal tag As IndependentTag, ByVal v As View, ByVal ind As Integer) As XYZ
        'Move the asymmetrical tag up, down, left, or right by the larger of the axes dimension

        Dim allelepts1 As XYZ = New XYZ
        Dim va As Double = XYZMath.vectorToAngle(v.RightDirection)
        If isSquareRadianAngle(va, 0.001) = False Then
            Return pt
        End If

        ' Rotation 0 steps along the view's up axis by tag height plus 0.1; any other value steps
        ' along the right axis by width plus 0.1.
        Dim vorot As Integer = tag.get_Parameter(BuiltInParameter.TAG_ROTATION_PARAM).AsInteger
        Dim bb As BoundingBoxXYZ = tag.get_BoundingBox(v)

        Dim taggw As Double = myBBWidth(bb)
        Dim taggh As Double = myBBHeight(bb)
        ' Example: height 0.3 and ind 3 move up 2 × 0.4 = 0.8; any ind outside 0 to 4 matches no
        ' case and the function returns Nothing.
        Select Case vorot
            Case Is = 0
                Select Case ind
                    Case Is = 0
                        Return pt
                    Case Is = 1
                        Return pt.Add(v.UpDirection.Multiply(taggh + 0.1))
                    Case Is = 2
                        Return pt.Add(v.UpDirection.Negate.Multiply(taggh + 0.1))
                    Case Is = 3
                        Return pt.Add(v.UpDirection.Multiply(2 * (taggh + 0.1)))
                    Case Is = 4
                        Return pt.Add(v.UpDirection.Negate.Multiply(2 * (taggh + 0.1)))
                End Select
            Case Else
                Select Case ind
                    Case Is = 0
                        Return pt
                    Case Is = 1
                        Return pt.Add(v.RightDirection.Multiply(taggw + 0.1))
                    Case Is = 2
                        Return pt.Add(v.RightDirection.Negate.Multiply(taggw + 0.1))
                    Case Is = 3
                        Return pt.Add(v.RightDirection.Multiply(2 * (taggw + 0.1)))
                    Case Is = 4
                        Return pt.Add(v.RightDirection.Negate.Multiply(2 * (taggw + 0.1)))
                End Select
        End Select

    End Function

End Class
