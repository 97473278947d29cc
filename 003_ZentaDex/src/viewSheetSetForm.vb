Imports Autodesk.Revit.DB

''' <summary>
''' Chooses the sheets (and, when shown, the views) to export: a saved view/sheet set picks its
''' views, and OK makes the chosen ones the in-session set of the print manager's view sheet
''' setting, which Command.returnViews hands back.
''' </summary>
Public Class viewSheetSetForm
    Inherits System.Windows.Forms.Form
    Friend WithEvents dgv As New System.Windows.Forms.DataGridView With {.Dock = System.Windows.Forms.DockStyle.Fill, .AllowUserToAddRows = False,
        .AllowUserToDeleteRows = False, .ReadOnly = True, .SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect}
    Friend WithEvents showViewsCheckBox As New System.Windows.Forms.CheckBox With {.Text = "Show views", .AutoSize = True, .Dock = System.Windows.Forms.DockStyle.Left}
    Friend WithEvents viewSheetSetNameComboBox As New System.Windows.Forms.ComboBox With {.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList,
        .Dock = System.Windows.Forms.DockStyle.Fill}
    Friend WithEvents cmdOK As New System.Windows.Forms.Button With {.Text = "OK", .Dock = System.Windows.Forms.DockStyle.Right}
    Private ReadOnly m_sheets As ViewSheets
    Private ReadOnly m_doc As Document = MYactiveDoc.doc

    Public Sub New(sheets As ViewSheets, showViews As Boolean)
        m_sheets = sheets
        ' Command.returnViews is set here, when the form is built, so it holds these sheets even
        ' if the form is later closed without OK.
        Command.returnViews = sheets
        Dim top As New System.Windows.Forms.Panel With {.Dock = System.Windows.Forms.DockStyle.Top, .Height = 26}
        top.Controls.Add(viewSheetSetNameComboBox)
        top.Controls.Add(showViewsCheckBox)
        top.Controls.Add(cmdOK)
        Controls.Add(dgv)
        Controls.Add(top)
        Text = "View/Sheet Set"
        ClientSize = New System.Drawing.Size(520, 480)
        dgv.Columns.Add("colID", "ID")
        dgv.Columns.Add("colName", "Name")
        dgv.Columns.Add("colType", "View Type")
        dgv.Columns(0).Visible = False
        viewSheetSetNameComboBox.Items.Add(ConstData.InSessionName)
        For Each n As String In Utils.getSheetSetNames(m_doc)
            viewSheetSetNameComboBox.Items.Add(n)
        Next
        ' When showViews is True, this change runs fillGrid through the CheckedChanged handler, so
        ' the grid can be filled twice; Rows.Clear keeps that from duplicating rows.
        showViewsCheckBox.Checked = showViews
        fillGrid()
    End Sub

    Private Sub fillGrid()
        ' Clearing also drops any current selection, so ticking or unticking Show views loses the
        ' rows chosen so far.
        dgv.Rows.Clear()
        For Each v As View In New FilteredElementCollector(m_doc).OfClass(GetType(View)).Cast(Of View)
            ' Templates and views that can't be printed are never listed, and views other than
            ' sheets are listed only while Show views is ticked.
            If v.IsTemplate OrElse Not v.CanBePrinted Then Continue For
            If Not showViewsCheckBox.Checked AndAlso Not TypeOf v Is ViewSheet Then Continue For
            ' Sheets show their number before the name, so sheet A101 named Plan appears as "A101
            ' - Plan".
            Dim nm As String = If(TypeOf v Is ViewSheet, DirectCast(v, ViewSheet).SheetNumber & " - " & v.Name, v.Name)
            ' The hidden first column keeps the element id as text; the set picker and OK read it
            ' back to match rows to views.
            dgv.Rows.Add(v.Id.IntegerValue.ToString, nm, v.ViewType.ToString)
        Next
    End Sub

    Private Sub showViewsCheckBox_CheckedChanged(sender As Object, e As EventArgs) Handles showViewsCheckBox.CheckedChanged
        fillGrid()
    End Sub

    Private Sub viewSheetSetNameComboBox_SelectedIndexChanged(sender As Object, e As EventArgs) Handles viewSheetSetNameComboBox.SelectedIndexChanged
        Dim vss As IViewSheetSet = Utils.getViewSheetSetByName(viewSheetSetNameComboBox.Text, m_doc)
        ' If no set has the chosen name, nothing is returned and the current selection stays as it
        ' is.
        If vss Is Nothing Then Exit Sub
        Dim ids As New List(Of Integer)
        For Each v As View In vss.Views
            ids.Add(v.Id.IntegerValue)
        Next
        For Each r As System.Windows.Forms.DataGridViewRow In dgv.Rows
            ' Each row is set or cleared, so rows outside the set lose their selection; a set view
            ' whose row isn't listed can't be selected.
            r.Selected = ids.Contains(CInt(myValue(r.Cells(0))))
        Next
    End Sub

    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        Dim vs As New ViewSet
        ' If no rows are selected, the in-session set gets an empty view set.
        For Each r As System.Windows.Forms.DataGridViewRow In dgv.SelectedRows
            vs.Insert(CType(m_doc.GetElement(New ElementId(CInt(myValue(r.Cells(0))))), View))
        Next
        m_sheets.viewSheetSetting.InSession.Views = vs
        ' The chosen views are stored in the in-session set first, and that set is then made
        ' current, so the print manager's setting uses them.
        m_sheets.viewSheetSetting.CurrentViewSheetSet = m_sheets.viewSheetSetting.InSession
        DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub
End Class
