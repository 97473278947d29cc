' Runs as a Revit dynamic updater on added elements and gives each newly added view the name
' produced by Isolate3d.bldTempViewName. It does nothing while Command.skipViewRename or
' Command.batchMode is set. It also ignores any change set that adds a Level. Viewports, views
' whose names contain "<", and elements without a "View Name" parameter are skipped.
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Events
Public Class viewAddedUpdater
    Implements IUpdater
    ''' <summary>
    ''' _appId is Shared, so each new instance overwrites the value held by every other instance.
    ''' </summary>
    Private Shared _appId As AddInId
    Private _updaterId As UpdaterId
    Public Sub New(ByVal addInId As AddInId)
        _appId = addInId
        ' The fixed GUID is the identity Revit uses to register and trigger this updater, so it
        ' has to stay constant.
        _updaterId = New UpdaterId(_appId, New Guid("6f453eba-4b9a-40df-b637-eb72a9ebaaaa"))
    End Sub
    Public Sub Execute(ByVal data As UpdaterData) Implements IUpdater.Execute
        'return if relevent batchMode or SkipViewRename
        If Command.skipViewRename Then Exit Sub
        If Command.batchMode Then Exit Sub

        Dim doc = data.GetDocument()
        Dim app = doc.Application
        'this runs the check on every doc added, ensure it's the correct one.
        For Each addedElemId As ElementId In data.GetAddedElementIds()
            ' A single added Level anywhere in the change set stops processing of all added
            ' elements.
            If TypeOf doc.GetElement(addedElemId) Is Level Then
                'abort if just adding levels to a view duplication
                Exit Sub
            End If
        Next
        For Each addedElemId As ElementId In data.GetAddedElementIds()
            Dim addedElem As Element = doc.GetElement(addedElemId)
            ' Viewports are identified by their full runtime type name.
            If addedElem.GetType.ToString.Equals("Autodesk.Revit.DB.Viewport") Then Continue For
            'exit if internal view
            If addedElem.Name.Contains("<") Then Continue For
            'new code to toggle on usage of view name param.. to avoid changing the view name
            If chkParExists(addedElem, "View Name") Then
                Dim jumpOut As Boolean = False
                Dim newViewName = Isolate3d.bldTempViewName(addedElem, True, jumpOut)
                Dim prevViewName = addedElem.Name
                ' When bldTempViewName sets jumpOut, the remaining added elements are left
                ' untouched as well.
                If jumpOut Then Exit Sub
                If prevViewName.Equals(newViewName) = False Then
                    'dupelview name is 2 higher than orginal
                    Dim templateViewElemId = New ElementId(addedElemId.IntegerValue - 2)
                    Dim templateViewElem = doc.GetElement(templateViewElemId)
                    If templateViewElem Is Nothing OrElse templateViewElem.Name <> prevViewName Then
                        Dim tempTrans = New Transaction(doc, "ViewName")
                        Dim started As Boolean = False
                        ' A transaction is only opened when the document is not already
                        ' modifiable, and is only committed if it was opened here.
                        If Not doc.IsModifiable Then
                            tempTrans.Start()
                            started = True
                        End If
                        Try
                            addedElem.Parameter(BuiltInParameter.VIEW_NAME).Set(newViewName)
                        Catch ex As Exception
                            Debug.Print(ex.Message())
                        End Try
                        If started Then
                            tempTrans.Commit()
                        End If
                    End If
                End If
            End If
        Next

    End Sub
    Public Function GetAdditionalInformation() As String Implements IUpdater.GetAdditionalInformation
        Return "Prompt to rename Views."
    End Function
    Public Function GetChangePriority() As ChangePriority Implements IUpdater.GetChangePriority
        Return ChangePriority.FreeStandingComponents
    End Function
    Public Function GetUpdaterId() As UpdaterId Implements IUpdater.GetUpdaterId
        Return _updaterId
    End Function
    Public Function GetUpdaterName() As String Implements IUpdater.GetUpdaterName
        Return "ZentaDex View Name Handler"
    End Function
End Class
