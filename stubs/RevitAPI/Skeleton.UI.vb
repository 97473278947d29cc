' Plain stand-in for the host API's Autodesk.Revit.UI, UI.Events and Exceptions namespaces, written from the plug-in's
' calls: the declarations of the ribbon, view, external event and event-argument classes, the interfaces that the
' plug-in implements and the exceptions that it catches. Members go into the area files.

Namespace Autodesk.Revit.UI

    Partial Public Class PushButtonData
    End Class

    Partial Public Class SplitButtonData
    End Class

    Partial Public Class RibbonPanel
    End Class

    Partial Public Class RibbonItem
    End Class

    Partial Public Class RibbonButton : Inherits RibbonItem
    End Class

    Partial Public Class PushButton : Inherits RibbonButton
    End Class

    Partial Public Class PulldownButton : Inherits RibbonButton
    End Class

    Partial Public Class SplitButton : Inherits PulldownButton
    End Class

    Partial Public Class UIView
    End Class

    Partial Public Class ExternalEvent
    End Class

    Partial Public Class RevitCommandId
    End Class

    Partial Public Class DockablePaneId
    End Class

    Public Interface IExternalEventHandler
        Sub Execute(app As UIApplication)
        Function GetName() As String
    End Interface

    Public Interface IExternalCommandAvailability
        Function IsCommandAvailable(applicationData As UIApplication, selectedCategories As DB.CategorySet) As Boolean
    End Interface

End Namespace

Namespace Autodesk.Revit.UI.Events

    Partial Public Class DialogBoxShowingEventArgs : Inherits EventArgs
    End Class

    Partial Public Class TaskDialogShowingEventArgs : Inherits DialogBoxShowingEventArgs
    End Class

    Partial Public Class MessageBoxShowingEventArgs : Inherits DialogBoxShowingEventArgs
    End Class

    Partial Public Class IdlingEventArgs : Inherits EventArgs
    End Class

    Partial Public Class ViewActivatedEventArgs : Inherits EventArgs
    End Class

    Partial Public Class ViewActivatingEventArgs : Inherits EventArgs
    End Class

End Namespace

Namespace Autodesk.Revit.Exceptions

    Partial Public Class ApplicationException : Inherits System.Exception
        Public Sub New()
        End Sub

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

    Partial Public Class InvalidOperationException : Inherits ApplicationException
        Public Sub New()
        End Sub

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

    Partial Public Class ArgumentException : Inherits ApplicationException
        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

    Partial Public Class OperationCanceledException : Inherits ApplicationException
        Public Sub New()
        End Sub

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

    Partial Public Class CorruptModelException : Inherits ApplicationException
        Public Sub New()
        End Sub

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

    Partial Public Class InternalException : Inherits ApplicationException
        Public Sub New()
        End Sub

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

End Namespace
