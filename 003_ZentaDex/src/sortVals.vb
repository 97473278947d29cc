''' <summary>
''' Holds one sort entry: the field to sort by, its direction, whether a header and footer are shown
''' along with their texts, and whether values are totalled. Each property only stores and returns
''' its backing field, so the flags and texts are independent and nothing checks that a shown header
''' has text.
''' </summary>
Public Class sortVals

    ''' <summary>
    ''' Backs SortBy, not a separate name property.
    ''' </summary>
    Private mName As String
    Private mAscend As Boolean
    Public Property SortBy() As String
        Get
            Return mName
        End Get
        Set(ByVal value As String)
            mName = value
        End Set
    End Property

    Public Property Ascending() As Boolean
        Get
            Return mAscend
        End Get
        Set(ByVal value As Boolean)
            mAscend = value
        End Set
    End Property

    ''' <summary>
    ''' These flags are kept apart from the Header and Footer texts, so a text may be set while its
    ''' flag keeps its default of False.
    ''' </summary>
    Private mHeadActive As Boolean
    Public Property HeaderActive() As Boolean
        Get
            Return mHeadActive
        End Get
        Set(ByVal value As Boolean)
            mHeadActive = value
        End Set
    End Property

    Private mFootActive As Boolean
    Public Property FooterActive() As Boolean
        Get
            Return mFootActive
        End Get
        Set(ByVal value As Boolean)
            mFootActive = value
        End Set
    End Property

    Private mHead As String
    Public Property Header() As String
        Get
            Return mHead
        End Get
        Set(ByVal value As String)
            mHead = value
        End Set
    End Property

    Private mFoot As String
    Public Property Footer() As String
        Get
            Return mFoot
        End Get
        Set(ByVal value As String)
            mFoot = value
        End Set
    End Property

    Private mTot As Boolean
    Public Property TotalValues() As Boolean
        Get
            Return mTot
        End Get
        Set(ByVal value As Boolean)
            mTot = value
        End Set
    End Property

End Class
