' Backs a Revit form for editing up to ten numbered visibility sets and applying one to the active
' view. Each set is a row of the shared Visibility.lvals table: column 0 is the isolate flag,
' column 1 is the set name, and later columns hold category paths such as "Rooms\Color Fill". The
' table is stored in the registry as one string, with rows split by vbCr and columns split by "{",
' and it can also be exported to or imported from an Excel file. The tvAll tree lists every
' category, and the tvSelected tree shows the current group's row. The AfterCheck handlers on both
' trees are detached while either tree is changed in code, so the two trees don't keep
' re-triggering each other.
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI

Public Class visibilityForm
    ''' <summary>
    ''' Holds the group whose row tvSelected is showing, so that a group change can save that row
    ''' before the new group is loaded.
    ''' </summary>
    Public Shared PreviousGroup As Integer

    ''' <summary>
    ''' Passing True saves the form state and passing False restores it.
    ''' </summary>
    Public Sub setvars(ByVal mode As Boolean)
        'True = set
        'False = get

        Call getsetForm(Me, mode, formControls.setFormLocationType.resizeFormOnly, True, False, False, "", False, Nothing)
        ' In load mode this restores the last used group before New builds the trees, so vals2str
        ' reads that group's row.
        Call getSetIntVar("Visibility13", nsVisGrp.Value, "VisGrp", mode, 0)

        If mode Then
            ' An empty path falls back to the default workbook name under Command.arSaveTo.
            If Visibility.visfile = "" Then Visibility.visfile = Command.arSaveTo & excelFileName("visibility13")
            SaveSetting("ZentaDex", "Visibility13", "visfile", Visibility.visfile)
        Else
            ' The stored path is read back, and the same default is used when nothing was saved.
            Visibility.visfile = GetSetting("ZentaDex", "Visibility13", "visfile", Command.arSaveTo & excelFileName("visibility13"))
            If Visibility.visfile = "" Then Visibility.visfile = Command.arSaveTo & excelFileName("visibility13")
        End If

        ' Starts tracking the group just restored so the first ValueChanged saves into the correct
        ' row.
        PreviousGroup = nsVisGrp.Value

        ' Group changes only reload the trees once this handler is attached, which happens here
        ' rather than in the designer.
        AddHandler nsVisGrp.ValueChanged, AddressOf nsVisGrp_ValueChanged

        Call addHandlers(False)

    End Sub

    ''' <summary>
    ''' Renames the ribbon pulldown item whose name matches name (ignoring case) by setting its
    ''' text, long description and tooltip. Only panels named menu are searched, or every panel when
    ''' menu is "all". It stops at the first match. For example, group 3 targets the item "mv3".
    ''' </summary>
    Public Shared Function setButtonName(ByVal name As String, ByVal newDesc As String, Optional ByVal menu As String = "Visibility")
        Dim rbPanels As List(Of RibbonPanel)
        If Not String.IsNullOrWhiteSpace(newDesc) Then

            Try
                ' If the ribbon panels can't be read, the method returns False and nothing is
                ' renamed.
                rbPanels = MYactiveControlledUIApp.uiapp.GetRibbonPanels(Command.zentadexTab)
            Catch ex As Exception
                Return False
            End Try

            For Each rbPanel In rbPanels

                If rbPanel.Name.ToLower.Equals(menu.ToLower) Or menu.ToLower = "all" Then
                    ' Each item on a matching panel is treated as a split button, and its pulldown
                    ' children are searched.
                    For Each myBtn As SplitButton In rbPanel.GetItems()
                        For Each myItem In DirectCast(myBtn, PulldownButton).GetItems()
                            If name.ToLower = myItem.Name.ToLower Then
                                If String.IsNullOrWhiteSpace(newDesc) Then Exit For
                                myItem.ItemText = newDesc
                                myItem.LongDescription = newDesc
                                myItem.ToolTip = newDesc
                                Exit Function
                            End If
                        Next
                    Next
                End If
            Next

        End If
    End Function

    ''' <summary>
    ''' Joins each row's cells with "{" and passes the result to trimEnd to drop the trailing "{".
    ''' Rows are joined with vbCr, and the whole string is written to the registry value "keys". A
    ''' Nothing array returns "" and nothing is saved.
    ''' </summary>
    Public Shared Function array2stringAndSaveReg(ByVal arr(,) As String) As String
        Dim str As String
        If arr Is Nothing Then
            Return ""
        Else
            For i = arr.GetLowerBound(0) To arr.GetUpperBound(0)
                For j = arr.GetLowerBound(1) To arr.GetUpperBound(1)
                    ' Empty cells still add a separator, so cell positions stay aligned until the
                    ' row trailer is trimmed.
                    If arr(i, j) IsNot Nothing Then str &= arr(i, j).Trim
                    str &= "{"
                Next
                str = trimEnd(str, "{")
                str &= vbCr
            Next
            str = trimEnd(str, vbCr)
            SaveSetting("ZentaDex", "Visibility13", "keys", str)
        End If
    End Function
    ''' <summary>
    ''' Provides the ten default rows for groups 0 to 9. Only the first four name categories, and
    ''' the rest carry just the flag and a name.
    ''' </summary>
    Public Shared Function getdefaultVis() As String
        Return "False{Rooms{Rooms{Rooms\Color Fill{Rooms\Interior Fill{Rooms\Reference" & vbCr & _
                "False{Scope Boxes{Scope Boxes" & vbCr & _
                "False{Reference Items{Reference Lines{Reference Planes" & vbCr & _
                "False{Revisions{Revision Cloud Tags{Revision Clouds" & vbCr & _
                "False{Vis Set 4" & vbCr & _
                "False{Vis Set 5" & vbCr & _
                "False{Vis Set 6" & vbCr & _
                "False{Vis Set 7" & vbCr & _
                "False{Vis Set 8" & vbCr & _
                "False{Vis Set 9"
    End Function

    ''' <summary>
    ''' Loads the registry string into the ByRef array, which replaces the caller's table, for
    ''' example Visibility.lvals.
    ''' </summary>
    Public Shared Function GetRegString2array(ByRef arr(,) As String) As String
        Dim str As String = GetSetting("ZentaDex", "Visibility13", "keys", getdefaultVis)
        ' A stored value shorter than two characters is treated as missing, and the defaults are
        ' used instead.
        If str.Length < 2 Then str = getdefaultVis()
        arr = stringToArray(str, False, vbCr, "{", 9, 300)
    End Function

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Points the form's help at the shared help file.
        HelpProvider1.HelpNamespace = Command.arHelpFile

        'Set it so that a change in vis group triggers reloading of data
        Call setvars(False)

        'load up the array and the current values array of the titles
        Call GetRegString2array(Visibility.lvals)

        ' Fills tvAll with every category. categories:=True means there is no flag or name at the
        ' front to skip.
        Call treeviewStuffer(Visibility.allcats, tvAll, "{", "\", False, True)
        ' Fills tvSelected with the current group's row and checks each listed node. This also
        ' sets cbIsolate and tbSetName from the row.
        Call treeviewStuffer(vals2str(Visibility.lvals, Me.nsVisGrp.Value, "{"), tvSelected, "{", "\", True, False)
        ' Make the selected refect those on.

        chkValsinTreeView(tvAll, tvSelected)

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Renames the group's ribbon item live as the name is typed. cmdCancel_Click restores the
    ''' stored name afterwards.
    ''' </summary>
    Private Sub tbSetName_TextChanged(ByVal sender As Object,
                                ByVal e As System.EventArgs)
        'Set the name
        Dim group As Integer = nsVisGrp.Value
        ' The ribbon items are named "mv" plus the group number.
        setButtonName("mv" & group.ToString, tbSetName.Text, "visibility")
    End Sub

    ''' <summary>
    ''' Saves the tree state into the row of the group being left, then rebuilds tvSelected from the
    ''' row of the newly chosen group.
    ''' </summary>
    Private Sub nsVisGrp_ValueChanged()
        Dim vGrp As Integer

        'Redraw the lists
        tvAll.BeginUpdate()
        ' Both trees are frozen so the clear, refill and sort calls below redraw only once.
        tvSelected.BeginUpdate()

        ' Nothing is redrawn when no table has been loaded.
        If Not Visibility.lvals Is Nothing Then
            'each time we update the group we want to update the data
            'type in data to array and save
            Call syncListViewwithLVals(PreviousGroup)
            'update values
            vGrp = Me.nsVisGrp.Value
            ' treeviewStuffer adds to a tree without clearing it, so the old group's nodes are
            ' removed first.
            tvSelected.Nodes.Clear()
            'This store the current values into the nodes and tree.
            Call treeviewStuffer(vals2str(Visibility.lvals, vGrp), tvSelected, checked:=True)

            chkValsinTreeView(tvAll, tvSelected)

            ' Only after the old row is saved does PreviousGroup move to the new group.
            PreviousGroup = vGrp
            tvSelected.Sort()
            tvAll.Sort()
            tvAll.EndUpdate()
            tvSelected.EndUpdate()
            ' treeviewStuffer and chkValsinTreeView already reattach the handlers themselves, so
            ' this call attaches them again.
            Call addHandlers(False)
        End If
    End Sub

    ''' <summary>
    ''' Rewrites one row of Visibility.lvals from the form. Column 0 gets the isolate checkbox,
    ''' column 1 gets the name, and from column 2 onward it gets the FullPath of every checked node
    ''' at the top two levels. With -1 it writes the current group's row.
    ''' </summary>
    Private Sub syncListViewwithLVals(Optional ByVal visGrp As Integer = -1)
        'this will read what is in the listview and save to the lvals array
        Dim lvStart As Integer
        'lvals needs to be synced to what is in the listview
        If visGrp = -1 Then visGrp = Me.nsVisGrp.Value
        ' Wiping the whole row first makes entries that are no longer checked disappear instead of
        ' lingering in later columns.
        If Not Visibility.lvals Is Nothing Then
            'clear out the array row
            For i = 0 To UBound(Visibility.lvals, 2)
                Visibility.lvals(visGrp, i) = ""
            Next i
            lvStart = 2
            ' The Boolean is stored as the text "True" or "False", which treeviewStuffer and
            ' setVis compare against.
            Visibility.lvals(visGrp, 0) = cbIsolate.Checked
            Visibility.lvals(visGrp, 1) = tbSetName.Text

            ' A checked child is stored as "Parent\Child", because FullPath uses the tree's path
            ' separator. An unchecked parent is skipped, and getAddDeleteNode recreates it from
            ' the child's path on reload.
            For Each myNode As TreeNode In tvSelected.Nodes
                ' Handle the top level
                If myNode.Checked Then
                    Visibility.lvals(visGrp, lvStart) = myNode.FullPath
                    lvStart += 1
                End If
                ' Now handle the sub Nodes
                For Each nextNode As TreeNode In myNode.Nodes
                    If nextNode.Checked Then
                        Visibility.lvals(visGrp, lvStart) = nextNode.FullPath
                        lvStart += 1
                    End If
                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' Saves the current group's edits into the table and then persists the whole table to the
    ''' registry.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As Object, _
        ByVal e As System.EventArgs) Handles cmdOK.Click
        Call syncListViewwithLVals
        Call array2stringAndSaveReg(Visibility.lvals)
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, _
        ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' Puts the ribbon text back to the name stored in the table, which undoes live renames
        ' made through tbSetName.
        setButtonName("mv" & nsVisGrp.Value.ToString, (Visibility.lvals(nsVisGrp.Value, 1)), menu:="Visibility")
    End Sub

    ''' <summary>
    ''' Keeps tvSelected in step with a check change in tvAll. Checking adds the path as a checked
    ''' node, and unchecking deletes it. The handlers are detached so these changes don't fire
    ''' tvSelected_AfterCheck back into tvAll.
    ''' </summary>
    Private Sub tvAll_AfterCheck(ByVal sender As Object _
                                , ByVal e As System.Windows.Forms.TreeViewEventArgs)
        Call addHandlers(True)

        If e.Node.Checked Then
            getAddDeleteNode(tvSelected, e.Node.FullPath, True).Checked = True
        Else
            getAddDeleteNode(tvSelected, e.Node.FullPath, delete:=True)
        End If

        Call addHandlers(False)
    End Sub

    ''' <summary>
    ''' With remove set, the tree and name-box handlers are detached. Otherwise they are attached.
    ''' Every attach must be matched by a detach, because attaching twice would make each event run
    ''' twice.
    ''' </summary>
    Private Function addHandlers(Optional ByVal remove As Boolean = False)
        If remove Then
            Try
                ' Each AfterCheck handler is removed twice so up to two attachments are cleared.
                ' RemoveHandler does nothing when the delegate isn't attached.
                RemoveHandler tvAll.AfterCheck, AddressOf tvAll_AfterCheck
                RemoveHandler tvSelected.AfterCheck, AddressOf tvSelected_AfterCheck
                RemoveHandler tvAll.AfterCheck, AddressOf tvAll_AfterCheck
                RemoveHandler tvSelected.AfterCheck, AddressOf tvSelected_AfterCheck
                RemoveHandler tbSetName.TextChanged, AddressOf tbSetName_TextChanged

            Catch ex As Exception
                MsgBox("Failed double handler removal")
            End Try
        Else
            AddHandler tvAll.AfterCheck, AddressOf tvAll_AfterCheck
            AddHandler tvSelected.AfterCheck, AddressOf tvSelected_AfterCheck
            AddHandler tbSetName.TextChanged, AddressOf tbSetName_TextChanged
        End If
    End Function

    ''' <summary>
    ''' Scrolls tvAll to the node matching the selected path. The lookup never creates a node.
    ''' </summary>
    Private Sub tvselected_ItemSelected(ByVal sender As Object, _
                                        ByVal e As System.Windows.Forms.TreeViewEventArgs) _
                                        Handles tvSelected.AfterSelect
        'Slect the relevant tvAll Node
        Dim TNA As TreeNode = getAddDeleteNode(tvAll, e.Node.FullPath, False)
        If TNA IsNot Nothing Then TNA.EnsureVisible()
    End Sub

    ''' <summary>
    ''' Reflects a check change in tvSelected onto tvAll. An unchecked node also unchecks its tvAll
    ''' counterpart, a childless node is deleted, and a parent left empty and unchecked is removed.
    ''' Any exception is ignored so the handlers are always reattached.
    ''' </summary>
    Private Sub tvSelected_AfterCheck(ByVal sender As Object _
                                    , ByVal e As System.Windows.Forms.TreeViewEventArgs)
        'this now deals with when a check box in the selected view changes
        'IE a category is turned on or off.
        '
        'If we want to uncheck a node and its parents with no other children checked 
        'delete it from the selected tree. - to do this I need to check teh parents.
        'if no parent and no other children then bounce it. 
        'it will come back if checked in AVAILABLE group during check/ uncheck process
        Call addHandlers(True)

        Try
            If Not e.Node.Checked Then
                ' The tvAll handler is detached at this point, so unchecking here doesn't call
                ' back into tvAll_AfterCheck.
                Dim TNU As TreeNode = getAddDeleteNode(tvAll, e.Node.FullPath, False)
                If TNU IsNot Nothing Then TNU.Checked = False
                Dim PN As TreeNode = e.Node.Parent
                'If the node has no children remove it.
                If e.Node.Nodes.Count = 0 Then getAddDeleteNode(tvSelected, e.Node.FullPath, delete:=True)

                'now I need to see if any parents are left
                ' The selected that has children
                If Not PN Is Nothing Then
                    ' This is a further check after getAddDeleteNode, which may already have
                    ' removed the empty parent.
                    If PN.Nodes.Count = 0 And Not PN.Checked Then
                        PN.Remove()
                    End If
                End If
            Else
                Dim TNA As TreeNode = getAddDeleteNode(tvAll, e.Node.FullPath, False)
                If TNA IsNot Nothing Then
                    TNA.Checked = True
                End If
            End If
        Catch ex As Exception

        End Try

        Call addHandlers(False)

    End Sub

    ''' <summary>
    ''' Replaces the whole table with the chosen workbook's contents and saves it to the registry at
    ''' once. Edits to the current group that were not synced are discarded, and tvSelected is
    ''' rebuilt for the current group.
    ''' </summary>
    Private Sub cmdImport_Click(ByVal sender As Object, _
        ByVal e As System.EventArgs) Handles cmdImport.Click

        ' pickExcelFile stores the chosen path in Visibility.visfile, so the path is read from
        ' there.
        If pickExcelFile("Select the control file") Then
            Dim controlfile As String

            controlfile = Visibility.visfile
            If IO.File.Exists(controlfile) Then
                Visibility.lvals = ExcelRead(controlfile, 0, 0, False, -1, "", False, False, False, False, "Select Sheet")
                Call array2stringAndSaveReg(Visibility.lvals)
                'Update lv
                tvSelected.Nodes.Clear()
                Call treeviewStuffer(vals2str(Visibility.lvals, Me.nsVisGrp.Value), tvSelected, checked:=True)
                ' Make the selected refect those on.
                chkValsinTreeView(tvAll, tvSelected)
                MsgBox("Imported values from " & wrap(Visibility.visfile, False, False, ","))
            Else
                MsgBox("File " & Visibility.visfile & " does not exist. Use export to create file.")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Updates Visibility.visfile and returns True only when the browse dialog returns a path. If
    ''' the dialog is cancelled, the old path is kept and False is returned. The save and open calls
    ''' differ only in their sixth argument.
    ''' </summary>
    Private Function pickExcelFile(Optional ByVal title As String = "Select the control file",
                                   Optional ByVal save As Boolean = False) As Boolean
        Dim temp As String
        If save Then
            temp = browseForExcelFile(Visibility.visfile, Nothing, False, "File for excel import/export", False, False, False)
            If temp IsNot Nothing Then
                Visibility.visfile = temp
                Return True
            Else
                Return False
            End If
        Else
            temp = browseForExcelFile(Visibility.visfile, Nothing, False, "File for excel import/export", False, True, False)
            If temp IsNot Nothing Then
                Visibility.visfile = temp
                Return True
            Else
                Return False
            End If
        End If
    End Function

    ''' <summary>
    ''' Opens the chosen workbook for hand editing. Import must then be used to bring the changes
    ''' into the form.
    ''' </summary>
    Private Sub cmdOpenExcel_Click(ByVal sender As Object, _
        ByVal e As System.EventArgs) Handles cmdOpenExcel.Click
        Dim controlfile As String
        If pickExcelFile("Select the control file") Then
            controlfile = Visibility.visfile
            If IO.File.Exists(controlfile) Then
                ExcelOpen(controlfile, False, False)
            Else
                MsgBox("File " & controlfile & " does not exist")
            End If
        End If

    End Sub

    ''' <summary>
    ''' Syncs and saves to the registry before writing, so the exported file matches what is on
    ''' screen.
    ''' </summary>
    Private Sub cmdExport_Click(ByVal sender As Object, _
        ByVal e As System.EventArgs) Handles cmdExport.Click

        If pickExcelFile("Enter the file name for the Visibility control file", True) Then
            Call syncListViewwithLVals
            Call array2stringAndSaveReg(Visibility.lvals)
            'save the work you do first
            ExcelWrite(Visibility.visfile, Visibility.lvals, Nothing, True, False, False, Nothing, True, False, False, Nothing, False, False, ":")
            MsgBox("Exported values to " & wrap(Visibility.visfile, False, False, ","))
        End If

    End Sub

    ''' <summary>
    ''' setVis reloads the table from the registry, so saving through cmdOK_Click first is what
    ''' makes the current edits take effect.
    ''' </summary>
    Private Sub cmdSetVis_Click(ByVal sender As Object, _
        ByVal e As System.EventArgs) Handles cmdSetVis.Click
        Call cmdOK_Click(Nothing, Nothing)
        Call setVis(Me.nsVisGrp.Value)
    End Sub

    ''' <summary>
    ''' Finds, creates or deletes a node by a path of one or two levels split on "\". Node keys
    ''' equal their text, so lookup is by key. Any third segment is ignored. Misses without Create,
    ''' and every delete, return Nothing.
    ''' </summary>
    Public Shared Function getAddDeleteNode( _
                        ByRef tv As System.Windows.Forms.TreeView _
                        , ByVal str As String _
                        , Optional ByVal Create As Boolean = False _
                        , Optional ByVal delete As Boolean = False _
                        , Optional ByVal sortTree As Boolean = True) As System.Windows.Forms.TreeNode
        'delete if you want to delete that node
        If str Is Nothing Or str = "" Then Return Nothing

        Dim nFirst As System.Windows.Forms.TreeNode = Nothing
        Dim nSecond As System.Windows.Forms.TreeNode = Nothing

        If str.Contains("\") Then
            Dim dd() As String = str.Split("\")
            ' TreeNodeCollection returns Nothing for a missing key, which is what separates the
            ' "find" branch from the "create" branch.
            Dim nF As TreeNode = tv.Nodes(dd(0))
            If nF Is Nothing And Not Create Then
                Return Nothing
            Else
                ' With Create set, a missing parent is added first. For example, "Rooms\Color
                ' Fill" can create both "Rooms" and "Color Fill".
                If Not nF Is Nothing Then nFirst = tv.Nodes(dd(0)) Else nFirst = tv.Nodes.Add(dd(0), dd(0))
                Dim nS As TreeNode = nFirst.Nodes(dd(1))
                If nS Is Nothing And Not Create Then
                    Return Nothing
                ElseIf Not nS Is Nothing Then
                    nSecond = nS
                    If delete Then
                        Dim par As TreeNode = nSecond.Parent
                        nSecond.Remove()
                        'delete the parent if no children - does not remove all parents just the first one.
                        If par.Nodes.Count() = 0 Then
                            If Not par.Checked Then par.Remove()
                        End If
                        Return Nothing
                    Else
                        Return nSecond
                    End If
                Else
                    nSecond = nFirst.Nodes.Add(dd(1), dd(1))
                    If sortTree Then tv.Sort()
                    Return nSecond
                End If

            End If

        Else

            Dim nF As TreeNode = tv.Nodes(str)
            If nF Is Nothing And Not Create Then
                Return Nothing
            ElseIf Not nF Is Nothing Then
                If delete Then
                    Dim tvn As TreeNode = tv.Nodes(str)
                    'check that it has no children 
                    If tvn.Nodes.Count >= 1 Then
                        tvn.Checked = False
                    Else
                        tvn.Remove()
                    End If
                    Return Nothing
                Else
                    Return tv.Nodes(str)
                End If
            Else
                nFirst = tv.Nodes.Add(str, str)
                ' Callers adding many nodes pass sortTree:=False and sort once at the end instead.
                If sortTree Then tv.Sort()
                Return nFirst
            End If

        End If
    End Function

    ''' <summary>
    ''' Joins one row of the table with the separator, starting at column 0, so the result begins
    ''' with the flag and name. It stops at the first empty cell. For example, "False", "Scope
    ''' Boxes", "Scope Boxes", "" gives "False{Scope Boxes{Scope Boxes" once trimEnd drops the
    ''' trailer.
    ''' </summary>
    Public Shared Function vals2str(ByVal vals(,) As String _
                                  , ByVal row As Integer _
                                  , Optional ByVal rowSplitChar As String = "{") As String

        'builds a string from a column in the array

        Dim count As Integer
        Dim str As String

        If vals Is Nothing Then Return Nothing

        ' An out-of-range row raises an error that is caught, and whatever was built before it is
        ' returned.
        Try
            count = 0
            Do Until count > vals.GetUpperBound(1)
                If vals(row, count) = "" Then Exit Do
                str &= vals(row, count) & rowSplitChar

                count += 1
            Loop
        Catch ex As Exception

        End Try

        If str IsNot Nothing Then
            Return (trimEnd(str, rowSplitChar))
        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' Lists the active document's categories joined by rowsplitchar. With ListSubCats it also
    ''' lists "Parent\Sub" entries. The result keeps a trailing separator.
    ''' </summary>
    Public Shared Function listCats2(Optional ByVal ListSubCats As Boolean = False _
                                      , Optional ByVal rowsplitchar As String = "{" _
                                      , Optional ByVal subsplitchar As String = "\"
                                      ) As String
        'create categories list
        Dim categories As Settings = MYactiveDoc.doc.Settings
        Dim cats As String
        For Each cat As Category In categories.Categories
            cats = cats & cat.Name & rowsplitchar
            If ListSubCats Then
                For Each subCat As Category In cat.SubCategories
                    cats = cats & cat.Name & subsplitchar & subCat.Name & rowsplitchar
                Next subCat
            End If
        Next cat
        Return cats
    End Function

    ''' <summary>
    ''' Applies the set in row vS to the active view inside one transaction. The set is reloaded
    ''' from the registry, so only saved edits apply.
    ''' </summary>
    Public Shared Function setVis(Optional ByVal vS As Integer = 1) As Boolean

        Visibility.mdoc = MYactiveUIDoc.uidoc

        'This will turn on and off elements based on the set
        GetRegString2array(Visibility.lvals)

        Dim v2 As Integer

        Call transStart("Vis" & vS.ToString, False)
        ' Views that don't allow category control end the transaction and return False.
        If Not myAllowCategoryControl(Visibility.mdoc.ActiveView, True) Then
            MsgBox("Unable to control Category Visibility for this view.")
            Call transStop(True, False, False)
            Return False
        End If

        Dim state As Boolean
        Dim doneFirst As Boolean = False
        Dim cat As Category

        ' Any flag text other than "False", including an empty cell, takes the isolation branch.
        If Visibility.lvals(vS, 0) = "False" Then
            'Isolation mode is off.

            For v2 = 2 To UBound(Visibility.lvals, 2)
                If Not Visibility.lvals(vS, v2) = "" Then
                    Dim dStrArray() As String

                    ' This splits the passed string and extracts the cat
                    Dim tempS As String = Visibility.lvals(vS, v2)

                    If tempS.Contains("\") Then
                        dStrArray = tempS.Split("\")
                        cat = getCat(dStrArray(0).Trim, dStrArray(1).Trim, Nothing, BuiltInCategory.INVALID)
                    Else
                        cat = getCat(tempS.Trim, "", Nothing, BuiltInCategory.INVALID)
                    End If

                    'set the intial state
                    If v2 = 0 Or Not doneFirst Then
                        Try
                            If cat.Visible(Visibility.mdoc.ActiveView) Then
                                state = False
                            Else
                                state = True
                            End If
                            doneFirst = True
                        Catch ex As Exception

                        End Try
                    End If

                    Try
                        cat.Visible(Visibility.mdoc.ActiveView) = state
                    Catch ex As Exception
                    End Try

                End If
            Next

        Else
            'A temporary isolation mode has been set. Clear it.
            'ERROR-ARBOARDS failed on visset if exiting from an isolated situation.

            If Visibility.mdoc.ActiveView.IsTemporaryHideIsolateActive Then
                Visibility.mdoc.ActiveView.DisableTemporaryViewMode(TemporaryViewMode.TemporaryHideIsolate)
            Else
                Dim itemIDs As New List(Of ElementId)

                For v2 = 2 To UBound(Visibility.lvals, 2)
                    If Not Visibility.lvals(vS, v2) = "" Then
                        Dim dStrArray() As String

                        ' This splits the passed string and extracts the cat
                        Dim tempS As String = Visibility.lvals(vS, v2)

                        If tempS.Contains("\") Then
                            dStrArray = tempS.Split("\")
                            cat = getCat(dStrArray(0).Trim, dStrArray(1).Trim, Nothing, BuiltInCategory.INVALID)
                        Else
                            cat = getCat(tempS.Trim, "", Nothing, BuiltInCategory.INVALID)
                        End If

                        If cat IsNot Nothing Then
                            ' Each resolved category is made visible before the temporary
                            ' isolation, so isolated categories are actually shown.
                            itemIDs.Add(cat.Id)
                            cat.Visible(Visibility.mdoc.ActiveView) = True
                        End If
                    End If
                Next

                Visibility.mdoc.ActiveView.IsolateCategoriesTemporary(itemIDs)

            End If

        End If


        Call transStop(True, False, False)

    End Function

    ''' <summary>
    ''' Splits str on lineSplitChar and creates a node for each entry through getAddDeleteNode. When
    ''' categories is False, the first two fields are read as the isolate flag and set name rather
    ''' than as nodes. The handlers are detached while nodes are checked, so filling the tree
    ''' doesn't reach tvAll through AfterCheck.
    ''' </summary>
    Private Sub treeviewStuffer(ByVal str As String _
                                , ByRef tv As TreeView _
                                , Optional ByVal lineSplitChar As String = "{" _
                                , Optional ByVal subSplitChar As String = "\" _
                                , Optional ByVal checked As Boolean = False _
                                , Optional ByVal categories As Boolean = False)

        'puts a string creates a treeview and populates it 
        If str Is Nothing Then Exit Sub
        'Register the number of handlers and remove them 

        If checked Then Call addHandlers(True)

        Dim v() As String = str.Split(lineSplitChar)

        Dim st As Integer = 0
        If Not categories Then
            ' Only the exact text "False" or "True" changes the checkbox, so any other value
            ' leaves it as it was.
            If v(0) = "False" Then
                cbIsolate.Checked = False
            ElseIf v(0) = "True" Then
                cbIsolate.Checked = True
            End If
            If v.GetUpperBound(0) >= 1 Then
                tbSetName.Text = v(1)
            Else
                ' If the row has no name field, a name is built from the group number, for example
                ' "Vis Set 4".
                tbSetName.Text = "Vis Set " & nsVisGrp.Value
            End If
            st = 2
        End If

        For i = st To v.GetUpperBound(0)
            Dim tn As TreeNode = getAddDeleteNode(tv, v(i), True, sortTree:=False)
            ' Only the listed path is checked. A parent created just to hold a child stays
            ' unchecked.
            If checked Then tn.Checked = True
        Next
        tv.Sort()

        If checked Then Call addHandlers(False)

    End Sub

    ''' <summary>
    ''' Clears every check in tvAll across two levels, then checks the counterpart of each checked
    ''' node in tvSel. Top-level selected nodes that are unchecked and have no children are removed
    ''' from tvSel along the way.
    ''' </summary>
    Private Function chkValsinTreeView(ByRef tvAll As TreeView, ByVal tvSel As TreeView) As Boolean

        Call addHandlers(True)
        'This checks the values that are in the selected list in the global tree view
        'first reset them
        For Each tn As TreeNode In tvAll.Nodes
            tn.Checked = False

            'for each node
            For Each st As TreeNode In tn.Nodes
                st.Checked = False
            Next
        Next

        Dim seenNode As TreeNode
        For Each TN As TreeNode In tvSel.Nodes
            seenNode = getAddDeleteNode(tvAll, TN.FullPath)
            If TN.Checked Then
                If seenNode IsNot Nothing Then seenNode.Checked = True
            ElseIf TN.Nodes.Count = 0 Then
                TN.Remove()
                Continue For
            End If

            'for each node
            For Each st As TreeNode In TN.Nodes
                seenNode = getAddDeleteNode(tvAll, st.FullPath)
                If Not seenNode Is Nothing Then
                    If st.Checked Then
                        seenNode.Checked = True
                    End If
                End If
            Next
        Next
        Call addHandlers(False)
    End Function

    ''' <summary>
    ''' On close, the form placement, group and workbook path are saved. The set table is only saved
    ''' by OK, Export, Import and Set Vis.
    ''' </summary>
    Private Sub visibilityForm_FormClosed(ByVal sender As Object, _
        ByVal e As FormClosedEventArgs) _
        Handles Me.FormClosed
        Call setvars(True)
    End Sub
End Class
