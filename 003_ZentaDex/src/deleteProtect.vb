' Provides a Revit command that lets the user mark elements as protected from deletion, remove
' that mark, or select or deselect the marked elements. Protection lives in three shared
' parameters: a per-element Yes/No flag, a project-info Yes/No switch, and a project-info text
' that holds the protected ElementIds as a comma-separated list. The shared deleteProtectedIds
' list mirrors that text in memory. Execute fills the shared context fields, then main shows
' deleteProtectForm and acts on the button that has focus. Protecting writes the flags and the
' list, reloads the list and registers a DeletionUpdater; unprotecting rewrites the list and
' re-evaluates Command.deletionMonitored.
Option Explicit On

Imports System.Runtime.InteropServices.Marshal
Imports Autodesk.Revit
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.DB.Events
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Events
Imports Autodesk.Revit.UI.Selection

''' <summary>
''' Manual transaction mode means every model change here goes through transStart/transStop pairs;
''' nothing is wrapped automatically.
''' </summary>
<Regeneration(RegenerationOption.Manual), Transaction(TransactionMode.Manual), Journaling(JournalingMode.UsingCommandData)>
Public Class deleteProtect
  Implements IExternalCommand

#Region "Class Instance Variables and Properties"
  ''' <summary>
  ''' These shared fields are set by Execute on each run and hold the last command's context; main
  ''' and the helpers read mdoc and doc instead of receiving them as arguments.
  ''' </summary>
  Public Shared mdoc As UIDocument
  Public Shared doc As Document
  Public Shared commandData As ExternalCommandData
  Public Shared uiapp As UIApplication
  Public Shared app As Autodesk.Revit.ApplicationServices.Application
#End Region

