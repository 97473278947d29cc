' Collects extension helpers used across the add-in for Revit geometry, parameter lists, group
' variance, curtain walls and view templates. Tolerant comparisons (myGreaterThan, myLessThan and
' their EqualTo forms) wrap nearlyequals with a default tolerance of 1e-8, and the angle
' normalizers build on them. The group-variance helpers read or toggle
' InternalDefinition.VariesAcrossGroups. They start their own transaction only when the document
' is not already modifiable, so they work both inside and outside a caller's transaction. The view
' and category helpers that write to the model without starting a transaction need the caller to
' have one open.
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Events



Imports ZentaDex.ObjectListViewModule

Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Selection
Imports System.Runtime.InteropServices

Imports Autodesk.Revit.DB.Architecture
Imports ZentaDex.ARevitUISelection

Partial Friend Module ExtensionsModule
    ''' <summary>
    ''' Walks the segments in order and keeps a running line. Each segment whose direction matches
    ''' the run's direction within 0.001 extends the run, and a change of direction closes the run
    ''' as a new line. Example: three segments along +X followed by one along +Y give two lines, the
    ''' first from the first segment's start to the third's end. The first and last runs are not
    ''' joined, even when they share a direction.
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Function myRemoveBoundarySegmentsAsCurveList(ByRef bsl As IList(Of BoundarySegment)) As List(Of Line)

        Dim myStartPt As XYZ
        Dim myEndPt As XYZ
        Dim myMainDir As XYZ
        Dim myCrv As Autodesk.Revit.DB.Curve

        ' The first segment seeds the run, so an empty list makes First throw.
        myCrv = bsl.First.GetCurve
        Dim myMainLine As Line = myCurveasLine(myCrv)

        myStartPt = myMainLine.GetEndPoint(0)
        myEndPt = myMainLine.GetEndPoint(1)
        myMainDir = myMainLine.Direction

        myRemoveBoundarySegmentsAsCurveList = New List(Of Line)

        ' Starts at index 1 because index 0 already seeded the run.
        For i = 1 To bsl.Count - 1
            myCrv = bsl(i).GetCurve
            Dim myTempLine As Line = myCurveasLine(myCrv)
            Dim myCurveDir As XYZ = myTempLine.Direction

            ' Only direction is tested, not position, so a parallel segment that does not touch
            ' the run still stretches the run to its own end point.
            If nearlyequals(myCurveDir, myMainDir, 0.001, False, False, -1.0) Then
                ' The start point stays fixed and only the end moves, so a merged line spans from
                ' the run's first start to its latest end.
                myEndPt = myTempLine.GetEndPoint(1)
            Else
                ' The direction changed, so the finished run is emitted before this segment starts
                ' a new one.
                Dim myAppendLine As Line = Line.CreateBound(myStartPt, myEndPt)
                myRemoveBoundarySegmentsAsCurveList.Add(myAppendLine)
                myMainDir = myTempLine.Direction
                myStartPt = myTempLine.GetEndPoint(0)
                myEndPt = myTempLine.GetEndPoint(1)
            End If
        Next
        ' The last open run is never emitted inside the loop, so it is added here; a list with one
        ' segment yields exactly one line.
        myRemoveBoundarySegmentsAsCurveList.Add(Line.CreateBound(myStartPt, myEndPt))

    End Function
    ''' <summary>
    ''' Returns True only when p lies on segment l within 1e-8, and then sets intPt to p itself.
    ''' Otherwise it returns False but still fills intPt from XYZMath.intersectLines, using l and a
    ''' line through p along the normal of l's direction. A Nothing p or l returns False and leaves
    ''' intPt untouched.
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Function myIsOnline(ByRef p As XYZ, l As Line, Optional ByRef intPt As XYZ = Nothing) As Boolean
        If p Is Nothing Then Return False
        If l Is Nothing Then Return False
        If nearlyequals(XYZMath.DistToSegment(p, l), 0.0, 0.00000001) Then
            intPt = p
            Return True
        End If

        'find nearest pt on line
        Dim myPerpLine As Line = Line.CreateBound(p, p.Add(XYZMath.vectorNormal(l.Direction)))


        ' Z is forced to p.Z so the reported point stays at the level of the tested point.
        intPt = mySetZ(XYZMath.intersectLines(l, myPerpLine), p.Z)
        Return False
    End Function
    ''' <summary>
    ''' Matches on six fields (Name, FoundIn, GUID, CatFamStr, isType, ParameterType) rather than on
    ''' the object passed in. Only the first match is removed, and the result tells whether anything
    ''' was removed.
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Function myRemove(ByRef ppl As List(Of projParClass), pFind As projParClass) As Boolean
        Dim myppc As projParClass

        Dim myCount As Integer = -1
        For Each myppc In ppl
            If myppc.Name = pFind.Name AndAlso myppc.FoundIn = pFind.FoundIn AndAlso
                myppc.GUID = pFind.GUID AndAlso myppc.CatFamStr = pFind.CatFamStr AndAlso
                myppc.isType = pFind.isType AndAlso myppc.ParameterType = pFind.ParameterType Then
                myCount = ppl.IndexOf(myppc)
                Exit For
            End If
        Next

        ' Removal happens after the For Each, because changing a List while enumerating it throws
        ' InvalidOperationException.
        If myCount > -1 Then
            ppl.RemoveAt(myCount)
            myRemove = True
        Else
            myRemove = False
        End If

    End Function
    ''' <summary>
    ''' Compares only red, green and blue, so two colours that differ only in alpha count as equal.
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Function myColourEqual(col1 As System.Drawing.Color, col2 As System.Drawing.Color) As Boolean
        Return col1.R = col2.R AndAlso
        col1.G = col2.G AndAlso
        col1.B = col2.B
    End Function
    ''' <summary>
    ''' lastCol is an inclusive column index, not a count: a 3x5 array with lastCol 2 becomes 3x3.
    ''' The caller's variable is replaced through ByRef as well as returned. A lastCol beyond the
    ''' source's upper bound throws when the missing column is read.
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Function myTrimColumns(ByRef s As String(,), lastCol As Integer) As String(,)
        Dim mys As String(,)
        ReDim mys(s.GetUpperBound(0), lastCol)
        For rw = 0 To s.GetUpperBound(0)
            For cl = 0 To lastCol
                mys(rw, cl) = s(rw, cl)
            Next
        Next
        s = mys
        myTrimColumns = s
    End Function
    ''' <summary>
    ''' Wraps one string in a one-element array; a Nothing string gives an array holding Nothing.
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Function myToArray(ByRef s As String) As String()
        myToArray = {s}
    End Function
    ''' <summary>
    ''' A Nothing set yields an empty list rather than Nothing, so callers can loop over the result
    ''' without a check.
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Function myAsList(ByRef cs As CategorySet) As List(Of Category)
        Dim myons As List(Of Category) = New List(Of Category)
        If cs Is Nothing Then Return myons
        For Each e In cs
            myons.Add(e)
        Next
        Return myons
    End Function
    ''' <summary>
    ''' With change False it only reports the flag. With change True it returns True only when the
    ''' flag differed from NewValue and SetAllowVaryBetweenGroups succeeded. A flag that already
    ''' matches, a non-internal definition or a failure returns False.
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Function myChkSetCanVaryinGroups(def As Definition, Optional change As Boolean = False, Optional NewValue As Boolean = False, Optional localdoc As Document = Nothing) As Boolean
        If def Is Nothing Then Return False
        Dim idef As InternalDefinition = TryCast(def, InternalDefinition)
        If idef Is Nothing Then Return False
        ' localdoc must be resolved here, before the transaction is built against it.
        setToMyActiveDocIfNothing(localdoc)

        If change = False Then
            Return idef.VariesAcrossGroups
        Else
            If idef.VariesAcrossGroups <> NewValue Then
                Dim t As Transaction = New Transaction(localdoc, "GroupVary")
                ' Inside a caller's open transaction no transaction is started, so the change
                ' joins the caller's and is neither committed nor rolled back here.
                If localdoc.IsModifiable = False Then t.Start()
                Try
                    idef.SetAllowVaryBetweenGroups(localdoc, NewValue)
                Catch ex As Exception
                    ' Only a transaction started here is rolled back; a caller's transaction is
                    ' left to the caller.
                    If t.HasStarted Then t.RollBack()
                    Return False
                End Try
                If t.HasStarted Then t.Commit()
                Return True
            Else
                Return False
            End If

        End If
    End Function
    ''' <summary>
    ''' Follows the same steps as the Definition overload, taking the definition from the
    ''' FamilyParameter.
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Function myChkSetCanVaryinGroups(ByRef fp As FamilyParameter, Optional change As Boolean = False, Optional NewValue As Boolean = False, Optional localdoc As Document = Nothing) As Boolean
        If fp Is Nothing Then Return False
        Dim idef As InternalDefinition = TryCast(fp.Definition, InternalDefinition)
        If idef Is Nothing Then Return False
        setToMyActiveDocIfNothing(localdoc)
        If change = False Then
            Return idef.VariesAcrossGroups
        Else
            If idef.VariesAcrossGroups <> NewValue Then
                Dim t As Transaction = New Transaction(localdoc, "GroupVary")
                If localdoc.IsModifiable = False Then t.Start()
                Try
                    idef.SetAllowVaryBetweenGroups(localdoc, NewValue)
                Catch ex As Exception
                    If t.HasStarted Then t.RollBack()
                    Return False
                End Try
                If t.HasStarted Then t.Commit()
                Return True
            Else
                Return False
            End If
        End If
    End Function
    ''' <summary>
    ''' Lets callers supply their own labels: True.myAsString("No", "Yes") gives "Yes".
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Function myAsString(val As Boolean, Optional falseStr As String = "False", Optional trueStr As String = "True") As String
        If val = True Then Return trueStr
        Return falseStr
    End Function
    ''' <summary>
    ''' A string shorter than len is returned unchanged. A string of length len or more is cut to
    ''' len characters and gets " ..." appended, so a 60-character string with the default len still
    ''' gains the suffix. A Nothing string throws.
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Function mySubString(str As String, Optional len As Integer = 60) As String
        If str.Length < len Then
            Return str
        Else
            Return str.Substring(0, len) & " ..."
        End If
    End Function
    ''' <summary>
    ''' Appends sep after every item, including the last, then hands the text and sep to trimEnd. An
    ''' empty list passes an empty string to trimEnd.
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Function myAsString(l As List(Of String), Optional sep As String = "/") As String
        myAsString = ""
        For Each s As String In l
            myAsString &= s & sep
        Next
        myAsString = trimEnd(myAsString, sep)
    End Function
    ''' <summary>
    ''' Revit sets GroupId on grouped elements; InvalidElementId means the element is not in a
    ''' group.
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Function myBelongsToGroup(e As Element) As Boolean
        If e.GroupId.Equals(ElementId.InvalidElementId) Then
            Return False
        Else
            Return True
        End If
    End Function
    ''' <summary>
    ''' Returns True for a few listed built-in parameters whatever their flag is, and otherwise
    ''' returns the definition's VariesAcrossGroups. The definition is narrowed by plain assignment,
    ''' so it must be an InternalDefinition; the Definition overload below uses TryCast instead.
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Function myChkParameterShouldVaryByGroup(fp As Parameter, Optional ByVal localdoc As Document = Nothing) As Boolean
        'This routine comes to the same conclusions as Shared Parameters and is there for superfluous
        'However if the checkbox is NOT ticked it does not mean the parameter should or should not vary
        'just that it CAN vary.
        'The conditions that stop it varying by group come from experience and analysis
        'if a parameter has custom formula connected with it.

        Dim idef As Autodesk.Revit.DB.InternalDefinition = fp.Definition
        setToMyActiveDocIfNothing(localdoc)

        If idef IsNot Nothing Then

            'cannot allow these to vary or Revit will have a fit
            If idef.BuiltInParameter = BuiltInParameter.ROOF_FASCIA_ANGLE Then Return True 'so makes no sense
            If idef.BuiltInParameter = BuiltInParameter.RBS_END_DIRECTION_PARAM Then Return True 'excusal
            If idef.BuiltInParameter = BuiltInParameter.ROOF_FASCIA_ANGLE Then Return True 'excusal


            Return idef.VariesAcrossGroups
        End If
        Return False
    End Function

    ''' <summary>
    ''' Uses the same plain narrowing assignment as above, then returns the definition's flag, or
    ''' False when there is no definition.
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Function myChkParameterCanVaryByGroup(fp As Autodesk.Revit.DB.Parameter, Optional ByVal localdoc As Document = Nothing) As Boolean
        Dim idef As Autodesk.Revit.DB.InternalDefinition = fp.Definition
        setToMyActiveDocIfNothing(localdoc)
        If idef IsNot Nothing Then
            Return idef.VariesAcrossGroups
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' TryCast makes a non-internal definition return False instead of throwing.
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Function myChkParameterCanVaryByGroup(ByRef def As Definition, Optional ByVal localdoc As Document = Nothing) As Boolean
        Dim idef As Autodesk.Revit.DB.InternalDefinition = TryCast(def, Autodesk.Revit.DB.InternalDefinition)
        setToMyActiveDocIfNothing(localdoc)
        If idef IsNot Nothing Then
            Return idef.VariesAcrossGroups
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Two walls count as equal when both types are curtain walls, they share one type id and the
    ''' same CURTAIN_WALL_SYSPANEL_BASICWALL value, and their grids have equal counts of mullions,
    ''' cells, panels, U lines and V lines. The double value is compared exactly, with no tolerance.
    ''' </summary>
    Public Function myCWEquals(cw1 As Wall, cw2 As Wall) As Boolean
        myCWEquals = False

        Dim cf1 As WallType = myGetElement(cw1.GetTypeId, Nothing)
        If cf1.Kind <> WallKind.Curtain Then Return False
        Dim cf2 As WallType = myGetElement(cw2.GetTypeId, Nothing)
        If cf2.Kind <> WallKind.Curtain Then Return False

        ' Both kinds are already known to be curtain, so a shared type id is enough to settle the
        ' type.
        If cf1.Id.IntegerValue <> cf2.Id.IntegerValue Then Return False
        If cw1.Parameter(BuiltInParameter.CURTAIN_WALL_SYSPANEL_BASICWALL).AsDouble <> cw2.Parameter(BuiltInParameter.CURTAIN_WALL_SYSPANEL_BASICWALL).AsDouble Then Return False

        Dim ct1 As CurtainGrid = cw1.CurtainGrid
        Dim ct2 As CurtainGrid = cw2.CurtainGrid

        'compare curtain grid
        If ct1.GetMullionIds.Count <> ct2.GetMullionIds.Count Then Return False
        ' Only counts are compared, so two grids with the same number of lines at different
        ' spacing still match.
        If ct1.GetCurtainCells.Count <> ct2.GetCurtainCells.Count Then Return False
        If ct1.GetPanelIds.Count <> ct2.GetPanelIds.Count Then Return False
        If ct1.NumULines <> ct2.NumULines Then Return False
        If ct1.NumVLines <> ct2.NumVLines Then Return False

        Return True
    End Function

    ''' <summary>
    ''' Each step shifts by 2PI, so the direction is kept. Example: 4.0 becomes 4.0 - 6.2832 =
    ''' -2.283. Values within 1e-8 of PI or -PI are left as they are.
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Function myDoubleasPIRounded(d As Double) As Double 'd must be in rads
        'returns between >-3.14 and <= +3.14
        While myGreaterThan(d, Math.PI)
            d -= Math.PI * 2
        End While
        ' This loop runs only for inputs below -PI; for example -4.0 becomes 2.283.
        While myLessThan(d, -Math.PI)
            d += Math.PI * 2
        End While

        Return d
    End Function
    ''' <summary>
    ''' Shifts by 2PI until the angle falls in range: 7.0 becomes 0.717 and -1.0 becomes 5.283.
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Function myPIZeroTo2PI(d As Double) As Double 'd must be in rads
        'returns between 0 and <2PI
        While myGreaterThan(d, Math.PI * 2)
            d -= Math.PI * 2
        End While
        While myLessThan(d, 0)
            d += Math.PI * 2
        End While

        Return d
    End Function
    ''' <summary>
    ''' Values within the accuracy count as equal, so this returns False: 1.000000001 is not greater
    ''' than 1.0.
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Function myGreaterThan(val1 As Double, val2 As Double, Optional accuracy As Double = 0.00000001) As Boolean

        If nearlyequals(val1, val2, accuracy) Then Return False
        Return val1 > val2

    End Function
    ''' <summary>
    ''' Near-equal values return True, so 0.999999999 counts as greater than or equal to 1.0.
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Function myGreaterThanEqualTo(val1 As Double, val2 As Double, Optional accuracy As Double = 0.00000001) As Boolean

        If nearlyequals(val1, val2, accuracy) Then Return True
        Return val1 > val2

    End Function
    ''' <summary>
    ''' Returns False for values within the accuracy of each other, like myGreaterThan.
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Function myLessThan(val1 As Double, val2 As Double, Optional accuracy As Double = 0.00000001) As Boolean

        If nearlyequals(val1, val2, accuracy) Then Return False
        Return val1 < val2

    End Function
    ''' <summary>
    ''' Near-equal values return True, mirroring myGreaterThanEqualTo.
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Function myLessThanEqualTo(val1 As Double, val2 As Double, Optional accuracy As Double = 0.00000001) As Boolean

        If nearlyequals(val1, val2, accuracy) Then Return True
        Return val1 < val2

    End Function


    ''' <summary>
    ''' Works only on templates; a non-template returns False and is left unchanged. Every template
    ''' parameter id except VIEW_DESCRIPTION goes to SetNonControlledTemplateParameterIds, which
    ''' releases those settings from template control so views using the template keep their own
    ''' values. A fixed list of line, datum, viewer and annotation categories is then hidden in the
    ''' template.
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Function mySetSimpleViewTemplateControls(vs As View) As Boolean

        If vs.IsTemplate = False Then Return False

        Dim myReturn As Boolean

        Dim allowedparas As List(Of ElementId) = vs.GetTemplateParameterIds
        Dim mySorted As SortedList(Of String, Integer) = New SortedList(Of String, Integer)
        Dim myEnabled As List(Of ElementId) = New List(Of ElementId)

        For Each id As ElementId In allowedparas

            Dim myName As String = Utils.getBuiltInParameterName(id.IntegerValue)
            If Not String.IsNullOrWhiteSpace(myName) Then
                mySorted.Add(myName, id.IntegerValue)
            End If

            ' The id's integer value is compared with the BuiltInParameter enum value directly.
            If id.IntegerValue <> BuiltInParameter.VIEW_DESCRIPTION Then
                myEnabled.Add(id)
            End If
        Next
        vs.SetNonControlledTemplateParameterIds(myEnabled)


        Dim myAllCatsInBuiltEnumThatMayBeOffAtTemplate As New List(Of Autodesk.Revit.DB.BuiltInCategory)
        myAllCatsInBuiltEnumThatMayBeOffAtTemplate.Add(Autodesk.Revit.DB.BuiltInCategory.OST_CLines)
        myAllCatsInBuiltEnumThatMayBeOffAtTemplate.Add(Autodesk.Revit.DB.BuiltInCategory.OST_InvisibleLines)
        myAllCatsInBuiltEnumThatMayBeOffAtTemplate.Add(Autodesk.Revit.DB.BuiltInCategory.OST_Levels)
        myAllCatsInBuiltEnumThatMayBeOffAtTemplate.Add(Autodesk.Revit.DB.BuiltInCategory.OST_Grids)
        myAllCatsInBuiltEnumThatMayBeOffAtTemplate.Add(Autodesk.Revit.DB.BuiltInCategory.OST_Lines)
        myAllCatsInBuiltEnumThatMayBeOffAtTemplate.Add(Autodesk.Revit.DB.BuiltInCategory.OST_SectionBox)
        myAllCatsInBuiltEnumThatMayBeOffAtTemplate.Add(Autodesk.Revit.DB.BuiltInCategory.OST_Viewers)
        myAllCatsInBuiltEnumThatMayBeOffAtTemplate.Add(Autodesk.Revit.DB.BuiltInCategory.OST_ReferenceViewerSheet)
        myAllCatsInBuiltEnumThatMayBeOffAtTemplate.Add(Autodesk.Revit.DB.BuiltInCategory.OST_ReferenceViewer)
        myAllCatsInBuiltEnumThatMayBeOffAtTemplate.Add(Autodesk.Revit.DB.BuiltInCategory.OST_VolumeOfInterest)
        myAllCatsInBuiltEnumThatMayBeOffAtTemplate.Add(Autodesk.Revit.DB.BuiltInCategory.OST_CropBoundary)
        myAllCatsInBuiltEnumThatMayBeOffAtTemplate.Add(Autodesk.Revit.DB.BuiltInCategory.OST_Cameras)
        myAllCatsInBuiltEnumThatMayBeOffAtTemplate.Add(Autodesk.Revit.DB.BuiltInCategory.OST_Keynote)

        For Each bictvt In myAllCatsInBuiltEnumThatMayBeOffAtTemplate
            Dim c As Category = Utils.getCatbyID(bictvt, Nothing)
            If c IsNot Nothing Then
                ' Checked first so that categories the template cannot control are skipped rather
                ' than set.
                If c.AllowsVisibilityControl(vs) Then

                    c.Visible(vs) = False
                End If
            End If
        Next

        Return True
    End Function
    ''' <summary>
    ''' Case-insensitive substring match over every BuiltInCategory value that resolves to a
    ''' category. An empty wild matches every resolved category. The doc argument is not passed on;
    ''' getCatbyID receives Nothing.
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Function mygetCats(doc As Document, wild As String) As List(Of Category)
        Dim myCollectedCats As List(Of Category) = New List(Of Category)

        For Each oo In System.Enum.GetValues(GetType(BuiltInCategory))
            Dim c As Category = Utils.getCatbyID(oo, Nothing)
            If c IsNot Nothing Then
                If c.Name.ToLower.Contains(wild.ToLower) Then
                    myCollectedCats.Add(c)
                End If
            End If
        Next
        Return myCollectedCats
    End Function

    ''' <summary>
    ''' Sets every resolvable category's visibility in vs to show. It skips categories the view
    ''' cannot hide or control, and those already in the wanted state. An exception on one category
    ''' is swallowed, so the loop continues with the rest.
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Function myRevealAllCats(vs As View, Optional show As Boolean = True)

        For Each oo In System.Enum.GetValues(GetType(BuiltInCategory))
            Dim c As Category = Utils.getCatbyID(oo, Nothing)
            If c IsNot Nothing Then

                If vs.CanCategoryBeHidden(c.Id) Then
                    If c.AllowsVisibilityControl(vs) Then
                        If c.Visible(vs) <> show Then
                            Try
                                c.Visible(vs) = show
                            Catch ex As Exception
                            End Try

                        End If
                    End If
                End If
            End If
        Next

    End Function

    ''' <summary>
    ''' Returns a SortedList keyed by the enum name, holding the category's display name, for each
    ''' category hidden in vs. The return type is Object because none is declared.
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Function myHiddenCats(vs As View)
        Dim myReturn As String() 'objecttype of categories user mighlt want to turn off insde revit
        Dim myCats As SortedList(Of String, String) = New SortedList(Of String, String)

        For Each oo As Autodesk.Revit.DB.BuiltInCategory In [Enum].GetValues(GetType(BuiltInCategory))
            Dim c As Category = Utils.getCatbyID(oo, Nothing)
            If c IsNot Nothing Then
                If c.AllowsVisibilityControl(vs) Then
                    If c.Visible(vs) = False Then
                        ' Enum.GetValues can return aliased members whose ToString gives the same
                        ' name, so the check stops SortedList.Add from throwing on a duplicate
                        ' key.
                        If myCats.ContainsKey(oo.ToString) Then

                        Else
                            myCats.Add(oo.ToString, c.Name)
                        End If
                    End If
                End If
            End If
        Next

        Return myCats
    End Function
    ''' <summary>
    ''' Clears the assigned template and returns True only when one was assigned.
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Function mySetViewTemplateToNothing(vs As View) As Boolean
        If vs Is Nothing Then Return False
        If vs.Parameter(BuiltInParameter.VIEW_TEMPLATE).AsElementId.IntegerValue <> ElementId.InvalidElementId.IntegerValue Then
            vs.Parameter(BuiltInParameter.VIEW_TEMPLATE).Set(ElementId.InvalidElementId)
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' A Nothing id means the template is cleared. The value is written, and True returned, only
    ''' when the new id differs from the current one, so repeat calls with the same template make no
    ''' change.
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Function mySetViewTemplate(vs As View, Optional ByVal id As Autodesk.Revit.DB.ElementId = Nothing) As Boolean
        If vs Is Nothing Then Return False
        If id Is Nothing Then id = ElementId.InvalidElementId

        If vs.Parameter(BuiltInParameter.VIEW_TEMPLATE).AsElementId.IntegerValue <> id.IntegerValue Then
            vs.Parameter(BuiltInParameter.VIEW_TEMPLATE).Set(id)
            Dim tempid As ElementId = vs.Parameter(BuiltInParameter.VIEW_TEMPLATE).AsElementId

            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Reads the function from the wall's type, because Function is stored on WallType, not on the
    ''' wall.
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Function myWallFunction(w As Wall) As WallFunction

        Dim wt As WallType = myGetElement(w.GetTypeId, Nothing)
        Return wt.Function
    End Function
    ''' <summary>
    ''' Applies the DEFAULT_VIEW_TEMPLATE of the view's ViewFamilyType. A template view returns True
    ''' untouched, and a family type with no default template returns False.
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Function myApplyViewTemplate(ByRef v As View) As Boolean 'Use this to Force View Viewtemplate to whatever is default for its Viewtype
        If v Is Nothing Then Return False
        If v.IsTemplate Then Return True

        Dim vft As ViewFamilyType = v.Document.GetElement(v.GetTypeId)

        Dim currvt As ElementId = vft.Parameter(BuiltInParameter.DEFAULT_VIEW_TEMPLATE).AsElementId

        If Not currvt.Equals(ElementId.InvalidElementId) Then
            Dim nt As Transaction = New Transaction(v.Document, "Apply View Template")
            ' A transaction is started only outside an open one, so the call also works inside a
            ' caller's transaction.
            If Not v.Document.IsModifiable Then nt.Start()
            v.Parameter(BuiltInParameter.VIEW_TEMPLATE).Set(currvt)
            If nt.HasStarted Then nt.Commit()

            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Placement is read from VIEWER_SHEET_NUMBER. A placed view returns True with retSheet and
    ''' retViewport filled. With removeFromSheet, the viewport is deleted and False is returned.
    ''' retDepViewOnSheet becomes True whenever the view has any dependent view, and only the first
    ''' dependent view is visited. Template views return True.
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Function myIsViewOnSheet(v As View, Optional removeFromSheet As Boolean = False, Optional ByRef retViewport As Viewport = Nothing, Optional ByRef retSheet As ViewSheet = Nothing, Optional ByRef retDepViewOnSheet As Boolean = False) As Boolean
        If v Is Nothing Then Return False
        If v.IsTemplate Then Return True 'if it can't be on a sheet I suppose
        Dim depViewNames As String = v.Parameter(BuiltInParameter.VIEWER_SHEET_NUMBER).AsString

        Dim depviews As List(Of ElementId) = v.GetDependentViewIds

        If depviews IsNot Nothing AndAlso depviews.Count > 0 Then
            For Each r In depviews 'Should only be ONE! we only deal with one child dep view in this program from RnS
                Dim myview As View = myGetElement(r, v.Document)
                Dim b1 As Boolean
                Dim vp1 As Viewport
                Dim vsh1 As ViewSheet
                Dim b2 As Boolean
                myIsViewOnSheet(myview, b1, vp1, vsh1, b2)
                retDepViewOnSheet = True
                Exit For
            Next

        End If


        ' Revit shows "---" for a view that is not placed on a sheet.
        If depViewNames = "---" Then
            Return False
        End If

        Dim vsh As ViewSheet = Utils.getSheetByNumber(depViewNames, Nothing, Nothing, True)

        retSheet = vsh

        If removeFromSheet = False Then
            retViewport = Utils.getViewViewportOnViewSheet(vsh, v.Id)
            Return True
        Else
            ' Only the viewport is deleted; the view itself stays in the model.
            v.Document.Delete(Utils.getViewViewportOnViewSheet(vsh, v.Id).Id)
            Return False
        End If


    End Function
    ''' <summary>
    ''' For odd rows, returns the entry one row above on the same page and column. Row 3 looks for
    ''' row 2, while row 0 and even rows such as 4 return Nothing.
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Function myGetPreviousViewport(nl As List(Of pageSorterClass), psc As pageSorterClass) As pageSorterClass
        If nl Is Nothing Then Return Nothing
        If psc Is Nothing Then Return Nothing
        If psc.Row = 0 Then Return Nothing
        Dim dummy As Integer = 0
        ' DivRem writes the remainder into dummy, and 1 marks an odd row.
        Math.DivRem(psc.Row, 2, dummy)
        If dummy = 1 Or psc.Row = 1 Then

            Dim myRow As Integer = psc.Row - 1
            For Each p As pageSorterClass In nl
                If p.Row = myRow And p.Page = psc.Page AndAlso p.Column = psc.Column Then
                    Return p
                End If
            Next
        End If

        Return Nothing
    End Function
    ''' <summary>
    ''' Only the Z values are used: True when rl lies between the two end heights, with the bounds
    ''' inclusive within 1e-8. Example: a line from Z 0 to Z 3 spans 3.000000001. A flat line spans
    ''' rl only when it sits at that level.
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Function myVerticalLineSpansRL(l As Line, rl As Double) As Boolean
        If l Is Nothing Then Return False
        Dim myZsb As Double = l.GetEndPoint(0).Z
        Dim myZse As Double = l.GetEndPoint(1).Z

        If nearlyequals(myZsb, myZse, 0.00000001) AndAlso
            nearlyequals(myZsb, rl, 0.00000001) Then Return True

        Dim myHigher As Double = Math.Max(myZsb, myZse)
        Dim myLower As Double = Math.Min(myZsb, myZse)
        If (myHigher >= rl OrElse nearlyequals(myHigher, rl, 0.00000001)) _
            AndAlso (myLower <= rl OrElse nearlyequals(myLower, rl, 0.00000001)) Then Return True

        Return False
    End Function
    ''' <summary>
    ''' A Nothing line counts as contained. A list line matches when its direction equals l's within
    ''' 0.001 and its Origin lies on segment l within 1e-8.
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Function myContainsLine(ll As List(Of Line), l As Line) As Boolean
        If l Is Nothing Then Return True
        If ll Is Nothing Then Return False
        If ll.Count = 0 Then Return False
        For Each m In ll
            If nearlyequals(m.Direction, l.Direction, 0.001, False, True, -1.0) AndAlso
            nearlyequals(XYZMath.DistToSegment(m.Origin, l), 0, 0.00000001) Then Return True
        Next
        Return False
    End Function
    ''' <summary>
    ''' Never returns Nothing; a Nothing or empty list gives an empty ReferenceArray, and order is
    ''' kept.
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Function myRefListasArray(l As List(Of Reference)) As ReferenceArray

        If l Is Nothing OrElse l.Count = 0 Then Return New ReferenceArray

        Dim ra As ReferenceArray = New ReferenceArray
        For Each r In l
            ra.Append(r)
        Next

        Return ra

    End Function
    ''' <summary>
    ''' A Nothing wall returns WallKind.Unknown. The type is looked up in the wall's own document,
    ''' while myWallFunction passes Nothing.
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Function myWallKind(w As Autodesk.Revit.DB.Wall) As Autodesk.Revit.DB.WallKind
        If w Is Nothing Then Return WallKind.Unknown
        Dim wType As WallType = myGetElement(w.GetTypeId, w.Document)
        Return wType.Kind
    End Function


End Module
