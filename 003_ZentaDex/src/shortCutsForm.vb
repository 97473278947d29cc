Imports System.Xml.Linq

''' <summary>
''' Keyboard Shortcuts: shows the host's keyboard shortcuts file (its items' CommandName,
''' CommandId, Shortcuts and Paths), marks commands that share a key combination, sorts by
''' command or by shortcut, imports the shortcuts of another such file (by command id) and saves
''' the edited shortcuts back into the file.
''' </summary>
Public Class shortCutsForm
    Private ReadOnly xdoc As XDocument
    Private ReadOnly fileName As String
    Private items As New List(Of myKeyboardShortcutsClass)

    ''' <summary>
    ''' Asks for the shortcuts file; cancel is set when none is chosen or it can't be read.
    ''' </summary>
    Public Sub New(ByRef cancel As Boolean)
        InitializeComponent()
        fileName = Utils.browseForFile("KeyboardShortcuts.xml", "", "Select the keyboard shortcuts file", True, False, "XML", "xml")
        If String.IsNullOrWhiteSpace(fileName) OrElse Not IO.File.Exists(fileName) Then
            cancel = True
            Exit Sub
        End If
        Try
            xdoc = XDocument.Load(fileName)
        Catch ex As Exception
            MsgBox("Unable to read " & fileName & vbCrLf & ex.Message)
            cancel = True
            Exit Sub
        End Try
        items = readItems(xdoc)
        fillGrid()
    End Sub

    Private Shared Function readItems(x As XDocument) As List(Of myKeyboardShortcutsClass)
        Dim lst As New List(Of myKeyboardShortcutsClass)
        For Each el As XElement In x.Descendants.Where(Function(e) e.Attribute("CommandId") IsNot Nothing)
            lst.Add(New myKeyboardShortcutsClass With {
                .cmdName = If(el.Attribute("CommandName")?.Value, ""),
                .cmdID = el.Attribute("CommandId").Value,
                .Shortcuts = If(el.Attribute("Shortcuts")?.Value, ""),
                .Paths = If(el.Attribute("Paths")?.Value, "")})
        Next
        Return lst
    End Function

    ''' <summary>
    ''' Fills the grid; a command whose key combination another command also has is shown red.
    ''' </summary>
    Private Sub fillGrid()
        dgv.Rows.Clear()
        Dim sameKeys As New myKeyboardShortcutsEqualityComparerofShortCuts
        Dim sameCmd As New myKeyboardShortcutsEqualityComparerofcmdID
        For Each it As myKeyboardShortcutsClass In items
            Dim idx As Integer = dgv.Rows.Add(it.cmdName, it.Shortcuts, it.Paths, it.cmdID)
            If it.Shortcuts <> "" AndAlso items.Any(Function(o) Not sameCmd.Equals(o, it) AndAlso o.Shortcuts <> "" AndAlso sameKeys.Equals(o, it)) Then
                dgv.Rows(idx).DefaultCellStyle.BackColor = System.Drawing.Color.LightCoral
            End If
        Next
    End Sub

    ''' <summary>
    ''' Takes edits of the Shortcuts column back into the items.
    ''' </summary>
    Private Sub readGrid()
        For Each r As System.Windows.Forms.DataGridViewRow In dgv.Rows
            Dim id As String = myValue(r.Cells(3))
            Dim it As myKeyboardShortcutsClass = items.FirstOrDefault(Function(i) i.cmdID = id)
            If it IsNot Nothing Then it.Shortcuts = myValue(r.Cells(1))
        Next
    End Sub

    Private Sub cmdSortCommand_Click(sender As Object, e As EventArgs) Handles cmdSortCommand.Click
        readGrid()
        items.Sort(New myKeyboardShortcutsComparerofcmdID)
        fillGrid()
    End Sub

    Private Sub cmdSortShortcut_Click(sender As Object, e As EventArgs) Handles cmdSortShortcut.Click
        readGrid()
        items.Sort(New myKeyboardShortcutsComparerofShortCuts)
        fillGrid()
    End Sub

    ''' <summary>
    ''' The commands of the other file take its shortcuts; commands only it has are added.
    ''' </summary>
    Private Sub cmdImport_Click(sender As Object, e As EventArgs) Handles cmdImport.Click
        Dim other As String = Utils.browseForFile("", "", "Select the keyboard shortcuts file to import", True, False, "XML", "xml")
        If String.IsNullOrWhiteSpace(other) OrElse Not IO.File.Exists(other) Then Exit Sub
        readGrid()
        Dim sameCmd As New myKeyboardShortcutsEqualityComparerofcmdID
        For Each imp As myKeyboardShortcutsClass In readItems(XDocument.Load(other))
            Dim it As myKeyboardShortcutsClass = items.FirstOrDefault(Function(i) sameCmd.Equals(i, imp))
            If it Is Nothing Then
                items.Add(imp)
            ElseIf imp.Shortcuts <> "" Then
                it.Shortcuts = imp.Shortcuts
            End If
        Next
        fillGrid()
    End Sub

    Private Sub cmdSave_Click(sender As Object, e As EventArgs) Handles cmdSave.Click
        readGrid()
        Dim first As XElement = xdoc.Descendants.FirstOrDefault(Function(el) el.Attribute("CommandId") IsNot Nothing)
        For Each it As myKeyboardShortcutsClass In items
            Dim id As String = it.cmdID
            Dim el As XElement = xdoc.Descendants.FirstOrDefault(Function(x) x.Attribute("CommandId") IsNot Nothing AndAlso x.Attribute("CommandId").Value = id)
            If el Is Nothing AndAlso first IsNot Nothing Then
                el = New XElement(first.Name, New XAttribute("CommandName", it.cmdName), New XAttribute("CommandId", it.cmdID))
                If it.Paths <> "" Then el.SetAttributeValue("Paths", it.Paths)
                first.Parent.Add(el)
            End If
            If el IsNot Nothing Then el.SetAttributeValue("Shortcuts", If(it.Shortcuts = "", Nothing, it.Shortcuts))
        Next
        Try
            xdoc.Save(fileName)
            MsgBox("Saved " & fileName)
        Catch ex As Exception
            MsgBox("Unable to save " & fileName & vbCrLf & ex.Message)
        End Try
        fillGrid()
    End Sub
End Class
