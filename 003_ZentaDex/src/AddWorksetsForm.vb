' A form that holds the path of an Excel file used for workset import and export, and offers
' several ways to set it: browsing, or moving the current file name into the project folder, the
' central model folder, or an "exports" subfolder of either. The saved path is loaded when the
' form is built and written back when it closes, both through setvars. The central-path menu items
' are hidden for documents that are not workshared.
Imports System.IO
Public Class AddWorksetsForm
    Private Sub cmdDir_Click(sender As Object, e As EventArgs) Handles cmdDir.Click
        ' The browse dialog starts from the current path; a Nothing result leaves the text box
        ' unchanged.
        Dim filePath As String = Utils.browseForExcelFile(tbFile.Text, Nothing, True, "File for excel import/export", False, False, False)
        If filePath IsNot Nothing Then
            tbFile.Text = filePath
        End If
    End Sub
    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles cmdEdit.Click
        'edit the file
        Utils.ExcelOpen("""" & tbFile.Text & """", False, False)
    End Sub
    ''' <summary>
    ''' mode False reads saved values into the controls and True writes them back. The constructor
    ''' and FormClosed use this pair, so they must run after InitializeComponent has created the
    ''' controls.
    ''' </summary>
    Public Sub setvars(ByVal mode As Boolean)
        formControls.getsetForm(Me, mode, formControls.setFormLocationType.resizeFormOnly, True, False, False, "", False, Nothing)

        Utils.getSetStrVar("ImportWS", tbFile.Text, "WorksetXLS", mode, Command.arSaveTo & "worksets.xlsx", False, Nothing)
        ' A document that is not workshared has no separate central path, so those menu items are
        ' hidden.
        If MYactiveDoc.doc.IsWorkshared = False Then
            UseCentralPathExportsToolStripMenuItem.Visible = False
            UseCentralPathToolStripMenuItem.Visible = False
        End If
    End Sub
    Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        HelpProvider1.HelpNamespace = Command.arHelpFile

        Me.setvars(False) ' get saved vars into cms.
    End Sub
    Private Sub AddWorksetsForm_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        Me.setvars(True) ' put system vars into the file
    End Sub
    ''' <summary>
    ''' Despite its name, this runs on a double-click in the text box.
    ''' </summary>
    Private Sub tbFile_TextChanged(sender As Object, e As EventArgs) Handles tbFile.MouseDoubleClick
        ' open in windows explorer
        Utils.ArExplorerSelFile(tbFile.Text, 0)
    End Sub
    Private Sub UseProjectFolderToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles UseProjectFolderToolStripMenuItem.Click
        ' Only the file name is kept from the current text, and its folder is replaced. For
        ' example, "D:\x\worksets.xlsx" with the document in "C:\Proj" becomes
        ' "C:\Proj\worksets.xlsx".
        Dim docpath As String = Utils.getFileNameOrPath(MYactiveDoc.doc.PathName, True, False)
        Dim psFileName As String = Utils.getFileNameOrPath(tbFile.Text, False, False)
        tbFile.Text = Utils.addSlashtoFolder(docpath) & psFileName
    End Sub
    Private Sub UseCentralPathToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles UseCentralPathToolStripMenuItem.Click
        Dim centralModelPath As String = Utils.getFileNameOrPath(Utils.getFullRevitProjectPath(MYactiveDoc.doc), True, False)
        Dim psFileName As String = Utils.getFileNameOrPath(tbFile.Text, False, False)

        tbFile.Text = Utils.addSlashtoFolder(centralModelPath) & psFileName
    End Sub
    Private Sub UseProjectFolderExportsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles UseProjectFolderExportsToolStripMenuItem.Click
        Dim docpath As String = Utils.addSlashtoFolder(Utils.getFileNameOrPath(MYactiveDoc.doc.PathName, True, False))
        Dim psFileName As String = Utils.getFileNameOrPath(tbFile.Text, False, False)
        ' The folder is created if it is missing. The text changes only if that succeeds; on an
        ' exception a message is shown and the old path stays.
        docpath = docpath & "exports\" 'add export path
        If Directory.Exists(docpath) = False Then
            Try
                Dim d2 = Directory.CreateDirectory(docpath)
                If d2 IsNot Nothing Then
                    tbFile.Text = docpath & psFileName
                End If
            Catch ex As Exception
                MsgBox("Unable to access/create directory: " & docpath)
            End Try
        Else
            tbFile.Text = docpath & psFileName
        End If
    End Sub
    Private Sub UseCentralPathExportsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles UseCentralPathExportsToolStripMenuItem.Click
        ' Works like the project-folder version, but starts from the folder of the central model
        ' path.
        Dim centralModelPath As String = Utils.addSlashtoFolder(Utils.getFileNameOrPath(Utils.getFullRevitProjectPath(MYactiveDoc.doc), True, False))
        Dim psFileName As String = Utils.getFileNameOrPath(tbFile.Text, False, False)

        centralModelPath = centralModelPath & "exports\" 'add export path

        If Directory.Exists(centralModelPath) = False Then
            Try
                Dim d2 = Directory.CreateDirectory(centralModelPath)
                If d2 IsNot Nothing Then
                    tbFile.Text = centralModelPath & psFileName
                End If
            Catch ex As Exception
                MsgBox("Unable to access/create directory: " & centralModelPath)
            End Try
        Else
            tbFile.Text = centralModelPath & psFileName
        End If
    End Sub
End Class
