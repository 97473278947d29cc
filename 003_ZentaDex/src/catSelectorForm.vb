' Shows a tree of categories that can be filtered by discipline checkboxes and by the Model and
' Tags options, and records which node the user picks. The constructor calls setvars(False), which
' applies the CatPicker settings to the checkboxes and then builds the tree through setFilter. OK,
' Cancel and a double-click on the tree all call setvars(True), which writes the current choices
' back. Any change to the discipline list or the two checkboxes calls setFilter again. The picked
' text goes into the shared selNode, so it outlives the form instance.
Imports System.Windows.Forms
Public Class catSelectorForm
    Public mcbTag As Boolean
    Public mcbModel As Boolean
    Private Sub catSelectorForm_ResizeBegin(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeBegin
        ' Holds the size from before the drag so ResizeEnd can work only with the change in size.
        oW = Me.Width
        oH = Me.Height
    End Sub
    Private Sub catSelectorForm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        Dim delW As Double = Me.Width - oW
        Dim delH As Double = Me.Height - oH
        ' The tree takes the full change in width and height, OK moves right and down, and Cancel
        ' moves down only, so it stays on the left; e.g. widen by 40 and shorten by 20, and the
        ' tree is 40 wider and 20 shorter while OK moves 40 right and 20 up.
        tvCats.Height = CInt(tvCats.Height + delH)
        tvCats.Width = CInt(tvCats.Width + delW)
        cmdCancel.Location = New Point(cmdCancel.Location.X, CInt(cmdCancel.Location.Y + delH))
        cmdOK.Location = New Point(CInt(cmdOK.Location.X + delW), CInt(cmdOK.Location.Y + delH))

    End Sub
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        HelpProvider1.HelpNamespace = Command.arHelpFile
        ' Add any initialization after the InitializeComponent() call.
        setvars(False)
    End Sub
    Private Sub tvCats_AfterSelect(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvCats.AfterSelect
        ' Can be "All" or any parent or child text; only the text is kept, not the node's place in
        ' the tree.
        selNode = tvCats.SelectedNode.Text
    End Sub
    Public Sub setvars(ByVal mode As Boolean)
        formControls.getsetForm(Me, mode, formControls.setFormLocationType.resizeFormOnly, True, False, False, "", False, Nothing)
        Dim InitialDisciplines As String = ""
        If mode Then

            ' Save direction: checked indices are joined with commas, e.g. items 0 and 3 checked
            ' gives "0,3," and then "0,3" once the trailing comma is trimmed.
            For Each i As Int32 In cblDisc.CheckedIndices
                InitialDisciplines &= i.ToString & ","
            Next i
            InitialDisciplines = ExtensionsModule.trimEnd(InitialDisciplines, ",")
        End If
        ' The same three calls serve both directions, chosen by mode; the defaults are disciplines
        ' "0,1" and both checkboxes True.
        Utils.getSetStrVar("CatPicker", InitialDisciplines, "Disciplines", mode, "0,1", False, Nothing)
        Utils.getSetStrVar("CatPicker", cbModel.Checked, "Model", mode, True, False, Nothing)
        Utils.getSetStrVar("CatPicker", cbTag.Checked, "Tags", mode, True, False, Nothing)
        If Not mode Then
            ' Load direction: clears every check, then checks each listed index; entries that are
            ' blank, not numbers or out of range are skipped by the empty Catch, so "" leaves
            ' nothing checked.
            For i = 0 To cblDisc.Items.Count - 1
                cblDisc.SetItemChecked(i, False)
            Next
            Dim discList() As String = InitialDisciplines.Split(","c)
            For i = 0 To discList.GetUpperBound(0)
                Try
                    cblDisc.SetItemChecked(CInt(discList(i)), True)
                Catch ex As Exception
                End Try
            Next
        End If
        setFilter()
    End Sub


    ''' <summary>
    ''' Returns no value. It reads discipline items 0 to 4 by position, so the list must hold at
    ''' least five items.
    ''' </summary>
    Private Function setFilter() As Boolean
        mcbModel = cbModel.Checked
        mcbTag = cbTag.Checked
        cbArch = cblDisc.GetItemChecked(0)
        cbStruct = cblDisc.GetItemChecked(1)
        cbMech = cblDisc.GetItemChecked(2)
        cbElec = cblDisc.GetItemChecked(3)
        cbPipe = cblDisc.GetItemChecked(4)

        Dim datasourcelist As List(Of String) = Utils.getCatsAsStringList(mcbModel, mcbTag, False, cbArch, cbStruct, cbMech, cbElec, cbPipe)


        tvCats.Nodes.Clear()
        ' The keyed "All" node is always the first root.
        tvCats.Nodes.Add("All", "All")
        Dim tn As TreeNode
        For Each item As String In datasourcelist
            ' "Parent|Child" entries are grouped under a root found by the trimmed parent text as
            ' key, e.g. "Walls|Basic" and "Walls|Curtain" share one "Walls" node; the child text
            ' is not trimmed and text after a second "|" is dropped.
            If item.Contains("|") Then
                Dim itemArr As String() = item.Split("|"c)
                itemArr(0) = itemArr(0).Trim()
                tn = tvCats.Nodes.Item(itemArr(0))
                If tn Is Nothing Then
                    tn = tvCats.Nodes.Add(itemArr(0), itemArr(0))
                End If
                tn.Nodes.Add(itemArr(1))
            Else
                ' Plain entries are added without a key, so a later "X|Y" entry does not find them
                ' and makes its own X node.
                tvCats.Nodes.Add(item)
            End If
        Next
    End Function

    Private Sub cblDisc_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cblDisc.SelectedIndexChanged
        setFilter()
    End Sub
    ''' <summary>
    ''' Form size captured at ResizeBegin.
    ''' </summary>
    Dim oW As Integer, oH As Integer

    Private Sub cbModel_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbModel.CheckedChanged
        setFilter()
    End Sub

    Private Sub cbTag_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbTag.CheckedChanged
        setFilter()
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' Cancel saves the current choices exactly as OK does.
        setvars(True)
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        setvars(True)
    End Sub
    ''' <summary>
    ''' Mirror discipline items 0 to 4 (architecture, structure, mechanical, electrical, piping),
    ''' refreshed by each setFilter.
    ''' </summary>
    Public cbArch As Boolean
    Public cbMech As Boolean
    Public cbStruct As Boolean
    Public cbElec As Boolean
    Public cbPipe As Boolean
    Public Shared selNode As String = ""
    Private Sub tvCats_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tvCats.MouseDoubleClick
        ' Saves first, then setting DialogResult to OK closes the form when it is shown as a modal
        ' dialog.
        setvars(True)
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub
End Class
