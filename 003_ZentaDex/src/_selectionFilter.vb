' Selection filters for Revit's interactive picking: each class implements ISelectionFilter, whose
' AllowElement is asked about each element under the cursor and whose AllowReference is asked
' about sub-element references such as faces or linked elements when the pick works on references.
' Most filters reject an element with no category first, then test the category by display name,
' by a fixed category id integer, or through the myCategoryasBuiltinCategory helper. A few hold
' state set in the constructor (a source element, a family name, a parameter name and value, an
' all-faces flag) that AllowElement reads on every call. AllowReference returns True where
' reference picks are wanted and False to block them.
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Selection

''' <summary>
''' Accepts elements whose category name contains "line" in any letter case, and also any
''' DatumPlane-derived element.
''' </summary>
Public Class anyCurveDatumSelectionFilter : Implements ISelectionFilter

    Public Function AllowElement(element As Element) As Boolean Implements ISelectionFilter.AllowElement
        If element.Category Is Nothing Then
            Return False
        End If

        ' Lower-casing makes the substring test case-insensitive; for example a category named
        ' "Lines" becomes "lines" and passes, and so does any other category whose name merely
        ' contains the substring.
        If element.Category.Name.ToLower.Contains("line") Then
            Return True
        ElseIf TypeOf element Is DatumPlane Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Returning False refuses every reference-based pick (face, edge, point or linked element), so
    ''' this filter works only for whole-element picks.
    ''' </summary>
    Public Function AllowReference(refer As Reference, point As XYZ) As Boolean Implements ISelectionFilter.AllowReference
        Return False
    End Function

