' Holds the dimension data gathered for one element: its faces, a list of RL values, overall, top,
' bottom and mid values, the element id, and a placement line given by a location and direction.
' Most properties only store what callers set. Width and EndPoint are derived on every read from
' the W_Int parameter of the SuperID element in MYactiveDoc.doc. SuperID, Location and Direction
' must therefore be set before either is read.
Imports Autodesk.Revit.DB

Public Class myPanelDimsClass
    Private m_Faces As List(Of myMultiFace)
    Private m_Rls As List(Of Double)
    Private m_Overall As Double
    Private m_Top As Double
    Private m_Bottom As Double
    Private m_Mid As Double
    Private m_SuperID As ElementId
    Private m_Location As XYZ
    Private m_Direction As XYZ
    Private m_EndPoint As XYZ
    Private m_Width As Double
    Public ReadOnly Property Width As Double
        Get
            ' The parameter is fetched again on each access, so the value follows the element's
            ' current W_Int. CDbl raises an exception if the returned value cannot convert to a
            ' number.
            m_Width = CDbl(Utils.GetSetParVal(MYactiveDoc.doc.GetElement(m_SuperID), "W_Int", "NotSet", False, Nothing, True, Nothing, False, -1, False, False, Nothing, False, False))
            Return m_Width
        End Get
    End Property
    Public Property EndPoint As XYZ
        Get
            ' Recomputed on each read, so any value given to the setter is replaced. For example,
            ' Location (1,0,0), Direction (0,1,0) and Width 3 give (1,3,0). The distance from
            ' Location is Width times Direction's length.
            m_EndPoint = m_Location.Add(m_Direction * Width)
            Return m_EndPoint
        End Get
        Set(value As XYZ)
            m_EndPoint = value
        End Set
    End Property
    Public Property Direction As XYZ
        Get
            Return m_Direction
        End Get
        Set(value As XYZ)
            m_Direction = value
        End Set
    End Property

    Public Property Location As XYZ
        Get
            Return m_Location
        End Get
        Set(value As XYZ)
            m_Location = value
        End Set
    End Property
    Public Property SuperID As ElementId
        Get
            Return m_SuperID
        End Get
        Set(value As ElementId)
            m_SuperID = value
        End Set
    End Property
    Public Property MidRl As Double
        Get
            Return m_Mid
        End Get
        Set(value As Double)
            m_Mid = value
        End Set
    End Property
    Public Property BottomRL As Double
        Get
            Return m_Bottom
        End Get
        Set(value As Double)
            m_Bottom = value
        End Set
    End Property
    Public Property TopRL As Double
        Get
            Return m_Top
        End Get
        Set(value As Double)
            m_Top = value
        End Set
    End Property
    Public Property OverallHeight As Double
        Get
            Return m_Overall
        End Get
        Set(value As Double)
            m_Overall = value
        End Set
    End Property
    ''' <summary>
    ''' Returns the stored list itself, so callers that change it change this object's faces.
    ''' </summary>
    Public Property Faces As List(Of myMultiFace)
        Get
            Return m_Faces
        End Get
        Set(value As List(Of myMultiFace))
            m_Faces = value
        End Set
    End Property
    Public Property RLS As List(Of Double)
        Get
            Return m_Rls
        End Get
        Set(value As List(Of Double))
            m_Rls = value
        End Set
    End Property
End Class
