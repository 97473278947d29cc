' Reads IFC export configurations for Revit. It builds a fixed set of built-in configurations from
' hard-coded argument lists, and recovers user-saved configurations from extensible-storage
' DataStorage elements in a document. getIFCConfiguration looks up two schemas by GUID and caches
' them in shared fields, then uses GetSavedConfigurations to find the storage elements that carry
' each schema. Entries under the string-map schema are searched before entries under the
' field-per-setting schema. The private string constants serve both as map keys and as schema
' field names, so both read paths depend on them matching what was stored.
#If RELEASE2016 Or RELEASE2017 Or RELEASE2018 Or RELEASE2019 Or RELEASE2020 Or RELEASE2021 Or RELEASE2022 Or RELEASE2023 Or RELEASE2024 Or RELEASE2025 Then
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.ExtensibleStorage
Imports Autodesk.Revit.DB.IFC
Imports BIM.IFC.Export.UI

Public Class myIFCExportConfigurationsMapOverrides : Inherits IFCExportConfigurationsMap

#Region "Strings"

    ''' <summary>
    ''' Name of the schema field that holds the whole configuration as a string-to-string dictionary
    ''' in the map schema.
    ''' </summary>
    Private Const s_configMapField As String = "MapField"

    ''' <summary>
    ''' Each of these strings is used in two ways: as a key in the map schema's dictionary, and as a
    ''' field name in the older per-field schema. Renaming one stops stored values from being found
    ''' on either path.
    ''' </summary>
    Private Const s_setupName As String = "Name"
    Private Const s_setupDescription As String = "Description"
    Private Const s_setupVersion As String = "Version"
    Private Const s_setupFileFormat As String = "FileFormat"
    Private Const s_setupSpaceBoundaries As String = "SpaceBoundaryLevel"
    Private Const s_setupQTO As String = "ExportBaseQuantities"
    Private Const s_splitWallsAndColumns As String = "SplitWallsAndColumns"
    Private Const s_setupCurrentView As String = "VisibleElementsInCurrentView"
    Private Const s_setupExport2D As String = "Export2DElements"
    Private Const s_setupExportRevitProps As String = "ExportInternalRevitPropertySets"
    Private Const s_setupExportIFCCommonProperty As String = "ExportIFCCommonPropertySets"
    Private Const s_setupUse2DForRoomVolume As String = "Use2DBoundariesForRoomVolume"
    Private Const s_setupUseFamilyAndTypeName As String = "UseFamilyAndTypeNameForReference"
    Private Const s_setupExportPartsAsBuildingElements As String = "ExportPartsAsBuildingElements"
    Private Const s_setupExportBoundingBox As String = "ExportBoundingBox"
    Private Const s_setupExportSolidModelRep As String = "ExportSolidModelRep"
    Private Const s_setupExportSchedulesAsPsets As String = "ExportSchedulesAsPsets"
    Private Const s_setupIncludeSiteElevation As String = "IncludeSiteElevation"
    Private Const s_setupUseCoarseTessellation As String = "UseCoarseTessellation"
    Private Const s_setupTessellationLevelOfDetail As String = "TessellationLevelOfDetail"
    Private Const s_setupStoreIFCGUID As String = "StoreIFCGUID"
    Private Const s_setupActivePhase As String = "ActivePhase"

#End Region

    ''' <summary>
    ''' Shared registry filled only through Add and keyed by configuration name; it is common to
    ''' every caller in the process.
    ''' </summary>
    Public Shared m_configurations As New Dictionary(Of String, IFCExportConfiguration)
    ''' <summary>
    ''' Cached result of Schema.Lookup for the per-field schema. It stays Nothing until
    ''' getIFCConfiguration finds the schema loaded.
    ''' </summary>
    Public Shared m_schema As Schema = Nothing
    ''' <summary>
    ''' Cached result of Schema.Lookup for the string-map schema. It is looked up again on each call
    ''' while it is still Nothing.
    ''' </summary>
    Public Shared m_mapSchema As Schema = Nothing

    Public Shared s_schemaId As Guid = New Guid("A1E672E5-AC88-4933-A019-F9068402CFA7")
    Public Shared s_mapSchemaId As Guid = New Guid("DCB88B13-594F-44F6-8F5D-AE9477305AC3")
    ''' <summary>
    ''' Returns a new dictionary of the nine built-in configurations, keyed by the same name passed
    ''' into each configuration. The names are distinct, so no Add call here throws.
    ''' </summary>
    Public Shared Function getIFCBuiltInConfigurations() As Dictionary(Of String, IFCExportConfiguration)

        Dim ld As New Dictionary(Of String, IFCExportConfiguration)

        Dim a0 = "IFC2x3 Coordination View 2.0"
        ld.Add(a0, IFCExportConfiguration.CreateBuiltInConfiguration(a0, IFCVersion.IFC2x3CV2, 0, False, False, False, False, False, False, False, False, True, "", False))

        Dim a1 = "IFC2x3 Coordination View"
        ld.Add(a1, IFCExportConfiguration.CreateBuiltInConfiguration(a1, IFCVersion.IFC2x3, 1, False, False, True, False, False, True, False, False, True, "", False))

        Dim a2 = "IFC2x3 GSA Concept Design BIM 2010"
        ld.Add(a2, IFCExportConfiguration.CreateBuiltInConfiguration(a2, IFCVersion.IFCCOBIE, 2, True, True, True, False, False, True, True, False, True, "", False))

        Dim a3 = "IFC2x3 Basic FM Handover View"
        ld.Add(a3, IFCExportConfiguration.CreateBuiltInConfiguration(a3, IFCVersion.IFC2x3, 1, True, True, False, False, False, True, False, False, True, "", False))

        Dim a4 = "IFC2x2 Coordination View"
        ld.Add(a4, IFCExportConfiguration.CreateBuiltInConfiguration(a4, IFCVersion.IFC2x2, 1, False, False, True, False, False, False, False, False, True, "", False))

        Dim a5 = "IFC2x2 Singapore BCA e-Plan Check"
        ld.Add(a5, IFCExportConfiguration.CreateBuiltInConfiguration(a5, IFCVersion.IFCBCA, 1, False, True, True, False, False, False, False, False, True, "", False))

        Dim a6 = "IFC4 Basic Coordination View 2.0"
        ld.Add(a6, IFCExportConfiguration.CreateBuiltInConfiguration(a6, IFCVersion.IFC4, 0, False, False, False, False, False, False, False, False, True, "", False))

        Dim a7 = "IFC2x3 Extended FM Handover View"
        ld.Add(a7, IFCExportConfiguration.CreateBuiltInConfiguration(a7, IFCVersion.IFC2x3, 1, True, False, False, True, True, True, True, False, True, "", False))

        Dim a8 = "IFC4 Reference View"
        ld.Add(a8, IFCExportConfiguration.CreateBuiltInConfiguration(a8, IFCVersion.IFC4, 0, False, False, False, False, False, False, False, False, True, "", False))

        Return ld
    End Function
    ''' <summary>
    ''' Builds one built-in configuration by name, using the same argument lists as
    ''' getIFCBuiltInConfigurations; the two methods must be kept identical when either changes.
    ''' </summary>
    Public Shared Function getIFCBuiltInConfiguration(Name As String) As IFCExportConfiguration

        Select Case Name
            Case "IFC2x3 Coordination View 2.0"
                Return IFCExportConfiguration.CreateBuiltInConfiguration("IFC2x3 Coordination View 2.0", IFCVersion.IFC2x3CV2, 0, False, False, False, False, False, False, False, False, True, "", False)
            Case "IFC2x3 Coordination View"
                Return IFCExportConfiguration.CreateBuiltInConfiguration("IFC2x3 Coordination View", IFCVersion.IFC2x3, 1, False, False, True, False, False, True, False, False, True, "", False)
            Case "IFC2x3 GSA Concept Design BIM 2010"
                Return IFCExportConfiguration.CreateBuiltInConfiguration("IFC2x3 GSA Concept Design BIM 2010", IFCVersion.IFCCOBIE, 2, True, True, True, False, False, True, True, False, True, "", False)
            Case "IFC2x3 Basic FM Handover View"
                Return IFCExportConfiguration.CreateBuiltInConfiguration("IFC2x3 Basic FM Handover View", IFCVersion.IFC2x3, 1, True, True, False, False, False, True, False, False, True, "", False)
            Case "IFC2x2 Coordination View"
                Return IFCExportConfiguration.CreateBuiltInConfiguration("IFC2x2 Coordination View", IFCVersion.IFC2x2, 1, False, False, True, False, False, False, False, False, True, "", False)
            Case "IFC2x2 Singapore BCA e-Plan Check"
                Return IFCExportConfiguration.CreateBuiltInConfiguration("IFC2x2 Singapore BCA e-Plan Check", IFCVersion.IFCBCA, 1, False, True, True, False, False, False, False, False, True, "", False)
            Case "IFC4 Basic Coordination View 2.0"
                Return IFCExportConfiguration.CreateBuiltInConfiguration("IFC4 Basic Coordination View 2.0", IFCVersion.IFC4, 0, False, False, False, False, False, False, False, False, True, "", False)
            Case "IFC2x3 Extended FM Handover View"
                Return IFCExportConfiguration.CreateBuiltInConfiguration("IFC2x3 Extended FM Handover View", IFCVersion.IFC2x3, 1, True, False, False, True, True, True, True, False, True, "", False)
            Case "IFC4 Reference View"
                Return IFCExportConfiguration.CreateBuiltInConfiguration("IFC4 Reference View", IFCVersion.IFC4, 0, False, False, False, False, False, False, False, False, True, "", False)
            ' Any name not listed above, including Nothing, gives no configuration rather than an
            ' error.
            Case Else
                Return Nothing
        End Select

    End Function
    ''' <summary>
    ''' Adds to the shared registry. Dictionary.Add throws if a configuration with the same Name is
    ''' already present, or if Name is Nothing.
    ''' </summary>
    Public Shared Sub Add(configuration As IFCExportConfiguration)
        m_configurations.Add(configuration.Name, configuration)
    End Sub
    ''' <summary>
    ''' Collects every DataStorage element in the document and keeps those whose entity for the
    ''' given schema is valid. The IsValid test is what excludes storage that carries no data for
    ''' this schema.
    ''' </summary>
    Public Shared Function GetSavedConfigurations(schema As Schema, localdoc As Document) As IList(Of DataStorage)
        Dim collector As New FilteredElementCollector(localdoc)
        collector.OfClass(GetType(DataStorage))

        Dim ds As List(Of DataStorage) = collector.Cast(Of DataStorage)().ToList()
        Dim result As New List(Of DataStorage)
        For Each d As DataStorage In ds
            If d.GetEntity(schema) IsNot Nothing Then
                If d.GetEntity(schema).IsValid() Then
                    result.Add(d)
                End If
            End If
        Next
        Return result
    End Function
    ''' <summary>
    ''' Finds a saved configuration whose name equals the given one, ignoring case, and returns a
    ''' new configuration built from its stored values. When returnAllNames is passed in non-empty,
    ''' names found under the map schema are appended to it instead of being compared. Any
    ''' exception, such as a bad stored value, is caught and the function returns Nothing. It also
    ''' returns Nothing when no entry matches.
    ''' </summary>
    Public Shared Function getIFCConfiguration(name As String, localdoc As Document, Optional ByRef returnAllNames As List(Of String) = Nothing) As IFCExportConfiguration

        Try
            ' Lookup gives Nothing when the schema is not loaded in this session, so each read
            ' path below runs only if its schema is found.
            If (m_schema Is Nothing) Then m_schema = Schema.Lookup(s_schemaId)
            If (m_mapSchema Is Nothing) Then m_mapSchema = Schema.Lookup(s_mapSchemaId)
            ' This must be worked out before the next line replaces Nothing with a throwaway list.
            ' Because the parameter is ByRef, a caller who passed a Nothing variable gets that new
            ' list back.
            Dim collectAllNames As Boolean = (returnAllNames IsNot Nothing)
            If (returnAllNames Is Nothing) Then returnAllNames = New List(Of String)

            ' Map-schema entries take precedence. A match here returns at once, and the per-field
            ' schema is never read.
            If (m_mapSchema IsNot Nothing) Then
                For Each d As DataStorage In GetSavedConfigurations(m_mapSchema, localdoc)
                    Dim fieldMap As IDictionary(Of String, String) = d.GetEntity(m_mapSchema).Get(Of IDictionary(Of String, String))(s_configMapField)
                    ' Starts from the default configuration, so any key missing from the map keeps
                    ' its default value.
                    Dim ep As IFCExportConfiguration = IFCExportConfiguration.CreateDefaultConfiguration()

                    If fieldMap.ContainsKey(s_setupName) Then ep.Name = fieldMap(s_setupName)
                    ' In name-collecting mode the name is recorded and the name filter is skipped,
                    ' so this entry's settings are read and returned at the end of the loop body.
                    If collectAllNames Then
                        returnAllNames.Add(ep.Name)
                    Else
                        ' Example: a stored "MyCfg" matches a requested "mycfg", because both
                        ' sides are lowered before comparing.
                        If ep.Name.ToLower <> name.ToLower Then Continue For
                    End If

                    ' Enum.Parse accepts either the member name or its numeric text. An
                    ' unrecognised value throws, and the whole call then returns Nothing.
                    If fieldMap.ContainsKey(s_setupVersion) Then ep.IFCVersion = [Enum].Parse(GetType(IFCVersion), fieldMap(s_setupVersion))
                    If fieldMap.ContainsKey(s_setupFileFormat) Then ep.IFCFileType = [Enum].Parse(GetType(IFCFileFormat), fieldMap(s_setupFileFormat))
                    ' Example: a stored "1" sets SpaceBoundaries to 1. Text that is not an integer
                    ' throws and ends the lookup with Nothing.
                    If fieldMap.ContainsKey(s_setupSpaceBoundaries) Then ep.SpaceBoundaries = Integer.Parse(fieldMap(s_setupSpaceBoundaries))

                    ' The active phase is stored as the text of an integer element id and is
                    ' rebuilt into an ElementId here.
                    If fieldMap.ContainsKey(s_setupActivePhase) Then ep.ActivePhaseId = New ElementId(System.Int32.Parse(fieldMap(s_setupActivePhase)))

                    ' Boolean.Parse accepts "True" or "False" in any letter case. A stored "1"
                    ' throws, so the whole call returns Nothing.
                    If fieldMap.ContainsKey(s_setupQTO) Then ep.ExportBaseQuantities = Boolean.Parse(fieldMap(s_setupQTO))
                    If fieldMap.ContainsKey(s_setupCurrentView) Then ep.VisibleElementsOfCurrentView = Boolean.Parse(fieldMap(s_setupCurrentView))
                    If fieldMap.ContainsKey(s_splitWallsAndColumns) Then ep.SplitWallsAndColumns = Boolean.Parse(fieldMap(s_splitWallsAndColumns))
                    If fieldMap.ContainsKey(s_setupExport2D) Then ep.Export2DElements = Boolean.Parse(fieldMap(s_setupExport2D))
                    If fieldMap.ContainsKey(s_setupExportRevitProps) Then ep.ExportInternalRevitPropertySets = Boolean.Parse(fieldMap(s_setupExportRevitProps))

                    If fieldMap.ContainsKey(s_setupExportIFCCommonProperty) Then ep.ExportIFCCommonPropertySets = Boolean.Parse(fieldMap(s_setupExportIFCCommonProperty))

                    If fieldMap.ContainsKey(s_setupUse2DForRoomVolume) Then ep.Use2DRoomBoundaryForVolume = Boolean.Parse(fieldMap(s_setupUse2DForRoomVolume))
                    If fieldMap.ContainsKey(s_setupUseFamilyAndTypeName) Then ep.UseFamilyAndTypeNameForReference = Boolean.Parse(fieldMap(s_setupUseFamilyAndTypeName))

                    If fieldMap.ContainsKey(s_setupExportPartsAsBuildingElements) Then ep.ExportPartsAsBuildingElements = Boolean.Parse(fieldMap(s_setupExportPartsAsBuildingElements))

                    If fieldMap.ContainsKey(s_setupExportBoundingBox) Then ep.ExportBoundingBox = Boolean.Parse(fieldMap(s_setupExportBoundingBox))
                    If fieldMap.ContainsKey(s_setupExportSolidModelRep) Then ep.ExportSolidModelRep = Boolean.Parse(fieldMap(s_setupExportSolidModelRep))
                    If fieldMap.ContainsKey(s_setupExportSchedulesAsPsets) Then ep.ExportSchedulesAsPsets = Boolean.Parse(fieldMap(s_setupExportSchedulesAsPsets))

                    If fieldMap.ContainsKey(s_setupIncludeSiteElevation) Then ep.IncludeSiteElevation = Boolean.Parse(fieldMap(s_setupIncludeSiteElevation))
                    ' Double.Parse uses the current culture, so the stored decimal text must use
                    ' that culture's separator.
                    If fieldMap.ContainsKey(s_setupTessellationLevelOfDetail) Then ep.TessellationLevelOfDetail = Double.Parse(fieldMap(s_setupTessellationLevelOfDetail))

                    If fieldMap.ContainsKey(s_setupStoreIFCGUID) Then ep.StoreIFCGUID = Boolean.Parse(fieldMap(s_setupStoreIFCGUID))

                    Return ep
                Next
            End If

            ' Per-field schema path, reached only when the map schema is missing or holds no
            ' matching entry. Unlike the map path, it never adds to returnAllNames.
            If (m_schema IsNot Nothing) Then
                For Each d As DataStorage In GetSavedConfigurations(m_schema, localdoc)
                    Dim entity As Entity = d.GetEntity(m_schema)
                    Dim ep As IFCExportConfiguration = IFCExportConfiguration.CreateDefaultConfiguration()

                    ' The name field is read without a presence check, so the schema must define
                    ' it. The same holds for every field read below without a GetField guard.
                    ep.Name = entity.Get(Of String)(s_setupName)
                    If ep.Name.ToLower <> name.ToLower Then Continue For

                    ' Stored as Integer and assigned straight to the enum-typed properties, with
                    ' no check that the value is a defined member.
                    ep.IFCVersion = entity.Get(Of Integer)(s_setupVersion)
                    ep.IFCFileType = entity.Get(Of Integer)(s_setupFileFormat)
                    ep.SpaceBoundaries = entity.Get(Of Integer)(s_setupSpaceBoundaries)
                    ep.ExportBaseQuantities = entity.Get(Of Boolean)(s_setupQTO)
                    ep.SplitWallsAndColumns = entity.Get(Of Boolean)(s_splitWallsAndColumns)
                    ep.Export2DElements = entity.Get(Of Boolean)(s_setupExport2D)
                    ep.ExportInternalRevitPropertySets = entity.Get(Of Boolean)(s_setupExportRevitProps)

                    ' GetField returns Nothing when the schema has no such field; each guarded
                    ' setting then keeps its default.
                    If (m_schema.GetField(s_setupExportIFCCommonProperty) IsNot Nothing) Then
                        ep.ExportIFCCommonPropertySets = entity.Get(Of Boolean)(s_setupExportIFCCommonProperty)
                    End If

                    ep.Use2DRoomBoundaryForVolume = entity.Get(Of Boolean)(s_setupUse2DForRoomVolume)
                    ep.UseFamilyAndTypeNameForReference = entity.Get(Of Boolean)(s_setupUseFamilyAndTypeName)

                    If (m_schema.GetField(s_setupExportPartsAsBuildingElements) IsNot Nothing) Then
                        ep.ExportPartsAsBuildingElements = entity.Get(Of Boolean)(s_setupExportPartsAsBuildingElements)
                    End If

                    If (m_schema.GetField(s_setupExportBoundingBox) IsNot Nothing) Then
                        ep.ExportBoundingBox = entity.Get(Of Boolean)(s_setupExportBoundingBox)
                    End If

                    If (m_schema.GetField(s_setupExportSolidModelRep) IsNot Nothing) Then
                        ep.ExportSolidModelRep = entity.Get(Of Boolean)(s_setupExportSolidModelRep)
                    End If

                    If (m_schema.GetField(s_setupExportSchedulesAsPsets) IsNot Nothing) Then
                        ep.ExportSchedulesAsPsets = entity.Get(Of Boolean)(s_setupExportSchedulesAsPsets)
                    End If

                    If (m_schema.GetField(s_setupIncludeSiteElevation) IsNot Nothing) Then
                        ep.IncludeSiteElevation = entity.Get(Of Boolean)(s_setupIncludeSiteElevation)
                    End If
                    If (m_schema.GetField(s_setupTessellationLevelOfDetail) IsNot Nothing) Then
                        ep.TessellationLevelOfDetail = entity.Get(Of Double)(s_setupTessellationLevelOfDetail)
                    End If

                    If (m_schema.GetField(s_setupStoreIFCGUID) IsNot Nothing) Then
                        ep.StoreIFCGUID = entity.Get(Of Boolean)(s_setupStoreIFCGUID)
                    End If

                    If (m_schema.GetField(s_setupActivePhase) IsNot Nothing) Then
                        ' Here too the phase is stored as text, unlike the other fields of this
                        ' schema, and is parsed to an integer element id.
                        ep.ActivePhaseId = New ElementId(System.Int32.Parse(entity.Get(Of String)(s_setupActivePhase)))
                    End If

                    ' Returns the first stored entry that matches. Later storage elements with the
                    ' same name are never read.
                    Return ep
                Next

            End If
        Catch ex As Exception

        End Try

    End Function

End Class
#End If
