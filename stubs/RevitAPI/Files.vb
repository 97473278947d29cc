' Plain stand-in for the host API's file side (ModelPath, FilePath, ServerPath, ModelPathUtils, OpenOptions, SaveOptions,
' SaveAsOptions, BasicFileInfo, ExternalFileReference, ExternalFileUtils, TransmissionData, RevitLinkType, ImageType,
' DocumentPreviewSettings, ProjectLocation and ProjectPosition), written from the plug-in's calls. Files are the
' stand-in's model files (ModelFile.vb); BasicFileInfo also reads the release of a compound file of the host's.
' A user visible path with "://" in it (RSN://server/folder/file.rvt) is a server path, any other a file path.
' The Document line's bag tells a file's worksharing and format: workshared (b), central (b: the file is the central
' model), centralpath (s: a local file's central model), format (s: the host release it was saved in, else this
' one's). An element that refers to an outside file keeps it in its bag: extpath (s), exttype (s:
' ExternalFileReferenceType name), pathtype (s: PathType name), linkstatus (s: LinkedFileStatus name; without it a
' reference is Loaded when its file exists and NotFound when not), parent (e: the link that a nested link comes from).
Namespace Autodesk.Revit.DB

    Public Enum LinkedFileStatus
        Loaded
        Unloaded
        NotFound
    End Enum

    ' ---- model paths ----

    Partial Public Class ModelPath
        Friend Text As String = ""

        Public ReadOnly Property ServerPath As Boolean
            Get
                Return TypeOf Me Is ServerPath
            End Get
        End Property

        ' The server's name, for a path on a server; empty for a file path.
        Public ReadOnly Property CentralServerPath As String
            Get
                Dim at = Text.IndexOf("://", StringComparison.Ordinal)
                If at < 0 Then Return ""
                Dim rest = Text.Substring(at + 3)
                Return rest.Split("/"c, "\"c)(0)
            End Get
        End Property
    End Class

    Partial Public NotInheritable Class ModelPathUtils
        Public Shared Function ConvertUserVisiblePathToModelPath(path As String) As ModelPath
            If path.Contains("://") Then Return New ServerPath() With {.Text = path}
            Return New FilePath() With {.Text = path}
        End Function

        Public Shared Function ConvertModelPathToUserVisiblePath(path As ModelPath) As String
            Return path.Text
        End Function
    End Class

    ' ---- opening and saving ----

    Partial Public Class OpenOptions
        Public Property Audit As Boolean
        Public Property DetachFromCentralOption As DetachFromCentralOption = DetachFromCentralOption.DoNotDetach
        Private worksets As WorksetConfiguration

        Public Sub SetOpenWorksetsConfiguration(config As WorksetConfiguration)
            worksets = config
        End Sub

        ' A detached model keeps its worksets but is no longer a central or local file and has no file yet;
        ' the workset configuration opens and closes the document's worksets (an audit changes nothing here).
        Friend Sub ApplyTo(doc As Document)
            If DetachFromCentralOption = DetachFromCentralOption.DetachAndPreserveWorksets Then
                doc.SetProp("central", Nothing)
                doc.SetProp("centralpath", Nothing)
                doc.PathNameValue = ""
            End If
            If worksets Is Nothing OrElse worksets.Options = WorksetConfigurationOption.OpenLastViewed Then Return
            For Each id In doc.WorksetIds()
                Dim open = worksets.Options = WorksetConfigurationOption.OpenAllWorksets OrElse worksets.Opened.Contains(New WorksetId(id))
                doc.SetProp("workset." & id & ".closed", If(open, Nothing, CObj(True)))
            Next
        End Sub
    End Class

    Partial Public Class WorksetConfiguration
        Friend ReadOnly Options As WorksetConfigurationOption
        Friend ReadOnly Opened As New List(Of WorksetId)

        Public Sub New(configOption As WorksetConfigurationOption)
            Options = configOption
        End Sub

        Public Sub Open(worksetIds As IList(Of WorksetId))
            Opened.AddRange(worksetIds)
        End Sub
    End Class

    ' Compacting has no meaning for a plain text file.
    Partial Public Class SaveOptions
        Public Property Compact As Boolean
    End Class

    Partial Public Class SaveAsOptions
        Public Property Compact As Boolean
        Friend WorksharingOptions As WorksharingSaveAsOptions

        Public Sub SetWorksharingOptions(options As WorksharingSaveAsOptions)
            WorksharingOptions = options
        End Sub
    End Class

    Partial Public Class WorksharingSaveAsOptions
        Public Property SaveAsCentral As Boolean
    End Class

    Partial Public Class Document
        ' The central model file of a local file, or the file itself.
        Friend ReadOnly Property CentralFile As String
            Get
                Return If(TryCast(GetProp("centralpath"), String), PathNameValue)
            End Get
        End Property

        Friend ReadOnly Property IsCentral As Boolean
            Get
                Return IsWorkshared AndAlso TypeOf GetProp("central") Is Boolean AndAlso CBool(GetProp("central"))
            End Get
        End Property

        ' A document saved as central becomes the central model.
        Friend Sub ApplySaveAsOptions(options As SaveAsOptions)
            If options.WorksharingOptions Is Nothing OrElse Not options.WorksharingOptions.SaveAsCentral OrElse Not IsWorkshared Then Return
            SetProp("central", True)
            SetProp("centralpath", Nothing)
        End Sub

        Public Function GetWorksharingCentralModelPath() As ModelPath
            Return ModelPathUtils.ConvertUserVisiblePathToModelPath(CentralFile)
        End Function

        Public Function GetDocumentPreviewSettings() As DocumentPreviewSettings
            Return New DocumentPreviewSettings(Me)
        End Function

        ' The first project location element of the model file; without one, the internal location (no offsets).
        Public ReadOnly Property ActiveProjectLocation As ProjectLocation
            Get
                Return If(Elements.OfType(Of ProjectLocation)().FirstOrDefault(), New ProjectLocation() With {.Doc = Me})
            End Get
        End Property

        ' The Document line of a model file, read on its own (BasicFileInfo, worksets of a closed file).
        Friend Shared Function ReadHeader(path As String) As Document
            Dim doc As New Document(Nothing) With {.PathNameValue = IO.Path.GetFullPath(path), .TitleValue = IO.Path.GetFileNameWithoutExtension(path)}
            For Each line In IO.File.ReadLines(path, Encoding.UTF8)
                If line = "Document" OrElse line.StartsWith("Document" & vbTab) Then
                    ModelFile.LoadDocument(doc, ModelFile.ParseFields(line.Split(ControlChars.Tab)))
                    Exit For
                End If
            Next
            Return doc
        End Function
    End Class

    Partial Public Class BasicFileInfo
        Friend Const CurrentFormat As String = "2023"   ' the host release of Application.VersionName
        Private ReadOnly header As Document

        Private Sub New(header As Document)
            Me.header = header
        End Sub

        ' A compound (OLE) file, as the host saves one, gives its release as the year after "Revit Build:" in its
        ' BasicFileInfo stream (UTF-16 text, "label: value" lines), or, saved in 2019 or later, after "Format:"; the
        ' stand-in's own model file, its Document line.
        Public Shared Function Extract(file As String) As BasicFileInfo
            Dim head(7) As Byte
            Using f = IO.File.OpenRead(file)
                f.Read(head, 0, 8)
            End Using
            If Not head.SequenceEqual(New Byte() {&HD0, &HCF, &H11, &HE0, &HA1, &HB1, &H1A, &HE1}) Then Return New BasicFileInfo(Document.ReadHeader(file))
            Dim header As New Document(Nothing) With {.PathNameValue = IO.Path.GetFullPath(file)}
            Using root = OpenMcdf.RootStorage.OpenRead(file), r As New IO.StreamReader(root.OpenStream("BasicFileInfo"), Encoding.Unicode)
                header.SetProp("format", Text.RegularExpressions.Regex.Match(r.ReadToEnd(), "(?:Revit Build:\D*|Format: *)(\d{4})").Groups(1).Value)
            End Using
            Return New BasicFileInfo(header)
        End Function

        Public ReadOnly Property IsWorkshared As Boolean
            Get
                Return header.IsWorkshared
            End Get
        End Property

        Public ReadOnly Property IsCentral As Boolean
            Get
                Return header.IsCentral
            End Get
        End Property

        Public ReadOnly Property IsLocal As Boolean
            Get
                Return header.IsWorkshared AndAlso Not header.IsCentral
            End Get
        End Property

        Public ReadOnly Property CentralPath As String
            Get
                Return If(header.IsWorkshared, header.CentralFile, "")
            End Get
        End Property

        Public ReadOnly Property Format As String
            Get
                Return If(TryCast(header.GetProp("format"), String), CurrentFormat)
            End Get
        End Property

        Public ReadOnly Property IsSavedInCurrentVersion As Boolean
            Get
                Return Format = CurrentFormat
            End Get
        End Property

        Public Function GetDocumentVersion() As String
            Return Format
        End Function
    End Class

    Partial Public Class DocumentPreviewSettings
        Private ReadOnly doc As Document

        Friend Sub New(doc As Document)
            Me.doc = doc
        End Sub

        Public Property PreviewViewId As ElementId
            Get
                Return If(TryCast(doc.GetProp("previewview"), ElementId), ElementId.InvalidElementId)
            End Get
            Set(value As ElementId)
                doc.SetProp("previewview", value)
            End Set
        End Property

        ' There is no preview image to regenerate.
        Public Sub ForceViewUpdate(forceViewUpdate As Boolean)
        End Sub
    End Class

    ' ---- locations (bag: eastwest, northsouth, elevation, angle) ----

    Public Class ProjectLocation : Inherits Element
        Friend Sub New()
        End Sub

        ' The shared position of a project point: rotated by the angle, then moved by the offsets.
        Public Function GetProjectPosition(point As XYZ) As ProjectPosition
            Dim a = GetProp(Of Double)("angle", 0.0)
            Return New ProjectPosition(GetProp(Of Double)("eastwest", 0.0) + point.X * Math.Cos(a) - point.Y * Math.Sin(a),
                                       GetProp(Of Double)("northsouth", 0.0) + point.X * Math.Sin(a) + point.Y * Math.Cos(a),
                                       GetProp(Of Double)("elevation", 0.0) + point.Z, a)
        End Function
    End Class

    Partial Public Class ProjectPosition
        Public ReadOnly Property EastWest As Double
        Public ReadOnly Property NorthSouth As Double
        Public ReadOnly Property Elevation As Double
        Public ReadOnly Property Angle As Double

        Friend Sub New(eastWest As Double, northSouth As Double, elevation As Double, angle As Double)
            Me.EastWest = eastWest
            Me.NorthSouth = northSouth
            Me.Elevation = elevation
            Me.Angle = angle
        End Sub
    End Class

    ' ---- outside files ----

    Partial Public Class ExternalFileReference
        Private ReadOnly owner As Element

        Friend Sub New(owner As Element)
            Me.owner = owner
        End Sub

        Public ReadOnly Property ExternalFileReferenceType As ExternalFileReferenceType
            Get
                Dim t = owner.GetProp(Of String)("exttype", "")
                If t <> "" Then Return DirectCast([Enum].Parse(GetType(ExternalFileReferenceType), t), ExternalFileReferenceType)
                Return If(TypeOf owner Is ImageType, ExternalFileReferenceType.RasterImage,
                          If(TypeOf owner Is RevitLinkType, ExternalFileReferenceType.RevitLink, ExternalFileReferenceType.CADLink))
            End Get
        End Property

        Public ReadOnly Property PathType As PathType
            Get
                Return DirectCast([Enum].Parse(GetType(PathType), owner.GetProp(Of String)("pathtype", "Absolute")), PathType)
            End Get
        End Property

        Public Function GetPath() As ModelPath
            Return ModelPathUtils.ConvertUserVisiblePathToModelPath(owner.GetProp(Of String)("extpath", ""))
        End Function

        ' A relative path is taken from the folder of the referring model.
        Public Function GetAbsolutePath() As ModelPath
            Dim p = owner.GetProp(Of String)("extpath", "")
            If Not p.Contains("://") AndAlso Not IO.Path.IsPathRooted(p) AndAlso owner.Doc.PathName <> "" Then
                p = IO.Path.GetFullPath(IO.Path.Combine(IO.Path.GetDirectoryName(owner.Doc.PathName), p))
            End If
            Return ModelPathUtils.ConvertUserVisiblePathToModelPath(p)
        End Function

        Public Function GetLinkedFileStatus() As LinkedFileStatus
            Dim s = owner.GetProp(Of String)("linkstatus", "")
            If s <> "" Then Return DirectCast([Enum].Parse(GetType(LinkedFileStatus), s), LinkedFileStatus)
            Return If(IO.File.Exists(GetAbsolutePath().Text), LinkedFileStatus.Loaded, LinkedFileStatus.NotFound)
        End Function
    End Class

    ' The project's keynote table, found by its class name: its external file reference is the keynote file.
    Public Class KeynoteTable : Inherits ElementType
        Friend Sub New()
        End Sub
    End Class

    Partial Public NotInheritable Class ExternalFileUtils
        Public Shared Function GetAllExternalFileReferences(document As Document) As IList(Of ElementId)
            Return document.Elements.Where(Function(e) e.GetProp("extpath") IsNot Nothing).Select(Function(e) e.Id).ToList()
        End Function

        Public Shared Function IsExternalFileReference(document As Document, elementId As ElementId) As Boolean
            Dim e = document.GetElement(elementId)
            Return e IsNot Nothing AndAlso e.GetProp("extpath") IsNot Nothing
        End Function

        Public Shared Function GetExternalFileReference(document As Document, elementId As ElementId) As ExternalFileReference
            Return If(IsExternalFileReference(document, elementId), New ExternalFileReference(document.GetElement(elementId)), Nothing)
        End Function
    End Class

    ' The references of a closed model file, read and rewritten in the file itself.
    Partial Public Class TransmissionData
        Private ReadOnly doc As Document

        Private Sub New(doc As Document)
            Me.doc = doc
        End Sub

        Public Shared Function ReadTransmissionData(path As ModelPath) As TransmissionData
            Return New TransmissionData(ModelFile.Read(path.Text, Nothing))
        End Function

        Public Shared Sub WriteTransmissionData(path As ModelPath, data As TransmissionData)
            ModelFile.Write(data.doc, path.Text)
        End Sub

        Public Property IsTransmitted As Boolean
            Get
                Return TypeOf doc.GetProp("transmitted") Is Boolean AndAlso CBool(doc.GetProp("transmitted"))
            End Get
            Set(value As Boolean)
                doc.SetProp("transmitted", value)
            End Set
        End Property

        Public Function GetAllExternalFileReferenceIds() As ICollection(Of ElementId)
            Return ExternalFileUtils.GetAllExternalFileReferences(doc)
        End Function

        Public Function GetLastSavedReferenceData(elementId As ElementId) As ExternalFileReference
            Return ExternalFileUtils.GetExternalFileReference(doc, elementId)
        End Function

        Public Sub SetDesiredReferenceData(elementId As ElementId, path As ModelPath, pathType As PathType, shouldLoad As Boolean)
            Dim e = doc.GetElement(elementId)
            e.SetProp("extpath", path.Text)
            e.SetProp("pathtype", pathType.ToString())
            e.SetProp("linkstatus", If(shouldLoad, Nothing, LinkedFileStatus.Unloaded.ToString()))
        End Sub
    End Class

    Partial Public Class RevitLinkType
        Public Function GetExternalFileReference() As ExternalFileReference
            Return ExternalFileUtils.GetExternalFileReference(Doc, Id)
        End Function

        Public ReadOnly Property IsNestedLink As Boolean
            Get
                Return GetParentId() <> ElementId.InvalidElementId
            End Get
        End Property

        Public Function GetParentId() As ElementId
            Return GetProp(Of ElementId)("parent", ElementId.InvalidElementId)
        End Function

        ' No phase of a linked model is mapped to one of this model.
        Public Function GetPhaseMap() As IDictionary(Of ElementId, ElementId)
            Return New Dictionary(Of ElementId, ElementId)
        End Function

        ' Points the link at another file, which is then loaded.
        Public Sub LoadFrom(path As ModelPath, config As WorksetConfiguration)
            If Not path.Text.Contains("://") AndAlso Not IO.File.Exists(path.Text) Then Throw New IO.FileNotFoundException("No linked file.", path.Text)
            SetProp("extpath", path.Text)
            SetProp("linkstatus", Nothing)
        End Sub
    End Class

    Partial Public Class ImageTypeOptions
        Friend ReadOnly Path As String

        Public Sub New(path As String, useRelativePath As Boolean, sourceType As ImageTypeSource)
            Me.Path = path
        End Sub
    End Class

    Partial Public Class ImageType
        Public ReadOnly Property Path As String
            Get
                Return GetProp(Of String)("extpath", "")
            End Get
        End Property

        Public Shared Function Create(document As Document, options As ImageTypeOptions) As ImageType
            Dim t As New ImageType() With {.ElementName = IO.Path.GetFileName(options.Path)}
            t.SetProp("extpath", options.Path)
            Return document.AddElement(t)
        End Function
    End Class

End Namespace

Namespace Autodesk.Revit.ApplicationServices
    Partial Public Class Application
        Public Function OpenDocumentFile(modelPath As DB.ModelPath, openOptions As DB.OpenOptions) As DB.Document
            Dim doc = OpenDocumentFile(modelPath.Text)
            openOptions.ApplyTo(doc)
            Return doc
        End Function
    End Class
End Namespace

Namespace Autodesk.Revit.UI
    Partial Public Class UIApplication
        Public Function OpenAndActivateDocument(modelPath As DB.ModelPath, openOptions As DB.OpenOptions, detachAndPrompt As Boolean) As UIDocument
            Return New UIDocument(Me, Application.OpenDocumentFile(modelPath, openOptions))
        End Function
    End Class
End Namespace
