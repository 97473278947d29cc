' Extension methods for Revit elements and WinForms grids: converting text flags, arrays and
' "+"-joined ElementId strings; finding and highlighting grid values; sizing grid columns; working
' with view, wall, bounding-box and dimension geometry; and changing or duplicating views. Methods
' that change the model check Document.IsModifiable and start their own transaction only when the
' caller has not already opened one, so they work both inside and outside a caller's transaction.
' The ID string helpers share one format: integer ids joined by "+", which myIDListToString writes
' and myStringToIDList and myStringToFirstID read back.
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.IndependentTag
Imports Autodesk.Revit.DB.Plumbing
Imports Autodesk.Revit.UI

Partial Module ExtensionsModule

''' <summary>
''' Case-insensitive parse that accepts only the listed tokens, so "yes" or "no" are not recognised.
''' Null or blank input gives False without a prompt. Any other text shows a message box and also
''' returns False, so callers cannot tell a bad value from a false one.
''' </summary>
<Extension()>
Public Function myasBoolean(val As String) As Boolean
    If String.IsNullOrWhiteSpace(val) Then
        Return False
    End If

    Select Case val.ToLower
        Case "0", "false", "f", "n"
            Return False

        Case "1", "true", "t", "y"
            Return True

        Case Else
            MsgBox("Unknown boolean conversion: " & val)
            Return False
    End Select
End Function

''' <summary>
''' Copies every row except row 0 into a new array with one fewer row. For example, a 3x2 input
''' gives a 2x2 result holding the old rows 1 and 2. A one-row input gives an array with zero rows.
''' </summary>
<Extension()>
Public Function myStripFirstRow(ip(,) As String) As String(,)
    If ip Is Nothing Then
        Return Nothing
    End If

    Dim rtn(ip.GetUpperBound(0) - 1, ip.GetUpperBound(1)) As String
    For i As Integer = 1 To ip.GetUpperBound(0)
        For ii As Integer = 0 To ip.GetUpperBound(1)
            rtn(i - 1, ii) = ip(i, ii)
        Next
    Next
    Return rtn
End Function
''' <summary>
''' Returns the text before the first "%", for example "abc%def" gives "abc". Text without "%" and
''' blank input come back unchanged.
''' </summary>
<Extension()>
Public Function myIPStripPercent(ip As String) As String
    If String.IsNullOrWhiteSpace(ip) Then
        Return ip
    End If
    If Not ip.Contains("%") AndAlso Not ip.Contains("%") Then
        Return ip
    End If

    Dim indx As Integer = ip.IndexOf("%")
    Return ip.Substring(0, indx)
End Function
''' <summary>
''' True only when the view has a template and VIS_GRAPHICS_MODEL is not among the template's
''' non-controlled parameters, meaning the template controls the model graphics overrides. A view
''' with no template returns False.
''' </summary>
<Extension()>
Public Function myCategoriesControlledByTemplate(v As View) As Boolean
    If v.ViewTemplateId.IntegerValue <> ElementId.InvalidElementId.IntegerValue Then
        Dim idlst As List(Of ElementId) = DirectCast(myGetElement(v.ViewTemplateId, v.Document), View).GetNonControlledTemplateParameterIds
        Dim strout As String = ""
        For Each id As ElementId In idlst
            Dim pnm = getBuiltInParameterName(id.IntegerValue)
            strout &= pnm & ", "
            If pnm = "VIS_GRAPHICS_MODEL" Then
                Return False
            End If
        Next
        Return True
    End If
    Return False
End Function
''' <summary>
''' Writes ids in the "+"-joined form that myStringToIDList reads, for example 101 and 205 become
''' "101+205". The trailing "+" added by the loop is trimmed off. A null or empty list gives "".
''' </summary>
<Extension()>
Public Function myIDListToString(idl As List(Of ElementId)) As String
    If idl Is Nothing OrElse idl.Count = 0 Then Return ""
    Dim retstr As String = ""
    For Each eid In idl
        retstr &= eid.IntegerValue.ToString & "+"
    Next
    Return trimEnd(retstr, "+")
