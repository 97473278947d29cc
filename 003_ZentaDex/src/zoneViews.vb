Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Selection

''' <summary>
''' Zone Views: for each scope box picked in zoneViewsForm, makes the views that the enabled rows
''' of the form's view table give for the box's scope set (Major, Minor, Alt 1, Alt 2): plans,
''' ceiling, structural and area plans on a level, 3D views boxed to the zone, the four elevations
''' around it and sections through it. Each view is named from its row's name template
''' (&lt;ScopeBoxName&gt; and the level's parameters), and can get its own sheet and its tags.
''' Also holds the title block clear area look-up and the elevation-from-face helper that the
''' sheet and section commands share.
''' </summary>
<Autodesk.Revit.Attributes.Transaction(Autodesk.Revit.Attributes.TransactionMode.Manual)>
<Autodesk.Revit.Attributes.Journaling(Autodesk.Revit.Attributes.JournalingMode.UsingCommandData)>
Public Class zoneViews
    Implements IExternalCommand

    ''' <summary>
    ''' Where getTblockClearAreas found the clear area: the title block type's own XClear, YClear,
    ''' XBorder, YBorder, Width and Height parameters, or only its sheet size.
    ''' </summary>
    Public Enum SheetSizeDeterminedby
        NotFound
        TitleblockParameters
        SheetSize
    End Enum

    ''' <summary>
    ''' One entry per enabled row of the view table, read by importZones.
    ''' </summary>
    Public Shared viewList As New List(Of zoneViewsViews)
    ''' <summary>
    ''' The form's list choices (name, text) kept by getSetMyCombos before a reset.
    ''' </summary>
    Public Shared savVals As String(,)

    ' Columns of the view table.
    Private Const colEnable = 0, colSet = 1, colType = 3, colVft = 4, colLevel = 5, colScale = 6, colCount = 7, colName = 8, colTitle = 9,
        colSheet = 10, colSheetName = 11, colSheetNumber = 12, colTblock = 13, colTag = 14, colTagType = 15, colTagCats = 16, colTagClash = 17,
        colTagRot = 18, colTagOrigin = 19, colTagLeader = 20, colTagSubFams = 21

    Public Function Execute(commandData As ExternalCommandData, ByRef message As String, elements As ElementSet) As Result Implements IExternalCommand.Execute
        myDocInit(commandData)
        timedLicenseCheck.regularCheckLicense()
        Dim frm As New zoneViewsForm(commandData)
        For Each sb As Element In New FilteredElementCollector(MYactiveDoc.doc).OfCategory(BuiltInCategory.OST_VolumeOfInterest).WhereElementIsNotElementType.ToElements
            frm.dgScopeBoxes.Rows.Add(sb.Id.IntegerValue.ToString, sb.Name, "Major")
        Next
        zoneViewsForm.stuffScopeBoxSetTypes(frm.dgScopeBoxes.Columns(2))
        Do
            If frm.ShowDialog <> System.Windows.Forms.DialogResult.OK Then Return Result.Cancelled
            If frm.ActiveControl Is Nothing Then Continue Do
            If frm.ActiveControl.Name = frm.cmdViewPickScopeBox.Name Then
                ' The scope boxes picked in the model become the selected rows.
                Dim picked As New List(Of Integer)
                Try
                    For Each r As Reference In MYactiveUIDoc.uidoc.Selection.PickObjects(ObjectType.Element, "Pick the scope boxes to make views for")
                        picked.Add(r.ElementId.IntegerValue)
                    Next
                Catch ex As Autodesk.Revit.Exceptions.OperationCanceledException
                End Try
                For Each row As System.Windows.Forms.DataGridViewRow In frm.dgScopeBoxes.Rows
                    row.Selected = picked.Contains(CInt(myValue(row.Cells(0))))
                Next
            ElseIf frm.ActiveControl.Name = frm.cmdViewCreate.Name Then
                Dim log As String = createZoneViews(frm)
                advancedErrorlogbox(log, "Zone Views Log", "OK", "{", "}", "Zone{View{Result", False, "ZONE VIEWS")
                Return Result.Succeeded
            End If
        Loop
    End Function

    ''' <summary>
    ''' Reads the enabled rows of the view table (row 0 the headers when hasHeader) into one entry
    ''' each, holding the row's sheet number template.
    ''' </summary>
    Public Shared Function importZones(arr As String(,), Optional hasHeader As Boolean = True) As List(Of zoneViewsViews)
        Dim lst As New List(Of zoneViewsViews)
        If arr Is Nothing Then Return lst
        For i As Integer = If(hasHeader, 1, 0) To arr.GetUpperBound(0)
            If isTrue(arr(i, colEnable)) AndAlso Not String.IsNullOrWhiteSpace(arr(i, colType)) Then
                lst.Add(New zoneViewsViews With {.SheetNumberString = If(arr.GetUpperBound(1) >= colSheetNumber, arr(i, colSheetNumber), "")})
            End If
        Next
        Return lst
    End Function

    ''' <summary>
    ''' True when the elevation type's marker can hold the four views a zone needs; a marker for a
    ''' single direction can't. Found by placing a marker and rolling it back.
    ''' </summary>
    Public Shared Function checkSingleDirectionElevMarker(vft As ViewFamilyType) As Boolean
        If vft Is Nothing Then Return False
        Dim doc As Document = vft.Document
        Dim ok As Boolean = False
        If doc.IsModifiable Then
            Dim st As New SubTransaction(doc)
            st.Start()
            Try
                ok = ElevationMarker.CreateElevationMarker(doc, vft.Id, XYZ.Zero, 100).MaximumViewCount >= 4
            Catch ex As Exception
            End Try
            st.RollBack()
        Else
            Dim t As New Transaction(doc, "Check elevation marker")
            t.Start()
            Try
                ok = ElevationMarker.CreateElevationMarker(doc, vft.Id, XYZ.Zero, 100).MaximumViewCount >= 4
            Catch ex As Exception
            End Try
            t.RollBack()
        End If
        Return ok
    End Function

    ''' <summary>
    ''' With vals "" returns the form's list boxes as rows of name and text; otherwise sets each
    ''' named list box of the form to the text that vals (rows "name{text}") gives it.
    ''' </summary>
    Public Shared Function getSetMyCombos(frm As System.Windows.Forms.Form, vals As String) As String(,)
        Dim combos As New List(Of System.Windows.Forms.ComboBox)
        Dim todo As New Stack(Of System.Windows.Forms.Control)(New System.Windows.Forms.Control() {frm})
        While todo.Count > 0
            For Each c As System.Windows.Forms.Control In todo.Pop.Controls
                If TypeOf c Is System.Windows.Forms.ComboBox Then combos.Add(c)
                todo.Push(c)
            Next
        End While
        If String.IsNullOrEmpty(vals) Then
            Dim arr(combos.Count - 1, 1) As String
            For i As Integer = 0 To combos.Count - 1
                arr(i, 0) = combos(i).Name
                arr(i, 1) = combos(i).Text
            Next
            Return arr
        End If
        Dim setVals As String(,) = stringToArray(vals, False, "}", "{", -1, -1)
        For i As Integer = 0 To setVals.GetUpperBound(0)
            Dim nm As String = setVals(i, 0)
            Dim cb = combos.FirstOrDefault(Function(c) c.Name = nm)
            If cb IsNot Nothing Then cb.Text = setVals(i, 1)
        Next
        Return setVals
    End Function

    ''' <summary>
    ''' The clear area of a title block type: from its own XClear, YClear, XBorder, YBorder, Width
    ''' and Height parameters when it has Width and Height, else the whole sheet (Sheet Width and
    ''' Height, no borders). determinedBy says which, and log gets a row when neither is there.
    ''' </summary>
    Public Shared Function getTblockClearAreas(fs As FamilySymbol, ByRef determinedBy As SheetSizeDeterminedby, ByRef log As String) As myTblockSizeClass
        Dim sz As New myTblockSizeClass With {.FamilySymbol = fs}
        determinedBy = SheetSizeDeterminedby.NotFound
        If fs Is Nothing Then
            log &= "No title block{Clear area not found"
            Return sz
        End If
        Dim sheetW As Double = parDouble(fs.get_Parameter(BuiltInParameter.SHEET_WIDTH))
        Dim sheetH As Double = parDouble(fs.get_Parameter(BuiltInParameter.SHEET_HEIGHT))
        sz.topLeftSheetCorner = New XYZ(0, sheetH, 0)
        If fs.LookupParameter("Width") IsNot Nothing AndAlso fs.LookupParameter("Height") IsNot Nothing Then
            sz.Width = parDouble(fs.LookupParameter("Width"))
            sz.Height = parDouble(fs.LookupParameter("Height"))
            sz.XClear = parDouble(fs.LookupParameter("XClear"))
            sz.YClear = parDouble(fs.LookupParameter("YClear"))
            sz.XBorder = parDouble(fs.LookupParameter("XBorder"))
            sz.YBorder = parDouble(fs.LookupParameter("YBorder"))
            determinedBy = SheetSizeDeterminedby.TitleblockParameters
        ElseIf sheetW > 0 AndAlso sheetH > 0 Then
            sz.Width = sheetW
            sz.Height = sheetH
            sz.XClear = sheetW
            sz.YClear = sheetH
            determinedBy = SheetSizeDeterminedby.SheetSize
        Else
            log &= fs.Family.Name & ":" & fs.Name & "{Clear area not found"
        End If
        Return sz
    End Function

    Private Shared Function parDouble(p As Parameter) As Double
        If p Is Nothing OrElse p.StorageType <> StorageType.Double Then Return 0
        Return p.AsDouble
    End Function

    ''' <summary>
    ''' An elevation on vplan looking back along dirOfView at the face whose corners are pts: the
    ''' marker stands at markerLoc and is turned so the view faces the face, and the crop fits the
    ''' face. vscale is the scale as a fraction (0.02 for 1:50). retMarker gets the marker.
    ''' </summary>
    Public Shared Function elevFrmFacePoints(pts As List(Of XYZ), markerLoc As XYZ, dirOfView As XYZ, vname As String, vplan As ViewPlan,
                                             markerType As ViewFamilyType, Optional vscale As Double = 0.02, Optional ByRef retMarker As ElevationMarker = Nothing,
                                             Optional zeroAnn As Boolean = True) As ViewSection
        If pts Is Nothing OrElse pts.Count = 0 OrElse vplan Is Nothing OrElse markerType Is Nothing Then Return Nothing
        Dim doc As Document = vplan.Document
        Dim scale As Integer = 100
        If vscale > 0 Then scale = CInt(Math.Round(1 / vscale))
        retMarker = ElevationMarker.CreateElevationMarker(doc, markerType.Id, markerLoc, scale)
        Dim vs As ViewSection = retMarker.CreateElevation(doc, vplan.Id, 0)
        ' The view looks against dirOfView, so its direction (towards the viewer) turns onto it.
        Dim ang As Double = vectorToAngle(dirOfView, False, True) - vectorToAngle(vs.ViewDirection, False, True)
        If Math.Abs(ang) > 0.000001 Then
            ElementTransformUtils.RotateElement(doc, retMarker.Id, Line.CreateBound(markerLoc, markerLoc.Add(XYZ.BasisZ)), ang)
        End If
        cropToPoints(vs, pts)
        If Not String.IsNullOrWhiteSpace(vname) Then vs.Name = vname
        If zeroAnn Then vs.myZeroAnnotationCrop(0.0001)
        Return vs
    End Function

    ''' <summary>
    ''' Fits the view's crop box round pts, seen along the view: its width and height take their
    ''' extent, and its depth reaches the furthest of them.
    ''' </summary>
    Private Shared Sub cropToPoints(v As View, pts As IEnumerable(Of XYZ))
        Dim bb As BoundingBoxXYZ = v.CropBox
        Dim inv As Transform = bb.Transform.Inverse
        Dim local As List(Of XYZ) = pts.Select(Function(p) inv.OfPoint(p)).ToList
        bb.Min = New XYZ(local.Min(Function(p) p.X), local.Min(Function(p) p.Y), Math.Min(local.Min(Function(p) p.Z), 0) - 0.1)
        bb.Max = New XYZ(local.Max(Function(p) p.X), local.Max(Function(p) p.Y), 0)
        v.CropBoxActive = True
        v.CropBox = bb
    End Sub

    ''' <summary>
    ''' The eight corners of a scope box.
    ''' </summary>
    Private Shared Function boxCorners(bb As BoundingBoxXYZ) As List(Of XYZ)
        Dim lst As New List(Of XYZ)
        For Each x As Double In {bb.Min.X, bb.Max.X}
            For Each y As Double In {bb.Min.Y, bb.Max.Y}
                For Each z As Double In {bb.Min.Z, bb.Max.Z}
                    lst.Add(New XYZ(x, y, z))
                Next
            Next
        Next
        Return lst
    End Function

    ''' <summary>
    ''' Makes the views of the enabled rows for every selected scope box, in one transaction.
    ''' </summary>
    Private Shared Function createZoneViews(frm As zoneViewsForm) As String
        Dim doc As Document = MYactiveDoc.doc
        Dim rows As String(,) = dataGridViewtoStringArray(frm.dgViews, False, True, False)
        viewList = importZones(rows, True)
        If rows Is Nothing OrElse viewList.Count = 0 Then Return "Zone Views{No enabled view rows{}"
        If frm.dgScopeBoxes.SelectedRows.Count = 0 Then Return "Zone Views{No scope boxes selected{}"
        Dim log As String = ""
        Dim zones As New List(Of zoneViewsViews)
        transStart("Zone Views", False)
        For Each sbRow As System.Windows.Forms.DataGridViewRow In frm.dgScopeBoxes.SelectedRows
            Dim box As Element = doc.GetElement(New ElementId(CInt(myValue(sbRow.Cells(0)))))
            If box Is Nothing Then Continue For
            Dim zv As New zoneViewsViews With {.ScopeBoxID = box.Id}
            For i As Integer = 1 To rows.GetUpperBound(0)
                If Not isTrue(rows(i, colEnable)) OrElse rows(i, colSet) <> myValue(sbRow.Cells(2)) Then Continue For
                Try
                    log &= createRowViews(frm, rows, i, box, zv)
                Catch ex As Exception
                    log &= box.Name & "{" & rows(i, colType) & "{FAILED: " & ex.Message & "}"
                End Try
            Next
            zones.Add(zv)
        Next
        transStop(True, False, False)
        If frm.cbLeaveOpen.Checked Then
            For Each zv As zoneViewsViews In zones
                For Each id As ElementId In zv.Plan.Concat(zv.RCP)
                    openView(id, Nothing, "", False)
                Next
            Next
        End If
        Return log
    End Function

    ''' <summary>
    ''' The views of one table row for one scope box, with their names, scale, scope box, sheet
    ''' and tags. Returns the log rows.
    ''' </summary>
    Private Shared Function createRowViews(frm As zoneViewsForm, rows As String(,), i As Integer, box As Element, zv As zoneViewsViews) As String
        Dim doc As Document = box.Document
        Dim vType As String = rows(i, colType)
        Dim levelName As String = rows(i, colLevel)
        If String.IsNullOrWhiteSpace(levelName) OrElse levelName = "<Default>" Then levelName = frm.lbDefaultLevel.Text
        Dim lvl As Level = Nothing
        If levelName <> "<NA>" Then lvl = getLevels(levelName, doc).Values.FirstOrDefault(Function(l) l.Name.ToLower = levelName.ToLower)
        Dim count As Integer = 1
        If IsNumeric(rows(i, colCount)) Then count = Math.Max(1, CInt(rows(i, colCount)))
        Dim bb As BoundingBoxXYZ = box.BoundingBox(Nothing)
        Dim views As New List(Of KeyValuePair(Of String, View)) ' name suffix, view
        Dim log As String = ""

        Select Case vType
            Case "Plan", "RCP", "Structural", "Area"
                If lvl Is Nothing Then Return box.Name & "{" & vType & "{FAILED: no level " & levelName & "}"
                Dim fam As ViewFamily = ViewFamily.FloorPlan
                If vType = "RCP" Then fam = ViewFamily.CeilingPlan
                If vType = "Structural" Then fam = ViewFamily.StructuralPlan
                Dim vp As ViewPlan
                If vType = "Area" Then
                    Dim scheme As Element = New FilteredElementCollector(doc).OfClass(GetType(AreaScheme)).FirstElement
                    If scheme Is Nothing Then Return box.Name & "{Area{FAILED: no area scheme}"
                    vp = ViewPlan.CreateAreaPlan(doc, scheme.Id, lvl.Id)
                Else
                    vp = ViewPlan.Create(doc, getviewfamilytypes(fam, doc, rows(i, colVft), True).First.Id, lvl.Id)
                End If
                vp.Parameter(BuiltInParameter.VIEWER_VOLUME_OF_INTEREST_CROP).Set(box.Id)
                vp.CropBoxActive = True
                If vType = "RCP" Then zv.RCP.Add(vp.Id) Else zv.Plan.Add(vp.Id)
                views.Add(New KeyValuePair(Of String, View)("", vp))
            Case "3D", "3DLevel"
                Dim sectBox As New BoundingBoxXYZ With {.Min = bb.Min, .Max = bb.Max}
                If vType = "3DLevel" Then
                    If lvl Is Nothing Then Return box.Name & "{" & vType & "{FAILED: no level " & levelName & "}"
                    ' From the floor below the level (the form's floor thickness) up count levels.
                    Dim lvls As List(Of Level) = getLevels(Nothing, doc).Values.ToList
                    Dim idx As Integer = lvls.FindIndex(Function(l) l.Id.IntegerValue = lvl.Id.IntegerValue)
                    Dim top As Double = bb.Max.Z
                    If idx + count < lvls.Count Then top = lvls(idx + count).Elevation
                    Dim floorDepth As Double = unitsProjtoNative(frm.tb3DSkew.Text, Nothing)
                    sectBox.Min = New XYZ(bb.Min.X, bb.Min.Y, lvl.Elevation - floorDepth)
                    sectBox.Max = New XYZ(bb.Max.X, bb.Max.Y, top)
                End If
                Dim v3 As View3D = View3D.CreateIsometric(doc, getviewfamilytypes(ViewFamily.ThreeDimensional, doc, rows(i, colVft), True).First.Id)
                v3.SetSectionBox(sectBox)
                If vType = "3DLevel" Then
                    zv.threeD2 = v3.Id
                    zv.threeD2Levels.Add(lvl.Id)
                Else
                    zv.threeD1 = v3.Id
                End If
                views.Add(New KeyValuePair(Of String, View)("", v3))
            Case "Elevation"
                Dim vft As ViewFamilyType = getviewfamilytypes(ViewFamily.Elevation, doc, rows(i, colVft).Replace("Disabled:", ""), True).First
                Dim plan As ViewPlan = New FilteredElementCollector(doc).OfClass(GetType(ViewPlan)).Cast(Of ViewPlan).FirstOrDefault(Function(p) Not p.IsTemplate AndAlso (lvl Is Nothing OrElse p.GenLevel IsNot Nothing AndAlso p.GenLevel.Id.IntegerValue = lvl.Id.IntegerValue))
                If plan Is Nothing Then Return box.Name & "{Elevation{FAILED: no plan view to place the marker on}"
                Dim ctr As XYZ = XYZMath.Midpoint(bb.Min, bb.Max)
                Dim marker As ElevationMarker = ElevationMarker.CreateElevationMarker(doc, vft.Id, New XYZ(ctr.X, ctr.Y, bb.Min.Z), plan.Scale)
                If marker.MaximumViewCount < 4 Then Return box.Name & "{Elevation{FAILED: the elevation type's marker holds fewer than four views}"
                Dim corners As List(Of XYZ) = boxCorners(bb)
                For idx As Integer = 0 To 3
                    Dim ev As ViewSection = marker.CreateElevation(doc, plan.Id, idx)
                    ' The side of the zone the view looks at names it: a view looking north
                    ' (towards +Y, its direction pointing back south) is the north elevation.
                    Dim d As XYZ = ev.ViewDirection.Negate
                    Dim side As String
                    If Math.Abs(d.Y) >= Math.Abs(d.X) Then side = If(d.Y > 0, "North", "South") Else side = If(d.X > 0, "East", "West")
                    cropToPoints(ev, corners)
                    Select Case side
                        Case "North" : zv.North = ev.Id
                        Case "East" : zv.East = ev.Id
                        Case "South" : zv.South = ev.Id
                        Case "West" : zv.West = ev.Id
                    End Select
                    views.Add(New KeyValuePair(Of String, View)(If(frm.cbUseNos.Checked, (idx + 1).ToString, side), ev))
                Next
            Case "Section"
                Dim vftId As ElementId = getviewfamilytypes(ViewFamily.Section, doc, rows(i, colVft), True).First.Id
                Dim w As Double = bb.Max.X - bb.Min.X, h As Double = bb.Max.Y - bb.Min.Y
                For n As Integer = 1 To count
                    ' count cuts each way, evenly through the zone: east-west cuts look north,
                    ' north-south cuts look east.
                    For Each ew As Boolean In {True, False}
                        Dim t As Transform = Transform.Identity
                        Dim sb As New BoundingBoxXYZ
                        If ew Then
                            Dim y As Double = bb.Min.Y + h * n / (count + 1)
                            t.Origin = New XYZ((bb.Min.X + bb.Max.X) / 2, y, bb.Min.Z)
                            t.BasisX = XYZ.BasisX : t.BasisY = XYZ.BasisZ : t.BasisZ = XYZ.BasisY.Negate
                            sb.Min = New XYZ(-w / 2, 0, -(bb.Max.Y - y))
                            sb.Max = New XYZ(w / 2, bb.Max.Z - bb.Min.Z, 0)
                        Else
                            Dim x As Double = bb.Min.X + w * n / (count + 1)
                            t.Origin = New XYZ(x, (bb.Min.Y + bb.Max.Y) / 2, bb.Min.Z)
                            t.BasisX = XYZ.BasisY.Negate : t.BasisY = XYZ.BasisZ : t.BasisZ = XYZ.BasisX.Negate
                            sb.Min = New XYZ(-h / 2, 0, -(bb.Max.X - x))
                            sb.Max = New XYZ(h / 2, bb.Max.Z - bb.Min.Z, 0)
                        End If
                        sb.Transform = t
                        Dim vs As ViewSection = ViewSection.CreateSection(doc, vftId, sb)
                        If ew Then zv.SectEW.Add(vs.Id) Else zv.SectNS.Add(vs.Id)
                        views.Add(New KeyValuePair(Of String, View)(If(frm.cbUseNos.Checked, n.ToString, If(ew, "EW", "NS") & n), vs))
                    Next
                Next
            Case Else
                Return box.Name & "{" & vType & "{Not a view type zone views makes}"
        End Select

        Dim nameEle As Element = If(lvl IsNot Nothing, CType(lvl, Element), box)
        For Each kv As KeyValuePair(Of String, View) In views
            Dim v As View = kv.Value
            If IsNumeric(rows(i, colScale)) Then v.Scale = CInt(rows(i, colScale))
            Dim vName As String = zoneName(rows(i, colName), nameEle, box.Name)
            If vName = "" Then vName = box.Name & "-" & vType
            If kv.Key <> "" Then vName &= "-" & kv.Key
            If frm.cbRecreateViews.Checked Then chkViewExists_Delete(vName, True, Nothing, v.ViewType, doc)
            Try
                v.Name = vName
            Catch ex As Exception
                log &= box.Name & "{" & vName & "{Name in use, kept " & v.Name & "}"
            End Try
            If Not String.IsNullOrWhiteSpace(rows(i, colTitle)) Then
                v.Parameter(BuiltInParameter.VIEW_DESCRIPTION).Set(zoneName(rows(i, colTitle), nameEle, box.Name))
            End If
            log &= box.Name & "{" & v.Name & "{Created}"
            If isTrue(rows(i, colSheet)) Then log &= placeOnSheet(frm, rows, i, v, nameEle, box)
            If isTrue(rows(i, colTag)) AndAlso Not TypeOf v Is View3D Then log &= tagZoneView(rows, i, v)
        Next
        Return log
    End Function

    ''' <summary>
    ''' A name from a template: &lt;ScopeBoxName&gt; is the scope box's name, the other
    ''' &lt;parameter&gt;s come from ele.
    ''' </summary>
    Private Shared Function zoneName(template As String, ele As Element, boxName As String) As String
        If String.IsNullOrWhiteSpace(template) Then Return ""
        Return generateParameterisedName(ele, template.Replace("<ScopeBoxName>", boxName).Replace("<ScopeBox>", boxName), True)
    End Function

    ''' <summary>
    ''' Puts the view on a new sheet of the row's title block (the form's when the row says
    ''' &lt;Default&gt;), named and numbered from the row's templates, in the middle of the
    ''' title block's clear area, with the viewport label type of the form (the minor one for a
    ''' Minor scope set).
    ''' </summary>
    Private Shared Function placeOnSheet(frm As zoneViewsForm, rows As String(,), i As Integer, v As View, nameEle As Element, box As Element) As String
        Dim tblock As String = rows(i, colTblock)
        If String.IsNullOrWhiteSpace(tblock) OrElse tblock = "<Default>" Then tblock = frm.lbTblock.Text
        Dim shtName As String = zoneName(rows(i, colSheetName), nameEle, box.Name)
        If shtName = "" Then shtName = v.Name
        Dim sht As ViewSheet = CreateViewSheet(shtName, tblock, False, frm.cbRecreateViews.Checked, True)
        If sht Is Nothing Then Return box.Name & "{" & shtName & "{FAILED: sheet not created}"
        Dim num As String = zoneName(rows(i, colSheetNumber), nameEle, box.Name)
        If num <> "" Then
            Try
                sht.SheetNumber = num
            Catch ex As Exception
            End Try
        End If
        Dim how As SheetSizeDeterminedby
        Dim msg As String = ""
        Dim tb As FamilySymbol = getTblockFamily(tblock, True)
        Dim sz As myTblockSizeClass = getTblockClearAreas(tb, how, msg)
        Dim ctr As XYZ = sz.topLeftPlacementCorner.Add(New XYZ(sz.Width / 2, -sz.Height / 2, 0))
        If how = SheetSizeDeterminedby.NotFound Then ctr = XYZ.Zero
        Dim vp As Viewport = Viewport.Create(v.Document, sht.Id, v.Id, ctr)
        Dim labelName As String = If(rows(i, colSet) = "Minor", frm.lbViewportMin.Text, frm.lbViewport.Text)
        Dim label As ElementType = getViewportLabelFamilies(v.Document).FirstOrDefault(Function(et) et.Name = labelName)
        If label IsNot Nothing Then vp.ChangeTypeId(label.Id)
        Return box.Name & "{" & sht.SheetNumber & " " & sht.Name & "{Sheet created}"
    End Function

    ''' <summary>
    ''' Tags the view as the row's tag columns say (categories, tag type, clash, rotation, origin,
    ''' leader and shared nested families).
    ''' </summary>
    Private Shared Function tagZoneView(rows As String(,), i As Integer, v As View) As String
        Dim catNames As List(Of String) = rows(i, colTagCats).Split(New Char() {","c, ";"c, "/"c, "{"c}, StringSplitOptions.RemoveEmptyEntries).Select(Function(s) s.Trim).ToList
        Dim cats As List(Of Category) = getcatsfromstringlist(catNames)
        Dim rot As Utils.tagRot = Utils.tagRot.Horizontal
        [Enum].TryParse(rows(i, colTagRot), True, rot)
        Dim origin As tagView.textOrigin = tagView.textOrigin.None
        [Enum].TryParse(rows(i, colTagOrigin), True, origin)
        Dim multiCat As String = rows(i, colTagType)
        If String.IsNullOrWhiteSpace(multiCat) Then multiCat = "<None>"
        Dim clash As Boolean = False
        Return tagView.tagAllItemsinView(v, cats, origin, isTrue(rows(i, colTagLeader)), rot, 0.4, Nothing, clash, multiCat,
                                         isTrue(rows(i, colTagClash)), True, isTrue(rows(i, colTagSubFams)), False)
    End Function

End Class