End Class
''' <summary>
''' Same name test as the filter above, without the datum plane branch.
''' </summary>
Public Class anyCurveSelectionFilter : Implements ISelectionFilter

    Public Function AllowElement(element As Element) As Boolean Implements ISelectionFilter.AllowElement
        If element.Category Is Nothing Then
            Return False
        End If

        If element.Category.Name.ToLower.Contains("line") Then
            Return True
        Else
            Return False
        End If

    End Function

    Public Function AllowReference(refer As Reference, point As XYZ) As Boolean Implements ISelectionFilter.AllowReference
        Return False
    End Function

End Class
Public Class anyDatumPlaneFilter : Implements ISelectionFilter

    Public Function AllowElement(element As Element) As Boolean Implements ISelectionFilter.AllowElement
        If element.Category Is Nothing Then
            Return False
        End If

        ' The type test alone decides; the category check above only rejects elements with no
        ' category.
        If Not TypeOf element Is DatumPlane Then Return False

        Return True

    End Function

    Public Function AllowReference(refer As Reference, point As XYZ) As Boolean Implements ISelectionFilter.AllowReference
        Return False
    End Function

End Class
Public Class topoSelectionFilter : Implements ISelectionFilter

    Public Function AllowElement(element As Element) As Boolean Implements ISelectionFilter.AllowElement
        If element.Category Is Nothing Then
            Return False
        End If

        ' Exact, case-sensitive comparison with the category's display name.
        If element.Category.Name = "Topography" Then
            Return True
        Else
            Return False
        End If


    End Function

    Public Function AllowReference(refer As Reference, point As XYZ) As Boolean Implements ISelectionFilter.AllowReference
        Return False
    End Function

End Class
Public Class areaLinkSelectionFilter : Implements ISelectionFilter

    Public Function AllowElement(element As Element) As Boolean Implements ISelectionFilter.AllowElement
        If element.Category Is Nothing Then
            Return False
        End If

        ' The helper turns the category into a BuiltInCategory so the test below compares enum
        ' values instead of names.
        Dim cat As BuiltInCategory = element.Category.myCategoryasBuiltinCategory

        ' Link instances also pass, so a pick can land on a link as well as on an area in the host
        ' model.
        If cat = BuiltInCategory.OST_Areas Or cat = BuiltInCategory.OST_RvtLinks Then
            Return True
        Else
            Return False
        End If

    End Function

    Public Function AllowReference(refer As Reference, point As XYZ) As Boolean Implements ISelectionFilter.AllowReference
        Return False
    End Function

End Class
Public Class RoomLinkSelectionFilter : Implements ISelectionFilter

    Public Function AllowElement(element As Element) As Boolean Implements ISelectionFilter.AllowElement
        If element.Category Is Nothing Then
            Return False
        End If

        Dim cat As BuiltInCategory = element.Category.myCategoryasBuiltinCategory

        ' Same pattern as the area filter, with rooms instead of areas.
        If cat = BuiltInCategory.OST_Rooms Or cat = BuiltInCategory.OST_RvtLinks Then
            Return True
        Else
            Return False
        End If

    End Function

    Public Function AllowReference(refer As Reference, point As XYZ) As Boolean Implements ISelectionFilter.AllowReference
        Return False
    End Function

End Class
Public Class RoomSelectionFilter : Implements ISelectionFilter

    Public Function AllowElement(element As Element) As Boolean Implements ISelectionFilter.AllowElement
        If element.Category Is Nothing Then
            Return False
        End If

        ' Element picks are limited by display name, while AllowReference below accepts every
        ' reference without checking it.
        If element.Category.Name = "Rooms" Then
            Return True
        Else
            Return False
        End If


    End Function

    Public Function AllowReference(refer As Reference, point As XYZ) As Boolean Implements ISelectionFilter.AllowReference
        Return True
    End Function

End Class
''' <summary>
''' At the element stage only link instances pass; at the reference stage a reference passes only if
''' the element it resolves to is in the rooms category.
''' </summary>
Public Class RoomRefSelectionFilter : Implements ISelectionFilter

    Public Function AllowElement(element As Element) As Boolean Implements ISelectionFilter.AllowElement
        If element.Category Is Nothing Then
            Return False
        End If

        If element.Category.myCategoryasBuiltinCategory = BuiltInCategory.OST_RvtLinks Then
            Return True
        Else
            Return False
        End If

    End Function

    Public Function AllowReference(refer As Reference, point As XYZ) As Boolean Implements ISelectionFilter.AllowReference
        ' The reference is resolved through myGetElement with Nothing as its argument.
        Dim el As Element = refer.myGetElement(Nothing)

        ' When nothing is resolved the function ends without a Return, and VB then yields the
        ' default value False.
        If el IsNot Nothing Then
            Return el.Category.myCategoryasBuiltinCategory = BuiltInCategory.OST_Rooms
        End If

    End Function

End Class
''' <summary>
''' Same two-stage test as the room reference filter, accepting areas instead of rooms at the
''' reference stage.
''' </summary>
Public Class AreaRefSelectionFilter : Implements ISelectionFilter

    Public Function AllowElement(element As Element) As Boolean Implements ISelectionFilter.AllowElement
        If element.Category Is Nothing Then
            Return False
        End If

        If element.Category.myCategoryasBuiltinCategory = BuiltInCategory.OST_RvtLinks Then
            Return True
        Else
            Return False
        End If

    End Function

    Public Function AllowReference(refer As Reference, point As XYZ) As Boolean Implements ISelectionFilter.AllowReference
        Dim el As Element = refer.myGetElement(Nothing)

        If el IsNot Nothing Then
            Return el.Category.myCategoryasBuiltinCategory = BuiltInCategory.OST_Areas
        End If

    End Function

End Class
''' <summary>
''' Accepts elements that share the category of a source element given at construction, and
''' optionally its exact name as well.
''' </summary>
Public Class categorySelectionFilter : Implements ISelectionFilter

    ''' <summary>
    ''' Source element to match against; when it is Nothing every element passes.
    ''' </summary>
    Dim m_SourcElement As Element
    ''' <summary>
    ''' When True, the element's Name must equal the source's Name before categories are compared.
    ''' </summary>
    Dim m_MatchTypeName As Boolean

    Public Function AllowElement(element As Element) As Boolean Implements ISelectionFilter.AllowElement

        If m_SourcElement Is Nothing Then
            Return True
        End If

        ' The name test runs first, so a name mismatch rejects the element even when the
        ' categories match.
        If m_MatchTypeName AndAlso m_SourcElement.Name <> element.Name Then
            Return False
        End If

        ' Two elements without a category are treated as matching; if only one of them lacks a
        ' category they do not match.
        If element.Category Is Nothing And m_SourcElement.Category Is Nothing Then
            Return True
        Else
            If element.Category Is Nothing Or m_SourcElement.Category Is Nothing Then
                Return False
            Else
                ' Compares category ids as integers; for example, with a wall as the source a
                ' floor fails here because its category id differs from the wall's.
                If element.Category.Id.IntegerValue = m_SourcElement.Category.Id.IntegerValue Then
                    Return True
                Else
                    Return False
                End If
            End If
        End If

    End Function

    Public Function AllowReference(refer As Reference, point As XYZ) As Boolean Implements ISelectionFilter.AllowReference
        Return False
    End Function

    ''' <summary>
    ''' matchTypeName defaults to False, so by default only the category is compared.
    ''' </summary>
    Public Sub New(sourceElement As Element, Optional matchTypeName As Boolean = False)
        m_SourcElement = sourceElement
        m_MatchTypeName = matchTypeName
    End Sub

