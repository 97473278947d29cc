''' <summary>
''' Shows the favourites list for the active document in lvFind and reports the user's chosen action
''' through the public cMenuItem code, then closes with DialogResult.OK. setvars(False) reads the
''' file, fills the list and calls getsetForm; it runs in the constructor and again on Shown.
''' FormClosing calls setvars(True), which skips the file and only calls getsetForm. ResizeBegin
''' records the form, list and column sizes that ResizeEnd uses to scale them.
''' </summary>
Public Class FavFileMultipicklist
	Public Sub setvars(mode As Boolean)
		If mode = False Then
			Dim infoFileLines As String = textFileRead(favfilename(MYactiveDoc.doc), True)
			' Strips surrounding whitespace, such as a trailing newline, before the text is split;
			' null or blank text is passed on unchanged.
			If Not String.IsNullOrWhiteSpace(infoFileLines) Then infoFileLines = infoFileLines.Trim
			' Lines become rows and "|"-separated fields become columns.
			Dim ar As String(,) = stringToArray(infoFileLines, False, vbNewLine, "|", -1, -1)
			ListViewStuffer(ar, lvFind, False, False)
		End If
		getsetForm(Me, mode, setFormLocationType.resizeFormAndControls, True, False, False, "", False, Nothing)
	End Sub
	Public Sub New()
		' This call is required by the designer.
		InitializeComponent()
		HelpProvider1.HelpNamespace = Command.arHelpFile
		setvars(False)
	End Sub

#Region "Variables"
	Public c0W As Integer
	Public c1W As Integer
	Public c2W As Integer
	Public cMenuItem As Integer
	''' <summary>
	''' These are set during construction, before InitializeComponent runs; ResizeBegin overwrites
	''' them before ResizeEnd reads them.
	''' </summary>
	Public fWidth As Integer = Me.Width
	Public fHeight As Integer = Me.Height
	Public lWidth As Integer
	Public lheight As Integer

	Public colSort As Integer = -1

#End Region

	Private Sub lvFind_ColumnClick(sender As Object, e As ColumnClickEventArgs) Handles lvFind.ColumnClick
		' Sort by the clicked column.
		lvFind.ListViewItemSorter = New ListViewItemComparer(e.Column, False)
		lvFind.Sort()
	End Sub

	Private Sub FavFileMultipicklist_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
		setvars(True)
	End Sub

	Private Sub multipicklist_ResizeBegin(sender As Object, e As EventArgs) Handles Me.ResizeBegin
		fWidth = Me.Width
		fHeight = Me.Height
		lWidth = lvFind.Width
		lheight = lvFind.Height
		c0W = lvFind.Columns.Item(0).Width
		c1W = lvFind.Columns.Item(1).Width
		c2W = lvFind.Columns.Item(2).Width
	End Sub
	Private Sub multipicklist_ResizeEnd(sender As Object, e As EventArgs) Handles Me.ResizeEnd
		Dim heightDif As Integer = Me.Height - fHeight
		Dim widthdif As Integer = Me.Width - fWidth
		Dim newlWidth As Integer = lWidth + widthdif
		lvFind.Height = lheight + heightDif
		lvFind.Width = newlWidth
		' Columns keep their share of the list width: a 400-wide list grown by 100 gives a ratio
		' of 1.25, so a 120-wide column becomes 150.
		Dim stretchRatio As Double = newlWidth / lWidth
		lvFind.Columns(0).Width = CInt(c0W * stretchRatio)
		lvFind.Columns(1).Width = CInt(c1W * stretchRatio)
		lvFind.Columns(2).Width = CInt(c2W * stretchRatio)
	End Sub


#Region "Context menu"
	Private Sub miPlace_Click(sender As Object, e As EventArgs) Handles miRemove.Click, cmdRemove.Click
		cMenuItem = 1
		' When the form is shown with ShowDialog, setting DialogResult closes it; the codes used
		' are 1, 3, 4 and 5.
		DialogResult = System.Windows.Forms.DialogResult.OK
	End Sub
	Private Sub miView_Click(sender As Object, e As EventArgs) Handles miProcess.Click, cmdProcess.Click, lvFind.MouseDoubleClick
		cMenuItem = 3
		DialogResult = System.Windows.Forms.DialogResult.OK
	End Sub

	Private Sub FavFileMultipicklist_Shown(sender As Object, e As EventArgs) Handles Me.Shown
		setvars(False)
	End Sub

	Private Sub cmdAddCurView_Click(sender As Object, e As EventArgs) Handles cmdAddCurView.Click, miActView.Click
		cMenuItem = 4
		DialogResult = System.Windows.Forms.DialogResult.OK
	End Sub

	Private Sub cmdAddItem_Click(sender As Object, e As EventArgs) Handles cmdAddItem.Click, miAddItem.Click
		cMenuItem = 5
		DialogResult = System.Windows.Forms.DialogResult.OK
	End Sub
#End Region

End Class
