' Builds a Windows Forms tree of Revit categories, their instance and type parameters, and each
' parameter's distinct values, so the user can tick values and select the matching elements.
' Categories are listed first, from the current selection if the user agrees or else from every
' used category with instances. A category node gets its parameter and value children only when
' clicked or checked. Filling those nodes also fills a shared lookup from
' "category|parameter|value" to element ids, which the Select button later combines with AND or
' OR. It can then open owner views, save a selection filter and run the 3D isolate. Form settings
' and the checked paths are saved on close and restored on load.
Imports System.Windows.Forms
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI

Public Class quickSelectForm

    ''' <summary>
    ''' Maps "category|parameter|value" keys to the ids of the elements that carry that value. It is
    ''' emptied by loadNodes and filled only as a side effect of getAllUsedParameters.
    ''' </summary>
    Dim eleLis As SortedList(Of String, List(Of ElementId))
    ''' <summary>
    ''' Set when an expand, collapse or check has already happened for the current click, so
    ''' nodeclick does not toggle the node a second time.
    ''' </summary>
    Dim expandEvent As Boolean = False
    Dim checkEvent As Boolean = False

    ''' <summary>
    ''' True when the nodes were built from the current selection rather than from every instance in
    ''' the model or view.
    ''' </summary>
    Dim useSelection As Boolean = False
    ''' <summary>
    ''' Remembers the first restored node so the Shown handler can scroll it back into view once the
    ''' form is visible.
    ''' </summary>
    Dim topNode As TreeNode = Nothing

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Short load before the handler is attached: the view-specific checkbox gets its saved
        ' value here, and that change does not trigger a reload.
        setvars(False, True)
        ' Add any initialization after the InitializeComponent() call.

        loadNodes()

        ' Attached by hand rather than with Handles so it can be detached while setvars and
        ' loadNodes change the checkbox.
        AddHandler cbViewSpecific.CheckedChanged, AddressOf cbViewSpecific_CheckedChanged
    End Sub

    Public Sub loadNodes()
        tv.Nodes.Clear()

        eleLis = Nothing


        Dim selset = getSelectionElementSet()
        Dim eleList As New List(Of Element)
        Dim selcats As New List(Of Category)

        useSelection = False
        If selset.Count > 0 Then
            ' When the user answers No, selcats stays empty and the else branch below lists
            ' categories from the whole model or view.
            If MsgBox("Filter the current selection set of elements?", vbYesNo) = vbYes Then
                For Each Id In selset
                    Dim ele = myGetElement(Id, Nothing)
                    eleList.Add(ele)
                    If selcats.Contains(ele.Category) = False Then
                        selcats.Add(ele.Category)
                    End If
                Next
                useSelection = True
            End If
        End If

        Dim catnames As New List(Of String)

        If selcats.Count > 0 Then
            For Each selcat As Category In selcats
                catnames.Add(selcat.Name)
            Next
        Else

            Dim allcats = getAllUsedCategories(Nothing)
            For Each acat In allcats
                ' A category is listed only if it has at least one instance under the current
                ' view-specific setting.
                If getAllofCategoryInstances(acat, cbViewSpecific.Checked, Nothing, Nothing).Count > 0 Then
                    catnames.Add(acat.Name)
                End If
            Next

        End If

        catnames.Sort()

        For Each catnm In catnames
            tv.Nodes.Add(catnm, catnm)
        Next


        ' A fresh, empty lookup. Keys are added only when a category node is expanded by
        ' nodeclick.
        eleLis = New Generic.SortedList(Of String, List(Of ElementId))
        ' Full load: this restores the other settings and re-checks the saved paths, and those
        ' checks can in turn populate category nodes.
        setvars(False)


    End Sub


    ''' <summary>
    ''' Collects every parameter name with its distinct values for the given elements. The result is
    ''' keyed "category|parameter" with ":Type" appended for type parameters. Each element id is
    ''' also recorded in eleLis under "category|parameter|value".
    ''' </summary>
    Public Function getAllUsedParameters(eles As List(Of Element)) As SortedList(Of String, List(Of String)) 'Name/all values for that name
        Dim catlis As New SortedList(Of String, List(Of String))

        Dim v = getFirstView(MYactiveDoc.doc)
        Dim idc As New elementIDComparer

        For Each ele As Element In eles
            Dim inst = TryCast(ele, FamilyInstance)

            ' An element is used only if it is a family instance or can be hidden in the first
            ' view.
            If inst IsNot Nothing OrElse ele.CanBeHidden(v) Then

                Dim catname As String = ele.Category.Name
                If inst IsNot Nothing Then
                    ' Family instances are grouped under their family's category name rather than
                    ' the element's own category.
                    catname = inst.Symbol.Family.FamilyCategory.Name.ToString
                End If

                ' Pass 0 reads the element's own parameters. Pass 1 reads its type's parameters
                ' with ":Type" appended. For a door with Width 900 on its type, the keys become
                ' "Doors|Width:Type" and "Doors|Width:Type|900".
                For t = 0 To 1
                    Dim setele = ele
                    Dim append = ""
                    If t = 1 Then
                        append = ":Type"
                        If inst Is Nothing Then
                            setele = myGetElement(ele.GetTypeId)
                        Else
                            setele = inst.Symbol
                        End If
                    End If
                    If setele IsNot Nothing Then
                        For Each par As Parameter In setele.Parameters

                            Dim d As InternalDefinition = TryCast(par.Definition, InternalDefinition)
                            If d IsNot Nothing Then
                                ' Built-in parameters whose enum name contains "_ID" are left out
                                ' of the tree.
                                If d.BuiltInParameter.ToString.Contains("_ID") Then Continue For
                            End If


                            If Not d.BuiltInParameter.ToString.Contains("CATEGORY") Then

                                Dim ky As String = catname & "|" & par.Definition.Name & append
                                ' The parameter value is read as a string, with "NotSet" used as
                                ' the default passed to GetSetParVal.
                                Dim targstr As String = GetSetParVal(setele, par, "NotSet", , , False, , , 2, False, True)


                                If Not catlis.ContainsKey(ky) Then
                                    Dim valis As New List(Of String)
                                    valis.Add(targstr)
                                    catlis.Add(ky, valis)
                                Else
                                    If Not catlis(ky).Contains(targstr) Then
                                        catlis(ky).Add(targstr)
                                    End If
                                End If

                                'add to list of ids
                                Dim fullkey As String = ky & "|" & targstr
                                If Not eleLis.ContainsKey(fullkey) Then
                                    Dim listofids As New List(Of ElementId)
                                    eleLis.Add(fullkey, listofids)
                                End If
                                ' The instance id is stored even for type parameters, so selecting
                                ' a type value selects the instances of that type.
                                If Not eleLis(fullkey).Contains(ele.Id, idc) Then
                                    eleLis(fullkey).Add(ele.Id)
                                End If

                            End If
                        Next
                    End If
                Next
            End If
        Next

        Return catlis
    End Function

    Private Sub tv_AfterCheck(sender As Object, e As TreeViewEventArgs) Handles tv.AfterCheck
        ' Detached while Checked values are changed in code. Each such change would otherwise
        ' raise AfterCheck again and recurse.
        RemoveHandler tv.AfterCheck, AddressOf tv_AfterCheck
        RemoveHandler tv.BeforeCheck, AddressOf tv_BeforeCheck
        RemoveHandler tv.BeforeCollapse, AddressOf tv_BeforeExpand
        RemoveHandler tv.BeforeExpand, AddressOf tv_BeforeExpand


        Dim nn As TreeNode = e.Node
        ' Checking a node also checks every ancestor, so a checked value always has a checked
        ' parameter and category above it.
        If nn.Checked Then
            While nn.Parent IsNot Nothing
                nn = nn.Parent
                nn.Checked = True
            End While
        Else
            ' On uncheck, each parent is cleared when none of its children is still checked,
            ' moving up level by level.
            While nn IsNot Nothing AndAlso nn.Parent IsNot Nothing
                Dim nnp As TreeNode = nn.Parent

                Dim bval As Boolean = False
                For Each nni As TreeNode In nnp.Nodes
                    If nni.Checked Then
                        bval = True
                        Exit For
                    End If
                Next
                If Not bval Then
                    nnp.Checked = False
                End If

                nn = nn.Parent
            End While


            For Each nd In getnodes(e.Node, True, True)
                nd.Checked = False
                nn = nd
                ' Clears the node and its ancestors up to but not including the top-level category
                ' node.
                While nn.Parent IsNot Nothing
                    nn.Checked = False
                    nn = nn.Parent
                End While
            Next


            collapseUnChecked()
        End If


        ' Marks the event as handled so nodeclick below will not toggle the node. A childless
        ' category node still gets filled with parameter nodes.
        expandEvent = True
        nodeclick(e.Node)

        AddHandler tv.AfterCheck, AddressOf tv_AfterCheck
        AddHandler tv.BeforeCheck, AddressOf tv_BeforeCheck
        AddHandler tv.BeforeCollapse, AddressOf tv_BeforeExpand
        AddHandler tv.BeforeExpand, AddressOf tv_BeforeExpand
    End Sub



    ''' <summary>
    ''' Handles both expand and collapse so a click on the plus or minus sign is not toggled again
    ''' by NodeMouseClick.
    ''' </summary>
    Private Sub tv_BeforeExpand(sender As Object, e As TreeViewCancelEventArgs) Handles tv.BeforeExpand, tv.BeforeCollapse
        expandEvent = True
    End Sub

    Private Sub tv_BeforeCheck(sender As Object, e As TreeViewCancelEventArgs) Handles tv.BeforeCheck

        ' Set here and cleared on each non-right click.
        checkEvent = True
    End Sub

    Private Sub tv_NodeMouseClick(sender As Object, e As TreeNodeMouseClickEventArgs) Handles tv.NodeMouseClick


        ' Right clicks are left to the context menu. Any other click runs nodeclick, then both
        ' flags are reset for the next click.
        If e.Button <> Windows.Forms.MouseButtons.Right Then
            nodeclick(e.Node)
            expandEvent = False
            checkEvent = False
        End If

    End Sub

    ''' <summary>
    ''' A node with children is toggled unless it was just expanded, collapsed or checked. A
    ''' top-level node with no children is filled on first use. After that it has children, so later
    ''' clicks only toggle it.
    ''' </summary>
    Private Sub nodeclick(ByRef eNode As TreeNode)

        If eNode.Nodes.Count > 0 Then
            If expandEvent = False Then
                eNode.Toggle()
            End If
        Else
            If eNode.Parent Is Nothing Then

                Dim cat = getCat(eNode.Text, "", Nothing, BuiltInCategory.INVALID)
                If cat IsNot Nothing Then

                    Dim eleset As New List(Of Element)

                    If useSelection = False Then
                        ' Elements are re-read each time: either all instances of the category or
                        ' the current selection.
                        eleset = getAllofCategoryInstances(cat, cbViewSpecific.Checked, Nothing, Nothing)
                    Else
                        For Each Id In getSelectionElementSet()
                            eleset.Add(myGetElement(Id, Nothing))
                        Next
                    End If

                    ' getAllUsedParameters returns keys for every category in the set. Only those
                    ' whose category part matches this node's text are added here.
                    For Each val As KeyValuePair(Of String, List(Of String)) In getAllUsedParameters(eleset)
                        Dim ar() As String = val.Key.Split(CChar("|"))
                        Dim catnm As String = ar(0)
                        If catnm <> eNode.Text Then Continue For
                        Dim parnm As String = ar(1)
                        Dim vallis As List(Of String) = val.Value
                        ' Sorted as strings, so "1000" comes before "900".
                        vallis.Sort()
                        Dim nnode As TreeNode = eNode
                        Dim nodeslis As New List(Of TreeNode)

                        For Each ss In vallis
                            Dim tchildNode As New TreeNode
                            tchildNode.Name = ss
                            tchildNode.Text = ss
                            nodeslis.Add(tchildNode)
                        Next

                        ' One parameter node with its distinct values as children, three levels
                        ' deep: category, parameter, value.
                        Dim tnew As New TreeNode(parnm, nodeslis.ToArray)
                        tnew.Name = parnm
                        tnew.Text = parnm
                        nnode.Nodes.Add(tnew)

                    Next
                    eNode.Expand()

                End If
            End If
        End If

    End Sub

    Private Sub cmdSelect_Click(sender As Object, e As EventArgs) Handles cmdSelect.Click

        Dim valstrs As New List(Of String) 'cat|par|val
        Dim tvnodes As List(Of TreeNode) = getnodes(tv, True, False, True)

        ' Only checked nodes at the third level (value nodes) produce keys. The key is rebuilt
        ' from the node texts in the same "category|parameter|value" form as eleLis.
        For Each nd In tvnodes
            If nd.Checked Then
                If nd.Parent IsNot Nothing Then
                    If nd.Parent.Parent IsNot Nothing Then
                        valstrs.Add(nd.Parent.Parent.Text & "|" & nd.Parent.Text & "|" & nd.Text)
                    End If
                End If

            End If
        Next

        If tvnodes.Count = 0 AndAlso valstrs.Count = 0 Then
            MsgBox("Nothing to find")
            Exit Sub
        End If

        Dim ek As New List(Of ElementId)
        ' When no value is checked, the first id of each lookup entry is taken, with duplicates
        ' skipped.
        If tvnodes.Count > 0 AndAlso valstrs.Count = 0 Then 'there are checked items but none are params

            Dim idc As New elementIDComparer
            For Each tvNod In eleLis.Values
                If tvNod IsNot Nothing Then
                    If Not ek.Contains(tvNod.First, idc) Then
                        ek.Add(tvNod.First)
                    End If
                End If
            Next

        Else

            ' Starts from a copy of the first key's ids and folds in each later key. For ids
            ' {1,2,3} and {2,4}, AND gives {2} and OR gives {1,2,3,4}.
            ek = New List(Of ElementId)(eleLis.Item(valstrs.ElementAt(0)))
            Dim idc As New elementIDComparer
            For u = 1 To valstrs.Count - 1
                Dim tstr As String = valstrs.ElementAt(u)
                If rbAnd.Checked = True Then
                    Dim rr = eleLis.Item(tstr)
                    Dim rret As New List(Of ElementId)

                    For Each ele2 In ek
                        If rr.Contains(ele2, idc) Then
                            rret.Add(ele2)
                        End If
                    Next
                    ek = rret
                Else
                    For Each ele2 In eleLis.Item(tstr)
                        If Not ek.Contains(ele2, idc) Then
                            ek.Add(ele2)
                        End If
                    Next
                End If
            Next
        End If
        selectElementSet(ek)
        MsgBox("Selected " & ek.Count & " items")


        Dim v As New List(Of ElementId)
        ' Splits the result into view-owned elements, which have a valid OwnerViewId, and model
        ' elements in v. With view-specific checked, v stays empty and the isolate step below
        ' reports that nothing applies.
        If cbViewSpecific.Checked = False Then
            Dim neut As New List(Of ElementId)

            For Each Id In ek
                Dim oid As ElementId = myGetElement(Id, Nothing).OwnerViewId
                If oid.Equals(ElementId.InvalidElementId) = False Then
                    neut.Add(oid)
                Else
                    v.Add(Id)
                End If
            Next
            If neut.Count > 0 Then
                If MsgBoxResult.Yes = MsgBox("Some items are view specific. Open these views if they are not open?", MsgBoxStyle.YesNo) Then
                    For Each nd In neut
                        openView(nd, Nothing, "", False)
                    Next
                End If

            End If

        End If

        If cbSaveSet.Checked Then

            Dim setString = tbSetName.Text
            Dim dlgRes As DialogResult

            ' Prompts for a name until the user cancels or a usable one is chosen. Cancel leaves
            ' the sub, so the form stays open and the isolate step is skipped.
            Do

                Dim vstr = getUserInput("SelectionFilterName", "Selection Set Name", setString, dlgRes, False, 0, 10)

                If Not dlgRes.Equals(DialogResult.OK) Then
                    Exit Sub
                End If

                Dim filtEx As SelectionFilterElement = Nothing
                If selFilterExists(vstr, False, filtEx) = False Then

                    transStart("Save Filter", False)
                    filtEx = SelectionFilterElement.Create(MYactiveDoc.doc, vstr)

                Else
                    If MsgBoxResult.Yes = MsgBox("Overwrite Existing Filter " & myWrap(vstr, """", False, False), MsgBoxStyle.YesNo) Then 'overwrite existing
                    Else
                        setString = vstr
                        ' Declining the overwrite asks again, with the last typed name pre-filled.
                        Continue Do
                    End If

                End If

                transStart("Save Filter", False)
                ' Replaces the filter's whole id set with the current result.
                filtEx.SetElementIds(ek)
                transStop(True, False, False)

                tbSetName.Text = vstr
                Exit Do

            Loop

        End If

        If cbIsolate.Checked Then

            If v.Count > 0 Then
                Isolate3d.RunMain()
            Else
                MsgBox("No items are applicable for opening in 3D")
            End If

        End If

        Me.Close()
    End Sub

    ''' <summary>
    ''' Looks for a selection filter by name, ignoring case, and acts on the first match. If Delete
    ''' is False, the filter is returned and the result is True. If Delete is True, the filter is
    ''' deleted and the result is False. If the delete throws, the filter is returned and the result
    ''' is True.
    ''' </summary>
    Private Function selFilterExists(vname As String, Optional Delete As Boolean = False, Optional ByRef retFilter As SelectionFilterElement = Nothing) As Boolean

        Dim v As Boolean

        Dim doc As Document = MYactiveDoc.doc
        Dim selFilts As List(Of Element) = New FilteredElementCollector(doc).OfClass(GetType(SelectionFilterElement)).Where(Function(a) a.Name.ToLower = vname.ToLower).ToList

        If selFilts.Count = 0 Then Return False

        If Delete = False Then
            retFilter = selFilts.Item(0)
            v = True
        ElseIf Delete = True Then

            Try
                transStart("DeleteFilter", False)
                doc.Delete(selFilts.Item(0).Id)
                transStop(True, False, False)
                v = False
            Catch ex As Exception
                transStop(True, False, False)
                retFilter = selFilts.Item(0)
                v = True
            End Try
        End If

        Return v

    End Function

    Private Sub quickSelectForm_FormClosing(sender As System.Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Saves settings and checked paths so the next load can restore them.
        setvars(True)
    End Sub

    ''' <summary>
    ''' mode True saves the control values and False loads them through getSetStrVar. shortLoad
    ''' limits this to form placement and the view-specific checkbox.
    ''' </summary>
    Public Sub setvars(mode As Boolean, Optional shortLoad As Boolean = False)


        getsetForm(Me, mode, formControls.setFormLocationType.resizeAndLoadData, True, False, False, "", False, Nothing)

        getSetStrVar("QuickSelect", cbViewSpecific.Checked, "ViewSpecific", mode, "false", False, Nothing)

        If shortLoad = False Then
            getSetStrVar("QuickSelect", tbSetName.Text, "SetName", mode, "TempAR", False, Nothing)
            getSetStrVar("QuickSelect", rbAnd.Checked, "And", mode, "false", False, Nothing)
            getSetStrVar("QuickSelect", rbOR.Checked, "Or", mode, "true", False, Nothing)
            getSetStrVar("QuickSelect", cbSaveSet.Checked, "SaveSet", mode, "false", False, Nothing)
            getSetStrVar("QuickSelect", cbIsolate.Checked, "Isolate", mode, "false", False, Nothing)

            If mode = True Then
                Dim allnodes As List(Of TreeNode) = getnodes(tv, True, False, True)
                Dim rstr As String = ""

                ' Each node is written as its checked state followed by its path from the root,
                ' for example "False{Doors{Width:Type{900}" for an unchecked value node.
                For Each nd In allnodes
                    Dim r = nd.Text
                    Dim n = nd
                    While n.Parent IsNot Nothing
                        r = n.Parent.Text & "{" & r
                        n = n.Parent
                    End While
                    rstr &= nd.Checked & "{" & r & "}"
                Next

                getSetStrVar("QuickSelect", rstr, "CheckList", mode, "", False, Nothing)
            Else
                Dim retval As String = ""
                getSetStrVar("QuickSelect", retval, "CheckList", mode, "", False, Nothing)
                If String.IsNullOrWhiteSpace(retval) = False Then
                    ' Splits the saved string into rows at "}" and columns at "{". Column 0 holds
                    ' the state and column 1 the category name.
                    Dim delim(,) As String = stringToArrayNoTrim(retval, False, "}", "{", -1, -1)
                    Dim v As Boolean = False
                    Dim topNod As TreeNode = Nothing
                    For q = 0 To delim.GetUpperBound(0)
                        Dim chkStat As Boolean = CBool(delim(q, 0))
                        ' Restoring stops at the first saved category that is not in the current
                        ' tree.
                        If tv.Nodes.ContainsKey(delim(q, 1)) = False Then
                            Exit For
                        End If

                        Dim n As TreeNode = tv.Nodes.Item(delim(q, 1))
                        ' Setting Checked raises AfterCheck, which calls nodeclick. That fills a
                        ' childless category node, so the deeper saved keys can then be found
                        ' below it.
                        n.Checked = True
                        If v = False Then
                            tv.TopNode = n
                            v = True
                            topNod = tv.TopNode
                            topNode = tv.TopNode
                        End If
                        expandNodesAbove(n)
                        ' Walks the columns in order and descends one level each time a key
                        ' matches a child of the current node.
                        For u = 0 To delim.GetUpperBound(1)
                            Dim key As String = delim(q, u)
                            If String.IsNullOrWhiteSpace(key) = False Then
                                If n.Nodes.ContainsKey(key) Then
                                    n = n.Nodes.Item(delim(q, u))
                                    n.Checked = True
                                    expandNodesAbove(n)
                                End If
                            End If
                        Next
                    Next
                    ' Scrolls back to the first restored node after the expansions have moved the
                    ' view.
                    tv.TopNode = topNod
                    tv.Refresh()
                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Expands every ancestor of the node, but not the node itself, so it becomes visible.
    ''' </summary>
    Private Sub expandNodesAbove(ByRef nn As TreeNode)
        Dim nns As TreeNode = nn
        While nns.Parent IsNot Nothing
            nns.Parent.Expand()
            nns = nns.Parent
        End While
    End Sub

    Private Sub CMSUncheckAll_Click(sender As Object, e As EventArgs) Handles CMSUncheckAll.Click
        getnodes(tv, True, True, True)
        collapseUnChecked()
    End Sub
    Private Sub collapseUnChecked()
        Dim treeNode As TreeNode
        For Each treeNode In tv.Nodes
            ' Only top-level nodes are considered.
            If treeNode.Checked = False Then
                If treeNode.Nodes IsNot Nothing Then
                    treeNode.Collapse()
                End If

            End If
        Next
    End Sub
    Private Sub CMSCollapseAll_Click(sender As Object, e As EventArgs) Handles CMSCollapseAll.Click
        ' Each node is collapsed along with all its ancestors up to its top-level node.
        For Each nd In getnodes(tv, False, False, True)
            Dim c = nd
            While c.Parent IsNot Nothing
                c.Collapse()
                c = c.Parent
            End While
            c.Collapse()
        Next

    End Sub

    Private Sub CMSExpandAll_Click(sender As Object, e As EventArgs) Handles CMSExpandAll.Click
        Dim treeNode As TreeNode
        For Each treeNode In tv.Nodes
            treeNode.ExpandAll()
        Next
    End Sub

    Private Sub quickSelectForm_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        ' Keeps the tree filling the form with a bottom margin for the buttons. At form height 600
        ' with the tree at y 40, the tree is 480 high and the buttons sit at y 530.
        tv.Height = (Me.Height - tv.Location.Y) - 80
        tv.Width = Me.Width - 43
        cmdCancel.Location = New Point(cmdCancel.Location.X, Me.Height - 70)
        cmdSelect.Location = New Point(cmdSelect.Location.X, Me.Height - 70)
    End Sub

    Private Sub cbViewSpecific_CheckedChanged(sender As Object, e As EventArgs)
        ' Detached because setvars and loadNodes can set this checkbox and would otherwise
        ' re-enter this handler.
        RemoveHandler cbViewSpecific.CheckedChanged, AddressOf cbViewSpecific_CheckedChanged
        ' Saves only the short settings before rebuilding, because the rebuild clears the tree and
        ' the lookup.
        setvars(True, True)
        loadNodes()

        AddHandler cbViewSpecific.CheckedChanged, AddressOf cbViewSpecific_CheckedChanged
    End Sub
    Private Sub quickSelectForm_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' Re-applies the scroll position saved during the restore, now that the form is shown.
        tv.TopNode = topNode
        tv.Refresh()
    End Sub
End Class
