''' <summary>
''' Lets the user pick an Excel file and category, parameter and option settings for an import or
''' export, and manages named export definitions kept in a spreadsheet. The constructor loads saved
''' settings and definitions through setvars(False), and closing the form saves both through
''' setvars(True). Choosing a saved definition copies its values into the shared state
''' (currentExportSet, expPars, expCats, expActive) and into the controls. A manual click on any
''' option control clears that definition and sets updatedDefinition. The flag
''' disableDuringExportSet stops the check events that fire while a definition is being applied from
''' cancelling that definition.
''' </summary>
Public Class ImportExportAnythingForm
    ''' <summary>
    ''' True only while comboSavedExports_SelectedIndexChanged applies a definition.
    ''' comboCat_ItemCheck passes its negation as wasClicked, so the ticks made by tickItems do not
    ''' clear expActive or currentExportSet.
    ''' </summary>
    Dim disableDuringExportSet As Boolean = False
    ''' <summary>
    ''' Shared, so the value outlives the form instance and other code can read it. It is reset in
    ''' New, on selecting a definition and on clicking "&lt;None&gt;", and set True by any click on
    ''' an option control.
    ''' </summary>
    Public Shared updatedDefinition As Boolean = False
    Public Shared definitionName As String = ""

    Private Sub cmdDir_Click(sender As Object, e As EventArgs) Handles cmdDir.Click
        Dim rv As String
        Dim fName As String = tbFile.Text
        ' The current text is the starting name. A Nothing return leaves the box unchanged.
        rv = browseForExcelFile(fName, Nothing, False, "File for excel import/export", False, False, False)
        If rv IsNot Nothing Then tbFile.Text = rv
        Exit Sub
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles cmdEdit.Click
        'open excel to edit
        ExcelOpen(Chr(34) & tbFile.Text & Chr(34), False, False)
        Exit Sub
    End Sub

    Private Sub cmdEditExport_Click(sender As Object, e As EventArgs) Handles cmdEditExport.Click
        Dim savedvars As Boolean
        ' Saving first writes the in-memory definitions to file, so the sheet that opens includes
        ' renames and deletions made in this session. When ExcelOpen returns True the file is read
        ' back, which rebuilds the list and the combo.
        setvars(True)
        savedvars = ExcelOpen(definedExportsFile, False, True)
        If savedvars = True Then
            readDefinedExports()
        End If
    End Sub

    Private Sub DeleteToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DeleteToolStripMenuItem.Click
        'delete the current export definition
        Dim cv As String = comboSavedExports.Text
        Dim rv As MsgBoxResult
        ' Exits when nothing is selected, when the "<None>" placeholder is shown, or when no list
        ' is loaded.
        If String.IsNullOrWhiteSpace(cv) OrElse cv = "<None>" OrElse definedExports Is Nothing Then Exit Sub
        rv = MsgBox("Delete " & cv & "?", MsgBoxStyle.YesNo)
        If rv = MsgBoxResult.Yes Then
            comboSavedExports.Items.Remove(cv)
            ' Removes only the first definition with that name. The file changes only when
            ' writeDefinedExports runs through setvars(True), on closing or before editing.
            For i = 0 To definedExports.Count - 1
                If definedExports(i).Name = cv Then
                    definedExports.RemoveAt(i)    'remove it
                    Exit For
                End If
            Next
            comboSavedExports.Text = "<None>"
        End If
    End Sub
    Private Sub comboSavedExports_Click(sender As Object, e As EventArgs) Handles comboSavedExports.Click
        ' Clicking the combo while it shows "<None>" forgets the last definition name and the
        ' changed flag.
        If comboSavedExports.Text = "<None>" Then
            definitionName = ""
            updatedDefinition = False
        End If
    End Sub
    Private Sub comboSavedExports_SelectedIndexChanged(sender As Object, e As EventArgs) Handles comboSavedExports.SelectedIndexChanged
        Dim cv As String = comboSavedExports.Text
        Dim catstr As String
        disableDuringExportSet = True
        ' If no definition has the selected name, the loop changes nothing and the previous
        ' currentExportSet stays in place.
        If Not definedExports Is Nothing AndAlso cv <> "<None>" Then
            For Each xp In definedExports
                If xp.Name = cv Then
                    currentExportSet = xp
                    ' expPars and expCats are given the definition's own lists, not copies made
                    ' here.
                    expPars = xp.Parameters
                    expCats = xp.Categories
                    expActive = True
                    rbType.Checked = xp.UseTypes
                    rbIns.Checked = Not xp.UseTypes
                    cbNames.Checked = xp.UseNames

                    ' Keeps the folder of the current file box but takes the file name from the
                    ' definition. For example, a box holding C:\out\a.xlsx and a definition file
                    ' D:\old\rooms.xlsx gives C:\out\rooms.xlsx.
                    Dim fName As String = getFileNameOrPath(xp.FileName, False, False)    'filename
                    Dim fPath As String = getFileNameOrPath(tbFile.Text, True, False)     'folder of new tbfile
                    tbFile.Text = addSlashtoFolder(fPath) & fName

                    ' Names apply only to type exports. The flag is also cleared on the stored
                    ' definition, so it is written back as False.
                    If rbIns.Checked Then  'names is for types
                        xp.UseNames = False
                        cbNames.Checked = False
                    End If
                    ' Each state change here raises ItemCheck. Because the guard is set, those
                    ' calls pass wasClicked as False.
                    tickItems(comboCat, xp.Categories)
                    ' Applies the enable rules again to the final ticks, with no pending check
                    ' state counted.
                    enableItems(False)   'setup the enable and disable conditions
                    definitionName = xp.Name
                    updatedDefinition = False
                    ' The definition is unchanged, so saving is disabled until an option control
                    ' is clicked.
                    cbSaveExport.Enabled = False
                    catstr = xp.Description
                    ToolTip1.SetToolTip(comboSavedExports, catstr)
                    Exit For
                End If
            Next
        Else
            ' "<None>" or no loaded list switches the defined export off.
            expActive = False
            currentExportSet = Nothing
        End If
        ' Clears the guard so that later user ticks cancel the definition again.
        disableDuringExportSet = False
        Exit Sub
    End Sub
    ''' <summary>
    ''' Ticks each item whose text exactly matches an entry in vals and unticks every other item. An
    ''' empty vals unticks all items.
    ''' </summary>
    Private Sub tickItems(ByRef ct As CheckedListBox, vals As List(Of String))
        'tick the items in vals
        For i = 0 To ct.Items.Count - 1
            Dim v As Object = ct.Items(i)
            If vals.Contains(ct.Items(i).ToString) Then
                ct.SetItemChecked(i, True)
            Else
                ct.SetItemChecked(i, False)
            End If
        Next
    End Sub
    Private Sub readDefinedExports()
        'read in the defined export options from file
        If IO.File.Exists(definedExportsFile) = False Then Exit Sub
        Dim data(,) As String
        Dim rv As String
        Dim str01() As String
        rv = definedExportsFile
        data = ExcelRead(rv, 0, 0, False, -1, "", False, False, False, False, "Select Sheet")
        ' Row 0 is the header row, so at least one more row is needed. Otherwise the list and
        ' combo stay unchanged, but the text is still reset below.
        If data IsNot Nothing AndAlso data.GetUpperBound(0) >= 1 Then
            definedExports = New List(Of impExpSetClass)
            comboSavedExports.Items.Clear()
            comboSavedExports.Items.Add("<None>")
            ' Columns follow the header that writeDefinedExports writes: Name, FileName,
            ' Categories, UseTypes, UseNames, Parameters. CBool needs cells such as "True" or
            ' "False".
            For i = 1 To data.GetUpperBound(0)      'first data line
                Dim ind As New impExpSetClass
                ind.Name = data(i, 0)   'no divider in data
                ind.FileName = data(i, 1)   'no divider in data
                ind.UseTypes = CBool(data(i, 3))
                ind.UseNames = CBool(data(i, 4))
                ' Splitting on "/" turns "Width/Height" into two entries. A cell with no "/" gives
                ' a one-entry list.
                str01 = data(i, 5).Split("/")   'parameters divided this way
                ind.Parameters = str01.ToList

                str01 = data(i, 2).Split("/")
                ind.Categories = str01.ToList

                ind.FileName = data(i, 1)
                definedExports.Add(ind)
                comboSavedExports.Items.Add(ind.Name)
            Next
        End If
        ' After a read no definition is shown as selected, whether or not rows were loaded.
        comboSavedExports.Text = "<None>"
        Exit Sub
    End Sub
    Private Sub writeDefinedExports()
        'write the defined exports to file
        Dim data As String = "Name[FileName[Categories[UseTypes[UseNames[Parameters]"
        Dim rvb(,) As String
        ' With no list loaded, the file is left untouched.
        If definedExports Is Nothing Then Exit Sub
        For Each ds In definedExports
            data &= ds.Name & "["
            data &= ds.FileName & "["
            data &= arrayToString(ds.Categories.ToArray, "/", False) & "["
            data &= ds.UseTypes.ToString & "["
            data &= ds.UseNames.ToString & "["
            data &= arrayToString(ds.Parameters.ToArray, "/", False) & "]"
        Next
        ' stringToArray splits the string back into rows on "]" and cells on "[", giving the 2D
        ' array that ExcelWrite takes.
        rvb = stringToArray(data, False, "]", "[", -1, -1)
        If ExcelWrite(definedExportsFile, rvb, Nothing, True, False, False, Nothing, False, False, True, Nothing, False, False, ":") = False Then
            MsgBox("Failed to write definitions")
        End If
        Exit Sub
    End Sub
    ''' <summary>
    ''' mode False loads and mode True saves. The same sequence of getSet calls serves both
    ''' directions, each with a section, control value, key, mode and default. Definitions are read
    ''' before the "template" key at the end, so the combo is already filled when its saved text is
    ''' restored.
    ''' </summary>
    Sub setvars(ByVal mode As Boolean)     'save and load default setting
        formControls.getsetForm(Me, mode, formControls.setFormLocationType.resizeFormOnly, True, False, False, "", False, Nothing)
        If mode = False Then
            readDefinedExports()
        Else
            writeDefinedExports()
        End If
        getSetStrVar("ImportAny", tbFile.Text, "RoomXLS", mode, Command.arSaveTo & excelFileName("importAnything"), False, Nothing)
        getSetIntVar("ImportAny", rbIns.Checked, "Instances", mode, True)
        getSetIntVar("ImportAny", rbType.Checked, "Types", mode, False)
        ' Joins the checked categories with "/" and trims the trailing slash. For example, Doors
        ' and Windows ticked gives "Doors/Windows", which is also the default.
        Dim catList As String = ""
        For Each item In comboCat.CheckedItems
            catList += item & "/"
        Next
        tickedCats = ExtensionsModule.trimEnd(catList, "/")    'del the end "/"
        getSetStrVar("ImportAny", tickedCats, "Categories", mode, "Doors/Windows", False, Nothing)
        getSetStrVar("ImportAny", comboTypes.Text, "TypeName", mode, "", False, Nothing)
        getSetIntVar("ImportAny", cbWriteOnly.Checked, "WriteOnly", mode, True)
        getSetIntVar("ImportAny", cbNames.Checked, "Names", mode, True)
        getSetIntVar("ImportAny", cbCommon.Checked, "CommonPars", mode, True)
        getSetIntVar("ImportAny", cbPickPar.Checked, "PickPars", mode, True)
        getSetIntVar("ImportAny", cbHeaders.Checked, "HeaderPars", mode, True)
        getSetIntVar("ImportAny", cbNull.Checked, "Null", mode, True)
        getSetIntVar("ImportAny", cbType.Checked, "Type", mode, False)
        getSetIntVar("ImportAny", cbHost.Checked, "Host", mode, False)
        getSetIntVar("ImportAny", cbHostType.Checked, "Hosttype", mode, False)
        getSetIntVar("ImportAny", cbRoom.Checked, "Room", mode, False)
        getSetIntVar("ImportAny", cbPickElements.Checked, "Pick", mode, False)
        getSetIntVar("ImportAny", cbSaveExport.Checked, "Save", mode, False)
        getSetIntVar("ImportAny", cbOverWrite.Checked, "Overwrite", mode, False)        'default to zero for this line

        ' Runs in both modes. It hides the central-path menu items for documents that are not
        ' workshared.
        If MYactiveDoc.doc.IsWorkshared = False Then
            'disable central path option for non-worksharing files
            UseCentralPathExportsToolStripMenuItem.Visible = False
            UseCentralPathToolStripMenuItem.Visible = False
        End If
        getSetStrVar("ImportAny", comboSavedExports.Text, "template", mode, "<None>", False, comboSavedExports)
        ' On load, a saved template name becomes definitionName.
        If mode = False And comboSavedExports.Text <> "<None>" Then
            'using a saved export profile template
            definitionName = comboSavedExports.Text
        End If
        Exit Sub
    End Sub
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        Me.HelpProvider1.HelpNamespace = Command.arHelpFile
        ' The shared fields keep values from any earlier instance, so they are cleared before the
        ' settings are loaded.
        updatedDefinition = False
        definitionName = ""
        ' Add any initialization after the InitializeComponent() call.
        setvars(False)
    End Sub

    ''' <summary>
    ''' cs is the pending state from ItemCheck, which fires before CheckedItems changes, so the +1
    ''' or -1 offset predicts the count after the click. For example, with one category checked,
    ''' checking a second gives 1 + 1 = 2 &gt; 1, which enables the common and header options and
    ''' disables picking. The default Indeterminate adds 0.
    ''' </summary>
    Private Sub enableItems(wasClicked As Boolean, Optional cs As CheckState = CheckState.Indeterminate)   'wasClicked if itemCheckEvent msg
        'enable and disable
        'if cs is called then add (1) the checked state is checked, detect added +1, -1 check is being removed
        If rbIns.Checked = True Then
            cbNames.Enabled = False
            cbNames.Checked = False
            cmdExport.Text = "Export Instances"
            cbHost.Enabled = True
            cbHostType.Enabled = True
            cbRoom.Enabled = True
            cbType.Enabled = True
        Else
            cbNames.Enabled = True
            cmdExport.Text = "Export Types"

            cbHost.Enabled = False
            cbHostType.Enabled = False
            cbType.Enabled = False
            cbRoom.Enabled = False
        End If
        If wasClicked = True Then   'if user clicked then unset defined export
            expActive = False
            currentExportSet = Nothing  'disable current export setting
        End If
        Dim checked As Integer = 0      'offset for whether an item is being selected by user
        If cs.Equals(CheckState.Checked) = True Then checked = 1
        If cs.Equals(CheckState.Unchecked) = True Then checked = -1

        ' Picking single elements is allowed only when at most one category will be checked. The
        ' common and header options need more than one.
        If comboCat.CheckedItems.Count + checked > 1 Then         'they want common params only
            cbCommon.Enabled = True
            cbHeaders.Enabled = True
            cbPickElements.Enabled = False
            cbPickElements.Checked = False
        Else
            cbCommon.Enabled = False
            cbCommon.Checked = False
            cbHeaders.Enabled = False
            cbHeaders.Checked = False
            cbPickElements.Enabled = True
        End If
        Exit Sub
    End Sub
    Private Sub cmdInit_Click(sender As Object, e As EventArgs) Handles cmdInit.Click
        'initialize - reset - delete current file
        Dim cv As MsgBoxResult
        ' Quotes are stripped before the existence check and the delete. No and Cancel do nothing,
        ' and a failed delete shows the exception message.
        If IO.File.Exists(stripQuote(tbFile.Text)) = True Then
            cv = MsgBox("Delete " & wrap(tbFile.Text, False, False, ",") & "?", MsgBoxStyle.YesNoCancel)
            If cv = MsgBoxResult.Yes Then
                Try
                    IO.File.Delete(stripQuote(tbFile.Text))
                Catch ex As Exception
                    MsgBox(ex.Message)
                End Try
            End If
        End If
        Exit Sub
    End Sub
    Private Sub tbFile_TextChanged(sender As Object, e As EventArgs)
        ArExplorerSelFile(tbFile.Text, 0)       'update file selector
    End Sub

    Private Sub cmdAll_Click(sender As Object, e As EventArgs)
        'export all categories
        Dim rv As MsgBoxResult

        ' Any answer other than Yes sets Abort. Setting DialogResult closes a modal form.
        rv = MsgBox("Really export all categories?", MsgBoxStyle.YesNoCancel)
        If rv <> MsgBoxResult.Yes Then
            Me.DialogResult = DialogResult.Abort     'cancel operation
            Exit Sub
        Else
            Me.DialogResult = DialogResult.OK    'exit and export everything
        End If
        Exit Sub
    End Sub
    Private Sub cmdExport_Click(sender As Object, e As EventArgs) _
        Handles cmdExport.Click
        Exit Sub
    End Sub
    Private Sub cmdExportType_Click(sender As Object, e As EventArgs) Handles cmdExportType.Click

        Exit Sub
    End Sub
    Private Sub cmdImport_Click(sender As Object, e As EventArgs) Handles cmdImport.Click

        Exit Sub
    End Sub

    Private Sub AddAll_Click(sender As Object, e As EventArgs) Handles AddAll.Click
        ' Each changed item raises ItemCheck. Unless a definition is being applied, this passes
        ' wasClicked True and so clears the current export set.
        For i = 0 To comboCat.Items.Count - 1
            comboCat.SetItemChecked(i, True)
        Next
        Exit Sub
    End Sub

    Private Sub RemoveAll_Click(sender As Object, e As EventArgs) Handles RemoveAll.Click
        For i = 0 To comboCat.Items.Count - 1
            comboCat.SetItemChecked(i, False)
        Next
    End Sub
    Private Sub ImportExportAnythingForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        ' Saves the settings and writes the definitions list back to its file.
        setvars(True)
        Exit Sub
    End Sub

    Private Sub ImportExportAnythingForm_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        ' Applies the enable rules once the loaded values are in the controls.
        enableItems(False)
        Exit Sub
    End Sub

    Private Sub cbPick_CheckedChanged(sender As Object, e As EventArgs) Handles cbPickElements.CheckedChanged   'are we picking individual elements -esp types
        ' Unchecking here raises this handler again. The second pass takes the same branch, and no
        ' further event follows because Checked is already False.
        If comboCat.CheckedItems.Count > 1 Then   'can't pick unique elements from > 1 category - just no
            cbPickElements.Enabled = False
            cbPickElements.Checked = False
        Else
            cbPickElements.Enabled = True
        End If
        Exit Sub
    End Sub

    Private Sub RenameToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles RenameToolStripMenuItem.Click
        'need to rename an existing profile
        Dim oldname As String = comboSavedExports.Text
        If String.IsNullOrWhiteSpace(oldname) OrElse oldname = "<None>" Then Exit Sub
        Dim rv As DialogResult = DialogResult.Abort
        Dim newval As String
        Dim oldval As String = oldname
        ' Repeats until a name is not reported as used by myContains, or the user cancels. After a
        ' clash the prompt suggests the tried name plus "-Alt1", so "Doors" becomes "Doors-Alt1".
        Do
            newval = getUserInput("Rename Export Definition", "New Name", oldval, rv, False, 0, 10)

            If rv <> DialogResult.OK Then        'user escaped or error
                Exit Sub
            Else
                If myContains(definedExports, newval) = False Then Exit Do

                MsgBox("This name is already in use. Please try again.")
                oldval = newval & "-Alt1"       'setup an alternative name
            End If
        Loop

        ' Renames the first match. The combo item is removed and added again, so it moves to the
        ' end of the list. The file is updated the next time setvars(True) runs.
        For Each ex As impExpSetClass In definedExports     'find this entry
            If ex.Name = oldname Then   'found
                ex.Name = newval
                comboSavedExports.Items.Remove(oldname)     'update list
                comboSavedExports.Items.Add(newval)
                comboSavedExports.Text = newval
                Exit Sub
            End If
        Next

        Exit Sub
    End Sub
    ''' <summary>
    ''' Keeps the file name and replaces its folder with the folder of the open project file.
    ''' </summary>
    Private Sub UseProjectFolderToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles UseProjectFolderToolStripMenuItem.Click
        'set file to project path
        Dim fPath As String = getFileNameOrPath(MYactiveDoc.doc.PathName, True, False)       'just the folder of the project file
        Dim fName As String = getFileNameOrPath(tbFile.Text, False, False)       'filename of filename
        tbFile.Text = addSlashtoFolder(fPath) & fName
        Exit Sub
    End Sub

    Private Sub UseCentralPathToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles UseCentralPathToolStripMenuItem.Click
        'set file to central path
        Dim fPathname As String = getFullRevitProjectPath(MYactiveDoc.doc)     'central path
        Dim rspath As String = getFileNameOrPath(fPathname, True, False)       'folder of cloud path
        Dim fName As String = getFileNameOrPath(tbFile.Text, False, False)       'filename of filename
        tbFile.Text = addSlashtoFolder(rspath) & fName
        Exit Sub
    End Sub

    Private Sub UseProjectFolderExportsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles UseProjectFolderExportsToolStripMenuItem.Click
        'set file to project path
        Dim fPathname As String = MYactiveDoc.doc.PathName
        Dim projPath As String = addSlashtoFolder(getFileNameOrPath(fPathname, True, False))     'project folder
        Dim dName As String = getFileNameOrPath(tbFile.Text, False, False)       'filename of filename
        ' Points to an "exports" subfolder and creates it if needed. If creation fails, the file
        ' box keeps its old value and a message is shown.
        projPath &= "exports\"
        If Not IO.Directory.Exists(projPath) Then
            Try
                Dim p As System.IO.DirectoryInfo = IO.Directory.CreateDirectory(projPath)
                If p IsNot Nothing Then
                    tbFile.Text = projPath & dName
                End If

            Catch ex As Exception
                MsgBox("Unable to access/create directory: " & projPath)
            End Try
        Else
            tbFile.Text = projPath & dName      'directory exists
        End If
        Exit Sub
    End Sub

    Private Sub UseCentralPathExportsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles UseCentralPathExportsToolStripMenuItem.Click
        'set file to central path
        Dim fPathname As String = getFullRevitProjectPath(MYactiveDoc.doc)
        Dim projPath As String = addSlashtoFolder(getFileNameOrPath(fPathname, True, False))     'cloud folder
        Dim dName As String = getFileNameOrPath(tbFile.Text, False, False)       'filename of filename
        ' Same as the project exports option, but based on the path from getFullRevitProjectPath.
        projPath &= "exports\"
        If Not IO.Directory.Exists(projPath) Then
            Try
                Dim p As System.IO.DirectoryInfo = IO.Directory.CreateDirectory(projPath)
                If p IsNot Nothing Then
                    tbFile.Text = projPath & dName
                End If

            Catch ex As Exception
                MsgBox("Unable to access/create directory: " & projPath)
            End Try
        Else
            tbFile.Text = projPath & dName
        End If
        Exit Sub
    End Sub
    Private Sub comboCat_ItemCheck(sender As Object, e As ItemCheckEventArgs) Handles comboCat.ItemCheck
        ' e.NewValue lets enableItems count the pending change. wasClicked is False while a
        ' definition is being applied.
        enableItems(Not disableDuringExportSet, e.NewValue)    'checked (( curState + thisState) > 1 ) then single checked item - for sub-catgory export
    End Sub
    Private Sub comboCat_SelectedIndexChanged_1(sender As Object, e As EventArgs) Handles comboCat.Click, cbHeaders.Click, _
        cbHostType.Click, cbHost.Click, cbType.Click, cbRoom.Click, cbCommon.Click, cbNames.Click, cbWriteOnly.Click, _
        rbIns.Click, rbType.Click, cbPickPar.Click, cbPickElements.Click
        'the defined export stuff will reset whatever sub setting is being changed - so reset it
        'but thee can be access from readDefinedExports when mouse hover is used in comboCat
        currentExportSet = Nothing
        ' Keeps the name of the definition being left in definitionName before the combo switches
        ' to "<None>".
        If comboSavedExports.Text <> "<None>" Then
            definitionName = comboSavedExports.Text     'saves last used definition if any.
        End If
        comboSavedExports.Text = "<None>"   'predefined export becomes none
        Dim lb As CheckedListBox = TryCast(sender, CheckedListBox)
        updatedDefinition = True
        cbSaveExport.Enabled = True
        ' A click on the category list leaves enable handling to its ItemCheck handler. Clicks on
        ' the other controls run enableItems with wasClicked True.
        If lb Is Nothing Then enableItems(True)           'so not changed while setting
    End Sub
    Private Sub comboCat_MouseHover(sender As Object, e As EventArgs) Handles comboCat.MouseHover
        ' when the defined exports set is selected getting IndexOOR error when using mouse hover- so use the click event
        'show the checked categories as a tooltip
        Dim cchs As String = ""
        ' The tooltip lists the checked categories joined by "/", shortened through
        ' mySubString(40).
        For Each s As String In comboCat.CheckedItems
            cchs &= s & "/"
        Next
        cchs = ExtensionsModule.trimEnd(cchs, "/")
        ToolTip1.SetToolTip(comboCat, cchs.mySubString(40))
    End Sub
End Class
