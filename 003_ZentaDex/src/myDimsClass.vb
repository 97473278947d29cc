' Holds a set of dimensioning options as plain get/set properties: a style name, a separation
' distance and eight on/off switches. Each property reads and writes only its own backing field,
' with no validation or cross-checks, so any combination of values is accepted. Until set, the
' style is Nothing, the separation is 0 and every switch is False.
Option Explicit On
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports System 
Imports Autodesk.Revit
Imports Autodesk.Revit.Attributes

Public Class myDimsClass
    Private mStyle As String
    ''' <summary>
    ''' Stored as given with no range check; zero or negative values pass through unchanged.
    ''' </summary>
    Private mSeperation As Double
    Private mOverall As Boolean
    Private mGrids As Boolean
    Private mOpenings As Boolean
    Private mAllWallLayers As Boolean
    ''' <summary>
    ''' Backing fields for the four properties declared first; the other six properties use the
    ''' m-prefixed fields above.
    ''' </summary>
    Private _OffsetSmallDimensions As Boolean
    Private _minimumOffsetUp As Boolean
    Private _Leaders As Boolean
    Private _CoreFaces As Boolean

    Property OffsetSmallDimensions() As Boolean
        Get
            Return _OffsetSmallDimensions
        End Get
        Set(ByVal value As Boolean)
            _OffsetSmallDimensions = value
        End Set
    End Property

    Property minimumOffsetUp() As Boolean
        Get
            Return _minimumOffsetUp
        End Get
        Set(ByVal value As Boolean)
            _minimumOffsetUp = value
        End Set
    End Property

    Property Leaders() As Boolean
        Get
            Return _Leaders
        End Get
        Set(ByVal value As Boolean)
            _Leaders = value
        End Set
    End Property

    Property CoreFaces() As Boolean
        Get
            Return _CoreFaces
        End Get
        Set(ByVal value As Boolean)
            _CoreFaces = value
        End Set
    End Property


    Property AllWallLayers() As Boolean

        Get
            Return mAllWallLayers
        End Get

        Set(ByVal value As Boolean)
            mAllWallLayers = value
        End Set
    End Property

    ''' <summary>
    ''' Returns Nothing if never assigned, so callers reading it must handle a missing style.
    ''' </summary>
    Property DimStyle() As String

        Get
            Return mStyle
        End Get

        Set(ByVal value As String)
            mStyle = value
        End Set
    End Property

    Property Seperation() As Double

        Get
            Return mSeperation
        End Get

        Set(ByVal value As Double)
            mSeperation = value
        End Set
    End Property

    Property OverallDim() As Boolean

        Get
            Return mOverall
        End Get

        Set(ByVal value As Boolean)
            mOverall = value
        End Set
    End Property

    Property Grids() As Boolean

        Get
            Return mGrids
        End Get

        Set(ByVal value As Boolean)
            mGrids = value
        End Set
    End Property

    ''' <summary>
    ''' Like the other switches, this reads False unless a caller sets it.
    ''' </summary>
    Property Openings() As Boolean

        Get
            Return mOpenings
        End Get

        Set(ByVal value As Boolean)
            mOpenings = value
        End Set
    End Property


End Class
