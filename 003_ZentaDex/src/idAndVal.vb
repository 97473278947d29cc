' Pairs an element id and string value with old and new parameter names.
Imports Autodesk.Revit.DB

Public Class idAndVal
    Public Property ID As ElementId
    Public Property val As String
    Public Property oldParName As String
    Public Property newParName As String
End Class
