' Plain stand-in for the host API's Autodesk.Revit.DB namespace: the declarations of the classes, interfaces and
' utility classes that the plug-in names, written from its calls (the core types are in their own files). Every class
' is Partial: its members go into the area files. Element classes keep a parameterless Friend constructor, since the
' model file creates elements by class name; the bases follow how the plug-in passes, casts and collects them.

Namespace Autodesk.Revit.DB

    ' ---- elements ----
    Partial Public Class Instance : Inherits Element
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class FamilyInstance : Inherits Instance
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class AnnotationSymbol : Inherits FamilyInstance
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class Mullion : Inherits FamilyInstance
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class Panel : Inherits FamilyInstance
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class RevitLinkInstance : Inherits Instance
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class ImportInstance : Inherits Instance
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class Family : Inherits Element
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class FamilySymbol : Inherits ElementType
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class AnnotationSymbolType : Inherits FamilySymbol
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class MullionType : Inherits FamilySymbol
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class PanelType : Inherits FamilySymbol
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class HostObject : Inherits Element
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class Wall : Inherits HostObject
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class FaceWall : Inherits HostObject
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class CeilingAndFloor : Inherits HostObject
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class Floor : Inherits CeilingAndFloor
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class Ceiling : Inherits CeilingAndFloor
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class RoofBase : Inherits HostObject
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class FootPrintRoof : Inherits RoofBase
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class HostObjAttributes : Inherits ElementType
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class WallType : Inherits HostObjAttributes
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class FloorType : Inherits HostObjAttributes
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class RoofType : Inherits HostObjAttributes
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class HostedSweepType : Inherits HostObjAttributes
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class SlabEdgeType : Inherits HostedSweepType
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class WallSweep : Inherits Element
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class Opening : Inherits Element
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class CurtainGridLine : Inherits Element
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class CurtainSystemType : Inherits ElementType
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class BeamSystem : Inherits Element
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class BeamSystemType : Inherits ElementType
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class Material : Inherits Element
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class PropertySetElement : Inherits Element
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class AppearanceAssetElement : Inherits Element
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class Phase : Inherits Element
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class PhaseFilter : Inherits Element
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class DesignOption : Inherits Element
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class GraphicsStyle : Inherits Element
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class FillPatternElement : Inherits Element
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class LinePatternElement : Inherits Element
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class FilterElement : Inherits Element
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class ParameterFilterElement : Inherits FilterElement
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class SelectionFilterElement : Inherits FilterElement
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class ParameterElement : Inherits Element
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class SharedParameterElement : Inherits ParameterElement
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class GlobalParameter : Inherits ParameterElement
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class ViewSheet : Inherits View
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class ViewSection : Inherits View
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class View3D : Inherits View
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class ViewPlan : Inherits View
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class ViewDrafting : Inherits View
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class ImageView : Inherits ViewDrafting
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class TableView : Inherits View
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class ViewSchedule : Inherits TableView
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class ViewFamilyType : Inherits ElementType
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class Viewport : Inherits Element
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class ScheduleSheetInstance : Inherits Element
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class ElevationMarker : Inherits Element
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class ViewSheetSet : Inherits Element
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class ExportPDFSettings : Inherits Element
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class SunAndShadowSettings : Inherits Element
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class AreaVolumeSettings : Inherits Element
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class EnergyDataSettings : Inherits Element
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class Dimension : Inherits Element
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class SpotDimension : Inherits Dimension
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class DimensionType : Inherits ElementType
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class IndependentTag : Inherits Element
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class SpatialElementTag : Inherits Element
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class AreaTag : Inherits SpatialElementTag
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class RoomTag : Inherits SpatialElementTag
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class RoomTagType : Inherits FamilySymbol
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class TextElement : Inherits Element
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class TextNote : Inherits TextElement
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class LineAndTextAttrSymbol : Inherits ElementType
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class TextElementType : Inherits LineAndTextAttrSymbol
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class TextNoteType : Inherits TextElementType
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class CurveElement : Inherits Element
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class ModelCurve : Inherits CurveElement
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class ModelLine : Inherits ModelCurve
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class DetailCurve : Inherits CurveElement
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class DetailLine : Inherits DetailCurve
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class SymbolicCurve : Inherits CurveElement
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class CurveByPoints : Inherits CurveElement
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class DatumPlane : Inherits Element
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class Grid : Inherits DatumPlane
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class ReferencePlane : Inherits Element
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class SketchPlane : Inherits Element
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class SpatialElement : Inherits Element
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class Area : Inherits SpatialElement
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class AreaScheme : Inherits Element
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class ColorFillScheme : Inherits Element
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class ColorFillSchemeEntry
    End Class

    Partial Public Class FilledRegion : Inherits Element
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class FilledRegionType : Inherits ElementType
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class Group : Inherits Element
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class GroupType : Inherits ElementType
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class Revision : Inherits Element
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class RevisionCloud : Inherits Element
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class RevitLinkType : Inherits ElementType
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class ImageType : Inherits ElementType
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class LevelType : Inherits ElementType
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class ModelText : Inherits Element
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class ModelTextType : Inherits ElementType
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class GenericForm : Inherits Element
        ''' <summary>
        ''' Here GenericForm, and with it Extrusion, Blend, Sweep, SweptBlend, Revolution and
        ''' FreeFormElement, derives straight from Element. In the Revit API, GenericForm derives
        ''' from CombinableElement, so code that relies on that base class would not work with this
        ''' stub.
        ''' </summary>
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class Extrusion : Inherits GenericForm
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class Blend : Inherits GenericForm
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class Sweep : Inherits GenericForm
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class SweptBlend : Inherits GenericForm
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class Revolution : Inherits GenericForm
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class FreeFormElement : Inherits GenericForm
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class DisplacementElement : Inherits Element
        Friend Sub New()
        End Sub
    End Class

    ' ---- geometry ----
    Partial Public Class Solid : Inherits GeometryObject
    End Class

    Partial Public Class Mesh : Inherits GeometryObject
    End Class

    Partial Public Class Edge : Inherits GeometryObject
    End Class

    Partial Public Class Face : Inherits GeometryObject
    End Class

    Partial Public Class PlanarFace : Inherits Face
    End Class

    Partial Public Class CylindricalFace : Inherits Face
    End Class

    Partial Public Class GeometryElement : Inherits GeometryObject
    End Class

    Partial Public Class GeometryInstance : Inherits GeometryObject
    End Class

    Partial Public Class CurveLoop
    End Class

    Partial Public Class CurveLoopIterator
    End Class

    Partial Public Class Plane
    End Class

    Partial Public Class BoundingBoxUV
    End Class

    Partial Public Class Options
    End Class

    Partial Public Class ReferenceArray
    End Class

    Partial Public Class ReferenceArrayIterator
    End Class

    Partial Public Class CurveArray
    End Class

    Partial Public Class CurveArrArray
    End Class

    Partial Public Class ModelCurveArray
    End Class

    Partial Public Class EdgeArray
    End Class

    Partial Public Class EdgeArrayArray
    End Class

    Partial Public Class FaceArray
    End Class

    Partial Public Class IntersectionResult
    End Class

    Partial Public Class IntersectionResultArray
    End Class

    Partial Public Class MeshTriangle
    End Class

    Partial Public Class ReferenceWithContext
    End Class

    Partial Public Class ReferenceIntersector
    End Class

    Partial Public Class TransformWithBoundary
    End Class

    Partial Public NotInheritable Class GeometryCreationUtilities
        Private Sub New()
        End Sub
    End Class

    Partial Public NotInheritable Class HostObjectUtils
        Private Sub New()
        End Sub
    End Class

    Partial Public NotInheritable Class ElementTransformUtils
        Private Sub New()
        End Sub
    End Class

    ' ---- filters and rules ----
    Partial Public Class FilterRule
    End Class

    Partial Public Class FilterValueRule : Inherits FilterRule
    End Class

    Partial Public Class FilterStringRule : Inherits FilterValueRule
    End Class

    Partial Public Class FilterNumericValueRule : Inherits FilterValueRule
    End Class

    Partial Public Class FilterDoubleRule : Inherits FilterNumericValueRule
    End Class

    Partial Public Class FilterIntegerRule : Inherits FilterNumericValueRule
    End Class

    Partial Public Class FilterElementIdRule : Inherits FilterNumericValueRule
    End Class

    Partial Public Class FilterCategoryRule : Inherits FilterRule
    End Class

    Partial Public Class FilterInverseRule : Inherits FilterRule
    End Class

    Partial Public Class ParameterValueProvider
    End Class

    Partial Public Class FilterStringRuleEvaluator
    End Class

    Partial Public Class FilterStringEquals : Inherits FilterStringRuleEvaluator
    End Class

    Partial Public Class FilterStringContains : Inherits FilterStringRuleEvaluator
    End Class

    Partial Public Class FilterStringBeginsWith : Inherits FilterStringRuleEvaluator
    End Class

    Partial Public Class FilterStringEndsWith : Inherits FilterStringRuleEvaluator
    End Class

    Partial Public Class FilterStringGreater : Inherits FilterStringRuleEvaluator
    End Class

    Partial Public Class FilterStringGreaterOrEqual : Inherits FilterStringRuleEvaluator
    End Class

    Partial Public Class FilterStringLess : Inherits FilterStringRuleEvaluator
    End Class

    Partial Public Class FilterStringLessOrEqual : Inherits FilterStringRuleEvaluator
    End Class

    Partial Public Class FilterNumericRuleEvaluator
    End Class

    Partial Public Class FilterNumericEquals : Inherits FilterNumericRuleEvaluator
    End Class

    Partial Public Class FilterNumericGreater : Inherits FilterNumericRuleEvaluator
    End Class

    Partial Public Class FilterNumericGreaterOrEqual : Inherits FilterNumericRuleEvaluator
    End Class

    Partial Public Class FilterNumericLess : Inherits FilterNumericRuleEvaluator
    End Class

    Partial Public Class FilterNumericLessOrEqual : Inherits FilterNumericRuleEvaluator
    End Class

    Partial Public NotInheritable Class ParameterFilterRuleFactory
        Private Sub New()
        End Sub
    End Class

    ' ---- families, parameters, units ----
    Partial Public Class FamilyManager
    End Class

    Partial Public Class FamilyParameter
    End Class

    Partial Public Class FamilyType
    End Class

    Partial Public Class FamilyTypeSet : Inherits ItemSet(Of FamilyType)
    End Class

    Partial Public Class FamilyTypeSetIterator : Inherits ItemSetIterator(Of FamilyType)
        Friend Sub New(items As IEnumerable(Of FamilyType))
            MyBase.New(items)
        End Sub
    End Class

    Partial Public Class FamilyParameterSet : Inherits ItemSet(Of FamilyParameter)
    End Class

    Partial Public Class FamilySymbolSet : Inherits ItemSet(Of FamilySymbol)
    End Class

    Partial Public Class CategorySet : Inherits ItemSet(Of Category)
    End Class

    Partial Public Class CategorySetIterator : Inherits ItemSetIterator(Of Category)
        Friend Sub New(items As IEnumerable(Of Category))
            MyBase.New(items)
        End Sub
    End Class

    Partial Public Class ParameterSetIterator : Inherits ItemSetIterator(Of Parameter)
        Friend Sub New(items As IEnumerable(Of Parameter))
            MyBase.New(items)
        End Sub
    End Class

    Partial Public Class FamilyElementVisibility
    End Class

    Partial Public Class ExternalDefinition : Inherits Definition
        Friend Sub New(name As String)
            MyBase.New(name)
        End Sub
    End Class

    Partial Public Class ExternalDefinitionCreationOptions
    End Class

    Partial Public Class DefinitionFile
    End Class

    Partial Public Class DefinitionGroup
    End Class

    Partial Public Class DefinitionGroups
    End Class

    Partial Public Class DefinitionSet
    End Class

    Partial Public Class Definitions : Inherits DefinitionSet
    End Class

    Partial Public Class BindingMap
    End Class

    Partial Public Class DefinitionBinding
    End Class

    Partial Public Class DefinitionBindingMapIterator
    End Class

    Partial Public Class Binding
    End Class

    Partial Public Class ElementBinding : Inherits Binding
    End Class

    Partial Public Class InstanceBinding : Inherits ElementBinding
    End Class

    Partial Public Class TypeBinding : Inherits ElementBinding
    End Class

    Partial Public Class ParameterValue
    End Class

    Partial Public Class DoubleParameterValue : Inherits ParameterValue
    End Class

    Partial Public Class IntegerParameterValue : Inherits ParameterValue
    End Class

    Partial Public Class StringParameterValue : Inherits ParameterValue
    End Class

    Partial Public Class ElementIdParameterValue : Inherits ParameterValue
    End Class

    Partial Public NotInheritable Class GlobalParametersManager
        Private Sub New()
        End Sub
    End Class

    Partial Public NotInheritable Class ParameterUtils
        Private Sub New()
        End Sub
    End Class

    Partial Public NotInheritable Class LabelUtils
        Private Sub New()
        End Sub
    End Class

    Partial Public NotInheritable Class UnitUtils
        Private Sub New()
        End Sub
    End Class

    Partial Public NotInheritable Class UnitFormatUtils
        Private Sub New()
        End Sub
    End Class

    Partial Public NotInheritable Class SpecUtils
        Private Sub New()
        End Sub
    End Class

    Partial Public NotInheritable Class NamingUtils
        Private Sub New()
        End Sub
    End Class

    Partial Public Class FormatOptions
    End Class

    Partial Public Class Units
    End Class

    Partial Public Class CompoundStructure
    End Class

    Partial Public Class CompoundStructureLayer
    End Class

    Partial Public Class StructuralAsset
    End Class

    Partial Public Class ThermalAsset
    End Class

    Partial Public Class Color
    End Class

    Partial Public Class OverrideGraphicSettings
    End Class

    Partial Public Class FillPattern
    End Class

    Partial Public Class FillGrid
    End Class

    Partial Public Class LinePattern
    End Class

    Partial Public Class LinePatternSegment
    End Class

    ' ---- views, sheets, schedules, printing, export ----
    Partial Public Class PlanViewRange
    End Class

    Partial Public Class ViewCropRegionShapeManager
    End Class

    Partial Public Class ViewOrientation3D
    End Class

    Partial Public Class ViewDisplayModel
    End Class

    Partial Public Class ViewDisplaySketchyLines
    End Class

    Partial Public Class ViewDisplayDepthCueing
    End Class

    Partial Public Class ViewDisplayBackground
    End Class

    Partial Public Class DocumentPreviewSettings
    End Class

    Partial Public Class ViewSet
    End Class

    Partial Public Class ViewSetIterator : Inherits ItemSetIterator(Of View)
        Friend Sub New(items As IEnumerable(Of View))
            MyBase.New(items)
        End Sub
    End Class

    Partial Public Class ScheduleDefinition
    End Class

    Partial Public Class ScheduleField
    End Class

    Partial Public Class ScheduleFieldId
    End Class

    Partial Public Class SchedulableField
    End Class

    Partial Public Class ScheduleFilter
    End Class

    Partial Public Class ScheduleSortGroupField
    End Class

    Partial Public Class TableCellStyle
    End Class

    Partial Public Class TableCellCombinedParameterData
    End Class

    Partial Public Class PrintManager
    End Class

    Partial Public Class ViewSheetSetting
    End Class

    Partial Public Class PaperSize
    End Class

    Partial Public NotInheritable Class ReferenceableViewUtils
        Private Sub New()
        End Sub
    End Class

    Partial Public Class ImageExportOptions
    End Class

    Partial Public Class ImageTypeOptions
    End Class

    Partial Public Class DWGExportOptions
    End Class

    Partial Public Class DXFExportOptions
    End Class

    Partial Public Class DWFExportOptions
    End Class

    Partial Public Class FBXExportOptions
    End Class

    Partial Public Class SATExportOptions
    End Class

    Partial Public Class IFCExportOptions
    End Class

    Partial Public Class NavisworksExportOptions
    End Class

    Partial Public Class GBXMLExportOptions
    End Class

    Partial Public Class PDFExportOptions
    End Class

    Partial Public Class ViewScheduleExportOptions
    End Class

    ' ---- model, rooms, misc ----
    Partial Public Class BoundarySegment
    End Class

    Partial Public Class SpatialElementBoundaryOptions
    End Class

    Partial Public Class PlanTopology
    End Class

    Partial Public Class PlanCircuit
    End Class

    Partial Public Class ProjectPosition
    End Class

    Partial Public Class CurtainGrid
    End Class

    Partial Public Class SlabShapeEditor
    End Class

    Partial Public Class SlabShapeVertex
    End Class

    Partial Public Class SlabShapeVertexArray
    End Class

    Partial Public Class DimensionSegment
    End Class

    Partial Public Class DimensionSegmentArray
    End Class

    Partial Public Class Leader
    End Class

    Partial Public Class TextNoteOptions
    End Class

    Partial Public Class CopyPasteOptions
    End Class

    ' ---- worksharing, files, updaters, failures ----
    Partial Public Class WorksetPreview
    End Class

    Partial Public Class Workset : Inherits WorksetPreview
    End Class

    Partial Public Class WorksetTable
    End Class

    Partial Public Class FilteredWorksetCollector
    End Class

    Partial Public Class WorksetConfiguration
    End Class

    Partial Public NotInheritable Class WorksharingUtils
        Private Sub New()
        End Sub
    End Class

    Partial Public Class WorksharingTooltipInfo
    End Class

    Partial Public Class TransactWithCentralOptions
    End Class

    Partial Public Class RelinquishOptions
    End Class

    Partial Public Class SynchronizeWithCentralOptions
    End Class

    Partial Public Class OpenOptions
    End Class

    Partial Public Class WorksharingSaveAsOptions
    End Class

    Partial Public Class ModelPath
    End Class

    Partial Public Class ServerPath : Inherits ModelPath
    End Class

    Partial Public Class FilePath : Inherits ModelPath
    End Class

    Partial Public NotInheritable Class ModelPathUtils
        Private Sub New()
        End Sub
    End Class

    Partial Public Class BasicFileInfo
    End Class

    Partial Public Class TransmissionData
    End Class

    Partial Public Class ExternalFileReference
    End Class

    Partial Public NotInheritable Class ExternalFileUtils
        Private Sub New()
        End Sub
    End Class

    Partial Public Class LinkElementId
    End Class

    Partial Public Class UpdaterId
    End Class

    Partial Public Class UpdaterData
    End Class

    Partial Public Class UpdaterInfo
    End Class

    Partial Public Class AddInId
    End Class

    Partial Public NotInheritable Class UpdaterRegistry
        Private Sub New()
        End Sub
    End Class

    Partial Public Class FailuresAccessor
    End Class

    Partial Public Class FailureMessage
    End Class

    Partial Public Class FailureMessageAccessor
    End Class

    Partial Public Class FailureDefinition
    End Class

    Partial Public Class FailureDefinitionId
        Public ReadOnly Property Guid As Guid

        Public Sub New(guid As Guid)
            Me.Guid = guid
        End Sub
    End Class

    ' The built-in failures that the plug-in names, as named failure definition ids.
    Partial Public NotInheritable Class BuiltInFailures
        Private Sub New()
        End Sub

        Public NotInheritable Class RoomFailures
            Private Sub New()
            End Sub

            Public Shared ReadOnly Property RoomNotEnclosed As New FailureDefinitionId(New Guid("3a1f6f3e-0b7d-4c52-9a4e-5d0c2b8e7a11"))
        End Class
    End Class

    Partial Public Class PerformanceAdviser
    End Class

    Partial Public Class PerformanceAdviserRuleId
    End Class

    ' ---- interfaces ----
    Public Interface IUpdater
        Sub Execute(data As UpdaterData)
        Function GetAdditionalInformation() As String
        Function GetChangePriority() As ChangePriority
        Function GetUpdaterId() As UpdaterId
        Function GetUpdaterName() As String
    End Interface

    Public Interface IFamilyLoadOptions
        Function OnFamilyFound(familyInUse As Boolean, ByRef overwriteParameterValues As Boolean) As Boolean
        Function OnSharedFamilyFound(sharedFamily As Family, familyInUse As Boolean, ByRef source As FamilySource, ByRef overwriteParameterValues As Boolean) As Boolean
    End Interface

    Public Interface IFailuresPreprocessor
        Function PreprocessFailures(failuresAccessor As FailuresAccessor) As FailureProcessingResult
    End Interface

    Public Interface ICentralLockedCallback
        Function ShouldWaitForLockAvailability() As Boolean
    End Interface

    Public Interface IPerformanceAdviserRule
        Sub InitCheck(document As Document)
        Sub FinalizeCheck(document As Document)
        Sub ExecuteElementCheck(document As Document, element As Element)
        Function WillCheckElements() As Boolean
        Function GetElementFilter(document As Document) As ElementFilter
        Function GetName() As String
        Function GetDescription() As String
    End Interface

    Public Interface IViewSheetSet
        Property Views As ViewSet
    End Interface

End Namespace
