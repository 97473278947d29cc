' Builds a line-based job script for the active Revit document (export, backup, compact or update)
' from the choices made in this form, and stores it in the shared script field. setvars loads
' saved settings into the controls when the form is shown and writes them back when it closes. The
' process and export-type handlers show or hide controls, and cmdCreate_Click writes most optional
' lines only when their control is visible, so visibility decides much of the script's content.
' Each script line is a keyword, optionally followed by values separated by "{".
Imports System
Imports System.Collections.Generic
Imports System.Drawing
Imports System.Windows.Forms
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.Attributes
Imports System.IO
Imports System.Runtime.InteropServices

Public Class ooWizardForm

    ''' <summary>
    ''' Holds the script from the last Create click. It is Shared, so it can be read without a form
    ''' instance, and it stays Nothing until Create has run.
    ''' </summary>
    Public Shared script As String
#Region "Set Variables"
    ''' <summary>
    ''' A mode of False loads stored values into the controls and True saves the controls. In load
    ''' mode the sheet set, export type and print setup lists are filled first, so the getSetStrVar
    ''' calls below see populated lists.
    ''' </summary>
    Public Sub setvars(ByVal mode As Boolean)
        getsetForm(Me, mode, setFormLocationType.resizeAndLoadData, True, False, False, "", False, Nothing)

        ' The Contains checks keep these edits idempotent, so calling setvars again neither
        ' duplicates NWC nor fails when BuildingSite is already gone.
        If Not lbExportType.Items.Contains("NWC") Then lbExportType.Items.Add("NWC")
        If lbExportType.Items.Contains("BuildingSite") Then lbExportType.Items.Remove("BuildingSite")

        If mode = False Then

            lbSheetSet.DataSource = getSheetSetNames(Nothing)
            tbFile.Text = MYactiveDoc.doc.PathName
            ' Setting SelectedIndex raises SelectedIndexChanged, which runs the visibility logic
            ' for the default choice. Index 0 needs a non-empty list, or WinForms throws
            ' ArgumentOutOfRangeException.
            If String.IsNullOrWhiteSpace(lbProcess.Text) Then lbProcess.SelectedIndex = 0
            If String.IsNullOrWhiteSpace(lbExportType.Text) Then lbExportType.SelectedIndex = 0

            Dim PrintManagerName As PrintManager

            PrintManagerName = MYactiveDoc.doc.PrintManager
            ' PrintSTP reads setting names through the document's PrintManager. The list is
            ' cleared first so that reopening the form does not append duplicates.
            Dim myset As New PrintSTP(PrintManagerName, Nothing, Nothing)
            Dim settList As List(Of String) = myset.PrintSettingNames
            lbPrintSetup.Items.Clear()
            For Each s As String In settList
                lbPrintSetup.Items.Add(s)
            Next
        End If
        getSetStrVar("outofhours", lbPrintSetup.Text, "PrintSetup", mode, "", False, lbPrintSetup)
        ' When nothing is stored, the export folder defaults to the project path with "Exports"
        ' appended.
        getSetStrVar("outofhours", tbExportFolder.Text, "ExportFolder", mode, getRevitProjectPath(Nothing, False) & "Exports", False, Nothing)
        getSetStrVar("outofhours", lbDelViews.Text, "ViewDelete", mode, "", False, lbDelViews)
        getSetStrVar("outofhours", cbAudit.Checked, "Audit", mode, "False", False, Nothing)
        getSetStrVar("outofhours", cbPurge.Checked, "Purge", mode, "False", False, Nothing)
        getSetStrVar("outofhours", cbAddVersion.Checked, "AddVer", mode, "False", False, Nothing)
        getSetStrVar("outofhours", cbDeleteTblocks.Checked, "DelTblocks", mode, "False", False, Nothing)
        getSetStrVar("outofhours", cbDirDated.Checked, "DirDated", mode, "False", False, Nothing)

    End Sub

    ''' <summary>
    ''' Persists the current control values each time the form closes.
    ''' </summary>
    Private Sub ooWizardForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        setvars(True)
    End Sub

    ''' <summary>
    ''' Loading runs on Shown, so the controls already exist when the lists are filled.
    ''' </summary>
    Private Sub ooWizardForm_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        setvars(False)
    End Sub

#End Region

#Region "Create click"

    ''' <summary>
    ''' Appends lines in a fixed order: process, audit, purge, version, file, family deletions,
    ''' export path, then the process-specific lines, and finally Fileclose. Example, assuming the
    ''' purge and version boxes are unchecked and the view-delete choice is None: Backup with audit
    ''' unchecked, a dated folder and folder C:\Out gives Process{Backup, Audit{False, file{path,
    ''' ExportPath{C:\Out{date, Save, Fileclose.
    ''' </summary>
    Private Sub cmdCreate_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCreate.Click

        Dim scr As String = ""
        Dim process As String = lbProcess.Text
        scr = scr & "Process{" & lbProcess.Text & vbNewLine

        ' Audit is written explicitly as True or False whenever it is visible. Purge and
        ' AddVersion are written only when checked.
        If cbAudit.Visible Then
            If cbAudit.Checked Then
                scr = scr & "Audit{True" & vbNewLine
            Else
                scr = scr & "Audit{False" & vbNewLine
            End If
        End If
        If cbPurge.Visible Then If cbPurge.Checked Then scr = scr & "Purge" & vbNewLine
        If cbAddVersion.Visible Then
            If cbAddVersion.Checked Then scr = scr & "AddVersion" & vbNewLine
        End If
        scr = scr & "file{" & tbFile.Text & vbNewLine


        Dim dirN As String = ""
        ' When set, dirN adds "{date" as a second value on the ExportPath line.
        If cbDirDated.Visible Then If cbDirDated.Checked Then dirN = "{date"
        If cbDeleteTblocks.Visible Then
            If cbDeleteTblocks.Checked Then

                ' Each returned id is resolved to a FamilySymbol, and its family name goes into
                ' the script.
                Dim fams As List(Of ElementId) = getallTblockFamilies(True)
                If fams IsNot Nothing Then
                    For Each eid As ElementId In fams
                        Dim fs As FamilySymbol = eid.myGetElement(Nothing)
                        ' Each title block family is written once. The check looks for that whole
                        ' DeleteFamily line in the script text built so far.
                        If Not scr.Contains(vbNewLine & "DeleteFamily{" & fs.FamilyName & vbNewLine) Then scr = scr & "DeleteFamily{" & fs.FamilyName & vbNewLine
                    Next
                End If
            End If
        End If
        ' add path
        If process.Equals("Backup") Or process.Equals("Export") Then
            ' Only Backup and Export receive an output folder line.
            scr = scr & "ExportPath{" & tbExportFolder.Text & dirN & vbNewLine
        End If

        Dim exportType As String = lbExportType.Text
        If process = "Export" Then
            scr = scr & "ExportType{" & exportType & vbNewLine

            Select Case exportType
                Case "IMG"
                    ' Turns the display text into two values: "1024 pixels@ 300 DPI" becomes
                    ' "1024{300 DPI" and then "1024{300".
                    scr = scr & "IMGConfig{" & lbExportConfig.Text.Replace(" pixels@ ", "{").Replace(" DPI", "") & vbNewLine
                    scr = scr & "set{" & lbSheetSet.Text & vbNewLine
                Case "PDF"
                    scr = scr & "PDFSettings{" & lbExportConfig.Text & vbNewLine
                    scr = scr & "set{" & lbSheetSet.Text & vbNewLine
                Case "PDFOLD"
                    ' This line joins the config choice and the print setup into one line with
                    ' three values.
                    scr = scr & "PDFPrinter{" & lbExportConfig.Text & "{" & lbPrintSetup.Text & vbNewLine
                    scr = scr & "set{" & lbSheetSet.Text & vbNewLine
                Case "DWG"
                    scr = scr & "DWGConfig{" & lbExportConfig.Text & vbNewLine
                    scr = scr & "set{" & lbSheetSet.Text & vbNewLine
                Case "DXF"
                    scr = scr & "DXFConfig{" & lbExportConfig.Text & vbNewLine
                    scr = scr & "set{" & lbSheetSet.Text & vbNewLine
                ' These types write a bare export line, with no config and no sheet set.
                Case "NWC", "GBXML", "BuildingSite"
                    scr = scr & "export" & vbNewLine
                Case "DWF", "FBX", "SAT"
                    scr = scr & "set{" & lbSheetSet.Text & vbNewLine
                Case "IFC"
                    scr = scr & "IFCConfig{" & lbExportConfig.Text & vbNewLine
                    scr = scr & "set{" & lbSheetSet.Text & vbNewLine
            End Select
        Else
            ' Compact and Update hide lbDelViews, so this line can only come from Backup, and only
            ' when a choice other than None is made.
            If lbDelViews.Visible Then If Not lbDelViews.Text.Equals("None") Then scr = scr & "DeleteViews{" & lbDelViews.Text & vbNewLine
            Select Case process
                Case "Backup"
                    scr = scr & "Save" & vbNewLine
                Case "Compact"
                    scr = scr & "Compact" & vbNewLine
                Case "Update"
                    ' Update lists each visible project information parameter once by name,
                    ' sorted. Each line starts with an apostrophe and carries the parameter's
                    ' current value.
                    Dim elproj As Element = GetProjectInfoElem(Nothing, Nothing)
                    Dim pars As New List(Of String)

                    For Each p As Parameter In elproj.Parameters
                        Dim pdef As InternalDefinition = TryCast(p.Definition, InternalDefinition)

                        If pdef.Visible Then
                            If Not pars.Contains(p.Definition.Name) Then pars.Add(p.Definition.Name)
                        End If
                    Next
                    pars.Sort()
                    For Each s As String In pars
                        ' FirstOrDefault takes the first parameter with that name, so parameters
                        ' sharing a name produce one line.
                        Dim param As Parameter = elproj.GetParameters(s).FirstOrDefault
                        Dim st As String = GetSetParVal(elproj, param, "NotSet", False, Nothing, False, Nothing, False, 2, False, False)
                        scr = scr & "'Parameter{" & param.Definition.Name & "{" & st & vbNewLine

                    Next
                    scr = scr & "Update" & vbNewLine
                    scr = scr & "Parameter{Clear" & vbNewLine
                    ' Fixed reload line with the folder c:\temp and two bracketed flags.
                    scr = scr & "ReloadFamilies{c:\temp{[SubFolders]{[OverwritePars]" & vbNewLine
                    Dim fams As List(Of String) = New List(Of String)

                    ' Every family gets one line with the same prefix, so sorting the full lines
                    ' orders them by family name.
                    For Each f As Family In getFamilies(MYactiveDoc.doc, False)
                        fams.Add("'ReloadFamily{" & f.Name & "{true")
                    Next

                    fams.Sort()
                    For Each f As String In fams
                        scr = scr & f & vbNewLine
                    Next
                    scr = scr & "Save" & vbNewLine
            End Select
        End If
        ' Every script ends with Fileclose. The shared field is assigned only here, so if an
        ' exception occurs earlier, the previous script stays in place.
        scr = scr & "Fileclose" & vbNewLine
        script = scr

    End Sub

#End Region

    ''' <summary>
    ''' Refills lbExportConfig for the current export type. A type not listed here, such as PDFOLD,
    ''' keeps the items the list already has.
    ''' </summary>
    Private Sub setConfigLb()

        ' populate from document obejcts
        Select Case lbExportType.Text
            Case "IMG"
                lbExportConfig.Items.Clear()
                lbExportConfig.Items.Add("256 pixels@ 72 DPI")
                lbExportConfig.Items.Add("256 pixels@ 300 DPI")
                lbExportConfig.Items.Add("1024 pixels@ 300 DPI")
                lbExportConfig.Items.Add("1024 pixels@ 600 DPI")
                lbExportConfig.Items.Add("3000 pixels@ 150 DPI")
            Case "PDF"
                lbExportConfig.Items.Clear()
                Dim pdfas As IList(Of String) = ExportPDFSettings.ListNames(MYactiveDoc.doc)
                ' The placeholder becomes the selected item, and Create writes that text as the
                ' PDFSettings value.
                If pdfas Is Nothing OrElse pdfas.Count < 1 Then
                    lbExportConfig.Items.Add("No PDF Export Settings Defined")
                Else
                    For Each s As String In ExportPDFSettings.ListNames(MYactiveDoc.doc)
                        lbExportConfig.Items.Add(s)
                    Next
                End If
            Case "DWG"
                lbExportConfig.Items.Clear()
                For Each s As String In getDWGExportNames(MYactiveDoc.doc)
                    lbExportConfig.Items.Add(s)
                Next
            Case "DXF"
                lbExportConfig.Items.Clear()
                For Each s As String In getDXFExportNames(MYactiveDoc.doc)
                    lbExportConfig.Items.Add(s)
                Next
            Case "IFC"
                lbExportConfig.Items.Clear()
                Dim cfgs As List(Of String) = New List(Of String)
                ' getIFCConfiguration fills the cfgs list passed to it.
                myIFCExportConfigurationsMapOverrides.getIFCConfiguration(Nothing, MYactiveDoc.doc, cfgs)

                For Each s As String In cfgs
                    lbExportConfig.Items.Add(s)
                Next
            Case "NWC", "GBXML", "BuildingSite", "FBX", "DWF", "SAT"
                lbExportConfig.Items.Clear()
                lbExportConfig.Items.Add("None")
        End Select

        ' Selecting the first item keeps the config text non-empty whenever the list has items.
        If lbExportConfig.Items.Count > 0 Then lbExportConfig.SelectedIndex = 0

    End Sub

#Region "Process changed"
    ''' <summary>
    ''' Everything is made visible first and then hidden per process, so switching back restores
    ''' controls hidden by an earlier choice. Export hides the version, view-delete and title block
    ''' options. Compact and Update also hide the folder and date options. Backup keeps them all.
    ''' </summary>
    Private Sub lbProcess_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbProcess.SelectedIndexChanged

        tbExportFolder.Visible = True
        lblExportFolder.Visible = True
        cmdExportDir.Visible = True
        cbAddVersion.Visible = True
        cbDirDated.Visible = True
        lbDelViews.Visible = True
        lblDelViews.Visible = True
        cbDeleteTblocks.Visible = True

        If lbProcess.Text = "Export" Then
            grpExport.Visible = True
            cbAddVersion.Visible = False
            lbDelViews.Visible = False
            lblDelViews.Visible = False
            cbDeleteTblocks.Visible = False
        Else
            grpExport.Visible = False
            If lbProcess.Text = "Compact" Or lbProcess.Text = "Update" Then
                tbExportFolder.Visible = False
                lblExportFolder.Visible = False
                cmdExportDir.Visible = False
                cbAddVersion.Visible = False
                cbDirDated.Visible = False
                lbDelViews.Visible = False
                lblDelViews.Visible = False
                cbDeleteTblocks.Visible = False
            End If
        End If

        ' Purge is hidden only when Command.RevitVersion equals 16.
        cbPurge.Visible = If(Command.RevitVersion = 16, False, True)


    End Sub

    ''' <summary>
    ''' Print setup is always hidden here. The empty PDF case leaves visibility to the If below,
    ''' which shows the sheet set but hides the name template. The config list is then refilled.
    ''' </summary>
    Private Sub lbExportType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbExportType.SelectedIndexChanged
        lblPrintSetup.Visible = False
        lbPrintSetup.Visible = False
        Select Case lbExportType.Text
            Case "IFC", "NWC", "GBXML", "BuildingSite"
                lbSheetSet.Visible = False
                tbNameTemplate.Visible = False
                Label6.Visible = False
                Label7.Visible = False
            Case "PDF"
            Case Else
                lbSheetSet.Visible = True
                tbNameTemplate.Visible = True
                Label6.Visible = True
                Label7.Visible = True
        End Select

        If lbExportType.Text = "PDF" Then
            lbSheetSet.Visible = True
            Label6.Visible = True
            tbNameTemplate.Visible = False
            Label7.Visible = False
        End If

        setConfigLb()

    End Sub
#End Region

#Region "Name template picker "

    ''' <summary>
    ''' Needs a sheet set with at least one view. The first view is passed to
    ''' generateNamingParString, and the result replaces tb's text only when it is not blank. The
    ''' function returns Nothing on every path.
    ''' </summary>
    Private Function viewnameClick(ByVal vargrp As String, ByRef tb As TextBox)
        Dim vsheetSet As IViewSheetSet = getViewSheetSetByName(lbSheetSet.Text, Nothing)
        If vsheetSet Is Nothing OrElse vsheetSet.Views.Size <= 0 Then
            MsgBox("Select a non empty Sheet Set first")
            Return Nothing
        End If
        Dim s As String = zoneViewsForm.generateNamingParString(CType(vsheetSet.Views.myToList(True), List(Of Element)).First, "ExportNames", Command.arData & excelFileName("ExportNames"), Nothing)
        If Not String.IsNullOrWhiteSpace(s) Then tb.Text = s
        Return Nothing
    End Function

    ''' <summary>
    ''' Despite its name, this handler runs on MouseDoubleClick, not on a text change.
    ''' </summary>
    Private Sub tbNameTemplate_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbNameTemplate.MouseDoubleClick
        viewnameClick("OutofHours", tbNameTemplate)
    End Sub

#End Region


#Region "Directories"
    ''' <summary>
    ''' The folder text changes only when browseForFolder returns a value.
    ''' </summary>
    Private Sub cmdExportDir_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles cmdExportDir.Click
        Dim s As String = browseForFolder(tbExportFolder.Text, "Select the folder for exports", False)
        If Not s Is Nothing Then tbExportFolder.Text = s
    End Sub

#End Region


End Class
