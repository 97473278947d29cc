''' <summary>
''' Keeps this form's save options in step with stored "updRev" settings through setvars, which
''' pairs each control with a key and default. Shown calls it with False and FormClosing with True,
''' so the mode flips the direction of every transfer.
''' </summary>
Public Class updateOptionsForm

    ''' <summary>
    ''' The form size comes first; the three radio buttons default to AppendVersion checked.
    ''' </summary>
    Public Sub setvars(mode As Boolean)

        formControls.getsetForm(Me, mode, formControls.setFormLocationType.resizeFormOnly, True, False, False, "", False, Nothing)
        Utils.getSetStrVar("updRev", tbSaves.Text, "SavetoDirectory", mode, "", False, Nothing)
        Utils.getSetStrVar("updRev", tbSubFolder.Text, "Subdir", mode, "Updates", False, Nothing)
        Utils.getSetStrVar("updRev", rbAppend.Checked, "AppendVersion", mode, True, False, Nothing)
        Utils.getSetStrVar("updRev", rbSubFolder.Checked, "subFolder", mode, False, False, Nothing)
        Utils.getSetStrVar("updRev", rbSaves.Checked, "centralSave", mode, False, False, Nothing)
        Utils.getSetStrVar("updRev", cbOverwrite.Checked, "overwrite", mode, False, False, Nothing)


    End Sub

    Private Sub cmdFolder_Click(sender As System.Object, e As System.EventArgs) Handles cmdFolder.Click

        ' The current path seeds the dialog, and its result replaces the text box.
        tbSaves.Text = Utils.browseForFolder(tbSaves.Text, "Select the folder to save all projects to", False)
    End Sub

    Private Sub cmdFolder_doubleClick(sender As System.Object, e As System.EventArgs) Handles cmdFolder.DoubleClick

        ' A double click opens the typed path with Utils.ArExplorer.
        Utils.ArExplorer(tbSaves.Text)

    End Sub

    Private Sub updateOptionsForm_FormClosing(sender As System.Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        setvars(True)
    End Sub

    Private Sub updateOptionsForm_Shown(sender As System.Object, e As System.EventArgs) Handles Me.Shown
        setvars(False)

    End Sub

End Class
