Partial Class ProcessFilesForm
    Inherits System.Windows.Forms.Form

End Class
