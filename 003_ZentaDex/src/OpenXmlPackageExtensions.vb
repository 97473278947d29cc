''' <summary>
''' Package calls that the files make in the form of OpenXml SDK 2.x, which 3.x (the version the
''' Excel stand-in's ClosedXML needs) no longer holds: Close saves and closes a package, as
''' Dispose now does, and GetPartsCountOfType counts a part's child parts of one type.
''' </summary>
Public Module OpenXmlPackageExtensions

    <System.Runtime.CompilerServices.Extension()>
    Public Sub Close(package As DocumentFormat.OpenXml.Packaging.OpenXmlPackage)
        package.Dispose()
    End Sub

    <System.Runtime.CompilerServices.Extension()>
    Public Function GetPartsCountOfType(Of T As DocumentFormat.OpenXml.Packaging.OpenXmlPart)(container As DocumentFormat.OpenXml.Packaging.OpenXmlPartContainer) As Integer
        Return container.GetPartsOfType(Of T)().Count()
    End Function
End Module
