' Windows form that searches up to three folder trees for Revit family files, by file name or by
' the name of a containing folder, and lists each match with a JPEG thumbnail. Actions on the
' results are not run here: each button, menu or double-click builds a request string, stores it
' on the shared request handler and raises the Revit external event, then disables the form until
' WakeUp is called. The constructor loads settings and the last result list through
' setvars(False); setvars(True) saves them before each search, on cancel and on close. One image
' list is shared by restored and new results, and each item's image index is its position in that
' list.
Imports Autodesk.Revit.UI

Partial Public Class findfamForm

#Region "FormResize"
    Public oWidth As Integer = Me.FindForm.Width
    Public oHeight As Integer = Me.FindForm.Height
    Public wLv As Integer
    Public hLv As Integer
    Public c0W As Integer
    Public c1W As Integer
    Public c2W As Integer
    ''' <summary>
    ''' Column currently used for sorting; a click on the same column reverses the order instead of
    ''' changing column.
    ''' </summary>
    Public colsort As Integer
    Public cMenuItem As Integer
    ''' <summary>
    ''' Last results serialized as text, with rows split by CRLF and columns by comma, so they can
    ''' be stored as one setting and rebuilt on load.
    ''' </summary>
    Public listViewItems As String
    Private ilistLvFindImages As New ImageList
    ''' <summary>
    ''' With mode True the control values are saved; with False they are loaded. Every setting is
    ''' keyed by the Revit version, so each version keeps its own folders and search text.
    ''' </summary>
    Public Sub setvars(ByVal mode As Boolean)
        formControls.getsetForm(Me, mode, formControls.setFormLocationType.resizeFormOnly, True, False, False, "", False, Nothing)
        getSetStrVar("FileFind" & Command.RevitVersion, tbFind.Text, "FindString", mode, "*.rfa", False, Nothing)
        getSetStrVar("FileFind" & Command.RevitVersion, tbDir1.Text, "Path1", mode, "", False, Nothing)
        getSetStrVar("FileFind" & Command.RevitVersion, tbDir2.Text, "Path2", mode, "", False, Nothing)
        getSetStrVar("FileFind" & Command.RevitVersion, tbDir3.Text, "Path3", mode, "", False, Nothing)
        getSetStrVar("FileFind" & Command.RevitVersion, cbDir1.Checked, "Dir1", mode, "True", False, Nothing)
        getSetStrVar("FileFind" & Command.RevitVersion, cbDir2.Checked, "Dir2", mode, "False", False, Nothing)
        getSetStrVar("FileFind" & Command.RevitVersion, cbDir3.Checked, "Dir3", mode, "False", False, Nothing)
        getSetStrVar("FileFind" & Command.RevitVersion, cbCreateJPG.Checked, "JPGs", mode, "False", False, Nothing)
        getSetStrVar("FileFind" & Command.RevitVersion, cbPixels.Text, "Pixels", mode, "128", False, Nothing)
        getSetStrVar("FileFind" & Command.RevitVersion, cbIncludeFolderNames.Checked, "SubFolder", mode, "False", False, Nothing)
        If mode Then
            ' Only on save is the list serialized; on load the same variable receives the stored
            ' text instead.
            listViewItems = ListViewtoString(lvFind, False, vbCrLf, ",")
        End If
        getSetStrVar("FileFind" & Command.RevitVersion, listViewItems, "lastSearch", mode, "", False, Nothing)
        If Not mode Then
            ' Restores the last results with thumbnails at the saved size, capped at 256.
            resetThumbnailList()
            ListViewStufferWithIcon(listViewItems, lvFind, False, vbCrLf, ",", False, ilistLvFindImages, cbPixels.Text, 2)
            ' Library paths fill only the empty folder boxes, in order, and i advances only when a
            ' path is used. If tbDir2 and tbDir3 are empty but only one path exists, tbDir2 gets
            ' pp(0) and reading pp(1) throws; the empty Catch leaves tbDir3 blank.
            Dim pp() As String = getLibPaths()
            Dim i As Integer = 0
            Try
                If tbDir1.Text = "" Then
                    tbDir1.Text = pp(i)
                    i += 1
                End If
                If tbDir2.Text = "" Then
                    tbDir2.Text = pp(i)
                    i += 1
                End If
                If tbDir3.Text = "" Then
                    tbDir3.Text = pp(i)
                    i += 1
                End If
            Catch ex As Exception

            End Try
        End If
    End Sub
#End Region