End Class
Public Class AreaSelectionFilter : Implements ISelectionFilter

    Public Function AllowElement(element As Element) As Boolean Implements ISelectionFilter.AllowElement
        If element.Category Is Nothing Then
            Return False
        End If

        ' Exact, case-sensitive match on the category's display name.
        If element.Category.Name = "Areas" Then
            Return True
        Else
            Return False
        End If

    End Function

    Public Function AllowReference(refer As Reference, point As XYZ) As Boolean Implements ISelectionFilter.AllowReference
        Return False
    End Function

End Class
Public Class viewPortSelectionFilter : Implements ISelectionFilter

    Public Function AllowElement(element As Element) As Boolean Implements ISelectionFilter.AllowElement
        If element.Category Is Nothing Then
            Return False
        End If

        ' Exact, case-sensitive match on the category's display name.
        If element.Category.Name = "Viewports" Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Function AllowReference(refer As Reference, point As XYZ) As Boolean Implements ISelectionFilter.AllowReference
        Return False
    End Function


End Class
Public Class TextNoteSelectionFilter : Implements ISelectionFilter

    Public Function AllowElement(element As Element) As Boolean Implements ISelectionFilter.AllowElement
        If element.Category Is Nothing Then
            Return False
        End If

        ' Exact, case-sensitive match on the category's display name.
        If element.Category.Name = "Text Notes" Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Function AllowReference(refer As Reference, point As XYZ) As Boolean Implements ISelectionFilter.AllowReference
        Return False
    End Function


End Class
Public Class dimensionSelectionFilter : Implements ISelectionFilter

    Public Function AllowElement(element As Element) As Boolean Implements ISelectionFilter.AllowElement
        If element.Category Is Nothing Then
            Return False
        End If

        ' Compares the category id with a fixed integer, so the result does not depend on the
        ' category's display name.
        If element.Category.Id.IntegerValue = -2000260 Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Function AllowReference(refer As Reference, point As XYZ) As Boolean Implements ISelectionFilter.AllowReference
        Return False
    End Function


End Class
Public Class dimensionLinearSelectionFilter : Implements ISelectionFilter

    Public Function AllowElement(element As Element) As Boolean Implements ISelectionFilter.AllowElement
        If element.Category Is Nothing Then
            Return False
        End If

        ' The same fixed category id as the dimension filter, followed by a style test.
        If element.Category.Id.IntegerValue = -2000260 Then
            ' After the category matches, the element is cast to Dimension and only dimensions
            ' whose type has the Linear style pass.
            If TryCast(element, Dimension).DimensionType.StyleType = DimensionStyleType.Linear Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    Public Function AllowReference(refer As Reference, point As XYZ) As Boolean Implements ISelectionFilter.AllowReference
        Return False
    End Function

