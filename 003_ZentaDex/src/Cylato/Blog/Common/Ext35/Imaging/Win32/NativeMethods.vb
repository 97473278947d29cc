' Declares COM interop contracts for the Windows shell and its thumbnail support.
' IShellFolder.EnumObjects, given ESHCONTF flags, yields an IEnumIDList whose Next hands out item
' PIDLs one at a time. Those PIDLs feed BindToObject, GetDisplayNameOf or GetUIObjectOf, which can
' produce an IExtractImage. IExtractImage is asked for its location and size through GetLocation
' before Extract returns a bitmap handle. The shell allocates PIDLs and returned strings, and
' IMalloc releases them.
Imports System.Runtime.InteropServices
Imports System.Text

Namespace Cylato.Blog.Common.Ext35.Imaging.Win32

#Region "IShellFolder"

''' <summary>
''' With PreserveSig, Next returns its HRESULT: 0 when an item was fetched and 1 (S_FALSE) when the
''' list is exhausted. rgelt is a single ByRef IntPtr, so celt must be 1.
''' </summary>
<ComImport(), Guid("000214F2-0000-0000-C000-000000000046"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)> _
Friend Interface IEnumIDList
    <PreserveSig()> _
    Function [Next](celt As Integer, ByRef rgelt As IntPtr, ByRef pceltFetched As Integer) As Integer
    ''' <summary>
    ''' Without PreserveSig, a failing HRESULT from Skip, Reset or Clone is raised as a managed
    ''' exception.
    ''' </summary>
    Sub Skip(celt As Integer)
    Sub Reset()
    Sub Clone(ByRef ppenum As IEnumIDList)
End Interface

'typedef enum tagSHCONTF 
'{ 
'    SHCONTF_FOLDERS = 0x0020 // only want folders enumerated (FOLDER) 
'    , SHCONTF_NONFOLDERS = 0x0040 // include non folders 
'    , SHCONTF_INCLUDEHIDDEN = 0x0080 // show items normally hidden 
'    , SHCONTF_INIT_ON_FIRST_NEXT = 0x0100 // allow EnumObject() to return before validating enum 
'    , SHCONTF_NETPRINTERSRCH = 0x0200 // hint that client is looking for printers 
'    , SHCONTF_SHAREABLE = 0x0400 // hint that client is looking sharable resources (remote shares) 
'    , SHCONTF_STORAGE = 0x0800 // include all items with accessible storage and their ancestors 
'    , SHCONTF_FLATLIST = 0x4000 // 
'} SHCONTF; 
<Flags()> _
Friend Enum ESHCONTF
    ''' <summary>
    ''' The members combine as bits: FOLDERS Or NONFOLDERS gives &amp;H60 and lists both kinds, and
    ''' adding INCLUDEHIDDEN gives &amp;HE0.
    ''' </summary>
    SHCONTF_FOLDERS = &H20
    SHCONTF_NONFOLDERS = &H40
    SHCONTF_INCLUDEHIDDEN = &H80
End Enum

'typedef enum tagSHGDN 
'{ 
'    SHGDN_NORMAL = 0 
'    , SHGDN_INFOLDER = 1 
'    , SHGDN_FORADDRESSBAR = 16384 
'    , SHGDN_FORPARSING = 32768 
'} SHGDNF; 
<Flags()> _
Friend Enum ESHGDN
    ''' <summary>
    ''' SHGDN_INFOLDER Or SHGDN_FORPARSING = 32769 asks for the parsing name relative to the folder,
    ''' while FORPARSING alone gives the full parsing name.
    ''' </summary>
    SHGDN_NORMAL = 0
    SHGDN_INFOLDER = 1
    SHGDN_FORADDRESSBAR = 16384
    SHGDN_FORPARSING = 32768
End Enum

<Flags()> _
Friend Enum ESTRRET
    ''' <summary>
    ''' These values mark which member of the returned STRRET holds the name. WSTR means a
    ''' shell-allocated wide string pointer.
    ''' </summary>
    STRRET_WSTR = &H0
    STRRET_OFFSET = &H1
    STRRET_CSTR = &H2
End Enum

