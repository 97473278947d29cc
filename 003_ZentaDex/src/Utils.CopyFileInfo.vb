Imports System.IO
Imports System.Security.AccessControl

Partial Public Class Utils

    ''' <summary>
    ''' Ends one row of a log that advancedErrorlogbox shows with "{" between fields and "}"
    ''' between rows.
    ''' </summary>
    Public Const lineSeparator As String = "}"

    ''' <summary>
    ''' A monitor state read as True or False, compared with chkMonitorState's result.
    ''' </summary>
    Enum momState
        [False] = 0
    End Enum

    ''' <summary>
    ''' Gives fileName the properties source had before it was saved or renamed: its creation time,
    ''' and with security its owner and permissions. The last write and access times are kept too
    ''' when asked for. False when the file is missing or a property can't be set.
    ''' </summary>
    Public Shared Function copyFileInfo(fileName As String, source As FileInfo, Optional keepWriteTime As Boolean = False,
                                        Optional keepAccessTime As Boolean = False, Optional security As FileSecurity = Nothing) As Boolean
        If source Is Nothing OrElse Not File.Exists(fileName) Then Return False
        Try
            File.SetCreationTime(fileName, source.CreationTime)
            If keepWriteTime Then File.SetLastWriteTime(fileName, source.LastWriteTime)
            If keepAccessTime Then File.SetLastAccessTime(fileName, source.LastAccessTime)
            If security IsNot Nothing Then File.SetAccessControl(fileName, security)
        Catch ex As Exception
            writelog("copyFileInfo failed for " & fileName & ": " & ex.Message)
            Return False
        End Try
        Return True
    End Function

End Class
