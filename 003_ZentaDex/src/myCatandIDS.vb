' Pairs a category with element ids; Name is Nothing without a category.
Imports Autodesk.Revit.DB

Public Class myCatandIDS
    Public Property Cat As Category
    Public Property IDS As List(Of ElementId)
    ReadOnly Property Name As String
        Get
            If Cat IsNot Nothing Then Return Cat.Name Else Return Nothing
        End Get
    End Property
End Class
