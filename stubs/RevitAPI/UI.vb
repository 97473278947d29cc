' Plain stand-in for the host API's user interface side (Autodesk.Revit.UI), only its core, written from
' the plug-in's calls: commands and applications, UIApplication/UIDocument over the opened documents,
' the selection (the document's selected elements, marked sel=1 in the model file) and TaskDialog,
' which writes its text to the console and answers its default button.
Namespace Autodesk.Revit.UI

    Public Enum Result
        Failed = -1
        Succeeded = 0
        Cancelled = 1
    End Enum

    Public Interface IExternalCommand
        Function Execute(commandData As ExternalCommandData, ByRef message As String, elements As DB.ElementSet) As Result
    End Interface

    Public Interface IExternalApplication
        Function OnStartup(application As UIControlledApplication) As Result
        Function OnShutdown(application As UIControlledApplication) As Result
    End Interface

    Partial Public Class ExternalCommandData
        Public ReadOnly Property Application As UIApplication
        Public ReadOnly Property JournalData As New Dictionary(Of String, String)

        Public Sub New(application As UIApplication)
            Me.Application = application
            If application.ActiveUIDocument IsNot Nothing Then
                application.ActiveUIDocument.Document.PickedIds.Clear()
                application.ActiveUIDocument.Document.PickedPoints = 0
            End If
        End Sub

        Public ReadOnly Property View As DB.View
            Get
                Dim d = Application.ActiveUIDocument
                Return If(d Is Nothing, Nothing, d.ActiveView)
            End Get
        End Property
    End Class

    Partial Public Class UIApplication
        Public ReadOnly Property Application As ApplicationServices.Application

        Public Sub New(application As ApplicationServices.Application)
            Me.Application = application
            ApplicationServices.Application.Current = application
        End Sub

        Public ReadOnly Property ActiveUIDocument As UIDocument
            Get
                Dim d = Application.ActiveDocument
                Return If(d Is Nothing OrElse d.Closed, Nothing, New UIDocument(Me, d))
            End Get
        End Property

        ' The opened document becomes the active one and its active view is activated, between ViewActivating and
        ' ViewActivated.
        Public Function OpenAndActivateDocument(fileName As String) As UIDocument
            Dim d As New UIDocument(Me, Application.OpenDocumentFile(fileName))
            Dim v = d.Document.ActiveView
            If v IsNot Nothing Then
                Application.Raise("ViewActivating", Me, New Events.ViewActivatingEventArgs(v))
                Application.Raise("ViewActivated", Me, New Events.ViewActivatedEventArgs())
            End If
            Return d
        End Function
    End Class

    Partial Public Class UIControlledApplication
        Public ReadOnly Property ControlledApplication As ApplicationServices.ControlledApplication
        Friend ReadOnly App As ApplicationServices.Application

        Public Sub New(application As ApplicationServices.Application)
            App = application
            ControlledApplication = New ApplicationServices.ControlledApplication(application)
        End Sub
    End Class

    Partial Public Class UIDocument
        Public ReadOnly Property Document As DB.Document
        Public ReadOnly Property Application As UIApplication

        Public Sub New(document As DB.Document)
            Me.New(New UIApplication(document.Application), document)
        End Sub

        Friend Sub New(application As UIApplication, document As DB.Document)
            Me.Application = application
            Me.Document = document
        End Sub

        Public ReadOnly Property Selection As Selection.Selection
            Get
                Return New Selection.Selection(Document)
            End Get
        End Property

        ' Setting another view opens it and makes it the document's active view, between ViewActivating and ViewActivated.
        Public Property ActiveView As DB.View
            Get
                Return Document.ActiveView
            End Get
            Set(value As DB.View)
                If value.Id = Document.ActiveViewId Then Return
                Document.Application.Raise("ViewActivating", Application, New Events.ViewActivatingEventArgs(value))
                UIView.Open(Document, value.Id)
                Document.ActiveViewId = value.Id
                Document.Application.Raise("ViewActivated", Application, New Events.ViewActivatedEventArgs())
            End Set
        End Property

        ''' <summary>
        ''' The view switches at once here, while Revit only carries out the requested change after
        ''' the external command has returned.
        ''' </summary>
        Public Sub RequestViewChange(view As DB.View)
            ActiveView = view
        End Sub

        ''' <summary>
        ''' Does nothing in this stub, while Revit redraws the active view.
        ''' </summary>
        Public Sub RefreshActiveView()
        End Sub

        ''' <summary>
        ''' All three ShowElements overloads do nothing here, while Revit zooms the view so that the
        ''' given elements are shown.
        ''' </summary>
        Public Sub ShowElements(elementId As DB.ElementId)
        End Sub

        Public Sub ShowElements(elementIds As ICollection(Of DB.ElementId))
        End Sub

        Public Sub ShowElements(element As DB.Element)
        End Sub
    End Class

    Public Enum TaskDialogResult
        None
        Ok
    End Enum

    Partial Public Class TaskDialog
        ''' <summary>
        ''' Revit shows a modal dialog and returns the button the user pressed, while this stub only
        ''' writes the title and instruction to the console and always answers Ok.
        ''' </summary>
        Public Shared Function Show(title As String, mainInstruction As String) As TaskDialogResult
            Console.WriteLine("[TaskDialog] " & title & ": " & mainInstruction)
            Return TaskDialogResult.Ok
        End Function
    End Class

End Namespace

Namespace Autodesk.Revit.UI.Selection

    Public Interface ISelectionFilter
        Function AllowElement(elem As DB.Element) As Boolean
        Function AllowReference(reference As DB.Reference, position As DB.XYZ) As Boolean
    End Interface

    ' The document's selected elements.
    Partial Public Class Selection
        Friend ReadOnly Doc As DB.Document

        Friend Sub New(doc As DB.Document)
            Me.Doc = doc
        End Sub

        Public Function GetElementIds() As ICollection(Of DB.ElementId)
            Return New List(Of DB.ElementId)(Doc.SelectedIds)
        End Function

        Public Sub SetElementIds(elementIds As ICollection(Of DB.ElementId))
            Doc.SelectedIds = elementIds.Where(Function(id) Doc.GetElement(id) IsNot Nothing).Distinct().ToList()
            Doc.PickedIds.Clear()
        End Sub
    End Class

End Namespace
