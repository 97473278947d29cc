' Plain stand-in for the host API's discipline namespaces under Autodesk.Revit.DB (Architecture, Mechanical, Plumbing,
' Electrical, Structure, Visual, IFC, Events), written from the plug-in's calls: the declarations of the types that it
' names there, placed where the plug-in qualifies or imports them. Members go into the area files.

Namespace Autodesk.Revit.DB.Architecture

    Partial Public Class Room : Inherits SpatialElement
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class TopographySurface : Inherits Element
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class TopographyEditScope
    End Class

End Namespace

Namespace Autodesk.Revit.DB.Mechanical

    Partial Public Class Space : Inherits SpatialElement
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class SpaceTag : Inherits SpatialElementTag
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class Zone : Inherits Element
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class MEPBuildingConstruction : Inherits ElementType
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class DuctSettings : Inherits Element
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class DuctSizeSettings : Inherits Element
        Friend Sub New()
        End Sub
    End Class

End Namespace

Namespace Autodesk.Revit.DB.Plumbing

    Partial Public Class PipeSettings : Inherits Element
        Friend Sub New()
        End Sub
    End Class

End Namespace

Namespace Autodesk.Revit.DB.Electrical

    Partial Public Class ElectricalSetting : Inherits Element
        Friend Sub New()
        End Sub
    End Class

End Namespace

Namespace Autodesk.Revit.DB.Structure

    Partial Public Class StructuralConnectionType : Inherits ElementType
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class StructuralSettings : Inherits Element
        Friend Sub New()
        End Sub
    End Class

End Namespace

Namespace Autodesk.Revit.DB.Visual

    Partial Public Class Asset
    End Class

    Partial Public Class AssetProperty
    End Class

    Partial Public Class AssetPropertyString : Inherits AssetProperty
    End Class

    ' Names of the unified bitmap asset's properties, as the plug-in looks them up.
    Partial Public NotInheritable Class UnifiedBitmap
        Private Sub New()
        End Sub

        Public Const UnifiedbitmapBitmap As String = "UnifiedbitmapBitmap"
    End Class

End Namespace

Namespace Autodesk.Revit.DB.IFC

    Partial Public NotInheritable Class ExporterIFCUtils
        Private Sub New()
        End Sub
    End Class

End Namespace

Namespace Autodesk.Revit.DB.Events

    Partial Public Class DocumentOpeningEventArgs : Inherits EventArgs
    End Class

    Partial Public Class DocumentClosingEventArgs : Inherits EventArgs
    End Class

    Partial Public Class FailuresProcessingEventArgs : Inherits EventArgs
    End Class

    Partial Public Class DocumentSynchronizingWithCentralEventArgs : Inherits EventArgs
    End Class

    Partial Public Class DocumentSynchronizedWithCentralEventArgs : Inherits EventArgs
    End Class

End Namespace
