' Plain stand-in for the IFC exporter UI library of the CAD host (namespace BIM.IFC.Export.UI),
' written from ZentaDex's calls only; no registry serves it and the exporter is part of the host,
' which is not rebuilt. A configuration is a named set of IFC export settings; the plain host's
' IFC export options hold no settings, so UpdateOptions has nothing to copy into them.

''' <summary>
''' The saved IFC export setups of a document; the add-in's own map derives from it.
''' </summary>
Public Class IFCExportConfigurationsMap
End Class

Public Class IFCExportConfiguration
    Public Property Name As String = ""
    Public Property Description As String = ""
    Public Property IFCVersion As IFCVersion
    Public Property IFCFileType As IFCFileFormat
    Public Property SpaceBoundaries As Integer
    Public Property ActivePhaseId As ElementId
    Public Property ExportBaseQuantities As Boolean
    Public Property SplitWallsAndColumns As Boolean
    Public Property VisibleElementsOfCurrentView As Boolean
    Public Property Export2DElements As Boolean
    Public Property ExportInternalRevitPropertySets As Boolean
    Public Property ExportIFCCommonPropertySets As Boolean
    Public Property Use2DRoomBoundaryForVolume As Boolean
    Public Property UseFamilyAndTypeNameForReference As Boolean
    Public Property ExportPartsAsBuildingElements As Boolean
    Public Property ExportBoundingBox As Boolean
    Public Property ExportSolidModelRep As Boolean
    Public Property ExportSchedulesAsPsets As Boolean
    Public Property IncludeSiteElevation As Boolean
    Public Property TessellationLevelOfDetail As Double = 0.5
    Public Property StoreIFCGUID As Boolean

    Public Shared Function CreateDefaultConfiguration() As IFCExportConfiguration
        Return New IFCExportConfiguration With {.Name = "Default", .ExportIFCCommonPropertySets = True, .ActivePhaseId = ElementId.InvalidElementId}
    End Function

    ''' <summary>
    ''' A preset setup. The flags follow the order of the setting names the add-in stores.
    ''' </summary>
    Public Shared Function CreateBuiltInConfiguration(name As String, ifcVersion As IFCVersion, spaceBoundaries As Integer,
                                                      exportBaseQuantities As Boolean, splitWallsAndColumns As Boolean, export2DElements As Boolean,
                                                      exportInternalRevitPropertySets As Boolean, exportIFCCommonPropertySets As Boolean,
                                                      use2DRoomBoundaryForVolume As Boolean, useFamilyAndTypeNameForReference As Boolean,
                                                      exportPartsAsBuildingElements As Boolean, exportBoundingBox As Boolean,
                                                      description As String, exportSolidModelRep As Boolean) As IFCExportConfiguration
        Dim c As IFCExportConfiguration = CreateDefaultConfiguration()
        c.Name = name
        c.IFCVersion = ifcVersion
        c.SpaceBoundaries = spaceBoundaries
        c.ExportBaseQuantities = exportBaseQuantities
        c.SplitWallsAndColumns = splitWallsAndColumns
        c.Export2DElements = export2DElements
        c.ExportInternalRevitPropertySets = exportInternalRevitPropertySets
        c.ExportIFCCommonPropertySets = exportIFCCommonPropertySets
        c.Use2DRoomBoundaryForVolume = use2DRoomBoundaryForVolume
        c.UseFamilyAndTypeNameForReference = useFamilyAndTypeNameForReference
        c.ExportPartsAsBuildingElements = exportPartsAsBuildingElements
        c.ExportBoundingBox = exportBoundingBox
        c.Description = description
        c.ExportSolidModelRep = exportSolidModelRep
        Return c
    End Function

    ''' <summary>
    ''' Fills the options for an export of the given view.
    ''' </summary>
    Public Sub UpdateOptions(options As IFCExportOptions, filterViewId As ElementId)
        If options Is Nothing Then Throw New ArgumentNullException(NameOf(options))
    End Sub
End Class