#Region "Revit Variables and events"

    Private m_findfamHandler As findfamRequestHandler
    Private m_findfamExEvent As ExternalEvent
    ''' <summary>
    ''' The handler and event are kept so that later requests can reach Revit through the external
    ''' event; settings are loaded only after InitializeComponent has created the controls.
    ''' </summary>
    Public Sub New(ByVal exEvent As ExternalEvent, ByVal handler As findfamRequestHandler)
        InitializeComponent()
        HelpProvider1.HelpNamespace = Command.arHelpFile
        m_findfamHandler = handler
        m_findfamExEvent = exEvent
        setvars(False)
    End Sub
    ''' <summary>
    ''' The external event is disposed before settings are saved, so no request can be raised after
    ''' this point.
    ''' </summary>
    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        m_findfamExEvent.Dispose()
        m_findfamExEvent = Nothing
        m_findfamHandler = Nothing
        setvars(True)
    End Sub
    ''' <summary>
    ''' The request text is stored on the handler before Raise, because the handler reads it when
    ''' Revit runs the event.
    ''' </summary>
    Private Sub findfamMakeRequest(ByVal request As String)
        m_findfamHandler.findfamRequest.make(request)
        m_findfamExEvent.Raise()
        DozeOff()
    End Sub
    ''' <summary>
    ''' Only top-level controls are toggled. When disabling, cmdOK is turned back on, so it is the
    ''' one control left usable.
    ''' </summary>
    Private Sub findfamEnableCommands(ByVal status As Boolean)
        For Each ctrl As Control In Me.Controls
            ctrl.Enabled = status
        Next
        If status = False Then
            cmdOK.Enabled = True
        End If
    End Sub
    Private Sub DozeOff() 'Disable form while doing other jobs
        findfamEnableCommands(False)
    End Sub
    Public Sub WakeUp() 'Re-enable form from other stuff
        findfamEnableCommands(True)
    End Sub
