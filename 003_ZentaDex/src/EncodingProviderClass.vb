''' <summary>
''' Returns Nothing for every code page and every encoding name, so this provider supplies no
''' encodings of its own.
''' </summary>
Public Class EncodingProviderClass
    Inherits System.Text.EncodingProvider

    Public Overrides Function GetEncoding(codepage As Integer) As System.Text.Encoding
        Return Nothing
    End Function

    Public Overrides Function GetEncoding(name As String) As System.Text.Encoding
        Return Nothing
    End Function

End Class