End Function
''' <summary>
''' multiID is set to True whenever the text contains "+", even if only one id follows. It is never
''' reset to False, so it keeps the caller's value for single-id text. Empty segments are skipped,
''' for example "+205+301" returns 205. Any non-numeric segment makes CInt throw.
''' </summary>
<Extension()>
Public Function myStringToFirstID(str As String, Optional ByRef multiID As Boolean = False) As ElementId
    If Not str.Contains("+") Then
        If String.IsNullOrEmpty(str) Then Return ElementId.InvalidElementId
        Return New ElementId(CInt(str))
    End If
    multiID = True
    Dim vals() As String = str.Split("+".ToCharArray)
    Dim idx As New List(Of ElementId)
    For Each s In vals
        If Not String.IsNullOrWhiteSpace(s) Then
            Return New ElementId(CInt(s))
        End If
    Next
    Return ElementId.InvalidElementId
End Function
''' <summary>
''' Parses the "+"-joined format into a list and skips empty segments, so "101++205+" gives [101,
''' 205]. Empty text gives an empty list. Non-numeric segments throw from CInt.
''' </summary>
<Extension()>
Public Function myStringToIDList(str As String) As List(Of ElementId)
    Dim retlst = New List(Of ElementId)
    If Not str.Contains("+") Then
        If String.IsNullOrEmpty(str) Then Return retlst
        Dim eid As ElementId = New ElementId(CInt(str))
        retlst.Add(eid)
    Else
        Dim vals() As String = str.Split("+".ToCharArray)
        For Each s In vals
            If Not String.IsNullOrWhiteSpace(s) Then
                Dim eid As ElementId = New ElementId(CInt(s))
                retlst.Add(eid)
            End If
        Next
    End If
    Return retlst
End Function
''' <summary>
''' Colours cells whose lowercased text matches one of the values, as judged by myContainsValue.
''' Because the cell text is lowercased first, the match values should be lowercase. Only the first
''' colour in singleColList is used, and red is the default. When highlightRow is set, the first
''' matching cell colours the whole row, and Exit For moves on to the next row.
''' </summary>
<Extension()>
Public Function myHighlightVals(ByRef dgv As System.Windows.Forms.DataGridView, Optional highlightRow As Boolean = False,
                                Optional valsForHighLight() As String = Nothing,
                                Optional singleColList As List(Of System.Drawing.Color) = Nothing) As Boolean

    If dgv Is Nothing Then Return False

    If valsForHighLight Is Nothing Then
        valsForHighLight = {"unable", "problem", "fail", "not found"}
    End If

    Dim col = System.Drawing.Color.Red
    If singleColList IsNot Nothing Then
        col = singleColList.First
    End If
    For Each row As System.Windows.Forms.DataGridViewRow In dgv.Rows
        For Each cell As System.Windows.Forms.DataGridViewCell In row.Cells
            If cell.Value IsNot Nothing Then
                If myContainsValue(myValue(cell).ToLower, valsForHighLight, False) Then
                    If Not highlightRow Then
                        cell.Style.BackColor = col
                    Else
                        For Each c As System.Windows.Forms.DataGridViewCell In row.Cells
                            c.Style.BackColor = col
                        Next
                        Exit For
                    End If
                End If
            End If
        Next
    Next
End Function
''' <summary>
''' returns the header text of each column
''' </summary>
''' <param name="dgv"></param>
''' <returns></returns>
<Extension()>
Public Function myGetHeaders(dgv As System.Windows.Forms.DataGridView) As List(Of String)
    Dim retval As New List(Of String)
    For Each col As System.Windows.Forms.DataGridViewColumn In dgv.Columns
        retval.Add(col.HeaderText)
    Next
    Return retval
End Function
''' <summary>
''' finds the column with the header ID and then returns the elements in that column
''' </summary>
''' <param name="dgv"></param>
''' <returns></returns>
<Extension()>
Public Function myGetElements(dgv As System.Windows.Forms.DataGridView) As List(Of Element)
    Dim colidx As Integer = myGetIDColumn(dgv)
    Dim rtnlst As New List(Of Element)
    If colidx < 0 Then Return rtnlst
    For Each row As System.Windows.Forms.DataGridViewRow In dgv.Rows
        Dim vl As String = myValue(row.Cells(colidx))
        If Not String.IsNullOrWhiteSpace(vl) Then
            Dim eid As ElementId = New ElementId(CInt(vl))
            Dim ele As Element = myGetElement(eid, Nothing)
            rtnlst.Add(ele)
        End If
    Next
    Return rtnlst
End Function
''' <summary>
''' returns the column that has a header with text "ID".  if not found, -1 is returned
''' </summary>
''' <param name="dgv"></param>
''' <returns></returns>
<Extension()>
Public Function myGetIDColumn(dgv As System.Windows.Forms.DataGridView) As Integer
    Dim w As Double = dgv.Width
    For Each col As System.Windows.Forms.DataGridViewColumn In dgv.Columns
        If col.HeaderText.Equals("ID") Then
            Return col.Index
        End If
    Next
    Return -1
