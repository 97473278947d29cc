''' <summary>
''' The form passes its check box and radio button states through setvars, which hands each control
''' with a key under the "GridsAndLevels" name to getSetStrVar, running with mode False once the
''' components exist and with mode True when OK is clicked.
''' </summary>
Public Class gridsForm

    Public Sub New()
        InitializeComponent()
        HelpProvider1.HelpNamespace = Command.arHelpFile
        ' Must follow InitializeComponent, because setvars passes controls that only exist once it
        ' has run.
        setvars(False)
    End Sub

    ''' <summary>
    ''' mode is handed unchanged to getsetForm and every getSetStrVar call, so the constructor and
    ''' the OK handler share one list of keys.
    ''' </summary>
    Private Sub setvars(mode As Boolean)
        Dim fName As String = "GridsAndLevels"
        getsetForm(Me, mode, formControls.setFormLocationType.resizeFormOnly, True, False, False, "", False, Nothing)
        getSetStrVar(fName, rbNoChange.Checked, "rbNoChange", mode, True, False, Nothing)
        getSetStrVar(fName, rb3dExtent.Checked, "rb3D", mode, False, False, Nothing)
        getSetStrVar(fName, rb2DExtent.Checked, "rb2D", mode, False, False, Nothing)
        getSetStrVar(fName, cbLevels.Checked, "cbLevels", mode, True, False, Nothing)
        getSetStrVar(fName, cbGrids.Checked, "cbGrids", mode, True, False, Nothing)
        getSetStrVar(fName, rbBubNoChange.Checked, "rbBubsNoChange", mode, True, False, Nothing)
        getSetStrVar(fName, rbNone.Checked, "rbNone", mode, True, False, Nothing)
        getSetStrVar(fName, rbLeft.Checked, "rbLeft", mode, False, False, Nothing)
        getSetStrVar(fName, rbRight.Checked, "rbRight", mode, False, False, Nothing)
        getSetStrVar(fName, rbBoth.Checked, "rbBoth", mode, False, False, Nothing)
        getSetStrVar(fName, cbProp.Checked, "cbProp", mode, False, False, Nothing)
        getSetStrVar(fName, cbMax.Checked, "cbMax", mode, False, False, Nothing)
    End Sub

    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        ' Repeats the constructor's calls with the same keys, but with mode True.
        setvars(True)
    End Sub
End Class
