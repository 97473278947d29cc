''' <summary>
''' Holds a shared string constant; the private constructor prevents creating instances.
''' </summary>
Public NotInheritable Class ConstData
    Public Const InSessionName As String = "<In-Session>"

    Private Sub New()
    End Sub

End Class
