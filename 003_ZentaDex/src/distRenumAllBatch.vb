' Revit external command that renumbers one text parameter on elements that share the category of
' a single picked element. Execute sets the shared mdoc, runs myDocInit and the licence check,
' passes main's result to writelog, and then calls transStop. main fills a two-column grid with
' the value and element id of every element that has a value. It shows the dialog and jumps back
' to the Top label whenever a parameter name is chosen. It then shifts the number in each selected
' value by the increment inside a transaction. That transaction is kept or rolled back based on
' the closing change-log dialog.
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Selection

<Autodesk.Revit.Attributes.Transaction(Autodesk.Revit.Attributes.TransactionMode.Manual)> _
<Autodesk.Revit.Attributes.Regeneration(Autodesk.Revit.Attributes.RegenerationOption.Manual)> _
<Autodesk.Revit.Attributes.Journaling(Autodesk.Revit.Attributes.JournalingMode.UsingCommandData)>
Public Class distRenumAllBatch
    Implements Autodesk.Revit.UI.IExternalCommand
    ''' <summary>
    ''' main reads the selection and the document through mdoc, so Execute must assign it before
    ''' calling main.
    ''' </summary>
    Public Shared mdoc As Autodesk.Revit.UI.UIDocument
    Public Shared app As Autodesk.Revit.ApplicationServices.Application
    Public Shared commandData As Autodesk.Revit.UI.ExternalCommandData

    Public Function Execute(ByVal commandData As Autodesk.Revit.UI.ExternalCommandData, ByRef message As String, ByVal elements As Autodesk.Revit.DB.ElementSet) As Autodesk.Revit.UI.Result Implements Autodesk.Revit.UI.IExternalCommand.Execute

        Dim uiapp As UIApplication = commandData.Application : Dim app As Autodesk.Revit.ApplicationServices.Application = uiapp.Application : Dim uidoc As UIDocument = commandData.Application.ActiveUIDocument : Dim doc As Document = uidoc.Document : mdoc = commandData.Application.ActiveUIDocument
        myDocInit(commandData)
        timedLicenseCheck.regularCheckLicense()
        writelog(main())
        ' Runs after main on every path, including the paths where main has already stopped or
        ' rolled back its transaction.
        transStop()
    End Function

#Region "main"
    Function main()
        ' Field and record separators for the change log sR; the closing dialog is given the same
        ' two strings to split it.
        Const osb As String = "{" : Const sep As String = "|"
        Dim sR As String = ""
        Dim picked1 As Reference = Nothing
        Dim firstEle As Element
        'get first item of category
        Try
            ' PickObject throws when the user cancels the pick. The catch turns that into a quiet
            ' exit before anything is changed.
            picked1 = mdoc.Selection.PickObject(ObjectType.Element, "Pick one item of Category to batch reNumber")
        Catch ex As Exception
            Return Nothing
        End Try
        If picked1 Is Nothing Then Return Nothing
        firstEle = mdoc.Document.GetElement(picked1.ElementId)
        'set the category
        Dim catFilter As Category = Nothing
        ' catFilter is always Nothing here, so the category always comes from the picked element.
        If catFilter Is Nothing Then catFilter = firstEle.Category
        'make a collector of all of the items of that class
        Dim fEleCol As IList(Of Element) = New FilteredElementCollector(mdoc.Document). _
                               OfCategoryId(catFilter.Id).WhereElementIsNotElementType.ToElements
        If fEleCol.Count = 0 Then
            MsgBox("No items of catgegory " & wrap(catFilter.Name) & " found")
            Return Nothing
        End If
        'dialog
        Dim thisForm As New distRenumAllBatchForm
        'make a table of element Ids with number values (note have to create one initially from the datagridview)
        Dim eleArray(fEleCol.Count - 1, 1) As String
        initArray(eleArray)
        'control constrains to 2 columns
