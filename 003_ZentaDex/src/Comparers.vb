' Supplies ordering, equality and pick-filter classes for Revit and Windows Forms code. The
' comparers rank files by creation time, Revit colors by their RGB values, family instances by
' where they sit along a given line, ray hits by distance, and list view rows by the text in one
' column. Each selection filter admits whole elements by a single test on category or location,
' and rejects every reference.
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI.Selection
Imports System.Windows.Forms

Public Class myFileComparer
    Implements IComparer(Of System.IO.FileInfo)
    ''' <summary>
    ''' Sorts oldest first, because CompareTo on CreationTime is negative when x was created
    ''' earlier.
    ''' </summary>
    Public Function Compare(ByVal x As System.IO.FileInfo, ByVal y As System.IO.FileInfo) As Integer Implements System.Collections.Generic.IComparer(Of System.IO.FileInfo).Compare
        Return x.CreationTime.CompareTo(y.CreationTime)
    End Function
End Class

Public Class myColorComparer
    Implements IEqualityComparer(Of Autodesk.Revit.DB.Color)
    Private xExt, yExt As String
    Private caseiComp As New CaseInsensitiveComparer()
    ''' <summary>
    ''' Two invalid colors count as equal, and a valid color never equals an invalid one. Only when
    ''' both are valid are red, green and blue compared, so two separate Color objects holding
    ''' (255,0,0) are equal.
    ''' </summary>
    Public Overloads Function Equals(ByVal x As Autodesk.Revit.DB.Color, ByVal y As Autodesk.Revit.DB.Color) As Boolean Implements System.Collections.Generic.IEqualityComparer(Of Autodesk.Revit.DB.Color).Equals
        If Not x.IsValid And Not y.IsValid Then Return True
        If Not x.IsValid Then Return False
        If Not y.IsValid Then Return False
        'check red, green, blue
        Return x.Red = y.Red And x.Green = y.Green And x.Blue = y.Blue
    End Function
    Public Overloads Function GetHashCode(ByVal obj As Autodesk.Revit.DB.Color) As Integer Implements System.Collections.Generic.IEqualityComparer(Of Autodesk.Revit.DB.Color).GetHashCode
    End Function
End Class
Friend Class listOfFamilyInstanceComparerInDirection
    Implements Collections.Generic.IComparer(Of FamilyInstance)
    Private pLine As Line = Nothing
    Private pDir As XYZ = Nothing
    Private oPt As XYZ = Nothing
    Private ePt As XYZ = Nothing

    ''' <summary>
    ''' Caches the line's direction and both end points, but Compare reads only the direction.
    ''' </summary>
    Public Sub New(ByVal line As Line)
        pLine = line
        pDir = line.Direction
        oPt = line.GetEndPoint(0)
        ePt = line.GetEndPoint(1)
    End Sub
    ' the line itself should have been ordered 3Sep13 so that it goes in the direction wanted.
    Public Function Compare(ByVal x As FamilyInstance, ByVal y As FamilyInstance) As Integer Implements Collections.Generic.IComparer(Of FamilyInstance).Compare
        ' A null x compares equal to anything, and a null y sorts after x.
        If x Is Nothing Then Return 0
        If y Is Nothing Then Return -1

        ' Each instance must have a point location. The two opposite unit vectors between the
        ' points are each measured against the line direction with FindDistance, and the instance
        ' whose vector gives the larger value sorts first.
        Dim lpX As LocationPoint = x.Location
        Dim lpY As LocationPoint = y.Location
        Dim ptX As XYZ = lpX.Point
        Dim ptY As XYZ = lpY.Point
        Dim vxX As XYZ = ptX.Subtract(ptY).Normalize
        Dim vxY As XYZ = ptY.Subtract(ptX).Normalize

        Dim dx As Double = FindDistance(vxX, pDir)
        Dim dy As Double = FindDistance(vxY, pDir)
        If dx > dy Then

            Return -1
        ElseIf dx < dy Then
            Return 1
        Else
            Return 0
        End If
    End Function
End Class

Class ListOfReferenceWithContextComparer
    Implements Collections.Generic.IComparer(Of ReferenceWithContext)

    ''' <summary>
    ''' Orders hits by ascending Proximity, so the nearest one along the ray comes first, and equal
    ''' distances return 0.
    ''' </summary>
    Public Function Compare(ByVal x As ReferenceWithContext, ByVal y As ReferenceWithContext) As Integer Implements Collections.Generic.IComparer(Of ReferenceWithContext).Compare

        Dim dx As Double = x.Proximity
        Dim dy As Double = y.Proximity

        If dx < dy Then

            Return -1
        ElseIf dx > dy Then
            Return 1
        Else
            Return 0
        End If
    End Function
