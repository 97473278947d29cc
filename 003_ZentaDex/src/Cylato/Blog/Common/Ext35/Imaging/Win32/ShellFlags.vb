Imports System.Runtime.InteropServices

Namespace Cylato.Blog.Common.Ext35.Imaging.Win32

''' <summary>
''' Item attributes that IShellFolder.GetAttributesOf reads and writes (the shell's SFGAO bits).
''' </summary>
<Flags()> _
Friend Enum ESFGAO
    SFGAO_FOLDER = &H20000000
    SFGAO_FILESYSTEM = &H40000000
End Enum

''' <summary>
''' A display name as IShellFolder.GetDisplayNameOf returns it when uType is STRRET_CSTR: the text
''' follows uType as a fixed block of 260 ANSI characters.
''' </summary>
<StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Ansi)> _
Friend Structure STRRET_CSTR
    Public uType As ESTRRET
    <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=260)> _
    Public [cStr] As String
End Structure

''' <summary>
''' How IExtractImage renders a thumbnail (the shell's IEIFLAG bits).
''' </summary>
<Flags()> _
Friend Enum IEIFLAG
    IEIFLAG_ASYNC = &H1
    IEIFLAG_CACHE = &H2
    IEIFLAG_ASPECT = &H4
    IEIFLAG_OFFLINE = &H8
    IEIFLAG_SCREEN = &H20
    IEIFLAG_ORIGSIZE = &H40
    IEIFLAG_QUALITY = &H200
End Enum

End Namespace
