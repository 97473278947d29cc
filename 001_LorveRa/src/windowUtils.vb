''' <summary>
''' Finds an open program window by a part of its title, as formUtils.ExcelOpen and
''' openFileInDefApp look for the window of a file they open.
''' </summary>
Public Class windowUtils
    ''' <summary>
    ''' Activates the first window whose title holds title; False when none does.
    ''' </summary>
    Public Shared Function windowToFront(ByVal title As String) As Boolean
        Dim proc As Process = findWindow(title)
        If proc Is Nothing Then Return False
        AppActivate(proc.Id)
        Return True
    End Function

    Public Shared Sub waitForWindowtoClose(ByVal title As String)
        Do While findWindow(title) IsNot Nothing
            Threading.Thread.Sleep(1000)
        Loop
    End Sub

    Private Shared Function findWindow(ByVal title As String) As Process
        Return Process.GetProcesses().FirstOrDefault(Function(p) p.MainWindowTitle <> "" AndAlso p.MainWindowTitle.Contains(title))
    End Function
End Class
