''' <summary>
''' A form for choosing the Excel workbook path used to import or export views. It calls setvars
''' with False when it is built and with True when it closes, so the same calls read and write both
''' the form layout and the stored path. The browse button and the folder menu items only rewrite
''' the text box. Each folder item keeps the current file name and swaps in a folder taken from the
''' active document's path or its central model path. The two exports items also add an exports
''' subfolder, creating it when it is missing.
''' </summary>
Public Class AddViewsForm
    Private Sub cmdDir_Click(sender As Object, e As EventArgs) Handles cmdDir.Click

        ' A Nothing result, as when the dialog is cancelled, leaves the current path untouched.
        Dim ret As String = Utils.browseForExcelFile(Me.tbFile.Text, Nothing, True, "File for excel import/export", False, False, False)

        If ret IsNot Nothing Then
            Me.tbFile.Text = ret
        End If

    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles cmdEdit.Click

        ' Quoting the path keeps a path that contains spaces together as one argument when the
        ' file is opened.
        Utils.ExcelOpen("""" & Me.tbFile.Text & """", False, False)
    End Sub
    Public Sub setvars(mode As Boolean)
        formControls.getsetForm(Me, mode, formControls.setFormLocationType.resizeFormOnly, True, False, False, "", False, Nothing)
        ' The same mode flag drives this stored value and the form settings above, so loading and
        ' saving always stay paired.
        Utils.getSetStrVar("Import", Me.tbFile.Text, "ViewXLS", mode, Command.arSaveTo & "importviews.xlsx", False, Nothing)

        ' Central-path options only apply to workshared models, so they are hidden for other
        ' documents.
        If MYactiveDoc.doc.IsWorkshared = False Then
            UseCentralPathExportsToolStripMenuItem.Visible = False
            UseCentralPathToolStripMenuItem.Visible = False
        End If


    End Sub
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.HelpProvider1.HelpNamespace = Command.arHelpFile
        setvars(False)
    End Sub

    ''' <summary>
    ''' The handler runs on a double-click, not on a text change, and shows the current file in the
    ''' file explorer.
    ''' </summary>
    Private Sub tbFile_TextChanged(sender As Object, e As EventArgs) Handles tbFile.MouseDoubleClick
        Utils.ArExplorerSelFile(Me.tbFile.Text, 0)

    End Sub

    Private Sub AddViewsForm_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        setvars(True)
    End Sub

    Private Sub UseProjectFolderToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles UseProjectFolderToolStripMenuItem.Click
        ' Only the folder part changes, and the file name already in the box is kept.
        Dim foldername As String = Utils.getFileNameOrPath(MYactiveDoc.doc.PathName, True, False)
        Dim filename As String = Utils.getFileNameOrPath(Me.tbFile.Text, False, False)
        Me.tbFile.Text = Utils.addSlashtoFolder(foldername) & filename
    End Sub

    Private Sub UseCentralPathToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles UseCentralPathToolStripMenuItem.Click
        Dim foldername As String = Utils.getFileNameOrPath(Utils.getFullRevitProjectPath(MYactiveDoc.doc), True, False)
        Dim filename As String = Utils.getFileNameOrPath(Me.tbFile.Text, False, False)
        Me.tbFile.Text = Utils.addSlashtoFolder(foldername) & filename
    End Sub

    Private Sub UseProjectFolderExportsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles UseProjectFolderExportsToolStripMenuItem.Click
        Dim foldername As String = Utils.addSlashtoFolder(Utils.getFileNameOrPath(MYactiveDoc.doc.PathName, True, False))
        Dim filename As String = Utils.getFileNameOrPath(Me.tbFile.Text, False, False)

        ' The folder already ends with a separator, so this appends a subfolder. If creating it
        ' throws, a message is shown and the box keeps its old path.
        foldername = foldername & "exports\"
        If Not System.IO.Directory.Exists(foldername) Then
            Try
                Dim info As Object = IO.Directory.CreateDirectory(foldername)
                If Not info Is Nothing Then
                    Me.tbFile.Text = foldername & filename
                End If
            Catch ex As Exception
                MsgBox("Unable to access/create directory: " & foldername)
            End Try
        Else
            Me.tbFile.Text = foldername & filename
        End If

    End Sub

    ' use central path\exports
    Private Sub UseCentralPathExportsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles UseCentralPathExportsToolStripMenuItem.Click
        ' This works like the project exports item, but the folder comes from the central model
        ' path instead of the local path.
        Dim foldername As String = Utils.addSlashtoFolder(Utils.getFileNameOrPath(Utils.getFullRevitProjectPath(MYactiveDoc.doc), True, False))
        Dim filename As String = Utils.getFileNameOrPath(Me.tbFile.Text, False, False)

        foldername = foldername & "exports\"
        If Not System.IO.Directory.Exists(foldername) Then
            Try
                Dim info As Object = IO.Directory.CreateDirectory(foldername)
                If Not info Is Nothing Then
                    Me.tbFile.Text = foldername & filename
                End If
            Catch ex As Exception
                MsgBox("Unable to access/create directory: " & foldername)
            End Try
        Else
            Me.tbFile.Text = foldername & filename
        End If
    End Sub
End Class
