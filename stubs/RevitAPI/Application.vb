' Plain stand-in for the host API's Application and ControlledApplication, written from the plug-in's
' calls. The version strings are those of the host version that the plug-in was written for (its start-up
' compares VersionBuild with "23.0.1.318"); documents are opened from the stand-in's model file.
'
' FOR A HOST PROGRAM (stubs/RevitHost): Dim app As New Application(), doc = app.OpenDocumentFile(path),
' uiapp As New UIApplication(app) (its ActiveUIDocument is the last opened document), then
' New ExternalCommandData(uiapp) for IExternalCommand.Execute and New UIControlledApplication(app) for
' IExternalApplication.OnStartup/OnShutdown; app.ActiveAddInId = New AddInId(guid, name) from the add-in's
' manifest first. The ribbon it built is listed as Ribbon.vb says; the events it handles, as Events.vb says.
Namespace Autodesk.Revit.ApplicationServices

    Public Enum LanguageType
        Unknown
        English_USA
        German
        Spanish
        French
        Italian
        Dutch
        Chinese_Simplified
        Chinese_Traditional
        Japanese
        Korean
        Russian
        Czech
        Polish
        Hungarian
        Brazilian_Portuguese
    End Enum

    Partial Public Class Application
        Friend ReadOnly DocumentList As New List(Of DB.Document)
        Friend ActiveDocument As DB.Document

        Public ReadOnly Property VersionName As String = "CAD host stand-in 2023"
        Public ReadOnly Property VersionBuild As String = "23.0.1.318"
        Public ReadOnly Property Language As LanguageType = LanguageType.English_USA
        Public Property SharedParametersFilename As String = ""

        Public ReadOnly Property Username As String
            Get
                Return Environment.UserName
            End Get
        End Property

        ' Curves shorter than this are refused (the stand-in's own tolerance, in feet).
        Public ReadOnly Property ShortCurveTolerance As Double
            Get
                Return 1 / 256.0
            End Get
        End Property

        Public ReadOnly Property Documents As DB.DocumentSet
            Get
                Dim s As New DB.DocumentSet()
                For Each d In DocumentList
                    s.Insert(d)
                Next
                Return s
            End Get
        End Property

        ' Opens a model file (see ModelFile.vb); an open document of the same path is returned as it is.
        Public Function OpenDocumentFile(fileName As String) As DB.Document
            Dim full = IO.Path.GetFullPath(fileName)
            Dim doc = DocumentList.FirstOrDefault(Function(d) String.Equals(d.PathName, full, StringComparison.OrdinalIgnoreCase))
            If doc Is Nothing Then
                doc = DB.ModelFile.Read(full, Me)
                Dim opening As New DB.Events.DocumentOpeningEventArgs(full, If(doc.IsFamily, DB.DocumentType.Family, DB.DocumentType.Project))
                Raise("DocumentOpening", Me, opening)
                If opening.Cancelled Then Throw New Exceptions.OperationCanceledException("Opening " & full & " was cancelled.")
                DocumentList.Add(doc)
            End If
            ActiveDocument = doc
            Return doc
        End Function

        Public ReadOnly Property Create As Creation.ApplicationCreation
            Get
                Return New Creation.ApplicationCreation(Me)
            End Get
        End Property

        ' The host's content library has no place here: its library, by the name the plug-in looks for, points nowhere.
        Public Function GetLibraryPaths() As IDictionary(Of String, String)
            Return New Dictionary(Of String, String) From {{"Metric Library", ""}}
        End Function
    End Class

    Partial Public Class ControlledApplication
        Friend ReadOnly App As Application

        Friend Sub New(app As Application)
            Me.App = app
        End Sub

        Public ReadOnly Property VersionName As String
            Get
                Return App.VersionName
            End Get
        End Property

        Public ReadOnly Property VersionBuild As String
            Get
                Return App.VersionBuild
            End Get
        End Property

        Public ReadOnly Property Language As LanguageType
            Get
                Return App.Language
            End Get
        End Property

        Public Property SharedParametersFilename As String
            Get
                Return App.SharedParametersFilename
            End Get
            Set(value As String)
                App.SharedParametersFilename = value
            End Set
        End Property
    End Class

End Namespace

Namespace Autodesk.Revit.Creation
    ' The application's factory of new geometry objects (Application.Create); others add its methods.
    ' (The plug-in never names this class; its name avoids a clash with ApplicationServices.Application.)
    Partial Public Class ApplicationCreation
        Friend ReadOnly App As ApplicationServices.Application
        Friend Sub New(app As ApplicationServices.Application)
            Me.App = app
        End Sub
    End Class
End Namespace