End Function
''' <summary>
''' Scales the visible columns so that together they fill the grid width. The width left for columns
''' excludes the row headers and 20 pixels for a vertical scrollbar. For example, a 520 grid with 40
''' of row headers and a vertical scrollbar leaves 460. Columns totalling 600 then give a factor of
''' about 1.30, so a 150 column becomes about 115. No change is made when the total is already
''' within 10%.
''' </summary>
<Extension()>
Public Function myFitColumns(dgv As System.Windows.Forms.DataGridView) As Boolean
    Dim MyWidth As Double = dgv.Width
    If dgv.RowHeadersVisible Then
        MyWidth -= dgv.RowHeadersWidth
    End If
    If dgv.ScrollBars.Equals(System.Windows.Forms.ScrollBars.Both) OrElse dgv.ScrollBars.Equals(System.Windows.Forms.ScrollBars.Vertical) Then
        MyWidth -= 20
    End If

    Dim currWidth As Integer = 0
    Dim colcount As Integer = 0
    For Each dgvc As System.Windows.Forms.DataGridViewColumn In dgv.Columns
        If dgvc.Visible Then
            currWidth += dgvc.Width
            colcount += 1
        End If
    Next
    Dim factor As Double = currWidth / MyWidth
    If Math.Abs(factor - 1) < 0.1 Then Exit Function
    ' An exception, such as a width below a column's MinimumWidth, is swallowed, and any later
    ' columns keep their old widths.
    Try
        For Each dgvc As System.Windows.Forms.DataGridViewColumn In dgv.Columns
            If dgvc.Visible Then
                dgvc.Width /= factor
            End If
        Next
    Catch ex As Exception
    End Try

End Function
''' <summary>
''' True when getScheduleSheetInstances finds at least one sheet instance of this schedule in its
''' document.
''' </summary>
<Extension()>
Public Function myViewScheduleIsOnSheet(vs As ViewSchedule) As Boolean
    Dim sbds = getScheduleSheetInstances(vs.Document, vs, Nothing, True)
    Return sbds.Count > 0
End Function
<Extension()>
Public Sub myBringToFront(f As System.Windows.Forms.Form)
    f.BringToFront()
    ' TopMost keeps the form above other windows until something resets it, not just until it
    ' gains focus.
    f.TopMost = True
    f.Focus()
End Sub
''' <summary>
''' Adds to l1 in place each id from l2 that l1 does not already contain, then returns l1 itself.
''' Because l1 grows during the loop, duplicates within l2 are also added only once. If either list
''' is null, the other is returned unchanged.
''' </summary>
<Extension()>
Public Function myConcat(l1 As List(Of ElementId), l2 As List(Of ElementId)) As List(Of ElementId)
    If l1 Is Nothing Then Return l2
    If l2 Is Nothing Then Return l1

    For Each eid In l2
        If Not myContainsElementID(l1, eid) Then
            l1.Add(eid)
        End If
    Next
    Return l1
End Function
''' <summary>
''' returns true if both colors have the same rgb values
''' </summary>
''' <param name="c1"></param>
''' <param name="c2"></param>
''' <returns></returns>
<Extension()>
Public Function myColorEquals(c1 As Autodesk.Revit.DB.Color, c2 As Autodesk.Revit.DB.Color) As Boolean
    If c1 Is Nothing = False And c2 Is Nothing = False Then
        Return (c1.Red = c2.Red And c1.Green = c2.Green And c1.Blue = c2.Blue)
    End If
