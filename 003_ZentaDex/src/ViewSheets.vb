''' <summary>
''' The views and sheets a print manager offers, handed to the view/sheet set dialog. The dialog
''' leaves the chosen set in viewSheetSetting.CurrentViewSheetSet and itself in Command.returnViews.
''' </summary>
Public Class ViewSheets

    Public Sub New(printManager As Autodesk.Revit.DB.PrintManager, doc As Autodesk.Revit.DB.Document)
        Me.printManager = printManager
        Me.doc = doc
    End Sub

    Public ReadOnly Property printManager As Autodesk.Revit.DB.PrintManager
    Public ReadOnly Property doc As Autodesk.Revit.DB.Document

    Public ReadOnly Property viewSheetSetting As Autodesk.Revit.DB.ViewSheetSetting
        Get
            Return printManager.ViewSheetSetting
        End Get
    End Property
End Class
