' Lets the user move entries from the left list (lvAll) into the right list (lvSelected) and
' reorder them there. The add, remove, AND and OR buttons all pass the transfer to
' listBoxtolistBox. Plain moves use the instance's joinChar, while OR and AND use a fixed "|" or
' "&". The constructor records the designer size in w and h, then calls setvars(False). The Resize
' handler lays out controls from the growth over that recorded size. Closing calls setvars(True)
' with the same regSaveSet.
Imports System.Collections.Generic
Imports System.Windows.Forms

Public Class ParsSelectOrderForm

    Public Shared PreviousGroup As Integer
    Public regSaveSet As String
    Public joinChar As String = "|"

    ''' <summary>
    ''' Passes mode straight to getsetForm; the constructor passes False and FormClosing passes
    ''' True. A blank or whitespace regSaveSet selects the resizeFormAndControls call with an empty
    ''' key, otherwise regSaveSet is passed as the key with resizeAndLoadData.
    ''' </summary>
    Public Sub setvars(ByVal mode As Boolean)
        If String.IsNullOrWhiteSpace(regSaveSet) Then
            getsetForm(Me, mode, setFormLocationType.resizeFormAndControls, False, False, False, "", False, Nothing) 'sets positions
        Else
            getsetForm(Me, mode, setFormLocationType.resizeAndLoadData, True, False, False, regSaveSet, True, Nothing)
        End If
    End Sub

    Public Sub New(Optional ByVal hideAndOR As Boolean = False, Optional joinC As String = "|", Optional ByVal saveSet As String = Nothing)
        InitializeComponent()
        Me.HelpProvider1.HelpNamespace = Command.arHelpFile
        ' Each instance keeps its own separator for add and remove.
        joinChar = joinC
        regSaveSet = saveSet
        ' The size read right after InitializeComponent is the baseline the Resize handler
        ' measures growth from, so it is taken before setvars runs.
        w = Me.Width
        h = Me.Height
        setvars(False)

        ' Called directly so the controls are placed even when setvars leaves the size unchanged
        ' and no Resize event fires.
        ParsSelectOrderForm_Resize(Nothing, Nothing)
        If hideAndOR Then
            cmdAND.Visible = False
            cmdOR.Visible = False
        End If
    End Sub

    Private Sub cmdAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAdd.Click, lvAll.MouseDoubleClick
        listBoxtolistBox(lvAll, lvSelected, False, False, False, joinChar, "&")
    End Sub

    Private Sub cmdAddAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAddAll.Click
        listBoxtolistBox(lvAll, lvSelected, True, False, False, joinChar, "&")
    End Sub

    Private Sub cmdRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles cmdRemove.Click, lvSelected.MouseDoubleClick
        listBoxtolistBox(lvSelected, lvAll, False, False, False, joinChar, "&")
    End Sub

    Private Sub cmdRemoveAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles cmdRemoveAll.Click

        listBoxtolistBox(lvSelected, lvAll, True, False, False, joinChar, "&")
    End Sub

    Private Sub cmdUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdUp.Click
        moveListBoxItem(lvSelected, True)
    End Sub

    Private Sub cmdDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDown.Click
        moveListBoxItem(lvSelected, False)
    End Sub

    ''' <summary>
    ''' Shifts the selected block one place by taking the single item just outside it and
    ''' reinserting it on the other side. Down: with A,B,C,D and B,C selected (min 1, top 2), D at 3
    ''' is removed and inserted at 1, giving A,D,B,C. Up: A at 0 is removed and inserted at 2,
    ''' giving B,C,A,D. At either end of the list nothing changes. The result is always Nothing.
    ''' </summary>
    Private Function moveListBoxItem(ByVal lb As ListBox, Optional ByVal moveUp As Boolean = False)
        Dim indexes As ListBox.SelectedIndexCollection = lb.SelectedIndices 'Load the indexes into memory

        If indexes.Count = 0 Then 'No point moving anything
            Return Nothing
        End If

        Dim max As Integer = lb.Items.Count - 1
        ' SelectedIndices is in ascending order, so the first entry is the lowest selected index
        ' and the last is the highest.
        Dim min As Integer = indexes.Item(0)
        Dim top As Integer = indexes.Item(indexes.Count - 1)

        Dim dest As Integer
        Dim src As Integer

        If Not moveUp Then
            dest = top + 1
            src = min

            If dest <= max And src >= 0 Then
                Dim temp As String = lb.Items(dest)  'Grab the text
                lb.Items.Remove(lb.Items(dest))      'Remove it
                lb.Items.Insert(src, temp)           'Move it up
            End If
        Else
            src = top
            dest = min - 1

            If dest >= 0 And src <= max Then
                Dim temp As String = lb.Items(dest) 'Grab the text
                lb.Items.Remove(lb.Items(dest))     'Remove it
                lb.Items.Insert(src, temp)          'Move it down
            End If
        End If
    End Function

    Private Sub cmsAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmsAll.Click

        For I = 0 To lvAll.Items.Count - 1
            lvAll.SetSelected(I, True)
        Next I
    End Sub

    Private Sub cmsAllR_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmsAllR.Click
        For I = 0 To lvSelected.Items.Count - 1
            lvSelected.SetSelected(I, True)
        Next I
    End Sub

    Private Sub cmsSortR_Click(sender As Object, e As EventArgs) Handles cmsSortR.Click
        ' A plain list keeps equal entries, so duplicates survive the sort.
        Dim sortList As New List(Of String)
        For Each el As String In lvSelected.Items
            sortList.Add(el)
        Next
        ' List.Sort uses the default string comparer, so the order follows the current culture.
        sortList.Sort()
        lvSelected.Items.Clear()
        For Each el As String In sortList
            lvSelected.Items.Add(el)
        Next
    End Sub

    Private Sub cmsSortL_Click(sender As Object, e As EventArgs) Handles cmsSortL.Click
        Dim sortList As New List(Of String)
        For Each el As String In lvAll.Items
            sortList.Add(el)
        Next
        sortList.Sort()
        lvAll.Items.Clear()
        For Each el As String In sortList
            lvAll.Items.Add(el)
        Next
    End Sub

    Private Sub cmsNone_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmsNone.Click
        lvAll.SelectedItems.Clear()
    End Sub

    Private Sub cmsNoneR_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmsNoneR.Click
        lvSelected.SelectedItems.Clear()
    End Sub

    Private Sub cmdOR_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOR.Click
        ' Unlike Add, this passes True as the fifth argument and a fixed "|" instead of joinChar;
        ' cmdAND_Click differs only in using "&".
        listBoxtolistBox(lvAll, lvSelected, False, False, True, "|", "&")
    End Sub

    Private Sub cmdAND_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAND.Click
        listBoxtolistBox(lvAll, lvSelected, False, False, True, "&", "&")
    End Sub

    Private w, h As Integer
    Private Sub ParsSelectOrderForm_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) _
        Handles MyBase.FormClosing
        ' Mirrors the constructor's setvars(False) call, with mode True and the same regSaveSet.
        setvars(True)
    End Sub

    Private Sub ParsSelectOrderForm_Resize(sender As Object, e As EventArgs) Handles MyBase.Resize
        ' gw and gh are the growth over the size recorded in the constructor. Widening by 100
        ' gives each list 130 + 50 = 180 and moves lvSelected to 219 + 50 = 269, while Up/Down and
        ' OK/Cancel shift by the full 100.
        Dim gw As Integer = Me.Width - w
        Dim gh As Integer = Me.Height - h

        lvAll.Width = CInt(130 + gw / 2)
        lvSelected.Width = CInt(130 + gw / 2)
        lvAll.Height = 329 + gh
        lvSelected.Height = 329 + gh
        lvSelected.Location = New Point(CInt(219 + gw / 2), lvSelected.Location.Y)
        cmdUp.Location = New Point(355 + gw, 87)
        cmdDown.Location = New Point(355 + gw, 116)
        Panel1.Location = New Point(CInt(154 + gw / 2), 87)
        cmdCancel.Location = New Point(273 + gw, 377 + gh)
        cmdOK.Location = New Point(273 + gw, 406 + gh)
        Label1.Location = New Point(CInt(217 + gw / 2), 10)
    End Sub
End Class
