' Places and removes annotation tags in the active Revit view through a dialog-driven command.
' Execute shows tagViewForm over and over. Each confirmed run opens one TransactionGroup,
' optionally deletes existing tags of the chosen categories, then tags families, walls and rooms
' in that order, and shows the log it has built up. The log is one string of brace-delimited
' entries, which the log box splits with the same braces. tagRoomsinView tags only rooms that have
' no tag yet, then deleteHiddenTags removes any new room tag that is not visible once the
' annotation crop is shrunk to zero.
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports System.Collections.Generic
Imports System.Drawing
Imports System.IO
Imports System.Windows.Forms
Imports System.Linq

<Transaction(TransactionMode.Manual)> _
<Regeneration(RegenerationOption.Manual)> _
<Journaling(JournalingMode.NoCommandData)> _
Partial Public Class tagView
    Implements IExternalCommand
    ''' <summary>
    ''' Shared across every call in the session. The initializer runs when the class is first used,
    ''' and Execute rebuilds the list before each tagging run so it matches the links loaded at that
    ''' moment.
    ''' </summary>
    Public Shared linkedDocs As List(Of Document) = Utils.GetLinkedDocuments(MYactiveDoc.doc, "").ToList
    ''' <summary>
    ''' Keeps the clash-detection checkbox state from the last OK run, so it outlives the command.
    ''' </summary>
    Public Shared tagViewClashDetect As Boolean = True
    Public Function Execute(ByVal commandData As ExternalCommandData, ByRef message As String, ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute

        Dim rvtApp = commandData.Application.Application
        Dim app = commandData.Application.Application
        Utils.myDocInit(commandData)
        timedLicenseCheck.regularCheckLicense()
        ' Nothing below reassigns this, so the command returns Succeeded whenever the dialog loop
        ' ends without an exception.
        Dim ret As Result = Result.Succeeded ' assume success
        Dim doc As Document = commandData.Application.ActiveUIDocument.Document
        Dim tagLog As String = ""
        Dim mytransGroup As TransactionGroup
        Dim myActiveView As Autodesk.Revit.DB.View = Utils.setActiveView(Nothing, Nothing)
        Dim inScheduleView As Boolean = False
        ' True only for views looking straight up or down the Z axis, within a 0.001 tolerance;
        ' the form uses this to set up its options.
        Dim dirView As Boolean = myActiveView.ViewDirection.nearlyequals(New XYZ(0, 0, 1), 0.001, False, False, -1) Or myActiveView.ViewDirection.nearlyequals(New XYZ(0, 0, -1), 0.001, False, False, -1)
        Dim tagForm = New tagViewForm(inScheduleView, dirView)

        ' Each OK result performs one run and then shows the dialog again. Any other dialog result
        ' ends the command.
        While tagForm.ShowDialog = DialogResult.OK
            Dim selectedcats As List(Of Category) = Utils.getcatsfromstringlist(tagViewForm.selectedCats)
            tagLog = ""
            ' The pressed button is identified by the name of the form's active control.
            ' setSuperFamilyIDS is called only for the main OK button, before the group opens.
            If tagForm.ActiveControl.Name = tagForm.cmdOK.Name Then
                setSuperFamilyIDS(doc, Nothing)
            End If
            ' The group gathers the transactions the helpers commit into a single undo entry for
            ' this run.
            mytransGroup = New TransactionGroup(doc, "Tagging Families")
            mytransGroup.Start()
            Try
            ' Each branch adds its output to tagLog. Delete buttons skip tagging entirely, and
            ' cmdDelAllTags passes no category list.
            Select Case tagForm.ActiveControl.Name
                Case tagForm.cmdOK.Name
                    ' Existing tags are deleted before new ones are placed, so the later clash
                    ' checks and the already-tagged room filter do not count them.
                    If tagForm.cbDelExi.Checked Then
                        tagLog += deleteTagFamilies(myActiveView, selectedcats)
                    End If
                    tagViewClashDetect = tagForm.cbClashDetect.Checked
                    Dim clash As Boolean = False
                    Dim showclash As Boolean = True
                    linkedDocs.Clear()
                    linkedDocs = Utils.GetLinkedDocuments(MYactiveDoc.doc, "").ToList
                    ' The clash flag is passed by reference to each tagging call. The form values
                    ' are read from shared members of tagViewForm, while the checkboxes are read
                    ' from the instance.
                    tagLog += tagFamiliesinView(myActiveView, selectedcats, tagViewForm.tagOrigin, tagViewForm.withLeader, tagViewForm.tagRotation,
                                                0.4, Nothing, clash, tagForm.lbMultiCat.Text, tagForm.cbClashDetect.Checked, showclash,
                                                tagForm.cbSubFamilies.Checked, tagForm.cbIncLinks.Checked, Nothing, Nothing)
                    tagLog += tagWallsinView(myActiveView, selectedcats, tagViewForm.tagOrigin, tagViewForm.withLeader, tagViewForm.tagRotation,
                                             clash, tagForm.lbMultiCat.Text, tagForm.cbClashDetect.Checked, tagForm.cbIncLinks.Checked,
                                             Nothing, Nothing, Nothing)
                    tagLog += tagRoomsinView(myActiveView, selectedcats, tagViewForm.tagOrigin, tagViewForm.withLeader, tagViewForm.tagRotation,
                                             clash, tagForm.lbMultiCat.Text, tagForm.cbClashDetect.Checked, Nothing, tagForm.cbIncLinks.Checked)

                    If clash Then
                        MsgBox("Unable to locate all tags to avoid clashing with other tags or families")
                    End If

                Case (tagForm.cmdDeleteExi.Name)
                    tagLog += deleteTagFamilies(myActiveView, selectedcats)

                Case (tagForm.cmdDelAllTags.Name)
                    tagLog += deleteTagFamilies(myActiveView)

            End Select
            ' Assimilate merges all committed inner transactions into one undo step and ends the
            ' group.
            mytransGroup.Assimilate()
            Finally
                ' The group is still Started here only if an exception skipped Assimilate; rolling
                ' back then undoes every step of this run.
                If mytransGroup.GetStatus() = TransactionStatus.Started Then
                    mytransGroup.RollBack()
                End If
                mytransGroup.Dispose()
            End Try
            ' Runs once per loop pass, after the group is closed. The "{" and "}" separators and
            ' the three-column header match the Inf1{Inf2{Inf3 entries the helpers write.
            Utils.advancedErrorlogbox(tagLog, "Tag Log", "OK", "{", "}", "Inf1{Inf2{Inf3", False, "TAG VIEW", False, 1, 0, 0,
                                      Nothing, False, True, Nothing, True, True, True, "", False, False, Nothing, True, Nothing, False)
        End While

        Return ret
    End Function

    ''' <summary>
    ''' Shared state that stays alive between calls and commands for as long as the class is loaded.
    ''' </summary>
    Public Shared superFamilies As List(Of ElementId)
    Public Shared superDoc As Document
    Public Shared supFam As List(Of Element)

    ''' <summary>
    ''' Tags families, walls and rooms in one view, in that order, and returns their joined logs.
    ''' When roomRef is given, room tagging is limited to that single room.
    ''' </summary>
    Public Shared Function tagAllItemsinView(ByVal v As Autodesk.Revit.DB.View,
                                             ByVal cl As List(Of Category),
                                             ByVal tagorigin As textOrigin,
                                             ByVal withLeader As Boolean,
                                             ByVal tagRotation As Utils.tagRot,
                                             ByVal wallOffset As Double,
                                             ByVal room As Architecture.Room,
                                             ByRef returnedClashDetect As Boolean,
                                             ByVal lbMultiCat As String,
                                             ByVal cbClashDetect As Boolean,
                                             ByVal ignoreRoomCnt As Boolean,
                                             ByVal cbSubFamilies As Boolean,
                                             ByVal incLinks As Boolean,
                                             Optional ByVal roomRef As Reference = Nothing,
                                             Optional ByRef tags As List(Of IndependentTag) = Nothing) As String
        Dim tagLog As String = ""
        ' A list is always supplied, so the family and wall taggers can add the tags they create.
        ' Room tags are not added to it.
        If tags Is Nothing Then
            tags = New List(Of IndependentTag)
        End If
        tagLog += tagFamiliesinView(v, cl, tagorigin, withLeader, tagRotation, wallOffset, room, returnedClashDetect, lbMultiCat, cbClashDetect, ignoreRoomCnt, cbSubFamilies, incLinks, roomRef, tags)
        tagLog += tagWallsinView(v, cl, tagorigin, withLeader, tagRotation, returnedClashDetect, lbMultiCat, cbClashDetect, incLinks, room, roomRef, tags)
        Dim rms As List(Of Architecture.Room) = Nothing
        ' rms stays Nothing without a roomRef, which makes tagRoomsinView collect every room in
        ' the view itself.
        If roomRef IsNot Nothing Then
            rms = New List(Of Architecture.Room)
            rms.Add(roomRef.myGetElement(Nothing))
        End If
        tagLog += tagRoomsinView(v, cl, tagorigin, withLeader, tagRotation, returnedClashDetect, lbMultiCat, cbClashDetect, rms, incLinks)
        Return tagLog

    End Function

    ''' <summary>
    ''' Gathers both independent tags and spatial (room-type) tags for the view and categories, then
    ''' deletes them in one call. The helper functions decide what a Nothing category list selects.
    ''' </summary>
    Public Shared Function deleteTagFamilies(ByVal v As Autodesk.Revit.DB.View,
                                              Optional cl As List(Of Category) = Nothing) As String
        Dim tagsToDelete As New List(Of ElementId)
        For Each tg As IndependentTag In getTagsofCategoriesInView(v, cl)
            tagsToDelete.Add(tg.Id)
        Next
        For Each sp As SpatialElementTag In getSpatialTagsofCategoriesInView(v, cl)
            tagsToDelete.Add(sp.Id)
        Next
        Dim tagLog As String = ""
        Dim t As Transaction = Nothing
        If tagsToDelete.Count > 0 Then
            Dim startTrans As Boolean = False

            ' A transaction is opened only when none is active, so the method works both
            ' standalone and inside a caller's transaction. When the caller's group has no open
            ' transaction, the document is not modifiable, so this path also runs.
            If Not v.Document.IsModifiable Then
                t = New Transaction(v.Document, "Delete Tags")
                t.Start()
                startTrans = True
            End If
            ' The count comes from Delete's returned ids, which can include dependent elements, so
            ' it may be higher than tagsToDelete.Count.
            Dim cnt As Integer = v.Document.Delete(tagsToDelete).Count
            If startTrans = True Then
                t.Commit()
            End If
            Utils.transStop(False, False, False)
            tagLog += v.Name & "{Deleted " & cnt & " tags}"
        Else
            tagLog += v.Name & "{No tags to delete}"
        End If
        Return tagLog
    End Function

    ''' <summary>
    ''' Tags rooms in a view that do not yet have a room tag. It resolves rooms from the host or
    ''' from linked models, skips rooms that are already tagged, places the new tags, and then
    ''' removes any that end up outside the crop.
    ''' </summary>
    Public Shared Function tagRoomsinView(ByVal v As Autodesk.Revit.DB.View,
                                          ByVal cats As List(Of Category),
                                          ByVal mytextOrigin As tagView.textOrigin,
                                          ByVal withLeader As Boolean,
                                          ByVal tagRotation As Utils.tagRot,
                                          Optional ByRef retTagClash As Boolean = False,
                                          Optional ByVal multiCatTagName As String = "<None>",
                                          Optional ByVal clashD As Boolean = False,
                                          Optional ByVal rms As List(Of Architecture.Room) = Nothing,
                                          Optional ByVal incLinks As Boolean = False) As String
        ' A null or empty category list, or a null view, returns before anything is tagged.
        If cats Is Nothing Then
            Return False
        ElseIf cats.Count = 0 Then
            Return False
        ElseIf v Is Nothing Then
            Return False
        End If
        Dim newCats As New List(Of Category)
        ' Only the Rooms category is kept. cats is narrowed to it so that the later tag lookup
        ' considers only room tags.
        For Each cc As Category In cats
            If cc IsNot Nothing Then
                If cc.Id.IntegerValue = BuiltInCategory.OST_Rooms Then
                    newCats.Add(cc)
                    cats = newCats
                    Exit For
                End If
            End If
        Next
        ' Returning Nothing when Rooms was not selected lets callers add the result to their log
        ' without adding any text.
        If newCats.Count = 0 Then
            Return Nothing
        End If

        Dim refs As New List(Of Reference)
        ' Without a room list, the rooms are collected from the view. The collection helper is
        ' expected to fill refs, because refs drives the tagging below.
        If rms Is Nothing Then
            rms = New List(Of Architecture.Room)
            ' Elevation views take rooms from the helper's returned elements. Plan views resolve
            ' each collected reference, reading it from the link document when the reference
            ' points into a link.
            If isElev(v) Then
                Dim eleRms As List(Of Element) = UpdGetCatElementsinElevationView(v, rms, Utils.getCatbyID(BuiltInCategory.OST_Rooms, Nothing), False, incLinks, refs, False, True, Nothing)
                For Each er As Element In eleRms
                    rms.Add(TryCast(er, Architecture.Room))
                Next
            Else
                updGetCatElementsinPlanView(v, rms, Utils.getCatbyID(BuiltInCategory.OST_Rooms, Nothing), False, incLinks, refs, False, True, Nothing)
                For Each rf As Reference In refs
                    Dim MyLI As RevitLinkInstance = rf.myGetLinkInstance
                    If MyLI Is Nothing Then
                        rms.Add(TryCast(rf.myGetElement(Nothing), Architecture.Room))
                    Else
                        rms.Add(TryCast(rf.myGetElement(MyLI.GetLinkDocument), Architecture.Room))
                    End If
                Next
            End If
        Else
            ' A room list supplied by the caller is treated as host rooms, so each reference is
            ' built with no link document.
            For Each rm As Architecture.Room In rms
                refs.Add(rm.myGetReference(Nothing))
            Next
        End If
        Dim tgs As List(Of SpatialElementTag) = getSpatialTagsofCategoriesInView(v, cats)
        Dim linkIds As New List(Of mylinkedID)
        ' Records the room each existing tag points to, including tags of linked rooms via linkId,
        ' so those rooms are filtered out below and never get a second tag.
        For Each rT As SpatialElementTag In tgs
            Dim linkId As Reference = Nothing
            Dim rm As Autodesk.Revit.DB.Element = getAssociatedSpace(rT, linkId)
            If rm IsNot Nothing Then
                linkIds.Add(New mylinkedID(linkId))
            End If
        Next
        Dim refsToTag As New List(Of Reference)
        For Each rf As Reference In refs
            If myContainsRef(linkIds, rf) Then
            Else
                refsToTag.Add(rf)
            End If
        Next
        refs = refsToTag
        Dim tagLog As String = ""
        Dim tagList As New List(Of RoomTag)
        If refs.Count > 0 Then
            ' The transaction is started only if the document is not already modifiable, and is
            ' committed only in that case.
            Dim startTrans As Boolean = Not v.Document.IsModifiable
            Dim t As New Transaction(v.Document, "Placing Tags")
            If startTrans Then
                t.Start()
            End If
            For Each lName As Reference In refs
                Dim currRoom As Architecture.Room = lName.myGetElement(Nothing)
                Dim currRname As String = currRoom.Name
                ' Rooms with no Location are skipped without a log entry.
                If currRoom.Location IsNot Nothing Then
                    Dim MyLI As RevitLinkInstance = lName.myGetLinkInstance
                    ' Identity for host rooms. For linked rooms this is the link's total
                    ' transform, which maps the room point into host coordinates.
                    Dim cT As Transform = Transform.Identity
                    If MyLI IsNot Nothing Then
                        cT = MyLI.GetTotalTransform
                    End If
                    Dim lp As LocationPoint = TryCast(currRoom.Location, LocationPoint)
                    Dim loc As XYZ = lp.Point
                    If loc IsNot Nothing Then
                        loc = cT.OfPoint(loc)
                        ' A linked room needs a LinkElementId made from both the link instance and
                        ' the room; a host room uses the room id alone.
                        If currRoom.Document.IsLinked Then
                            Dim elId As New LinkElementId(MyLI.Id, currRoom.Id)
                            ' In views whose direction nearly equals +Z, the tag is placed
                            ' directly at the transformed room point's X and Y.
                            If v.ViewDirection.nearlyequals(XYZ.BasisZ, 0.001, False, True, -1) Then
                                Dim newTg As RoomTag = v.Document.Create.NewRoomTag(elId, New UV(loc.X, loc.Y), v.Id)
                                If newTg IsNot Nothing Then
                                    tagList.Add(newTg)
                                    newTg.myRotateTag(tagRotation)
                                    tagLog += "Room{Created Tag{" & currRoom.Name & "}"
                                Else
                                    tagLog += "FAILED{Tag creation failed{" & currRoom.Name & "}"
                                End If
                            Else
                                ' In other views the tag is created at a provisional UV and then
                                ' moved onto the transformed bounding-box midpoint. For example, a
                                ' transformed box from (0,0,0) to (10,4,3) gives U = 10 + 4 = 14
                                ' and V = the midpoint's Z.
                                Dim bb As BoundingBoxXYZ = currRoom.BoundingBox(Nothing)
                                Dim newLoc As XYZ = cT.OfPoint(bb.myMidPoint)
                                Dim p1 As XYZ = cT.OfPoint(bb.Max)
                                Dim p2 As XYZ = cT.OfPoint(bb.Min)
                                Dim provisionalUV As New UV(p1.X - p2.X + p1.Y - p2.Y, newLoc.Z)
                                Dim newTg As RoomTag = v.Document.Create.NewRoomTag(elId, provisionalUV, v.Id)
                                If newTg IsNot Nothing Then
                                    tagList.Add(newTg)
                                    newTg.myRotateTag(tagRotation)
                                    Dim loc2 As XYZ = TryCast(newTg.Location, LocationPoint).Point
                                    ' The move vector is the target point minus the tag's actual
                                    ' position, so the tag ends up on newLoc whatever point the
                                    ' provisional UV produced.
                                    ElementTransformUtils.MoveElement(v.Document, newTg.Id, newLoc.Subtract(loc2))
                                    tagLog += "Room{Created Tag{" & currRoom.Name & "}"
                                Else
                                    tagLog += "FAILED{Tag creation failed{" & currRoom.Name & "}"
                                End If
                            End If

                        Else
                            Dim elId As New LinkElementId(currRoom.Id)
                            If v.ViewDirection.nearlyequals(XYZ.BasisZ, 0.001, False, True, -1) Then
                                Dim newTg As RoomTag = v.Document.Create.NewRoomTag(elId, New UV(loc.X, loc.Y), v.Id)
                                If newTg IsNot Nothing Then
                                    tagList.Add(newTg)
                                    newTg.myRotateTag(tagRotation)
                                    tagLog += "Room{Created Tag{" & currRoom.Name & "}"
                                Else
                                    tagLog += "FAILED{Tag creation failed{" & currRoom.Name & "}"
                                End If
                            Else
                                Dim bb As BoundingBoxXYZ = currRoom.BoundingBox(Nothing)
                                Dim newLoc As XYZ = cT.OfPoint(bb.myMidPoint)
                                Dim p1 As XYZ = cT.OfPoint(bb.Max)
                                Dim p2 As XYZ = cT.OfPoint(bb.Min)
                                Dim provisionalUV As New UV(p1.X - p2.X + p1.Y - p2.Y, newLoc.Z)
                                Dim newTg As RoomTag = v.Document.Create.NewRoomTag(elId, provisionalUV, v.Id)
                                If newTg IsNot Nothing Then
                                    tagList.Add(newTg)
                                    newTg.myRotateTag(tagRotation)
                                    Dim loc2 As XYZ = TryCast(newTg.Location, LocationPoint).Point
                                    ElementTransformUtils.MoveElement(v.Document, newTg.Id, newLoc.Subtract(loc2))
                                    tagLog += "Room{Created Tag{" & currRoom.Name & "}"
                                Else
                                    tagLog += "FAILED{Tag creation failed{" & currRoom.Name & "}"
                                End If
                            End If
                        End If
                    End If
                End If
            Next
            ' The commit happens before deleteHiddenTags, which needs the new tags to exist in the
            ' document before it checks their visibility.
            If startTrans = True Then
                t.Commit()
            End If
            ' Only the tags created in this call are checked, so tags that were already there are
            ' never removed here.
            tagLog += "Removed out of view tags{" & deleteHiddenTags(v, tagList) & "}"
            Return tagLog

        Else
            tagLog += v.Name & "{No rooms to tag}"
            Return tagLog
        End If

    End Function

    ''' <summary>
    ''' Finds which of the given new room tags are not visible while the annotation crop is shrunk
    ''' to zero, deletes them, and returns the count. The view's original crop offsets are restored
    ''' before it returns.
    ''' </summary>
    Public Shared Function deleteHiddenTags(ByVal v As Autodesk.Revit.DB.View, ByVal createdTags As List(Of RoomTag)) As String
        Dim t = New Transaction(v.Document, "Zero Ann")
        If Not v.Document.IsModifiable Then
            t.Start()
        End If

        Dim oldVals As cropValues = v.myGetAnnotationCrop
        ' The zero-offset crop is committed in its own transaction before the visibility query, so
        ' the query sees the reduced annotation crop.
        v.mySetAnnotationCrop(0, 0, 0, 0, False, False, True)
        If t.HasStarted Then
            t.Commit()
        End If

        ' Collects spatial-element tags visible in the view; a created tag that is absent from
        ' this list is treated as lying outside the crop.
        Dim visIDs As List(Of Element) = visibleInViewofType(v.Document, v, GetType(SpatialElementTag))

        ' The same Transaction object is started a second time for the deletion and the crop
        ' restore, again only when no outer transaction is active.
        If Not v.Document.IsModifiable Then
            t.Start()
        End If
        Dim tagCount As Integer = 0
        Dim tagsToDelete As New List(Of ElementId)
        For Each tag As RoomTag In createdTags
            If myContainsElement(visIDs, tag) Then
            Else
                tagsToDelete.Add(tag.Id)
                tagCount += 1

            End If

        Next
        v.Document.Delete(tagsToDelete)
        ' The saved left, right, top and bottom offsets are restored in the same transaction as
        ' the deletion, so the view keeps its original annotation crop.
        v.mySetAnnotationCrop(oldVals.Left, oldVals.Right, oldVals.Top, oldVals.Bottom, False, False, True)
        If t.HasStarted Then
            t.Commit()
        End If
        ' The count is returned through the String return type and is built into the "Removed out
        ' of view tags" log entry.
        Return tagCount
    End Function

End Class
