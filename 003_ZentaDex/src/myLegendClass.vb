''' <summary>
''' Stores one set of layout and display settings as plain get/set properties with no checks or
''' logic between them: names, a view template and sort key, spacing and gap sizes, page size,
''' dimension and line styles, several flags and a list of parameter names. Strings stay Nothing,
''' numbers 0 and flags False until set.
''' </summary>
Public Class myLegendClass
    Dim mName As String
    Dim mView As String
    Dim mType As String
    Dim mSortBy As String
    ''' <summary>
    ''' Read and written through the Preview property, not through parametersS, which uses lpars.
    ''' </summary>
    Dim mParameters As String
    ''' <summary>
    ''' Created empty, so parametersS returns a list even when it was never set.
    ''' </summary>
    Dim lpars As New List(Of String)
    ''' <summary>
    ''' mX and mY back xSpacing and ySpacing, kept apart from the gaps in mXGap and mYGap.
    ''' </summary>
    Dim mX As Double
    Dim mY As Double
    ''' <summary>
    ''' mWidth and mHeight back pageWidth and pageHeight, independent of the SheetSize text.
    ''' </summary>
    Dim mWidth As Double
    Dim mHeight As Double
    Dim mXGap As Double
    Dim mYGap As Double
    Dim mDims As Boolean
    Dim mWrap As Boolean
    Dim mDimOffset As Double
    Dim mDimStyle As String
    Dim mLineStyle As String
    Dim mSwapXY As Boolean
    Dim mOnGrid As Boolean
    Dim mSheetSize As String
    ''' <summary>
    ''' Held as a plain Integer; any value is accepted and none is checked against a range.
    ''' </summary>
    Dim mDisplayUnitType As Integer
    Dim mFilter As String

    Public Property Filter() As String
        Get
            Return mFilter
        End Get
        Set(value As String)
            mFilter = value
        End Set
    End Property
    Public Property displayUnitType() As Integer
        Get
            Return mDisplayUnitType
        End Get
        Set(value As Integer)
            mDisplayUnitType = value
        End Set
    End Property

    Public Property pageWidth() As Double
        Get
            Return mWidth
        End Get
        Set(value As Double)
            mWidth = value
        End Set
    End Property

    Public Property pageHeight() As Double
        Get
            Return mHeight
        End Get
        Set(value As Double)
            mHeight = value
        End Set
    End Property
    Public Property SheetSize() As String
        Get
            Return mSheetSize
        End Get
        Set(value As String)
            mSheetSize = value
        End Set
    End Property

    Public Property OnGrid() As Boolean
        Get
            Return mOnGrid
        End Get
        Set(value As Boolean)
            mOnGrid = value
        End Set
    End Property
    Public Property SwapXY() As Boolean
        Get
            Return mSwapXY
        End Get
        Set(value As Boolean)
            mSwapXY = value
        End Set
    End Property
    ''' <summary>
    ''' The getter returns the stored list itself, so items a caller adds or removes change this
    ''' object; the setter swaps the reference, and after setting Nothing the getter returns
    ''' Nothing.
    ''' </summary>
    Public Property parametersS() As List(Of String)
        Get
            Return lpars
        End Get
        Set(value As List(Of String))
            lpars = value
        End Set
    End Property

    ''' <summary>
    ''' Backed by mParameters, so assigning Preview changes the value this object holds for
    ''' parameters as text.
    ''' </summary>
    Public Property Preview() As String
        Get
            Return mParameters
        End Get
        Set(value As String)
            mParameters = value
        End Set
    End Property
    Public Property LineStyle() As String
        Get
            Return mLineStyle
        End Get
        Set(value As String)
            mLineStyle = value
        End Set
    End Property

    Public Property DimStyle() As String
        Get
            Return mDimStyle
        End Get
        Set(value As String)
            mDimStyle = value
        End Set
    End Property
    Public Property DimOffset() As Double
        Get
            Return mDimOffset
        End Get
        Set(value As Double)
            mDimOffset = value
        End Set
    End Property

    ''' <summary>
    ''' Backed by mDims; any dimension offset or style is stored separately in mDimOffset and
    ''' mDimStyle.
    ''' </summary>
    Public Property dimension() As Boolean
        Get
            Return mDims
        End Get
        Set(value As Boolean)
            mDims = value
        End Set
    End Property
    Public Property wrapText() As Boolean
        Get
            Return mWrap
        End Get
        Set(value As Boolean)
            mWrap = value
        End Set
    End Property

    Public Property xGap() As Double
        Get
            Return mXGap
        End Get
        Set(value As Double)
            mXGap = value
        End Set
    End Property
    Public Property yGap() As Double
        Get
            Return mYGap
        End Get
        Set(value As Double)
            mYGap = value
        End Set
    End Property

    Public Property xSpacing() As Double
        Get
            Return mX
        End Get
        Set(value As Double)
            mX = value
        End Set
    End Property
    Public Property ySpacing() As Double
        Get
            Return mY
        End Get
        Set(value As Double)
            mY = value
        End Set
    End Property


    Public Property Name() As String
        Get
            Return mName
        End Get
        Set(value As String)
            mName = value
        End Set
    End Property
    Public Property ViewTemplate() As String
        Get
            Return mView
        End Get
        Set(value As String)
            mView = value
        End Set
    End Property
    Public Property LegendType() As String
        Get
            Return mType
        End Get
        Set(value As String)
            mType = value
        End Set
    End Property

    Public Property SortBy() As String
        Get
            Return mSortBy
        End Get
        Set(value As String)
            mSortBy = value
        End Set
    End Property

End Class
