''' <summary>
''' Where one view goes when views are spaced out on sheets: its page, row and column, the height
''' of its row, and the size of its viewport with and without the label. A view whose name holds
''' "KeyPlan" (room data names key plans with "-KeyPlan" appended) is a key plan.
''' </summary>
Public Class myViewPortSheetSpacerDataClass

    Public Sub New(v As Autodesk.Revit.DB.View)
        View = v
    End Sub

    Public Property View As Autodesk.Revit.DB.View
    Public Property Page As Integer
    Public Property Row As Integer
    Public Property Column As Integer
    Public Property RowHeight As Double
    Public Property VPWidth As Double
    Public Property VPHeight As Double
    Public Property VPLblHeight As Double
    Public Property ViewPortCatVis As myViewportCatVis

    Public ReadOnly Property IsKeyPlan As Boolean
        Get
            Return View IsNot Nothing AndAlso View.Name.IndexOf("KeyPlan", StringComparison.OrdinalIgnoreCase) >= 0
        End Get
    End Property
End Class
