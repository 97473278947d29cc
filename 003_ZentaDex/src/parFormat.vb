' Holds display settings for one parameter column: its name, header text, orientation, alignment
' and whether it is totalled.
Imports Autodesk.Revit.DB
Public Class parFormat
    Private mName As String
    Private mHead As String
    ''' <summary>
    ''' Orientation and alignment start as Horizontal and Left, so an instance whose setters are
    ''' never called still has these texts, while Name and Header stay Nothing and Total stays
    ''' False.
    ''' </summary>
    Private mOri As String = "Horizontal"
    Private mAli As String = "Left"
    Private mTot As Boolean
    Public Property Name() As String
        Get
            Return mName
        End Get
        Set(ByVal value As String)
            mName = value
        End Set
    End Property
    Public Property Header() As String
        Get
            Return mHead
        End Get
        Set(ByVal value As String)
            mHead = value
        End Set
    End Property
    Public Property Orientation() As String
        Get
            Return mOri
        End Get
        Set(ByVal value As String)
            mOri = value
        End Set
    End Property
    Public Property Alignment() As String
        Get
            Return mAli
        End Get
        Set(ByVal value As String)
            mAli = value
        End Set
    End Property
    Public Property Total() As Boolean
        Get
            Return mTot
        End Get
        Set(ByVal value As Boolean)
            mTot = value
        End Set
    End Property
End Class
