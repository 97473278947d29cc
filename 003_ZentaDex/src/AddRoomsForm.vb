' Lets the user choose, open and relocate the Excel file used for room import or export, and keeps
' its settings between sessions. setvars reads or writes the stored file path, write-only flag and
' form placement depending on its mode. The constructor calls it with False, and both the template
' button and closing the form call it with True. The menu handlers keep the current file name but
' move it into the active document's folder, its central path, or an "exports" subfolder of
' either.
Imports System.IO

Public Class AddRoomsForm
    Private Sub cmdDir_Click(sender As Object, e As EventArgs) Handles cmdDir.Click
        Dim fname$
        fname$ = browseForExcelFile(tbFile.Text, Nothing, True, "File for excel import/export", False, False, False)
        If fname$ IsNot Nothing Then tbFile.Text = fname$
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles cmdEdit.Click
        ' The path is wrapped in double quotes so a path containing spaces is passed as one value.
        ExcelOpen("""" & tbFile.Text & """", False, False)
    End Sub
    Sub setvars(mode As Boolean)
        getsetForm(Me, mode, formControls.setFormLocationType.resizeFormOnly, True, False, False, "", False, Nothing)
        getsetStrVar("Importrooms", tbFile.Text, "RoomXLS", mode, Command.arSaveTo & excelFileName("importrooms"), False, Nothing)
        getsetStrVar("Importrooms", cbWriteOnly.Checked, "WriteOnly", mode, True, False, Nothing)
        ' A document that is not workshared has no central model, so the central-path menu items
        ' are hidden.
        If Not MYactiveDoc.doc.IsWorkshared Then
            UseCentralPathExportsToolStripMenuItem.Visible = False
            UseCentralPathToolStripMenuItem.Visible = False
        End If
    End Sub

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        HelpProvider1.HelpNamespace = Command.arHelpFile
        ' This must follow InitializeComponent, because loading the stored values writes into the
        ' form's controls.
        setvars(False)
    End Sub

    Private Sub cmdTemplate_Click(sender As Object, e As EventArgs) Handles cmdTemplate.Click
        setvars(True)
    End Sub

    ''' <summary>
    ''' Despite its name, this handler runs on a double-click in the path box, not on text change.
    ''' </summary>
    Private Sub tbFile_TextChanged(sender As Object, e As EventArgs) Handles tbFile.MouseDoubleClick
        ArExplorerSelFile(tbFile.Text, 0)
    End Sub

    Private Sub AddRoomsForm_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        setvars(True)
    End Sub

    Private Sub UseProjectFolderToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles UseProjectFolderToolStripMenuItem.Click
        ' Only the folder of the document and the file name of the box are kept. For example,
        ' document C:\Proj\A.rvt and box D:\x\rooms.xlsx give C:\Proj\rooms.xlsx.
        Dim centralPath$ = getFileNameOrPath(MYactiveDoc.doc.PathName, True, False)
        Dim fName$ = getFileNameOrPath(tbFile.Text, False, False)
        tbFile.Text = addSlashtoFolder(centralPath) & fName
    End Sub

    Private Sub UseCentralPathToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles UseCentralPathToolStripMenuItem.Click
        Dim centralPath$ = getFileNameOrPath(getFullRevitProjectPath(MYactiveDoc.doc), True, False)
        Dim fName$ = getFileNameOrPath(tbFile.Text, False, False)
        tbFile.Text = addSlashtoFolder(centralPath) & fName
    End Sub

    Private Sub UseProjectFolderExportsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles UseProjectFolderExportsToolStripMenuItem.Click
        Dim projPath$ = addSlashtoFolder(getFileNameOrPath(MYactiveDoc.doc.PathName, True, False))
        Dim fName$ = getFileNameOrPath(tbFile.Text, False, False)
        ' For the same example this gives C:\Proj\exports\rooms.xlsx.
        projPath$ &= "exports\"
        If Not Directory.Exists(projPath) Then 'see if exports folder exist
            'make sure directory is writable
            Try
                ' The box is updated only if the folder is created; on failure the old path stays
                ' and a message is shown.
                If Directory.CreateDirectory(projPath) IsNot Nothing Then tbFile.Text = projPath & fName
            Catch ex As Exception
                MsgBox("Unable to access/create directory: " & projPath)
            End Try
        Else
            tbFile.Text = projPath & fName
        End If
    End Sub

    Private Sub UseCentralPathExportsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles UseCentralPathExportsToolStripMenuItem.Click
        ' This is the same as the project-folder exports handler, but the folder comes from the
        ' central model's path.
        Dim centralPath$ = addSlashtoFolder(getFileNameOrPath(getFullRevitProjectPath(MYactiveDoc.doc), True, False))
        Dim fName$ = getFileNameOrPath(tbFile.Text, False, False)
        centralPath &= "exports\"
        If Not Directory.Exists(centralPath) Then 'see if exports folder exist
            'make sure directory is writable
            Try
                If Directory.CreateDirectory(centralPath) IsNot Nothing Then tbFile.Text = centralPath & fName
            Catch ex As Exception
                MsgBox("Unable to access/create directory: " & centralPath)
            End Try
        Else
            tbFile.Text = centralPath & fName
        End If

    End Sub
End Class
