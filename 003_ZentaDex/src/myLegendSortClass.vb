' Pairs an element id with a name and a text value through three plain properties; SortName maps
' to mName and textValue to mParVal, with nothing computed or checked.
Imports Autodesk.Revit.DB
Public Class myLegendSortClass
    Dim mName As String
    Dim mID As ElementId
    Dim mParVal As String
    Public Property SortName() As String
        Get
            Return mName
        End Get
        Set(value As String)
            mName = value
        End Set
    End Property
    Public Property ID() As ElementId
        Get
            Return mID
        End Get
        Set(value As ElementId)
            mID = value
        End Set
    End Property
    Public Property textValue() As String
        Get
            Return mParVal
        End Get
        Set(value As String)
            mParVal = value
        End Set
    End Property
End Class
