' Creates reference callouts in the active view that refer to the views returned by
' getAllDependentViews for it, one callout per view the user picks. If the callout category is
' hidden, it offers to show it, and it skips views that an existing callout already references.
' For each chosen view, the callout rectangle comes from that view's crop box. Its outline comes
' from the crop shape or, failing that, from the bottom of the view's scope box. Each callout is
' committed in its own transaction inside one group that is assimilated into a single undo step.
' An added-element trigger runs around the loop so that new callouts can receive their outline. A
' log of the created callouts is shown last.
#Region "Namespaces"
Imports System
Imports System.Collections.Generic
Imports System.Linq
Imports System.Windows.Media.Media3D
Imports System.Windows.Media
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.ExtensibleStorage
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Selection
Imports Autodesk.Revit.DB.Architecture
#End Region

<Transaction(TransactionMode.Manual)>
<Regeneration(RegenerationOption.Manual)>
<Journaling(JournalingMode.UsingCommandData)>
Public Class refcallouts
    Implements IExternalCommand
    Public Shared mdoc As UIDocument
    Public Shared app As Autodesk.Revit.ApplicationServices.Application
    Public Shared commandData As ExternalCommandData
    Public Function Execute(ByVal commandData As ExternalCommandData, ByRef message As String, ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute
        ' Stored in the shared field because refCallOuts passes it to the added-element trigger.
        app = commandData.Application.Application
        Dim doc As Document = commandData.Application.ActiveUIDocument.Document
        mdoc = commandData.Application.ActiveUIDocument
        myDocInit(commandData)
        regularCheckLicense()
        refCallOuts()
        transStop()
        Return Nothing
    End Function
    Public Sub refCallOuts()
        Dim Vu = setActiveView()
        Dim twoD As Boolean = False
        ' Matching "lan" catches plan view types, so FloorPlan and CeilingPlan give True and
        ' Section gives False; the flag is passed to myBBWidth and myBBHeight.
        If Vu.ViewType.ToString.Contains("lan") Then
            twoD = True
        End If
        Dim lstRefCallouts As List(Of ElementId) = Vu.GetReferenceCallouts
        Dim calloutCat As Category = getCatbyID(BuiltInCategory.OST_Callouts)
        If calloutCat IsNot Nothing Then
            ' If the user declines, the command carries on with the category still hidden; it
            ' stops only when the category's visibility cannot be controlled in this view.
            If calloutCat.Visible(Vu) = False Then
                If MsgBoxResult.Yes = MsgBox("'Call Out' category is not visible in this view. Correct?", MsgBoxStyle.YesNo) Then
                    If calloutCat.AllowsVisibilityControl(Vu) Then
                        transStart("Reveal CallOut category")
                        Try
                            calloutCat.Visible(Vu) = True
                        Catch ex As Exception
                            MsgBox("Unable to make category 'Call Out' visible")
                        End Try
                        transStop()
                    Else
                        MsgBox("Unable to make category 'Call Out' visible")
                        Return
                    End If
                End If
            End If
        End If
        Dim existingCallout As New List(Of ElementId)
        If lstRefCallouts.Count > 0 Then
            Dim idd As ElementId
            For Each idd In lstRefCallouts
                Dim eidd As ElementId
                Try
                    ' Gathers the views already referenced by callouts in this view; a failure for
                    ' one callout is printed and skipped.
                    eidd = ReferenceableViewUtils.GetReferencedViewId(Vu.Document, idd)
                    existingCallout.Add(eidd)
                Catch ex As Exception
                    Debug.Print(ex.Message)
                End Try
            Next
        End If
        Dim alldepviews As List(Of View) = getAllDependentViews(Vu)
        Dim dependantViews As New List(Of View)
        For Each v As View In alldepviews
            ' Only views that have a primary view and are not yet referenced are offered for
            ' selection.
            If v.GetPrimaryViewId <> ElementId.InvalidElementId Then
                If Not existingCallout.Contains(v.Id) Then
                    dependantViews.Add(v)
                End If
            End If
        Next
        If dependantViews.Count = 0 Then
            MsgBox("There are no dependent views that can be used for a reference callout.")
            Return
        End If
        Dim refArray As String() = Nothing
        Dim validViews As List(Of View) = selectViews(dependantViews, "Select views for callout reference creation", "Create Callouts", False, "CREATE CALLOUTS", False, refArray, "default", False)
        If validViews Is Nothing OrElse validViews.Count = 0 Then
            Return
        End If
        Dim count As Integer = 0
        Dim output As String = ""
        ' Started before the transaction group and stopped after it; each loop pass reads
        ' Command.trappedElementIDs once its callout is committed.
        addedItemsTrapper.StartAddedElementTrigger(Vu.Document, app)
        ' Assimilate at the end merges every per-view transaction into a single undo entry.
        Using tnew As New TransactionGroup(Vu.Document, "Create Callouts")
            tnew.Start()
            transStart("CreateCallouts")
            For Each v As View In validViews
                Try
                    Dim bb As BoundingBoxXYZ = v.CropBox
                    ' Crop box corners are in the view's local frame, so its transform maps them
                    ' into model coordinates.
                    Dim xyz1 As XYZ = bb.Transform.OfPoint(bb.Min)
                    Dim xyz2 As XYZ = bb.Transform.OfPoint(bb.Max)
                    Dim cropShapeMgr As ViewCropRegionShapeManager = v.GetCropRegionShapeManager()
                    Dim bcurveloop As CurveLoop = Nothing
                    ' GetCropShape can throw or be empty when a scope box drives the crop; the
                    ' fallback then builds the outline from the scope box's bottom points, but
                    ' only if the view's scope box parameter holds a valid id.
                    Try
                        bcurveloop = cropShapeMgr.GetCropShape.First
                    Catch ex As Exception
                        Dim storedId As ElementId
                        Debug.Print("Scope box assigned")
                        storedId = v.Parameter(BuiltInParameter.VIEWER_VOLUME_OF_INTEREST_CROP).AsElementId
                        If storedId <> ElementId.InvalidElementId Then
                            Dim sbox As Element = myGetElement(storedId)
                            Dim sbxOptions As New Options With {.ComputeReferences = True,
                        .IncludeNonVisibleObjects = True}
                            Dim sbxOne As GeometryElement = sbox.Geometry(sbxOptions)
                            Dim sbxedges As List(Of Line) = Nothing
                            Dim sbxfaces As List(Of XYZ) = Nothing
                            Dim sbxpoints As SortedList(Of String, List(Of XYZ)) = Nothing
                            GetSolid(sbxOne, sbxedges, sbxfaces, sbxpoints)
                            bcurveloop = pointsAsCurveloop(sbxpoints("Bottom"))
                        End If
                    End Try
                    Dim sixpoints As New List(Of XYZ)
                    If bcurveloop IsNot Nothing Then
                        Dim listOfXYZ As New List(Of XYZ)
                        ' Only each curve's start point is kept because consecutive curves share
                        ' endpoints, so a rectangular crop yields four points.
                        For Each crv As Curve In curveloopAscurveList(bcurveloop)
                            listOfXYZ.Add(crv.GetEndPoint(0))
                        Next
                        For Each xyz As XYZ In listOfXYZ
                            sixpoints.Add(xyz)
                        Next
                        If sixpoints.Count >= 3 Then
                            Dim t1, t2 As Double
                            t1 = FindDistance(sixpoints(0), sixpoints(1), False)
                            t2 = FindDistance(sixpoints(1), sixpoints(2), False)
                            ' These replace the distances just computed. The far corner is rebuilt
                            ' from the crop box size along the host view's axes, for example xyz1
                            ' (0,0,0), width 10, height 6, RightDirection (1,0,0) and UpDirection
                            ' (0,1,0) give xyz2 (10,6,0).
                            t1 = myBBWidth(bb, twoD)
                            t2 = myBBHeight(bb, twoD)
                            xyz2 = xyz1.Add(Vu.RightDirection.Multiply(t1)).Add(Vu.UpDirection.Multiply(t2))
                        End If
                    End If
                    'Reference Callout creation is now dependent on crop box hence the need for crop box to be active
                    transStop()
                    transStart("CreateCallouts")
                    ' An uncropped view gets a message and is skipped without a callout.
                    If v.CropBoxActive = False Then
                        MsgBox("Unable to use UnCropped dependent views. Please crop " & v.Name.myWrap("""", False, False) & " and try again.")
                        Continue For
                    End If
                    ' xyz1 and xyz2 serve as opposite corners of the callout rectangle in the host
                    ' view Vu.
                    ViewSection.CreateReferenceCallout(MYactiveDoc.doc, Vu.Id, v.Id, xyz1, xyz2)
                    ' Braces mark each view name because the log box below receives "{" and "}" as
                    ' its delimiters.
                    output = output & "Created callout for{" & v.Name & "}"
                    count += 1
                    transStop()
                    transStart("CreateCallouts")
                    ' Each trapped callout gets the dependent view's crop outline only when its
                    ' shape manager accepts the loop as valid; otherwise it keeps its rectangle.
                    If Command.trappedElementIDs IsNot Nothing Then
                        For Each id As ElementId In Command.trappedElementIDs
                            Dim refcallout As Element = myGetElement(id)
                            Dim crshp As ViewCropRegionShapeManager =
                                View.GetCropRegionShapeManagerForReferenceCallout(refcallout.Document, refcallout.Id)
                            Dim clup As CurveLoop = pointsAsCurveloop(sixpoints)
                            If crshp.IsCropRegionShapeValid(clup) Then
                                crshp.SetCropShape(clup)
                            End If
                        Next
                    End If
                Catch ex As Exception
                    ' A failure for one view is reported with its message, and the loop continues
                    ' with the next view.
                    MsgBox("Unable to create a callout reference of " & v.Name.myWrap("""", False, False) & " in this view." & vbCrLf.myRepeat(2) & ex.Message)
                End Try
            Next
            transStop()

            tnew.Assimilate()
        End Using
        addedItemsTrapper.StopAddedElementTrigger()
        transStop()
        refArray = Nothing
        Dim ev As dynamicCMS = Nothing
        advancedErrorlogbox(output, "Callout Creation Log", "OK", "{", "}", "Message{View", False, Nothing, False, 1.0, 0, 0, Nothing, False, True, refArray, True, True, True, "", False, True, ev, False, Nothing, False)
    End Sub
End Class
