' Places a typed phrase along a picked curve in Revit, one text note or one "letter" model-text
' family instance per character, and groups the result. It also tags rooms or areas with "letter"
' instances and refreshes the tags already placed. Execute stores the application and document in
' shared fields and then runs RunMain. RunMain loops on a dialog, and the button that closed it
' picks the action. Letter positions come from equal spacing, fixed spacing, or measured glyph
' widths plus GDI kerning pairs; offsetCurve supplies a parallel copy of the curve, and the
' helpers at the end supply the GDI measurements.
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Selection

''' <summary>
''' Manual transaction mode means Revit opens no transaction for this command, so every change is
''' wrapped in the transStart and transStop pairs used throughout RunMain.
''' </summary>
<Transaction(TransactionMode.Manual)>
<Journaling(JournalingMode.UsingCommandData)>
Public Class textOnCurve
    Implements IExternalCommand
    ''' <summary>
    ''' Assigned at the start of each Execute; RunMain loads families through its Document.
    ''' </summary>
    Public Shared mdoc As UIDocument
    ''' <summary>
    ''' Assigned at the start of each Execute from the command data.
    ''' </summary>
    Public Shared app As Autodesk.Revit.ApplicationServices.Application
    Public Shared commandData As Autodesk.Revit.UI.ExternalCommandData
    ''' <summary>
    ''' The order matters: the shared fields and myDocInit must be set before RunMain, because
    ''' RunMain reaches the document only through mdoc and MYactiveDoc. The function ends without a
    ''' Return statement, so VB hands back the default Result value.
    ''' </summary>
    Public Function Execute(ByVal commandData As Autodesk.Revit.UI.ExternalCommandData, ByRef message As System.String, ByVal elements As Autodesk.Revit.DB.ElementSet) As Autodesk.Revit.UI.Result Implements Autodesk.Revit.UI.IExternalCommand.Execute
        app = commandData.Application.Application
        mdoc = commandData.Application.ActiveUIDocument
        myDocInit(commandData)
        timedLicenseCheck.regularCheckLicense()
        RunMain()
        ' Runs after RunMain returns, including its early Return statements, some of which happen
        ' after a transStart.
        transStop(True, False, False)
    End Function
    ''' <summary>
    ''' Shows the dialog until it closes with anything but OK. Each pass runs one of three actions:
    ''' placing text on curves, tagging rooms or areas, or updating existing tags. The labels skipIt
    ''' and skipIt2 sit just before the Do loop and at the end of the tagging case, so jumping to
    ''' them reopens the dialog. The label nxtText starts another curve pick with the same settings.
    ''' </summary>
    Sub RunMain()

        Dim av = MYactiveDoc.doc.ActiveView
        Dim insubView As Boolean = False
        ' Sets insubView for any view type whose name contains "lan", for example FloorPlan,
        ' CeilingPlan or AreaPlan.
        If av.ViewType.ToString.Contains("lan") Then insubView = True

        initTrans(True)
        mySketchPlane(av, Nothing)
        Dim newGroupID As ElementId = Nothing
        Dim curveRef As Reference = Nothing
        Dim tof = New textOnCurveForm
        Dim Famname = "letter"
        ' If model text is the dialog's starting choice, the letter family is loaded and its
        ' "letter" type is activated before the dialog first opens.
        If tof.cbModelText.Checked Then
            'make sure the letter font file present in the model
            Dim f = getFamilybyName(Famname, Nothing)
            Dim fs = getFamilybyNameandType(Famname, Famname, False, True)
            If f Is Nothing Then
                transStart("Load Model Text Family", False)
                ' Loads the family file from the families folder under Command.arInstall, for
                ' example "...\families\letter.rfa". The family comes back through the ByRef f.
                If f Is Nothing Then mdoc.Document.LoadFamily(Command.arInstall + "families\" + Famname + ".rfa",
                                        f)
                ' The result of showCategory is forced to a string and then not read again.
                Dim result = "" & showCategory("Generic Models", av, "Signage", True)
                transStop(False, False, False)
                fs = getFamilybyNameandType(Famname, Famname, False, True)
                myActivate(fs)
            End If
        End If
' GoTo skipIt re-enters the Do While condition, so the dialog is shown again and the current
' action is abandoned.
skipIt:
        ' Any result other than OK ends the loop, and RunMain returns.
        Do While tof.ShowDialog() = DialogResult.OK
            ' The control that had focus when the dialog closed, normally the button that was
            ' clicked, decides the action.
            Select Case tof.ActiveControl.Name
                ' OK and Redo share this path. Redo deletes the last group placed and reuses the
                ' previous curve with the current settings.
                Case tof.cmdOK.Name, tof.cmdRedo.Name

                    'check proper view

                    If tof.cbModelText.Checked = False And insubView = False And
                        Not av.ViewType.ToString.Contains("ection") Then
                        ' Annotative text notes are placed only in plan or section views. Model
                        ' text has no view check.
                        MsgBox("ZentaDex Text on Curve only handles Annotative text in plan and section views.")
                        GoTo skipIt
                    End If

                    'make sure the letter font file present in the model
                    Dim f = getFamilybyName(Famname, Nothing)
                    ' The family type is chosen by the letter-type combo text, so changing that
                    ' combo changes which "letter" type is activated and placed.
                    Dim fs = getFamilybyNameandType(Famname, tof.comboLetterType.Text, False, True)
                    If tof.cbModelText.Checked AndAlso f Is Nothing Then
                        transStart("Load Model Text Family", False)
                        If f Is Nothing Then mdoc.Document.LoadFamily(Command.arInstall + "families\" + Famname + ".rfa",
                                                 f)
                        Dim result = "" & showCategory("Generic Models", av, "Signage", True)
                        transStop(False, False, False)
                        fs = getFamilybyNameandType(Famname, tof.comboLetterType.Text, False, True)
                    End If
                    myActivate(fs)

                    ' Converted to internal feet; only the fixed-spacing branch below reads it.
                    Dim desiredSpacing = CDbl(unitsProjtoNative(tof.tbSetSpace.Text, Nothing))
                    Dim tnt = getTextNoteTypebyName(tof.comboTextStyle.Text)
                    Dim textToInsert = tof.tbText.Text
                    ' Kept as text and converted to a number only when restDis is computed inside
                    ' the character loop.
                    Dim restIt = tof.tbFactor.Text

' After each placement, control returns here to pick another curve with the same settings, and
' each placement gets its own transaction.
nxtText:
                    transStart("Place Text on Curve", False)
                    ' Redo deletes the previous group inside the new transaction and skips the
                    ' pick, so curveRef still holds the last curve picked.
                    If tof.ActiveControl.Name = tof.cmdRedo.Name Then
                        If newGroupID IsNot Nothing Then
                            MYactiveDoc.doc.Delete(newGroupID)
                            GoTo usePrevCurve
                        Else
                            MsgBox("Redo command only works immediately after placing text")
                            GoTo skipIt
                        End If
                    Else
                        Try
                            ' PickObject throws when the user cancels the pick. The Catch ends the
                            ' transaction and returns to the dialog.
                            curveRef = MYactiveUIDoc.uidoc.Selection.PickObject(Autodesk.Revit.UI.Selection.ObjectType.Element,
                                                                              New curveSelectionFilter, "Select curve near its end for text placement")
                        Catch ex As Exception
                            transStop(True, False, False)
                            GoTo skipIt
                        End Try
                    End If
usePrevCurve:
                    ' No curve has been picked yet, which can only happen on a Redo path, so
                    ' RunMain ends.
                    If curveRef Is Nothing Then Return
                    If tnt Is Nothing And
                        tof.cbModelText.Checked = False Then
                        MsgBox("Unable to access TextNoteType: " & tof.comboTextStyle.Text)
                        GoTo skipIt
                    End If
                    Dim font As String
                    Dim size As String
                    Dim bold As Boolean
                    Dim itl As Boolean
                    Dim under As Boolean
                    ' Both branches give size as a paper height in inches. For model text, the
                    ' model height is divided by the view scale and multiplied by 12; for example,
                    ' 2 ft at scale 48 gives 0.5. For a text note type, TEXT_SIZE is already a
                    ' paper height in feet, so 3/32" (0.0078125 ft) gives 0.09375.
                    If tof.cbModelText.Checked Then
                        font = GetSetParVal(fs, "Font", "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                        size = CDbl(unitsProjtoNative(tof.tbModelTextHeight.Text, Nothing)) / av.Scale * 12
                        itl = CBool(GetSetParVal(fs, "Italic", "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False))
                        bold = CBool(GetSetParVal(fs, "Bold", "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False))
                        under = False
                    Else
                        font = tnt.get_Parameter(BuiltInParameter.TEXT_FONT).AsString
                        size = tnt.get_Parameter(BuiltInParameter.TEXT_SIZE).AsDouble * 12
                        ' AsInteger is assigned to a Boolean, so any nonzero flag becomes True.
                        bold = tnt.get_Parameter(BuiltInParameter.TEXT_STYLE_BOLD).AsInteger
                        itl = tnt.get_Parameter(BuiltInParameter.TEXT_STYLE_ITALIC).AsInteger
                        under = tnt.get_Parameter(BuiltInParameter.TEXT_STYLE_UNDERLINE).AsInteger
                        Dim maxWidth = tnt.get_Parameter(BuiltInParameter.TEXT_WIDTH_SCALE).AsDouble
                    End If
                    ' The FontStyle flags are distinct bits (Bold 1, Italic 2, Underline 4), so
                    ' adding them gives the same result as Or. For example, bold italic gives 3.
                    Dim fntst = FontStyle.Regular
                    If itl Then fntst += FontStyle.Italic
                    If bold Then fntst += FontStyle.Bold
                    If under Then fntst += FontStyle.Underline
                    ' The font is built 100 times larger than the paper size, and every measured
                    ' width is divided by 100 again, which keeps the measurements from being tiny
                    ' values.
                    Dim f1 As New Font(font, size * 100, fntst, GraphicsUnit.Inch)
                    ' Read once per placement; it gives findKernValue the kerning table for this
                    ' exact font and style.
                    Dim pairs As IList(Of KERNINGPAIR) = GetKerningPairs(f1)

                    ' The picked element must have a LocationCurve. Otherwise the user is told and
                    ' sent back to pick again.
                    Dim c1 = TryCast(MYactiveDoc.doc.GetElement(curveRef.ElementId).Location, LocationCurve)
                    If c1 Is Nothing Then
                        MsgBox("Unable to use this item.")
                        GoTo nxtText
                    End If
                    ' Unbound curves such as full circles have no end parameters, so they are
                    ' rejected here.
                    If c1.Curve.IsBound = False Then
                        MsgBox("Unable to use closed loops.")
                        GoTo nxtText
                    End If
                    Dim tempCurve = c1.Curve
                    ' The pick point is projected onto the curve. If it lies nearer end 1, the
                    ' text runs from that end. Example: with parameters 0 to 10 and a pick at 7, 7
                    ' − 0 > 10 − 7, so reverse becomes True.
                    Dim start = tempCurve.Project(curveRef.GlobalPoint).Parameter
                    Dim reverse As Boolean = False
                    If start - tempCurve.GetEndParameter(0) > tempCurve.GetEndParameter(
                        1) - start Then reverse = True
                    Dim maxOffset As Double = CDbl(unitsProjtoNative(tof.tbOffset.Text, Nothing))
                    ' The sign flips with the direction. For a line, this keeps the text on the
                    ' same side relative to the direction in which it is read.
                    If reverse Then maxOffset = -maxOffset

                    ' With a zero offset, the original curve is used as it is.
                    If maxOffset <> 0 Then tempCurve = offsetCurve(c1.Curve, maxOffset, reverse)
                    Dim dIDs As New List(Of ElementId)
                    Dim crvStart = tempCurve.GetEndParameter(0)
                    Dim crvEnd = tempCurve.GetEndParameter(1)
                    ' Three spacing modes: equal spreads the characters across the whole parameter
                    ' range; norm uses measured widths plus kerning; otherwise the characters sit
                    ' a fixed distance apart.
                    Dim EquSpacing = tof.rbEqual.Checked
                    Dim normSpacing = tof.rbNorm.Checked
                    ' ind advances once on every iteration, on both the whitespace and the placed
                    ' path, so it always equals n. Empty text gives ed = −1, so the loop never
                    ' runs and no group is made.
                    Dim ind, st, ed, stp As Integer
                    ind = 0
                    st = 0
                    ed = textToInsert.Length - 1
                    stp = 1
                    Dim prevChar As String = Nothing
                    Dim wida = 0.0
                    ' A running parameter position for the width-based mode. Each character adds
                    ' half its width before it is placed and the other half afterwards, so each
                    ' character is centred on its own span.
                    Dim topure As Double = 0.0
                    For n As Integer = st To ed Step stp
                        Dim tch As String = textToInsert(ind)
                        Dim curVprm As Double
                        ' A Graphics object from the OK button is used only to measure the
                        ' character, and it is disposed after each measurement.
                        Dim gra = tof.cmdOK.CreateGraphics
                        Dim ocp As Double = 0 'offset after kerning
                        If Not String.IsNullOrEmpty(prevChar) Then
                            ' Looks up the kerning amount for the previous character followed by
                            ' this one; the result is 0 when the pair has no entry or there is no
                            ' previous character.
                            ocp = findKernValue(prevChar, tch, pairs)
                        End If
                        Dim wid2 As Double
                        ' Whitespace is measured with MeasureString. Other characters use the
                        ' tighter measDis width, scaled by 1.23. Both results are divided by 12
                        ' and by the 100 font enlargement.
                        If String.IsNullOrWhiteSpace(tch) Then
                            wid2 = gra.MeasureString(tch, f1).Width() / 12 / 100
                        Else
                            wid2 = measDis(gra, tch, f1) / 12 / 100 * 1.23
                        End If
                        gra.Dispose()
                        ' A factor of "1" gives 0.898, and "2" gives 1.796. Text that is not a
                        ' number makes CDbl throw.
                        Dim restDis = 0.898 * CDbl(restIt) 'ft number - not real
                        If EquSpacing Then
                            ' Example: a range of 0 to 1 with 5 characters puts n = 2 at 0.5. A
                            ' single character sits at crvStart.
                            curVprm = If(textToInsert.Length > 1, (crvEnd - crvStart) / (textToInsert.Length - 1) * n, 0) + crvStart
                        ElseIf normSpacing Then
                            ' Lengths are turned into parameter steps by the factor (range /
                            ' Length). Example: a width of 0.5, restDis 0.898, and a curve 10 long
                            ' with range 0 to 10 gives 0.5 / 2 × 0.898 = 0.2245 for each
                            ' half-step.
                            topure += wid2 / 2 * restDis / tempCurve.Length * (crvEnd - crvStart) + ocp _
        * restDis / 12 / 100 / tempCurve.Length * (crvEnd - crvStart)
                            curVprm = crvStart + topure
                        Else
                            ' The distance n × desiredSpacing is converted to a parameter by the
                            ' approximate length. Example: spacing 1, length 10 and range 0 to 1
                            ' put n = 3 at 0.3.
                            curVprm = desiredSpacing / tempCurve.ApproximateLength() * (crvEnd - crvStart) * n + crvStart
                        End If
                        ' Mirrors the parameter across the range so counting starts at the other
                        ' end. Example: with range 0 to 10, a value of 2 becomes 8.
                        If reverse Then curVprm = crvEnd - (curVprm - crvStart)

                        Dim curVpnt = tempCurve.Evaluate(curVprm, False)
                        Dim tran = tempCurve.ComputeDerivatives(curVprm, False)
                        ' A quarter turn of the tangent about the view direction gives the in-view
                        ' perpendicular used for orientation.
                        Dim toPend1 As Transform = Transform.CreateRotationAtPoint(av.ViewDirection, Math.PI / 2, XYZ.Zero)
                        toPend1.Origin = XYZ.Zero
                        Dim PerpOfDbasis As XYZ = toPend1.OfPoint(tran.BasisX).Normalize()
                        Dim derivBasis As XYZ = tran.BasisX.Normalize()
                        Dim tac As Double = 0
                        ' For a tangent that lies in the view plane, a half turn followed by
                        ' Negate gives back the same vector, so the flip comes from tac.
                        ' Subtracting π from the rotation turns each letter to read along the
                        ' reversed direction.
                        If reverse Then
                            Dim toPend2 As Transform = Transform.CreateRotationAtPoint(av.ViewDirection, Math.PI, XYZ.Zero)
                            toPend2.Origin = XYZ.Zero
                            derivBasis = toPend2.OfPoint(tran.BasisX).Normalize.Negate
                            PerpOfDbasis = toPend2.OfPoint(PerpOfDbasis).Normalize.Negate
                            tac = Math.PI
                        End If

                        Dim perpPoint As XYZ = curVpnt
                        Dim newTn As TextNote = Nothing
                        ' Whitespace creates nothing; it only moves the position forward in the
                        ' Else branch.
                        If Not String.IsNullOrWhiteSpace(tch) Then
                            If Not tof.cbModelText.Checked Then
                                Debug.Print(tch & " - " & myAngle(derivBasis, True))
                                Dim txtOps = New TextNoteOptions
                                txtOps.TypeId = tnt.Id
                                txtOps.Rotation = myAngle(derivBasis, True) - tac
                                ' With KeepRotatedTextReadable off, Revit keeps the rotation
                                ' exactly as computed instead of flipping text that would read
                                ' upside down.
                                txtOps.KeepRotatedTextReadable = False
                                txtOps.HorizontalAlignment = HorizontalTextAlignment.Center
                                newTn = TextNote.Create(MYactiveDoc.doc, MYactiveDoc.doc.ActiveView.Id, perpPoint, tch, txtOps)
                                myTextNoteWidth(newTn, textNoteWidth(newTn, Nothing))
                                newTn.get_Parameter(BuiltInParameter.TEXT_ALIGN_HORZ).Set(0)
                                dIDs.Add(newTn.Id)
                            Else
                                ' A detail copy of the picked curve (not the offset curve) joins
                                ' the group each time a letter is placed.
                                Dim lnB = c1.Curve
                                Dim detinst = MYactiveDoc.doc.Create.NewDetailCurve(MYactiveDoc.doc.ActiveView, lnB)
                                dIDs.Add(detinst.Id)
                                ' The letter is raised above the curve point by the elevation from
                                ' the text box.
                                Dim mtInsertionPoint = New XYZ(perpPoint.X, perpPoint.Y, perpPoint.Z + CDbl(
unitsProjtoNative(tof.tbElev.Text, Nothing)))
                                Dim fam = myActivateAndReturn(fs)
                                Dim Ifamilyinst = MYactiveDoc.doc.Create.NewFamilyInstance(mtInsertionPoint,
                                                                                           fam,
                                                Autodesk.Revit.DB.Structure.StructuralType.NonStructural)
                                dIDs.Add(Ifamilyinst.Id)
                                GetSetParVal(Ifamilyinst, "Letter", tch, False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                                GetSetParVal(Ifamilyinst, "Depth", tof.tbModelTextDepth.Text, False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                                GetSetParVal(Ifamilyinst, "Size", tof.tbModelTextHeight.Text, False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                                Dim ang = Math.Atan2(tran.BasisX.Y, tran.BasisX.X)
                                ' The angle of the perpendicular minus a quarter turn gives the
                                ' tangent's direction. The letter is rotated by that angle, minus
                                ' tac, about a vertical axis through its insertion point.
                                ang = deg2rad(XYZMath.vectorToAngle(PerpOfDbasis, False, False, False, Nothing, False)) - Math.PI / 2
                                Dim axis = Line.CreateBound(mtInsertionPoint, New XYZ(mtInsertionPoint.X, mtInsertionPoint.Y, mtInsertionPoint.Z + 1))
                                ElementTransformUtils.RotateElement(MYactiveDoc.doc, Ifamilyinst.Id, axis, ang - tac)
                            End If
                        Else
                            ' Keeps the same bookkeeping as a placed character, so the kerning and
                            ' position carry across the space.
                            ind += 1
                            prevChar = tch
                            topure += wid2 / 2 * restDis / tempCurve.Length * (crvEnd - crvStart)
                            Continue For
                        End If
                        ind += 1
                        prevChar = tch
                        topure += wid2 / 2 * restDis / tempCurve.Length * (crvEnd - crvStart)
                    Next
                    ' Disposed once, after every character has been measured with it.
                    f1.Dispose()
                    MYactiveDoc.doc.Regenerate()

                    ' Text notes, detail curves and letter instances all go into one group, and
                    ' its id is kept so Redo can delete it.
                    If dIDs.Count > 0 Then
                        Dim ngrp = MYactiveDoc.doc.Create.NewGroup(dIDs)
                        ' The group type is named after the phrase placed, unless a type already
                        ' has that name.
                        Try
                            ' Assigning a name that is already used throws ArgumentException, and
                            ' the group then keeps the default name Revit gave it.
                            ngrp.GroupType.Name = textToInsert
                        Catch ex As Autodesk.Revit.Exceptions.ArgumentException
                        End Try
                        newGroupID = ngrp.Id
                    End If
                    transStop(True, False, False)
                    ' After OK, the next curve is picked with the same settings until a pick is
                    ' cancelled. After Redo, the Select ends and the dialog reopens.
                    If tof.ActiveControl.Name <> tof.cmdRedo.Name Then GoTo nxtText
                ' Places "letter" instances as room or area tags, either for every space or for
                ' one picked space at a time.
                Case tof.cmdTagRooms.Name, tof.cmdTagRoom.Name, tof.cmdTagArea.Name, tof.cmdTagAreas.Name

                    Dim runOnce = False
                    ' The single-space buttons set runOnce, which sends control back to another
                    ' pick after each tag.
                    If tof.ActiveControl.Name.Equals(tof.cmdTagRoom.Name) Or tof.ActiveControl.Name.Equals(tof.cmdTagArea.Name) Then runOnce = True
                    Dim roomsnotareas = True
                    ' "rea" matches both area buttons, and neither room button name contains it.
                    If tof.ActiveControl.Name.Contains("rea") Then roomsnotareas = False

                    Dim f = getFamilybyName(Famname, Nothing)
                    Dim fs = getFamilybyNameandType(Famname, tof.comboLetterType.Text, False, True)
                    If tof.cbModelText.Checked AndAlso f Is Nothing Then
                        f = loadZentaDexFamily(Famname,
                                              Nothing, Nothing, Nothing, Nothing, False, True, Nothing, Nothing, False, True)
                        fs = getFamilybyNameandType(Famname, tof.comboLetterType.Text, False, True)
                    End If
                    ' Without the letter family there is nothing to tag with, so control leaves
                    ' the Select and the dialog reopens.
                    If f Is Nothing Then
                        Exit Select
                    End If

                    ' Sorts the existing letter instances by their RoomID text. An id that
                    ' resolves to a Room goes to fres, any other resolved element goes to fareas,
                    ' and an id that resolves to nothing goes to orphans. Instances with a blank
                    ' RoomID, such as text placed on curves, are ignored.
                    Dim fis = findAllFamilyInstances(Famname, "", Nothing)
                    Dim fres As New List(Of Element)
                    Dim reres As New List(Of Reference)
                    Dim fareas As New List(Of Element)
                    Dim reareas As New List(Of Reference)
                    Dim orphans As New List(Of Element)
                    Dim ref1 As Reference = Nothing
                    For Each fi As Element In fis
                        Dim tid = GetSetParVal(fi, "RoomID", "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                        If Not String.IsNullOrWhiteSpace(tid) Then
                            Dim prel = myGetElementFromRefString(tid, ref1)
                            If prel IsNot Nothing Then
                                If TypeOf (prel) Is Room Then
                                    fres.Add(fi)
                                    reres.Add(ref1)
                                Else
                                    fareas.Add(fi)
                                    reareas.Add(ref1)
                                End If
                            Else
                                orphans.Add(fi)
                            End If
                        End If
                    Next

                    Dim ret = ""

                    ' Tags whose space no longer resolves are deleted only after the user
                    ' confirms.
                    If orphans.Count > 0 Then
                        If MsgBox("There are tags that no longer relate to a space. Delete these?",
                                  MsgBoxStyle.YesNo) =
                                    MsgBoxResult.Yes Then
                            transStart("Delete Unhosted tags", False)
                            Dim ids = listofElementstoListofID(orphans)
                            ret = ret & "Deleted unhosted tags{" & ids.Count & "}"
                            orphans.Clear()
                            MYactiveDoc.doc.Delete(ids)
                            orphans.Clear()
                            transStop(False, False, False)
                        End If
                    End If

                    ' When the chosen kind already has tags, the user can delete them or keep
                    ' them. If they are kept, the existing spaces are skipped later; if the user
                    ' cancels, the dialog reopens.
                    If (roomsnotareas And fres.Count > 0) Or (Not roomsnotareas And fareas.Count > 0) Then
                        Dim etf As New existingTagsForm
                        If etf.ShowDialog() <> DialogResult.OK Then GoTo skipIt2
                        If etf.ActiveControl.Name.Equals(etf.cmdDelExi.Name) Then
                            Dim ReprocessOld As New List(Of Reference)
                            Dim delids As List(Of ElementId)
                            If roomsnotareas = True Then
                                delids = listofElementstoListofID(fres)
                                fres.Clear()
                            Else
                                delids = listofElementstoListofID(fareas)
                                fareas.Clear()
                            End If
                            transStart("Delete tags", False)
                            MYactiveDoc.doc.Delete(delids)
                            ret = ret & "Deleted existing tags{" & delids.Count & "}"
                            fis.Clear()
                            transStop(False, False, False)
                        End If
                    End If

                    Dim desiredSpacing = CDbl(unitsProjtoNative(tof.tbSetSpace.Text, Nothing))
                    Dim textToInsert = tof.tbText.Text
                    Dim restIt = tof.tbFactor.Text
                    transStart("Tag Spaces", False)
                    Dim ra = New FilteredElementCollector(MYactiveDoc.doc)
                    Dim spaces As IList(Of Element) = New List(Of Element)
                    Dim rspaces As New List(Of Reference)
                    Dim existingTagIDs As New List(Of ElementId)
                    Dim ExistingRefespaces As New List(Of Reference)
                    ' For "all rooms", rspaces is handed to getrooms, and it is that list the
                    ' placing loop walks. The rooms already tagged are collected so they are not
                    ' tagged twice; after a delete, fres is empty and nothing is skipped.
                    If roomsnotareas Then
                        If tof.ActiveControl.Equals(tof.cmdTagRooms) Then
                            spaces = roomData.getrooms(MYactiveDoc.doc, True, Nothing, Nothing, tof.cbIncLinks.Checked, True, rspaces, False)
                            If fres.Count > 0 Then
                                For Each room In fres
                                    Dim sp = myGetElementFromRefString(GetSetParVal(room, "RoomID", "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False), ref1)
                                    ExistingRefespaces.Add(ref1)
                                Next
                                ret = ret & "Existing room tags found{" & ExistingRefespaces.Count & "}"
                            End If
                        Else
' A single-room pick. Picking nothing continues the Do loop, which reopens the dialog.
picNext:
                            Dim tref As Reference = Nothing
                            Dim pickdRoom As Room = pickARoom("Pick a room or linked document", tref, tof.cbIncLinks.Checked)
                            If tref Is Nothing Then Continue Do
                            spaces.Clear()
                            spaces.Insert(0, pickdRoom)
                            rspaces.Clear()
                            rspaces.Add(tref)
                        End If
                    Else
                        ' For "all areas", the references come from getAllRefsofType, including
                        ' linked documents when that box is checked. Only RoomID values that are
                        ' numbers count toward the logged number of existing tags.
                        If tof.ActiveControl.Equals(tof.cmdTagAreas) Then
                            spaces = ra.OfCategory(BuiltInCategory.OST_Areas).ToElements
                            rspaces = getAllRefsofType(mdoc.Document, GetType(Area), Nothing, tof.cbIncLinks.Checked)
                            If fareas.Count > 0 Then
                                ExistingRefespaces.AddRange(reareas)
                                For Each area In fareas
                                    Dim sp = GetSetParVal(area, "RoomID", "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                                    If IsNumber(sp) Then existingTagIDs.Add(New ElementId(CInt(sp)))
                                Next
                                ret = ret & "Existing area tags found{" & existingTagIDs.Count & "}"
                            End If
                        Else
' A single-area pick. Picking nothing reopens the dialog.
picNext2:
                            Dim tref As Reference = Nothing
                            Dim pickedArea As Area = pickAnArea("Pick an Area", tref, tof.cbIncLinks.Checked)
                            If pickedArea Is Nothing Then Continue Do
                            spaces.Clear()
                            spaces.Insert(0, pickedArea)
                            rspaces.Clear()
                            rspaces.Add(tref)
                        End If
                    End If
                    ' Nothing to tag, so RunMain ends.
                    If rspaces.Count = 0 Then
                        MsgBox("No rooms/areas picked. Exitting routine.")
                        Return
                    End If
                    transStart("Process Rooms", False)
                    ' Skips spaces with no location (those not placed) and spaces already tagged.
                    ' Each tag sits at the space's local location on the host level matching the
                    ' space's level name. It stores the space reference in RoomID, which the
                    ' update action reads back.
                    For Each rsp As Reference In rspaces
                        Dim roomB As SpatialElement = myGetElement(rsp, Nothing)
                        If roomB.Location Is Nothing Then
                            GoTo NextSPace
                        End If
                        If myContains(ExistingRefespaces, rsp) Then GoTo NextSPace
                        Dim pointN = myLocalLocation(rsp)
                        Dim bl = GetSetParVal(roomB, "Name", "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                        Dim insLevel = getLocalLevelofLinkLevel(roomB.Level.Name, roomB.Document,
                                                                False, False, rsp)
                        Dim mtInst = MYactiveDoc.doc.Create.NewFamilyInstance(pointN, fs, insLevel,
                                                                               Autodesk.Revit.DB.Structure.StructuralType.NonStructural)
                        Dim uvalue = TryCast(mtInst.Location, LocationPoint).Point
                        ' Set() takes internal units (feet), so the text box value is converted
                        ' from project units to feet.
                        Dim desiredzzElevation = CDbl(unitsProjtoNative(tof.tbElev.Text, Nothing))
                        mtInst.get_Parameter(
            BuiltInParameter.INSTANCE_FREE_HOST_OFFSET_PARAM).Set(desiredzzElevation)
                        GetSetParVal(mtInst, "Letter", bl, False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                        GetSetParVal(mtInst, "Depth", tof.tbModelTextDepth.Text, False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                        GetSetParVal(mtInst, "Size", tof.tbModelTextHeight.Text, False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                        GetSetParVal(mtInst, "RoomID", myrefasstring(rsp), False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                        If roomsnotareas = False Then
                            Dim areForRom As String = ""
                            ' Area tags record their area scheme name after "AreaTag|" in
                            ' Comments; room tags record just "RoomTag".
                            areForRom = myGetElement(TryCast(roomB, Area).get_Parameter(BuiltInParameter.AREA_SCHEME_ID).AsElementId, Nothing).Name
                            GetSetParVal(mtInst, "Comments", "AreaTag|" & areForRom, False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                        Else
                            GetSetParVal(mtInst, "Comments", "RoomTag", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                        End If
                        ' nsAng is in degrees. Every tag gets the same rotation about a vertical
                        ' axis through its own point.
                        Dim ang = deg2rad(tof.nsAng.Value)
                        Dim axis = Line.CreateBound(pointN, New XYZ(pointN.X, pointN.Y, pointN.Z + 1))
                        ElementTransformUtils.RotateElement(MYactiveDoc.doc, mtInst.Id, axis, ang)
                        Dim phas = GetSetParVal(roomB, "Phase", "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                        ' The tag's created phase is matched by name to the phase of its space.
                        mtInst.CreatedPhaseId = getPhaseByName(phas, MYactiveDoc.doc).Id
                        Dim shelt = "Room"
                        If Not roomsnotareas Then shelt = "Area"
                        ' Each log entry uses "{" as the column separator and "}" to end the row,
                        ' matching the columns "Description{Room{Phase" given to
                        ' advancedErrorlogbox. Example: "Create Room Tag{Office{Phase 1}".
                        ret = ret & "Create " & shelt & " Tag{" & roomB.Name & "{" & phas & "}"
NextSPace:
                    Next
                    MYactiveDoc.doc.Regenerate()
                    transStop(True, False, False)
                    ' In single-pick mode, control goes back to another pick after each tag, and a
                    ' pick of nothing ends the cycle.
                    If runOnce Then
                        If Not roomsnotareas Then GoTo picNext2
                        GoTo picNext
                    End If
                    advancedErrorlogbox(ret, "Tagging Log", "OK", "{", "}", "Description{Room{Phase", False, "TEXT ON CURVE", False, 1, 0, 0, Nothing, False, True, Nothing, True, True, True, "", False, False, Nothing, False, Nothing, False)
skipIt2:
                ' Refreshes every "letter" instance that has a RoomID. A space that does not
                ' resolve, or that has zero area, has its tag removed and logged. Otherwise the
                ' Letter takes the space's current name. The style button also resets Depth, Size
                ' and the created phase.
                Case tof.cmdUpdNames.Name, tof.cmdupdateStyle.Name

                    Dim fis = findAllFamilyInstances(Famname, "", Nothing)
                    Dim delids As New List(Of ElementId)
                    Dim reareas As New List(Of Reference)
                    transStart("Update Tags", False)
                    Dim ret = ""
                    Dim ref1 As Reference = Nothing
                    For Each fi As Element In fis
                        Dim curTag = TryCast(fi, FamilyInstance)
                        If curTag IsNot Nothing Then
                            Dim tid = GetSetParVal(fi, "RoomID", "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                            If Not String.IsNullOrWhiteSpace(tid) Then
                                Dim orig As SpatialElement = CType(myGetElementFromRefString(tid, ref1), SpatialElement)
                                If orig Is Nothing OrElse orig.Area = 0 Then
                                    ret = ret & "Unplaced Spatial Element{" & If(orig Is Nothing, tid, orig.Name) & "{Removed Text}"
                                    delids.Add(fi.Id)
                                    reareas.Add(ref1)
                                Else
                                    Dim newNam = GetSetParVal(orig, "Name", "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                                    GetSetParVal(curTag, "Letter", newNam, False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                                    Dim phase = GetSetParVal(orig, "Phase", "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                                    ret = ret & "Processing Existing Spatial tag{" & orig.Name & "{" & phase & "}"
                                    If tof.ActiveControl.Name = tof.cmdupdateStyle.Name Then
                                        GetSetParVal(curTag, "Depth", tof.tbModelTextDepth.Text, False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                                        GetSetParVal(curTag, "Size", tof.tbModelTextHeight.Text, False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                                        Dim curFam = curTag
                                        Dim newphase = GetSetParVal(orig, "Phase", "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                                        curFam.CreatedPhaseId = getPhaseByName(newphase, MYactiveDoc.doc).Id
                                    End If
                                End If

                            End If
                        End If
                    Next
                    ' The deletions are collected during the walk over fis and carried out once
                    ' afterwards.
                    MYactiveDoc.doc.Delete(delids)
                    transStop(False, False, False)
                    advancedErrorlogbox(ret, "Tagging Log", "OK", "{", "}", "Description{Space{Phase", False, "TEXT ON CURVE", False, 1, 0, 0, Nothing, False, True, Nothing, True, True, True, "", False, False, Nothing, False, Nothing, False)
            End Select

        Loop
        Return
    End Sub
    ''' <summary>
    ''' Measures a string with MeasureCharacterRanges inside a 10000-unit square and takes the right
    ''' edge of the first region's bounds plus 1. CInt rounds the result; for example, a right edge
    ''' of 42.3 becomes 43.3 and then 43.
    ''' </summary>
    Private Function measDis(ByVal graphics As Graphics,
ByVal text As String, ByVal font As Font) As Integer
        Dim stringFormat = New StringFormat()
        Dim rectF As RectangleF = New RectangleF(0, 0, 10000, 10000)
        Dim ranges = New CharacterRange() {New CharacterRange(0,
text.Length)}
        Dim regions = New Region(0) {}
        stringFormat.SetMeasurableCharacterRanges(ranges)
        Dim stringRegions = graphics.MeasureCharacterRanges(
text, font, rectF,
stringFormat)
        rectF = stringRegions(0).GetBounds(graphics)
        Return CInt(rectF.Right + 1.0F)
    End Function
    ''' <summary>
    ''' Builds a curve parallel to c at the given offset, working in the active view's plane. Arcs,
    ''' ellipses, splines and lines each have their own branch; any other curve type falls through,
    ''' so the function returns Nothing.
    ''' </summary>
    Shared Function offsetCurve(c As Autodesk.Revit.DB.Curve, offset As Double, reverse As Boolean) As Autodesk.Revit.DB.Curve
        Dim av = MYactiveDoc.doc.ActiveView
        Dim typeC = c.GetType
        If typeC = GetType(Autodesk.Revit.DB.Arc) Then
            Dim rarc = TryCast(c, Autodesk.Revit.DB.Arc)
            Dim center = rarc.Center
            Dim startOarc = rarc.GetEndPoint(0)
            Dim endOarc = rarc.GetEndPoint(1)
            Dim middlepoint = rarc.ComputeDerivatives(0.5, True).Origin
            Dim startAngle = startOarc.Add(center.Negate).AngleOnPlaneTo(av.RightDirection, av.ViewDirection)
            Dim middleAngle = rarc.ComputeDerivatives(0.0001, True).Origin.Add(center.Negate).AngleOnPlaneTo(av.RightDirection, av.ViewDirection)
            ' Compares the angle at the start with the angle a little way along the arc, which
            ' tells arcs that turn one way from those that turn the other. The offset sign is
            ' flipped so both kinds move to the same side.
            If (startAngle - middleAngle) > 0 Then offset = -offset
            ' The start, end and midpoint are each pushed radially by the offset, and a new arc is
            ' made through those three points.
            Dim newPEnd = endOarc.Add(endOarc.Add(center.Negate).Normalize.Multiply(offset))
            Dim newPStart = startOarc.Add(
            startOarc.Add(center.Negate).Normalize.Multiply(offset))
            Dim newPmid = middlepoint.Add(
              middlepoint.Add(center.Negate).Normalize.Multiply(offset))
            Return Autodesk.Revit.DB.Arc.Create(newPStart, newPEnd, newPmid)
        ElseIf typeC = GetType(Autodesk.Revit.DB.Ellipse) Then
            Dim rarc = TryCast(c, Autodesk.Revit.DB.Ellipse)
            Dim Center = rarc.Center
            Dim radiusX = rarc.RadiusX
            Dim radiusY = rarc.RadiusY
            Dim xDirection = rarc.XDirection
            Dim yDirection = rarc.YDirection
            Dim startParameter = rarc.GetEndParameter(0)
            Dim endParameter = rarc.GetEndParameter(1)
            ' Both parameters are moved by 2π when they run past ±2π, which keeps the same span.
            ' Example: 7 to 8 becomes about 0.717 to 1.717.
            If endParameter > 2 * Math.PI Then
                endParameter -= 2 * Math.PI
                startParameter -= 2 * Math.PI
            ElseIf startParameter < -2 * Math.PI Then
                endParameter += 2 * Math.PI
                startParameter += 2 * Math.PI
            End If
            ' Both radii grow by the same offset, keeping the centre and axes.
            Return Autodesk.Revit.DB.Ellipse.CreateCurve(Center, radiusX + offset, radiusY + offset, xDirection, yDirection, startParameter, endParameter)
        ElseIf typeC = GetType(Autodesk.Revit.DB.HermiteSpline) Then
            Dim HS1 = TryCast(c, Autodesk.Revit.DB.HermiteSpline)
            ' Each tessellation point is pushed along the in-view perpendicular of the tangent at
            ' that point, and a new Hermite spline is fitted through the moved points.
            Dim tessList = HS1.Tessellate
            Dim tangentList As New List(Of XYZ)
            Dim paramList As New List(Of Double)
            For Each m In tessList
                Dim P = HS1.Project(m).Parameter
                Dim tf = HS1.ComputeDerivatives(P, False)
                Dim toPend1 As Transform = Transform.CreateRotationAtPoint(av.ViewDirection, Math.PI / 2, XYZ.Zero)
                toPend1.Origin = XYZ.Zero
                Dim preBuffer As XYZ = toPend1.OfPoint(tf.BasisX).Normalize().Multiply(offset)
                Dim nPoint As XYZ = HS1.Project(m).XYZPoint.Add(preBuffer)
                tangentList.Add(nPoint)
                paramList.Add(1)
            Next

            Return Autodesk.Revit.DB.HermiteSpline.Create(tangentList, False)
        ElseIf typeC = GetType(Autodesk.Revit.DB.NurbSpline) Then
            Dim HS1 = TryCast(c, Autodesk.Revit.DB.NurbSpline)
            ' Same point-pushing method as the Hermite branch; the result is a HermiteSpline, not
            ' a NurbSpline.
            Dim tessList = HS1.Tessellate
            Dim tangentList As New List(Of XYZ)
            Dim paramList As New List(Of Double)
            For Each m In tessList
                Dim P = HS1.Project(m).Parameter
                Dim tf = HS1.ComputeDerivatives(P, False)
                Dim toPend1 As Transform = Transform.CreateRotationAtPoint(av.ViewDirection, Math.PI / 2, XYZ.Zero)
                toPend1.Origin = XYZ.Zero
                Dim preBuffer As XYZ = toPend1.OfPoint(tf.BasisX).Normalize().Multiply(offset)
                Dim nPoint As XYZ = HS1.Project(m).XYZPoint.Add(preBuffer)
                tangentList.Add(nPoint)
                paramList.Add(1)
            Next

            Return Autodesk.Revit.DB.HermiteSpline.Create(tangentList, False)
        ElseIf typeC = GetType(Autodesk.Revit.DB.Line) Then
            Dim rarc = TryCast(c, Autodesk.Revit.DB.Line)
            ' A line has a constant direction, so one perpendicular shift moves both of its
            ' endpoints.
            Dim locD = rarc.ComputeDerivatives(0, True)
            Dim toPend1 As Transform = Transform.CreateRotationAtPoint(av.ViewDirection, Math.PI / 2, XYZ.Zero)
            toPend1.Origin = XYZ.Zero
            Dim preBuffer As XYZ = toPend1.OfPoint(locD.BasisX).Normalize().Multiply(offset)
            Dim startPnt As XYZ = rarc.GetEndPoint(0).Add(preBuffer)
            Dim endPnt As XYZ = rarc.GetEndPoint(1).Add(preBuffer)

            Return Autodesk.Revit.DB.Line.CreateBound(startPnt, endPnt)
        End If
    End Function
    ''' <summary>
    ''' Returns the ids of instances in the active view, of the given category, whose type is one of
    ''' the ids that Symbols returns for fam.
    ''' </summary>
    Private Function getFamiliesInView(ByVal fam As Family,
cat As BuiltInCategory) As List(Of ElementId)
        Dim collector = New FilteredElementCollector(
MYactiveDoc.doc, MYactiveDoc.doc.ActiveView.Id)
        Dim FamTypeId As List(Of ElementId) = Symbols(fam)
        collector.OfClass(GetType(FamilyInstance))
        collector.OfCategory(cat)

        Dim ftids As New List(Of ElementId)
        For Each fi As FamilyInstance In collector
            If FamTypeId.Contains(fi.Symbol.Id) Then ftids.Add(
fi.Id)
        Next
        Return ftids
    End Function
    ''' <summary>
    ''' Returns the detail groups in the active view whose name contains "Fire". groupType is
    ''' cleared and then filled in step, so entry i is the type of group i.
    ''' </summary>
    Private Function getDetailGroupsInView(ByRef groupType As List(Of ElementId)) As List(Of ElementId)
        Dim collector = New FilteredElementCollector(
MYactiveDoc.doc, MYactiveDoc.doc.ActiveView.Id)
        collector.OfCategory(BuiltInCategory.OST_IOSDetailGroups)
        groupType.Clear()
        Dim gids As New List(Of ElementId)
        For Each Gro As Group In collector
            If Gro.Name.Contains("Fire") Then
                gids.Add(Gro.Id)
                groupType.Add(Gro.GroupType.Id)
            End If
        Next
        Return gids
    End Function
    ''' <summary>
    ''' Returns the first type whose name contains the text, ignoring case; it returns Nothing when
    ''' no type matches.
    ''' </summary>
    Private Function getSymbol(ftypes As List(Of ElementId), nameContains As String) As FamilySymbol
        nameContains = nameContains.ToLower
        For Each ftype In ftypes
            Dim fSymbol = CType(myGetElement(ftype, Nothing), FamilySymbol)
            If fSymbol.Name.ToLower.Contains(nameContains) Then
                Return fSymbol
            End If
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' The field order and sizes follow the GDI KERNINGPAIR layout: two 16-bit character codes,
    ''' then a 32-bit kerning amount.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)>
    Public Structure KERNINGPAIR
        Public First As Short
        Public Second As Short
        Public KernAmount As Integer
    End Structure
    ''' <summary>
    ''' Called once with a count of 0 and no buffer to get the pair count, then again with an array
    ''' of that size. SizeParamIndex tells the marshaller that nPairs is the array length.
    ''' </summary>
    <DllImport("gdi32.dll", SetLastError:=True, EntryPoint:="GetKerningPairs")>
    Public Shared Function GetKerningPairs(ByVal hdc As IntPtr,
ByVal nPairs As Integer, <Out, MarshalAs(UnmanagedType.LPArray, SizeParamIndex:=1)> ByVal pairs() As KERNINGPAIR) As Integer
    End Function
    <DllImport("gdi32.dll")>
    Private Shared Function DeleteObject(ByVal hObject As IntPtr) As Boolean
    End Function
    <DllImport("gdi32.dll")>
    Private Shared Function SelectObject(ByVal hdc As IntPtr,
ByVal hObject As IntPtr) As IntPtr
    End Function
    ''' <summary>
    ''' Reads the kerning table of a font through a screen device context. hPrevFont holds the
    ''' handle made by ToHfont, and hFont holds the font that SelectObject displaced. In the Finally
    ''' block, the displaced font is selected back in before the created handle is deleted, because
    ''' a GDI object still selected into a context must not be deleted.
    ''' </summary>
    Public Shared Function GetKerningPairs(ByVal font As Font
                             ) As IList(Of KERNINGPAIR)

        Using g = Graphics.FromHwnd(IntPtr.Zero)
            g.PageUnit = GraphicsUnit.Inch
            Dim hDC = g.GetHdc
            Dim hPrevFont = font.ToHfont()
            Dim hFont = SelectObject(hDC, hPrevFont)
            Try
                ' The first call with no buffer returns the pair count. Zero pairs, as for
                ' failure, gives an empty list.
                Dim size = GetKerningPairs(hDC, 0,
                 Nothing)
                If size <= 0 Then Return New KERNINGPAIR() {}

                Dim kerningPairs =
  New KERNINGPAIR(size - 1) {}
                size = GetKerningPairs(hDC, size,
   kerningPairs)
                Return kerningPairs
            Finally
                hFont = SelectObject(hDC, hFont)
                DeleteObject(hPrevFont)
            End Try
        End Using
    End Function
    ''' <summary>
    ''' Scans the pairs in order and returns the amount of the first pair whose codes match Asc of
    ''' each string, where Asc reads only the first character. It returns 0 when no pair matches.
    ''' </summary>
    Private Shared Function findKernValue(ByVal a As String,
                                   ByVal b As String,
                                   ByVal pairs As IList(Of KERNINGPAIR)) As Double

        Dim kernPair As KERNINGPAIR
        For n As Integer = 0 To pairs.Count - 1
            kernPair = pairs(n)
            If kernPair.First = Asc(a) And kernPair.Second = Asc(b) Then
                Return kernPair.KernAmount
            End If
        Next
        Return 0
    End Function
End Class
