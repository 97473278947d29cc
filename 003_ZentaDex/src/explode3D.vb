' Spreads the building apart vertically in the active 3D view, level by level, by adding Revit
' displacement elements instead of moving the model. Execute sets up the shared helpers, checks
' the licence, runs explodeLevels and closes the transaction. explodeLevels asks for a factor or a
' spacing in explode3DForm. For each level that has elements, it gets the displaceable ones from
' getEleOfLevel and creates one displacement element for them.
Imports IFC

Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports System.Runtime.InteropServices

Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.DB.Electrical
Imports Autodesk.Revit.DB.Mechanical
Imports Autodesk.Revit.DB.Plumbing
Imports Autodesk.Revit.DB.Structure

''' <summary>
''' Manual transaction mode lets the command open and close its own transactions through transStart
''' and transStop.
''' </summary>
<Autodesk.Revit.Attributes.Transaction(Autodesk.Revit.Attributes.TransactionMode.Manual)>
<Autodesk.Revit.Attributes.Journaling(Autodesk.Revit.Attributes.JournalingMode.NoCommandData)>
<Autodesk.Revit.Attributes.Regeneration(Autodesk.Revit.Attributes.RegenerationOption.Manual)>
Public Class explode3D : Implements IExternalCommand
    ''' <summary>
    ''' Execute assigns only mdoc. Its local app hides the shared field of the same name.
    ''' </summary>
    Public Shared mdoc As Autodesk.Revit.UI.UIDocument
    Public Shared app As Autodesk.Revit.ApplicationServices.Application
    Public Shared commandData As Autodesk.Revit.UI.ExternalCommandData

    Public Function Execute(ByVal commandData As Autodesk.Revit.UI.ExternalCommandData, ByRef message As String,
ByVal elements As Autodesk.Revit.DB.ElementSet) As Autodesk.Revit.UI.Result Implements _
Autodesk.Revit.UI.IExternalCommand.Execute
        Dim app = commandData.Application.Application
        Dim doc = commandData.Application.ActiveUIDocument.Document
        mdoc = commandData.Application.ActiveUIDocument
        Utils.myDocInit(commandData)
        Call timedLicenseCheck.regularCheckLicense
        Call explodeLevels()
        Call transStop(True, False)
        Return Result.Succeeded
    End Function
    ''' <summary>
    ''' Leaves the model unchanged unless the active view is 3D and the dialog returns OK. The
    ''' levels list is indexed from its lowest entry, so at least one level must exist.
    ''' </summary>
    Private Function explodeLevels() As Boolean
        Dim activeView As View3D = TryCast(setActiveView(Nothing, Nothing), View3D)
        If activeView Is Nothing Then
            MsgBox("Active view must be a 3D view")
            Return False
        End If
        Dim myfrm As New explode3DForm
        If myfrm.ShowDialog <> System.Windows.Forms.DialogResult.OK Then Exit Function
        Dim mlevels As SortedList(Of Double, Level) = getLevels(Nothing, Nothing, False, False, False)
        Dim allele = Utils.getAllElements(Nothing, True, False)
        Dim trOut As Boolean = transStart("Displace", False)

        Dim baseElev = mlevels.Values(0).Elevation 'get the elevation of the lowest level

        ' Factor mode lifts each level by its own elevation times the factor, without subtracting
        ' the base. Levels at 0 and 10 with factor 0.5 move by 0 and 5, and a level below zero
        ' moves down. tbFactor must hold text that CDbl can read.
        If myfrm.rbFactor.Checked Then
            For Each lvl In mlevels.Values 'now, for each level elevation in the document
                ' lvl is the current level


                Dim theseEle As List(Of Autodesk.Revit.DB.ElementId) = getEleOfLevel(lvl)
                If theseEle Is Nothing OrElse theseEle.Count <= 0 Then Continue For
                ' move them by a scalar factor of the elevation of the current level

                Dim disp = Autodesk.Revit.DB.DisplacementElement.Create(activeView.Document,
                                                                   theseEle,
                                                                   New Autodesk.Revit.DB.XYZ(0, 0, lvl.Elevation * CDbl(myfrm.tbFactor.Text)),
                                                                   activeView,
                                                                   Nothing
                                                                  )
            Next

        Else

            ' Starting at index 1 leaves the lowest level in place. Each higher level gets the
            ' target baseElev plus j times the spacing, converted from project units, and moves by
            ' target minus its real elevation. Levels at 0, 12 and 20 with spacing 15 aim for 15
            ' and 30, so they move by 3 and 10.
            For j = 1 To mlevels.Count - 1
                Dim lvl = mlevels.ElementAt(j).Value
                ' lvl is the current level
                Dim leveldistance = baseElev + j * Utils.unitsProjtoNative(myfrm.tbDistance.Text, Nothing)
                ' leveldistance is the proposed new level elevation

                Dim theseEle As List(Of Autodesk.Revit.DB.ElementId) = getEleOfLevel(lvl)
                If theseEle Is Nothing OrElse theseEle.Count <= 0 Then Continue For
                ' move them by the difference between the proposed and the actual level elevation
                Dim disp = Autodesk.Revit.DB.DisplacementElement.Create(activeView.Document,
                                                                   theseEle,
                                                                   New Autodesk.Revit.DB.XYZ(0, 0, leveldistance - lvl.Elevation),
                                                                   activeView,
                                                                   Nothing
                                                                  )
            Next
        End If

        transStop(True, False)
    End Function
    ''' <summary>
    ''' The result is an empty list, not Nothing, when the level has no element that Revit allows to
    ''' be displaced.
    ''' </summary>
    Function getEleOfLevel(lvl As Level) As List(Of Autodesk.Revit.DB.ElementId)
        Dim filter = New Autodesk.Revit.DB.ElementLevelFilter(lvl.Id) ' filtered collector for all elements matching the current level
        Dim levelElements = CType(New Autodesk.Revit.DB.FilteredElementCollector(lvl.Document).WherePasses(filter).ToElements(), List(Of Autodesk.Revit.DB.Element))
        Dim theseEle As New List(Of Autodesk.Revit.DB.ElementId)
        For Each e In levelElements
            If Autodesk.Revit.DB.DisplacementElement.IsAllowedAsDisplacedElement(e) Then theseEle.Add(e.Id)
        Next
        Return theseEle
    End Function
End Class