End Class
Class ListViewItemComparer
    Implements IComparer
    ''' <summary>
    ''' rev is Shared, so the last constructor given a ReverseOrder argument sets the direction for
    ''' every instance. The parameterless constructor leaves rev as it was.
    ''' </summary>
    Private col As Integer = 0
    Public Shared rev As Boolean

    Public Sub New()
        col = 0
    End Sub

    Public Sub New(ByVal column As Integer, Optional ByVal ReverseOrder As Boolean = False)
        col = column
        rev = ReverseOrder
    End Sub

    ''' <summary>
    ''' String.Compare is culture-aware and case-sensitive, and swapping the operands reverses the
    ''' order. Numbers compare as text, so "10" sorts before "9".
    ''' </summary>
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
        Dim toret As Integer = -1
        If rev = False Then
            toret = String.Compare(CType(x, ListViewItem).SubItems(col).Text, CType(y, ListViewItem).SubItems(col).Text)
        Else
            toret = String.Compare(CType(y, ListViewItem).SubItems(col).Text, CType(x, ListViewItem).SubItems(col).Text)
        End If
        Return toret
    End Function

End Class

#Region "selection filters"
Public Class CuttableSelectionFilter
    Implements ISelectionFilter
    Public Function AllowElement(ByVal element As Element) As Boolean _
        Implements ISelectionFilter.AllowElement

        ' Elements without a category are rejected first so IsCuttable is never read on Nothing.
        If element.Category Is Nothing Then Return False
        If element.Category.IsCuttable Then Return True
        Return False
    End Function 'AllowElement

    Public Function AllowReference(ByVal refer As Reference, _
      ByVal point As XYZ) As Boolean _
    Implements ISelectionFilter.AllowReference
        Return False
    End Function
End Class
Public Class viewSpecificSelectionFilter
    Implements Autodesk.Revit.UI.Selection.ISelectionFilter
    Public Function AllowElement(ByVal element As Autodesk.Revit.DB.Element) As Boolean Implements Autodesk.Revit.UI.Selection.ISelectionFilter.allowElement
        ' An owner view id of -1 means the element belongs to no single view, so only
        ' view-specific elements pass.
        If element.OwnerViewId.IntegerValue <> -1 Then
            Return True
        Else
            Return False
        End If
    End Function
    Public Function AllowReference(ByVal refer As Autodesk.Revit.DB.Reference, ByVal point As Autodesk.Revit.DB.XYZ) As Boolean Implements Autodesk.Revit.UI.Selection.ISelectionFilter.allowReference
        Return False
    End Function
End Class
Public Class curveSelectionFilter
    Implements ISelectionFilter
    Public Function AllowElement(ByVal element As Element) As Boolean _
        Implements ISelectionFilter.AllowElement
        ' Admits any element located by a curve, such as a wall, whatever its category.
        If TypeOf element.Location Is LocationCurve Then Return True
        Return False
    End Function 'AllowElement

    Public Function AllowReference(ByVal refer As Reference, _
      ByVal point As XYZ) As Boolean _
    Implements ISelectionFilter.AllowReference
        Return False
    End Function
End Class

Public Class modelLineSelectionFilter
    Implements ISelectionFilter
    Public Function AllowElement(ByVal element As Element) As Boolean _
        Implements ISelectionFilter.AllowElement
        If element.Category Is Nothing Then Return False
        ' The name must match exactly, so this depends on the category being called "Lines" in the
        ' running Revit language.
        If element.Category.Name = "Lines" Then Return True
        Return False
    End Function
    Public Function AllowReference(ByVal refer As Reference, _
      ByVal point As XYZ) As Boolean _
    Implements ISelectionFilter.AllowReference
        Return False
    End Function
End Class
Public Class anyLineSelectionFilter
    Implements ISelectionFilter
    Public Function AllowElement(ByVal element As Element) As Boolean _
       Implements ISelectionFilter.AllowElement
        If element.Category Is Nothing Then Return False
        ' Lower-casing first makes the match ignore case, so "Lines" passes, as does any other
        ' category whose name contains "line".
        If element.Category.Name.ToLower.Contains("line") Then Return True
        Return False
    End Function
    Public Function AllowReference(ByVal refer As Reference, _
      ByVal point As XYZ) As Boolean _
    Implements ISelectionFilter.AllowReference
        Return False
    End Function
End Class


#End Region
