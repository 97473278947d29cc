''' <summary>
''' Keeps this form's folder paths and reload options between sessions: setvars moves each control's
''' value to or from the "FamReload" settings section, the constructor loads them once the controls
''' exist, the browse buttons fill a path box from a folder picker, and double-clicking a path box
''' hands its text to ArExplorer.
''' </summary>
Public Class FamilyReloaderForm
    Public Sub setvars(mode As Boolean)
        ' True = write to registry, false = read from registry
        getsetForm(Me, mode, setFormLocationType.resizeFormOnly, True, False, False)


        ' disk reload
        With Me.tbDir
            ' Each control pairs with its own key in the same section; the last argument is the
            ' value used when nothing is stored yet, so a first run shows "c:\".
            getSetStrVar("FamReload", .Text, "Path", mode, "c:\")
        End With
        With Me.tbDirSave
            getSetStrVar("FamReload", .Text, "SavePath", mode, "c:\")
        End With

        With Me.cbOverwrite
            getSetStrVar("FamReload", .Checked, "Overwrite", mode, "False")
        End With
        With Me.cbCatFolders
            getSetStrVar("FamReload", .Checked, "CategorySort", mode, "False")
        End With
        With Me.cbOverwriteFiles
            getSetStrVar("FamReload", .Checked, "OverwriteFiles", mode, "False")
        End With
        With Me.cbNewerOnly
            ' Unlike the other check boxes, this one defaults to checked.
            getSetStrVar("FamReload", .Checked, "NewerOnly", mode, "True")
        End With
        With Me.cbTypes
            getSetStrVar("FamReload", .Checked, "ReloadTypes", mode, "False")
        End With

    End Sub
    Public Sub New()
        InitializeComponent()

        Me.HelpProvider1.HelpNamespace = Command.arHelpFile

        ' Must follow InitializeComponent, because setvars uses the controls it creates; False
        ' loads the stored values into them.
        setvars(False)

    End Sub
    Private Sub cmdBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBrowse.Click
        ' folder browser dialog box
        Dim FBD As New System.Windows.Forms.FolderBrowserDialog()

        FBD.Description = "Which directory do you want to use?"

        ' The dialog opens at the current path, and Cancel leaves tbDir unchanged.
        FBD.SelectedPath = tbDir.Text

        If FBD.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Console.WriteLine(FBD.SelectedPath)
            tbDir.Text = FBD.SelectedPath
        End If

    End Sub

    ''' <summary>
    ''' Despite its name, this runs on a mouse double-click, not when the text changes.
    ''' </summary>
    Private Sub tbDir_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbDir.MouseDoubleClick

        ArExplorer(tbDir.Text)
    End Sub

    Private Sub cmdBrowseSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBrowseSave.Click
        ' folder browser dialog box
        Dim FBD As New System.Windows.Forms.FolderBrowserDialog()

        FBD.Description = "Which directory do you want to use?"

        FBD.SelectedPath = tbDirSave.Text

        If FBD.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Console.WriteLine(FBD.SelectedPath)
            tbDirSave.Text = FBD.SelectedPath
        End If

    End Sub
    ''' <summary>
    ''' Same double-click behavior as tbDir, for the save path.
    ''' </summary>
    Private Sub tbDirSave_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbDirSave.MouseDoubleClick

        ArExplorer(tbDirSave.Text)
    End Sub

End Class