End Function
''' <summary>
''' A null colour falls through to the default False.
''' </summary>
<Extension()>
Public Function myColorisBlack(c1 As Autodesk.Revit.DB.Color) As Boolean
    If c1 Is Nothing = False Then
        Return (c1.Red = 0 And c1.Green = 0 And c1.Blue = 0)
    End If
End Function
''' <summary>
''' A straight line gives its two end points, unless tesselateLines asks for points spaced by
''' tessDist like any other curve. reversePts affects only the tessellated result. Elements that are
''' not curve elements, or that have no location curve, return Nothing rather than an empty list.
''' </summary>
<Extension()>
Public Function myGetEndpoints(ele As Element, Optional tessDist As Double = 4, Optional tesselateLines As Boolean = False,
                               Optional reversePts As Boolean = False) As List(Of XYZ)
    Dim rtnlst As New List(Of XYZ)
    Dim mcurve As CurveElement = TryCast(ele, CurveElement)
    If mcurve IsNot Nothing Then
        Dim lc As LocationCurve = TryCast(mcurve.Location, LocationCurve)
        If lc IsNot Nothing Then
            Dim ln As Line = TryCast(lc.Curve, Line)
            If ln Is Nothing OrElse tesselateLines Then
                rtnlst = myTesselateForSiteByDist(lc.Curve, tessDist, Nothing)
                If reversePts Then rtnlst.Reverse()
                Return rtnlst
            End If
            rtnlst.Add(ln.GetEndPoint(0))
            rtnlst.Add(ln.GetEndPoint(1))
            Return rtnlst
        End If
    End If
    Return Nothing
End Function
''' <summary>
''' Looks up the level by the name stored in PLAN_VIEW_LEVEL and takes the first match from
''' getLevels. A view without that parameter returns InvalidElementId. A failed lookup, such as no
''' level with that name, returns Nothing instead.
''' </summary>
<Extension()>
Public Function myViewplanLevelID(v As View) As ElementId
    If v.Parameter(BuiltInParameter.PLAN_VIEW_LEVEL) Is Nothing Then Return ElementId.InvalidElementId
    Dim levelName As String = v.Parameter(BuiltInParameter.PLAN_VIEW_LEVEL).AsString
    Try
        Dim lvl As Level = getLevels(levelName).First.Value
        Return lvl.Id
    Catch ex As Exception
        Return Nothing
    End Try
End Function
''' <summary>
''' idx 1 to 4 picks the edge from point idx-1 to point idx, wrapping from 3 back to 0. The edge is
''' shifted by offset along the unit vectors of the first two edges. Edges 1 and 4 shift against the
''' yvec and xvec directions, and edges 2 and 3 shift along them. Any other idx returns Nothing.
''' </summary>
<Extension()>
Public Function myBBLines(bb As BoundingBoxXYZ, idx As Integer, Optional offset As Double = 0, Optional vertical As Boolean = False) As Line
    If bb Is Nothing Then Return Nothing
    Dim bbpts As List(Of XYZ)
    If Not vertical Then
        bbpts = myBoundingBoxasPts(bb)
    Else
        bbpts = myVerticalBoundingBoxasPts(bb)
    End If
    Dim xvec As XYZ = (bbpts(1) - bbpts(0)).Normalize
    Dim yvec As XYZ = (bbpts(2) - bbpts(1)).Normalize
    Select Case idx
        Case 1
            Dim offvec = yvec.Multiply(offset).Negate
            Return Line.CreateBound(bbpts(0).Add(offvec), bbpts(1).Add(offvec))
        Case 2
            Dim offvec = xvec.Multiply(offset)
            Return Line.CreateBound(bbpts(1).Add(offvec), bbpts(2).Add(offvec))
        Case 3
            Dim offvec = yvec.Multiply(offset)
            Return Line.CreateBound(bbpts(2).Add(offvec), bbpts(3).Add(offvec))
        Case 4
            Dim offvec = xvec.Multiply(offset).Negate
            Return Line.CreateBound(bbpts(3).Add(offvec), bbpts(0).Add(offvec))
    End Select
    Return Nothing
End Function
''' <summary>
''' Replaces a view with a copy that keeps its detailing, then deletes the original. The copy is
''' renamed only after the delete, because the original still holds the name until then.
''' </summary>
<Extension()>
Public Function myDuplicateView(exiView As View) As View
    If exiView Is Nothing Then Return Nothing
    Dim tx As New Transaction(exiView.Document, "DuplicateView")
    If Not exiView.Document.IsModifiable Then tx.Start()
    Try
    Dim exiViewID As ElementId = exiView.Id
    Dim newvid As ElementId = exiView.Duplicate(ViewDuplicateOption.WithDetailing)
    Dim exivName = exiView.Name
    Dim newviw As View = myGetElement(newvid, exiView.Document)
    exiView.Document.Delete(exiViewID)
    newviw.Name = exivName
    If tx.HasStarted Then tx.Commit()
    Return newviw
    Catch
        If tx.HasStarted AndAlso Not tx.HasEnded Then tx.RollBack()
        Throw
    Finally
        tx.Dispose()
    End Try