''' <summary>
''' Declaration order defines the vtable slots, so reordering or removing a method breaks every call
''' after it. All methods return raw HRESULTs, where 0 means success.
''' </summary>
<ComImport(), Guid("000214E6-0000-0000-C000-000000000046"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)> _
Friend Interface IShellFolder
    <PreserveSig()> _
    Function ParseDisplayName(hwndOwner As IntPtr, pbcReserved As IntPtr, <MarshalAs(UnmanagedType.LPWStr)> lpszDisplayName As [String], ByRef pchEaten As Integer, _
     ByRef ppidl As IntPtr, ByRef pdwAttributes As Integer) As Integer

    ''' <summary>
    ''' A success code such as S_FALSE can come back with ppenumIDList left as Nothing when there is
    ''' nothing to enumerate.
    ''' </summary>
    <PreserveSig()> _
    Function EnumObjects(hwndOwner As IntPtr, <MarshalAs(UnmanagedType.[U4])> grfFlags As ESHCONTF, ByRef ppenumIDList As IEnumIDList) As Integer

    ''' <summary>
    ''' ppvOut is typed as IShellFolder, so riid must be IShellFolder's IID for the returned pointer
    ''' to match.
    ''' </summary>
    <PreserveSig()> _
    Function BindToObject(pidl As IntPtr, pbcReserved As IntPtr, ByRef riid As Guid, ByRef ppvOut As IShellFolder) As Integer

    <PreserveSig()> _
    Function BindToStorage(pidl As IntPtr, pbcReserved As IntPtr, ByRef riid As Guid, ppvObj As IntPtr) As Integer

    <PreserveSig()> _
    Function CompareIDs(lParam As IntPtr, pidl1 As IntPtr, pidl2 As IntPtr) As Integer

    <PreserveSig()> _
    Function CreateViewObject(hwndOwner As IntPtr, ByRef riid As Guid, ppvOut As IntPtr) As Integer

    ''' <summary>
    ''' rgfInOut is in/out: set the attribute bits to test, and bits that do not apply to the item
    ''' are cleared on return.
    ''' </summary>
    <PreserveSig()> _
    Function GetAttributesOf(cidl As Integer, apidl As IntPtr, <MarshalAs(UnmanagedType.[U4])> ByRef rgfInOut As ESFGAO) As Integer

    ''' <summary>
    ''' apidl passes the address of one PIDL, so cidl is 1. ppvOut comes back as IUnknown and is
    ''' cast to the interface named by riid, such as IExtractImage.
    ''' </summary>
    <PreserveSig()> _
    Function GetUIObjectOf(hwndOwner As IntPtr, cidl As Integer, ByRef apidl As IntPtr, ByRef riid As Guid, _
       ByRef rgfReserved As Integer, ByRef ppvOut As IUnknown) As Integer

    <PreserveSig()> _
    Function GetDisplayNameOf(pidl As IntPtr, <MarshalAs(UnmanagedType.[U4])> uFlags As ESHGDN, ByRef lpName As STRRET_CSTR) As Integer

    <PreserveSig()> _
    Function SetNameOf(hwndOwner As IntPtr, pidl As IntPtr, _
        <MarshalAs(UnmanagedType.LPWStr)> lpszName As String, <MarshalAs(UnmanagedType.[U4])> uFlags As ESHCONTF, _
        ByRef ppidlOut As IntPtr) As Integer
End Interface
#End Region

<ComImport(), Guid("00000000-0000-0000-C000-000000000046"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)> _
Friend Interface IUnknown
    <PreserveSig()> _
    Function QueryInterface(ByRef riid As Guid, ByRef pVoid As IntPtr) As IntPtr
    <PreserveSig()> _
    Function AddRef() As IntPtr
    <PreserveSig()> _
    Function Release() As IntPtr
End Interface

<Guid("00000002-0000-0000-C000-000000000046"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown), ComImport()> _
Friend Interface IMalloc
    <PreserveSig()> _
    Function Alloc(cb As Integer) As IntPtr
    <PreserveSig()> _
    Function Realloc(pv As IntPtr, cb As Integer) As IntPtr
    <PreserveSig()> _
    Sub Free(pv As IntPtr)
    <PreserveSig()> _
    Function GetSize(pv As IntPtr) As Integer
    <PreserveSig()> _
    Function DidAlloc(pv As IntPtr) As Integer
    <PreserveSig()> _
    Sub HeapMinimize()
End Interface
End Namespace

Namespace Cylato.Blog.Common.Ext35.Imaging.Win32

#Region "IExtractImage"

'EXTRACTIMAGE.H
<ComImport(), Guid("BB2E617C-0920-11d1-9A0B-00C04FC2D6C1"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)> _
Interface IExtractImage
    ''' <summary>
    ''' With PreserveSig, a failing HRESULT is returned as the Integer result. pszPathBuffer needs
    ''' capacity of at least cchMax characters.
    ''' </summary>
    <PreserveSig()> _
    Function GetLocation(<Out(), MarshalAs(UnmanagedType.LPWStr)> pszPathBuffer As StringBuilder, cchMax As Integer, _
       ByRef pdwPriority As Integer, ByRef prgSize As SIZE, dwRecClrDepth As Integer, ByRef pdwFlags As IEIFLAG) As Integer

    ''' <summary>
    ''' On success phBmpThumbnail holds an HBITMAP that the caller owns and must release with
    ''' DeleteObject.
    ''' </summary>
    <PreserveSig()> _
    Function Extract(ByRef phBmpThumbnail As IntPtr) As Integer
End Interface

''' <summary>
''' Sequential layout reproduces the native SIZE of two 32-bit integers. For example, cx = 96 and cy
''' = 96 request a 96×96 thumbnail through GetLocation's prgSize.
''' </summary>
<StructLayout(LayoutKind.Sequential)> _
Public Structure SIZE
    Public cx As Integer
    Public cy As Integer
End Structure

#End Region
End Namespace
