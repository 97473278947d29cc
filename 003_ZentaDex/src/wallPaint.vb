' Revit external command that places and maintains annotation tags showing material parameter
' values of picked wall faces. A dialog chooses the tag family, type, material parameter and code
' parameter, and those choices live in shared fields that reloadCombos reuses when it refills the
' lists. The tag and update buttons loop over face picks, writing the material codes and a face
' identity string into each tag. Update-all re-reads each tag's identity string, finds the face
' again in the host or a linked file, rewrites the code and pulls leaders back onto the face
' through fixLeaderPos. Tags whose face cannot be found are deleted or marked "UNSET", and after
' every action control returns to the dialog until it is closed without OK.
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Selection
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.Attributes
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms.ListViewItem
Imports Autodesk.Revit.DB.Architecture

''' <summary>
''' Manual transaction mode: every change below is wrapped in the helper calls transStart, transStop
''' and transRollBack.
''' </summary>
<Transaction(TransactionMode.Manual)>
<Journaling(JournalingMode.UsingCommandData)>
Public Class wallPaint

    Implements IExternalCommand

    ''' <summary>
    ''' Shared so the shared helpers such as reloadCombos can load families through mdoc; all three
    ''' handles are set at the start of each Execute.
    ''' </summary>
    Public Shared mdoc As UIDocument
    Public Shared app As Autodesk.Revit.ApplicationServices.Application
    Public Shared uiapp As UIApplication
    Public Shared commandData As ExternalCommandData
    ''' <summary>
    ''' Name of the tag parameter that holds the face identity string; it is reset to "EleId" every
    ''' time the dialog values are read.
    ''' </summary>
    Public Shared famEidPar As String = "EleId"
    ''' <summary>
    ''' Dialog selections are kept in shared fields so reloadCombos can keep the previous choices
    ''' selected when the lists are refilled.
    ''' </summary>
    Public Shared famName As String
    Public Shared famType As String
    Public Shared matPar As String
    ''' <summary>
    ''' Leader mode when placing a tag: 0 adds no leader, 1 runs a leader to the picked face point,
    ''' and above 1 also puts the elbow halfway between that point and the tag.
    ''' </summary>
    Public Shared elbow As Integer
    Public Shared famCodePar As String


    Private famsym As FamilySymbol
    Private levels As New SortedList
    Public fdoc As Document

    ''' <summary>
    ''' Stores the application handles before anything else because RunMain and the shared helpers
    ''' read them. The final transStop runs whichever way RunMain exited, and the command always
    ''' reports success.
    ''' </summary>
    Public Function Execute(commandData As ExternalCommandData, ByRef message As String, elements As ElementSet) As Result Implements IExternalCommand.Execute
        app = commandData.Application.Application
        uiapp = commandData.Application
        mdoc = commandData.Application.ActiveUIDocument

        'Get database and document info
        myDocInit(commandData)
        Call timedLicenseCheck.regularCheckLicense()

        RunMain()

        transStop(True, False)

        Return Result.Succeeded

    End Function
    ''' <summary>
    ''' Shows the dialog repeatedly: each action jumps back to getDialog when it finishes or is
    ''' cancelled. The method only leaves when the view is not 2D or the dialog closes without OK.
    ''' </summary>
    Public Sub RunMain()

        Dim dialog As New wallPaintForm

        If Not is2DView() Then
            Exit Sub
        End If
        ' Fills the lists before the first display, so previous shared selections are restored
        ' where they still exist.
        reloadCombos(dialog)

getDialog:

        If dialog.ShowDialog <> Windows.Forms.DialogResult.OK Then
            transStop(True, False)
            Exit Sub
        End If

        famName = dialog.ComboFam.Text
        famType = dialog.comboType.Text
        matPar = dialog.comboMatPar.Text
        famCodePar = dialog.ComboFamPar.Text
        famEidPar = "EleId"

        ' The chosen family and type are resolved to a symbol and activated through myActivate
        ' before NewFamilyInstance places it.
        Dim sourceFam As FamilySymbol = getFamilybyNameandType(famName, famType, False, True)
        myActivate(sourceFam)

        ' The chosen action is read from the control that had focus when the dialog closed, that
        ' is, the button pressed.
        If (dialog.ActiveControl.Equals(dialog.cmdTag) Or dialog.ActiveControl.Equals(dialog.cmdUpd)) Then
            'Place a tag - disconnect to allow tag placement and paint face

            Do
                Dim faceRef As Reference
                Dim selElem As Element = Nothing
                Dim opoint As XYZ = Nothing
                Dim newsym As AnnotationSymbol
                Dim mats As New List(Of Material)
                Dim eid As String = ""
                Dim doc As Document
                Dim stopped As Boolean

                ' SelectFace fills the picked point, the face's materials and the identity string
                ' eid through ByRef arguments. A null result or a stop request returns to the
                ' dialog rather than ending the program.
                If selectNestedFace.SelectFace(uiapp, opoint, faceRef, selElem, doc, stopped, New WallFaceSelectionFilter(False), "Please select a face", mats, eid, Nothing, Nothing) Is Nothing Or stopped Then
                    GoTo getDialog
                End If

                Dim lpoint As New XYZ
                ' Update mode reuses the existing tag's position, so a point is only picked when a
                ' new tag is placed.
                If Not (dialog.ActiveControl.Equals(dialog.cmdUpd)) Then
                    Try
                        lpoint = MYactiveUIDoc.uidoc.Selection.PickPoint("Pick a point for the code")
                    Catch ex As Exception
                        GoTo getDialog
                    End Try

                End If


                transStart("Paint", False)

                ' The transaction is already open when the tag is picked, so a cancelled pick is
                ' rolled back before returning to the dialog.
                If dialog.ActiveControl.Equals(dialog.cmdUpd) Then
                    'Find the annotation symbol to modify
                    Dim annoFilter As New AnnotationSymbolSelectionFilter
                    Dim annoRef As Reference
                    Try
                        annoRef = MYactiveUIDoc.uidoc.Selection.PickObject(ObjectType.Element, annoFilter, "Select existing tag")
                    Catch ex As Exception
                        transRollBack()
                        GoTo getDialog
                    End Try
                    newsym = MYactiveDoc.doc.GetElement(annoRef.ElementId)
                    If newsym Is Nothing Then
                        GoTo getDialog
                    End If
                    ' lpoint is taken from the existing tag so the leader elbow below is computed
                    ' against where that tag sits.
                    lpoint = TryCast(newsym.Location, LocationPoint).Point
                Else
                    Try
                        'Create a family symbol with identity nesting track
                        newsym = MYactiveDoc.doc.Create.NewFamilyInstance(lpoint, sourceFam, MYactiveDoc.doc.ActiveView)
                    Catch ex As Exception
                        MsgBox(ex.Message)
                        GoTo getDialog
                    End Try

                End If


                'Set fmaly tag to selected material
                Dim matstr As String = ""
                ' Each material adds its matPar value (multiple values joined by commas), followed
                ' by "/". For example, materials valued A and B give "A/", then "A/B/", and after
                ' trimming "A/B".
                For Each mat As Material In mats
                    matstr += getMatParameter(mat, matPar, ",") & "/"
                Next
                matstr = trimEnd(matstr, "/")
                GetSetParVal(newsym, famCodePar, matstr, False)
                ' This identity string is what update-all later splits on "{" to find the same
                ' face again.
                GetSetParVal(newsym, famEidPar, eid)

                'If elbow then draw line
                If elbow > 0 Then
                    newsym.addLeader()
                    Dim leaders As IList(Of Leader) = newsym.GetLeaders()
                    For Each leader As Leader In leaders
                        ' The leader ends at the point where the face was picked.
                        leader.End = opoint
                        If elbow > 1 Then
                            leader.Elbow = XYZMath.FindMidPoint(leader.End, lpoint)
                        End If
                    Next
                End If

                ' Regenerates so the parameter and leader changes are applied before the
                ' transaction is committed.
                MYactiveDoc.doc.Regenerate()

                transStop(True, False)

            Loop


        ElseIf dialog.ActiveControl.Equals(dialog.cmdLoad) Then
            'load an instance of the generic family
            If MsgBoxResult.Yes = MsgBox("Load the default ZentaDex Gencode family?", vbYesNoCancel) Then
                ' Loads the bundled family from the install folder, then points the shared
                ' document handles back at the active document. The lists are then refilled and
                ' preselected with that family and its Code parameter.
                transStart("LoadFamily")
                mdoc.Document.LoadFamily(Command.arInstall & "families\gencode.rfa")
                transStop(True, False)
                MYactiveDoc.doc = mdoc.Document
                MYactiveUIDoc.uidoc = mdoc
                reloadCombos(dialog)
                dialog.ComboFam.Text = "Gencode"
                dialog.ComboFamPar.Text = "Code"
            End If

            GoTo getDialog
        ElseIf dialog.ActiveControl.Equals(dialog.cmdUpdAll) Then
            ' Scan through all tags and update

            ' Get all annosymbols with an eid
            Dim fec As New FilteredElementCollector(MYactiveDoc.doc, MYactiveDoc.doc.ActiveView.Id)
            ' Only instances of the currently chosen tag type that are placed in the active view
            ' are scanned.
            Dim fInstanceFilter = New FamilyInstanceFilter(MYactiveDoc.doc, sourceFam.Id)
            Dim annoSymbolList As IList(Of Element) = fec.WherePasses(fInstanceFilter).ToElements
            ' Ids of tags to delete are collected here and removed in one Delete call after the
            ' loop, so the list being walked is not changed mid-iteration.
            Dim linkEidList As ICollection(Of ElementId) = New List(Of ElementId)
            ' Linked documents are needed to resolve tags whose identity string names a linked
            ' file.
            Dim linkDocs = GetLinkedDocuments(MYactiveDoc.doc, "")
            Dim updDoc As Document = MYactiveDoc.doc

            Dim tagCount = annoSymbolList.Count
            Dim updCount = 0
            Dim delCount = 0
            Dim unsetCount = 0

            transStart("Paint", False)

            For i As Integer = 0 To annoSymbolList.Count - 1
                Dim annoSymbol As AnnotationSymbol = annoSymbolList(i)
                ' The identity string has the form id{face for a host element or id{face{link for
                ' a linked one. For example, "1234{2" splits into two parts (upper bound 1), and
                ' "1234{2{LinkA" splits into three (upper bound 2).
                Dim val As String = GetSetParVal(annoSymbol, famEidPar, "NotSet")
                Dim eidList = val.Split("{"c)
                Dim wall As Element = Nothing
                Dim isSet As Boolean

                If eidList.GetUpperBound(0) = 1 Then
                    wall = MYactiveDoc.doc.GetElement(New ElementId(CInt(eidList(0))))
                    updDoc = MYactiveDoc.doc
                ElseIf eidList.GetUpperBound(0) = 2 Then
                    For Each linkDoc As Document In linkDocs
                        ' A link is matched when its title contains the stored name; if several
                        ' titles match, the last one in linkDocs is used.
                        If linkDoc.Title.Contains(eidList(2)) Then
                            wall = linkDoc.GetElement(New ElementId(CInt(eidList(0))))
                            updDoc = linkDoc
                        End If
                    Next
                Else
                    ' Any other shape of identity string is treated as an orphaned tag: it is
                    ' deleted when the checkbox is set, and otherwise its code becomes "UNSET".
                    If dialog.cbDelete.Checked Then
                        linkEidList.Add(annoSymbol.Id)
                        ' This count is replaced by the Delete result below whenever anything was
                        ' queued.
                        delCount += 1
                    Else
                        GetSetParVal(annoSymbol, famCodePar, "UNSET", False, , , , , , isSet)
                        If isSet Then
                            unsetCount += 1
                        End If
                    End If
                    GoTo nextSymbol
                End If

                If wall IsNot Nothing Then
                    ' The second part of the identity string picks the face on the element.
                    Dim face As Face = getFaceByElement_and_FaceNo(wall, eidList(1), Nothing, Nothing, Nothing)
                    If face IsNot Nothing Then
                        Dim mat As Material = Nothing
                        ' The material comes from that same face, and its parameter is looked up
                        ' in the document that owns the wall, so linked walls use their link's
                        ' materials.
                        Call getFaceMats(wall, eidList(1), "Mark", mat)
                        Dim mtext = getMatParameter(mat.Name, matPar, updDoc)
                        ' Only tags whose parameter was actually written are counted as updated.
                        GetSetParVal(annoSymbol, famCodePar, mtext, False, , , , , , isSet)
                        If isSet Then
                            updCount += 1
                        End If

                        If Not annoSymbol.GetLeaders().isempty Then
                            Dim lead As IList(Of Leader) = annoSymbol.GetLeaders()
                            ' Leaders are re-aimed at the face because the wall may have moved
                            ' since the tag was placed.
                            Call fixLeaderPos(face, annoSymbol)
                        End If

                    ElseIf dialog.cbDelete.Checked Then
                        linkEidList.Add(annoSymbol.Id)
                    Else
                        GetSetParVal(annoSymbol, famCodePar, "UNSET", False, , , , , , isSet)
                        If isSet Then
                            unsetCount += 1
                        End If
                    End If

                ElseIf dialog.cbDelete.Checked Then
                    linkEidList.Add(annoSymbol.Id)
                Else
                    GetSetParVal(annoSymbol, famCodePar, "UNSET", False, , , , , , isSet)
                    If isSet Then
                        unsetCount += 1
                    End If
                End If
nextSymbol:
            Next

            If linkEidList.Count > 0 Then
                ' Delete reports every element it removed, so the count shown can include elements
                ' removed together with the tags.
                delCount = MYactiveDoc.doc.Delete(linkEidList).Count
            End If

            MYactiveDoc.doc.Regenerate()

            ' Summary of the run, shown before the single transaction is committed.
            MsgBox("Processed  " & tagCount.ToString.PadLeft(8) & " Wall Paint Tags" & vbCrLf & vbCrLf &
               "Updated   :" & updCount.ToString.PadLeft(8) & " Tags" & vbCrLf &
               "Deleted   :" & delCount.ToString.PadLeft(8) & " Tags" & vbCrLf &
               "Unset     :" & unsetCount.ToString.PadLeft(8) & " Tags")

            transStop(True, False)
        End If

    End Sub
    ''' <summary>
    ''' Keeps a tag's first leader on its face by trying, in order: leave the tag if the segment
    ''' from tag to leader end touches the face; shift it by the offset from the leader end to its
    ''' projection on the face; or move it to the midpoint of the face's bottom edge. Every branch
    ''' returns True except an arc edge with no intersection, which runs the loop again from the new
    ''' position.
    ''' </summary>
    Public Shared Function fixLeaderPos(face As Face, annSym As AnnotationSymbol) As Boolean
        If annSym.GetLeaders().isempty Then Return True
        Dim lead As XYZ

        Do
            lead = annSym.GetLeaders(0).End
            ' Bound segment from the tag's insertion point to the leader end, so only that stretch
            ' is tested against the face.
            Dim leadLine As Line = Line.CreateBound((TryCast(annSym.Location, LocationPoint).Point), lead)

            ' Any result other than Disjoint leaves the tag where it is.
            If face.Intersect(leadLine) <> SetComparisonResult.Disjoint Then
                'Stable, don't need to do anything
                Return True
            ElseIf face.Project(lead) IsNot Nothing Then
                'Move to the nearest point on the face - may not be exactly the best
                Dim newpt As XYZ = face.Project(lead).XYZPoint
                ' The whole tag is shifted by the vector from the leader end to its projected
                ' point on the face.
                annSym.Location.Move(newpt.Subtract(lead))
                Return True
            Else
                'Put the leader at the bottom edge of the wall and move the tag to the center of the equvalent arch
                Dim botEdge = bottomEdgeofFaceAsCurve(face)
                ' This is the midpoint of the edge's two endpoints, not of the curve. For an arc
                ' it lies on the chord, off the face, which is why the arc case is corrected next.
                Dim topoint As XYZ = XYZMath.FindMidPoint(botEdge.GetEndPoint(0), botEdge.GetEndPoint(1))
                annSym.Location.Move(topoint.Subtract(lead))
                ' Regenerates so the tag location read back below reflects this move.
                MYactiveDoc.doc.Regenerate()

                If botEdge.GetType.Equals(GetType(Arc)) Then
                    Dim myloc As XYZ = TryCast(annSym.Location, LocationPoint).Point
                    ' Unbound line from the tag toward the chord midpoint; intersecting it with
                    ' the face finds points on the curved wall.
                    leadLine = Line.CreateUnbound(myloc, topoint.Subtract(myloc))
                    Dim myLine As Line = Line.CreateUnbound(myloc, topoint.Subtract(myloc))
                    Dim results As IntersectionResultArray
                    face.Intersect(myLine, results)

                    If results IsNot Nothing AndAlso results.Size > 1 Then
                        'choose the closest point to the lead
                        If XYZMath.FindDistance(results(0).XYZPoint, topoint, False) > XYZMath.FindDistance(results(1).XYZPoint, topoint, False) Then
                            annSym.Location.Move(results(1).XYZPoint.Subtract(topoint))
                        Else
                            annSym.Location.Move(results(0).XYZPoint.Subtract(topoint))
                        End If
                        Return True
                    ElseIf results IsNot Nothing AndAlso results.Size > 0 Then
                        annSym.Location.Move(results(0).XYZPoint.Subtract(topoint))
                        Return True
                    End If
                Else
                    Return True
                End If
            End If
        Loop

    End Function

    ''' <summary>
    ''' Refills the family, type and code-parameter lists from the document, keeping each earlier
    ''' choice if it still exists and otherwise selecting the first entry. The results are written
    ''' back to the shared fields.
    ''' </summary>
    Public Shared Function reloadCombos(ByRef dialog As wallPaintForm) As Boolean
        'reload the comboboxes including setting the default to the generic family
        famName = dialog.ComboFam.Text
        famType = dialog.comboType.Text
        matPar = dialog.comboMatPar.Text
        famCodePar = dialog.ComboFamPar.Text
        famEidPar = "EleId"

' After the bundled family is loaded, control jumps back here to re-read the symbol types.
getItems:
        'Get a list of available annotation symbols
        Dim al As List(Of AnnotationSymbolType) = MYactiveDoc.doc.myGetAnnotationSymbolTypes
        For Each asym As AnnotationSymbolType In al
            If Not dialog.ComboFam.Items.Contains(asym.Family.Name) Then
                dialog.ComboFam.Items.Add(asym.Family.Name)
            End If
        Next
        ' With no annotation symbol types at all, loading the bundled family is offered; declining
        ' returns False and leaves the lists unfilled.
        If al.Count = 0 Then
            If MsgBox("No available annotation symbols. Load default ZentaDex Gencode family?", vbYesNoCancel) = MsgBoxResult.Yes Then
                transStart("Load Generic Family")
                mdoc.Document.LoadFamily(Command.arInstall & "families\gencode.rfa")
                transStop(False, False)
                MYactiveDoc.doc = mdoc.Document
                MYactiveUIDoc.uidoc = mdoc
                GoTo getItems
            Else
                Return False
            End If
        Else
            For Each asym As AnnotationSymbolType In al
                If Not dialog.ComboFam.Items.Contains(asym.Family.Name) Then
                    dialog.ComboFam.Items.Add(asym.Family.Name)
                End If
            Next

            If dialog.ComboFam.Items.Contains(famName) Then
                dialog.ComboFam.Text = famName
            Else
                Try
                    ' Guarded because setting index 0 on an empty ComboBox throws.
                    dialog.ComboFam.SelectedIndex = 0
                Catch ex As Exception
                End Try
            End If

            famName = dialog.ComboFam.Text
            Dim fam As Family = getFamilybyName(famName)
            ' If the chosen name does not resolve to a family, the bundled family is loaded and
            ' selected as "GenCode".
            If fam Is Nothing Then
                transStart("Load Generic Family")
                mdoc.Document.LoadFamily(Command.arInstall & "families\gencode.rfa")
                transStop(True, False)
                MYactiveDoc.doc = mdoc.Document
                MYactiveUIDoc.uidoc = mdoc
                dialog.ComboFam.Items.Add("GenCode")
                dialog.ComboFam.Text = "GenCode"

                fam = getFamilybyName("GenCode")
            End If

            Dim types As List(Of FamilySymbol) = getFamilySymbolSet(fam)

            dialog.comboType.Items.Clear()
            For Each typeSym As FamilySymbol In types
                dialog.comboType.Items.Add(typeSym.Name)

            Next
            If dialog.comboType.Items.Contains(famType) Then
                dialog.comboType.Text = famType
            Else
                ' Falls back to the first type when the earlier type is not in this family.
                dialog.comboType.SelectedIndex = 0
            End If
            famType = dialog.comboType.Text

            Dim fsym As FamilySymbol = getFamilybyNameandType(famName, famType, False, True)
            ' Parameter names are read from an instance, so a temporary tag is placed at the
            ' origin of the active view. Its parameters are listed as a comma-separated string,
            ' then the transaction is rolled back so the document is unchanged.
            transStart("Tmp")
            Dim annSym As AnnotationSymbol = CType(MYactiveDoc.doc.Create.NewFamilyInstance(New XYZ(0, 0, 0), fsym, MYactiveDoc.doc.ActiveView), AnnotationSymbol)
            Dim fParms As String() = ListPars(annSym.Parameters).ToString.Split(",")
            MYactiveDoc.doc.Delete(annSym.Id)
            transRollBack()

            dialog.ComboFamPar.Items.Clear()
            For i As Integer = 0 To fParms.GetUpperBound(0)
                ' Quotes are stripped from each listed name before it is offered as a choice.
                dialog.ComboFamPar.Items.Add(stripQuote(fParms(i)))
            Next

            If dialog.ComboFamPar.Items.Contains(famCodePar) Then
                dialog.ComboFamPar.Text = famCodePar
            Else
                dialog.ComboFamPar.SelectedIndex = 0
            End If
            famCodePar = dialog.ComboFamPar.Text

        End If
    End Function
    ''' <summary>
    ''' Builds a comma-separated list of the names of element types that have an "Arrow Style"
    ''' parameter, skipping the one named "Arrowhead", and trims the trailing comma.
    ''' </summary>
    Public Shared Function getLeaders() As String

        Dim vf As New FilteredElementCollector(MYactiveDoc.doc)

        Dim l As String
        Dim telList As List(Of Element) = vf.OfClass(GetType(ElementType)).ToElements

        If telList.Count = 0 Then
            writelog("No items found for Leaders")
            Return False
        Else
            For Each ielm As Element In telList
                If chkParExists(ielm, "Arrow Style") Then
                    If Not ielm.Name.Equals("Arrowhead") Then
                        l += ielm.Name & ","
                    End If

                End If
            Next
            l = trimEnd(l, ",")
        End If

        Return l

    End Function

    ''' <summary>
    ''' Asks for a point with object snapping off and creates a left-aligned text note there in the
    ''' active view; a cancelled pick returns Nothing.
    ''' </summary>
    Private Function placeNote(ByVal note As String) As TextNote
        Dim placePoint As New XYZ(0, 0, 0)

        Try    'get legend point
            placePoint = mdoc.Selection.PickPoint(ObjectSnapTypes.None, "Location of Legend")
        Catch ex As Exception
            Exit Function
        End Try

        Dim rxVec As New XYZ(1, 0, 0)
        Dim ryVec As New XYZ(0, 0, 1)
        Dim tnote As TextNote = TextNote.Create(MYactiveDoc.doc, MYactiveDoc.doc.ActiveView.Id, placePoint, note, New TextNoteOptions With {
            .HorizontalAlignment = HorizontalTextAlignment.Left,
            .KeepRotatedTextReadable = True})
        ' The width is computed from the created note itself, so it can only be set after
        ' TextNote.Create.
        tnote.myTextNoteWidth(textNoteWidth(tnote))

        Return tnote

    End Function

End Class
