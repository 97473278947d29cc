' Holds an old and new family, their names, and a new file path.
Imports Autodesk.Revit.DB

Public Class myRepFams
    Public Property oldFam As Family
    Public Property newFam As Family
    Public Property oldName As String
    Public Property newName As String
    Public Property newFilePath As String
End Class
