Imports System
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.DB

Namespace DockableDialog

    ''' <summary>
    ''' Control the availability of an external command 
    ''' depending on the Revit state.
    ''' </summary>
    Public Class AvailabilityNoOpenDocument
        Implements IExternalCommandAvailability

        ''' <summary>
        ''' The AvailabilityNoOpenDocument class implements the IExternalCommandAvailability interface.
        ''' It contains one method, Autodesk.Revit.UI.IExternalCommandAvailability.IsCommandAvailable, 
        ''' which determines whether the corresponding command's control button should be enabled.
        ''' </summary>
        ''' <param name="uiApp">A handle to the application</param>
        ''' <param name="selectedCategories">A set of category ids</param>
        ''' <returns>True to enable the control</returns>
        ''' <remarks>
        ''' If none of the button's assembly mates implement this command availability class, 
        ''' the button is always enabled.
        ''' When multiple assembly mates implement the IExternalCommandAvailability interface, 
        ''' the results are based on the 'OR' operator, meaning that if at least one assembly mate 
        ''' returns positive, Revit activate the command button. Exceptions or wrong returns (not in 
        ''' the way the interface is defined) are ignored.
        ''' </remarks>
        Public Function IsCommandAvailable(ByVal uiApp As UIApplication, ByVal selectedCategories As CategorySet) As Boolean Implements IExternalCommandAvailability.IsCommandAvailable
            ' Enables the command only while Revit has no active document, so the button is greyed
            ' out once any document is open. The selected categories are never consulted, so the
            ' current selection has no effect on availability.
            Return uiApp.ActiveUIDocument Is Nothing
        End Function
    End Class
End Namespace