#Region "Constructor"
#End Region
#Region "Implementation"

  ' MAIN 
  Public Function Execute(commandData As ExternalCommandData, ByRef message As String, elements As ElementSet) As Autodesk.Revit.UI.Result Implements IExternalCommand.Execute

    uiapp = commandData.Application
    app = commandData.Application.Application()

    mdoc = commandData.Application.ActiveUIDocument
    Call myDocInit(commandData)
    Call timedLicenseCheck.regularCheckLicense()
    doc = mdoc.Document
    main()
    ' transStop runs after main whichever branch main took, including its early exit when no
    ' shared parameter file is open.
    Call transStop(True, False, False)
    Return Autodesk.Revit.UI.Result.Succeeded
  End Function

  Private Sub main()

    Call setSharedParameterFileToZentaDex(False, True, False)
    Call setSharedParameterFileToZentaDex(False, False, False)
    ' Both setSharedParameterFileToZentaDex calls run before this check, so it tests the file they
    ' leave open; with none open the command stops before any dialog.
    If mdoc.Document.Application.OpenSharedParameterFile Is Nothing Then
      MsgBox("You must first set a shared parameter file.")
      Exit Sub
    End If
    Dim theForm As New deleteProtectForm
    ' A nonzero monitor state for the project switch marks deletion monitoring as active before
    ' the dialog opens.
    If chkMonitorState(deleteProtect.parProjProtect, Nothing, Nothing) <> 0 Then Command.deletionMonitored = True
    If DialogResult.OK = theForm.ShowDialog Then
      ' After the dialog closes, the form's ActiveControl tells which of the four buttons was
      ' pressed; any other focused control leads to no action.
      If theForm.ActiveControl.Equals(theForm.cmdProtect) Then 'protect elements

        Call protectElements()
        ' The list is reloaded from the project-info text, and the trigger is started only if the
        ' switch parameter exists; StartProtectionTrigger itself still requires the switch to read
        ' "1".
        If getProtectedIDs(doc, MYactiveApp.app) = True Then StartProtectionTrigger(doc, MYactiveApp.app, False)

      ElseIf theForm.ActiveControl.Equals(theForm.cmdUnProtect) Then
        Call unProtectElements()
        ' forceStop is False here, so the updater is unregistered only when the switch parameter
        ' is missing; otherwise monitoring stays on while any IDs remain in the list.
        StopProtectionTrigger(doc, MYactiveApp.app, False)

      ElseIf theForm.ActiveControl.Equals(theForm.cmdSelect) Then
        Call selectProtectedElements()
      ElseIf theForm.ActiveControl.Equals(theForm.cmdDeSelect) Then
        Call deselectProtectedElements()

      End If
    Else
      ' Cancelling the dialog makes the same True-first call that setupParams uses for its
      ' cleanup.
      Call setSharedParameterFileToZentaDex(True, False, False)
    End If
  End Sub
  Public Const Caption As String = "Prevent Deletion"
  ''' <summary>
  ''' One process-wide list, rebuilt by getProtectedIDs, so it reflects whichever document last
  ''' loaded it.
  ''' </summary>
  Public Shared deleteProtectedIds As New List(Of ElementId)
  ''' <summary>
  ''' Project-info switch; "1" means deletion protection is on and lets StartProtectionTrigger
  ''' register the updater.
  ''' </summary>
  Public Shared parProjProtect As String = "DeleteMonitor_ZentaDex"
  ''' <summary>
  ''' Project-info text listing protected IDs, each followed by a comma.
  ''' </summary>
  Public Shared parProjProtectedIDs As String = "DeleteProtectedIds_ZentaDex"
  ''' <summary>
  ''' Per-element flag; the pick filters accept "0" for unprotected elements and "1" for protected
  ''' ones.
  ''' </summary>
  Public Shared parElementProtected As String = "DeleteProtected_ZentaDex"
  Public Shared Function StopProtectionTrigger(ByVal doc As Autodesk.Revit.DB.Document, ByVal app As Autodesk.Revit.ApplicationServices.Application, Optional forceStop As Boolean = False) As Boolean
    'turn off element deletion trigger if parProjProtect = "0"
    Dim prjElem As Autodesk.Revit.DB.Element = GetProjectInfoElem(doc, app)
    Call GetSetParVal(prjElem, deleteProtect.parProjProtect, "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)

    ' With forceStop, the switch is written "0" and monitoring is cleared whatever the list holds;
    ' the family and revision updater is unregistered only when family monitoring is also off.
    If forceStop Then
      'ensure termination

      Call GetSetParVal(prjElem, deleteProtect.parProjProtect, "0", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
      If Command.familyMonitored = False Then
        Dim y As New familyAndRevisionUpdater(app.ActiveAddInId)
        If UpdaterRegistry.IsUpdaterRegistered(y.GetUpdaterId) Then
          UpdaterRegistry.UnregisterUpdater(y.GetUpdaterId)

        End If
      End If
      Command.deletionMonitored = False
    Else
      ' test for an empty list and turn off element deletion trigger
      If getProtectedIDs(doc, app) = False Then
        Dim y As New familyAndRevisionUpdater(app.ActiveAddInId)
        If UpdaterRegistry.IsUpdaterRegistered(y.GetUpdaterId) Then
          UpdaterRegistry.UnregisterUpdater(y.GetUpdaterId)

        End If
        Command.deletionMonitored = False
      Else
        Command.deletionMonitored = deleteProtectedIds.Count > 0
      End If
    End If
  End Function
  Public Shared Function StartProtectionTrigger(ByVal doc As Autodesk.Revit.DB.Document, ByVal app As Autodesk.Revit.ApplicationServices.Application, Optional forceStart As Boolean = False) As Boolean
    'close change trigger
    Dim prjElem As Autodesk.Revit.DB.Element = GetProjectInfoElem(doc, app)
    Dim s As String = GetSetParVal(prjElem, deleteProtect.parProjProtect, "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)


    ' s is the switch read just above; forceStart registers even when the switch is off, and the
    ' switch is then written "1" below.
    If s = "1" Or forceStart Then 'register if anything in the List
      'set the update and deletion protection on
      Dim updater As New DeletionUpdater(app.ActiveAddInId)

      Dim bExists As Boolean = UpdaterRegistry.IsUpdaterRegistered(updater.GetUpdaterId())
      If bExists = False Then
        UpdaterRegistry.RegisterUpdater(updater, True)
      End If

      ' The trigger is added only in the same call that registered the updater, so repeated starts
      ' do not stack duplicate triggers.
      If bExists = False Then 'ensure this is not erroneously applied twice.
        Dim mFilter As ElementClassFilter = Nothing

        ' The True argument inverts the class filter, so the trigger covers every element class
        ' except WallSweep and fires on deletion only.
        mFilter = New ElementClassFilter(GetType(WallSweep), True)
        UpdaterRegistry.AddTrigger(updater.GetUpdaterId(), mFilter, (Element.GetChangeTypeElementDeletion))

        Call errorLog("ZentaDex - Element Deletion Protection enabled", "ZentaDex Information", True, False, 3000, Nothing, Nothing)

      End If
      ' Only a forced start reaches this with s not "1"; persisting the switch lets later calls
      ' register without forcing.
      If s <> "1" Then
        Call GetSetParVal(prjElem, deleteProtect.parProjProtect, "1", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
      End If
      Command.deletionMonitored = True
      Return True

    Else
      Command.deletionMonitored = False
      Return False
    End If
  End Function
  ''' <summary>
  ''' Linear search over the shared list; the cost grows with the number of protected elements.
  ''' </summary>
  Public Shared Function IsProtected(ByVal id As Autodesk.Revit.DB.ElementId) As Boolean
    Return deleteProtectedIds.Contains(id)
  End Function

  ''' <summary>
  ''' Builds references from the current selection so that PickObjects opens with those elements
  ''' preselected.
  ''' </summary>
  Private Function selectionToRefs() As List(Of Reference)
    Dim s As IList(Of Reference) = New List(Of Reference)
    Dim selectedIds = MYactiveUIDoc.uidoc.Selection.GetElementIds
    For Each id As ElementId In selectedIds

      s.Add(New Reference(MYactiveUIDoc.uidoc.Document.GetElement(id)))
    Next
    Return s
  End Function

  Private Function protectElements() As Object
    'parameter and select

    If getWSIsEditable("Project Parameters", False, Nothing) = False Then MsgBox("Project Parameters are not editable and therefore Element protection cannot be altered. Current owner is " & getWSIsEditable("Project Parameters", True, Nothing)) : Return False
    ' Ensures the three parameters exist, creating them and starting the trigger if any are
    ' missing, before the user picks.
    Call setupParams()

    Dim selection As IList(Of Reference) = Nothing
    Try
      ' The filter accepts only elements whose flag reads "0", so already protected elements
      ' cannot be picked; pressing Esc raises OperationCanceledException.
      selection = mdoc.Selection.PickObjects(ObjectType.Element, New elementParameterValueSelectionFilter(deleteProtect.parElementProtected, "0"), "Please pick elements to prevent being DELETED. ", selectionToRefs)

    Catch ex As Autodesk.Revit.Exceptions.OperationCanceledException
      Return Result.Cancelled
    End Try

    If selection IsNot Nothing Then
      If 0 < selection.Count Then

        Dim updateProjinfo As Element = GetProjectInfoElem(Nothing, Nothing)
        ' did not find the parameter. Did it get updated from the one in the Updater?
        If chkParExists(updateProjinfo, parProjProtectedIDs) = False Then Call setupParams()



        Call transStart("Protect Elements from Deletion", False)
        Dim firstFlg As Boolean = False
        Dim counterProtected As Integer = 0
        Dim counterUnprotected As Integer = 0
        Dim counterAlready As Integer = 0

        Dim errProjPars As String = ""

        For Each objRef As Reference In selection

          Dim id As ElementId = objRef.ElementId

          ' IDs already in the list are skipped and counted nowhere.
          If deleteProtectedIds.Contains(id) = False Then
            Dim ele As Element = id.myGetElement(Nothing)
            ' Writing "Y" returns the stored value; "notfound" means the element lacks the flag,
            ' so its id and type are reported and it stays unprotected.
            Dim s As String = GetSetParVal(ele, deleteProtect.parElementProtected, "Y", False, Nothing, False, Nothing, True, -1, firstFlg, False, Nothing, False, False)
            If s.ToLower = "notfound" Then
              errProjPars &= "Unable to protect element " & ele.Id.ToString & " of type: " & ele.GetType.ToString() & vbCrLf
            ElseIf Not String.IsNullOrEmpty(s) Then
              ' A Yes/No value reads back as "1" when the write took, and only then is the id
              ' added. Example: picking 101 and 205, where 205 lacks the flag, adds 101 and
              ' reports 205.
              If CInt(s) = 1 Then
                If deleteProtectedIds.Contains(id) = False Then
                  counterProtected += 1
                  deleteProtectedIds.Add(id)
                Else
                  counterAlready += 1
                End If
              Else
                counterUnprotected += 1
              End If
            End If
          End If

        Next
        ' The element flags are committed before the list is serialized and written in its own
        ' transaction.
        Call transStop(True, False, False)


        ' Serializes the whole list, not just the new IDs, with a trailing comma: IDs 101 and 205
        ' give "101,205,". getProtectedIDs parses this format.
        Dim s2 As String = ""
        For i As Integer = 0 To deleteProtectedIds.Count - 1
          s2 &= deleteProtectedIds(i).ToString & ","
        Next
        Call transStart("Updated Deletion Protected IDs", False)
        Call GetSetParVal(updateProjinfo, deleteProtect.parProjProtectedIDs, s2, False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
        ' Writing the switch "1" lets the StartProtectionTrigger call in main register the
        ' updater.
        Call GetSetParVal(updateProjinfo, deleteProtect.parProjProtect, "1", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
        Call transStop(True, False, False)

        Dim numSelected As Integer = selection.Count
        ' counterProtected counts only IDs added in this run; the total is the list size
        ' afterwards, with any per-element errors appended.
        TaskDialog.Show(Caption, String.Format("{0} new element{1} selected and protected  from DELETION, {2} in total." & vbCrLf & errProjPars, counterProtected, If(1 = counterProtected, "", "s"), deleteProtectedIds.Count))
      End If
    End If

    Return Result.Succeeded
  End Function

  Private Function unProtectElements() As Object
    'parameter and de-select

      If getWSIsEditable("Project Parameters", False, Nothing) = False Then MsgBox("Project Parameters are not editable and therefore Element protection cannot be altered. Current owner is " & getWSIsEditable("Project Parameters", True, Nothing)) : Return False

      Dim selection As IList(Of Reference) = Nothing
      Try
        ' The reverse of protectElements: only elements whose flag reads "1" can be picked.
        selection = mdoc.Selection.PickObjects(ObjectType.Element, New elementParameterValueSelectionFilter(deleteProtect.parElementProtected, "1"), "Please pick elements to remove from change prevention. ", selectionToRefs)

    Catch ex As Autodesk.Revit.Exceptions.OperationCanceledException
        Return Result.Cancelled
      End Try
      Dim errProjPars As String = ""
      If selection IsNot Nothing Then
        If 0 < selection.Count Then
          Call transStart("Remove Deletion Protection", False)
          Dim counterProtected As Integer = 0
          Dim counterUnprotected As Integer = 0

          For Each objRef As Reference In selection

            Dim id As ElementId = objRef.ElementId
            ' Elements flagged "1" but absent from the in-memory list are skipped, so the list
            ' decides what gets unprotected.
            If deleteProtectedIds.Contains(id) Then
              Dim ele As Element = id.myGetElement(Nothing)
              Dim s As String = GetSetParVal(ele, deleteProtect.parElementProtected, "N", False, Nothing, False, Nothing, True, -1, False, False, Nothing, False, False)
              If s.ToLower = "notfound" Then
                errProjPars &= "Unable to protect element " & ele.Id.ToString & " of type: " & ele.GetType.ToString() & vbCrLf
              ElseIf Not String.IsNullOrEmpty(s) Then
                ' Reading back "0" confirms the write; only then is the id removed from the list.
                If CInt(s) = 0 Then
                  counterProtected += 1
                  deleteProtectedIds.Remove(id)
                Else
                  counterUnprotected += 1
                End If
              End If
            End If
          Next
          Call transStop(True, False, False)

          ' Unlike protectElements, this leaves the switch unchanged; main's StopProtectionTrigger
          ' call then sets monitoring from the rebuilt list.
          Dim el As Element = GetProjectInfoElem(mdoc.Document, app)

          ' Same trailing-comma format as protectElements; removing every id writes an empty
          ' string.
          Dim s2 As String = ""
          For i As Integer = 0 To deleteProtectedIds.Count - 1
            s2 &= deleteProtectedIds(i).ToString & ","
          Next
          Call transStart("Updated Deletion Protected IDs", False)
          Call GetSetParVal(el, deleteProtect.parProjProtectedIDs, s2, False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
          Call transStop(True, False, False)


          TaskDialog.Show(Caption, String.Format("{0} element{1} removed from DELETION  protection, {2} in total.", counterProtected, If(1 = counterProtected, "", "s"), deleteProtectedIds.Count))
        End If
      End If

      Return Result.Succeeded
    End Function
  Public Function selectProtectedElements() As Integer
    If deleteProtectedIds.Count = 0 Then
      MsgBox("No items are currently DELETION protected. Nothing to highlight.")
      Return 0
    End If

    ' Replaces the current selection with all protected IDs and returns the resulting selection
    ' count.
    MYactiveUIDoc.uidoc.Selection.SetElementIds(deleteProtectedIds)
    selectProtectedElements = MYactiveUIDoc.uidoc.Selection.GetElementIds.Count
  End Function
  Public Function deselectProtectedElements() As Integer
    If deleteProtectedIds.Count = 0 Then
      MsgBox("No items are currently protected. Nothing to deselect.")
      Return 0
    End If

    ' Removes only protected IDs from the current selection, keeps the rest, and writes the
    ' selection back.
    Dim els As List(Of ElementId) = MYactiveUIDoc.uidoc.Selection.GetElementIds
    For Each id As ElementId In deleteProtectedIds
      If els.Contains(id) Then
        els.Remove(id)
      End If
    Next
    MYactiveUIDoc.uidoc.Selection.SetElementIds(els)
    deselectProtectedElements = MYactiveUIDoc.uidoc.Selection.GetElementIds.Count
  End Function
  Public Shared Function getProtectedIDs(ByVal doc As Autodesk.Revit.DB.Document, ByVal app As Autodesk.Revit.ApplicationServices.Application) As Boolean
    'make a lsit of the protected IDs
    Dim updateProjinfo As Element = GetProjectInfoElem(Nothing, Nothing)
    ' did not find the parameter
    If chkParExists(updateProjinfo, deleteProtect.parProjProtect) = False Then Command.deletionMonitored = False : deleteProtectedIds.Clear() : Return False
    Command.deletionMonitored = True
      Dim el As Element = GetProjectInfoElem(doc, app)
      Dim IDs As String = GetSetParVal(el, deleteProtect.parProjProtectedIDs, "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
        ' Clearing before parsing keeps IDs from an earlier load out of the rebuilt list.
        deleteProtectedIds.Clear()
    Try

      ' Splitting "101,205," yields "101", "205" and an empty final piece; CInt("") throws and the
      ' empty Catch ends the loop after the real IDs are added. Any non-numeric piece stops
      ' parsing at that point the same way, and the function still returns True.
      Dim idStrings As String() = IDs.Split(",")
        For i As Integer = 0 To UBound(idStrings)

          deleteProtectedIds.Add(New ElementId(CInt(idStrings(i))))
        Next
    Catch ex As Exception

    End Try

      Return True

  End Function
  Private Function setupParams() As Boolean

    ' check to make sure we have right, editable file and setup Project parameter if necessary
    Call setSharedParameterFileToZentaDex(False, True, False)
    Call setSharedParameterFileToZentaDex(False, False, False)
    ' Setup runs when any one of the three parameter checks returns False; when all pass, only the
    ' shared parameter file calls run.
    If chkDeleteProjParameter(deleteProtect.parProjProtectedIDs, False, Nothing) = False Or chkDeleteProjParameter(deleteProtect.parProjProtect, False, Nothing) = False Or chkDeleteProjParameter(deleteProtect.parElementProtected, False, Nothing) = False Then
      ' Both parameter worksets and the project-info element's workset must be editable; each
      ' failure returns False before the transaction opens and also skips the final cleanup call.
      If getWSIsEditable("Shared Parameters", False, Nothing) = False Then MsgBox("Shared Parameters are not editable. Currently owned by " & getWSIsEditable("Shared Parameters", True, Nothing)) : Return False
      If getWSIsEditable("Project Parameters", False, Nothing) = False Then MsgBox("Project Parameters are not editable. Currently owned by " & getWSIsEditable("Project Parameters", True, Nothing)) : Return False
      Dim prjElem As Autodesk.Revit.DB.Element = GetProjectInfoElem(MYactiveDoc.doc, MYactiveApp.app)

      If getWSIsEditable(prjElem.WorksetId, Nothing) = False Then MsgBox("Project Info is not editable and required parameters cannot be assigned. Currently owned by " & getWSOwnerbyId(prjElem.WorksetId, Nothing)) : Return False


      Call transStart("Updated Protected IDs", False)
      ' The IDs text definition is added to the shared parameter file and then created as a
      ' project parameter; the switch and the element flag follow as Yes/No.
      ParameterChkAddSharedParamToFileForge(deleteProtect.parProjProtectedIDs, "ZentaDex", True, True, Nothing, False, False, False, "")
      ParameterChkAddSharedParamToFileForge(deleteProtect.parProjProtectedIDs, "ZentaDex", False, True, SpecTypeId.String.Text, True, True, False, "")
      ParameterChkAddSharedParamToFileForge(deleteProtect.parProjProtect, "ZentaDex", False, True, SpecTypeId.Boolean.YesNo, True, False, False, "")

      Call chkCreateSharedProjectParameterForge(deleteProtect.parProjProtect, True, SpecTypeId.Boolean.YesNo, True, False, BuiltInParameterGroup.INVALID)
      ParameterChkAddSharedParamToFileForge(deleteProtect.parElementProtected, "ZentaDex", False, True, SpecTypeId.Boolean.YesNo, False, False, False, "")
      Call chkCreateSharedProjectParameterForge(deleteProtect.parProjProtectedIDs, True, SpecTypeId.String.Text, True, True, BuiltInParameterGroup.INVALID)
      ' The switch is set to "1" inside this transaction, before StartProtectionTrigger, so that
      ' call registers the updater without forcing.
      Call GetSetParVal(prjElem, deleteProtect.parProjProtect, "1", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
        'new param, shared, instance
        Dim useCats As CategorySet = allCatsBindable(False, 2, False)
      ParameterGetSharedDefinition(deleteProtect.parElementProtected, "")
      ' Binds the element flag to the categories from allCatsBindable, so only elements in those
      ' categories can carry protection.
      chkCreateSharedProjectParameterAndAssociateToProjectOrCatsForge(deleteProtect.parElementProtected, True, SpecTypeId.Boolean.YesNo, True, Nothing, False, True, useCats, "", False, BuiltInParameterGroup.INVALID, False, "")
      Command.deletionMonitored = True
      ' check state
      StartProtectionTrigger(MYactiveDoc.doc, MYactiveApp.app, False)
      Call transStop(True, False, False)
    End If

    'cleanup and initial monitoring state
    Call setSharedParameterFileToZentaDex(True, False, False)
    Return True
  End Function

#End Region
End Class
