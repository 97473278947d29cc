' Plain stand-in for the CAD host's add-in manifest library (namespace Autodesk.RevitAddIns),
' written from ZentaDex's calls only; no registry serves it. It reads the .addin manifests of a
' folder: XML files whose RevitAddIns root holds AddIn entries, each with a Type attribute
' (Application, Command or DBApplication) and an Assembly element naming the add-in's file.

Public Class RevitAddInItem
    Public Property Assembly As String = ""
End Class

Public Class RevitAddInApplication
    Inherits RevitAddInItem
End Class

Public Class RevitAddInCommand
    Inherits RevitAddInItem
End Class

Public Class RevitAddInDBApplication
    Inherits RevitAddInItem
End Class

Public Class RevitAddInManifest
    Public ReadOnly Property AddInApplications As New List(Of RevitAddInApplication)
    Public ReadOnly Property AddInCommands As New List(Of RevitAddInCommand)
    Public ReadOnly Property AddInDBApplications As New List(Of RevitAddInDBApplication)
End Class

Public Class AddInManifestUtility

    ''' <summary>
    ''' One manifest for each .addin file of the folder that reads; a file that does not read is
    ''' left out and its path is added to errors with the reason. A missing folder gives none.
    ''' </summary>
    Public Shared Function GetRevitAddInManifests(folder As String, errors As Dictionary(Of String, String)) As List(Of RevitAddInManifest)
        Dim res As New List(Of RevitAddInManifest)
        If String.IsNullOrEmpty(folder) OrElse Not IO.Directory.Exists(folder) Then Return res
        For Each f As String In IO.Directory.GetFiles(folder, "*.addin")
            Try
                Dim root As XElement = XDocument.Load(f).Root
                If root Is Nothing OrElse root.Name.LocalName <> "RevitAddIns" Then Throw New FormatException("The root element is not RevitAddIns.")
                Dim m As New RevitAddInManifest
                For Each a As XElement In root.Elements().Where(Function(e) e.Name.LocalName = "AddIn")
                    Dim asm As String = a.Elements().Where(Function(e) e.Name.LocalName = "Assembly").Select(Function(e) e.Value.Trim()).FirstOrDefault()
                    Select Case If(CStr(a.Attribute("Type")), "")
                        Case "Application" : m.AddInApplications.Add(New RevitAddInApplication With {.Assembly = If(asm, "")})
                        Case "Command" : m.AddInCommands.Add(New RevitAddInCommand With {.Assembly = If(asm, "")})
                        Case "DBApplication" : m.AddInDBApplications.Add(New RevitAddInDBApplication With {.Assembly = If(asm, "")})
                    End Select
                Next
                res.Add(m)
            Catch ex As Exception
                If errors IsNot Nothing Then errors(f) = ex.Message
            End Try
        Next
        Return res
    End Function
End Class
