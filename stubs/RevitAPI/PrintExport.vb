' Plain stand-in for the host API's printing and exporting (PrintManager, PrintSetup, PrintSetting, PrintParameters,
' PaperSize, ViewSheetSetting, ViewSheetSet, the export options, ExportPDFSettings, Document.Export/ExportImage,
' ExporterIFCUtils), written from the plug-in's calls.
' Printing has no plain meaning here. The exports to the host's formats (PDF, DWG, DXF, DGN, DWF, FBX, SAT, IFC,
' Navisworks, gbXML) only write one file a call where the host writes it (folder, name, the format's extension; for
' a set of views one file a view, "name-kind-view"; a PDF a view named by its naming rule), in plain text naming the
' document and the views, and answer True: nothing of the formats is rebuilt. An image export writes a blank white
' image of PixelSize pixels square, in the options' file type, to FilePath (a set of views: "FilePath - kind - view").
' No printer driver is installed, so there are no paper sizes. The print manager's settings are kept in the Document line's bag: print.range (i),
' print.printer (s), print.tofile (b), print.tofilename (s), print.combined (b), print.copies (i), print.papersize
' (s), print.setting (e: the current named print setting), print.viewsheetset (e: the current view/sheet set),
' print.insession (E: the in-session views). Named print settings (PrintSetting: papersize (s)), view/sheet sets
' (ViewSheetSet: views (E)) and PDF export setups (ExportPDFSettings: rules (i), rule.<n>.param (s: BuiltInParameter
' name or id), rule.<n>.prefix/.suffix/.separator/.sample (s)) are elements. The predefined DWG and DXF export
' setups are named in the Document line's bag: dwgsetups, dxfsetups (s: one name a line).
Namespace Autodesk.Revit.DB

    Partial Public Class Document
        Public ReadOnly Property PrintManager As PrintManager
            Get
                Return New PrintManager(Me)
            End Get
        End Property

        Public Function GetPrintSettingIds() As ICollection(Of ElementId)
            Return Elements.OfType(Of PrintSetting)().Select(Function(s) s.Id).ToList()
        End Function

        Public Function Export(folder As String, name As String, options As NavisworksExportOptions) As Boolean
            Return WriteExport(folder, name, ".nwc", {})
        End Function

        Public Function Export(folder As String, name As String, options As GBXMLExportOptions) As Boolean
            Return WriteExport(folder, name, ".xml", {})
        End Function

        Public Function Export(folder As String, name As String, options As IFCExportOptions) As Boolean
            Return WriteExport(folder, name, ".ifc", {})
        End Function

        ' One file a view, named by the options' naming rule (else as a set's files are named).
        Public Function Export(folder As String, viewIds As IList(Of ElementId), options As PDFExportOptions) As Boolean
            For Each v In viewIds.Select(Function(id) DirectCast(GetElement(id), View))
                Dim rule = options.NamingRule
                Dim n = String.Concat(rule.Select(Function(r, i) r.Prefix & ParamText(New ParameterValueProvider(r.ParamId).Find(v)) & r.Suffix & If(i < rule.Count - 1, r.Separator, "")))
                WriteExport(folder, If(n = "", Title & "-" & KindAndName(v, "-"), n), ".pdf", {v})
            Next
            Return True
        End Function

        Public Function Export(folder As String, name As String, viewIds As ICollection(Of ElementId), options As DWGExportOptions) As Boolean
            Return WriteViews(folder, name, ".dwg", ViewsOf(viewIds))
        End Function

        Public Function Export(folder As String, name As String, viewIds As ICollection(Of ElementId), options As DXFExportOptions) As Boolean
            Return WriteViews(folder, name, ".dxf", ViewsOf(viewIds))
        End Function

        Public Function Export(folder As String, name As String, viewIds As ICollection(Of ElementId), options As DGNExportOptions) As Boolean
            Return WriteViews(folder, name, ".dgn", ViewsOf(viewIds))
        End Function

        Public Function Export(folder As String, name As String, viewIds As ICollection(Of ElementId), options As SATExportOptions) As Boolean
            Return WriteViews(folder, name, ".sat", ViewsOf(viewIds))
        End Function

        Public Function Export(folder As String, name As String, views As ViewSet, options As DWFExportOptions) As Boolean
            Return WriteViews(folder, name, ".dwf", views.ToList())
        End Function

        Public Function Export(folder As String, name As String, views As ViewSet, options As FBXExportOptions) As Boolean
            Return WriteViews(folder, name, ".fbx", views.ToList())
        End Function

        ' A blank image of the asked size (PixelSize square), in the file type of the options: the active view to
        ' FilePath, or each of a set of views to "FilePath - kind - view".
        Public Sub ExportImage(options As ImageExportOptions)
            Dim type = options.HLRandWFViewsFileType
            Dim ext = {".bmp", ".jpg", ".jpg", ".jpg", ".png", ".tga", ".tif"}(CInt(type))
            Dim path = If(options.FilePath.EndsWith(ext, StringComparison.OrdinalIgnoreCase), options.FilePath.Substring(0, options.FilePath.Length - 4), options.FilePath)
            Dim files = If(options.ExportRange = ExportRange.SetOfViews, ViewsOf(options.ViewIds).Select(Function(v) path & " - " & KindAndName(v, " - ") & ext).ToList(), {path & ext}.ToList())
            Dim size = options.PixelSize
            For Each f In files
                If type = ImageFileType.TARGA Then
                    ' An uncompressed 24-bit TARGA: its 18-byte header, then white pixels.
                    Dim tga = Enumerable.Repeat(CByte(255), 18 + size * size * 3).ToArray()
                    Array.Clear(tga, 0, 18)
                    tga(2) = 2 : tga(12) = CByte(size And 255) : tga(13) = CByte(size >> 8) : tga(14) = tga(12) : tga(15) = tga(13) : tga(16) = 24
                    IO.File.WriteAllBytes(f, tga)
                    Continue For
                End If
                ' Saved through a stream, so that the file is written as the other exports are (a backslash path included).
                Using bmp As New Drawing.Bitmap(size, size), g = Drawing.Graphics.FromImage(bmp), m As New IO.MemoryStream()
                    g.Clear(Drawing.Color.White)
                    bmp.Save(m, {Drawing.Imaging.ImageFormat.Bmp, Drawing.Imaging.ImageFormat.Jpeg, Drawing.Imaging.ImageFormat.Jpeg, Drawing.Imaging.ImageFormat.Jpeg,
                             Drawing.Imaging.ImageFormat.Png, Nothing, Drawing.Imaging.ImageFormat.Tiff}(CInt(type)))
                    IO.File.WriteAllBytes(f, m.ToArray())
                End Using
            Next
        End Sub

        Private Shared Function ParamText(p As Parameter) As String
            Return If(p Is Nothing, "", If(If(p.StorageType = StorageType.String, p.AsString(), p.AsValueString()), ""))
        End Function

        Private Function ViewsOf(ids As IEnumerable(Of ElementId)) As List(Of View)
            Return ids.Select(Function(id) TryCast(GetElement(id), View)).Where(Function(v) v IsNot Nothing).ToList()
        End Function

        ' A view as the host names its file in a set: "Sheet - number - name", or its kind and name.
        Private Shared Function KindAndName(v As View, separator As String) As String
            If TypeOf v Is ViewSheet Then Return "Sheet - " & DirectCast(v, ViewSheet).SheetNumber & " - " & v.Name
            Return v.ViewType.ToString() & separator & v.Name
        End Function

        ' One file for one view, else one a view named "name-kind-view"; no name: the document's title.
        Private Function WriteViews(folder As String, name As String, ext As String, views As List(Of View)) As Boolean
            If name = "" Then name = Title
            If views.Count < 2 Then Return WriteExport(folder, name, ext, views)
            For Each v In views
                WriteExport(folder, name & "-" & KindAndName(v, "-"), ext, {v})
            Next
            Return True
        End Function

        ' The file folder\name with the format's extension, in plain text naming the document and the views.
        Private Function WriteExport(folder As String, name As String, ext As String, views As IEnumerable(Of View)) As Boolean
            If Not name.EndsWith(ext, StringComparison.OrdinalIgnoreCase) Then name &= ext
            IO.File.WriteAllLines(IO.Path.Combine(folder, name), {ext.Substring(1).ToUpperInvariant() & " export (stand-in: no drawing data) of " & Title}.Concat(views.Select(Function(v) "View " & v.Title)))
            Return True
        End Function

        ' The named export setups listed in the bag.
        Friend Function SetupNames(key As String) As List(Of String)
            Return If(TryCast(GetProp(key), String), "").Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).ToList()
        End Function
    End Class

    ' View sets kept as lists of view ids.
    Friend Module ViewSets
        Friend Function ToViewSet(doc As Document, ids As IEnumerable(Of ElementId)) As ViewSet
            Dim s As New ViewSet()
            s.Items.AddRange(ids.Select(Function(id) TryCast(doc.GetElement(id), View)).Where(Function(x) x IsNot Nothing))
            Return s
        End Function

        Friend Function IdsOf(views As ViewSet) As List(Of ElementId)
            Return If(views Is Nothing, New List(Of ElementId), views.Select(Function(v) v.Id).ToList())
        End Function
    End Module

    ' ---- printing ----

    Partial Public Class PrintManager
        Private ReadOnly doc As Document

        Friend Sub New(doc As Document)
            Me.doc = doc
        End Sub

        Private Function Prop(Of T)(key As String, fallback As T) As T
            Dim v = doc.GetProp("print." & key)
            Return If(TypeOf v Is T, DirectCast(v, T), fallback)
        End Function

        Public Property PrintRange As PrintRange
            Get
                Return CType(Prop(Of Integer)("range", 0), PrintRange)
            End Get
            Set(value As PrintRange)
                doc.SetProp("print.range", CInt(value))
            End Set
        End Property

        Public ReadOnly Property PrinterName As String
            Get
                Return Prop(Of String)("printer", "")
            End Get
        End Property

        Public Sub SelectNewPrintDriver(printerName As String)
            doc.SetProp("print.printer", printerName)
        End Sub

        ' The settings are kept as they are set.
        Public Sub Apply()
        End Sub

        Public Function SubmitPrint() As Boolean
            Return False
        End Function

        Public ReadOnly Property IsVirtual As Boolean
            Get
                Return False
            End Get
        End Property

        Public Property PrintToFile As Boolean
            Get
                Return Prop(Of Boolean)("tofile", False)
            End Get
            Set(value As Boolean)
                doc.SetProp("print.tofile", value)
            End Set
        End Property

        Public Property PrintToFileName As String
            Get
                Return Prop(Of String)("tofilename", "")
            End Get
            Set(value As String)
                doc.SetProp("print.tofilename", value)
            End Set
        End Property

        Public Property CombinedFile As Boolean
            Get
                Return Prop(Of Boolean)("combined", False)
            End Get
            Set(value As Boolean)
                doc.SetProp("print.combined", value)
            End Set
        End Property

        Public Property CopyNumber As Integer
            Get
                Return Prop(Of Integer)("copies", 1)
            End Get
            Set(value As Integer)
                doc.SetProp("print.copies", value)
            End Set
        End Property

        Public ReadOnly Property PaperSizes As PaperSizeSet
            Get
                Return New PaperSizeSet()
            End Get
        End Property

        Public ReadOnly Property PrintSetup As PrintSetup
            Get
                Return New PrintSetup(doc)
            End Get
        End Property

        Public ReadOnly Property ViewSheetSetting As ViewSheetSetting
            Get
                Return New ViewSheetSetting(doc)
            End Get
        End Property
    End Class

    Partial Public Class PaperSize
        Public ReadOnly Property Name As String

        Friend Sub New(name As String)
            Me.Name = name
        End Sub
    End Class

    Public Class PaperSizeSet : Inherits ItemSet(Of PaperSize)
    End Class

    Public Class PrintParameters
        Private ReadOnly paperName As String

        Friend Sub New(paperName As String)
            Me.paperName = paperName
        End Sub

        Public ReadOnly Property PaperSize As PaperSize
            Get
                Return If(paperName = "", Nothing, New PaperSize(paperName))
            End Get
        End Property
    End Class

    Public Interface IPrintSetting
        ReadOnly Property PrintParameters As PrintParameters
    End Interface

    Public Class PrintSetting : Inherits Element
        Implements IPrintSetting

        Friend Sub New()
        End Sub

        Public ReadOnly Property PrintParameters As PrintParameters Implements IPrintSetting.PrintParameters
            Get
                Return New PrintParameters(GetProp(Of String)("papersize", ""))
            End Get
        End Property
    End Class

    Public Class InSessionPrintSetting
        Implements IPrintSetting
        Private ReadOnly doc As Document

        Friend Sub New(doc As Document)
            Me.doc = doc
        End Sub

        Public ReadOnly Property PrintParameters As PrintParameters Implements IPrintSetting.PrintParameters
            Get
                Return New PrintParameters(If(TryCast(doc.GetProp("print.papersize"), String), ""))
            End Get
        End Property
    End Class

    Public Class PrintSetup
        Private ReadOnly doc As Document

        Friend Sub New(doc As Document)
            Me.doc = doc
        End Sub

        Public ReadOnly Property InSession As InSessionPrintSetting
            Get
                Return New InSessionPrintSetting(doc)
            End Get
        End Property

        ' A named print setting, or the in-session one.
        Public Property CurrentPrintSetting As IPrintSetting
            Get
                Return If(TryCast(doc.GetElement(TryCast(doc.GetProp("print.setting"), ElementId)), PrintSetting), CType(InSession, IPrintSetting))
            End Get
            Set(value As IPrintSetting)
                doc.SetProp("print.setting", If(TypeOf value Is PrintSetting, DirectCast(value, PrintSetting).Id, Nothing))
            End Set
        End Property

        ' The current settings become a new named print setting, which is then the current one.
        Public Function SaveAs(newName As String) As Boolean
            Dim paper = CurrentPrintSetting.PrintParameters.PaperSize
            Dim s = doc.AddElement(New PrintSetting() With {.ElementName = newName})
            If paper IsNot Nothing Then s.SetProp("papersize", paper.Name)
            CurrentPrintSetting = s
            Return True
        End Function

        ' A named setting keeps its values as they are set; the in-session one has no name to save under.
        Public Function Save() As Boolean
            Return TypeOf CurrentPrintSetting Is PrintSetting
        End Function
    End Class

    Partial Public Class ViewSheetSetting
        Private ReadOnly doc As Document

        Friend Sub New(doc As Document)
            Me.doc = doc
        End Sub

        Public ReadOnly Property InSession As InSessionViewSheetSet
            Get
                Return New InSessionViewSheetSet(doc)
            End Get
        End Property

        ' A view/sheet set element, or the in-session set.
        Public Property CurrentViewSheetSet As IViewSheetSet
            Get
                Return If(TryCast(doc.GetElement(TryCast(doc.GetProp("print.viewsheetset"), ElementId)), ViewSheetSet), CType(InSession, IViewSheetSet))
            End Get
            Set(value As IViewSheetSet)
                doc.SetProp("print.viewsheetset", If(TypeOf value Is ViewSheetSet, DirectCast(value, ViewSheetSet).Id, Nothing))
            End Set
        End Property

        Public ReadOnly Property AvailableViews As ViewSet
            Get
                Return ToViewSet(doc, doc.Elements.OfType(Of View)().Select(Function(v) v.Id))
            End Get
        End Property
    End Class

    Public Class InSessionViewSheetSet
        Implements IViewSheetSet
        Private ReadOnly doc As Document

        Friend Sub New(doc As Document)
            Me.doc = doc
        End Sub

        Public Property Views As ViewSet Implements IViewSheetSet.Views
            Get
                Return ToViewSet(doc, doc.IdList("print.insession"))
            End Get
            Set(value As ViewSet)
                doc.SetProp("print.insession", IdsOf(value))
            End Set
        End Property
    End Class

    Partial Public Class ViewSheetSet
        Implements IViewSheetSet

        Public Property Views As ViewSet Implements IViewSheetSet.Views
            Get
                Return ToViewSet(Doc, IdList("views"))
            End Get
            Set(value As ViewSet)
                SetProp("views", IdsOf(value))
            End Set
        End Property
    End Class

    ' ---- export options ----

    Partial Public Class ImageExportOptions
        Public Property ExportRange As ExportRange
        Public Property FilePath As String = ""
        Public Property FitDirection As FitDirectionType
        Public Property HLRandWFViewsFileType As ImageFileType = ImageFileType.JPEGMedium
        Public Property ShadowViewsFileType As ImageFileType = ImageFileType.JPEGMedium
        Public Property ImageResolution As ImageResolution
        Public Property PixelSize As Integer
        Public Property ViewName As String = ""
        Public Property Zoom As Integer
        Public Property ZoomType As ZoomFitType
        Friend ViewIds As New List(Of ElementId)

        Public Sub SetViewsAndSheets(viewIds As IList(Of ElementId))
            Me.ViewIds = viewIds.ToList()
        End Sub
    End Class

    Partial Public Class DWGExportOptions
        Public Property ACAPreference As ACAObjectPreference
        Public Property LayerMapping As String = ""
        Public Property LineScaling As LineScaling
        Public Property MergedViews As Boolean
        Public Property PropOverrides As PropOverrideMode
        Public Property SharedCoords As Boolean
        Public Property TargetUnit As ExportUnit

        Public Shared Function GetPredefinedSetupNames(document As Document) As IList(Of String)
            Return document.SetupNames("dwgsetups")
        End Function

        ' The options of a predefined setup (as they start), or Nothing when the document has none of that name.
        Public Shared Function GetPredefinedOptions(document As Document, setupName As String) As DWGExportOptions
            Return If(document.SetupNames("dwgsetups").Contains(setupName), New DWGExportOptions(), Nothing)
        End Function
    End Class

    Partial Public Class DXFExportOptions
        Public Shared Function GetPredefinedSetupNames(document As Document) As IList(Of String)
            Return document.SetupNames("dxfsetups")
        End Function

        Public Shared Function GetPredefinedOptions(document As Document, setupName As String) As DXFExportOptions
            Return If(document.SetupNames("dxfsetups").Contains(setupName), New DXFExportOptions(), Nothing)
        End Function
    End Class

    Public Class DGNExportOptions
    End Class

    Partial Public Class PDFExportOptions
        Friend NamingRule As New List(Of TableCellCombinedParameterData)

        Public Function GetNamingRule() As IList(Of TableCellCombinedParameterData)
            Return NamingRule
        End Function
    End Class

    ' One part of a file name made from a parameter's value.
    Partial Public Class TableCellCombinedParameterData
        Public Property ParamId As ElementId = ElementId.InvalidElementId
        Public Property Prefix As String = ""
        Public Property Suffix As String = ""
        Public Property Separator As String = ""
        Public Property SampleValue As String = ""
    End Class

    Partial Public Class ExportPDFSettings
        Public Shared Function FindByName(document As Document, name As String) As ExportPDFSettings
            Return document.Elements.OfType(Of ExportPDFSettings)().FirstOrDefault(Function(s) s.Name = name)
        End Function

        Public Shared Function ListNames(document As Document) As IList(Of String)
            Return document.Elements.OfType(Of ExportPDFSettings)().Select(Function(s) s.Name).ToList()
        End Function

        Public Function GetOptions() As PDFExportOptions
            Dim o As New PDFExportOptions()
            For n = 0 To GetProp(Of Integer)("rules", 0) - 1
                Dim k = "rule." & n & "."
                o.NamingRule.Add(New TableCellCombinedParameterData() With {
                    .ParamId = ScheduleDefinition.IdOfText(GetProp(Of String)(k & "param", ""), False), .Prefix = GetProp(Of String)(k & "prefix", ""),
                    .Suffix = GetProp(Of String)(k & "suffix", ""), .Separator = GetProp(Of String)(k & "separator", ""), .SampleValue = GetProp(Of String)(k & "sample", "")})
            Next
            Return o
        End Function
    End Class

    Public Enum IFCVersion
        IFC2x2
        IFC2x3
        IFC2x3CV2
        IFC4
        IFCBCA
        IFCCOBIE
    End Enum

End Namespace

Namespace Autodesk.Revit.DB.IFC

    Public Enum IFCFileFormat
        Ifc
    End Enum

    Partial Public NotInheritable Class ExporterIFCUtils
        ' The outer loop's area less the inner loops'.
        Public Shared Function ComputeAreaOfCurveLoops(curveLoops As IList(Of CurveLoop)) As Double
            Dim areas = curveLoops.Select(Function(l) Math.Abs(Geo.SignedArea(l, l.GetPlane().Normal))).ToList()
            Return If(areas.Count = 0, 0.0, areas(0) - areas.Skip(1).Sum())
        End Function
    End Class

End Namespace
