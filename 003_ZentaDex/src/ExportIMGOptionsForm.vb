' Collects image-export settings for a Revit document in a dialog and runs Revit's image export
' when OK is pressed. The CheckedChanged handlers keep one ImageExportOptions object in step with
' the option buttons. The constructor and every close path pass each setting through getSetStrVar
' by way of setvars. A file-name template is chosen through NameFormatForm and held in Shared
' fields, so makeFileName can build names without a form instance. The template is a prefix plus
' up to six parameter/suffix pairs. OK_Click then exports either the current view once or the
' selected views one at a time, making each active before its export.
Imports Autodesk.Revit.DB

Public Class ExportIMGOptionsForm
    ''' <summary>
    ''' One options object serves the form's lifetime; handlers write ZoomType, ExportRange and
    ''' FitDirection into it as the user clicks, and OK_Click reads them back to choose its branch.
    ''' </summary>
    Dim m_exportOptions As ImageExportOptions = New ImageExportOptions
    Dim m_exportData As ExportDataWithViews
    Public printNameTemplate As String
    Public Shared exportNameTemplate As String
    Public templateFile As String
    ''' <summary>
    ''' Parameter names for template slots 1 to 6, paired with suf by index; slot 0 is not used in
    ''' this class. A slot holding None or blank ends the template in bldName. Being Shared, the
    ''' slots keep their values across form instances and are readable by makeFileName.
    ''' </summary>
    Public Shared par(6) As String
    Public Shared suf(6) As String
    Public Shared namPrefix As String
    Public myFileNamePreview As String
    Public Shared pre As String
    ''' <summary>
    ''' Placeholder form of the name, such as A-&lt;Sheet Number&gt;_, which OK_Click hands to
    ''' generateParameterisedName for each selected view.
    ''' </summary>
    Public Shared preview As String
    Public Shared printPath As String
    Public Shared printer As String
    Public Shared pset As String

    Public Sub New(ByVal exportData As ExportDataWithViews)

        ' This call is required by the designer.

        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        m_exportData = exportData

        ' Initialize radio buttons and dropdown controls.
        Call InitializeFormats()

        ' Runs after InitializeFormats, so values passed through getSetStrVar with mode False come
        ' after the hard-coded defaults and can replace them.
        Call setvars(False)

    End Sub

    Private Sub InitializeFormats()

        ' Default shows for current window.
        Me.radioButtonCurrentView.Checked = True

        ' View selection only matters for the set-of-views range, so the button starts disabled
        ' until ViewsSheets_CheckedChanged enables it.
        Me.selectRange.Enabled = False

        Me.fitToOption.Checked = True

        Me.zoomOption.Checked = False
        Me.verticalOption.Enabled = False

        Me.horizontalOption.Enabled = True

        ' Disable zoom settings by default.
        Me.RIQCom.Enabled = False
        Me.pixelValue.Text = "512"

        Me.zoomSize.Enabled = False

        Me.zoomSize.Value = 50


        ' Item order must follow Revit's ImageFileType enumeration, because OK_Click casts
        ' SelectedIndex straight to that type; index 2 selects JPEG(medium).
        Me.shadedCom.Items.Add("BMP")
        Me.shadedCom.Items.Add("JPEG(lossless)")
        Me.shadedCom.Items.Add("JPEG(medium)")
        Me.shadedCom.Items.Add("JPEG(smallest)")
        Me.shadedCom.Items.Add("PNG")
        Me.shadedCom.Items.Add("TARGA")
        Me.shadedCom.Items.Add("TIFF")


        ' Set default values.
        Me.shadedCom.SelectedIndex = 2

        Me.noShadedCom.Items.Add("BMP")
        Me.noShadedCom.Items.Add("JPEG(lossless)")
        Me.noShadedCom.Items.Add("JPEG(medium)")
        Me.noShadedCom.Items.Add("JPEG(smallest")
        Me.noShadedCom.Items.Add("PNG")
        Me.noShadedCom.Items.Add("TARGA")
        Me.noShadedCom.Items.Add("TIFF")


        ' Set default values.
        Me.noShadedCom.SelectedIndex = 2

        ' These indexes are likewise cast to ImageResolution in OK_Click, so index 0 means the 72
        ' entry; the list is enabled only in zoom mode.
        Me.RIQCom.Items.Add("72")
        Me.RIQCom.Items.Add("150")
        Me.RIQCom.Items.Add("300")
        Me.RIQCom.Items.Add("600")

        ' Set default values.
        Me.RIQCom.SelectedIndex = 0

        Me.RIQCom.Enabled = False

    End Sub

    Private Sub cmdName_Click(sender As Object, e As EventArgs) Handles cmdName.Click
        Dim addAll As Boolean = False
        ' Only the first sheet is used, as a sample for listing the parameter names offered in the
        ' template editor.
        Dim sheetlist As List(Of Element) = New FilteredElementCollector(MYactiveDoc.doc).OfClass(GetType(ViewSheet)).ToElements()

        If sheetlist.Count = 0 Then
            MsgBox("Must have at least one sheet")
            Exit Sub
        End If


        Dim sheet As ViewSheet = TryCast(sheetlist(0), ViewSheet)
        Dim pars As String = ListPars(sheet.Parameters, "", False, True, addAll, sheet)
        ' None is put first so a slot can end the template; quotes are stripped before the comma
        ' split.
        pars = "None," & pars.Replace("""", "")

        Dim list() As String
        list = stringToSingleArray(pars, ",")
        Dim pf As New NameFormatForm("ExportName", templateFile, list, sheet)


        If pf.ShowDialog() = Windows.Forms.DialogResult.OK Then
            ' Each row of NameFormatForm.p is one template: column 0 is its name, column 1 the
            ' prefix, then parameter/suffix pairs. With columns 0 to 5, j takes 2 and 4, giving
            ' par(1)=col 2, suf(1)=col 3, par(2)=col 4, suf(2)=col 5.
            Dim parr(,) As String = NameFormatForm.p
            Dim arrayIndex As Integer = pf.arrayIndex
            namPrefix = parr(arrayIndex, 1)
            Dim i As Integer = 1
            ' An index past the row's last column or past slot 6 throws and just ends the filling;
            ' slots already set, and slots not reached, keep their values.
            Try ' catches dgv without prefix, suffixes
                Dim rr As Integer = parr.GetUpperBound(1)
                For j As Integer = 2 To rr Step 2
                    par(i) = parr(arrayIndex, j)
                    suf(i) = parr(arrayIndex, j + 1)
                    i += 1
                Next
            Catch ex As Exception

            End Try
            printNameTemplate = parr(arrayIndex, 0)
            templateFile = NameFormatForm.controlFile
            getSetStrVar("ExportName", printNameTemplate, "comboDrop", True)
        End If
        ' Runs whether or not the dialog was accepted, so the label is refreshed from the current
        ' slots either way.
        bldName()
    End Sub
    Private Function bldName()
        Dim ss As String = namPrefix
        getSetStrVar("ExportName", printNameTemplate, "comboDrop", False)
        Dim i As Integer = 1
        ' Builds the placeholder preview; for example, prefix A- with par(1) Sheet Number, suf(1)
        ' _ and par(2) None gives A-<Sheet Number>_. The loop stops at the first None or blank
        ' slot, and the i > 6 check exits before par(7) would be read.
        Do Until par(i) = "None" Or String.IsNullOrWhiteSpace(par(i))
            ss = ss & "<" & par(i) & ">" & suf(i)
            i += 1
            If i > 6 Then Exit Do
        Loop
        myFileNamePreview = ss
        preview = ss
        lblTemplate.Text = printNameTemplate & " : " & ss
        Return ss
    End Function
    Private Sub setvars(mode As Boolean)
        ' Every setting goes through getSetStrVar under ExportName with the same mode flag: False
        ' once at construction, True from OK, Cancel and closing.
        getSetStrVar("ExportName", templateFile, "templateFile", mode, Command.arSaveTo & excelFileName("ExportNames"))
        getSetStrVar("ExportName", namPrefix, "Pre", mode)
        getSetStrVar("ExportName", pre, "Pre", mode)
        getSetStrVar("ExportName", suf(1), "suf1", mode)
        getSetStrVar("ExportName", suf(2), "suf2", mode)
        getSetStrVar("ExportName", suf(3), "suf3", mode)
        getSetStrVar("ExportName", suf(4), "suf4", mode)
        getSetStrVar("ExportName", suf(5), "suf5", mode)
        getSetStrVar("ExportName", suf(6), "suf6", mode)
        ' A failure on one parameter slot skips the remaining slot calls without stopping the rest
        ' of setvars.
        Try
            getSetStrVar("ExportName", par(1), "Par1", mode, "None")
            getSetStrVar("ExportName", par(2), "Par2", mode, "None")
            getSetStrVar("ExportName", par(3), "Par3", mode, "None")
            getSetStrVar("ExportName", par(4), "Par4", mode, "None")
            getSetStrVar("ExportName", par(5), "Par5", mode, "None")
            getSetStrVar("ExportName", par(6), "Par6", mode, "None")
        Catch ex As Exception

        End Try
        ' Rebuilds preview from the slots just handled, before the Preview keys below are
        ' processed.
        bldName()

        getSetStrVar("ExportName", myFileNamePreview, "Preview", mode, "None")
        getSetStrVar("ExportName", preview, "Preview", mode, "None")
        getSetStrVar("ExportName", textboxSaveAs.Text, "SaveAsPath", mode, getFileNameOrPath(MYactiveDoc.doc.PathName, True, False))
        getSetStrVar("ExportName", lblTemplate.Text, "TemplateString", mode, "None")
        getSetStrVar("ExportName", radioButtonSelectView.Checked, "SelectedViews", mode, True)
        getSetStrVar("ExportName", visiblePortionOption.Checked, "VisiblePortion", mode, False)
        getSetStrVar("ExportName", radioButtonCurrentView.Checked, "CurrentView", mode, False)
        getSetStrVar("ExportName", fitToOption.Checked, "fittooption", mode, False)
        getSetStrVar("ExportName", pixelValue.Text, "pixelvalue", mode, "512")
        getSetStrVar("ExportName", verticalOption.Checked, "verticaloption", mode, False)
        getSetStrVar("ExportName", horizontalOption.Checked, "horizontaloption", mode, True)
        getSetStrVar("ExportName", zoomOption.Checked, "zoomoption", mode, False)
        getSetStrVar("ExportName", shadedCom.Text, "shadedcom", mode)
        getSetStrVar("ExportName", noShadedCom.Text, "noshadedcom", mode)
        getSetStrVar("ExportName", RIQCom.Text, "rasquality", mode)
        getSetStrVar("ExportName", pset, "PrintSet", mode, "None")
    End Sub

    ''' <summary>
    ''' Does not test Checked, so it also runs when the option is cleared. Fit mode enables the
    ''' direction choices and pixel size and disables the zoom and resolution controls.
    ''' </summary>
    Private Sub FitTo_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles fitToOption.CheckedChanged
        verticalOption.Enabled = True
        horizontalOption.Enabled = True

        RIQCom.Enabled = False
        zoomSize.Enabled = False

        m_exportOptions.ZoomType = Autodesk.Revit.DB.ZoomFitType.FitToPage
        pixelValue.Enabled = True

    End Sub

    ''' <summary>
    ''' Zoom mode clears both fit directions and switches image sizing from pixels to the zoom
    ''' percentage and resolution that OK_Click reads in that mode.
    ''' </summary>
    Private Sub Zoom_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles zoomOption.CheckedChanged
        verticalOption.Checked = False
        horizontalOption.Checked = False
        verticalOption.Enabled = False
        horizontalOption.Enabled = False

        RIQCom.Enabled = True
        zoomSize.Enabled = True

        m_exportOptions.ZoomType = Autodesk.Revit.DB.ZoomFitType.Zoom
        pixelValue.Enabled = False
    End Sub

    ''' <summary>
    ''' Settings pass through setvars(True) even on cancel, the same path OK takes.
    ''' </summary>
    Private Sub Cannel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCancel.Click
        setvars(True)
        Close()
    End Sub

    Private Sub Select_Click(ByVal sender As Object, ByVal e As EventArgs) Handles selectRange.Click
        Dim psm = MYactiveDoc.doc.PrintManager
        Dim form As New viewSheetSetForm(New ViewSheets(psm, MYactiveDoc.doc), False)
        Dim filters As New dgAddFiltersNew(form.dgv, Nothing, False, True, 0, False, Nothing, False)
        form.showViewsCheckBox.Checked = False

        form.ShowDialog()
        ' The selection is read from the shared Command.returnViews setting after the dialog
        ' closes, whatever its result, and stored where OK_Click looks for it.
        m_exportData.SelectViewsData.SelectedViews = Command.returnViews.viewSheetSetting.CurrentViewSheetSet.Views
    End Sub

    ''' <summary>
    ''' OK_Click treats only SetOfViews as the multi-view path, so both CurrentView and
    ''' VisibleRegionOfCurrentView lead to the single-export branch.
    ''' </summary>
    Private Sub CurrentWindow_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles radioButtonCurrentView.CheckedChanged
        m_exportOptions.ExportRange = Autodesk.Revit.DB.ExportRange.CurrentView
        selectRange.Enabled = False
    End Sub

    Private Sub VisiblePortion_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles visiblePortionOption.CheckedChanged
        m_exportOptions.ExportRange = Autodesk.Revit.DB.ExportRange.VisibleRegionOfCurrentView
        selectRange.Enabled = False
    End Sub

    Private Sub ViewsSheets_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles radioButtonSelectView.CheckedChanged
        m_exportOptions.ExportRange = Autodesk.Revit.DB.ExportRange.SetOfViews
        selectRange.Enabled = True
    End Sub

    Private Sub changePath_Click(sender As Object, e As EventArgs) Handles changePath.Click
        textboxSaveAs.Text = browseForFolder(Command.arSaveTo, "Select the folder to be used", False)
    End Sub


    ' Show a dialog and grab the file name and the file type.
    Private Function ShowSaveDialog(ByVal exportData As ExportData, ByRef returnFileName As String, ByRef filterIndex As Integer) As DialogResult
        ' The caller's ByRef outputs change only when the dialog is not cancelled; FilterIndex is
        ' 1-based, so 1 selects the first entry of exportData.Filter.
        Using saveFileDlg As SaveFileDialog = New SaveFileDialog
            saveFileDlg.Title = exportData.Title
            saveFileDlg.InitialDirectory = exportData.ExportFolder
            saveFileDlg.FileName = exportData.ActiveViewName
            saveFileDlg.Filter = exportData.Filter
            saveFileDlg.FilterIndex = 1
            saveFileDlg.RestoreDirectory = True


            Dim result As DialogResult = saveFileDlg.ShowDialog()

            If result <> DialogResult.Cancel Then
                returnFileName = saveFileDlg.FileName
                filterIndex = saveFileDlg.FilterIndex
            End If

            Return result
        End Using
    End Function


    'Ok button click function.
    Private Sub OK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles okButton.Click
        ' Called first so that preview is rebuilt from the current slots before the per-view names
        ' below use it.
        setvars(True)
        ' Set up path name to export.
        m_exportOptions.FilePath = textboxSaveAs.Text


        ' Each export path below joins this folder to a generated name, replacing the FilePath set
        ' just above before any export.
        Dim folder As String = addSlashtoFolder(textboxSaveAs.Text)

        ' Set up image size options and compression option.
        If m_exportOptions.ZoomType = Autodesk.Revit.DB.ZoomFitType.FitToPage Then
            ' pixelValue must hold a whole number; otherwise the dialog stays open to correct it.
            If Not Integer.TryParse(pixelValue.Text, m_exportOptions.PixelSize) Then
                MsgBox("The image size must be a whole number of pixels.")
                Exit Sub
            End If
        ElseIf m_exportOptions.ZoomType = Autodesk.Revit.DB.ZoomFitType.Zoom Then
            ' The zoom percentage and the RIQCom index, cast to ImageResolution, are applied only
            ' in zoom mode.
            m_exportOptions.Zoom = Convert.ToInt32(zoomSize.Value)
            m_exportOptions.ImageResolution = CType(RIQCom.SelectedIndex, Autodesk.Revit.DB.ImageResolution)
        End If

        ' Shaded views and hidden-line or wireframe views can get different file types; each combo
        ' index is cast directly to ImageFileType.
        m_exportOptions.ShadowViewsFileType = CType(shadedCom.SelectedIndex, Autodesk.Revit.DB.ImageFileType)
        m_exportOptions.HLRandWFViewsFileType = CType(noShadedCom.SelectedIndex, Autodesk.Revit.DB.ImageFileType)

        'If the "selected views" option is chooesed.
        If m_exportOptions.ExportRange = ExportRange.SetOfViews Then
            Dim viewsList As ViewSet = m_exportData.SelectViewsData.SelectedViews
            If viewsList.Size = 0 Then
                MsgBox("No views selected. Please select some views and try again.")
                Exit Sub
            End If

            Dim views As New List(Of ElementId)

            ' Each view is exported alone: its id becomes the only list entry, and the range is
            ' switched to CurrentView so the export uses the view made active below. From the
            ' first pass on, the range stays CurrentView for this options object.
            For Each view As View In viewsList
                views.Clear()
                views.Add(view.Id)
                m_exportOptions.SetViewsAndSheets(views)
                m_exportOptions.ExportRange = ExportRange.CurrentView

                'Make sure it can export.
                Try
                    ' The name is built from the template alone (preview, rebuilt by setvars above),
                    ' not from the label, which begins with the template's name. If the name cannot
                    ' be built, the dialog closes and the remaining views are not exported.
                    m_exportOptions.FilePath = folder & myValidFileName(generateParameterisedName(view, preview, False, False), "-")
                Catch ex As Exception
                    MsgBox(wrap(folder & preview, False, False, ",") & " is invalid for some reason.")
                    Me.Close()
                    Exit Sub
                End Try
                ' The open transaction is stopped before the active view changes and a new one
                ' started afterwards, so the switch happens between transactions.
                transStop(True, False, False)
                MYactiveUIDoc.uidoc.ActiveView = view
                transStart("View Changed", False)

                'Start export.
                Try
                    m_exportData.ActiveDocument.ExportImage(m_exportOptions)

                Catch ex As Exception
                    MessageBox.Show("Failed to export img" + ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
            Next

            ' Reached once after all views are tried; an export failure above is reported for that
            ' view and does not end the loop.
            ArExplorerSelFile(folder, 0)

            'If the "current view" option is chooesed.
        Else
            ' The current and visible-portion ranges export once, named by makeFileName from the
            ' active view; a Nothing name skips the export, but the dialog still closes.
            Try
                Dim s As String = makeFileName(MYactiveDoc.doc.ActiveView)
                If s IsNot Nothing Then
                    m_exportOptions.FilePath = folder & s
                    m_exportData.ActiveDocument.ExportImage(m_exportOptions)
                End If
            Catch ex As Exception
                MessageBox.Show("Failed to export img" + ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If
        Me.Close()
    End Sub

    ''' <summary>
    ''' Builds a file name from this form's name template. Returns Nothing when every
    ''' non-revision parameter is blank, and the caller then skips the export.
    ''' </summary>
    Public Shared Function makeFileName(cView As View) As String
        Dim r As String
        Dim ss = namPrefix
        Dim ok As Boolean = False
        ' The revision is read once and reused for any slot whose parameter name contains Current
        ' Revision.
        Dim s As String = GetSetParVal(cView, "Current Revision", "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)

        If IsNumeric(s) Then s = padNum(CInt(s), 2)
        ' Unlike bldName, this substitutes values without angle brackets. For example, prefix A-,
        ' Sheet Number 101 with suffix _, Sheet Name Plan with no suffix, then None, yields
        ' A-101_Plan with ok set.
        For i As Integer = 1 To 6
            ' Revision slots are matched by Contains and never set ok, so a name made only of
            ' prefix and revision counts as blank.
            If par(i).Contains("Current Revision") Then
                ss = ss & s & suf(i)
                Continue For
            End If

            Select Case par(i)
                ' Either a plain None or its wrapped form ends the template.
                Case "None",
                    wrap("None", False, False, ",")
                    Exit For
                Case Else
                    Dim t As String = GetSetParVal(cView, par(i), "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                    If Not String.IsNullOrWhiteSpace(t) Then ok = True
                    ss = ss & t & suf(i)
            End Select

        Next
        ' In this case r becomes vbNullString, so OK_Click's Nothing test skips the export.
        If Not ok Then
            MsgBox("The naming template you are using is not creating unique values, i.e. Selected parameters have Null values.")
            r = vbNullString
        Else
            r = ss
        End If
        Return r
    End Function

    ''' <summary>
    ''' The two fit handlers also fire on unchecking, and Zoom_CheckedChanged clears both boxes, so
    ''' FitDirection follows whichever handler ran last.
    ''' </summary>
    Private Sub Vertical_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles verticalOption.CheckedChanged
        m_exportOptions.FitDirection = Autodesk.Revit.DB.FitDirectionType.Vertical
    End Sub

    Private Sub Horizontal_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles horizontalOption.CheckedChanged
        m_exportOptions.FitDirection = Autodesk.Revit.DB.FitDirectionType.Horizontal
    End Sub

    ''' <summary>
    ''' Close in OK and Cancel also raises this event, so those paths reach setvars(True) twice;
    ''' closing from the window frame reaches it only here.
    ''' </summary>
    Private Sub ExportIMGOptionsForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        setvars(True)
    End Sub


End Class
