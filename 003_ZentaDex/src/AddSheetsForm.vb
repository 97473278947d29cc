' Lets the user choose the spreadsheet used to import sheets, open it for editing, and move it to
' the project or central-model folder. The path lives in the tbFile box, and each folder menu item
' keeps the file name already in the box while replacing its folder. setvars pairs the box and two
' check boxes with settings stored under the "Import" group. It is called with False from the
' constructor and with True on closing and from the template button, so its flag chooses the
' direction of the exchange.
Imports Autodesk.Revit.DB
Imports System.IO

Public Class AddSheetsForm
    Private Sub cmdDir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDir.Click
        Dim strIn As String = tbFile.Text
        Dim fileTypeIsCSV As Boolean = True
        Dim strTitle As String = "File for excel import/export"
        ' The box changes only when the browser returns a path, so a Nothing result leaves the
        ' current text in place.
        Dim newStr As String = browseForExcelFile(strIn, Nothing, fileTypeIsCSV, strTitle, False, False, False)
        If Not IsNothing(newStr) Then
            tbFile.Text = newStr
        End If
    End Sub
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEdit.Click
        ' The path is wrapped in quote characters so that a folder or file name containing spaces
        ' reaches ExcelOpen as one quoted string.
        ExcelOpen("""" & tbFile.Text & """", False, False)
    End Sub

    Public Sub setvars(ByVal mode As Boolean)
        formControls.getsetForm(Me, mode, formControls.setFormLocationType.resizeFormOnly, True, False, False, "", False, Nothing)
        Const Pub As String = "Import"
        ' The argument after the mode combines Command.arSaveTo with the excel file name for
        ' "importsheets" and is passed as the default path.
        getSetStrVar(Pub, tbFile.Text, "SheetXLS", mode, Command.arSaveTo & excelFileName("importsheets"), False, Nothing)
        getSetIntVar(Pub, cbWriteOnly.Checked, "WriteOnly", mode, True)
        getSetIntVar(Pub, cbRevComm.Checked, "RevComm", mode, True)
        ' Only workshared documents have a central model, so the two central-path menu items are
        ' hidden for any other document.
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
        ' setvars must run after InitializeComponent because it works on the controls the designer
        ' creates.
        setvars(False)

    End Sub

    Private Sub cmdTemplate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdTemplate.Click
        setvars(True)
    End Sub

    ''' <summary>
    ''' Despite its name, this handler runs on a double-click in the box and passes the box's
    ''' current path to ArExplorerSelFile.
    ''' </summary>
    Private Sub tbFile_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbFile.MouseDoubleClick
        ArExplorerSelFile(tbFile.Text, 0)
    End Sub


    Private Sub AddSheetsForm_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        setvars(True)
    End Sub

    Private Sub UseProjectFolderToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseProjectFolderToolStripMenuItem.Click
        Dim c As String = getFileNameOrPath(MYactiveDoc.doc.PathName, True, False)
        Dim fileName As String = getFileNameOrPath(tbFile.Text, False, False)
        ' addSlashtoFolder is applied to the folder before the file name is appended.
        tbFile.Text = addSlashtoFolder(c) & fileName
    End Sub

    Private Sub UseCentralPathToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseCentralPathToolStripMenuItem.Click
        Dim c As String = getFileNameOrPath(getFullRevitProjectPath(MYactiveDoc.doc), True, False)
        Dim fileName As String = getFileNameOrPath(tbFile.Text, False, False)
        tbFile.Text = addSlashtoFolder(c) & fileName
    End Sub

    Private Sub UseProjectFolderExportsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseProjectFolderExportsToolStripMenuItem.Click
        Dim s As String = addSlashtoFolder(getFileNameOrPath(MYactiveDoc.doc.PathName, True, False))
        Dim fileName As String = getFileNameOrPath(tbFile.Text, False, False)
        s = s & "exports\"
        ' The box is updated only if the folder already exists or is created. If creation throws,
        ' a message names the folder and the box keeps its old text.
        If Not Directory.Exists(s) Then
            Try
                Dim di As DirectoryInfo = Directory.CreateDirectory(s)
                If Not di Is Nothing Then
                    tbFile.Text = s & fileName
                End If
            Catch ex As Exception
                MsgBox("Unable to access/create directory: " & s)
            End Try
        Else
            tbFile.Text = s & fileName
        End If


    End Sub

    Private Sub UseCentralPathExportsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseCentralPathExportsToolStripMenuItem.Click
        ' These are the same steps as the project-folder exports item, but the base folder comes
        ' from getFullRevitProjectPath rather than the document's own PathName.
        Dim s As String = addSlashtoFolder(getFileNameOrPath(getFullRevitProjectPath(MYactiveDoc.doc), True, False))
        Dim fileName As String = getFileNameOrPath(tbFile.Text, False, False)
        s = s & "exports\"
        If Not Directory.Exists(s) Then
            Try
                Dim di As DirectoryInfo = Directory.CreateDirectory(s)
                If Not di Is Nothing Then
                    tbFile.Text = s & fileName
                End If
            Catch ex As Exception
                MsgBox("Unable to access/create directory: " & s)
            End Try
        Else
            tbFile.Text = s & fileName
        End If

    End Sub
End Class
