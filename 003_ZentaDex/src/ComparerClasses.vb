' Supplies the ordering and equality rules used to sort and match Revit elements, views, rooms,
' families, materials, parameters, files and points. Most name comparers first pass each name
' through myPadAllNums(16) and then compare it case-insensitively, so the sort order follows the
' padded form rather than the raw text. Only myXYZSorter keeps state: the line it orders points
' along, which it receives when it is built.
Imports Autodesk.Revit.DB
Imports ZentaDex.ExtensionsModule

Friend Class elementIDComparer
    Implements IEqualityComparer(Of ElementId)
    ''' <summary>
    ''' Two ids match when their integer values match, whatever the object identity.
    ''' </summary>
    Public Overloads Function Equals(x As ElementId, y As ElementId) As Boolean _
        Implements IEqualityComparer(Of ElementId).Equals
        Return x.IntegerValue = y.IntegerValue
    End Function

    ''' <summary>
    ''' The body is empty, so it returns 0 for every id and hashed collections must rely on Equals
    ''' alone to tell ids apart.
    ''' </summary>
    Public Overloads Function GetHashCode(obj As ElementId) As Integer _
        Implements IEqualityComparer(Of ElementId).GetHashCode

    End Function

End Class

Friend Class fileInfoDateComparer
    Implements IComparer(Of IO.FileInfo)

    Public Function Compare(x As IO.FileInfo, y As IO.FileInfo) As Integer _
        Implements IComparer(Of IO.FileInfo).Compare
        ' t is y's creation time minus x's, in hours as DateDiff counts them. A positive t means x
        ' is older and sorts after y, which gives newest-first order. For example, x at 09:00 and
        ' y at 12:00 give t = 3 and a result of 1. Files that DateDiff reports as 0 hours apart
        ' compare equal.
        Dim t As Long = DateDiff(DateInterval.Hour, x.CreationTime, y.CreationTime)
        If t < 0 Then
            Compare = -1
        ElseIf t > 0 Then
            Compare = 1
        Else
            Compare = 0
        End If
    End Function

End Class

Friend Class roomNumberComparer
    Implements IComparer(Of Architecture.Room)

    Public Function Compare(x As Architecture.Room, y As Architecture.Room) As Integer _
Implements IComparer(Of Architecture.Room).Compare
        ' And evaluates both checks. If either room is no longer a valid object, the pair is
        ' reported equal and its Number is never read.
        If x.IsValidObject And y.IsValidObject Then
            Compare = New CaseInsensitiveComparer().Compare(x.Number.myPadAllNums(16), y.Number.myPadAllNums(16))
        Else
            Compare = 0
        End If
    End Function

End Class

Friend Class viewNameComparer
    Implements IComparer(Of View)
    Public Function Compare(x As View, y As View) As Integer _
        Implements IComparer(Of View).Compare
        ' The same rule as for rooms applies: an invalid view on either side gives 0 without
        ' reading its Name.
        If x.IsValidObject And y.IsValidObject Then
            Compare = New CaseInsensitiveComparer().Compare(x.Name.myPadAllNums(16), y.Name.myPadAllNums(16))
        Else
            Compare = 0
        End If
    End Function
End Class

Friend Class viewElevPlanViewComparer
    Implements IComparer(Of View)
    Public Function Compare(x As View, y As View) As Integer _
        Implements IComparer(Of View).Compare
        Dim xname As String = x.Name.myPadAllNums(16)
        Dim yname As String = y.Name.myPadAllNums(16)
        ' When the padded names match ignoring case, the ViewType breaks the tie. An elevation
        ' sorts before a non-elevation, and two views of the same kind stay equal. For example, an
        ' elevation x and a plan y both named Level 1 give -1.
        If xname.ToLower.Equals(yname.ToLower) Then
            If (x.ViewType = ViewType.Elevation) = (y.ViewType = ViewType.Elevation) Then
                Compare = 0
            ElseIf x.ViewType = ViewType.Elevation Then
                Compare = -1
            Else
                Compare = 1
            End If
        Else
            Compare = New CaseInsensitiveComparer().Compare(xname, yname)
        End If
    End Function
End Class

Friend Class elementNameComparer
    Implements IComparer(Of Element)

    Public Function Compare(x As Element, y As Element) As Integer _
       Implements IComparer(Of Element).Compare
        ' Unlike the room and view comparers, this one makes no validity check, so both elements
        ' must still be readable.
        Dim xname As String = x.Name.myPadAllNums(16)
        Dim yname As String = y.Name.myPadAllNums(16)
        Compare = New CaseInsensitiveComparer().Compare(xname, yname)
    End Function

End Class


Friend Class materialNameComparerSorter
    Implements IComparer(Of Material)
    Public Function Compare(x As Material, y As Material) As Integer _
        Implements IComparer(Of Material).Compare
        Compare = New CaseInsensitiveComparer().Compare(x.Name, y.Name)
    End Function
End Class

Friend Class materialNameComparer
    Implements IEqualityComparer(Of Material)

    Public Overloads Function Equals(x As Material, y As Material) As Boolean _
        Implements IEqualityComparer(Of Material).Equals
        ' This is an exact, case-sensitive name match, but materialNameComparerSorter orders names
        ' ignoring case. Materials that the sorter ranks equal can therefore still differ here.
        Return x.Name.Equals(y.Name)
    End Function

    ''' <summary>
    ''' The body is empty, so it returns 0 for every material and leaves Equals to decide each
    ''' match.
    ''' </summary>
    Public Overloads Function GetHashCode(obj As Material) As Integer _
        Implements IEqualityComparer(Of Material).GetHashCode

    End Function
End Class
Friend Class familyNameComparer
    Implements IComparer(Of Family)

    Public Function Compare(x As Family, y As Family) As Integer _
        Implements IComparer(Of Family).Compare
        Compare = New CaseInsensitiveComparer().Compare(x.Name, y.Name)
    End Function
End Class

Friend Class familyEqualityComparer
    Implements IEqualityComparer(Of Family)

    Public Overloads Function Equals(x As Family, y As Family) As Boolean _
        Implements IEqualityComparer(Of Family).Equals
        ' Families match by element id, not by name.
        Return x.Id.IntegerValue = y.Id.IntegerValue
    End Function

    Public Overloads Function GetHashCode(obj As Family) As Integer _
        Implements IEqualityComparer(Of Family).GetHashCode
    End Function
End Class

Friend Class familyParameterComparer
    Implements IComparer(Of FamilyParameter)

    Public Function Compare(x As FamilyParameter, y As FamilyParameter) As Integer _
        Implements IComparer(Of FamilyParameter).Compare
        Dim color As New System.Collections.CaseInsensitiveComparer()
        Compare = color.Compare(x.Definition.Name, y.Definition.Name)
    End Function
End Class

Friend Class parameterComparer
    Implements IComparer(Of Parameter)

    Public Function Compare(x As Parameter, y As Parameter) As Integer _
        Implements IComparer(Of Parameter).Compare
        Dim color As New System.Collections.CaseInsensitiveComparer()
        Compare = color.Compare(x.Definition.Name, y.Definition.Name)
    End Function
End Class

Friend Class myXYZSorter
    Implements IComparer(Of XYZ)
    Private mLine As Line

    Public Function Compare(p1 As XYZ, p2 As XYZ) As Integer _
    Implements IComparer(Of XYZ).Compare
        'get closest points on line for p1 and p2
        Dim cp1 As XYZ = Nothing
        myIsOnline(p1, mLine, cp1)
        Dim cp2 As XYZ = Nothing
        myIsOnline(p2, mLine, cp2)

        ' Gives the unit direction from cp1 to cp2 after both go through myZeroZ. This direction
        ' is then tested against the line's direction and its reverse, with a tolerance of 0.001.
        Dim newvect As XYZ = myZeroZ(cp2).Subtract(myZeroZ(cp1)).Normalize
        Dim lineVect As XYZ = mLine.Direction

        Dim res As Double = -1
        ' Returns -1 when p2 lies ahead of p1 along the line's direction within 0.001, 1 when it
        ' lies behind; every other case returns 0.
        If nearlyequals(newvect, lineVect, 0.001, False, False, res) Then
            Return -1
        ElseIf nearlyequals(newvect, lineVect.Negate, 0.001, False, False, res) Then
            Return 1
        Else
            Return 0
        End If

    End Function

    ''' <summary>
    ''' Stores the line that every Compare call measures along.
    ''' </summary>
    Sub New(Line As Line)
        mLine = Line
    End Sub

End Class
