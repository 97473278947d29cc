' Holds old and new families and names, a GUID string, and an element id.
Imports Autodesk.Revit.DB

Public Class mySPConf
    Public Property oldFam As Family
    Public Property newFam As Family

    Public Property oldName As String
    Public Property newName As String
    Public Property GUIDStr As String
    Public Property SPEId As ElementId
End Class
