' Lets the user define up to ten numbered parameter sets for material notes and saves them, with
' the form's other options, under the MaterialNote settings section. The constructor loads the
' settings through setvars(False), and closing the form saves them through setvars(True). The set
' chosen in numSet lives in pA as a row-by-field array, while pSet keeps every set as text.
' Picking parameters or changing numSet moves data between the two and refreshes the preview.
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Events
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.Attributes

Imports System
Imports System.IO
Imports System.Windows.Forms

Imports ZentaDex.formControls
Public Class MaterialsForm
    ''' <summary>
    ''' Ten text slots, one per numSet value; inside a slot, rows are joined by rowSplit and fields
    ''' by fieldsplit, and on save all slots are joined by arrSplit.
    ''' </summary>
    Public Shared pSet(9) As String
    Public Shared pA(,) As String
    Public Shared fieldsplit As String = "|"
    Public Shared rowSplit As String = vbCrLf
    Public Shared arrSplit As String = ";"
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        HelpProvider1.HelpNamespace = Command.arHelpFile ' sets the name and location of the help file
        setvars(False)
    End Sub
    Public Sub setvars(mode As Boolean)
        Dim secName As String
        Dim s, t As String
        'setup the pars to be used to define each property 
        getsetForm(Me, mode, setFormLocationType.resizeFormOnly, True)
        secName = "MaterialNote"
        getSetStrVar(secName, cbCodesOnly.Checked, "CodesOnly", mode, False)
        getSetStrVar(secName, tbPreview.Text, "Preview", mode, "Mark: Code, Description: My Description")
        getSetStrVar(secName, numSet.Value, "ParSet", mode, "0")
        If mode Then
            ' On save, pA is written back into its slot first, so the joined string carries the
            ' latest rows of the current set.
            s = arrayToString(pA, rowSplit, fieldsplit)
            pSet(numSet.Value) = s
            t = arrayToString(pSet, arrSplit)

        End If
        ' The default gives two rows, Mark and Description, each with eight fields separated by
        ' '|'.
        getSetStrVar(secName, t, "ParString", mode, "Mark|0|Mark:|Code|,|False|False|0" & vbCrLf &
                                                "Description|1|Description: |My Description||False|False|0")

        If Not mode Then
            ' The list is filled before TextStyle is handled, so lbTextNotes already holds this
            ' document's text note type names when it is passed in.
            Dim textNoteTypes As List(Of TextNoteType) = getTextNoteTypes(MYactiveDoc.doc)
            lbTextNotes.Items.Clear()
            For Each textNoteType As TextNoteType In textNoteTypes
                lbTextNotes.Items.Add(textNoteType.Name)
            Next
        End If
        getSetStrVar(secName, lbTextNotes.Text, "TextStyle", mode, "", False, lbTextNotes)


        If Not mode Then
            Dim sArr() As String
            sArr = t.Split(arrSplit) 'restore the 10 strings of pars
            Dim i As Integer
            ' All ten slots are blanked first, so any slot missing from the stored string ends up
            ' empty.
            For i = 0 To 9
                pSet(i) = ""
            Next
            For i = 0 To sArr.GetUpperBound(0)
                pSet(i) = sArr(i)
            Next i
            pA = stringToArray(pSet(numSet.Value), False, rowSplit, fieldsplit)
            tbPreview.Text = preview(pA)
        End If

    End Sub

    Private Sub numSet_ValueChanged(sender As System.Object, e As System.EventArgs) Handles numSet.ValueChanged
        ' Picked rows were already stored in pSet, so switching sets keeps them.
        pA = stringToArray(pSet(numSet.Value), False, rowSplit, fieldsplit)
        tbPreview.Text = preview(pA)
    End Sub
    Private Function preview(v(,) As String) As String
        If v Is Nothing Then Return ""
        Dim i As Integer
        Dim s As String = ""
        For i = 0 To v.GetUpperBound(0)
            s = s & parsFormatForm.bldParPreviewString(v, i)
        Next i
        Return s
    End Function

    Private Sub cmdPickPars_Click(sender As Object, e As EventArgs) Handles cmdPickPars.Click
        Dim mat As Material = getAMaterial()
        Dim mpars() As String = ListParsArray(mat.Parameters, False)
        Dim pform As New parsFormatForm(mpars, pA, mat)
        If pform.ShowDialog = DialogResult.OK Then
            pA = parsFormatForm.retArr
            tbPreview.Text = pform.tbPreview.Text
            ' Stores the accepted rows in the current slot; vbCrLf equals rowSplit, so setvars and
            ' numSet_ValueChanged can parse the text back.
            pSet(numSet.Value) = arrayToString(pA, vbCrLf, fieldsplit)

        End If

    End Sub

    Private Sub MaterialsForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        setvars(True)
    End Sub
End Class
