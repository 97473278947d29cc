' Holds one scope box's element id, element, name and set type as plain get/set values with no
' checks. It also supplies a comparer that orders these holders by name, so a list of them can be
' sorted alphabetically.
Imports Autodesk.Revit.DB

Public Class myScopeBoxClass
  Private mID As ElementId
  Private mElement As Element
  Private mName As String
  Private mSetType As String
  Public Property SetType As String
    Set(value As String)
      mSetType = value
    End Set
    Get
      Return mSetType
    End Get
  End Property
  Public Property Name As String
    Set(value As String)
      mName = value
    End Set
    Get
      Return mName
    End Get
  End Property
  Public Property element As Element
    Get
      Return mElement
    End Get
    Set(value As Element)
      mElement = value
    End Set
  End Property
  Public Property ElementID() As ElementId
    Set(ByVal value As ElementId)
      mID = value

    End Set
    Get
      Return mID
    End Get
  End Property
End Class
'class comparer
Friend Class myScopeBoxClassComparer
  Implements IComparer(Of myScopeBoxClass)
  Public Function Compare(ByVal s1 As myScopeBoxClass, ByVal s2 As myScopeBoxClass) _
 As Integer Implements IComparer(Of myScopeBoxClass).Compare
    ' The True argument makes the comparison ignore case, so "Zone A" and "zone a" compare as
    ' equal (0).
    Return String.Compare(s1.Name, s2.Name, True)
  End Function
End Class
