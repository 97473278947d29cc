' Dialog for site-utility settings in which setvars copies values between the controls and stored
' settings under "SiteUtils". Mode True saves and False loads. Loading runs when the form is
' shown, and saving runs when it closes.
Imports Autodesk.Revit.DB,ARDB
Partial Public Class siteForm
    
    Public Sub New()
        InitializeComponent()
        Me.HelpProvider1.HelpNamespace = Command.arHelpFile
    End Sub

    Public Sub setvars(mode As Boolean)
        formControls.getsetForm(Me, mode, formControls.setFormLocationType.resizeAndLoadData, True, False, False, "", False, Nothing)
        '
        getSetStrVar("SiteUtils", tbOffset.Text, "Offset", mode, "0", False, Nothing)
        ' The default minimum distance is converted with unitsNativetoProj before use.
        getSetStrVar("SiteUtils", tbMinDist.Text, "MinDist", mode, unitsNativetoProj("4", Nothing, True, True, Nothing), False, Nothing)
        getSetStrVar("SiteUtils", cbFlrTop.Checked, "FloorTop", mode, "True", False, Nothing)
        getSetStrVar("SiteUtils", cbDelLine.Checked, "DelLine", mode, "False", False, Nothing)
        '
        If Not mode Then
            comboLStyle.Items.Clear()
            RoomDataForm.lineStylestoCombobox(comboLStyle)
            '
            comboLStyle.Items.RemoveAt(0)
            If comboLStyle.Items.Count > 0 Then
                comboLStyle.SelectedIndex = 0
            End If
        End If
        getSetStrVar("SiteUtils", comboLStyle.Text, "pLstyle", mode, "<None>", False, comboLStyle)
    End Sub
    Private Sub siteForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        setvars(True)
    End Sub

    Private Sub siteForm_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        setvars(False)
    End Sub
End Class
