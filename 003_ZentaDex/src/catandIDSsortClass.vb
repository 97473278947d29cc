' Orders myCatandIDS entries by category name using String.Compare, which places Nothing names
' first.
Imports System.Collections.Generic

Public Class catandIDSsortClass
    Implements IComparer(Of myCatandIDS)

    Public Function Compare(x As myCatandIDS, y As myCatandIDS) As Integer Implements IComparer(Of myCatandIDS).Compare
        Return String.Compare(x.Name, y.Name)
    End Function

End Class
