' Plain stand-in for the host API's built-in category and parameter enumerations, written from the
' plug-in's calls: the names are the ones that the plug-in uses. Where its code tests or casts a raw
' number and the same code names what that number stands for (a selection filter's class name, the
' named twin of a rule list, a label), that member takes the number; the others keep this stand-in's
' own scheme (negative, as the plug-in expects of built-in ids; INVALID = -1). Model files store the
' names, never the numbers, so a name added later simply takes the next free value at the end of its list.
Namespace Autodesk.Revit.DB

    Public Enum BuiltInCategory
        INVALID = -1
        OST_AreaSchemes = -2100001
        OST_Areas = -2100002
        OST_CLines = -2000530
        OST_Callouts = -2100004
        OST_Cameras = -2100005
        OST_Casework = -2100006
        OST_Ceilings = -2100007
        OST_Columns = -2100008
        OST_CropBoundary = -2100009
        OST_CurtainWallMullions = -2100010
        OST_CurtainWallPanels = -2100011
        OST_CurtainWallPanelTags = -2005012
        OST_DetailComponents = -2100012
        OST_Dimensions = -2000260
        OST_Doors = -2000023
        OST_ElectricalEquipment = -2100015
        OST_ElectricalFixtures = -2100016
        OST_Elev = -2100017
        OST_ElevationMarks = -2100018
        OST_FillPatterns = -2100019
        OST_FilledRegion = -2100020
        OST_Floors = -2000032
        OST_Furniture = -2100022
        OST_FurnitureSystems = -2100023
        OST_GenericAnnotation = -2100024
        OST_GenericModel = -2100025
        OST_Grids = -2100026
        OST_IOSDetailGroups = -2100027
        OST_InvisibleLines = -2100028
        OST_Keynote = -2100029
        OST_Levels = -2100030
        OST_LightingFixtures = -2100031
        OST_Lines = -2000051
        OST_LoadCases = -2100033
        OST_MEPSpaces = -2100034
        OST_Mass = -2100035
        OST_Materials = -2100036
        OST_MechanicalEquipment = -2100037
        OST_MultiCategoryTags = -2100038
        OST_Parking = -2100039
        OST_Parts = -2100040
        OST_Planting = -2100041
        OST_PlumbingFixtures = -2100042
        OST_ProfileFamilies = -2100043
        OST_ProjectInformation = -2100044
        OST_Ramps = -2100045
        OST_ReferenceViewer = -2100046
        OST_ReferenceViewerSheet = -2100047
        OST_RevisionCloudTags = -2100048
        OST_Roads = -2100049
        OST_Roofs = -2100050
        OST_Rooms = -2000160
        OST_RvtLinks = -2001352
        OST_SectionBox = -2100053
        OST_Sections = -2100054
        OST_ShaftOpening = -2100055
        OST_SharedBasePoint = -2100056
        OST_Sheets = -2100057
        OST_Site = -2100058
        OST_SpecialityEquipment = -2100059
        OST_Stairs = -2100060
        OST_StructuralColumns = -2100061
        OST_StructuralFoundation = -2100062
        OST_StructuralFraming = -2100063
        OST_StructuralFramingSystem = -2100064
        OST_TelephoneDevices = -2100065
        OST_TextNotes = -2100066
        OST_TitleBlocks = -2100067
        OST_Topography = -2100068
        OST_Viewers = -2000278
        OST_Views = -2100070
        OST_VolumeOfInterest = -2100071
        ''' <summary>
        ''' In the host, OST_Walls is -2000011, so a raw host number for walls, whether kept in code
        ''' or data, will not match this member's value.
        ''' </summary>
        OST_Walls = -2100072
        OST_WallTags = -2005011
        OST_Windows = -2100073
        OST_Viewports = -2100074
        OST_LegendComponents = -2100075
        OST_RoomSeparationLines = -2100076
    End Enum

    Public Enum BuiltInParameter
        INVALID = -1
        ALL_MODEL_INSTANCE_COMMENTS = -1100001
        ALL_MODEL_MARK = -1100002
        ALL_MODEL_TYPE_COMMENTS = -1100003
        ALL_MODEL_TYPE_MARK = -1100004
        ALL_MODEL_TYPE_NAME = -1100005
        AREA_SCHEME_ID = -1100006
        AREA_TYPE_TEXT = -1100007
        CEILING_HEIGHTABOVELEVEL_PARAM = -1100008
        COARSE_SCALE_FILL_PATTERN = -1002106
        CURTAIN_WALL_SYSPANEL_BASICWALL = -1100009
        DEFAULT_VIEW_TEMPLATE = -1100010
        DIM_LEADER = -1100011
        DIM_TEXT_HORIZONTAL_MODE = -1100012
        DOOR_WIDTH = -1100013
        ELEM_CATEGORY_PARAM = -1100014
        ELEM_CATEGORY_PARAM_MT = -1100015
        ELEM_FAMILY_AND_TYPE_PARAM = -1100016
        ELEM_FAMILY_PARAM = -1100017
        ELEM_TYPE_PARAM = -1100018
        FAMILY_CURVE_GSTYLE_PLUS_INVISIBLE = -1100019
        FAMILY_WIDTH_PARAM = -1100020
        FILLED_REGION_FOREGROUND_PATTERN_ID = -1100021
        FILLED_REGION_FOREGROUND_PATTERN_VISIBLE = -1100022
        FLOOR_ATTR_DEFAULT_THICKNESS_PARAM = -1100023
        FLOOR_ATTR_THICKNESS_PARAM = -1100024
        FLOOR_HEIGHTABOVELEVEL_PARAM = -1100025
        FUNCTION_PARAM = -1100026
        GROUP_ATTACHED_PARENT_NAME = -1100027
        IMPORT_BACKGROUND = -1100028
        INSTANCE_FREE_HOST_OFFSET_PARAM = -1100029
        IS_VISIBLE_PARAM = -1100030
        LEADER_LINE_COMPOUND_STYLE = -1100031
        LEGEND_COMPONENT = -1100032
        LEGEND_COMPONENT_LENGTH = -1100033
        LEVEL_IS_BUILDING_STORY = -1100034
        LINE_COLOR = -1100035
        LINK_TEXT_IN_PROJECT_BROWSER = -1100036
        MATERIAL_ID_PARAM = -1100037
        OPTION_SET_ID = -1100038
        OPTION_SET_ID_PARAM = -1100039
        PHASE_CREATED = -1100040
        PLAN_VIEW_LEVEL = -1100041
        PROJECT_NUMBER = -1100042
        RBS_END_DIRECTION_PARAM = -1100043
        ROOF_FASCIA_ANGLE = -1100044
        ROOM_FINISH_FLOOR = -1100045
        ROOM_LEVEL_ID = -1100046
        ROOM_LOWER_OFFSET = -1100047
        ROOM_NAME = -1100048
        ROOM_NUMBER = -1100049
        ROOM_OCCUPANCY = -1100050
        ROOM_PHASE = -1100051
        ROOM_PHASE_ID = -1100052
        ROOM_UPPER_OFFSET = -1100053
        SHEET_HEIGHT = -1100054
        SHEET_NAME = -1100055
        SHEET_NUMBER = -1100056
        SHEET_WIDTH = -1100057
        SYMBOL_FAMILY_NAME_PARAM = -1100058
        SYMBOL_ID_PARAM = -1100059
        SYMBOL_LINETYPE_ELEM = -1100060
        SYMBOL_NAME_PARAM = -1100061
        TAG_ORIENTATION_PARAM = -1100062
        TAG_ROTATION_PARAM = -1100063
        TEXT_ALIGN_HORZ = -1100064
        TEXT_FONT = -1100065
        TEXT_SIZE = -1100066
        TEXT_STYLE_BOLD = -1100067
        TEXT_STYLE_ITALIC = -1100068
        TEXT_STYLE_UNDERLINE = -1100069
        TEXT_WIDTH_SCALE = -1100070
        VIEWER_ANNOTATION_CROP_ACTIVE = -1100071
        VIEWER_BOTTOM_CLIP_OFFSET = -1100072
        VIEWER_BOUND_OFFSET_FAR = -1100073
        VIEWER_CROP_REGION = -1100074
        VIEWER_CROP_REGION_VISIBLE = -1100075
        VIEWER_PHASE_FILTER = -1100076
        VIEWER_SECTION_ID = -1100077
        VIEWER_SHEET_NAME = -1105078
        VIEWER_SHEET_NUMBER = -1100078
        VIEWER_VOLUME_OF_INTEREST_CROP = -1100079
        VIEWPORT_ATTR_ORIENTATION_ON_SHEET = -1100080
        VIEWPORT_DETAIL_NUMBER = -1100081
        VIEWPORT_SHEET_NUMBER = -1100082
        VIEW_DESCRIPTION = -1100083
        VIEW_DETAIL_LEVEL = -1100084
        VIEW_NAME = -1100085
        VIEW_PHASE = -1100086
        VIEW_TEMPLATE = -1100087
        WALL_ATTR_WIDTH_PARAM = -1100088
        WALL_BOTTOM_IS_ATTACHED = -1100089
        WALL_TOP_IS_ATTACHED = -1100090
        STRUCTURAL_MATERIAL_PARAM = -1100091
        VIEW_SCALE = -1100092
        CURVE_ELEM_LENGTH = -1100093
    End Enum

    ' The names of the built-in parameters that the plug-in also looks up by name (the names its code uses for them);
    ' the others are named as their member above.
    Friend Module BuiltInNames
        Private ReadOnly Names As New Dictionary(Of BuiltInParameter, String) From {
            {BuiltInParameter.ALL_MODEL_INSTANCE_COMMENTS, "Comments"}, {BuiltInParameter.ALL_MODEL_MARK, "Mark"},
            {BuiltInParameter.ALL_MODEL_TYPE_MARK, "Type Mark"}, {BuiltInParameter.ROOM_NUMBER, "Number"},
            {BuiltInParameter.ROOM_NAME, "Name"}, {BuiltInParameter.SHEET_NUMBER, "Sheet Number"},
            {BuiltInParameter.SHEET_NAME, "Sheet Name"}, {BuiltInParameter.VIEWER_SHEET_NUMBER, "Sheet Number"}, {BuiltInParameter.VIEWER_SHEET_NAME, "Sheet Name"}, {BuiltInParameter.VIEW_NAME, "View Name"},
            {BuiltInParameter.VIEW_PHASE, "Phase"}, {BuiltInParameter.VIEWER_BOUND_OFFSET_FAR, "Far Clip Offset"},
            {BuiltInParameter.VIEWPORT_DETAIL_NUMBER, "Detail Number"}, {BuiltInParameter.PLAN_VIEW_LEVEL, "Associated Level"},
            {BuiltInParameter.TEXT_SIZE, "Text Size"}, {BuiltInParameter.TEXT_FONT, "Text Font"},
            {BuiltInParameter.TEXT_STYLE_BOLD, "Bold"}, {BuiltInParameter.TEXT_STYLE_ITALIC, "Italic"},
            {BuiltInParameter.TEXT_STYLE_UNDERLINE, "Underline"}, {BuiltInParameter.TEXT_WIDTH_SCALE, "Width Factor"},
            {BuiltInParameter.ROOM_LEVEL_ID, "Level"}, {BuiltInParameter.STRUCTURAL_MATERIAL_PARAM, "Structural Material"},
            {BuiltInParameter.VIEW_SCALE, "View Scale"}, {BuiltInParameter.CURVE_ELEM_LENGTH, "Length"}}

        Friend Function DisplayName(bip As BuiltInParameter) As String
            Dim n As String = Nothing
            Return If(Names.TryGetValue(bip, n), n, bip.ToString())
        End Function

        Friend Function Named(name As String) As IEnumerable(Of BuiltInParameter)
            Return Names.Where(Function(kv) kv.Value = name).Select(Function(kv) kv.Key)
        End Function
    End Module

End Namespace
