' Defines shared enumerations for import and export formats, view or sheet visibility, and
' responses. The OpenRevitOleStorage namespace adds platform, product, document and worksharing
' categories, and each of those four ends with an Unknown member as a fallback.
Option Explicit On
Option Strict On

Imports ZentaDex.OpenRevitOleStorage

Imports Autodesk.Revit
Imports Autodesk.Revit.ApplicationServices


Public Enum ImportFormat
    DWG
    IMAGE
    GBXML
    Inventor
End Enum

Public Enum ExportFormat
    DWG
    DXF
    SAT
    DWF
    DWFx
    GBXML
    FBX
    DGN
    Civil3D
    Image
End Enum

Public Enum VisibleType
    VT_ViewOnly
    VT_SheetOnly
    VT_BothViewAndSheet
    VT_None
End Enum

Public Enum afResponse
    rAbort
    rContinue
    rRestart
    rSkip
    rOpen
    rIgnore
End Enum

Namespace OpenRevitOleStorage
Public Enum PlatformType
    x86
    x64
    ' ReSharper disable once InconsistentNaming
    Unknown
End Enum

Public Enum ProductType
    Architecture
    ''' <summary>
    ''' The brackets escape Structure because it is a reserved word in Visual Basic.
    ''' </summary>
    [Structure]
    MEP
    ' ReSharper disable once InconsistentNaming
    Unknown
End Enum

Public Enum DocumentType
    Project
    Family
    ProjectTemplate
    FamilyTemplate
    ' ReSharper disable once InconsistentNaming
    Unknown
End Enum

Public Enum WorkSharingMode
    NotEnabled
    Local
    Central
    ' ReSharper disable once InconsistentNaming
    Unknown
End Enum
End Namespace
