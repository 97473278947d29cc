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
    ''' Returns 1 when the names are equal ignoring case and 0 otherwise. The names are never
    ''' ordered against each other.
    ''' </summary>
    Public Function Compare(ByVal x As WorksetPreview, ByVal y As WorksetPreview) As Integer Implements IComparer(Of WorksetPreview).Compare
        If x.Name.ToLower.Equals(y.Name.ToLower()) Then
            Return 1
        Else
            Return 0
        End If
    End Function
#End Region

End Class
