' A form for choosing, editing and submitting an 'Out of Hours' control file whose path lives in
' tbControlFile. The path is restored by setvars(False) when the form is shown and passed back
' through setvars(True) when it closes. The edit, submit and double-click actions all read that
' same text box.
Imports System.IO

''' <summary>
''' Displays settings pertaining to how the 'Out of Hours' command is running.
''' </summary>
Public Class outOfHoursForm
    Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        Me.HelpProvider1.HelpNamespace = arHelpFile
    End Sub
    Private Sub cmdBrowse_Click(sender As Object, e As EventArgs) Handles cmdBrowse.Click
        tbControlFile.Text = browseForFile(getFileNameOrPath(tbControlFile.Text, False, False),
                getFileNameOrPath(tbControlFile.Text, True, False), "Select file", True, True, "Data", "dat", False, Nothing)
    End Sub
    Private Sub cmdEdit_Click(sender As Object, e As EventArgs) Handles cmdEdit.Click
        Using newform As New outofhoursEditForm
        Dim s As String = ""
        Dim example As String = "Process{Export" & vbCrLf &
            "file{c:\temp\sample.rvt" & vbCrLf &
            "exportpath{c:\temp\exports" & vbCrLf &
            "name{<Sheet Number>-[<current revision>]-<Sheet Name>" & vbCrLf &
            "dwgconfig{MyDWGExportSettings" & vbCrLf &
            "exporttype{DWG" & vbCrLf &
            "set{DWG Export Set"
        ' A missing file, or one that reads as blank or whitespace, opens the editor with the
        ' sample text instead.
        If Not (System.IO.File.Exists(Me.tbControlFile.Text)) Then
            s = example
        Else
            s = textFileRead(Me.tbControlFile.Text, True)
        End If
        If String.IsNullOrWhiteSpace(s) Then s = example
        newform.tbText.Text = s
        ' Cancelling leaves without writing anything, and the Using block still disposes the
        ' editor.
        If Not newform.ShowDialog = DialogResult.OK Then Exit Sub
        ' Only when cmdSaveAs was the editor's active control on close is a new name asked for.
        ' Any other OK writes straight to the current path.
        If newform.ActiveControl.Equals(newform.cmdSaveAs) Then
            Dim newfile As String = browseForFile(getFileNameOrPath(Me.tbControlFile.Text, False, False),
                getFileNameOrPath(Me.tbControlFile.Text, True, False), "New file name",
                False, False, "Data", "dat", False, Nothing)
            ' If the browse returns blank, the old path stays and the text is still written there.
            If Not String.IsNullOrWhiteSpace(newfile) Then Me.tbControlFile.Text = newfile
        End If
        textFileWrite(Me.tbControlFile.Text, newform.tbText.Text, False, False, False, False, False)
        End Using
    End Sub
    ''' <summary>
    ''' Despite its name, this runs on a double-click of the box.
    ''' </summary>
    Private Sub tbControlFile_TextChanged(sender As Object, e As EventArgs) Handles tbControlFile.DoubleClick
        Call ArExplorerSelFile(tbControlFile.Text, 0)
    End Sub
    Sub setvars(ByVal mode As Boolean)
        getsetForm(Me, mode, formControls.setFormLocationType.resizeFormOnly, True, False, False, "", False, Nothing)
        ' Falls back to arData plus "Outofhours.dat" as the default path.
        getSetStrVar("outofhours", Me.tbControlFile.Text, "ControlFile", mode,
           arData & "Outofhours.dat", False, Nothing)
    End Sub

    Private Sub outOfHoursForm_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        setvars(True)
    End Sub

    Private Sub outOfHoursForm_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        setvars(False)
    End Sub

    Private Sub cmdSubmit_Click(sender As Object, e As EventArgs) Handles cmdSubmit.Click
        ' The submit form receives the box's current text, even if that file was never saved.
        Using f As New outOfHoursSubmitForm(Me.tbControlFile.Text)
            Call f.ShowDialog()
        End Using
    End Sub
End Class
