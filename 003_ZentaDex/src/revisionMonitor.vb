' Adds a Revit command that turns an element revision monitor on or off for the active project,
' and keeps a change updater registered to match. Execute stores the command context in shared
' fields and calls main, which shows a form whose enabled button reflects the current monitor
' state. Enabling runs setupParams to create and bind the shared parameters, writes the flag on
' the Project Information element and calls StartRevisionAndFamilyTrigger. Disabling clears the
' flags, unregisters the updater and, if confirmed, deletes the parameters.
' StartRevisionAndFamilyTrigger and setRevisionAndFamilyMonitorValues read the flags back into
' Command.revisionMonitored and Command.familyMonitored.
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.ApplicationServices

<Autodesk.Revit.Attributes.Transaction(Autodesk.Revit.Attributes.TransactionMode.Manual)>
<Autodesk.Revit.Attributes.Regeneration(Autodesk.Revit.Attributes.RegenerationOption.Manual)>
<Autodesk.Revit.Attributes.Journaling(Autodesk.Revit.Attributes.JournalingMode.UsingCommandData)>
Public Class revisionMonitor
    Implements IExternalCommand
    ''' <summary>
    ''' Shared context set by Execute and read by the shared methods; StartRevisionAndFamilyTrigger
    ''' takes its own doc and app parameters, which hide these fields inside that method.
    ''' </summary>
    Public Shared mdoc As UIDocument
    Public Shared doc As Document
    Public Shared commandData As ExternalCommandData
    Public Shared uiapp As UIApplication
    Public Shared app As Application
    Public Const Caption = "Element Revision Monitor"
    ''' <summary>
    ''' Names of the shared parameters this command creates, reads and deletes. The two monitor
    ''' flags sit on Project Information, and the Revised ones are bound to element instances and
    ''' types.
    ''' </summary>
    Public Shared parRevisionMonitor As String = "RevisionMonitor_ZentaDex"
    Public Shared parRevisedType As String = "RevisedType_ZentaDex"
    Public Shared parRevisedByType As String = "RevisedByType_ZentaDex"
    Public Shared parRevised As String = "Revised_ZentaDex"
    Public Shared parRevisedBy As String = "RevisedBy_ZentaDex"
    Public Shared parFamilyMonitor As String = "FamilyMonitor_ZentaDex"
    Public Shared parOnDisk As String = "OnDisk_ZentaDex"
    ''' <summary>
    ''' Kept for the whole session, so the first monitor icon is shown with a value of 3.0 and every
    ''' later one with 0.5.
    ''' </summary>
    Public Shared iconShown As Boolean = False
    ''' <summary>
    ''' Reads both monitor flags from Project Information, using "NotSet" as the default, and sets
    ''' the Command flags to True only when the value is exactly "1". Any other value, including
    ''' "NotSet" or "0", sets them to False.
    ''' </summary>
    Public Shared Sub setRevisionAndFamilyMonitorValues()
        '##################################
        'Check monitor settings and initialize variables
        Dim ElementProjectInfo As Element = Utils.GetProjectInfoElem(doc, app)
        ' The Project Information element is fetched again before the second read, so each flag is
        ' read from a freshly obtained element.
        Dim stat = Utils.GetSetParVal(ElementProjectInfo, parFamilyMonitor, "NotSet")
        ElementProjectInfo = Utils.GetProjectInfoElem(doc, app)
        Dim statRevision = Utils.GetSetParVal(ElementProjectInfo, parRevisionMonitor, "NotSet")
        If stat = "1" Then
            Command.familyMonitored = True
        Else
            Command.familyMonitored = False
        End If

        If statRevision = "1" Then
            Command.revisionMonitored = True
        Else
            Command.revisionMonitored = False
        End If
    End Sub
    Private Sub main()
        ' Two calls with different flags prepare the shared parameter file before it is opened
        ' below.
        Utils.setSharedParameterFileToZentaDex(False, True, False)
        Utils.setSharedParameterFileToZentaDex(False, False, False)
        Dim sharedParFile As DefinitionFile = mdoc.Document.Application.OpenSharedParameterFile()
        ' Without an open shared parameter file no definitions can be read, so the command stops
        ' here.
        If sharedParFile Is Nothing Then
            MsgBox("You must first set a shared parameter file.")
            Exit Sub
        End If
        '############################################################
        'Show form
        '############################################################
        'Have the form ask if you want to enable or disable the revision monitor.
        Dim frm As New revisionForm

        ' Only the action that changes the current state is offered: Disable when the monitor is
        ' Active, Enable in every other state.
        If Utils.chkMonitorState(parRevisionMonitor) = Utils.monitorState.Active Then
            frm.cmdDisable.Enabled = True
            frm.cmdEnable.Enabled = False
        Else
            frm.cmdDisable.Enabled = False
            frm.cmdEnable.Enabled = True
        End If

        ' Debug output only; it lists triggers globally and then for the active document.
        Debug.Print(Utils.getTriggers())

        Debug.Print(Utils.getTriggers(mdoc.Document))

        ' Any result other than OK falls to the final Else, which only makes the cleanup call on
        ' the shared parameter file.
        If DialogResult.OK = frm.ShowDialog() Then
            ' The focused button decides the action, so both Enable and Disable must close the
            ' form with OK.
            If frm.ActiveControl.Equals(frm.cmdEnable) Then
                'Enable Command
                'ADD PARAMETERS FIRST
                '############################################################
                'Confirm Parameters
                If setupParams() Then
                    ' setupParams also returns True when the parameters already exist, so
                    ' re-enabling skips creation and only rewrites the flag and the triggers.
                    MYactiveUIDoc.uidoc = mdoc
                    doc = mdoc.Document

                    Dim ElementProjectInfo As Element
                    ElementProjectInfo = Utils.GetProjectInfoElem(doc, app)
                    '############################################################
                    'Initialize Project variables
                    Utils.transStart("Enable Rev Monitor")
                    ' Writing the flag must happen inside its own transaction, opened and closed
                    ' around the single parameter write.
                    Utils.GetSetParVal(ElementProjectInfo, parRevisionMonitor, "True")
                    Utils.transStop(True, False)
                    Command.familyMonitored = True
                    ' Reads the flags back from Project Information, then registers the updater
                    ' and its triggers to match.
                    StartRevisionAndFamilyTrigger(doc, app)
                End If
            ElseIf frm.ActiveControl.Equals(frm.cmdDisable) Then
                ' The disable path takes the document from MYactiveDoc instead of mdoc.
                doc = MYactiveDoc.doc
                Dim ElementProjectInfo As Element = Utils.GetProjectInfoElem(doc, app)
                '############################################################
                'Confirm ProjectInfo workset is editable
                If Not Utils.getWSIsEditable(ElementProjectInfo.WorksetId) Then
                    MsgBox("Project Information is not editable and Revision Monitor cannot be turned off. Current owner is " & Utils.getWSOwnerbyId(ElementProjectInfo.WorksetId))
                    Exit Sub
                End If
                '############################################################
                'Update ElementID values
                Dim updater As New familyAndRevisionUpdater(app.ActiveAddInId)
                Try
                    Dim stat = Utils.chkMonitorState(parFamilyMonitor)
                    ' Three branches: family monitor Active, present but InActive, or any other
                    ' state. Each one unregisters the updater and can delete all seven parameters.
                    If stat = Utils.monitorState.Active Then
                        ' Choosing No here leaves every flag and trigger as it was and goes
                        ' straight to the save-and-reopen message.
                        If MsgBox("Family Reload Monitor is ON. This requires Revision Monitoring. Do you wish to DISABLE Family Reloader Monitoring?", vbYesNo) = vbYes Then

                            'CONFIRM PROJECT PARAMETERS WORKSET is editable
                            If Not Utils.getWSIsEditable("Project Parameters") Then
                                MsgBox("Revision Monitor is still ENABLED. Project Parameters are not editable and Revision Monitor parameters cannot be deleted. Current owner is " & Utils.getWSIsEditable("Project Parameters", True))
                                Exit Sub
                            End If

                            Utils.transStart("Disable RevMonitor")
                            ' Only the family flag is switched off first; the revision flag and
                            ' the updater stay in place until the second prompt is answered.
                            Utils.GetSetParVal(ElementProjectInfo, parFamilyMonitor, "False")
                            Utils.transStop(True, False)
                            ' Answering No keeps revision monitoring on and sets
                            ' Command.familyMonitored back to True.
                            If MsgBox("Family Reload Monitor is now OFF. Do you wish to remove all FamilyReloadMonitor & RevisionMonitor parameters from your project?", vbYesNo) = vbYes Then
                                Utils.transStart("Disable RevMonitor")
                                Utils.GetSetParVal(ElementProjectInfo, parRevisionMonitor, "False")
                                Utils.transStop(True, False)
                                'CONFIRM PROJECT PARAMETERS WORKSET is editable
                                If Not Utils.getWSIsEditable("Project Parameters") Then
                                    MsgBox("Revision Monitor is still ENABLED. Project Parameters are not editable and Revision Monitor parameters cannot be deleted. Current owner is " & Utils.getWSIsEditable("Project Parameters", True))
                                    Exit Sub
                                End If
                                Utils.transStart("Disable RevMonitor")
                                ' Unregistering and deleting the parameters share one transaction,
                                ' so the updater does not stay registered against parameters that
                                ' are gone.
                                UpdaterRegistry.UnregisterUpdater(updater.GetUpdaterId())
                                UpdaterRegistry.RemoveAllTriggers(updater.GetUpdaterId())
                                UpdaterRegistry.RemoveDocumentTriggers(updater.GetUpdaterId(), doc)
                                Utils.deleteParameter(parRevisionMonitor)
                                Utils.deleteParameter(parFamilyMonitor)
                                Utils.deleteParameter(parOnDisk)
                                Utils.deleteParameter(parRevisedType)
                                Utils.deleteParameter(parRevisedByType)
                                Utils.deleteParameter(parRevised)
                                Utils.deleteParameter(parRevisedBy)
                                Utils.transStop(True, False)
                                MsgBox("Revision Monitor and Family Reloader Monitor disabled. Associated parameters deleted.")
                                Command.familyMonitored = False
                            Else
                                MsgBox("Revision monitor is still enabled.")
                                Command.familyMonitored = True
                            End If
                        End If
                    ElseIf stat = Utils.monitorState.InActive Then
                        Utils.transStart("Disable RevMonitor")
                        Utils.GetSetParVal(ElementProjectInfo, parRevisionMonitor, "False")
                        UpdaterRegistry.UnregisterUpdater(updater.GetUpdaterId())
                        UpdaterRegistry.RemoveAllTriggers(updater.GetUpdaterId())
                        UpdaterRegistry.RemoveDocumentTriggers(updater.GetUpdaterId(), doc)
                        Utils.transStop(True, False)
                        ' Answering No keeps all seven parameters in the project but leaves both
                        ' monitors disabled.
                        If MsgBox("Revision Monitor is now disabled. " & vbNewLine & vbNewLine & "Family Reload Monitor is present but OFF. Family Reload Monitor requires Revision Monitoring. Do you wish to remove the Family Reloader Monitoring  parameter and remove all FamilyMonitor & RevisionMonitor parameters from your project?", vbYesNo) = vbYes Then
                            'CONFIRM PROJECT PARAMETERS WORKSET is editable
                            If Not Utils.getWSIsEditable("Project Parameters") Then
                                MsgBox("Project Parameters are not editable and Revision Monitor parameters cannot be deleted. Current owner is " & Utils.getWSIsEditable("Project Parameters", True))
                                Exit Sub
                            End If
                            Utils.transStart("Disable RevMonitor")
                            Utils.deleteParameter(parRevisionMonitor)
                            Utils.deleteParameter(parFamilyMonitor)
                            Utils.deleteParameter(parOnDisk)
                            Utils.deleteParameter(parRevisedType)
                            Utils.deleteParameter(parRevisedByType)
                            Utils.deleteParameter(parRevised)
                            Utils.deleteParameter(parRevisedBy)
                            Utils.transStop(True, False)
                            MsgBox("Revision Monitor and Family Reloader Monitor disabled. Associated parameters deleted.")
                        Else
                            MsgBox("Revision Monitor and Family Reloader Monitor are DISABLED. Associated parameters have not been deleted.")
                        End If
                    Else
                        'familyAndRevisionUpdater does not exist. Proceed with deletion of Family monitoring and RevMonitoring params from projectinfo
                        Utils.transStart("Disable RevMonitor")
                        ' Used when the family monitor state is neither Active nor InActive; the
                        ' revision monitor is turned off straight away, as in the InActive branch.
                        Utils.GetSetParVal(ElementProjectInfo, parRevisionMonitor, "False")
                        UpdaterRegistry.UnregisterUpdater(updater.GetUpdaterId())
                        UpdaterRegistry.RemoveAllTriggers(updater.GetUpdaterId())
                        UpdaterRegistry.RemoveDocumentTriggers(updater.GetUpdaterId(), doc)
                        Utils.transStop(True, False)
                        If MsgBox("Revision Monitor disabled. Do you wish to remove all RevisionMonitor parameters from your project?", vbYesNo) = vbYes Then
                            'CONFIRM PROJECT PARAMETERS WORKSET is editable
                            If Not Utils.getWSIsEditable("Project Parameters") Then
                                MsgBox("Project Parameters are not editable and Revision Monitor parameters cannot be deleted. Current owner is " & Utils.getWSIsEditable("Project Parameters", True))
                                Exit Sub
                            End If
                            Utils.transStart("Disable RevMonitor")
                            Utils.deleteParameter(parRevisionMonitor)
                            Utils.deleteParameter(parFamilyMonitor)
                            Utils.deleteParameter(parOnDisk)
                            Utils.deleteParameter(parRevisedType)
                            Utils.deleteParameter(parRevisedByType)
                            Utils.deleteParameter(parRevised)
                            Utils.deleteParameter(parRevisedBy)
                            Utils.transStop(True, False)
                            MsgBox("Revision Monitor is now DISABLED. Associated parameters have been deleted.")
                        Else
                            MsgBox("Revision Monitor is now DISABLED. Associated parameters have NOT been deleted.")
                        End If
                    End If
                    ' Shown after every disable branch that finishes without an early Exit Sub,
                    ' including when the user declines to turn the family monitor off.
                    MsgBox("Please save and then reopen your project.")

                Catch ex As Exception
                    ' Any exception in the disable path is shown to the user with its stack trace
                    ' instead of ending the command.
                    MsgBox(ex.Message & ex.StackTrace)
                End Try
            End If
        Else
            ' The same call that setupParams makes as its cleanup step.
            Utils.setSharedParameterFileToZentaDex(True, False)
        End If
    End Sub
    ''' <summary>
    ''' Declared without a return type, so it returns Object, and every path reaches the finish
    ''' label and returns Nothing. Callers must pass either app or uiapp.
    ''' </summary>
    Public Shared Function StartRevisionAndFamilyTrigger(doc As Document, app As Application, Optional ByVal uiapp As UIApplication = Nothing)
        '###########################################################################################################################
        If app Is Nothing Then
            app = uiapp.Application
        End If

        Dim ElementProjectInfo As Element = Utils.GetProjectInfoElem(doc, app)
        ' With "NotSet" as the default, a flag that GetSetParVal reports as unset matches neither
        ' "0", "" nor "1". If both flags read "NotSet", no branch below runs and nothing is
        ' registered or unregistered.
        Dim statRevision = Utils.GetSetParVal(ElementProjectInfo, parRevisionMonitor, "NotSet")
        Dim stat = Utils.GetSetParVal(ElementProjectInfo, parFamilyMonitor, "NotSet")
        '###########################################################################################################################
        'Unregister the updater if neither monitor is active on the project
        If (stat = "0" Or stat = "") And (statRevision = "0" Or statRevision = "") Then
            '###########################################################################################################################
            Dim updater As New familyAndRevisionUpdater(app.ActiveAddInId)
            If UpdaterRegistry.IsUpdaterRegistered(updater.GetUpdaterId()) Then
                UpdaterRegistry.UnregisterUpdater(updater.GetUpdaterId())
            End If
        Else
            ' The family flag is set even when the revision branch is taken, so both Command flags
            ' can be True after one call.
            If stat = "1" Then Command.familyMonitored = True
            ' When the revision flag is "1", it takes priority over the family-only branch below.
            If statRevision = "1" Then
                Command.revisionMonitored = True
                '##########################################################################
                'Register updater if needed
                Dim Updater As New familyAndRevisionUpdater(app.ActiveAddInId)
                ' Records whether this call did the registering; that value later decides whether
                ' the icon is shown.
                Dim initialized = UpdaterRegistry.IsUpdaterRegistered(Updater.GetUpdaterId())
                If initialized = False Then
                    UpdaterRegistry.RegisterUpdater(Updater, True)
                End If
                '##########################################################################
                Try
                    ' The second argument True inverts the filter, so the triggers fire for every
                    ' element that is not a WallSweep.
                    Dim wallSweepIdFilter As ElementFilter = New ElementClassFilter(GetType(WallSweep), True)
                    ' All triggers are cleared before these two are added, so repeated calls leave
                    ' exactly one geometry trigger and one addition trigger.
                    UpdaterRegistry.RemoveAllTriggers(Updater.GetUpdaterId())
                    UpdaterRegistry.AddTrigger(Updater.GetUpdaterId(), wallSweepIdFilter, Element.GetChangeTypeGeometry())
                    UpdaterRegistry.AddTrigger(Updater.GetUpdaterId(), wallSweepIdFilter, Element.GetChangeTypeElementAddition())
                    ' If the updater was already registered, the triggers are refreshed but no
                    ' icon is shown.
                    If initialized Then GoTo finish

                    '##########################################################################
                    'Show Icon image for updater
                    Dim myWin1 As New windowUtils.myWindowRect
                    ' Finds the window of the active document by its file name so the icon can be
                    ' centred on it.
                    windowUtils.windowLocation(Utils.getFileNameOrPath(MYactiveDoc.doc.PathName), myWin1)
                    Dim iconView = 3.0
                    If iconShown Then iconView = 0.5
                    Dim invisImagMonitorRev As New monitorRevisionsImage(iconView)
                    ' Centres the icon in the window rectangle. For example, Left 100, Right 900
                    ' and a width of 200 give x = 500 - 100 = 400; y is worked out the same way
                    ' from Top and Bottom.
                    Dim mypos As New System.Drawing.Point(CInt(((myWin1.Left + myWin1.Right) / 2) - (invisImagMonitorRev.Width / 2)), CInt(((myWin1.Top + myWin1.Bottom) / 2) - (invisImagMonitorRev.Height / 2)))
                    invisImagMonitorRev.Location = mypos
                    ' The position is also stored in a shared field on the image class.
                    monitorRevisionsImage.myLoc = mypos
                    ' Shown modally, so the rest of the method waits until the image closes.
                    invisImagMonitorRev.ShowDialog()
                    iconShown = True
                Catch ex As Exception
                End Try
            ElseIf stat = "1" And (statRevision = "0" Or statRevision = "") Then 'Check is Family Monitor is ON and RevMonitor is off
                Command.familyMonitored = True
                '##########################################################################
                'Register updater if needed
                Dim Updater As New familyAndRevisionUpdater(app.ActiveAddInId)
                Dim initialized = UpdaterRegistry.IsUpdaterRegistered(Updater.GetUpdaterId())
                If initialized = False Then
                    UpdaterRegistry.RegisterUpdater(Updater, True)
                End If
                '##########################################################################
                Try
                    ' Despite its name, this filter is built on Family, and True inverts it, so it
                    ' matches every element that is not a Family.
                    Dim wallSweepIdFilter As ElementFilter = New ElementClassFilter(GetType(Family), True)
                    UpdaterRegistry.RemoveAllTriggers(Updater.GetUpdaterId())
                    UpdaterRegistry.AddTrigger(Updater.GetUpdaterId(), wallSweepIdFilter, Element.GetChangeTypeGeometry())
                    UpdaterRegistry.AddTrigger(Updater.GetUpdaterId(), wallSweepIdFilter, Element.GetChangeTypeElementAddition())
                    ' Same rule as the revision branch: the monitor icon appears only on the call
                    ' that registers the updater.
                    If initialized Then GoTo finish

                    '##########################################################################
                    'Show Icon image for updater
                    Dim myWin1 As New windowUtils.myWindowRect
                    windowUtils.windowLocation(Utils.getFileNameOrPath(MYactiveDoc.doc.PathName), myWin1)
                    Dim iconView = 3.0
                    If iconShown Then iconView = 0.5
                    ' Uses the family monitor image and its own shared position field, but the
                    ' same shared iconShown rule for its display value.
                    Dim InvisImagMonitorFam As New monitorFamiliesImage(iconView)
                    Dim mypos As New System.Drawing.Point(CInt(((myWin1.Left + myWin1.Right) / 2) - (InvisImagMonitorFam.Width / 2)), CInt(((myWin1.Top + myWin1.Bottom) / 2) - (InvisImagMonitorFam.Height / 2)))
                    InvisImagMonitorFam.Location = mypos
                    monitorFamiliesImage.myLoc = mypos
                    InvisImagMonitorFam.ShowDialog()
                    iconShown = True
                Catch ex As Exception
                End Try
            End If
        End If
