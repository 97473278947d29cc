' Pairs a Revit Material with a Double distance in one mutable object: the constructor sets both,
' and each property reads or replaces its value independently, without any checks.
Imports System.Runtime.InteropServices.Marshal
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Selection
Imports Autodesk.Revit.ApplicationServices

Imports Autodesk.Revit.Exceptions
Imports myTransactions = ZentaDex.Transactions
Imports myCopyPasteOption = Autodesk.Revit.DB.CopyPasteOptions
Imports myException = Autodesk.Revit.Exceptions
Imports myExtensions = ZentaDex.Extensions
Imports myUtils = ZentaDex.Utils
Imports myVMUtils = ZentaDex.ViewsAndMatsUtils

Public Class myMatClass
    Private mMat As Material
    Private mDist As Double

    ''' <summary>
    ''' Keeps both arguments exactly as given, so a Nothing material or a zero or negative distance
    ''' is stored unchanged.
    ''' </summary>
    Public Sub New(ByVal m As Material, ByVal d As Double)
        mMat = m
        mDist = d
    End Sub

    Public Property Material() As Material
        Get
            Return mMat
        End Get
        Set(ByVal value As Material)
            mMat = value
        End Set
    End Property

    Public Property Distance() As Double
        Get
            Return mDist
        End Get
        Set(ByVal value As Double)
            mDist = value
        End Set
    End Property

End Class
