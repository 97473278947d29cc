' Collects the built-in categories returned by Utils.getAllBuiltinCatsVis, sorts them with
' categoryComparer, and joins their names into the shared allcats string. It then opens
' visibilityForm as a modal dialog. The document handles and split characters are kept in shared
' fields, which Execute sets before the form is created, so that the form can read them. allcats
' must therefore be filled before visibilityForm is constructed.
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.Attributes

<Transaction(TransactionMode.Manual)>
<Regeneration(RegenerationOption.Manual)>
<Journaling(JournalingMode.NoCommandData)>
Public Class Visibility
    Implements IExternalCommand
    Public Shared app As Autodesk.Revit.ApplicationServices.Application
    Public Shared mdoc As Autodesk.Revit.UI.UIDocument
    Public Shared doc As Autodesk.Revit.DB.Document
    Public Shared commandData As Autodesk.Revit.UI.ExternalCommandData
    Public Const subSplitChar As String = "\"
    Public Const fieldSplitChar As String = "{"
    Public Const rowSplitChar As String = vbCr
    Public Shared visfile As String = ""
    Public Shared allcats As String = ""
    Public Shared lvals(9, 300) As String

    Public Function Execute(ByVal commandData As Autodesk.Revit.UI.ExternalCommandData, ByRef message As String, ByVal elements As Autodesk.Revit.DB.ElementSet) As Autodesk.Revit.UI.Result Implements IExternalCommand.Execute
        app = commandData.Application.Application
        mdoc = commandData.Application.ActiveUIDocument
        Utils.myDocInit(commandData)
        timedLicenseCheck.regularCheckLicense()
        doc = mdoc.Document

        Dim viswin As visibilityForm
        Dim s As Autodesk.Revit.DB.CategorySet = Utils.getAllBuiltinCatsVis(True, Nothing, True)
        Dim n As List(Of Autodesk.Revit.DB.Category) = ExtensionsModule.myAsList(s)
        n.Sort(New categoryComparer)
        Dim ss As String = ""
        For Each n0 In n
            ' Every name is followed by fieldSplitChar, so two categories give "A{B{" with a
            ' trailing separator. An empty set leaves allcats empty.
            ss &= ExtensionsModule.myCategoryName(n0, subSplitChar) & fieldSplitChar
        Next
        allcats = ss
        viswin = New visibilityForm
        viswin.Focus()
        Dim modal = 1
        ' ShowDialog blocks until the form closes, so Dispose runs only after the user is done
        ' with it.
        viswin.ShowDialog()
        viswin.Dispose()


    End Function
End Class