End Function
''' <summary>
''' Joins the cell values with fieldSplit. Image cells and empty cells add an empty field, so the
''' columns stay aligned. For example, the cells "A", empty and "C" give "A[[C". Trailing separators
''' are removed through trimEnd.
''' </summary>
<Extension()>
Public Function myDGVRowValues(dgvRow As System.Windows.Forms.DataGridViewRow, Optional fieldSplit As String = "[", Optional rowSplit As String = "") As String
    If dgvRow Is Nothing Then Return ""
    Dim retStr As String = ""
    For Each c As System.Windows.Forms.DataGridViewCell In dgvRow.Cells
        If c Is Nothing Then
            retStr &= fieldSplit
        ElseIf TypeOf (c) Is System.Windows.Forms.DataGridViewImageCell Then
            retStr &= fieldSplit
        ElseIf c.Value IsNot Nothing Then
            retStr &= myValue(c) & fieldSplit
        Else
            retStr &= fieldSplit
        End If
    Next
    Return trimEnd(retStr, fieldSplit)
End Function
''' <summary>
''' Any location curve other than a Line counts as curved. A wall without a location curve returns
''' False.
''' </summary>
<Extension()>
Public Function myWallisCurved(wall As Wall) As Boolean
    Dim lc = TryCast(wall.Location, LocationCurve)
    If lc Is Nothing Then Return False
    Return (TryCast(lc.Curve, Line) Is Nothing)
End Function
''' <summary>
''' For arc walls, the radial direction at the arc's midpoint replaces Orientation. It is flipped
''' with the wall and then negated if nearlyequals does not judge it to match the flipped
''' orientation within tolerance 1, so that it stays on the same side. Straight walls return
''' Orientation, negated when the wall is Flipped.
''' </summary>
<Extension()>
Public Function myWallNormal(w As Wall) As XYZ
    Dim fn As XYZ = w.Orientation
    If w.Flipped Then fn = w.Orientation.Negate
    Dim arc As Arc = TryCast(myWallCurve(w), Arc)
    If arc IsNot Nothing Then
        Dim midPt As Object = arc.Evaluate(0.5, True).Subtract(arc.Center).Normalize
        If w.Flipped Then midPt = midPt.Negate
        arc.ComputeDerivatives(0.5, True)
        If (nearlyequals(fn, midPt, 1, False, False, -1)) Then
            Return midPt
        Else
            Return midPt.negate
        End If
    End If
    Return fn
End Function
''' <summary>
''' translates a category to a string.  if the catetory has a parent, returns parentname & spltChar & cat name
''' </summary>
''' <param name="cat"></param>
''' <param name="splitChar"></param>
''' <returns></returns>
<Extension()>
Public Function myCategoryName(cat As Category, Optional splitChar As String = "\") As String
    If cat Is Nothing Then Return ""
    If cat.Parent Is Nothing Then Return cat.Name
    Return cat.Parent.Name & splitChar & cat.Name
End Function
''' <summary>
''' The dimension line's direction is negated before the comparison, so dir must point opposite to
''' the curve direction, within 0.001. Invalid or null inputs, and dimensions whose curve is not a
''' Line, return False.
''' </summary>
<Extension()>
Public Function dimensionDirectionEquals(dim1 As Dimension, dir As XYZ) As Boolean
    If dim1 Is Nothing Then Return False
    If dim1.IsValidObject = False Then Return False
    If dir Is Nothing Then Return False
    Dim dimln As Line = TryCast(dim1.Curve, Line)
    If dimln Is Nothing Then Return False
    Dim dimv As XYZ = dimln.Direction.Negate
    Return nearlyequals(dimv, dir.Normalize, 0.001, False, True, -1)
