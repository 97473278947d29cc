' Dialog for a wall report's settings. It loads its checkboxes, separator, text style and up to
' ten stored parameter sets when constructed, and writes them back on OK, update, parameter
' picking and closing. setvars works in both directions: it reads when its flag is False and saves
' when it is True. The set being edited lives in the shared 2D array pA, while pSet holds each set
' flattened to one string, and numSet chooses which slot pA is read from or written to.
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.UI
Imports System.Environment
Imports System.Windows.Forms

Public Class Wallsform
    ''' <summary>
    ''' pA holds the rows and fields of the set being edited. pSet has ten slots, indexes 0 to 9,
    ''' with one flattened set in each. Both are Shared, so they persist across instances of the
    ''' form.
    ''' </summary>
    Public Shared pA(,) As String, pSet(9) As String
    ''' <summary>
    ''' Separators for fields within a row, rows within a set, and sets within the saved string.
    ''' </summary>
    Public Shared fieldsplit As String = "|", rowSplit As String = "}", arrSplit As String = ";"

    Public Sub setvars(ByVal mode As Boolean)
        Dim owner As String
        Dim txtTypes As List(Of TextNoteType)
        Dim parString As String, pStr As String
        formControls.getsetForm(Me, mode, formControls.setFormLocationType.resizeFormOnly)
        owner = "WallReport"
        Utils.getSetStrVar(owner, cbCodesOnly.Checked, "CodesOnly", mode, False)
        Utils.getSetStrVar(owner, cbHeader.Checked, "Headers", mode, False)
        Utils.getSetStrVar(owner, rbBoth.Checked, "Both", mode, "True")
        Utils.getSetStrVar(owner, rbCode.Checked, "Code", mode, "False")
        Utils.getSetStrVar(owner, rbDesc.Checked, "Desc", mode, "False")
        Utils.getSetStrVar(owner, tbPreview.Text, "Preview", mode, "Mark: Code, Description: My Description")
        Utils.getSetStrVar(owner, tbSep.Text, "Separator", mode, " : ")
        Utils.getSetStrVar(owner, numSet.Value, "ParSet", mode, "0")
        Utils.getSetStrVar(owner, cbThick.Checked, "IncThickness", mode, "True")

        'Set text types
        txtTypes = Utils.getTextNoteTypes(MYactiveDoc.doc)
        lbTextNotes.Items.Clear()
        For Each txt In txtTypes
            lbTextNotes.Items.Add(txt.Name)
        Next
        Utils.getSetStrVar(owner, lbTextNotes.Text, "TextStyle", mode, "", False, lbTextNotes)


        ' On save, the current pA is flattened into its slot first, so the joined string of all
        ' slots includes the latest edits.
        If mode Then
            parString = Utils.arrayToString(pA, rowSplit, fieldsplit)
            pSet(numSet.Value) = parString
            pStr = Utils.arrayToString(pSet, arrSplit)
        End If
        ' The default holds two rows, Mark and Description, each with eight fields, joined by the
        ' row separator.
        Utils.getSetStrVar(owner, pStr, "ParString", mode, "Mark|0|Mark:|Code|,|False|False|0" & rowSplit & "Description|1|Description: |My Description||False|False|0")
        If Not mode Then ' retrieve parameters
            Dim pS() As String = pStr.Split(arrSplit)
            ' All slots are cleared first, so sets missing from the stored string stay empty
            ' instead of keeping earlier values.
            For i = 0 To 9
                pSet(i) = ""
            Next
            For i = 0 To pS.GetUpperBound(0)
                pSet(i) = pS(i)
            Next
            ' Example: with numSet at 0 and the default string, pA gets the Mark and Description
            ' rows, which preview then renders.
            pA = Utils.stringToArray(pSet(numSet.Value), False, rowSplit, fieldsplit)
            tbPreview.Text = preview(pA)
        End If

    End Sub

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()


        ' Add any initialization after the InitializeComponent() call.
        HelpProvider1.HelpNamespace = Command.arHelpFile

        ' Get parameters 
        setvars(False)
    End Sub

    Private Sub numSet_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles numSet.ValueChanged
        ' Get parameters 

        pA = Utils.stringToArray(pSet(numSet.Value), False, rowSplit, fieldsplit)
        tbPreview.Text = preview(pA)
    End Sub
    Private Function preview(ByVal v(,) As String) As String
        If v Is Nothing Then
            Return ""
        End If
        Dim p As String = ""
        ' Each row of v yields one piece of text, and the pieces are concatenated in row order. A
        ' Nothing array gives an empty preview.
        For i = 0 To v.GetUpperBound(0)
            p = p & parsFormatForm.bldParPreviewString(v, i)
        Next
        Return p
    End Function

    Private Sub cmdPickPars_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPickPars.Click

        Dim currDoc As Document = MYactiveDoc.doc
        Dim Walls As List(Of WallType) = currDoc.myGetWallTypes(False)
        Dim wType As WallType = Nothing
        ' Only the first wall type is taken, and its parameters serve as the list offered for
        ' picking.
        For Each wType In Walls
            Exit For
        Next
        Dim cb As String() = Utils.ListParsArray(wType.Parameters, False)
        Dim le As Integer = cb.GetUpperBound(0)
        ' The array grows by one so that "Layers" can be offered as an extra choice after the
        ' parameter names.
        ReDim Preserve cb(le + 1)

        cb(le + 1) = "Layers"

        Dim pfm As New parsFormatForm(cb, pA, wType)

        If pfm.ShowDialog = Windows.Forms.DialogResult.OK Then
            pA = parsFormatForm.retArr
            tbPreview.Text = pfm.tbPreview.Text
            Dim parString As String = Utils.arrayToString(pA, vbCrLf, fieldsplit)
            pSet(numSet.Value) = parString
        End If
        ' Runs whether or not the dialog was accepted, saving the settings and rebuilding the
        ' current slot from pA with the row separator.
        setvars(True)
    End Sub

    Private Sub OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK.Click
        setvars(True)

    End Sub

    Private Sub cmdUpd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdUpd.Click
        setvars(True)
    End Sub

    Private Sub cmdWallEle_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdWallEle.Click

    End Sub

    ''' <summary>
    ''' Closing also saves, so the settings persist even when OK is not pressed.
    ''' </summary>
    Private Sub Wallsform_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        setvars(True)
    End Sub
End Class
