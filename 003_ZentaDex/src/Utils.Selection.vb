' Helpers that create Revit section, 3D, plan and sheet views, and turn element geometry or curve
' endpoints into bounding boxes. The view builders rely on shared state in MYactiveDoc,
' MYactiveUIDoc and MYactiveTrans, so those must be set before any call. Several of them open and
' close that shared transaction through transStart and transStop. leaveTransRunning lets a caller
' keep the transaction open afterwards. Name clashes go through chkViewExists_Delete, where a True
' result is treated here as the name still being taken.
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.UI.Events
Imports System.CodeDom
Imports System.Security.Cryptography
Imports System.Windows.Media.Media3D
Imports Autodesk.Revit.UI.Selection
Imports System.Windows.Documents

Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI

Partial Public Class Utils
#Region "Bounding Box Object"
  ''' <summary>
  ''' Starts no transaction of its own, so the caller must already have the document modifiable; doc
  ''' falls back to MYactiveDoc.doc when omitted.
  ''' </summary>
  Public Shared Function createSect(viewSectBoundingBox As BoundingBoxXYZ, Optional doc As Document = Nothing)
    If doc Is Nothing Then
      doc = MYactiveDoc.doc
    End If
    ' The collector holds only ViewFamilyType elements, so the cast always succeeds and the filter
    ' keeps just the Section family types.
    Dim vftList = New FilteredElementCollector(doc).OfClass(GetType(ViewFamilyType)) _
      .Select(Function(elem) New With {elem, .vftype = TryCast(elem, ViewFamilyType)}) _
      .Where(Function(a) a.vftype.ViewFamily = Autodesk.Revit.DB.ViewFamily.Section) _
      .Select(Function(a) a.vftype)
    Dim v As ViewSection
    ' The first matching section type is used; First throws if the document has no section view
    ' type.
    v = ViewSection.CreateSection(doc, vftList.First().Id, viewSectBoundingBox)
    Return v
  End Function
  Public Shared Function CreateView3d(vName As String, uiDoc As Autodesk.Revit.UI.UIDocument, Optional pt1 As XYZ = Nothing, Optional pt2 As XYZ = Nothing, Optional activate As Boolean = True, Optional scale As Double = 0, Optional exBB As BoundingBoxXYZ = Nothing, Optional leaveTransRunning As Boolean = False) As View3D
    Dim doc As Document = uiDoc.Document
    Dim tmpName = vName
    ' When the active view already carries vName, the new view is built as vName & "tmp" (for
    ' example "3D" becomes "3Dtmp") and renamed to vName only at the end, after activation.
    If doc.ActiveView.Name = vName Then
      tmpName = vName & "tmp"
    End If
    Dim t1 As Transaction = New Transaction(doc, "Create3Dview")
    Dim wastransrunning As Boolean = False
    ' wastransrunning is set only when this method started t1 itself, so t1 is rolled back or
    ' committed only in that case.
    If Not (doc.IsModifiable) Then
      t1.Start()
      wastransrunning = True
    End If
    If chkViewExists_Delete(vName, True) Then
      If wastransrunning Then t1.RollBack()
      Return Nothing
    End If
    Dim view3d As View3D
    ' In a family document a creation failure is logged and Nothing returned; in a project
    ' document the exception propagates to the caller.
    If doc.IsFamilyDocument Then
      Try
        view3d = create3d(doc)
      Catch ex As Exception
        writelog("3D view not appropriate for " & uiDoc.Document.PathName)
        If leaveTransRunning = False Then transStop()
        Return Nothing
      End Try
    Else
      view3d = create3d(doc)

    End If


    ' A rename failure is ignored and the view keeps whatever name Revit gave it.
    If Not (String.IsNullOrWhiteSpace(tmpName)) Then
      Try
        view3d.Name = tmpName
      Catch ex As Exception

      End Try
    End If
    view3d.Parameter(BuiltInParameter.VIEW_DETAIL_LEVEL).Set(3)
    ' Makes the new 3D view the document's preview view and forces that preview to refresh.
    Dim previewSettings As DocumentPreviewSettings = doc.GetDocumentPreviewSettings()
    previewSettings.PreviewViewId = view3d.Id
    previewSettings.ForceViewUpdate(True)
    Dim cropbb = New BoundingBoxXYZ()
    ' pt1 and pt2 become the section box; if the first SetSectionBox throws, the box is passed
    ' through myOrderBB and tried once more, and a second failure is shown only when debugAr is
    ' set.
    If Not (pt1 Is Nothing) Then
      cropbb.Min = pt1
      cropbb.Max = pt2
      Try
        view3d.GetSectionBox()
        view3d.SetSectionBox(cropbb)
      Catch ex As Exception
        cropbb = myOrderBB(cropbb)
        Try
          view3d.SetSectionBox(cropbb)
        Catch ex2 As Exception
          If debugAr Then
            MsgBox("Failed Set Section Box" & ex2.Message)
          End If

        End Try
      End Try
    End If
    ' exBB is applied after any pt1/pt2 box, so it replaces it.
    If Not exBB Is Nothing Then

      view3d.SetSectionBox(exBB)
    End If
    hideScopeBoxes(view3d)
    If scale <> 0 Then view3d.Scale = scale
    ' Closes the shared transaction first; t1 is committed only if this method opened it and the
    ' document is still modifiable.
    If leaveTransRunning = False Then transStop()

    If wastransrunning And doc.IsModifiable Then t1.Commit()
    Try
        If activate = True Then

            If wastransrunning And doc.IsModifiable Then t1.Commit()
            Dim transWasRunning As Boolean = False
            ' UIDocument.ActiveView cannot be changed inside a transaction, so any open one is
            ' stopped and its name saved to restart it afterwards. Any exception in this block,
            ' including from reading the shared transaction's name, ends in the activation
            ' message.
            Dim tname As String = MYactiveTrans.trans.GetName()
            If doc.IsModifiable Then
          transStop()
          transWasRunning = True
        End If
        MYactiveUIDoc.uidoc.ActiveView = view3d
            If transWasRunning And leaveTransRunning = True Then
                transStart(tname)
            End If
        End If
    Catch ex As Exception
      MsgBox("The view " & vName & " has been created. Unable to activate the view.")
    End Try
    ' Only in the temporary-name case: with the old view no longer active, the name is cleared and
    ' the new view takes vName; if the name is still taken, the "tmp" name stays.
    If vName <> tmpName Then
      Dim tname As String = "Delete View"
      If Not doc.IsModifiable Then
        transStart(tname)
      Else
        tname = MYactiveTrans.trans.GetName()
      End If
      If Not chkViewExists_Delete(vName, True) Then
        view3d.Name = vName
        transStop()
        If leaveTransRunning = True Then transStart(tname)
      End If
    End If
    Return view3d
  End Function
  ''' <summary>
  ''' Always starts its own "CreatePlanView" transaction, and on the normal and failed-creation
  ''' paths closes it unless leaveTransRunning is True.
  ''' </summary>
  Public Shared Function CreateViewPlan(vName As String, bb As BoundingBoxXYZ, Optional elements As ElementSet = Nothing, Optional scale As Double = 0, Optional leaveTransRunning As Boolean = False) As ViewPlan
    Dim doc = MYactiveUIDoc.uidoc.Document()
    If elements Is Nothing Then elements = New ElementSet()
    transStart("CreatePlanView", False) '-----------------------------------------------------------Trans:Start-----------
    If chkViewExists_Delete(vName, True, Nothing, ViewType.Undefined, Nothing, False, Nothing, Nothing, Nothing) Then
      MsgBox("Unable to delete " & vName)
      Return Nothing
    End If
    Dim filter = New FilteredElementCollector(doc)
    Dim vDtypes = filter.OfClass(GetType(ViewFamilyType)).ToElements
    Dim vdID
    ' Walks the same collector that ToElements already narrowed to ViewFamilyType and takes the
    ' first type whose name contains "loor", matching both "Floor" and "floor".
    For Each vdType As ViewFamilyType In filter
      If vdType.Name.Contains("loor") Then
        vdID = vdType.Id
        Exit For
      End If
    Next
    Dim levelID
    ' The level comes from the first element whose LevelId resolves through getLevelbyID.
    For Each el As Element In elements
      If Not (getLevelbyID(el.LevelId, Nothing) Is Nothing) Then
        levelID = el.LevelId
        Exit For
      End If
    Next
    ' Failing that, the first nested family instance's parent level is used; non-FamilyInstance
    ' elements make TryCast return Nothing and the exception is swallowed. getSetLevel is the last
    ' fallback.
    If levelID Is Nothing Then
      For Each el As Element In elements
        Try
          If Not (TryCast(el, FamilyInstance).SuperComponent Is Nothing) Then
            levelID = TryCast(el, FamilyInstance).SuperComponent.LevelId
            Exit For
          End If
        Catch ex As Exception
        End Try

      Next
      If levelID Is Nothing Then
        levelID = getSetLevel("", MYactiveDoc.doc, True, False, False, False, False).Id
      End If

    End If
    Dim vp As ViewPlan
    ' Creation failures are swallowed so that vp stays Nothing and the next block closes the
    ' transaction and returns Nothing.
    If Not vdID Is Nothing And Not levelID Is Nothing Then
      Try
        vp = ViewPlan.Create(doc, vdID, levelID)
      Catch ex As Exception
      End Try

    End If
    If vp Is Nothing Then
      If leaveTransRunning = False Then transStop(False, False, False)
      Return Nothing
    End If
    vp.Name = vName
    hideScopeBoxes(vp)
    ' bb becomes the plan's crop region, which is both shown and enforced.
    vp.CropBox = bb
    vp.CropBoxVisible = True
    vp.CropBoxActive = True
    If scale <> 0 Then vp.Scale = scale
    If leaveTransRunning = False Then transStop(False, False, False)
    Return vp

  End Function
  ''' <summary>
  ''' Starts no transaction, so the caller must have the document modifiable. With deleteExisting
  ''' False, the name is passed through myIncrement until chkViewExists_Delete, without deleting,
  ''' reports it free.
  ''' </summary>
  Public Shared Function CreateViewSheet(vName As String, fs As FamilySymbol, Optional deleteExisting As Boolean = False) As ViewSheet

    ' A blank name is only logged; creation continues and the sheet keeps Revit's default name.
    If String.IsNullOrWhiteSpace(vName) Then
      writelog("Attempt to create a sheet with a null name", "", False, False, False, False, False, False)
    End If
    If fs Is Nothing Then
      MsgBox("You must provide a title block family symbol.")
      Return Nothing
    End If

    Dim sheetTitleID As ElementId
    Dim vs As ViewSheet
    If deleteExisting Then
      If chkViewExists_Delete(vName, deleteExisting, Nothing, ViewType.Undefined, Nothing, False, Nothing, Nothing, Nothing) Then
        MsgBox("Unable to delete " & vName)
        Return Nothing
      End If
    Else
      Dim tmpName = vName
      While chkViewExists_Delete(tmpName, False, Nothing, ViewType.Undefined, Nothing, False, Nothing, Nothing, Nothing)
        tmpName = myIncrement(tmpName, 1, False, True)
      End While
      vName = tmpName
    End If
    sheetTitleID = fs.Id
    If Not sheetTitleID Is Nothing Then
      vs = ViewSheet.Create(MYactiveDoc.doc, sheetTitleID)
    End If

    Try
      If Not String.IsNullOrWhiteSpace(vName) Then
        vs.Name = vName
      End If
    Catch ex As Exception
      writelog(ex.Message & vbCrLf & ex.StackTrace, "", False, False, False, False, False, False)
    End Try
    Try
      If Not String.IsNullOrWhiteSpace(vName) Then
        vs.Name = vName
      End If
    Catch ex As Exception
      writelog(ex.Message & vbCrLf & ex.StackTrace, "", False, False, False, False, False, False)
    End Try
    Return vs
  End Function
  ''' <summary>
  ''' Opens its own "CreateSheet" transaction only when the document is not already modifiable, and
  ''' closes it on each return path it reaches in that case.
  ''' </summary>
  Public Shared Function CreateViewSheet(vName As String, tblockName As String, Optional nwcSht As Boolean = False, Optional deleteExisting As Boolean = False, Optional allowDuplicateNames As Boolean = False) As ViewSheet
    If String.IsNullOrWhiteSpace(vName) Then
      writelog("Attempt to create a sheet with a null name", "", False, False, False, False, False, False)
    End If
    If String.IsNullOrWhiteSpace(tblockName) Then
      MsgBox("You must provide a title block name using a colon separated name and type eg. Tblock:A1")
      Return Nothing
    End If
    Dim isModifiable = MYactiveDoc.doc.IsModifiable
    If Not isModifiable Then transStart("CreateSheet", False)
    Dim sheetTitleID As ElementId
    Dim vs As ViewSheet
    Dim tblockFMLY As FamilySymbol
    If deleteExisting Then
      If chkViewExists_Delete(vName, deleteExisting, Nothing, ViewType.Undefined, Nothing, False, Nothing, Nothing, Nothing) Then
        MsgBox("Unable to delete " & vName)
        If Not isModifiable Then transStop(False, False, False)
        Return Nothing
      End If
    Else
      Dim tmpName = vName
      ' With allowDuplicateNames True, the free-name search is skipped and vName is used as given.
      If allowDuplicateNames = False Then
        While chkViewExists_Delete(tmpName, False, Nothing, ViewType.Undefined, Nothing, False, Nothing, Nothing, Nothing)
          tmpName = myIncrement(tmpName, 1, False, True)
        End While
      End If
      vName = tmpName
    End If
    tblockFMLY = getTblockFamily(tblockName, False, Nothing)
    ' If getTblockFamily finds nothing, the id stays InvalidElementId, which ViewSheet.Create
    ' accepts as a sheet with no title block.
    sheetTitleID = ElementId.InvalidElementId
    If Not tblockFMLY Is Nothing Then
      sheetTitleID = tblockFMLY.Id
    End If

    If Not sheetTitleID Is Nothing Then
      vs = ViewSheet.Create(MYactiveDoc.doc, sheetTitleID)
    End If

    Try
      If Not String.IsNullOrWhiteSpace(vName) Then
        vs.Name = vName
      End If
    Catch ex As Exception
      writelog(ex.Message & vbCrLf & ex.StackTrace, "", False, False, False, False, False, False)
    End Try
    Try
      If Not String.IsNullOrWhiteSpace(vName) Then
        vs.Name = vName
      End If
    Catch ex As Exception
      writelog(ex.Message & vbCrLf & ex.StackTrace, "", False, False, False, False, False, False)
    End Try
    ' Strips any existing "nwc" before prefixing it, so "A101" becomes "nwcA101" and "nwcA101"
    ' stays "nwcA101".
    If nwcSht Then vs.SheetNumber = "nwc" & vs.SheetNumber.Replace("nwc", "")
    If Not isModifiable Then transStop(False, False, False)
    Return vs

  End Function
  ''' <summary>
  ''' Fits the view's crop box in X and Y around the selected elements while keeping its Z range,
  ''' and returns the box; a Nothing view gives Nothing.
  ''' </summary>
  Public Shared Function cropToItems(ss As Autodesk.Revit.DB.ElementSet, view3d As View3D) As BoundingBoxXYZ
    If view3d Is Nothing Then
      Return Nothing
    End If
    Dim bb = view3d.CropBox
    Dim trns = bb.Transform
    Dim inversetrns = trns.Inverse()
    Dim minx As Double = 0
    Dim miny As Double = 0
    Dim maxx As Double = 0
    Dim maxy As Double = 0
    Dim firstPoint = True
    Dim allPoints = New List(Of XYZ)
    ' Points are gathered from tessellated solid edges, both direct and one level inside geometry
    ' instances; GetInstanceGeometry already yields them in model coordinates, and deeper
    ' instances or non-solid geometry add nothing.
    For Each el As Element In ss
      If Not (el Is Nothing) Then
        Dim myGeomOptions = New Options()
        myGeomOptions.IncludeNonVisibleObjects = True
        Dim el_geom = el.Geometry(myGeomOptions)
        If Not (el_geom Is Nothing) Then
          For Each obj As GeometryObject In el_geom
            If TypeOf obj Is Solid Then
              Dim someSolid As Solid = TryCast(obj, Solid)
              For Each e As Edge In someSolid.Edges

                For Each pnt In e.Tessellate
                  allPoints.Add(pnt)
                Next

              Next
            ElseIf TypeOf obj Is GeometryInstance Then
              Dim someGeomInst As GeometryInstance = TryCast(obj, GeometryInstance)
              Dim myTrnsform = CType(obj, GeometryInstance).Transform
              Dim otherGeom As GeometryElement = someGeomInst.GetInstanceGeometry

              For Each geomObj As GeometryObject In someGeomInst.GetInstanceGeometry
                If TypeOf geomObj Is Solid Then
                  Dim someSolid As Solid = TryCast(geomObj, Solid)
                  For Each e As Edge In someSolid.Edges

                    For Each pnt In e.Tessellate
                      allPoints.Add(pnt)
                    Next

                  Next
                End If
              Next

            End If
          Next
        End If
      End If
    Next
    ' The inverse of the crop box transform puts each point into the box's own axes, so X and Y
    ' are measured across the view.
    Dim allTPoints = New List(Of XYZ)
    For Each pnt In allPoints
      Dim tPnt = inversetrns.OfPoint(pnt)
      allTPoints.Add(tPnt)
    Next
    For Each pnt In allTPoints
      If firstPoint Then
        minx = pnt.X
        miny = pnt.Y
        maxx = pnt.X
        maxy = pnt.Y
        firstPoint = False
      Else
        If minx > pnt.X Then minx = pnt.X
        If miny > pnt.Y Then miny = pnt.Y
        If maxx < pnt.X Then maxx = pnt.X
        If maxy < pnt.Y Then maxy = pnt.Y
      End If

    Next
    ' Pads each axis by 5% of its span on both sides; for example x from 0 to 20 gives a margin of
    ' 1 and a range of -1 to 21.
    Dim margin As Double
    margin = 0.05 * (maxx - minx)
    minx = minx - margin
    maxx = maxx + margin
    margin = 0.05 * (maxy - miny)
    miny = miny - margin
    maxy = maxy + margin
    ' With no points, or a zero span in X or Y, the box is returned unchanged.
    If maxx - minx > 0 And maxy - miny > 0 Then
      bb.Max = New XYZ(maxx, maxy, bb.Max.Z)
      bb.Min = New XYZ(minx, miny, bb.Min.Z)
    End If
    Return bb
  End Function
  ''' <summary>
  ''' Builds an axis-aligned box from curve endpoints only, so an arc bulging past its ends is not
  ''' fully enclosed; for example one line from (0,0,0) to (10,5,0) gives Min (0,0,0) and Max
  ''' (10,5,0). A Nothing or empty list gives Nothing.
  ''' </summary>
  Public Shared Function curveListasBoundingbox(cl As List(Of Curve)) As BoundingBoxXYZ
    If cl Is Nothing Then
      Return Nothing
    End If
    If cl.Count = 0 Then
      Return Nothing
    End If
    Dim firstPnt = cl.First().GetEndPoint(0)
    Dim minx As Double = firstPnt.X
    Dim miny As Double = firstPnt.Y
    Dim minz As Double = firstPnt.Z
    Dim maxx As Double = firstPnt.X
    Dim maxy As Double = firstPnt.Y
    Dim maxz As Double = firstPnt.Z
    For Each cr As Curve In cl
      For Index As Integer = 0 To 1
        Dim endPoint = cr.GetEndPoint(Index)
        minx = Math.Min(endPoint.X, minx)
        miny = Math.Min(endPoint.Y, miny)
        minz = Math.Min(endPoint.Z, minz)

        maxx = Math.Max(endPoint.X, maxx)
        maxy = Math.Max(endPoint.Y, maxy)
        maxz = Math.Max(endPoint.Z, maxz)
      Next
    Next
    Dim bb = New BoundingBoxXYZ With {
      .Min = New XYZ(minx, miny, minz),
      .Max = New XYZ(maxx, maxy, maxz)
    }
    Return bb
  End Function
  ''' <summary>
  ''' Returns a fixed closed square, 10 by 10 in Revit internal units (feet), in the XY plane at Z
  ''' 0, with its four lines running p1 to p2 to p3 to p4 and back to p1.
  ''' </summary>
  Public Shared Function defCurveArray(doc As Document) As CurveArray
    Dim cura As New CurveArrArray
    Dim sk As New CurveArray
    Dim p1 As XYZ
    Dim p2 As XYZ
    Dim p3 As XYZ
    Dim p4 As XYZ
    p1 = New XYZ(0, 0, 0)
    p2 = New XYZ(10, 0, 0)
    p3 = New XYZ(10, 10, 0)
    p4 = New XYZ(0, 10, 0)
    Dim l1 = Line.CreateBound(p1, p2)
    Dim l2 = Line.CreateBound(p2, p3)
    Dim l3 = Line.CreateBound(p3, p4)
    Dim l4 = Line.CreateBound(p4, p1)
    sk.Append(l1)
    sk.Append(l2)
    sk.Append(l3)
    sk.Append(l4)
    Return sk
  End Function
#End Region
End Class
