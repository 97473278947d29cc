' Holds one set of view-creation settings: view type and template, scale, view count, name
' templates for views and sheets, whether to create a sheet, level, title block and tagging
' options. Tag mode, tag categories, tag rotation and tag origin are each stored twice, as text
' and as a typed value, and setting either property of a pair refreshes the other. Several setters
' normalise their input: level, title block and type names keep only the text before the first
' backslash, and scope set and multi-category family fall back to fixed defaults. The constructor
' either copies another instance field by field or sets a few defaults.
Imports Autodesk.Revit.DB


Public Class myViewCreatorClass
    Private mEnabled As Boolean
    Private mDescription As String
    Private mViewTypeStr As String
    Private mViewTemplateTypeStr As String
    Private mScale As String
    Private mViewCount As String
    Private mViewNameTemplateStr As String
    Private mViewSheetNameTemplateStr As String
    Private mSheetNameTemplateStr As String
    Private mSheetNumberTemplateStr As String
    Private mCreateSheet As Boolean
    Private mTag As Boolean
    Private mTagModeStr As String
    Private mTagMode As TagMode
    Private mTagCatsStr As String
    Private mTagCats As List(Of Category)
    Private mTagClash As Boolean
    Private mTagRotationStr As String
    Private mTagRotation As Utils.tagRot
    Private mTagOriginStr As String
    Private mtagOrigin As tagView.textOrigin
    Private mTagLeaders As Boolean

    ''' <summary>
    ''' With no source, only Enabled, Description, Tag, CreateSheet and TagSubFams get values. The
    ''' string fields stay Nothing until they are set, so members that call methods on them, such as
    ''' UsesStaticNames, need them assigned first.
    ''' </summary>
    Public Sub New(Optional myvc As myViewCreatorClass = Nothing)
        If myvc IsNot Nothing Then
            mEnabled = myvc.Enabled
            mDescription = myvc.Description
            mViewTypeStr = myvc.mViewTypeStr
            mViewTemplateTypeStr = myvc.mViewTemplateTypeStr
            mScale = myvc.Scale
            mViewCount = myvc.ViewCount
            mViewNameTemplateStr = myvc.mViewNameTemplateStr
            mViewSheetNameTemplateStr = myvc.mViewSheetNameTemplateStr
            mSheetNameTemplateStr = myvc.mSheetNameTemplateStr
            mSheetNumberTemplateStr = myvc.mSheetNumberTemplateStr
            mCreateSheet = myvc.mCreateSheet
            mTag = myvc.mTag
            mTagModeStr = myvc.mTagModeStr
            mTagMode = myvc.mTagMode
            mTagCatsStr = myvc.mTagCatsStr
            ' This copies the list reference, so the copy and its source share one category list,
            ' and changes to its contents show in both.
            mTagCats = myvc.mTagCats
            mTagClash = myvc.mTagClash
            mTagRotationStr = myvc.mTagRotationStr
            mTagOriginStr = myvc.mTagRotationStr
            mTagRotation = myvc.mTagRotation
            mTagOriginStr = myvc.mTagOriginStr
            mtagOrigin = myvc.mtagOrigin
            mTagLeaders = myvc.mTagLeaders
            ' These fields are declared further down the class; copying them here lets a copy
            ' carry the scope, level, title block and multi-tag settings too.
            mScopeSet = myvc.mScopeSet
            mLevel = myvc.mLevel
            mTblock = myvc.mTblock
            mMultiTagCatFam = myvc.mMultiTagCatFam
            mTagSubFams = myvc.mTagSubFams
        Else
            mEnabled = True
            mDescription = "New"
            mTag = False
            mCreateSheet = True
            mTagSubFams = False
        End If
    End Sub

    ''' <summary>
    ''' For example, "Plan &lt;Level&gt;" gives False and "Plan A" gives True. The view name
    ''' template must be set first, since Contains is called on it.
    ''' </summary>
    Function UsesStaticNames() As Boolean
        'Returns false if the view name template contains "<" and
        'therefore has the possibility to use variables ie level value.
        Return mViewNameTemplateStr.Contains("<") = False
    End Function

    Private mTagSubFams As Boolean

    Public Property TagSubFams As Boolean
        Get
            Return mTagSubFams
        End Get
        Set(value As Boolean)
            mTagSubFams = value
        End Set
    End Property


    Private mScopeSet As String

    ''' <summary>
    ''' A missing or whitespace value reads and writes as "Major", so the getter never returns blank
    ''' text, even on an instance where this property was never set.
    ''' </summary>
    Public Property ScopeSet As String
        Get
            If String.IsNullOrWhiteSpace(mScopeSet) Then
                Return "Major"
            Else
                Return mScopeSet
            End If

        End Get
        Set(value As String)
            If String.IsNullOrWhiteSpace(value) Then
                mScopeSet = "Major"
            Else
                mScopeSet = value
            End If
        End Set
    End Property

    Private mMultiTagCatFam As String

    Public Property MultiTagCatFamily As String
        Get
            Return mMultiTagCatFam
        End Get
        Set(value As String)
            ' And binds tighter than OrElse, so a value survives only when it is non-blank and
            ' either contains a colon or is exactly <None>. For example, "Doors:Tag" is kept,
            ' while "Doors" and "" become <None>. The getter still returns Nothing until this
            ' setter has run.
            If String.IsNullOrWhiteSpace(value) OrElse
                Not value.Contains(":") And
                Not value.Equals("<None>") Then
                value = "<None>"
            End If
            mMultiTagCatFam = value
        End Set
    End Property

    Private mLevel As String

    Public Property Level As String
        Get
            Return mLevel
        End Get
        Set(value As String)
            ' Keeps the text before the first backslash, so "Level 1\x" stores "Level 1". A
            ' Nothing value throws here because Contains is called on it.
            If value.Contains("\") Then
                mLevel = value.Split("\").First
            Else
                mLevel = value
            End If

        End Set
    End Property
    Private mTblock As String

    Public Property Tblock As String
        Get
            Return mTblock
        End Get
        Set(value As String)
            ' Uses the same trimming as Level: only the text before the first backslash is stored,
            ' and Nothing throws.
            If value.Contains("\") Then
                mTblock = value.Split("\").First
            Else
                mTblock = value
            End If
        End Set
    End Property

    Public Property Enabled As Boolean
        Get
            Return mEnabled
        End Get
        Set(value As Boolean)
            mEnabled = value
        End Set
    End Property

    Public Property Description As String
        Get
            Return mDescription
        End Get
        Set(value As String)
            mDescription = value
        End Set
    End Property

    Public Property ViewTypeString As String
        Get
            Return mViewTypeStr
        End Get
        Set(value As String)
            ' Keeps the text before the first backslash. If value is Nothing, the exception is
            ' swallowed and the previous type string stays.
            Try
                mViewTypeStr = value.Split("\").First
            Catch ex As Exception

            End Try
        End Set
    End Property

    Public Property ViewTemplateTypeString As String
        Get
            Return mViewTemplateTypeStr
        End Get
        Set(value As String)
            ' Follows the same rule as ViewTypeString: the text before the first backslash is
            ' stored, and a value that fails leaves the field unchanged.
            Try
                mViewTemplateTypeStr = value.Split("\").First
            Catch ex As Exception

            End Try
        End Set
    End Property

    Public Property Scale As String
        Get
            Return mScale
        End Get
        Set(value As String)
            mScale = value
        End Set
    End Property

    Public Property ViewCount As String
        Get
            Return mViewCount
        End Get
        Set(value As String)
            mViewCount = value
        End Set
    End Property

    ''' <summary>
    ''' Declared without a type, so this property and the two sheet name template properties below
    ''' are Object; the setter converts the value to String when storing it.
    ''' </summary>
    Public Property ViewNameTemplateString
        Get
            Return mViewNameTemplateStr
        End Get
        Set(value)
            mViewNameTemplateStr = value
        End Set
    End Property

    Public Property ViewSheetNameTemplateString
        Get
            Return mViewSheetNameTemplateStr
        End Get
        Set(value)
            mViewSheetNameTemplateStr = value
        End Set
    End Property

    Public Property SheetNameTemplateString
        Get
            Return mSheetNameTemplateStr
        End Get
        Set(value)
            mSheetNameTemplateStr = value
        End Set
    End Property

    Public Property SheetNumberTemplateString As String
        Get
            Return mSheetNumberTemplateStr
        End Get
        Set(value As String)
            mSheetNumberTemplateStr = value
        End Set
    End Property

    Public Property CreateSheet As Boolean
        Get
            Return mCreateSheet
        End Get
        Set(ByVal value As Boolean)
            mCreateSheet = value
        End Set
    End Property

    Public Property Tag As Boolean
        Get
            Return mTag
        End Get
        Set(value As Boolean)
            mTag = value
        End Set
    End Property

    Public Property TagModeString As String
        Get
            Return mTagModeStr
        End Get
        Set(value As String)
            ' Blank input changes nothing. Any other text is stored as the string, but the typed
            ' mode changes only when the text equals the ToString name of one of the three listed
            ' TagMode members. An unknown name therefore leaves the string and the enum out of
            ' step.
            If Not String.IsNullOrWhiteSpace(value) Then
                mTagModeStr = value
                Select Case value
                    Case TagMode.TM_ADDBY_CATEGORY.ToString
                        mTagMode = TagMode.TM_ADDBY_CATEGORY
                    Case TagMode.TM_ADDBY_MULTICATEGORY.ToString
                        mTagMode = TagMode.TM_ADDBY_MULTICATEGORY
                    Case TagMode.TM_ADDBY_MULTI_RCAT_MFAM.ToString
                        mTagMode = TagMode.TM_ADDBY_MULTI_RCAT_MFAM
                End Select
            End If

        End Set
    End Property

    Public Property TagMode As TagMode
        Get
            Return mTagMode
        End Get
        Set(value As TagMode)
            Try
                ' Writing the enum also rewrites the string from the member name, so the two agree
                ' after this setter.
                mTagMode = value
                mTagModeStr = value.ToString
            Catch ex As Exception

            End Try
        End Set
    End Property

    Public Property TagCatsString As String
        Get
            Return mTagCatsStr
        End Get
        Set(value As String)
            If Not String.IsNullOrWhiteSpace(value) Then
                mTagCatsStr = value
                ' The string is a backslash-separated list of names. Utils.getcatsfromstringlist
                ' receives the split list, and its result replaces the typed list. Blank input
                ' leaves both fields as they were.
                mTagCats = Utils.getcatsfromstringlist(value.Split("\").ToList)
            End If

        End Set
    End Property

    Public Property TagCats As List(Of Category)
        Get
            Return mTagCats
        End Get
        Set(value As List(Of Category))
            ' Rebuilds the text form as the category names joined by backslashes, which is the
            ' format TagCatsString splits on. Doors and Walls give Doors\Walls, and an empty list
            ' gives an empty string. A value of Nothing is ignored.
            If value IsNot Nothing Then
                mTagCats = value
                mTagCatsStr = ""
                For Each c As Category In value
                    mTagCatsStr &= c.Name & "\"
                Next
                mTagCatsStr = mTagCatsStr.trimEnd("\")
            End If
        End Set
    End Property

    Public Property TagClash As Boolean
        Get
            Return mTagClash
        End Get
        Set(value As Boolean)
            mTagClash = value
        End Set
    End Property

    Public Property TagRotationString As String
        Get
            Return mTagRotationStr
        End Get
        Set(value As String)
            mTagRotationStr = value
            ' Accepts either the member name or its numeric form from ToString("D"). Any other
            ' text, including blank, maps to Free while the raw string is still kept, so "abc"
            ' stores "abc" with rotation Free.
            Select Case value
                Case Utils.tagRot.Horizontal.ToString, Utils.tagRot.Horizontal.ToString("D")
                    mTagRotation = Utils.tagRot.Horizontal
                Case Utils.tagRot.Vertical.ToString, Utils.tagRot.Vertical.ToString("D")
                    mTagRotation = Utils.tagRot.Vertical
                Case Else
                    mTagRotation = Utils.tagRot.Free
            End Select
        End Set
    End Property

    Public Property TagRotation As Utils.tagRot
        Get
            Return mTagRotation
        End Get
        Set(value As Utils.tagRot)
            mTagRotation = value
            ' Stores the member name, which the string setter above maps back to the same member.
            mTagRotationStr = value.ToString
        End Set
    End Property

    Public Property TagOriginString As String
        Get
            Return mTagOriginStr
        End Get
        Set(value As String)
            mTagOriginStr = value
            ' Only the nine names listed are matched. Any other text is kept as the string but
            ' leaves the typed origin at its previous value, unlike rotation, which falls back to
            ' Free.
            Select Case value
                Case tagView.textOrigin.None.ToString
                    mtagOrigin = tagView.textOrigin.None
                Case tagView.textOrigin.BottomLeft.ToString
                    mtagOrigin = tagView.textOrigin.BottomLeft
                Case tagView.textOrigin.BottomRight.ToString
                    mtagOrigin = tagView.textOrigin.BottomRight
                Case tagView.textOrigin.BottomCenter.ToString
                    mtagOrigin = tagView.textOrigin.BottomCenter
                Case tagView.textOrigin.MiddleCenter.ToString
                    mtagOrigin = tagView.textOrigin.MiddleCenter
                Case tagView.textOrigin.MiddleLeft.ToString
                    mtagOrigin = tagView.textOrigin.MiddleLeft
                Case tagView.textOrigin.TopCenter.ToString
                    mtagOrigin = tagView.textOrigin.TopCenter
                Case tagView.textOrigin.TopLeft.ToString
                    mtagOrigin = tagView.textOrigin.TopLeft
                Case tagView.textOrigin.TopRight.ToString
                    mtagOrigin = tagView.textOrigin.TopRight
            End Select
        End Set
    End Property

    Public Property TagOrigin As tagView.textOrigin
        Get
            Return mtagOrigin
        End Get
        Set(value As tagView.textOrigin)
            mtagOrigin = value
            ' Stores the member name so that the string form matches the typed origin.
            mTagOriginStr = value.ToString
        End Set
    End Property

    Public Property TagLeaders As Boolean
        Get
            Return mTagLeaders
        End Get
        Set(value As Boolean)
            mTagLeaders = value
        End Set
    End Property

End Class
