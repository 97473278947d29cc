''' <summary>
''' One shared parameter as the parameter picker lists it: its name, its group in the shared
''' parameter file and its data type name.
''' </summary>
Public Class par
    Public Property Name As String
    Public Property Group As String
    Public Property Type As String
End Class
