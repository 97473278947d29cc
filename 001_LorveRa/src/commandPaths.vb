''' <summary>
''' The folder that formUtils.browseForFile starts in and remembers (saved as BelnoRio SaveTo); the
''' rest of ZentaDex.Command is 002's command.vb, linked into this project.
''' </summary>
Partial Public Class command
    Public Shared arSaveTo As String = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
End Class
