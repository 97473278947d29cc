' Writes the names of the plan and section views placed on the active sheet to a log file, then
' opens that log. Execute stores the application and documents in shared fields and gets the
' sheet's viewports from getViewportsInViewSheet. For each plan viewport it calls
' getViewOriginOffsetOnSheet, which works out a point on the sheet from the viewport's box, its
' view's outline and its rotation. The log is cleared before the loop and opened only after every
' viewport has been handled.
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.DB.Mechanical
Imports Autodesk.Revit.UI
<Autodesk.Revit.Attributes.Transaction(Autodesk.Revit.Attributes.TransactionMode.Manual)>
<Autodesk.Revit.Attributes.Regeneration(Autodesk.Revit.Attributes.RegenerationOption.Manual)>
<Autodesk.Revit.Attributes.Journaling(Autodesk.Revit.Attributes.JournalingMode.NoCommandData)>
Public Class vpAlign
    Implements IExternalCommand
    ''' <summary>
    ''' Execute sets mdoc, doc and app on each run, so other shared code that reads them sees the
    ''' document from the most recent run.
    ''' </summary>
    Public Shared mdoc As UIDocument
    Public Shared doc As Document
    Public Shared commandData As ExternalCommandData
    Public Shared app As Autodesk.Revit.ApplicationServices.Application
    Public Shared visfile As String = ""
    Public Shared allcats As String = "" 'can use all the categories in the business logic. if you already know them, then just put in the list below instead of redoing them here
    Public Const subSplitChar = "\"   'backslash
    Public Const fieldSplitChar = "{"  'chr(123)   'brace char {
    Public Const rowSplitChar = vbCr  'carriage return
    ''' <summary>
    ''' Upper bounds are inclusive in VB, so this array holds 10 by 301 strings.
    ''' </summary>
    Public Shared lvals(9, 300) As String
    Public Function Execute(ByVal commandData As Autodesk.Revit.UI.ExternalCommandData, _
                            ByRef message As String, _
                            ByVal elements As Autodesk.Revit.DB.ElementSet) _
                            As Autodesk.Revit.UI.Result _
                                Implements Autodesk.Revit.UI.IExternalCommand.Execute

        app = commandData.Application.Application
        mdoc = commandData.Application.ActiveUIDocument

        'these are the needed ZentaDex five lines
        Utils.myDocInit(commandData)
        timedLicenseCheck.regularCheckLicense()

        doc = (mdoc.Document)

        Dim activevs As ViewSheet

        ' The active view is assigned straight to a ViewSheet, so the command expects a sheet to
        ' be open when it runs.
        activevs = mdoc.ActiveView

        Dim vpts = getViewportsInViewSheet(activevs)

        Dim rm As Room
        ' When no room matches these arguments, rm and the room point stay Nothing.
        Dim rms = roomData.getrooms(doc, False, Nothing, "8", False, True, Nothing, False)
        rm = TryCast(rms.FirstOrDefault, Room)
        Dim myrmpt As XYZ = Nothing
        If rm IsNot Nothing Then myrmpt = TryCast(rm.Location, LocationPoint).Point

        ' Any exception from the delete is swallowed, so a missing or locked log does not stop the
        ' command.
        Try
            Utils.fileDelete("C:\Users\someuser\AppData\Local\Temp\revit.log", False)
        Catch ex As Exception
        End Try

        Dim fvp As ViewPlan = Nothing
        For Each vport In vpts

            ' A blank entry is written first for every viewport, so entries stay apart even when
            ' the view is neither a plan nor a section and nothing else is logged for it.
            Utils.writelog("", "", False, False, False, False, False, False)
            ' TryCast gives Nothing for views that are not plans, so only plan viewports get their
            ' name logged and the offset computed, with rmpt left at its default.
            fvp = TryCast(vport.ViewId.myGetElement(Nothing), ViewPlan)
            If fvp IsNot Nothing Then
                Utils.writelog(fvp.Name, "", False, False, False, False, False, False)
                Dim returnMinPt As XYZ = Nothing
                Dim returnMaxPt As XYZ = Nothing
                vpAlign.getViewOriginOffsetOnSheet(vport.Document, activevs, vport, , Nothing, returnMinPt, returnMaxPt)

            End If
            ' ViewPlan and ViewSection are separate classes, so at most one of the two branches
            ' logs a name for a viewport.
            Dim fvs As ViewSection = TryCast(vport.ViewId.myGetElement(Nothing), ViewSection)
            If fvs IsNot Nothing Then
                Utils.writelog(fvs.Name, "", False, False, False, False, False, False)
            End If
        Next
        ' The log is opened only once, after all viewports are written.
        Utils.ArNotepad("C:\Users\someuser\AppData\Local\Temp\revit.log")

        Return Result.Succeeded


    End Function

    ''' <summary>
    ''' Returns a sheet point built from the viewport's box and its view's outline, adjusted for the
    ''' viewport's rotation. returnMinPt and returnMaxPt receive the outline's Min and Max corners.
    ''' A Nothing viewport returns Nothing and leaves the ByRef points untouched.
    ''' </summary>
    Public Shared Function getViewOriginOffsetOnSheet(localDoc As Document, viewSheet As ViewSheet, _
                                                      ByRef selectedViewport As Viewport, Optional rmpt As XYZ = Nothing, Optional matchView As View = Nothing, _
                                                      Optional ByRef returnMinPt As XYZ = Nothing, Optional ByRef returnMaxPt As XYZ = Nothing) As XYZ
        If selectedViewport Is Nothing Then Return Nothing

        Dim vportOutline As Outline = selectedViewport.GetBoxOutline()


        Dim myview = TryCast(localDoc.GetElement(selectedViewport.ViewId), View)

        ' Each box edge used below is moved inward by this amount.
        Dim modelBorderOffset As Double = 0.01

        ' origVPBBLB takes the outline's Max UV and origVPBBLT takes its Min UV, both flattened to
        ' Z = 0.
        Dim origVPBBLB As XYZ = New XYZ(myview.Outline.Max.U, myview.Outline.Max.V, 0)
        Dim origVPBBLT As XYZ = New XYZ(myview.Outline.Min.U, myview.Outline.Min.V, 0)

        Dim rotation As Integer = selectedViewport.LookupParameter("Rotation on Sheet").AsInteger ' 0 = 0 degrees, 1 = 90 degrees, 2 = 180 degrees


        ' This is the unrotated case, and it is also kept for any rotation value other than 1 or
        ' 2: box max minus offset minus outline max. Example: box max (2.0, 1.5) and outline max
        ' (0.5, 0.3) give (2.0 - 0.01 - 0.5, 1.5 - 0.01 - 0.3) = (1.49, 1.19).
        Dim viewOrigPt As XYZ = New XYZ(vportOutline.MaximumPoint.X - modelBorderOffset - origVPBBLB.X, vportOutline.MaximumPoint.Y - modelBorderOffset - origVPBBLB.Y, 0)

        Select Case rotation
            Case 1
                ' For 90 degrees the box min corner is used, moved inward by the offset, and the
                ' outline terms cross axes: X subtracts the Min V and Y adds the Max U.
                viewOrigPt = New XYZ(vportOutline.MinimumPoint.X + modelBorderOffset - origVPBBLT.Y, vportOutline.MinimumPoint.Y + modelBorderOffset + origVPBBLB.X, 0)
            Case 2
                ' For 180 degrees, X is the box max X less the offset plus the Min V, and Y is the
                ' box min Y plus the offset less the Min U.
                viewOrigPt = New XYZ(vportOutline.MaximumPoint.X - modelBorderOffset + origVPBBLT.Y, vportOutline.MinimumPoint.Y + modelBorderOffset - origVPBBLT.X, 0)
        End Select
        'set reference point not to use the original corner 
        returnMinPt = origVPBBLT
        returnMaxPt = origVPBBLB

        Return viewOrigPt
    End Function

    Public Shared Function getViewportsInViewSheet(sheet As ViewSheet) As List(Of Viewport)

        ' Elements are collected from MYactiveDoc.doc rather than from the sheet's own document,
        ' so the sheet must belong to that document.
        Dim localDoc As Document = MYactiveDoc.doc
        ' Scoping the collector to the sheet's id limits it to elements visible in that sheet
        ' view, so a sheet with no viewports yields an empty list.
        Dim viewports As List(Of Element) = New FilteredElementCollector(localDoc, sheet.Id).OfClass(GetType(Viewport)).WhereElementIsNotElementType().ToElements
        Dim returnvieports As List(Of Viewport) = New List(Of Viewport)
        Dim returnDict As Dictionary(Of Viewport, String) = New Dictionary(Of Viewport, String)

        ' Each element is cast to Viewport as it is read, and the class filter above makes every
        ' one a Viewport.
        For Each elem As Viewport In viewports
            returnvieports.Add(elem)
        Next

        Return returnvieports
    End Function


End Class