Top:
        ' Re-entry point after a new parameter name is chosen. ReDim clears the old values. The
        ' Dim of i below runs its initializer again, so the scan restarts at row 0.
        ReDim eleArray(fEleCol.Count - 1, 1)
        'check that the parameter exists
        Dim i As Integer = 0
        For Each ele As Element In fEleCol
            Try
                eleArray(i, 0) = ele.myParameter(thisForm.tbParameter.Text).AsString
                If String.IsNullOrWhiteSpace(eleArray(i, 0)) Then Continue For
            Catch ex As Exception
                ' Reached when reading the named parameter throws. It lists the element's
                ' parameters that are not ElementId, sorted by name, keeping the first value for a
                ' repeated name.
                Dim parStrs As New SortedList(Of String, String)
                For Each param As Parameter In ele.Parameters
                    Dim paramName = param.StorageType
                    If Not paramName.Equals(StorageType.ElementId) Then
                        Dim ParValue As String = GetSetParVal(ele, param)
                        If ParValue Is Nothing Then ParValue = ""
                        If Not parStrs.ContainsKey(param.Definition.Name) Then parStrs.Add(param.Definition.Name, ParValue)
                    End If
                Next
                'sort
                Dim parArray(parStrs.Count - 1, 1) As String
                For kk As Integer = 0 To parStrs.Count - 1
                    parArray(kk, 0) = parStrs.Keys(kk)
                    parArray(kk, 1) = parStrs.Values(kk)
                Next
                Dim ret = advancedErrorlogbox(parArray, "Select Numeric Parameter", "Select", ",", "Parameter,Value", True, 1, vbCrLf, True, "BATCH RENUMBER ANYTHING")
                ' A return of "2" ends the command. Any other non-blank return is split on commas,
                ' and its first field becomes the parameter name.
                If ret = "2" Then Return Nothing
                If Not String.IsNullOrWhiteSpace(ret) Then
                    Dim ss As String() = ret.ToString.Split(",")
                    thisForm.tbParameter.Text = ss(0)
                Else
                    MsgBox("No Parameter Selected")
                    Return Nothing
                End If
                GoTo Top
            End Try
            eleArray(i, 1) = ele.Id.ToString
            i += 1
        Next
        If i = 0 Then
            MsgBox("No items currently have a value assigned to " & thisForm.tbParameter.Text)
            Return Nothing
        End If
        'resize the table
        i -= 1
        Dim eleArray2(i, 1) As String
        For j As Integer = 0 To i
            eleArray2(j, 0) = eleArray(j, 0)
            eleArray2(j, 1) = eleArray(j, 1)
        Next
        eleArray = eleArray2

        'over write the dgNos datagridview
        dataGridViewStuffer(eleArray, thisForm.dgNos)
        'sort it
        thisForm.dgNos.Sort(New dataGridRowComparer(SortOrder.Ascending))
        'call the pickers
        If Not DialogResult.OK = thisForm.ShowDialog() Then Return Nothing
        ' The button that closed the dialog is identified by ActiveControl. When it is cmdSelPar,
        ' the parameter list comes from the picked element, and the scan restarts at Top.
        If thisForm.ActiveControl.Name.Equals(thisForm.cmdSelPar.Name) Then
            Dim parStrs As New SortedList(Of String, String)
            For Each param As Parameter In firstEle.Parameters
                Dim paramName = param.StorageType
                If Not paramName.Equals(StorageType.ElementId) Then
                    Dim ParValue As String = GetSetParVal(firstEle, param)
                    If ParValue Is Nothing Then ParValue = ""
                    If Not parStrs.ContainsKey(param.Definition.Name) Then parStrs.Add(param.Definition.Name, ParValue)
                End If
            Next
            'sort
            Dim parArray(parStrs.Count - 1, 1) As String
            For kk As Integer = 0 To parStrs.Count - 1
                parArray(kk, 0) = parStrs.Keys(kk)
                parArray(kk, 1) = parStrs.Values(kk)
            Next
            Dim ret = advancedErrorlogbox(parArray, "Select Parameter", "Select", ",", "Parameter,Value", True, 1, vbCrLf, True, "BATCH RENUMBER ANYTHING")
            If ret = "2" Then Return Nothing
            If Not String.IsNullOrWhiteSpace(ret) Then
                Dim ss As String() = ret.ToString.Split(",")
                thisForm.tbParameter.Text = ss(0)
            Else
                MsgBox("No Parameter Selected")
                Return Nothing
            End If
            GoTo Top

        End If
        ' use the values in the datagriview and rebuild as a collection of elementIDs
        Dim eleDict As New SortedList(Of String, String)
        ' Only the selected rows are renumbered. Column 0 holds the current value, and column 1
        ' holds the element id as text.
        For j = 0 To thisForm.dgNos.SelectedRows.Count - 1
            Dim cVal As String = thisForm.dgNos.SelectedRows(j).Cells(0).Value
            Dim cEleId As String = thisForm.dgNos.SelectedRows(j).Cells(1).Value
            'add to the collection
            If Not eleDict.ContainsKey(cVal) Then
                eleDict.Add(cVal, cEleId)
            Else : MsgBox("Duplicate number " & cVal & " not supported. ElementID is " & cEleId)
                Return Nothing
            End If
        Next
        'build the starting list - the sorted list just got sorted in ascending order
        'the selected items will be ordered as they were selected
        Dim dIn As Integer
        Dim dOut As Integer
        Dim delta As Integer
        ' Keys are ordered by eleDict's string comparer, not by number. An increment of zero, or
        ' text that is no number, falls into the ascending branch.
        If Val(thisForm.tbInc.Text) > 0 Then
            'highest first
            dIn = eleDict.Count - 1
            dOut = 0
            delta = -1
        Else
            'smallest first
            dIn = 0
            dOut = eleDict.Count - 1
            delta = 1
        End If

        'start up
        transStart("Batch Renumber")

        ' Example with 3 keys: an increment of 1 visits indexes 2, 1, 0, and an increment of -1
        ' visits 0, 1, 2.
        For ii As Integer = dIn To dOut Step delta
            ' A failure on one element drops that element and its log entry silently, and the loop
            ' moves on.
            Try
                Dim cVal As String = eleDict.Keys(ii)
                Dim foundNum As String = findFirstNum(cVal)
                ' findFirstNum picks the digits to change. Without them, the whole value goes to
                ' incDecNoOrAlpha instead.
                If Not String.IsNullOrWhiteSpace(foundNum) Then
                    'find the first number
                    Dim iFirstNum As Integer = CInt(Int(foundNum))
                    'increment it
                    iFirstNum += CInt(thisForm.tbInc.Text)
                    'pad it
                    Dim [cStr] As String = padNum(iFirstNum.ToString, Len(foundNum))
                    'put it in
                    Dim NewNo As String = cVal.Remove(cVal.IndexOf(foundNum, StringComparison.Ordinal), foundNum.Length).Insert(cVal.IndexOf(foundNum, StringComparison.Ordinal), [cStr])
                    ' NewNo replaces the first occurrence of foundNum with the shifted value,
                    ' passed through padNum at the old digit count. Example: "D-009" with
                    ' increment 2 puts 11 in place of "009". The element id is read back from the
                    ' stored text with CInt.
                    Dim ele As Element = mdoc.Document.GetElement(New Autodesk.Revit.DB.ElementId(CInt(eleDict.Values(ii))))
                    'do it
                    ele.myParameter(thisForm.tbParameter.Text).Set(NewNo)
                    'add to changes log
                    sR &= ele.Category.Name & sep & cVal &
                        sep & NewNo & osb
                    'make up an increment for the alpha
                Else
                    ' Int truncates before CInt, so an increment of "1.5" is 1 here, whereas the
                    ' numeric branch's CInt rounds it to 2.
                    Dim NewNo As String = incDecNoOrAlpha(cVal, CInt(Int(thisForm.tbInc.Text)))
                    Dim ele As Element = mdoc.Document.GetElement(New Autodesk.Revit.DB.ElementId(CInt(eleDict.Values(ii))))
                    'do it
                    ele.myParameter(thisForm.tbParameter.Text).Set(NewNo)
                    'add to changes log
                    sR &= ele.Category.Name & sep & cVal &
                        sep & NewNo & osb
                End If
            Catch ex As Exception
            End Try
        Next
        'print changes
        'print some changes
        If advancedErrorlogbox(sR, "Associated Changes", "Apply", sep, osb, "Item Type|Before|After", , "RENUMBER EVERYTHING ELSE", , 1,
                         2) = DialogResult.OK Then
            ' The changes are committed only if the change-log dialog returns OK; any other answer
            ' rolls back every Set made above.
            transStop()
        Else
            transRollBack()
        End If

    End Function

#End Region

End Class
