' Exports the section views of the active Revit document to an Excel sheet and rebuilds chosen
' rows of such a sheet as new section views. Execute stores the UI document and application in
' shared fields, then runs main, whose dialog loop sends each OK press to viewExport or
' viewImport. Export writes one row per view into a fixed column order, and createSectLocal reads
' the same indices back. Column 0 is the name, column 1 is "typename:typeId", columns 2-19 are six
' XYZ triples, and columns 20-22 are far clip distance, far clip flag and scale.
Imports System.IO
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.UI
<Transaction(TransactionMode.Manual)>
<Journaling(JournalingMode.UsingCommandData)>
Public Class AddViews : Implements IExternalCommand

    Public Shared mdoc As UIDocument
    Public Shared app As Autodesk.Revit.ApplicationServices.Application
    Public Shared commandData As ExternalCommandData
    Public Shared WL, WH, L, WallTHickness As Double
    ''' <summary>
    ''' Path of the Excel file, shared by main, viewImport and viewExport; main sets it from the
    ''' dialog's text box before each action.
    ''' </summary>
    Public Shared outFile As String
    Public Function Execute(ByVal commandData As ExternalCommandData, ByRef message As String, ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute
        app = commandData.Application.Application
        Dim MYacDoc As Document = commandData.Application.ActiveUIDocument.Document
        mdoc = commandData.Application.ActiveUIDocument()
        myDocInit(commandData)
        timedLicenseCheck.regularCheckLicense()
        main()
        ' Called after main returns, pairing with the "ImportExport" transStart at the top of
        ' main.
        transStop(True, False, False)

        Return Result.Succeeded
    End Function

    Sub main()
        transStart("ImportExport", False)
        Dim dlg As New AddViewsForm
        ' An empty text box defaults to "importviews.xlsx" under Command.arSaveTo.
        If dlg.tbFile.Text = "" Then dlg.tbFile.Text = Command.arSaveTo & "importviews.xlsx"
        outFile = dlg.tbFile.Text
        While (System.Windows.Forms.DialogResult.OK = dlg.ShowDialog)
            outFile = dlg.tbFile.Text
            ' The button that had focus when the dialog closed with OK decides the action; any
            ' other control ends the loop.
            If dlg.ActiveControl.Equals(dlg.cmdViewExport) Then
                transStart("ZentaDex", False)
                viewExport()
                ' Export temporarily rewrites Far Clipping and Far Clip Offset, so its transaction
                ' is rolled back and the model keeps no trace of it.
                transRollBack(True)
            ElseIf dlg.ActiveControl.Equals(dlg.cmdViewImport) Then
                If Not (File.Exists(outFile)) Then
                    MsgBox(wrap(outFile, False, False, ",") & " does not exist. Please rectify.")
                Else
                    transStart("ZentaDex", False)
                    viewImport()
                    transStop(False, False, False)
                End If
            Else
                Exit While
            End If

        End While

    End Sub
    Shared Function viewImport() As Boolean

        Dim vVals(,) As String
        Try
            ' Any exception from ExcelRead is reported as the workbook being open, whatever its
            ' real cause.
            vVals = CType(ExcelRead(outFile, 0, 0, False, -1, "", False, False, False, False, "Select Sheet"), String(,))
        Catch ex As Exception
            MsgBox("Excel file open. Please close")
            Return False
        End Try

        ' The first header cell must contain "view name" in any letter case, which guards against
        ' sheets not written by viewExport.
        If vVals(0, 0).ToLower.Contains("view name") = False Then
            MsgBox("File format not correct. Must have 'View Name' as the first field")
            Return False
        End If
        Dim xForm As New multipickForm
        Dim xList As New ArrayList
        ' The list starts one row below the lower bound, which skips the header row and offers
        ' every data row's view name.
        For i As Integer = vVals.GetLowerBound(0) + 1 To vVals.GetUpperBound(0)
            xForm.lbMulti.Items.Add(vVals(i, 0))
        Next
        Dim msg As String = ""
        If System.Windows.Forms.DialogResult.OK = xForm.ShowDialog Then

            For Each sItem As String In xForm.lbMulti.SelectedItems
                Dim vSec As ViewSection = createSectLocal(vVals, sItem)
                ' The report line pairs each new view's name with the name of the type it ended up
                ' with, after any fallback in createSectLocal.
                msg += vSec.Name & ", " & MYactiveDoc.doc.GetElement(vSec.GetTypeId).Name & vbCrLf
            Next
        End If
        mdoc.Document.Regenerate()
        MsgBox("Created:" + vbCrLf + vbCrLf + msg)
        Return True
    End Function
    ''' <summary>
    ''' Builds one section from the first row whose column 0 equals vName, or returns Nothing when
    ''' no row matches. The conversions below write back into the shared vVals array.
    ''' </summary>
    Shared Function createSectLocal(ByVal vVals(,) As String, ByVal vName As String) As ViewSection

        For i As Integer = vVals.GetLowerBound(0) To vVals.GetUpperBound(0)
            If vName = vVals(i, 0) Then
                ' Coordinates in columns 2-10 and the far clip distance in column 20 go from
                ' project to native units; the direction vectors in columns 11-19 stay as written.
                For j As Integer = 2 To 10
                    vVals(i, j) = unitsProjtoNative(vVals(i, j), Nothing)
                Next
                vVals(i, 20) = unitsProjtoNative(vVals(i, 20), Nothing)
                ' Column 1 holds "typename:typeId", so the part after the colon is matched against
                ' element ids.
                Dim vFT As ElementType = getViewType(vVals(i, 1).Split(":"c)(1))
                Dim p As Integer = 2
                Dim p1 As New XYZ(vVals(i, p), vVals(i, p + 1), vVals(i, p + 2))
                p = 5
                Dim p2 As New XYZ(vVals(i, p), vVals(i, p + 1), vVals(i, p + 2))
                Dim vBox As New BoundingBoxXYZ
                vBox.Min = p1
                vBox.Max = p2
                p = 8
                Dim vOrigin As New XYZ(vVals(i, p), vVals(i, p + 1), vVals(i, p + 2))
                p = 11
                Dim vRight As New XYZ(vVals(i, p), vVals(i, p + 1), vVals(i, p + 2))
                ' Up is read from 17-19 and the direction from 14-16, which matches export's order
                ' of Right, ViewDirection, UpDirection.
                p = 17
                Dim vUp As New XYZ(vVals(i, p), vVals(i, p + 1), vVals(i, p + 2))
                p = 14
                Dim vDir As New XYZ(vVals(i, p), vVals(i, p + 1), vVals(i, p + 2))
                Dim vFarDist As String = vVals(i, 20)
                Dim vFarClipActive As String = vVals(i, 21)
                Dim vScale As String = vVals(i, 22)

                ' The view's local frame has X as right, Y as up and Z as view direction, placed
                ' at the stored origin.
                Dim trans As Transform = Transform.Identity
                trans.Origin = vOrigin
                trans.BasisX = vRight
                trans.BasisY = vUp
                trans.BasisZ = vDir

                ' This turns the box 180 degrees about the up axis at the midpoint of the crop min
                ' and max. It is composed after the frame transform.
                Dim xform1 = Transform.CreateRotationAtPoint(trans.BasisY, deg2rad(180), XYZMath.FindMidPoint(vBox.Min, vBox.Max))
                vBox.Transform = trans
                vBox.Transform = vBox.Transform.Multiply(xform1)
                ' This shifts the box along the view direction by the far distance divided by
                ' 1000; a converted value of 2000 moves it by 2.
                Dim xform3 = Transform.CreateTranslation(CDbl(vFarDist) / 1000 * vDir)
                vBox.Transform = vBox.Transform.Multiply(xform3)

                Dim sv As ViewSection = CType(createSect(vBox, mdoc.Document), ViewSection)
                ' The far distance is converted back to project units before it is written into
                ' the Far Clip Offset parameter.
                Utils.GetSetParVal(sv, "Far Clip Offset", unitsNativetoProj(vFarDist, Nothing, True, True, Nothing), False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                Utils.GetSetParVal(sv, "Far Clipping", vFarClipActive, False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                sv.Scale = CInt(vScale)
                vName = myUndoWrap(vName)
                ' The name passed through myUndoWrap is incremented with myIncrement for as long
                ' as chkViewExists_Delete returns True.
                While chkViewExists_Delete(vName, False, Nothing, ViewType.Undefined, Nothing, False, Nothing, Nothing, Nothing)
                    Try
                        vName = myIncrement(vName, 1, False, True)
                    Catch ex As Exception
                        vName = myIncrement(vName, 1, False, True)
                    End Try
                End While
                sv.Name = vName

                ' The recorded type is tried first, then a type named "Building Section"; if both
                ' fail, the user is told to change it by hand and the view is still returned.
                Try
                    MYactiveDoc.doc.GetElement(sv.Id).ChangeTypeId(vFT.Id)
                Catch ex As Exception
                    Try
                        MYactiveDoc.doc.GetElement(sv.Id).ChangeTypeId(getViewTypebyName("Building Section").Id)
                    Catch exx As Exception
                        ' When the id lookup found nothing, the message uses the type name stored
                        ' before the colon.
                        MsgBox("Unable to change view type of " & wrap(sv.Name, False, False, ",") & " to " & If(vFT Is Nothing, vVals(i, 1).Split(":"c)(0), vFT.Name) & ". Need to change it manually.")
                    End Try
                End Try
                Return sv

            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Searches every elevation marker that has elevations for a slot 0-3 holding v's id, and
    ''' passes the slot back through returnIndex. An exception from any marker stops the whole
    ''' search, and Nothing is returned.
    ''' </summary>
    Shared Function getElevationMarker(ByVal v As View, ByRef returnIndex As Integer) As ElevationMarker
        Dim em As List(Of Element) = New FilteredElementCollector(mdoc.Document).OfClass(GetType(ElevationMarker)).ToElements()
        For Each e As ElevationMarker In em
            If e.HasElevations Then
                Try
                    For i As Integer = 0 To 3
                        If e.GetViewId(i) = v.Id Then
                            returnIndex = i
                            Return e
                        End If
                    Next
                Catch ex As Exception
                    Exit For
                End Try

            End If

        Next
        Return Nothing
    End Function
    Shared Function viewExport() As Boolean

        Dim td As List(Of Element) = New FilteredElementCollector(mdoc.Document).OfClass(GetType(View)).ToElements()


        Dim printstring As String = ""

        ' Header for the 23 exported columns; the export row carries an extra trailing column with
        ' the view type.
        Dim vHeader As String = "View Name,View Type,CropMin x,y,z,CropMax x,y,z,Origin x,Origin y,Origin Z,View Right x,y,z,ViewDir x,y,z,ViewUp x,y,z,Far Clip Distance,Far Clip,Scale}"

        Dim pStr As String = ""
        Dim ctr As Integer = 0
        Dim pBar As ProgressForm = Utils.progressBar(td.Count, "Exporting Views", True)
        For Each v As View In td
            pBar.pBar.PerformStep()
            ' Views whose type id is not positive have no type element to name, so they are
            ' skipped.
            If v.GetTypeId.IntegerValue > 0 Then

                Dim fT As String = mdoc.Document.GetElement(v.GetTypeId).Name.ToLower
                ' Only views whose runtime type is exactly ViewSection are exported.
                If v.GetType.ToString = "Autodesk.Revit.DB.ViewSection" Then

                    'Set far clip distance before getting the far cllip value because far clip value
                    'depends on far clip offset
                    Dim vFarClipActive As String = Utils.GetSetParVal(v, "Far Clipping", "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)

                    ' A far clip flag of "0" is switched on so the offset parameter can be read
                    ' and set below; the original flag is still written to the row and restored
                    ' later.
                    Select Case vFarClipActive
                        Case "0"
                            Utils.GetSetParVal(v, "Far Clipping", "1", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                    End Select

                    Dim vFarClipDist As String = Utils.GetSetParVal(v, "Far Clip Offset", "NotSet", False, Nothing, True, Nothing, False, -1, False, False, Nothing, False, False)
                    ' The offset is set to 0.2, and the view is skipped when reading it back does
                    ' not give "0.2".
                    If Utils.GetSetParVal(v, "Far Clip Offset", 0.2, False, Nothing, True, Nothing, False, -1, False, False, Nothing, False, False) <> "0.2" Then Continue For
                    pStr = ""
                    ' The type name is stored lowercased with its id after a colon, which
                    ' createSectLocal and getViewType split again.
                    pStr += fT & ":" & v.GetTypeId.ToString & ","


                    pStr += strXYZfull(v.CropBox.Min, False, False, ",") & "," & strXYZfull(v.CropBox.Max, False, False, ",") & ","
                    ' The exported origin is moved 0.2 along the view direction; origin (0,0,0)
                    ' with direction (0,1,0) is written as (0,0.2,0).
                    Dim vFarOffset As XYZ = v.Origin.Add(v.ViewDirection.Multiply(0.2))
                    pStr += strXYZfull(vFarOffset, False, False, ",") & ","
                    pStr += strXYZfull(v.RightDirection, False, True, ",") & ","
                    pStr += strXYZfull(v.ViewDirection, False, True, ",") & ","
                    pStr += strXYZfull(v.UpDirection, False, True, ",") & ","
                    pStr += unitsNativetoProj(vFarClipDist, Nothing, True, True, Nothing) & "," & vFarClipActive & "," & v.Scale.ToString & ","
                    pStr += v.ViewType.ToString & ","
                    ' Rows are ended with "}" so stringToArray can split records on "}" and fields
                    ' on ",".
                    printstring += wrap(v.Name, True, False, ",") & pStr & "}"
                    ' The original offset and flag are restored before moving on; the rollback in
                    ' main also discards them.
                    Utils.GetSetParVal(v, "Far Clip Offset", vFarClipDist, False, Nothing, True, Nothing, False, -1, False, False, Nothing, False, False)
                    Utils.GetSetParVal(v, "Far Clipping", vFarClipActive, False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                    ctr += 1


                End If

            End If
            ' DoEvents lets the progress form process input, so Abort can be set mid-loop; an
            ' abort closes the bar, clears the flag and returns before any file is written.
            System.Windows.Forms.Application.DoEvents()
            If Abort Then
                pBar.Close()
                Abort = False
                Return False
            End If
        Next v
        pBar.Close()
        Dim data(,) As String = stringToArray(printstring, False, "}", ",", -1, -1)

        ' Success reports the count of views that passed every check; a failed write returns
        ' False.
        If Not ExcelWrite(outFile, data, vHeader.Split(","c), True, False, False, Nothing, True, False, True, Nothing, False, False, ":") Then
            MsgBox("Failed to create file " & outFile)
        Else
            MsgBox("Exported " & CStr(ctr) & " views to " & wrap(outFile, False, False, ","))
            Return True
        End If
        Return False

    End Function
    ''' <summary>
    ''' Returns the first element type whose id text equals the given string, or Nothing. It
    ''' compares against every element type in the document, not only view types.
    ''' </summary>
    Public Shared Function getViewType(ByVal id As String) As ElementType

        Dim filter As ElementIsElementTypeFilter = New ElementIsElementTypeFilter()
        Dim collector As FilteredElementCollector = New FilteredElementCollector(mdoc.Document)
        collector.WherePasses(filter)

        Dim elem As Element
        Dim els As System.Collections.Generic.ICollection(Of Element) = collector.ToElements
        For Each elem In els
            If elem.Id.ToString = id Then
                Return CType(elem, ElementType)
            End If
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Returns the first element type of any kind whose name matches case-insensitively, or Nothing
    ''' when none does.
    ''' </summary>
    Public Shared Function getViewTypebyName(ByVal ViewType As String) As ElementType

        Dim filter As ElementIsElementTypeFilter = New ElementIsElementTypeFilter()
        Dim collector As FilteredElementCollector = New FilteredElementCollector(mdoc.Document)
        collector.WherePasses(filter)

        Dim elem As Element
        Dim els As System.Collections.Generic.ICollection(Of Element) = collector.ToElements
        ViewType = ViewType.ToLower
        For Each elem In els
            If elem.Name.ToLower = ViewType Then
                Return CType(elem, ElementType)
            End If
        Next
        Return Nothing
    End Function

End Class
