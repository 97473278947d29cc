' Drives a sheet-management command and the shared helpers behind it: aligning viewports and their
' labels across sheets, anchoring viewport labels to boundary corners and sizing their label
' lines, duplicating or rebuilding sheets, stacking revision cloud tags, and building room sheets
' from a template sheet. Execute shows a dialog repeatedly and sends each button to one of these
' helpers. Most branches then show the dialog again, but some end the command. The Copy Legend
' branch instead breaks out of the loop into a final pass that places or moves a legend on every
' sheet in the dialog grid. That pass reads the Shared fields vpID, legVpTypeId, viewID and legPt,
' which the Select Legend branch fills first. Many helpers open a transaction only when the
' document is not already modifiable, so they can run alone or inside a caller's transaction.
Option Explicit On

Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.DB.ExternalService
Imports Autodesk.Revit.DB.Visual
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Selection

''' <summary>
''' Manual transaction mode means nothing is wrapped automatically: every change below runs inside
''' transStart/transStop pairs, Transaction objects or transaction groups opened by this class or
''' its helpers.
''' </summary>
<Transaction(TransactionMode.Manual), Journaling(JournalingMode.NoCommandData), System.CLSCompliant(False)>
Public Class copyLegend
    Implements IExternalCommand

    ''' <summary>
    ''' Sheet-space origin offset of the legend viewport picked with the Select Legend button, taken
    ''' from getViewOriginOffsetOnSheet on the active sheet. The final legend pass moves every
    ''' placed or existing copy of the legend so that its own offset matches this point.
    ''' </summary>
    Public Shared legPt As XYZ
    ''' <summary>
    ''' vpID is Nothing until a legend viewport is picked and gates the Copy Legend button.
    ''' legVpTypeId is the viewport type applied to each placed or corrected legend. viewID
    ''' identifies the legend view, so an existing viewport of it can be found on each target sheet.
    ''' </summary>
    Public Shared vpID As ElementId, legVpTypeId As ElementId, viewID As ElementId
    ''' <summary>
    ''' Corner selector for getviewPortCornerinSheetUnits. Values start at 1, and bottomLeft has no
    ''' case of its own in the cropped branch there because the box outline minimum is already its
    ''' default.
    ''' </summary>
    Enum VPCorners
        bottomLeft = 1
        bottomRight = 2
        topRight = 3
        topLeft = 4
        middle = 5
    End Enum
    ''' <summary>
    ''' Tells moveViewportlabel how to set LabelLineLength after the label is positioned. LineToCrop
    ''' falls through to the scale-based crop calculation, LineFixedLength uses the given length,
    ''' LineNoChange leaves the line alone, and the two LineToLabel values size the line to the
    ''' label text, the second with the given length as a minimum.
    ''' </summary>
    Enum LblLineLength
        LineToCrop = 0
        LineFixedLength = 1
        LineNoChange = 2
        LineToLabel = 3
        LineToLabelFixedMin = 4
    End Enum
    ''' <summary>
    ''' Chooses the reference moveViewportlabel anchors a label to: the box outline (DefaultLoc),
    ''' the annotation crop (AnnBoundary) or the crop region (ViewBoundary). Free applies only the
    ''' shifts, measured from a zero offset.
    ''' </summary>
    Enum viewportLoc
        DefaultLoc = 0
        AnnBoundary = 1
        ViewBoundary = 2
        Free = 3
    End Enum
    ''' <summary>
    ''' Insertion point for revision cloud tags, set by the Revision Location button. Being Shared,
    ''' it keeps its value across dialog passes. The Revision Comments branch replaces Nothing with
    ''' the origin and asks before using the origin.
    ''' </summary>
    Public Shared comPT As XYZ

    ''' <summary>
    ''' Builds prefix + name + suffix from the dialog, then applies the find/replace to the whole
    ''' assembled string, prefix and suffix included. Example: prefix "A-", name "Plan", suffix
    ''' "-2", replace "Plan" with "Level" gives "A-Level-2".
    ''' </summary>
    Public Shared Function bldName(pname As String, dialog As viewCopyForm) As String
        Dim vName As String = dialog.tbPrefix.Text + pname + dialog.tbSuffix.Text
        ' Replacement runs only when both the find and the replace boxes hold non-blank text, so
        ' this routine can never replace text with an empty string.
        If Not String.IsNullOrWhiteSpace(dialog.tbRepFrm.Text) Then
            If Not String.IsNullOrWhiteSpace(dialog.tbRepTo.Text) Then
                vName = vName.Replace(dialog.tbRepFrm.Text, dialog.tbRepTo.Text)
            End If
        End If
        Return vName
    End Function
    ''' <summary>
    ''' Interactive loop: each pass asks for a plan viewport, then an elevation viewport, and aligns
    ''' the second to the first with a fixed wall id. Cancelling the first pick ends the loop.
    ''' Cancelling the second skips that pass only.
    ''' </summary>
    Public Shared Sub temp()
        While True
            Dim vp1 = pickAnElement("Pick the plan Viewport", Nothing)
            ' TryCast gives Nothing for a picked element that is not a viewport, and the alignment
            ' routine then returns without doing anything.
            If vp1 Is Nothing Then Exit While
            Dim viewPortPlan As Viewport = TryCast(vp1, Viewport)
            Dim vp2 = pickAnElement("Pick the elevation", Nothing)
            If vp2 IsNot Nothing Then
                Dim viewPortElev As Viewport = TryCast(vp2, Viewport)
                alignViewportsInXdirection(viewPortPlan, viewPortElev, New ElementId(239747), True)
            End If
        End While
    End Sub


    ''' <summary>
    ''' Only works when rotation is 0 or 180
    ''' </summary>
    Public Shared Function getViewPortAlignmentShift(ByVal vpPlan As Viewport, ByVal vpdet As Viewport, Optional ByVal wallID As ElementId = Nothing) As XYZ
        ' Returns Nothing when either viewport is missing, so callers must check before adding the
        ' shift to a position. Nothing is moved here; the result is only the vector that would
        ' align vpdet with vpPlan.
        If vpPlan Is Nothing Or vpdet Is Nothing Then Return Nothing
        Dim viewPlan As View = myGetElement(vpPlan.ViewId, Nothing)
        Dim viewDet As View = myGetElement(vpdet.ViewId, Nothing)
        Dim vpDetDir As XYZ = viewDet.RightDirection.rotateVectorByDegrees(90).Negate

        If wallID IsNot Nothing Then
            Dim therwall As Wall = MYactiveDoc.doc.GetElement(wallID)
            Dim intwallFaceP, intwallFaceQ As Face
            getAllWallFacesOfDirection(therwall, vpDetDir, New Options, False, False, intwallFaceP, intwallFaceQ, False)
        End If
        ' Both centres come from getviewPortCornerinSheetUnits with the middle corner. For cropped
        ' views that is the crop-loop midpoint projected to the sheet, and it is Nothing if the
        ' projection fails.
        Dim vpDetMid As XYZ = getviewPortCornerinSheetUnits(vpdet, VPCorners.middle, False)
        Dim vpplanMid As XYZ = getviewPortCornerinSheetUnits(vpPlan, VPCorners.middle, False)
        ' An unrotated detail is shifted in X only so the centres line up vertically. Example:
        ' plan centre X 1.20 and detail centre X 0.90 give (0.30, 0, 0).
        If vpdet.Rotation = ViewportRotation.None Then
            Dim xShft As Double = vpplanMid.X - vpDetMid.X
            Return New XYZ(xShft, 0, 0)
        End If
        ' Either rotation falls through to a Y-only shift between the two centres.
        Dim yShft As Double = vpplanMid.Y - vpDetMid.Y
        Return New XYZ(0, yShft, 0)
    End Function

    ''' <summary>
    ''' Aligns vpdet to vpPlan - bottom edges for unrotated viewports, centres in X otherwise.
    ''' Alignment points can be passed in and are returned for reuse.
    ''' </summary>
    Public Shared Sub alignViewportsHorizontal(ByVal vpPlan As Viewport, ByVal vpdet As Viewport, Optional ByVal wallID As ElementId = Nothing,
                                               Optional ByVal alignTitle As Boolean = True, Optional ByVal noMove As Boolean = False,
                                               Optional ByRef vpAlignmentPt As XYZ = Nothing, Optional ByRef vpAlignmentMidPt As XYZ = Nothing,
                                               Optional ByRef tagAlignmentPt As XYZ = Nothing)
        ' Both viewports are required; with either missing nothing is moved and the ByRef
        ' alignment points stay as they came in.
        If vpPlan Is Nothing Or vpdet Is Nothing Then Exit Sub
        Dim viewPlan As View = myGetElement(vpPlan.ViewId, Nothing)
        Dim viewDet As View = myGetElement(vpdet.ViewId, Nothing)
        Dim vSheet As ViewSheet = myGetElement(vpPlan.SheetId, vpPlan.Document)
        Dim vpDetDir As XYZ = viewDet.RightDirection.rotateVectorByDegrees(90).Negate

        ' Opens its own transaction only when the document is not already modifiable and closes it
        ' at the end, so this routine can run inside a caller's transaction, for example once per
        ' viewport in a loop.
        Dim trns As Boolean = False
        If Not viewPlan.Document.IsModifiable Then
            transStart("ZentaDex", False)
            trns = True
        End If
        ' Detail corners are measured on the crop loop (useAnnCrop False), so alignment follows
        ' the visible crop edges rather than the viewport box.
        Dim vpDetBotLeft As XYZ = getviewPortCornerinSheetUnits(vpdet, VPCorners.bottomLeft, False)
        Dim vpDetBotRight As XYZ = getviewPortCornerinSheetUnits(vpdet, VPCorners.bottomRight, False)
        Dim vpDetMid As XYZ = getviewPortCornerinSheetUnits(vpdet, VPCorners.middle, False)
        Dim vpPlanBotLeft As XYZ = Nothing
        ' The first call computes the plan's bottom-left corner and hands it back through
        ' vpAlignmentPt. Later calls that pass the same variable reuse it, so several details line
        ' up with one fixed reference even after the plan viewport itself moves.
        If vpAlignmentPt Is Nothing Then
            vpPlanBotLeft = getviewPortCornerinSheetUnits(vpPlan, VPCorners.bottomLeft, False)
            vpAlignmentPt = vpPlanBotLeft
        Else
            vpPlanBotLeft = vpAlignmentPt
        End If
        Dim vpPlanMid As XYZ = Nothing
        ' Same caching for the plan centre used by the rotated case. With all three ByRef points
        ' supplied, vpPlan's geometry is not read for alignment.
        If vpAlignmentMidPt Is Nothing Then
            vpPlanMid = getviewPortCornerinSheetUnits(vpPlan, VPCorners.middle, False)
            vpAlignmentMidPt = vpPlanMid
        Else
            vpPlanMid = vpAlignmentMidPt
        End If

        ' Unrotated details are moved in Y so their bottom-left crop corner has the plan's Y.
        ' Example: plan corner Y 0.25 and detail corner Y 0.31 give yShft -0.06, moving the detail
        ' down by 0.06.
        If vpdet.Rotation = ViewportRotation.None Then
            Dim yShft As Double = vpPlanBotLeft.Y - vpDetBotLeft.Y
            ' With noMove set, the reference points are still computed and returned through the
            ' ByRef arguments. A caller can therefore collect alignment points without changing
            ' the sheet.
            If Not noMove Then
                ElementTransformUtils.MoveElement(MYactiveDoc.doc, vpdet.Id, New XYZ(0, yShft, 0))
            End If
            ' Title alignment adjusts LabelOffset, which is held relative to the viewport, so the
            ' viewport is moved before the label.
            If alignTitle Then
                Dim vpPlanTitlePt As XYZ = Nothing
                If tagAlignmentPt Is Nothing Then
                    vpPlanTitlePt = vpPlan.GetLabelOutline.MinimumPoint
                    tagAlignmentPt = vpPlanTitlePt
                Else
                    vpPlanTitlePt = tagAlignmentPt
                End If
                Dim vpDetTitlePt As XYZ = vpdet.GetLabelOutline.MinimumPoint
                ' The Y gap between the bottom-left corners of the two label outlines is added to
                ' the detail's label offset, bringing the label bottoms level.
                Dim tshft As Double = vpPlanTitlePt.Y - vpDetTitlePt.Y
                Dim tmp As XYZ = vpdet.LabelOffset
                Dim tmp2 As XYZ = vpdet.GetLabelOutline.MinimumPoint
                If Not noMove Then
                    ' XYZ values are immutable, so the offset is rebuilt with Add and assigned
                    ' back rather than edited in place.
                    vpdet.LabelOffset = tmp.Add(New XYZ(0, tshft, 0))
                End If
                tmp2 = vpdet.GetLabelOutline.MinimumPoint
            End If
        Else
            ' Rotated details are moved in X so their centre shares the plan's centre X.
            Dim xShft As Double = vpPlanMid.X - vpDetMid.X
            If Not noMove Then
                ElementTransformUtils.MoveElement(MYactiveDoc.doc, vpdet.Id, New XYZ(xShft, 0, 0))
            End If
            If alignTitle Then
                Dim vpPlanTitlePt As XYZ = Nothing
                If tagAlignmentPt Is Nothing Then
                    vpPlanTitlePt = vpPlan.GetLabelOutline.MinimumPoint
                    tagAlignmentPt = vpPlanTitlePt
                Else
                    vpPlanTitlePt = tagAlignmentPt
                End If
                Dim vpDetTitlePt As XYZ = vpdet.GetLabelOutline.MinimumPoint
                ' For rotated details the X gap between the label outlines' minimum corners is
                ' subtracted from the label offset's X.
                Dim tshft As Double = vpPlanTitlePt.X - vpDetTitlePt.X
                Dim tmp As XYZ = vpdet.LabelOffset
                If Not noMove Then
                    vpdet.LabelOffset = tmp.Add(New XYZ(-tshft, 0, 0))
                End If
            End If
        End If

        ' Closes only the transaction this routine opened. A caller's transaction is left open for
        ' the caller to finish.
        If trns Then transStop(True, False, False)
    End Sub

    ''' <summary>
    ''' Aligns vpMove with vpStable - in X for unrotated viewports, in Y otherwise
    ''' </summary>
    Public Shared Sub alignViewportsInXdirection(ByVal vpStable As Viewport, ByVal vpMove As Viewport, Optional ByVal wallID As ElementId = Nothing, Optional ByVal alignTitle As Boolean = True)
        ' Unlike alignViewportsHorizontal, this always moves the viewport, always aligns centres,
        ' and keeps no reusable reference points.
        If vpStable Is Nothing Or vpMove Is Nothing Then Exit Sub
        Dim viewPlan As View = myGetElement(vpStable.ViewId, Nothing)
        Dim viewDet As View = myGetElement(vpMove.ViewId, Nothing)
        Dim vpDetDir As XYZ = viewDet.RightDirection.rotateVectorByDegrees(90).Negate

        If wallID IsNot Nothing Then
            Dim therwall As Wall = MYactiveDoc.doc.GetElement(wallID)
            Dim intwallFaceP, intwallFaceQ As Face
            getAllWallFacesOfDirection(therwall, vpDetDir, New Options, False, False, intwallFaceP, intwallFaceQ, False)
        End If
        ' Own transaction only when the document is not already modifiable, closed at the end
        ' under the same condition.
        Dim trns As Boolean = False
        If Not viewPlan.Document.IsModifiable Then
            transStart("ZentaDex", False)
            trns = True
        End If
        Dim vpDetMid As XYZ = getviewPortCornerinSheetUnits(vpMove, VPCorners.middle, False)
        Dim vpplanMid As XYZ = getviewPortCornerinSheetUnits(vpStable, VPCorners.middle, False)
        ' Unrotated: X shift between crop centres so vpMove sits directly above or below vpStable.
        ' Example: centres X 2.0 and 1.6 give a move of 0.4 to the right.
        If vpMove.Rotation = ViewportRotation.None Then
            Dim xShft As Double = vpplanMid.X - vpDetMid.X
            ElementTransformUtils.MoveElement(MYactiveDoc.doc, vpMove.Id, New XYZ(xShft, 0, 0))
            If alignTitle Then
                Dim vpPlanTitlePt As XYZ = vpStable.GetLabelOutline.MinimumPoint
                Dim vpDetTitlePt As XYZ = vpMove.GetLabelOutline.MinimumPoint
                Dim tshft As Double = vpPlanTitlePt.X - vpDetTitlePt.X
                Dim tmp As XYZ = vpMove.LabelOffset
                Dim tmp2 As XYZ = vpMove.GetLabelOutline.MinimumPoint
                ' Adds the X gap between the label outlines' minimum corners to the label offset
                ' so both titles start at the same X.
                vpMove.LabelOffset = tmp.Add(New XYZ(tshft, 0, 0))


                tmp2 = vpMove.GetLabelOutline.MinimumPoint
            End If
        Else
            ' Rotated: Y shift between centres, and the label Y gap is subtracted from the offset.
            Dim yShft As Double = vpplanMid.Y - vpDetMid.Y
            ElementTransformUtils.MoveElement(MYactiveDoc.doc, vpMove.Id, New XYZ(0, yShft, 0))
            If alignTitle Then
                Dim vpPlanTitlePt As XYZ = vpStable.GetLabelOutline.MinimumPoint
                Dim vpDetTitlePt As XYZ = vpMove.GetLabelOutline.MinimumPoint
                Dim tshft As Double = vpPlanTitlePt.Y - vpDetTitlePt.Y
                Dim tmp As XYZ = vpMove.LabelOffset
                vpMove.LabelOffset = tmp.Add(New XYZ(0, -tshft, 0))
            End If
        End If

        If trns Then transStop(True, False, False)

    End Sub

    ''' <summary>
    ''' Maps a model point to sheet coordinates by applying the view's model-to-projection transform
    ''' and then the viewport's projection-to-sheet transform. failed is only ever set to True here,
    ''' never reset, so callers pass it in as False.
    ''' </summary>
    Public Shared Function projectPointToSheet(vp As Viewport, pt As XYZ, Optional ByRef failed As Boolean = False) As XYZ

        If vp Is Nothing Then Return Nothing

        Dim vw As View = myGetElement(vp.ViewId, Nothing)

        ' Without viewport transforms, the box outline's minimum point is returned as a fallback
        ' and failed is raised. Callers such as getviewPortCornerinSheetUnits return Nothing
        ' instead of using it.
        If vp.HasViewportTransforms = False Then
            failed = True
            Return vp.GetBoxOutline.MinimumPoint
        End If

        Dim t11 As Transform = vp.GetProjectionToSheetTransform()
        ' Get the view/crop transformations that relate the model to its generated projection
        Dim transfs As IList(Of TransformWithBoundary) = vw.GetModelToProjectionTransforms()
        ' Only the first TransformWithBoundary is used; the Return inside the loop ends the
        ' function. An empty list skips the loop and the function returns Nothing.
        For Each transfb As TransformWithBoundary In transfs
            Dim t21 As Transform = transfb.GetModelToProjectionTransform()
            Return t11.OfPoint(t21.OfPoint(pt))
        Next
    End Function

    ''' <summary>
    ''' Inverse of projectPointToSheet: sheet to projection through the inverse sheet transform,
    ''' then projection to model through the inverse of the first model transform. There is no
    ''' HasViewportTransforms guard and no Nothing check on vp here.
    ''' </summary>
    Public Shared Function projectSheetPointToModel(vp As Viewport, pt As XYZ) As XYZ
        Dim vw As View = myGetElement(vp.ViewId, Nothing)

        Dim t11 As Transform = vp.GetProjectionToSheetTransform()
        ' Get the view/crop transformations that relate the model to its generated projection
        Dim transfs As IList(Of TransformWithBoundary) = vw.GetModelToProjectionTransforms()
        ' As in projectPointToSheet, only the first boundary region is used, and an empty list
        ' returns Nothing.
        For Each transfb As TransformWithBoundary In transfs
            Dim t21 As Transform = transfb.GetModelToProjectionTransform
            Return t21.Inverse.OfPoint(t11.Inverse.OfPoint(pt))
        Next
    End Function

    ''' <summary>
    ''' Moves only the label of vpMove, never the viewport, so its title lines up with vpStable's
    ''' title.
    ''' </summary>
    Public Shared Sub alignLabelsInXdirection(ByVal vpStable As Viewport, ByVal vpMove As Viewport)

        If vpStable Is Nothing Or vpMove Is Nothing Then Exit Sub
        Dim viewPlan As View = myGetElement(vpStable.ViewId, Nothing)
        Dim viewDet As View = myGetElement(vpMove.ViewId, Nothing)

        ' Own transaction only when none is open, closed under the same condition.
        Dim trnsReq As Boolean = False
        If Not viewPlan.Document.IsModifiable Then
            transStart("ZentaDex", False)
            trnsReq = True
        End If

        Dim centVpPlan As XYZ = vpStable.GetBoxCenter
        Dim centVpDet As XYZ = vpMove.GetBoxCenter

        ' Unrotated labels are matched on the X of their outline minimum corners; rotated labels
        ' on Y, with the gap subtracted from the offset.
        If vpMove.Rotation = ViewportRotation.None Then
            Dim vpPlanTitlePt As XYZ = vpStable.GetLabelOutline.MinimumPoint
            Dim vpDetTitlePt As XYZ = vpMove.GetLabelOutline.MinimumPoint
            Dim tshft As Double = vpPlanTitlePt.X - vpDetTitlePt.X
            Dim tmp As XYZ = vpMove.LabelOffset
            Dim tmp2 As XYZ = vpMove.GetLabelOutline.MinimumPoint
            vpMove.LabelOffset = tmp.Add(New XYZ(tshft, 0, 0))


            tmp2 = vpMove.GetLabelOutline.MinimumPoint
        Else
            Dim shft1 As Double = centVpPlan.Y
            Dim shft2 As Double = centVpDet.Y
            Dim vpPlanTitlePt As XYZ = vpStable.GetLabelOutline.MinimumPoint
            Dim vpDetTitlePt As XYZ = vpMove.GetLabelOutline.MinimumPoint
            Dim tshft As Double = vpPlanTitlePt.Y - vpDetTitlePt.Y
            Dim tmp As XYZ = vpMove.LabelOffset
            vpMove.LabelOffset = tmp.Add(New XYZ(0, -tshft, 0))
        End If
        If trnsReq Then
            transStop(True, False, False)
        End If
    End Sub


    ''' <summary>
    ''' Prompts for label settings and applies moveViewportlabel to a set of viewports. When no
    ''' sheet is passed, the active view must be a sheet. The outer While runs once, unless picking
    ''' mode ends with Continue While, which shows the settings form again.
    ''' </summary>
    Public Shared Sub moveLabels(vs As ViewSheet)
        If vs Is Nothing Then
            ' A non-sheet active view makes TryCast return Nothing, which shows the message and
            ' leaves the routine.
            vs = TryCast(setActiveView(Nothing, Nothing), ViewSheet) : If vs Is Nothing Then MsgBox("Active view must be a sheet") : Exit Sub
        End If
        While True


            Dim vpList As New List(Of Viewport)
            ' pickedOne keeps the inner Do loop running after the first pick. vpCnt counts picks
            ' across the whole picking session for the final message.
            Dim pickedOne As Boolean = False, vpCnt As Integer = 0 ' for indiv. select only get selected viewport and iterate

            ' first ask user for label location type and crop line
            ' then for source viewport
            Dim vpForm As New vportLabelForm()
            ' Which button closed the form is read from its ActiveControl name, so each button
            ' must close the form with an OK result to be acted on.
            If System.Windows.Forms.DialogResult.OK = vpForm.ShowDialog() Then
                Dim pickMode As Boolean = False
                ' cmdAll passes True to getAllViewportsInViewSheet, which collects every viewport
                ' in the document, not only this sheet's, hence the confirmation with the count.
                ' cmdSheet limits the set to the sheet.
                Select Case vpForm.ActiveControl.Name
                    Case vpForm.cmdAll.Name
                        vpList = getAllViewportsInViewSheet(vs, True)
                        If MsgBox("Really process " & vpList.Count & " Viewport Labels?", MsgBoxStyle.YesNo) <> MsgBoxResult.Yes Then
                            Exit Sub
                        End If
                    Case vpForm.cmdSheet.Name
                        vpList = getAllViewportsInViewSheet(vs, False)
                    Case vpForm.cmdPick.Name
                        pickMode = True
                End Select

                Dim cntFail As Integer, cntUpdate As Integer
                Dim log As String
                ' In the all and sheet modes pickedOne stays False, so the body runs once. In
                ' picking mode it repeats with one viewport per pass.
                Do
                    If pickMode Then
                        ' Cancelling a pick reports the running count and returns to the settings
                        ' form through Continue While. The summary log below is not shown on that
                        ' path.
                        Dim vp1 = pickAnElement("Select Viewport", New viewPortSelectionFilter)
                        If vp1 IsNot Nothing Then
                            vpList.Clear()
                            vpList.Add(TryCast(vp1, Viewport))
                            pickedOne = True
                            vpCnt += 1
                        Else
                            MsgBox("Updated " & vpCnt & " Viewport Labels")
                            Continue While
                        End If
                    End If

                    ' One transaction per pass, so in picking mode each picked viewport is
                    ' committed separately and can be undone separately.
                    transStart("Move Viewport Labels", False)
                    ' Starts from ViewBoundary and lets later checks override it, so rbDefault
                    ' wins if both it and rbAnn were somehow checked. This form never selects
                    ' Free.
                    Dim labelViewportLoc As viewportLoc = viewportLoc.ViewBoundary
                    If vpForm.rbAnn.Checked Then
                        labelViewportLoc = viewportLoc.AnnBoundary
                    End If
                    If vpForm.rbDefault.Checked Then
                        labelViewportLoc = viewportLoc.DefaultLoc
                    End If

                    ' LineNoChange is the default; each later checked option overrides the earlier
                    ' ones in this order.
                    Dim cropLineLength As LblLineLength = LblLineLength.LineNoChange
                    If vpForm.rbFixed.Checked Then
                        cropLineLength = LblLineLength.LineFixedLength
                    End If
                    If vpForm.rbToCrop.Checked Then
                        cropLineLength = LblLineLength.LineToCrop
                    End If
                    If vpForm.rbLblText.Checked Then
                        cropLineLength = LblLineLength.LineToLabel
                    End If
                    If vpForm.rbToTextMin.Checked Then
                        cropLineLength = LblLineLength.LineToLabelFixedMin
                    End If

                    ' Shift and length text is converted from project units to internal units and
                    ' then parsed with CDbl, so each box must hold text that converts to a number.
                    Dim xshift As String = unitsProjtoNative(vpForm.tbXshift.Text, Nothing)
                    Dim yShift As String = unitsProjtoNative(vpForm.tbYShift.Text, Nothing)
                    Dim ll As Double = CDbl(unitsProjtoNative(vpForm.tbLblLength.Text, Nothing))
                    ' Counters and log are reset on every pass, so each transaction reports only
                    ' its own viewports.
                    log = ""
                    cntFail = 0
                    cntUpdate = 0
                    ' A False result counts as a failure. moveViewportlabel returns False only for
                    ' viewports without viewport transforms.
                    For Each vpo In vpList
                        If moveViewportlabel(vpo, labelViewportLoc, CDbl(xshift), CDbl(yShift), cropLineLength, ll, log) Then
                            cntUpdate += 1
                        Else
                            cntFail += 1
                        End If
                    Next
                    transStop(True, False, False)
                    ' silent run per viewport when picking individually
                Loop While pickedOne

                ' The log uses "{" between columns and "}" between rows, the separators passed to
                ' advancedErrorlogbox, with "Information{View Name" as the column headers.
                If cntFail > 0 Then
                    log = "FAILED to Update " & cntFail & " Viewport Labels}" & "Updated " & cntUpdate & "Viewport Labels}" & log
                Else
                    log = "Updated " & vpList.Count & " Viewport Labels}" & log
                End If
                advancedErrorlogbox(log, "Update Log", "OK", "{", "}", "Information{View Name", False, Nothing, False, 1, 0, 0, Nothing, False, True, Nothing, True, True, True, "", False, True, Nothing, True, Nothing, False)
            End If

            ' Leaves after a single pass; only picking mode loops back.
            Exit While
        End While
    End Sub

    ''' <summary>
    ''' Applies moveViewportlabel with fixed settings. getAllViewportsInViewSheet is called with
    ''' True, so every viewport in the document is processed, not only vs. The function has no
    ''' Return, so callers get Nothing and learn of failures only through log.
    ''' </summary>
    Public Shared Function moveAllVPLabels(ByVal vs As ViewSheet, Optional ByVal vpl As viewportLoc = viewportLoc.ViewBoundary,
                                           Optional ByVal ll As LblLineLength = LblLineLength.LineToCrop,
                                           Optional ByVal xs As Double = 0, Optional ByVal ys As Double = 0,
                                           Optional ByVal lblLineLenght As Double = 0, Optional ByRef log As String = "")
        Dim vpList As New List(Of Viewport)
        ' The empty list created on the declaration is replaced by the collector result.
        vpList = getAllViewportsInViewSheet(vs, True)
        Dim trns As Boolean = False
        If Not vs.Document.IsModifiable Then
            transStart("Adjust Vp Labels", False)
            trns = True
        End If
        For Each vpo In vpList
            ' Individual results are ignored here; failed viewports appear only as entries
            ' appended to log.
            moveViewportlabel(vpo, vpl, xs, ys, ll, lblLineLenght, log)
        Next
        If trns Then transStop(True, False, False)
    End Function

    ''' <summary>
    ''' Returns a sheet point for the requested corner. For cropped views it is the crop-loop
    ''' vertex, projected to the sheet, that lies nearest the matching corner of the viewport box,
    ''' so it follows the real crop edge rather than the box padding. The middle corner uses the
    ''' crop points' midpoint instead. Views without a crop shape use the box outline directly.
    ''' Returns Nothing when projection fails.
    ''' </summary>
    Public Shared Function getviewPortCornerinSheetUnits(ByVal vp As Viewport, ByVal corner As VPCorners, Optional ByVal useAnnCrop As Boolean = False) As XYZ


        ' .GetLabelOutline.Minimum/maximum point
        ' gives the bottom left and top right of the text box
        Dim vw As View = myGetElement(vp.ViewId, Nothing)

        Dim intCrop1 As ViewCropRegionShapeManager = vw.GetCropRegionShapeManager
        ' A view with at least one crop loop is measured on that geometry; otherwise the
        ' box-outline branch below is used.
        If intCrop1.GetCropShape.Count > 0 Then
            Dim intCurve As CurveLoop = intCrop1.GetCropShape.First
            ' useAnnCrop swaps the first crop loop for the annotation crop loop, so AnnBoundary
            ' labels anchor to the annotation boundary.
            If useAnnCrop = True Then intCurve = intCrop1.GetAnnotationCropShape
            Dim intPts As List(Of XYZ) = curveloopPtsasPts(intCurve)

            ' The box minimum doubles as the target for bottomLeft, which the Select below leaves
            ' untouched.
            Dim chosenPt As XYZ = vp.GetBoxOutline.MinimumPoint
            Dim vpout As Outline = vp.GetBoxOutline
            Select Case corner
                Case VPCorners.middle
                    chosenPt = midPtOutline(vpout)
                Case VPCorners.bottomRight
                    chosenPt = New XYZ(vpout.MaximumPoint.X, vpout.MinimumPoint.Y, 0)
                Case VPCorners.topRight
                    chosenPt = vpout.MaximumPoint
                Case VPCorners.topLeft
                    chosenPt = New XYZ(vpout.MinimumPoint.X, vpout.MaximumPoint.Y, 0)
            End Select

            ' smallestDist starts at Double.MaxValue, so the first projected vertex is always
            ' taken and later ones replace it only when strictly closer.
            Dim smallestDist As Double = Double.MaxValue, vpBasePtinSheetUnits As XYZ = Nothing
            Dim failedCheck As Boolean = False ' in case is outside of roof plan

            ' middle returns straight away from the projected crop-point midpoint and skips the
            ' nearest-vertex search.
            If corner = VPCorners.middle Then
                Dim myMid As XYZ = myGetMidPt(intPts)
                Dim sheetMidPoint As XYZ = projectPointToSheet(vp, myMid, failedCheck)
                If failedCheck Then
                    Return Nothing
                Else
                    Return sheetMidPoint
                End If
            End If
            ' Nearest-vertex search. Example: target corner (1.00, 0.50) and projected vertices
            ' (1.02, 0.51) and (2.00, 0.50) give distances of about 0.022 and 1.0, so the first
            ' vertex wins. Because the test is strict, a tie keeps the earlier vertex.
            For Each pt As XYZ In intPts
                Dim vpBasePt As XYZ = projectPointToSheet(vp, pt, failedCheck)
                If failedCheck Then
                    Return Nothing
                End If

                If vpBasePt IsNot Nothing Then
                    Dim dist As Double = XYZMath.FindDistance(chosenPt, vpBasePt, False)
                    ' If no vertex projects to a point, vpBasePtinSheetUnits stays Nothing and is
                    ' returned as such.
                    If dist < smallestDist Then
                        smallestDist = dist
                        vpBasePtinSheetUnits = vpBasePt
                    End If
                End If
            Next
            Return vpBasePtinSheetUnits
        Else
            'in generated legends there is no crop region
            Dim intOutLine = vp.GetBoxOutline
            ' Box-outline corners are built from the outline's minimum and maximum points, with Z
            ' forced to 0.
            Select Case corner
                Case VPCorners.middle
                    Return midPtOutline(intOutLine)
                Case VPCorners.bottomLeft
                    Return intOutLine.MinimumPoint
                Case VPCorners.topRight
                    Return intOutLine.MaximumPoint
                Case VPCorners.bottomRight
                    Return New XYZ(intOutLine.MaximumPoint.X, intOutLine.MinimumPoint.Y, 0)
                Case VPCorners.topLeft
                    Return New XYZ(intOutLine.MinimumPoint.X, intOutLine.MaximumPoint.Y, 0)
                ' Only values outside the enum, such as 0, reach this and give Nothing.
                Case Else
                    Return Nothing
            End Select
        End If

    End Function


    ''' <summary>
    ''' Viewport Label Moving
    ''' </summary>
    Public Shared Function moveViewportlabel(ByVal vp As Viewport, ByVal loc As viewportLoc,
                                             Optional ByVal xShift As Double = 0, Optional ByVal yShift As Double = 0,
                                             Optional ll As LblLineLength = LblLineLength.LineNoChange,
                                             Optional lineLength As Double = 0, Optional ByRef log As String = "") As Boolean
        ' Positions a viewport label and sets its line length. It zeroes LabelOffset, measures the
        ' label outline at that default place, and sets the offset to the chosen corner minus the
        ' label's reference point, adjusted by the shifts. It then sets LabelLineLength according
        ' to ll. Returns False only when the viewport has no viewport transforms; every other path
        ' returns True.
        Dim vw As View = myGetElement(vp.ViewId, Nothing)
        ' Without viewport transforms the corners cannot be projected, so the viewport is logged
        ' with its view name and left untouched.
        If vp.HasViewportTransforms = False Then
            log += "FAILED: No Viewport Transforms available{" & vw.Name & "}"
            Return False
        End If

        ' success is never changed after this, so every later Return reports True.
        Dim success As Boolean = True

        ' These flags go to myViewPortWidth, which returns the crop-based line length and sets
        ' noCropLine; both are used only by the LineToCrop calculation at the end.
        Dim inAnn As Boolean = (loc = viewportLoc.AnnBoundary)
        Dim inDefault As Boolean = (loc = viewportLoc.DefaultLoc)
        Dim noCropLine As Boolean = False ' if does not cut box and bigger than it
        Dim vpCropLineLen As Double = myViewPortWidth(vp, inAnn, inDefault, noCropLine)

        Select Case loc
            Case viewportLoc.DefaultLoc
                ' Zeroing the offset first makes GetLabelOutline report the label at its default
                ' position, so the offset computed next is absolute rather than added to an
                ' earlier adjustment.
                vp.LabelOffset = New XYZ()
                Dim labelOutline As Outline = vp.GetLabelOutline
                Dim rot As ViewportRotation = vp.Rotation
                Select Case rot
                    Case ViewportRotation.None
                        Dim vpPtLeftbot As XYZ = vp.GetBoxOutline.MinimumPoint
                        ' The label's top-left corner (outline minimum raised by its height) is
                        ' the point moved onto the box's bottom-left corner.
                        Dim lblPt As XYZ = (labelOutline.MinimumPoint.Add(New XYZ(0, myOutLineHeight(labelOutline), 0)))
                        ' Positive xShift moves the label left and positive yShift moves it down.
                        ' Example: box corner (1.00, 0.50), label top-left (0.90, 0.45), xShift
                        ' 0.02 and yShift 0.03 give an offset of (0.08, 0.02).
                        Dim tmp As XYZ = vpPtLeftbot.Subtract(lblPt).Add(New XYZ(-xShift, -yShift, 0))
                        vp.LabelOffset = tmp
                    Case ViewportRotation.Clockwise
                        Dim rotOutline As Outline = vp.GetLabelOutline
                        ' Clockwise: the label's top-left point (maximum X less the width, maximum
                        ' Y) is matched to the box's top-left corner.
                        Dim lblPt As XYZ = New XYZ(rotOutline.MaximumPoint.X - myOutLineWidth(rotOutline), rotOutline.MaximumPoint.Y, 0)
                        Dim tmp As XYZ = New XYZ(vp.GetBoxOutline.MinimumPoint.X, vp.GetBoxOutline.MaximumPoint.Y, 0).Subtract(lblPt).Add(New XYZ(yShift, xShift, 0))
                        ' The sheet-space difference is mapped into the offset by swapping axes
                        ' and negating both. Because the shifts were added as (yShift, xShift)
                        ' before the swap, xShift ends up in the offset's negated X and yShift in
                        ' its negated Y.
                        vp.LabelOffset = New XYZ(-tmp.Y, -tmp.X, 0)
                    Case ViewportRotation.Counterclockwise
                        Dim lblPt As XYZ = vp.GetLabelOutline.MinimumPoint
                        ' Counterclockwise: the label's minimum corner is matched to the box's
                        ' bottom-right corner, and the offset is taken as (difference Y, minus
                        ' difference X).
                        Dim tmp As XYZ = New XYZ(vp.GetBoxOutline.MaximumPoint.X, vp.GetBoxOutline.MinimumPoint.Y, 0).Subtract(lblPt).Add(New XYZ(yShift, -xShift, 0))
                        vp.LabelOffset = New XYZ(tmp.Y, -tmp.X, 0)
                End Select

                ' The labelOutline encompasses not only the characters but also the underline
            Case viewportLoc.AnnBoundary
                ' Same zero-then-measure approach, but the anchor is the annotation crop's
                ' bottom-left corner, found by getviewPortCornerinSheetUnits with useAnnCrop True.
                vp.LabelOffset = New XYZ()
                ' The corner is taken after the offset reset but is independent of it, since it
                ' comes from the crop geometry and the viewport box.
                Dim rw As XYZ = getviewPortCornerinSheetUnits(vp, VPCorners.bottomLeft, True)
                Dim labelOutline As Outline = vp.GetLabelOutline
                Select Case vp.Rotation
                    Case ViewportRotation.None
                        Dim lblPt As XYZ = (labelOutline.MinimumPoint.Add(New XYZ(0, myOutLineHeight(labelOutline), 0)))
                        Dim pnt As XYZ = (rw.Subtract(lblPt).Add(New XYZ(-xShift, -yShift, 0)))
                        vp.LabelOffset = pnt
                    Case ViewportRotation.Clockwise
                        Dim lblPt As XYZ = labelOutline.MaximumPoint
                        ' Clockwise annotation case: the label's maximum corner is matched to the
                        ' annotation crop's top-left corner, and the offset is (minus difference
                        ' Y, difference X).
                        Dim pnt As XYZ = getviewPortCornerinSheetUnits(vp, VPCorners.topLeft, inAnn).Subtract(lblPt).Add(New XYZ(-yShift, xShift, 0))
                        vp.LabelOffset = New XYZ(-pnt.Y, pnt.X, 0)
                    Case ViewportRotation.Counterclockwise
                        Dim lblPt As XYZ = New XYZ(labelOutline.MinimumPoint.X, labelOutline.MinimumPoint.Y, 0)
                        ' Declared as Object, so Subtract below is resolved at run time under late
                        ' binding; the value returned is an XYZ.
                        Dim vpCorner As Object = getviewPortCornerinSheetUnits(vp, VPCorners.bottomRight, inAnn)   ' correct for boundary - annotation
                        Dim pnt As XYZ = (vpCorner.Subtract(lblPt)).Add(New XYZ(yShift, -xShift, 0))
                        vp.LabelOffset = New XYZ(pnt.Y, -pnt.X, 0)
                End Select
            Case viewportLoc.ViewBoundary ' crop boundary - this is the bbox outline
                vp.LabelOffset = New XYZ()
                ' The crop region (useAnnCrop False) is the anchor, so the label follows the
                ' visible crop edge.
                Dim rw As XYZ = getviewPortCornerinSheetUnits(vp, VPCorners.bottomLeft, False)
                Dim labelOutline As Outline = vp.GetLabelOutline
                Dim rot As ViewportRotation = vp.Rotation
                Select Case rot
                    Case ViewportRotation.None
                        Dim lblPt As XYZ = (labelOutline.MinimumPoint.Add(New XYZ(0, myOutLineHeight(labelOutline), 0)))
                        Dim pnt As XYZ = (rw.Subtract(lblPt).Add(New XYZ(-xShift, -yShift, 0)))
                        vp.LabelOffset = pnt
                    Case ViewportRotation.Clockwise
                        ' As in DefaultLoc, the label's top-left point is matched, here to the
                        ' crop region's top-left corner.
                        Dim lblPt As XYZ = New XYZ(labelOutline.MaximumPoint.X - myOutLineWidth(labelOutline), labelOutline.MaximumPoint.Y, 0)
                        Dim pnt As XYZ = (getviewPortCornerinSheetUnits(vp, VPCorners.topLeft, False).Subtract(lblPt)).Add(New XYZ(yShift, xShift, 0))
                        vp.LabelOffset = New XYZ(-pnt.Y, -pnt.X, 0)
                    Case ViewportRotation.Counterclockwise
                        Dim lblPt As XYZ = New XYZ(labelOutline.MinimumPoint.X, labelOutline.MinimumPoint.Y, 0)
                        Dim vpCorner As Object = getviewPortCornerinSheetUnits(vp, VPCorners.bottomRight, False)
                        Dim pnt As XYZ = (vpCorner.Subtract(lblPt)).Add(New XYZ(yShift, -xShift, 0))
                        vp.LabelOffset = New XYZ(pnt.Y, -pnt.X, 0)
                End Select
                ' the LabelLineLength is relative to scale
                ' as scale rises from 50 to 200 the line length falls by 4-fold
            Case viewportLoc.Free
                ' Free ignores every boundary: the offset is just the negated shifts. All three
                ' rotations set the same value.
                vp.LabelOffset = New XYZ()
                Select Case vp.Rotation
                    Case ViewportRotation.None
                        vp.LabelOffset = New XYZ(-xShift, -yShift, 0)
                    Case ViewportRotation.Clockwise ' 270
                        vp.LabelOffset = New XYZ(-xShift, -yShift, 0)
                    Case ViewportRotation.Counterclockwise '90
                        vp.LabelOffset = New XYZ(-xShift, -yShift, 0)
                End Select
        End Select

        ' Line-length handling runs after positioning, because the label outline measured next
        ' already reflects the new offset.
        Select Case ll
            Case LblLineLength.LineFixedLength
                ' Fixed mode writes the given length unchanged and returns.
                vp.LabelLineLength = lineLength
                Return success
            Case LblLineLength.LineToLabel, LblLineLength.LineToLabelFixedMin
                ' The line is first shrunk to 0.01 so the outline measures the text alone. Note
                ' that hgt holds the outline width and wid its height. The larger of the two sets
                ' the line length.
                vp.LabelLineLength = 0.01 ' set to min so does not affect 
                Dim lblOutline As Outline = vp.GetLabelOutline
                Dim hgt As Double = myOutLineWidth(lblOutline)
                Dim wid As Double = myOutLineHeight(lblOutline)
                If hgt > wid Then
                    ' FixedMin raises a short label to the given minimum. Example: text width 0.20
                    ' and minimum 0.25 give 0.25.
                    If hgt < lineLength AndAlso ll = LblLineLength.LineToLabelFixedMin Then hgt = lineLength
                    vp.LabelLineLength = hgt
                    ' Setting the line can make the outline longer than the line itself, so the
                    ' overshoot is measured and removed once. Example: target 0.30 with a measured
                    ' outline of 0.32 gives 0.28.
                    Dim midOutLine As Double = myOutLineWidth(vp.GetLabelOutline)
                    Dim errorDiff As Double = midOutLine - hgt
                    vp.LabelLineLength = hgt - errorDiff
                    Return success
                Else
                    If wid < lineLength AndAlso ll = LblLineLength.LineToLabelFixedMin Then wid = lineLength
                    vp.LabelLineLength = wid
                    Dim midOutLine As Double = myOutLineHeight(vp.GetLabelOutline)
                    Dim errorDiff As Double = midOutLine - wid
                    vp.LabelLineLength = wid - errorDiff
                    Return success
                End If
            ' LineToCrop has no body of its own and drops to the crop calculation after the
            ' Select. Every other value, LineNoChange included, returns without touching the line.
            Case LblLineLength.LineToCrop
            Case Else
                Return success
        End Select
        ' relate the crop line length on the sheet to the view scale
        Dim lineLengthForScale As Double = (vpCropLineLen / vw.Scale)
        ' Example: at scale 100 with inDefault set, a length of 0.6 stays 0.6 instead of 0.006.
        If inDefault = True Or noCropLine = True Then lineLengthForScale = vpCropLineLen
        vp.LabelLineLength = lineLengthForScale
        Dim cropOutline As Outline = vp.GetLabelOutline
        Dim width As Double = myOutLineWidth(cropOutline)
        Dim height As Double = myOutLineHeight(cropOutline)
        ' The ratio of the outline's larger side to the line length decides which correction
        ' applies. A zero line length yields Infinity or NaN, and both fail the 0.8–1.2 band test.
        If width > height Then
            Dim diff As Double = width / lineLengthForScale
            ' if the viewport is itself very narrow this sets the outline to fail
            ' so set the labellinelength to height or width whichever is greater
            ' then correct the error
            If diff < 1.2 And diff > 0.8 Then
                lineLengthForScale = lineLengthForScale - (width - lineLengthForScale)
                vp.LabelLineLength = lineLengthForScale + xShift
                Return success
            Else
                ' Outside the band the line is set to the outline's larger side, measured again
                ' and corrected once by the difference.
                Dim forLineLength As Double = Math.Max(myOutLineHeight(vp.GetLabelOutline), myOutLineWidth(vp.GetLabelOutline))
                vp.LabelLineLength = forLineLength
                Dim errCor As Double = Math.Max(myOutLineHeight(vp.GetLabelOutline), myOutLineWidth(vp.GetLabelOutline)) - forLineLength
                vp.LabelLineLength = forLineLength - errCor
                Return success
            End If
        Else
            ' Same logic when the outline is taller than wide, with height as the measure.
            Dim diff As Double = height / lineLengthForScale
            If diff < 1.2 And diff > 0.8 Then
                lineLengthForScale = lineLengthForScale - (height - lineLengthForScale)
                vp.LabelLineLength = lineLengthForScale + xShift
                Return success
            Else
                Dim forLineLength As Double = Math.Max(myOutLineHeight(vp.GetLabelOutline), myOutLineWidth(vp.GetLabelOutline))
                vp.LabelLineLength = forLineLength
                Dim errCor As Double = Math.Max(myOutLineHeight(vp.GetLabelOutline), myOutLineWidth(vp.GetLabelOutline)) - forLineLength
                vp.LabelLineLength = forLineLength - errCor
                Return success
            End If
        End If
    End Function

    ''' <summary>
    ''' Duplicates several chosen sheets with one naming dialog, pre-filled from the first sheet.
    ''' The title block and viewport type overrides are resolved once. duplicateSheet runs silently
    ''' per sheet and the messages are combined into one log.
    ''' </summary>
    Public Shared Function duplicateSheets()
        Dim alSheets As List(Of View) = getViewsByName(Nothing, Nothing, ViewType.DrawingSheet, True)
        Dim selViews As List(Of View) = selectViews(alSheets, "Select Sheets to duplicate", "Duplicate", False, "SHEET MANAGER", False, Nothing, "default", False)
        ' Nothing is done if selection is cancelled or empty.
        If selViews Is Nothing OrElse selViews.Count <= 0 Then Return Nothing
        Dim sht As ViewSheet = selViews(0)
        Dim dialog As New viewCopyForm(sht.Name, Nothing)
        dialog.cbOverwrite.Visible = False
        If System.Windows.Forms.DialogResult.OK <> dialog.ShowDialog Then Return Nothing
        Dim msg As String = ""
        Dim scalefctr As String = dialog.tbScale.Text
        Dim tblockString As String = dialog.lbTblock.Text
        Dim tblockFam As FamilySymbol = Nothing
        Dim vpTypeText As String = dialog.lbViewPort.Text
        Dim vpSym As ElementType = Nothing
        ' List text containing "<" leaves the override Nothing, so each sheet keeps its existing
        ' viewport type and title block.
        If vpTypeText.Contains("<") = False Then vpSym = getViewportLabelFamily(vpTypeText, False, Nothing)
        If tblockString.Contains("<") = False Then tblockFam = getTblockFamily(tblockString, False, Nothing)
        ' With more than one sheet, the per-sheet transactions run inside a transaction group that
        ' is committed at the end; a single sheet uses no group.
        Dim tg As New TransactionGroup(selViews(0).Document, "Duplicate Sheets")
        If selViews.Count > 1 Then tg.Start()

        For Each vSheet As ViewSheet In selViews
            Dim tmpMsg As String = ""
            ' Recreate mode is read from which button closed the dialog and applies to every
            ' selected sheet.
            duplicateSheet(vSheet, dialog, True, tmpMsg, scalefctr, tblockFam, vpSym, dialog.ActiveControl.Name = dialog.cmdRecreate.Name)
            msg += tmpMsg
        Next
        If selViews.Count > 1 Then tg.Commit()
        advancedErrorlogbox(msg, "Sheet Creation Log", "OK", "{", "}", Nothing, False, "SHEET MANAGER", False, 1, 0, 0, Nothing, False, True, Nothing, True, True, True, "", False, False, Nothing, False, Nothing, False)
    End Function
    ''' <summary>
    ''' Normal mode creates a sheet from a title block type, copies its parameters, duplicates every
    ''' non-legend view with rescaling and renaming, and places viewports and schedules at positions
    ''' mapped from the old title block's reference to the new one. Recreate mode stays on the same
    ''' sheet and replaces each elevation and section with a duplicate of itself, deleting the
    ''' originals.
    ''' </summary>
    Public Shared Function duplicateSheet(ByVal sht As ViewSheet, _
            Optional ByVal dialog As viewCopyForm = Nothing, _
            Optional ByVal silent As Boolean = False, _
            Optional ByRef msg As String = Nothing, _
            Optional ByVal scale As String = "1", _
            Optional ByVal tblockfam As FamilySymbol = Nothing, Optional ByVal vpSym As ElementType = Nothing, _
            Optional ByVal recreate As Boolean = False) As ViewSheet

        ' Set for the run and reset to Command.viewRenameEnabled only on the normal path at the
        ' end; the early returns below leave it True.
        Command.skipViewRename = True

        ' check there is a TBlock family on sheet
        Dim allTblockInstances As List(Of Element) = New FilteredElementCollector(sht.Document, sht.Id) _
             .OfCategory(BuiltInCategory.OST_TitleBlocks) _
             .WhereElementIsNotElementType().ToElements()
        Dim vfindTblock As FamilyInstance
        ' Only the first title block instance on the sheet is considered.
        If allTblockInstances.Count > 0 Then
            vfindTblock = TryCast(allTblockInstances(0), FamilyInstance)
        End If

        ' Needs either a title block already on the sheet or one chosen in the dialog, since the
        ' new sheet is created from that type. Recreate makes no new sheet and measures from the
        ' sheet's own title block, so it needs that one.
        If vfindTblock Is Nothing AndAlso (tblockfam Is Nothing OrElse recreate) Then
            MsgBox("Unable to duplicate sheet with no title block. Aborted!")
            Return Nothing
        End If

        ' Determine if this is being run from dialog box or silently
        If dialog Is Nothing Then
            ' Run without a dialog: one is shown here, and its button, scale and overrides replace
            ' the values passed in.
            dialog = New viewCopyForm(sht.Name, Nothing)
            dialog.cbOverwrite.Visible = False
            If System.Windows.Forms.DialogResult.OK <> dialog.ShowDialog Then Return Nothing
            recreate = dialog.ActiveControl.Name = dialog.cmdRecreate.Name
            scale = dialog.tbScale.Text
            Dim tblockString As String = dialog.lbTblock.Text
            Dim vpTypeText As String = dialog.lbViewPort.Text
            If vpTypeText.Contains("<") = False Then vpSym = getViewportLabelFamily(vpTypeText, False, Nothing)
            If tblockString.Contains("<") = False Then tblockfam = getTblockFamily(tblockString, False, Nothing)
        End If

        ' The detail checkbox is read only outside recreate mode, so recreated elevations and
        ' sections are always duplicated with their detailing.
        Dim detOption As ViewDuplicateOption = ViewDuplicateOption.WithDetailing
        ' resultMsg collects log rows using "{" between columns and "}" between rows, for
        ' advancedErrorlogbox and for the caller through msg.
        Dim resultMsg As String = ""
        Dim pSheet As ViewSheet = Nothing
        Dim sheetNm As String = ""
        If Not recreate Then
            ' bldName applies the dialog's prefix, suffix and find/replace to the sheet name.
            sheetNm = bldName(sht.Name, dialog)
            If Not dialog.cbWithDetail.Checked Then detOption = ViewDuplicateOption.Duplicate

            transStart("Duplicate Sheet: " & sheetNm, False)

            ' Starts invalid and takes the existing title block's type, then the dialog choice if
            ' one was made.
            Dim symbId As ElementId = ElementId.InvalidElementId
            If vfindTblock IsNot Nothing Then
                symbId = vfindTblock.Symbol.Id
            End If
            If tblockfam IsNot Nothing Then ' a tblock selected in the dialog box overrides the existing tblock
                symbId = tblockfam.Id
            End If
            ' The new sheet gets its parameters copied from the source before being renamed, so
            ' the dialog-built name is the one that stays.
            pSheet = ViewSheet.Create(sht.Document, symbId)
            copySheetPars(sht, pSheet, "", "", Nothing, Nothing, True, False, True)
            pSheet.Name = sheetNm
            resultMsg = "Sheet Created{" & sheetNm & "}"
        End If
        ' The factor divides view scales and multiplies distances from the title block reference.
        ' Example: "2" turns 1:100 into 1:50 and doubles each offset. Text that does not parse
        ' falls back to 1 after a message. Recreate mode always uses 1.
        Dim scalefctr As Double = 1
        If Not recreate Then
            Try
                scalefctr = CDbl(scale)
            Catch ex As Exception
                MsgBox("Issue with scale factor: " & scale & ". Using a factor of 1")
            End Try
        End If
        ' Recreate works on the source sheet itself, so the old and new title block references
        ' below are the same and positions map onto themselves.
        If recreate Then
            pSheet = sht
        End If

        ' The title blocks' bounding boxes give the reference points for repositioning. A source
        ' sheet without one (a title block chosen in the dialog) is measured from the new sheet's,
        ' so its views keep their places.
        Dim prvTblock As FamilyInstance = getTblockFamily(sht, False)
        Dim newTBlock As FamilyInstance = getTblockFamily(pSheet, False)
        If prvTblock Is Nothing Then prvTblock = newTBlock
        ' Each reference is a bounding-box point found by XYZMath.FindOriPoint, nudged by 0.1 in X
        ' and -0.1 in Y, and used as the anchor for every mapped position.
        Dim oldTblkPnt As XYZ = XYZMath.FindOriPoint(prvTblock.BoundingBox(sht), 7).Add(New XYZ(0.1, -0.1, 0))
        Dim newTblkPoint As XYZ = XYZMath.FindOriPoint(newTBlock.BoundingBox(pSheet), 7).Add(New XYZ(0.1, -0.1, 0))

        ' find size of title block - then offset viewport for old and new by these amounts
        ' for existing tblock
        Dim oldSym As FamilySymbol = prvTblock.Symbol
        ' A border of 0.06 is assumed unless the title block's clear-area data gives its own X and
        ' Y borders.
        Dim xBorderOld As Double = 0.06
        Dim yBorderOld As Double = 0.06
        If oldSym IsNot Nothing Then
            Dim tblckClearArea As myTblockSizeClass = zoneViews.getTblockClearAreas(oldSym, zoneViews.SheetSizeDeterminedby.NotFound, Nothing)
            xBorderOld = tblckClearArea.XBorder
            yBorderOld = tblckClearArea.YBorder
        End If

        ' for new tblock
        Dim newSym As FamilySymbol = newTBlock.Symbol
        Dim xBorderNew As Double = 0.06
        Dim yBorderNew As Double = 0.06
        If newSym IsNot Nothing Then
            Dim tblckClearArea As myTblockSizeClass = zoneViews.getTblockClearAreas(newSym, zoneViews.SheetSizeDeterminedby.NotFound, Nothing)
            xBorderNew = tblckClearArea.XBorder
            yBorderNew = tblckClearArea.YBorder
        End If

        Dim vpInSheet As Boolean = False

        ' Recreate: a new transaction rebuilds elevations and sections; other viewports on the
        ' sheet are left as they are.
        If recreate Then
            Dim dupDetVws As New List(Of ElementId)
            transStart("Recreate Elevations", False)
            For Each port As ElementId In sht.GetAllViewports
                Dim vport As Viewport = myGetElement(port, Nothing)
                ' The orientation-on-sheet value is kept so the replacement viewport can be given
                ' the same orientation.
                Dim vNumb As Integer = vport.Parameter(BuiltInParameter.VIEWPORT_ATTR_ORIENTATION_ON_SHEET).AsInteger
                Dim pView As View = myGetElement(vport.ViewId, Nothing)

                Dim dupView As View = pView
                ' Only elevations and sections are recreated; vpInSheet records that at least one
                ' was, which later decides whether the sheet is opened.
                If pView.ViewType.Equals(ViewType.Elevation) Or pView.ViewType.Equals(ViewType.Section) Then
                    vpInSheet = True

                    dupView = myGetElement(pView.Duplicate(detOption), Nothing)
                    dupDetVws.Add(pView.Id)

                    sheetNm = pView.Name
                    resultMsg += "Recreated view{" & sheetNm & "}"
                    ' The original is renamed first so its name is free for the duplicate; the
                    ' originals are deleted after the loop.
                    pView.Name = "deleteMe-" & pView.Name
                    dupView.Name = sheetNm

                    ' So if newSheet has a different size tblock the crop might not be right
                    ' this deals with that
                    Dim viewCenter As XYZ = vport.GetBoxCenter
                    ' Mapping: offset from the old reference less the old border, scaled, then
                    ' added to the new reference plus the new border. Example: centre (1.5, 1.0),
                    ' old reference (0.1, 1.9), border 0.06 give (1.34, -0.84); a new reference of
                    ' (0.1, 2.4) with border 0.08 gives (1.52, 1.48).
                    Dim diff As XYZ = (viewCenter.Subtract(oldTblkPnt)).Subtract(New XYZ(xBorderOld, -yBorderOld, 0))
                    viewCenter = (newTblkPoint.Add(New XYZ(xBorderNew, -yBorderNew, 0))).Add(diff.Multiply(scalefctr))

                    ' The new viewport goes on the same sheet, since recreate makes no new sheet.
                    Dim newVport As Viewport = Viewport.Create(sht.Document, sht.Id, dupView.Id, viewCenter)
                    Try
                        ' A type or orientation failure is logged and the viewport is kept with
                        ' its defaults.
                        newVport.ChangeTypeId(vport.GetTypeId)
                        newVport.Parameter(BuiltInParameter.VIEWPORT_ATTR_ORIENTATION_ON_SHEET).Set(vNumb)
                    Catch ex As Exception
                        resultMsg += "Failed to set Viewport Label}"
                    End Try

                    ' reset the viewports created in slightly skewed positions
                    Dim vpCenter As XYZ = newVport.GetBoxCenter
                    ' Viewport.Create can place the box slightly off the requested point, so
                    ' anything more than 0.001 out is moved by the difference.
                    If Not nearlyequals(viewCenter, vpCenter, 0.001, False, False, -1) Then
                        ElementTransformUtils.MoveElement(newVport.Document, newVport.Id, (viewCenter.Subtract(vpCenter)))
                    End If
                End If

            Next
            ' The originals are deleted only after every replacement viewport exists.
            sht.Document.Delete(dupDetVws)
            transStop(True, False, False)
        Else
            ' Normal mode: each viewport on the source sheet is recreated on the new sheet.
            For Each port As ElementId In sht.GetAllViewports
                Dim vport As Viewport = myGetElement(port, Nothing)
                Dim pView As View = myGetElement(vport.ViewId, Nothing)

                ' For legends, dupView is the source legend itself, which other sheets share, so
                ' the scale handling below leaves it as it is.
                Dim dupView As View = pView
                ' all views are duplicated except legends which can be placed on several sheets
                If Not pView.ViewType.Equals(ViewType.Legend) Then
                    ' Non-legend views are duplicated with the chosen detailing option and given
                    ' the bldName name when that name is free.
                    dupView = myGetElement(pView.Duplicate(detOption), Nothing)
                    sheetNm = bldName(pView.Name, dialog)
                    ' If a view of the same type already has the built name, the duplicate keeps
                    ' its automatic name and the log records that.
                    If getViewByName(sheetNm, sht.Document, pView.ViewType, False, False) Is Nothing Then
                        ' does not set view to given name if already exists
                        dupView.Name = sheetNm
                        resultMsg += "View Created{" & sheetNm & "}"
                    Else
                        resultMsg += "View Created - No Name Update{" & dupView.Name & "}"
                    End If
                End If

                ' So if newSheet has a different size tblock the crop might not be right
                ' this deals with that
                Dim viewCenter As XYZ = vport.GetBoxCenter
                ' Same old-to-new title block mapping as recreate mode, scaled by the factor.
                Dim diff As XYZ = (viewCenter.Subtract(oldTblkPnt)).Subtract(New XYZ(xBorderOld, -yBorderOld, 0))
                viewCenter = (newTblkPoint.Add(New XYZ(xBorderNew, -yBorderNew, 0))).Add(diff.Multiply(scalefctr))

                ' scale - take existing scale and apply global scale factor
                If dupView Is pView Then
                    ' a shared legend keeps its scale
                ElseIf dupView.ViewTemplateId.IntegerValue = -1 Then
                    ' this is a view with no template
                    dupView.Scale = dupView.Scale / scalefctr
                    ' A view without a template takes the factor directly. Example: scale 100 with
                    ' factor 2 becomes 50.
                    resultMsg += "Applied scale{" & dupView.Scale & "}"
                Else
                    ' With a template, its non-controlled parameter list shows whether it governs
                    ' the scale.
                    Dim checkTemplate As View = myGetElement(dupView.ViewTemplateId, Nothing)
                    Dim vwScaleCntrld As Boolean = True
                    ' Finding VIEW_SCALE among the non-controlled parameters means the template
                    ' does not own the scale, so the view's scale can be set directly.
                    For Each templatePar As ElementId In checkTemplate.GetNonControlledTemplateParameterIds
                        If "VIEW_SCALE" = getBuiltInParameterName(templatePar.IntegerValue) Then
                            vwScaleCntrld = False
                            Exit For
                        End If
                    Next
                    If Not vwScaleCntrld Then
                        dupView.Scale = dupView.Scale / scalefctr
                        resultMsg += "Applied scale to new view{" & dupView.Scale & "}"
                    Else
                        ' A template that controls scale is swapped for a sibling named
                        ' "<template>-Scaled-<new scale>". Example: "Plans" at 100 with factor 2
                        ' looks for "Plans-Scaled-50". A factor of 1 keeps the template itself.
                        Dim templateScaleName As String = checkTemplate.Name & "-Scaled-" & (dupView.Scale / scalefctr).ToString
                        If scalefctr = 1 Then
                            templateScaleName = checkTemplate.Name
                        End If
                        ' An existing template with that name is reused, so repeated runs at the
                        ' same factor share one scaled template.
                        Dim matchTemplate As View = getViewByName(templateScaleName, Nothing, checkTemplate.ViewType, False, False)
                        If matchTemplate Is Nothing Then
                            ' Otherwise the template is duplicated and rescaled; if it cannot be
                            ' duplicated, the view loses its template and is scaled directly.
                            If checkTemplate.CanViewBeDuplicated(ViewDuplicateOption.Duplicate) Then
                                matchTemplate = myGetElement(checkTemplate.Duplicate(ViewDuplicateOption.Duplicate), Nothing)
                                matchTemplate.Scale = matchTemplate.Scale / scalefctr
                                matchTemplate.Name = templateScaleName
                                dupView.ViewTemplateId = matchTemplate.Id
                                resultMsg += "Created new view template{" & matchTemplate.Name & "}"
                            Else
                                resultMsg += "Unable to find appropriate view template{" & templateScaleName & "}"
                                resultMsg += "Template removed from duplicated view}"
                                dupView.ViewTemplateId = ElementId.InvalidElementId
                                dupView.Scale = dupView.Scale / scalefctr
                                resultMsg += "Applied scale to new view{" & dupView.Scale & "}"
                            End If
                        Else
                            dupView.ViewTemplateId = matchTemplate.Id
                            resultMsg += "Applied view template to view{" & matchTemplate.Name & "}"
                        End If
                    End If
                End If


                ' Viewports are created on the new sheet at the mapped point.
                Dim newVport As Viewport = Viewport.Create(sht.Document, pSheet.Id, dupView.Id, viewCenter)
                Try
                    ' The dialog's viewport type overrides the source viewport's type when one was
                    ' chosen.
                    If vpSym Is Nothing Then
                        newVport.ChangeTypeId(vport.GetTypeId)
                    Else
                        newVport.ChangeTypeId(vpSym.Id)
                    End If
                Catch ex As Exception
                    resultMsg += "Failed to set Viewport Label}"
                End Try

                ' reset the viewports created in slightly skewed positions
                Dim vpCenter As XYZ = newVport.GetBoxCenter
                ' Same post-creation correction as in recreate mode, with a tolerance of 0.001.
                If Not nearlyequals(viewCenter, vpCenter, 0.001, False, False, -1) Then
                    ElementTransformUtils.MoveElement(newVport.Document, newVport.Id, (viewCenter.Subtract(vpCenter)))
                End If
            Next

            ' Place schedules on the new sheet
            For Each shtdsi As ScheduleSheetInstance In getScheduleSheetInstances(sht.Document, Nothing, sht.Id, True)

                ' Each schedule on the source sheet is duplicated and placed on the new sheet.
                Dim vVsched As ViewSchedule = myGetElement(shtdsi.ScheduleId, Nothing)
                ' Title block revision schedules are skipped.
                If vVsched.IsTitleblockRevisionSchedule = False Then
                    Dim vSchedCpy As ViewSchedule = myGetElement(vVsched.Duplicate(ViewDuplicateOption.Duplicate), Nothing)
                    sheetNm = bldName(vVsched.Name, dialog)
                    If getViewByName(sheetNm, sht.Document, vSchedCpy.ViewType, False, False) Is Nothing Then
                        vSchedCpy.Name = sheetNm
                        resultMsg += "View Created{" & sheetNm & "}"
                    Else
                        resultMsg += "View Created - No Name Update{" & vSchedCpy.Name & "}"
                    End If

                    ' So if newSheet has a different size tblock the position might not be right
                    Dim schedPoint As XYZ = shtdsi.Point
                    ' Schedule points are mapped with the same title block formula as viewports.
                    Dim diff As XYZ = (schedPoint.Subtract(oldTblkPnt)).Subtract(New XYZ(xBorderOld, -yBorderOld, 0))
                    schedPoint = (newTblkPoint.Add(New XYZ(xBorderNew, -yBorderNew, 0))).Add(diff.Multiply(scalefctr))
                    ScheduleSheetInstance.Create(sht.Document, pSheet.Id, vSchedCpy.Id, schedPoint)
                End If
            Next
        End If

        transStop(True, False, False)
        ' Restores the rename flag that was raised at the start.
        Command.skipViewRename = Command.viewRenameEnabled

        If silent = False Then advancedErrorlogbox(resultMsg, "Sheet Creation Log", "OK", "{", "}", Nothing, False, "SHEET MANAGER", False, 1, 0, 0, Nothing, False, True, Nothing, True, True, True, "", False, False, Nothing, False, Nothing, False)

        msg = resultMsg
        ' The result sheet is opened after normal mode; after recreate, only if an elevation or
        ' section was replaced.
        If recreate Then
            If vpInSheet Then
                openView(pSheet.Id, Nothing, "", False)
            End If
        Else
            openView(pSheet.Id, Nothing, "", False)
        End If

    End Function

    ''' <summary>
    ''' Clears existing revision cloud tags on a sheet that match the requested tag, then tags every
    ''' revision cloud on the sheet. The tags are stacked downward from pt, each placed at the
    ''' bottom of the previous tag's bounding box. Returns a log string with "{" and "}" separators.
    ''' </summary>
    Public Shared Function placeRevCom(ByVal sheet As ViewSheet, ByVal tagid As ElementId, ByVal pt As XYZ, _
            ByVal reverse As Boolean, Optional localdoc As Document = Nothing, _
            Optional revTag As String = Nothing) As String
        ' An omitted document becomes the active one.
        setToMyActiveDocIfNothing(localdoc)
        Dim callMsg As String = "Processing Sheet{" & sheet.Title & "}"
        Dim allClouds As List(Of Element) = getAllofCategoryInstances(getCatbyID(BuiltInCategory.OST_RevisionCloudTags, Nothing), False, sheet, Nothing)
        Dim toDelete As New List(Of ElementId)
        ' Matching is by tag type id when a valid tagid is given, otherwise by "Family:Type" text
        ' compared with revTag.
        For Each cloud As IndependentTag In allClouds
            Dim tagid2Delete As ElementId = cloud.Parameter(BuiltInParameter.ELEM_TYPE_PARAM).AsElementId
            If tagid IsNot Nothing AndAlso tagid <> ElementId.InvalidElementId Then
                If tagid.IntegerValue = tagid2Delete.IntegerValue Then
                    toDelete.Add(cloud.Id)
                End If
            Else
                ' The concatenation always contains ":", so a Nothing or empty revTag never
                ' matches and nothing is deleted on this path.
                If String.Concat(CType(myGetElement(tagid2Delete, sheet.Document), FamilySymbol).Family.Name, ":", cloud.Name) = revTag Then
                    toDelete.Add(cloud.Id)
                End If
            End If
        Next

        ' One Transaction object serves both steps. It is started for the deletion only if the
        ' document is not modifiable, then renamed and started again for placement.
        Dim trans As New Transaction(localdoc, "Delete Existing Comments")
        If toDelete.Count > 0 Then
            If localdoc.IsModifiable = False Then
                trans.Start()
            End If
            localdoc.Delete(toDelete)
            callMsg += "-- Existing Comments deleted{" & toDelete.Count & "}"
            If trans.HasStarted Then
                trans.Commit()
            End If
        End If

        ' With no usable tagid, the tag type named revTag is looked up; with several of that name,
        ' the last one found wins because the loop does not stop.
        If (tagid Is Nothing OrElse tagid = ElementId.InvalidElementId) AndAlso Not String.IsNullOrWhiteSpace(revTag) Then
            Dim allTagsOnSheet As List(Of Element) = getAllofCategoryTypes(getCatbyID(BuiltInCategory.OST_RevisionCloudTags, Nothing), False, Nothing)
            For Each tag As Element In allTagsOnSheet
                If tag.Name = revTag Then
                    tagid = tag.Id
                End If
            Next
        End If

        ' With no valid tagid and no tag type named revTag, the first revision cloud tag type in the
        ' document is used.
        If tagid Is Nothing OrElse tagid = ElementId.InvalidElementId Then
            tagid = getAllofCategoryTypes(getCatbyID(BuiltInCategory.OST_RevisionCloudTags, Nothing), False, Nothing).FirstOrDefault.Id
        End If

        ' if reverse true list will start with the 'furthest down' - if reverse false from the top
        Dim revisionClouds As List(Of RevisionCloud) = getRevisionClouds(sheet)
        ' Sort order comes from myRevCloudComparer, driven by reverse.
        revisionClouds.Sort(New myRevCloudComparer(reverse))

        trans.SetName("Place Comments")
        If revisionClouds.Count > 0 Then
            trans.Start()
            For Each revCloud As RevisionCloud In revisionClouds
                ' Each tag is created by category at the current pt and switched to tagid unless
                ' it already has the revTag name.
                Dim newTag As IndependentTag = IndependentTag.Create(localdoc, sheet.Id, New Reference(revCloud),
                                               False, TagMode.TM_ADDBY_CATEGORY, TagOrientation.Horizontal, pt)
                If Not newTag.Name = revTag Then
                    newTag.ChangeTypeId(tagid)
                End If

                Dim tagBox As BoundingBoxXYZ = newTag.BoundingBox(sheet)
                ' The next tag's Y becomes this tag's bounding-box bottom, while X and Z stay the
                ' same. Example: pt Y 2.00 with a tag box bottom of 1.95 puts the next tag at
                ' 1.95.
                pt = New XYZ(pt.X, tagBox.Min.Y, pt.Z)
            Next
            trans.Commit()
            callMsg += "-- Comments placed{" & revisionClouds.Count & "}"
        Else
            callMsg += "-- No revision clouds found}"
        End If
        Return callMsg
    End Function

    ''' <summary>
    ''' Runs the sheet-manager dialog in a loop. Most buttons act and show the dialog again; some
    ''' end the command with Exit Function. Copy Legend with a picked legend breaks out to the
    ''' legend pass after the loop.
    ''' </summary>
    Public Function Execute(ByVal commandData As ExternalCommandData, ByRef message As String, ByVal elements As ElementSet) As Result Implements Autodesk.Revit.UI.IExternalCommand.Execute
        myDocInit(commandData)
        timedLicenseCheck.regularCheckLicense()

        setActiveView(Nothing, Nothing)
        Dim dSheet As View = MYactiveDoc.doc.ActiveView
        Dim actSheet As ViewSheet = TryCast(dSheet, ViewSheet)
        ' The user may continue without a sheet, leaving actSheet Nothing for every branch below.
        If (actSheet Is Nothing) AndAlso (MsgBoxResult.Yes <> MsgBox("Your active view should be a Sheet. Continue anyway?", MsgBoxStyle.YesNo)) Then
            Return Result.Failed
        End If

        Dim dialog As New copyLegendForm()
        With dialog
            Dim sheetFilters As New dgAddFiltersNew(.dgSheets, Nothing, False, True, 0, False, Nothing, False)
        End With
        ' Cleared so Copy Legend starts disabled; being Shared, vpID could otherwise carry a pick
        ' over from an earlier run.
        vpID = Nothing

        If actSheet IsNot Nothing Then
            dialog.Text = "Sheet Manager - Using: " & actSheet.SheetNumber & " : " & actSheet.Name
        End If
        Dim legendMsg As String
        ' Each pass refreshes the Copy Legend button state from vpID before the dialog is shown
        ' again.
        While True

            If Not vpID Is Nothing Then
                dialog.cmdCopyLeg.Enabled = True
            Else
                dialog.cmdCopyLeg.Enabled = False
            End If
            ' Cancelling the dialog ends the command without running the legend pass.
            If System.Windows.Forms.DialogResult.OK <> dialog.ShowDialog() Then Exit Function
            ' The button is identified by the dialog's ActiveControl when it closed.
            If dialog.ActiveControl.Equals(dialog.cmdLabels) Then
                moveLabels(actSheet)

            ElseIf dialog.ActiveControl.Equals(dialog.cmdRevLoc) Then
                ' The picked point is kept in the Shared comPT for later Revision Comments runs.
                comPT = pickapoint("Location for comments")

            ElseIf dialog.ActiveControl.Equals(dialog.cmdRevCom) Then
                Dim alSheets As List(Of View) = getViewsByName(Nothing, Nothing, ViewType.DrawingSheet, True)
                ' A point never set is treated as the origin, and the user must confirm using it.
                If comPT Is Nothing Then comPT = New XYZ
                If comPT.IsAlmostEqualTo(New XYZ) Then
                    If MsgBoxResult.No = MsgBox("The location for revision comments has not been set. Continue using 0,0,0?", MsgBoxStyle.YesNo) Then
                        Continue While
                    End If
                End If

                Dim selViews As List(Of View) = selectViews(alSheets, "Select Sheets for Revision Comments", "Apply Comments", False, "SHEET MANAGER", False, Nothing, "default", False)
                If selViews Is Nothing OrElse selViews.Count = 0 Then Continue While
                Dim allRevTags As List(Of Element) = getAllofCategoryTypes(getCatbyID(BuiltInCategory.OST_RevisionCloudTags, Nothing), False, Nothing)
                Dim tgId As ElementId = ElementId.InvalidElementId
                Dim tgfam As FamilySymbol
                ' The combo text is matched as "Family:Type". With no match tgId stays invalid,
                ' and placeRevCom falls back to revTag or the first tag type.
                For Each tg In allRevTags
                    tgfam = tg
                    If String.Concat(tgfam.Family.Name, ":", tgfam.Name) = dialog.comboRevTag.Text Then
                        tgId = tgfam.Id
                        Exit For
                    End If
                Next

                Dim msg As String = ""
                ' The group is assimilated, so all sheets' deletions and placements undo as one
                ' step.
                Dim rg As New TransactionGroup(dSheet.Document, "Place Cloud Comments") : rg.Start()
                For Each selSheet In selViews
                    msg += placeRevCom(selSheet, tgId, comPT, dialog.cbReverseComm.Checked, dSheet.Document, Nothing)
                Next
                rg.Assimilate()
                advancedErrorlogbox(msg, "Revision Comment Log", "OK", "{", "}", "Info 1{Info 2", False, Nothing, False, 1, 0, 0, Nothing, False, True, Nothing, True, True, True, "", False, True, Nothing, False, Nothing, False)
            ElseIf dialog.ActiveControl.Equals(dialog.cmdDuplicate) Then

                ' Duplicates the active sheet through duplicateSheet's own dialog, at scale 1.
                duplicateSheet(CType(dSheet, ViewSheet), Nothing, False, Nothing, "1", Nothing, Nothing, False)
            ElseIf dialog.ActiveControl.Equals(dialog.cmdDupProjSheets) Then
                ' start new dialog
                Call copySheetsBetweenProj.duplicateSheetsBetweenProjects()
            ElseIf dialog.ActiveControl.Equals(dialog.cmdMultiDuplicate) Then
                duplicateSheets()

            ElseIf dialog.ActiveControl.Equals(dialog.cmdSelectLeg) Then
                Dim vpType As New viewPortSelectionFilter
                Try
                    ' Picking is limited by viewPortSelectionFilter. Pressing Escape raises
                    ' OperationCanceledException, which is ignored; other errors are shown.
                    Dim roomref As Reference = MYactiveUIDoc.uidoc.Selection.PickObject(Autodesk.Revit.UI.Selection.ObjectType.Element, vpType, "Pick legend to place on selected sheets")
                    If roomref IsNot Nothing Then
                        vpID = roomref.ElementId
                        Dim vp As Viewport = CType(MYactiveDoc.doc.GetElement(vpID), Viewport)
                        legVpTypeId = vp.GetTypeId
                        viewID = vp.ViewId
                        ' legPt and viewID are recorded together with vpID so the legend pass can
                        ' place or correct the legend on other sheets.
                        legPt = getViewOriginOffsetOnSheet(MYactiveDoc.doc, actSheet, vp, Nothing, Nothing, Nothing)
                    End If
                Catch ex As Exception
                    If Not ex.GetType() = GetType(Autodesk.Revit.Exceptions.OperationCanceledException) Then
                        MsgBox(ex.Message)
                    End If
                End Try
            ElseIf dialog.ActiveControl.Equals(dialog.cmdAlignTblocks) Then
                Dim msgR As String = ""

                ' Title block alignment: the first title block on the active sheet is the control,
                ' and every sheet in the grid has its content moved so its title block sits at the
                ' control location.
                Dim allTblockInstances As List(Of Element) = New FilteredElementCollector(MYactiveDoc.doc, dSheet.Id) _
                    .OfCategory(BuiltInCategory.OST_TitleBlocks) _
                    .WhereElementIsNotElementType().ToElements()
                Dim vfindTblock As FamilyInstance
                If allTblockInstances.Count > 0 Then
                    vfindTblock = TryCast(allTblockInstances(0), FamilyInstance)
                End If
                ' Continues only with a control title block or with the zero option; otherwise the
                ' command ends.
                If Not (vfindTblock IsNot Nothing Or dialog.cbZero.Checked) Then Exit Function
                transStart("Align Sheets", False)
                ' With the zero option the target is the origin; otherwise it becomes the control
                ' title block's location.
                Dim pickMiddleOfSheetPoint As XYZ = New XYZ(0, 0.0, 0.0)
                If vfindTblock IsNot Nothing Then
                    pickMiddleOfSheetPoint = locationAsXYZ(vfindTblock.Location)
                    ' The zero option first moves everything on the active sheet so its title
                    ' block is at the origin, then aligns the other sheets to the origin.
                    If dialog.cbZero.Checked Then
                        If pickMiddleOfSheetPoint.X <> 0 Or pickMiddleOfSheetPoint.Y <> 0 Or pickMiddleOfSheetPoint.Z <> 0 Then
                            Dim vpIds As List(Of ElementId) = New FilteredElementCollector(MYactiveDoc.doc, actSheet.Id) _
                                    .WhereElementIsNotElementType() _
                                    .ToElementIds()
                            ' removeRevisionSchedules drops the first element whose name contains
                            ' "Revision Schedule" from the set to move.
                            removeRevisionSchedules(vpIds)
                            ElementTransformUtils.MoveElements(MYactiveDoc.doc, vpIds, New XYZ(0, 0, 0).Subtract(pickMiddleOfSheetPoint))
                            msgR += actSheet.SheetNumber & "{" & actSheet.Name & "{Moved}"
                        End If
                        pickMiddleOfSheetPoint = New XYZ(0, 0, 0)
                    End If
                End If

                ' Column 3 of each grid row holds the sheet's element id.
                Dim sheetRows As String(,) = formControls.dataGridViewtoStringArray(dialog.dgSheets, True, False, False)
                For rowCnt As Integer = 0 To sheetRows.GetUpperBound(0)

                    ' When the grid's first cell is empty, every row's id is replaced with the
                    ' active sheet's id.
                    If sheetRows(0, 0) Is Nothing Then
                        sheetRows(rowCnt, 3) = actSheet.Id.ToString
                    End If

                    ' CInt requires the id text to be an integer.
                    Dim sheetElementId As New ElementId(CInt(sheetRows(rowCnt, 3)))
                    Dim newView As ViewSheet = CType(MYactiveDoc.doc.GetElement(sheetElementId), ViewSheet)
                    Dim newtblock As FamilyInstance = _
                        New FilteredElementCollector(MYactiveDoc.doc, sheetElementId) _
                            .OfCategory(BuiltInCategory.OST_TitleBlocks) _
                            .WhereElementIsNotElementType().FirstElement
                    If newtblock Is Nothing Then
                        msgR += newView.SheetNumber & "{" & newView.Name & "{No Title Block}"
                    ElseIf Not dialog.cbZero.Checked AndAlso newtblock.Name <> vfindTblock.Name Then
                        msgR += myWrap(newView.SheetNumber, """", False, False) & "{" & myWrap(newView.Name, """", False, False) & "{TitleBlocks do not match}"
                        msgR += "Control TBlock Name{" & myWrap(vfindTblock.Symbol.Family.Name, """", False, False) & _
                            ":" & myWrap(vfindTblock.Name, """", False, False) & "{Sheet TBlock Name{" & _
                            myWrap(newtblock.Symbol.Family.Name, """", False, False) & ":" & myWrap(newtblock.Name, """", False, False) & "}"
                    Else
                        Dim vpShift As XYZ = locationAsXYZ(newtblock.Location)
                        ' A difference of exactly zero in all three coordinates is reported as
                        ' already aligned.
                        Dim vpDiff As XYZ = (pickMiddleOfSheetPoint).Subtract(vpShift)
                        If vpDiff.X = 0 And vpDiff.Y = 0 And vpDiff.Z = 0 Then
                            msgR += newView.SheetNumber & "{" & newView.Name & "{Already Aligned}"
                        Else
                            Dim vpIds As List(Of ElementId) = New FilteredElementCollector(MYactiveDoc.doc, newView.Id) _
                                .WhereElementIsNotElementType() _
                                .ToElementIds()
                            removeRevisionSchedules(vpIds)
                            ' Every non-type element owned by the sheet view, title block and
                            ' viewports included, is moved by the same vector, so relative layout
                            ' is kept.
                            ElementTransformUtils.MoveElements(MYactiveDoc.doc, vpIds, pickMiddleOfSheetPoint.Subtract(vpShift))
                            msgR += newView.SheetNumber & "{" & newView.Name & "{Moved}"
                        End If
                    End If
                Next
                transStop(True, False, False)
                advancedErrorlogbox(msgR, "Alignment Results", "OK", "{", "}", "Sheet Number{Sheet Name{Operation", False, "SHEET MANAGER", False, 1, 0, 0, Nothing, False, True, Nothing, True, True, True, "", False, False, Nothing, False, Nothing, False)
                ' The command ends after alignment instead of showing the dialog again.
                Exit Function
            ElseIf dialog.ActiveControl.Equals(dialog.cmdAlignViews) Then
                Dim msgR As String = ""
                ' getViewportsInViewSheet keeps one viewport per scale, type and direction (plus
                ' every legend), so each kept viewport is the control for matching viewports on
                ' the grid sheets.
                Dim vpListActSht As List(Of Viewport) = getViewportsInViewSheet(actSheet)
                transStart("Align Views", False)
                For cntr As Integer = 0 To vpListActSht.Count - 1
                    Dim vp As Viewport = vpListActSht(cntr)
                    ' The control offset comes from vpAlign's getViewOriginOffsetOnSheet, while
                    ' the target offsets below come from this class's version.
                    Dim pickOriVP As XYZ = vpAlign.getViewOriginOffsetOnSheet(MYactiveDoc.doc, actSheet, vp, Nothing, Nothing, Nothing, Nothing)
                    Dim vw As View = MYactiveDoc.doc.GetElement(vp.ViewId)
                    If vp IsNot Nothing Then
                        Dim sheetRows As String(,) = formControls.dataGridViewtoStringArray(dialog.dgSheets, True, False, False)
                        For rowCnt As Integer = 0 To sheetRows.GetUpperBound(0)
                            Dim sheetElementId As New ElementId(CInt(sheetRows(rowCnt, 3)))
                            Dim newView As ViewSheet = CType(MYactiveDoc.doc.GetElement(sheetElementId), ViewSheet)
                            Dim newVp As Viewport = Nothing
                            ' newVp is passed ByRef as Nothing, so the call fills it with the
                            ' first viewport on that sheet matching the control view's scale and
                            ' direction.
                            Dim pickOriNewVP As XYZ = getViewOriginOffsetOnSheet(MYactiveDoc.doc, newView, newVp, vw, Nothing, Nothing)
                            If newVp IsNot Nothing Then
                                ' A match more than 0.001 away is moved by the difference in
                                ' origin offsets.
                                If Not nearlyequals(pickOriVP, pickOriNewVP, 0.001, False, False, -1) Then
                                    ElementTransformUtils.MoveElement(MYactiveDoc.doc, newVp.Id, pickOriVP.Subtract(pickOriNewVP))
                                    msgR += newView.SheetNumber & "{" & newView.Name & "{Viewport Aligned}"
                                End If
                            Else
                                msgR += newView.SheetNumber & "{" & newView.Name & "{No matching viewport}"
                            End If
                        Next
                    End If
                Next
                ' for each sheet with a schedule align with control
                ' potential problem of multiple schedules of same type on a sheet
                Dim allSSIonView As List(Of ScheduleSheetInstance) = getScheduleSheetInstances(MYactiveDoc.doc, Nothing, actSheet.Id, True)
                For Each ssi As ScheduleSheetInstance In allSSIonView
                    Dim newSSI As ScheduleSheetInstance = ssi
                    ' The control schedule's offset is its insertion point relative to the sheet
                    ' outline's minimum.
                    Dim pickOriSSI As XYZ = getScheduleSheetInstanceOriginOffsetOnSheet(MYactiveDoc.doc, actSheet, newSSI, Nothing)
                    If newSSI IsNot Nothing Then
                        Dim sheetRows As String(,) = formControls.dataGridViewtoStringArray(dialog.dgSheets, True, False, False)
                        For rowCnt As Integer = 0 To sheetRows.GetUpperBound(0)
                            Dim sheetElementId As New ElementId(CInt(sheetRows(rowCnt, 3)))
                            Dim newView As ViewSheet = CType(MYactiveDoc.doc.GetElement(sheetElementId), ViewSheet)
                            Dim newSSI2 As ScheduleSheetInstance = Nothing
                            ' The match is the first non-revision schedule on the target sheet
                            ' with the same number of fields.
                            Dim pickOrinewSSI2 As XYZ = getScheduleSheetInstanceOriginOffsetOnSheet(MYactiveDoc.doc, newView, newSSI2, ssi)
                            If newSSI2 IsNot Nothing Then
                                ' Rotation is copied before the position is compared.
                                If newSSI2.Rotation <> ssi.Rotation Then
                                    newSSI2.Rotation = ssi.Rotation
                                    msgR += newView.SheetNumber & "{" & newView.Name & "{Schedule Rotated}"
                                End If
                                If Not nearlyequals(pickOriSSI, pickOrinewSSI2, 0.001, False, False, -1) Then
                                    ElementTransformUtils.MoveElement(MYactiveDoc.doc, newSSI2.Id, pickOriSSI.Subtract(pickOrinewSSI2))
                                    msgR += newView.SheetNumber & "{" & newView.Name & "{Schedule Aligned}"
                                End If
                            Else
                                msgR += newView.SheetNumber & "{" & newView.Name & "{No matching schedule}"
                            End If
                        Next
                    End If
                Next
                ' Commits all viewport and schedule moves together. The dialog is shown again
                ' afterwards because this branch does not exit.
                transStop(True, False, False)
                advancedErrorlogbox(msgR, "View Alignment Results", "OK", "{", "}", "Sheet Number{Sheet Name{Operation", False, "SHEET MANAGER", False, 1, 0, 0, Nothing, False, True, Nothing, True, True, True, "", False, False, Nothing, False, Nothing, False)

            ElseIf dialog.ActiveControl.Equals(dialog.cmdViewsOnSheets) Then
                Dim msgR As String = ""

                ' find out the template to use - must be a sheet with a title block
                Dim allTblockInstances As List(Of Element) = New FilteredElementCollector(MYactiveDoc.doc, dSheet.Id) _
                    .OfCategory(BuiltInCategory.OST_TitleBlocks) _
                    .WhereElementIsNotElementType().ToElements()
                ' Room-sheet creation needs a title block on the active sheet; the command ends
                ' otherwise.
                If allTblockInstances.Count = 0 Then MsgBox("You must be on a sheet with a title block") : Exit Function
                Dim vfindTblock As FamilyInstance = TryCast(allTblockInstances(0), FamilyInstance)

                ' Get location of titleblock
                Dim pickOriTBLK As XYZ = locationAsXYZ(vfindTblock.Location)

                ' vpLegend starts as Nothing; the non-room path fills it later through
                ' getViewOriginOffsetOnSheet.
                Dim vpLegend As Viewport = Nothing
                ' The deduplicated list is used, and the full-match test below compares against
                ' its count.
                Dim vpListActSht As List(Of Viewport) = getViewportsInViewSheet(actSheet)
                If vpListActSht.Count = 0 Then MsgBox("No viewports on sheet. Nothing to do.") : Exit Function

                ' With no rooms the command ends.
                Dim allRooms As List(Of Element) = roomData.getrooms(MYactiveDoc.doc, True, Nothing, Nothing, False, True, Nothing, False)
                If allRooms.Count = 0 Then MsgBox("No rooms are available for duplicating") : Exit Function
                ' sieve out viewports whose associated views are not named after room data

                Dim rm As Room
                Dim vName As String
                Dim sievedVwCnt As Integer = 0, bldVPclasses As New List(Of myViewportClass)


                bldVPclasses.Sort(New myViewportClassRoomNumberComparer())



                ' Each viewport whose view name is built from room data becomes a template entry;
                ' rm and vName are filled by myViewNameUsesRoomData.
                For Each vp As Viewport In vpListActSht
                    Dim ofinterestVW As View = myGetElement(vp.ViewId, Nothing)

                    ' warning do not use the vpTitle but the vw Title
                    If myViewNameUsesRoomData(ofinterestVW, allRooms, rm, vName, True, Nothing) = 1 Then
                        ' A result of 1 counts as a match. The counter must reach the number of
                        ' viewports plus schedules for room-sheet mode to run.
                        sievedVwCnt += 1

                        ' Box minimum and maximum give the grid entry's size and vertical range,
                        ' without the label.
                        Dim bllb As XYZ = vp.GetBoxOutline.MinimumPoint

                        Dim brlb As XYZ = vp.GetBoxOutline.MaximumPoint

                        Dim midPnt As XYZ = New XYZ(bllb.X, (brlb.Y - bllb.Y) / 2, 0)
                        Dim tmpVpClass As New myViewportClass With {.bldName = vName}
                        tmpVpClass.location = getViewOriginOffsetOnSheet(vp.Document, actSheet, vp, Nothing, Nothing, Nothing)
                        tmpVpClass.room = rm
                        tmpVpClass.viewport = vp
                        tmpVpClass.assocView = ofinterestVW
                        ' these are exclusive of title/Tag offset
                        tmpVpClass.midPnt = vp.GetBoxOutline.MinimumPoint
                        tmpVpClass.width = brlb.X - bllb.X
                        tmpVpClass.height = brlb.Y - bllb.Y

                        ' The vertical range is what groups entries into rows below.
                        tmpVpClass.maxMinY = New maxMinY With {.max = brlb.Y, .min = bllb.Y}
                        Dim classSt As myViewportClass = tmpVpClass

                        ' Legends get row and column -1, which keeps them out of the grid; they
                        ' are later placed back at their template position.
                        If ofinterestVW.ViewType.Equals(ViewType.Legend) Then
                            classSt = New myViewportClass With {.bldName = vName, .location = vp.GetBoxCenter, .room = rm, .assocView = ofinterestVW,
                                .column = -1, .row = -1, .height = 0, .width = 0, .midPnt = midPnt, .viewport = vp}
                        End If
                        bldVPclasses.Add(classSt)
                    End If

                Next

                ' Schedules named after room data become entries with row -1 at their template
                ' insertion point.
                Dim allscheduleSheetInstancesOnView As IEnumerable(Of ScheduleSheetInstance) = getScheduleSheetInstances(MYactiveDoc.doc, Nothing, actSheet.Id, True)
                For Each ssi In allscheduleSheetInstancesOnView
                    Dim vwSchedClassInstance As View = myGetElement(ssi.ScheduleId, Nothing)
                    ' Same match test as for viewports.
                    If myViewNameUsesRoomData(vwSchedClassInstance, allRooms, rm, vName, True, Nothing) = 1 Then
                        sievedVwCnt += 1
                        Dim tmpVpClass2 As New myViewportClass With {.bldName = vName, .location = ssi.Point, .room = rm, .assocView = vwSchedClassInstance,
                            .column = -1, .row = -1, .height = 0, .width = 0}

                        bldVPclasses.Add(tmpVpClass2)
                    End If

                Next

                ' Room-sheet mode needs every viewport in the deduplicated list and every schedule
                ' to match; otherwise the non-room path below runs.
                If sievedVwCnt = vpListActSht.Count + allscheduleSheetInstancesOnView.Count Then

                    Dim allMMY As New List(Of maxMinY)

                    ' Row bands: each vertical range joins any existing band it overlaps closely
                    ' enough, or starts a new band.
                    For Each class1 In bldVPclasses
                        Dim mmy As maxMinY = class1.maxMinY
                        If Not mmy Is Nothing Then
                            Dim max As Double = mmy.max, min As Double = mmy.min, addInstance As Boolean = False

                            ' Bands are read from a copy because allMMY is changed inside the
                            ' loop.
                            Dim copyAllMMY As New List(Of maxMinY)
                            For Each cmmy In allMMY
                                copyAllMMY.Add(cmmy)
                            Next

                            For Each mmyNext In copyAllMMY

                                Dim max2 As Double = mmyNext.max, min2 As Double = mmyNext.min

                                ' Ranges with no vertical overlap are left apart.
                                If min > max2 Or max < min2 Then
                                    ' do nothing - not in line
                                Else
                                    ' match is on the basis of a quotient
                                    Dim differenceFactor As Double = Math.Abs(min - min2) + Math.Abs(max - max2) / (((max - min) + (max2 - min2)) / 2)

                                    Debug.Print("Difference Factor: " & differenceFactor)

                                    ' Only the max difference is divided by the mean height; the
                                    ' min difference is added raw. Example: [1.0, 2.0] and [1.1,
                                    ' 2.2] give 0.1 + 0.2/1.05, about 0.29, so they merge into
                                    ' [1.0, 2.2].
                                    If Not (differenceFactor > 0.5) Then

                                        Dim upgradeVp As New maxMinY With {.max = Math.Max(max, mmyNext.max), .min = Math.Min(min, mmyNext.min)}
                                        Dim index As Integer = allMMY.IndexOf(mmyNext)
                                        allMMY.RemoveAt(index)
                                        allMMY.Add(upgradeVp)

                                        addInstance = True
                                    End If
                                End If
                            Next
                            ' A range that matched no band becomes a band of its own. A range
                            ' matching several bands widens each of them separately.
                            If Not addInstance Then
                                copyAllMMY.Add(mmy)
                                allMMY.Add(mmy)
                            End If

                        End If
                    Next

                    ' Band order follows myMaxMinYComparer, and each band's position in that order
                    ' becomes the row number.
                    allMMY.Sort(New myMaxMinYComparer())

                    ' Each grid entry takes the index of the first band containing its vertical
                    ' midpoint.
                    For Each class1 In bldVPclasses
                        If class1.row <> -1 Then
                            Dim mid As Double = (class1.maxMinY.max + class1.maxMinY.min) / 2
                            Dim cntr As Integer = 0
                            For Each mmy In allMMY
                                ' Example: an entry spanning 1.0 to 2.0 has midpoint 1.5, which
                                ' falls in band [1.0, 2.2].
                                If mid >= mmy.min And mid <= mmy.max Then
                                    class1.row = cntr
                                    Exit For
                                End If
                                cntr += 1
                            Next
                        End If

                    Next
                    ' After sorting with myViewportClassRowMinPtXComparer, columns are numbered by
                    ' sequence within each run of the same row.
                    bldVPclasses.Sort(New myViewportClassRowMinPtXComparer())
                    ' Starting from the first entry's row, a change of row restarts numbering at
                    ' 0. Example: rows 0, 0, 1 give columns 0, 1, 0.
                    Dim cCntr As Integer = 0, startNewRow As Integer = bldVPclasses(0).row
                    For Each class1 In bldVPclasses
                        If class1.row <> -1 Then
                            If class1.row <> startNewRow Then
                                startNewRow = class1.row
                                class1.column = 0
                                cCntr = 1
                            Else
                                class1.column = cCntr
                                cCntr += 1
                            End If
                        End If
                    Next

                    ' Layout table: column 0 holds width, 1 height, 4 row and 5 column. After
                    ' spaceViewPortsOnPage, columns 2 and 3 are read as X and Y offsets, 6 as the
                    ' schedule height and 7 as the column count.
                    Dim spaceports As String(,) = New String(bldVPclasses.Count - 1, 7) {}
                    For cntr As Integer = 0 To bldVPclasses.Count - 1
                        Dim tmp = bldVPclasses(cntr)
                        spaceports(cntr, 4) = tmp.row
                        spaceports(cntr, 5) = tmp.column
                    Next

                    ' Keyed by room number, so a second room with the same number is not added.
                    Dim roomsPlusViews As New SortedList(Of String, Room)
                    ' sort the room entries into a list - with Key = room.Number
                    For Each roomItem As Room In allRooms
                        Debug.Print(roomItem.Name)
                        ' A room qualifies only if every template entry has a view generated for
                        ' it and none of those views already has a sheet number.
                        Dim allViewsMatched As Boolean = False, numbrOfMatchedViews As Integer = 0, matchedViews As String = ""
                        Dim viewMissing As Boolean = False
                        For Each bldVp As myViewportClass In bldVPclasses
                            ' find all views with same key words bld, room
                            Dim selectedVNm As String = myValidViewName(generateParameterisedName(roomItem, bldVp.bldName, False, False), "-", True, True)
                            ' Views are looked up by the generated name within the template view's
                            ' type.
                            Dim selectedView As View = getViewByName(selectedVNm, Nothing, bldVp.assocView.ViewType, False, False)
                            If selectedView IsNot Nothing Then
                                matchedViews += selectedVNm
                                numbrOfMatchedViews += 1
                                Debug.Print("-- " & selectedVNm & " : found")
                                ' A non-blank sheet number marks a view as already placed, which
                                ' excludes the room.
                                If Not String.IsNullOrWhiteSpace(GetSetParVal(selectedView, "Sheet Number", "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)) Then
                                    allViewsMatched = True
                                End If
                            Else
                                ' A partial set is reported. The first missing view skips the
                                ' room.
                                If numbrOfMatchedViews > 0 Then
                                    ' some views might be found but not all required
                                    MsgBox("Some views found for " & roomItem.Name & vbCrLf & matchedViews & myRepeat(vbCrLf, 2) & "Not found: " & selectedVNm & myRepeat(vbCrLf, 2) & "Room Failed")
                                End If
                                Debug.Print(roomItem.Name & " skipped because view not found " & selectedVNm)
                                viewMissing = True
                                Exit For
                            End If
                        Next
                        ' A missing view skips the room entirely.
                        If viewMissing Then Continue For
                        If Not allViewsMatched Then
                            If Not roomsPlusViews.ContainsKey(roomItem.Number) Then
                                roomsPlusViews.Add(roomItem.Number, roomItem)
                            Else
                                Dim roomIsInList As Room = roomsPlusViews(roomItem.Number)
                                Debug.Print("fred")
                            End If
                        End If
                    Next
                    ' Candidate rooms are listed as id, number, name and level for the selection
                    ' box.
                    Dim vwId As String = ""
                    For Each vwRm In roomsPlusViews.Values
                        vwId += vwRm.Id.ToString & "{" & vwRm.Number & "{" & vwRm.Parameter(BuiltInParameter.ROOM_NAME).AsString & "{" & CType(vwRm.Level, Level).Name & "}"
                    Next
                    If String.IsNullOrWhiteSpace(vwId) Then
                        MsgBox("No rooms found with a set of matching views that have not already been placed") : Exit Function
                    End If

                    ' The box returns the selected rows in the same "{" / "}" format, or "2" when
                    ' cancelled.
                    Dim selStr As String = advancedErrorlogbox(vwId, "Select Rooms for Sheet Creation", "Create", "{", "}", "ID{Room Number{Room Name{Level", True, "SHEET MANAGER", True, 0.5, 2, 0, Nothing, False, True, Nothing, True, True, True, "", False, False, Nothing, False, Nothing, False)
                    If selStr = "2" Then Exit Function
                    ' Column 0 of each selected row holds the room id.
                    Dim selectedSheets As String(,) = stringToArray(selStr, False, "}", "{", -1, -1)


                    Dim tblockTemplate As FamilyInstance = Nothing, symbol As String = ""
                    Dim selectedSheet As ViewSheet = Nothing
                    ' The active view's title block is the template whose type name and parameters
                    ' the new sheets copy.
                    Dim vtblock As FamilyInstance = getTblockFamily(MYactiveDoc.doc.ActiveView, False)
                    selectedSheet = MYactiveDoc.doc.ActiveView
                    tblockTemplate = vtblock
                    Dim pickOriTB As XYZ = TryCast(vtblock.Location, LocationPoint).Point
                    symbol = vtblock.Symbol.Family.Name & ":" & vtblock.Symbol.Name


                    ' The selected ids are turned back into rooms for the per-room loop.
                    Dim rmView As List(Of Room) = New List(Of Room)
                    For cntr As Integer = 0 To selectedSheets.GetUpperBound(0)
                        Dim vId As New ElementId(CInt(selectedSheets(cntr, 0)))
                        rmView.Add(CType(MYactiveDoc.doc.GetElement(vId), Room))
                    Next

                    ' To be able to calculate the greatest width and column height a scan has to be run through
                    Dim largestWidth As Double = 999, largestHeight As Double = 999, vMMY1 As myViewportClass = Nothing, vMMY2 As myViewportClass = Nothing
                    ' Gaps between consecutive grid entries: along a row, the horizontal gap;
                    ' across a row change, the vertical gap. Both start at 999 and keep the
                    ' smallest value found.
                    For Each classInstance In bldVPclasses
                        If classInstance.row <> -1 Then
                            If vMMY2 Is Nothing Then vMMY2 = classInstance

                            If vMMY1 Is Nothing Then
                                vMMY1 = classInstance
                            Else
                                ' Same row means the next column, so the horizontal gap is this
                                ' entry's box minimum X less the previous entry's minimum X and
                                ' width.
                                If classInstance.row = vMMY1.row Then
                                    ' different column
                                    Dim tmparea As Double = classInstance.midPnt.X - vMMY1.midPnt.X - vMMY1.width
                                    If tmparea < largestWidth Then largestWidth = tmparea
                                Else

                                    ' A row change measures the vertical gap from the previous
                                    ' entry's box bottom down to this entry's top.
                                    Dim tmparea As Double = vMMY1.midPnt.Y - classInstance.midPnt.Y - classInstance.height
                                    If tmparea < largestHeight Then largestHeight = tmparea
                                End If

                                vMMY1 = classInstance

                            End If
                        End If

                    Next
                    ' Gaps are capped at 0.1 here and floored at 0.05 per room below. Example: a
                    ' smallest gap of 0.08 stays 0.08; an overlap giving -0.02 ends up as 0.05.
                    largestWidth = Math.Min(0.1, largestWidth)
                    largestHeight = Math.Min(0.1, largestHeight)

                    ' The top-left corner of the first grid entry's box is the origin for every
                    ' placed grid view.
                    Dim leftPt As New XYZ(vMMY2.viewport.GetBoxOutline.MinimumPoint.X, vMMY2.viewport.GetBoxOutline.MaximumPoint.Y, 0)
                    ' so for each room number
                    For Each roomInstance As Room In rmView
                        Dim rowCntr As Integer = 0
                        ' Per room, each entry's row in the layout table gets the width and height
                        ' of that room's view outline.
                        For Each classInstance In bldVPclasses
                            Dim selectedView As View = getViewByName(myValidViewName(generateParameterisedName(roomInstance, classInstance.bldName, False, False), "-", True, True), Nothing, classInstance.assocView.ViewType, False, False)
                            If selectedView IsNot Nothing Then
                                spaceports(rowCntr, 0) = (selectedView.Outline.Max.U - selectedView.Outline.Min.U)
                                spaceports(rowCntr, 1) = (selectedView.Outline.Max.V - selectedView.Outline.Min.V)


                            End If
                            rowCntr += 1
                        Next

                        ' Floors the spacing so overlapping template viewports still leave a gap.
                        largestWidth = Math.Max(largestWidth, 0.05)
                        largestHeight = Math.Max(largestHeight, 0.05)
                        ' spaceViewPortsOnPage fills the offset columns from the sizes, rows and
                        ' columns.
                        spaceports = spaceViewPortsOnPage(spaceports, largestWidth, largestHeight)
                        ' The first row's values seed the row tracking used while placing.
                        Dim numberofcolumns As Integer = spaceports(0, 7), numberofRows As Integer = spaceports(0, 4), scheduleHeightOverOnePage As Double = spaceports(0, 6)
                        ' Set up a transaction
                        transStart("RDS-" & roomInstance.Name, False)

                        ' One sheet per room, named "RDS-" plus the room name, using the template
                        ' title block type.
                        Dim newSheet As ViewSheet = CreateViewSheet("RDS-" & roomInstance.Name, symbol, False, False, False)
                        ' Sheet and title block parameters are copied with the template room and
                        ' the new room, so room-specific values can change.
                        msgR += copySheetPars(selectedSheet, newSheet, "", "", rm, roomInstance, True, False, False)
                        msgR += "Transfered Sheet Values from{" & selectedSheet.SheetNumber & "{to{" & newSheet.SheetNumber & "}"
                        msgR += "Created Sheet{" & newSheet.SheetNumber & "{" & newSheet.Name & "}"

                        vtblock = getTblockFamily(newSheet, False)
                        msgR += copyPars(tblockTemplate, vtblock, "", "", rm, roomInstance, False, False, True)
                        Dim padOrigin As XYZ = XYZMath.FindOriPoint(vtblock.BoundingBox(newSheet), 7)
                        padOrigin = leftPt

                        ' The progress form also supplies the Abort check inside the loop.
                        Dim its As ProgressForm = Utils.progressBar(spaceports.GetUpperBound(0), "Placing Views on sheets", True)
                        For c As Integer = 0 To spaceports.GetUpperBound(0)

                            ' Views are found by regenerating the name from the room and the
                            ' template name.
                            Dim vwRef As View = getViewByName(myValidViewName(generateParameterisedName(roomInstance, bldVPclasses(c).bldName, False, False), "-", True, True), Nothing, bldVPclasses(c).assocView.ViewType, False, False)
                            If vwRef Is Nothing Then
                                msgR += "View not found{vname}"
                            Else
                                its.label.Text = "Placing: " & vwRef.Name
                                its.pBar.PerformStep()

                                ' scheduleHeightOverOnePage is refreshed whenever the row changes
                                ' and lowers every view in that row.
                                If numberofRows <> spaceports(c, 4) Then
                                    numberofRows = spaceports(c, 4)
                                    scheduleHeightOverOnePage = spaceports(c, 6)
                                End If
                                ' Target is the pad origin plus the layout offsets, minus the
                                ' row's schedule height.
                                Dim vpPt As New XYZ(padOrigin.X + spaceports(c, 2), padOrigin.Y + spaceports(c, 3) - scheduleHeightOverOnePage, 0)
                                ' Legends ignore the grid and use their template location.
                                If vwRef.ViewType.Equals(ViewType.Legend) Then
                                    vpPt = bldVPclasses(c).location
                                End If

                                If Not vwRef.ViewType.Equals(ViewType.Schedule) Then
                                    Dim paraDum As Viewport
                                    Try
                                        ' Creation fails for views that cannot be placed, and the
                                        ' view is then skipped with a message.
                                        paraDum = Viewport.Create(MYactiveDoc.doc, newSheet.Id, vwRef.Id, vpPt)
                                    Catch ex As Exception
                                        MsgBox("The view " & myWrap(vwRef.Name, """", False, False) & " has caused a viewport creation issue. This is likely to relate to numbers in the view name being mistaken as room numbers. e.g., RDS-2-Meeting-3D2")
                                        Continue For
                                    End Try
                                    msgR += "{" & "Placed View{" & vwRef.Name & "}"

                                    ' The template viewport's type is copied onto the new one.
                                    paraDum.ChangeTypeId(bldVPclasses(c).viewport.GetTypeId)
                                    ' legends keep the position of the template legend
                                    If vwRef.ViewType.Equals(ViewType.Legend) Then Continue For
                                    Dim diff As XYZ = XYZMath.FindOriPoint(paraDum.BoundingBox(newSheet), 1)
                                    diff = paraDum.GetBoxOutline.MinimumPoint
                                    ' Moves the viewport so its box minimum lands on the target
                                    ' point.
                                    paraDum.Location.Move(vpPt.Subtract(diff))
                                Else
                                    Dim vwSched As ViewSchedule = TryCast(vwRef, ViewSchedule)
                                    msgR += "{" & "Placed Schedule{" & vwRef.Name & "}"
                                    ' Schedules go to their template insertion point, not into the
                                    ' grid.
                                    ScheduleSheetInstance.Create(MYactiveDoc.doc, newSheet.Id, vwSched.Id, bldVPclasses(c).location)

                                End If

                                ' Pumping messages lets the progress form's cancel register; Abort
                                ' then rolls back this room's transaction and ends the command.
                                System.Windows.Forms.Application.DoEvents()
                                If Abort Then its.Dispose() : transStop(False, False, False) : Exit Function
                            End If
                        Next


                        transStop(True, False, False)

                        its.Dispose()
                        ' The finished sheet is shown after each room, so the last room's sheet
                        ' ends up active.
                        MYactiveUIDoc.uidoc.ActiveView = newSheet
                    Next

                Else
                    ' vpLegend is Nothing and passed ByRef, so the call fills it with the first
                    ' viewport on the active sheet, which then acts as the pattern for the new
                    ' sheets.
                    Dim vpOriginPt As XYZ = getViewOriginOffsetOnSheet(MYactiveDoc.doc, actSheet, vpLegend, Nothing, Nothing, Nothing)
                    Dim desinationVpTypeId As ElementId = vpLegend.GetTypeId
                    Dim desinationView As View = MYactiveDoc.doc.GetElement(vpLegend.ViewId)

                    ' Candidates are views not on a sheet that share the pattern view's scale,
                    ' type and direction.
                    Dim unsheetedviews As List(Of View) = getUnsheetedviews(desinationView)
                    If unsheetedviews.Count < 1 Then MsgBox("No appropriate unsheeted views found") : Exit Function

                    Dim listOfUnsheetedViews As String = ""
                    For cnt As Integer = 0 To unsheetedviews.Count - 1
                        Dim vw As View = unsheetedviews(cnt)
                        listOfUnsheetedViews += vw.Name & "{" & vw.ViewType.ToString & "{" & vw.Scale & "{" & vw.Id.ToString & "}"
                    Next

                    ' Rows are name, type, scale and id; a "2" result returns to the dialog.
                    Dim vsStr As String = advancedErrorlogbox(listOfUnsheetedViews, "Select views to be placed on new sheets", "Create", "{", "}", "View{View Type{Scale{ID", True, "SHEET MANAGER", True, 1, 0, 0, Nothing, False, True, Nothing, True, True, False, "", False, False, Nothing, False, Nothing, False)
                    ' Continue While skips the transaction below and shows the dialog again.
                    If vsStr = "2" Then Continue While
                    Dim selectedViews As String(,) = stringToArray(vsStr, False, "}", "{", -1, -1)

                    transStart("Create Sheets", False)
                    If vpLegend IsNot Nothing Then
                        For j As Integer = 0 To selectedViews.GetUpperBound(0)
                            Dim vId As New ElementId(CInt(selectedViews(j, 3)))
                            Dim sheetSelectedView As View = MYactiveDoc.doc.GetElement(vId)

                            ' now create sheets for these views
                            Dim newSheet As ViewSheet = ViewSheet.Create(MYactiveDoc.doc, vfindTblock.GetTypeId)

                            ' The title block of each new sheet is moved by the control title
                            ' block's location vector.
                            Dim titleBokNwSht As FamilyInstance = getTblock(MYactiveDoc.doc, newSheet)
                            If titleBokNwSht IsNot Nothing Then
                                ' Example: a new title block at the origin and a control location
                                ' of (0.5, 0, 0) place the new one at (0.5, 0, 0).
                                ElementTransformUtils.MoveElement(MYactiveDoc.doc, titleBokNwSht.Id, pickOriTBLK)
                            End If
                            ' Created at the pattern offset, then corrected so its origin offset
                            ' equals the pattern's.
                            Dim newVp As Viewport = Viewport.Create(MYactiveDoc.doc, newSheet.Id, sheetSelectedView.Id, vpOriginPt)
                            If newVp IsNot Nothing Then
                                newVp.ChangeTypeId(desinationVpTypeId)
                                ' The measurement passes the pattern view, so the result is the
                                ' offset of the viewport just created.
                                Dim viewpoMidpoint As XYZ = getViewOriginOffsetOnSheet(MYactiveDoc.doc, newSheet, newVp, desinationView, Nothing, Nothing)
                                ElementTransformUtils.MoveElement(MYactiveDoc.doc, newVp.Id, vpOriginPt.Subtract(viewpoMidpoint))
                            End If

                            ' Each view's "Associated Level" value, or its name when that is
                            ' blank, is passed to copySheetPars as the from and to names.
                            Dim origSheetName As String = GetSetParVal(desinationView, "Associated Level", "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                            Dim sheetName As String = GetSetParVal(sheetSelectedView, "Associated Level", "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                            If String.IsNullOrWhiteSpace(origSheetName) Then origSheetName = desinationView.Name
                            If String.IsNullOrWhiteSpace(sheetName) Then sheetName = sheetSelectedView.Name
                            If dialog.cbCopyPars.Checked Then
                                msgR += copySheetPars(actSheet, newSheet, origSheetName, sheetName, Nothing, Nothing, False, False, True)
                            End If
                            If newVp IsNot Nothing Then
                                msgR += newSheet.SheetNumber + "{" + newSheet.Name + "{" + sheetSelectedView.Name + "{" + sheetSelectedView.ViewType.ToString + "{Sheet Created}"
                            Else
                                msgR += newSheet.SheetNumber + "{" + newSheet.Name + "{" + sheetSelectedView.Name + "{" + sheetSelectedView.ViewType.ToString + "{Failed: Sheet Creation}"
                            End If

                        Next
                    End If
                End If
                transStop(True, False, False)
                advancedErrorlogbox(msgR, "View Alignment Results", "OK", "{", "}", "Sheet Number{Sheet Name{View{View Type{Operation", False, "SHEET MANAGER", False, 1, 0, 0, Nothing, False, True, Nothing, True, True, True, "", False, False, Nothing, False, Nothing, False)
                Exit Function
            ElseIf dialog.ActiveControl.Equals(dialog.cmdCreateEmpty) Then
                Dim msgR As String = ""
                Dim vfindTblock As FamilyInstance = TryCast((New FilteredElementCollector(MYactiveDoc.doc, dSheet.Id) _
                    .OfCategory(BuiltInCategory.OST_TitleBlocks) _
                    .WhereElementIsNotElementType() _
                    .ToElements()).Item(0), FamilyInstance)
                ' Asks how many empty sheets to create from the active sheet's title block type.
                Dim newSheetStr As String = getUserInput("Sheet Generator", "Number of Sheets to Create.", "1", System.Windows.Forms.DialogResult.OK, False, 0, 10)
                If newSheetStr Is Nothing Then Continue While
                transStart("Create Sheets", False)
                ' A count of 0 creates nothing.
                For rw As Integer = 0 To CDbl(newSheetStr) - 1
                    Dim newSheet As ViewSheet = ViewSheet.Create(MYactiveDoc.doc, vfindTblock.GetTypeId)
                    ' Parameters are copied from the active sheet only when the option is checked.
                    If dialog.cbCopyPars.Checked Then
                        msgR += copySheetPars(actSheet, newSheet, "", "", Nothing, Nothing, True, False, True)
                    End If
                    If newSheet IsNot Nothing Then
                        msgR += newSheet.SheetNumber + "{" + newSheet.Name + "{Sheet Created}"
                    Else
                        msgR += newSheet.SheetNumber + "{" + newSheet.Name + "{Failed: Sheet Creation}"
                    End If

                Next
                transStop(True, False, False)
                advancedErrorlogbox(msgR, "Sheet Creation Results", "OK", "{", "}", "Sheet Number{Sheet Name{Operation", False, "SHEET MANAGER", False, 1, 0, 0, Nothing, False, True, Nothing, True, True, True, "", False, False, Nothing, False, Nothing, False)
                Exit Function

            ElseIf dialog.ActiveControl.Equals(dialog.cmdCopyLeg) Then
                legendMsg = ""

                ' Leaves the loop for the legend pass only when a legend was picked; otherwise
                ' asks for one and shows the dialog again.
                If vpID IsNot Nothing Then Exit While
                MsgBox("You must first select a legend item")
            Else
                Exit Function
            End If

        End While

        ' Legend pass: for each grid sheet, an existing viewport of the legend view is corrected,
        ' or a new one is placed.
        Dim legendRows As String(,) = formControls.dataGridViewtoStringArray(dialog.dgSheets, True, False, False)
        transStart("Add Legends", False)
        For rowCnt As Integer = 0 To legendRows.GetUpperBound(0)
            Dim sheetElementId As New ElementId(CInt(legendRows(rowCnt, 3)))
            Dim vPort As Viewport = CType(MYactiveDoc.doc.GetElement(vpID), Viewport)
            Dim newSheet As ViewSheet = CType(MYactiveDoc.doc.GetElement(sheetElementId), ViewSheet)
            ' Looks for a viewport of the legend view already on the target sheet.
            Dim newVp As Viewport = chkGetViewportInViewSheet(newSheet, viewID)
            If newVp Is Nothing Then
                ' New legends are placed only when Place New is checked; otherwise a sheet without
                ' the legend is skipped silently.
                If dialog.cbPlaceNew.Checked Then
                    Dim vp3 As Viewport = Viewport.Create(MYactiveDoc.doc, sheetElementId, vPort.ViewId, legPt)
                    vp3.ChangeTypeId(legVpTypeId)
                    legendMsg += newSheet.SheetNumber & "{" & newSheet.Name & "{Legend Item placed on sheet}"

                    ' As with other viewports, the new one is moved by the gap between the
                    ' required offset legPt and the offset it actually got.
                    Dim vp3Location As XYZ = getViewOriginOffsetOnSheet(MYactiveDoc.doc, newSheet, vp3, Nothing, Nothing, Nothing)
                    ElementTransformUtils.MoveElement(MYactiveDoc.doc, vp3.Id, legPt.Subtract(vp3Location))
                End If
            Else
                Dim vpLocation As XYZ = getViewOriginOffsetOnSheet(MYactiveDoc.doc, newSheet, newVp, Nothing, Nothing, Nothing)
                ' Existing legends are moved and their type reset only when Correct Position is
                ' checked.
                If dialog.cbCorrectPos.Checked Then
                    ElementTransformUtils.MoveElement(MYactiveDoc.doc, newVp.Id, legPt.Subtract(vpLocation))
                    newVp.ChangeTypeId(legVpTypeId)
                    legendMsg += newSheet.SheetNumber & "{" & newSheet.Name & "{Legend moved on sheet}"
                End If
            End If
        Next
        transStop(True, False, False)
        advancedErrorlogbox(legendMsg, "Legend Processing Results", "OK", "{", "}", "Sheet Number{Sheet Name{Operation", False, "SHEET MANAGER", False, 1, 0, 0, Nothing, False, True, Nothing, True, True, True, "", False, False, Nothing, False, Nothing, False)
        Return Result.Succeeded

    End Function

    ''' <summary>
    ''' Builds one room sheet from a template sheet. It follows the same row and column grouping as
    ''' the Execute room path, with these differences. builders filters the name matching. Key plans
    ''' keep their template centre. Label heights count in vertical spacing. The sheet number is
    ''' made unique. The title block is moved to the template location. Returns Nothing if any
    ''' required view is missing.
    ''' </summary>
    Public Shared Function createRoomLayoutSheet(ByVal templateSheet As ViewSheet, ByVal room As Room, ByVal shtNameStr As String, _
            ByVal shtNumber As String, Optional ByVal builders As List(Of String) = Nothing, Optional ByVal allowDuplicateNames As Boolean = False, _
            Optional ByVal includeLinks As Boolean = False, Optional ByVal spacing As Double = 0.1) As ViewSheet
        If templateSheet Is Nothing Then Return Nothing

        If room Is Nothing Then Return Nothing
        Dim msgR As String = ""

        Dim allTblockInstances As List(Of Element) = New FilteredElementCollector(MYactiveDoc.doc, templateSheet.Id) _
            .OfCategory(BuiltInCategory.OST_TitleBlocks) _
            .WhereElementIsNotElementType().ToElements()
        ' The template sheet's title block is required.
        If allTblockInstances.Count = 0 Then MsgBox("Your sheet template view must have a title block") : Return Nothing
        Dim vfindTblock As FamilyInstance = TryCast(allTblockInstances(0), FamilyInstance)

        ' Get location of titleblock
        Dim pickOriTBLK As XYZ = locationAsXYZ(vfindTblock.Location)

        Dim vpListActSht As List(Of Viewport) = getViewportsInViewSheet(templateSheet)
        If vpListActSht.Count = 0 Then
            MsgBox("No viewports on your template sheet. Unable to process.") : Return Nothing
        End If

        ' Rooms come from the template's document, with linked rooms when includeLinks is set.
        Dim allRooms As List(Of Element) = roomData.getrooms(templateSheet.Document, True, Nothing, Nothing, includeLinks, True, Nothing, False)
        If allRooms.Count = 0 Then MsgBox("No rooms found on Sheet for duplicating. Perhaps they are linked?") : Return Nothing

        ' sieve out viewports whose associated views are not named after room data
        Dim rm As Room
        Dim vName As String
        Dim sievedVwCnt As Integer = 0, bldVPclasses As New List(Of myViewportClass)


        bldVPclasses.Sort(New myViewportClassRoomNumberComparer())

        For Each vp As Viewport In vpListActSht
            Dim ofinterestVW As View = myGetElement(vp.ViewId, Nothing)

            ' warning do not use the vpTitle but the vw Title
            If myViewNameUsesRoomData(ofinterestVW, allRooms, rm, vName, True, builders) = 1 Then
                ' Each matching viewport or schedule counts, though unlike Execute the total is
                ' not checked against the number of viewports.
                sievedVwCnt += 1

                Dim bllb As XYZ = vp.GetBoxOutline.MinimumPoint
                Dim brlb As XYZ = vp.GetBoxOutline.MaximumPoint

                ' outline of the viewport label inclusive of all spaces
                Dim labelOutline As Outline = Nothing
                ' Label outline errors are swallowed; a missing outline means the label is left
                ' out of the size.
                Try
                    labelOutline = myOutLineCheck(vp.GetLabelOutline)
                Catch ex As Exception
                End Try


                Dim vpSouthWestLabelBoundary As XYZ = Nothing
                Dim vpNorthWestLabelBoundary As XYZ = Nothing
                ' With a label, the bottom-left used for width, height and vertical range becomes
                ' the label's minimum, so label space counts in the grid.
                If labelOutline IsNot Nothing Then
                    vpSouthWestLabelBoundary = myOutLineCheck(vp.GetLabelOutline).MinimumPoint
                    vpNorthWestLabelBoundary = myOutLineCheck(vp.GetLabelOutline).MaximumPoint
                    bllb = vpSouthWestLabelBoundary
                End If
                Dim labelHTEx As Double = 0
                If vpNorthWestLabelBoundary IsNot Nothing Then
                    ' The label height is kept to widen the vertical spacing between rows.
                    labelHTEx = vpNorthWestLabelBoundary.Y - vpSouthWestLabelBoundary.Y
                End If

                ' Used only for legend entries.
                Dim midViewBox As XYZ = New XYZ(bllb.X, (brlb.Y - bllb.Y) / 2, 0)
                Dim tmpVpClass As New myViewportClass With {.bldName = vName}

                tmpVpClass.location = getViewOriginOffsetOnSheet(vp.Document, templateSheet, vp, Nothing, Nothing, Nothing)
                tmpVpClass.room = rm
                tmpVpClass.viewport = vp
                tmpVpClass.assocView = ofinterestVW
                ' these are exclusive of title/Tag offset
                tmpVpClass.midPnt = vp.GetBoxOutline.MinimumPoint
                tmpVpClass.width = brlb.X - bllb.X
                tmpVpClass.height = brlb.Y - bllb.Y

                tmpVpClass.maxMinY = New maxMinY With {.max = brlb.Y, .min = bllb.Y}
                ' labelHeight feeds maxLabelHeight in the spacing scan.
                tmpVpClass.labelHeight = labelHTEx
                Dim classSt As myViewportClass = tmpVpClass

                ' Legends stay out of the grid with row -1 and return to their template location.
                If ofinterestVW.ViewType.Equals(ViewType.Legend) Then
                    classSt = New myViewportClass With {.bldName = vName, .location = vp.GetBoxCenter, .room = rm, .assocView = ofinterestVW,
                        .column = -1, .row = -1, .height = 0, .width = 0, .midPnt = midViewBox, .viewport = vp}
                End If
                ' Any view whose name contains "keyplan", in any case, also stays out of the grid
                ' but keeps its size and range; its viewport is later centred on the template key
                ' plan.
                If ofinterestVW.Name.ToLower.Contains("keyplan") Then ' for keyplans keep their position
                    classSt = New myViewportClass With {.bldName = vName, .location = vp.GetBoxCenter, .room = rm, .viewport = vp, .assocView = ofinterestVW,
                        .column = -1, .row = -1, .midPnt = vp.GetBoxOutline.MinimumPoint, .width = brlb.X - bllb.X, .height = brlb.Y - bllb.Y,
                        .maxMinY = New maxMinY With {.max = brlb.Y, .min = bllb.Y}, .labelHeight = labelHTEx}
                End If
                bldVPclasses.Add(classSt)
            End If

        Next

        ' Room-named schedules become row -1 entries placed at their template point.
        Dim allscheduleSheetInstancesOnView As IEnumerable(Of ScheduleSheetInstance) = getScheduleSheetInstances(MYactiveDoc.doc, Nothing, templateSheet.Id, True)
        For Each ssi In allscheduleSheetInstancesOnView
            Dim vwSchedClassInstance As View = myGetElement(ssi.ScheduleId, Nothing)
            If myViewNameUsesRoomData(vwSchedClassInstance, allRooms, rm, vName, True, builders) = 1 Then
                sievedVwCnt += 1
                Dim tmpVpClass2 As New myViewportClass With {.bldName = vName, .location = ssi.Point, .room = rm, .assocView = vwSchedClassInstance,
                    .column = -1, .row = -1, .height = 0, .width = 0}

                bldVPclasses.Add(tmpVpClass2)
            End If

        Next

        ' Same row-band merge as in Execute: overlapping ranges merge when |min difference| + |max
        ' difference| / mean height is at most 0.5.
        Dim allMMY As New List(Of maxMinY)

        For Each class1 In bldVPclasses
            Dim mmy As maxMinY = class1.maxMinY
            If Not mmy Is Nothing Then
                Dim max As Double = mmy.max, min As Double = mmy.min, addInstance As Boolean = False

                Dim copyAllMMY As New List(Of maxMinY)
                For Each cmmy In allMMY
                    copyAllMMY.Add(cmmy)
                Next

                For Each mmyNext In copyAllMMY

                    Dim max2 As Double = mmyNext.max, min2 As Double = mmyNext.min

                    ' Ranges with no overlap stay separate.
                    If min > max2 Or max < min2 Then
                        ' do nothing - not in line
                    Else
                        ' match is on the basis of a quotient
                        Dim differenceFactor As Double = Math.Abs(min - min2) + Math.Abs(max - max2) / (((max - min) + (max2 - min2)) / 2)

                        Debug.Print("Difference Factor: " & differenceFactor)

                        If Not (differenceFactor > 0.5) Then

                            Dim upgradeVp As New maxMinY With {.max = Math.Max(max, mmyNext.max), .min = Math.Min(min, mmyNext.min)}
                            Dim index As Integer = allMMY.IndexOf(mmyNext)
                            allMMY.RemoveAt(index)
                            allMMY.Add(upgradeVp)

                            addInstance = True
                        End If
                    End If
                Next
                If Not addInstance Then
                    copyAllMMY.Add(mmy)
                    allMMY.Add(mmy)
                End If

            End If
        Next

        ' Bands are ordered by myMaxMinYComparer, and their index becomes the row.
        allMMY.Sort(New myMaxMinYComparer())

        For Each class1 In bldVPclasses
            If class1.row <> -1 Then
                Dim mid As Double = (class1.maxMinY.max + class1.maxMinY.min) / 2
                Dim cntr As Integer = 0
                For Each mmy In allMMY
                    If mid >= mmy.min And mid <= mmy.max Then
                        class1.row = cntr
                        Exit For
                    End If
                    cntr += 1
                Next
            End If

        Next
        ' Columns are numbered in sort order, restarting at 0 on each row change.
        bldVPclasses.Sort(New myViewportClassRowMinPtXComparer())
        Dim cCntr As Integer = 0, startNewRow As Integer = bldVPclasses(0).row
        For Each class1 In bldVPclasses
            If class1.row <> -1 Then
                If class1.row <> startNewRow Then
                    startNewRow = class1.row
                    class1.column = 0
                    cCntr = 1
                Else
                    class1.column = cCntr
                    cCntr += 1
                End If
            End If
        Next

        ' Same layout table columns as in Execute.
        Dim spaceports As String(,) = New String(bldVPclasses.Count - 1, 7) {}
        For cntr As Integer = 0 To bldVPclasses.Count - 1
            Dim tmp = bldVPclasses(cntr)
            spaceports(cntr, 4) = tmp.row
            spaceports(cntr, 5) = tmp.column
        Next

        Dim tblockTemplate As FamilyInstance = Nothing, symbol As String = ""
        Dim selectedSheet As ViewSheet = Nothing
        ' The template title block gives the type name for the new sheet and its location for
        ' placement.
        Dim vtblock As FamilyInstance = getTblockFamily(templateSheet, False)
        selectedSheet = templateSheet
        tblockTemplate = vtblock
        Dim pickOriTB As XYZ = TryCast(vtblock.Location, LocationPoint).Point
        symbol = vtblock.Symbol.Family.Name & ":" & vtblock.Symbol.Name

        ' To be able to calculate the greatest width and column height a scan has to be run through
        Dim largestWidth As Double = 999, largestHeight As Double = 999, vMMY1 As myViewportClass = Nothing, vMMY2 As myViewportClass = Nothing
        ' maxLabelHeight starts at -999 and takes the tallest label among grid entries.
        Dim maxLabelHeight As Double = -999
        For Each classInstance In bldVPclasses
            If classInstance.row <> -1 Then
                If vMMY2 Is Nothing Then vMMY2 = classInstance

                If vMMY1 Is Nothing Then
                    vMMY1 = classInstance
                Else
                    If classInstance.row = vMMY1.row Then
                        ' different column
                        Dim tmparea As Double = classInstance.midPnt.X - vMMY1.midPnt.X - vMMY1.width
                        ' Smallest horizontal gap within a row, as in Execute.
                        If tmparea < largestWidth Then largestWidth = tmparea
                    Else
                        Dim tmparea As Double = vMMY1.midPnt.Y - classInstance.midPnt.Y - classInstance.height
                        If tmparea < largestHeight Then largestHeight = tmparea
                    End If
                    vMMY1 = classInstance
                End If
                ' Only grid entries (row not -1) add to the label height.
                If classInstance.labelHeight > maxLabelHeight Then maxLabelHeight = classInstance.labelHeight
            End If

        Next
        ' Width is capped at spacing. The height cap at spacing plus the tallest label is followed
        ' below by a floor at the same value, so the row spacing always ends up exactly spacing
        ' plus maxLabelHeight. Example: 0.1 + 0.04 gives 0.14.
        largestWidth = Math.Min(spacing, largestWidth)
        largestHeight = Math.Min(spacing + maxLabelHeight, largestHeight)

        ' The first grid entry's box top-left corner is the placement origin.
        Dim leftPt As New XYZ(vMMY2.viewport.GetBoxOutline.MinimumPoint.X, vMMY2.viewport.GetBoxOutline.MaximumPoint.Y, 0)
        ' now to have created the grid position
        Dim rowCntr As Integer = 0
        ' Every entry must have a view generated for this room, or the routine stops.
        For Each classInstance In bldVPclasses
            Dim selectedVNm As String = myValidViewName(generateParameterisedName(room, classInstance.bldName, False, False), "-", True, True)
            Dim selectedView As View = getViewByName(selectedVNm, Nothing, classInstance.assocView.ViewType, False, False)
            If selectedView IsNot Nothing Then
                spaceports(rowCntr, 0) = (selectedView.Outline.Max.U - selectedView.Outline.Min.U)
                spaceports(rowCntr, 1) = (selectedView.Outline.Max.V - selectedView.Outline.Min.V)
            Else
                MsgBox("Your view creation settings have not created a view named " & selectedVNm & vbCrLf & vbCrLf & "Please check your template view names against views created by this command." & vbCrLf _
                       & "Check View Naming templates and Elevation names correctly use Numbers or NSEW.")
                ' Returns before any transaction is opened, so nothing has been created.
                Return Nothing
            End If
            rowCntr += 1
        Next

        ' Width is floored at 0.05; height is fixed by the line below.
        largestWidth = Math.Max(largestWidth, 0.05)
        largestHeight = Math.Max(largestHeight, spacing + maxLabelHeight)
        ' spaceViewPortsOnPage fills the offset columns.
        spaceports = spaceViewPortsOnPage(spaceports, largestWidth, largestHeight)
        Dim numberofcolumns As Integer = spaceports(0, 7), numberofRows As Integer = spaceports(0, 4), scheduleHeightOverOnePage As Double = spaceports(0, 6)
        ' Set up a transaction
        transStart("RDS-" & room.Name, False)
        ' The sheet name comes from shtNameStr with room values filled in. allowDuplicateNames is
        ' passed to CreateViewSheet.
        Dim newSheet As ViewSheet = CreateViewSheet(myValidViewName(generateParameterisedName(room, shtNameStr, False, False), "-", True, True), symbol, False, False, allowDuplicateNames)
        msgR += copySheetPars(selectedSheet, newSheet, "", "", rm, room, True, False, True)
        ' The sheet number template is filled the same way.
        Dim newShtNumber As String = generateParameterisedName(room, shtNumber, False, False)
        ' The number is incremented by 1 until no other sheet uses it. Example: "RDS-101" already
        ' taken gives the next value from myIncrement.
        While getSheetByNumber(newShtNumber, Nothing, newSheet, True) IsNot Nothing
            newShtNumber = myIncrement(newShtNumber, 1, False, True)
        End While
        newSheet.SheetNumber = newShtNumber

        msgR += "Transfered Sheet Values from{" & selectedSheet.SheetNumber & "{to{" & newSheet.SheetNumber & "}"
        msgR += "Created Sheet{" & newSheet.SheetNumber & "{" & newSheet.Name & "}"

        vtblock = getTblockFamily(newSheet, False)

        ' Moves the new title block onto the template title block's location point, so grid
        ' coordinates taken from the template apply.
        ElementTransformUtils.MoveElement(vtblock.Document, vtblock.Id, pickOriTB.Subtract(TryCast(vtblock.Location, LocationPoint).Point))

        msgR += copyPars(tblockTemplate, vtblock, "", "", rm, room, True, False, True)
        Dim padOrigin As XYZ = XYZMath.FindOriPoint(vtblock.BoundingBox(newSheet), 7)
        padOrigin = leftPt

        ' The progress form supplies the Abort flag checked after each placement.
        Dim its As ProgressForm = Utils.progressBar(spaceports.GetUpperBound(0), "Placing Views on sheets", True)
        ' Set after the first label outline failure, so later viewports skip the label check.
        Dim pickError As Boolean = False
        For c As Integer = 0 To spaceports.GetUpperBound(0)

            Dim vwRef As View = getViewByName(myValidViewName(generateParameterisedName(room, bldVPclasses(c).bldName, False, False), "-", True, True), Nothing, bldVPclasses(c).assocView.ViewType, False, False)
            If vwRef Is Nothing Then
                msgR += "View not found{vname}"
            Else
                its.label.Text = "Placing: " & vwRef.Name
                its.pBar.PerformStep()

                ' The row's schedule height is refreshed whenever the row changes.
                If numberofRows <> spaceports(c, 4) Then
                    numberofRows = spaceports(c, 4)
                    scheduleHeightOverOnePage = spaceports(c, 6)
                End If
                ' Target is the pad origin plus the layout offsets, less the row's schedule
                ' height.
                Dim vpPt As New XYZ(padOrigin.X + spaceports(c, 2), padOrigin.Y + spaceports(c, 3) - scheduleHeightOverOnePage, 0)
                Dim isKeyPlan As Boolean = vwRef.Name.ToLower.Contains("keyplan")
                ' Legends and key plans use their template location instead of the grid point.
                If vwRef.ViewType.Equals(ViewType.Legend) OrElse isKeyPlan Then
                    vpPt = bldVPclasses(c).location
                End If

                If Not vwRef.ViewType.Equals(ViewType.Schedule) Then
                    Dim paraDum As Viewport

                    Try
                        ' A view that cannot be placed is skipped with a message.
                        paraDum = Viewport.Create(MYactiveDoc.doc, newSheet.Id, vwRef.Id, vpPt)
                    Catch ex As Exception
                        MsgBox("The view " & myWrap(vwRef.Name, """", False, False) & " has caused a viewport creation issue. This is likely to relate to numbers in the view name being mistaken as room numbers. e.g., RDS-2-Meeting-3D2")
                        Continue For
                    End Try
                    msgR += "{" & "Placed View{" & vwRef.Name & "}"

                    ' The template viewport's type is copied.
                    paraDum.ChangeTypeId(bldVPclasses(c).viewport.GetTypeId)
                    ' Legends are left exactly where Viewport.Create put them.
                    If vwRef.ViewType.Equals(ViewType.Legend) Then Continue For
                    If isKeyPlan Then
                        ' key plans are placed at the centre of the template key plan
                        Dim ctr As XYZ = paraDum.GetBoxCenter
                        ' Key plans are moved only when their box centre is more than 0.001 from
                        ' the template centre.
                        If nearlyequals(ctr, vpPt, 0.001, True, False, -1) Then Continue For
                        Dim keyShift As XYZ = vpPt.Subtract(ctr)
                        ' Z is zeroed so the move stays in the sheet plane.
                        paraDum.Location.Move(myZeroZ(keyShift))
                        Continue For
                    End If
                    Dim diff As XYZ = XYZMath.FindOriPoint(paraDum.BoundingBox(newSheet), 1)
                    diff = paraDum.GetBoxOutline.MinimumPoint
                    ' Defaults to the box minimum when label outlines are skipped or fail.
                    Dim vp As XYZ = diff
                    Try
                        If Not pickError Then vp = myOutLineCheck(paraDum.GetLabelOutline).MinimumPoint
                    Catch ex As Exception
                        pickError = True
                    End Try

                    ' pick min Bbox x-coord or label outline x-coord
                    diff = New XYZ(Math.Min(diff.X, vp.X), diff.Y, diff.Z)

                    ' The left edge is the smaller X of the box and the label, so a label reaching
                    ' past the box does not cross the target.
                    paraDum.Location.Move(vpPt.Subtract(diff))
                Else
                    Dim vwSched As ViewSchedule = TryCast(vwRef, ViewSchedule)
                    msgR += "{" & "Placed Schedule{" & vwRef.Name & "}"
                    ' Schedules are placed at their template insertion point.
                    ScheduleSheetInstance.Create(MYactiveDoc.doc, newSheet.Id, vwSched.Id, bldVPclasses(c).location)

                End If

                System.Windows.Forms.Application.DoEvents()
                ' Abort rolls back the sheet's transaction and returns Nothing.
                If Abort Then its.Dispose() : transStop(False, False, False) : Return Nothing
            End If
        Next

        ' Commits the sheet and its placements as one transaction.
        transStop(True, False, False)

        its.Dispose()

        Return newSheet
    End Function

    ''' <summary>
    ''' Removes from vIds the first element whose name contains "Revision Schedule".
    ''' </summary>
    Private Function removeRevisionSchedules(ByRef vIds As List(Of ElementId))
        For Each vid As ElementId In vIds
            If MYactiveDoc.doc.GetElement(vid).Name.Contains("Revision Schedule") Then
                vIds.Remove(vid)
                ' Exit For follows the Remove because changing a List during For Each invalidates
                ' its enumerator.
                Exit For
            End If
        Next
    End Function

    ''' <summary>
    ''' Gathers tessellated edge points of every solid in an element, including the solids inside
    ''' geometry instances.
    ''' </summary>
    Private Function getElementGeometry(e As Element)

        Dim ptsList As New List(Of XYZ)

        Dim geo_Options As New Options()
        ' Non-visible objects are included, so hidden solids add points too.
        geo_Options.IncludeNonVisibleObjects = True

        Dim gE As GeometryElement = e.Geometry(geo_Options)

        If gE IsNot Nothing Then
            For Each gO As GeometryObject In gE
                ' Only Solid objects add points; other geometry types are passed over.
                If TypeOf gO Is Autodesk.Revit.DB.Solid Then

                    Dim sld As Autodesk.Revit.DB.Solid = TryCast(gO, Autodesk.Revit.DB.Solid)

                    For Each edg As Edge In sld.Edges

                        For Each pts As XYZ In edg.Tessellate()
                            ptsList.Add(pts)
                        Next
                    Next
                ElseIf TypeOf gO Is GeometryInstance Then
                    ' Instance geometry is already in the instance's placed coordinates.
                    Dim gInstance As GeometryInstance = TryCast(gO, GeometryInstance)
                    Dim gInstanceGoemtries As GeometryElement = gInstance.GetInstanceGeometry
                    For Each instG As GeometryObject In gInstance.GetInstanceGeometry
                        If TypeOf instG Is Autodesk.Revit.DB.Solid Then

                            Dim sld As Autodesk.Revit.DB.Solid = TryCast(instG, Autodesk.Revit.DB.Solid)

                            For Each edg As Edge In sld.Edges

                                For Each pts As XYZ In edg.Tessellate()
                                    ptsList.Add(pts)
                                Next
                            Next
                        End If
                    Next
                End If
            Next
        End If


    End Function
    ''' <summary>
    ''' Returns the first title block instance on the sheet, or Nothing; MYactiveDoc.doc is the
    ''' document searched.
    ''' </summary>
    Private Function getTblock(doc As Document, viewSht As ViewSheet) As FamilyInstance
        ' check there is a TBlock family on sheet
        Dim allTblockInstances As List(Of Element) = New FilteredElementCollector(MYactiveDoc.doc, viewSht.Id) _
            .OfCategory(BuiltInCategory.OST_TitleBlocks) _
            .WhereElementIsNotElementType().ToElements()

        ' Only the first instance counts when a sheet holds several.
        If allTblockInstances.Count > 0 Then
            Return TryCast(allTblockInstances(0), FamilyInstance)
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' With no matchView, returns the first viewport on the sheet. Otherwise returns the first
    ''' whose view has the same scale and the same view direction within 0.001 in X and Y. Z must
    ''' also agree, unless both view type names contain "plan".
    ''' </summary>
    Public Shared Function getNonGenericViewPort(localdoc As Document, viewSheet As ViewSheet, Optional matchView As View = Nothing) As Viewport

        ' Collects the sheet's Viewport instances only.
        Dim viewportsOnSheet As List(Of Element) = New FilteredElementCollector(localdoc, viewSheet.Id) _
            .OfClass(GetType(Viewport)) _
            .WhereElementIsNotElementType().ToElements()


        For Each vpo As Viewport In viewportsOnSheet
            Dim vwo As View = localdoc.GetElement(vpo.ViewId)
            Dim approxSameDir As Boolean = False

            ' Type names containing "plan", such as FloorPlan and CeilingPlan, are treated as
            ' compatible, which waives the Z check.
            If matchView IsNot Nothing Then
                If (vwo.ViewType.ToString.ToLower.Contains("plan") And matchView.ViewType.ToString.ToLower.Contains("plan")) Then
                    approxSameDir = True
                End If
            End If

            ' The double negative reduces to "Z agrees, or both are plan types". Example: a floor
            ' plan and a ceiling plan differing only in Z still match.
            If matchView Is Nothing Then
                ' return the first viewport found
                Return vpo
            ElseIf vwo.Scale = matchView.Scale AndAlso Math.Abs(vwo.ViewDirection.X - matchView.ViewDirection.X) < 0.001 AndAlso _
                    Math.Abs(vwo.ViewDirection.Y - matchView.ViewDirection.Y) < 0.001 AndAlso _
                    Not (Not (Math.Abs(vwo.ViewDirection.Z - matchView.ViewDirection.Z) < 0.001) And approxSameDir = False) Then
                Return vpo
            End If
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Without matchSchedule, returns the first schedule on the sheet. Otherwise returns the first
    ''' non-revision schedule with the same number of fields as matchSchedule's view.
    ''' </summary>
    Public Shared Function getMatchingScheduleSheetInstance(localdoc As Document, viewSheet As ViewSheet, Optional matchSchedule As ScheduleSheetInstance = Nothing) As ScheduleSheetInstance
        Dim matchViewSchedule As ViewSchedule = Nothing

        If matchSchedule IsNot Nothing Then
            matchViewSchedule = myGetElement(matchSchedule.ScheduleId, Nothing)
        End If

        ' Schedule instances come from the given document and sheet id.
        Dim schedules As List(Of ScheduleSheetInstance) = getScheduleSheetInstances(localdoc, Nothing, viewSheet.Id, True)
        For Each sched In schedules
            ' Only the no-match case returns revision schedules.
            If matchSchedule Is Nothing Then Return sched 'first one on sheet
            Dim vsched As ViewSchedule = myGetElement(sched.ScheduleId, Nothing)
            If (vsched.IsTitleblockRevisionSchedule) Then Continue For ' no copy revision schedules
            ' The field count alone decides the match.
            If Not matchViewSchedule.Definition.GetFieldCount = vsched.Definition.GetFieldCount Then Continue For
            For cnt As Integer = 0 To matchViewSchedule.Definition.GetFieldCount - 1

                Dim fieldA1 As ScheduleField = matchViewSchedule.Definition.GetField(cnt)
                Dim fieldA2 As ScheduleField = vsched.Definition.GetField(cnt)
                Dim sameName As Boolean = fieldA1.GetName = fieldA2.GetName
            Next

            Return sched

        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Computes a sheet-space reference point for a viewport that callers compare between sheets
    ''' and move by the difference. If selectedViewport is Nothing, it is filled ByRef through
    ''' getNonGenericViewPort, and Nothing is returned when no match exists. returnMinPt and
    ''' returnMaxPt receive the view outline's corners.
    ''' </summary>
    Public Shared Function getViewOriginOffsetOnSheet(localDoc As Document, viewSheet As ViewSheet, ByRef selectedViewport As Viewport, Optional matchView As View = Nothing, Optional ByRef returnMinPt As XYZ = Nothing, Optional ByRef returnMaxPt As XYZ = Nothing) As XYZ


        ' This is how the caller's viewport variable gets filled.
        If selectedViewport Is Nothing Then
            ' Return the first viewport found
            selectedViewport = getNonGenericViewPort(localDoc, viewSheet, matchView)
            If selectedViewport Is Nothing Then
                Return Nothing
            End If
        End If

        Dim vOutline As Outline = selectedViewport.GetBoxOutline
        Dim selView As View = localDoc.GetElement(selectedViewport.ViewId)
        ' A fixed inset of 0.01 is taken off the box corner in each formula.
        Dim thkBoxLabel As Double = 0.01
        ' The view's Outline gives its extents as U, V coordinates.
        Dim ref As BoundingBoxUV = selView.Outline
        Dim maxBbox As XYZ = New XYZ(ref.Max.U, ref.Max.V, 0)
        Dim minBbox As XYZ = New XYZ(ref.Min.U, ref.Min.V, 0)


        ' The orientation-on-sheet value picks the formula.
        Dim rotNm As Integer = selectedViewport.Parameter(BuiltInParameter.VIEWPORT_ATTR_ORIENTATION_ON_SHEET).AsInteger
        ' Default: the box maximum, less the inset, less the view outline's maximum.
        Dim vpCt As XYZ = New XYZ(vOutline.MaximumPoint.X - thkBoxLabel - maxBbox.X, vOutline.MaximumPoint.Y - thkBoxLabel - maxBbox.Y, 0)
        ' For values 1 and 2 the formula uses the box minimum and swaps and re-signs the U and V
        ' terms. Any other value keeps the default.
        Select Case rotNm
            Case 1
                vpCt = New XYZ(vOutline.MinimumPoint.X + thkBoxLabel - minBbox.Y, vOutline.MinimumPoint.Y + thkBoxLabel + maxBbox.X, 0)
            Case 2
                vpCt = New XYZ(vOutline.MaximumPoint.X - thkBoxLabel + minBbox.Y, vOutline.MinimumPoint.Y + thkBoxLabel - minBbox.X, 0)

        End Select

        ' Both corners are returned even when the caller does not use them.
        returnMinPt = minBbox
        returnMaxPt = maxBbox
        Return vpCt


    End Function
    ''' <summary>
    ''' Returns the schedule's insertion point relative to the sheet outline's minimum. If ssi is
    ''' Nothing it is filled ByRef through getMatchingScheduleSheetInstance, and Nothing is returned
    ''' when no schedule matches.
    ''' </summary>
    Public Shared Function getScheduleSheetInstanceOriginOffsetOnSheet(localDoc As Document, viewSheet As ViewSheet, ByRef ssi As ScheduleSheetInstance, Optional matchView As ScheduleSheetInstance = Nothing) As XYZ
        ' This is how the caller's schedule variable gets filled.
        If ssi Is Nothing Then
            ' Return the first schedule found
            ssi = getMatchingScheduleSheetInstance(localDoc, viewSheet, matchView)
            If ssi Is Nothing Then
                Return Nothing
            End If
        End If
        Dim ssiViewSchedule As ViewSchedule = myGetElement(ssi.ScheduleId, localDoc)
        ' The sheet's own outline minimum is the reference, so results from different sheets are
        ' comparable.
        Dim ref As BoundingBoxUV = viewSheet.Outline
        Dim pt As XYZ = ssi.Point
        Dim rotNm As ViewportRotation = ssi.Rotation
        ' Example: point (1.5, 0.8) with outline minimum (0.1, 0.1) gives (1.4, 0.7).
        Dim vpCt As XYZ = New XYZ(pt.X - ref.Min.U, pt.Y - ref.Min.V, 0)
        ' Both rotation cases leave the value as computed.
        Select Case rotNm
            Case ViewportRotation.Clockwise
                vpCt = vpCt
            Case ViewportRotation.Counterclockwise
                vpCt = vpCt

        End Select

        Return vpCt


    End Function

    ''' <summary>
    ''' Returns the viewport on the sheet showing the given view, or Nothing. Ids are compared by
    ''' IntegerValue.
    ''' </summary>
    Private Function chkGetViewportInViewSheet(sheet As ViewSheet, viewID As ElementId) As Viewport


        Dim viewportsOnSheet As List(Of Element) = New FilteredElementCollector(MYactiveDoc.doc, sheet.Id) _
            .OfClass(GetType(Viewport)) _
            .WhereElementIsNotElementType().ToElements()

        ' Viewports are searched in collector order.
        For Each vp As Viewport In viewportsOnSheet

            If vp.ViewId.IntegerValue = viewID.IntegerValue Then
                Return vp
            End If

        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Returns the sheet's viewports, keeping one per combination of scale, view type and view
    ''' direction, plus every legend. Each kept viewport stands for all of its group.
    ''' </summary>
    Public Shared Function getViewportsInViewSheet(sheet As ViewSheet) As List(Of Viewport)


        Dim viewportsOnSheet As List(Of Element) = New FilteredElementCollector(MYactiveDoc.doc, sheet.Id) _
            .OfClass(GetType(Viewport)) _
            .WhereElementIsNotElementType().ToElements()

        ' merge view ports by view type, direction and scale - legends are always kept
        Dim vports As New List(Of Viewport)
        ' Keys are viewports and values are the signatures, so the duplicate test searches values.
        Dim paramList As New Dictionary(Of Viewport, String)
        For Each vp As Viewport In viewportsOnSheet
            Dim vw As View = MYactiveDoc.doc.GetElement(vp.ViewId)
            ' The signature is scale, view type and the three direction components to five
            ' decimals. Directions differing only beyond the fifth decimal therefore fall in the
            ' same group.
            Dim paramStr As String = vw.Scale.ToString & vw.ViewType & _
                FormatNumber(vw.ViewDirection.X, 5) & FormatNumber(vw.ViewDirection.Y, 5) & FormatNumber(vw.ViewDirection.Z, 5)

            ' The first viewport of each signature is kept; legends are always kept, even when
            ' they share a signature.
            If Not paramList.ContainsValue(paramStr) OrElse vw.ViewType = ViewType.Legend Then
                vports.Add(vp)
                paramList.Add(vp, paramStr)
            End If
        Next
        Return vports
    End Function
    ''' <summary>
    ''' With allViewports True, the collector is rebuilt over the whole document and the sheet
    ''' argument is ignored. Every viewport found is returned without filtering.
    ''' </summary>
    Public Shared Function getAllViewportsInViewSheet(sheet As ViewSheet, _
            Optional allViewports As Boolean = False) As List(Of Viewport)

        Dim fne As New FilteredElementCollector(MYactiveDoc.doc, sheet.Id)
        ' A whole-document search is what moveLabels' all mode and moveAllVPLabels rely on.
        If allViewports Then
            fne = New FilteredElementCollector(MYactiveDoc.doc)
        End If
        Dim viewportsOnSheet As List(Of Element) = fne.OfClass(GetType(Viewport)) _
            .WhereElementIsNotElementType().ToElements()

        Dim vports As New List(Of Viewport)
        Dim paramList As New Dictionary(Of Viewport, String)
        For Each vp As Viewport In viewportsOnSheet
            vports.Add(vp)
        Next
        Return vports
    End Function
    ''' <summary>
    ''' Lists views with the pattern view's scale, direction and type (any two plan types count as
    ''' one type) that have no "Sheet Name" parameter, which is how this code recognises views not
    ''' yet on a sheet.
    ''' </summary>
    Private Function getUnsheetedviews(matchView As View) As List(Of View)

        ' views not on a sheet with the same scale, type and direction as matchView
        Dim allView As List(Of Element) = _
            New FilteredElementCollector(MYactiveDoc.doc) _
            .OfClass(GetType(View)).WhereElementIsNotElementType().ToElements()
        Dim newView As New List(Of View)

        ' Every non-type View in the document is checked.
        For Each vi As View In allView
            ' Views that cannot be printed, such as templates, are skipped.
            If vi.CanBePrinted Then
                ' The parameter's absence, not its value, is what counts.
                If Not chkParExists(vi, "Sheet Name") AndAlso vi.Scale = matchView.Scale Then
                    Dim approxSameDir As Boolean = False

                    ' Any two types whose names contain "plan" count as the same and waive the Z
                    ' test below.
                    If (vi.ViewType.ToString.ToLower.Contains("plan") And matchView.ViewType.ToString.ToLower.Contains("plan")) Then
                        approxSameDir = True
                    End If
                    ' The type must match unless both are plan types.
                    If vi.ViewType = matchView.ViewType Or approxSameDir Then
                        ' Same direction test as getNonGenericViewPort: X and Y within 0.001, and
                        ' Z too unless both are plan types.
                        If Math.Abs(vi.ViewDirection.X - matchView.ViewDirection.X) < 0.001 AndAlso _
                            Math.Abs(vi.ViewDirection.Y - matchView.ViewDirection.Y) < 0.001 AndAlso _
                            Not (Not (Math.Abs(vi.ViewDirection.Z - matchView.ViewDirection.Z) < 0.001) And approxSameDir = False) Then
                            newView.Add(vi)
                        End If
                    End If
                End If
            End If
        Next
        Return newView
    End Function

End Class
