Imports OpenMcdf

Namespace OpenRevitOleStorage.StructuredStorage

    ''' <summary>
    ''' Reads a model file as OLE structured storage (through OpenMcdf) and its "BasicFileInfo" stream.
    ''' A file that is not structured storage, or has no such stream, leaves IsInitialized False.
    ''' </summary>
    Public Class Storage
        Public ReadOnly Property IsInitialized As Boolean
        Public ReadOnly Property BasicInfo As BasicFileInfo

        ''' <summary>
        ''' Any failure while opening the file, finding the stream or reading it, such as a missing
        ''' file, a file that is not a compound file, or a missing stream, lands in the Catch below.
        ''' </summary>
        Public Sub New(fileName As String)
            Try
                Using root As RootStorage = RootStorage.OpenRead(fileName)
                    Using s As CfbStream = root.OpenStream("BasicFileInfo")
                        ' The buffer is sized to the whole stream. A zero-length stream gives an
                        ' empty array, and a length beyond Integer range makes CInt throw into the
                        ' Catch.
                        Dim data(CInt(s.Length) - 1) As Byte
                        s.Read(data, 0, data.Length)
                        ' Encoding.Unicode decodes the bytes as UTF-16 little-endian, two bytes
                        ' per character.
                        BasicInfo = New BasicFileInfo(System.Text.Encoding.Unicode.GetString(data))
                    End Using
                End Using
                ' Reached only after the stream was read and parsed, so a True value means
                ' BasicInfo has been set.
                IsInitialized = True
            Catch ex As Exception
                ' A failure before parsing leaves BasicInfo as Nothing, so callers check
                ' IsInitialized first.
                IsInitialized = False
            End Try
        End Sub
    End Class

    ''' <summary>
    ''' The stream's "label: value" lines, each kept under its label with spaces and case dropped; the
    ''' properties read the labels whose names they carry.
    ''' </summary>
    Public Class BasicFileInfo
        Private ReadOnly vals As New Dictionary(Of String, String)

        Public Sub New(text As String)
            ' Splitting on CR, LF and NUL with RemoveEmptyEntries keeps CRLF pairs and NUL padding
            ' from producing blank entries.
            For Each line As String In text.Split({vbCr, vbLf, ChrW(0)}, StringSplitOptions.RemoveEmptyEntries)
                Dim i As Integer = line.IndexOf(":"c)
                ' i > 0 skips lines with no colon and lines whose label would be empty.
                If i > 0 Then
                    ' The split is at the first colon only, so values may contain colons: "Central
                    ' Model Path: C:\a.rvt" gives key "centralmodelpath" and value "C:\a.rvt".
                    Dim key As String = line.Substring(0, i).Replace(" ", "").ToLower
                    ' When a label repeats, the first value is kept and later ones are ignored.
                    If Not vals.ContainsKey(key) Then vals(key) = line.Substring(i + 1).Trim
                End If
            Next
        End Sub

        ''' <summary>
        ''' Labels are tried in the order given and the first one present wins. A missing label
        ''' gives "", so callers can use ToLower and Replace on the result without a null check.
        ''' </summary>
        Private Function val(ParamArray keys() As String) As String
            For Each k As String In keys
                If vals.ContainsKey(k) Then Return vals(k)
            Next
            Return ""
        End Function

        Public ReadOnly Property RevitBuild As String
            Get
                Return val("revitbuild")
            End Get
        End Property
        Public ReadOnly Property BuildTimeStamp As String
            Get
                Return val("buildtimestamp", "build")
            End Get
        End Property
        Public ReadOnly Property CentralFilePath As String
            Get
                Return val("centralfilepath", "centralmodelpath")
            End Get
        End Property
        Public ReadOnly Property LastSavedpath As String
            Get
                Return val("lastsavedpath", "lastsavepath")
            End Get
        End Property
        Public ReadOnly Property OpenWorksetDefault As String
            Get
                Return val("openworksetdefault")
            End Get
        End Property
        Public ReadOnly Property UserName As String
            Get
                Return val("username")
            End Get
        End Property
        Public ReadOnly Property CentralModelIdentity As String
            Get
                Return val("centralmodelidentity")
            End Get
        End Property
        Public ReadOnly Property Locale As String
            Get
                Return val("localewhensaved", "locale")
            End Get
        End Property
        Public ReadOnly Property RevitLTFile As Boolean
            Get
                ' Only "true" or "yes", in any case, count as True. A missing label or any other
                ' text gives False.
                Return val("revitltfile", "ltfile").ToLower = "true" OrElse val("revitltfile", "ltfile").ToLower = "yes"
            End Get
        End Property
        Public ReadOnly Property WorkSharing As WorkSharingMode
            Get
                ' Because enumVal matches substrings, a value containing several member names
                ' resolves to the one declared first.
                Return enumVal(Of WorkSharingMode)(val("worksharing"), WorkSharingMode.Unknown)
            End Get
        End Property
        Public ReadOnly Property IsCentralFile As Boolean
            Get
                ' Unknown and every mode other than Central give False.
                Return WorkSharing = WorkSharingMode.Central
            End Get
        End Property
        Public ReadOnly Property IsLocalWorkingFile As Boolean
            Get
                Return WorkSharing = WorkSharingMode.Local
            End Get
        End Property
        Public ReadOnly Property DocType As DocumentType
            Get
                Return enumVal(Of DocumentType)(val("doctype", "documenttype"), DocumentType.Unknown)
            End Get
        End Property
        Public ReadOnly Property Platform As PlatformType
            Get
                Return enumVal(Of PlatformType)(val("platform"), PlatformType.Unknown)
            End Get
        End Property
        Public ReadOnly Property Product As ProductType
            Get
                Return enumVal(Of ProductType)(val("product"), ProductType.Unknown)
            End Get
        End Property

        ' The enum member whose name the value holds (spaces dropped), else the fallback.
        Private Shared Function enumVal(Of T As Structure)(v As String, fallback As T) As T
            Dim s As String = v.Replace(" ", "")
            For Each n As String In [Enum].GetNames(GetType(T))
                ' The search is a case-insensitive substring test, not an exact match, and members
                ' are tried in declaration order.
                If s.IndexOf(n, StringComparison.OrdinalIgnoreCase) >= 0 Then Return CType([Enum].Parse(GetType(T), n), T)
            Next
            ' The fallback also covers an empty value, since "" contains no member name.
            Return fallback
        End Function
    End Class

End Namespace
