''' <summary>
''' Pairs an old name with a new name.
''' </summary>
Public Class myResolvedPars
    Public Property oldName As String
    Public Property newName As String
End Class
