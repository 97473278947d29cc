' Holds the options for one legend-generation run: filter, page and sheet settings, name
' templates, view family types, tag types, dimension flags, gaps and view scale. Most members are
' plain settings. A few derive values when read: the view extension converted to native units, tag
' family symbols resolved from stored name strings and cached, the dimension type looked up by
' name, and the viewport margin needed for dimensions.
Imports Autodesk.Revit.DB

Public Class myCWLegendClass
    Public Property Filter As String
    Public Property displayUnitType As Integer
    Public Property pageWidth As Double
    Public Property pageHeight As Double
    Public Property SheetSize As String
    ''' <summary>
    ''' Initialized to an empty list, so callers can add to it without creating one first.
    ''' </summary>
    Public Property parametersS As New List(Of String)
    Public Property ViewPlanNameTemplate As String
    Public Property ViewElevNameTemplate As String
    Public Property Preview As String
    Public Property cbRecreateViews As Boolean
    Public Property cbSheet As Boolean
    Public Property SheetNameTemplate As String
    Public Property SheetNumberingTemplate As String

    Public Property PlanType As ViewFamilyType
    Public Property ElevType As ViewFamilyType
    Public Property PlanTypeName As String
    Public Property ElevTypeName As String

    ''' <summary>
    ''' Entered in project units. Code that needs Revit's internal units should read
    ''' ViewExtensionNative instead.
    ''' </summary>
    Public Property ViewExtensionProjectUnits As Double
    Public ReadOnly Property ViewExtensionNative As Double
        Get
            ' The number is formatted as a string and passed through unitsProjtoNative, and the
            ' result is converted back to Double. It is recomputed on every read.
            Return CDbl(unitsProjtoNative(CStr(ViewExtensionProjectUnits), Nothing))
        End Get
    End Property

    Private mPlanTag As FamilySymbol
    Private mTagPlanString As String
    Public Property PlanTag As FamilySymbol
        Get
            ' The lookup runs only when no symbol is cached and a non-blank name exists. A Nothing
            ' result leaves the cache empty, so the next read tries again. While a symbol is
            ' cached, changing TagPlanString does not trigger a new lookup.
            If mPlanTag Is Nothing AndAlso Not String.IsNullOrWhiteSpace(mTagPlanString) Then
                mPlanTag = getTagTypebyFamNameandTypeName(CType(-2005011, BuiltInCategory), mTagPlanString, Nothing)
                Return mPlanTag
            Else
                Return mPlanTag
            End If
        End Get
        Set(ByVal value As FamilySymbol)
            mPlanTag = value
        End Set
    End Property

    Public Property TagPlanString As String
        Get
            ' Never returns Nothing. An unset name reads as an empty string, which the tag getter
            ' treats as no tag to resolve.
            If mTagPlanString IsNot Nothing Then
                Return mTagPlanString
            Else
                Return ""
            End If

        End Get
        Set(ByVal value As String)
            mTagPlanString = value

        End Set
    End Property

    Private mElevTag As FamilySymbol
    Private mTagElevString As String
    Public Property ElevTag As FamilySymbol
        Get
            If mElevTag Is Nothing AndAlso Not String.IsNullOrWhiteSpace(mTagElevString) Then
                ' Uses the same category value as the plan tag lookup.
                mElevTag = getTagTypebyFamNameandTypeName(CType(-2005011, BuiltInCategory), mTagElevString, Nothing)
                Return mElevTag
            Else
                Return mElevTag
            End If
        End Get
        Set(ByVal value As FamilySymbol)
            mElevTag = value
        End Set
    End Property
    Public Property TagElevString As String
        Get
            If mTagElevString IsNot Nothing Then
                Return mTagElevString
            Else
                Return ""
            End If

        End Get
        Set(ByVal value As String)
            mTagElevString = value

        End Set
    End Property
    Private mPanelTag As FamilySymbol
    Private mTagPanelString As String
    Public Property PanelTag As FamilySymbol
        Get
            ' Unlike the plan and elevation tags, a cached symbol that is no longer a valid object
            ' is also resolved again from TagPanelString. If that string is blank, the invalid
            ' symbol is returned as it is.
            If mPanelTag Is Nothing OrElse Not mPanelTag.IsValidObject Then
                If Not String.IsNullOrWhiteSpace(mTagPanelString) Then
                    ' Uses a different category value from the plan and elevation tag lookups.
                    mPanelTag = getTagTypebyFamNameandTypeName(CType(-2005012, BuiltInCategory), mTagPanelString, Nothing)
                    Return mPanelTag
                End If
            End If
            Return mPanelTag
        End Get
        Set(ByVal value As FamilySymbol)
            mPanelTag = value
        End Set
    End Property
    Public Property TagPanelString As String
        Get
            If mTagPanelString IsNot Nothing Then
                Return mTagPanelString
            Else
                Return ""
            End If
        End Get
        Set(ByVal value As String)
            mTagPanelString = value
        End Set
    End Property

    Public Property DimStyleString As String
    Public ReadOnly Property DimensionType As DimensionType
        Get
            ' Looked up by name on every read and not cached.
            Return ARCWSchedule.getDimStyle(DimStyleString)
        End Get
    End Property
    Public ReadOnly Property MaxDimSpaceAddedToViewport As Double
        Get
            ' Reserves one DimOffset for each enabled dimension string on whichever side, plan or
            ' elevation, has more, then doubles it. Example: cbPDimCL and cbPDimFaces on (2),
            ' cbEDimOverall only (1), DimOffset 2 gives 2 * 2 * 2 = 8.
            If cbDim = True Then
                Dim maxPDims As Integer = 0
                If cbPDimCL Then
                    maxPDims += 1
                End If
                If cbPDimFaces Then
                    maxPDims += 1
                End If
                If cbPDimOverall Then
                    maxPDims += 1
                End If
                Dim maxEDims As Integer = 0
                If cbEdimCL Then
                    maxEDims += 1
                End If
                If cbEDimFaces Then
                    maxEDims += 1
                End If
                If cbEDimOverall Then
                    maxEDims += 1
                End If
                Return Math.Max(maxPDims, maxEDims) * DimOffset * 2
            Else
                ' With dimensions off, a margin of twice DimOffset is still reserved. cbEDimAcross
                ' is not counted in either branch.
                Return DimOffset * 2
            End If
        End Get
    End Property
    ''' <summary>
    ''' This is in projectUnits which are default US feet
    ''' </summary>
    ''' <remarks></remarks>
    Public Property DimOffset As Double
    Public Property cbDim As Boolean
    Public Property xGap As Double
    Public Property yGap As Double
    Public Property Name As String
    Public Property TitleBlock As String
    Public Property ViewportType As String
    Public Property SortBy As String

    Public Property cbEDimAcross As Boolean
    Public Property cbEdimCL As Boolean
    Public Property cbEDimFaces As Boolean
    Public Property cbEDimOverall As Boolean
    Public Property cbPDimCL As Boolean
    Public Property cbPDimFaces As Boolean
    Public Property cbPDimOverall As Boolean
    Public Property cbPlan As Boolean
    Public Property cbElev As Boolean
    ''' <summary>
    ''' Defaults to 50 when not set.
    ''' </summary>
    Public Property ViewScale As Double = 50
End Class
