' Draws wall-finish tape in a plan view. For each room boundary segment it takes a label value
' built from the materials of the bounding wall face and places annotation families along the
' offset boundary: one line-based instance for straight segments, and a detail curve plus rotated
' point labels for curved ones. It can later delete that tape, or recheck and retype it. Execute
' fills the shared fields and calls RunMain, which repeats a modal form and dispatches on the
' button that closed it. Each placed instance records a face back-reference in EleId and a
' type{parameter{value marker in ElePars, and the update path parses both to find the wall face
' again and compare values. New family types are added by editing the family document, so
' createNewLineType and createNewPointType end the open transaction before addTypeToFamily and
' start a new one after it.
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.DB.Events
Imports Autodesk.Revit.DB.ExtensibleStorage
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Events
Imports System.IO
Imports System.Windows
Imports System.Windows.Automation.Peers
Imports Autodesk.Revit.DB.Structure
''' <summary>
''' Manual transaction mode means Revit opens no transaction for the command, so every model change
''' below sits between the code's own transStart/initTrans and transStop calls. Editing a family in
''' addTypeToFamily needs those transactions closed first.
''' </summary>
<TransactionAttribute(TransactionMode.Manual), JournalingAttribute(JournalingMode.NoCommandData)>
Public Class wallFinishesTape
    Implements IExternalCommand
    ''' <summary>
    ''' Execute sets mdoc and app on every run before RunMain starts; RunMain uses mdoc.Document
    ''' when it loads the tape families.
    ''' </summary>
    Public Shared mdoc As UIDocument
    Public Shared app As Autodesk.Revit.ApplicationServices.Application
    Public Shared commandData As ExternalCommandData
    ''' <summary>
    ''' Name of the material parameter whose value labels the tape. RunMain resets it to Mark, or to
    ''' Keynote when that box is ticked, on every pass. The update path overwrites it from each
    ''' element's ElePars marker, so after an update its value is whatever the last processed
    ''' element carried.
    ''' </summary>
    Public Shared parToUse As String = "Mark"
    ''' <summary>
    ''' Prefix joined to parToUse: "Material-" &amp; "Mark" gives "Material-Mark", the stem of every
    ''' tape type name ("Material-Mark-" &amp; value), line-style search, group name and subcategory
    ''' filter. Like parToUse, it is reset each pass and rewritten from ElePars markers during
    ''' updates.
    ''' </summary>
    Public Shared parType As String = "Material-" '  "Material-"  or "Wall Layers-" or "Wall Layer Group-"
    Public Shared isInstance As Boolean = False
    ''' <summary>
    ''' Instance parameter that holds the wallVal string from wallMatfromRoomBoundary. The update
    ''' path splits it on { and reads it as element id{face number, or element id{face number{link
    ''' title text.
    ''' </summary>
    Public Shared famEidPar As String = "EleId"
    ''' <summary>
    ''' Instance parameter holding a marker such as Material{Mark{W1 (type, parameter, value). It is
    ''' written at placement and read back during updates to restore parType and parToUse and to
    ''' compare the stored value with a fresh one.
    ''' </summary>
    Public Shared wallTapePar As String = "ElePars"
    ''' <summary>
    ''' Execute sets app and mdoc and calls myDocInit and the license check before RunMain, so the
    ''' shared helpers have a document to work on. transStop(True) runs after RunMain whichever way
    ''' RunMain returned, and Succeeded is reported even when RunMain ended early with a message.
    ''' </summary>
    Public Function Execute(ByVal commandData As Autodesk.Revit.UI.ExternalCommandData, ByRef message As String, ByVal elements As Autodesk.Revit.DB.ElementSet) As Autodesk.Revit.UI.Result Implements Autodesk.Revit.UI.IExternalCommand.Execute

        app = commandData.Application.Application
        mdoc = commandData.Application.ActiveUIDocument
        myDocInit(commandData)
        timedLicenseCheck.regularCheckLicense()
        RunMain()
        transStop(True)
        Return Autodesk.Revit.UI.Result.Succeeded
    End Function
    ''' <summary>
    ''' Turns on, in the given view, the subcategories of the named category whose names contain
    ''' subcatWild (case-insensitive). It also turns on the category itself when it is hidden and
    ''' makeVisible is True. It returns one line per change, each as name{message, an empty string
    ''' when nothing changed, and Nothing when getCat finds no category. A hidden category with
    ''' makeVisible False is left alone, subcategories included. Setting visibility changes the
    ''' view, so callers invoke it inside an open transaction.
    ''' </summary>
    Public Shared Function showCategory(catName As String, view As View, Optional subcatWild As String = Nothing,
                                        Optional makeVisible As Boolean = False) As String
        Dim cat As Category = getCat(catName)
        If cat Is Nothing Then Return Nothing
        Dim results As String = ""
        If cat.Visible(view) Then
            ' Example: subcatWild Material-Mark turns on a hidden subcategory named
            ' Material-Mark-W1 and leaves all others as they were. A Nothing subcatWild skips the
            ' subcategory pass.
            If subcatWild IsNot Nothing And cat.SubCategories IsNot Nothing Then
                For Each scat As Category In cat.SubCategories
                    ' Only subcategories that allow visibility control in this view and are
                    ' currently hidden get switched on and logged, so already-visible ones add no
                    ' log line.
                    If scat.Name.ToLower.Contains(subcatWild.ToLower) And scat.AllowsVisibilityControl(view) Then
                        If Not scat.Visible(view) Then
                            scat.Visible(view) = True
                            ' The { splits each log line into the two columns matching the
                            ' Category{Operation header that callers pass to advancedErrorlogbox.
                            results = results & scat.Name & "{Sub Category of " & cat.Name & " made visible" & vbCrLf
                        End If
                    End If
                Next
            End If
        Else
            ' A hidden category is changed only on request; the category goes on first, then the
            ' same subcategory pass as above runs on its matching children.
            If makeVisible Then
                cat.Visible(view) = True
                results = results & cat.Name & "{Made visible" & vbCrLf
                If subcatWild IsNot Nothing And cat.SubCategories IsNot Nothing Then
                    For Each scat As Category In cat.SubCategories
                        If scat.Name.ToLower.Contains(subcatWild.ToLower) And scat.AllowsVisibilityControl(view) Then
                            If Not scat.Visible(view) Then
                                scat.Visible(view) = True
                                results = results & scat.Name & "{Sub Category of " & cat.Name & " made visible" & vbCrLf
                            End If
                        End If
                    Next
                End If
            End If
        End If
        Return results
    End Function
    ''' <summary>
    ''' Drives the whole tool. It checks that the active view is a plan, makes sure the view has a
    ''' sketch plane so Zval is known, then repeats the form until it returns something other than
    ''' OK. Each pass reads the offset and options, finds or loads both tape families, adds the
    ''' EleId and ElePars parameters, and branches on the button that closed the form. Tagging all
    ''' rooms returns after one run, Delete and the update buttons go back to the form, and an
    ''' unknown button ends the loop.
    ''' </summary>
    Public Sub RunMain()
        setActiveView()
        Dim aView As View = doc.ActiveView
        Dim isPlanView As Boolean = False
        ' Any view type whose enum name contains lan passes, for example FloorPlan, CeilingPlan,
        ' AreaPlan or EngineeringPlan. Every other view shows the message and ends the command.
        If aView.ViewType.ToString.Contains("lan") Then
            isPlanView = True
        Else
            MsgBox("You can apply wall finishes tape to rooms in plan views")
            Return
        End If
        Dim Zval As Double = 0.0
        ' Zval is the height given to both ends of straight tape lines. It comes from the view's
        ' sketch plane, and a view without one first gets a sketch plane created in its own short
        ' transaction.
        If aView.SketchPlane IsNot Nothing Then
            Zval = aView.SketchPlane.GetPlane.Origin.Z
        Else
            transStart("Create Sketchplane")
            ' The level elevation sets Zval first, but Zval is read again from the new sketch
            ' plane's origin once that plane is assigned, so the plane decides the final value.
            Dim levelName As String = GetSetParVal(aView, "Associated Level", "NotSet")
            Zval = getSetLevel(levelName, doc).Elevation
            ' The plane uses the view direction as its normal and the view origin as its point. It
            ' becomes the active view's work plane and is shown.
            Dim viewPlane As Plane = Plane.CreateByNormalAndOrigin(aView.ViewDirection, aView.Origin)
            Dim skplane As SketchPlane = SketchPlane.Create(doc, viewPlane)
            uidoc.ActiveView.SketchPlane = skplane
            uidoc.ActiveView.ShowActiveWorkPlane()
            Zval = uidoc.ActiveView.SketchPlane.GetPlane.Origin.Z
            transStop()
        End If
        'end of selecting sketchplane on plan level
        If Not isPlanView Then
            MsgBox("ZentaDex Finish taping only handles plan views.")
            Return
        End If
        initTrans(True)
        Dim mform As New wallFinishesTapeForm
        ' Each handled action ends with Continue Do or by falling through, which shows the form
        ' again. Any dialog result other than OK ends the loop.
        Do Until mform.ShowDialog <> System.Windows.Forms.DialogResult.OK
            ' unitsProjtoNative converts the typed offset from project units to internal units
            ' (feet). Values above 4.0, that is more than 4 feet, ask for confirmation, and any
            ' answer but Yes shows the form again.
            Dim offset As Double = unitsProjtoNative(mform.tbOffset.Text)
            If offset > 4.0 Then
                Dim res As MsgBoxResult = MsgBox("You seem to have a large offset. Is this what you want, or are your units off? Proceed?", vbYesNo)
                If MsgBoxResult.Yes <> res Then Continue Do
            End If
            Dim lineTapeName As String = "line_based_text"
            Dim pointTapeName As String = "textAtPt"
            ' With Multi ticked, the line family is line_based_text-multiline. addTypeToFamily
            ' gives each new type of that family its own subcategory and visibility switch,
            ' because that step runs only for family paths containing multi.
            If mform.cbMulti.Checked Then
                lineTapeName = lineTapeName & "-multiline"
            End If
            Dim linefam As Family = getFamilybyName(lineTapeName)
            Dim ptFam As Family = getFamilybyName(pointTapeName)
            ' Reset on every pass because the update branch overwrites these shared fields from
            ' the markers of the elements it processes.
            parToUse = "Mark"
            parType = "Material-"
            If mform.cbKeynote.Checked Then
                parToUse = "Keynote"
            End If
            ' If either family is missing, Delete has nothing to remove and the form returns.
            ' Otherwise the user may load the missing .rfa files from the families folder under
            ' Command.arInstall, after which the tape categories and their matching subcategories
            ' are forced visible in this view and the changes are logged.
            If linefam Is Nothing Or ptFam Is Nothing Then
                ' ActiveControl, the control focused when the form closed, stands for the pressed
                ' button here and in the Select below.
                If mform.ActiveControl.Equals(mform.cmdDelete) Then
                    MsgBox("Nothing to delete. Consider changing the 'Multi' checkbox value.")
                    Continue Do
                End If
                Dim res As MsgBoxResult = MsgBox("Load the default families '" & lineTapeName & "' and '" & pointTapeName & "' families?", vbYesNo)
                If MsgBoxResult.Yes <> res Then Continue Do
                transStart("Wall Tape - LoadFamilies")
                ' LoadFamily hands the loaded family back through its ByRef argument, so a family
                ' whose file could not be loaded stays Nothing, and the check that follows ends
                ' the routine.
                If linefam Is Nothing Then mdoc.Document.LoadFamily(Command.arInstall & "families\" & lineTapeName & ".rfa", linefam)
                If ptFam Is Nothing Then mdoc.Document.LoadFamily(Command.arInstall & "families\" & pointTapeName & ".rfa", ptFam)
                Dim res2 As String = showCategory("Detail Items", aView, parType & parToUse, True) &
                                     showCategory("Generic Models", aView, parType & parToUse, True) &
                                     showCategory("Lines", aView, parType & parToUse, True) &
                                     showCategory("Generic Annotations", aView, parType & parToUse, True)
                advancedErrorlogbox(res2, "Category Visibility Changed", , , vbCrLf, "Category{Operation", , "WALL FINISH TAPE")
                transStop()
            End If
            'Get or load Point Based Symbol
            If linefam Is Nothing Or ptFam Is Nothing Then
                MsgBox("Unable to load either " & lineTapeName & " or " & pointTapeName & ". These should be in " & Command.arInstall & "families\. Routine aborted.")
                Return
            End If
            'Add Extension Creation Paramters to Families
            addProjectParameterToFamilyForge(linefam, famEidPar, GroupTypeId.Text, SpecTypeId.String.Text, True, "")
            addProjectParameterToFamilyForge(ptFam, famEidPar, GroupTypeId.Text, SpecTypeId.String.Text, True, "")
            addProjectParameterToFamilyForge(linefam, wallTapePar, GroupTypeId.Text, SpecTypeId.String.Text, True, "")
            addProjectParameterToFamilyForge(ptFam, wallTapePar, GroupTypeId.Text, SpecTypeId.String.Text, True, "")
            Dim fsyms As List(Of FamilySymbol) = getFamilySymbolSet(linefam)
            ' graphStyles starts as the line styles matching parType & parToUse, for example
            ' Material-Mark. While segments are taped with Multi off, it may be replaced by the
            ' -generic styles, and it can be refreshed by the create-type helpers.
            Dim graphStyles As List(Of GraphicsStyle) = getLineStyles(parType & parToUse, , True, , CategoryType.AnalyticalModel)
            Dim result As Windows.Forms.Button = mform.ActiveControl
            Select Case result.Name
                ' cmdTag sets oneDoor so that rooms are picked one at a time. cmdTagAll and
                ' cmdDelete first remove the view's existing tape through deleteExistingTape,
                ' which asks for confirmation only for cmdTagAll. Cancel, or the Delete button
                ' once its deletion is done, goes back to the form.
                Case mform.cmdTagAll.Name, mform.cmdTag.Name, mform.cmdDelete.Name 'removes tape and replaces it with a text note
                    Dim oneDoor As Boolean = False
                    If result.Name = mform.cmdTag.Name Then
                        oneDoor = True
                    Else
                        Dim ires As MsgBoxResult = deleteExistingTape(linefam, Not mform.ActiveControl.Equals(mform.cmdDelete), parType & parToUse)
                        If MsgBoxResult.Cancel = ires Then Continue Do
                        If result.Name = mform.cmdDelete.Name Then Continue Do
                    End If

                    If Not isPlanView Then
                        Dim sectionView As ViewSection = aView
                        Dim llbox As New BoundingBoxXYZ
                        llbox.Min = aView.CropBox.Min
                        llbox.Max = aView.CropBox.Max
                        Dim p0 As XYZ = aView.CropBox.Transform.OfPoint(New XYZ(aView.CropBox.Min.X, aView.CropBox.Min.Y, 0.01))
                        Dim p1 As XYZ = aView.CropBox.Transform.OfPoint(aView.CropBox.Max)
                        Dim ptUR As XYZ = New XYZ(aView.Outline.Max.U, aView.Outline.Max.V, 0)
                        Dim ptLL As XYZ = New XYZ(aView.Outline.Min.U, aView.Outline.Min.V, 0)
                        Dim filter As BoundingBoxIntersectsFilter = New BoundingBoxIntersectsFilter(New Outline(New XYZ(Math.Min(p0.X, p1.X), Math.Min(p0.Y, p1.Y), Math.Min(p0.Z, p1.Z)), New XYZ(Math.Max(p0.X, p1.X), Math.Max(p0.Y, p1.Y), Math.Max(p0.Z, p1.Z))))
                        Dim fvalZmin As Double = Math.Min(p0.Z, p1.Z)
                        Dim fvalZmax As Double = Math.Max(p0.Z, p1.Z)
                    End If
                    ' Tape categories and subcategories are made visible inside the placement
                    ' transaction, so new tape is not hidden in the view, and any change is
                    ' logged.
                    transStart("Wall Tape - Place")
                    Dim res2 As String = showCategory("Detail Items", aView, parType & parToUse, True) &
                                         showCategory("Generic Models", aView, parType & parToUse, True) &
                                         showCategory("Lines", aView, parType & parToUse, True) &
                                         showCategory("Generic Annotations", aView, parType & parToUse, True)
                    advancedErrorlogbox(res2, "Category Visibility Changed", , , vbCrLf, "Category{Operation", , "WALL FINISH TAPE")
                    Dim els As New List(Of Element)
                    Dim rm As Room = Nothing
                    Dim rmRef As Reference
                    Dim refsUsed As New List(Of Reference)
                    Dim includeLinkedRooms As Boolean = mform.cbIncLinks.Checked
' oneDoor mode comes back here after each room to pick the next one. If pickARoom throws, the
' transaction is ended and the form is shown again. A pick that yields no reference ends the form
' loop altogether.
again:
                    If oneDoor Then
                        Try
                            els.Clear()
                            refsUsed.Clear()
                            rm = pickARoom("Pick a room or linked document", rmRef, includeLinkedRooms)
                        Catch ex As Exception
                            transStop(True)
                            Continue Do
                        End Try
                        If rmRef Is Nothing Then Exit Do
                        ' Each picked room gets its own Tape Room transaction. The previous one is
                        ' ended first, so each room's work is closed before the next pick.
                        transStop(True)
                        transStart("Tape Room")
                        If rm IsNot Nothing Then els.Add(rm)
                        If rmRef Is Nothing Then
                            'nothing to be done
                        Else
                            refsUsed.Add(rmRef)
                        End If
                    Else
                        ' For all rooms, refsUsed is handed to roomData.getrooms, which can
                        ' include rooms from linked models when that box is ticked. The loop below
                        ' walks refsUsed, not els.
                        els = New FilteredElementCollector(doc, doc.ActiveView.Id).OfCategory(BuiltInCategory.OST_Rooms).ToElements 'hard coded rooms
                        roomData.getrooms(doc, True, setActiveView(), , includeLinkedRooms, True, refsUsed)
                    End If
                    Dim logMsg As String = ""
                    Dim lineTapedElements As New List(Of FamilyInstance)
                    ' myGetElement returns the room and its owning document. A room reached
                    ' through a link has its boundary moved into host coordinates by the link
                    ' instance's total transform, while a host room keeps the identity transform.
                    For Each rmRefP As Reference In refsUsed
                        Dim hDoc As Document = Nothing
                        Dim arm As Autodesk.Revit.DB.Architecture.Room = myGetElement(rmRefP, hDoc)
                        Dim rmLink As RevitLinkInstance = myGetLinkInstance(rmRefP)
                        Dim tfRoom As Transform = Transform.Identity
                        If rmLink IsNot Nothing Then tfRoom = rmLink.GetTotalTransform
                        'end of get transform of link
                        Dim aSegOptions As New SpatialElementBoundaryOptions
                        ' Boundaries are taken at the finish face, so segments follow the wall
                        ' surfaces. Rooms whose boundary list is Nothing or empty produce no tape.
                        aSegOptions.SpatialElementBoundaryLocation = SpatialElementBoundaryLocation.Finish
                        If arm.GetBoundarySegments(aSegOptions) Is Nothing Then GoTo nextrm
                        If arm.GetBoundarySegments(aSegOptions).Count = 0 Then GoTo nextrm
                        Dim roomsegWalls As New SortedList(Of String, Double)
                        ' sumVals keeps the no-codes line only until a segment of the room reaches
                        ' the type lookup; that segment clears it. sumVals is appended to the log
                        ' after each boundary loop, so once cleared it adds nothing.
                        Dim sumVals As String = arm.Number & " - " & arm.Name & "{" & "No Wall Finish Codes Found}"
                        ' j walks the room's boundary loops and J2 the segments of each loop. Each
                        ' segment is handled on its own, so a room can carry several tape values.
                        For j As Integer = 0 To arm.GetBoundarySegments(aSegOptions).Count - 1
                            For J2 As Integer = 0 To arm.GetBoundarySegments(aSegOptions)(j).Count - 1
                                Dim loop1 As BoundarySegment = arm.GetBoundarySegments(aSegOptions)(j).Item(J2)

                                ' The segment is moved by tfRoom and then offset by the form's
                                ' offset, so the tape sits away from the wall face. Offset curves
                                ' shorter than 1 foot are skipped.
                                Dim crv1 As Curve = textOnCurve.offsetCurve(loop1.GetCurve.CreateTransformed(tfRoom), offset, False)
                                If crv1.Length < 1 Then GoTo nextFinish
                                Dim wallVal As String = ""
                                ' wallMatfromRoomBoundary, given parToUse and the tbSep separator,
                                ' returns the label text for the wall face behind this segment and
                                ' fills wallVal with the back-reference stored later in EleId.
                                ' With Skip Split ticked, a value containing the separator, such
                                ' as W1/W2 with separator /, gets no tape.
                                Dim newStr As String = faceUtils.wallMatfromRoomBoundary(loop1, parToUse, , mform.tbSep.Text, wallVal, rmRefP)
                                If String.IsNullOrWhiteSpace(newStr) Then GoTo nextFinish
                                If newStr.Contains(mform.tbSep.Text) And mform.cbSkipSplit.Checked Then GoTo nextFinish
                                sumVals = ""
                                ' Type names follow parType & parToUse & "-" & value, for example
                                ' Material-Mark-W1. getSymbol matches them exactly and without
                                ' regard to case.
                                Dim fsym As FamilySymbol = getSymbol(fsyms, parType & parToUse & "-" & newStr, True)
                                Dim textVal As String = newStr
                                ' With Create ticked, missing line and point types are added to
                                ' the families. createNewLineType may ask for the line text (and,
                                ' in the multi family, a colour) and passes the final text back
                                ' through textVal, which then becomes the point type's text.
                                If fsym Is Nothing Then
                                    If mform.cbCreate.Checked Then
                                        createNewLineType(parType, parToUse, newStr, linefam, graphStyles, lineTapeName, fsyms, fsym, textVal)
                                    End If
                                End If
                                Dim ptType As FamilySymbol = getFamilybyNameandType(pointTapeName, parType & parToUse & "-" & newStr, , True)
                                If ptType Is Nothing And mform.cbCreate.Checked Then
                                    createNewPointType(parType, parToUse, newStr, ptFam, graphStyles, pointTapeName, fsyms, ptType, textVal)
                                End If
                                ' The point type is activated before any instance of it is placed,
                                ' because NewFamilyInstance needs an active symbol.
                                If ptType IsNot Nothing Then myActivate(ptType)

                                ' Line style choice: with Multi ticked, the first style whose name
                                ' contains Material-Mark-value (lowercased) wins. With Multi off,
                                ' graphStyles is replaced by the -generic styles, and later
                                ' segments start from that list too. With no match, graphStyle
                                ' keeps the first entry of the list as it stood before that
                                ' replacement, or stays Nothing when the list was empty, and the
                                ' miss is logged.
                                Dim lineFound As Boolean = False
                                Dim graphStyle As GraphicsStyle
                                If graphStyles.Count > 0 Then graphStyle = graphStyles(0)
                                Dim lineName As String = parType & parToUse & "-" & newStr.ToLower
                                If Not mform.cbMulti.Checked Then
                                    lineName = "-generic"
                                    graphStyles = getLineStyles(lineName, , True, , CategoryType.AnalyticalModel)
                                End If
                                If graphStyles.Count > 0 Then
                                    For Each gs In graphStyles
                                        If gs.Name.ToLower.Contains(lineName.ToLower) Then
                                            lineFound = True
                                            graphStyle = gs
                                            GoTo gotGs
                                        End If
                                    Next
                                End If
gotGs:
                                If Not lineFound Then
                                    logMsg = logMsg & "No matching 'LINE STYLE' in PROJECT for " & parToUse & " value """ & lineName & """}"
                                End If
                                If String.IsNullOrWhiteSpace(newStr) Then
                                    GoTo nextFinish
                                End If

                                ' Curved tape (arcs, ellipses, Hermite and NURBS splines) becomes
                                ' detail curves plus rotated point labels gathered in a group. A
                                ' straight line becomes one line-based family instance. Any other
                                ' curve type gets no tape.
                                Select Case crv1.GetType
                                    Case GetType(Arc), GetType(Ellipse), GetType(HermiteSpline), GetType(NurbSpline)
                                        ' Curved tape needs a point type for its labels; without
                                        ' one the segment is only logged.
                                        If ptType Is Nothing Then
                                            logMsg = logMsg & "No matching 'TYPE' in '" & pointTapeName & "' for " & parType & parToUse & " value """ & newStr & """}"
                                            GoTo nextFinish
                                        End If
                                        Dim dCurveElementIds As New List(Of ElementId)

                                        ' A sub-transaction creates a trial detail curve and rolls
                                        ' it back, only to learn whether the view accepts crv1 as
                                        ' one curve. If the trial returned Nothing, the real curve
                                        ' is instead drawn as straight pieces between tessellation
                                        ' points, and this is logged.
                                        Dim subtr1 As New SubTransaction(doc)
                                        Dim err As Boolean = False
                                        subtr1.Start()
                                        Using tmpel As DetailCurve = doc.Create.NewDetailCurve(doc.ActiveView, crv1)
                                            If tmpel Is Nothing Then err = True
                                        End Using
                                        subtr1.RollBack()
                                        If Not err Then
                                            Dim el As DetailCurve = doc.Create.NewDetailCurve(doc.ActiveView, crv1)
                                            If graphStyle IsNot Nothing Then
                                                el.LineStyle = graphStyle
                                            End If
                                            dCurveElementIds.Add(el.Id)
                                        Else
                                            Dim dccurves As List(Of DetailCurve) = curveaslines(crv1, graphStyle)
                                            For Each dc In dccurves
                                                dCurveElementIds.Add(dc.Id)
                                            Next
                                            logMsg = logMsg & "Unable to handle one of the room boundaries" & vbCrLf

                                        End If
                                        Dim crv1P0 As XYZ = crv1.GetEndPoint(0)
                                        Dim crv1P1 As XYZ = crv1.GetEndPoint(1)
                                        Dim languc As Double = crv1.ApproximateLength
                                        GetSetParVal(getSymbol(fsyms, parType & parToUse & "-" & newStr, True), "Line Text", "NotSet")
                                        ' Curves with an approximate length under 3 feet get one
                                        ' label at the middle of the normalized parameter range
                                        ' (0.5). Longer curves get labels about every 4 feet.
                                        If languc < 3 Then
                                            Dim mPoint As XYZ = crv1.Evaluate(0.5, True)
                                            Dim fi As FamilyInstance = doc.Create.NewFamilyInstance(mPoint, ptType, doc.ActiveView)

                                            dCurveElementIds.Add(fi.Id)
                                            ' BasisX of the derivative transform is the tangent.
                                            ' Atan2 turns it into an angle between -pi and pi, and
                                            ' angles beyond ±90 degrees are turned by pi so the
                                            ' text never reads upside down. For example, a tangent
                                            ' along -X gives pi, which becomes 0.
                                            Dim fiTrans As Transform = crv1.ComputeDerivatives(0.5, True)
                                            Dim axis As Line = Line.CreateBound(mPoint, New XYZ(mPoint.X, mPoint.Y, mPoint.Z + 10))
                                            Dim rotAng As Double = Math.Atan2(fiTrans.BasisX.Y, fiTrans.BasisX.X)
                                            If rotAng > 0.5 * Math.PI Then rotAng = rotAng - Math.PI 'don't want the family to flip
                                            If rotAng < -0.5 * Math.PI Then rotAng = rotAng + Math.PI 'don't want the family to flip
                                            ' The label is rotated about a vertical axis through
                                            ' its own insertion point, so it turns in place in the
                                            ' plan.
                                            ElementTransformUtils.RotateElement(doc, fi.Id, axis, rotAng)
                                            ' Each label stores wallVal in EleId and a marker such
                                            ' as Material{Mark{W1 in ElePars; trimEnd removes the
                                            ' trailing - of parType.
                                            GetSetParVal(fi, famEidPar, wallVal)
                                            GetSetParVal(fi, wallTapePar, trimEnd(parType, "-") & "{" & parToUse & "{" & newStr) 'put a marker in to make sense of what the element is.
                                        Else 'legth is >3 feet put lines along differently
                                            ' Worked example: languc 10 gives tstep = CInt(2.5) =
                                            ' 2 (VB rounds half to even), a step of 0.5, and
                                            ' labels at t = 0.25 and 0.75, each centred in its
                                            ' half. languc 3 gives tstep 1 and one label at 0.5.
                                            ' The extra 0.0001 on endval keeps the last step from
                                            ' being lost to floating-point error.
                                            Dim tstep As Integer = CInt(languc / 4) 'set spacing to around 4 feet
                                            Dim tempmultiple As Double = 1 / tstep
                                            Dim startVal As Double = tempmultiple / 2
                                            Dim endval As Double = 1 - tempmultiple / 2 + 0.0001
                                            For t As Double = startVal To endval Step tempmultiple
                                                Dim mPoint As XYZ = crv1.Evaluate(t, True)
                                                Dim fi As FamilyInstance = doc.Create.NewFamilyInstance(mPoint, ptType, doc.ActiveView)
                                                dCurveElementIds.Add(fi.Id)
                                                lineTapedElements.Add(fi)
                                                Dim fiTrans As Transform = crv1.ComputeDerivatives(t, True)
                                                Dim thetaradians As Double = Math.Atan2(fiTrans.BasisX.Y, fiTrans.BasisX.X)
                                                If thetaradians > 0.5 * Math.PI Then thetaradians = thetaradians - Math.PI 'don't want the family to flip
                                                If thetaradians < -0.5 * Math.PI Then thetaradians = thetaradians + Math.PI 'don't want the family to flip
                                                Dim axis As Line = Line.CreateBound(mPoint, New XYZ(mPoint.X, mPoint.Y, mPoint.Z + 1))
                                                ElementTransformUtils.RotateElement(doc, fi.Id, axis, thetaradians)
                                                GetSetParVal(fi, famEidPar, wallVal)
                                                GetSetParVal(fi, wallTapePar, trimEnd(parType, "-") & "{" & parToUse & "{" & newStr) 'put a marker in to make sense of what the element is.
                                            Next
                                        End If
                                        ' The detail curves and labels of this segment become one
                                        ' group. Its type is renamed
                                        ' Material-MarkGroup-roomId-groupId; the group id makes
                                        ' the name unique, and the Material-Mark part lets
                                        ' deleteExistingTape find the group by name.
                                        doc.Regenerate()
                                        Dim g As Group = doc.Create.NewGroup(dCurveElementIds)
                                        Dim gt As GroupType = g.GroupType
                                        gt.Name = parType & parToUse & "Group-" & arm.Id.ToString & "-" & g.Id.ToString
                                    Case GetType(Line)
                                        Dim myLine As Line = crv1
                                        Dim crv1P0 As XYZ = myLine.GetEndPoint(0)
                                        Dim crv1P1 As XYZ = myLine.GetEndPoint(1)
                                        ' Both ends are flattened to Zval, so boundaries from
                                        ' links or at other heights land on the view's sketch
                                        ' plane height.
                                        Dim p1 As XYZ = New XYZ(crv1P0.X, crv1P0.Y, Zval)
                                        Dim p2 As XYZ = New XYZ(crv1P1.X, crv1P1.Y, Zval)
                                        Dim newLine As Line
                                        ' Ends are ordered by XYZMath.FindSmallestPoint, so the
                                        ' line, and the text it carries, runs the same way
                                        ' whichever direction the boundary segment had.
                                        If XYZMath.FindSmallestPoint(p1, p2) = 2 Then
                                            newLine = Line.CreateBound(p2, p1)
                                        Else
                                            newLine = Line.CreateBound(p1, p2)
                                        End If
                                        'get symbol
                                        fsym = getSymbol(fsyms, parType & parToUse & "-" & newStr, True)
                                        If fsym IsNot Nothing Then
                                            If Not fsym.IsActive Then fsym.Activate()
                                            Try
                                                ' A line-based instance is placed along newLine in
                                                ' the active view, and each one stores the same
                                                ' EleId back-reference and ElePars marker as the
                                                ' curved labels.
                                                Dim tape As FamilyInstance = doc.Create.NewFamilyInstance(newLine, fsym, doc.ActiveView)
                                                lineTapedElements.Add(tape)
                                                GetSetParVal(tape, famEidPar, wallVal)
                                                GetSetParVal(tape, wallTapePar, trimEnd(parType, "-") & "{" & parToUse & "{" & newStr) 'put a marker in to make sense of what the element is.
                                            Catch ex As Exception
                                                ' An exception whose message mentions work is shown,
                                                ' and the whole command then ends. Any other failure
                                                ' is logged, and taping goes on with the next
                                                ' segment.
                                                If ex.Message.ToLower.Contains("work") Then
                                                    MsgBox(ex.Message)
                                                    transStop(True)
                                                    Return
                                                Else
                                                    logMsg = logMsg & "Unable to create line """ & parType & parToUse & "-" & newStr & """}"
                                                End If
                                            End Try
                                        Else
                                            logMsg = logMsg & "No matching 'TYPE' in '" & lineTapeName & "' for " & parType & parToUse & " value """ & newStr & """}"
                                        End If
                                        doc.Regenerate()
                                End Select
nextFinish:
                            Next
                            logMsg = logMsg & sumVals
                        Next
nextrm:
                    Next
                    ' oneDoor shows this room's log and jumps back to pick another room. The
                    ' all-rooms path ends its transaction, shows a summary with the room count,
                    ' and returns out of RunMain without showing the form again.
                    If oneDoor Then
                        advancedErrorlogbox(logMsg, "Log", , , , , , "WALL FINISH TAPE")
                        GoTo again
                    Else
                        transStop(True)
                    End If
                    ' As in the entries above, } closes each log entry and { splits fields, so the
                    ' room count sits on its own row ahead of the collected messages.
                    logMsg = "Processed " & refsUsed.Count & " rooms.}}" & logMsg
                    advancedErrorlogbox(logMsg, "Missing " & parToUse & " line types", , , , , , "WALL FINISH TAPE", , 1)
                    Return
                ' Update rechecks every tape instance of both families: line instances in Detail
                ' Items first (I = 0), then point labels in Generic Annotations (I = 1), in the
                ' active view or, for Update All, the whole project. Hosted instances are retyped
                ' when their face value changed. Instances whose face value cannot be found again
                ' are deleted when Delete is ticked, or retyped to NA otherwise. Deletions are
                ' gathered in purgeLists and done in one call at the end.
                Case mform.cmdUpdView.Name, mform.cmdUpdAll.Name
                    Dim entireProject As Boolean = False
                    If mform.ActiveControl.Name.Equals(mform.cmdUpdAll.Name) Then entireProject = True
                    Dim purgeLists As ICollection(Of ElementId) = New List(Of ElementId)
                    Dim grouptoRetain As New List(Of ElementId)
                    Dim exceptions As String = ""
                    Dim rvt As Document = doc 'will hold data from selected room file
                    Dim totalChecked As Integer = 0
                    Dim totalCategory As Integer
                    Dim totalRemoved As Integer = 0
                    Dim totalUnknown As Integer = 0
                    ' Each pass opens its own UpdWallTape transaction, and totalCategory counts
                    ' the instances found across both passes.
                    For I As Integer = 0 To 1
                        Dim fitems As New List(Of ElementId)
                        If I = 0 Then
                            fitems = getFamiliesInView(linefam, BuiltInCategory.OST_DetailComponents, entireProject)
                            exceptions = exceptions & "Processing all Wall Finishes Line items}"
                        Else
                            fitems = getFamiliesInView(ptFam, BuiltInCategory.OST_GenericAnnotation, entireProject) 'textnotes
                            exceptions = exceptions & "Processing all Wall Finishes Point items}"
                        End If
                        totalCategory = totalCategory + fitems.Count
                        ' Linked documents are gathered once per pass so that three-part EleId
                        ' values can be matched against their titles.
                        Dim linkDocs As IEnumerable(Of Document) = GetLinkedDocuments(doc, "")
                        transStart("UpdWallTape")
                        For Each eleId As ElementId In fitems
                            Dim el As FamilyInstance = myGetElement(eleId)
                            Dim rvm As Element = Nothing
                            ' Only instances whose name contains material (case-insensitive) are
                            ' examined; the rest are left unchanged.
                            If el.Name.ToLower.Contains("material") Then
                                Dim upDir As String = GetSetParVal(el, famEidPar, "NotSet")
                                Dim iparam() As String = upDir.Split("{"c)
                                ' A two-part EleId such as 12345{3 names an element and a face in
                                ' this document. A three-part one adds text matched against linked
                                ' document titles, and the last title containing it supplies the
                                ' element and rvt. Any other shape, such as NotSet, is queued for
                                ' deletion when Delete is ticked and skipped otherwise.
                                If iparam.GetUpperBound(0) = 1 Then 'Assuming value is there, one {
                                    rvt = doc
                                    rvm = doc.GetElement(New ElementId(CInt(iparam(0))))
                                ElseIf iparam.GetUpperBound(0) = 2 Then
                                    For Each doc2 As Document In linkDocs
                                        If doc2.Title.Contains(iparam(2)) Then
                                            rvm = doc2.GetElement(New ElementId(CInt(iparam(0))))
                                            rvt = doc2
                                        End If
                                    Next
                                Else
                                    'nothing to find here.
                                    If mform.cbDelete.Checked Then
                                        purgeLists.Add(el.Id)
                                        totalRemoved = totalRemoved + 1
                                    End If
                                    Continue For
                                End If
                                If rvm IsNot Nothing Then
                                    Dim wallParams As String = GetSetParVal(el, wallTapePar, "NotSet")
                                    Dim iWallParams() As String = wallParams.Split("{"c)
                                    ' The marker restores parType and parToUse, so the replacement
                                    ' type name uses the same prefix the instance was created
                                    ' with.
                                    If iWallParams.GetUpperBound(0) = 2 AndAlso Not iWallParams(0).Equals("Material") Then Continue For
                                    parType = iWallParams(0) & "-"
                                    parToUse = iWallParams(1)
                                    Dim currValue As String = iWallParams(2)
                                    ' The wall face is fetched again by element and face number. A
                                    ' missing face leaves the instance unchanged.
                                    Dim rmvGeom As List(Of Face) = faceUtils.getFacesByElement_and_FaceNo(rvm, iparam(1))
                                    If rmvGeom Is Nothing OrElse rmvGeom.Count <= 0 Then Continue For
                                    Dim matList As List(Of Material) = faceUtils.getMaterialsFromFaces(rmvGeom, rvm)
                                    Dim newStr As String = ""
                                    For Each mm As Material In matList
                                        Dim matParVal As String = getMatParameter(mm.Name, parToUse, rvt)
                                        newStr = newStr & matParVal & mform.tbSep.Text
                                    Next
                                    ' Each material's parToUse value is read from rvt, the
                                    ' document that owns the wall, and the values are joined with
                                    ' tbSep. Trimming with the separator removes the trailing one,
                                    ' so W1/W2/ becomes W1/W2.
                                    If Not String.IsNullOrWhiteSpace(newStr) Then newStr = newStr.Trim(mform.tbSep.Text)
                                    Dim newString2 As String = newStr

                                    If Not String.IsNullOrWhiteSpace(newString2) Then 'something is obviously there
                                        ' An unchanged value leaves the instance alone. A changed
                                        ' one counts in totalChecked and is logged as old{new.
                                        If newString2 = currValue Then
                                            Continue For
                                        Else 'Update graphic to new one
                                            exceptions = exceptions & "Changing item value{" &
                                                        currValue & "{" & newString2 & "}"
                                            totalChecked = totalChecked + 1
                                            ' The empty first branch means work carries on unless
                                            ' the new value is split (contains tbSep) and Skip
                                            ' Split is ticked; in that case it is logged and
                                            ' skipped.
                                            If Not newString2.Contains(mform.tbSep.Text) Or Not mform.cbSkipSplit.Checked Then
                                            Else
                                                exceptions = exceptions & "Skipping split region}"
                                                Continue For
                                            End If
                                            ' Type lookup and creation mirror the placement path.
                                            ' Line instances need a line type and point labels a
                                            ' point type for the new value.
                                            Dim fsym As FamilySymbol = getSymbol(fsyms, parType & parToUse & "-" & newString2, True)
                                            Dim textVal As String = newString2
                                            If fsym Is Nothing Then
                                                If mform.cbCreate.Checked Then
                                                    createNewLineType(parType, parToUse, newString2, linefam, graphStyles, lineTapeName, fsyms, fsym, textVal)
                                                    exceptions = exceptions & "Created new Line Type{" & fsym.Name & "}"
                                                End If
                                            End If
                                            Dim ptType As FamilySymbol = getFamilybyNameandType(pointTapeName, parType & parToUse & "-" & newString2, , True)
                                            If ptType Is Nothing And mform.cbCreate.Checked Then
                                                createNewPointType(parType, parToUse, newString2, ptFam, graphStyles, pointTapeName, fsyms, ptType, textVal)
                                                exceptions = exceptions & "Created new Line Type{" & ptType.Name & "}"
                                            End If
                                            If ptType IsNot Nothing Then myActivate(ptType)
                                            Dim graphStyle As GraphicsStyle
                                            If graphStyles.Count > 0 Then graphStyle = graphStyles(0)
                                            Dim lineName As String = parType & parToUse & "-" & newString2.ToLower
                                            If Not mform.cbMulti.Checked Then
                                                lineName = "-generic"
                                                graphStyles = getLineStyles(lineName, , True, , CategoryType.AnalyticalModel)
                                            End If
                                            If graphStyles.Count > 0 Then
                                                For Each gs In graphStyles
                                                    ' The style name must equal lineName here, while
                                                    ' placement and the NA path accept a name that
                                                    ' merely contains it.
                                                    If gs.Name.ToLower.Equals(lineName.ToLower) Then graphStyle = gs : GoTo gotgs2
                                                Next
                                            End If
gotgs2:
                                            If String.IsNullOrWhiteSpace(newString2) Then Continue For
                                            ' Without a matching type the instance keeps its old
                                            ' type and the miss is logged.
                                            If (I = 0 AndAlso fsym Is Nothing) OrElse (I = 1 AndAlso ptType Is Nothing) Then
                                                exceptions = exceptions & "No matching type{" & parType & parToUse & "-" & newString2 & "}"
                                                Continue For
                                            End If
                                            ' Setting Symbol retypes the instance in place,
                                            ' keeping its position and group membership.
                                            If I = 0 Then 'changing line which is the first item
                                                exceptions = exceptions & "Changing Wall Finishes Tape type{" & el.Symbol.Name & "{" & fsym.Name & "}"
                                                el.Symbol = fsym
                                            Else 'changing Text Symbol
                                                exceptions = exceptions & "Changing Wall Finishes Point type{" & el.Symbol.Name & "{" & ptType.Name & "}"
                                                el.Symbol = ptType
                                                Dim myPoint As XYZ = TryCast(el.Location, LocationPoint).Point
                                                Dim colcrv1 As List(Of Element) = collectorsAR.collectorElemInView(doc.ActiveView.Id).OfCategory(BuiltInCategory.OST_Lines).ToElements
                                                ' For a grouped label, the first line in the active
                                                ' view that belongs to the same group takes the new
                                                ' style. The group is then recorded in
                                                ' grouptoRetain, so later labels of that group
                                                ' neither restyle it again nor queue it for
                                                ' deletion.
                                                If Not el.GroupId.Equals(ElementId.InvalidElementId) Then
                                                    If Not grouptoRetain.Contains(el.GroupId) Then
                                                        For Each crvel As CurveElement In colcrv1
                                                            If crvel.GroupId.Equals(el.GroupId) Then
                                                                crvel.LineStyle = graphStyle
                                                                grouptoRetain.Add(crvel.GroupId)
                                                                Exit For
                                                            End If
                                                        Next
                                                    End If
                                                End If
                                            End If
                                            Continue For
                                        End If
                                    End If
                                End If
                                ' Reached when the face value cannot be found again or comes back
                                ' blank. With Delete ticked the instance is queued. A grouped
                                ' point label whose group is not in grouptoRetain also queues the
                                ' group's first line in the view and the group itself.
                                If mform.cbDelete.Checked Then
                                    Dim wallParams As String = GetSetParVal(el, wallTapePar, "NotSet")
                                    Dim iWallParams() As String = wallParams.Split("{"c)
                                    If iWallParams.GetUpperBound(0) = 2 Then
                                        parType = iWallParams(0) & "-"
                                        parToUse = iWallParams(1)
                                        Dim currValue As String = iWallParams(2)
                                        exceptions = exceptions & "Deleting unhosted item{" & parType & parToUse & "-" & currValue & "}"
                                    End If

                                    purgeLists.Add(el.Id)
                                    If I = 1 AndAlso Not el.GroupId.Equals(ElementId.InvalidElementId) AndAlso Not grouptoRetain.Contains(el.GroupId) Then
                                        Dim colcrv1 As List(Of Element) = collectorsAR.collectorElemInView(doc.ActiveView.Id).OfCategory(BuiltInCategory.OST_Lines).ToElements
                                        For Each crvel As CurveElement In colcrv1
                                            If crvel.GroupId.Equals(el.GroupId) Then
                                                purgeLists.Add(crvel.Id)
                                                purgeLists.Add(el.GroupId)
                                                Exit For
                                            End If
                                        Next
                                    End If
                                Else 'see if lost rooms, trends etc....
                                    ' Without Delete the instance counts in totalUnknown and is
                                    ' retyped to the value NA instead of being removed, so the
                                    ' lost host stays visible on the drawing.
                                    totalUnknown = totalUnknown + 1
                                    Dim wallParams As String = GetSetParVal(el, wallTapePar, "NotSet")
                                    Dim iWallParams() As String = wallParams.Split("{"c)
                                    Dim currValue As String = ""
                                    If iWallParams.GetUpperBound(0) = 2 Then
                                        parType = iWallParams(0) & "-"
                                        parToUse = iWallParams(1)
                                        currValue = iWallParams(2)
                                        exceptions = exceptions & "Setting unhosted item to NA{" & parType & parToUse & "-" & currValue & "}"
                                    End If
                                    If I = 0 Then
                                        ' A missing NA line type is created with red line colour;
                                        ' passing a colour also stops addTypeToFamily from asking
                                        ' for text, so NA is used as is.
                                        Dim fsym As FamilySymbol = getSymbol(fsyms, parType & parToUse & "-NA", True)
                                        Dim textVal As String = "NA"
                                        If fsym Is Nothing Then
                                            createNewLineType(parType, parToUse, "NA", linefam, graphStyles, lineTapeName, fsyms, fsym, textVal, New Autodesk.Revit.DB.Color(255, 0, 0))
                                        End If
                                        If fsym IsNot Nothing Then
                                            myActivate(fsym)
                                            el.Symbol = fsym
                                        End If
                                    Else
                                        ' The point family's type list is read fresh here, because
                                        ' a type created earlier in this loop would be missing
                                        ' from an older list.
                                        Dim ptType As FamilySymbol = getSymbol(getFamilySymbolSet(ptFam), parType & parToUse & "-NA", True)
                                        Dim textVal As String = "NA"
                                        If ptType Is Nothing Then
                                            createNewPointType(parType, parToUse, "NA", ptFam, graphStyles, pointTapeName, getFamilySymbolSet(ptFam), ptType, textVal)
                                        End If
                                        If ptType IsNot Nothing Then
                                            myActivate(ptType)
                                            el.Symbol = ptType
                                        End If
                                        ' A grouped NA label also restyles its group's first line
                                        ' in the view, using the NA style or, with Multi off, the
                                        ' -generic style.
                                        If Not el.GroupId.Equals(ElementId.InvalidElementId) Then
                                            If Not grouptoRetain.Contains(el.GroupId) Then
                                                Dim colcrv1 As List(Of Element) = collectorsAR.collectorElemInView(doc.ActiveView.Id).OfCategory(BuiltInCategory.OST_Lines).ToElements
                                                Dim gstyle1 As GraphicsStyle
                                                If graphStyles.Count > 0 Then
                                                    gstyle1 = graphStyles(0)
                                                End If
                                                Dim lineName As String = parType & parToUse & "-NA"
                                                If Not mform.cbMulti.Checked Then
                                                    lineName = "-generic"
                                                    graphStyles = getLineStyles(lineName, , True, , CategoryType.AnalyticalModel)
                                                End If
                                                If graphStyles.Count > 0 Then
                                                    For Each gs In graphStyles
                                                        If gs.Name.ToLower.Contains(lineName.ToLower) Then gstyle1 = gs : GoTo GotIt
                                                    Next
                                                End If
GotIt:
                                                For Each crvel As CurveElement In colcrv1
                                                    If crvel.GroupId.Equals(el.GroupId) Then
                                                        crvel.LineStyle = gstyle1
                                                        Exit For
                                                    End If
                                                Next
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                    ' All queued ids go to Delete in one call. totalRemoved becomes the number of
                    ' ids Delete reports, which also counts elements removed along with them.
                    If purgeLists.Count > 0 Then totalRemoved = doc.Delete(purgeLists).Count
                    doc.Regenerate()
                    ' The update log is shown before the transaction is ended with
                    ' transStop(True).
                    advancedErrorlogbox(exceptions, "Update Log", , , , "Inf1{Inf2{Inf3", , "WALL FINISH TAPE", , 2)
                    transStop(True)
                Case Else
                    Exit Do
            End Select
        Loop
    End Sub

    ''' <summary>
    ''' Adds a type named parType &amp; parToUse &amp; "-" &amp; fr to the point family, with
    ''' textval as its Line Text and no prompt. The open transaction is ended before addTypeToFamily
    ''' edits the family and a new one is started afterwards, so callers find themselves in a
    ''' different transaction. The family is fetched again by name after the reload, gslist is
    ''' refreshed, and ptFam and ptfamsym are handed back through ByRef, with the new type
    ''' activated.
    ''' </summary>
    Public Shared Function createNewPointType(partype As String, partouse As String, ByRef fr As String,
                                              ByRef ptFam As Family, ByRef gslist As List(Of GraphicsStyle),
                                              ByRef ptFamName As String,
                                              ByRef fsymset As List(Of FamilySymbol),
                                              ByRef ptfamsym As FamilySymbol, textval As String) As Boolean
        transStop()
        addTypeToFamily(ptFam, partype & partouse & "-" & fr, textval, False)
        transStart("Wall Tape - Created Type")
        gslist = getLineStyles(partype & partouse, , True, , CategoryType.AnalyticalModel)
        ptFam = getFamilybyName(ptFamName)
        ptfamsym = getSymbol(getFamilySymbolSet(ptFam), partype & partouse & "-" & fr, True)
        myActivate(ptfamsym)
    End Function
    ''' <summary>
    ''' Same steps as createNewPointType, for the line family. addTypeToFamily asks for the line
    ''' text only when rgb is Nothing, and the text it settles on comes back in textval. fsymset is
    ''' ByRef, so the caller's type list is replaced by the refreshed one and later getSymbol calls
    ''' on it find the new type.
    ''' </summary>
    Public Shared Function createNewLineType(partype As String, partouse As String, ByRef fr As String, ByRef linefam As Family, ByRef gslist As List(Of GraphicsStyle),
                                             ByRef linefamname As String, ByRef fsymset As List(Of FamilySymbol), ByRef famsym As FamilySymbol,
                                             ByRef textval As String, Optional rgb As Autodesk.Revit.DB.Color = Nothing) As Boolean
        transStop()
        textval = addTypeToFamily(linefam, partype & partouse & "-" & fr, fr, rgb Is Nothing, rgb)
        transStart("Wall Tape - Created Type")
        gslist = getLineStyles(partype & partouse, , True, , CategoryType.AnalyticalModel)
        linefam = getFamilybyName(linefamname)
        fsymset = getFamilySymbolSet(linefam)
        famsym = getSymbol(fsymset, partype & partouse & "-" & fr, True)
        myActivate(famsym)
    End Function

    ''' <summary>
    ''' Fallback for curves the view will not take as one detail curve. Tessellate gives points
    ''' along the curve, and each consecutive pair becomes a straight detail line, so n points give
    ''' n - 1 lines, each styled with gs when gs is not Nothing.
    ''' </summary>
    Public Shared Function curveaslines(ByVal c As Curve, ByVal gs As GraphicsStyle) As List(Of DetailCurve)
        Dim pts As List(Of XYZ) = c.Tessellate
        Dim curves As New List(Of DetailCurve)
        For k As Integer = 0 To pts.Count - 2
            Dim curve As DetailCurve = drawLine(pts.Item(k), pts.Item(k + 1))

            curves.Add(curve)
            If gs IsNot Nothing Then
                curve.LineStyle = gs
            End If
        Next
        Return curves
    End Function

    ''' <summary>
    ''' Draws a bound line in the active view of doc. Line.CreateBound rejects points that are too
    ''' close together, so zero-length input fails here.
    ''' </summary>
    Public Shared Function drawLine(ByVal p1 As XYZ, ByVal p2 As XYZ) As DetailCurve
        Dim segment As Line = Line.CreateBound(p1, p2)
        Return doc.Create.NewDetailCurve(doc.ActiveView, segment)
    End Function
    ''' <summary>
    ''' Returns the material of face fNo on the first Solid found in the element's fine-detail
    ''' geometry, through myFaceMaterial, and Nothing when the geometry holds no Solid. Only that
    ''' first Solid is looked at, so fNo must index one of its faces.
    ''' </summary>
    Public Shared Function getFaceMat(item As Element, fNo As Integer) As Material
        Dim myoptions As New Options()
        myoptions.ComputeReferences = True
        myoptions.DetailLevel = ViewDetailLevel.Fine
        Dim element_geom As GeometryElement = item.get_Geometry(myoptions)
        For Each geomObj As GeometryObject In element_geom
            Dim geomSol As Solid = TryCast(geomObj, Solid)
            If geomSol IsNot Nothing Then
                Dim face As Face = geomSol.Faces(fNo)

                Dim Mtl1 As Material = Nothing
                myFaceMaterial(face, item, Mtl1)
                Return Mtl1

            End If
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Finds line-family instances in the view whose name contains symNameContains, and detail
    ''' groups whose name contains it together with their group types. If any exist and prompt is
    ''' True, the user confirms; on Yes, instances, groups and group types are deleted in a
    ''' transaction of their own. Returns the user's answer, or Yes when nothing was found or no
    ''' prompt was shown, so the caller goes on to place tape.
    ''' </summary>
    Public Shared Function deleteExistingTape(ByVal linefam As Family, prompt As Boolean, symNameContains As String) As MsgBoxResult
        Dim existingElIds As IList(Of ElementId) = getFamiliesInView(linefam, BuiltInCategory.OST_DetailComponents, symNameContains) 'detailLine TAGs to be removed
        Dim existingGroupElIds As New List(Of ElementId)
        Dim groupTypes As List(Of ElementId) = getDetailGroupsInView(existingGroupElIds, symNameContains)
        If existingElIds.Count > 0 Or groupTypes.Count > 0 Then
            Dim dRes As Integer = vbYes
            If prompt Then
                dRes = MsgBox("You currently have Wall Taping used in this view. Delete existing tape", vbYesNoCancel)
            End If
            If dRes = vbYes Then
                transStart("Wall Tape - Delete Existing")
                ' The reported total counts the ids asked for, so a group type listed once per
                ' group is counted more than once.
                Dim totalcount As Integer = existingElIds.Count + groupTypes.Count + existingGroupElIds.Count
                doc.Delete(existingElIds)
                doc.Delete(groupTypes)
                doc.Delete(existingGroupElIds)
                transStop()
                MsgBox("Deleted " & totalcount & " items from view.")
            End If
            Return dRes 'Delete previous tape?
        End If
        Return vbYes 'nothing to delete, delete anyway
    End Function
    ''' <summary>
    ''' Adds typeName to family by opening it with EditFamily, which Revit refuses while the project
    ''' has an open transaction; hence the transStop and the second IsModifiable check. The new
    ''' type's Line Text is textVal, or what the user types when prompt is True, and that text is
    ''' the return value. The family is then loaded back into doc with parameter overwrite and its
    ''' document closed without saving.
    ''' </summary>
    Public Shared Function addTypeToFamily(ByVal family As Family, ByVal typeName As String, textVal As String,
                                     Optional prompt As Boolean = True, Optional rgb As Autodesk.Revit.DB.Color = Nothing) As String
        If doc.IsModifiable Then
            transStop(True)
        End If
        If doc.IsModifiable Then
            MsgBox("Unable to close document transaction")
            Return Nothing
        End If
        ' Every change below runs in a transaction on the family document, independent of the
        ' project's transactions.
        Dim newdoc As Document = doc.EditFamily(family)
        If newdoc IsNot Nothing AndAlso newdoc.IsFamilyDocument Then
            Using addfamty As Transaction = New Transaction(newdoc, "Wall Tape - Adding Type")
                addfamty.Start()
                newdoc.FamilyManager.NewType(typeName)
                Dim fpar As FamilyParameter = newdoc.FamilyManager.Parameter("Line Text")
                Dim result As String = ""
                If prompt = False Then
                    result = textVal
                Else
                    result = getUserInput("Line text for " & typeName, "Line text for " & typeName, textVal)
                End If
                addTypeToFamily = result
                newdoc.FamilyManager.Set(fpar, result)
                ' Only families whose path contains multi, such as line_based_text-multiline, get
                ' a Detail Items subcategory named after the type, a Yes/No parameter of the same
                ' name, and a copied line whose visibility follows that parameter.
                If newdoc.PathName.ToLower.Contains("multi") Then
                    Dim newSubCatStuff As Category = getCat("Detail Items", typeName, newdoc)
                    If newSubCatStuff Is Nothing Then 'Add category/subcategory for the material
                        newSubCatStuff = newdoc.Settings.Categories.NewSubcategory(getCat("Detail Items", "", newdoc), typeName)
                    End If
                    chkCreateNonSharedParameterAndAssociateCatsforge(typeName, True, SpecTypeId.Boolean.YesNo, False, newdoc, False)
                    Dim detcrvvis As FamilyParameter = newdoc.FamilyManager.Parameter(typeName)
                    'find detail lines
                    Dim elitems2 As ElementCategoryFilter = New ElementCategoryFilter(BuiltInCategory.OST_Lines)
                    ' The first detail line in the family is copied with zero offset, and the
                    ' copy's visibility is bound to the new Yes/No parameter, so each type can
                    ' show its own coloured line.
                    Dim firstLine As DetailLine = New FilteredElementCollector(newdoc).WherePasses(elitems2).WhereElementIsNotElementType.ToElements.First
                    Dim copy1 As List(Of ElementId) = ElementTransformUtils.CopyElement(newdoc, firstLine.Id, New XYZ(0, 0, 0))
                    Dim mycurve As DetailLine = newdoc.GetElement(copy1.Item(0))
                    newdoc.FamilyManager.AssociateElementParameterToFamilyParameter(mycurve.Parameter(BuiltInParameter.IS_VISIBLE_PARAM), detcrvvis)
                    newdoc.Regenerate()
                    ' The new Yes/No parameter is first set to 0 across types, then to 1 for the
                    ' new type once it is current. Every other Yes/No parameter except long and
                    ' short is set to 0 for that type, so only its own line shows.
                    ProcessFiles.getSetParValForAllTypes(newdoc, newdoc.FamilyManager.Parameters, typeName, 0, "")
                    setCurrentFamilyType(typeName, newdoc)
                    newdoc.FamilyManager.Set(detcrvvis, 1)  ' all other items should be false
                    For Each par1 As FamilyParameter In newdoc.FamilyManager.Parameters
                        If par1.Definition.GetDataType.Equals(SpecTypeId.Boolean.YesNo) Then
                            Select Case par1.Definition.Name.ToLower
                                Case "long", "short", typeName.ToLower
                                Case Else
                                    newdoc.FamilyManager.Set(par1, 0)  ' all other items should be false
                            End Select
                        End If
                    Next
                    ' The copied line takes the new subcategory's line style. Its colour comes
                    ' from a colour dialog when rgb is Nothing (a cancelled dialog leaves the
                    ' dialog's default colour) and from rgb otherwise, for example red for NA
                    ' types. Its projection weight is set to 6.
                    Dim newstyle As GraphicsStyle = getLineStyles(newSubCatStuff.Name, newdoc, False, False, CategoryType.AnalyticalModel)(0)
                    mycurve.LineStyle = newstyle
                    ' set linestyle of new family type to match text - or allow for other colors
                    If rgb Is Nothing Then
                        MsgBox("Please select the color for " & typeName & " line style.")
                        Dim cd1 As New Windows.Forms.ColorDialog
                        cd1.Tag = "Color for " & typeName
                        cd1.ShowDialog()
                        newstyle.GraphicsStyleCategory.LineColor = New Autodesk.Revit.DB.Color(cd1.Color.R, cd1.Color.G, cd1.Color.B)
                    Else
                        newstyle.GraphicsStyleCategory.LineColor = rgb
                    End If
                    newstyle.GraphicsStyleCategory.SetLineWeight(6, GraphicsStyleType.Projection)
                End If


                addfamty.Commit()
            End Using
        End If
        ' The edited family replaces the project copy through ArFamilyLoadOptionsOverwritePars,
        ' and the family document is then closed without saving to its file.
        newdoc.LoadFamily(doc, New ArFamilyLoadOptionsOverwritePars)
        newdoc.Close(False)
    End Function
    ''' <summary>
    ''' Opens the family file at path and reads the projection line weight, colour and graphics
    ''' style of each Detail Items subcategory whose name contains catname, showing any exception it
    ''' meets. The file is closed without saving. Returns False when the file does not exist.
    ''' </summary>
    Private Function getSubCategoryInfoFromFamily(path As String, catname As String) As Object
        If Not (File.Exists(path)) Then Return False
        Dim fam As Document = MYactiveApp.app.OpenDocumentFile(path)
        Dim detailCategory As Category = getCat("Detail Items", "", fam)
        For Each cat1stuff In detailCategory.SubCategories
            Dim subcat As Category = cat1stuff
            If subcat.Name.ToLower.Contains(catname.ToLower) Then
                Try
                    Dim lwt As Integer = subcat.GetLineWeight(GraphicsStyleType.Projection).Value
                    Dim col1 As Autodesk.Revit.DB.Color = subcat.LineColor
                    Dim style1 As GraphicsStyle = subcat.GetGraphicsStyle(GraphicsStyleType.Projection)
                Catch ex As Exception
                    MsgBox(ex.Message & vbCrLf & ex.StackTrace)
                End Try
            End If
        Next
        fam.Close(False)
    End Function
    ''' <summary>
    ''' Overload with a Boolean, the one the update branch calls. It collects instances of any type
    ''' of fam in category cat, from the active view or, with entireProject, from the whole
    ''' document, matching type ids from Symbols(fam).
    ''' </summary>
    Private Function getFamiliesInView(ByVal fam As Family, ByVal cat As BuiltInCategory, entireProject As Boolean) As List(Of ElementId)
        Dim collector As FilteredElementCollector = New FilteredElementCollector(doc, doc.ActiveView.Id)
        If entireProject Then collector = New FilteredElementCollector(doc)
        Dim fsymids As List(Of ElementId) = Symbols(fam)

        collector.OfClass(GetType(FamilyInstance))
        collector.OfCategory(cat)

        'are there any of these in the view?
        Dim itemsInView As New List(Of ElementId)

        For Each item As FamilyInstance In collector
            If fsymids.Contains(item.Symbol.Id) Then itemsInView.Add(item.Id)
        Next
        Return itemsInView

    End Function
    ''' <summary>
    ''' Overload with a name filter, the one deleteExistingTape calls. It looks only in the active
    ''' view, and when symNameContains is given, the instance name, which for a family instance is
    ''' its type name, must contain it (case-sensitive).
    ''' </summary>
    Public Shared Function getFamiliesInView(ByVal fam As Family, ByVal cat As BuiltInCategory, Optional symNameContains As String = Nothing) As List(Of ElementId)
        Dim collector As FilteredElementCollector = New FilteredElementCollector(doc, doc.ActiveView.Id)
        Dim fsymids As List(Of ElementId) = myGETFamilySymbolIds(fam)
        collector.OfClass(GetType(FamilyInstance))
        collector.OfCategory(cat)
        Dim itemsInView As New List(Of ElementId)
        For Each item As FamilyInstance In collector
            If symNameContains Is Nothing OrElse item.Name.Contains(symNameContains) Then
                If fsymids.Contains(item.Symbol.Id) Then itemsInView.Add(item.Id)
            End If
        Next
        Return itemsInView
    End Function
    ''' <summary>
    ''' Returns ids of detail groups in the active view whose name contains nameContains
    ''' (case-insensitive), and through returned_groupTypes the type id of each matching group, one
    ''' per group, so a type can appear more than once. returned_groupTypes is cleared first, so it
    ''' holds only this call's results. The default filter is Fire.
    ''' </summary>
    Public Shared Function getDetailGroupsInView(ByRef returned_groupTypes As List(Of ElementId), Optional nameContains As String = "Fire") As List(Of ElementId)
        Dim collector As FilteredElementCollector = New FilteredElementCollector(doc, doc.ActiveView.Id)
        collector.OfCategory(BuiltInCategory.OST_IOSDetailGroups) 'Groups
        If returned_groupTypes Is Nothing Then returned_groupTypes = New List(Of ElementId)
        returned_groupTypes.Clear()
        nameContains = nameContains.ToLower
        Dim itemsInView As New List(Of ElementId)
        For Each item As Group In collector
            If item.Name.ToLower.Contains(nameContains) Then
                itemsInView.Add(item.Id)
                returned_groupTypes.Add(item.GroupType.Id)
            End If
        Next
        Return itemsInView
    End Function
    ''' <summary>
    ''' Case-insensitive lookup in ftypes. With exactMatch the whole name must equal nameContains,
    ''' otherwise containing it is enough. The first match in list order is returned, or Nothing
    ''' when none matches; for example Material-Mark-w1 finds a type named Material-Mark-W1.
    ''' </summary>
    Public Shared Function getSymbol(ftypes As List(Of FamilySymbol), nameContains As String, Optional exactMatch As Boolean = True) As FamilySymbol
        nameContains = nameContains.ToLower
        For Each famsym As FamilySymbol In ftypes
            If exactMatch Then
                If Not famsym.Name.ToLower.Equals(nameContains) Then
                Else
                    Return famsym
                End If
            Else
                If famsym.Name.ToLower.Contains(nameContains) Then Return famsym
            End If
        Next
        Return Nothing
    End Function
End Class