finish:
        Return Nothing
    End Function
    Public Function Execute(ByVal commandData As ExternalCommandData, ByRef message As String _
      , ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute
        ' Fills the shared fields before anything else, because main and the shared helpers read
        ' them.
        uiapp = commandData.Application
        app = commandData.Application.Application
        mdoc = commandData.Application.ActiveUIDocument
        Utils.myDocInit(commandData)
        ' The license check runs on every invocation, before any document work.
        timedLicenseCheck.regularCheckLicense()
        doc = mdoc.Document
        '##################################
        main()
        ' Called once more after main returns, whichever path main took, including its early
        ' exits.
        Utils.transStop(True, False)
        Return Result.Succeeded
    End Function
    ''' <summary>
    ''' Returns False when a workset is not editable or the user declines, and True when the
    ''' parameters were added or were already there. main enables the monitor only on True.
    ''' </summary>
    Private Function setupParams() As Boolean
        Dim newParamDef As Definition
        '############################################################
        'Set Shared Parameter file
        Utils.setSharedParameterFileToZentaDex(False, True, False)
        Utils.setSharedParameterFileToZentaDex(False, False, False)
        '############################################################
        'Confirm Parameters
        If Utils.chkDeleteProjParameter(parRevised, False) = False Then
            'CONFIRM SHARED PARAMETER WORKSET is editable
            If Not Utils.getWSIsEditable("Shared Parameters") Then
                MsgBox("Shared Parameters are not editable. Currently owned by " & Utils.getWSIsEditable("Shared Parameters", True))
                Return False
            End If
            'CONFIRM PROJECT PARAMETERS WORKSET is editable
            If Not Utils.getWSIsEditable("Project Parameters") Then
                MsgBox("Project Parameters are not editable. Currently owned by " & Utils.getWSIsEditable("Project Parameters", True))
                Return False
            End If
            Dim ElementProjectInfo As Element = Utils.GetProjectInfoElem(MYactiveDoc.doc, MYactiveApp.app)
            '############################################################
            'Confirm ProjectInfo workset is editable
            If Not Utils.getWSIsEditable(ElementProjectInfo.WorksetId) Then
                MsgBox("Project Info is not editable and required parameters cannot be assigned. Currently owned by " & Utils.getWSOwnerbyId(ElementProjectInfo.WorksetId))
                Return False
            End If
            ' Declining returns False before the transaction opens, so nothing is added.
            If MsgBoxResult.Yes <> MsgBox("This command adds the parameters ".myAddRet(2) & parRevised.myAddRet(1) & parRevisedBy.myAddRet(1) & parRevisedType.myAddRet(1) & parRevisedBy.myAddRet(1) & parRevised.myAddRet(2, False) & "to your project and then assigns them to all instances of all categories." & vbNewLine & "These values are then updated when the item is changed." & vbNewLine & vbNewLine & "Proceed?", vbYesNo) Then Return False
            '############################################################
            'Setup RevisionMonitor parameter
            Utils.transStart("Updated Protected IDs")

            'Add Shared Parameters
            Utils.ParameterChkAddSharedParamToFileForge(parRevised, "ZentaDex", True, True)
            ' Each definition is added to the shared parameter file under the "ZentaDex" group;
            ' parRevisionMonitor is created as a Yes/No type.
            Utils.ParameterChkAddSharedParamToFileForge(parRevised, "ZentaDex")
            Utils.ParameterChkAddSharedParamToFileForge(parRevisedBy, "ZentaDex")
            Utils.ParameterChkAddSharedParamToFileForge(parRevisionMonitor, "ZentaDex", False, True, SpecTypeId.Boolean.YesNo)
            Utils.ParameterChkAddSharedParamToFileForge(parRevisedType, "ZentaDex")
            Utils.ParameterChkAddSharedParamToFileForge(parRevisedByType, "ZentaDex")

            '############################################################
            'Add Parameters to Project Parameters
            Dim myCats As CategorySet = doc.Application.Create.NewCategorySet
            ' The instance parameters go on every category that allCatsBindable returns.
            myCats = Utils.allCatsBindable()
            'Instance parameters
            For i1 = 1 To 2
                If i1 = 1 Then newParamDef = Utils.ParameterGetSharedDefinition(parRevised)
                If i1 = 2 Then newParamDef = Utils.ParameterGetSharedDefinition(parRevisedBy)
                ' The third argument True is used for the instance parameters; the type loop below
                ' passes False.
                Utils.ParameterAssociateToCategories(newParamDef, myCats, True)
            Next i1

            ' The type parameters use a different category set, chosen by the second argument of
            ' allCatsBindable.
            myCats = Utils.allCatsBindable(, 3)
            'Type parameters
            For i1 = 1 To 2
                If i1 = 1 Then newParamDef = Utils.ParameterGetSharedDefinition(parRevisedType)
                If i1 = 2 Then newParamDef = Utils.ParameterGetSharedDefinition(parRevisedByType)
                Utils.ParameterAssociateToCategories(newParamDef, myCats, False)
            Next i1

            '############################################################
            'Add ProjectInfo parameter
            Dim lCatSet As CategorySet
            Dim mydoc As Autodesk.Revit.DB.Document = mdoc.Document
            ' The monitor flag is bound only to Project Information, so GetSetParVal can read it
            ' from the single project info element.
            Dim myCatsPI As Categories = mydoc.Settings.Categories
            '############################################################
            'Setup ProjectInfo parameters
            lCatSet = mydoc.Application.Create.NewCategorySet
            ' The category set contains exactly one category.
            lCatSet.Insert(myCatsPI.Item(BuiltInCategory.OST_ProjectInformation))
            newParamDef = Utils.ParameterGetSharedDefinition(parRevisionMonitor)
            Utils.ParameterAssociateToCategories(newParamDef, lCatSet, True)
            ' One transaction covers adding the definitions and all three bindings.
            Utils.transStop(True, False)
        Else
            MsgBox("Revision monitor parameters are already present")
        End If
        '#################################
        'CLEANUP
        Utils.setSharedParameterFileToZentaDex(True, False)
        ' The already-present path also reaches here, so re-enabling an existing setup still
        ' counts as success.
        Return True
    End Function
End Class
