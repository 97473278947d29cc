Imports Autodesk.Revit.DB

Public Class copyLegendForm

    Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        HelpProvider1.HelpNamespace = Command.arHelpFile
        Call setvars(False)               'set form values
        ' The handler ignores sender and e, so it can be called here to size the grid to the
        ' restored form size.
        Call copyLegendForm_ResizeEnd(Nothing, Nothing)
        Call getAllSheets()
    End Sub
    ''' <summary>
    ''' mode False loads the stored values into the controls and mode True writes them back; the
    ''' constructor loads and FormClosing saves.
    ''' </summary>
    Public Sub setvars(mode As Boolean)
        ''get or set variables from DB
        Dim lst As List(Of Element)
        Call getsetForm(Me, mode, setFormLocationType.resizeFormAndControls, True, False, False, "", False, "cmdDuplicate")
        ' The group box height is pinned to its designer value after getsetForm has resized the
        ' form and its controls.
        GroupBox4.Height = 129
        Call getSetIntVar("copyLeg", cbCorrectPos.Checked, "CorrectPos", mode, True)
        Call getSetIntVar("copyLeg", cbPlaceNew.Checked, "CreateNew", mode, True)
        Call getSetIntVar("copyLeg", cbCopyPars.Checked, "CopyPars", mode, True)
        Call getSetIntVar("copyLeg", cbZero.Checked, "Zero", mode, True)
        Call getSetIntVar("copyLeg", cbReverseComm.Checked, "ReverseComm", mode, False)
        Call getSetPtVar("copyLeg", copyLegend.comPT, "ComPt", mode, "3:2:0")
        lst = getAllofCategoryTypes(getCatbyID(BuiltInCategory.OST_RevisionCloudTags, Nothing), False, Nothing)
        comboRevTag.Items.Clear()
        For Each el As FamilySymbol In lst
            comboRevTag.Items.Add(el.Family.Name & ":" & el.Name)
        Next
        Call getSetStrVar("copyLeg", comboRevTag.Text, "RevCom", mode, "", False, comboRevTag)
    End Sub

    Private Function getAllSheets()
        ''getall the sheets in the project and
        ''check if they use the same title block as the
        ''current sheet
        ''list in dg that uses all sheets using the
        ''TB of the active sheet.

        Call setActiveDoc()
        Dim activesheet As View
        Dim allSheets As List(Of Element) = New FilteredElementCollector(MYactiveDoc.doc).OfClass(GetType(ViewSheet)).WhereElementIsNotElementType.ToElements
        ' One row per sheet and one column per grid column, in grid order (name, number, scale,
        ' hidden ID, title block). The active sheet is skipped, so with 10 sheets the last of the
        ' 10 rows stays empty.
        Dim sheetitems(allSheets.Count - 1, 4) As String
        Dim count As Integer = 0
        Dim thisInst As FamilyInstance
        Dim titleBlocks As List(Of Element)
        activesheet = MYactiveDoc.doc.ActiveView

        For Each vSheet As ViewSheet In allSheets
            If vSheet.Id.IntegerValue <> activesheet.Id.IntegerValue Then
                ' Scoped to the active sheet, only to check that it has a title block.
                titleBlocks = New FilteredElementCollector(MYactiveDoc.doc, activesheet.Id).OfCategory(BuiltInCategory.OST_TitleBlocks).WhereElementIsNotElementType.ToElements
                If titleBlocks.Count = 0 Then
                    gbCopyLeg.Enabled = False
                    gbSync.Enabled = False
                    cmdViewsOnSheets.Enabled = False
                    cmdDuplicate.Enabled = False
                    cmdCreateEmpty.Enabled = False
                    cbCopyPars.Enabled = False
                    ' Leaves the grid unfilled when the active view has no title block.
                    Exit Function
                Else
                    ' Every sheet is listed with its own first title block, blank when it has none.
                    thisInst = getTblockFamily(vSheet)
                    sheetitems(count, 0) = vSheet.Name()
                    sheetitems(count, 1) = vSheet.SheetNumber
                    sheetitems(count, 2) = GetSetParVal(vSheet, "Scale", "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                    sheetitems(count, 3) = vSheet.Id.ToString
                    sheetitems(count, 4) = If(thisInst Is Nothing, "", thisInst.Symbol.Family.Name & " : " & thisInst.Name)
                    count = count + 1
                End If
            End If
        Next vSheet
        Call formControls.dataGridViewStuffer(sheetitems, dgSheets, False, DataGridViewContentAlignment.MiddleRight, True, Nothing, False, False, False, False, Nothing, True)
    End Function

    Private Sub copyLegendForm_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        'get variable values to db
        setvars(True)
    End Sub

    Private Sub copyLegendForm_ResizeEnd(sender As Object, e As EventArgs) Handles Me.ResizeEnd
        ''resize formcontrols. relocate checkboxes to correct position
        ''after form resize
        dgSheets.Location = New System.Drawing.Point(29, 269)
        ' With a form 650 wide and 600 high, the grid is 588 by 281.
        dgSheets.Width = Me.Width - 62
        dgSheets.Height = Me.Height - 319

    End Sub

End Class
