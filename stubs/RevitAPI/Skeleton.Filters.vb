' Plain stand-in for the host API's element filters that the plug-in creates (Autodesk.Revit.DB and its Architecture
' and Mechanical namespaces), written from its calls: the declarations only; their constructors and Passes are in Filters.vb.

Namespace Autodesk.Revit.DB

    ' ---- filters and rules ----
    Partial Public Class ElementParameterFilter : Inherits ElementFilter
        ''' <summary>
        ''' This filter derives straight from ElementFilter here, whereas in the host API
        ''' ElementParameterFilter is an ElementSlowFilter.
        ''' </summary>
        Friend Sub New()
            MyBase.New(False)
        End Sub
    End Class

    Partial Public Class BoundingBoxIntersectsFilter : Inherits ElementFilter
        ''' <summary>
        ''' The host API's BoundingBoxIntersectsFilter is an ElementQuickFilter; this one derives
        ''' from ElementFilter directly.
        ''' </summary>
        Friend Sub New()
            MyBase.New(False)
        End Sub
    End Class

    Partial Public Class BoundingBoxIsInsideFilter : Inherits ElementFilter
        Friend Sub New()
            MyBase.New(False)
        End Sub
    End Class

    Partial Public Class ElementLevelFilter : Inherits ElementFilter
        Friend Sub New()
            MyBase.New(False)
        End Sub
    End Class

    Partial Public Class FamilyInstanceFilter : Inherits ElementFilter
        Friend Sub New()
            MyBase.New(False)
        End Sub
    End Class

    Partial Public Class FamilySymbolFilter : Inherits ElementFilter
        Friend Sub New()
            MyBase.New(False)
        End Sub
    End Class

    Partial Public Class ElementWorksetFilter : Inherits ElementFilter
        Friend Sub New()
            MyBase.New(False)
        End Sub
    End Class

    Partial Public Class ElementDesignOptionFilter : Inherits ElementFilter
        Friend Sub New()
            MyBase.New(False)
        End Sub
    End Class

    Partial Public Class ElementIntersectsElementFilter : Inherits ElementFilter
        Friend Sub New()
            MyBase.New(False)
        End Sub
    End Class

    Partial Public Class ElementIntersectsSolidFilter : Inherits ElementFilter
        Friend Sub New()
            MyBase.New(False)
        End Sub
    End Class

    Partial Public Class CurveElementFilter : Inherits ElementFilter
        Friend Sub New()
            MyBase.New(False)
        End Sub
    End Class

    Partial Public Class VisibleInViewFilter : Inherits ElementFilter
        Friend Sub New()
            MyBase.New(False)
        End Sub
    End Class

End Namespace

Namespace Autodesk.Revit.DB.Architecture

    Partial Public Class RoomFilter : Inherits ElementFilter
        Public Sub New()
            MyBase.New(False)
        End Sub
    End Class

End Namespace

Namespace Autodesk.Revit.DB.Mechanical

    Partial Public Class SpaceFilter : Inherits ElementFilter
        Public Sub New()
            MyBase.New(False)
        End Sub
    End Class

End Namespace
