Imports Autodesk.Revit.DB

''' <summary>
''' What the Export With Views dialogs (ExportWithViewsForm, ExportIMGOptionsForm) export: the
''' document, the format, the folder and file name, and the save dialog's title and filter.
''' </summary>
Public Class ExportData
    Public Property ActiveDocument As Document
    Public Property ExportFormat As ExportFormat
    Public Property Title As String
    Public Property ExportFolder As String
    Public Property ExportFileName As String
    Public Property Filter As String

    Public Sub New(doc As Document, format As ExportFormat)
        ActiveDocument = doc
        ExportFormat = format
        Title = "Export " & format.ToString
        ExportFolder = Utils.getFileNameOrPath(doc.PathName, True, False)
        ExportFileName = doc.Title
        ' The filter is in the save dialog's "label|pattern" form, so for example DWG gives "DWG
        ' files|*.dwg".
        Filter = format.ToString & " files|*." & format.ToString.ToLower
    End Sub

    Public ReadOnly Property ActiveViewName As String
        Get
            Return ActiveDocument.ActiveView.Name
        End Get
    End Property

    ''' <summary>
    ''' Exports with the format's options; False when the host refuses.
    ''' </summary>
    Public Overridable Function Export() As Boolean
        ' The base export does nothing and reports False; each format subclass below overrides it
        ' with the host's export call.
        Return False
    End Function
End Class

''' <summary>
''' The views chosen for an export.
''' </summary>
Public Class SelectViewsData
    Public Property SelectedViews As ViewSet = New ViewSet

    Public ReadOnly Property Contain3DView As Boolean
        Get
            ' Contain3DView is True if any selected view is a View3D, and False for an empty
            ' selection.
            For Each v As View In SelectedViews
                If TypeOf v Is View3D Then Return True
            Next
            Return False
        End Get
    End Property
End Class

''' <summary>
''' An export of the active view, or of the chosen views.
''' </summary>
Public Class ExportDataWithViews
    Inherits ExportData
    Public Property SelectViewsData As New SelectViewsData
    ''' <summary>
    ''' Because this defaults to True, only the active view is exported until a caller clears it,
    ''' and SelectedViews is ignored meanwhile.
    ''' </summary>
    Public Property CurrentViewOnly As Boolean = True

    Public Sub New(doc As Document, format As ExportFormat)
        MyBase.New(doc, format)
    End Sub

    ''' <summary>
    ''' Is3DView looks only at the active view, while Contain3DView looks at the chosen views, so
    ''' the two can differ.
    ''' </summary>
    Public ReadOnly Property Is3DView As Boolean
        Get
            Return TypeOf ActiveDocument.ActiveView Is View3D
        End Get
    End Property

    Protected Function viewsToExport() As ViewSet
        ' The shared SelectedViews set itself is returned, not a copy, so callers see later
        ' changes to the selection.
        If Not CurrentViewOnly Then Return SelectViewsData.SelectedViews
        Dim vs As New ViewSet
        vs.Insert(ActiveDocument.ActiveView)
        Return vs
    End Function

    ''' <summary>
    ''' The ids are built from viewsToExport, so they follow CurrentViewOnly in the same way, for
    ''' the host export overloads that take an id collection.
    ''' </summary>
    Protected Function viewIdsToExport() As ICollection(Of ElementId)
        Dim ids As New List(Of ElementId)
        For Each v As View In viewsToExport()
            ids.Add(v.Id)
        Next
        Return ids
    End Function
End Class

Public Class ExportDWGData
    Inherits ExportDataWithViews
    ''' <summary>
    ''' The options dialogs put this same object in a PropertyGrid, so edits there change what
    ''' Export later passes to the host.
    ''' </summary>
    Public Property ExportOptionsData As New DWGExportOptions

    Public Sub New(doc As Document)
        MyBase.New(doc, ExportFormat.DWG)
    End Sub

    Public Overrides Function Export() As Boolean
        ' The host's result is returned as it stands, so False means the host export did not
        ' succeed.
        Return ActiveDocument.Export(ExportFolder, ExportFileName, viewIdsToExport, ExportOptionsData)
    End Function
End Class

Public Class ExportDXFData
    Inherits ExportDataWithViews
    Public Property ExportOptionsData As New DXFExportOptions

    Public Sub New(doc As Document)
        MyBase.New(doc, ExportFormat.DXF)
    End Sub

    Public Overrides Function Export() As Boolean
        Return ActiveDocument.Export(ExportFolder, ExportFileName, viewIdsToExport, ExportOptionsData)
    End Function
End Class

Public Class ExportDGNData
    Inherits ExportDataWithViews
    Public Property ExportOptionsData As New DGNExportOptions

    Public Sub New(doc As Document)
        MyBase.New(doc, ExportFormat.DGN)
    End Sub

    Public Overrides Function Export() As Boolean
        Return ActiveDocument.Export(ExportFolder, ExportFileName, viewIdsToExport, ExportOptionsData)
    End Function
End Class

Public Class ExportDWFData
    Inherits ExportDataWithViews
    Public Property ExportOptionsData As New DWFExportOptions

    Public Sub New(doc As Document)
        MyBase.New(doc, ExportFormat.DWF)
    End Sub

    Public Overrides Function Export() As Boolean
        ' DWF passes the ViewSet itself rather than ids, because its export overload takes a
        ' ViewSet.
        Return ActiveDocument.Export(ExportFolder, ExportFileName, viewsToExport, ExportOptionsData)
    End Function
End Class
