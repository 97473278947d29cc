''' <summary>
''' Types a keyboard shortcut of the host, such as "CS" (create similar) or "ZE" (zoom extents).
''' The keys go to the active window and run once the command has handed control back.
''' </summary>
Public Class Press
    Public Shared Sub Keys(ByVal shortcut As String)
        System.Windows.Forms.SendKeys.Send(shortcut)
    End Sub
End Class
