Imports Autodesk.Revit.DB

''' <summary>
''' The option dialogs of the Export With Views formats: each lists the format's export options
''' for editing, and they apply as they are changed.
''' </summary>
Public Class ExportDWGOptionsForm
    Inherits System.Windows.Forms.Form
    Public Sub New(options As DWGExportOptions, is3D As Boolean)
        ExportDXFOptionsForm.buildOptionsForm(Me, options, "DWG Export Options" & If(is3D, " (3D)", ""))
    End Sub
End Class

Public Class ExportDXFOptionsForm
    Inherits System.Windows.Forms.Form
    Public Sub New(options As DXFExportOptions, is3D As Boolean)
        buildOptionsForm(Me, options, "DXF Export Options" & If(is3D, " (3D)", ""))
    End Sub

    ''' <summary>
    ''' Lays out an options dialog: a grid of the options object's properties and an OK button.
    ''' </summary>
    Friend Shared Sub buildOptionsForm(frm As System.Windows.Forms.Form, options As Object, title As String)
        Dim grid As New System.Windows.Forms.PropertyGrid With {.Dock = System.Windows.Forms.DockStyle.Fill, .SelectedObject = options}
        Dim ok As New System.Windows.Forms.Button With {.Text = "OK", .Dock = System.Windows.Forms.DockStyle.Bottom, .DialogResult = System.Windows.Forms.DialogResult.OK}
        frm.Controls.Add(grid)
        frm.Controls.Add(ok)
        frm.AcceptButton = ok
        frm.Text = title
        frm.ClientSize = New System.Drawing.Size(400, 450)
        frm.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
    End Sub
End Class

Public Class ExportDGNOptionsForm
    Inherits System.Windows.Forms.Form
    Public Sub New(data As ExportDGNData)
        ExportDXFOptionsForm.buildOptionsForm(Me, data.ExportOptionsData, "DGN Export Options")
    End Sub
End Class

Public Class ExportDWFOptionForm
    Inherits System.Windows.Forms.Form
    Public Sub New(data As ExportDWFData)
        ExportDXFOptionsForm.buildOptionsForm(Me, data.ExportOptionsData, "DWF Export Options")
    End Sub
End Class
