Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.DB.Mechanical

Imports Autodesk.Revit.UI
Imports System.IO

Imports System.Text.RegularExpressions
Imports System.Runtime.InteropServices

<CLSCompliant(False)>
<Autodesk.Revit.Attributes.Transaction(Autodesk.Revit.Attributes.TransactionMode.Manual)>
<Autodesk.Revit.Attributes.Journaling(Autodesk.Revit.Attributes.JournalingMode.NoCommandData)>
Partial Public Class Utils
    Public Declare Function EndTask Lib "user32.dll" (ByVal hWnd As IntPtr) As Integer
    Public Declare Function FindWindow Lib "user32.dll" Alias "FindWindowA" (ByVal lpClassName As String, ByVal lpWindowName As String) As IntPtr
    Public Declare Function GetWindowThreadProcessId Lib "user32.dll" (ByVal hWnd As IntPtr, ByRef lpdwProcessId As Integer) As Integer
    Public Declare Function SetLastError Lib "kernel32.dll" (ByVal dwErrCode As Integer) As IntPtr
    Public Shared Abort As Boolean
    Public Shared idsplitchar As String = "~"
    Public Shared libraryAssetMap As SortedList(Of String, String)
    Private Shared Property firstAddress As String
    Public Shared Function visibleInView(ByVal doc As Document, ByVal v As View, ByVal eid As ElementId) As Boolean 'aren't al elements in view visible?
        'why is this failing. on list of windows
        Dim VisibilityFilter As New VisibleInViewFilter(doc, v.Id)
        Dim collector As New FilteredElementCollector(doc)
        Dim visible As List(Of ElementId) = collector.WherePasses(VisibilityFilter).WhereElementIsViewIndependent().WhereElementIsNotElementType().ToElementIds
        Dim visible1 As List(Of Element) = collector.WherePasses(VisibilityFilter).WhereElementIsViewIndependent().WhereElementIsNotElementType().ToElements
        Dim eidCheck As ElementId
        For Each eidCheck In visible
            If eidCheck.IntegerValue = eid.IntegerValue Then Return True
        Next
        Return False
    End Function
    ''' <summary>
    ''' wrapper to wilddim compare string
    ''' </summary>
    ''' <param name="findin"></param>
    ''' <param name="find"></param>
    ''' <param name="ignoreCase"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function compareStringsWild(ByVal findin As String, ByVal find As String, Optional ByVal ignoreCase As Boolean = True) As Boolean
        If ignoreCase Then
            Return dgAddFilters.compareVals(findin, find, True)
        End If
        Return dgAddFilters.compareVals(findin, find, False)
    End Function
    Public Shared Function cropToViewElements(ByVal viewID As ElementId, Optional ByVal localDoc As Document = Nothing) As Object
        If localDoc Is Nothing Then localDoc = MYactiveDoc.doc
        Dim ives As View = localDoc.GetElement(viewID)
        Dim allElementsInView As List(Of ElementId) = getAllElementsInView(ives, localDoc)
        Dim ele2 As Element = Nothing
        Dim MinPt As New XYZ
        Dim MaxPt As New XYZ
        Dim firstLoop As Boolean = True
        Dim cbb As BoundingBoxXYZ = Nothing
        For Each el As ElementId In allElementsInView
            ele2 = el.myGetElement(Nothing)
            If ele2 Is Nothing Then Continue For
            If ele2.ToString.ToLower.Contains(".element") Then Continue For
            'get the boundingbox of this element
            cbb = ele2.get_BoundingBox(ives)
            If Not cbb Is Nothing Then
                'get the min and max points.. of every element. 
                If firstLoop Then ' if this is the 1st..
                    firstLoop = False
                    MinPt = cbb.Min
                    MaxPt = cbb.Max
                Else
                    chkMaxMinPts(MinPt, MaxPt, cbb.Min, cbb.Max)
                End If
            End If
        Next
        growBox(MinPt, MaxPt, 0.05, True, True, 10, 1)
        Using t As New Transaction(localDoc, "SetCrop")
            If localDoc.IsModifiable = False Then t.Start()
            ives.CropBox = New BoundingBoxXYZ With {.Min = MinPt, .Max = MaxPt}
            If t.HasStarted Then t.Commit()
        End Using
    End Function

    Public Shared Function getAllWallFacesOfDirection(ByVal e As Element, ByVal normal As XYZ, ByVal opt As Options,
                          Optional ByRef startf As Boolean = False, Optional ByRef endF As Boolean = False,
                          Optional ByRef startFace As Face = Nothing, Optional ByRef endFace As Face = Nothing, Optional allWallFaces As Boolean = False) As List(Of Face)
        Dim w As Wall = TryCast(e, Wall)
        Dim WalllfList As New List(Of Face)
        Dim wt As WallType = e.Document.GetElement(w.GetTypeId)
        Dim l As Line = w.wallcurveline
        Dim WalltDir As XYZ = l.GetEndPoint(0)
        Dim WalltDir2 As XYZ = l.GetEndPoint(1)

        If allWallFaces Or wt.Kind = WallKind.Curtain Then
            opt.IncludeNonVisibleObjects = True
        End If
        Dim ge As GeometryElement = e.get_Geometry(opt)

        'get any face parallel to the normal..
        For Each geoObj As GeometryObject In ge
            Dim Solid As Solid = TryCast(geoObj, Solid)

            If Solid IsNot Nothing Then
                ' This is a solid
                Dim s As Solid = geoObj
                Dim FaceArray As FaceArray = Nothing
                FaceArray = s.Faces
                For Each face As Face In FaceArray
                    Dim myPlanarFace As PlanarFace = TryCast(face, PlanarFace)
                    Dim material As Material = face.MaterialElementId.myGetElement(Nothing)

                    If (myPlanarFace IsNot Nothing) Then
                        If XYZMath.IsParallel(normal, myPlanarFace.FaceNormal) Then
                            WalllfList.Add(face)
                        End If
                    End If
                Next
            End If
        Next

        'only return faces that are exterior to the Opposite face.
        Debug.Print(startf.ToString & " : " & endF)
        Dim startendfaces As List(Of Face) = dims.getEndFacesofParallelFaces(WalllfList)
        If startendfaces.Count = 2 Then
            startf = True
            startFace = startendfaces(0)
            endF = True
            endFace = startendfaces(1)
        End If
        If Not allWallFaces Then
            If WalllfList.Count > 2 Then
                WalllfList = startendfaces
            End If
        End If
        Return WalllfList
    End Function
    ''' <summary>
    ''' gets link of requested contentype potentially from averything loaded and on currentview
    ''' not positive on getting from assembly ( done a couple of years ago)
    ''' </summary>
    ''' <param name="docIn">base document</param>
    ''' <param name="thisGetType">type of elements</param>
    ''' <param name="v">current view or null</param>
    ''' <param name="incLinks">false</param>
    ''' <returns></returns>
    Public Shared Function getAllRefsofType(ByVal docIn As Document, ByVal thisGetType As Type, Optional ByVal v As Autodesk.Revit.DB.View = Nothing, Optional incLinks As Boolean = False) As List(Of Reference)
        Dim docs As New List(Of Document)
        Dim refs As New List(Of Reference)
        Dim doAreas As Boolean = False
        docs.Insert(0, docIn)
        If thisGetType.Equals(GetType(Area)) Then
            thisGetType = GetType(SpatialElement)
            doAreas = True
        End If
        If incLinks Then 'Then do the links
            Dim lis As List(Of RevitLinkInstance) = GetLinkedInstances(docIn, v, Nothing, False)
            For Each ri As RevitLinkInstance In lis
                Dim d As Document = ri.GetLinkDocument()
                If d IsNot Nothing Then
                    Dim fec As FilteredElementCollector
                    If v Is Nothing Then
                        fec = New FilteredElementCollector(d)
                    ElseIf v.Document.PathName <> d.PathName Then
                        fec = New FilteredElementCollector(d)
                        If TypeOf v Is ViewPlan Then
                            Dim lev As Level = myGetElement(myViewplanLevelID(v), Nothing)
                            Dim lH As Double = lev.ProjectElevation
                            Dim vr As PlanViewRange = (TryCast(v, ViewPlan)).GetViewRange
                            Dim topoff As Double = vr.GetOffset(PlanViewPlane.TopClipPlane)
                            Dim cutoff As Double = vr.GetOffset(PlanViewPlane.BottomClipPlane)
                        End If
                    Else
                        fec = New FilteredElementCollector(d, v.Id)

                    End If
                    Dim eles As IList(Of Element) = fec.OfClass(thisGetType).ToElements
                    If doAreas Then
                        Dim tempEles As New List(Of Element)
                        For Each ele As Element In eles
                            If TypeOf ele Is Area Then
                                tempEles.Add(ele)
                            End If
                        Next
                        eles = tempEles
                    End If
                    For Each el As Element In eles
                        Dim thisRef As New Reference(el)
                        refs.Add(thisRef.CreateLinkReference(ri))
                    Next
                End If
            Next
        End If
        For Each d As Document In docs
            Dim fec As FilteredElementCollector
            If v Is Nothing Then
                fec = New FilteredElementCollector(d)
            ElseIf v.Document.PathName <> d.PathName Then
                fec = New FilteredElementCollector(d)
            Else
                fec = New FilteredElementCollector(d, v.Id)
            End If

            Dim eles As IList(Of Element) = fec.OfClass(thisGetType).ToElements

            For Each el As Element In eles
                If doAreas Then
                    If TypeOf (el) Is Area Then 'dont know if doAreas can/should be anything else
                        refs.Add(New Reference(el))
                    End If
                Else
                    refs.Add(New Reference(el))
                End If
            Next

        Next
        Return refs
    End Function
    Public Shared Function drawCurveArray(ByVal curveArray As CurveArray, Optional ByVal asModelLine As Boolean = False) As XYZ
        Dim somethingWasChanged As Boolean = False
        If MYactiveDoc.doc.IsModifiable = False Then
            transStart("draw Lines", False)
            somethingWasChanged = True
        End If

        Dim listap As New List(Of XYZ)
        Dim eidList As New List(Of ElementId)

        For Each curve As Curve In curveArray
            Dim spt As XYZ = curve.GetEndPoint(0)
            Dim ept As XYZ = curve.GetEndPoint(1)

            If asModelLine Then
                Dim modelline As ModelLine = drawModelLine(spt, ept, "")
                eidList.Add(modelline.Id)
            Else
                Dim dl As DetailCurve = ARCWSchedule.ARcreateDetailLine(spt, ept, Nothing)
                eidList.Add(dl.Id)
            End If
        Next
        selectElementSet(eidList)

        If somethingWasChanged Then
            transStop(True, False, False)
        End If
    End Function
    Public Shared Function openFamily(ByVal f As Family, Optional localDoc As Document = Nothing) As Object
        setToMyActiveDocIfNothing(localDoc)
        If localDoc.IsModifiable = True Then
            transStop(True, False, False)
        End If
        Dim app As New Autodesk.Revit.UI.UIApplication(MYactiveApp.app)
        Dim notneeded As String = ""
        If Not f Is Nothing Then
            If f.IsEditable Then
                Command.batchMode = True
                Dim famDoc As Document = localDoc.EditFamily(f)

                Dim avp As ViewPlan = getViewByName(Nothing, famDoc, ViewType.FloorPlan, False, False)
                Dim av As View = famDoc.ActiveView
                If Not avp Is Nothing Then
                    Dim v As ViewPlan = TryCast(openView(avp.Id, New UIDocument(famDoc), "", False), ViewPlan)
                Else
                    Dim avs As ViewSheet = getViewByName(Nothing, famDoc, ViewType.DrawingSheet, False, True)
                    If Not avs Is Nothing Then
                        Dim v As View = openView(avs.Id, New UIDocument(famDoc), "", False)
                    End If

                End If
                Dim famPath As String = famDoc.PathName
                If String.IsNullOrWhiteSpace(famPath) OrElse Not File.Exists(famPath) Then
                    famPath = Command.artemp & f.Name
                    parameterRenamer.saveDoc(famDoc, famPath)
                Else
                    If MsgBoxResult.Yes <> MsgBox("Please note the FAMILY being opened, is being opened from its last save to DISK." & myRepeat(vbNewLine, 2) &
              "This may / may not match your PROJECT family." & myRepeat(vbNewLine, 2) & "Continue?", MsgBoxStyle.YesNo) Then
                        famDoc.Close(False)
                        Command.batchMode = False
                        Return Nothing
                    End If
                    famDoc.Close(False)
                End If
                Command.batchMode = False
                If Not String.IsNullOrWhiteSpace(famPath) Then
                    If File.Exists(famPath) Then
                        Dim lastsavedversion As String = chkRevitfileVersionMatches(famPath)
                        If lastsavedversion <> "" Then
                            Dim resp As Boolean = (MsgBoxResult.Yes = MsgBox("The family file:" & myRepeat(vbCr, 2) & famPath & myRepeat(vbNewLine, 2) &
                                   "was last saved in " & lastsavedversion & ". Continue opening?", MsgBoxStyle.YesNo))
                            If resp Then
                                Try
                                    app.OpenAndActivateDocument(famPath)
                                Catch ex As Exception
                                    notneeded = notneeded & "Failed to open: " & famPath
                                End Try
                            End If
                        Else
                            Try
                                app.OpenAndActivateDocument(famPath)
                            Catch ex As Exception
                                notneeded = notneeded & "Failed to open: " & famPath
                            End Try
                        End If
                    Else
                        famDoc = localDoc.EditFamily(f)

                        If parameterRenamer.saveDoc(famDoc, famPath) Then

                            Try
                                app.OpenAndActivateDocument(famPath)
                            Catch ex As Exception
                                notneeded = notneeded & "Failed to open: " & famPath
                            End Try

                        Else
                            MsgBox("The Family must first be saved to disk -- " & f.Name)

                        End If
                    End If

                Else
                    MsgBox("The Family must first be saved to disk -- " & f.Name)
                End If
            Else
                notneeded = notneeded & "FAILED: Family is not editable{" & f.Name & "}"
            End If
        End If

    End Function

    Public Shared Function getRevitTopLeftLocation(Optional offset As Integer = 0, Optional centre As Boolean = False) As System.Drawing.Point
        Dim iwin As windowUtils.myWindowRect
        windowUtils.windowLocation("revit", iwin)
        If centre Then
            Dim avgx As Object = (iwin.Left + iwin.Right) / 2 + offset
            Dim avgy As Object = (iwin.Top + iwin.Bottom) / 2 + offset
            Return New System.Drawing.Point(avgx, avgy)
        End If
        Return New System.Drawing.Point(iwin.Left + offset, iwin.Top + offset)
    End Function
    Public Shared Function purgeall(Optional ByVal doc As Document = Nothing, Optional ByVal notFamTypes As Boolean = True, Optional ByRef cntAll As Integer = 0, Optional ByRef iLog As String = "") As Integer
        setToMyActiveDocIfNothing(doc)
        Dim elset2 As ICollection(Of ElementId) = Nothing
        PurgeTool.GetPurgeableElements(doc, elset2)

        If Not elset2 Is Nothing Then
            If elset2.Count > 0 Then
                If notFamTypes Then
                    If doc.IsFamilyDocument Then
                        'this filters removes all usedfamily types.. but it tches things that are in families( like nested or in place families
                        'yes, i am curious about that, so i am going to exclude those items from the list from plurge from project unused items.


                        Dim usedCats As List(Of Category) = getAllUsedFamilyTypeCategories(doc)
                        Dim fps As List(Of FamilyParameter) = getAllFamilyParameters(doc)
                        Dim elset3 As New List(Of ElementId)
                        For Each eid As ElementId In elset2
                            Dim ftype As Element = eid.myGetElement(doc)
                            Select Case ftype.GetType
                                Case GetType(FamilySymbol)
                                    Dim fams As FamilySymbol = TryCast(ftype, FamilySymbol)
                                    If Not fams Is Nothing Then
                                        'fams.Category is  a family type
                                        If Not usedCats.myContains(fams.Family.FamilyCategory) Then
                                            elset3.Add(eid)
                                            Continue For
                                        End If
                                    End If
                                Case GetType(Family)
                                    Dim fams As Family = TryCast(ftype, Family)
                                    If Not fams Is Nothing Then
                                        'fams.Category is  a family type
                                        If Not usedCats.myContains(fams.FamilyCategory) Then
                                            elset3.Add(eid)
                                            Continue For
                                        End If
                                    End If

                                Case Else
                                    elset3.Add(eid)
                            End Select
                        Next
                        elset2 = elset3
                    End If

                End If
                iLog = ""
                For Each ele As ElementId In elset2
                    Dim ele2 As Element = ele.myGetElement(doc)
                    iLog &= ele2.Name & "{" & ele2.GetType.ToString & vbNewLine
                Next

                Dim cntTotal As Integer = elset2.Count
                If doc.IsModifiable = False Then
                    Using t As New Transaction(doc, "Purge Unused")
                        t.Start()
                        cntAll = doc.Delete(elset2).Count
                        t.Commit()
                        Return cntTotal
                    End Using
                Else
                    cntAll = doc.Delete(elset2).Count
                    Return cntTotal
                End If
            End If
        End If
        Return 0
    End Function

    Public Shared Function getallinplaceFamilies(doc As Document) As List(Of FamilyInstance)
        Dim fecin As List(Of FamilyInstance) = getAllFamilyInstances(If(doc, setActiveView(Nothing, Nothing).Document), Nothing, Nothing, Nothing)
        Dim fips As New List(Of FamilyInstance)
        For Each fi As FamilyInstance In fecin
            If fi.Symbol.Family.IsInPlace Then fips.Add(fi)
        Next
        Return fips
    End Function
    Public Shared Function getViewViewportOnViewSheet(ByVal sheet As ViewSheet, ByVal viewID As ElementId) As Viewport
        If sheet Is Nothing Then Return Nothing
        Dim viewportList As List(Of ElementId) = sheet.GetAllViewports
        Dim vp As Viewport
        For Each a As ElementId In viewportList
            vp = a.myGetElement(sheet.Document)
            If vp.ViewId.IntegerValue = viewID.IntegerValue Then
                Return vp
            End If
        Next
        Return Nothing

    End Function
    Public Shared Function getViewViewportOnViewSheetold(ByVal sheet As ViewSheet, ByVal viewID As ElementId) As Viewport
        Dim viewportList As List(Of Element) = New FilteredElementCollector(MYactiveDoc.doc, sheet.Id).OfClass(GetType(Viewport)).WhereElementIsNotElementType().ToElements
        For Each vp As Viewport In viewportList
            If vp.ViewId.IntegerValue = viewID.IntegerValue Then
                Return vp
            End If
        Next
        Return Nothing
    End Function

    Public Shared Function deleteElement(ByVal e As Element) As Boolean
        If e Is Nothing Then Return False
        If e.IsValidObject = False Then Return False
        If e.Document.IsModifiable Then
            e.Document.Delete(e.Id)
            Return True
        End If
        Using t As New Transaction(e.Document, "Delete Element")
            t.Start()
            e.Document.Delete(e.Id)
            t.Commit()
        End Using
        Return True
    End Function
    Public Shared Function createSharedParameterDefinitionHeader(Optional ByVal group As String = "Exported") As String()
        Dim l As New List(Of String)
        l.Add("# This is a Revit shared parameter file.")
        l.Add("# Do not edit manually.")
        l.Add("*META" & vbTab & "VERSION" & vbTab & "MINVERSION")
        l.Add("META" & vbTab & "2" & vbTab & "1")
        l.Add("*GROUP" & vbTab & "ID" & vbTab & "NAME")
        l.Add("GROUP" & vbTab & "1" & vbTab & group)

        If CInt(Command.RevitVersion) < 20 Then
            l.Add("*PARAM" & vbTab & "GUID" & vbTab & "NAME" & vbTab & "DATATYPE" & vbTab & "DATACATEGORY" & vbTab & "GROUP" & vbTab & "VISIBLE" & vbTab & "DESCRIPTION" & vbTab & "USERMODIFIABLE")
        Else
            'v2023 and 24 have added an additional field: HIDEWHENNOVALUE
            l.Add("*PARAM" & vbTab & "GUID" & vbTab & "NAME" & vbTab & "DATATYPE" & vbTab & "DATACATEGORY" & vbTab & "GROUP" & vbTab & "VISIBLE" & vbTab & "DESCRIPTION" & vbTab & "USERMODIFIABLE" & vbTab & "HIDEWHENNOVALUE")
        End If

        Return l.ToArray

    End Function
End Class
