#Region "Namespaces"
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports System.Collections
Imports Autodesk.Revit.DB.Architecture
#End Region

Public Class wsPreviewComparer
    Implements IComparer(Of WorksetPreview)

#Region "Revit - Compare worksets"
    ''' <summary>
    ''' Returns 0 when the names are equal ignoring case, otherwise a negative or positive
    ''' value ordering the names against each other ignoring case.
    ''' </summary>
    Public Function Compare(ByVal x As WorksetPreview, ByVal y As WorksetPreview) As Integer Implements IComparer(Of WorksetPreview).Compare
        Return String.Compare(x.Name, y.Name, StringComparison.CurrentCultureIgnoreCase)
    End Function
#End Region

End Class
