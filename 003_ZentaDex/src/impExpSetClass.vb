' Holds one named import/export set: an output file, a list of category names, a list of parameter
' names, and two flags for type versus instance and names versus ids. BuildName and Description
' derive text from these fields, and isValid reports whether any category has been chosen.
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Structure

Public Class impExpSetClass
    Private mFileName As String
    Public ReadOnly Property BuildName() As String
        Get
            ' Joins the categories with dashes and cuts the result through mySubString with 20,
            ' then appends labels that myAsString picks from the two flags, so the category part
            ' stays short however long the list is.
            Return mySubString(myAsString(mCatsStr, "-"), 20) & "-" & myAsString(mType, "Instance", "Type") & "-" & myAsString(mUseNames, "IDS", "Names")
        End Get
    End Property
    Public ReadOnly Property Description As String
        Get
            ' Uses } as a line marker and swaps every one for vbNewLine at the end, so a } inside
            ' the name, file name or any category or parameter text also becomes a line break.
            Dim res As String = "Name: " & mName & "}" &
                            "Output file: " & mFileName & "}" &
                            "Categories: " & mySubString(myAsString(mCatsStr, " / "), 60) & "}" &
                            "Parameters: " & mySubString(myAsString(mParsStr, " / "), 60) & "}"
            res &= "Uses Type: " & mType.ToString & "}" &
                    "Use Names: " & mUseNames.ToString
            Return res.Replace("}", vbNewLine)
        End Get
    End Property

    Private mName As String

    Private mCatsStr As List(Of String)

    Private mType As Boolean
    Private mUseNames As Boolean
    Private mParsStr As List(Of String)

    Public ReadOnly Property isValid() As Boolean
        Get
            ' Only categories count, so an empty or missing parameter list still leaves the set
            ' valid.
            If mCatsStr IsNot Nothing AndAlso
            mCatsStr.Count > 0 Then Return True
            Return False
        End Get
    End Property


#Region "properties"
    Public Property FileName() As String
        Get
            Return mFileName
        End Get
        Set(ByVal value As String)
            mFileName = value
        End Set
    End Property


    Public Property Name() As String
        Get
            Return mName
        End Get
        Set(ByVal value As String)
            mName = value
        End Set
    End Property

    Public Property Categories() As List(Of String)
        Get
            ' Returns the list itself, so changes the caller makes to it change this set too.
            Return mCatsStr
        End Get
        Set(ByVal value As List(Of String))
            mCatsStr = value
        End Set
    End Property

    Public Property UseTypes() As Boolean
        Get
            Return mType
        End Get
        Set(ByVal value As Boolean)
            mType = value
        End Set
    End Property

    Public Property UseNames() As Boolean
        Get
            Return mUseNames
        End Get
        Set(ByVal value As Boolean)
            mUseNames = value
        End Set
    End Property
    Public Property Parameters() As List(Of String)
        Get
            Return mParsStr
        End Get
        Set(ByVal value As List(Of String))
            mParsStr = value
        End Set
    End Property

#End Region

End Class
