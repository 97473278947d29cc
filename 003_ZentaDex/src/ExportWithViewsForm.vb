' Lets the user pick views or a sheet set, choose an export folder and format options, and build
' file names from a saved naming template. The constructor restores saved settings through
' setvars, reloads the saved sheet set, and refreshes the template preview; closing the form
' writes the same settings back. The naming template is a prefix plus up to six parameter/suffix
' pairs held in shared fields. bldName shows those pairs as placeholders, and the shared
' makeFileName fills them with a view's parameter values. buttonSave_Click validates the folder,
' settles which views to export and hands off to the export data object.
Imports System.IO
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.IFC
Imports Autodesk.Revit.DB.Mechanical
Imports Autodesk.Revit.UI
Imports ZentaDex.Utils
Imports ZentaDex.MYactiveDoc

Public Class ExportWithViewsForm
    Private m_exportData As ExportDataWithViews
    Public Shared exportNameTemplate As String
    ''' <summary>
    ''' par and suf are used from index 1 to 6 as parameter/suffix pairs; index 0 is left unused.
    ''' Being Shared, they outlive the form instance, which lets makeFileName read them without a
    ''' form.
    ''' </summary>
    Public Shared par(6), suf(6), activeSheetSet As String
    Public printNameTemplate As String  'PRINT template Name
    Public templateFile As String

    Public Shared namPrefix As String

    Public myFileNamePreview As String
    Public preview As String
    Public printPath As String
    Public printer As String
    Public pset As String

    Public Sub New(data As ExportDataWithViews)
        m_exportData = data
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        Call InitializeControls()
        ' Runs after InitializeControls so the saved radio-button states override its default of
        ' current view.
        Call setvars(False)
        lblSet.Text = pset
        Call loadViews()
        ' Set again because loadViews clears pset when the saved set name is blank or no longer
        ' resolves to a set.
        lblSet.Text = pset
    End Sub
    Private Sub cmdName_Click(sender As Object, e As EventArgs) Handles cmdName.Click
        Dim mTest As Boolean = False
        Dim sStr As String
        Dim sSheets As List(Of Element)
        Dim sh As ViewSheet
        ' Only the first sheet's parameters are offered as choices, so the list depends on that
        ' sheet.
        sSheets = New FilteredElementCollector(doc).OfClass(GetType(ViewSheet)).ToElements()
        If sSheets.Count = 0 Then
            MsgBox("Must have at least one sheet")
            Exit Sub
        End If
        sh = sSheets(0)
        sStr = ListPars(sh.Parameters, "", False, True, mTest, Nothing, ",", False, vbCrLf, False, Nothing, False)
        ' "None" is put first so a slot can be left empty; the name template ends at the first
        ' "None".
        sStr = "None," & sStr.Replace("""", "")
        Dim s() As String = stringToSingleArray(sStr, ",")
        Dim frm As New NameFormatForm("ExportName", templateFile, s, sh, Nothing, "")

        If DialogResult.OK = frm.ShowDialog Then
            ' Each row of the array is one template. Column 0 is its name and column 1 its prefix,
            ' and from column 2 on the columns alternate parameter and suffix.
            Dim sArr(,) As String = NameFormatForm.p
            Dim i As Integer = frm.arrayIndex
            namPrefix = sArr(i, 1)
            Dim z As Integer = 1
            ' A template with more than six pairs would index past par(6). The empty Catch then
            ' keeps the first six pairs and drops the rest.
            Try
                For x As Integer = 2 To sArr.GetUpperBound(1) Step 2
                    par(z) = sArr(i, x)
                    suf(z) = sArr(i, x + 1)
                    z = z + 1
                Next
            Catch ex As Exception

            End Try

            printNameTemplate = sArr(i, 0)
            templateFile = NameFormatForm.controlFile
            getSetStrVar("ExportName", printNameTemplate, "comboDrop", True, "", False, Nothing)
        End If
        bldName()
    End Sub
    ''' <summary>
    ''' Builds the preview shown in lblTemplate, with each parameter in angle brackets. For example,
    ''' prefix "A-", par(1)="Sheet Number", suf(1)="_" and par(2)="None" gives "A-&lt;Sheet
    ''' Number&gt;_".
    ''' </summary>
    Private Function bldName()

        Dim ss As String
        getSetStrVar("ExportName", printNameTemplate, "comboDrop", False, "", False, Nothing)
        ss = namPrefix
        With Me
            Dim y As Integer = 1
            Do

                If par(y) = "None" Or String.IsNullOrWhiteSpace(par(y)) Then Exit Do
                ss = ss & "<" & par(y) & ">" & suf(y)
                y = y + 1
                If y > 6 Then Exit Do
            Loop

        End With

        myFileNamePreview = ss
        preview = ss
        lblTemplate.Text = printNameTemplate & " : " & ss
        Return ss
    End Function
    Private Sub InitializeControls()

        radioButtonCurrentView.Checked = True
        Text = m_exportData.Title
        If m_exportData.ExportFormat = ExportFormat.SAT Then
            buttonOptions.Visible = False
        ElseIf m_exportData.ExportFormat = ExportFormat.Image Then
            Hide()
            Using optionsForm As New ExportIMGOptionsForm(m_exportData)
                optionsForm.ShowDialog()
            End Using
        End If
    End Sub
    ''' <summary>
    ''' Restores (mode False, when the form opens) or stores (mode True, when it closes) every
    ''' setting under the "ExportName" group, with the given defaults on first use.
    ''' </summary>
    Private Sub setvars(mode As Boolean)

        getSetStrVar("ExportName", templateFile, "templateFile", mode, Command.arSaveTo & excelFileName("ExportNames"), False, Nothing)
        getSetStrVar("ExportName", namPrefix, "Pre", mode, "", False, Nothing)
        getSetStrVar("ExportName", suf(1), "suf1", mode, "", False, Nothing)
        getSetStrVar("ExportName", suf(2), "suf2", mode, "", False, Nothing)
        getSetStrVar("ExportName", suf(3), "suf3", mode, "", False, Nothing)
        getSetStrVar("ExportName", suf(4), "suf4", mode, "", False, Nothing)
        getSetStrVar("ExportName", suf(5), "suf5", mode, "", False, Nothing)
        getSetStrVar("ExportName", suf(6), "suf6", mode, "", False, Nothing)
        Try
            getSetStrVar("ExportName", par(1), "Par1", mode, "None", False, Nothing)
            getSetStrVar("ExportName", par(2), "Par2", mode, "None", False, Nothing)
            getSetStrVar("ExportName", par(3), "Par3", mode, "None", False, Nothing)
            getSetStrVar("ExportName", par(4), "Par4", mode, "None", False, Nothing)
            getSetStrVar("ExportName", par(5), "Par5", mode, "None", False, Nothing)
            getSetStrVar("ExportName", par(6), "Par6", mode, "None", False, Nothing)
        Catch ex As Exception
        End Try

        ' Rebuilt after the pairs are set so that the Preview value handled next matches them.
        bldName()
        getSetStrVar("ExportName", preview, "Preview", mode, "None", False, Nothing)
        ' By default the export folder is the folder of the current document.
        getSetStrVar("ExportName", tbExportFolder.Text, "SaveAsPath", mode, addSlashtoFolder(getFileNameOrPath(doc.PathName, True, False)), False, Nothing)
        getSetStrVar("ExportName", lblTemplate.Text, "TemplateString", mode, "None", False, Nothing)

        getSetStrVar("ExportName", radioButtonSelectView.Checked, "SelectedViews", mode, "True", False, Nothing)
        getSetStrVar("ExportName", radioButtonCurrentView.Checked, "CurrentView", mode, "False", False, Nothing)
        getSetStrVar("ExportName", pset, "PrintSet", mode, "None", False, Nothing)
        getSetStrVar("ExportName", lblSet.Text, "SheetSet", mode, "", False, Nothing)
        ' Rebuilds the preview a second time so lblTemplate shows the current pairs rather than
        ' the TemplateString text just restored into it.
        bldName()

    End Sub

    Private Sub buttonOptions_Click(ByVal sender As Object, ByVal e As EventArgs) Handles buttonOptions.Click


        If m_exportData.ExportFormat = ExportFormat.DWG Then
            Dim is3d As Boolean = False

            ' The 3D flag handed to the DWG/DXF options form comes from the active view when
            ' exporting the current view only, and otherwise from the selected views.
            If radioButtonCurrentView.Checked = True Then
                If m_exportData.Is3DView = True Then
                    is3d = True
                End If
            Else
                If m_exportData.SelectViewsData.Contain3DView = True Then
                    is3d = True
                End If
            End If

            Dim DWGData As ExportDWGData = TryCast(m_exportData, ExportDWGData)
            Using optionsForm As New ExportDWGOptionsForm(DWGData.ExportOptionsData, is3d)
                optionsForm.ShowDialog()
            End Using
        ElseIf m_exportData.ExportFormat = ExportFormat.DXF Then
            Dim is3d As Boolean = False

            If radioButtonCurrentView.Checked = True Then
                If m_exportData.Is3DView = True Then
                    is3d = True
                End If
            Else
                If m_exportData.SelectViewsData.Contain3DView = True Then
                    is3d = True
                End If
            End If

            Dim DXFData As ExportDXFData = TryCast(m_exportData, ExportDXFData)
            Using optionsForm As New ExportDXFOptionsForm(DXFData.ExportOptionsData, is3d)
                optionsForm.ShowDialog()
            End Using
        ElseIf m_exportData.ExportFormat = ExportFormat.DGN Then
            Dim DGNData As ExportDGNData = TryCast(m_exportData, ExportDGNData)
            Using optionsForm As New ExportDGNOptionsForm(DGNData)
                optionsForm.ShowDialog()
            End Using
        ElseIf TypeOf m_exportData Is ExportDWFData Then  'DWF export
            Dim DWFData As ExportDWFData = TryCast(m_exportData, ExportDWFData)
            Using optionsForm As New ExportDWFOptionForm(DWFData)
                optionsForm.ShowDialog()
            End Using
        End If
    End Sub
    ''' <summary>
    ''' Replaces the selected views with the views of the saved sheet set named in pset. If the name
    ''' is blank or not found, pset is cleared and the existing selection is kept.
    ''' </summary>
    Private Sub loadViews()

        If String.IsNullOrWhiteSpace(pset) Then
            pset = ""
            Exit Sub
        End If
        Dim viewSheetSet As IViewSheetSet = getViewSheetSetByName(pset, Nothing)
        If viewSheetSet Is Nothing Then
            pset = ""
            Exit Sub
        End If

        Dim viewSet As ViewSet = New ViewSet
        For Each v As View In viewSheetSet.Views
            viewSet.Insert(v)
        Next
        m_exportData.SelectViewsData.SelectedViews = viewSet
    End Sub
    Private Sub buttonSelectViews_Click(ByVal sender As Object, ByVal e As EventArgs) Handles buttonSelectViews.Click

        Using getViewsForm As New viewSheetSetForm(New ViewSheets(doc.PrintManager, doc), False)
        Dim gridFilters As New dgAddFiltersNew(getViewsForm.dgv, Nothing, False, True, 0, False, Nothing, False)
        getViewsForm.showViewsCheckBox.Checked = False

        ' On OK, the views are read from Command.returnViews. If its current set cannot be read,
        ' the in-session print set is used instead.
        If getViewsForm.ShowDialog() = DialogResult.OK Then
            Dim vss As ViewSheets = Command.returnViews
            Try
                m_exportData.SelectViewsData.SelectedViews = vss.viewSheetSetting.CurrentViewSheetSet.Views
            Catch ex As Exception
                m_exportData.SelectViewsData.SelectedViews = doc.PrintManager.ViewSheetSetting.InSession.Views
            End Try
            pset = getViewsForm.viewSheetSetNameComboBox.Text
            lblSet.Text = pset

        End If
        End Using

    End Sub
    ''' <summary>
    ''' Finds a view whose label appears within Name. Sheets are matched as "ViewType: number -
    ''' name" and other views as "ViewType: name". The first match in AvailableViews order wins, and
    ''' Nothing is returned when none match.
    ''' </summary>
    Public Shared Function getViewbyLongName(Name As String) As Autodesk.Revit.DB.View
        For Each vv As View In doc.PrintManager.ViewSheetSetting.AvailableViews
            If vv.GetType.Equals(GetType(ViewSheet)) Then
                Dim vs As ViewSheet = vv
                If Name.Contains(vv.ViewType.ToString & ": " & vs.SheetNumber & " - " & vs.Name) Then Return vv
            ElseIf Name.Contains(vv.ViewType.ToString & ": " & vv.Name) Then
                Return vv
            End If
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Fills the template slots with this view's values, so a prefix "P-" with Sheet Number "A101",
    ''' suffix "_" and revision 3 in the next slot gives "P-A101_03". A numeric revision goes
    ''' through padNum with a width of 2.
    ''' </summary>
    Public Shared Function makeFileName(cview As View) As String
        Dim ss As String

        Dim s As String = GetSetParVal(cview, "Current Revision", "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)

        If IsNumeric(s) Then s = padNum(CInt(s), 2)
        ss = namPrefix
        Dim blnValExists As Boolean = False
        ' The loop stops at the first blank or "None" slot, so later slots are ignored.
        For y As Integer = 1 To 6

            If String.IsNullOrWhiteSpace(par(y)) Then Exit For
            If par(y).Contains("Current Revision") Then
                ss = ss & s & suf(y)
                Continue For
            Else
                Select Case par(y)
                    Case "None", wrap("None", False, False, ",")
                        Exit For

                    Case Else
                        Dim wwx As String = GetSetParVal(cview, par(y), "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                        ' Only slots other than the revision slot count here, so a template with
                        ' only a revision slot always leads to the warning below.
                        If Not String.IsNullOrWhiteSpace(wwx) Then blnValExists = True
                        ss = ss & wwx & suf(y)
                End Select
            End If


        Next

        ' Nothing is returned when all parameter slots came back blank, so callers must handle a
        ' missing name.
        If Not blnValExists Then
            MsgBox("The naming template you are using is not creating unique values, i.e. Selected parameters have Null values.")
            Return Nothing
        End If
        Return ss
    End Function

    Private Sub buttonBrowser_Click(ByVal sender As Object, ByVal e As EventArgs) Handles buttonBrowser.Click
        tbExportFolder.Text = browseForFolder(tbExportFolder.Text, "Select Export Folder", False)
    End Sub

    Private Sub radioButtonSelectView_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles radioButtonSelectView.CheckedChanged
        buttonSelectViews.Enabled = radioButtonSelectView.Checked
    End Sub

    Private Sub buttonSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles buttonSave.Click

        If Not ValidateExportFolder() Then Exit Sub

        ' When the current view is chosen, the active view is added to whatever SelectedViews
        ' already holds.
        m_exportData.CurrentViewOnly = Not radioButtonSelectView.Checked
        If m_exportData.CurrentViewOnly = True Then
            m_exportData.SelectViewsData.SelectedViews.Insert(m_exportData.ActiveDocument.ActiveView)
        End If
        Try

            If 0 = m_exportData.SelectViewsData.SelectedViews.Size Then
                MsgBox("You must first select some views")
                Exit Sub
            End If
            ' A False result means Export refused; this is reported separately from an exception.
            If m_exportData.Export() = False Then
                MessageBox.Show("This project cannot be exported to " + Convert.ToString(m_exportData.ExportFileName) + " in current settings.", "Export", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If

        Catch ex As Exception
            MessageBox.Show(ex.ToString(), "Export Failed", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
        ' The form closes with OK even after a failed export. It stays open only on a bad folder
        ' or an empty selection.
        Me.DialogResult = DialogResult.OK
        Close()
    End Sub

    Private Function ValidateExportFolder() As Boolean
        Dim folderPath As String = tbExportFolder.Text
        If Not Directory.Exists(folderPath) Then
            MessageBox.Show("The specified folder does not exist!", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information)
            tbExportFolder.Focus()
            ValidateExportFolder = False
        Else
            ' The export file name is taken from the folder's last path part after trailing
            ' separators are trimmed, so "C:\Jobs\Tower\" gives "Tower". Because the extension is
            ' removed, "C:\Out\v1.2" gives "v1".
            m_exportData.ExportFileName = Path.GetFileNameWithoutExtension(folderPath.TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar))
            m_exportData.ExportFolder = folderPath
            ValidateExportFolder = True
        End If
    End Function



    ''' <summary>
    ''' Settings are saved on every close, including cancel, so changes made in the form persist.
    ''' </summary>
    Private Sub ExportWithViewsForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        setvars(True)
        transStop(True, False, False)
    End Sub

End Class