End Class
Public Class ViewSelectionFilter : Implements ISelectionFilter

    Public Function AllowElement(elem As Element) As Boolean Implements ISelectionFilter.AllowElement
        If elem.Category Is Nothing Then
            Return False
        End If

        ' Exact, case-sensitive match on the category's display name.
        If elem.Category.Name = "Views" Then
            Return True
        Else
            Return False
        End If

    End Function

    Public Function AllowReference(reference As Reference, position As XYZ) As Boolean Implements ISelectionFilter.AllowReference
        Return False
    End Function

End Class
''' <summary>
''' Inverse filter: anything that derives from Instance, such as family and link instances, is
''' rejected, and everything else passes, including elements with no category.
''' </summary>
Public Class ignoreInsertsFilter : Implements ISelectionFilter

    Public Function AllowElement(elem As Element) As Boolean Implements ISelectionFilter.AllowElement

        If TypeOf elem Is Instance Then
            Return False
        Else
            Return True
        End If
    End Function

    Public Function AllowReference(reference As Reference, position As XYZ) As Boolean Implements ISelectionFilter.AllowReference
        ' Reference picks are never restricted by this filter.
        Return True
    End Function

End Class
Public Class DoorSelectionFilter : Implements ISelectionFilter

    Public Function AllowElement(elem As Element) As Boolean Implements ISelectionFilter.AllowElement
        If elem.Category Is Nothing Then
            Return False
        End If

        ' Exact, case-sensitive match on the category's display name.
        If elem.Category.Name = "Doors" Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Function AllowReference(reference As Reference, position As XYZ) As Boolean Implements ISelectionFilter.AllowReference
        Return False
    End Function


End Class
Public Class WindowSelectionFilter : Implements ISelectionFilter

    Public Function AllowElement(elem As Element) As Boolean Implements ISelectionFilter.AllowElement

        If elem.Category Is Nothing Then
            Return False
        End If

        ' Exact, case-sensitive match on the category's display name.
        If elem.Category.Name = "Windows" Then
            Return True
        Else
            Return False
        End If

    End Function

    Public Function AllowReference(reference As Reference, position As XYZ) As Boolean Implements ISelectionFilter.AllowReference
        Return False
    End Function

End Class
Public Class floorSelectionFilter : Implements ISelectionFilter

    Public Function AllowElement(element As Element) As Boolean Implements ISelectionFilter.AllowElement
        If element.Category Is Nothing Then
            Return False
        End If

        ' Fixed category id comparison; AllowReference below accepts every reference.
        If element.Category.Id.IntegerValue.Equals(-2000032) Then
            Return True
        Else
            Return False
        End If

    End Function

    Public Function AllowReference(refer As Reference, point As XYZ) As Boolean Implements ISelectionFilter.AllowReference
        Return True
    End Function

End Class
Public Class WallSelectionFilter : Implements ISelectionFilter

    Public Function AllowElement(element As Element) As Boolean Implements ISelectionFilter.AllowElement

        If element.Category Is Nothing Then
            Return False
        End If

        ' Link instances pass as well as walls, so a pick can reach walls inside a linked model.
        If element.Category.Name = "Walls" Or element.Category.Name = "RVT Links" Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Function AllowReference(refer As Reference, point As XYZ) As Boolean Implements ISelectionFilter.AllowReference
        Return True
    End Function

