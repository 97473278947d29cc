' Lays out curtain wall elevation and plan views on title-block sheets in rows. placeViewsonSheets
' first reads the title block's usable area from a probe sheet that it rolls back. It then
' measures each view's viewport on a throwaway sheet with no title block, capping the sizes of
' walls from linked models at their crop plus a margin. pageSorter.sortToPages turns those sizes
' into page, row and offset placements, which drive sheet creation, viewport creation and moves so
' each box lands on its slot. A last pass aligns each row's viewports horizontally to the one
' whose top edge is highest, and myCurtainWallClass entries record their viewports, rows and
' sheets along the way.
Imports System.IO
Imports System.Windows.Forms
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.Creation
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.DB.Electrical
Imports Autodesk.Revit.DB.Events
Imports Autodesk.Revit.DB.ExtensibleStorage
Imports Autodesk.Revit.DB.Lighting
Imports Autodesk.Revit.DB.Mechanical
Imports Autodesk.Revit.DB.Plumbing
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Events
Imports Autodesk.Revit.UI.Selection
Imports System.IO.Compression
Partial Public Class ARCWSchedule
    Implements Autodesk.Revit.UI.IExternalCommand


    ''' <param name="tbShtNumPrefix">If Sheets are already present... Enter Tblock sheet template is being used, and sheets are full Enter 
    ''' string to add it to the sheet number</param>
    ''' <param name="tbSheetNameTemplate">Name of the sheet to be prefixed or name of the sheets to be re-used if full</param>
    ''' <param name="Sheets">Used to pass already available sheets... new sheets will be created on the same series and added to the sheets list 
    ''' Intended to re-use sheets dropped into the project on the desired naming series</param>
    Public Shared Function placeViewsonSheets(ByVal vl As List(Of Autodesk.Revit.DB.View), Optional ByVal tblock As String = "A0:Landscape", Optional ByVal xClear As Double = 0, Optional ByVal yClear As Double = 0, Optional ByVal grp As Integer = 1, Optional ByVal diaSpacingX As Double = 0.033, Optional ByVal diaSpacingy As Double = 0.033, Optional ByVal viewPortType As String = Nothing, Optional ByVal tbShtNumPrefix As String = "CW-", Optional ByVal tbSheetNameTemplate As String = "Curtain Wall Schedule", Optional ByRef Sheets As List(Of Autodesk.Revit.DB.ElementId) = Nothing, Optional ByRef errlog As String = "", Optional ByVal maxExtraVPDistance As Double = 0, Optional ByVal myCWCs As List(Of myCurtainWallClass) = Nothing) As List(Of Autodesk.Revit.DB.ElementId)
        ' The Exit Try below and the abort GoTo both reach End Function without a Return, so in
        ' those cases the function returns Nothing.
        Try
            Dim row As Integer
            Dim internalBorderDistX As Double = 0
            Dim internalBorderDistY As Double = 0
            Dim elogExists As Boolean = False
            ' The report box at the end is shown only when the caller passes errlog as Nothing;
            ' any string, even an empty one, suppresses it while entries are still collected.
            ' Appending to Nothing works because VB treats it as an empty string in concatenation.
            If errlog Is Nothing Then elogExists = True Else elogExists = False

            Dim vn As Autodesk.Revit.DB.View = Utils.setActiveView(Nothing, Nothing)
            Dim lvlName As String
            Dim SD As FamilyInstance
            ' Xclr and Yclr keep the caller's clear sizes as given, before xClear and yClear are
            ' overwritten with the sheet size below; a zero here makes them take the title block
            ' clear area from sz instead, and they are the area sortToPages lays views out in.
            Dim Xclr As String = xClear
            Dim Yclr As String = yClear

            ' The probe sheet is made inside a sub-transaction only to read its title block;
            ' transSubRollBack after the clear area is read discards it.
            Utils.transStartSub("ZentaDex")
            lvlName = "elevtmp-" + MYactiveApp.app.Username
            Dim shtName As String = "elevSheet" + lvlName
            Dim delExisting As Boolean = False
            Dim sshtDeteremined As zoneViews.SheetSizeDeterminedby
            Dim errlg As String
            Dim tbSymbol As Autodesk.Revit.DB.FamilySymbol
            Dim sz As myTblockSizeClass
            Dim labeltype As Autodesk.Revit.DB.ElementType

            'get the max etxra space that Curtain Wall plan and elev will need
            Dim vpinfo(,) As String
            Dim SizeUpdated As Boolean
            Dim tempSheet As Autodesk.Revit.DB.ViewSheet
            Dim pagePlacements As List(Of pageSorterClass)
            Dim sht As Autodesk.Revit.DB.ViewSheet = Nothing

            ' If Utils.chkViewExists_Delete reports no sheet by this name, one is created with the
            ' requested title block; sht stays Nothing when neither step yields a sheet.
            If Not Utils.chkViewExists_Delete(shtName, delExisting, sht, ViewType.Undefined, Nothing, False, Nothing, Nothing, Nothing) Then
                sht = Utils.CreateViewSheet("elevSheet" + lvlName, tblock, False, False, False)
            End If

            'note if not created... try for selected or exit sub
            If sht Is Nothing Then
                Utils.transSubRollBack()
                MsgBox("No valid title Block is available. Correct and try again.")
                Exit Try
            End If

            'get the actual Sheetblock here
            SD = Utils.getTblockFamily(sht, False)

            ' Zero means not given: the sheet width and height parameters of the title block
            ' instance fill in. These values are used later only for the border fallback.
            If xClear = 0 And Not SD Is Nothing Then
                xClear = SD.get_Parameter(BuiltInParameter.SHEET_WIDTH).AsDouble
            End If
            If yClear = 0 And Not SD Is Nothing Then
                yClear = SD.get_Parameter(BuiltInParameter.SHEET_HEIGHT).AsDouble
            End If

            'get the precise size of the Tblock
            sshtDeteremined = zoneViews.SheetSizeDeterminedby.NotFound
            errlg = ""
            tbSymbol = Nothing
            If Not SD Is Nothing Then
                tbSymbol = SD.Symbol
            End If
            ' getTblockClearAreas reports the clear drawing area and border widths of the title
            ' block type; its messages join errlog closed with a brace, the separator the report
            ' splits on.
            sz = zoneViews.getTblockClearAreas(tbSymbol, sshtDeteremined, errlg)
            errlog += errlg + "}"


            If Not sz Is Nothing Then
                If Xclr = 0 Then Xclr = sz.Width
                If Yclr = 0 Then Yclr = sz.Height
                internalBorderDistX = sz.XBorder
                internalBorderDistY = sz.YBorder
            End If

            Utils.transSubRollBack()

            ' Looked up after the rollback, so whatever it returns is not undone with the probe
            ' sheet; its id is applied to every viewport created below.
            labeltype = Utils.getViewportLabelFamily(viewPortType, True, vn.Document)

            row = 0
            ' One row per measured view, holding width, height, view id text and the third value
            ' from getviewportsize. Rows are filled from myCWCs, elevation then plan for each
            ' wall, so vl.Count must be at least the number of non-null views there, or the index
            ' goes out of range and the outer Catch ends the run.
            ReDim vpinfo(vl.Count - 1, 3)
            SizeUpdated = True

            Utils.transStart("tempSheet", False)
            ' A sheet with no title block serves as a measuring surface; it is committed, then
            ' deleted in its own transaction once all sizes are read.
            tempSheet = Autodesk.Revit.DB.ViewSheet.Create(vn.Document, ElementId.InvalidElementId)

            Using pb As ProgressForm = Utils.progressBar(vl.Count, "Determining Viewport Size", True)
                Dim firstVP As Boolean = False
                Dim avgHt As Double = 0
                Dim avgWt As Double = 0
                Dim count1 As Double = 0
                ' myCWCs must be supplied: its default Nothing makes this loop throw into the
                ' outer Catch.
                For Each cw As myCurtainWallClass In myCWCs
                    Dim elV As Autodesk.Revit.DB.View = cw.ElevView
                    ' Pass kl 0 measures the elevation view and pass kl 1 the plan view; a wall
                    ' lacking either just skips that pass.
                    For kl As Integer = 0 To 1

                        If kl = 1 Then
                            elV = cw.PlanView
                        End If
                        If Not elV Is Nothing Then
                            pb.label.Text = "Processing - " & elV.Name
                            pb.pBar.PerformStep()
                            ' firstVP turns True after the first measurement; avgHt, avgWt and
                            ' count1 are declared once outside the loops and handed to every call.
                            Dim size() As Double = getviewportsize(elV, labeltype, tempSheet, SizeUpdated, cw, firstVP, avgHt, avgWt, count1)
                            firstVP = True

                            vpinfo(row, 0) = size(0)
                            vpinfo(row, 1) = size(1)

                            If Not cw.LinkInstance Is Nothing Then


                                Dim scropHt As Double
                                Dim scropWt As Double

                                If kl = 0 Then
                                    scropHt = cw.elevCropHeightOnSheet
                                    scropWt = cw.elevCropWidthOnSheet
                                Else
                                    scropHt = cw.PlanCropHeightOnSheet
                                    scropWt = cw.PlanCropWidthOnSheet

                                End If


                                ' For walls from a linked model, the measured box is capped at the
                                ' crop size on sheet plus maxExtraVPDistance on each side.
                                ' Example: measured width 0.9, crop width 0.5 and margin 0.1 give
                                ' a cap of 0.7 and x0 = 0.2, so the width becomes 0.7, and the
                                ' TooBig flag and width are stored on the wall for the correction
                                ' at placement.
                                Dim x0 As Double = (vpinfo(row, 0) - (scropWt + maxExtraVPDistance * 2))
                                Dim y0 As Double = (vpinfo(row, 1) - (scropHt + maxExtraVPDistance * 2))
                                If x0 > 0 Then
                                    vpinfo(row, 0) = scropWt + maxExtraVPDistance * 2
                                    If kl = 0 Then
                                        cw.ElevVPWidthTooBig = True
                                        cw.ElevVPWidth = vpinfo(row, 0)
                                    Else
                                        cw.PlanVPWidthTooBig = True
                                        cw.PlanVPWidth = vpinfo(row, 0)
                                    End If

                                End If
                                If y0 > 0 Then
                                    vpinfo(row, 1) = scropHt + maxExtraVPDistance * 2
                                    If kl = 0 Then
                                        cw.ElevVPHeightTooBig = True
                                        cw.ElevVPHeight = vpinfo(row, 1)

                                    Else
                                        cw.PlanVPHeightTooBig = True
                                        cw.PlanVPHeight = vpinfo(row, 1)

                                    End If
                                End If

                            End If

                            ' The view id is kept as text in the table handed to sortToPages.
                            vpinfo(row, 2) = elV.Id.ToString
                            vpinfo(row, 3) = size(2)
                            row += 1
                            ' DoEvents lets the progress form repaint during the measuring loop.
                            System.Windows.Forms.Application.DoEvents()
                        End If

                    Next
                Next
            End Using

            Utils.transStop(True, False, False)

            Utils.transStart("DeleteTmpSheet", False)

            ' The measuring sheet is removed in a separate transaction after its sizes were
            ' committed.
            vn.Document.Delete(tempSheet.Id)
            Utils.transStop(True, False, False)

            pagePlacements = New List(Of pageSorterClass)

            ' sortToPages fills pagePlacements with page, row, position and size per view. An empty
            ' result makes pagePlacements(0) throw.
            vpinfo = pageSorter.sortToPages(vpinfo, Xclr, Yclr, diaSpacingX, diaSpacingy, grp, pagePlacements)

            ' Ids of sheets passed in by the caller are kept; new sheets are appended after them.
            If Sheets Is Nothing Then Sheets = New List(Of ElementId)

            Dim tblockname As String
            ' The first placement seeds the current page, row and row height, so the first sheet
            ' created below belongs to that page.
            Dim startSht As Integer = pagePlacements(0).Page
            Dim startRw As Integer = pagePlacements(0).Row
            Dim sheetHt As Double = pagePlacements(0).RowHeight
            Utils.transStart("ZentaDex", False)

            Dim curSheet As ViewSheet = Nothing
            Dim shts As List(Of Autodesk.Revit.DB.View) = Utils.getAllViewsOfType(GetType(ViewSheet), ViewType.DrawingSheet, tbSheetNameTemplate, Nothing, True, True, True, Nothing, True)

            Dim deleteSheets As New List(Of Autodesk.Revit.DB.ElementId)

            ' Sheets from this lookup that hold no viewport are deleted before new ones are made,
            ' so only sheets with content remain in the series.
            For Each vsh As Autodesk.Revit.DB.ViewSheet In shts
                Dim vpts As ICollection(Of Autodesk.Revit.DB.ElementId) = vsh.GetAllViewports
                If vpts Is Nothing OrElse vpts.Count = 0 Then
                    deleteSheets.Add(vsh.Id)
                End If
            Next

            vn.Document.Delete(deleteSheets)

            tblockname = tbSheetNameTemplate
            ' The first sheet's name is the template with page + 1 appended; page 0 with the
            ' default template gives "Curtain Wall Schedule1".
            curSheet = Utils.CreateViewSheet(tblockname & (startSht + 1).ToString, tblock, False, False, False)
            Utils.transStart("SheetCont", False)
            ' Any sheet already numbered tempno is deleted so the temporary number can be set
            ' without a clash; the new sheet then gets its number from findnextSheetNumber within
            ' the tbShtNumPrefix series.
            Dim sh As ViewSheet = Utils.getSheetByNumber("tempno", Nothing, Nothing, True)
            If Not sh Is Nothing Then
                Utils.deleteElement(sh)
            End If
            curSheet.SheetNumber = "tempNo"
            Sheets.Add(curSheet.Id)

            findnextSheetNumber(tbSheetNameTemplate, tbShtNumPrefix, 2, vl.First.Document)
            curSheet.SheetNumber = findnextSheetNumber(tbSheetNameTemplate, tbShtNumPrefix, 2, vl.First.Document)
            errlog += "Created Sheet{" + curSheet.SheetNumber + "{" + curSheet.Name + "}"

            ' Without a measured border, both offsets fall back to 0.033 times xClear, which holds
            ' the sheet width when the caller passed zero.
            If internalBorderDistX = 0 Then
                internalBorderDistX = xClear * 0.033
            End If
            If internalBorderDistY = 0 Then
                internalBorderDistY = xClear * 0.033
            End If

            SD = Utils.getTblockFamily(curSheet, False)

            Dim tblockCorner As New XYZ
            Dim sheetCorner As New XYZ

            If Not SD Is Nothing Then
                ' sheetCorner is the corner from FindOriPoint moved in by border plus spacing,
                ' toward +X and -Y; each slot's Y is measured downward from it. If no title block
                ' instance is found, it stays at the origin.
                tblockCorner = XYZMath.FindOriPoint(SD.get_BoundingBox(curSheet), 7)
                sheetCorner = New XYZ(tblockCorner.X + internalBorderDistX + diaSpacingX, tblockCorner.Y - internalBorderDistY - diaSpacingy, 0)
            End If
            Using pb As ProgressForm = Utils.progressBar(vpinfo.GetUpperBound(0), "Placing Views on sheets", True)
                Dim failoverMessage As Boolean = False
                ' Placements are walked in order, and a sheet is created whenever the page
                ' changes.
                For i As Integer = 0 To pagePlacements.Count - 1

                    Dim pgSrt As pageSorterClass = pagePlacements(i)
                    Dim curView As Autodesk.Revit.DB.View = myGetElement(pgSrt.viewId, Nothing)
                    Dim cwc As myCurtainWallClass = myGetByViewId(myCWCs, curView)

                    pb.label.Text = "Sheet " & pgSrt.Page & ": Placing View " & curView.Name
                    pb.pBar.PerformStep()
                    ' pagePlacements is expected in page then row order. sheetHt changes only when a
                    ' new row or page starts.
                    If startRw <> pgSrt.Row Then
                        startRw = pgSrt.Row
                        sheetHt = pgSrt.RowHeight
                    End If

                    ' startSht only steps by one, so pages are expected to be consecutive. Later
                    ' sheets are named template, dash, page number, such as "Curtain Wall Schedule
                    ' - 1" for page 1, and their sheet numbers are not set here.
                    If startSht <> pgSrt.Page Then
                        startSht += 1
                        curSheet = Utils.CreateViewSheet(tbSheetNameTemplate & " - " & (startSht).ToString, tblock, False, False, False)
                        SD = Utils.getTblockFamily(curSheet, False)
                        errlog += "Created Sheet{" + curSheet.SheetNumber + "{" + curSheet.Name + "}"
                        tblockCorner = New XYZ
                        If Not SD Is Nothing Then
                            tblockCorner = XYZMath.FindOriPoint(SD.get_BoundingBox(curSheet), 7)
                        End If
                        sheetHt = pgSrt.RowHeight
                        sheetCorner = New XYZ(tblockCorner.X + internalBorderDistX + diaSpacingX, tblockCorner.Y - internalBorderDistY - diaSpacingy, 0)
                        Sheets.Add(curSheet.Id)

                    End If
                    'place the view
                    'get viewport center
                    Dim v As Autodesk.Revit.DB.View = curView
                    ' The slot's lower-left is the corner plus pgSrt.X across and pgSrt.Y minus
                    ' the row height vertically; Viewport.Create takes the box centre, so half the
                    ' size is added. Example: corner (0.1, 0.7), X 0.2, Y 0, row height 0.3 and
                    ' size 0.4 by 0.2 give lower-left (0.3, 0.4) and centre (0.5, 0.5).
                    Dim vpLocationOnsheet As XYZ = New XYZ(sheetCorner.X + pgSrt.X, sheetCorner.Y + pgSrt.Y - sheetHt, 0)
                    Dim vpCntrXY As New XYZ(vpLocationOnsheet.X + pgSrt.Width / 2, vpLocationOnsheet.Y + pgSrt.Height / 2, 0)
                    Dim vp As Autodesk.Revit.DB.Viewport = Nothing

                    Try
                        vp = Autodesk.Revit.DB.Viewport.Create(MYactiveDoc.doc, curSheet.Id, v.Id, vpCntrXY)
                        vp.ChangeTypeId(labeltype.Id)
                        errlog += "{Placed View{" + v.Name + "}"

                    Catch ex As Exception
                        ' A view that fails is logged and skipped; its wall entry records no
                        ' viewport, row or page from this placement.
                        errlog += "FAILED View Placement{" + v.Name + "{" + v.ViewType.ToString + "}"

                        Continue For
                    End Try
                    Dim vc As ViewSection = TryCast(v, ViewSection)
                    'find position of cwc.vp and pass to the cwcopy
                    Dim correctionNeeded As Boolean = False

                    ' Views that are not a ViewSection are treated as plans and sections as
                    ' elevations; the row, page, viewport and Y recorded here drive the row
                    ' alignment pass.
                    If vc Is Nothing Then
                        cwc.planVPRow = pgSrt.Row
                        cwc.planVPSheet = pgSrt.Page
                        cwc.PlanViewPort = vp
                        cwc.PlanY = pgSrt.Y
                        correctionNeeded = cwc.PlanVPWidthTooBig Or cwc.PlanVPHeightTooBig
                    Else
                        cwc.elevVPRow = pgSrt.Row
                        cwc.elevVPSheet = pgSrt.Page
                        cwc.ElevViewPort = vp
                        cwc.ElevY = pgSrt.Y
                        correctionNeeded = cwc.ElevVPWidthTooBig Or cwc.ElevVPHeightTooBig
                    End If
                    ' Storing the viewport on the placement lets myGetPreviousViewport hand it to
                    ' a later placement.
                    pgSrt.viewPort = vp

                    Dim priorVp As pageSorterClass = myGetPreviousViewport(pagePlacements, pgSrt)

                    Dim priorViewport As Viewport = Nothing
                    If Not priorVp Is Nothing Then priorViewport = priorVp.viewPort
                    Dim bcenter As XYZ = vp.GetBoxCenter()

                    nearlyequals(bcenter, vpCntrXY, 0.001, True, False, -1)
                    ' The box actually placed can differ from the measured size, so its real
                    ' lower-left is read back and the viewport is moved onto the slot.
                    Dim vpOri As XYZ = vp.GetBoxOutline.MinimumPoint

                    ' For capped viewports, the real box is larger than the slot, so the
                    ' lower-left is rebuilt from the centre minus half the capped size. The label
                    ' is raised by half the gap between outline height and capped height; 0.5 and
                    ' 0.3 raise it by 0.1.
                    If correctionNeeded Then

                        'get the centre
                        Dim vpOcntr As XYZ = vp.GetBoxCenter
                        If vc Is Nothing Then
                            Dim vpcenteratOrigin As New XYZ(cwc.PlanVPWidth / 2, cwc.PlanVPHeight / 2, 0)

                            vpOri = vpOcntr.Subtract(vpcenteratOrigin)
                            'adjust the label offset to make it the same height as other viewports on the sheet
                            Dim lbloffset As XYZ = vp.LabelOffset
                            vp.LabelOffset = New XYZ(lbloffset.X, lbloffset.Y + (cwc.PlanVPHeightFromOutline - cwc.PlanVPHeight) / 2, 0)
                        Else
                            Dim vpcenteratOrigin As New XYZ(cwc.ElevVPWidth / 2, cwc.ElevVPHeight / 2, 0)
                            vpOri = vpOcntr.Subtract(vpcenteratOrigin)
                            'adjust the label offset to make it the same height as other viewports on the sheet
                            Dim lbloffset As XYZ = vp.LabelOffset
                            vp.LabelOffset = New XYZ(lbloffset.X, lbloffset.Y + (cwc.ElevVPHeightFromOutline - cwc.ElevVPHeight) / 2, 0)
                        End If
                    End If

                    Dim lblOri As XYZ = vpOri
                    Try
                        If failoverMessage = False Then

                            ' Once reading the label outline throws, failoverMessage stops further
                            ' attempts and lblOri stays the box corner.
                            lblOri = ExtensionsModule.myOutLineCheck(vp.GetLabelOutline()).MinimumPoint

                        End If
                    Catch ex As Exception
                        failoverMessage = True
                    End Try
                    ' Taking the smaller X keeps a label that reaches left of the box inside the
                    ' slot; Y still follows the box.
                    vpOri = New XYZ(Math.Min(vpOri.X, lblOri.X), vpOri.Y, vpOri.Z)
                    ' The move happens only when the corner is off by more than 0.001, and it
                    ' shifts the viewport by the vector from the corner to the slot.
                    If Not nearlyequals(vpLocationOnsheet, vpOri, 0.001, True, False, -1) Then
                        Dim trns As XYZ = vpLocationOnsheet.Subtract(vpOri)
                        ElementTransformUtils.MoveElement(vp.Document, vp.Id, trns)
                    End If

                    If Not priorViewport Is Nothing Then
                        Dim priorView As Autodesk.Revit.DB.View = TryCast(myGetElement(priorViewport.ViewId, priorViewport.Document), Autodesk.Revit.DB.View)
                        Dim currentView As Autodesk.Revit.DB.View = TryCast(myGetElement(vp.ViewId, priorViewport.Document), Autodesk.Revit.DB.View)
                        ' Each view's template id is saved before the template is cleared, so
                        ' annotation visibility can be set on the view itself; after the commit
                        ' and restart, both views show annotations again and get their own saved
                        ' template back.
                        Dim priorviewTemplate As ElementId = priorView.ViewTemplateId
                        Dim currentviewTemplate As ElementId = currentView.ViewTemplateId
                        mySetViewTemplate(priorView, Nothing)
                        mySetViewTemplate(currentView, Nothing)
                        priorView.AreAnnotationCategoriesHidden = True
                        currentView.AreAnnotationCategoriesHidden = True
                        Utils.transStop(True, False, False)
                        Utils.transStart("Update", False)
                        priorViewport.GetBoxCenter()
                        vp.GetBoxCenter()

                        priorView.AreAnnotationCategoriesHidden = False
                        currentView.AreAnnotationCategoriesHidden = False
                        mySetViewTemplate(priorView, priorviewTemplate)
                        mySetViewTemplate(currentView, currentviewTemplate)

                        ' With grp 2, the current viewport is aligned in X to the previous one,
                        ' and the result is committed.
                        If grp = 2 Then
                            copyLegend.alignViewportsInXdirection(priorViewport, vp, Nothing, True)
                            Utils.transStop(True, False, False)
                            Utils.transStart("Update", False)
                        End If


                    End If

                    System.Windows.Forms.Application.DoEvents()

                    ' On abort, the open transaction is ended with False, and the GoTo leaves the
                    ' loop and the Using block, skipping alignment and the report, so the function
                    ' returns Nothing.
                    If Utils.Abort Then
                        pb.Dispose()
                        Utils.transStop(False, False, False)
                        GoTo abortStep

                    End If


                Next
                Utils.transStop(True, False, False)
                pb.label.Text = "Sheets : Aligning Views in Rows"
                pb.pBar.Value = 0
                pb.pBar.Maximum = Sheets.Count
                Utils.transStart("Align Views", False)
                ' Walls are matched to sheets by comparing list index hj with their stored page
                ' numbers, so this pass expects Sheets index hj to hold page hj.
                For hj As Integer = 0 To Sheets.Count - 1
                    pb.pBar.PerformStep()
                    System.Windows.Forms.Application.DoEvents()
                    Dim rowMax As Integer = 0
                    Dim shtToMax As New List(Of myCurtainWallClass)
                    For Each cwc As myCurtainWallClass In myCWCs
                        If cwc.elevVPSheet = hj Or cwc.planVPSheet = hj Then shtToMax.Add(cwc)
                    Next
                    If shtToMax Is Nothing OrElse shtToMax.Count = 0 Then Continue For
                    ' The row count comes from the last matching wall only, so rows are expected
                    ' to rise along the order of myCWCs.
                    rowMax = Math.Max(shtToMax.Last.planVPRow, shtToMax.Last.elevVPRow)
                    Dim shortedCWVIews As New List(Of myCurtainWallClass)
                    For rownum As Integer = 0 To rowMax
                        Dim vports As New List(Of Autodesk.Revit.DB.Viewport)
                        Dim longestVport As Autodesk.Revit.DB.Viewport = Nothing
                        Dim maxY As Double = Double.NegativeInfinity
                        For Each cwc As myCurtainWallClass In shtToMax
                            Dim currentvp As Autodesk.Revit.DB.Viewport = Nothing
                            ' When both views of a wall share a row, currentvp ends as the plan
                            ' viewport, so only the plan viewport competes for the highest top.
                            If cwc.hasElev Then
                                If cwc.elevVPRow = rownum Then
                                    vports.Add(cwc.ElevViewPort)
                                    currentvp = cwc.ElevViewPort
                                End If
                            End If
                            If cwc.hasPlan Then
                                If cwc.planVPRow = rownum Then
                                    vports.Add(cwc.PlanViewPort)
                                    currentvp = cwc.PlanViewPort
                                End If
                            End If
                            If Not currentvp Is Nothing Then
                                Dim cvpoutline As Outline = currentvp.GetBoxOutline
                                ' maxX holds the top Y of the box; the viewport that reaches
                                ' highest becomes the row's reference.
                                Dim maxX As Double = cvpoutline.MaximumPoint.Y
                                If maxX > maxY Then
                                    longestVport = currentvp
                                    maxY = maxX
                                End If
                            End If

                        Next
                        Dim newlen As XYZ = Nothing, oldlen As XYZ = Nothing, cropOutlineadjust As XYZ = Nothing
                        For viewPortNum As Integer = 0 To vports.Count - 1
                            Dim currentvp As Autodesk.Revit.DB.Viewport = vports.ElementAt(viewPortNum)
                            ' Every other viewport in the row is aligned horizontally to that
                            ' reference; viewports are told apart by comparing their ids as
                            ' integers.
                            If Not currentvp Is Nothing AndAlso myIntegerValue(currentvp.Id) <> myIntegerValue(longestVport.Id) Then
                                copyLegend.alignViewportsHorizontal(longestVport, currentvp, Nothing, True, False, oldlen, newlen, cropOutlineadjust)
                                Utils.strXYZ(oldlen, False, ",", True)
                            End If
                        Next

                    Next
                Next

                Utils.transStop(True, False, False)
            End Using

            ' The report splits entries on the braces added to errlog throughout.
            If elogExists = True Then Utils.advancedErrorlogbox(errlog, "View creation Report", "OK", "{", "}", "Inf1{Inf2", False, "PLACE ELEVATIONS", False, 1, 0, 0, Nothing, False, True, Nothing, False, True, True, "", False, True, Nothing, True, Nothing, False)


            Return Sheets
        Catch ex As Exception
            ' The sub-transaction is rolled back, any transaction still open is committed, and the
            ' error is shown with its stack trace; the function then returns Nothing.
            Utils.transSubRollBack()
            If MYactiveDoc.doc.IsModifiable Then Utils.transStop(True, False, False)
            MsgBox(ex.Message + vbNewLine + ex.StackTrace)
        End Try
abortStep:

    End Function




End Class
