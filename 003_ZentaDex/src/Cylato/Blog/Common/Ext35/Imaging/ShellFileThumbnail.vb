Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Windows.Media.Imaging
Imports ZentaDex.Cylato.Blog.Common.Ext35.Imaging.Win32

Namespace Cylato.Blog.Common.Ext35.Imaging

''' <summary>
''' The thumbnail the Windows shell shows for a file, read through the file's folder
''' (IShellFolder) and its thumbnail extractor (IExtractImage). Where the shell is missing the
''' calls throw (DllNotFoundException or COMException), as they do for a file without a thumbnail.
''' </summary>
Public Class ShellFileThumbnail
    Implements IDisposable

    <DllImport("shell32.dll")> _
    Private Shared Function SHGetDesktopFolder(ByRef ppshf As IShellFolder) As Integer
    End Function

    <DllImport("gdi32.dll")> _
    Private Shared Function DeleteObject(hObject As IntPtr) As Boolean
    End Function

    Private ReadOnly mPath As String
    Private mFolders As New List(Of Object)

    Public Sub New(path As String)
        mPath = System.IO.Path.GetFullPath(path)
    End Sub

    ''' <summary>
    ''' Returns a thumbnail at most pixels wide and high. keepAspect keeps the picture's
    ''' proportions; highQuality asks for the better rendering over the faster one.
    ''' </summary>
    Public Function ExtractImage(pixels As Integer, keepAspect As Boolean, highQuality As Boolean) As BitmapSource
        Dim desktop As IShellFolder = Nothing
        Marshal.ThrowExceptionForHR(SHGetDesktopFolder(desktop))
        mFolders.Add(desktop)
        Dim folder As IShellFolder = Nothing
        Dim pidlFolder As IntPtr = parse(desktop, System.IO.Path.GetDirectoryName(mPath))
        Try
            Marshal.ThrowExceptionForHR(desktop.BindToObject(pidlFolder, IntPtr.Zero, GetType(IShellFolder).GUID, folder))
            mFolders.Add(folder)
        Finally
            Marshal.FreeCoTaskMem(pidlFolder)
        End Try
        Dim pidlFile As IntPtr = parse(folder, System.IO.Path.GetFileName(mPath))
        Dim hBmp As IntPtr = IntPtr.Zero
        Try
            Dim unk As IUnknown = Nothing
            Marshal.ThrowExceptionForHR(folder.GetUIObjectOf(IntPtr.Zero, 1, pidlFile, GetType(IExtractImage).GUID, 0, unk))
            mFolders.Add(unk)
            Dim extractor As IExtractImage = CType(unk, IExtractImage)
            Dim size As New SIZE With {.cx = pixels, .cy = pixels}
            Dim flags As IEIFLAG = IEIFLAG.IEIFLAG_ORIGSIZE
            If keepAspect Then flags = flags Or IEIFLAG.IEIFLAG_ASPECT
            If highQuality Then flags = flags Or IEIFLAG.IEIFLAG_QUALITY
            Dim location As New StringBuilder(260)
            extractor.GetLocation(location, location.Capacity, 0, size, 32, flags)
            extractor.Extract(hBmp)
            Dim bms As BitmapSource = System.Windows.Interop.Imaging.CreateBitmapSourceFromHBitmap(hBmp, IntPtr.Zero, System.Windows.Int32Rect.Empty, BitmapSizeOptions.FromEmptyOptions())
            bms.Freeze()
            Return bms
        Finally
            Marshal.FreeCoTaskMem(pidlFile)
            If hBmp <> IntPtr.Zero Then DeleteObject(hBmp)
        End Try
    End Function

    Private Shared Function parse(folder As IShellFolder, name As String) As IntPtr
        Dim eaten As Integer = 0, attributes As Integer = 0
        Dim pidl As IntPtr = IntPtr.Zero
        Marshal.ThrowExceptionForHR(folder.ParseDisplayName(IntPtr.Zero, IntPtr.Zero, name, eaten, pidl, attributes))
        Return pidl
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each o As Object In mFolders
            If o IsNot Nothing AndAlso Marshal.IsComObject(o) Then Marshal.ReleaseComObject(o)
        Next
        mFolders.Clear()
    End Sub
End Class

End Namespace
