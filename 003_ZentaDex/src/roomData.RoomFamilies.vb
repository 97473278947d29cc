' Collects, for each Revit room, the family instances or predefined "extra" family types to report
' with it, and includes a helper that saves a Word document. A room parameter (extraFamPar) can
' redirect a room. A value starting with "*" picks an entry read from the extras file beside the
' project, and any other value names a reference room whose families are reused.
' getRoomFamiliesNew returns a list of myMasterRoomFamilies. getRoomFamilies builds a room-keyed
' table of 2D string arrays for export and also fills the caller's master list by reference. Both
' read the extras file only when the first room carries the redirect parameter.
Imports System.ComponentModel
Imports System.IO
Imports System.Windows.Forms
Imports System.Xml.Serialization
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.DB.IFC
Imports Autodesk.Revit.UI
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Word
Imports DocumentFormat.OpenXml.Spreadsheet


Partial Public Class roomData
    Implements IExternalCommand


    ''' <summary>
    ''' Any error is shown in a message box and turned into a False result rather than thrown to the
    ''' caller.
    ''' </summary>
    Public Function saveWordDoc(ByVal worddoc As Word.Document, filename As String) As Boolean
        If File.Exists(filename) Then
            ' Only FullName is lower-cased, so a plain Save happens only when filename is passed
            ' in lower case; any other casing of the same path goes through SaveAs onto the
            ' existing file.
            If worddoc.FullName.ToLower = filename Then
                Try
                    worddoc.Save()
                    Return True
                Catch ex As Exception
                    MsgBox(ex.Message)
                    Return False
                End Try
            Else
                Try
                    worddoc.SaveAs(filename)
                    Return True
                Catch ex As Exception
                    MsgBox(ex.Message)
                    Return False
                End Try
            End If
        Else
            ' For a new file, SaveAs2 is tried first; if it throws, the older SaveAs is tried
            ' before the error is reported.
            Try
                worddoc.SaveAs2(filename)
                Return True
            Catch ex As Exception
                Try
                    worddoc.SaveAs(filename)
                    Return True
                Catch ex2 As Exception
                    MsgBox(ex2.Message)
                    Return False
                End Try
            End Try
        End If
    End Function

    ''' <summary>
    ''' Works in three passes: classify each input room, gather instances for every room including
    ''' added reference rooms, then give redirected rooms the instances of their source room.
    ''' </summary>
    Public Shared Function getRoomFamiliesNew(rms As List(Of Architecture.Room), filterrule As String, pars() As String, everyInstance As Boolean, includeLinks As Boolean, cats As List(Of Category)) As List(Of myMasterRoomFamilies)
        ' The sort is in place, so the caller's list is reordered as well.
        rms.Sort(New roomComparer)
        ' Only the first room is checked; if it lacks the parameter, redirects on every room are
        ' ignored and all rooms use their own families.
        Dim extraFamsExist As Boolean = chkParExists(rms.FirstOrDefault, extraFamPar)
        Dim temp As myMasterRoomFamilies
        Dim extraFams As SortedList(Of String, myExtraFamType) = Nothing
        If extraFamsExist Then
            Dim file As String = getRevitProjectPath(Nothing, False) & (extrasfile)
            Dim tempList As SortedList(Of String, List(Of String)) = Nothing
            Dim tempList2 As List(Of String) = Nothing
            Dim sortList As SortedList(Of String, List(Of String)) = Nothing
            extraFams = readExtraFams(file, tempList, tempList2, sortList)
        End If
        Dim masterList As New List(Of myMasterRoomFamilies)
        ' Starts as a copy of the sorted rooms and grows with reference rooms, so their instances
        ' are gathered in the second pass even though they were not passed in.
        Dim sortedrms As List(Of Architecture.Room) = rms.ToList
        For Each rm As Architecture.Room In rms
            Dim extrafamval As String = GetSetParVal(rm, extraFamPar, "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
            If extraFamsExist And Not String.IsNullOrWhiteSpace(extrafamval) Then
                ' A value such as "*Kitchen" is used whole, asterisk included, as the key into
                ' extraFams, and a missing key throws KeyNotFoundException; other values are
                ' looked up as a room through getrooms.
                If Not extrafamval(0) = "*" Then
                    Dim refRoom As Architecture.Room = getrooms(MYactiveDoc.doc, False, Nothing, extrafamval, includeLinks, True, Nothing, False).FirstOrDefault
                    If Not refRoom Is Nothing Then
                        If Not myContains(sortedrms, refRoom) Then sortedrms.Add(refRoom)
                        masterList.Add(New myMasterRoomFamilies With {.Room = rm, .RoomSourceForFamilies = refRoom, .CatsString = myCatsAsString(cats, "/")})
                    Else
                        ' A room whose reference cannot be found is left out of the result
                        ' entirely and processing continues.
                        MsgBox("Unable to get Reference Room for room: " & rm.Number & "Reference Room set to: " & myWrap(extrafamval, """", False, False) & ". Skipped")
                        Continue For
                    End If
                Else
                    masterList.Add(New myMasterRoomFamilies With {.Room = rm, .ExtraFamilyType = extraFams(extrafamval), .CatsString = myCatsAsString(cats, "/")})
                End If
            Else
                ' Without a redirect, the room's own instances in the given categories are found
                ' through its bounding box.
                Dim fams As List(Of Element) = GetFamilyInstancesInRoomByBoundingBox(rm, cats)
                masterList.Add(New myMasterRoomFamilies With {.Room = rm, .FamilyInstances = myGetFamilyInstances(fams), .CatsString = myCatsAsString(cats, "/")})
            End If
        Next
        ' newMasterList is a lookup holding each room of sortedrms once. It reuses the masterList
        ' entry when the room was classified, and otherwise creates a fresh entry with collected
        ' instances.
        Dim newMasterList As New List(Of myMasterRoomFamilies)
        For Each rm As Architecture.Room In sortedrms
            ' Cleared so the contains call can hand back the matching masterList entry for reuse
            ' below.
            temp = Nothing
            If Not myMasterRoomFamilies.myContains(masterList, rm, temp) Then
                Dim fams As List(Of Element) = GetFamilyInstancesInRoomByBoundingBox(rm, cats)
                newMasterList.Add(New myMasterRoomFamilies With {.Room = rm, .FamilyInstances = myGetFamilyInstances(fams), .Parameters = pars.ToList, .CatsString = myCatsAsString(cats, "/")})
            Else
                ' Prevents a second entry when a reference room also appears in the input list.
                If Not myMasterRoomFamilies.myContains(newMasterList, rm, Nothing) Then
                    newMasterList.Add(temp)
                End If
            End If
        Next
        ' Every entry gets its own copy of the parameter names, and each redirected entry takes
        ' the instance list of its source room from newMasterList.
        For Each rmw As myMasterRoomFamilies In masterList
            rmw.Parameters = If(pars Is Nothing, Nothing, pars.ToList)
            If Not rmw.RoomSourceForFamilies Is Nothing Then
                Dim found As Boolean = myMasterRoomFamilies.myContains(newMasterList, rmw.RoomSourceForFamilies, temp)
                rmw.FamilyInstances = temp.FamilyInstances
            End If
        Next
        ' Only the entries built from the input rooms are returned; reference rooms that were not
        ' in the input serve only as sources.
        Return masterList
    End Function


    ''' <summary>
    ''' Returns, per room of rmlist and ordered by roomComparer, a 2D string array built from
    ''' returnSymbolValsForExport, and appends matching entries to rmMasterList, creating it when it
    ''' is Nothing.
    ''' </summary>
    Public Shared Function getRoomFamilies(rmlist As SortedList(Of String, Autodesk.Revit.DB.Architecture.Room), filterrule As String, pars() As String, everyInstance As Boolean, includeLinks As Boolean,
                                           cats As List(Of Category), Optional ByRef rmMasterList As List(Of myMasterRoomFamilies) = Nothing) As SortedList(Of Autodesk.Revit.DB.Architecture.Room, String(,))
        Dim extraFamsExist As Boolean = chkParExists(rmlist.Values.FirstOrDefault, extraFamPar)
        Dim extraFams As SortedList(Of String, myExtraFamType) = Nothing
        If rmMasterList Is Nothing Then rmMasterList = New List(Of myMasterRoomFamilies)
        Dim rmSortedList As New SortedList(Of String, Autodesk.Revit.DB.Architecture.Room)

        ' The copy lets reference rooms be added for the family scan while the main loop still
        ' walks only rmlist.
        For i As Integer = 0 To rmlist.Count - 1
            rmSortedList.Add(rmlist.ElementAt(i).Key, rmlist.ElementAt(i).Value)
        Next i
        If extraFamsExist Then
            Dim file As String = getRevitProjectPath(Nothing, False) & (extrasfile)
            Dim tempList As SortedList(Of String, List(Of String)) = Nothing
            Dim tempList2 As List(Of String) = Nothing
            Dim sortList As SortedList(Of String, List(Of String)) = Nothing

            extraFams = readExtraFams(file, tempList, tempList2, sortList)
            ' Each extras type is prepared once, before any room uses it.
            For Each extraFam As myExtraFamType In extraFams.Values
                extraFam.AssignmyFamValues()

            Next
            For Each rm As Autodesk.Revit.DB.Architecture.Room In rmlist.Values.ToList
                Dim extrafamval As String = GetSetParVal(rm, extraFamPar, "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                If Not String.IsNullOrWhiteSpace(extrafamval) Then
                    If Not extrafamval(0) = "*" Then
                        Dim refRoom As Architecture.Room = getrooms(MYactiveDoc.doc, False, Nothing, extrafamval, includeLinks, True, Nothing, False).FirstOrDefault
                        If Not refRoom Is Nothing Then
                            ' The key has the form Number{Id, e.g. room 101 with id 345 gives
                            ' "101{345". The check avoids a duplicate-key exception when several
                            ' rooms share one reference.
                            If Not rmSortedList.ContainsKey(refRoom.Number & "{" & refRoom.Id.ToString) Then rmSortedList.Add(refRoom.Number & "{" & refRoom.Id.ToString, refRoom)
                            rmMasterList.Add(New myMasterRoomFamilies With {.Room = rm, .RoomSourceForFamilies = refRoom, .CatsString = myCatsAsString(cats, "/")})
                        Else
                            ' Unlike getRoomFamiliesNew, one unresolved reference aborts the whole
                            ' call with Nothing, though rmMasterList may already hold entries
                            ' added before it.
                            MsgBox("Unable to get room number: " & myWrap(extrafamval, """", False, False) & ". Aborted")
                            Return Nothing
                        End If
                    Else
                        rmMasterList.Add(New myMasterRoomFamilies With {.Room = rm, .ExtraFamilyType = extraFams(extrafamval), .CatsString = myCatsAsString(cats, "/")})
                    End If
                End If

            Next
        End If

        ' Keyed by room through roomComparer, so Add throws if two rooms compare equal.
        Dim tempMasterList As New SortedList(Of Autodesk.Revit.DB.Architecture.Room, String(,))(New roomComparer)


        Using pform As New ProgressForm
            pform.HelpButton = True
            pform.Show()
            With pform
                .pBar.Minimum = 0
                ' The bar first counts the fixed setup steps and is rescaled to the room count
                ' once families are sorted.
                .pBar.Maximum = 6
                .pBar.Step = 1
            End With
            pform.myBringToFront()
            pform.label.Text = "Opening "
            pform.pBar.myPerformStep()
            System.Windows.Forms.Application.DoEvents()
            Dim sl As New SortedList(Of String, List(Of String))
            Dim r As Integer = 0


            pform.label.Text = "Sorting Families by Room"
            pform.pBar.myPerformStep()
            System.Windows.Forms.Application.DoEvents()

            Dim rmfamilylist As New List(Of myRoomFamilyInstances)
            ' Scans every room in rmSortedList, reference rooms included, and returns symbol
            ' counts per room while filling rmfamilylist with each room's instances.
            Dim sortedFams As SortedList(Of Architecture.Room, SortedList(Of FamilySymbol, Integer)) = getfamiliesInRooms(rmSortedList, cats, rmfamilylist)

            pform.pBar.Maximum = rmlist.Count
            pform.pBar.Value = 0


            ' Only the original rooms get rows; reference rooms added to rmSortedList serve as
            ' sources.
            While r < rmlist.Count

                Dim rm As Autodesk.Revit.DB.Architecture.Room = rmlist.ElementAt(r).Value
                r += 1
                Dim rmref As Autodesk.Revit.DB.Architecture.Room = rm


                ' Read for every room whether or not the extras pass ran; with a blank value rmref
                ' stays the room itself.
                Dim refroomname As String = GetSetParVal(rm, extraFamPar, "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)

                If Not String.IsNullOrWhiteSpace(refroomname) Then
                    If Not refroomname(0) = "*" Then
                        rmref = getrooms(MYactiveDoc.doc, False, Nothing, refroomname, includeLinks, True, Nothing, False).FirstOrDefault
                        ' Here an unresolved reference falls back to the room's own families
                        ' instead of aborting.
                        If rmref Is Nothing Then
                            rmref = rm
                        End If
                    Else
                        ' rmMasterList already got this room's entry in the extras pass, so only
                        ' the export row is built. GoTo skips the instance lookup but still
                        ' reaches the abort check.
                        Dim tmpl As New List(Of myMasterRoomFamilies)
                        Dim tmp As New myMasterRoomFamilies With {.ExtraFamilyType = extraFams(refroomname), .Parameters = pars.ToList, .Room = rm, .CatsString = myCatsAsString(cats, "/")}
                        tmpl.Add(tmp)
                        ' The export string is split on the "}" and "{" separators into the 2D
                        ' array stored for the room.
                        Dim tempmasterlistStringArray As String(,) = stringToArray(tmp.returnSymbolValsForExport, False, "}", "{", -1, -1)

                        tempMasterList.Add(rm, tempmasterlistStringArray)
                        GoTo nextRoom
                    End If
                End If
                ' A room with no counted families and no redirect gets no row, and Continue While
                ' also bypasses DoEvents and the abort check.
                If sortedFams.ContainsKey(rmref) = False And String.IsNullOrEmpty(refroomname) Then Continue While
                ' Without parameter names no rows are produced for any room.
                If pars Is Nothing Then Continue While
                Dim tlist As SortedList(Of FamilySymbol, Integer) = sortedFams(rmref)
                ' Finds the instance record of the source room; Nothing when that room has none.
                Dim foundIndex As myRoomFamilyInstances = myRoomFamilyInstances.myFind(rmref, rmfamilylist)
                Dim lFams As List(Of FamilyInstance) = Nothing

                If Not foundIndex Is Nothing Then lFams = foundIndex.FamilyInstances
                ' Drops the placeholder from the extras pass, which has a source room but no
                ' instances yet, so each redirected room ends with one complete entry.
                rmMasterList.RemoveAll(Function(m) m.Room Is rm AndAlso m.RoomSourceForFamilies IsNot Nothing AndAlso m.FamilyInstances Is Nothing)
                If Not lFams Is Nothing Then
                    Dim tempmaster As New myMasterRoomFamilies With {.Room = rm, .RoomSourceForFamilies = rmref, .FamilyInstances = lFams, .Parameters = pars.ToList, .CatsString = myCatsAsString(cats, "/")}
                    rmMasterList.Add(tempmaster)
                    Dim tempmasterlistStringArray As String(,) = stringToArray(tempmaster.returnSymbolValsForExport, False, "}", "{", -1, -1)
                    tempMasterList.Add(rm, tempmasterlistStringArray)

                Else
                    ' A room without an instance record still gets an entry, with an empty
                    ' instance list, so its row is exported.
                    Dim tempmaster As New myMasterRoomFamilies With {.Room = rm, .RoomSourceForFamilies = rmref, .FamilyInstances = New List(Of Autodesk.Revit.DB.FamilyInstance), .Parameters = pars.ToList, .CatsString = myCatsAsString(cats, "/")}
                    rmMasterList.Add(tempmaster)
                    Dim tempmasterlistStringArray As String(,) = stringToArray(tempmaster.returnSymbolValsForExport, False, "}", "{", -1, -1)
                    tempMasterList.Add(rm, tempmasterlistStringArray)
                End If
nextRoom:
                ' DoEvents keeps the progress form responsive and gives Abort a chance to be set
                ' between rooms.
                System.Windows.Forms.Application.DoEvents()
                ' On abort the loop ends and the rows built so far are returned.
                If Abort Then Exit While
                cnt = cnt + 1
                If Abort Then
                    pform.Hide()
                    Command.batchMode = False
                    Return Nothing
                End If
            End While
        End Using

        Return tempMasterList
    End Function



End Class
