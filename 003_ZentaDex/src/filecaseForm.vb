''' <summary>
''' Ties the file-case options form to stored settings under the "FileCase" section. setvars pairs
''' each control with a key and a default, and passes one mode flag to every call: the constructor
''' uses False, while Cancel and cmdPreview use True. The directory box is filled through a folder
''' browser or handed to ArExplorer on double-click.
''' </summary>
Public Class filecaseForm
    Sub setvars(mode As Boolean)

        getsetForm(Me, mode, setFormLocationType.resizeFormOnly, True, False, False, "", False, Nothing)

        getSetIntVar("FileCase", rbCaseLower.Checked, "LowerCase", mode, False)
        getSetIntVar("FileCase", rbCaseProper.Checked, "ProperCase", mode, False)
        getSetIntVar("FileCase", rbCaseUpper.Checked, "UpperCase", mode, False)
        getSetIntVar("FileCase", rbCaseNoChange.Checked, "NoCase", mode, True)


        getSetIntVar("FileCase", cbPrefix.Checked, "Prefix", mode, True)
        ' The prefix text and directory fall back to "ARU" and "c:\" when given as defaults here.
        getSetStrVar("FileCase", tbPrefix.Text, "PrefixVal", mode, "ARU", False, Nothing)

        getSetStrVar("FileCase", tbdir.Text, "Directory", mode, "c:\", False, Nothing)
        getSetIntVar("FileCase", cbSub.Checked, "AddMatcode", mode, False)

        getSetIntVar("FileCase", cbStartUpper.Checked, "StartToUpper", mode, False)
        getSetIntVar("FileCase", cbReplace.Checked, "ReplaceText", mode, False)
        getSetIntVar("FileCase", cbMM.Checked, "Keepmm", mode, False)
        getSetStrVar("FileCase", tbFrom.Text, "repFrom", mode, "", False, Nothing)
        getSetStrVar("FileCase", tbTo.Text, "repTo", mode, "", False, Nothing)
        getSetStrVar("FileCase", tbSeps.Text, "sepCnt", mode, "1", False, Nothing)
        getSetStrVar("FileCase", tbSepChar.Text, "sepChar", mode, "-_", False, Nothing)

    End Sub
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        HelpProvider1.HelpNamespace = Command.arHelpFile
        ' Must follow InitializeComponent, since setvars works on the designer-created controls.
        setvars(False)
    End Sub
    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click
        setvars(True)
    End Sub
    ''' <summary>
    ''' Bound to cmdPreview.Click, which cmdPreview_Click also handles, so one click calls
    ''' setvars(True) twice.
    ''' </summary>
    Private Sub OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPreview.Click
        setvars(True)
    End Sub
    Private Sub cmdBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBrowse.Click
        Dim Fbd As New FolderBrowserDialog
        Fbd.Description = "Which directory do you want to use?"

        ' Starts at the directory already typed; tbdir changes only when the user confirms with
        ' OK.
        Fbd.SelectedPath = Me.tbdir.Text

        If Fbd.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Console.WriteLine(Fbd.SelectedPath)
            Me.tbdir.Text = Fbd.SelectedPath

        End If
    End Sub

    ''' <summary>
    ''' Despite its name, this runs on a mouse double-click of tbdir.
    ''' </summary>
    Private Sub tbdir_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbdir.MouseDoubleClick
        ArExplorer(Me.tbdir.Text)

    End Sub

    Private Sub cmdPreview_Click(sender As System.Object, e As System.EventArgs) Handles cmdPreview.Click
        setvars(True)
    End Sub
End Class
