' Plain stand-in for the host's application events, their arguments and external events, written from the
' plug-in's calls. Handlers are kept by the session's Application, so a handler attached through
' UIControlledApplication can be removed through UIApplication. The stand-in raises the events that have a
' plain moment: DocumentOpening (Application.OpenDocumentFile; a cancelled opening throws
' OperationCanceledException), DocumentClosing (Document.Close), ViewActivating/ViewActivated (setting
' UIDocument.ActiveView to another view, and UIApplication.OpenAndActivateDocument), FailuresProcessing (a committed
' transaction with posted failures) and DocumentSynchronizingWithCentral/DocumentSynchronizedWithCentral
' (Document.SynchronizeWithCentral); Idling and DialogBoxShowing have no moment here and are never raised. A handler
' that throws is reported on the console and the rest goes on, as the host does.
' Document events are sent by the Application, view events by a UIApplication, as the handlers cast them.
Namespace Autodesk.Revit.ApplicationServices
    Partial Public Class Application
        ' The session's application (the last one a user interface was made over; an application that only reads a model
        ' file is none): external events and schemas reach the session through it.
        Friend Shared Current As Application
        Private ReadOnly handlers As New Dictionary(Of String, [Delegate])

        Friend Sub AddEventHandler(name As String, handler As [Delegate])
            Dim d As [Delegate] = Nothing
            handlers.TryGetValue(name, d)
            handlers(name) = [Delegate].Combine(d, handler)
        End Sub

        Friend Sub RemoveEventHandler(name As String, handler As [Delegate])
            Dim d As [Delegate] = Nothing
            If handlers.TryGetValue(name, d) Then handlers(name) = [Delegate].Remove(d, handler)
        End Sub

        ' Each handler runs in turn; one that throws is reported, and the others and the host's own work go on.
        Friend Sub Raise(Of T As EventArgs)(name As String, sender As Object, e As T)
            Dim d As [Delegate] = Nothing
            If Not handlers.TryGetValue(name, d) OrElse d Is Nothing Then Return
            For Each h In d.GetInvocationList()
                Try
                    DirectCast(h, EventHandler(Of T))(sender, e)
                Catch ex As Exception
                    Console.WriteLine(name & " handler " & h.Method.DeclaringType.FullName & "." & h.Method.Name & " threw " & ex.GetType().FullName & ": " & ex.Message)
                End Try
            Next
        End Sub
    End Class

    Partial Public Class ControlledApplication
        Public Custom Event DocumentOpening As EventHandler(Of DB.Events.DocumentOpeningEventArgs)
            AddHandler(value As EventHandler(Of DB.Events.DocumentOpeningEventArgs))
                App.AddEventHandler("DocumentOpening", value)
            End AddHandler
            RemoveHandler(value As EventHandler(Of DB.Events.DocumentOpeningEventArgs))
                App.RemoveEventHandler("DocumentOpening", value)
            End RemoveHandler
            RaiseEvent(sender As Object, e As DB.Events.DocumentOpeningEventArgs)
                App.Raise("DocumentOpening", sender, e)
            End RaiseEvent
        End Event

        Public Custom Event DocumentClosing As EventHandler(Of DB.Events.DocumentClosingEventArgs)
            AddHandler(value As EventHandler(Of DB.Events.DocumentClosingEventArgs))
                App.AddEventHandler("DocumentClosing", value)
            End AddHandler
            RemoveHandler(value As EventHandler(Of DB.Events.DocumentClosingEventArgs))
                App.RemoveEventHandler("DocumentClosing", value)
            End RemoveHandler
            RaiseEvent(sender As Object, e As DB.Events.DocumentClosingEventArgs)
                App.Raise("DocumentClosing", sender, e)
            End RaiseEvent
        End Event

        Public Custom Event DocumentSynchronizingWithCentral As EventHandler(Of DB.Events.DocumentSynchronizingWithCentralEventArgs)
            AddHandler(value As EventHandler(Of DB.Events.DocumentSynchronizingWithCentralEventArgs))
                App.AddEventHandler("DocumentSynchronizingWithCentral", value)
            End AddHandler
            RemoveHandler(value As EventHandler(Of DB.Events.DocumentSynchronizingWithCentralEventArgs))
                App.RemoveEventHandler("DocumentSynchronizingWithCentral", value)
            End RemoveHandler
            RaiseEvent(sender As Object, e As DB.Events.DocumentSynchronizingWithCentralEventArgs)
                App.Raise("DocumentSynchronizingWithCentral", sender, e)
            End RaiseEvent
        End Event

        Public Custom Event DocumentSynchronizedWithCentral As EventHandler(Of DB.Events.DocumentSynchronizedWithCentralEventArgs)
            AddHandler(value As EventHandler(Of DB.Events.DocumentSynchronizedWithCentralEventArgs))
                App.AddEventHandler("DocumentSynchronizedWithCentral", value)
            End AddHandler
            RemoveHandler(value As EventHandler(Of DB.Events.DocumentSynchronizedWithCentralEventArgs))
                App.RemoveEventHandler("DocumentSynchronizedWithCentral", value)
            End RemoveHandler
            RaiseEvent(sender As Object, e As DB.Events.DocumentSynchronizedWithCentralEventArgs)
                App.Raise("DocumentSynchronizedWithCentral", sender, e)
            End RaiseEvent
        End Event

        Public Custom Event FailuresProcessing As EventHandler(Of DB.Events.FailuresProcessingEventArgs)
            AddHandler(value As EventHandler(Of DB.Events.FailuresProcessingEventArgs))
                App.AddEventHandler("FailuresProcessing", value)
            End AddHandler
            RemoveHandler(value As EventHandler(Of DB.Events.FailuresProcessingEventArgs))
                App.RemoveEventHandler("FailuresProcessing", value)
            End RemoveHandler
            RaiseEvent(sender As Object, e As DB.Events.FailuresProcessingEventArgs)
                App.Raise("FailuresProcessing", sender, e)
            End RaiseEvent
        End Event
    End Class
End Namespace

Namespace Autodesk.Revit.UI

    Partial Public Class UIControlledApplication
        Public Custom Event Idling As EventHandler(Of Events.IdlingEventArgs)
            AddHandler(value As EventHandler(Of Events.IdlingEventArgs))
                App.AddEventHandler("Idling", value)
            End AddHandler
            RemoveHandler(value As EventHandler(Of Events.IdlingEventArgs))
                App.RemoveEventHandler("Idling", value)
            End RemoveHandler
            RaiseEvent(sender As Object, e As Events.IdlingEventArgs)
                App.Raise("Idling", sender, e)
            End RaiseEvent
        End Event

        Public Custom Event ViewActivating As EventHandler(Of Events.ViewActivatingEventArgs)
            AddHandler(value As EventHandler(Of Events.ViewActivatingEventArgs))
                App.AddEventHandler("ViewActivating", value)
            End AddHandler
            RemoveHandler(value As EventHandler(Of Events.ViewActivatingEventArgs))
                App.RemoveEventHandler("ViewActivating", value)
            End RemoveHandler
            RaiseEvent(sender As Object, e As Events.ViewActivatingEventArgs)
                App.Raise("ViewActivating", sender, e)
            End RaiseEvent
        End Event

        Public Custom Event ViewActivated As EventHandler(Of Events.ViewActivatedEventArgs)
            AddHandler(value As EventHandler(Of Events.ViewActivatedEventArgs))
                App.AddEventHandler("ViewActivated", value)
            End AddHandler
            RemoveHandler(value As EventHandler(Of Events.ViewActivatedEventArgs))
                App.RemoveEventHandler("ViewActivated", value)
            End RemoveHandler
            RaiseEvent(sender As Object, e As Events.ViewActivatedEventArgs)
                App.Raise("ViewActivated", sender, e)
            End RaiseEvent
        End Event

        Public Custom Event DialogBoxShowing As EventHandler(Of Events.DialogBoxShowingEventArgs)
            AddHandler(value As EventHandler(Of Events.DialogBoxShowingEventArgs))
                App.AddEventHandler("DialogBoxShowing", value)
            End AddHandler
            RemoveHandler(value As EventHandler(Of Events.DialogBoxShowingEventArgs))
                App.RemoveEventHandler("DialogBoxShowing", value)
            End RemoveHandler
            RaiseEvent(sender As Object, e As Events.DialogBoxShowingEventArgs)
                App.Raise("DialogBoxShowing", sender, e)
            End RaiseEvent
        End Event
    End Class

    Partial Public Class UIApplication
        Public Custom Event Idling As EventHandler(Of Events.IdlingEventArgs)
            AddHandler(value As EventHandler(Of Events.IdlingEventArgs))
                Application.AddEventHandler("Idling", value)
            End AddHandler
            RemoveHandler(value As EventHandler(Of Events.IdlingEventArgs))
                Application.RemoveEventHandler("Idling", value)
            End RemoveHandler
            RaiseEvent(sender As Object, e As Events.IdlingEventArgs)
                Application.Raise("Idling", sender, e)
            End RaiseEvent
        End Event
    End Class

    ' Raise queues the request, as the host does; the host program runs what is raised (RunRaised) when its user
    ' interface is idle, each handler once, in order, with a UIApplication over the session. A handler that throws is
    ' reported on the console and the rest goes on.
    Partial Public Class ExternalEvent
        Implements IDisposable
        Private Shared ReadOnly raised As New List(Of ExternalEvent)
        Private Shared running As Boolean
        Private handler As IExternalEventHandler

        Private Sub New(handler As IExternalEventHandler)
            Me.handler = handler
        End Sub

        Public Shared Function Create(handler As IExternalEventHandler) As ExternalEvent
            Return New ExternalEvent(handler)
        End Function

        Public Sub Raise()
            If handler IsNot Nothing AndAlso Not raised.Contains(Me) Then raised.Add(Me)
        End Sub

        ' The stand-in host's own call, made when its message loop is idle (not again from a dialog that a handler shows).
        Public Shared Sub RunRaised()
            If running Then Return
            running = True
            Try
                Do While raised.Count > 0
                    Dim h = raised(0).handler
                    raised.RemoveAt(0)
                    If h Is Nothing Then Continue Do
                    Try
                        h.Execute(New UIApplication(ApplicationServices.Application.Current))
                    Catch ex As Exception
                        Console.WriteLine("External event " & h.GetName() & " threw " & ex.GetType().FullName & ": " & ex.Message)
                    End Try
                Loop
            Finally
                running = False
            End Try
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            handler = Nothing
        End Sub
    End Class

End Namespace

Namespace Autodesk.Revit.UI.Events

    Partial Public Class ViewActivatingEventArgs
        Public ReadOnly Property NewActiveView As DB.View

        Friend Sub New(newActiveView As DB.View)
            Me.NewActiveView = newActiveView
        End Sub
    End Class

    ' Dialogs of the host itself; the stand-in shows none, so these are never raised.
    Partial Public Class DialogBoxShowingEventArgs
        Public ReadOnly Property DialogId As String = ""
        Public ReadOnly Property Cancellable As Boolean
        Friend Result As Integer = -1

        Public Sub Cancel()
            If Cancellable Then Result = 0
        End Sub

        Public Function OverrideResult(resultCode As Integer) As Boolean
            Result = resultCode
            Return True
        End Function
    End Class

    Partial Public Class TaskDialogShowingEventArgs
        Public ReadOnly Property Message As String = ""
    End Class

End Namespace

Namespace Autodesk.Revit.DB.Events

    Partial Public Class DocumentOpeningEventArgs
        Public ReadOnly Property PathName As String
        Public ReadOnly Property DocumentType As DocumentType
        Friend Cancelled As Boolean

        Friend Sub New(pathName As String, documentType As DocumentType)
            Me.PathName = pathName
            Me.DocumentType = documentType
        End Sub

        Public Sub Cancel()
            Cancelled = True
        End Sub
    End Class

    Partial Public Class FailuresProcessingEventArgs
        Private ReadOnly accessor As FailuresAccessor

        Friend Sub New(accessor As FailuresAccessor)
            Me.accessor = accessor
        End Sub

        Public Function GetFailuresAccessor() As FailuresAccessor
            Return accessor
        End Function
    End Class

    Partial Public Class DocumentSynchronizedWithCentralEventArgs
        Public ReadOnly Property Document As Document

        Friend Sub New(document As Document)
            Me.Document = document
        End Sub
    End Class

End Namespace
