' Keeps this dialog's folder, checkbox and radio-button choices under the "MultiHealth" registry
' key: the constructor loads them with setvars(False) and closing saves them with setvars(True).
' The folder can be chosen with a browser dialog or opened by double-clicking its text box.
Imports System.IO
Imports System.Security.AccessControl
Imports System.Windows.Forms.VisualStyles.VisualStyleElement

Public Class healthCheckMultiForm

    Public Sub New()
        InitializeComponent()
        HelpProvider1.HelpNamespace = Command.arHelpFile
        setvars(False)
    End Sub

    Private Sub setvars(mode As Boolean)
        'sets or get the variables from the registry
        getsetForm(Me, mode, formControls.setFormLocationType.resizeFormOnly, True, False, False, "", False, Nothing)

        Dim key1 As String = "MultiHealth" 'reg key

        getsetStrVar(key1, tbDir.Text, "Folder", mode, "", False, Nothing)

        getsetStrVar(key1, cbSelectFiles.Checked, "SelFiles", mode, False, False, Nothing)
        getsetStrVar(key1, cbSubdirectories.Checked, "SubDir", mode, False, False, Nothing)
        getsetStrVar(key1, cbAudit.Checked, "Audit", mode, False, False, Nothing)
        getsetStrVar(key1, cbPurge.Checked, "Purge", mode, False, False, Nothing)
        getsetStrVar(key1, cbIncWarnings.Checked, "Warnings", mode, False, False, Nothing)

        getsetStrVar(key1, rbNoFams.Checked, "NoFams", mode, True, False, Nothing)
        getsetStrVar(key1, rbExportOnce.Checked, "ExpOnce", mode, True, False, Nothing)
        getsetStrVar(key1, rbExportAll.Checked, "ExpAll", mode, True, False, Nothing)

        ' Runs after the stored values are loaded, so on RevitVersion 17 or lower a saved Warnings
        ' choice is hidden and forced off.
        If CInt(Command.RevitVersion) <= 17 Then
            cbIncWarnings.Visible = False
            cbIncWarnings.Checked = False
        End If
        ' The threshold is one lower than for Warnings, so on version 17 Purge stays available
        ' while Warnings is hidden.
        If CInt(Command.RevitVersion) <= 16 Then
            cbPurge.Visible = False
            cbPurge.Checked = False
        End If


    End Sub

    Private Sub tbDir_DoubleClick(sender As Object, e As EventArgs) Handles tbDir.DoubleClick
        ArExplorer(tbDir.Text)
    End Sub

    Private Sub healthCheckMultiForm_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' Writes the current choices back so the next opening of the form restores them.
        setvars(True)
    End Sub

    Private Sub cmdDir_Click(sender As Object, e As EventArgs) Handles cmdDir.Click
        'loads dialog
        Dim fbDlg As New System.Windows.Forms.FolderBrowserDialog
        fbDlg.Description = "Which directory do you want to use?"
        ' Opens the browser at the folder already entered, so the user starts from the current
        ' choice.
        fbDlg.SelectedPath = tbDir.Text
        If fbDlg.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            Console.WriteLine(fbDlg.SelectedPath)
            tbDir.Text = fbDlg.SelectedPath
        End If


    End Sub


End Class
