' Pairs a Revit Face with a Transform in two plain read/write properties; nothing links or checks
' them, and both start as Nothing.
Imports Autodesk.Revit.DB

Public Class myMultiFace
    Private mRefFace As Face
    Private mTransform As Transform

    Public Property Transform As Transform
        Get
            Transform = mTransform
        End Get
        Set(value As Transform)
            mTransform = value
        End Set
    End Property
    Public Property ReferenceFace As Face
        Get
            Return mRefFace
        End Get
        Set(value As Face)
            mRefFace = value
        End Set

    End Property

End Class
