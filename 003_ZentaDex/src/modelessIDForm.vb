' Modeless window that passes the text box contents to a RequestHandler and raises its
' ExternalEvent, so the handler runs when Revit processes that event. After each request the form
' disables its controls until WakeUp re-enables them, and closing it disposes the event.
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Selection
Imports Autodesk.Revit.Exceptions

Public Class modelessIDForm
    Dim m_Handler As RequestHandler
    Dim m_ExEvent As ExternalEvent

    Public Sub New(ByVal exEvent As ExternalEvent, ByVal handler As RequestHandler)
        InitializeComponent()
        HelpProvider1.HelpNamespace = Command.arHelpFile
        m_Handler = handler
        m_ExEvent = exEvent
    End Sub
    Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
        m_ExEvent.Dispose()
        m_ExEvent = Nothing
        m_Handler = Nothing
    End Sub


    ' Disable form before making request
    Private Sub EnableCommands(ByVal status As Boolean)
        For Each ctrl As Control In Me.Controls
            ctrl.Enabled = status
        Next
        ' cmdOK is re-enabled while the other controls stay disabled, so another request can still
        ' be sent.
        If status = False Then
            Me.cmdOK.Enabled = True
        End If

    End Sub

    Private Sub MakeRequest(ByVal request As String)
        m_Handler.Request.make(request)
        m_ExEvent.Raise()

        DozeOff()
    End Sub

    Private Sub DozeOff()
        EnableCommands(False)
    End Sub
    Public Sub WakeUp()
        EnableCommands(True)
    End Sub
    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        MakeRequest(tbText.Text)


    End Sub

End Class
