' Stand-in for the Windows scripting runtime's FileSystemObject (ProgId Scripting.FileSystemObject): a
' plain stand-in written from the late-bound calls in 003_ZentaDex/src/Utils.41.vb (writelogold), holding
' only the members called there. Text files are written for real through System.IO, lines ending in
' CR LF.
Imports System.IO
Imports System.Runtime.InteropServices

Namespace Global.Scripting

    ''' <summary>What CreateObject("Scripting.FileSystemObject") makes.</summary>
    <ComVisible(True), ProgId("Scripting.FileSystemObject")>
    Public Class FileSystemObject
        ''' <summary>A new, empty text file; an existing one is replaced only when Overwrite is True.</summary>
        Public Function CreateTextFile(FileName As String, Optional Overwrite As Boolean = True) As TextStream
            Return New TextStream(New FileStream(FileName, If(Overwrite, FileMode.Create, FileMode.CreateNew)))
        End Function

        ''' <summary>IOMode 8 appends to the file (making it when missing), 2 writes it anew; 1, reading,
        ''' has no members here to read with.</summary>
        Public Function OpenTextFile(FileName As String, Optional IOMode As Integer = 1) As TextStream
            If IOMode = 1 Then Throw New NotSupportedException("Reading a TextStream is not part of this stand-in.")
            Return New TextStream(New FileStream(FileName, If(IOMode = 8, FileMode.Append, FileMode.Create)))
        End Function
    End Class

    Public Class TextStream
        Private ReadOnly writer As StreamWriter

        Friend Sub New(s As Stream)
            writer = New StreamWriter(s) With {.NewLine = vbCrLf}
        End Sub

        Public Sub WriteLine(Optional Text As String = "")
            writer.WriteLine(Text)
        End Sub

        Public Sub Close()
            writer.Dispose()
        End Sub
    End Class

End Namespace
