Imports Autodesk.Revit.DB

''' <summary>
''' Named Print: prints the chosen sheets and views with the chosen printer and print setup, each
''' to its own file named from a template of the view's parameters (or all to one file). The
''' printer and setup last used are kept for the next run.
''' </summary>
Public Class PrintMgrForm
    Public Shared mySelectedPrinter As String = ""
    Public Shared myPrintSetupName As String = ""
    Private ReadOnly m_mgr As PrintMgr
    Private ReadOnly m_views As New Dictionary(Of String, View)

    Public Sub New(mgr As PrintMgr)
        InitializeComponent()
        m_mgr = mgr
        Dim doc As Document = mgr.Document
        For Each p As String In If(mgr.InstalledPrinterNames, New List(Of String))
            cbPrinter.Items.Add(p)
        Next
        cbPrinter.Text = mgr.PrinterName
        If cbPrinter.SelectedIndex < 0 AndAlso cbPrinter.Items.Count > 0 Then cbPrinter.SelectedIndex = 0
        For Each s As String In New PrintSTP(doc.PrintManager, Nothing, doc).PrintSettingNames
            cbSetup.Items.Add(s)
        Next
        cbSetup.Text = myPrintSetupName
        If cbSetup.SelectedIndex < 0 Then cbSetup.SelectedIndex = 0
        For Each v As View In New FilteredElementCollector(doc).OfClass(GetType(View)).Cast(Of View)
            If v.IsTemplate OrElse Not v.CanBePrinted Then Continue For
            Dim key As String = If(TypeOf v Is ViewSheet, "Sheet: " & DirectCast(v, ViewSheet).SheetNumber & " - " & v.Name, v.ViewType.ToString & ": " & v.Name)
            If Not m_views.ContainsKey(key) Then
                m_views.Add(key, v)
                lbViews.Items.Add(key)
            End If
        Next
        Utils.getSetStrVar("PrintName", tbFolder.Text, "Folder", False, Command.arSaveTo, False, Nothing)
        Utils.getSetStrVar("PrintName", tbNaming.Text, "Naming", False, tbNaming.Text, False, Nothing)
    End Sub

    Private Sub cmdBrowse_Click(sender As Object, e As EventArgs) Handles cmdBrowse.Click
        Dim aborted As Boolean = False
        Dim f As String = Utils.browseForFolder(tbFolder.Text, "Select the folder to print to", aborted)
        If Not aborted AndAlso Not String.IsNullOrWhiteSpace(f) Then tbFolder.Text = f
    End Sub

    ''' <summary>
    ''' Prints the selection; the dialog closes with OK when every print was submitted, and with
    ''' Abort (shown again) when one failed.
    ''' </summary>
    Private Sub cmdPrint_Click(sender As Object, e As EventArgs) Handles cmdPrint.Click
        If lbViews.SelectedItems.Count = 0 Then
            MsgBox("Select the sheets or views to print.")
            Exit Sub
        End If
        If Not IO.Directory.Exists(tbFolder.Text) Then
            MsgBox("The folder " & tbFolder.Text & " does not exist.")
            Exit Sub
        End If
        mySelectedPrinter = cbPrinter.Text
        myPrintSetupName = cbSetup.Text
        Utils.getSetStrVar("PrintName", mySelectedPrinter, "Printer", True, "None", False, Nothing)
        Utils.getSetStrVar("PrintName", myPrintSetupName, "PrintSetUp", True, "None", False, Nothing)
        Utils.getSetStrVar("PrintName", tbFolder.Text, "Folder", True, Command.arSaveTo, False, Nothing)
        Utils.getSetStrVar("PrintName", tbNaming.Text, "Naming", True, "", False, Nothing)
        Dim vs As New ViewSet
        For Each key As String In lbViews.SelectedItems
            vs.Insert(m_views(key))
        Next
        Dim doc As Document = m_mgr.Document
        If printStuff(doc.PrintManager, mySelectedPrinter, tbFolder.Text, vs, doc, True, myPrintSetupName, tbNaming.Text, Not cbCombine.Checked) Then
            DialogResult = System.Windows.Forms.DialogResult.OK
        Else
            MsgBox("Not every print could be submitted.")
            DialogResult = System.Windows.Forms.DialogResult.Abort
        End If
    End Sub

    ''' <summary>
    ''' Prints views with printerName and the print setup settingName, to files in folder when
    ''' toFile: with separateFiles each view to its own file named from namingTemplate (the
    ''' view's name when there is none), else all of them to one file named after the document.
    ''' False when a print was refused.
    ''' </summary>
    Public Shared Function printStuff(pm As PrintManager, printerName As String, folder As String, views As ViewSet, doc As Document, toFile As Boolean,
                                      settingName As String, namingTemplate As String, separateFiles As Boolean) As Boolean
        If views Is Nothing OrElse views.Size = 0 Then Return False
        If Not String.IsNullOrWhiteSpace(printerName) AndAlso pm.PrinterName <> printerName Then
            pm.SelectNewPrintDriver(printerName)
            pm.Apply()
        End If
        If Not String.IsNullOrWhiteSpace(settingName) Then
            Dim stp As New PrintSTP(pm, Nothing, doc)
            If stp.PrintSettingNames.Contains(settingName) Then stp.SettingName = settingName
        End If
        folder = Utils.addSlashtoFolder(folder)
        Dim groups As New List(Of List(Of View))
        If separateFiles Then
            For Each v As View In views
                groups.Add(New List(Of View) From {v})
            Next
        Else
            groups.Add(views.Cast(Of View).ToList)
        End If
        Dim ok As Boolean = True
        For Each grp As List(Of View) In groups
            Dim vs As New ViewSet
            For Each v As View In grp
                vs.Insert(v)
            Next
            Dim fname As String = myValidFileName(doc.Title)
            If separateFiles Then
                fname = Utils.generateParameterisedViewName(grp(0), namingTemplate, True)
                If String.IsNullOrWhiteSpace(fname) Then fname = myValidFileName(grp(0).Name)
            End If
            Try
                pm.PrintRange = PrintRange.Select
                pm.ViewSheetSetting.InSession.Views = vs
                pm.PrintToFile = toFile
                If toFile Then pm.PrintToFileName = folder & fname & ".pdf"
                Try
                    pm.CombinedFile = True
                Catch ex As Exception
                End Try
                pm.Apply()
                If Not pm.SubmitPrint() Then ok = False
            Catch ex As Exception
                Utils.writelog("Printing " & fname & " failed: " & ex.Message)
                ok = False
            End Try
        Next
        Return ok
    End Function
End Class
