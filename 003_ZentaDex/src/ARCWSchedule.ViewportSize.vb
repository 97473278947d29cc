' Measures how much sheet space a view's viewport takes, returning its width, height and label
' height, or Nothing when nothing can be measured. The normal path places a temporary viewport on
' the given sheet inside a transaction, reads its box and label outlines, then deletes it. The
' fast path skips that placement and widens the view's own outline with label offsets from an
' earlier normal call, passed back in through the ByRef arguments. Sizes found for a curtain
' wall's plan or elevation view are also stored on the myCurtainWallClass passed in.
#Region "Imports"

Imports Autodesk.Revit
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.DB.Events
Imports Autodesk.Revit.DB.ExtensibleStorage
Imports Autodesk.Revit.DB.Mechanical
Imports Autodesk.Revit.DB.Plumbing
Imports Autodesk.Revit.DB.Structure
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Events
Imports Autodesk.Revit.UI.Selection

Imports Microsoft.Win32

Imports System
Imports System.IO
Imports System.Collections.Generic
Imports System.Data.OleDb
Imports System.Linq
Imports System.Runtime.InteropServices

Imports RevitAddInUtility

Imports ZentaDex.ExtensionsModule

#End Region

Partial Public Class ARCWSchedule
    Implements IExternalCommand
    ''' <summary>
    ''' hasLabel, leftOff, downOff and lblWidth are both inputs and outputs, so a normal call can
    ''' fill in the label geometry that a later fast call for a similar view reuses.
    ''' </summary>
    Public Shared Function getviewportsize(ByVal v As View, ByVal viewportType As ElementType, ByVal cursheet As ViewSheet, ByRef hasLabel As Boolean, Optional ByRef myCWC As myCurtainWallClass = Nothing, Optional ByVal fast As Boolean = False, Optional ByRef leftOff As Double = 0, Optional ByRef downOff As Double = 0, Optional ByRef lblWidth As Double = 0) As Double()
        Dim i As Integer = 1
        Dim colcount As Integer = 1

        Dim res As List(Of myViewPortSheetSpacerDataClass) = New List(Of myViewPortSheetSpacerDataClass)

        ' A schedule view, or a failed viewport creation, returns with this transaction still
        ' open; the other paths return with a newly started "VP" transaction open.
        transStart("RDS-", False)

        Dim tempvp As myViewPortSheetSpacerDataClass = New myViewPortSheetSpacerDataClass(v)
        tempvp.Row = i - 1
        tempvp.Column = colcount - 1

        If v IsNot Nothing Then
            Dim vpt As ElementType = viewportType

            ' Schedules are not measured, so the caller gets Nothing for them.
            If v.ViewType.Equals(ViewType.Schedule) Then
                tempvp.Row = -1
                res.Add(tempvp)
                Return Nothing
            Else
                If Not fast Then
                    Dim tempvp2 As Viewport = Nothing

                    Try
                        ' The viewport goes at the sheet origin because only its extents are read,
                        ' never its position.
                        tempvp2 = Viewport.Create(MYactiveDoc.doc, cursheet.Id, v.Id, New XYZ(0, 0, 0))

                    Catch ex As Exception
                        ' The view name is shown wrapped in double quotes.
                        MsgBox("The view " & myWrap(v.Name, """", False, False) & " has caused a viewport creation issue. This is likely to relate to numbers in the view name being mistaken as room numbers. e.g., RDS-2-Meeting-3D2")
                        Return Nothing
                    End Try

                    ' If the type change throws, the viewport keeps the type it was created with
                    ' and measuring goes ahead.
                    Try
                        If vpt IsNot Nothing Then
                            tempvp2.ChangeTypeId(vpt.Id)
                        End If
                    Catch ex As Exception
                    End Try

                    ' The creation is committed before any outline is read.
                    transStop(True, False, False)
                    transStart("VP", False)

                    Dim b As Outline = tempvp2.GetBoxOutline
                    Dim minx As Double = b.MinimumPoint.X
                    Dim miny As Double = b.MinimumPoint.Y
                    Dim maxx As Double = b.MaximumPoint.X
                    Dim maxy As Double = b.MaximumPoint.Y
                    tempvp.VPWidth = maxx - minx
                    tempvp.VPHeight = maxy - miny


                    Try
                        If hasLabel Then
                            ' Example: box (0,0)-(2,1) and label (-0.5,-0.2)-(1,0) merge to width
                            ' 2.5 and height 1.2, giving leftOff -0.5 and downOff -0.2.
                            Dim bl As Outline = myOutLineCheck(tempvp2.GetLabelOutline)
                            If bl IsNot Nothing Then
                                minx = Math.Min(b.MinimumPoint.X, bl.MinimumPoint.X)
                                miny = Math.Min(b.MinimumPoint.Y, bl.MinimumPoint.Y)
                                maxx = Math.Max(b.MaximumPoint.X, bl.MaximumPoint.X)
                                maxy = Math.Max(b.MaximumPoint.Y, bl.MaximumPoint.Y)
                                tempvp.VPWidth = maxx - minx
                                tempvp.VPHeight = maxy - miny
                                tempvp.VPLblHeight = myOutLineHeight(bl)
                                leftOff = bl.MinimumPoint.X - b.MinimumPoint.X
                                downOff = bl.MinimumPoint.Y - b.MinimumPoint.Y
                                lblWidth = myOutLineWidth(bl)
                            End If
                        End If
                    Catch ex As Exception
                        ' Any failure while reading the label clears hasLabel for the caller, so
                        ' its later fast calls add no label space.
                        hasLabel = False
                    End Try

                    ' The temporary viewport is removed, so the sheet is left as it was apart from
                    ' the open transaction.
                    v.Document.Delete(tempvp2.Id)

                    transStop(True, False, False)

                    transStart("VP", False)

                    Dim resD() As Double = {tempvp.VPWidth, tempvp.VPHeight, tempvp.VPLblHeight}

                    ' The view is matched to the plan view first and to the elevation view only if
                    ' that fails, comparing element ids by integer value.
                    If myCWC IsNot Nothing Then
                        If myCWC.hasPlan AndAlso v.Id.IntegerValue = myCWC.PlanView.Id.IntegerValue Then

                            myCWC.PlanVPWidth = tempvp.VPWidth
                            myCWC.PlanVPHeight = tempvp.VPHeight
                            myCWC.PlanVPLblHeight = tempvp.VPLblHeight
                        ElseIf myCWC.hasElev AndAlso v.Id.IntegerValue = myCWC.ElevView.Id.IntegerValue Then


                            myCWC.ElevVPWidth = tempvp.VPWidth
                            myCWC.ElevVPHeight = tempvp.VPHeight
                            myCWC.ElevVPLblHeight = tempvp.VPLblHeight
                        End If
                    End If

                    Return resD
                Else

                    transStop(True, False, False)
                    transStart("VP", False)


                    ' Fast mode uses the view's own outline, and VPLblHeight is not measured
                    ' here.
                    Dim bound As BoundingBoxUV = v.Outline

                    ' The outline is in the view's own U/V coordinates, not sheet coordinates.
                    Dim minx As Double = bound.Min.U
                    Dim miny As Double = bound.Min.V

                    Dim maxx As Double = bound.Max.U
                    Dim maxy As Double = bound.Max.V

                    ' Only negative offsets widen the box, because a label that starts inside the
                    ' outline adds nothing on that side. Example: U from 0 to 2 with leftOff -0.5
                    ' gives minx -0.5.
                    If hasLabel Then
                        If leftOff < 0 Then
                            minx = minx + leftOff
                        End If

                        If downOff < 0 Then
                            miny = miny + downOff
                        End If


                        ' Example: minx -0.5 with lblWidth 1.5 reaches 1.0, which is under maxx 2,
                        ' so maxx stays 2 and the width is 2.5.
                        If minx + lblWidth > maxx Then
                            maxx = minx + lblWidth
                        End If

                    End If

                    tempvp.VPWidth = maxx - minx
                    tempvp.VPHeight = maxy - miny

                    Dim resD() As Double = {tempvp.VPWidth, tempvp.VPHeight, tempvp.VPLblHeight}


                    If myCWC IsNot Nothing Then
                        If myCWC.hasPlan AndAlso v.Id.IntegerValue = myCWC.PlanView.Id.IntegerValue Then

                            myCWC.PlanVPWidth = tempvp.VPWidth
                            myCWC.PlanVPHeight = tempvp.VPHeight
                            ' The label height comes from what an earlier normal call stored,
                            ' because fast mode cannot measure it.
                            tempvp.VPLblHeight = myCWC.PlanVPLblHeight
                        ElseIf myCWC.hasElev AndAlso v.Id.IntegerValue = myCWC.ElevView.Id.IntegerValue Then


                            myCWC.ElevVPWidth = tempvp.VPWidth
                            myCWC.ElevVPHeight = tempvp.VPHeight
                            tempvp.VPLblHeight = myCWC.ElevVPLblHeight
                        End If
                    End If

                    Return resD

                End If
            End If

        End If


        ' Reached only when the view is Nothing.
        Return Nothing
    End Function

End Class
