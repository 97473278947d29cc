' Lays out a set of Revit views as viewports on sheets and removes section tags that sit outside
' the crop. spaceViews places one trial viewport of the first view to measure how far its label
' reaches past the view box, pads every view's size by that amount, and passes the sizes to
' pageSorter to get a page, row and column for each view. Its transStop and transStart calls end
' the running transaction and open a new one for each stage. setSubFams sets a tag option on the
' form to "False" when its text is not a Boolean.
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.DB

Partial Public Class roomData
    Implements IExternalCommand

    Private Sub setSubFams(ByRef dia As RoomDataForm)
        Try
            ' The assignment only tests whether the text converts to Boolean; text such as "yes"
            ' or an empty box throws and is replaced.
            Dim a As Boolean = dia.tbTagSubFamsElev.Text
        Catch ex As Exception
            dia.tbTagSubFamsElev.Text = "False"
            If Command.debugAr = True Then
                writelog(ex.Message, "", False, False, False, False, Command.debugVerbose, False)
            End If
        End Try

        Try
            Dim a As Boolean = dia.tbTagSubFamsPlan.Text
        Catch ex As Exception
            ' Same check for the plan option, but this failure is not logged.
            dia.tbTagSubFamsPlan.Text = "False"
        End Try

    End Sub
    Shared Function spaceViews(ids As List(Of ElementId), viewspace As Double, shtxclear As Double, shtID As ElementId, vpSymID As ElementId) As List(Of myViewPortSheetSpacerDataClass)
        Dim views As New List(Of View)
        Dim viewsCatVis As New List(Of myViewportCatVis)

        For Each id As ElementId In ids
            Dim v As View = id.myGetElement(Nothing)
            views.Add(v)
            viewsCatVis.Add(New myViewportCatVis(v))
        Next
        Dim i As Integer = 0

        ' Columns 0 and 1 hold each view's padded size along outline sides 0 and 1, stored as
        ' strings.
        Dim ss(views.Count - 1, 1) As String
        Dim fView As View = views.First
        Dim vp As Viewport = Nothing
        'need to space views from the view to account for my moving of the labels.
        transStop(True, False, False)
        transStart("VP", False)
        Try
            ' The trial viewport is placed at the sheet origin only to measure its box and label,
            ' and is deleted further down.
            vp = Viewport.Create(MYactiveDoc.doc, shtID, fView.Id, New XYZ())
        Catch ex As Exception
            If Command.debugAr = True Then
                writelog(ex.Message, "", False, False, False, False, Command.debugVerbose, False)
            End If
            MsgBox("The view " & fView.Name.myWrap("""", False, False) & " has caused a viewport creation issue. This Is likely to relate to numbers in the view name being mistaken as room numbers. e.g., RDS-2-Meeting-3D2")

        End Try


        Try
            ' If creation failed, vp is Nothing, so this call throws and is caught, and both
            ' offsets stay 0.
            vp.ChangeTypeId(vpSymID)
        Catch ex As Exception
            If Command.debugAr = True Then
                writelog(ex.Message, "", False, False, False, False, Command.debugVerbose, False)
            End If
        End Try
        Dim centroidOffset As Double = 0
        Dim IdOffset As Double = 0


        transStop(True, False, False)
        transStart("VP", False)
        ' Category visibility of the first view is cleared before the outlines are read.
        Dim vpCat As New myViewportCatVis(fView)
        vpCat.ClearVisOfCats()
        If vp IsNot Nothing Then
            Dim oL As Outline = vp.GetBoxOutline
            Try
                Dim idOL As Outline = vp.GetLabelOutline().myOutLineCheck

                If Not idOL Is Nothing Then
                    Dim idMin As Double = Math.Min(oL.MinimumPoint.X, idOL.MinimumPoint.X)
                    Dim idMax As Double = Math.Max(oL.MaximumPoint.X, idOL.MaximumPoint.X)
                    centroidOffset = 0
                    ' For example, a box from X 0 to 1 and a label from X 0.5 to 1.5 give a
                    ' spread of 1.5, so the offset is 0.5.
                    If idMax - idMin > oL.myOutLineWidth Then

                        centroidOffset = idMax - idMin - oL.myOutLineWidth
                    End If


                    ' For example, a box bottom at Y 0 and a label bottom at Y -0.3 give 0.3,
                    ' which is added to every view's height and stored as the label height.
                    IdOffset = oL.MinimumPoint.Y - idOL.MinimumPoint.Y
                End If
            Catch ex As Exception
                If Command.debugAr = True Then
                    writelog(ex.Message, "", False, False, False, False, Command.debugVerbose, False)
                End If
            End Try

            vp.Document.Delete(vp.Id)
        End If



        transStop(True, False, False)
        transStart("VP", False)


        For Each vw As View In views
            ' Offsets measured on the first view are applied to every view, plus a fixed 0.02
            ' margin.
            ss(i, 0) = XYZMath.boundingBoxSide(vw.Outline, 0) + 0.02 + centroidOffset
            ss(i, 1) = XYZMath.boundingBoxSide(vw.Outline, 1) + 0.02 + IdOffset
            i += 1
        Next
        Dim rowMax As Integer = 1
        Dim psl As New List(Of pageSorterClass)
        ' shtxclear is passed for both sheet clearances and viewspace for both gaps, with rowMax
        ' 1; psl is filled with the placements.
        ss = pageSorter.sortToPages(ss, shtxclear, shtxclear,
                    viewspace, viewspace,
                    rowMax, psl)
        Dim vpssl As New List(Of myViewPortSheetSpacerDataClass)
        For j As Integer = 0 To views.Count - 1
            Dim vpss As New myViewPortSheetSpacerDataClass(views(j))
            ' This relies on psl holding one entry per view, in the same order as views.
            Dim pc As pageSorterClass = psl(j)
            vpss.Column = pc.Column
            vpss.Row = pc.Row
            vpss.Page = pc.Page
            vpss.RowHeight = pc.RowHeight
            vpss.VPLblHeight = IdOffset
            vpss.ViewPortCatVis = viewsCatVis(j)
            vpss.ViewPortCatVis.ResetVisOfCats()
            vpssl.Add(vpss)
        Next
        Return vpssl
    End Function

    Shared Sub removeTagsOutsideCrop(vs As ViewSection, tags As List(Of IndependentTag))
        Dim cl As CurveLoop = vs.myCurveloop
        If cl Is Nothing Then Exit Sub
        Dim olLim As Outline = curveloopasOutline(cl)
        If olLim Is Nothing Then Exit Sub
        Dim inTagList As New List(Of IndependentTag)
        Dim delTagList As New List(Of IndependentTag)
        Dim delIdsList As New List(Of ElementId)
        For Each tg As IndependentTag In tags
            Dim tgPt = tg.TagHeadPosition
            ' Contains uses a tolerance of 1, so a head slightly outside the box is kept.
            If olLim.Contains(tgPt, 1) = False Then
                delTagList.Add(tg)
                delIdsList.Add(tg.Id)
            Else
                inTagList.Add(tg)
            End If
        Next

        ' Outside a transaction, the deletion gets its own transaction; inside one, it becomes
        ' part of the caller's uncommitted changes.
        If vs.Document.IsModifiable = False Then
            Dim t As New Transaction(vs.Document, "DeleteTags")
            t.Start()
            vs.Document.Delete(delIdsList)
            t.Commit()
        Else
            vs.Document.Delete(delIdsList)
        End If

    End Sub
    Shared Function curveloopasOutline(cl As CurveLoop) As Outline
        ' The box spans the loop's minimum and maximum coordinates, so a loop that is not aligned
        ' to the axes gives a box larger than the loop.
        Dim pts = cl.curveloopPtsasPts
        Dim minXyz As XYZ = pts.myGetMinXYZ
        Dim maxXyz As XYZ = pts.myGetMaxXYZ
        Return New Outline(minXyz, maxXyz)
    End Function


End Class
