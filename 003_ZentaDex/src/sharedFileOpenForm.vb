' Lets the user pick a workshared Revit project, a folder for local copies and an Excel control
' file that lists the project's user worksets in rows against five Y/N set columns, and keeps that
' file in step with the project. Two generate buttons read workset names, either from a closed
' file on disk or from the active document, then write a new control file or merge into an
' existing one by dropping worksets that are gone and appending new ones. Changing the control
' file path reloads it into sharedFileOpen.controlVals and refills the set combo from its header
' row. Field values are restored from stored settings in the constructor and saved back when the
' form closes. Option Compare Text makes the = and <> string comparisons in this file ignore case.
Option Compare Text

Imports System.IO
Imports System.Windows.Forms

Imports Autodesk.Revit
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.ApplicationServices


Public Class sharedFileOpenForm
    Private loaded As Boolean = False
    ''' <summary>
    ''' Set around code that changes tbRvtPath itself, so that tbRvtPath_TextChanged skips its
    ''' Yes/No prompt and acts as if Yes had been answered.
    ''' </summary>
    Private silent As Boolean = False

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        HelpProvider1.HelpNamespace = Command.arHelpFile
        ' Settings are restored before the tbRvtPath TextChanged handler is attached, so restoring
        ' the saved path does not raise the control-file prompt. tbControlFile's handler is wired
        ' by Handles and does fire during this call.
        setvars(False)
        AddHandler tbRvtPath.TextChanged, AddressOf tbRvtPath_TextChanged
    End Sub

    ''' <summary>
    ''' Mode False reads each stored value into its control and True writes the controls back; the
    ''' constructor loads and FormClosed saves. Each call's last string argument is the default used
    ''' when nothing is stored.
    ''' </summary>
    Public Sub setvars(mode As Boolean)
        getsetForm(Me, mode, setFormLocationType.resizeFormOnly)

        ' ControlFile is restored before Set, so tbControlFile_TextChanged has already filled the
        ' combo's items when the saved set name is applied.
        getSetStrVar("sharefFileOpen", tbControlFile.Text, "ControlFile", mode, "")
        getSetStrVar("sharefFileOpen", tbRvtPath.Text, "filepath", mode, "")
        getSetStrVar("sharefFileOpen", tbLocalFolder.Text, "localpath", mode, "c:\")
        getSetStrVar("sharefFileOpen", comboWorksetSet.Text, "Set", mode, "", , comboWorksetSet)
        getSetStrVar("sharefFileOpen", cbDetach.Checked, "Detach", mode, "False")
        getSetStrVar("sharefFileOpen", cbLocal.Checked, "Local", mode, "True")

    End Sub

    Private Sub cmdGenerate_Click(sender As Object, e As EventArgs) Handles cmdGenerate.Click
        ' When no existing project path is given, the file browser is shown first; if it is
        ' cancelled, the check below fails and the user is asked to specify a file.
        If Not File.Exists(tbRvtPath.Text) Then
            cmdBrowse_Click(Nothing, Nothing)
        End If
        If File.Exists(tbRvtPath.Text) Then
            ' BasicFileInfo reads the file's header without opening the model, and
            ' GetUserWorksetInfo below likewise lists user worksets from the closed file.
            Dim bfo As BasicFileInfo = BasicFileInfo.Extract(tbRvtPath.Text)
            If bfo.IsCentral Or bfo.IsWorkshared Then
                Dim wsList As IList(Of WorksetPreview)
                wsList = WorksharingUtils.GetUserWorksetInfo(ModelPathUtils.ConvertUserVisiblePathToModelPath(tbRvtPath.Text))
                ' Keyed by name so the merge can test and strike off each name found in the
                ' control file; whatever names are still left afterwards are the new worksets.
                ' SortedList.Add throws on a repeated name.
                Dim wsTable As New SortedList(Of String, WorksetPreview)
                For Each ws As WorksetPreview In wsList
                    wsTable.Add(ws.Name, ws)
                Next
                Dim newFile As Boolean = True
                Dim vals(,) As String
                Dim fileName As String
                If File.Exists(tbControlFile.Text) Then
                    ' Response 1 deletes the file and then falls through to build a fresh one, 2
                    ' merges into it, and anything else leaves it untouched.
                    Select Case getOverwriteMergeResponse()
                        Case 1      'Delete existing file
                            Try
                                File.Delete(tbControlFile.Text)
                                ' After a successful delete, the fresh file is written under
                                ' controlFileName(bfo) without asking; if the delete throws,
                                ' newFile stays True and the user is asked for a name.
                                newFile = False
                            Catch ex As Exception
                                MsgBox(ex.Message)
                            End Try
                        Case 2     'Merge with existing file or do nothing
                            vals = ExcelRead(tbControlFile.Text)
                            Dim addCount As Integer = 0
                            Dim RemoveCount As Integer = 0
                            ' Row 0 is the header, so workset rows start at 1. Example: the file
                            ' holds rows A and B and the project has B and C; A is blanked and
                            ' counted as removed, B is struck off the table, and C is left to be
                            ' added.
                            For row As Integer = 1 To vals.GetUpperBound(0)
                                Dim wsName = vals(row, 0)
                                If wsTable.ContainsKey(wsName) Then         'is workset in control file still in this rvt file
                                    wsTable.Remove(wsName)
                                Else
                                    For col As Integer = 0 To vals.GetUpperBound(1) 'delete row associated with workset
                                        vals(row, col) = ""
                                    Next
                                    RemoveCount += 1
                                End If
                            Next

                            Dim added As String = ""          'Add new workset names
                            For Each ws In wsTable.Keys
                                ' Names are joined with { and split back into an array; when no
                                ' name is left, added stays empty and the Is Nothing check below
                                ' skips the append.
                                If added <> "" Then added &= "{"
                                added &= ws
                                addCount += 1
                            Next
                            'add row for each new workset.
                            Dim tmpVals(,) = vals
                            Dim addrows() As String = stringToSingleArray(added, "{")
                            If Not addrows Is Nothing Then
                                Dim upper As Integer = vals.GetUpperBound(0)
                                ' New rows go after the old last row, pre-filled with Y so each
                                ' new workset starts in every set, and only column 0 then gets the
                                ' name. In the example, rows 0 to 2 grow to 0 to 3 and row 3
                                ' becomes C.
                                tmpVals = addRowstoArray(vals, addrows.GetUpperBound(0) + 1, , "Y")
                                For row = 0 To addrows.GetUpperBound(0)
                                    tmpVals(row + upper + 1, 0) = addrows(row)
                                Next
                            End If
                            If RemoveCount > 0 Then         'if there are blank rows remove tthem.
                                ' Rows blanked for vanished worksets are dropped before writing;
                                ' in the example the A row goes, leaving the header, B and C.
                                tmpVals = removeBlankData(tmpVals)
                            End If
                            If addCount + RemoveCount > 0 Then         'only write if changes were made.
                                ExcelWrite(tbControlFile.Text, tmpVals, , True)
                                MsgBox("Control File updated: Added " & addCount & " workset(s). Deleted " & RemoveCount & " workset(s).")
                            Else
                                MsgBox("No changes to make to control file.")
                            End If

                            ' Leaving here keeps the merge from running into the fresh-file code
                            ' below.
                            Exit Sub
                        Case Else  'Do nothing and exit
                            Exit Sub
                    End Select
                End If

                ' Fresh file: row 0 plus one row per workset, column 0 for names and columns 1 to
                ' 5 for Set 1 to Set 5. Every cell is first set to Y, so each workset starts in
                ' every set. Rows follow the order GetUserWorksetInfo returned, not the sorted
                ' table.
                ReDim vals(wsList.Count, 5)
                initArray(vals, "Y")
                vals(0, 0) = "Workset"                         'Column names  
                For col = 1 To 5
                    vals(0, col) = "Set " & col.ToString
                Next
                For ws = 1 To vals.GetUpperBound(0)
                    vals(ws, 0) = wsList.Item(ws - 1).Name
                Next
                fileName = tbControlFile.Text
                fileName = controlFileName(bfo)                'Assume that we are in a semi-automated workflow and just want the name.
                ' newFile is True unless an existing file was just deleted; the dialog then starts
                ' from the current control file's folder and name, and Nothing from it ends
                ' without writing.
                If newFile Then
                    fileName = browseForExcelFile(getFileNameOrPath(tbControlFile.Text), getFileNameOrPath(tbControlFile.Text, True), , "Name for template file", True)
                End If
                If fileName Is Nothing Then
                    MsgBox("No file name supplied.")
                    Exit Sub
                Else
                    tbControlFile.Text = fileName
                End If
                ExcelWrite(fileName, vals)
            Else
                MsgBox("Selected rvt file is not workshared.")
                Exit Sub
            End If
        Else
            MsgBox("Specify a project file to generate control file for.")
        End If
    End Sub

    Private Sub cmdCurrentGenerate_Click(sender As Object, e As EventArgs) Handles cmdCurrentGenerate.Click

        ' Same generate-or-merge flow as cmdGenerate_Click, but the worksets come from the open
        ' active document and a newly written file is opened in Excel afterwards.
        If File.Exists(MYactiveDoc.doc.PathName) Then
            silent = True
            tbRvtPath.Text = MYactiveDoc.doc.PathName
            silent = False
            Dim bfo As BasicFileInfo = BasicFileInfo.Extract(tbRvtPath.Text)
            If MYactiveDoc.doc.IsWorkshared Then
                Dim wsTable As New SortedList(Of String, Workset)
                Dim wsList As List(Of Workset) = MYactiveDoc.doc.myGetWorksets(WorksetKind.UserWorkset)
                For Each ws In wsList
                    ' Each Workset is cast to WorksetPreview, its base class in the Revit API, to
                    ' read its name.
                    wsTable.Add(CType(ws, WorksetPreview).Name, ws)
                Next
                Dim newFile As Boolean = True
                Dim vals(,) As String
                Dim fileName As String
                ' Setting the box runs tbControlFile_TextChanged, which loads the file into
                ' controlVals when it exists.
                tbControlFile.Text = controlFileName(bfo)
                If File.Exists(tbControlFile.Text) Then
                    Select Case getOverwriteMergeResponse()
                        Case 1      'Delete existing file
                            Try
                                File.Delete(tbControlFile.Text)
                                newFile = False
                            Catch ex As Exception
                                MsgBox(ex.Message)
                            End Try
                        Case 2     'Merge with existing file or do nothing

                            vals = ExcelRead(tbControlFile.Text)
                            Dim addCount As Integer = 0
                            Dim RemoveCount As Integer = 0
                            For row As Integer = 1 To vals.GetUpperBound(0)
                                Dim wsName = vals(row, 0)
                                If wsTable.ContainsKey(wsName) Then         'is workset in control file still in this rvt file
                                    wsTable.Remove(wsName)
                                Else
                                    For col As Integer = 0 To vals.GetUpperBound(1) 'delete row associated with workset
                                        vals(row, col) = ""
                                    Next
                                    RemoveCount += 1
                                End If
                            Next

                            Dim added As String = ""          'Add new workset names
                            For Each ws In wsTable.Keys
                                If added <> "" Then added &= "{"
                                added &= ws
                                addCount += 1
                            Next
                            'add row for each new workset.
                            Dim tmpVals(,) = vals
                            Dim addrows() As String = stringToSingleArray(added, "{")
                            If Not addrows Is Nothing Then
                                Dim upper As Integer = vals.GetUpperBound(0)
                                tmpVals = addRowstoArray(vals, addrows.GetUpperBound(0) + 1, , "Y")
                                For row = 0 To addrows.GetUpperBound(0)
                                    tmpVals(row + upper + 1, 0) = addrows(row)
                                Next
                            End If
                            If RemoveCount > 0 Then         'if there are blank rows remove tthem.
                                tmpVals = removeBlankData(tmpVals)
                            End If
                            If addCount + RemoveCount > 0 Then         'only write if changes were made.
                                ExcelWrite(tbControlFile.Text, tmpVals, , True)
                                MsgBox("Control File updated: Added " & addCount & " workset(s). Deleted " & RemoveCount & " workset(s).")
                            Else
                                MsgBox("No changes to make to control file.")
                            End If

                            Exit Sub
                        Case Else  'Do nothing and exit
                            Exit Sub
                    End Select
                End If

                ReDim vals(wsList.Count, 5)
                initArray(vals, "Y")
                vals(0, 0) = "Workset"                         'Column names  
                For col = 1 To 5
                    vals(0, col) = "Set " & col.ToString
                Next
                For ws = 1 To vals.GetUpperBound(0)
                    vals(ws, 0) = CType(wsList.Item(ws - 1), WorksetPreview).Name
                Next
                fileName = tbControlFile.Text
                fileName = controlFileName(bfo)                'Assume that we are in a semi-automated workflow and just want the name.
                If newFile Then
                    fileName = browseForExcelFile(getFileNameOrPath(tbControlFile.Text), getFileNameOrPath(tbControlFile.Text, True), , "Name for template file", True)
                End If
                If fileName Is Nothing Then
                    MsgBox("No file name supplied.")
                    Exit Sub
                Else
                    tbControlFile.Text = fileName
                End If
                ExcelWrite(fileName, vals)
                ExcelOpen(fileName)
            Else
                MsgBox("Selected rvt file is not workshared.")
                Exit Sub
            End If
        Else
            MsgBox("Specify a project file to generate control file for.")
        End If
    End Sub

    ''' <summary>
    ''' Builds a local copy name from the central file's name: central is replaced by local, or
    ''' local is appended when absent, and .rvt is added. String.Replace and Contains ignore Option
    ''' Compare Text and match case, so if getFileNameOrPath gives Tower-central the result is
    ''' Tower-local.rvt, but Tower-Central gives Tower-Centrallocal.rvt. A file that is not
    ''' workshared gives Nothing.
    ''' </summary>
    Public Shared Function localFileName(bfo As BasicFileInfo) As String
        If bfo.IsCentral Or bfo.IsWorkshared Then
            Dim fName As String = getFileNameOrPath(bfo.CentralPath, , True)
            fName = fName.Replace("central", "local")
            If Not fName.Contains("local") Then fName += "local"
            localFileName = fName & ".rvt"
        Else
            localFileName = Nothing
        End If
    End Function
    ''' <summary>
    ''' Path overload: reads the file's BasicFileInfo and defers to the overload above.
    ''' </summary>
    Public Shared Function localFileName(fileName As String) As String
        Dim bfo As BasicFileInfo = BasicFileInfo.Extract(fileName)
        Return localFileName(bfo)
    End Function

    ''' <summary>
    ''' Places the control file beside the central model: the central path without its extension
    ''' plus -WSControl, so Tower.rvt gives Tower-WSControl, which is then passed to excelFileName.
    ''' The path is expected to contain a dot; a file that is not workshared gives Nothing.
    ''' </summary>
    Public Shared Function controlFileName(bfo As BasicFileInfo) As String
        If bfo.IsCentral Or bfo.IsWorkshared Then
            Dim start As String = bfo.CentralPath.Substring(0, bfo.CentralPath.LastIndexOf("."))
            Return excelFileName(start & "-WSControl")
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Path overload: reads the file's BasicFileInfo and defers to the overload above.
    ''' </summary>
    Public Shared Function controlFileName(fileName As String) As String
        Dim bfo As BasicFileInfo = BasicFileInfo.Extract(fileName)
        Return controlFileName(bfo)
    End Function

    ''' <summary>
    ''' Finds a workset's row by name, ignoring case and skipping the header row, and returns
    ''' whether isTrue accepts its cell in column col; columns 1 to 5 are Set 1 to Set 5. Only the
    ''' first matching row is read, and a name with no row leaves the function returning its default
    ''' False.
    ''' </summary>
    Public Shared Function wsExists(wsName As String, vals(,) As String, col As Integer) As Boolean   'Warning Not checking for is empty value 
        For row = 1 To vals.GetUpperBound(0)
            If vals(row, 0).ToLower = wsName.ToLower Then
                If isTrue(vals(row, col)) Then
                    Return True
                Else
                    Return False
                End If

            End If

        Next
    End Function

    Private Sub tbRvtPath_TextChanged(sender As Object, e As EventArgs)
        If File.Exists(tbRvtPath.Text) Then
            ' 6 is the vbYes value, so in silent mode the update runs as if the user had agreed.
            Dim response As Integer = 6
            If Not silent Then response = MsgBox("Do you want to change the control file to use?", vbYesNo)
            If response = vbYes Then
                Dim bfo As BasicFileInfo = BasicFileInfo.Extract(tbRvtPath.Text)
                If bfo.IsCentral Or bfo.IsWorkshared Then
                    Dim filename As String = bfo.CentralPath
                    ' Builds the same name as controlFileName(bfo); the box switches only when
                    ' that file already exists.
                    Dim cntlFileName As String = excelFileName(filename.Substring(0, filename.LastIndexOf(".")) & "-WSControl")
                    If File.Exists(cntlFileName) Then
                        tbControlFile.Text = cntlFileName
                    Else
                        MsgBox("Unable to locate matching central control file " & filename)
                    End If
                Else
                    MsgBox("Selected rvt file is not workshared.")
                End If
            End If
        End If
    End Sub

    Private Sub tbControlFile_TextChanged(sender As Object, e As EventArgs) Handles tbControlFile.TextChanged
        If File.Exists(tbControlFile.Text) Then
            sharedFileOpen.controlVals = ExcelRead(tbControlFile.Text)
            If Not sharedFileOpen.controlVals Is Nothing Then
                comboWorksetSet.Items.Clear()
                comboWorksetSet.Items.Add("<LastViewed>")
                ' Item 0 is <LastViewed>, so each later item's index equals its column in
                ' controlVals, and the header text in row 0 is what the user sees.
                For i = 1 To sharedFileOpen.controlVals.GetUpperBound(1)                 'column zero holds the name of the workset and there is a first col that is blank
                    comboWorksetSet.Items.Add(sharedFileOpen.controlVals(0, i))
                Next
            End If

        End If
    End Sub

    Private Sub sharedFileOpenForm_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        ' Saves the controls with setvars(True) so the next construction of the form restores
        ' them.
        setvars(True)
    End Sub

    Private Sub cmdBrowse_Click(sender As Object, e As EventArgs) Handles cmdBrowseRvt.Click
        ' Starts the browser at the current path's folder and name, filtered to .rvt; assigning
        ' the result runs tbRvtPath_TextChanged with its prompt.
        tbRvtPath.Text = browseForFile(getFileNameOrPath(tbRvtPath.Text), getFileNameOrPath(tbRvtPath.Text, True), "Select file", True, True, "Revit Project", "rvt")
    End Sub

    Private Sub tbfilepath_DoubleClick(sender As Object, e As EventArgs) Handles tbRvtPath.DoubleClick
        ArExplorerSelFile(tbRvtPath.Text)
    End Sub

    Private Sub tbControlFile_DoubleClick(sender As Object, e As EventArgs) Handles tbControlFile.DoubleClick
        ArExplorerSelFile(tbControlFile.Text)
    End Sub

    Private Sub cmdBrowseControl_Click(sender As Object, e As EventArgs) Handles cmdBrowseControl.Click
        tbControlFile.Text = browseForExcelFile(getFileNameOrPath(tbControlFile.Text), getFileNameOrPath(tbControlFile.Text, True))
    End Sub

    Private Sub cmdEditCntrl_Click(sender As Object, e As EventArgs) Handles cmdEditCntrl.Click
        ExcelOpen(tbControlFile.Text, , True)
        ' Re-reads the file after ExcelOpen returns, so that controlVals and the set list reflect
        ' any edits to the set headers.
        tbControlFile_TextChanged(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Wired to DoubleClick despite its name; it hands the local folder path to ArExplorerSelFile.
    ''' </summary>
    Private Sub tbLocalFolder_TextChanged(sender As Object, e As EventArgs) Handles tbLocalFolder.DoubleClick
        ArExplorerSelFile(tbLocalFolder.Text)
    End Sub

    Private Sub cmdBrowseLocal_Click(sender As Object, e As EventArgs) Handles cmdBrowseLocal.Click
        tbLocalFolder.Text = (browseForFolder(tbLocalFolder.Text, "Select folder for local files."))
    End Sub
End Class