#End Region

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        setvars(True)
        ' Request "4" is sent after saving; what it does is decided by the handler.
        findfamMakeRequest("4")

    End Sub

    ''' <summary>
    ''' The whole path is lowercased when the token is present, so the token matches in any case.
    ''' For example, "C:\Lib\%Project%\Fam" becomes "c:\lib\" plus the text derived from the current
    ''' project path, plus "\fam".
    ''' </summary>
    Private Function resolveProjectPath(ByVal pp As String) As String
        If pp.ToLower.Contains("%project%") Then
            pp = pp.ToLower.Replace("%project%", getFileNameOrPath(getRevitProjectPath(Nothing, False), True, False))
        End If
        Return pp
    End Function

    ''' <summary>
    ''' Empties the thumbnail list, sizes it from cbPixels and gives it to lvFind. Returns the
    ''' thumbnail size used.
    ''' </summary>
    Private Function resetThumbnailList() As Integer
        ' The combo box text is converted implicitly, so text that is not a number throws here.
        Dim pixels As Integer = cbPixels.Text
        ' The cap exists because a WinForms ImageList does not accept an image size above 256.
        If pixels > 256 Then pixels = 256
        ilistLvFindImages.ImageSize = New System.Drawing.Size(pixels, pixels)
        ilistLvFindImages.Images.Clear()
        lvFind.LargeImageList = ilistLvFindImages
        Return pixels
    End Function

    ''' <summary>
    ''' Runs the search over each checked folder slot and fills lvFind with thumbnails; the same
    ''' method runs when Enter is pressed in tbFind.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim pf As ProgressForm = Nothing
        ' Settings are saved first, so the search inputs are kept even if the search is aborted.
        setvars(True)
        lvFind.Items.Clear()
        Dim pixels As Integer = resetThumbnailList()
        lvFind.Items.Clear()
        ' Counts the images actually added. Because the image list was just cleared, each new
        ' item's ImageIndex equals this value.
        Dim imageKey As Integer = 0
        For Each dirInt As Integer In {1, 2, 3}
            Dim dir As String
            Select Case dirInt
                Case 1
                    If Not cbDir1.Checked Then Continue For
                    dir = tbDir1.Text
                Case 2
                    If Not cbDir2.Checked Then Continue For
                    dir = tbDir2.Text
                Case 3
                    If Not cbDir3.Checked Then Continue For
                    dir = tbDir3.Text
            End Select
            ' The %project% token is resolved for each slot before it is listed.
            dir = resolveProjectPath(dir)
            Dim f As String = tbFind.Text
            Dim fileMatch As String
            Dim folderMatch As String
            ' Text containing wildcards is used as typed; otherwise it is wrapped in stars. For
            ' example, "door" gives fileMatch "*door*.rfa" and folderMatch "*door*", while "d?or*"
            ' gives "d?or*.rfa" and "d?or*".
            If InStr(f, "*") > 0 Or InStr(f, "?") > 0 Then
                fileMatch = f
                folderMatch = f
                If Not f.ToLower.Contains(".rfa") Then
                    fileMatch &= ".rfa"
                End If
            Else
                fileMatch = "*" & f & "*.rfa"
                folderMatch = "*" & f & "*"
            End If
            fileMatch = fileMatch.ToLower
            ' Every file is listed, and name filtering happens in the loop below rather than in
            ' the listing.
            Dim fi As IO.FileInfo() = getFiles(dir, "*.*", True, False, Nothing)
            Dim finalList As Generic.List(Of IO.FileInfo) = New List(Of IO.FileInfo)
            If cbIncludeFolderNames.Checked Then
                ' Folders at any depth whose names match folderMatch are searched, and all their
                ' files go to finalList for the second pass.
                Dim dirs As String() = System.IO.Directory.GetDirectories(dir, folderMatch, System.IO.SearchOption.AllDirectories)
                If dirs.Count > 0 Then
                    For Each d As String In dirs
                        Dim fi2() As IO.FileInfo = getFiles(d, "*.*", True, True, Nothing)
                        If fi2 IsNot Nothing Then
                            For Each r As IO.FileInfo In fi2
                                finalList.Add(r)
                            Next
                        End If
                    Next
                End If
            End If
            ' A slot is skipped only when neither the file listing nor the folder-name search
            ' produced anything.
            If fi Is Nothing And finalList.Count = 0 Then Continue For
            stripWild(fileMatch)
            ' Holds full paths already added for this slot, so a file that matches both by name
            ' and by folder shows once. The list is rebuilt for each slot, so the same file can
            ' still appear under two slots.
            Dim fileList As New List(Of String)
            ' Pass 1 accepts any family file found in a matching folder, whatever its own name is.
            For pass = 0 To 1 'pass 0 = file name check, 1 = folder name check
                If pass = 1 Then fi = finalList.ToArray
                If fi Is Nothing Then Continue For
                ' A progress bar is shown only above 150 entries. The same test guards PerformStep
                ' and Close, so pf is used only when one was created.
                If fi.Count > 150 Then
                    pf = Utils.progressBar(fi.Count, "Generating Images", True)
                End If
                For Each fn As IO.FileInfo In fi
                    Dim fp As String = fn.FullName
                    If fi.Count > 150 Then
                        pf.pBar.PerformStep()
                    End If
                    Dim fe As String = fn.Extension.ToLower
                    If fe.Equals(".txt") Then Continue For
                    If fe.Equals(".rfa") Then
                        If pass = 0 Then
                            ' In Like, # matches one digit, so numbered copies such as
                            ' "Door.0001.rfa" are left out.
                            If fn.Name Like "*.####.rfa" Then Continue For
                            ' The name without its extension is compared with folderMatch, which
                            ' carries no ".rfa", so "Single Door.rfa" is tested as "Single Door"
                            ' against "*door*".
                            If Not compareStringsWild(fn.Name.Replace(fe, ""), folderMatch.Replace(fe, ""), True) Then Continue For
                        Else
                            If Not (fn.Name Like "*.rfa") Then
                                Debug.Print("Rejected: " & fn.Name)
                                Continue For
                            End If
                            If fn.Name Like "*.####.rfa" Then
                                Debug.Print("Rejected: " & fn.Name)
                                Continue For
                            End If
                        End If
                        ' The duplicate check comes before decoding, so a repeated path costs no
                        ' thumbnail work.
                        If fileList.Contains(fp) Then Continue For
                        fileList.Add(fp)
                        Dim Decoder = getBitMapSourceFromFile(fp, pixels)
                        Dim jpgfile As String
                        ' When JPG creation is off, every thumbnail reuses one scratch file in the
                        ' log folder, and that file is overwritten each time.
                        If cbCreateJPG.Checked Then
                            jpgfile = triml(fp, 4) & ".jpg"
                        Else
                            jpgfile = Command.arLogfolder & "tmpico.jpg"
                        End If
                        ' Guards against FileMode.Create truncating the family file itself if the
                        ' derived name equals it. It leaves the whole pass rather than just this
                        ' file.
                        If fp = jpgfile Then
                            Exit For
                        End If
                        Dim JpegStream As New IO.FileStream(jpgfile, IO.FileMode.Create)
                        Try
                        Dim encoder = New Windows.Media.Imaging.JpegBitmapEncoder With {
                    .FlipHorizontal = False,
                    .FlipVertical = False,
                    .QualityLevel = 100,
                    .Rotation = Windows.Media.Imaging.Rotation.Rotate0
                }
                        encoder.Frames.Add(Windows.Media.Imaging.BitmapFrame.Create(Decoder))
                        encoder.Save(JpegStream)

                        ' Column order is name, date, full path; getListViewSelectedItemsAsString
                        ' reads the path from SubItems(2) and the name from SubItems(0).
                        Dim lvi As ListViewItem = New ListViewItem(fn.Name, imageKey)
                        lvi.ImageIndex = imageKey
                        lvi.SubItems.Add(fn.LastWriteTime)
                        lvi.SubItems.Add(fp)
                        lvi.ImageIndex = imageKey
                        lvi.Name = fn.Name
                        lvFind.Items.AddRange(New ListViewItem() {lvi})
                        ' The image is read from the start of the still-open stream, so this must stay before
                        ' Close and Dispose.
                        JpegStream.Position = 0
                        ilistLvFindImages.Images.Add(Bitmap.FromStream(JpegStream))
                        Finally
                        JpegStream.Close()
                        JpegStream.Dispose()
                        End Try
                        ' Counts only files that were added, which keeps item and image indexes
                        ' aligned.
                        imageKey += 1
                        ' DoEvents lets the progress form repaint and lets Abort change. On abort,
                        ' results added so far stay and the flag is cleared for the next search.
                        Application.DoEvents()
                        If Abort Then
                            pf.Close()
                            Abort = False
                            Exit Sub
                        End If
                    End If
                Next
                If fi.Count > 150 Then
                    pf.Close()
                End If
            Next
        Next
        ' The message appears only when no thumbnail was added in any slot.
        If imageKey = 0 Then
            MsgBox("No files matching criteria found")
        End If
    End Sub

    Private Sub lvFind_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lvFind.ColumnClick
        ' A new column always starts ascending. The comparer gets True exactly when the order
        ' becomes descending.
        If e.Column = colsort Then
            If lvFind.Sorting = SortOrder.Ascending Then
                lvFind.ListViewItemSorter = New ListViewItemComparer(e.Column, True)
                lvFind.Sorting = SortOrder.Descending
            Else
                lvFind.ListViewItemSorter = New ListViewItemComparer(e.Column, False)
                lvFind.Sorting = SortOrder.Ascending
            End If
        Else
            lvFind.ListViewItemSorter = New ListViewItemComparer(e.Column, False)
            lvFind.Sorting = SortOrder.Ascending
            colsort = e.Column
        End If
    End Sub

    Private Sub FileBrowserForm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' The list keeps a fixed margin of 40 px in width and 266 px in height from the form's
        ' size.
        lvFind.Width = Me.Width - 40
        lvFind.Height = Me.Height - 266
    End Sub

    Private Sub lvFind_MouseDoubleClick(ByVal sender As Object, ByVal e As MouseEventArgs) Handles lvFind.MouseDoubleClick
        ' Request "1" is also sent by the Place menu item and the Load button below.
        findfamMakeRequest(getListViewSelectedItemsAsString(lvFind, "1"))
    End Sub

    Private Sub miPlace_Click(ByVal sender As Object, ByVal e As EventArgs) Handles miPlace.Click, cmdLoad.Click
        findfamMakeRequest(getListViewSelectedItemsAsString(lvFind, "1"))
    End Sub
    Private Sub miLocation_Click(ByVal sender As Object, ByVal e As EventArgs) Handles miLocation.Click, cmdExplore.Click
        findfamMakeRequest(getListViewSelectedItemsAsString(lvFind, "2"))
    End Sub
    Private Sub miOpen_Click(ByVal sender As Object, ByVal e As EventArgs) Handles miOpen.Click, cmdOpen.Click
        findfamMakeRequest(getListViewSelectedItemsAsString(lvFind, "3"))
    End Sub

    Private Sub lbViewType_SelectedIndexChanged_1(ByVal sender As Object, ByVal e As EventArgs) Handles lbViewType.SelectedIndexChanged
        ' Indexes 0 to 3 choose a view. Any other value, including -1 when nothing is selected,
        ' gives Tile. Details also sizes columns to their content.
        Select Case lbViewType.SelectedIndex
            Case 0
                lvFind.View = View.LargeIcon
            Case 1
                lvFind.View = View.SmallIcon
            Case 2
                lvFind.View = View.Details
                lvFind.AutoResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent)
            Case 3
                lvFind.View = View.List
            Case Else
                lvFind.View = View.Tile
        End Select
    End Sub

    Private Sub cmdSetRoot1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdSetRoot1.Click
        Dim fbdDLG As Windows.Forms.FolderBrowserDialog = New FolderBrowserDialog
        fbdDLG.Description = "Which directory do you want to use?"
        fbdDLG.SelectedPath = tbDir1.Text
        ' The text box changes only when the dialog is confirmed; the dialog opens at the current
        ' text.
        If fbdDLG.ShowDialog = DialogResult.OK Then
            console.writeline(fbdDLG.SelectedPath)
            tbDir1.Text = fbdDLG.SelectedPath
        End If
    End Sub
    Private Sub cmdSetRoot2_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdSetRoot2.Click
        Dim fbdDLG As Windows.Forms.FolderBrowserDialog = New FolderBrowserDialog
        fbdDLG.Description = "Which directory do you want to use?"
        fbdDLG.SelectedPath = tbDir2.Text
        If fbdDLG.ShowDialog = DialogResult.OK Then
            console.writeline(fbdDLG.SelectedPath)
            tbDir2.Text = fbdDLG.SelectedPath
        End If
    End Sub
    Private Sub cmdSetRoot3_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdSetRoot3.Click
        Dim fbdDLG As Windows.Forms.FolderBrowserDialog = New FolderBrowserDialog
        fbdDLG.Description = "Which directory do you want to use?"
        fbdDLG.SelectedPath = tbDir3.Text
        If fbdDLG.ShowDialog = DialogResult.OK Then
            console.writeline(fbdDLG.SelectedPath)
            tbDir3.Text = fbdDLG.SelectedPath
        End If
    End Sub

    Private Sub tbDir1_doubleclick(ByVal sender As Object, ByVal e As EventArgs) Handles tbDir1.MouseDoubleClick
        ' Request "5" carries the resolved folder after the "}" separator, the same separator used
        ' between command and items in the list requests.
        findfamMakeRequest("5" & "}" & resolveProjectPath(tbDir1.Text))
    End Sub
    Private Sub tbDir2_doubleclick(ByVal sender As Object, ByVal e As EventArgs) Handles tbDir2.MouseDoubleClick
        findfamMakeRequest("5" & "}" & resolveProjectPath(tbDir2.Text))
    End Sub
    Private Sub tbDir3_doubleclick(ByVal sender As Object, ByVal e As EventArgs) Handles tbDir3.MouseDoubleClick
        findfamMakeRequest("5" & "}" & resolveProjectPath(tbDir3.Text))
    End Sub

    ''' <summary>
    ''' Builds the command, then "}", then path "{" name "}" for each selected item, and trimEnd
    ''' drops the final "}". For example, cmd "1" with A and B selected gives
    ''' "1}C:\x\A.rfa{A.rfa}C:\x\B.rfa{B.rfa". With onlyFirst the trailing "}" stays, and with no
    ''' selection Nothing is returned and passed on as the request.
    ''' </summary>
    Private Function getListViewSelectedItemsAsString(ByVal lv As ListView, ByVal cmd As String, Optional ByVal onlyFirst As Boolean = False) As String
        Dim delim1 As String = "{"
        Dim delim2 As String = "}"
        Dim bSE As String = cmd & delim2
        If lv.SelectedItems.Count > 0 Then
            For i = 0 To lv.SelectedItems.Count - 1
                Dim r As ListViewItem = lv.SelectedItems.Item(i)
                bSE = bSE & r.SubItems(2).Text & delim1
                bSE = bSE & r.SubItems(0).Text & delim2
                If onlyFirst Then Return bSE
            Next
            bSE = ExtensionsModule.trimEnd(bSE, delim2)
            Return bSE
        End If
        Return Nothing
    End Function

    Private Sub tbFind_KeyPress(sender As Object, e As KeyPressEventArgs) Handles tbFind.KeyPress
        ' Enter starts the same search as the OK button, passing no sender or arguments.
        If e.KeyChar = vbCr OrElse e.KeyChar = vbCrLf OrElse e.KeyChar = vbLf Then
            Debug.Print("Return pressed")
            cmdOK_Click(Nothing, Nothing)
        End If
    End Sub
End Class
