' Lets the user pick group types in the active Revit document to ungroup and purge. Execute
' prepares shared document state, runs the license check and hands off to groups(). If the
' document has no group instance, groups() offers to delete every group type. Otherwise it lists
' the group types with their id, name and instance count for the user to pick from. For each
' picked type it ungroups the instances on editable worksets, with ungroupAttachedGroups
' ungrouping attached groups first, then deletes the picked types, all within a transaction begun
' by transStart and ended by transStop.
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI

<Transaction(TransactionMode.Manual)>
<Journaling(JournalingMode.UsingCommandData)>
Public Class groupCleanup
    Implements IExternalCommand
    Public Shared app As Autodesk.Revit.ApplicationServices.Application
    Public Shared commandData As Autodesk.Revit.UI.ExternalCommandData
    ''' <summary>
    ''' Column separator in the table strings built by groups() and read back by advancedErrorlogbox
    ''' and stringToArray; rowSplit ends each row.
    ''' </summary>
    Public Shared splitChar As String = "{"
    Public Shared rowSplit As String = "}"

    Public Function Execute(ByVal commandData As Autodesk.Revit.UI.ExternalCommandData, ByRef message As String, ByVal elements As Autodesk.Revit.DB.ElementSet) As Autodesk.Revit.UI.Result Implements Autodesk.Revit.UI.IExternalCommand.Execute
        Dim uiApp As UIApplication = commandData.Application
        Dim app As Autodesk.Revit.ApplicationServices.Application = uiApp.Application
        Dim doc As Document = uiApp.ActiveUIDocument.Document

        ' Runs before groups(), whose collectors and edits all use MYactiveDoc.doc rather than the
        ' local doc above.
        myDocInit(commandData)

        timedLicenseCheck.regularCheckLicense()

        groups()
        transStop(True, False, False)
        Return Result.Succeeded
    End Function


    Public Shared Function groups() As Boolean
        Dim collector As New FilteredElementCollector(MYactiveDoc.doc)
        collector.OfClass(GetType(Group))
        Dim groupTypeIds As New List(Of ElementId)
        Dim groupElems = collector.ToElements

        ' With no instances at all, every GroupType in the document is offered for deletion in a
        ' single transaction.
        If groupElems.Count = 0 Then

            If MsgBoxResult.Yes = MsgBox("There are no group instances in this project. Remove unused GroupTypes?", vbYesNo) Then
                Dim purgeGroups = New FilteredElementCollector(MYactiveDoc.doc).OfClass(GetType(GroupType)).ToElementIds
                transStart("Group Deletion", False)
                Dim t1 As Integer = 0
                Dim t2 As Integer = 0
                For Each ID In purgeGroups
                    ' Delete returns the removed ids and Nothing counts as a failure, so t1 plus
                    ' t2 equals the number of types tried.
                    If MYactiveDoc.doc.Delete(ID) IsNot Nothing Then
                        t1 = t1 + 1
                    Else
                        t2 = t2 + 1
                    End If
                Next
                MsgBox("Deleted " & t1 & " group types." & vbCrLf & "Failed to delete " & t2 & " group types.")
                transStop(True, False, False)
                Return True
            Else
                Return False
            End If
        End If
        ' Adds each type that has at least one instance, once only, before the unused types are
        ' appended.
        For Each grupa As Group In groupElems

            If groupTypeIds.Contains(grupa.GroupType.Id) = False Then
                groupTypeIds.Add(grupa.GroupType.Id)
            End If

        Next
        Dim actStr As String = ""
        Dim unusedGroupTypes As List(Of ElementId) = getUnusedGroupTypes()
        groupTypeIds = myConcat(groupTypeIds, unusedGroupTypes)

        For Each ID In groupTypeIds

            Dim gt As GroupType = MYactiveDoc.doc.GetElement(ID)
            ' Each row is id{name{count}; a type with id 123 named Desk with 2 instances adds
            ' 123{Desk{2}.
            actStr = actStr & gt.Id.ToString & splitChar & gt.Name & splitChar & gt.Groups.Size & rowSplit
        Next

        Dim str As String = actStr

        Dim temp As String = advancedErrorlogbox(str, "Select group types to be UNGROUPED/Purged", "Ungroup", splitChar, rowSplit, "ID{Group{Count", True, "GROUP UNGROUPER", True, 1.0, 2, 0, Nothing, False, True, Nothing, True, True, True, "", False, False, Nothing, False, Nothing, False)

        ' A reply of Nothing or "2" ends the command before any transaction is started.
        If temp Is Nothing Then
            Return False
        ElseIf temp = "2" Then
            Return False
        Else

            ' Column 0 of each returned row holds a type id as text, converted back to an
            ' ElementId in both loops below.
            Dim u As String(,) = stringToArray(temp, False, rowSplit, splitChar, -1, -1)


            Dim message As String = ""

            transStart("Ungroup", False)
            Dim ungrouped As Integer = 0
            Dim attachedGrouped As Integer = 0
            Dim lockedTypeIds As New List(Of ElementId)
            For k = 0 To u.GetUpperBound(0)

                Dim id As ElementId = New ElementId(CInt(u(k, 0)))

                Dim gr = CType(MYactiveDoc.doc.GetElement(id), GroupType).Groups.ForwardIterator
                gr.Reset()
                While gr.MoveNext
                    Dim grup As Group = gr.Current
                    ' Instances on worksets that cannot be edited are skipped and listed in the
                    ' result. Their type is not passed to Delete below.
                    If getWSIsEditable(grup.WorksetId, Nothing) Then
                        ' Attached groups whose parent name equals this type's name are ungrouped
                        ' before the instance itself, and their number is added to
                        ' attachedGrouped.
                        attachedGrouped = attachedGrouped + ungroupAttachedGroups(grup.GroupType.Name)
                        grup.UngroupMembers()
                        ungrouped = ungrouped + 1
                    Else
                        message = message & "Unable to ungroup Group instance of " & grup.GroupType.Name & rowSplit
                        lockedTypeIds.Add(id)
                    End If
                End While


            Next
            Dim deleted As Integer = 0
            For k = 0 To u.GetUpperBound(0)

                Dim id As ElementId = New ElementId(CInt(u(k, 0)))

                ' A type with an instance that could not be ungrouped stays in the document.
                If Not lockedTypeIds.Contains(id) Then
                    MYactiveDoc.doc.Delete(id)
                    ' Counts each id passed to Delete whether or not Delete removed anything.
                    deleted = deleted + 1
                End If


            Next
            transStop(True, False, False)

            ' Rows split on "}", so the three counts become three rows, "}}" leaves an empty row,
            ' and the per-instance failure rows follow.
            message = "Ungrouped " & ungrouped & " group instances}Ungrouped " & attachedGrouped & " attached groups}Deleted " & deleted & " Group Types}}" & message
            advancedErrorlogbox(message, "Result", "OK", splitChar, rowSplit, "Message{Group", False, "GROUP UNGROUPER", False, 1.0, 0, 0, Nothing, False, True, Nothing, True, True, True, "", False, True, Nothing, False, Nothing, False)


        End If

    End Function


    Public Shared Function getUnusedGroupTypes() As List(Of ElementId)
        Dim grpTypIDs As New List(Of ElementId)
        Dim collector As New FilteredElementCollector(MYactiveDoc.doc)
        collector.OfClass(GetType(GroupType))
        Dim grpTyps = collector.ToElementIds
        Dim remGroupsTypIDs As New List(Of ElementId)
        For Each GT In grpTyps
            ' A type counts as unused when its Groups collection is empty.
            If CType(MYactiveDoc.doc.GetElement(GT), GroupType).Groups.Size <= 0 Then
                remGroupsTypIDs.Add(GT)
            End If
        Next
        Return remGroupsTypIDs
    End Function


    ''' <summary>
    ''' Scans every group in the document on each call and returns how many it ungrouped; groups()
    ''' calls it once per editable instance.
    ''' </summary>
    Public Shared Function ungroupAttachedGroups(ByVal gName As String) As Integer
        Dim collector As New FilteredElementCollector(MYactiveDoc.doc)
        collector.OfClass(GetType(Group))
        Dim grpTypIDs As New List(Of ElementId)
        Dim grups = collector.ToElements
        Dim cnt As Integer = 0
        For Each GRP As Group In grups
            Dim parentParam As Parameter = GRP.Parameter(BuiltInParameter.GROUP_ATTACHED_PARENT_NAME)
            ' Groups lacking the attached-parent parameter are skipped, and String.Equals compares
            ' ordinally, so the names must match exactly, case included.
            If parentParam IsNot Nothing AndAlso String.Equals(parentParam.AsString, gName) Then
                GRP.UngroupMembers()
                cnt = cnt + 1
            End If
        Next

        Return cnt
    End Function


End Class
