' Sends a single file to the Windows Recycle Bin through the shell32 SHFileOperation call.
' arRecycle fills a layout-neutral SHFILEOPSTRUCT. SHFileOperation then copies it into the 32- or
' 64-bit layout chosen from IntPtr.Size and calls the matching import of the same native entry
' point. Afterwards it copies the structure back, so fields such as fAnyOperationsAborted reach
' the caller. The three structures hold identical fields and differ only in their packing.
Option Strict Off
Option Explicit On 

Imports Autodesk.Revit.UI
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.Attributes
<Autodesk.Revit.Attributes.Transaction(TransactionMode.Manual), Autodesk.Revit.Attributes.Journaling(Autodesk.Revit.Attributes.JournalingMode.UsingCommandData), System.CLSCompliant(False)>
Public Class sendToRecycle
    ''' <summary>
    ''' Shell values: FO_DELETE selects a delete, FOF_ALLOWUNDO sends deleted files to the Recycle
    ''' Bin, and FOF_NOCONFIRMATION suppresses the confirmation prompt.
    ''' </summary>
    Private Const FO_DELETE As Short = &H3S
    Private Const FOF_ALLOWUNDO As Short = &H40S
    Private Const FOF_NOCONFIRMATION As Short = &H10S

    ''' <summary>
    ''' Layout used when IntPtr.Size is 4; Pack:=2 places the fields on 2-byte boundaries instead of
    ''' their natural alignment.
    ''' </summary>
    <System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Sequential, Pack:=2, CharSet:=System.Runtime.InteropServices.CharSet.Unicode)>
    Public Structure SHFILEOPSTRUCT32
        Public hwnd As IntPtr
        Public wFunc As UInteger
        Public pFrom As String
        Public pTo As String
        Public fFlags As UShort
        Public fAnyOperationsAborted As Integer
        Public hNameMappings As IntPtr
        <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPWStr)> _
        Public lpszProgressTitle As String
        Public Sub New(ByVal initializer As SHFILEOPSTRUCT)
            hwnd = initializer.hwnd
            wFunc = initializer.wFunc
            pFrom = initializer.pFrom
            pTo = initializer.pTo
            fFlags = initializer.fFlags
            fAnyOperationsAborted = initializer.fAnyOperationsAborted
            hNameMappings = initializer.hNameMappings
            lpszProgressTitle = initializer.lpszProgressTitle
        End Sub
    End Structure
    ''' <summary>
    ''' Layout used when IntPtr.Size is 8, with 8-byte packing.
    ''' </summary>
    <System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Sequential, Pack:=8, CharSet:=System.Runtime.InteropServices.CharSet.Unicode)>
    Public Structure SHFILEOPSTRUCT64
        Public hwnd As IntPtr
        Public wFunc As UInteger
        Public pFrom As String
        Public pTo As String
        Public fFlags As UShort
        Public fAnyOperationsAborted As Integer
        Public hNameMappings As IntPtr
        <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPWStr)> _
        Public lpszProgressTitle As String
        Public Sub New(ByVal initializer As SHFILEOPSTRUCT)
            hwnd = initializer.hwnd
            wFunc = initializer.wFunc
            pFrom = initializer.pFrom
            pTo = initializer.pTo
            fFlags = initializer.fFlags
            fAnyOperationsAborted = initializer.fAnyOperationsAborted
            hNameMappings = initializer.hNameMappings
            lpszProgressTitle = initializer.lpszProgressTitle
        End Sub
    End Structure
    ''' <summary>
    ''' Managed working copy without layout attributes; it is never passed to native code directly,
    ''' only copied into and back out of the sized structures.
    ''' </summary>
    Public Structure SHFILEOPSTRUCT
        Public hwnd As IntPtr
        Public wFunc As UInteger
        Public pFrom As String
        Public pTo As String
        Public fFlags As UShort
        Public fAnyOperationsAborted As Integer
        Public hNameMappings As IntPtr
        <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPWStr)> _
        Public lpszProgressTitle As String
        Public Sub CopyFrom(ByVal initializer As SHFILEOPSTRUCT32)
            hwnd = initializer.hwnd
            wFunc = initializer.wFunc
            pFrom = initializer.pFrom
            pTo = initializer.pTo
            fFlags = initializer.fFlags
            fAnyOperationsAborted = initializer.fAnyOperationsAborted
            hNameMappings = initializer.hNameMappings
            lpszProgressTitle = initializer.lpszProgressTitle
        End Sub

        Public Sub CopyFrom(ByVal initializer As SHFILEOPSTRUCT64)
            hwnd = initializer.hwnd
            wFunc = initializer.wFunc
            pFrom = initializer.pFrom
            pTo = initializer.pTo
            fFlags = initializer.fFlags
            fAnyOperationsAborted = initializer.fAnyOperationsAborted
            hNameMappings = initializer.hNameMappings
            lpszProgressTitle = initializer.lpszProgressTitle
        End Sub
    End Structure

    Private Enum MachineType
        unknown = 0
        win32 = 1
        win64 = 2
    End Enum


    ''' <summary>
    ''' lpFileOp is ByRef so that the fields copied back after the native call reach the caller.
    ''' </summary>
    Public Shared Function SHFileOperation(ByRef lpFileOp As SHFILEOPSTRUCT) As Integer
        Dim mac = sendToRecycle.GetMachineType()
        Dim result As Integer
        Select Case mac
            Case MachineType.win32
                Dim lp32 As New SHFILEOPSTRUCT32(lpFileOp)
                result = SHFileOperation32(lp32)
                lpFileOp.CopyFrom(lp32)
                Exit Select
            Case MachineType.win64
                Dim lp64 As New SHFILEOPSTRUCT64(lpFileOp)
                result = SHFileOperation64(lp64)
                lpFileOp.CopyFrom(lp64)
                Exit Select
            Case Else
                ' Reached only when IntPtr.Size is neither 4 nor 8.
                Throw New ArgumentException("Hell, what kind of computer are you using? It's not 32 and not 64 bit")
        End Select
        Return result
    End Function
    Private Shared Function GetMachineType() As MachineType
        ' For example, IntPtr.Size 8 gives 64 bits and so MachineType.win64.
        Dim bits = IntPtr.Size * 8
        Select Case bits
            Case 32
                Return MachineType.win32
            Case 64
                Return MachineType.win64
            Case Else
                Return MachineType.unknown
        End Select
    End Function

    ''' <summary>
    ''' Both imports bind the same shell32 export and differ only in the structure layout they
    ''' marshal.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("shell32.dll", EntryPoint:="SHFileOperation", CharSet:=System.Runtime.InteropServices.CharSet.Unicode)>
    Public Shared Function SHFileOperation32(ByRef lpFileOp As SHFILEOPSTRUCT32) As Integer
    End Function

    <System.Runtime.InteropServices.DllImport("shell32.dll", EntryPoint:="SHFileOperation", CharSet:=System.Runtime.InteropServices.CharSet.Unicode)>
    Public Shared Function SHFileOperation64(ByRef lpFileOp As SHFILEOPSTRUCT64) As Integer
    End Function


    Public Shared Function arRecycle(ByRef sPath As String) As Integer

        Dim SHFileStruct As New sendToRecycle.SHFILEOPSTRUCT

        ' A missing file shows a message box and returns -1 without calling the shell.
        If Not System.IO.File.Exists(sPath) Then

            MsgBox("Could not find " _
                   & sPath & "." & vbCrLf _
                   & "Please verify the path.")
            Return (-1)

        End If

        'We check to see whether the file exists here.
        'The Shell API will confirm that for you when
        'doing a delete operation, however, doing it
        'yourself will allow you to confirm the path.

        With SHFileStruct
            .wFunc = FO_DELETE
            ' pFrom is a list of null-terminated paths closed by one extra null; the appended
            ' vbNullChar and the terminator added by marshaling form that double null. GetFullPath
            ' makes the path absolute, which the shell needs for the delete to be undoable.
            .pFrom = System.IO.Path.GetFullPath(sPath) & vbNullChar
            'Note the vbNullChar at the end here.
            'It will cause you no end of pain if you
            'miss it.
            .pTo = vbNullChar
            'This one is not strictly necessary, as it
            'is not used for a delete. However,
            'it does no harm to add it.
            .fFlags = FOF_ALLOWUNDO Or FOF_NOCONFIRMATION
            ' The shell shows this title only when FOF_SIMPLEPROGRESS is set, and these flags do
            ' not include it.
            .lpszProgressTitle = "Sending " & sPath _
                & " to the Recycle Bin"
        End With

        'Let's do it.
        Try

            ' The shell's status code is not read here; any exception, such as the unknown-machine
            ' case, is shown in a message box instead.
            SHFileOperation(SHFileStruct)

        Catch ex As Exception

            MsgBox(ex.Message)

        End Try
        ' Returns 0 whenever the file existed, whatever the shell reported.
        Return (0)
    End Function

End Class
