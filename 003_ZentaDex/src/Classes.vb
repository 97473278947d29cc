' Holds parameter data gathered from a Revit document, plus a simple pairing of old and new
' element ids. projParClass is mostly a property bag, but the ID, CatFamStr, FamilyId, Family and
' Categories getters fill in missing values on demand. They derive these from each other through
' three cached values: the family, its element id and a "family/category" text string. Those
' lookups go through helper functions and the active document. FoundIn decides how ID and
' Categories resolve, and myCompareProjParClass treats two records as one parameter by name and
' GUID, with "Not Used" matching any GUID.
Imports Autodesk.Revit.DB

''' <summary>
''' Pairs an element's id before an operation with its id afterwards; both values are only stored
''' and returned.
''' </summary>
Public Class myOldNewElementIDs
    Private mOld As ElementId
    Private mNew As ElementId

    Property OldID As ElementId
        Get
            Return mOld
        End Get
        Set(value As ElementId)
            mOld = value
        End Set
    End Property

    Property NewID As ElementId
        Get
            Return mNew
        End Get
        Set(value As ElementId)
            mNew = value
        End Set
    End Property
End Class
Public Class projParClass
    Private mDrivDim As Boolean
    Private mDrivForm As Boolean
    Private mFormula As String
    Private mElemCount As Long
    Private mReporting As Boolean
    Property BuiltinParGroup As BuiltInParameterGroup
    ''' <summary>
    ''' Cached text in the form "FamilyName/CategoryName", or a list of category names joined with
    ''' "/", which CatFamStr, FamilyId, Family and Categories read and fill.
    ''' </summary>
    Private mCatFamStr As String
    Property GUIDConflict As Boolean
    Property CanVaryinGroups As Boolean

    Private mID As ElementId
    Private mName As String
    Private mIsReadOnly As Boolean
    Private mIsType As Boolean
    Private mGUID As String
    Private mCats As CategorySet
    Private mVisible As Boolean
    'Parameter Types
    Private mParType As ForgeTypeId
    Private mFamily As Family
    Private mFamilyID As ElementId
    ''' <summary>
    ''' Origin tag; the values "SharedParameterElement", any text containing "Global", and "Project"
    ''' change how ID and Categories resolve.
    ''' </summary>
    Private mFoundIn As String
    Private mDefinition As InternalDefinition
    Private mParameter As Parameter
    Private mFamilyParameter As FamilyParameter
    Private mGlobalParameter As GlobalParameter
    Private mValue As String
    Private mParameterGroup As String
    Private mIsShared As Boolean
    Private _Description As String
    Property ID() As ElementId
        Get
            ' Resolves lazily only when no id was set; for any other FoundIn value the result
            ' stays Nothing.
            If mID Is Nothing Then
                If mFoundIn = "SharedParameterElement" Then
                    ' A single match by name is taken as is; with several matches the stored GUID
                    ' text picks one, and the shared-parameter result is not cached in mID, so the
                    ' lookup repeats on each read.
                    Dim coll As List(Of SharedParameterElement) = getallSharedparameterelements(mName, Nothing)
                    If coll.Count = 1 Then
                        Return coll.First.Id
                    Else
                        For Each par As SharedParameterElement In coll
                            If par.GuidValue.ToString = mGUID Then
                                Return par.Id
                            End If
                        Next
                    End If


                ElseIf mFoundIn IsNot Nothing AndAlso mFoundIn.Contains("Global") Then
                    ' Global parameters are looked up by name in the active document and the
                    ' result is cached in mID.
                    mID = GlobalParametersManager.FindByName(MYactiveDoc.doc, mName)
                End If
            End If

            Return mID
        End Get
        Set(ByVal Value As ElementId)
            mID = Value

        End Set
    End Property
    Property CatFamStr() As String
        Get

            ' A non-blank stored string always wins, even if the family or categories change
            ' later.
            If Not String.IsNullOrWhiteSpace(mCatFamStr) Then
                Return mCatFamStr
            Else
                If mFamily IsNot Nothing Then
                    ' For example, family "Door" in category "Doors" gives "Door/Doors", so the
                    ' family name is always the first segment.
                    mCatFamStr = mFamily.Name & "/" & mFamily.FamilyCategory.Name
                ElseIf mCats IsNot Nothing Then
                    'can only be categories
                    Dim str As String = ""
                    ' Without a family, category names are joined with "/", so "Walls" and
                    ' "Floors" become "Walls/Floors/" before the trailing separator is handled.
                    For Each ncat As Category In mCats
                        str = str & ncat.Name & "/"
                    Next
                    str = trimEnd(str, "/")
                    mCatFamStr = str
                End If
                ' Stays Nothing when there is neither a family nor a category set.
                Return mCatFamStr
            End If

        End Get
        Set(ByVal value As String)
            mCatFamStr = value
        End Set
    End Property
    Property IsReporting As Boolean
        Get
            Return mReporting
        End Get
        Set(value As Boolean)
            mReporting = value
        End Set
    End Property
    Property ElementCount() As Long
        Get
            Return mElemCount
        End Get
        Set(ByVal Value As Long)
            mElemCount = Value
        End Set
    End Property
    Property Formula() As String
        Get
            Return mFormula

        End Get
        Set(ByVal Value As String)
            mFormula = Value

        End Set
    End Property
    Property IsDimensionDriven() As Boolean
        Get
            Return mDrivDim
        End Get
        Set(ByVal Value As Boolean)
            mDrivDim = Value
        End Set
    End Property
    Property isFormulaDriven() As Boolean
        Get
            Return mDrivForm
        End Get
        Set(ByVal Value As Boolean)
            mDrivForm = Value
        End Set
    End Property
    Property FamilyId() As ElementId
        Get
            ' Resolves only once; after that the cached id is returned even if mFamily is later
            ' replaced through the field.
            If mFamilyID Is Nothing Then
                If mFamily IsNot Nothing Then
                    mFamilyID = mFamily.Id
                Else
                    ' Reads the field rather than the CatFamStr property, so a string that was
                    ' never stored is not built here; the text before the first "/" is looked up
                    ' as a family name.
                    If Not String.IsNullOrWhiteSpace(mCatFamStr) Then
                        If mCatFamStr.Contains("/") Then
                            Dim nar() As String = mCatFamStr.Split("/")
                            mFamily = getFamilybyName(nar(0), Nothing)
                            If mFamily IsNot Nothing Then
                                mFamilyID = mFamily.Id
                            End If
                        End If
                    End If

                End If
            End If
            Return mFamilyID
        End Get
        Set(ByVal Value As ElementId)
            mFamilyID = Value
        End Set
    End Property
    Property IsShared() As Boolean
        Get
            Return mIsShared
        End Get
        Set(ByVal Value As Boolean)
            mIsShared = Value
        End Set
    End Property
    Property ParameterGroup() As String
        Get
            Return mParameterGroup
        End Get
        Set(ByVal Value As String)
            mParameterGroup = Value
        End Set
    End Property
    Property Value() As String
        Get
            Return mValue
        End Get
        Set(ByVal Value As String)
            mValue = Value
        End Set
    End Property
    Property Parameter() As Parameter
        Get
            Return mParameter
        End Get
        Set(ByVal Value As Parameter)
            mParameter = Value
        End Set
    End Property
    Property familyParameter() As FamilyParameter
        Get
            Return mFamilyParameter
        End Get
        Set(ByVal Value As FamilyParameter)
            mFamilyParameter = Value
        End Set
    End Property
    Property GlobalParameter() As GlobalParameter
        Get
            Return mGlobalParameter
        End Get
        Set(ByVal Value As GlobalParameter)
            mGlobalParameter = Value
        End Set
    End Property
    Property Definition() As InternalDefinition
        Get
            Return mDefinition
        End Get
        Set(ByVal Value As InternalDefinition)
            mDefinition = Value
        End Set
    End Property
    Property FoundIn() As String
        Get
            Return mFoundIn
        End Get
        Set(ByVal Value As String)
            mFoundIn = Value
        End Set
    End Property
    Property Family() As Family
        Get
            If mFamily Is Nothing Then
                ' Goes through the CatFamStr property, which may first build and cache the string
                ' from the family or categories; only the first "/" segment is used as a family
                ' name, and its id is cached alongside.
                If Not String.IsNullOrWhiteSpace(CatFamStr) Then
                    If CatFamStr.Contains("/") Then
                        Dim nar() As String = CatFamStr.Split("/")
                        mFamily = getFamilybyName(nar(0), Nothing)
                        If mFamily IsNot Nothing Then
                            mFamilyID = mFamily.Id
                        End If
                    End If
                End If
            End If
            Return mFamily
        End Get
        Set(ByVal Value As Family)
            mFamily = Value
            ' Keeps mFamilyID in step with the assigned family; assigning Nothing leaves the old
            ' id in place.
            If Value IsNot Nothing Then
                mFamilyID = mFamily.Id
            End If
        End Set
    End Property
    Property ParameterType() As ForgeTypeId
        Get
            Return mParType
        End Get
        Set(ByVal Value As ForgeTypeId)
            mParType = Value
        End Set
    End Property
    ReadOnly Property SharedParameterFileDataType As String
        Get
            ' With no definition, the parameter type's text is returned, and any exception from
            ' that is swallowed.
            If mDefinition Is Nothing Then
                Try
                    Return ParameterType.ToString
                Catch ex As Exception
                End Try
            End If
            Dim str As String
            Try
                ' Uses Revit's display label for the definition's spec; if that throws, the
                ' pole-count and load-classification specs map to fixed upper-case names.
                str = LabelUtils.GetLabelForSpec(mDefinition.GetDataType)
            Catch ex As Exception
                Select Case mDefinition.GetDataType
                    Case SpecTypeId.Int.NumberOfPoles
                        str = "NOOFPOLES"
                    Case SpecTypeId.Reference.LoadClassification
                        str = "LOADCLASSIFICATION"
                    Case Else
                        str = LabelUtils.GetLabelForSpec(mDefinition.GetDataType)
                End Select


            End Try
            Return str


        End Get
    End Property
    Property Categories() As CategorySet
        Get
            ' A set that exists but is empty is treated as missing, so it is rebuilt on the next
            ' read.
            If mCats IsNot Nothing AndAlso mCats.Size > 0 Then
                Return mCats
            Else

                ' A family that was deleted or otherwise became invalid is fetched again by its id
                ' before its category is used.
                If mFamily Is Nothing OrElse Not mFamily.IsValidObject Then
                    If mFamilyID IsNot Nothing Then
                        mFamily = CType(myGetElement(mFamilyID, Nothing), Family)
                    End If
                End If


                ' When a family is found, its category is wrapped in a one-item set and cached.
                If mFamily IsNot Nothing AndAlso mFamily.FamilyCategory IsNot Nothing Then
                    Dim mycat As New CategorySet
                    mycat.Insert(mFamily.FamilyCategory)
                    mCats = mycat
                    Return mCats
                End If
            End If
            'then couldn't find a Family so check CatFamStr and try to build a family category set from Familyname/category
            If mFamilyID IsNot Nothing Then

                mFamily = CType(myGetElement(mFamilyID, Nothing), Family)
                If mFamily IsNot Nothing AndAlso mFamily.FamilyCategory IsNot Nothing Then
                    Dim mycat As New CategorySet
                    mycat.Insert(mFamily.FamilyCategory)
                    mCats = mycat
                    Return mCats
                End If
            End If
            If Not String.IsNullOrWhiteSpace(mCatFamStr) Then
                Dim nar() As String = mCatFamStr.Split("/")
                Dim mycatset As New CategorySet
                Dim st As Integer = 1
                ' The first segment is normally the family name and is skipped: "Door/Doors"
                ' yields only "Doors". A string without "/", or any string when FoundIn is
                ' "Project", is read from the first segment, so "Walls/Floors" gives both
                ' categories.
                If Not mCatFamStr.Contains("/") Or mFoundIn = "Project" Then st = 0
                For i As Integer = st To nar.GetUpperBound(0)
                    Dim str As String = nar(i)
                    Dim badbip As BuiltInCategory = BuiltInCategory.INVALID
                    Dim ncat As Category = getCat(str, "", Nothing, badbip)
                    ' Names that getCat cannot resolve are dropped, so the cached set can be
                    ' smaller than the segment count, or empty.
                    If ncat IsNot Nothing Then
                        mycatset.Insert(ncat)
                    End If
                Next
                mCats = mycatset
                Return mCats
            End If

            ' Nothing is returned only when there is no family, no family id and no stored string.
            Return Nothing
        End Get
        Set(ByVal Value As CategorySet)
            mCats = Value

        End Set
    End Property
    Property Description As String
        Get
            Return _Description
        End Get
        Set(value As String)
            _Description = value
        End Set
    End Property
    Property Name() As String
        Get
            Return mName
        End Get
        Set(ByVal Value As String)
            mName = Value
        End Set
    End Property
    Property isUserModifiable() As Boolean
        Get
            ' Returns the field named mIsReadOnly, which the setter below writes directly.
            Return mIsReadOnly
        End Get
        Set(ByVal Value As Boolean)
            mIsReadOnly = Value
        End Set
    End Property
    Property isType() As Boolean
        Get
            Return mIsType
        End Get
        Set(ByVal Value As Boolean)
            mIsType = Value
        End Set
    End Property
    Public Property isKey As Boolean = False
    Property GUID() As String
        Get
            Return mGUID
        End Get
        Set(ByVal Value As String)
            mGUID = Value
        End Set
    End Property
    Property isVisible() As Boolean
        Get
            Return mVisible
        End Get
        Set(ByVal Value As Boolean)
            mVisible = Value
        End Set
    End Property

End Class
Friend Class myCompareProjParClass
    Implements IEqualityComparer(Of projParClass)

    Public Function Equals1(x As projParClass, y As projParClass) As Boolean Implements IEqualityComparer(Of projParClass).Equals
        ' Names must match exactly. GUIDs must then match, or either side must be "Not Used"; for
        ' example, "Width" with "Not Used" equals "Width" with any GUID.
        Return x.Name = y.Name AndAlso (x.GUID = y.GUID Or (x.GUID = "Not Used" Or y.GUID = "Not Used"))
    End Function

    Public Function GetHashCode1(obj As projParClass) As Integer Implements IEqualityComparer(Of projParClass).GetHashCode
        ' Every record hashes to 0, so hashed operations such as Distinct or a HashSet compare
        ' each pair through Equals1.
        Return 0
    End Function
End Class
