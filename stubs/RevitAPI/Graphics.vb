' Plain stand-in for the host API's graphic settings (Color, OverrideGraphicSettings, the view display settings
' ViewDisplayModel/Background/SketchyLines/DepthCueing), written from the plug-in's calls. They are value objects: a
' view hands out a copy read from its saved property bag and stores what is set back (SettingsText codes them as one
' bag string). Drawing them has no meaning here; what they hold is kept and read back.
Namespace Autodesk.Revit.DB

    ' A colour of three bytes; one made without components is invalid (an override that is not set).
    Partial Public Class Color
        Friend ReadOnly Valid As Boolean
        ''' <summary>
        ''' Reading Red, Green or Blue of an invalid colour gives 0 here, whereas Revit throws an
        ''' InvalidOperationException for an invalid colour.
        ''' </summary>
        Public Property Red As Byte
        Public Property Green As Byte
        Public Property Blue As Byte

        Public Sub New(red As Byte, green As Byte, blue As Byte)
            Me.Red = red : Me.Green = green : Me.Blue = blue
            Valid = True
        End Sub

        Friend Sub New()
        End Sub

        Public ReadOnly Property IsValid As Boolean
            Get
                Return Valid
            End Get
        End Property

        Friend Shared ReadOnly Property Invalid As Color
            Get
                Return New Color()
            End Get
        End Property
    End Class

    ' Named values of the settings objects, coded as one string for a bag: key=<type code><text>;... (the model file's
    ' codes and texts, escaped).
    Friend Module SettingsText
        Friend Function Encode(values As Dictionary(Of String, Object)) As String
            Dim parts As New List(Of String)
            For Each kv In values
                Dim t As String = Nothing, text As String = Nothing
                ModelFile.EncodeValue(kv.Value, t, text)
                parts.Add(Uri.EscapeDataString(kv.Key) & "=" & Uri.EscapeDataString(If(t, "s") & text))
            Next
            Return String.Join(";", parts)
        End Function

        Friend Function Decode(text As String) As Dictionary(Of String, Object)
            Dim d As New Dictionary(Of String, Object)(StringComparer.Ordinal)
            If String.IsNullOrEmpty(text) Then Return d
            For Each part In text.Split(";"c)
                Dim eq = part.IndexOf("="c)
                Dim t = Uri.UnescapeDataString(part.Substring(eq + 1))
                d(Uri.UnescapeDataString(part.Substring(0, eq))) = ModelFile.DecodeValue(t.Substring(0, 1), t.Substring(1))
            Next
            Return d
        End Function

        Friend Function Value(Of T)(d As Dictionary(Of String, Object), key As String, fallback As T) As T
            Dim v As Object = Nothing
            If d.TryGetValue(key, v) AndAlso TypeOf v Is T Then Return DirectCast(v, T)
            Return fallback
        End Function
    End Module

    ' Graphic overrides of an element, a category or a filter in a view; unset colours are invalid, unset ids invalid,
    ' unset weights -1, patterns visible.
    Partial Public Class OverrideGraphicSettings
        Friend Values As New Dictionary(Of String, Object)(StringComparer.Ordinal)

        Public Sub New()
        End Sub

        Friend Sub New(text As String)
            Values = SettingsText.Decode(text)
        End Sub

        Friend ReadOnly Property Text As String
            Get
                Return SettingsText.Encode(Values)
            End Get
        End Property

        Private Function C(key As String) As Color
            Return SettingsText.Value(Values, key, Color.Invalid)
        End Function

        Private Function Id(key As String) As ElementId
            Return SettingsText.Value(Values, key, ElementId.InvalidElementId)
        End Function

        Private Function Put(key As String, value As Object) As OverrideGraphicSettings
            Values(key) = value
            Return Me
        End Function

        Public ReadOnly Property ProjectionLineColor As Color
            Get
                Return C("projlinecolor")
            End Get
        End Property
        Public ReadOnly Property CutLineColor As Color
            Get
                Return C("cutlinecolor")
            End Get
        End Property
        Public ReadOnly Property SurfaceForegroundPatternColor As Color
            Get
                Return C("surffgcolor")
            End Get
        End Property
        Public ReadOnly Property SurfaceBackgroundPatternColor As Color
            Get
                Return C("surfbgcolor")
            End Get
        End Property
        Public ReadOnly Property CutForegroundPatternColor As Color
            Get
                Return C("cutfgcolor")
            End Get
        End Property
        Public ReadOnly Property CutBackgroundPatternColor As Color
            Get
                Return C("cutbgcolor")
            End Get
        End Property
        Public ReadOnly Property ProjectionLinePatternId As ElementId
            Get
                Return Id("projlinepattern")
            End Get
        End Property
        Public ReadOnly Property CutLinePatternId As ElementId
            Get
                Return Id("cutlinepattern")
            End Get
        End Property
        Public ReadOnly Property SurfaceForegroundPatternId As ElementId
            Get
                Return Id("surffgpattern")
            End Get
        End Property
        Public ReadOnly Property SurfaceBackgroundPatternId As ElementId
            Get
                Return Id("surfbgpattern")
            End Get
        End Property
        Public ReadOnly Property CutForegroundPatternId As ElementId
            Get
                Return Id("cutfgpattern")
            End Get
        End Property
        Public ReadOnly Property CutBackgroundPatternId As ElementId
            Get
                Return Id("cutbgpattern")
            End Get
        End Property
        Public ReadOnly Property IsSurfaceForegroundPatternVisible As Boolean
            Get
                Return SettingsText.Value(Values, "surffgvisible", True)
            End Get
        End Property
        Public ReadOnly Property IsSurfaceBackgroundPatternVisible As Boolean
            Get
                Return SettingsText.Value(Values, "surfbgvisible", True)
            End Get
        End Property
        Public ReadOnly Property IsCutForegroundPatternVisible As Boolean
            Get
                Return SettingsText.Value(Values, "cutfgvisible", True)
            End Get
        End Property
        Public ReadOnly Property IsCutBackgroundPatternVisible As Boolean
            Get
                Return SettingsText.Value(Values, "cutbgvisible", True)
            End Get
        End Property
        Public ReadOnly Property ProjectionLineWeight As Integer
            Get
                Return SettingsText.Value(Values, "projlineweight", -1)
            End Get
        End Property
        Public ReadOnly Property CutLineWeight As Integer
            Get
                Return SettingsText.Value(Values, "cutlineweight", -1)
            End Get
        End Property
        Public ReadOnly Property Halftone As Boolean
            Get
                Return SettingsText.Value(Values, "halftone", False)
            End Get
        End Property
        Public ReadOnly Property Transparency As Integer
            Get
                Return SettingsText.Value(Values, "transparency", 0)
            End Get
        End Property
        ' -1 while the view's own detail level applies.
        Public ReadOnly Property DetailLevel As ViewDetailLevel
            Get
                ' The -1 this cast yields is no named member of ViewDetailLevel, whereas Revit
                ' reports an override that was never set as ViewDetailLevel.Undefined.
                Return CType(SettingsText.Value(Values, "detaillevel", -1), ViewDetailLevel)
            End Get
        End Property

        Public Function SetProjectionLineColor(color As Color) As OverrideGraphicSettings
            Return Put("projlinecolor", color)
        End Function
        Public Function SetCutLineColor(color As Color) As OverrideGraphicSettings
            Return Put("cutlinecolor", color)
        End Function
        Public Function SetSurfaceForegroundPatternColor(color As Color) As OverrideGraphicSettings
            Return Put("surffgcolor", color)
        End Function
        Public Function SetSurfaceBackgroundPatternColor(color As Color) As OverrideGraphicSettings
            Return Put("surfbgcolor", color)
        End Function
        Public Function SetCutForegroundPatternColor(color As Color) As OverrideGraphicSettings
            Return Put("cutfgcolor", color)
        End Function
        Public Function SetCutBackgroundPatternColor(color As Color) As OverrideGraphicSettings
            Return Put("cutbgcolor", color)
        End Function
        Public Function SetProjectionLinePatternId(id As ElementId) As OverrideGraphicSettings
            Return Put("projlinepattern", id)
        End Function
        Public Function SetCutLinePatternId(id As ElementId) As OverrideGraphicSettings
            Return Put("cutlinepattern", id)
        End Function
        Public Function SetSurfaceForegroundPatternId(id As ElementId) As OverrideGraphicSettings
            Return Put("surffgpattern", id)
        End Function
        Public Function SetSurfaceBackgroundPatternId(id As ElementId) As OverrideGraphicSettings
            Return Put("surfbgpattern", id)
        End Function
        Public Function SetCutForegroundPatternId(id As ElementId) As OverrideGraphicSettings
            Return Put("cutfgpattern", id)
        End Function
        Public Function SetCutBackgroundPatternId(id As ElementId) As OverrideGraphicSettings
            Return Put("cutbgpattern", id)
        End Function
        Public Function SetSurfaceForegroundPatternVisible(visible As Boolean) As OverrideGraphicSettings
            Return Put("surffgvisible", visible)
        End Function
        Public Function SetSurfaceBackgroundPatternVisible(visible As Boolean) As OverrideGraphicSettings
            Return Put("surfbgvisible", visible)
        End Function
        Public Function SetCutForegroundPatternVisible(visible As Boolean) As OverrideGraphicSettings
            Return Put("cutfgvisible", visible)
        End Function
        Public Function SetCutBackgroundPatternVisible(visible As Boolean) As OverrideGraphicSettings
            Return Put("cutbgvisible", visible)
        End Function
        ''' <summary>
        ''' This setter and SetCutLineWeight store any integer unchecked, whereas Revit accepts only
        ''' a valid pen number or InvalidPenNumber and throws for anything else.
        ''' </summary>
        Public Function SetProjectionLineWeight(weight As Integer) As OverrideGraphicSettings
            Return Put("projlineweight", weight)
        End Function
        Public Function SetCutLineWeight(weight As Integer) As OverrideGraphicSettings
            Return Put("cutlineweight", weight)
        End Function
        Public Function SetHalftone(halftone As Boolean) As OverrideGraphicSettings
            Return Put("halftone", halftone)
        End Function
        Public Function SetSurfaceTransparency(transparency As Integer) As OverrideGraphicSettings
            If transparency < 0 OrElse transparency > 100 Then Throw New ArgumentOutOfRangeException(NameOf(transparency))
            Return Put("transparency", transparency)
        End Function
        Public Function SetDetailLevel(level As ViewDetailLevel) As OverrideGraphicSettings
            Return Put("detaillevel", CInt(level))
        End Function
    End Class

    ' The view display settings: copies of what a view holds (see View.GetViewDisplayModel ...).
    Partial Public Class ViewDisplayModel
        Friend Values As New Dictionary(Of String, Object)(StringComparer.Ordinal)

        Public Property EnableSilhouettes As Boolean
            Get
                Return SettingsText.Value(Values, "silhouettes", False)
            End Get
            Set(value As Boolean)
                Values("silhouettes") = value
            End Set
        End Property
        Public Property SilhouetteEdgesGStyleId As ElementId
            Get
                Return SettingsText.Value(Values, "silhouettestyle", ElementId.InvalidElementId)
            End Get
            Set(value As ElementId)
                Values("silhouettestyle") = value
            End Set
        End Property
        Public Property SmoothEdges As Boolean
            Get
                Return SettingsText.Value(Values, "smoothedges", False)
            End Get
            Set(value As Boolean)
                Values("smoothedges") = value
            End Set
        End Property
        ''' <summary>
        ''' Typed as Integer here, whereas Revit's ShowHiddenLines has the ShowHiddenLinesValues
        ''' enum type.
        ''' </summary>
        Public Property ShowHiddenLines As Integer
            Get
                Return SettingsText.Value(Values, "hiddenlines", 0)
            End Get
            Set(value As Integer)
                Values("hiddenlines") = value
            End Set
        End Property
        Public Property Transparency As Integer
            Get
                Return SettingsText.Value(Values, "transparency", 0)
            End Get
            Set(value As Integer)
                Values("transparency") = value
            End Set
        End Property
    End Class

    Partial Public Class ViewDisplaySketchyLines
        Friend Values As New Dictionary(Of String, Object)(StringComparer.Ordinal)

        Public Property EnableSketchyLines As Boolean
            Get
                Return SettingsText.Value(Values, "enabled", False)
            End Get
            Set(value As Boolean)
                Values("enabled") = value
            End Set
        End Property
        ''' <summary>
        ''' Extension and Jitter store any integer here, whereas Revit limits both to 0 through 10
        ''' and throws outside that range.
        ''' </summary>
        Public Property Extension As Integer
            Get
                Return SettingsText.Value(Values, "extension", 0)
            End Get
            Set(value As Integer)
                Values("extension") = value
            End Set
        End Property
        Public Property Jitter As Integer
            Get
                Return SettingsText.Value(Values, "jitter", 0)
            End Get
            Set(value As Integer)
                Values("jitter") = value
            End Set
        End Property
    End Class

    ' Views that have no depth cueing (all but sections and elevations) hand out an invalid object.
    Partial Public Class ViewDisplayDepthCueing
        Friend Values As New Dictionary(Of String, Object)(StringComparer.Ordinal)
        Friend Valid As Boolean = True

        Public ReadOnly Property IsValidObject As Boolean
            Get
                Return Valid
            End Get
        End Property
        Public Property EnableDepthCueing As Boolean
            Get
                Return SettingsText.Value(Values, "enabled", False)
            End Get
            Set(value As Boolean)
                Values("enabled") = value
            End Set
        End Property
        ''' <summary>
        ''' StartPercentage and EndPercentage can each be set directly here without checking their
        ''' order, whereas in Revit both are read-only and are set together through
        ''' SetStartEndPercentages.
        ''' </summary>
        Public Property StartPercentage As Integer
            Get
                Return SettingsText.Value(Values, "start", 0)
            End Get
            Set(value As Integer)
                Values("start") = value
            End Set
        End Property
        Public Property EndPercentage As Integer
            Get
                Return SettingsText.Value(Values, "end", 100)
            End Get
            Set(value As Integer)
                Values("end") = value
            End Set
        End Property
        Public Property FadeTo As Integer
            Get
                Return SettingsText.Value(Values, "fadeto", 0)
            End Get
            Set(value As Integer)
                Values("fadeto") = value
            End Set
        End Property
    End Class

    ' Only 3D views have a background; the others hand out an invalid object.
    Partial Public Class ViewDisplayBackground
        Friend Values As New Dictionary(Of String, Object)(StringComparer.Ordinal)
        Friend Valid As Boolean = True

        Public ReadOnly Property IsValidObject As Boolean
            Get
                Return Valid
            End Get
        End Property
        ''' <summary>
        ''' An Integer here, whereas Revit's Type property returns the BackgroundType enum.
        ''' </summary>
        Public ReadOnly Property Type As Integer
            Get
                Return SettingsText.Value(Values, "type", 0)
            End Get
        End Property
        Public ReadOnly Property BackgroundColor As Color
            Get
                Return SettingsText.Value(Values, "backgroundcolor", Color.Invalid)
            End Get
        End Property
        Public ReadOnly Property GroundColor As Color
            Get
                Return SettingsText.Value(Values, "groundcolor", Color.Invalid)
            End Get
        End Property
        Public ReadOnly Property SkyColor As Color
            Get
                Return SettingsText.Value(Values, "skycolor", Color.Invalid)
            End Get
        End Property
        Public ReadOnly Property ImagePath As String
            Get
                Return SettingsText.Value(Values, "imagepath", "")
            End Get
        End Property
        Public ReadOnly Property ImageFlags As Integer
            Get
                Return SettingsText.Value(Values, "imageflags", 0)
            End Get
        End Property
        Public ReadOnly Property HorizontalImageOffset As Double
            Get
                Return SettingsText.Value(Values, "hoffset", 0.0)
            End Get
        End Property
        Public ReadOnly Property VerticalImageOffset As Double
            Get
                Return SettingsText.Value(Values, "voffset", 0.0)
            End Get
        End Property
        Public ReadOnly Property HorizontalImageScale As Double
            Get
                Return SettingsText.Value(Values, "hscale", 1.0)
            End Get
        End Property
        Public ReadOnly Property VerticalImageScale As Double
            Get
                Return SettingsText.Value(Values, "vscale", 1.0)
            End Get
        End Property
    End Class

End Namespace