End Class
''' <summary>
''' Face picker: element picks allow walls and link instances, or any element that has a category
''' when mAllFaces is set, and reference picks allow only surface references.
''' </summary>
Public Class WallFaceSelectionFilter : Implements ISelectionFilter

    ''' <summary>
    ''' When True, the wall-only restriction is dropped at both the element stage and the
    ''' linked-reference stage.
    ''' </summary>
    Private mAllFaces As Boolean = False

    Public Function AllowElement(element As Element) As Boolean Implements ISelectionFilter.AllowElement

        If element.Category Is Nothing Then
            Return False
        End If

        If mAllFaces Then
            Return True
        ElseIf element.Category.myCategoryasBuiltinCategory = BuiltInCategory.OST_Walls Or element.Category.myCategoryasBuiltinCategory = BuiltInCategory.OST_RvtLinks Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Function AllowReference(refer As Reference, point As XYZ) As Boolean Implements ISelectionFilter.AllowReference

        ' Edges, points and other reference kinds are refused here, before any element is
        ' resolved.
        If refer.ElementReferenceType = ElementReferenceType.REFERENCE_TYPE_SURFACE Then
            ' A LinkedElementId other than -1 means the reference points into a linked document,
            ' so the element is resolved through myGetElement and tested for the wall category
            ' unless mAllFaces is set.
            If refer.LinkedElementId.IntegerValue <> -1 Then
                Dim el As Element = refer.myGetElement(Nothing)

                If mAllFaces Then
                    Return True
                ElseIf el.Category.myCategoryasBuiltinCategory = BuiltInCategory.OST_Walls Then
                    Return True
                Else
                    Return False
                End If
            Else
                ' For references in the host document only the geometry is checked: the referenced
                ' geometry object must be a Face, and neither the category nor mAllFaces is
                ' consulted.
                If DirectCast(refer.myGetElement(Nothing).GetGeometryObjectFromReference(refer), Face) IsNot Nothing Then
                    Return True
                Else
                    Return False
                End If
            End If
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' By default only walls are accepted.
    ''' </summary>
    Public Sub New(Optional allfaces As Boolean = False)
        mAllFaces = allfaces
    End Sub

End Class
''' <summary>
''' Accepts tags of any kind and family instances, and family instances only when their family name
''' equals the name given at construction, if one was given.
''' </summary>
Public Class FamilyInstanceandTagSelectionFilter : Implements ISelectionFilter

    ''' <summary>
    ''' The constructor overwrites this initial empty string, with Nothing when no name is passed.
    ''' </summary>
    Private mFamName As String = ""

    Public Function AllowElement(element As Element) As Boolean Implements ISelectionFilter.AllowElement

        If element.Category Is Nothing Then
            Return False
        End If

        Dim fi As FamilyInstance = TryCast(element, FamilyInstance)
        Dim tag As IndependentTag = TryCast(element, IndependentTag)

        ' Elements that are neither a family instance nor a tag are rejected.
        If fi Is Nothing AndAlso tag Is Nothing Then Return False
        ' Here the element must be a tag, so it passes without any family-name test.
        If fi Is Nothing Then Return True

        ' A Nothing, empty or blank name turns off the family filter, so any family instance
        ' passes.
        If String.IsNullOrWhiteSpace(mFamName) Then Return True

        ' myGetFamilyName is called with "NotSet" and False, and the result must equal the stored
        ' name exactly.
        If fi.myGetFamilyName("NotSet", False) = mFamName Then
            Return True
        Else
            Return False
        End If

    End Function

    Public Function AllowReference(refer As Reference, point As XYZ) As Boolean Implements ISelectionFilter.AllowReference
        Return True

    End Function

    Public Sub New(Optional famName As String = Nothing)
        mFamName = famName
    End Sub

