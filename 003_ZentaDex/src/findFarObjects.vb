' Finds elements whose bounding-box midpoints lie farther than a user-given distance from a
' central point of the model, then selects them and offers to move or delete them. The distance
' starts from a stored setting, is confirmed in an input form, is stored again under the same key,
' and is converted from project units before any comparison. On a sheet view every element is
' selected with no distance test. Otherwise two passes over the same element list first gather
' midpoints for the median and then test each midpoint against it. Moves and deletes each run
' between Utils.transStart and Utils.transStop.
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI

<Transaction(TransactionMode.Manual)> <Journaling(JournalingMode.NoCommandData)>
Public Class findfarobjects
    Implements IExternalCommand

    Public Function Execute(commandData As ExternalCommandData,
                            ByRef message As String,
                            elements As ElementSet) As Result _
                            Implements IExternalCommand.Execute

        ' Default distance, used as the starting text unless the setting lookup replaces it; it
        ' stays a string because the settings call and the input form both take and return text.
        Dim far As String = "10000000000"
        Dim setting As String = "far"

        ' Called with the flag False before the form; once the user confirms, the same call is
        ' repeated with True and the entered text under the same key farDist.
        Utils.getSetStrVar(setting, far, "farDist", False, "10000000000", True, Nothing)
        ' Starts as Abort, so unless getUserInput leaves it at OK or Yes the command does nothing
        ' further.
        Dim dlgres As DialogResult = DialogResult.Abort
        far = Utils.getUserInput("Far distance request form", "Distance considered far", far, dlgres, False, 0, 10)

        If dlgres.Equals(DialogResult.OK) Or
           dlgres.Equals(DialogResult.Yes) Then
            setting = "far"
            Utils.getSetStrVar(setting, far, "farDist", True, "", True, Nothing)
            ' Every distance below is compared against this converted value, so farDist and the
            ' XYZ distances must be in the same units.
            Dim farDist As Double = Utils.unitsProjtoNative(far, Nothing)

            Dim els As List(Of Element) = Utils.getAllElements(Nothing, True, False)

            ' On a sheet no distance test is made, and every collected element is selected.
            If TypeOf Utils.setActiveView(Nothing, Nothing) Is ViewSheet Then
                Utils.selectElements(els.myToIdList)
            Else

                'get the midpoints of all bounding boxes
                Dim mids As New List(Of XYZ)
                Dim elIds As New List(Of ElementId)
                For Each e As Element In els
                    ' Elements without a bounding box are skipped here and in the second pass, so
                    ' they never count toward the median and are never selected.
                    Dim bb As BoundingBoxXYZ = e.get_BoundingBox(Nothing)
                    If bb IsNot Nothing Then
                        Dim midPt As XYZ = bb.myMidPoint
                        mids.Add(midPt)
                    End If
                Next
                ' The median is taken only over the midpoints gathered in the first pass.
                Dim median As XYZ = mids.myMedian
                Dim medDist As Double
                Dim farPts As New List(Of XYZ)
                For Each e As Element In els
                    Dim bb As BoundingBoxXYZ = e.get_BoundingBox(Nothing)
                    If bb IsNot Nothing Then
                        Dim midPt As XYZ = bb.myMidPoint
                        mids.Add(midPt)
                        medDist = median.DistanceTo(midPt)
                        ' The test is strict: with farDist 1000 and median (0,0,0), a midpoint at
                        ' (600,800,0) is exactly 1000 away and is not taken, while (0,0,1500) is
                        ' 1500 away and is.
                        If medDist > farDist Then
                            ' farPts holds each far midpoint in order.
                            farPts.Add(midPt)
                            ' elIds and farPts grow together, so index i in one matches index i in
                            ' the other, which the move loop relies on.
                            elIds.Add(e.Id)
                        End If
                    End If
                Next
                If elIds.Count > 0 Then
                    Utils.selectElementSet(elIds)
                    ' The move and delete prompts appear only when zoomToAndSelectElements returns
                    ' False.
                    If Not Utils.zoomToAndSelectElements(elIds.myAsElements(Nothing), Utils.setActiveView(Nothing, Nothing).Id, Nothing, Nothing) Then
                        ' Any answer other than Yes here, Cancel included, leads on to the delete
                        ' prompt.
                        If MsgBox("Selected " & elIds.Count & " elements." & vbNewLine.myRepeat(2) & "Move items to center of most items", MsgBoxStyle.YesNoCancel) = MsgBoxResult.Yes Then
                            Utils.transStart("ZentaDex", False)
                            ' Each selected element shifts by its own vector, the median minus its
                            ' own midpoint. For example, median (0,0,0) and midpoint
                            ' (500,0,0) give (-500,0,0), so every element lands on the median.
                            For i As Integer = 0 To elIds.Count - 1
                                ElementTransformUtils.MoveElement(MYactiveDoc.doc, elIds(i), median.Subtract(farPts(i)))
                            Next
                            Utils.transStop(True, False, False)
                            ' Zooms and selects again so the view shows the elements at their new
                            ' place.
                            Utils.zoomToAndSelectElements(elIds.myAsElements(Nothing), Utils.setActiveView(Nothing, Nothing).Id, Nothing, Nothing)
                        ElseIf MsgBox("Delete items?", MsgBoxStyle.YesNoCancel) = MsgBoxResult.Yes Then
                            Utils.transStart("ZentaDex", False)
                            ' All far elements are deleted in one call inside the transaction.
                            MYactiveDoc.doc.Delete(elIds)
                            Utils.transStop(True, False, False)

                            Dim uiviews As List(Of UIView) = MYactiveUIDoc.uidoc.GetOpenUIViews
                            Dim viewId As ElementId = Utils.setActiveView(Nothing, Nothing).Id
                            Dim activeUIView As UIView = Nothing
                            ' Looks for the open UI view that shows the active view, because
                            ' ZoomToFit is called on a UIView and not on the view element.
                            For Each uv As UIView In uiviews
                                If uv.ViewId = viewId Then
                                    activeUIView = uv
                                    Exit For
                                End If
                            Next
                            activeUIView.ZoomToFit()
                        End If
                    End If
                Else
                    ' Reached only when no midpoint lies farther than farDist from the median.
                    MsgBox("Nothing found. Perhaps try a smaller distance value.")
                End If
            End If
        End If
    End Function

End Class
