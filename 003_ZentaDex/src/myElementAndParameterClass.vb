' Holds a Revit element together with one of its parameters, so both can be passed or stored as a
' single object.
Imports Autodesk.Revit

Public Class myElementAndParameterClass

    Private mElem As DB.Element
    Private mPar As DB.Parameter

    Public Property Parameter() As DB.Parameter
        Get
            Return mPar
        End Get
        Set(ByVal value As DB.Parameter)
            mPar = value
        End Set
    End Property
    Public Property Element() As DB.Element
        Get
            Return mElem
        End Get
        Set(ByVal value As DB.Element)
            mElem = value
        End Set
    End Property

End Class
