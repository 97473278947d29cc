' Dialog for the colourise command that remembers its settings in the "Colorise" ini section.
' setvars loads the values when mode is False (from the constructor) and saves them when True (on
' closing). While loading it also fills the text style list from the active document's text note
' types.
Imports Autodesk.Revit.DB

Public Class parValueColForm
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.HelpProvider1.HelpNamespace = arHelpFile

        'Load form settings from the ini file
        setvars(False)

        ' Run once by hand so GroupBox1 and the OK caption match the restored check state, even if
        ' loading left the box unchanged and raised no event.
        cbCreateLeg_CheckedChanged(Nothing, Nothing)

    End Sub

    Sub setvars(ByVal mode As Boolean)
        'Loads/saves form data from previous instance.
        getsetForm(Me, mode, setFormLocationType.resizeAndLoadData)
        Dim iniSectionName As String = "Colorise"

        getSetStrVar(iniSectionName, Me.cbCreateLeg.Checked, "CreateLeg", mode, True)
        getSetStrVar(iniSectionName, Me.cbLinked.Checked, "LinkedDocs", mode, True)
        getSetStrVar(iniSectionName, Me.rbValue.Checked, "TextVal", mode, True)
        getSetStrVar(iniSectionName, Me.rbParAndVal.Checked, "TextValPar", mode, False)
        getSetStrVar(iniSectionName, Me.rbFull.Checked, "TextFull", mode, False)
        getSetStrVar(iniSectionName, Me.rbSimplePatName.Checked, "Simple", mode, True)
        getSetStrVar(iniSectionName, Me.rbComplexPatName.Checked, "Complex", mode, False)
        getSetStrVar(iniSectionName, Me.tbSwatchWidth.Text, "SwatchWidth", mode, unitsNativetoProj(CStr(0.01)))

        'Fill text style dropdown with items from project
        If Not mode Then
            ' Clear before refilling so a repeated load does not duplicate style names.
            Me.comboTextStyle.Items.Clear()
            For Each tnt As TextNoteType In getTextNoteTypes(MYactiveDoc.doc)
                Me.comboTextStyle.Items.Add(tnt.Name)
            Next
        End If

        ' Runs after the list is filled so the saved style is restored against the populated
        ' items.
        getSetStrVar(iniSectionName, Me.comboTextStyle.Text, "TextStyle", mode, "", , Me.comboTextStyle)

    End Sub

    ''' <summary>
    ''' FormClosing fires on every close, so the settings are saved however the form is dismissed.
    ''' </summary>
    Private Sub linesToBoundariesFormFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        setvars(True)
    End Sub

    ''' <summary>
    ''' The legend options in GroupBox1 only apply when a legend is created, and the button caption
    ''' tells the user which outputs OK will produce.
    ''' </summary>
    Private Sub cbCreateLeg_CheckedChanged(sender As Object, e As EventArgs) Handles cbCreateLeg.CheckedChanged
        If cbCreateLeg.Checked Then
            Me.GroupBox1.Enabled = True
            Me.cmdOK.Text = "Create Filters and Legend"
        Else
            Me.GroupBox1.Enabled = False
            Me.cmdOK.Text = "Create Filters"
        End If
    End Sub
End Class