End Class
Public Class FamilyInstanceSelectionFilter : Implements ISelectionFilter

    Private mFamName As String = ""

    ''' <summary>
    ''' Same family-name rule as the filter above, but tags are rejected because only FamilyInstance
    ''' casts pass.
    ''' </summary>
    Public Function AllowElement(element As Element) As Boolean Implements ISelectionFilter.AllowElement

        If element.Category Is Nothing Then
            Return False
        End If

        Dim fi As FamilyInstance = TryCast(element, FamilyInstance)
        If fi Is Nothing Then Return False

        If String.IsNullOrWhiteSpace(mFamName) Then Return True

        If fi.myGetFamilyName("NotSet", False) = mFamName Then
            Return True
        Else
            Return False
        End If

    End Function

    Public Function AllowReference(refer As Reference, point As XYZ) As Boolean Implements ISelectionFilter.AllowReference
        Return True

    End Function

    Public Sub New(Optional famName As String = Nothing)
        mFamName = famName
    End Sub

End Class
Public Class AnnotationSymbolSelectionFilter : Implements ISelectionFilter

    Public Function AllowElement(element As Element) As Boolean Implements ISelectionFilter.AllowElement

        If element.Category Is Nothing Then
            Return False
        End If

        ' Compares the runtime type name as a string, so only elements whose class is named
        ' exactly "AnnotationSymbol" pass.
        If element.GetType.Name = "AnnotationSymbol" Then
            Return True
        Else
            Return False
        End If

    End Function

    Public Function AllowReference(refer As Reference, point As XYZ) As Boolean Implements ISelectionFilter.AllowReference
        Return False
    End Function

End Class
Public Class elevationPointerSelectionFilter : Implements ISelectionFilter

    Public Function AllowElement(element As Element) As Boolean Implements ISelectionFilter.AllowElement
        If element.Category Is Nothing Then
            Return False
        End If

        ' Fixed category id comparison, returned directly as the result.
        Return element.Category.Id.IntegerValue.Equals(-2000278)
    End Function

    Public Function AllowReference(refer As Reference, point As XYZ) As Boolean Implements ISelectionFilter.AllowReference
        Return False
    End Function

End Class
Public Class hostobjectSelectionFilter : Implements ISelectionFilter

    Public Function AllowElement(element As Element) As Boolean Implements ISelectionFilter.AllowElement
        ' No category check here; any HostObject subclass passes, including elements with no
        ' category.
        If TypeOf element Is HostObject Then
            Return True
        Else
            Return False
        End If

    End Function

    Public Function AllowReference(refer As Reference, point As XYZ) As Boolean Implements ISelectionFilter.AllowReference
        Return True
    End Function

End Class
''' <summary>
''' Accepts elements that carry a parameter with a given name whose integer value equals a given
''' number.
''' </summary>
Public Class elementParameterValueSelectionFilter : Implements ISelectionFilter

    Private mParName As String = ""
    Private mParValue As Integer = -1

    Public Function AllowElement(element As Element) As Boolean Implements ISelectionFilter.AllowElement
        ' GetParameters returns every parameter with this name, and there can be more than one.
        Dim pars = element.GetParameters(mParName)
        ' An element without a parameter of that name is rejected; for example, with value 1, an
        ' element whose first matching parameter holds 1 passes and one holding 0 fails.
        If pars.Count > 0 Then
            ' Each element is read through its own first parameter of that name; only the
            ' integer value is compared with mParValue.
            If pars.First.AsInteger = mParValue Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    Public Function AllowReference(refer As Reference, point As XYZ) As Boolean Implements ISelectionFilter.AllowReference
        Return False
    End Function

    ''' <summary>
    ''' Both values are required, so the name and value are fixed for the filter's lifetime.
    ''' </summary>
    Public Sub New(parName As String, parValue As Integer)
        mParName = parName
        mParValue = parValue
    End Sub

End Class
''' <summary>
''' Accepts every element but refuses every reference, so it allows only whole-element picks.
''' </summary>
Public Class elementSelectionFilter : Implements ISelectionFilter


    Public Function AllowElement(element As Element) As Boolean Implements ISelectionFilter.AllowElement
        Return True
    End Function

    Public Function AllowReference(refer As Reference, point As XYZ) As Boolean Implements ISelectionFilter.AllowReference
        Return False
    End Function

End Class
