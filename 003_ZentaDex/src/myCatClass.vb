''' <summary>
''' Plain data holder for a category: its name, an Integer id (not an ElementId) and kind flags. The
''' flags are independent. Nothing stops several being True, and all start False.
''' </summary>
Public Class myCatClass
    ''' <summary>
    ''' Stays Nothing until Name is set, so reading Name on a fresh instance returns Nothing rather
    ''' than an empty string.
    ''' </summary>
    Dim mName As String
    ''' <summary>
    ''' Defaults to 0 until set; the setter accepts any Integer, including negatives or values
    ''' repeated across instances.
    ''' </summary>
    Dim mID As Integer
    Dim mIsArch As Boolean
    Dim mIsStruc As Boolean
    Dim mIsMech As Boolean
    Dim mIsElec As Boolean
    Dim mIsPipe As Boolean
    Dim mIsTag As Boolean
    Dim mIsInPlace As Boolean
    ''' <summary>
    ''' Each property is a bare pass-through to its backing field, with no validation or change
    ''' notification, so setting one never alters another.
    ''' </summary>
    Public Property Name() As String
        Get
            Return mName
        End Get
        Set(value As String)
            mName = value
        End Set
    End Property

    Public Property ID() As Integer
        Get
            Return mID
        End Get
        Set(value As Integer)
            mID = value
        End Set
    End Property

    Public Property isArch() As Boolean
        Get
            Return mIsArch
        End Get
        Set(value As Boolean)
            mIsArch = value
        End Set
    End Property
    ''' <summary>
    ''' Reads and writes mIsStruc; the property and field names differ, so a search for one will not
    ''' find the other.
    ''' </summary>
    Public Property isStruct() As Boolean
        Get
            Return mIsStruc
        End Get
        Set(value As Boolean)
            mIsStruc = value
        End Set
    End Property
    Public Property isMech() As Boolean
        Get
            Return mIsMech
        End Get
        Set(value As Boolean)
            mIsMech = value
        End Set
    End Property
    Public Property isElec() As Boolean
        Get
            Return mIsElec
        End Get
        Set(value As Boolean)
            mIsElec = value
        End Set
    End Property
    Public Property isPipe() As Boolean
        Get
            Return mIsPipe
        End Get
        Set(value As Boolean)
            mIsPipe = value
        End Set
    End Property
    Public Property isTag() As Boolean
        Get
            Return mIsTag
        End Get
        Set(value As Boolean)
            mIsTag = value
        End Set
    End Property
    ''' <summary>
    ''' Setting this True leaves the discipline flags above unchanged.
    ''' </summary>
    Public Property isInPlace() As Boolean
        Get
            Return mIsInPlace
        End Get
        Set(value As Boolean)
            mIsInPlace = value
        End Set
    End Property

End Class
