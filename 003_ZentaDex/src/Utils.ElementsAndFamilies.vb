' Shared Utils helpers that query a Revit document for dimension styles, DWG and DXF export setup
' names, elements under a point, elements and types by name, elevation markers and families.
' Several use MYactiveDoc.doc when no document is passed, and some always use it.
' getElementAtPoint casts vertical rays up and down from a point and keeps hits within a radius.
' It then compares them with a passed element, and on each failed pass it merges more references
' from getRefElementsAtPoint, for up to four passes. The helpers share no state apart from the
' active document.
#Region "Imports"

Imports System.Runtime.InteropServices
Imports System.Xml
Imports Autodesk.Revit
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports Microsoft.VisualBasic.ApplicationServices
#End Region

Partial Public Class Utils
#Region "ExportManager"
#End Region ' End Export Manager
#Region "General functions"
    ''' <summary>
    ''' Returns the dimension types whose StyleType equals dimStyleType. An omitted dimStyleType is
    ''' the enum's zero value, so it selects that kind rather than turning the filter off. With no
    ''' name, every type of that kind is returned; otherwise only those whose name contains the
    ''' text, case-sensitively.
    ''' </summary>
    Public Shared Function getDimStyles(Optional dimStyleType As DimensionStyleType = Nothing, Optional doc As Document = Nothing, Optional name As String = Nothing) As List(Of DimensionType)
        If IsNothing(doc) Then doc = MYactiveDoc.doc

        Dim collector As FilteredElementCollector = New FilteredElementCollector(doc).OfClass(GetType(DimensionType)).WhereElementIsElementType()
        ' The query is deferred and runs again on each ToList, Any and First below. TryCast cannot
        ' fail, because the collector already holds only DimensionType elements.
        Dim res As IEnumerable(Of DimensionType) = (From elem In collector Let vftype = TryCast(elem, DimensionType) Where vftype.StyleType = dimStyleType Select vftype)

        If name Is Nothing Then Return res.ToList

        Dim ret As New List(Of DimensionType)
        For Each d In (From r In res Where r.Name.Contains(name))
            ret.Add(d)
        Next
        ' If no style name contains the text, the first style of the requested kind is returned,
        ' so the list holds that one entry whenever a style of that kind exists.
        If ret.Count = 0 AndAlso res.Any Then ret.Add(res.First)
        Return ret
    End Function
    ''' <summary>
    ''' Family documents get an empty list. Otherwise the document's predefined DWG export setup
    ''' names are copied into a new list and sorted with the default string comparison.
    ''' </summary>
    Public Shared Function getDWGExportNames(doc As Document) As List(Of String)
        If doc.IsFamilyDocument Then Return New List(Of String)
        Dim setups As List(Of String) = Nothing
        setups = DWGExportOptions.GetPredefinedSetupNames(doc)
        Dim ret As New List(Of String)
        For Each s In setups
            ret.Add(s)
        Next
        Call ret.Sort()
        Return ret
    End Function
    ''' <summary>
    ''' Same as getDWGExportNames, but for predefined DXF export setups.
    ''' </summary>
    Public Shared Function getDXFExportNames(doc As Document) As List(Of String)
        If doc.IsFamilyDocument Then Return New List(Of String)
        Dim setups As List(Of String) = Nothing
        setups = DXFExportOptions.GetPredefinedSetupNames(doc)
        Dim ret As New List(Of String)
        For Each s In setups
            ret.Add(s)
        Next
        Call ret.Sort()
        Return ret
    End Function
    ''' <summary>
    ''' passedElement must be set, since its GetType is read on every candidate. nestedEl receives
    ''' the matched hit even when the function returns that hit's host. excludeEl lets a caller skip
    ''' one known element.
    ''' </summary>
    Public Shared Function getElementAtPoint(view As View, point As XYZ, Optional searchRadius As Double = 1, Optional passedElement As Element = Nothing, Optional ByRef nestedEl As Element = Nothing, Optional excludeEl As Element = Nothing) As Element
        Dim refIntersector As New ReferenceIntersector(view)
        ' Direction (0,0,1) casts upward, despite the variable name. The downward hits are
        ' appended to this same list, so one list holds both directions.
        Dim refWithContextArrayBelow As IList(Of ReferenceWithContext) = refIntersector.Find(point, New XYZ(0, 0, 1))
        Dim refWithContextArrayAbove = refIntersector.Find(point, New XYZ(0, 0, -1))
        For Each r As ReferenceWithContext In refWithContextArrayAbove
            Call refWithContextArrayBelow.Add(r)
        Next

        Dim cnt As Integer = 0

        Dim elements As IList(Of Element) = New List(Of Element)

        ' Proximity is the distance from the point to the hit, in Revit internal units. With the
        ' default searchRadius of 1, a hit 1.5 away is skipped. Elements are looked up in the
        ' active document, not in view.Document.
        For a = 0 To refWithContextArrayBelow.Count - 1
            Dim r As ReferenceWithContext = refWithContextArrayBelow(a)
            If r.Proximity > searchRadius Then Continue For
            Dim reference As Reference = r.GetReference()
            elements.Add(MYactiveDoc.doc.GetElement(reference.ElementId))
        Next

        ' Runs at most four passes. Each pass that finds no match merges the references from
        ' getRefElementsAtPoint (called with 2) and clears the candidates, so the next pass
        ' rebuilds them from the enlarged list.
        While cnt < 4
            If elements.Count = 0 Then
                For a = 0 To refWithContextArrayBelow.Count - 1
                    Dim r As ReferenceWithContext = refWithContextArrayBelow(a)
                    If r.Proximity > searchRadius Then Continue For
                    Dim reference As Reference = r.GetReference()
                    elements.Add(MYactiveDoc.doc.GetElement(reference.ElementId))
                Next
            End If
            ' -1 is the invalid element id value, so no real element is excluded when excludeEl is
            ' Nothing.
            Dim excludeID As Integer = -1
            If Not excludeEl Is Nothing Then excludeID = excludeEl.Id.IntegerValue
            For Each element In elements
                Select Case passedElement.GetType
                    ' A family type matches an instance only if the hit's runtime type is exactly
                    ' FamilyInstance and both the type name and the family name agree.
                    Case GetType(FamilySymbol)
                        Dim passedFamSymbol As FamilySymbol = passedElement
                        If element.GetType = GetType(FamilyInstance) Then
                            Dim fInst As FamilyInstance = element
                            If passedFamSymbol.Name = fInst.Symbol.Name And passedFamSymbol.Family.Name = fInst.Symbol.Family.Name AndAlso element.Id.IntegerValue <> excludeID Then
                                nestedEl = element
                                Return element
                            Else
                                Dim catName As String = element.Category.Name
                                Select Case catName
                                    Case getCat("Doors", "", Nothing, BuiltInCategory.INVALID).Name
                                    Case Else
                                End Select
                            End If
                        End If
                    ' For any other passed element, the match is on the same category name and the
                    ' same element name.
                    Case Else
                        Dim elementType As ElementType = TryCast(passedElement, ElementType)
                        If Not passedElement.Category Is Nothing Then
                            If passedElement.Category.Name = element.Category.Name And passedElement.Name = element.Name Then
                                ' If the hit is a FamilyInstance, its host is returned. Otherwise
                                ' the implicit cast throws, the catch swallows the exception, and
                                ' the hit itself is returned below.
                                Try
                                    If element.Id.IntegerValue <> excludeID Then
                                        Dim fi As FamilyInstance = element
                                        nestedEl = element
                                        Return fi.Host
                                    End If
                                Catch ex As Exception
                                End Try
                                If element.Id.IntegerValue <> excludeID Then
                                    nestedEl = element
                                    Return element
                                End If
                            End If
                        Else
                            ' A passed element with no category is matched by comparing its own
                            ' name with the hit's category name.
                            If passedElement.Name = element.Category.Name AndAlso element.Id.IntegerValue <> excludeID Then
                                nestedEl = element
                                Return element
                            End If
                        End If
                End Select
            Next
            refWithContextArrayBelow = joinRefWithcontextArrays(refWithContextArrayBelow, getRefElementsAtPoint(point, view, 2))
            cnt = cnt + 1
            elements.Clear()
        End While
        ' Reached only after four passes found nothing. The failure is logged with the passed
        ' element's name.
        Call writelog("Not able to process " & passedElement.Name, "", False, False, False, False, False, False)
        Return Nothing
    End Function
    ''' <summary>
    ''' A single pass with no exclusion and no widening. For a MullionType or PanelType it returns
    ''' the first curtain wall hit within the radius, whichever curtain wall that is.
    ''' </summary>
    Public Shared Function getElementAtPointold(view As View, point As XYZ, Optional searchRadius As Double = 1, Optional element As Element = Nothing) As Element
        Dim refIntersector As New ReferenceIntersector(view)
        Dim refWithContextArrayBelow As IList(Of ReferenceWithContext) = refIntersector.Find(point, New XYZ(0, 0, 1))
        Dim refWithContextArrayAbove = refIntersector.Find(point, New XYZ(0, 0, -1))
        For Each r As ReferenceWithContext In refWithContextArrayAbove
            Call refWithContextArrayBelow.Add(r)
        Next
        For x = 0 To refWithContextArrayBelow.Count - 1
            Dim r As ReferenceWithContext = refWithContextArrayBelow(x)
            If r.Proximity > searchRadius Then Continue For
            Dim reference As Reference = r.GetReference()
            Dim theElement As Element = MYactiveDoc.doc.GetElement(reference.ElementId)
            Select Case element.GetType
                Case GetType(FamilySymbol)
                    Dim elementType As FamilySymbol = element
                    If theElement.GetType = GetType(FamilyInstance) Then
                        Dim fInst As FamilyInstance = theElement
                        If elementType.Name = fInst.Symbol.Name And elementType.Family.Name = fInst.Symbol.Family.Name Then
                            Return theElement
                        Else
                            Dim catName As String = theElement.Category.Name
                            Select Case catName
                                Case getCat("Doors", "", Nothing, BuiltInCategory.INVALID).Name
                                Case Else
                            End Select
                        End If
                    End If
                Case GetType(MullionType), GetType(PanelType)
                    If theElement.GetType = GetType(Wall) Then
                        If CType(theElement, Wall).WallType.Kind = WallKind.Curtain Then
                            Return theElement
                        End If
                    End If
            End Select
        Next
        Call writelog("Not able to process " & element.Name, "", False, False, False, False, False, False)
        Return Nothing
    End Function
    ''' <summary>
    ''' Matches non-type elements of the active document whose Name equals name exactly, including
    ''' case.
    ''' </summary>
    Public Shared Function getElementsbyName(ByVal name As String) As List(Of Element)
        Dim linq = From element In CType(New FilteredElementCollector(MYactiveDoc.doc).WhereElementIsNotElementType().ToElements(), List(Of Element)).Where(Function(element) element.Name.Equals(name))
        Dim elements As New List(Of Element)
        For Each e As Element In linq
            Call elements.Add(e)
        Next
        Return elements
    End Function
    ''' <summary>
    ''' Copies the current selection of the UI document into an ElementSet, in selection order.
    ''' </summary>
    Public Shared Function getElementSet(doc As UIDocument) As ElementSet
        Dim elemset As New ElementSet
        For Each elemid As ElementId In doc.Selection.GetElementIds
            Call elemset.Insert(doc.Document.GetElement(elemid))
        Next
        Return elemset
    End Function
    ''' <summary>
    ''' Returns the first element type whose name equals the unquoted typeName, ignoring case, and
    ''' whose runtime class name contains elemType. For example, "WallType" matches a WallType of
    ''' that name.
    ''' </summary>
    Public Shared Function getElementTypebyName(ByVal typeName As String, ByVal elemType As String) As ElementType
        Dim elemTypes As List(Of Element) = (New FilteredElementCollector(MYactiveDoc.doc).WhereElementIsElementType().ToElements())

        If elemTypes.Count = 0 Then Return Nothing
        For Each e As Element In elemTypes
            If e.Name.ToLower.Equals(stripQuote(typeName).ToLower) AndAlso e.GetType.Name.ToString.Contains(elemType) Then Return CType(e, ElementType)
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Looks only at view-specific elements owned by the view and returns the first one named
    ''' "ExtentElem". The crop box corners are only printed to debug output.
    ''' </summary>
    Public Shared Function getElevationExtent(ByVal view As View) As Element
        Dim elemsFC As FilteredElementCollector = (New FilteredElementCollector(MYactiveDoc.doc))
        Dim ElemFilter As ElementOwnerViewFilter = New ElementOwnerViewFilter(view.Id)
        Dim elems As IList(Of Element) = elemsFC.WherePasses(ElemFilter).ToElements()
        Debug.Print(view.Name & vbCrLf & strXYZ(view.CropBox.Max, False, ",", True) & " : " & strXYZ(view.CropBox.Min, False, ",", True))

        Dim elemIDs As List(Of ElementId) = New List(Of ElementId)

        For Each e As Element In elems
            If e.Name = "ExtentElem" Then Return e
        Next

        Return Nothing

    End Function
    ''' <summary>
    ''' Scans every elevation marker in the view's document. An invalid or missing view gives
    ''' Nothing at once.
    ''' </summary>
    Public Shared Function getElevationMarker(elev As ViewSection) As ElevationMarker
        If elev Is Nothing OrElse elev.IsValidObject = False Then Return Nothing

        Dim Filter As ElementClassFilter = New ElementClassFilter(GetType(ElevationMarker))

        Dim Collector As FilteredElementCollector = New FilteredElementCollector(elev.Document)
        Collector.WherePasses(Filter)

        Dim it As FilteredElementIterator = Collector.GetElementIterator()

        it.Reset()

        it.Reset()

        While it.MoveNext
            Dim elevMarker As ElevationMarker = TryCast(it.Current, ElevationMarker)

            If elevMarker IsNot Nothing AndAlso elevMarker.HasElevations Then

                Dim i As Integer = 0

                ' Checks the marker's four view slots, indices 0 to 3.
                Do Until i > 3

                    ' An index that is not available already holds a view, so only those slots
                    ' have a view id worth comparing. An exception from GetViewId is ignored and
                    ' the next slot is tried.
                    If elevMarker.IsAvailableIndex(i) = False Then
                        Try
                            If elevMarker.GetViewId(i) = elev.Id Then
                                Return elevMarker
                            End If

                        Catch ex As Exception

                        End Try
                    End If
                    i = i + 1
                Loop
            End If

        End While

        Return Nothing

    End Function
    ''' <summary>
    ''' Builds a box from two crop-box corners at local Z 0, transformed to model coordinates. Min
    ''' uses (Max.X, Min.Y) and Max uses (Min.X, Max.Y). For example, a crop box from (0,0,-5) to
    ''' (10,4,0) gives the local points (10,0,0) and (0,4,0) before the transform.
    ''' </summary>
    Public Shared Function getElevSectViewPlane(v As View) As BoundingBoxXYZ
        If v Is Nothing Then Return Nothing
        Dim ecentre As XYZ = v.CropBox.Transform.OfPoint(v.CropBox.Max + v.CropBox.Min) / 2
        Dim emin As XYZ = v.CropBox.Transform.OfPoint(v.CropBox.Min)
        Dim emax As XYZ = v.CropBox.Transform.OfPoint(v.CropBox.Max)
        Dim emin1 As XYZ = v.CropBox.Transform.OfPoint(New XYZ(v.CropBox.Max.X, v.CropBox.Min.Y, 0))
        Dim emax1 As XYZ = v.CropBox.Transform.OfPoint(New XYZ(v.CropBox.Min.X, v.CropBox.Max.Y, 0))
        Dim bb As New BoundingBoxXYZ With {.Min = emin1, .Max = emax1}
        Return bb
    End Function
    ''' <summary>
    ''' obj must be an enum value. Returns the value of the member whose name equals valueStr
    ''' exactly. For an unknown name the loop never assigns value, so 0 is returned.
    ''' </summary>
    Public Shared Function getEnumVal(obj As Object, valueStr As String) As Integer
        Debug.Print(obj.GetType().ToString)

        Dim value As Integer
        Dim values As Integer() = [Enum].GetValues(obj.GetType())
        Dim names As String() = [Enum].GetNames(obj.GetType())
        For i As Integer = 0 To values.GetUpperBound(0)
            If names(i) = valueStr Then
                value = values(i)
                Exit For
            End If
        Next
        Return value
    End Function
    ''' <summary>
    ''' With ignoreTagFamilies, only families of model categories are kept, which drops annotation
    ''' families such as tags.
    ''' </summary>
    Public Shared Function getFamilies(doc As Document, Optional ignoreTagFamilies As Boolean = False) As List(Of Family)
        Dim filter As ElementClassFilter = New ElementClassFilter(GetType(Family))
        Dim collector As FilteredElementCollector = (New FilteredElementCollector(doc))
        collector.WherePasses(filter)
        Dim els As ICollection(Of Element) = collector.ToElements()
        Dim ret As New List(Of Family)
        For Each f As Family In els
            If ignoreTagFamilies Then
                If f.FamilyCategory.CategoryType = CategoryType.Model Then
                    ret.Add(f)
                End If
            Else
                ret.Add(f)
            End If

        Next
        Return ret
    End Function
    ''' <summary>
    ''' The category set is checked after the document default is applied. A Nothing set returns
    ''' Nothing rather than an empty list.
    ''' </summary>
    Public Shared Function getFamiliesOfCategories(cats As CategorySet, Optional localdoc As Document = Nothing) As List(Of Family)
        If localdoc Is Nothing Then localdoc = MYactiveDoc.doc
        If cats Is Nothing Then Return Nothing
        Dim tmpCollector As New List(Of Family)
        For Each tmpCat As Category In cats
            Dim Filter As ElementClassFilter = New ElementClassFilter(GetType(Family))
            Dim Collector As FilteredElementCollector = New FilteredElementCollector(localdoc)
            Dim ef As ICollection(Of Element) = Collector.WherePasses(Filter).ToElements()
            ' Each category runs a fresh collection of all families and keeps those whose category
            ' id matches when compared as strings.
            For Each f As Family In Collector
                If f.FamilyCategoryId.ToString.Equals(tmpCat.Id.ToString) Then
                    tmpCollector.Add(f)
                End If
            Next
        Next
        Return tmpCollector
    End Function
    ''' <summary>
    ''' For each nested instance (one with a SuperComponent), records the family id that
    ''' mySuperComponentFamilyID gives, once per id. retFams receives the matching elements in the
    ''' same order as the returned ids.
    ''' </summary>
    Public Shared Function getFamiliesWithNestedSharedFamilies(doc As Document, Optional ByRef retFams As List(Of Element) = Nothing) As List(Of ElementId)
        Dim fam As List(Of FamilyInstance) = getAllFamilyInstances(doc, Nothing, Nothing, Nothing)
        Dim list As New List(Of Autodesk.Revit.DB.Element)
        Dim ListID As New List(Of ElementId)
        For Each f As FamilyInstance In fam
            If Not f.SuperComponent Is Nothing Then
                Dim fId As Autodesk.Revit.DB.ElementId = f.mySuperComponentFamilyID
                If Not ListID.Contains(fId) Then
                    Call ListID.Add(fId)
                    Call list.Add(fId.myGetElement(Nothing))
                End If
            End If
        Next
        retFams = list
        Return ListID
    End Function
    ''' <summary>
    ''' Blank or whitespace names return Nothing. Otherwise the first family whose name matches,
    ''' ignoring case through ToLower, is returned.
    ''' </summary>
    Public Shared Function getFamilybyName(fName As String, Optional localDoc As Document = Nothing) As Family
        If localDoc Is Nothing Then localDoc = MYactiveDoc.doc
        If String.IsNullOrWhiteSpace(fName) Then Return Nothing
        Dim Filter As ElementClassFilter = New ElementClassFilter(GetType(Family))
        Dim Collector As FilteredElementCollector = New FilteredElementCollector(localDoc)
        Collector.WherePasses(Filter)

        Dim ef As ICollection(Of Element) = Collector.ToElements()

        For Each f As Family In ef
            If f.Name.ToLower = fName.ToLower Then Return f
        Next
        Return Nothing
    End Function
#End Region
End Class
