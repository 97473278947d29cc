Imports System.Runtime.InteropServices

''' <summary>
''' Finds an open program window by a part of its title (case ignored), brings it to the front,
''' reads where it is on screen, and shows, hides or restores a window by its handle.
''' </summary>
Public Class windowUtils

    <StructLayout(LayoutKind.Sequential)>
    Public Structure myWindowRect
        Public Left As Integer
        Public Top As Integer
        Public Right As Integer
        Public Bottom As Integer
    End Structure

    Public Enum ShowWindowEnum
        Minimize = 6
        Restore = 9
    End Enum

    Public Declare Function ShowWindow Lib "user32.dll" (ByVal hWnd As IntPtr, ByVal nCmdShow As ShowWindowEnum) As Boolean
    Private Declare Function GetWindowRect Lib "user32.dll" (ByVal hWnd As IntPtr, ByRef lpRect As myWindowRect) As Boolean

    ''' <summary>
    ''' Activates the first window whose title holds title, then shows message when one is given.
    ''' False when no window holds it.
    ''' </summary>
    Public Shared Function windowToFront(ByVal title As String, Optional ByVal message As String = Nothing) As Boolean
        Dim proc As Process = findProcess(title)
        If proc Is Nothing Then Return False
        Try
            AppActivate(proc.Id)
        Catch ex As Exception
        End Try
        If Not String.IsNullOrEmpty(message) Then MsgBox(message)
        Return True
    End Function

    ''' <summary>
    ''' Fills rect with the screen corners of the first window whose title holds title. False,
    ''' with rect left as it was, when there is none or its place can't be read.
    ''' </summary>
    Public Shared Function windowLocation(ByVal title As String, ByRef rect As myWindowRect) As Boolean
        Dim proc As Process = findProcess(title)
        If proc Is Nothing Then Return False
        Try
            Dim r As New myWindowRect
            If Not GetWindowRect(proc.MainWindowHandle, r) Then Return False
            rect = r
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Shared Sub waitForWindowtoClose(ByVal title As String)
        Do While findProcess(title) IsNot Nothing
            Threading.Thread.Sleep(1000)
        Loop
    End Sub

    Private Shared Function findProcess(ByVal title As String) As Process
        If String.IsNullOrEmpty(title) Then Return Nothing
        Return Process.GetProcesses().FirstOrDefault(Function(p) p.MainWindowTitle <> "" AndAlso p.MainWindowTitle.ToLower.Contains(title.ToLower))
    End Function
End Class
