' Builds one 3D view per user-chosen level that shows only the elements tied to that level. For
' each level it deletes the level inside a transaction and then rolls that transaction back. The
' ids that Delete returns are kept as the level's dependents. It then creates or reuses a view
' named "Isolated-" plus the level name, hides everything hideable in it and unhides only those
' dependents. Command.batchMode is set during the trial delete so that viewAddedUpdater skips its
' work. All per-level transactions run inside one TransactionGroup. Results are gathered as "{"
' and "}" delimited text and shown at the end.
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.ApplicationServices

<Transaction(TransactionMode.Manual)> _
<Journaling(JournalingMode.UsingCommandData)> _
Public Class levelisolator
    Implements IExternalCommand

    Public Shared mdoc As UIDocument
    Public Shared app As Autodesk.Revit.ApplicationServices.Application
    Public Shared commandData As ExternalCommandData
    Public Function Execute(commandData As ExternalCommandData, ByRef message As String, elements As ElementSet) As Result Implements IExternalCommand.Execute
        Dim app = commandData.Application.Application
        Dim doc = commandData.Application.ActiveUIDocument.Document
        mdoc = commandData.Application.ActiveUIDocument
        myDocInit(commandData)
        timedLicenseCheck.regularCheckLicense()
        transStop(True, False)
        main()
        transStop(True, False)
        ' Clears the flag again after main returns, because main can exit early while the flag is
        ' still set.
        Command.batchMode = False
    End Function
    Public Shared Sub main()
        Dim feedback = ""
        Dim createdViews As New List(Of ElementId)
        ' av is the active view on entry; it is compared against each level below.
        Dim av = setActiveView()
        Dim LL As List(Of Element) = getLevels()
        Dim levels As New List(Of Level)
        For Each lev As Element In LL
            ' The collector only returns Level instances, so TryCast succeeds for each element.
            levels.Add(TryCast(lev, Level))
        Next
        levels = selectLevels(levels, "Select Levels for Isolation", "Create Views", False, "LEVEL ISOLATOR")
        ' Nothing means the user cancelled the level selection dialog, so no views are built.
        If levels Is Nothing Then Exit Sub
        Dim tg = New TransactionGroup(MYactiveDoc.doc, "Isolated Level Views")
        tg.Start()
        For Each l In levels
            transStart("ZentaDex")
            Dim newIds As New List(Of ElementId)
            Try
                Command.batchMode = True
                ' Deleting a level also deletes its plan views. So when the active plan view
                ' belongs to this level, a 3D view is opened and made active before the trial
                ' delete.
                Dim levParam = av.Parameter(BuiltInParameter.PLAN_VIEW_LEVEL)
                If levParam IsNot Nothing Then
                    If levParam.AsString = l.Name Then
                        Dim v3 As View = getViewByName(, l.Document, ViewType.ThreeD)
                        If v3 Is Nothing Then
                            transStart("Create 3D View")
                            v3 = create3d(l.Document)
                            transStop(True)
                        End If
                        If v3 IsNot Nothing Then
                            ' The open transaction is committed before changing the active view
                            ' and restarted afterwards, because Revit will not switch the active
                            ' view while a transaction is open.
                            transStop(True)
                            openView(v3.Id, , "")
                            MYactiveUIDoc.uidoc.ActiveView = v3
                            transStart("ZentaDex")
                        Else
                            feedback &= l.Name & "{Unable to create Isolated view}"
                            Continue For
                        End If
                    End If
                End If
                ' A non-empty string is the reason the level cannot be edited. It goes into the
                ' feedback, nothing is deleted, and newIds stays empty.
                Dim ok = myIsItemeditable(l)
                If Not String.IsNullOrWhiteSpace(ok) Then
                    feedback &= ok & "}"
                Else
                    ' Delete returns the ids of the level and of every element removed along with
                    ' it; these ids define what the isolated view will show.
                    newIds = MYactiveDoc.doc.Delete(l.Id)
                End If
            Catch ex As Exception
                MsgBox(ex.Message)
                writelog(ex.Message & vbNewLine & ex.StackTrace)
            End Try
            ' The rollback restores everything the trial delete removed, so only the id list
            ' survives from that transaction.
            transRollBack()
            Command.batchMode = False

            If newIds.Count = 0 Then
                feedback &= l.Name & "{has no associated elements}"
                Continue For
            End If
            transStart("Create " & l.Name)
            Dim nam = "Isolated-" & l.Name
            Dim v3View As View3D = Nothing
            ' When the helper returns False, a new 3D view is created. Otherwise v3View is taken
            ' from its ByRef argument.
            If Not chkViewExists_Delete(nam, , v3View) Then
                v3View = create3d(MYactiveDoc.doc)
            End If
            If v3View IsNot Nothing Then
                v3View.Name = nam
                Dim req As Boolean = True
                ' The loop runs at most twice. On the first pass req is True, so the hide/unhide
                ' is committed and a new transaction started. The second pass collects the view's
                ' elements again, repeats the hide/unhide, records the view and exits.
                Do
                    Dim txt = ""
                    Dim filteredViewElements = getAllElementsInView(v3View, l.Document)
                    Dim [set] As New List(Of ElementId)
                    For Each eid In filteredViewElements
                        ' Only elements the view reports as hideable are passed to HideElements.
                        If myGetElement(eid).CanBeHidden(v3View) Then
                            [set].Add(eid)
                        End If
                    Next
                    If [set].Count = 0 Then
                        feedback &= l.Name & "{has no associated elements}"
                        MYactiveDoc.doc.Delete(v3View.Id)
                        ' Continue For here leaves the Do loop and moves on to the next level.
                        Continue For
                    Else
                        ' Everything is hidden first and then the level's dependents are unhidden,
                        ' so only those dependents stay visible.
                        v3View.HideElements([set])
                    End If
                    [set].Clear()
                    Dim hideableElems As New List(Of Element)
                    For Each eid In newIds
                        If myGetElement(eid).CanBeHidden(v3View) Then
                            [set].Add(eid)
                            hideableElems.Add(myGetElement(eid))
                        End If
                    Next
                    If [set].Count = 0 Then
                        feedback &= l.Name & "{has no associated elements}"
                        MYactiveDoc.doc.Delete(v3View.Id)
                        Continue For
                    Else
                        v3View.UnhideElements([set])
                    End If
                    ' The braces act as field separators that advancedErrorlogbox splits on with
                    ' the "{" and "}" arguments below.
                    txt += l.Name & "{Created view{" & v3View.Name & "}"
                    If req = False Then
                        createdViews.Add(v3View.Id)
                        feedback += txt
                        Exit Do
                    Else
                        txt = ""
                        req = False
                        transStop(True)
                        transStart("Create " & l.Name)
                    End If
                Loop
            End If
            transStop(True)
        Next
        ' Committing the group ends the per-level transactions started inside it.
        tg.Commit()
        advancedErrorlogbox(feedback, "View Creation Log", , "{", "}", "Info{Info{Info", , , , , , , , , , , , , , , , False)
        If createdViews.Count > 0 Then
            ' Views are only offered for opening when at least one was recorded on a completed
            ' second pass.
            If MsgBoxResult.Yes = MsgBox("Open Views", MsgBoxStyle.YesNo) Then
                For Each id In createdViews
                    openView(id)
                Next
            End If
        End If
    End Sub
    ''' <summary>
    ''' localDoc falls back to the active document. The collector keeps Level instances and excludes
    ''' element types.
    ''' </summary>
    Public Shared Function getLevels(Optional localDoc As Document = Nothing, Optional wild As Boolean = False) As List(Of Element)
        If localDoc Is Nothing Then localDoc = MYactiveDoc.doc
        Dim levelFilter As ElementClassFilter = New ElementClassFilter(GetType(Level))
        Dim allLevels As List(Of Element) = New FilteredElementCollector(localDoc) _
            .WherePasses(levelFilter) _
            .WhereElementIsNotElementType() _
            .ToElements()
        Return allLevels
    End Function
End Class
