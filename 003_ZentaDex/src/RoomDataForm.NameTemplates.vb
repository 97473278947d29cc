' Handles the room-data form's actions on the rooms selected in the grid, and edits the naming
' templates those actions rely on. Each action resolves a row's stored id to a room, searching the
' host document first and then each linked document. It rebuilds expected view, sheet and schedule
' names from the room with generateParameterisedName and the templates held in the form's text
' boxes, then looks those names up to delete or open the views. Each template button fetches a
' sample room and the stored template array, set name and index for its settings group. It opens
' the format dialog through generateNamingParString, then writes the built name to the text box
' and the set name and index back to storage.
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.DB.ExtensibleStorage

Partial Public Class RoomDataForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Collects the ids of every view that matches the current naming templates for each selected
    ''' room, lets the user choose which to remove, and deletes them in one transaction. With
    ''' byRoomNum True, views are instead matched on the room number alone; the Click event leaves
    ''' it at its default of False.
    ''' </summary>
    Private Sub DeleteViews_Click(sender As Object, e As EventArgs, Optional byRoomNum As Boolean = False) Handles DeleteViews.Click
        Dim ld As List(Of Document) = GetLinkedDocuments(MYactiveDoc.doc).ToList
        Dim delClass As New List(Of ElementId)
        Dim selViews As List(Of View)
        'find all the rooms

        'delete the views for these rooms
        For Each row As DataGridViewRow In dgv.SelectedRows
            ' Rows hidden by a grid filter are skipped even when they are still selected.
            If row.Visible Then
                ' Column 0 holds the room's id as a string, which GetElement resolves within each
                ' document in turn.
                Dim id As String = row.Cells(0).Value
                Dim theRoom As Room = MYactiveDoc.doc.GetElement(id)
                If theRoom Is Nothing Then
                    'check link
                    For l As Integer = 0 To ld.Count - 1
                        theRoom = ld(l).GetElement(id)
                        If Not theRoom Is Nothing Then Exit For
                    Next
                    ' Rooms found in neither the host nor any link are passed over silently.
                    If theRoom Is Nothing Then Continue For
                End If
                If byRoomNum Then
                    'delete views by room name
                    Dim vrn As List(Of View) = getViewsByName(theRoom.Number)
                    If Not vrn Is Nothing AndAlso vrn.Count > 0 Then
                        For Each vv As View In vrn
                            delClass.Add(vv.Id)
                        Next
                    End If
                Else
                    '#NAME-Reorder-Param-More.xlsx
                    Dim sn As String = generateParameterisedName(theRoom, tbSheetName.Text, False, False)
                    Dim snx As List(Of View) = getViewsByName(myValidViewName(sn), Nothing, ViewType.DrawingSheet, True)
                    If Not snx Is Nothing AndAlso snx.Count > 0 Then
                        For Each vv As View In snx
                            delClass.Add(vv.Id)
                        Next
                    End If
                    '#Plan-Reorder-Param-More.xlsx
                    Dim pn1 As String = generateParameterisedName(theRoom, tbPlanName.Text, False, False)
                    ' Plans are matched on both the generated name and the template chosen in
                    ' lbPlanTemplate, so a same-named plan using another template is not
                    ' collected.
                    Dim pn As View = getViewByNameAndTypeName(myValidViewName(pn1), lbPlanTemplate.Text)
                    If Not pn Is Nothing Then
                        delClass.Add(pn.Id)
                    End If
                    '#RCP-Reorder-Param-More.xlsx
                    Dim rcp1 As String = generateParameterisedName(theRoom, tbRCPName.Text, False, False)
                    Dim rcp As View = getViewByNameAndTypeName(myValidViewName(rcp1), lbRCPTemplate.Text.ToString)
                    If Not rcp Is Nothing Then
                        delClass.Add(rcp.Id)
                    End If
                    '#Plan-KeyPlan-Reorder-Param-More.xlsx
                    Dim kpn As String = generateParameterisedName(theRoom, tbPlanName.Text & "-KeyPlan", False, False)
                    Dim kp As View = getViewByNameAndTypeName(myValidViewName(kpn), lbKeyTemplate.Text)
                    If Not kp Is Nothing Then
                        delClass.Add(kp.Id)
                    End If
                    '#Elev-All-Reorder-Param-More.xlsx
                    Dim e1 As String = generateParameterisedName(theRoom, tbElevName.Text, False, False)
                    Dim vs As List(Of View) = getViewsByName(myValidViewName(e1) & "-", Nothing, ViewType.Elevation, True)
                    For Each ve As View In vs
                        If Not ve Is Nothing Then
                            delClass.Add(ve.Id)
                        End If
                    Next
                    '#Auto-TVIEW-ViewSchedule-Reorder-Param-More.xlsx (template same this one closed in name)
                    '#TVIEW-ViewSchedule-Reorder-Param-More.xlsx
                    '#(3d can be more than one view, can add optional text after the reorder param to handle more than one view at the same scale)
                    '#3-Reorder-Model.xlsx/Reorder-Param-More.xlsx
                    Dim maxloop As Integer = 1
                    If cbMulti3D.Checked Then maxloop = 2
                    For i As Integer = 1 To maxloop
                        Dim mx As String = CStr(i)
                        If maxloop = 1 Then mx = ""
                        Dim tn1 As String = generateParameterisedName(theRoom, tb3DName.Text & mx, False, False)
                        Dim tn As String = myValidViewName(tn1)
                        Dim t3 As View = getViewByNameAndTypeName(tn, lb3DTemplate.Text.ToString)
                        ' When cbMulti3DSame is checked, the second 3D view is matched against
                        ' lb3DTemplate2 instead of lb3DTemplate.
                        If i = 2 And cbMulti3DSame.Checked Then
                            t3 = getViewByNameAndTypeName(tn, lb3DTemplate2.Text.ToString)
                        End If
                        If Not t3 Is Nothing Then
                            delClass.Add(t3.Id)
                        End If
                    Next

                    Dim sch As List(Of ViewSchedule) = New List(Of ViewSchedule)
                    Dim schStr As String = ""
                    ' Template schedule names are joined with "{" and split again; the trailing
                    ' separator is trimmed first, and blank entries are dropped when the list is
                    ' read back.
                    For Each itm As String In clbSchedTemplate.Items
                        schStr = schStr & itm & "{"
                    Next
                    schStr = trimEnd(schStr, "{")
                    Dim itms() As String = schStr.Split("{")
                    For ii As Integer = 0 To itms.GetUpperBound(0)
                        If Not String.IsNullOrWhiteSpace(itms(ii)) Then
                            ' A template that is not found adds Nothing to the list, and the loop
                            ' below skips it.
                            sch.Add(getViewByName(itms(ii), MYactiveDoc.doc, ViewType.Schedule))
                        End If
                    Next
                    For Each sc As ViewSchedule In sch
                        If Not sc Is Nothing Then
                            Dim stj As String = generateParameterisedName(theRoom, tbSchedName.Text, False, False)
                            ' Each room schedule name is the template schedule's name with
                            ' "template" replaced, in any case, by the generated name. For
                            ' example, "Template Finishes" with a generated name of R101 becomes
                            ' "R101 Finishes".
                            Dim sn2 As ViewSchedule = getViewByName(sc.name.myReplaceCaseInsensitive("template", myValidViewName(stj)), Nothing, ViewType.Schedule)
                            If Not sn2 Is Nothing Then
                                delClass.Add(sn2.Id)
                            End If
                        End If
                    Next

                End If
            End If
        Next
        If delClass.Count > 0 Then
            ' The user's selection replaces the collected list, so delClass is cleared and
            ' refilled with only the chosen ids.
            selViews = selectViews(delClass, "Delete Views", "Delete")
            delClass.Clear()
            If Not selViews Is Nothing AndAlso selViews.Count > 0 Then
                For Each v As View In selViews
                    ' The active view cannot be deleted, so it is left out with a message while
                    ' the other chosen views still go.
                    If Not v.Id.Equals(setActiveView.Id) Then
                        delClass.Add(v.Id)
                    Else
                        MsgBox("Unable to delete active view")
                    End If
                Next
                transStart("Delete Views")
                MYactiveDoc.doc.Delete(delClass)
                transStop()
                MsgBox("Views deleted")
            End If
        Else
            MsgBox("No views found to delete")
        End If
        ' Setting DialogResult closes a modally shown form with Cancel as its result; the other
        ' handlers here finish the same way.
        DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub
    ''' <summary>
    ''' Sends the selected visible rooms to roomMasses.makeRoomMass. Unlike the other handlers,
    ''' rooms are resolved in the host document only, with no linked-document fallback.
    ''' </summary>
    Private Sub CreateMass_Click(sender As Object, e As EventArgs) Handles RoomMass.Click
        Dim ld As List(Of Document) = GetLinkedDocuments(MYactiveDoc.doc).ToList
        Dim roomCls As New List(Of Room)
        For Each row As DataGridViewRow In dgv.SelectedRows
            If row.Visible Then
                Dim id As String = row.Cells(0).Value
                Dim theRoom As Room = MYactiveDoc.doc.GetElement(id)
                roomCls.Add(theRoom)
            End If
        Next
        roomMasses.makeRoomMass(MYactiveDoc.doc, roomCls)
        DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' Opens every sheet whose name matches the sheet name template as filled in from each selected
    ''' visible room.
    ''' </summary>
    Private Sub OpenSheet_Click(sender As Object, e As EventArgs) Handles OpenSheet.Click
        Dim ld As List(Of Document) = GetLinkedDocuments(MYactiveDoc.doc).ToList
        'find all the rooms
        For Each row As DataGridViewRow In dgv.SelectedRows
            If row.Visible Then
                Dim id As String = row.Cells(0).Value
                Dim theRoom As Room = MYactiveDoc.doc.GetElement(id)
                If theRoom Is Nothing Then
                    'check link
                    For l As Integer = 0 To ld.Count - 1
                        theRoom = ld(l).GetElement(id)
                        If Not theRoom Is Nothing Then Exit For
                    Next
                    If theRoom Is Nothing Then Continue For
                End If
                '#Plan-Reorder-Param-More.xlsx
                Dim vvv As List(Of View) = getViewsByName(myValidViewName(generateParameterisedName(theRoom, tbSheetName.Text, False, False)), Nothing, ViewType.DrawingSheet, True)
                If Not vvv Is Nothing AndAlso vvv.Count > 0 Then
                    For Each vsht As View In vvv
                        openView(vsht.Id)
                    Next
                End If
            End If
        Next
        DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' Supplies one sample room that the naming dialogs use to preview parameter values. It takes
    ''' the first row with a non-blank id, then tries the host and the linked documents. If none of
    ''' them resolves that id, it falls back to the first room that roomData.getrooms returns for
    ''' the host document.
    ''' </summary>
    Private Function getARoom() As Element
        If dgv.Rows.Count = 0 Then
            MsgBox("Please scan for rooms first")
            Return Nothing
        End If
        Dim rid As String = dgv.Rows(0).Cells(0).Value
        If String.IsNullOrWhiteSpace(rid) Then
            Dim i As Integer = 1
            ' The scan for a non-blank id stops before the grid's last row.
            Do While String.IsNullOrWhiteSpace(rid) AndAlso i < dgv.Rows.Count - 1
                rid = dgv.Rows(i).Cells(0).Value
                i = i + 1
            Loop
        End If
        Dim theRoom As Element = MYactiveDoc.doc.GetElement(rid)
        If theRoom Is Nothing Then
            For Each d As Document In GetLinkedDocuments(MYactiveDoc.doc).ToList
                theRoom = CType(d.GetElement(rid), Room)
                If Not theRoom Is Nothing Then
                    getARoom = theRoom
                    Exit Function
                End If
            Next
            Dim rfRoom As List(Of Element) = roomData.getrooms(MYactiveDoc.doc)
            If Not rfRoom Is Nothing AndAlso rfRoom.Count > 0 Then
                getARoom = rfRoom.First
            Else
                getARoom = Nothing
            End If
        Else
            getARoom = theRoom
        End If
    End Function
    ''' <summary>
    ''' Builds a default name template from row 1 of a spreadsheet under Command.arData. Column 0 is
    ''' skipped, and blank or "none" cells are dropped. Even columns 2 to 12 become parameter
    ''' placeholders, while the other columns are literal text. For example, cells "RM-", "Number",
    ''' "_" and "Name" in columns 1 to 4 give "RM-&lt;Number&gt;_&lt;Name&gt;". The result is
    ''' Nothing when the file is missing or has fewer than two rows.
    ''' </summary>
    Private Function getNameTemplateFromFile(fileName As String) As String
        If IO.File.Exists(Command.arData & fileName) Then
            Dim s As String(,) = ExcelRead(Command.arData & fileName)
            Dim namPart As String = ""
            If s.GetUpperBound(0) >= 1 Then
                For i As Integer = 1 To s.GetUpperBound(1)
                    If Not String.IsNullOrWhiteSpace(s(1, i)) AndAlso s(1, i).ToLower <> "none" Then
                        If i = 2 Or i = 4 Or i = 6 Or i = 8 Or i = 10 Or i = 12 Then
                            namPart = namPart & "<" & s(1, i) & ">"
                        Else
                            namPart = namPart & s(1, i)
                        End If
                    End If
                Next
                Return namPart
            End If
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' Reads three stored values for the settings group: the serialized template array under
    ''' "Pars", the selected set name under "comboDrop", and the row index under "Index", which
    ''' defaults to "0". setNameTemplateInReg passes the same keys with the flag True. The return
    ''' value joins every non-blank cell of the indexed row, column 0 included.
    ''' </summary>
    Private Function getNameTemplatefromReg(varGrpName As String, Optional ByRef arr As String(,) = Nothing, Optional ByRef nameSet As String = Nothing) As String
        Dim myPar As String = Nothing
        Dim getbool As Boolean = False
        Dim setindex As Integer = Nothing
        getSetStrVar(varGrpName, myPar, "Pars", getbool)
        getSetStrVar(varGrpName, nameSet, "comboDrop", getbool)
        ' When nothing is stored under "Pars", the function returns before the index is read, and
        ' arr keeps whatever the caller passed in.
        If String.IsNullOrWhiteSpace(myPar) Then Return ""
        getSetStrVar(varGrpName, setindex, "Index", getbool, "0")
        'get the current setting array
        arr = stringToArray(myPar)
        Dim listName As String = ""
        ' A stored index past the last row is lowered to it, so the last row is read in that case.
        ' A negative index throws inside the Try, is logged, and an empty name is returned.
        If setindex > arr.GetUpperBound(0) Then setindex = arr.GetUpperBound(0)
        Try
            For i As Integer = 0 To arr.GetUpperBound(1)
                If Not String.IsNullOrWhiteSpace(arr(setindex, i)) Then listName = listName & arr(setindex, i)
            Next
        Catch ex As Exception
            writelog(ex.Message & vbCrLf & ex.StackTrace)
        End Try
        Return listName
    End Function
    ''' <summary>
    ''' Stores the array, set name and row index under the same three keys that
    ''' getNameTemplatefromReg reads. It returns False at once when there is no array to store.
    ''' </summary>
    Private Function setNameTemplateInReg(varGrpName As String, arr As String(,), nameSet As String, arrayindex As Integer) As Boolean
        If arr Is Nothing Then Return False
        Dim myPar As String = arrayToString(arr)
        Dim setbool As Boolean = True
        getSetStrVar(varGrpName, myPar, "Pars", setbool)
        getSetStrVar(varGrpName, nameSet, "comboDrop", setbool)
        If String.IsNullOrWhiteSpace(myPar) Then Return ""
        getSetStrVar(varGrpName, arrayindex, "Index", setbool, "0")
        Return True

    End Function
    Private Function getRDSNameString() As String
        Return getNameTemplateFromFile("RDSName.xlsx")
    End Function
    ''' <summary>
    ''' Uses the settings group RoomDataR.
    ''' </summary>
    Private Sub cmdRDSName_Click(sender As Object, e As EventArgs) Handles cmdRDSName.Click
        viewnameClick("RoomDataR", "RDSName.xlsx", tbRDSName, tbRDSNameDD)
    End Sub
    Private Function getPlanNameString() As String
        Return getNameTemplateFromFile("RDSPlan.xlsx")
    End Function
    Private Sub cmdPlanName_Click(sender As Object, e As EventArgs) Handles cmdPlanName.Click
        viewnameClick("RoomDataP", "RDSPlan.xlsx", tbPlanName, tbPlanNameDD)
    End Sub
    ''' <summary>
    ''' Uses the same RoomDataR settings group as cmdRDSName, so both buttons read and write one
    ''' stored array, set name and index.
    ''' </summary>
    Private Sub cmdRCPName_Click(sender As Object, e As EventArgs) Handles cmdRCPName.Click
        viewnameClick("RoomDataR", "RDSRCP.xlsx", tbRCPName, tbRCPNameDD)
    End Sub
    ''' <summary>
    ''' Shared handler for every template button. Callers ignore the return value, which is Nothing,
    ''' or an empty string when no sample room exists. If the drop text box is empty, it is first
    ''' filled with the stored set name.
    ''' </summary>
    Private Function viewnameClick(vargrp As String, file As String, ByRef tb As TextBox, ByRef tbDrop As TextBox)
        'sheet name requires a room to template the naming.
        'there are a number of "templates" and the room is used for populating the default value
        Dim sRoom As Element = getARoom()
        If sRoom Is Nothing Then Return ""
        Dim myarr As String(,) = Nothing
        Dim nameSet As String = Nothing
        Dim myCString As String = getNameTemplatefromReg(vargrp, myarr, nameSet)
        Dim sTemp As Integer = -1
        If String.IsNullOrWhiteSpace(tbDrop.Text) Then tbDrop.Text = nameSet
        ' myarr is passed by value and is not modified on the way through, so the array stored
        ' afterwards is the one just loaded. The dialog's choice reaches storage through
        ' tbDrop.Text, which is passed for both ByRef set-name arguments and copied back on
        ' return, and through the row index in sTemp.
        Dim sName As String = generateNamingParString(sRoom, vargrp, Command.arData & file, tbDrop.Text, myCString, myarr, sTemp, tbDrop.Text)
        ' A cancelled dialog returns Nothing, which leaves the text box and the stored settings
        ' untouched.
        If Not sName Is Nothing Then
            tb.Text = sName
            settoolTips()
            'set the new first index here
            setNameTemplateInReg(vargrp, myarr, tbDrop.Text, sTemp)
        End If
        Return Nothing
    End Function
    Private Function getElevNameString() As String
        Return getNameTemplateFromFile("RDSElev.xlsx")
    End Function
    Private Sub cmdElevName_Click(sender As Object, e As EventArgs) Handles cmdElevName.Click
        viewnameClick("RoomDataE", "RDSElev.xlsx", tbElevName, tbElevNameDD)
    End Sub
    Private Function get3dNameString() As String
        Return getNameTemplateFromFile("RDS3D.xlsx")
    End Function
    Private Sub cmd3dName_Click(sender As Object, e As EventArgs) Handles cmd3DName.Click
        viewnameClick("RoomData3D", "RDS3D.xlsx", tb3DName, tb3DNameDD)
    End Sub
    Private Function getSheetNameString() As String
        Return getNameTemplateFromFile("RDSSheet.xlsx")
    End Function
    Private Sub cmdSheetName_Click(sender As Object, e As EventArgs) Handles cmdSheetName.Click
        viewnameClick("RoomDataSht", "RDSSheet.xlsx", tbSheetName, tbSheetNameDD)
    End Sub

    Private Function getSchedNameString() As String
        Return getNameTemplateFromFile("RDSsched.xlsx")
    End Function
    Private Sub cmdSchedName_Click(sender As Object, e As EventArgs) Handles cmdSchedName.Click
        viewnameClick("RoomDataS", "RDSsched.xlsx", tbSchedName, tbSchedNameDD)
    End Sub
    Private Function getElevOnSheetNameString() As String
        Return getNameTemplateFromFile("RDSElevSht.xlsx")
    End Function
    Private Sub cmdElevOnSht_Click(sender As Object, e As EventArgs) Handles cmdElevOnSht.Click
        viewnameClick("RoomDataESht", "RDSElevSht.xlsx", tbElevShtName, tbElevShtNameDD)
    End Sub
    Private Function getPlanOnSheetNameString() As String
        Return getNameTemplateFromFile("RDSPlanSht.xlsx")
    End Function
    Private Sub cmdPlanShtName_Click(sender As Object, e As EventArgs) Handles cmdPlanShtName.Click
        viewnameClick("RoomDataPSht", "RDSPlanSht.xlsx", tbPlanShtName, tbPlanShtNameDD)
    End Sub
    Private Sub cmdRCPShtName_Click(sender As Object, e As EventArgs) Handles cmdRCPShtName.Click
        viewnameClick("RoomDataRSht", "RDSRCPSht.xlsx", tbRCPShtName, tbRCPShtNameDD)
    End Sub
    ''' <summary>
    ''' Lists the element's parameter names with quotes stripped and "None" first, for the format
    ''' dialog to pick from. It also preselects the stored row whose column 0 equals exiDrop. On OK
    ''' it reads the chosen row of the shared NameFormatForm.p array: column 0 is the set name,
    ''' column 1 the leading text, and columns 2 and 3, then 4 and 5, and so on, are parameter and
    ''' suffix pairs.
    ''' </summary>
    Public Shared Function generateNamingParString(ele As Element, varGrp As String, templateFile As String, Optional ByRef exiDrop As String = Nothing, Optional curNameStr As String = Nothing, Optional ByVal exiVals As String(,) = Nothing, Optional ByRef retIndex As Integer = -1, Optional ByRef templateName As String = Nothing) As String
        Dim thePar As String = ""
        'i need to generate a prefix and 6 pairs of par-suffix
        'they need to be parameters of the element
        Dim printNameTemplate As String
        Dim suffix(6) As String
        Dim par(6) As String
        thePar = ListPars(ele.Parameters, "", False, True, False, Nothing, ",", False, vbCrLf, False, Nothing, False)
        ' "None" heads the list so a slot can be left empty, which bldName then treats as the end
        ' of the name.
        thePar = "None," & thePar.Replace(Chr(34), "")
        Dim tempParList As String() = stringToSingleArray(thePar, ",")
        Dim curVals As String() = Nothing
        If Not exiDrop Is Nothing AndAlso Not exiVals Is Nothing Then
            For i As Integer = 0 To exiVals.GetUpperBound(0)
                If exiVals(i, 0).Equals(exiDrop) Then
                    curVals = myrowtoSingleArray(exiVals, i)
                    Exit For
                End If
            Next
        End If

        Dim zip As NameFormatForm = New NameFormatForm(varGrp, templateFile, tempParList, ele, curVals, exiDrop)
        If Windows.Forms.DialogResult.OK = zip.ShowDialog() Then
            With NameFormatForm.p
                printNameTemplate = .GetValue(zip.arrayIndex, 1)
                templateName = zip.templateName

                Dim i As Integer = 1
                ' The pair loop fills slots 1 to 6. The Try ends it when a seventh pair or a
                ' missing suffix column would index out of range, keeping the pairs already read.
                Try
                    For ii As Integer = 2 To .GetUpperBound(1) Step 2
                        par(i) = .GetValue(zip.arrayIndex, ii)
                        suffix(i) = .GetValue(zip.arrayIndex, ii + 1)
                        i += 1
                    Next
                Catch ex As Exception

                End Try
                thePar = .GetValue(zip.arrayIndex, 0)
                exiDrop = thePar
                templateFile = NameFormatForm.controlFile
                retIndex = zip.arrayIndex
            End With
            ' Column 1 of the chosen row, passed second, is the text the name starts with; the
            ' first argument does not enter the result.
            Return bldName(thePar, printNameTemplate, par, suffix)
        End If
        Return Nothing
    End Function
    Public Shared Function bldName(printNameTemplate As String, namprefix As String, par As String(), suf As String()) As String
        Dim nam As String = namprefix

        For i As Integer = 1 To 6
            If String.IsNullOrWhiteSpace(par(i)) Or par(i) = "None" Or par(i) = "<None>" Then
                Exit For
            End If
            nam = nam & "<" & par(i) & ">" & suf(i)
        Next
        Return nam
    End Function
End Class
