' Plain stand-in for the host API's enumerations that the plug-in uses (Autodesk.Revit.DB and its namespaces,
' UI.Selection), written from its calls: the member names are the ones that the plug-in names. The values are this
' stand-in's own: in the order that the plug-in implies where it casts an index or a number (ImageResolution and
' ImageFileType follow its combo box lists; FillPatternTarget leaves 2 as the plug-in's "any target"), otherwise
' counted from 0; BuiltInParameterGroup follows BuiltInCategory's scheme (INVALID = -1, then negative; the groups
' that the plug-in casts from numbers in one rule list and names in its twin take those numbers) and ViewType
' keeps 0 for Undefined and counts the others from 101, so that the numbers which the plug-in casts (-1, 9) name none.

Namespace Autodesk.Revit.DB

    Public Enum BuiltInParameterGroup
        INVALID = -1
        PG_ADSK_MODEL_PROPERTIES = -5100001
        PG_AELECTRICAL = -5100002
        PG_ANALYSIS_RESULTS = -5000161
        PG_ANALYTICAL_ALIGNMENT = -5100004
        PG_ANALYTICAL_MODEL = -5100005
        PG_ANALYTICAL_PROPERTIES = -5100006
        PG_AREA = -5100007
        PG_CONCEPTUAL_ENERGY_DATA = -5100008
        PG_CONCEPTUAL_ENERGY_DATA_BUILDING_SERVICES = -5100009
        PG_CONSTRAINTS = -5000119
        PG_CONSTRUCTION = -5100011
        PG_DATA = -5100012
        PG_DISPLAY = -5100013
        PG_ELECTRICAL = -5100014
        PG_ELECTRICAL_CIRCUITING = -5100015
        PG_ELECTRICAL_LIGHTING = -5000124
        PG_ELECTRICAL_LOADS = -5100017
        PG_ENERGY_ANALYSIS = -5100018
        PG_ENERGY_ANALYSIS_CONCEPTUAL_MODEL = -5100019
        PG_ENERGY_ANALYSIS_DETAILED_AND_CONCEPTUAL_MODELS = -5100020
        PG_ENERGY_ANALYSIS_DETAILED_MODEL = -5100021
        PG_FIRE_PROTECTION = -5000148
        PG_FITTING = -5100023
        PG_FLEXIBLE = -5100024
        PG_GENERAL = -5000173
        PG_GEOMETRY = -5000101
        PG_GRAPHICS = -5100027
        PG_GREEN_BUILDING = -5000157
        PG_IDENTITY_DATA = -5000100
        PG_IFC = -5100030
        PG_INSULATION = -5100031
        PG_LIGHT_PHOTOMETRICS = -5100032
        PG_LINING = -5100033
        PG_MATERIALS = -5000105
        PG_MECHANICAL = -5100035
        PG_MECHANICAL_AIRFLOW = -5100036
        PG_MECHANICAL_LOADS = -5100037
        PG_OVERALL_LEGEND = -5100038
        PG_PATTERN = -5100039
        PG_PATTERN_APPLICATION = -5100040
        PG_PHASING = -5100041
        PG_PLUMBING = -5000111
        PG_PROFILE = -5100043
        PG_PROFILE_1 = -5100044
        PG_PROFILE_2 = -5100045
        PG_RAILING_SYSTEM_FAMILY_HANDRAILS = -5100046
        PG_RAILING_SYSTEM_FAMILY_SEGMENT_PATTERN = -5100047
        PG_RAILING_SYSTEM_FAMILY_TOP_RAIL = -5100048
        PG_RAILING_SYSTEM_SEGMENT_PATTERN_REMAINDER = -5100049
        PG_RAILING_SYSTEM_SEGMENT_PATTERN_REPEAT = -5100050
        PG_RAILING_SYSTEM_SEGMENT_POSTS = -5100051
        PG_RAILING_SYSTEM_SEGMENT_U_GRID = -5100052
        PG_RAILING_SYSTEM_SEGMENT_V_GRID = -5100053
        PG_REBAR_ARRAY = -5100054
        PG_REBAR_SYSTEM_LAYERS = -5100055
        PG_ROTATION_ABOUT = -5100056
        PG_SLAB_SHAPE_EDIT = -5100057
        PG_STAIR_RISERS = -5100058
        PG_STAIR_STRINGERS = -5100059
        PG_STAIR_TREADS = -5100060
        PG_STRUCTURAL = -5100061
        PG_STRUCTURAL_ANALYSIS = -5100062
        PG_SUPPORT = -5100063
        PG_SYSTEMTYPE_RISEDROP = -5100064
        PG_TEXT = -5000123
        PG_TITLE = -5100066
        PG_TRANSLATION_IN = -5100067
        PG_TRUSS_FAMILY_BOTTOM_CHORD = -5100068
        PG_TRUSS_FAMILY_DIAG_WEB = -5100069
        PG_TRUSS_FAMILY_TOP_CHORD = -5100070
        PG_TRUSS_FAMILY_VERT_WEB = -5100071
        PG_VIEW_CAMERA = -5100072
        PG_VIEW_EXTENTS = -5100073
        PG_VISIBILITY = -5100074
    End Enum

    ''' <summary>
    ''' In the public ViewType, FloorPlan is 1 and the enum also has SystemBrowser, so a number
    ''' taken from the host names another member here, or none.
    ''' </summary>
    Public Enum ViewType
        Undefined = 0
        AreaPlan = 101
        CeilingPlan = 102
        ColumnSchedule = 103
        CostReport = 104
        Detail = 105
        DraftingView = 106
        DrawingSheet = 107
        Elevation = 108
        EngineeringPlan = 109
        FloorPlan = 110
        Internal = 111
        Legend = 112
        LoadsReport = 113
        PanelSchedule = 114
        PresureLossReport = 115
        ProjectBrowser = 116
        Rendering = 117
        Report = 118
        Schedule = 119
        Section = 120
        ThreeD = 121
        Walkthrough = 122
    End Enum

    Public Enum ViewFamily
        Invalid
        AreaPlan
        CeilingPlan
        Drafting
        Elevation
        FloorPlan
        Section
        StructuralPlan
        ThreeDimensional
    End Enum

    Public Enum GraphicsStyleType
        Projection
        Cut
    End Enum

    Public Enum PlanViewPlane
        TopClipPlane
        CutPlane
        BottomClipPlane
        ViewDepthPlane
        UnderlayBottom
    End Enum

    Public Enum CategoryType
        Invalid
        Model
        Annotation
        AnalyticalModel
    End Enum

    Public Enum WallKind
        Unknown
        Basic
        Curtain
        Stacked
    End Enum

    Public Enum DatumExtentType
        Model
        ViewSpecific
    End Enum

    Public Enum DatumEnds
        End0
        End1
    End Enum

    Public Enum ViewDuplicateOption
        Duplicate
        WithDetailing
        AsDependent
    End Enum

    Public Enum FillPatternTarget
        Drafting
        Model
    End Enum

    Public Enum SetComparisonResult
        Disjoint
        Overlap
        Subset
        Superset
        Equal
    End Enum

    Public Enum ViewportRotation
        None
        Clockwise
        Counterclockwise
    End Enum

    Public Enum TagMode
        TM_ADDBY_CATEGORY
        TM_ADDBY_MULTICATEGORY
        TM_ADDBY_MULTI_RCAT_MFAM
    End Enum

    Public Enum ImageResolution
        DPI_72
        DPI_150
        DPI_300
        DPI_600
    End Enum

    Public Enum SpatialElementBoundaryLocation
        Finish
        Center
        CoreBoundary
        CoreCenter
    End Enum

    Public Enum WorksetConfigurationOption
        OpenAllWorksets
        CloseAllWorksets
        OpenLastViewed
    End Enum

    Public Enum WorksetKind
        UserWorkset
    End Enum

    Public Enum DimensionStyleType
        Linear
    End Enum

    Public Enum MaterialFunctionAssignment
        None
        [Structure]
        Substrate
        Insulation
        Finish1
        Finish2
        Membrane
        StructuralDeck
    End Enum

    Public Enum TagOrientation
        Horizontal
    End Enum

    Public Enum MaterialAspect
        Structural
        Thermal
    End Enum

    Public Enum ExternalFileReferenceType
        RevitLink
        CADLink
        Decal
        RasterImage
        Toposolid
    End Enum

    ''' <summary>
    ''' The public ViewDetailLevel also has Undefined and Medium. Here Coarse is 0, so an unset
    ''' level reads as Coarse.
    ''' </summary>
    Public Enum ViewDetailLevel
        Coarse
        Fine
    End Enum

    Public Enum UnitSystem
        Imperial
        Metric
    End Enum

    Public Enum ShellLayerType
        Interior
        Exterior
    End Enum

    Public Enum HorizontalTextAlignment
        Left
        Center
        Right
    End Enum

    Public Enum ExportRange
        CurrentView
        VisibleRegionOfCurrentView
        SetOfViews
    End Enum

    Public Enum ZoomFitType
        FitToPage
        Zoom
    End Enum

    Public Enum TemporaryViewMode
        TemporaryHideIsolate
        RevealHiddenElements
        WorksharingDisplay
    End Enum

    Public Enum ScheduleFilterType
        Equal
    End Enum

    Public Enum PrintRange
        [Select]
    End Enum

    Public Enum FamilyPlacementType
        ViewBased
        WorkPlaneBased
    End Enum

    Public Enum ChangePriority
        FloorsRoofsStructuralWalls
        FreeStandingComponents
    End Enum

    Public Enum VerticalTextAlignment
        Top
        Middle
        Bottom
    End Enum

    Public Enum PhaseStatusPresentation
        ShowByCategory
        ShowOverriden
        DontShow
    End Enum

    Public Enum ElementOnPhaseStatus
        Existing
        Demolished
        [New]
    End Enum

    Public Enum LinePatternSegmentType
        Invalid
        Dash
        Space
        Dot
    End Enum

    Public Enum FitDirectionType
        Horizontal
        Vertical
    End Enum

    Public Enum FillPatternHostOrientation
        ToView
        ToHost
        AsText
    End Enum

    Public Enum ElementReferenceType
        REFERENCE_TYPE_INSTANCE
        REFERENCE_TYPE_SURFACE
        REFERENCE_TYPE_NONE
        REFERENCE_TYPE_LINEAR
    End Enum

    Public Enum DisplayStyle
        ShadingWithEdges
    End Enum

    Public Enum StructuralAssetClass
        Concrete
        Metal
        Wood
    End Enum

    Public Enum PropOverrideMode
        ByEntity
        ByLayer
        NewLayer
    End Enum

    Public Enum LineScaling
        ModelSpace
        PaperSpace
        ViewScale
    End Enum

    Public Enum FindReferenceTarget
        All
    End Enum

    Public Enum ExportUnit
        Centimeter
    End Enum

    Public Enum WorksetVisibility
        Visible
        Hidden
    End Enum

    Public Enum WallFunction
        Exterior = 1
    End Enum

    Public Enum SlabShapeVertexType
        Corner
        Edge
        Interior
    End Enum

    Public Enum ParametersOrder
        Ascending
    End Enum

    Public Enum PathType
        Relative
        Absolute
    End Enum

    Public Enum LeaderEndCondition
        Free
    End Enum

    Public Enum FamilyElementVisibilityType
        ViewSpecific
    End Enum

    ''' <summary>
    ''' The public FailureSeverity starts with None and also has DocumentCorruption. Here Warning is
    ''' 0, so an unset severity reads as Warning.
    ''' </summary>
    Public Enum FailureSeverity
        Warning
        [Error]
    End Enum

    ''' <summary>
    ''' The public enum also has ProceedWithCommit, ProceedWithRollBack and WaitForUserInput.
    ''' </summary>
    Public Enum FailureProcessingResult
        [Continue]
    End Enum

    Public Enum DisplayUnit
        IMPERIAL
        METRIC
    End Enum

    Public Enum ACAObjectPreference
        [Object]
        Geometry
    End Enum

    Public Enum DetachFromCentralOption
        DetachAndPreserveWorksets
        DoNotDetach
    End Enum

    Public Enum CheckoutStatus
        OwnedByOtherUser
        OwnedByCurrentUser
        NotOwned
    End Enum

    Public Enum ScheduleHorizontalAlignment
        Left
        Center
        Right
    End Enum

    Public Enum ScheduleHeadingOrientation
        Horizontal
        Vertical
    End Enum

    Public Enum ScheduleFieldType
        Instance
    End Enum

    Public Enum ScheduleFieldDisplayType
        Standard
    End Enum

    Public Enum ImageFileType
        BMP
        JPEGLossless
        JPEGMedium
        JPEGSmallest
        PNG
        TARGA
        TIFF
    End Enum

    Public Enum DocumentType
        Project
        Family
    End Enum

    Public Enum FamilySource
        Family
        Project
    End Enum

    Public Enum ScheduleSortOrder
        Ascending
        Descending
    End Enum

    Public Enum CurveElementType
        ModelCurve
        DetailCurve
    End Enum

    Public Enum ImageTypeSource
        Link
    End Enum

    Public Enum CompoundStructureError
        InvalidLayerOrder
    End Enum

    Public Enum PlanViewRangeError
        CutAboveTop
        BottomAboveCut
        DepthAboveBottom
    End Enum

End Namespace

Namespace Autodesk.Revit.DB.ExtensibleStorage

    Public Enum EntryAndSchemeConsistency
        Consistent
    End Enum

End Namespace

Namespace Autodesk.Revit.DB.Mechanical

    Public Enum DuctShape
        Round
    End Enum

End Namespace

Namespace Autodesk.Revit.DB.Structure

    Public Enum StructuralType
        NonStructural
    End Enum

End Namespace

Namespace Autodesk.Revit.DB.Visual

    Public Enum AssetType
        Appearance
    End Enum

End Namespace

Namespace Autodesk.Revit.UI.Selection

    Public Enum ObjectType
        Element
        PointOnElement
        Face
        LinkedElement
    End Enum

    Public Enum ObjectSnapTypes
        None
    End Enum

End Namespace
