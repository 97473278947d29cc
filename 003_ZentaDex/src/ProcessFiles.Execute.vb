' Implements a Revit external command that repeatedly shows a batch-processing dialog for family
' files, checks the chosen options against their control spreadsheets, and then processes either
' the active family document or a folder of families. Execute stores the application handles, runs
' the license check and hands control to RunMain. Each pass of RunMain's loop copies form state
' into the instance's option fields before calling the processing routines. The shared helpers
' frame views: they gather a family's generic forms and model text, take the union of their
' bounding boxes, pad it with Utils.growBox, and apply it as a crop box or a section box.
' hideFacebasedFace and renameNested edit the family document directly and record each outcome in
' errlogString.
Imports System.IO
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI

<System.CLSCompliant(False)> _
<Autodesk.Revit.Attributes.Transaction(Autodesk.Revit.Attributes.TransactionMode.Manual), _
Autodesk.Revit.Attributes.Journaling(Autodesk.Revit.Attributes.JournalingMode.NoCommandData)> _
Partial Public Class ProcessFiles
    Implements IExternalCommand

    Public Shared commandData As ExternalCommandData
    Private levels As SortedList = New SortedList()
    Public logfile As String = Command.arLogfolder & "revit.log"
    Public ANZRSfile As String = Command.arData & "ANZRS_C5_SharedParameterList_Architectural_v3_120116.txt"
    ''' <summary>
    ''' Column headings joined by "{"; the first heading lists the allowed operations, separated by
    ''' "/".
    ''' </summary>
    Public Const parHeader As String = "No Change/Update/Rename/Replace/Add/Rename and Add/Replace and Add/Delete{Family Type{Parameter Name{Blank{Parameter Type{Parameter Project/Shared{Parameter Group{Is Instance{Name for Rename/Replace operation{Blank{Project/Shared{New Group{Is Instance{New Value{Change Case"
    Public Shared renameNest(,) As String
    Public Shared updParVals(,) As String
    Private tries As Integer = 0
    Private renameMatVals As SortedList = New SortedList()
    Public famParameterFile As String = Command.arSaveTo & "familyparameter.txt"
    ''' <summary>
    ''' Option flags mirroring the dialog's check boxes; RunMain overwrites them from the form on
    ''' every pass before anything is processed.
    ''' </summary>
    Private cb3d As Boolean = False
    Private cbDet1 As Boolean = False
    Private cbDet2 As Boolean = False
    Private cbDet3 As Boolean = False
    Private cbDet4 As Boolean = False
    Private cbSubDir As Boolean = True
    Private cbDetNull As Boolean = False
    Private cbUpdCats As Boolean = False
    Private cbSaveNested As Boolean = False
    Private cbMatDel As Boolean = False
    Private cbMetric As Boolean = False
    Private cbimperial As Boolean = False
    Private cbRenMat As Boolean = False
    Private tb3dView As String = ""
    Private cbRename As Boolean = False
    Private cbrenNest As Boolean = False
    Private cbRepText As Boolean = False
    Private cbRenPar As Boolean = False
    Private cbRenParFileExists As Boolean = False
    Private cbSortAscending As Boolean = False
    Private cbSortByList As Boolean = False
    ''' <summary>
    ''' Kept as a three-state value because Indeterminate lets parameter updating go ahead even when
    ''' the fixpars control file is absent.
    ''' </summary>
    Private cbResolveNames As CheckState = CheckState.Unchecked
    Private cbSetParVals As Boolean = False
    Private cbSetFamVals As Boolean = False
    Private cbText As Boolean = False
    Private cbBuildTextname As Boolean = False
    Private cbDis As Boolean = False
    Private cbCommonCats As Boolean = False
    Private cbRetainfileinfo As Boolean = False
    Private m_paramLoaded As Boolean
    Private m_familyFilePath As String = String.Empty
    Private m_sharedFilePath As String = String.Empty
    Public Shared errFiller As String = " -- "
    Public Shared failedlogString As String = ""
    Public Shared scanOutputFile As String = Command.arSaveTo & "families.csv"
    Public Shared manualEditFile As String = Command.arSaveTo & "manualEdit.txt"
    Public Shared harvestedParsFile As String = Command.arSaveTo & "harvestedSharedPars.txt"
    Public Shared tbSharedParFile As String = ""
    Public Shared linepattIndex As Integer = 8
    Public Shared matIndex As Integer = 9
    Public Shared newNameIndex As Object = 13

    ''' <summary>
    ''' Sets the shared app, mdoc and uiapp handles and initialises the document helpers before the
    ''' license check, so both are ready when RunMain starts. RunMain blocks until its dialog loop
    ''' ends. Batch mode is then cleared and Utils.transStop closes the transaction handling that
    ''' RunMain opened with Utils.initTrans. The result is Succeeded on every path, including when
    ''' the user cancels.
    ''' </summary>
    Public Function Execute(commandData As ExternalCommandData, ByRef message As String, elements As ElementSet) As Result Implements IExternalCommand.Execute
        app = commandData.Application.Application
        mdoc = commandData.Application.ActiveUIDocument
        Utils.myDocInit(commandData)
        timedLicenseCheck.regularCheckLicense()
        uiapp = commandData.Application
        RunMain()
        Command.batchMode = False
        Utils.transStop(True, False, False)
        Return Result.Succeeded
    End Function

    ''' <summary>
    ''' Infers the document's unit system from the mass unit alone: kilograms or tonnes count as
    ''' Metric, and any other unit counts as Imperial. When that already equals unitSys it returns
    ''' Nothing, so callers can tell nothing changed. Otherwise it replaces the units with a fresh
    ''' default Units(unitSys) inside its own transaction, which resets every format option, not
    ''' only mass. Example: mass in pounds with unitSys Metric gives Imperial ≠ Metric, so the units
    ''' are replaced and "Unit System Changed to Metric" is returned.
    ''' </summary>
    Public Shared Function exploreUnits(ByVal unitSys As UnitSystem) As String
        Dim massUnit As ForgeTypeId = MYactiveDoc.doc.GetUnits().GetFormatOptions(SpecTypeId.Mass).GetUnitTypeId()
        Dim currentSys As UnitSystem = UnitSystem.Metric
        If massUnit.Equals(UnitTypeId.Kilograms) Or massUnit.Equals(UnitTypeId.Tonnes) Then
            currentSys = UnitSystem.Metric
        Else
            currentSys = UnitSystem.Imperial
        End If
        If currentSys.Equals(unitSys) Then
            Return Nothing
        Else
            Utils.transStart("Change Family Units", False)
            Dim newUnits As New Units(unitSys)
            MYactiveDoc.doc.SetUnits(newUnits)
            Utils.transStop(True, False, False)
            Return "Unit System Changed to " & unitSys.ToString()
        End If
    End Function

    ''' <summary>
    ''' Drives the dialog loop. The same form instance is shown on every pass, so the user's
    ''' previous settings persist. A pass that fails validation, or that runs a control-file-only
    ''' mode, uses Continue Do to show the dialog again. Cancel, the search button, declining the
    ''' thin-lines prompt and a failed processing run all leave the loop or the method.
    ''' </summary>
    Public Sub RunMain()
        Dim famFolder As String = String.Empty
        Utils.initTrans(True)
        Dim frm As New ProcessFilesForm()
        ' These values come from the newly built form before it is ever shown, so they are its
        ' defaults.
        cntrlDirectory = frm.tbDirControl.Text
        tbSharedParFile = frm.tbsharedParFile.Text
        MYactiveDoc.doc = mdoc.Document
        Do
            Utils.Abort = False
            matDoc = Nothing
            viewDoc = Nothing
            Dim openDocs As DocumentSet = MYactiveApp.app.Documents
            ' Seed documents are recognised by a case-insensitive substring of their path; if
            ' several match, the last one enumerated wins. The button colours then show the user
            ' whether each seed is open.
            For Each openDoc As Autodesk.Revit.DB.Document In openDocs
                If openDoc.PathName.ToLower().Contains("materialseed") Then
                    matDoc = openDoc
                End If
                If openDoc.PathName.ToLower().Contains("viewseed") Then
                    viewDoc = openDoc
                End If
            Next
            If matDoc IsNot Nothing Then
                frm.cmdMaterialSeed.BackColor = System.Drawing.Color.Green
            Else
                frm.cmdMaterialSeed.BackColor = System.Drawing.Color.Red
            End If
            If viewDoc IsNot Nothing Then
                frm.cmdViewSeed.BackColor = System.Drawing.Color.Green
            Else
                frm.cmdViewSeed.BackColor = System.Drawing.Color.Red
            End If
            MYactiveUIDoc.uidoc = mdoc
            errlogString = ""
            ' Any result other than OK ends the command.
            If DialogResult.OK <> frm.ShowDialog() Then
                Exit Do
            End If
            ' ActiveControl identifies which button closed the dialog. Search leaves RunMain
            ' entirely rather than only the loop.
            If frm.ActiveControl.Equals(frm.cmdSearch) Then
                searchReport("", "Report file not found. You must first scan families.")
                Return
            End If
            cntrlDirectory = frm.tbDirControl.Text
            ' A blank or nonexistent folder falls back to Command.artemp. That value is also
            ' written back into the form so the next pass displays it.
            If String.IsNullOrWhiteSpace(cntrlDirectory) Or Not Directory.Exists(cntrlDirectory) Then
                frm.tbDirControl.Text = Command.artemp
                cntrlDirectory = Command.artemp
                MsgBox("Invalid Control Directory." & vbCrLf & vbCrLf & "Control directory set to " & Utils.wrap(cntrlDirectory, False, False, ","))
            End If
            ' The report and manual-edit paths follow whichever control directory is in force for
            ' this pass.
            scanOutputFile = Utils.addSlashtoFolder(cntrlDirectory) & "families.csv"
            manualEditFile = Utils.addSlashtoFolder(cntrlDirectory) & "manualEdit.txt"
            familyDir = frm.tbDir.Text
            famFolder = frm.tbDir.Text
            cb3d = frm.cb3D.Checked
            cbDet1 = frm.cbDet1.Checked
            cbDet2 = frm.cbDet2.Checked
            cbDet3 = frm.cbDet3.Checked
            cbDet4 = frm.cbDet4.Checked
            cbSubDir = frm.cbSubdirectories.Checked
            cbDetNull = frm.cbDetNull.Checked
            cbRetainfileinfo = frm.cbRetainFileInfo.Checked
            cbSaveSorted = frm.cbSavedSort.Checked
            tbSavefolder = frm.tbSavefolder.Text
            cbDis = frm.cbDisable.Checked
            tbSharedParFile = frm.tbsharedParFile.Text
            m_sharedFilePath = frm.tbsharedParFile.Text
            ' Requiring Enabled as well as Checked means a box the form has disabled counts as
            ' off, even if it was left ticked.
            cbUpdCats = frm.cbUpdCat.Checked And frm.cbUpdCat.Enabled
            cbSaveNested = frm.cbSaveNested.Checked And frm.cbSaveNested.Enabled
            ' Each control-file check is skipped when cbDis is set, so with that option the run
            ' continues even though the spreadsheet is absent.
            If cbUpdCats And Not File.Exists(cntrlDirectory & Utils.excelFileName("fixcats")) And Not cbDis Then
                MsgBox(Utils.wrap(cntrlDirectory & Utils.excelFileName("fixcats"), False, False, ",") & " does not exist. Cannot update categories. Aborted")
                Continue Do
            End If
            cbMatDel = frm.cbMatDel.Checked And frm.cbMatDel.Enabled
            cbMetric = frm.cbMetric.Checked And frm.cbMetric.Enabled
            cbimperial = frm.cbImperial.Checked And frm.cbImperial.Enabled
            cbRenMat = frm.cbUpdMat.Checked And frm.cbUpdMat.Enabled
            If cbRenMat And Not File.Exists(cntrlDirectory & Utils.excelFileName("fixmats")) And Not cbDis Then
                MsgBox(Utils.wrap(cntrlDirectory & Utils.excelFileName("fixmats"), False, False, ",") & " does not exist. Cannot rename materials. Aborted")
                Continue Do
            End If
            cbText = frm.cbUpdText.Checked And frm.cbUpdText.Enabled
            cbBuildTextname = frm.cbBuildTextName.Checked
            If cbText And Not File.Exists(cntrlDirectory & Utils.excelFileName("fixtextstyle")) And Not cbDis Then
                MsgBox(Utils.wrap(cntrlDirectory & Utils.excelFileName("fixtextstyle"), False, False, ",") & " does not exist. Cannot fix text styles. Aborted")
                Continue Do
            End If
            tb3dView = frm.tb3dView.Text
            cbRename = frm.cbRename.Checked And frm.cbRename.Enabled
            cbRenPar = frm.cbUpdPar.Checked And frm.cbUpdPar.Enabled
            ' Both sort options are gated by the parameter-update box's Enabled state, not by
            ' their own.
            cbSortAscending = frm.cbSortAscending.Checked And frm.cbUpdPar.Enabled
            cbSortByList = frm.cbSortByList.Checked And frm.cbUpdPar.Enabled
            cbResolveNames = frm.cbResolveNames.CheckState
            ' File existence is recorded even when parameter updating is off.
            cbRenParFileExists = File.Exists(cntrlDirectory & Utils.excelFileName("fixpars"))
            If cbRenPar And Not cbRenParFileExists And Not cbDis And Not (cbResolveNames = CheckState.Indeterminate) Then
                MsgBox(Utils.wrap(cntrlDirectory & Utils.excelFileName("fixpars"), False, False, ",") & " does not exist. Cannot update parameters. Aborted")
                Continue Do
            End If
            cbSetParVals = frm.cbUpdFilePars.Checked And frm.cbUpdFilePars.Enabled
            ' The file-parameter-values mode applies the whole spreadsheet through parValUpdate
            ' and then shows the dialog again without normal processing. When cbDis is set,
            ' neither the check nor the update runs and execution falls through to normal
            ' processing.
            If cbSetParVals Then
                If Not File.Exists(cntrlDirectory & Utils.excelFileName("fixFileParVals")) And Not cbDis Then
                    MsgBox(Utils.wrap(cntrlDirectory & Utils.excelFileName("fixFileParVals"), False, False, ",") & " does not exist. Cannot update parameter values using a control file. Aborted")
                    Continue Do
                End If
                If Not cbDis Then
                    parValUpdate(cntrlDirectory & Utils.excelFileName("fixFileParVals"), Nothing)
                    MsgBox("Parameter value update from Control File used. Normal multi file processing is not applicable.")
                    Continue Do
                End If
            End If
            ' Same pattern as the block above, but for family parameter values through
            ' parValFamUpdate.
            cbSetFamVals = frm.cbUpdFamPars.Checked And frm.cbUpdFamPars.Enabled
            If cbSetFamVals Then
                If Not File.Exists(cntrlDirectory & Utils.excelFileName("fixFamParVals")) And Not cbDis Then
                    MsgBox(Utils.wrap(cntrlDirectory & Utils.excelFileName("fixFamParVals"), False, False, ",") & " does not exist. Cannot update parameter values using a control file. Aborted")
                    Continue Do
                End If
                If Not cbDis Then
                    parValFamUpdate(cntrlDirectory & Utils.excelFileName("fixFamParVals"), Nothing)
                    MsgBox("Parameter value update from Control File used. Normal multi file processing is not applicable.")
                    Continue Do
                End If
            End If
            cbRepText = frm.cbRepText.Checked And frm.cbRepText.Enabled
            If cbRepText And Not File.Exists(cntrlDirectory & Utils.excelFileName("fixtext")) And Not cbDis Then
                MsgBox(Utils.wrap(cntrlDirectory & Utils.excelFileName("fixtext"), False, False, ",") & " does not exist. Cannot replace text in families. Aborted")
                Continue Do
            End If
            cbrenNest = frm.cbUpdNest.Checked And frm.cbUpdNest.Enabled
            If cbrenNest And Not File.Exists(cntrlDirectory & Utils.excelFileName("fixfams")) And Not cbDis Then
                MsgBox(Utils.wrap(cntrlDirectory & Utils.excelFileName("fixfams"), False, False, ",") & " does not exist. Cannot rename nested families. Aborted")
                Continue Do
            End If
            cbCommonCats = frm.cbCommonCats.Checked And frm.cbCommonCats.Enabled
            Try
                Dim processed As Boolean
                ' The current-file button only works on a family document; otherwise the user is
                ' told and the dialog returns.
                If frm.ActiveControl.Equals(frm.cmdCurrent) Then
                    If MYactiveDoc.doc.IsFamilyDocument Then
                        processed = procCurrentFile()
                    Else
                        MsgBox("Cannot process current Non family file.")
                        Continue Do
                    End If
                Else
                    Dim answer As MsgBoxResult = MsgBoxResult.Yes
                    ' The thin-lines question is asked only when the 3D option is on and cbDis is
                    ' off. Answering No ends the command.
                    If cb3d And Not cbDis Then
                        answer = MsgBox("Have you set Thin Lines? Keep processing?", MsgBoxStyle.YesNo)
                    End If
                    If answer = MsgBoxResult.Yes Then
                        processed = procFiles(famFolder, frm.cbSelectFiles.Checked)
                    Else
                        Exit Do
                    End If
                End If
                ' A successful run shows the dialog again for another batch. A failed run shows
                ' the accumulated errlogString in the log box and then ends the command.
                If processed Then
                    Continue Do
                End If
                Utils.advancedErrorlogbox(errlogString, "Failed log", "OK", ",", vbCr, Nothing, False, Nothing, False, 1, 0, 0, Nothing, False, True, Nothing, True, True, True, "", False, False, Nothing, False, Nothing, False)
                Exit Do
            Catch ex As Exception
                errlogString = errlogString & ex.Message & ex.StackTrace & vbCrLf
                Utils.writelog(errlogString, logfile, False, False, False, False, False, False)
                errlogString = ""
            End Try
            ' Picks up whatever UI document MYactiveUIDoc holds after processing, since mdoc is
            ' copied back into it at the top of the next pass.
            mdoc = MYactiveUIDoc.uidoc
        Loop
    End Sub

    ''' <summary>
    ''' Crops a 2D view to the non-datum content. It takes the union of the view-specific bounding
    ''' boxes of the elements from get3dElementsExceptFirstItem, pads it through Utils.growBox with
    ''' 0.05, and sets the result as an active but hidden crop box. localdoc defaults to the view's
    ''' own document, unlike the other helpers, which default to MYactiveDoc.doc.
    ''' </summary>
    Public Shared Function cropNonDatumItemsin2dView(ByVal view As Autodesk.Revit.DB.View, Optional ByVal localdoc As Autodesk.Revit.DB.Document = Nothing) As Autodesk.Revit.DB.View
        If localdoc Is Nothing Then localdoc = view.Document
        Dim items As ElementSet = get3dElementsExceptFirstItem(localdoc, False)
        Dim minPt, maxPt As XYZ
        Dim first As Boolean = True
        Dim cropBox As BoundingBoxXYZ
        For Each item As Autodesk.Revit.DB.Element In items
            Dim bb As BoundingBoxXYZ = item.BoundingBox(view)
            If bb IsNot Nothing Then
                ' The first element with a box seeds the extremes. Each later box is passed to
                ' Utils.chkMaxMinPts together with the running minimum and maximum.
                If first Then
                    first = False
                    minPt = bb.Min
                    maxPt = bb.Max
                Else
                    Utils.chkMaxMinPts(minPt, maxPt, bb.Min, bb.Max)
                End If
            End If
        Next
        ' Reached when no element produced a box in this view. The failure is logged and the view
        ' is returned with its crop settings untouched.
        If minPt Is Nothing Or maxPt Is Nothing Then
            errlogString = errlogString & errFiller & "Unable to determine bounding box" & vbCrLf
            Return view
        Else
            Utils.growBox(minPt, maxPt, 0.05, True, True, 10, 1)
        End If
        cropBox = New BoundingBoxXYZ()
        cropBox.Max = maxPt
        cropBox.Min = minPt
        view.CropBox = cropBox
        view.CropBoxActive = True
        view.CropBoxVisible = False
        Return view
    End Function

    ''' <summary>
    ''' Collects the GenericForm instances, skipping the first one the collector returns unless
    ''' GetAll is true, and then adds every ModelText element without exception. Example: three
    ''' extrusions and one model text with GetAll False give a set of two forms plus the text, three
    ''' elements. A document with neither type yields an empty set. Which form is skipped depends on
    ''' the collector's enumeration order.
    ''' </summary>
    Public Shared Function get3dElementsExceptFirstItem(Optional ByVal localdoc As Autodesk.Revit.DB.Document = Nothing, Optional ByVal GetAll As Boolean = False) As ElementSet
        If localdoc Is Nothing Then localdoc = MYactiveDoc.doc
        Dim forms As ICollection(Of Autodesk.Revit.DB.Element) = New FilteredElementCollector(localdoc).OfClass(GetType(GenericForm)).WhereElementIsNotElementType().ToElements()
        Dim items As New ElementSet()
        Dim counter As Integer = 0
        Dim texts As ICollection(Of Autodesk.Revit.DB.Element)
        Dim formElem As Autodesk.Revit.DB.Element
        For Each formElem In forms
            ' counter changes from 0 to 1 only after the first form has been skipped, so every
            ' later form is inserted.
            If counter <> 0 Or GetAll Then
                items.Insert(formElem)
            Else
                counter = 1
            End If
        Next
        texts = New FilteredElementCollector(localdoc).OfClass(GetType(ModelText)).WhereElementIsNotElementType().ToElements()
        For Each textElem As Autodesk.Revit.DB.Element In texts
            items.Insert(textElem)
        Next
        Return items
    End Function

    ''' <summary>
    ''' Always applies a section box around the non-datum items with a 10% border first, then judges
    ''' its shape. If the height exceeds five times the smaller plan side, the 3D view is kept.
    ''' Otherwise the "Ref. Level" view is cropped instead and returned. Example: a 1 × 2 plan with
    ''' height 6 gives 6 &gt; 5, so the 3D view is kept; with height 4 the plan view is used.
    ''' </summary>
    Public Shared Function sectionBoxNonDatumItemsinView(ByVal view As View3D, Optional ByVal localdoc As Autodesk.Revit.DB.Document = Nothing) As Autodesk.Revit.DB.View
        If localdoc Is Nothing Then localdoc = MYactiveDoc.doc
        Dim resultView As Autodesk.Revit.DB.View
        Dim boxedView As View3D = boxItemsin3d(get3dElementsExceptFirstItem(localdoc, False), view, True, 0.1)
        ' If boxItemsin3d found no boxes, it left the view unchanged, so this reads whatever
        ' section box the view already had.
        Dim sectionBox As BoundingBoxXYZ = boxedView.GetSectionBox()
        Dim dx As Double = sectionBox.Max.X - sectionBox.Min.X
        Dim dy As Double = sectionBox.Max.Y - sectionBox.Min.Y
        If sectionBox.Max.Z - sectionBox.Min.Z > Math.Min(dx, dy) * 5 Then
            resultView = boxedView
        Else
            resultView = cropNonDatumItemsin2dView(Utils.getViewByName("Ref. Level", Nothing, ViewType.Undefined, False, False), localdoc)
        End If
        Return resultView
    End Function

    ''' <summary>
    ''' Uses model-space boxes (BoundingBox with no view) for every element in ss and merges them as
    ''' the crop helper does. growBox pads the result by borderVal, treated as a percentage or an
    ''' absolute margin according to percentBorder. The same View3D object is returned whether or
    ''' not a box was applied.
    ''' </summary>
    Public Shared Function boxItemsin3d(ByVal ss As ElementSet, ByVal v3d As View3D, Optional ByVal percentBorder As Boolean = True, Optional ByVal borderVal As Double = 0.1) As View3D
        Dim minPt, maxPt As XYZ
        Dim first As Boolean = True
        Dim sectionBox As BoundingBoxXYZ
        Dim scopeCat As Category
        Dim bb As BoundingBoxXYZ
        For Each item As Autodesk.Revit.DB.Element In ss
            bb = item.BoundingBox(Nothing)
            If bb IsNot Nothing Then
                If first Then
                    first = False
                    minPt = bb.Min
                    maxPt = bb.Max
                Else
                    Utils.chkMaxMinPts(minPt, maxPt, bb.Min, bb.Max)
                End If
            End If
        Next
        If minPt Is Nothing Or maxPt Is Nothing Then
            errlogString = errlogString & errFiller & "Unable to determine bounding box" & vbCrLf
            Return v3d
        Else
            Utils.growBox(minPt, maxPt, borderVal, percentBorder, True, 10, 1)
        End If
        sectionBox = New BoundingBoxXYZ()
        sectionBox.Max = maxPt
        sectionBox.Min = minPt
        v3d.SetSectionBox(sectionBox)
        ' Scope boxes are hidden only where the category permits visibility control in this view.
        scopeCat = Utils.getCat("Scope Boxes", "", Nothing, BuiltInCategory.INVALID)
        If scopeCat.AllowsVisibilityControl(v3d) Then
            scopeCat.Visible(v3d) = False
        End If
        Return v3d
    End Function

    ''' <summary>
    ''' Moves every extrusion whose Work Plane parameter reads "Level : Ref. Level" into a "Face"
    ''' subcategory of the family's category, after Utils.chkSubCat has ensured that subcategory
    ''' exists. It then hides that subcategory in the "Ref. Level" view when that view exists.
    ''' </summary>
    Private Shared Function hideFacebasedFace(Optional ByVal localdoc As Autodesk.Revit.DB.Document = Nothing)

        If localdoc Is Nothing Then localdoc = MYactiveDoc.doc

        Dim w As ICollection(Of Autodesk.Revit.DB.Element) = New FilteredElementCollector(localdoc).OfClass(GetType(Autodesk.Revit.DB.Extrusion)).ToElements
        Using Tx = New Transaction(localdoc, "hideFace")
            Dim tStarted As Boolean = False
            ' Opens its own transaction only when the document is not already modifiable.
            ' Otherwise the edits join the caller's open transaction, and only a transaction
            ' started here is committed.
            If localdoc.IsModifiable = False Then
                Tx.Start()
                tStarted = True
            End If

            For Each extrusionElem As Autodesk.Revit.DB.Extrusion In w
                Dim wpFaceSet As String = Utils.GetSetParVal(extrusionElem, "Work Plane", "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                If wpFaceSet = "Level : Ref. Level" Then
                    Utils.chkSubCat("Face", localdoc.OwnerFamily.FamilyCategory.Name, True)
                    Dim catout = Utils.getCat(localdoc.OwnerFamily.FamilyCategory.Name, "Face", Nothing, BuiltInCategory.INVALID)
                    extrusionElem.Subcategory = catout
                    Dim view As Autodesk.Revit.DB.View = Utils.getViewByName("Ref. Level", Nothing, ViewType.Undefined, False, False)
                    If Not view Is Nothing Then
                        catout.Visible(view) = False
                    End If
                End If
            Next
            If tStarted Then Tx.Commit()
        End Using
    End Function
    ''' <summary>
    ''' Applies the renameFams rows to the document's family symbols. Column 0 holds the family
    ''' name, column 1 the type name, column 2 the new family name and column 3 the new type name. A
    ''' row with only a new type name renames the matching type. A row with only a new family name
    ''' renames the family. A row with both renames the family and the type, but only through the
    ''' symbol whose type name matches. Each failure is logged and processing carries on.
    ''' </summary>
    Private Shared Function renameNested(ByVal lDoc As Autodesk.Revit.DB.Document)
        ' The symbols are collected once, before any renaming. Renames made by earlier rows are
        ' therefore seen by later rows through the live names: a row renaming family A to B lets a
        ' later row that names B match it.
        Dim nestLst As List(Of Autodesk.Revit.DB.Element) = New FilteredElementCollector(lDoc).OfClass(GetType(Autodesk.Revit.DB.FamilySymbol)).WhereElementIsElementType.ToElements
        Dim nname, tname, newnest, newnested As String
        ' Starts at row 1, so row 0 of renameFams is never applied.
        For re = 1 To renameFams.GetUpperBound(0)
            nname = renameFams(re, 0)
            newnest = renameFams(re, 2)
            tname = renameFams(re, 1)
            newnested = renameFams(re, 3)
            For Each nested As FamilySymbol In nestLst
                If nested.Family.Name = nname Then
                    ' This branch needs the type name to match as well; the family-only branch
                    ' below acts on every symbol of the family.
                    If newnest = "" And newnested <> "" Then
                        If tname = nested.Name Then
                            Try
                                nested.Name = newnested
                                errlogString &= errFiller & "Family type renamed: From " + tname + " to " + newnested & vbCrLf
                            Catch ex As Exception
                                errlogString &= errFiller & "Family type renaming failed: From " & nested.Name & " to " + newnested & vbCrLf
                            End Try
                        End If
                    ElseIf newnest <> "" And newnested = "" Then
                        ' Continue For moves to the next symbol either way. A family with several
                        ' types therefore has the same rename applied once per symbol, and once
                        ' the first succeeds, the remaining symbols no longer match the old name.
                        Try
                            nested.Family.Name = newnest
                            errlogString &= errFiller & "Family renamed: From " + nname + " to " + newnest & vbCrLf
                            Continue For
                        Catch ex As Exception
                            errlogString &= errFiller & "Family renaming failed: From " & nested.Family.Name & " to " + newnest & vbCrLf
                            Continue For
                        End Try
                    ElseIf tname = nested.Name Then
                        ' The family and type renames are attempted separately, so a failed family
                        ' rename still lets the type rename go ahead.
                        Try
                            nested.Family.Name = newnest
                            errlogString &= errFiller & "Family renamed: From " + nname + " to " + newnest & vbCrLf
                        Catch ex As Exception
                            errlogString &= errFiller & "Family renaming failed: From " & nested.Family.Name & " to " + newnest & vbCrLf
                        End Try
                        Try
                            nested.Name = newnested
                            errlogString &= errFiller & "Family type renamed: From " + tname + " to " + newnested & vbCrLf
                        Catch ex As Exception
                            errlogString &= errFiller & "Family type renaming failed: From " & nested.Name & " to " + newnested & vbCrLf
                        End Try
                    End If
                End If
            Next
        Next

    End Function


End Class
