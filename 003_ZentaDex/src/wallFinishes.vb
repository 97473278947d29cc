' Implements a Revit external command that fills room finish parameters with the marks and
' descriptions of the materials around each room. Execute stores the application and active UI
' document in shared fields and passes control to RunMain. RunMain's dialog loop either runs a
' manual picking helper or runs the automatic pass over one room or over all rooms. The automatic
' pass gets floor and ceiling materials by ray casts in a dedicated 3D view. It then turns each
' boundary segment into a '{'-delimited record, merges coincident records, orders them from a
' chosen start wall and writes them to numbered or compass-named room parameters. setupParams must
' succeed first, because it creates the shared parameters that every writer targets.
Imports System.Windows
Imports System.Windows.Controls

Imports Autodesk.Revit
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Structure
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.DB.Analysis
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Selection

''' <summary>
''' Main class to assign wall finishes
''' </summary>
''' <remarks></remarks>
<Transaction(TransactionMode.Manual), Journaling(JournalingMode.NoCommandData)> Public Class wallFinishes
  Implements Autodesk.Revit.UI.IExternalCommand
  ''' <summary>
  ''' Shared so that the picking helpers (changeUpdates, assignWall, assignWalls, assignFloorCeil,
  ''' roomInfo) prompt through the same UI document that Execute captured; every PickObject call in
  ''' the class goes through it.
  ''' </summary>
  Public Shared mdoc As UIDocument
  Public Shared app As Autodesk.Revit.ApplicationServices.Application
  Public Shared commandData As ExternalCommandData
  ''' <summary>
  ''' Joins mark and description in the compileTag overloads. RunMain overwrites it with the form's
  ''' separator text on every pass of its dialog loop, so tags always use the separator currently
  ''' typed in the form.
  ''' </summary>
  Public sep As String = " - "
  Public fdoc As Document

  ''' <summary>
  ''' Main Code Entry Point
  ''' </summary>
  ''' <param name="commandData"></param>
  ''' <param name="message"></param>
  ''' <param name="elements"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function Execute(ByVal commandData As Autodesk.Revit.UI.ExternalCommandData, ByRef message As String, ByVal elements As Autodesk.Revit.DB.ElementSet) As Autodesk.Revit.UI.Result Implements Autodesk.Revit.UI.IExternalCommand.Execute
    ' The shared app and mdoc fields must be set before RunMain runs, because the selection
    ' helpers read mdoc rather than taking a document argument.
    app = commandData.Application.Application
    mdoc = commandData.Application.ActiveUIDocument 'get the active document from within Revit
    myDocInit(commandData)
    timedLicenseCheck.regularCheckLicense()
    ' RunMain opens and closes its own named transactions; transStop(True) is called once it
    ' returns, including after its early Exit Sub paths.
    RunMain()
    transStop(True)
  End Function
  ''' <summary>
  ''' 
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub RunMain()
    ' A "Paint" transaction is started before the dialog loop; inside the loop each block of edits
    ' is wrapped in its own named transStart/transStop pair.
    transStart("Paint") 'start transaction
    ' The form is created once, outside the loop, so the user's choices stay in place each time
    ' the dialog is shown again.
    Dim wfForm As New WallFinishesForm
    Dim roomFilter As RoomSelectionFilter
    Dim errs As String = ""
    Dim rooms As IList(Of Element)
    Dim seq As Boolean = True
    Dim minLength As Double
    Dim tol As Double
    Dim matMark As Boolean = True
    Dim matDesc As Boolean = True
    Dim NEWSselect As Boolean = False
    ' Each button on the form closes it with OK. A manual tool then uses Continue While to show
    ' the dialog again. Cancelling the dialog, or finishing an automatic run, leaves the loop.
    While wfForm.ShowDialog = Windows.Forms.DialogResult.OK
      transStart("FinishParams") 'start transaction
      sep = wfForm.tbSep.Text
      ' Sequential mode only needs the numbered parameters, while compass mode also needs
      ' North/East/South/West, so setupParams is told which probe parameter to check. A False
      ' return means the user declined the prompt, and the command ends.
      If wfForm.rbSeq.Checked Then
        seq = True
        If setupParams(False) = False Then transStop() : Exit Sub 'end transaction
      Else
        seq = False
        If setupParams(True) = False Then transStop() : Exit Sub 'end transaction
      End If
      transStop() 'end transaction
      If wfForm.cbMark.Checked = True Then matMark = True Else matMark = False
      If wfForm.cbDesc.Checked = True Then matDesc = True Else matDesc = False
      If wfForm.rbArea.Checked = True Then NEWSselect = True Else NEWSselect = False
      Dim cleanCols As Boolean = wfForm.cbCols.Checked
      ' If the typed length cannot be converted, minLength falls back to 0, and then any wall with
      ' a positive Length is kept.
      Try
        minLength = unitsProjtoNative(wfForm.tbMinLength.Text) 'will not work if there is not unit attached
      Catch ex As Exception
        minLength = 0
      End Try
      ' tol is the starting angular half-width, in degrees, for getMainWall, which widens it in
      ' steps of 5 up to 45 when nothing matches.
      tol = wfForm.spTol.Value
      Dim fc As New FilteredElementCollector(MYactiveDoc.doc)
      rooms = New List(Of Element)
      ' ActiveControl tells which button closed the dialog. cmdOK collects every room in the
      ' document for the batch run. The manual tools below act through their own picks and then
      ' return to the dialog without using rooms.
      If wfForm.ActiveControl.Equals(wfForm.cmdOK) Then
        rooms = fc.OfCategory(Autodesk.Revit.DB.BuiltInCategory.OST_Rooms).ToElements
      ElseIf wfForm.ActiveControl.Equals(wfForm.cmdRmInfo) Then
        roomInfo()
        Continue While
      ElseIf wfForm.ActiveControl.Equals(wfForm.cmdNorth) Then
        assignWall("WallFinish_North_ZentaDex", matMark, matDesc)
        Continue While
      ElseIf wfForm.ActiveControl.Equals(wfForm.cmdSouth) Then
        assignWall("WallFinish_South_ZentaDex", matMark, matDesc)
        Continue While
      ElseIf wfForm.ActiveControl.Equals(wfForm.cmdEast) Then
        assignWall("WallFinish_East_ZentaDex", matMark, matDesc)
        Continue While
      ElseIf wfForm.ActiveControl.Equals(wfForm.cmdWest) Then
        assignWall("WallFinish_West_ZentaDex", matMark, matDesc)
        Continue While
      ElseIf wfForm.ActiveControl.Equals(wfForm.cmdSequence) Then
        assignWalls(False, matMark, matDesc)
        Continue While
      ElseIf wfForm.ActiveControl.Equals(wfForm.cmdNESW) Then
        assignWalls(True, matMark, matDesc)
        Continue While
      ElseIf wfForm.ActiveControl.Equals(wfForm.cmdPickFlrCeil) Then
        assignFloorCeil(wfForm.cbIntense.Checked, wfForm.nsGrid.Value, matMark, matDesc)
        Continue While
      ElseIf wfForm.ActiveControl.Equals(wfForm.cmdIgnore) Then
        changeUpdates(True)
        Continue While
      ElseIf wfForm.ActiveControl.Equals(wfForm.cmdNoIgnore) Then
        changeUpdates(False)
        Continue While
      ElseIf wfForm.ActiveControl.Equals(wfForm.cmdRoom) Or wfForm.ActiveControl.Equals(wfForm.cmdFlrCeil) Then
        roomFilter = New RoomSelectionFilter
        Try
          Dim newroom As Reference = mdoc.Selection.PickObject(ObjectType.Element, roomFilter, "Pick Room")
          If Not newroom Is Nothing Then
            rooms.Clear()
            rooms.Insert(0, MYactiveDoc.doc.GetElement(newroom.ElementId))
          End If
        Catch ex As Exception
          Continue While
        End Try
      End If
      Dim pf As New ProgressForm
      ' The progress form is only set up for batches of more than one room; a single room gets the
      ' interactive ignore prompt further down instead.
      If rooms.Count > 1 Then
        pf.HelpButton = True
        pf.Show() 'show the dialog
        pf.pBar.Minimum = 0
        pf.pBar.Maximum = rooms.Count
        pf.pBar.Step = 1
        pf.myBringToFront()
        ' Abort is shared state read after each room. Clearing it here stops a cancel from an
        ' earlier run from ending this one.
        Abort = False

      End If 'to progress bar
      ' The ray casts in getFloorAndCeilingMats need a 3D view in which only floors and ceilings
      ' are visible. That view is looked up by name and created only when missing, so later runs
      ' reuse it.
      Dim viewName As String = "ZentaDex-FloorCeil"
      Dim flrCeilView As View3D = getViewByName(viewName)
      If flrCeilView Is Nothing Then
        transStart("FloorCeilView")
        flrCeilView = Utils.CreateView3d(viewName, MYactiveUIDoc.uidoc)
        ' Hides every bindable category. A category that refuses to be hidden throws and is
        ' skipped. Floors and Ceilings are then switched back on.
        For Each c As Category In Utils.allCatsBindable(False)
          Try
            c.Visible(flrCeilView) = False
          Catch ex As Exception

          End Try

        Next
        getCat("Floors").Visible(flrCeilView) = True
        getCat("Ceilings").Visible(flrCeilView) = True
        transStop()
      End If
      Dim ignoreStr As String = ""
      Dim ignoreCount As Integer = 0
      Dim unboundStr As String = ""
      Dim unboundCount As Integer = 0
      Dim errMsg As String = ""
      For Each r As Autodesk.Revit.DB.Architecture.Room In rooms
        Dim flrMats() As String
        Dim flrMatM As String
        Dim flrMatD As String
        Dim clgMatM As String
        Dim clgMatD As String
        If rooms.Count > 1 Then
          ' PerformStep plus DoEvents let the progress form repaint and update its label while the
          ' batch runs on the UI thread.
          pf.pBar.PerformStep()
          pf.label.Text = r.Name
          System.Windows.Forms.Application.DoEvents()
        Else
          ' For a single flagged room, answering Yes to the first prompt writes "0" to the flag,
          ' so the check below lets the room through. Answering No to both prompts skips the room.
          If GetSetParVal(r, "DisableFinishUpdate_ZentaDex") = "1" Then
            If MsgBox("This room is set to be ignored. Do you wish to include this room in automatic processing?", vbYesNo) = vbYes Then
              GetSetParVal(r, "DisableFinishUpdate_ZentaDex", "0")
            ElseIf MsgBox("Process the room anyway", vbYesNo) = vbYes Then
            Else
              GoTo nextRoom
            End If
          End If
        End If
        ' Flagged rooms are skipped and listed in the closing report. The manual pick tools set
        ' this flag, so their assignments are not overwritten by a batch run.
        If GetSetParVal(r, "DisableFinishUpdate_ZentaDex") = "1" Then
          ignoreStr = ignoreStr & r.Name & vbCrLf
          ignoreCount += 1
          Continue For
        End If
        ' A room whose perimeter is effectively zero has no closed boundary; it is listed as
        ' unbounded instead of being processed.
        If r.Perimeter.nearlyequals(0, 0.00000001) Then
          unboundStr = unboundStr & r.Name & vbCrLf
          unboundCount += 1
          Continue For
        End If
        ' Indexes 0-3 hold floor mark, floor description, ceiling mark and ceiling description, in
        ' the order getFloorAndCeilingMats fills them.
        flrMats = getFloorAndCeilingMats(r, flrCeilView, wfForm.cbIntense.Checked, wfForm.nsGrid.Value)
        flrMatM = flrMats(0)
        flrMatD = flrMats(1)
        clgMatM = flrMats(2)
        clgMatD = flrMats(3)
        transStart("ZentaDex")

        'next is floor and ceiling
        GetSetParVal(r, "Floor Finish", compileTag(flrMatM, flrMatD, matMark, matDesc))
        GetSetParVal(r, "Ceiling Finish", compileTag(clgMatM, clgMatD, matMark, matDesc))
        ' cmdFlrCeil only refreshes the floor and ceiling parameters, so the whole wall pass is
        ' skipped for this room.
        If wfForm.ActiveControl.Equals(wfForm.cmdFlrCeil) Then GoTo nextRoom
        Dim cntr As Integer = 0
        ' roomBoundaryIds keeps each bounding element once. The writers below remove an id as soon
        ' as it has been written, so an element met on several segments fills only one parameter.
        Dim roomBoundaryIds As IList(Of ElementId) = New List(Of ElementId)
        Dim rmCrvs As New List(Of Curve)
        Dim bdOpts As New SpatialElementBoundaryOptions
        ' Finish boundaries place the segment curves on the finish faces of the walls rather than
        ' on their centrelines; the face search below matches those curves against wall faces.
        bdOpts.SpatialElementBoundaryLocation = SpatialElementBoundaryLocation.Finish
        If Not r.GetBoundarySegments(bdOpts) Is Nothing Then
          ' Each entry is one record whose fields are split by '{': 0 index, 1 direction angle, 2
          ' area, 3 mark, 4 description, 5-7 start point, 8-10 end point, 11 element id. At most
          ' 251 records fit, and the first Nothing entry marks the end of the list.
          Dim mainWalls(250) As String
          For i As Integer = 0 To r.GetBoundarySegments(bdOpts).Count - 1
            For j As Integer = 0 To r.GetBoundarySegments(bdOpts)(i).Count - 1
              Dim myseg As BoundarySegment = r.GetBoundarySegments(bdOpts)(i)(j)
              Dim sp As XYZ = myseg.GetCurve.GetEndPoint(0)
              Dim ep As XYZ = myseg.GetCurve.GetEndPoint(1)
              Dim wll As Element = myseg.ElementId.myGetElement()
              If Not wll Is Nothing Then
                If Not roomBoundaryIds.Contains(wll.Id) Then
                  roomBoundaryIds.Add(wll.Id)
                End If
                ' Elements that are not family instances are either room separation lines or
                ' walls; family instances such as columns take the Else branch further down.
                If Not wll.GetType.Equals(GetType(Autodesk.Revit.DB.FamilyInstance)) Then
                  If Not myseg.ElementId.myGetElement().GetType.Equals(GetType(Autodesk.Revit.DB.Wall)) Then
                    'This is a Room Separation Line
                    Dim Area As Double = r.UnboundedHeight * myseg.GetCurve.Length
                    mainWalls(cntr) = cntr.ToString & "{" & lineDirection(myseg.GetCurve) & "{" & Area.ToString & "{Open{Open{" & strXYZ(sp, False, "{") & "{" & strXYZ(ep, False, "{") & "{" & myseg.ElementId.IntegerValue.ToString
                    rmCrvs.Add(myseg.GetCurve)
                    cntr += 1
                    Continue For
                  Else
                    'need to try and get the largest face
                    Dim wWall As Wall = myseg.ElementId.myGetElement()
                    ' Walls whose Length is not greater than minLength produce no record, which
                    ' leaves short returns and stubs out of the listing.
                    Dim Length As String = GetSetParVal(wWall, "Length", "NotSet", False, Nothing, True)
                    If Length > minLength Then
                      Select Case wWall.WallType.Kind
                        Case WallKind.Basic
                          Try
                            ' Probes face numbers 0 to 40 for the face the boundary curve lies on;
                            ' the first matching face supplies the record. An exception during the
                            ' probe ends it silently, and the segment then gets no record.
                            For i2 As Integer = 0 To 40 Step 1
                              Dim face As Face = faceUtils.getFaceByElement_and_FaceNo(wWall, i2)
                              If faceUtils.isCurveOnFace(myseg.GetCurve, face) Then
                                Dim Mark As String = faceUtils.getFaceMats(wWall, i2, "Mark", , "/")
                                Dim Descr As String = faceUtils.getFaceMats(wWall, i2, "Description", , "/")
                                ' A face whose materials have neither Mark nor Description still
                                ' gets an "NA" record, so the segment keeps its place in the
                                ' order. The material name goes into the error report.
                                If Not String.IsNullOrWhiteSpace(Mark & Descr) Then
                                  mainWalls(cntr) = cntr.ToString & "{" & lineDirection(myseg.GetCurve) & "{" & face.Area.ToString & "{" & Mark & "{" & Descr & "{" & strXYZ(sp, False, "{") & "{" & strXYZ(ep, False, "{") & "{" & wWall.Id.ToString
                                  rmCrvs.Add(myseg.GetCurve)
                                  cntr += 1
                                  Exit For
                                Else
                                  errMsg &= "Material " & wrap(getMatNamebyID(myFaceMaterial(face, wWall))) & " has no Mark or Description. This must be corrected." & vbCrLf
                                  mainWalls(cntr) = cntr.ToString & "{" & lineDirection(myseg.GetCurve) & "{" & face.Area.ToString & "{NA{NA{" & strXYZ(sp, False, "{") & "{" & strXYZ(ep, False, "{") & "{" & wWall.Id.ToString
                                  rmCrvs.Add(myseg.GetCurve)
                                  cntr += 1
                                  Exit For
                                End If
                              End If
                            Next 'face loop
                          Catch ex As Exception
                          End Try
                        ' Curtain, stacked and other non-basic walls use the wall's Area parameter
                        ' and their type's Type Mark and Description, prefixed CW-, SW- or UW- to
                        ' show the wall kind.
                        Case Else
                          transStart("NonBasicWall")
                          Select Case wWall.WallType.Kind
                            Case WallKind.Curtain
                              mainWalls(cntr) = cntr.ToString & "{" & lineDirection(myseg.GetCurve) & "{" & GetSetParVal(wWall, "Area", "NotSet", False, Nothing, True) & "{CW-" & GetSetParVal(wWall.WallType, "Type Mark") & "{CW-" & GetSetParVal(wWall.WallType, "Description") & "{" & strXYZ(sp, False, "{") & "{" & strXYZ(ep, False, "{") & "{" & wWall.Id.ToString
                              cntr += 1
                            Case WallKind.Stacked
                              mainWalls(cntr) = cntr.ToString & "{" & lineDirection(myseg.GetCurve) & "{" & GetSetParVal(wWall, "Area", "NotSet", False, Nothing, True) & "{SW-" & GetSetParVal(wWall.WallType, "Type Mark") & "{SW-" & GetSetParVal(wWall.WallType, "Description") & "{" & strXYZ(sp, False, "{") & "{" & strXYZ(ep, False, "{") & "{" & wWall.Id.ToString
                              cntr += 1
                            Case WallKind.Unknown
                              mainWalls(cntr) = cntr.ToString & "{" & lineDirection(myseg.GetCurve) & "{" & GetSetParVal(wWall, "Area", "NotSet", False, Nothing, True) & "{UW-" & GetSetParVal(wWall.WallType, "Type Mark") & "{UW-" & GetSetParVal(wWall.WallType, "Description") & "{" & strXYZ(sp, False, "{") & "{" & strXYZ(ep, False, "{") & "{" & wWall.Id.ToString
                              cntr += 1
                          End Select
                          rmCrvs.Add(myseg.GetCurve)
                          transStop()
                      End Select
                    End If
                  End If
                Else
                  'handle revit family instance elements
                  Dim fInst As FamilyInstance = wll
                  Dim catName As String = fInst.Category.Name
                  ' With the clean-columns option on, column and structural column instances in
                  ' the boundary are left out entirely.
                  If (catName = "Structural Columns" And cleanCols = True) Or (catName = "Columns" And cleanCols = True) Then
                    Continue For
                  Else
                    Dim matList As List(Of Material) = myGetMaterials(fInst)
                    Dim mat As Material
                    Dim Mark As String = ""
                    Dim Description As String = ""
                    ' The marks and descriptions of all the instance's materials are joined with
                    ' "/"; an instance with no materials is tagged UNSET.
                    If matList.Count = 0 Then
                      Mark = "UNSET"
                      Description = "UNSET"
                    Else
                      For Each mat In matList
                        Mark &= getMatParameter(mat.Name, "Mark") & "/"
                        Description &= getMatParameter(mat.Name, "Description") & "/"
                      Next
                    End If
                    Try
                      Mark = Mark.trimEnd("/")
                      Description = Description.trimEnd("/")
                      ' Family records use angle 480, area -1 and zero coordinates. angleToBearing
                      ' returns Nothing for 480, and the compass writer then labels the record
                      ' with the instance's Mark and category instead of a bearing.
                      mainWalls(cntr) = cntr.ToString & "{480.00{-1.00{" & Mark & "{" & Description & "{0{0{0{0{0{0{" & fInst.Id.ToString
                      cntr += 1
                      rmCrvs.Add(myseg.GetCurve)
                    Catch ex As Exception
                      errMsg = errMsg & "Failed to assign material for " & fInst.Name & " of category " & fInst.Category.Name & vbCrLf
                    End Try
                  End If
                End If
              End If
            Next
          Next

          'Next to fix multiple segments with same wall
          For i As Integer = 0 To rmCrvs.Count - 1
            For j As Integer = i + 1 To rmCrvs.Count - 1
              If i <> j Then
                If LinesAreCoincident(rmCrvs(i), rmCrvs(j)) Then
                  Try
                    ' errs is reused here only as a scratch buffer for rejoining the split fields
                    ' with '{'.
                    Dim ilist() As String = mainWalls(i).Split("{")
                    Dim jlist() As String = mainWalls(j).Split("{")
                    ' Only records with the same mark merge; coincident segments with different
                    ' finishes stay separate.
                    If ilist(3) = jlist(3) Then
                      ilist(2) = (CDbl(ilist(2)) + CDbl(jlist(2))).ToString
                      errs = ""
                      For x As Integer = 0 To ilist.GetUpperBound(0)
                        errs = errs & ilist(x).Trim & "{"
                      Next
                      mainWalls(i) = errs.trimEnd("{")
                      Dim el As New ElementId(CInt(jlist(11)))
                      ' The later element's id is removed from the boundary set only when it
                      ' differs from the earlier record's id, so the merged record still owns its
                      ' wall.
                      If roomBoundaryIds.Contains(el) And ilist(11) <> jlist(11) Then
                        roomBoundaryIds.Remove(el)
                      End If
                      jlist(3) = "IGNORE"
                      jlist(2) = "0"
                      errs = ""
                      For x As Integer = 0 To jlist.GetUpperBound(0)
                        errs = errs & jlist(x).Trim & "{"
                      Next
                      mainWalls(j) = errs.trimEnd("{")
                    End If
                  Catch ex As Exception
                  End Try
                End If
              End If
            Next
          Next
          ' If the boundary yielded no record at all, the room is reported and skipped.
          If mainWalls(0) Is Nothing Then
            errMsg = errMsg & "Error on " & r.Name & vbCrLf
            Continue For 'on to the next room
          End If
          ' Copies the records into a 2D array with one row per record and one column per field,
          ' because getMainWall and the compileTag overload index fields by column. Spare rows
          ' stay Nothing and act as the end marker.
          Dim mainWallArray(mainWalls.GetUpperBound(0), mainWalls(0).Split("{").GetUpperBound(0)) As String
          Dim holdupp As Integer = mainWalls.GetUpperBound(0)
          Dim holdupp2 = mainWalls(0).Split("{").GetUpperBound(0)
          cntr = 0
          Do Until mainWalls(cntr) Is Nothing
            Dim s1() As String = mainWalls(cntr).Split("{")
            For i1 As Integer = 0 To CInt(holdupp2)
              mainWallArray(cntr, i1) = s1(i1)
            Next
            cntr += 1
          Loop
          ' mWallCount is the index of the last record, not the number of records.
          Dim mWallCount As Integer = cntr - 1
          Dim k As Integer = 0
          ' The start wall is sought facing North (180) first, then East, South and West. If none
          ' matches within 45 degrees, record 0 starts the sequence.
          Dim mWall As Integer = getMainWall(mainWallArray, 180, tol, NEWSselect)
          Dim orderedWalls(mainWalls.GetUpperBound(0)) As String
          If k <> 0 Then
            errMsg += "Boundary goes round clockwise. This should be impossible. Report to Fabrikam Tools." & vbCrLf
          Else
            If mWall <> -1 Then
              orderedWalls(0) = mainWalls(mWall)
            ElseIf getMainWall(mainWallArray, 90, tol, NEWSselect) <> -1 Then
              mWall = getMainWall(mainWallArray, 90, tol, NEWSselect)
              orderedWalls(0) = mainWalls(mWall)
            ElseIf getMainWall(mainWallArray, 0, tol, NEWSselect) <> -1 Then
              mWall = getMainWall(mainWallArray, 0, tol, NEWSselect)
              orderedWalls(0) = mainWalls(mWall)
            ElseIf getMainWall(mainWallArray, 270, tol, NEWSselect) <> -1 Then
              mWall = getMainWall(mainWallArray, 270, tol, NEWSselect)
              orderedWalls(0) = mainWalls(mWall)
            Else
              mWall = 0
              orderedWalls(0) = mainWalls(mWall)
            End If
            ' The remaining records are taken in descending index order, wrapping round, which
            ' walks the boundary against its recorded direction. With five records, a start at 2
            ' gives 2, 1, 0, 4, 3. A start at 0 gives 0, 4, 3, 2, 1, and a start at 1 gives 1, 0,
            ' 4, 3, 2.
            Dim walls As Integer = 1
            Select Case mWall
              Case 0
                k = mWallCount
                Do Until k < 1
                  orderedWalls(walls) = mainWalls(k)
                  k -= 1
                  walls += 1
                Loop
              Case walls
                orderedWalls(walls) = mainWalls(0)
                walls += 1
                k = mWallCount
                Do Until k < 2
                  orderedWalls(walls) = mainWalls(k)
                  k -= 1
                  walls += 1
                Loop
              Case Else
                'start at zero and go backwards to the wall point
                k = mWall - 1
                Do Until k < 0
                  orderedWalls(walls) = mainWalls(k)
                  k -= 1
                  walls += 1
                Loop

                'start at the wall add 1 and go backwards till end
                k = mWallCount
                Do Until k < mWall + 1
                  orderedWalls(walls) = mainWalls(k)
                  k -= 1
                  walls += 1
                Loop
            End Select
          End If
          ' Compacts the ordered records back into mainWallArray, dropping any record whose text
          ' contains IGNORE, and puts Nothing in column 0 after the last kept row so later loops
          ' stop there.
          cntr = 0
          Dim nIgnoreCntr As Integer = 0
          Do Until orderedWalls(cntr) Is Nothing
            If orderedWalls(cntr).Contains("IGNORE") Then
            Else
              Dim s1() As String = orderedWalls(cntr).Split("{")
              For i1 As Integer = 0 To CInt(holdupp2)
                mainWallArray(nIgnoreCntr, i1) = s1(i1)
              Next
              nIgnoreCntr += 1
            End If
            cntr += 1
          Loop
          mainWallArray(nIgnoreCntr, 0) = Nothing
          'reset cntr
          cntr = 0
          Dim cnt As Integer = 0
          ' Floor and ceiling are written again inside this transaction, together with the wall
          ' parameters.
          transStart("ZentaDex")
          GetSetParVal(r, "Floor Finish", compileTag(flrMatM, flrMatD, matMark, matDesc))
          GetSetParVal(r, "Ceiling Finish", compileTag(clgMatM, clgMatD, matMark, matDesc))
          ' Sequential mode writes WallFinish1, 2, and so on in the ordered sequence, once per
          ' distinct element. It then blanks the unused numbered slots up to 10 and all four
          ' compass parameters, so stale values do not remain. For example, three distinct
          ' elements leave WallFinish4-10 empty.
          If seq = True Then
            Do Until mainWallArray(cnt, 0) Is Nothing
              Dim xx As New ElementId(CInt(mainWallArray(cnt, 11)))
              If roomBoundaryIds.Contains(xx) Then
                GetSetParVal(r, "WallFinish" & (cntr + 1).ToString & "_ZentaDex", compileTag(cnt, mainWallArray, matMark, matDesc))
                roomBoundaryIds.Remove(xx)
                cntr += 1
              End If
              cnt += 1
            Loop
            For i2 As Integer = cntr + 1 To 10
              GetSetParVal(r, "WallFinish" & i2.ToString & "_ZentaDex", "")
            Next
            GetSetParVal(r, "WallFinish_North_ZentaDex", "")
            GetSetParVal(r, "WallFinish_East_ZentaDex", "")
            GetSetParVal(r, "WallFinish_South_ZentaDex", "")
            GetSetParVal(r, "WallFinish_West_ZentaDex", "")
          Else
            ' Compass mode picks one record per direction, and a direction with no match within 45
            ' degrees is written empty. Each chosen element is removed from the boundary set, so
            ' it is not repeated in the numbered list below.
            Dim mWallN As Integer = getMainWall(mainWallArray, 180, tol, NEWSselect)
            Dim mWallE As Integer = getMainWall(mainWallArray, 90, tol, NEWSselect)
            Dim mWallS As Integer = getMainWall(mainWallArray, 0, tol, NEWSselect)
            Dim mWallW As Integer = getMainWall(mainWallArray, 270, tol, NEWSselect)
            Dim xx As ElementId
            If mWallN >= 0 Then
              GetSetParVal(r, "WallFinish_North_ZentaDex", compileTag(mWallN, mainWallArray, matMark, matDesc))
              xx = New ElementId(CInt(mainWallArray(mWallN, 11)))
              If roomBoundaryIds.Contains(xx) Then
                roomBoundaryIds.Remove(xx)
              End If
            Else
              GetSetParVal(r, "WallFinish_North_ZentaDex", "")
            End If
            If mWallE >= 0 Then
              GetSetParVal(r, "WallFinish_East_ZentaDex", compileTag(mWallE, mainWallArray, matMark, matDesc))
              xx = New ElementId(CInt(mainWallArray(mWallE, 11)))
              If roomBoundaryIds.Contains(xx) Then
                roomBoundaryIds.Remove(xx)
              End If
            Else
              GetSetParVal(r, "WallFinish_East_ZentaDex", "")
            End If
            If mWallS >= 0 Then
              GetSetParVal(r, "WallFinish_South_ZentaDex", compileTag(mWallS, mainWallArray, matMark, matDesc))
              xx = New ElementId(CInt(mainWallArray(mWallS, 11)))
              If roomBoundaryIds.Contains(xx) Then
                roomBoundaryIds.Remove(xx)
              End If
            Else
              GetSetParVal(r, "WallFinish_South_ZentaDex", "")
            End If
            If mWallW >= 0 Then
              GetSetParVal(r, "WallFinish_West_ZentaDex", compileTag(mWallW, mainWallArray, matMark, matDesc))
              xx = New ElementId(CInt(mainWallArray(mWallW, 11)))
              If roomBoundaryIds.Contains(xx) Then
                roomBoundaryIds.Remove(xx)
              End If
            Else
              GetSetParVal(r, "WallFinish_West_ZentaDex", "")
            End If


            ' Elements not used for a compass slot go to WallFinish1, 2, and so on, with their
            ' bearing appended after ':'. For example, a wall at angle 47 gets a tag such as "PT1
            ' - Paint:SouthEast".
            cntr = 0
            Dim revitParamCount As Integer = 1
            Do Until mainWallArray(cntr, 0) Is Nothing
              xx = New ElementId(CInt(mainWallArray(cntr, 11)))
              If roomBoundaryIds.Contains(xx) Then
                Dim bearing As String = angleToBearing(mainWallArray(cntr, 1))
                ' Family records (angle 480) have no bearing, so the instance's Mark and category
                ' name take its place after the ':'.
                If bearing Is Nothing Then
                  xx = New ElementId(CInt(mainWallArray(cntr, 11)))
                  Dim fam1 As FamilyInstance = MYactiveDoc.doc.GetElement(xx)
                  bearing = GetSetParVal(fam1, "Mark") & "-" & fam1.Category.Name
                End If
                GetSetParVal(r, "WallFinish" & revitParamCount.ToString & "_ZentaDex", compileTag(cntr, mainWallArray, matMark, matDesc) & ":" & bearing)
                roomBoundaryIds.Remove(xx)
                revitParamCount += 1
              End If
              cntr += 1
            Loop
            For i1 As Integer = revitParamCount To 10
              GetSetParVal(r, "WallFinish" & i1.ToString & "_ZentaDex", "")
            Next
          End If
        End If
        transStop()
        ' Abort is read after each room's transaction is closed, so a stop request ends the batch
        ' between rooms and hides the progress form.
        If Abort = True Then
          pf.Hide()
          Exit Sub
        End If
nextRoom: Next

      pf.Close()
      ' The count message is shown for every run except single-room mode; rooms.Count includes
      ' rooms that were skipped as ignored or unbounded.
      If Not wfForm.ActiveControl.Equals(wfForm.cmdRoom) Then
        MsgBox("Room finishes assigned to " & rooms.Count.ToString & " rooms.")
      End If

      If errMsg.Length > 0 Then
        ' Error lines are split, de-duplicated and rejoined, because the same unmarked material
        ' can be reported by many rooms.
        errMsg = arrayToString(checkForDuplicates(stringToSingleArray(errMsg, vbCrLf)), vbCrLf)
      End If
      If ignoreCount > 0 Or unboundCount > 0 Or errMsg.Length > 0 Then
        errorLog("Ignored " & ignoreCount.ToString & " rooms with DisableFinishUpdate_ZentaDex enabled." & vbCrLf &
                 ignoreStr & vbCrLf & "Ignored " & unboundCount.ToString & " unbounded rooms." & vbCrLf &
                 unboundStr & vbCrLf & errMsg, "ZentaDex Information")
      End If

      ' Single-room mode returns to the dialog for another pick; every other path ends the command
      ' here.
      If wfForm.ActiveControl.Equals(wfForm.cmdRoom) Then
        Continue While
      End If
      Exit While

    End While
  End Sub
  ''' <summary>
  ''' For a room, find what faces are intersection with in the floor and find out what faces are making the structure
  ''' </summary>
  ''' <param name="room"></param>
  ''' <param name="flrCeilView"></param>
  ''' <returns></returns>
  ''' <remarks>This is poor because of rooms on an incline. A horizontal line with cut through the sloped objects creating multiple returns</remarks>
  '''
  Public Shared Function getFloorAndCeilingMats(room As Room, flrCeilView As View3D, Optional ByVal intenseFind As Boolean = False, Optional grid As Integer = 10) As String()
    ' Only rooms with a point location are sampled; any other room returns Nothing, as does a room
    ' with no boundary segments.
    If Not TypeOf room.Location Is LocationPoint Then
      Return Nothing
    End If
    Dim rmInfo(3) As String
    initArray(rmInfo, "")
    Dim flrMats As New SortedList(Of String, myMatClass)
    Dim clgMats As New SortedList(Of String, myMatClass)
    Dim goodPts As New List(Of XYZ)
    ' Intense mode adds a (grid+1) by (grid+1) lattice over the room's bounding box in the view,
    ' 0.1 above its bottom, keeping only points inside the room. With grid 10, 121 points are
    ' tested.
    If intenseFind Then
      Dim bb As BoundingBoxXYZ = room.BoundingBox(flrCeilView)
      Dim n As Integer = grid
      Dim p0 As XYZ = bb.Min
      Dim p1 As XYZ = bb.Max
      Dim vec As XYZ = bb.Max - bb.Min
      For i As Integer = 0 To n
        For j As Integer = 0 To n
          Dim xx As Double = p0.X + vec.X * i / n
          Dim yy As Double = p0.Y + vec.Y * j / n
          Dim zz As Double = p0.Z + 0.1
          Dim pt As New XYZ(xx, yy, zz)
          If room.IsPointInRoom(pt) Then
            goodPts.Add(pt)
          End If
        Next
      Next
    End If
    ' The room's location point is always sampled, and the start point of every boundary segment
    ' is added below.
    goodPts.Add(TryCast(room.Location, LocationPoint).Point)
    Dim bdOpts As New SpatialElementBoundaryOptions
    bdOpts.SpatialElementBoundaryLocation = SpatialElementBoundaryLocation.Finish
    If room.GetBoundarySegments(bdOpts) Is Nothing Then
      Return Nothing
    ElseIf room.GetBoundarySegments(bdOpts).Count = 0 Then
      Return Nothing
    Else
      Dim rmListDouble As New SortedList(Of String, Double)
      For i As Integer = 0 To room.GetBoundarySegments(bdOpts).Count - 1
        For j As Integer = 0 To room.GetBoundarySegments(bdOpts)(i).Count - 1
          Dim myseg As BoundarySegment = room.GetBoundarySegments(bdOpts)(i)(j)
          goodPts.Add(myseg.GetCurve.GetEndPoint(0))
        Next
      Next
      For Each myPT As XYZ In goodPts
        Dim catF1 As New ElementCategoryFilter(BuiltInCategory.OST_Floors)
        Dim catF2 As New ElementCategoryFilter(BuiltInCategory.OST_Ceilings)
        Dim catF3 As ElementFilter = New LogicalOrFilter(catF1, catF2)
        ' The intersector only returns floor and ceiling references that are visible in
        ' flrCeilView, which is why RunMain hides every other category there.
        Dim refIntersector As New ReferenceIntersector(catF3, FindReferenceTarget.All, flrCeilView)
        Dim mymat As Material = Nothing
        ' Casts straight down from each point. Only a Floor hit contributes, and each material
        ' name is kept once, with the proximity of its first hit.
        Dim context As ReferenceWithContext = refIntersector.FindNearest(myPT, New XYZ(0, 0, -1))
        If Not context Is Nothing Then
          Dim reference As Reference = context.GetReference()
          Dim myEle As Element = MYactiveDoc.doc.GetElement(reference.ElementId)
          If myEle.GetType.Equals(GetType(Floor)) Then
            faceUtils.getFaceMats(myEle, 1, "Mark", mymat)
            If Not mymat Is Nothing Then
              If Not flrMats.ContainsKey(mymat.Name) Then
                Dim m As New myMatClass(mymat, context.Proximity)
                flrMats.Add(mymat.Name, m)
              End If
            End If
          End If
        End If
        ' The upward cast starts 0.1 above the sample point and keeps only Ceiling hits,
        ' deduplicated by material name in the same way.
        context = refIntersector.FindNearest(New XYZ(myPT.X, myPT.Y, myPT.Z + 0.1), New XYZ(0, 0, 1))
        If Not context Is Nothing Then
          Dim reference As Reference = context.GetReference()
          Dim myEle As Element = MYactiveDoc.doc.GetElement(reference.ElementId)
          If myEle.GetType.Equals(GetType(Ceiling)) Then
            faceUtils.getFaceMats(myEle, 1, "Mark", mymat)
            If Not mymat Is Nothing Then
              If Not clgMats.ContainsKey(mymat.Name) Then
                Dim m As New myMatClass(mymat, context.Proximity)
                clgMats.Add(mymat.Name, m)
              End If
            End If
          End If
        End If
      Next
      ' Only hits nearer than 10000 are listed. SortedList orders materials by name, so marks and
      ' descriptions come out in name order joined with "/". With no hits, both fields of that
      ' pair read "NA".
      Dim dist As Double = 10000
      If flrMats.Count = 0 Then
        rmInfo(0) = "NA"
        rmInfo(1) = "NA"
      Else
        For Each de As KeyValuePair(Of String, myMatClass) In flrMats
          If de.Value.Distance < dist Then
            rmInfo(0) &= getMatParameter(de.Value.Material, "Mark", ",") & "/"
            rmInfo(1) &= getMatParameter(de.Value.Material, "Description", ",") & "/"
          End If
        Next
        rmInfo(0) = rmInfo(0).trimEnd("/")
        rmInfo(1) = rmInfo(1).trimEnd("/")
      End If
      If clgMats.Count = 0 Then
        rmInfo(2) = "NA"
        rmInfo(3) = "NA"
      Else
        For Each de As KeyValuePair(Of String, myMatClass) In clgMats
          If de.Value.Distance < dist Then
            rmInfo(2) &= getMatParameter(de.Value.Material, "Mark", ",") & "/"
            rmInfo(3) &= getMatParameter(de.Value.Material, "Description", ",") & "/"
          End If
        Next
        rmInfo(2) = rmInfo(2).trimEnd("/")
        rmInfo(3) = rmInfo(3).trimEnd("/")
      End If
      Return rmInfo
    End If
  End Function
  ''' <summary>
  ''' Check if lines are coincident
  ''' </summary>
  ''' <param name="l1"></param>
  ''' <param name="l2"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Private Function LinesAreCoincident(l1 As Curve, l2 As Curve) As Boolean
    ' Two curves count as coincident when their XY chords are parallel (cross product near zero)
    ' and both ends of the second chord lie within 1e-7 of the line through the first. Z is
    ' dropped, so segments at different heights can match.
    Dim ax As Double = l1.GetEndPoint(0).X
    Dim ay As Double = l1.GetEndPoint(0).Y
    Dim bx As Double = l1.GetEndPoint(1).X
    Dim by As Double = l1.GetEndPoint(1).Y
    Dim cx As Double = l2.GetEndPoint(0).X
    Dim cy As Double = l2.GetEndPoint(0).Y
    Dim dx As Double = l2.GetEndPoint(1).X
    Dim dy As Double = l2.GetEndPoint(1).Y
    Dim lineAB As New XYZ(bx - ax, by - ay, 0)
    Dim lineCD As New XYZ(dx - cx, dy - cy, 0)
    Dim normCross As XYZ = lineAB.CrossProduct(lineCD)
    ' Scaling the threshold by both lengths turns the test into a bound on the sine of the angle
    ' between the chords, so it does not depend on how long the segments are.
    If normCross.GetLength() < 0.0000001 * lineAB.GetLength() * lineCD.GetLength() Then
      ' dist1 and dist2 are the perpendicular distances of the second chord's two ends from the
      ' line through the first chord, computed as |AB x AC| / |AB|.
      Dim dist1 As Double = lineAB.CrossProduct(New XYZ(cx - ax, cy - ay, 0)).GetLength() / lineAB.GetLength()
      Dim dist2 As Double = lineAB.CrossProduct(New XYZ(dx - ax, dy - ay, 0)).GetLength() / lineAB.GetLength()
      If dist1 < 0.0000001 And dist2 < 0.0000001 Then
        Return True
      End If
    End If
    Return False
  End Function
  Private Function changeUpdates(ByVal disableUpdates As Boolean) As Boolean
    ' Lets the user pick any number of rooms and sets each one's disable flag to the given value,
    ' all inside one transaction. The loop only ends when PickObject throws, which is how Revit
    ' reports a cancelled pick, and the transaction is then closed.
    Dim roomFilter As New RoomSelectionFilter
    transStart("EnableDisableUpdates")
    Try
      While True
        Dim pickString As String = "Pick room to have finish updates disabled"
        If Not disableUpdates Then pickString = "Pick room to have finish updates enabled"
        Dim newroom As Reference = mdoc.Selection.PickObject(ObjectType.Element, roomFilter, pickString)
        If newroom Is Nothing Then
          Exit While
        End If
        Dim roomAsRoom As Autodesk.Revit.DB.Architecture.Room = MYactiveDoc.doc.GetElement(newroom.ElementId)
        GetSetParVal(roomAsRoom, "DisableFinishUpdate_ZentaDex", disableUpdates)
      End While
    Catch ex As Exception

    End Try
    transStop()
  End Function
  ''' <summary>
  ''' Does not work - don't delete everything.
  ''' </summary>
  ''' <param name="e"></param>
  ''' <param name="pars"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Private Function zeroAllPars(e As Element, Optional pars() As String = Nothing) As Boolean
    ' Without an explicit list, blanks the four compass and the ten numbered wall parameters on
    ' the element.
    If pars Is Nothing Then
      pars = {"WallFinish_North_ZentaDex",
              "WallFinish_East_ZentaDex",
              "WallFinish_South_ZentaDex",
              "WallFinish_West_ZentaDex",
              "WallFinish1_ZentaDex",
              "WallFinish2_ZentaDex",
              "WallFinish3_ZentaDex",
              "WallFinish4_ZentaDex",
              "WallFinish5_ZentaDex",
              "WallFinish6_ZentaDex",
              "WallFinish7_ZentaDex",
              "WallFinish8_ZentaDex",
              "WallFinish9_ZentaDex",
              "WallFinish10_ZentaDex"}
    End If
    For i As Integer = 0 To pars.GetUpperBound(0)
      GetSetParVal(e, pars(i), "")
    Next
  End Function
  ''' <summary>
  ''' To assign floor and ceiling
  ''' </summary>
  ''' <param name="intense"></param>
  ''' <param name="grid"></param>
  ''' <param name="matMark"></param>
  ''' <param name="matDesc"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Private Function assignFloorCeil(ByVal intense As Boolean, ByVal grid As Integer, ByVal matMark As Boolean, ByVal matDesc As Boolean) As Boolean
    ' For each picked room, sets the disable flag so batch runs skip the room. The user then picks
    ' floor and ceiling faces until the face pick is cancelled, and the floor and ceiling tags are
    ' written from those picks.
    Dim roomFilter As New RoomSelectionFilter
    transStart("ManualAssign")
    Try
      Dim newrmRef As Reference
      Dim myroom As Room = Nothing
      Dim myParsary(1) As String
      Dim fnames As String() = {"Floor Finish", "Ceiling Finish"}

      While True
        newrmRef = mdoc.Selection.PickObject(ObjectType.Element, roomFilter, "Pick Room")
        If newrmRef Is Nothing Then Exit While
        myroom = MYactiveDoc.doc.GetElement(newrmRef.ElementId)
        GetSetParVal(myroom, "DisableFinishUpdate_ZentaDex", True)
        Dim floorList As New List(Of Material)
        Dim ceilList As New List(Of Material)
        Dim newelmRef As Reference
        ' The inner loop only ends through an exception, so the Catch block is the normal finish
        ' for a room: it builds and writes the tags, then goes back for another room.
        Try
          While True
            newelmRef = mdoc.Selection.PickObject(ObjectType.Face, "Select floor / ceiling to assign to room " & myroom.Name.myWrap(""""))
            Dim Mark As Material = Nothing
            If Not newelmRef Is Nothing Then
              Dim nEle As Element = MYactiveDoc.doc.GetElement(newelmRef)
              Dim myEle As Element = MYactiveDoc.doc.GetElement(newelmRef.ElementId)
              ' Only the element's type decides floor versus ceiling, and the material is read
              ' from face 1 of the element, not from the face that was picked.
              If myEle.GetType.Equals(GetType(Floor)) Then
                faceUtils.getFaceMats(myEle, 1, "Mark", Mark)
                If Not floorList.Contains(Mark) Then
                  floorList.Add(Mark)
                End If
              End If
              If myEle.GetType.Equals(GetType(Ceiling)) Then
                faceUtils.getFaceMats(myEle, 1, "Mark", Mark)
                If Not ceilList.Contains(Mark) Then
                  ceilList.Add(Mark)
                End If
              End If
            End If
          End While

        Catch ex As Exception
          ' Materials are listed in pick order and joined with "/". A parameter is written only if
          ' at least one material of that kind was picked, so picking only floors leaves Ceiling
          ' Finish as it was.
          Dim ar(3) As String
          initArray(ar, "")
          If floorList.Count > 0 Then
            For Each mymat As Material In floorList
              ar(0) &= getMatParameter(mymat, "Mark", ",") & "/"
              ar(1) &= getMatParameter(mymat, "Description", ",") & "/"
            Next
            ar(0) = ar(0).trimEnd("/")
            ar(1) = ar(1).trimEnd("/")
          End If
          If ceilList.Count > 0 Then
            For Each mymat As Material In ceilList
              ar(2) &= getMatParameter(mymat, "Mark", ",") & "/"
              ar(3) &= getMatParameter(mymat, "Description", ",") & "/"
            Next
            ar(2) = ar(2).trimEnd("/")
            ar(3) = ar(3).trimEnd("/")
          End If
          If Not String.IsNullOrWhiteSpace(ar(0)) Then
            GetSetParVal(myroom, "Floor Finish", compileTag(ar(0), ar(1), matMark, matDesc))
          End If
          If Not String.IsNullOrWhiteSpace(ar(2)) Then
            GetSetParVal(myroom, "Ceiling Finish", compileTag(ar(2), ar(3), matMark, matDesc))
          End If
          Continue While
        End Try
      End While
    Catch ex As Exception
    End Try
    transStop()
  End Function

  ''' <summary>
  ''' Manual assignment of wall faces dealt with when NEWS is checked. This will get the faces for the boundary. If there is a region selected it will assign all the materials
  ''' </summary>
  ''' <param name="NESW"></param>
  ''' <returns></returns>
  ''' <remarks>will assign the wall face to the room boundary for WallFinish_X variables 1-10</remarks>
  Private Function assignWalls(NESW As Boolean, ByVal matMark As Boolean, ByVal matDesc As Boolean) As Boolean
    ' Every picked room has all its wall parameters blanked and its disable flag set. Each picked
    ' face then fills the next name in elname.
    Dim roomFilter As New RoomSelectionFilter
    transStart("ManualAssign")
    Try
      Dim newrmRef As Reference
      Dim myface As Face
      Dim elname(10) As String
      Dim myroom As Room
      ' Compass order fills North, East, South, West and then WallFinish1-6; sequential order
      ' fills WallFinish1-10. Both lists hold ten names, so an eleventh pick throws on the index
      ' and, like a cancelled pick, moves on to the next room.
      If NESW Then
        elname = {"WallFinish_North_ZentaDex", "WallFinish_East_ZentaDex", "WallFinish_South_ZentaDex", "WallFinish_West_ZentaDex", "WallFinish1_ZentaDex", "WallFinish2_ZentaDex", "WallFinish3_ZentaDex", "WallFinish4_ZentaDex", "WallFinish5_ZentaDex", "WallFinish6_ZentaDex"}
      Else
        elname = {"WallFinish1_ZentaDex", "WallFinish2_ZentaDex", "WallFinish3_ZentaDex", "WallFinish4_ZentaDex", "WallFinish5_ZentaDex", "WallFinish6_ZentaDex", "WallFinish7_ZentaDex", "WallFinish8_ZentaDex", "WallFinish9_ZentaDex", "WallFinish10_ZentaDex"}
      End If
      While True
        newrmRef = mdoc.Selection.PickObject(ObjectType.Element, roomFilter, "Pick Room")
        If newrmRef Is Nothing Then Exit While
        myroom = MYactiveDoc.doc.GetElement(newrmRef.ElementId)
        zeroAllPars(myroom)
        GetSetParVal(myroom, "DisableFinishUpdate_ZentaDex", True)
        Dim it As Integer = 0
        Try
          While True
            Dim elName1 As String = elname(it)
            it += 1
            Dim newelmRef As Reference = mdoc.Selection.PickObject(ObjectType.Face, "Select wall face to assign to " & elName1 & " for room " & myroom.Name)
            If Not newelmRef Is Nothing Then
              Dim el As Element = MYactiveDoc.doc.GetElement(newelmRef)
              myface = el.GetGeometryObjectFromReference(newelmRef)
              'determine if there are multiple faces selected
              If myface.HasRegions Then
                Dim wallAr As IList(Of ElementId) = New List(Of ElementId)
                Dim Fmark As String
                Dim Fdescription As String
                For regions As Integer = 0 To myface.GetRegions.Count - 1
                  Dim ii As ElementId = myFaceMaterial(myface.GetRegions(regions), el)
                  If Not wallAr.Contains(ii) Then
                    wallAr.Add(ii)
                  End If
                Next
                Dim tagPart As String = ""
                For i As Integer = 0 To wallAr.Count - 1
                  If matMark Then Fmark = getMatParameter(getMatNamebyID(wallAr(i)), "Mark")
                  If matDesc Then Fdescription = getMatParameter(getMatNamebyID(wallAr(i)), "Description")
                  tagPart &= compileTag(Fmark, Fdescription, matMark, matDesc) & "/"
                Next
                tagPart = tagPart.trimEnd("/")
                GetSetParVal(myroom, elName1, tagPart)
              Else
                ' An unsplit face has a single material, which is tagged the same way.
                Dim Fmark As String
                If matMark Then Fmark = getMatParameter(getMatNamebyID(myFaceMaterial(myface, el)), "Mark")
                Dim Fdescription As String
                If matDesc Then Fdescription = getMatParameter(getMatNamebyID(myFaceMaterial(myface, el)), "Description")
                GetSetParVal(myroom, elName1, compileTag(Fmark, Fdescription, matMark, matDesc))
              End If

            End If
          End While
        Catch ex As Exception
        End Try
      End While
    Catch ex As Exception
    End Try
    transStop()
  End Function
  ''' <summary>
  ''' Use the mouse picker to assign custom rules for wall Finishes
  ''' </summary>
  ''' <param name="parName"></param>
  ''' <param name="matMark"></param>
  ''' <param name="matDesc"></param>
  ''' <returns></returns>
  ''' <remarks>Used from the form when custom rules are processed on mouse wall side. (WallFinish_West_ZentaDex)</remarks>
  Private Function assignWall(parName As String, ByVal matMark As Boolean, ByVal matDesc As Boolean) As Boolean
    ' Writes one named parameter per room from one picked face, sets the room's disable flag and
    ' regenerates the document before closing the inner transaction. Room picks repeat until a
    ' room pick is cancelled.
    Dim roomFilter As New RoomSelectionFilter
    transStart("ManualAssign")
    Try
      Dim newrmRef As Reference
      Dim myface As Face
      Dim myroom As Room
      While True
        newrmRef = mdoc.Selection.PickObject(ObjectType.Element, roomFilter, "Pick Room")
        If newrmRef Is Nothing Then Exit While
        myroom = MYactiveDoc.doc.GetElement(newrmRef.ElementId)
        ' A cancelled face pick is caught here, so the loop moves on to another room rather than
        ' ending.
        Try
          Dim newelmRef As Reference = mdoc.Selection.PickObject(ObjectType.Face, "Select wall face to assign to " & parName & " for room " & myroom.Name)
          If Not newelmRef Is Nothing Then
            transStart("ZentaDex")
            Dim el As Element = MYactiveDoc.doc.GetElement(newelmRef)
            myface = el.GetGeometryObjectFromReference(newelmRef)
            'determine if there are multiple faces selected
            If myface.HasRegions Then
              Dim wallAr As IList(Of ElementId) = New List(Of ElementId)
              Dim Fmark As String
              Dim Fdescription As String
              For regions As Integer = 0 To myface.GetRegions.Count - 1
                Dim ii As ElementId = myFaceMaterial(myface.GetRegions(regions), el)
                If Not wallAr.Contains(ii) Then
                  wallAr.Add(ii)
                End If
              Next
              Dim tagPart As String = ""
              For i As Integer = 0 To wallAr.Count - 1
                If matMark Then Fmark = getMatParameter(getMatNamebyID(wallAr(i)), "Mark")
                If matDesc Then Fdescription = getMatParameter(getMatNamebyID(wallAr(i)), "Description")
                tagPart &= compileTag(Fmark, Fdescription, matMark, matDesc) & "/"
              Next
              tagPart = tagPart.trimEnd("/")
              GetSetParVal(myroom, parName, tagPart)
            Else
              Dim Fmark As String
              If matMark Then Fmark = getMatParameter(getMatNamebyID(myFaceMaterial(myface, el)), "Mark")
              Dim Fdescription As String
              If matDesc Then Fdescription = getMatParameter(getMatNamebyID(myFaceMaterial(myface, el)), "Description")
              GetSetParVal(myroom, parName, compileTag(Fmark, Fdescription, matMark, matDesc))
            End If
            GetSetParVal(myroom, "DisableFinishUpdate_ZentaDex", True)
            MYactiveDoc.doc.Regenerate()
            transStop()
          End If
        Catch ex As Exception
        End Try
      End While
    Catch ex As Exception
    End Try
  End Function
  ''' <summary>
  ''' For developing. After selecting the room, messagebox indicates the parameters for that room
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Private Function roomInfo() As Boolean
    ' Shows a message listing every parameter of each picked room, until the pick is cancelled.
    Dim roomFilter As New RoomSelectionFilter
    Try
      While True
        Dim newroom As Reference = mdoc.Selection.PickObject(ObjectType.Element, roomFilter, "Pick Room")
        If newroom Is Nothing Then Exit While
        Dim rm As Room = MYactiveDoc.doc.GetElement(newroom.ElementId)
        MsgBox(ListParsPublic(rm.Parameters))
      End While
    Catch ex As Exception
    End Try
  End Function
  ''' <summary>
  ''' Take information from the array and add it together into a string with or with out descriptions
  ''' </summary>
  ''' <param name="i"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Private Function compileTag(i As Integer, ByVal ri(,) As String, ByVal mark As Boolean, ByVal desc As Boolean) As String
    ' Uses row i of the record array, field 3 for mark and field 4 for description. With both
    ' options on and sep " - ", mark PT1 and description Paint give "PT1 - Paint". With neither
    ' option on, the result is an empty string.
    If mark And desc Then
      Return ri(i, 3) & sep & ri(i, 4)
    ElseIf mark Then
      Return ri(i, 3)
    ElseIf desc Then
      Return ri(i, 4)
    Else
      Return ""
    End If
  End Function
  ''' <summary>
  ''' Same rule applied to loose mark and description text, as used for floor, ceiling and
  ''' picked-face tags.
  ''' </summary>
  Private Function compileTag(markTxt As String, descTxt As String, ByVal mark As Boolean, ByVal desc As Boolean) As String
    If mark And desc Then
      Return markTxt & sep & descTxt
    ElseIf mark Then
      Return markTxt
    ElseIf desc Then
      Return descTxt
    Else
      Return ""
    End If
  End Function
  ''' <summary>
  ''' Same rule for a single record already split on '{', again using fields 3 and 4.
  ''' </summary>
  Private Function compileTag(ri() As String, ByVal mark As Boolean, ByVal desc As Boolean) As String
    If mark And desc Then
      Return ri(3) & sep & ri(4)
    ElseIf mark Then
      Return ri(3)
    ElseIf desc Then
      Return ri(4)
    Else
      Return ""
    End If
  End Function
  ''' <summary>
  ''' Convert an angle to a compass bearing name
  ''' </summary>
  ''' <param name="angle"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Private Function angleToBearing(ByVal angle As Double, Optional tol As Double = 5) As String
    ' 480 is the angle given to family-instance records, which have no bearing.
    If angle = 480 Then Return Nothing
    Dim compass As Integer = CInt(angle / 90) * 90
    ' Cardinal names are tested first, each within plus or minus tol; 0 and 360 both count as
    ' South. With tol 5, 92 gives East and 357 gives South.
    If angle > 90 - tol And angle < 90 + tol Then Return "East"
    If (angle > 0 - tol And angle < 0 + tol) Or (angle > 360 - tol And angle < 360 + tol) Then Return "South"
    If angle > 180 - tol And angle < 180 + tol Then Return "North"
    If angle > 270 - tol And angle < 270 + tol Then Return "West"
    ' Diagonals use a half-width of 45 - tol, which covers the gaps between the cardinal windows.
    ' With tol 5, an angle of 30 lies between 5 and 85 and gives SouthEast. Anything outside every
    ' window, for example 400, gives "Not Happy".
    Dim tolm As Double = 45 - tol
    If angle > 45 - tolm And angle < 45 + tolm Then Return "SouthEast"
    If angle > 135 - tolm And angle < 135 + tolm Then Return "NorthEast"
    If angle > 225 - tolm And angle < 225 + tolm Then Return "NorthWest"
    If angle > 315 - tolm And angle < 315 + tolm Then Return "SouthWest"
    Return "Not Happy"
  End Function
  ''' <summary>
  ''' Setup Shared Parameters
  ''' </summary>
  ''' <param name="ns"></param>
  ''' <returns></returns>
  ''' <remarks>ns - North / South - E/W selected for building finishes</remarks>
  Private Function setupParams(Optional ByVal ns As Boolean = False) As Boolean
    Dim cats As CategorySet
    ' Returns True at once if the probe parameter for the chosen mode already exists in the
    ' project, so the shared-parameter work only runs when it is missing.
    If ns = False Then
      If chkProjParameter("WallFinish1_ZentaDex") = True Then Return True
    Else
      If chkProjParameter("WallFinish_North_ZentaDex") = True Then Return True
    End If
    setSharedParameterFileToZentaDex()
    setSharedParameterFileToZentaDex(False, False)
    ' The confirmation appears only when a parameter is missing from the project or from the
    ' shared file. Declining returns False, and RunMain then stops.
    If chkProjParameter("WallFinish1_ZentaDex") = False Or ParameterChkAddSharedParamToFileForge("WallFinish1_ZentaDex") = False Or ParameterChkAddSharedParamToFileForge("WallFinish_North_ZentaDex") = False Then
      If MsgBoxResult.Yes <> MsgBox("This command adds parameters to your project" & vbCrLf &
                                    "and then assigns them to instances of Rooms." & vbCrLf &
                                    "Proceed?", vbYesNo) Then
        Return False
      End If
    End If
    ParameterChkAddSharedParamToFileForge("Dummy", "ZentaDex", True, True)
    cats = MYactiveDoc.doc.Application.Create.NewCategorySet
    cats.Insert(getCat("Rooms"))
    ' '}' is a line-break placeholder in finalMsg and is replaced with vbCrLf before the message
    ' is shown.
    Dim finalMsg As String = "Added and associated parameters to rooms}}"
    Dim i As Integer
    ' The four compass parameters are only created in compass mode; the ten numbered parameters
    ' and the disable flag are always created and bound to Rooms.
    If ns = True Then
      For i = 1 To 4
        Dim ss As String = ""
        If i = 1 Then ss = "WallFinish_North_ZentaDex"
        If i = 2 Then ss = "WallFinish_East_ZentaDex"
        If i = 3 Then ss = "WallFinish_South_ZentaDex"
        If i = 4 Then ss = "WallFinish_West_ZentaDex"
        ParameterChkAddSharedParamToFileForge(ss, "ZentaDex", False, True)
        ParameterAssociateToCategories(ParameterGetSharedDefinition(ss), cats, True)
        finalMsg &= vbTab & ss & "}"
      Next
    End If
    Dim param As String
    For i = 1 To 10
      param = "WallFinish" & i.ToString & "_ZentaDex"
      ParameterChkAddSharedParamToFileForge(param, "ZentaDex", False, True)
      ParameterAssociateToCategories(ParameterGetSharedDefinition(param), cats, True)
      finalMsg &= vbTab & param & "}"
    Next
    Dim final2 As String = "DisableFinishUpdate_ZentaDex"
    ' The disable flag is a text parameter, and RunMain compares its value with the string "1".
    ParameterChkAddSharedParamToFileForge(final2, "ZentaDex", False, True, SpecTypeId.String.Text)
    ParameterAssociateToCategories(ParameterGetSharedDefinition(final2), cats, True)
    finalMsg &= vbTab & final2 & "}"
    setSharedParameterFileToZentaDex(True, False)
    finalMsg = finalMsg.Replace("}", vbCrLf)
    MsgBox(finalMsg)
    Return True
  End Function
  ''' <summary>
  ''' Get the main wall from the array
  ''' </summary>
  ''' <param name="ri">The info array</param>
  ''' <param name="ang">The angle 0=South,90=East,180=North,270=West assume NS Walls</param>
  ''' <param name="tol">Tolerance amount </param>
  ''' <returns></returns>
  ''' <remarks>used to deal with walls that go in opposite directions and errant bits</remarks>
  Private Function getMainWall(ri(,) As String, ang As Double, Optional tol As Integer = 5, Optional ByVal byArea As Boolean = True) As Integer
    'ang = angle 0=south, 90=east, 180=north, 270=west
    Dim i As Integer
    ' Holds the row indices of matching records, with room for 101.
    Dim tempLoc(100) As Integer
    Dim cntr As Integer
    Dim gSum As Integer = ri.GetUpperBound(0)
    ' Rows are scanned up to the Nothing in column 0. A row matches if its angle lies strictly
    ' within plus or minus tol of ang or of ang+360, so for ang 0 both 3 and 358 match. With no
    ' match, the window grows by 5, and once it exceeds 45 the function returns -1.
    Do While True
      i = 0
      Do Until ri(i, 0) Is Nothing
        Dim highLimit As Double = ang + tol
        Dim lowLimit As Double = ang - tol
        Dim iAngle As Double = ri(i, 1)
        If (iAngle < highLimit And iAngle > lowLimit) Or ((iAngle < (highLimit + 360)) And (iAngle > (lowLimit + 360))) Then
          tempLoc(cntr) = i
          cntr += 1
        End If
        i += 1
      Loop
      If cntr = 1 Then
        Exit Do
      ElseIf cntr = 0 Then
        tol += 5
        If tol > 45 Then
          Return -1
        End If
      Else
        Exit Do
      End If
    Loop
    ' A single match is returned directly; several matches are resolved by area or by position.
    If cntr = 1 Then Return tempLoc(0)
    Dim retI As Integer = -1
    ' By area: starting from the first match, each later match with a nonzero row index and a
    ' larger area in field 2 takes over.
    If byArea Then
      Dim sSize As Double = CDbl(ri(tempLoc(0), 2))
      retI = tempLoc(0)
      For i = 0 To cntr - 1
        If tempLoc(i) <> 0 Then
          If CDbl(ri(tempLoc(i), 2)) > sSize Then
            sSize = CDbl(ri(tempLoc(i), 2))
            retI = tempLoc(i)
          End If
        End If
      Next
    Else
      'by corner
      Dim iFor As Double = ang
      ' By position: the match with the extreme coordinate is chosen. For 0 that is the smallest
      ' of fields 6 and 9, for 90 the largest of 5 and 8, for 180 the largest of 6 and 9, and for
      ' 270 the smallest of 5 and 8. A tie is settled against the first match's area.
      Select Case iFor
        Case 0
          'goes from West to East Starting Corner is index 6
          Dim sSize As Double = CDbl(ri(tempLoc(0), 2))
          Dim sX As Double = Math.Min(CDbl(ri(tempLoc(0), 6)), CDbl(ri(tempLoc(0), 9)))
          retI = tempLoc(0)
          For i = 0 To cntr - 1
            If tempLoc(i) <> 0 Then
              Dim lX As Double = Math.Min(CDbl(ri(tempLoc(i), 6)), CDbl(ri(tempLoc(i), 9)))
              Dim lS As Double = CDbl(ri(tempLoc(i), 2))
              If lX < sX Or (lX = sX And lS > sSize) Then
                sX = lX
                retI = tempLoc(i)
              End If
            End If
          Next
        Case 90
          'Start at index
          Dim sSize As Double = CDbl(ri(tempLoc(0), 2))
          Dim sY As Double = Math.Max(CDbl(ri(tempLoc(0), 5)), CDbl(ri(tempLoc(0), 8)))
          retI = tempLoc(0)
          For i = 0 To cntr - 1
            If tempLoc(i) <> 0 Then
              Dim lY As Double = Math.Max(CDbl(ri(tempLoc(i), 5)), CDbl(ri(tempLoc(i), 8)))
              Dim lS As Double = CDbl(ri(tempLoc(i), 2))
              If lY > sY Or (lY = sY And lS > sSize) Then
                sY = lY
                retI = tempLoc(i)
              End If
            End If
          Next
        Case 180
          'start at index 6 but look for max x
          Dim sSize As Double = CDbl(ri(tempLoc(0), 2))
          Dim sX As Double = Math.Max(CDbl(ri(tempLoc(0), 6)), CDbl(ri(tempLoc(0), 9)))
          retI = tempLoc(0)
          For i = 0 To cntr - 1
            If tempLoc(i) <> 0 Then
              Dim lX As Double = Math.Max(CDbl(ri(tempLoc(i), 6)), CDbl(ri(tempLoc(i), 9)))
              Dim lS As Double = CDbl(ri(tempLoc(i), 2))
              If lX > sX Or (lX = sX And lS > sSize) Then
                sX = lX
                retI = tempLoc(i)
              End If
            End If
          Next
        Case 270
          Dim sSize As Double = CDbl(ri(tempLoc(0), 2))
          Dim sY As Double = Math.Min(CDbl(ri(tempLoc(0), 5)), CDbl(ri(tempLoc(0), 8)))
          retI = tempLoc(0)
          For i = 0 To cntr - 1
            If tempLoc(i) <> 0 Then
              Dim lY As Double = Math.Min(CDbl(ri(tempLoc(i), 5)), CDbl(ri(tempLoc(i), 8)))
              Dim lS As Double = CDbl(ri(tempLoc(i), 2))
              If lY < sY Or (lY = sY And lS > sSize) Then
                sY = lY
                retI = tempLoc(i)
              End If
            End If
          Next
        Case Else
          ' Only 0, 90, 180 and 270 are handled here; any other angle shows a message, and retI
          ' stays -1.
          MsgBox("getMainWall: Invalid angle value.")
      End Select
    End If
    Return retI
  End Function
  ''' <summary>
  ''' the purpose of this was to take the full boundary path of the wall and interpret the information. If the face makes an arc it is pieced together in pts and stores the points
  ''' Trying to make it easier to find out how to reference instances of families to get their boundary information.
  ''' Maybe if instance doesn't have a boundary, get the bounding box of the element. The study of these facePTS and curvePTS should help in the future.
  ''' </summary>
  ''' <param name="f"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Private Function facePts(f As Face) As String
    ' Builds a text dump of every edge in the face's loops. Arcs add the face normal at UV (0.5,
    ' 0.5) followed by start, end and centre. Lines add start and end, and every other curve type
    ' adds nothing.
    Dim retStr As String = ""
    Dim e As EdgeArrayArray = f.EdgeLoops
    For Each eA As EdgeArray In e
      For Each edge As Edge In eA
        Dim curve As Curve = edge.AsCurve
        Select Case curve.GetType
          Case GetType(Arc)
            Dim arc As Arc = curve
            Dim bPts As IList(Of XYZ) = curve.Tessellate
            Dim uv2 As New UV(0.5, 0.5)
            retStr &= strXYZ(f.ComputeNormal(uv2)) & vbCrLf
            Dim startPT As XYZ = arc.GetEndPoint(0)
            Dim endPT As XYZ = arc.GetEndPoint(1)
            Dim centerPT As XYZ = arc.Center
            retStr &= "Arc: " & strXYZ(startPT) & ":" & strXYZ(endPT) & ":" & strXYZ(centerPT)
          Case GetType(Autodesk.Revit.DB.Ellipse)
          Case GetType(Autodesk.Revit.DB.HermiteSpline)
          Case GetType(Line)
            Dim line As Line = curve
            Dim startPT As XYZ = line.GetEndPoint(0)
            Dim endPT As XYZ = line.GetEndPoint(1)
            retStr &= "Line: " & strXYZ(startPT) & ":" & strXYZ(endPT)
          Case GetType(NurbSpline)
        End Select
      Next
    Next
    Return retStr
  End Function
  ''' <summary>
  ''' To the points of the arc or line
  ''' </summary>
  ''' <param name="c"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Private Function curvePts(c As Curve) As String
    ' Produces the same text form for a single curve, choosing the branch by the curve's full type
    ' name; unlisted curve types give an empty string.
    Dim retStr As String = ""
    Select Case c.GetType.ToString
      Case "Autodesk.Revit.DB.Arc"
        Dim arc As Arc = c
        Dim startPT As XYZ = arc.GetEndPoint(0)
        Dim endPT As XYZ = arc.GetEndPoint(1)
        Dim centerPT As XYZ = arc.Center
        retStr &= "Arc: " & strXYZ(startPT) & ":" & strXYZ(endPT) & ":" & strXYZ(centerPT)
      Case "Autodesk.Revit.DB.Ellipse"
      Case "Autodesk.Revit.DB.HermiteSpline"
      Case "Autodesk.Revit.DB.Line"
        Dim line As Line = c
        Dim startPT As XYZ = line.GetEndPoint(0)
        Dim endPT As XYZ = line.GetEndPoint(1)
        retStr &= "Line: " & strXYZ(startPT) & ":" & strXYZ(endPT)
      Case "Autodesk.Revit.DB.NurbSpline"
    End Select
    Return retStr
  End Function
  Private Function lineDirection(ByVal c As Curve) As String
    Dim startPT As XYZ = c.GetEndPoint(0)
    Dim endPT As XYZ = c.GetEndPoint(1)
    ' Uses the chord from start to end, so for an arc the angle is that of the straight line
    ' between its ends, not of its tangent.
    Dim dir As XYZ = Line.CreateBound(startPT, endPT).Direction
    Return vectorToAngle(dir)
  End Function
  Private Function vectorToAngle(ByVal p As XYZ) As String
    ' Atan2 gives degrees from -180 to 180, measured from +X toward +Y. Negative values are
    ' shifted by 360, so (0,1) gives 90 and (0,-1) gives -90 and then 270. With the room on the
    ' left of travel, a segment heading along +X is the room's south side, which matches the
    ' 0=South convention of getMainWall and angleToBearing.
    Dim retAng As Double = Math.Atan2(p.Y, p.X) * (180 / Math.PI)
    If retAng < 0 Then retAng += 360
    ' The Double is returned as text because it goes straight into field 1 of a '{'-delimited
    ' record.
    Return retAng
  End Function
End Class
'Name    Direction   Rotation    Vector(x/y)
'South   0   0   0, 1
'Southeast   45  -45 
'East    90  -90 
'Northeast   135 -135    0, 1
'North   180 180 180, 0
'Northwest   225 225 0, -1
'West    270 270 -1, 0
'Southwest   315 315 
