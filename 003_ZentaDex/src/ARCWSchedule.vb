' Builds Revit plan and elevation views for curtain walls from settings chosen in a dialog, and
' offers helpers that check whether naming templates give unique view names and that renumber wall
' marks. Execute stores shared document handles, sets command-wide flags and runs main inside
' Try/Finally. main loops on the dialog: it gathers curtain wall references, applies an optional
' parameter filter and checks the plan and elevation naming templates. It then copies the dialog
' state into the shared currentLeg and passes it with the references to createCWViewsrefs inside
' one transaction group. The naming checks rebuild a uniqueWallClass list that main can fall back
' to when names repeat.
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI


<Autodesk.Revit.Attributes.Transaction(Autodesk.Revit.Attributes.TransactionMode.Manual)> _
 <Autodesk.Revit.Attributes.Journaling(Autodesk.Revit.Attributes.JournalingMode.UsingCommandData)> _
Partial Public Class ARCWSchedule
  Implements IExternalCommand

  ''' <summary>
  ''' Shared handles are assigned on each Execute, so static helpers and other classes see the
  ''' document of the latest run.
  ''' </summary>
  Public Shared mdoc As UIDocument
  Public Shared app As Application
  Public Shared commandData As ExternalCommandData
  ''' <summary>
  ''' Legend templates keyed by name; main picks the entry whose key matches the template combo
  ''' text, or the first entry when none matches.
  ''' </summary>
  Public Shared lvals As New SortedList(Of String, myCWLegendClass)
  ''' <summary>
  ''' Holds the settings for the current run. main overwrites its fields from the dialog before view
  ''' creation, and it keeps its previous value when lvals is empty.
  ''' </summary>
  Public Shared currentLeg As New myCWLegendClass

  Public Shared parStart As Integer = 28
  Private allPars As String = ""
  ''' <summary>
  ''' Set in main from the dimension style combo before views are created.
  ''' </summary>
  Private pDimStyle As DimensionType
  Private txtNoteStyle As TextNoteType
  ''' <summary>
  ''' Dimension offset in native units, read from the dialog; main asks for confirmation when it
  ''' exceeds 1/12, one inch in Revit's internal feet.
  ''' </summary>
  Private pOffset As Double

  Public Function Execute(ByVal commandData As ExternalCommandData, ByRef message As String, ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute
    ' Document handles are stored before any Utils call, because the helpers run afterwards read
    ' the shared state.
    app = commandData.Application.Application
    Dim doc As Document = commandData.Application.ActiveUIDocument.Document
    mdoc = commandData.Application.ActiveUIDocument
    Utils.myDocInit(commandData)
    timedLicenseCheck.regularCheckLicense()
    ' Updater suspension and batch mode stay on for the whole of main and are cleared only after
    ' it ends, whether it returns or throws.
    Command.suspendUpdater = True
    Command.batchMode = True
    ' The shared parameter file is switched twice with different flags before main runs, and the
    ' Finally block switches it back with the first flag True.
    Utils.setSharedParameterFileToZentaDex(False, True, False)
    Utils.setSharedParameterFileToZentaDex(False, False, False)

    Try
      main()
    Finally
      Utils.setSharedParameterFileToZentaDex(True, False, False)
      Command.suspendUpdater = False
      ' Closes any transaction main left open, whether main returned early or threw.
      Utils.transStop(True, False, False)
      Command.batchMode = False
    End Try
  End Function

  ''' <summary>
  ''' Pairs views after sorting them by name and returns each pair that is not yet on a sheet,
  ''' elevation first. When the input is Nothing or empty, views matching "curtainwall" are fetched
  ''' instead. The loop steps two at a time up to Count - 2, so with 5 views the pairs are (0,1) and
  ''' (2,3) and the fifth view is not paired. When no pair survives, the whole sorted list is
  ''' returned. The "Place" transaction started here is left open for the caller.
  ''' </summary>
  Public Shared Function sortViewsForPlanElevationonSheet(ByVal viewsa As List(Of View)) As List(Of View)
    Dim sortedViews As New List(Of View)

    If viewsa Is Nothing OrElse viewsa.Count = 0 Then
      viewsa = Utils.getViewsByName("curtainwall", MYactiveDoc.doc, ViewType.Undefined, True)
    End If
    Utils.transStart("Place", False)
    viewsa.Sort(New viewNameComparer())
    For ii As Integer = 0 To viewsa.Count - 2 Step 2
      Dim plView As View = viewsa(ii)
      Dim elView As View = viewsa(ii + 1)

      ' A pair is dropped when either of its views is already on a sheet, so the two views stay
      ' together.
      If plView.myIsViewOnSheet(False, Nothing, Nothing, False) _
        Or elView.myIsViewOnSheet(False, Nothing, Nothing, False) Then Continue For

      ' The elevation goes first. If neither view is an elevation, the second view of the pair
      ' goes first.
      If plView.ViewType = ViewType.Elevation Then
        sortedViews.Add(plView)
        sortedViews.Add(elView)
      Else
        sortedViews.Add(elView)
        sortedViews.Add(plView)
      End If
    Next ii

    ' Fallback: with a single view, or when every pair is already placed, the caller gets the full
    ' sorted list rather than an empty one.
    If sortedViews.Count = 0 Then sortedViews = viewsa
    Return sortedViews
  End Function

  ''' <summary>
  ''' Drives the dialog loop. OK runs validation and view creation and then shows the dialog again
  ''' with its values kept, since the form is reused. Any other result disposes the form and ends
  ''' the command.
  ''' </summary>
  Public Sub main()
    Dim frm As New ARCWScheduleForm
    If frm.IsDisposed Then Return

    Dim xGap As Double
    Dim yGap As Double
    Dim pageWidth As Double
    Dim pageHeight As Double

    Dim refwl As IList(Of Reference)
    Dim err As Boolean = False
    Dim uniquewalls As New List(Of uniqueWallClass)

    Dim workingView As View = Utils.setActiveView(Nothing, Nothing)
    ' Views are generated relative to a floor plan, so any other active view ends the command
    ' before the dialog opens.
    If workingView.ViewType <> ViewType.FloorPlan Then
      MsgBox("To create plans and elevations your active view must be a Floor Plan. Please correct and try again.")
      Return
    End If

    While True
      Select Case frm.ShowDialog
        Case Windows.Forms.DialogResult.OK
          Utils.Abort = False
          err = False

          Dim idx As Integer

          Dim v = workingView.Id
          Dim msg = ""
          ' Reopens the original working view on each pass, so the wall collection below runs
          ' against the same view every time.
          Utils.openView(v, Nothing, msg, False)

          If Not verifyFields(frm) Then Continue While
          idx = frm.comboLegTemplateName.Items.IndexOf(frm.comboLegTemplateName.Text) + 1

          ' The wall list is rebuilt on every pass, so changes made to walls between passes are
          ' picked up.
          refwl = getAllCurtainWallsAsRefs(Nothing, False, frm.cbIncLinks.Checked, True)
          If refwl Is Nothing OrElse refwl.Count = 0 Then
            MsgBox("No Curtain Wall items found.")
            Continue While
          End If

          ' The filter button closes the dialog with OK. It is recognised by which control was
          ' active, so the filter editor runs and the loop goes back to the dialog without
          ' creating views.
          If frm.ActiveControl.Equals(frm.cmdFilterSet) Then
            'get filter template
            Dim objs = New List(Of Element)
            For Each rr In refwl
              objs.Add(rr.myGetElement(Nothing))
            Next
            Dim pars = Utils.combineArrays(ARSchedule.getPars(objs, False, True, True, True, True, False), extraPars, True)
            Dim fform As New filterForm(pars, frm.tbFilter.Text, True)
            Dim result = fform.ShowDialog
            If result <> Windows.Forms.DialogResult.OK Then
              Continue While
            End If

            ' An unchanged filter still returns to the dialog. A changed filter is written back to
            ' the text box and applied on the next pass.
            If frm.tbFilter.Text = filterForm.pubFilter Then Continue While
            frm.tbFilter.Text = filterForm.pubFilter
            Continue While
          End If

          If Not String.IsNullOrWhiteSpace(frm.tbFilter.Text) Then refwl = filterCurtainWallRefsbyParameter(refwl, frm.tbFilter.Text, True)

          ' A Nothing result from the filter leaves the dialog loop and ends main.
          If refwl Is Nothing Then Exit While
          If refwl.Count = 0 Then
            MsgBox("No items found for Curtain Walls and filter combination." & myRepeat(vbCrLf, 2) & "Filter: " & frm.tbFilter.Text)
            refwl = getAllCurtainWallsAsRefs(Nothing, False, frm.cbIncLinks.Checked, True)
            Continue While
          End If
          ' err is True once the plan names have passed or been accepted. It is cleared at the
          ' start of each pass, so every pass checks the walls it has just loaded.
          If Not err Then

            ' checkNamingIsUniqueRefs replaces uniquewalls with one entry per generated name,
            ' which the Ignore choice uses to keep only one wall for each name.
            If Not checkNamingIsUniqueRefs(refwl, frm.tbPlanNamingTemplate.Text, uniquewalls) Then
              Dim prompt As String = "Your Plan VIEW naming template " & frm.tbPlanNamingTemplate.Text.myWrap("'", False, False) & " does not produce unique view names." & vbCrLf & _
                     "Please set parameter values to generate unique names or change your naming template " & vbCrLf &
                     "to use a parameter with unique values" & myRepeat(vbCrLf, 2) &
                     "Would you like to set the Mark value for all your curtain walls?"

              Dim frm1 As New ARCWinputform
              frm1.Label1.Text = prompt
              Select Case frm1.ShowDialog
                Case Windows.Forms.DialogResult.OK
                  ' Renumbering marks ends the command in both branches. A False result, for
                  ' example when the mark prompt is cancelled or no wall needed a new mark, closes
                  ' the transaction without the restart message.
                  If Not setCurtainWallMarksRefs(refwl, "Mark", "CW1") Then
                    err = False
                    Utils.transStop(True, False, False)
                    Return
                  End If
                  err = True
                  Utils.transStop(True, False, False)
                  MsgBox("Please restart command to use remarked Curtain Walls")
                  Return
                Case Windows.Forms.DialogResult.Abort
                  err = False
                  Utils.transStop(True, False, False)
                  Return
                ' Ignore carries on with one reference for each distinct plan name. Any other
                ' result keeps every filtered wall.
                Case Windows.Forms.DialogResult.Ignore
                  err = True
                  refwl = uniquewalls.myGetWallRefs
                Case Else
              End Select
            Else
              err = True
            End If
          End If

          err = False
          If Not err Then
            ' err is cleared above, so the elevation names are always checked against the walls
            ' that remain after the plan check.
            If Not checkNamingIsUniqueRefs(refwl, frm.tbElevNamingTemplate.Text, uniquewalls) Then
              Dim prompt As String = "Your Elevation VIEW naming template " & frm.tbElevNamingTemplate.Text.myWrap("'", False, False) & " does not produce unique view names." & vbCrLf & _
                     "Please set parameter values to generate unique names or change your naming template " & vbCrLf &
                     "to use a parameter with unique values" & myRepeat(vbCrLf, 2) &
                     "Would you like to set the Mark value for all your curtain walls?"

              Dim frm1 As New ARCWinputform
              frm1.Label1.Text = prompt
              Select Case frm1.ShowDialog
                Case Windows.Forms.DialogResult.OK
                  If Not setCurtainWallMarksRefs(refwl, "Mark", "CW1") Then
                    err = False
                    Utils.transStop(True, False, False)
                    Return
                  End If

                  err = True
                  Utils.transStop(True, False, False)
                  MsgBox("Please restart command to use remarked Curtain Walls")
                  Return
                Case Windows.Forms.DialogResult.Abort
                  err = False
                  Utils.transStop(True, False, False)
                  Return
                ' After Ignore here, refwl and uniquewalls both come from the elevation check, and
                ' these are the lists passed to createCWViewsrefs.
                Case Windows.Forms.DialogResult.Ignore
                  err = True
                  refwl = uniquewalls.myGetWallRefs
                Case Else
              End Select
            End If
          End If

          Dim ext = Val(5) / 2

          pageWidth = Utils.unitsProjtoNative(frm.tbPageWidth.Text, Nothing)

          pageHeight = Utils.unitsProjtoNative(frm.tbPageHeight.Text, Nothing)

          Try
            ' Any exception while converting or stripping the gap texts sends the user back to the
            ' dialog instead of ending the command.
            xGap = (Utils.stripQuote(Utils.unitsProjtoNative(frm.tbXGap.Text, Nothing)))
            yGap = Utils.stripQuote(Utils.unitsProjtoNative(frm.tbYGap.Text, Nothing))
          Catch ex As Exception
            MsgBox("Enter valid xGap and yGap values")
            Continue While
          End Try

          ' A gap above a tenth of the page width or height asks for confirmation. Declining
          ' returns to the dialog, and the suggested value shown is 10 mm in project units.
          If xGap > pageWidth / 10 Or yGap > pageHeight / 10 Then
            If MsgBoxResult.Yes <> MsgBox("xGap and yGap values seem very large. Continue with current values?" & myRepeat(vbCrLf, 2) & "Suggested value is: " & Utils.unitsNativetoProjDisplay(Utils.mm2f(10), Nothing, 2), MsgBoxStyle.YesNo) Then Continue While
          End If

          Dim lStyle = Utils.stripQuote(frm.comboSS.Text)
          Dim lPlan = frm.lbTBlock.Text
          Dim lViewPort = frm.lbViewport.Text
          Dim lsheetName = frm.tbSheetName.Text
          Dim lsheetNum = frm.tbSheetNum.Text

          pDimStyle = getDimStyle(frm.comboDStyle.Text)
          pOffset = Utils.unitsProjtoNative(frm.tbDimOffset.Text, Nothing)
          If pOffset > 1 / 12 Then
            If MsgBoxResult.Yes <> MsgBox("Dimension Offset value seems very large. Continue with current value?" & myRepeat(vbCrLf, 2) & "Suggested value is: " & Utils.unitsNativetoProjDisplay(Utils.mm2f(10), Nothing, 2), MsgBoxStyle.YesNo) Then Continue While
          End If

          Dim ldim = frm.cbDim.Checked
          Dim lEDimAcross = frm.cbEDimAcross.Checked
          Dim lrecreateViews = frm.cbRecreateViews.Checked
          Dim lEdimCL = frm.cbEdimCL.Checked
          Dim lEDimFaces = frm.cbEDimFaces.Checked
          Dim lEDimOverall = frm.cbEDimOverall.Checked
          Dim lPDimCL = frm.cbPDimCL.Checked
          Dim lPDimFaces = frm.cbPDimFaces.Checked
          Dim lPDimOverall = frm.cbPDimOverall.Checked
          Dim lAllowPlan = frm.cbPlan.Checked
          Dim lAllowElev = frm.cbElev.Checked
          Dim lViewScale = frm.tbViewScale.Text
          Dim lExtension = CDbl(frm.tbViewExtension.Text)
          Dim lSortBy = frm.comboSortPar.Text

        Case Else
          frm.Dispose()
          Return
      End Select

      ' Closes any transaction left by the checks, so that all view creation below falls inside
      ' the one transaction group.
      Utils.transStop(True, False, False)
      Dim tg As New TransactionGroup(mdoc.Document, "ARCWLegend")
      tg.Start()
      Try
      Utils.transStart("Create Views", False)
      ' The template is looked up by the combo text. If the name is unknown, the first legend in
      ' sorted key order is used.
      If ARCWSchedule.lvals IsNot Nothing AndAlso ARCWSchedule.lvals.Count > 0 Then
        If ARCWSchedule.lvals.ContainsKey(frm.comboLegTemplateName.Text) Then
          ARCWSchedule.currentLeg = ARCWSchedule.lvals.Item(frm.comboLegTemplateName.Text)
        Else
          ARCWSchedule.currentLeg = ARCWSchedule.lvals.ElementAt(0).Value
        End If
      End If
      ARCWSchedule.currentLeg.cbPlan = frm.cbPlan.Checked
      ARCWSchedule.currentLeg.cbElev = frm.cbElev.Checked
      ARCWSchedule.currentLeg.cbSheet = frm.cbSheet.Checked
      'record changes to Currentleg
      ARCWSchedule.currentLeg.DimOffset = Utils.unitsProjtoNative(frm.tbDimOffset.Text, Nothing)
      ARCWSchedule.currentLeg.pageWidth = Utils.unitsProjtoNative(frm.tbPageWidth.Text, Nothing)
      ARCWSchedule.currentLeg.pageHeight = Utils.unitsProjtoNative(frm.tbPageHeight.Text, Nothing)
      ARCWSchedule.currentLeg.xGap = Utils.unitsProjtoNative(frm.tbXGap.Text, Nothing)
      ARCWSchedule.currentLeg.yGap = Utils.unitsProjtoNative(frm.tbYGap.Text, Nothing)
      ARCWSchedule.currentLeg.cbRecreateViews = frm.cbRecreateViews.Checked
      ARCWSchedule.currentLeg.TitleBlock = frm.lbTBlock.Text
      ARCWSchedule.currentLeg.ViewportType = frm.lbViewport.Text
      ARCWSchedule.currentLeg.DimStyleString = frm.comboDStyle.Text
      ARCWSchedule.currentLeg.TagPlanString = frm.comboTagPlan.Text
      ARCWSchedule.currentLeg.TagElevString = frm.comboTagElev.Text
      ARCWSchedule.currentLeg.TagPanelString = frm.comboTagPanel.Text
      ARCWSchedule.currentLeg.ViewPlanNameTemplate = frm.tbPlanNamingTemplate.Text
      ARCWSchedule.currentLeg.ViewElevNameTemplate = frm.tbElevNamingTemplate.Text
      ARCWSchedule.currentLeg.ViewScale = frm.tbViewScale.Text
      ARCWSchedule.currentLeg.ViewExtensionProjectUnits = frm.tbViewExtension.Text
      ARCWSchedule.currentLeg.SheetNumberingTemplate = frm.tbSheetNum.Text
      ARCWSchedule.currentLeg.SheetNameTemplate = frm.tbSheetName.Text

      ' Only the first view family type matching the chosen template name is stored for plans and
      ' for elevations.
      ARCWSchedule.currentLeg.PlanType = Utils.getviewfamilytypes(ViewFamily.FloorPlan, Nothing, frm.lbPlanTemplate.Text, True).First
      ARCWSchedule.currentLeg.ElevType = Utils.getviewfamilytypes(ViewFamily.Elevation, Nothing, frm.lbElevTemplate.Text, True).First
      ARCWSchedule.currentLeg.PlanTypeName = frm.lbPlanTemplate.Text
      ARCWSchedule.currentLeg.ElevTypeName = frm.lbElevTemplate.Text

      ARCWSchedule.currentLeg.cbDim = frm.cbDim.Checked
      ARCWSchedule.currentLeg.cbEDimAcross = frm.cbEDimAcross.Checked
      ARCWSchedule.currentLeg.cbEdimCL = frm.cbEdimCL.Checked
      ARCWSchedule.currentLeg.cbEDimFaces = frm.cbEDimFaces.Checked
      ARCWSchedule.currentLeg.cbEDimOverall = frm.cbEDimOverall.Checked
      ARCWSchedule.currentLeg.cbPDimCL = frm.cbPDimCL.Checked
      ARCWSchedule.currentLeg.cbPDimFaces = frm.cbPDimFaces.Checked
      ARCWSchedule.currentLeg.cbPDimOverall = frm.cbPDimOverall.Checked

      ' Views are built from the stored legend settings, the filtered references and the
      ' uniquewalls list left by the most recent naming check.
      createCWViewsrefs(currentLeg, refwl, True, uniquewalls, "")

      ' Elevation markers with no views left are removed inside the same group, so they are
      ' committed or dropped together with the new views.
      Utils.deleteUnusedElevationMarkers(Nothing, True)
      Utils.transStop(True, False, False)
      If tg IsNot Nothing Then
        ' The group is committed only after every step above has finished. If an exception skips
        ' this, the Finally block disposes the group uncommitted, which rolls back its
        ' transactions.
        If tg.HasStarted Then
          tg.Commit()
        End If
      End If
      Finally
        Utils.transStop(True, False, False)
        tg.Dispose()
      End Try
    End While
  End Sub

  ''' <summary>
  ''' Builds a name for each referenced wall from the template and returns True only when no name
  ''' repeats and err is still False after the loop. uniqueWalls is replaced with one entry per
  ''' distinct name, holding the first wall and reference that produced it. A repeated name goes to
  ''' myAddCnt instead. For example, names CW1, CW2, CW1 give two entries and a False result.
  ''' </summary>
  Public Shared Function checkNamingIsUniqueRefs(ByVal wl As List(Of Reference), ByVal template As String, ByRef uniqueWalls As List(Of uniqueWallClass)) As Boolean
    Dim allNames As New List(Of String)
    Dim err As Boolean = False
    Dim duplicates As Boolean = True
    uniqueWalls = New List(Of uniqueWallClass)
    For Each r As Reference In wl
      Dim wwall As Wall = r.myGetElement(Nothing)
      Dim wname As String = Utils.generateParameterisedName(wwall, template, False, err)
      ' Every name goes into uniqueWalls, even when err is set, so the Ignore fallback in main
      ' still has one wall for each name.
      If uniqueWalls.myContains(wname) Then
        uniqueWalls.myAddCnt(wname)
      Else
        uniqueWalls.Add(New uniqueWallClass With {.Count = 1, .Name = wname, .Wall = wwall, .Ref = r})
      End If
      If Not err Then
        ' The flag named duplicates is True while all names differ, and is set False on the first
        ' repeat.
        If allNames.Contains(wname) Then
          duplicates = False
        Else
          allNames.Add(wname)
        End If
      End If
    Next
    If err Or Not duplicates Then
      Return False
    Else
      Return True
    End If
  End Function

  ''' <summary>
  ''' Same check as checkNamingIsUniqueRefs, but for walls; the entries it adds carry no reference.
  ''' </summary>
  Public Shared Function checkNamingIsUnique(ByVal wl As List(Of Wall), ByVal template As String, ByRef uniqueWalls As List(Of uniqueWallClass)) As Boolean
    Dim allNames As New List(Of String)
    Dim err As Boolean = False
    Dim duplicates As Boolean = True
    uniqueWalls = New List(Of uniqueWallClass)
    For Each wwall As Wall In wl
      Dim wname As String = Utils.generateParameterisedName(wwall, template, False, err)
      If uniqueWalls.myContains(wname) Then
        uniqueWalls.myAddCnt(wname)
      Else
        uniqueWalls.Add(New uniqueWallClass With {.Count = 1, .Name = wname, .Wall = wwall})
      End If
      If Not err Then
        If allNames.Contains(wname) Then
          duplicates = False
        Else
          allNames.Add(wname)
        End If
      End If
    Next
    If err Or Not duplicates Then
      Return False
    Else
      Return True
    End If
  End Function

  ''' <summary>
  ''' Assigns marks to walls whose parameter p is blank or repeats an earlier value, numbering from
  ''' a template the user types in. It returns False when the prompt is cancelled or when no wall
  ''' needed a mark, and True once at least one value is written. The transaction it starts is
  ''' closed before it returns.
  ''' </summary>
  Public Shared Function setCurtainWallMarksRefs(ByVal wl As List(Of Reference), Optional ByVal p As String = "Mark", Optional ByVal template As String = "CW1") As Boolean
    Dim allNames As New List(Of String)
    Dim wwalls As New List(Of Wall)
    Dim templ As DialogResult = DialogResult.Abort
    Dim sname As String
    template = Utils.getUserInput("Curtain Wall Mark Template", "Mark Number Template", template, templ, False, 0, 10)
    If templ <> DialogResult.OK Then Return False
    Utils.transStart("Updating " & p.myWrap("'", False, False) & " values", False)
    For Each rr As Reference In wl
      Dim wwall As Wall = rr.myGetElement(Nothing)
      ' Walls in linked models are skipped and keep their values, because only references with no
      ' link instance are edited.
      If wwall Is Nothing Or rr.myGetLinkInstance IsNot Nothing Then Continue For
      sname = Utils.GetSetParVal(wwall, p, "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
      If String.IsNullOrWhiteSpace(sname) Then
        wwalls.Add(wwall)
      Else
        ' The first wall holding a value keeps it, and the value is reserved. Later walls with the
        ' same value have p cleared and are renumbered below.
        If Not allNames.Contains(sname) Then
          allNames.Add(sname)
        Else
          Utils.GetSetParVal(wwall, p, "", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
          wwalls.Add(wwall)
        End If
      End If
    Next
    Dim cnt As Integer = 0
    Dim ok = False
    sname = template
    For Each w As Wall In wwalls
      ' Steps the candidate with myIncrement until it is not taken by an existing or newly
      ' assigned value, so new marks skip values already reserved by other walls.
      While allNames.Contains(sname) And cnt <= wwalls.Count
        sname = sname.myIncrement(1, False, True)
      End While

      Utils.GetSetParVal(w, p, sname, False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
      ok = True
      allNames.Add(sname)
      ' The next wall's candidate starts one step past the value just written.
      sname = sname.myIncrement(1, False, True)
    Next

    Utils.transStop(True, False, False)
    Return ok
  End Function

  ''' <summary>
  ''' Same renumbering as setCurtainWallMarksRefs, but for walls. It does not skip linked walls and
  ''' does not check for Nothing.
  ''' </summary>
  Public Shared Function setCurtainWallMarks(ByVal wl As List(Of Wall), Optional ByVal p As String = "Mark", Optional ByVal template As String = "CW1") As Boolean
    Dim allNames As New List(Of String)
    Dim wwalls As New List(Of Wall)
    Dim templ As DialogResult = DialogResult.Abort
    Dim sname As String
    template = Utils.getUserInput("Curtain Wall Mark Template", "Mark Number Template", template, templ, False, 0, 10)
    If templ <> DialogResult.OK Then Return False
    Utils.transStart("Updating " & p.myWrap("'", False, False) & " values", False)
    For Each wwall As Wall In wl
      sname = Utils.GetSetParVal(wwall, p, "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
      If String.IsNullOrWhiteSpace(sname) Then
        wwalls.Add(wwall)
      Else
        If Not allNames.Contains(sname) Then
          allNames.Add(sname)
        Else
          Utils.GetSetParVal(wwall, p, "", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
          wwalls.Add(wwall)
        End If
      End If
    Next
    Dim cnt As Integer = 0
    Dim ok = False
    sname = template
    For Each w As Wall In wwalls
      While allNames.Contains(sname) And cnt <= wwalls.Count
        sname = sname.myIncrement(1, False, True)
      End While

      Utils.GetSetParVal(w, p, sname, False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
      ok = True
      allNames.Add(sname)
      sname = sname.myIncrement(1, False, True)
    Next

    Utils.transStop(True, False, False)
    Return ok
  End Function

End Class
