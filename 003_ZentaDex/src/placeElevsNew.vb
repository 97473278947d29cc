' Places selected views that are not yet on sheets onto sheets with title blocks, as a Revit
' external command. Execute sets up the shared document helpers and then runs main. main lists the
' candidate views in a filterable grid. After the dialog it reads the usable sheet area from a
' title block and uses pageSorter to lay the views' outline boxes out into pages and sheets. Then,
' in one transaction, it creates or renames sheets, places one viewport per view and moves each
' into position. Each step appends to errlog, which is shown as a report at the end.
Imports Autodesk.Revit
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.DB
Imports System.Windows
Imports System.Collections
Imports System.Collections.Generic
Imports Autodesk.Revit.DB.Architecture
Imports ZentaDex.zoneViews

''' <summary>
''' Manual transaction mode is needed because main opens, rolls back and ends its own transactions
''' through Utils.transStart, transRollBack and transStop.
''' </summary>
<Autodesk.Revit.Attributes.Transaction(Autodesk.Revit.Attributes.TransactionMode.Manual)>
<Autodesk.Revit.Attributes.Regeneration(Autodesk.Revit.Attributes.RegenerationOption.Manual)>
Public Class placeElevsNew
    Implements Autodesk.Revit.UI.IExternalCommand

    ''' <summary>
    ''' Report text built up across main. Fields inside an entry are separated by "{" and each entry
    ''' ends with "}", the same delimiters passed to advancedErrorlogbox at the end.
    ''' </summary>
    Dim errlog As String = ""
    ''' <summary>
    ''' Parameter table for the candidate views, filled by tableParVals and handed to the grid
    ''' filter. Its first field is the view id, which main later reads back from Cells(0) of each
    ''' selected row.
    ''' </summary>
    Dim allpars As String()
    Dim selectedPars As List(Of String)
    ''' <summary>
    ''' Returns Succeeded in every case, including when main exits early or its handler catches an
    ''' error. The license check is compiled only into non-Debug builds.
    ''' </summary>
    Public Function Execute(ByVal commandData As Autodesk.Revit.UI.ExternalCommandData, ByRef message As String, ByVal elements As Autodesk.Revit.DB.ElementSet) As Autodesk.Revit.UI.Result Implements Autodesk.Revit.UI.IExternalCommand.Execute
        Utils.myDocInit(commandData)
#If Not Debug Then
        timedLicenseCheck.regularCheckLicense()
#End If


        main()


        Return Result.Succeeded
    End Function

    Sub main()
        Try


            ' Only views returned by getViewsNotOnSheets can be picked. The table's category comes
            ' from the first of them, so an empty list throws at First and ends in the outer
            ' handler.
            Dim allviews As IList(Of View) = getViewsNotOnSheets()
            Dim useFamTblock As Boolean = False
            ' True when the view returned by setActiveView is a sheet. This later decides whether
            ' title block and sheet parameters are copied onto each new sheet.
            useFamTblock = (Utils.setActiveView(Nothing, Nothing).ViewType = ViewType.DrawingSheet)


            Dim catCol As New List(Of Category)
            catCol.Add(allviews.First().Category)

            Dim fieldnames As String() = {"ID", "Name", "View Type", "View Scale"}
            Dim viewElements As List(Of Element) = allviews.Cast(Of Element).ToList
            allpars = ImportExportAnything.tableParVals(catCol, False, True, False, Nothing, True, Nothing, False, False, ":", True, Nothing, False, viewElements.ToList, Nothing, False, False, False, False)

            Dim myform As New placeElevsForm

            Dim dgFilters As New dgAddFiltersNew(myform.dgrid, allpars, fieldnames, viewElements, False, True, 0, False, True, Nothing, True)

            If myform.ShowDialog = Windows.Forms.DialogResult.OK Then
                Dim elevSheetTBlock As FamilyInstance = Nothing
                Dim sheetTBlock As FamilyInstance
                Dim sheetWidth, sheetHeight As Double
                Dim Width As String, Height As String, XBorder = 0.0, Ybolder = 0.0
                ' Gap between boxes in internal units. It stays at 0.033 when the converter throws
                ' on the text box value.
                Dim BoxSpacing As Double = 0.033
                Try
                    BoxSpacing = Utils.unitsProjtoNative(myform.tbSpacing.Text, Nothing)
                Catch ex As Exception

                End Try
                Dim ParentTblock As String = ""
                Dim UseCurrentSheet As Boolean = False
                Dim useExistingSheet As Boolean = False
                Dim currSheet As ViewSheet = Nothing

                ' When started from a sheet, that sheet's title block becomes the source for
                ' copied values and the user chooses. Yes fills this sheet, Cancel stops, and any
                ' other answer makes new sheets based on it.
                If MYactiveDoc.doc.ActiveView.ViewType.ToString = ViewType.DrawingSheet.ToString Then
                    useExistingSheet = True
                    currSheet = MYactiveDoc.doc.ActiveView
                    sheetTBlock = Utils.getTblockFamily(MYactiveDoc.doc.ActiveView, False)
                    elevSheetTBlock = sheetTBlock

                    Dim f As New useCurrentSheetForm
                    Dim res = f.ShowDialog
                    If res = Windows.Forms.DialogResult.Yes Then
                        UseCurrentSheet = True
                    ElseIf res = Windows.Forms.DialogResult.Cancel Then
                        Exit Sub
                    End If
                End If

                ' Both branches end with sheetWidth, sheetHeight, Width, Height and the borders
                ' all read from one title block. Width and Height are strings and stay blank when
                ' no clear-area size is found.
                If UseCurrentSheet Then
                    sheetTBlock = Utils.getTblockFamily(MYactiveDoc.doc.ActiveView, False)

                    sheetWidth = sheetTBlock.Parameter(BuiltInParameter.SHEET_WIDTH).AsDouble
                    sheetHeight = sheetTBlock.Parameter(BuiltInParameter.SHEET_HEIGHT).AsDouble

                    Dim sizeMethod As zoneViews.SheetSizeDeterminedby = SheetSizeDeterminedby.NotFound
                    Dim sizeStr As String = ""
                    Dim sheetSize As myTblockSizeClass = zoneViews.getTblockClearAreas(sheetTBlock.Symbol, sizeMethod, sizeStr)
                    errlog &= sizeStr & "}"
                    Width = sheetSize.Width
                    Height = sheetSize.Height
                    XBorder = sheetSize.XBorder
                    Ybolder = sheetSize.YBorder

                    ' Family:Type text naming the title block that every sheet created later will
                    ' use.
                    ParentTblock = sheetTBlock.Symbol.Family.Name & ":" & sheetTBlock.Symbol.Name
                Else
                    'Place Elevations on NEW Sheets 

                    If sheetTBlock Is Nothing Then
                        ' sheetTBlock is only set when the command started from a sheet, so
                        ' otherwise the title block picked in the form is used.
                        ParentTblock = myform.lbTblock.Text
                    Else
                        ParentTblock = sheetTBlock.Symbol.Family.Name & ":" & sheetTBlock.Symbol.Name
                    End If

                    ' A scratch sheet named per user is created, or reused if one by that name
                    ' exists, only to measure the title block. The rollback below removes it, so
                    ' only the numbers read into locals survive.
                    Utils.transStart("ZentaDex", False)
                    Dim usr As String = "elevtmp-" & MYactiveApp.app.Username
                    Dim ElevSheet As ViewSheet
                    If Not Utils.chkViewExists_Delete("elevSheet" & usr, False, Nothing, ViewType.Undefined, Nothing, False, Nothing, Nothing, Nothing) Then
                        ElevSheet = Utils.CreateViewSheet("elevSheet" & usr, ParentTblock, False, False, False)
                    Else
                        ElevSheet = Utils.getViewByName("elevSheet" & usr, Nothing, ViewType.Undefined, False, False)
                    End If

                    ' A missing sheet means the title block could not be used, so the scratch
                    ' transaction is rolled back before leaving.
                    If ElevSheet Is Nothing Then
                        MsgBox("No valid title Block is available. Correct and try again.")
                        Utils.transRollBack(True)
                        Exit Sub
                    End If


                    sheetTBlock = Utils.getTblockFamily(ElevSheet, False)
                    sheetWidth = sheetTBlock.Parameter(BuiltInParameter.SHEET_WIDTH).AsDouble
                    sheetHeight = sheetTBlock.Parameter(BuiltInParameter.SHEET_HEIGHT).AsDouble

                    Dim sizeMethod As zoneViews.SheetSizeDeterminedby = SheetSizeDeterminedby.NotFound
                    Dim sizeStr As String = ""
                    Dim sheetSize As myTblockSizeClass = zoneViews.getTblockClearAreas(sheetTBlock.Symbol, sizeMethod, sizeStr)
                    errlog &= sizeStr & "}"
                    Width = sheetSize.Width
                    Height = sheetSize.Height
                    XBorder = sheetSize.XBorder
                    Ybolder = sheetSize.YBorder

                    'Delete the created tblock
                    Utils.transRollBack(True)
                End If

                Dim elevViewportType As ElementType = Nothing

                ' Matches the viewport type chosen in the form by exact name. The first match
                ' wins.
                For Each vplf In Utils.getViewportLabelFamilies(Nothing)
                    If vplf.Name.Equals(myform.lbViewport.Text) Then
                        elevViewportType = vplf
                        Exit For
                    End If
                Next

                If elevViewportType Is Nothing Then
                    MsgBox("Unable to get selected viewport type: " & myform.lbViewport.Text & ". Please correct and try again.")
                    Exit Sub
                End If

                Dim selViewsHavecontents As New List(Of View)
                ' Selected rows are read from last to first, so layout and placement follow the
                ' reverse of SelectedRows order. A view whose outline max is within 0.001 of its
                ' min has nothing drawn, so it is logged and skipped.
                For i = myform.dgrid.SelectedRows.Count - 1 To 0 Step -1
                    Dim vtoplace As View = myGetElement(New ElementId(CInt(CStr(myform.dgrid.SelectedRows(i).Cells(0).Value))), Nothing)
                    If vtoplace.Outline.Max.myUVtoXYZ.nearlyequals(vtoplace.Outline.Min.myUVtoXYZ, 0.001, False, False, -1) Then
                        errlog &= "FAILED: Ignoring empty view{" & vtoplace.Name & "}"
                        Continue For
                    Else
                        selViewsHavecontents.Add(vtoplace)
                    End If
                Next


                Dim boxNo As Int32 = 0
                ' Column 0 and column 1 hold the sides that boundingBoxSide gives for index 0 and
                ' 1, each padded by 0.02. For example, sides of 0.8 and 0.5 become 0.82 and 0.52.
                ' The values are stored as strings and converted where they are read.
                Dim CAboxes(selViewsHavecontents.Count - 1, 1) As String
                For Each v In selViewsHavecontents
                    CAboxes(boxNo, 0) = XYZMath.boundingBoxSide(v.Outline, 0) + 0.02
                    CAboxes(boxNo, 1) = XYZMath.boundingBoxSide(v.Outline, 1) + 0.02
                    boxNo += 1
                Next

                Dim pg As Integer = 1
                Dim allPages As New List(Of pageSorterClass)

                ' Without clear-area sizes, 90% of the sheet is used: a 2.75 by 1.83 sheet gives
                ' 2.475 by 1.647. sortToPages returns a wider array that is read by the same index
                ' as selViewsHavecontents. Columns 2 and 3 are offsets from the start point, 4 is
                ' the page, 6 is the height taken off Y, and 7 is the sheet number.
                If String.IsNullOrWhiteSpace(Width) Then
                    MsgBox("Undefined Width and Height Type parameters in Title block." & vbCrLf &
                          "Assuming 90% of sheet width and height is available for elevation placement.")
                    CAboxes = pageSorter.sortToPages(CAboxes, sheetWidth * 0.9, sheetHeight * 0.9, BoxSpacing, BoxSpacing, pg, allPages)
                Else
                    CAboxes = pageSorter.sortToPages(CAboxes, CDbl(Width), CDbl(Height), BoxSpacing, BoxSpacing, pg, allPages)
                End If

                'List of placed views 
                Dim allplacedviews As New List(Of ElementId)

                ' Tracking starts from the first row, so the first view never triggers a page or
                ' sheet change.
                Dim lastsheet As Integer = CAboxes(0, 7)
                Dim lastpagenumber As Integer = CAboxes(0, 4)
                Dim lastviewheight As Double = CAboxes(0, 6)

                ' All sheet creation, renaming and viewport placement happen inside this one
                ' transaction.
                Utils.transStart("ZentaDex", False)

                Dim sheetInstance As ViewSheet = Nothing
                If UseCurrentSheet Then
                    sheetInstance = MYactiveDoc.doc.ActiveView

                    ' The current sheet is renamed only while it holds no views, so a sheet
                    ' already in use keeps its name.
                    If sheetInstance.GetAllPlacedViews() Is Nothing OrElse sheetInstance.GetAllPlacedViews.Count = 0 Then

                        ' First-name mode names the sheet after its first view and leaves it
                        ' unchanged if that name is taken. Number mode advances tbStartNo until
                        ' the name is free and writes it back to the form, so later sheets
                        ' continue from there.
                        If myform.rbFirstName.Checked Then
                            Dim snName = myform.tbShtNamePrefix.Text & selViewsHavecontents(0).Name & myform.tbSheetNameSuffix.Text
                            If Not Utils.chkViewExists_Delete(snName, False, Nothing, ViewType.DrawingSheet, Nothing, False, Nothing, Nothing, Nothing) Then sheetInstance.Name = snName
                        Else
                            Dim snName = myform.tbShtNamePrefix.Text & myform.tbStartNo.Text & myform.tbSheetNameSuffix.Text
                            While Utils.chkViewExists_Delete(snName, False, Nothing, ViewType.DrawingSheet, Nothing, False, Nothing, Nothing, Nothing)
                                myform.tbStartNo.Text = myform.tbStartNo.Text.myIncrement(1, False, True)
                                snName = myform.tbShtNamePrefix.Text & myform.tbStartNo.Text & myform.tbSheetNameSuffix.Text
                            End While
                            sheetInstance.Name = snName
                        End If
                        errlog &= "Renamed Sheet{" & sheetInstance.SheetNumber & "{" & sheetInstance.Name & "}"

                    End If

                Else
                    ' The new sheet is first named with the sorter's sheet number, then renamed
                    ' according to the mode chosen in the form.
                    sheetInstance = Utils.CreateViewSheet(myform.tbShtNamePrefix.Text & lastsheet.ToString & myform.tbSheetNameSuffix.Text, ParentTblock, False, False, False)

                    If useExistingSheet Then
                        ' When started from a sheet, that sheet's parameter values are copied onto
                        ' the first new sheet.
                        errlog &= Utils.copySheetPars(currSheet, sheetInstance, "", "", Nothing, Nothing, True, False, True)
                        errlog &= "Transfered Sheet Values from{" & currSheet.SheetNumber & "{to{" & sheetInstance.SheetNumber & "}"
                    End If

                    If myform.rbFirstName.Checked Then
                        Dim snName = myform.tbShtNamePrefix.Text & selViewsHavecontents(0).Name & myform.tbSheetNameSuffix.Text
                        If Not Utils.chkViewExists_Delete(snName, False, Nothing, ViewType.DrawingSheet, Nothing, False, Nothing, Nothing, Nothing) Then sheetInstance.Name = snName
                    Else
                        Dim snName = myform.tbShtNamePrefix.Text & myform.tbStartNo.Text & myform.tbSheetNameSuffix.Text
                        While Utils.chkViewExists_Delete(snName, False, Nothing, ViewType.DrawingSheet, Nothing, False, Nothing, Nothing, Nothing)
                            myform.tbStartNo.Text = myform.tbStartNo.Text.myIncrement(1, False, True)
                            snName = myform.tbShtNamePrefix.Text & myform.tbStartNo.Text & myform.tbSheetNameSuffix.Text
                        End While
                        sheetInstance.Name = snName
                    End If
                    errlog &= "Created Sheet{" & sheetInstance.SheetNumber & "{" & sheetInstance.Name & "}"
                End If
                sheetTBlock = Utils.getTblockFamily(sheetInstance, False)

                If useFamTblock Then
                    ' elevSheetTBlock is only set when the command started on a sheet; its title
                    ' block values are copied onto this sheet's title block.
                    errlog &= Utils.copyPars(elevSheetTBlock, sheetTBlock, "", "", Nothing, Nothing, True, True, True)
                End If

                ' Reference corner taken from the title block's bounding box on this sheet. Every
                ' insert point on the sheet is an offset from it.
                Dim startpt As XYZ = XYZMath.FindOriPoint(sheetTBlock.BoundingBox(sheetInstance), 7)

                ' A zero border falls back to 5% of the sheet width on both axes, for example
                ' 0.1375 for a sheet 2.75 wide.
                If XBorder = 0.0 Then XBorder = sheetWidth * 0.05
                If Ybolder = 0.0 Then Ybolder = sheetWidth * 0.05
                ' The bar's step count comes from the array's upper bound, and each row advances
                ' it once.
                Dim ProgBar = Utils.progressBar(CAboxes.GetUpperBound(0), "Placing Views on sheets", True)
                Dim useFirstYDivComponent As Boolean = False
                Dim moveBoxCenterOrigin As Boolean = False
                For i = 0 To CAboxes.GetUpperBound(0)
                    ProgBar.label.Text = "Sheet " & CAboxes(i, 7) & ": Placing View " & selViewsHavecontents(i).Name
                    ProgBar.pBar.PerformStep()
                    ' A page change resets the height offset to the new page's value while staying
                    ' on the same sheet.
                    If lastpagenumber <> CAboxes(i, 4) Then
                        lastpagenumber = CAboxes(i, 4)
                        lastviewheight = CAboxes(i, 6)
                    End If


                    ' The sorter's sheet numbers must rise by one at a time, because lastsheet is
                    ' only incremented. The new sheet takes the previous sheet's values when
                    ' useFamTblock is set. It is then named as above and gets a fresh reference
                    ' corner and height offset.
                    If lastsheet <> CAboxes(i, 7) Then
                        lastsheet += 1
                        'create a new sheet
                        Dim lastsheetInst As ViewSheet = sheetInstance
                        sheetInstance = Utils.CreateViewSheet(myform.tbShtNamePrefix.Text & lastsheet.ToString & myform.tbSheetNameSuffix.Text, ParentTblock, False, False, False)

                        If useFamTblock Then
                            errlog &= Utils.copySheetPars(lastsheetInst, sheetInstance, "", "", Nothing, Nothing, True, False, True)
                        End If

                        sheetTBlock = Utils.getTblockFamily(sheetInstance, False)
                        If useFamTblock Then
                            errlog &= Utils.copyPars(elevSheetTBlock, sheetTBlock, "", "", Nothing, Nothing, True, True, True)
                        End If


                        If myform.rbFirstName.Checked Then
                            Dim snName = myform.tbShtNamePrefix.Text & selViewsHavecontents(i).Name & myform.tbSheetNameSuffix.Text
                            If Not Utils.chkViewExists_Delete(snName, False, Nothing, ViewType.DrawingSheet, Nothing, False, Nothing, Nothing, Nothing) Then sheetInstance.Name = snName
                        Else
                            Dim snName = myform.tbShtNamePrefix.Text & myform.tbStartNo.Text & myform.tbSheetNameSuffix.Text
                            While Utils.chkViewExists_Delete(snName, False, Nothing, ViewType.DrawingSheet, Nothing, False, Nothing, Nothing, Nothing)
                                myform.tbStartNo.Text = myform.tbStartNo.Text.myIncrement(1, False, True)
                                snName = myform.tbShtNamePrefix.Text & myform.tbStartNo.Text & myform.tbSheetNameSuffix.Text
                            End While
                            sheetInstance.Name = snName
                        End If
                        errlog &= "Created Sheet{" & sheetInstance.SheetNumber & "{" & sheetInstance.Name & "}"

                        startpt = XYZMath.FindOriPoint(sheetTBlock.BoundingBox(sheetInstance), 7)
                        lastviewheight = CAboxes(i, 6)
                    End If


                    ' Records the sheet id once per view, so a sheet holding several views appears
                    ' several times in the list and is opened that many times below.
                    allplacedviews.Add(sheetInstance.Id)
                    Dim currveiw As View = selViewsHavecontents(i)
                    ' For example, start (0, 2), offsets (0.5, 0), borders 0.1 and height 0.4 give
                    ' an insert point of (0.6, 1.5).
                    Dim insertPoint As New XYZ(startpt.X + CAboxes(i, 2) + XBorder, startpt.Y + CAboxes(i, 3) - Ybolder - lastviewheight, 0)
                    Dim vpInsertPoint As XYZ = insertPoint
                    If moveBoxCenterOrigin Then
                        vpInsertPoint.Add(New XYZ(
                                        CAboxes(i, 0) / 2,
                                        CAboxes(i, 1) / 2, 0))
                        moveBoxCenterOrigin = True
                    End If

                    Dim vp As Viewport = Nothing
                    Try
                        ' A view that cannot be placed throws here and is logged and skipped. Its
                        ' sheet id has already been recorded.
                        vp = Viewport.Create(MYactiveDoc.doc, sheetInstance.Id, currveiw.Id, vpInsertPoint)
                        ' Applies the viewport type matched by name earlier.
                        vp.ChangeTypeId(elevViewportType.Id)
                        errlog &= "{Placed View{" & currveiw.Name & "}"
                    Catch ex As Exception
                        errlog &= "FAILED View Placement{" & currveiw.Name & "{" & currveiw.ViewType.ToString & "}"
                        Continue For
                    End Try

                    If vp.GetBoxCenter().nearlyequals(vpInsertPoint, 0.001, True, False, -1) Then moveBoxCenterOrigin = True

                    ' The anchor is the lower-left of the viewport box, with X pulled left to the
                    ' label's minimum when that is further out.
                    Dim origbbLoc As XYZ = vp.GetBoxOutline.MinimumPoint

                    Dim newbbLoc As XYZ = origbbLoc

                    Try
                        ' After the first failure to read a label outline, labels are ignored for
                        ' the rest of the run and the box alone is used.
                        If Not useFirstYDivComponent Then
                            newbbLoc = vp.GetLabelOutline().myOutLineCheck.MinimumPoint
                        End If
                    Catch ex As Exception
                        useFirstYDivComponent = True
                    End Try
                    origbbLoc = New XYZ(Math.Min(origbbLoc.X, newbbLoc.X), origbbLoc.Y, origbbLoc.Z)


                    ' Moves the viewport so the anchor lands on insertPoint. For example, insert
                    ' (0.6, 1.5), box min (0.4, 1.3) and label min X 0.35 give a move of (0.25,
                    ' 0.2).
                    If Not insertPoint.nearlyequals(origbbLoc, 0.001, True, False, -1) Then
                        vp.Location.Move(insertPoint.Subtract(origbbLoc))
                    End If

                    ' DoEvents keeps the progress bar live and lets a cancel request set
                    ' Utils.Abort. On abort the transaction is ended with False instead of the
                    ' True used after the loop, and nothing is opened or reported.
                    Windows.Forms.Application.DoEvents()
                    If Utils.Abort Then
                        ProgBar.Dispose()

                        Utils.transStop(False, False, False)
                        Exit Sub
                    End If

                Next
                Utils.transStop(True, False, False)
                ProgBar.Dispose()

                ' Opens each recorded sheet, then makes the last sheet used the active view.
                For Each vID In allplacedviews
                    boxNo += 1
                    Utils.openView(vID, Nothing, "", False)
                Next
                MYactiveUIDoc.uidoc.ActiveView = sheetInstance
                ' Shows errlog, split on the same "{" and "}" delimiters used to build it.
                Utils.advancedErrorlogbox(errlog, "View creation Report", "OK", "{", "}", Nothing, False, "PLACE ELEVATIONS", False, 1, 0, 0, Nothing, False, True, Nothing, False, True, True, "", False, True, Nothing, True, Nothing, False)
            End If
        Catch ex As Exception
            ' Any error in main is only shown with its stack trace, and Execute still returns
            ' Succeeded.
            MsgBox(ex.Message & vbCrLf & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Returns views that can be printed and whose sheet-number parameter reads "---", the value
    ''' this code treats as not placed on a sheet. Views whose names contain "{" are left out. The
    ''' active document is used when none is given.
    ''' </summary>
    Public Shared Function getViewsNotOnSheets(Optional localDoc As Document = Nothing) As List(Of View)
        If localDoc Is Nothing Then localDoc = MYactiveDoc.doc

        Dim allviews As List(Of Element) = New FilteredElementCollector(localDoc).OfClass(GetType(View)).ToElements
        Dim viewsOnSheets As New List(Of ElementId)

        Dim viewstoPrint As New List(Of View)
        For Each vi In allviews
            Dim v As View = vi
            If v.CanBePrinted AndAlso
                v.Parameter(BuiltInParameter.VIEWER_SHEET_NUMBER).AsString = "---" AndAlso
                Not v.Name.Contains("{") Then
                viewstoPrint.Add(v)
            End If
        Next
        Return viewstoPrint


    End Function

End Class
