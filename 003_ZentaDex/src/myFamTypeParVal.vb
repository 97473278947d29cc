Imports Autodesk.Revit
Imports Autodesk.Revit.DB

''' <summary>
''' Holds one pending parameter change for a family type: the type and parameter names, the existing
''' and new values as text, and the document they belong to. Values are stored as given, with no
''' checking or conversion.
''' </summary>
Public Class myFamTypeParVal

    Private _TypeName As String
    Private _ParameterName As String
    Private _exiVal As String
    Private _newVal As String
    Private _Doc As DB.Document

    ''' <summary>
    ''' Name of family type holding the parameter.
    ''' </summary>
    Public Property TypeName() As String
        Get
            Return _TypeName
        End Get
        Set(ByVal value As String)
            _TypeName = value
        End Set
    End Property
    ''' <summary>
    ''' Name of parameter.
    ''' </summary>
    Public Property ParameterName() As String
        Get
            Return _ParameterName
        End Get
        Set(ByVal value As String)
            _ParameterName = value
        End Set
    End Property
    ''' <summary>
    ''' Existing Value of Parameter.
    ''' </summary>
    Public Property exiVal() As String
        Get
            Return _exiVal
        End Get
        Set(ByVal value As String)
            _exiVal = value
        End Set
    End Property
    ''' <summary>
    ''' New Value for parameter.
    ''' </summary>
    Public Property newVal() As String
        Get
            Return _newVal
        End Get
        Set(ByVal value As String)
            _newVal = value
        End Set
    End Property

    ''' <summary>
    ''' Document for paraemeter value.
    ''' </summary>
    Public Property Doc() As DB.Document
        Get
            Return _Doc
        End Get
        Set(ByVal value As DB.Document)
            _Doc = value
        End Set
    End Property
End Class