End Function
''' <summary>
''' makes an elevation larger or smaller.
''' </summary>
''' <param name="vs"></param>
''' <param name="dist"></param>
''' <returns></returns>
<Extension()>
Public Function growElevation(ByRef vs As ViewSection, dist As Double) As Boolean
    Dim vcrsm As ViewCropRegionShapeManager = vs.GetCropRegionShapeManager
    Dim clp As CurveLoop = vcrsm.GetCropShape.First
    'grow the crop shape
    Dim shrink As Boolean = dist < 0
    Dim growFailed As Boolean = False
    'make sure the height of the crop region allows the shrinking
    Dim newcrshp As CurveLoop = Nothing
    If clp.GetRectangularHeight(clp.GetPlane) / 2 <= dist Or
        clp.GetRectangularWidth(clp.GetPlane) / 2 <= dist Then
        Try
            newcrshp = curveloopGrow(clp, dist, shrink, growFailed, False)
        Catch ex As Exception
            newcrshp = curveloopGrow(clp, -dist, shrink, growFailed, False)
        End Try
    Else
        newcrshp = curveloopGrow(clp, dist, False, False, False)
    End If
    If newcrshp Is Nothing Then Return False
    ' The result is checked against the requested direction: growing must lengthen the loop and
    ' shrinking must shorten it. If it went the wrong way, the offset is redone with -dist. For
    ' example, dist 2 giving a shorter perimeter means the offset went inward.
    If dist > 0 Then
        If newcrshp.GetExactLength < clp.GetExactLength Then newcrshp = curveloopGrow(clp, -dist, shrink, growFailed, False)
    Else
        If newcrshp.GetExactLength > clp.GetExactLength Then newcrshp = curveloopGrow(clp, -dist, shrink, growFailed, False)
    End If
    ' Invalid shapes are rejected before any transaction is opened, so a failed grow leaves the
    ' view untouched.
    If vcrsm.IsCropRegionShapeValid(newcrshp) = False Then
        Return False
    End If
    Dim tg = New Transaction(vs.Document, "Grow Section")
    If Not vs.Document.IsModifiable() Then tg.Start()
    vcrsm.SetCropShape(newcrshp)
    If tg.HasStarted Then tg.Commit()
    Return True
End Function
''' <summary>
''' Builds a text dump of the section's crop box, with its basis directions, corners and origin. Far
''' Clip is the crop box's local Z extent. The text is sent to the debug output and to writelog, and
''' is also returned.
''' </summary>
<Extension()>
Public Function viewSectionInfo(vs As ViewSection, mess As String) As String
    Dim bb As BoundingBoxXYZ = vs.CropBox
    Dim outStr As String = ""
    outStr = "##### " & mess & vbCrLf
    outStr &= "View  Direction: " & strXYZ(bb.Transform.BasisZ, True, ",", True) & vbCrLf
    outStr &= "Up    Direction: " & strXYZ(bb.Transform.BasisY, True, ",", True) & vbCrLf
    outStr &= "Right Direction: " & strXYZ(bb.Transform.BasisX, True, ",", True) & vbCrLf
    outStr &= "Far Clip       : " & bb.Max.Z - bb.Min.Z & vbCrLf
    outStr &= "Minimum :" & bb.Min.X & ", " & bb.Min.Y & ", " & bb.Min.Z & vbCrLf
    outStr &= "Maximum :" & bb.Max.X & ", " & bb.Max.Y & ", " & bb.Max.Z & vbCrLf
    outStr &= "Origin  :" & strXYZ(bb.Transform.Origin, True, ",", True) & vbCrLf
    outStr &= "Origin  :" & strXYZ(bb.Transform.OfPoint(bb.Transform.Origin), True, ",", True) & vbCrLf

    Dim cropbb As BoundingBoxXYZ = Nothing
    Dim viewMidPt As XYZ = myViewMidPtandBB(vs, outStr, cropbb, 0)
    outStr &= "View  MidPt: " & strXYZ(viewMidPt, True, ",", True) & vbCrLf
    Debug.Print(outStr)
    writelog(outStr, "", False, False, False, False, False, False)
    Return outStr
End Function

''' <summary>
''' draws a line along X  and Y from the point of origin
''' </summary>
''' <param name="doc"></param>
''' <param name="feet">distance of the lines</param>
''' <param name="modelLines"></param>
<Extension()>
Public Sub markP0(doc As Document, Optional feet As Double = 50, Optional modelLines As Boolean = False)
    Dim tx = New Transaction(doc, "MarkP0")
    If Not doc.IsModifiable Then tx.Start()
    If modelLines Then
        modelLineatPoint(New XYZ(-feet, 0, 0), New XYZ(feet, 0, 0))
        modelLineatPoint(New XYZ(0, -feet, 0), New XYZ(0, feet, 0))
    Else
        Dim l As Line = Line.CreateBound(New XYZ(-feet, 0, 0), New XYZ(feet, 0, 0))
        Dim m As Line = Line.CreateBound(New XYZ(0, -feet, 0), New XYZ(0, feet, 0))
        doc.Create.NewDetailCurve(doc.ActiveView, l)
        doc.Create.NewDetailCurve(doc.ActiveView, m)
    End If
    If tx.HasStarted Then tx.Commit()
End Sub
End Module
