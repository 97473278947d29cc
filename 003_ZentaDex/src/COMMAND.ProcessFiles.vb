Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Selection


Imports System.Windows.Forms
Imports DocumentFormat.OpenXml.Drawing.Charts
Imports DocumentFormat.OpenXml.Office.CustomUI
Imports DocumentFormat.OpenXml.Spreadsheet

Partial _
Public Class ProcessFiles
    Implements IExternalCommand

    ''' <summary>
    ''' Resolves a parameter group from a user-facing string. Display labels are tried before
    ''' internal names. If a string is one group's label and another group's internal name, the
    ''' labelled group is returned. Nothing is thrown when no match is found; the result is INVALID.
    ''' </summary>
    Private Function getBuiltInParameterGroup(gName As String) As BuiltInParameterGroup
        ' The enum values are read at runtime, so every group the referenced API defines can be
        ' matched by its label. This includes groups that have no case in the Select Case below.
        Dim groups As BuiltInParameterGroup() = CType(System.Enum.GetValues(GetType(BuiltInParameterGroup)), BuiltInParameterGroup())
        ' The loop runs over indexes 0 through GetUpperBound(0), and both ends are included. With
        ' an array of N groups it makes N passes, and the last one reads index N - 1. Every group
        ' is tested, INVALID included, so a string equal to INVALID's label in any letter case
        ' ends here and never reaches the Select Case. Each pass calls GetLabelFor once and
        ' ToUpper twice, and gName.ToUpper is evaluated again on every pass.
        For i = 0 To groups.GetUpperBound(0)
            ' Upper-casing both sides with the current culture makes the label match ignore case.
            ' A null gName throws here on the first iteration, because the enum always has values.
            ' The first group whose label matches is returned. GetValues orders groups by their
            ' underlying value, so that order decides which group wins when labels are shared.
            If LabelUtils.GetLabelFor(groups(i)).ToUpper = gName.ToUpper Then
                ' Returning here leaves the function at once, so the Select Case below runs only
                ' for strings that matched no label in any letter case. A mixed-case form of a
                ' label, for example, is settled in this loop and is never compared with the
                ' internal names.
                Return groups(i)
            End If
        Next
        ' This stays INVALID unless a case below returns. A caller therefore gets the same value
        ' for an unmatched name as for an explicit request for the INVALID group, and cannot tell
        ' the two apart.
        Dim v As BuiltInParameterGroup = BuiltInParameterGroup.INVALID
        ' Select Case tries the cases from top to bottom and stops at the first match. Each case
        ' it reaches calls GetLabelFor again, so a name near the end costs dozens of label
        ' lookups. Unlike the first pass, gName is compared here exactly as given, without
        ' ToUpper.
        Select Case gName
            ' Only the groups listed in these cases can be found by their internal name. Any other
            ' group can only be reached through its label in the first pass. Every member named
            ' here must exist in the referenced Revit API, or the build fails.
            Case "INVALID", LabelUtils.GetLabelFor(BuiltInParameterGroup.INVALID).ToUpper
                ' An exact "INVALID" stops the search at the first case. Under the default Option
                ' Compare Binary, "invalid" in lower case misses this case and every later one. It
                ' then falls through to Return v and still yields INVALID, so both spellings give
                ' the caller the same result.
                Return (BuiltInParameterGroup.INVALID)
            ' Each Case line lists the internal-name literal first and the upper-cased label
            ' second. The alternatives are tested left to right, and testing stops at the first
            ' one equal to gName. So when the literal matches, that case's own label is never
            ' looked up. String equality here follows the file's Option Compare setting. Under the
            ' default Binary setting, "pg_adsk_model_properties" is not equal to
            ' "PG_ADSK_MODEL_PROPERTIES".
            Case "PG_ADSK_MODEL_PROPERTIES", LabelUtils.GetLabelFor(BuiltInParameterGroup.PG_ADSK_MODEL_PROPERTIES).ToUpper
                ' The parentheses only group the expression. The value returned is the enum member
                ' named inside them, not an element of the array read in the first pass.
                Return (BuiltInParameterGroup.PG_ADSK_MODEL_PROPERTIES)
            ' The label alternative is compared with gName as given, with no ToUpper applied to
            ' gName. It is equal only when gName already is the label in the upper case produced
            ' by the current culture's ToUpper. A label in its original mixed case cannot match
            ' this alternative.
            Case "PG_AELECTRICAL", LabelUtils.GetLabelFor(BuiltInParameterGroup.PG_AELECTRICAL).ToUpper
                Return (BuiltInParameterGroup.PG_AELECTRICAL)
            Case "PG_ANALYSIS_RESULTS", LabelUtils.GetLabelFor(BuiltInParameterGroup.PG_ANALYSIS_RESULTS).ToUpper
                Return (BuiltInParameterGroup.PG_ANALYSIS_RESULTS)
            Case "PG_ANALYTICAL_ALIGNMENT", LabelUtils.GetLabelFor(BuiltInParameterGroup.PG_ANALYTICAL_ALIGNMENT).ToUpper
                Return (BuiltInParameterGroup.PG_ANALYTICAL_ALIGNMENT)
            Case "PG_ANALYTICAL_MODEL", LabelUtils.GetLabelFor(BuiltInParameterGroup.PG_ANALYTICAL_MODEL).ToUpper
                Return (BuiltInParameterGroup.PG_ANALYTICAL_MODEL)
            Case "PG_ANALYTICAL_PROPERTIES", LabelUtils.GetLabelFor(BuiltInParameterGroup.PG_ANALYTICAL_PROPERTIES).ToUpper
                Return (BuiltInParameterGroup.PG_ANALYTICAL_PROPERTIES)
            ' Worked example for the internal name "PG_AREA". The first pass finds no label whose
            ' upper-case form is "PG_AREA" and falls through. The Select Case then tries seven
            ' earlier cases, from INVALID to PG_ANALYTICAL_PROPERTIES. Each fails its literal and
            ' so looks up one label. The literal here then matches, so seven label lookups happen
            ' before PG_AREA is returned.
            Case "PG_AREA", LabelUtils.GetLabelFor(BuiltInParameterGroup.PG_AREA).ToUpper
                Return (BuiltInParameterGroup.PG_AREA)
            Case "PG_CONCEPTUAL_ENERGY_DATA", LabelUtils.GetLabelFor(BuiltInParameterGroup.PG_CONCEPTUAL_ENERGY_DATA).ToUpper
                Return (BuiltInParameterGroup.PG_CONCEPTUAL_ENERGY_DATA)
            ' The comparison is whole-string equality, not a prefix test.
            ' "PG_CONCEPTUAL_ENERGY_DATA" therefore matches only the case above, and this longer
            ' name matches only this case. The order of the two cases does not change which one is
            ' chosen.
            Case "PG_CONCEPTUAL_ENERGY_DATA_BUILDING_SERVICES", LabelUtils.GetLabelFor(BuiltInParameterGroup.PG_CONCEPTUAL_ENERGY_DATA_BUILDING_SERVICES).ToUpper
                Return (BuiltInParameterGroup.PG_CONCEPTUAL_ENERGY_DATA_BUILDING_SERVICES)
            Case "PG_CONSTRAINTS", LabelUtils.GetLabelFor(BuiltInParameterGroup.PG_CONSTRAINTS).ToUpper
                Return (BuiltInParameterGroup.PG_CONSTRAINTS)
            Case "PG_CONSTRUCTION", LabelUtils.GetLabelFor(BuiltInParameterGroup.PG_CONSTRUCTION).ToUpper
                Return (BuiltInParameterGroup.PG_CONSTRUCTION)
            ' Neither pass trims whitespace. " PG_DATA" or "PG_DATA " with a stray space matches
            ' no literal and no label, and the result is INVALID.
            Case "PG_DATA", LabelUtils.GetLabelFor(BuiltInParameterGroup.PG_DATA).ToUpper
                Return (BuiltInParameterGroup.PG_DATA)
            Case "PG_DISPLAY", LabelUtils.GetLabelFor(BuiltInParameterGroup.PG_DISPLAY).ToUpper
                Return (BuiltInParameterGroup.PG_DISPLAY)
            ' PG_ELECTRICAL and the three PG_ELECTRICAL_ cases after it are separate whole
            ' strings. A caller must pass the exact full name; for example "PG_ELECTRICAL_LOAD"
            ' without the final S matches none of them.
            Case "PG_ELECTRICAL", LabelUtils.GetLabelFor(BuiltInParameterGroup.PG_ELECTRICAL).ToUpper
                Return (BuiltInParameterGroup.PG_ELECTRICAL)
            Case "PG_ELECTRICAL_CIRCUITING", LabelUtils.GetLabelFor(BuiltInParameterGroup.PG_ELECTRICAL_CIRCUITING).ToUpper
                Return (BuiltInParameterGroup.PG_ELECTRICAL_CIRCUITING)
            Case "PG_ELECTRICAL_LIGHTING", LabelUtils.GetLabelFor(BuiltInParameterGroup.PG_ELECTRICAL_LIGHTING).ToUpper
                Return (BuiltInParameterGroup.PG_ELECTRICAL_LIGHTING)
            Case "PG_ELECTRICAL_LOADS", LabelUtils.GetLabelFor(BuiltInParameterGroup.PG_ELECTRICAL_LOADS).ToUpper
                Return (BuiltInParameterGroup.PG_ELECTRICAL_LOADS)
            Case "PG_ENERGY_ANALYSIS", LabelUtils.GetLabelFor(BuiltInParameterGroup.PG_ENERGY_ANALYSIS).ToUpper
                Return (BuiltInParameterGroup.PG_ENERGY_ANALYSIS)
            Case "PG_ENERGY_ANALYSIS_CONCEPTUAL_MODEL", LabelUtils.GetLabelFor(BuiltInParameterGroup.PG_ENERGY_ANALYSIS_CONCEPTUAL_MODEL).ToUpper
                Return (BuiltInParameterGroup.PG_ENERGY_ANALYSIS_CONCEPTUAL_MODEL)
            Case "PG_ENERGY_ANALYSIS_DETAILED_AND_CONCEPTUAL_MODELS", LabelUtils.GetLabelFor(BuiltInParameterGroup.PG_ENERGY_ANALYSIS_DETAILED_AND_CONCEPTUAL_MODELS).ToUpper
                Return (BuiltInParameterGroup.PG_ENERGY_ANALYSIS_DETAILED_AND_CONCEPTUAL_MODELS)
            Case "PG_ENERGY_ANALYSIS_DETAILED_MODEL", LabelUtils.GetLabelFor(BuiltInParameterGroup.PG_ENERGY_ANALYSIS_DETAILED_MODEL).ToUpper
                Return (BuiltInParameterGroup.PG_ENERGY_ANALYSIS_DETAILED_MODEL)
            Case "PG_FIRE_PROTECTION", LabelUtils.GetLabelFor(BuiltInParameterGroup.PG_FIRE_PROTECTION).ToUpper
                Return (BuiltInParameterGroup.PG_FIRE_PROTECTION)
            Case "PG_FITTING", LabelUtils.GetLabelFor(BuiltInParameterGroup.PG_FITTING).ToUpper
                Return (BuiltInParameterGroup.PG_FITTING)
            Case "PG_FLEXIBLE", LabelUtils.GetLabelFor(BuiltInParameterGroup.PG_FLEXIBLE).ToUpper
                Return (BuiltInParameterGroup.PG_FLEXIBLE)
            Case "PG_GENERAL", LabelUtils.GetLabelFor(BuiltInParameterGroup.PG_GENERAL).ToUpper
                Return (BuiltInParameterGroup.PG_GENERAL)
            Case "PG_GEOMETRY", LabelUtils.GetLabelFor(BuiltInParameterGroup.PG_GEOMETRY).ToUpper
                Return (BuiltInParameterGroup.PG_GEOMETRY)
            Case "PG_GRAPHICS", LabelUtils.GetLabelFor(BuiltInParameterGroup.PG_GRAPHICS).ToUpper
                Return (BuiltInParameterGroup.PG_GRAPHICS)
            Case "PG_GREEN_BUILDING", LabelUtils.GetLabelFor(BuiltInParameterGroup.PG_GREEN_BUILDING).ToUpper
                Return (BuiltInParameterGroup.PG_GREEN_BUILDING)
            Case "PG_IDENTITY_DATA", LabelUtils.GetLabelFor(BuiltInParameterGroup.PG_IDENTITY_DATA).ToUpper
                Return (BuiltInParameterGroup.PG_IDENTITY_DATA)
            Case "PG_IFC", LabelUtils.GetLabelFor(BuiltInParameterGroup.PG_IFC).ToUpper
                Return (BuiltInParameterGroup.PG_IFC)
            Case "PG_INSULATION", LabelUtils.GetLabelFor(BuiltInParameterGroup.PG_INSULATION).ToUpper
                Return (BuiltInParameterGroup.PG_INSULATION)
            Case "PG_LIGHT_PHOTOMETRICS", LabelUtils.GetLabelFor(BuiltInParameterGroup.PG_LIGHT_PHOTOMETRICS).ToUpper
                Return (BuiltInParameterGroup.PG_LIGHT_PHOTOMETRICS)
            Case "PG_LINING", LabelUtils.GetLabelFor(BuiltInParameterGroup.PG_LINING).ToUpper
                Return (BuiltInParameterGroup.PG_LINING)
            Case "PG_MATERIALS", LabelUtils.GetLabelFor(BuiltInParameterGroup.PG_MATERIALS).ToUpper
                Return (BuiltInParameterGroup.PG_MATERIALS)
            Case "PG_MECHANICAL", LabelUtils.GetLabelFor(BuiltInParameterGroup.PG_MECHANICAL).ToUpper
                Return (BuiltInParameterGroup.PG_MECHANICAL)
            Case "PG_MECHANICAL_AIRFLOW", LabelUtils.GetLabelFor(BuiltInParameterGroup.PG_MECHANICAL_AIRFLOW).ToUpper
                Return (BuiltInParameterGroup.PG_MECHANICAL_AIRFLOW)
            ' Worked cost for a name in the middle of the list. PG_MECHANICAL_LOADS is the 38th
            ' case, so resolving it by internal name first costs 37 label lookups in the earlier
            ' cases. That comes on top of the one lookup per enum value already spent in the first
            ' pass.
            Case "PG_MECHANICAL_LOADS", LabelUtils.GetLabelFor(BuiltInParameterGroup.PG_MECHANICAL_LOADS).ToUpper
                Return (BuiltInParameterGroup.PG_MECHANICAL_LOADS)
            Case "PG_OVERALL_LEGEND", LabelUtils.GetLabelFor(BuiltInParameterGroup.PG_OVERALL_LEGEND).ToUpper
                Return (BuiltInParameterGroup.PG_OVERALL_LEGEND)
            Case "PG_PATTERN", LabelUtils.GetLabelFor(BuiltInParameterGroup.PG_PATTERN).ToUpper
                Return (BuiltInParameterGroup.PG_PATTERN)
            Case "PG_PATTERN_APPLICATION", LabelUtils.GetLabelFor(BuiltInParameterGroup.PG_PATTERN_APPLICATION).ToUpper
                Return (BuiltInParameterGroup.PG_PATTERN_APPLICATION)
            Case "PG_PHASING", LabelUtils.GetLabelFor(BuiltInParameterGroup.PG_PHASING).ToUpper
                Return (BuiltInParameterGroup.PG_PHASING)
            Case "PG_PLUMBING", LabelUtils.GetLabelFor(BuiltInParameterGroup.PG_PLUMBING).ToUpper
                Return (BuiltInParameterGroup.PG_PLUMBING)
            ' PG_PROFILE, PG_PROFILE_1 and PG_PROFILE_2 are matched independently because equality
            ' is exact. "PG_PROFILE_1" is not caught by this shorter case even though it starts
            ' with the same text.
            Case "PG_PROFILE", LabelUtils.GetLabelFor(BuiltInParameterGroup.PG_PROFILE).ToUpper
                Return (BuiltInParameterGroup.PG_PROFILE)
            Case "PG_PROFILE_1", LabelUtils.GetLabelFor(BuiltInParameterGroup.PG_PROFILE_1).ToUpper
                Return (BuiltInParameterGroup.PG_PROFILE_1)
            Case "PG_PROFILE_2", LabelUtils.GetLabelFor(BuiltInParameterGroup.PG_PROFILE_2).ToUpper
                Return (BuiltInParameterGroup.PG_PROFILE_2)
            Case "PG_RAILING_SYSTEM_FAMILY_HANDRAILS", LabelUtils.GetLabelFor(BuiltInParameterGroup.PG_RAILING_SYSTEM_FAMILY_HANDRAILS).ToUpper
                Return (BuiltInParameterGroup.PG_RAILING_SYSTEM_FAMILY_HANDRAILS)
            Case "PG_RAILING_SYSTEM_FAMILY_SEGMENT_PATTERN", LabelUtils.GetLabelFor(BuiltInParameterGroup.PG_RAILING_SYSTEM_FAMILY_SEGMENT_PATTERN).ToUpper
                Return (BuiltInParameterGroup.PG_RAILING_SYSTEM_FAMILY_SEGMENT_PATTERN)
            Case "PG_RAILING_SYSTEM_FAMILY_TOP_RAIL", LabelUtils.GetLabelFor(BuiltInParameterGroup.PG_RAILING_SYSTEM_FAMILY_TOP_RAIL).ToUpper
                Return (BuiltInParameterGroup.PG_RAILING_SYSTEM_FAMILY_TOP_RAIL)
            Case "PG_RAILING_SYSTEM_SEGMENT_PATTERN_REMAINDER", LabelUtils.GetLabelFor(BuiltInParameterGroup.PG_RAILING_SYSTEM_SEGMENT_PATTERN_REMAINDER).ToUpper
                Return (BuiltInParameterGroup.PG_RAILING_SYSTEM_SEGMENT_PATTERN_REMAINDER)
            Case "PG_RAILING_SYSTEM_SEGMENT_PATTERN_REPEAT", LabelUtils.GetLabelFor(BuiltInParameterGroup.PG_RAILING_SYSTEM_SEGMENT_PATTERN_REPEAT).ToUpper
                Return (BuiltInParameterGroup.PG_RAILING_SYSTEM_SEGMENT_PATTERN_REPEAT)
            Case "PG_RAILING_SYSTEM_SEGMENT_POSTS", LabelUtils.GetLabelFor(BuiltInParameterGroup.PG_RAILING_SYSTEM_SEGMENT_POSTS).ToUpper
                Return (BuiltInParameterGroup.PG_RAILING_SYSTEM_SEGMENT_POSTS)
            Case "PG_RAILING_SYSTEM_SEGMENT_U_GRID", LabelUtils.GetLabelFor(BuiltInParameterGroup.PG_RAILING_SYSTEM_SEGMENT_U_GRID).ToUpper
                Return (BuiltInParameterGroup.PG_RAILING_SYSTEM_SEGMENT_U_GRID)
            Case "PG_RAILING_SYSTEM_SEGMENT_V_GRID", LabelUtils.GetLabelFor(BuiltInParameterGroup.PG_RAILING_SYSTEM_SEGMENT_V_GRID).ToUpper
                Return (BuiltInParameterGroup.PG_RAILING_SYSTEM_SEGMENT_V_GRID)
            Case "PG_REBAR_ARRAY", LabelUtils.GetLabelFor(BuiltInParameterGroup.PG_REBAR_ARRAY).ToUpper
                Return (BuiltInParameterGroup.PG_REBAR_ARRAY)
            Case "PG_REBAR_SYSTEM_LAYERS", LabelUtils.GetLabelFor(BuiltInParameterGroup.PG_REBAR_SYSTEM_LAYERS).ToUpper
                Return (BuiltInParameterGroup.PG_REBAR_SYSTEM_LAYERS)
            Case "PG_ROTATION_ABOUT", LabelUtils.GetLabelFor(BuiltInParameterGroup.PG_ROTATION_ABOUT).ToUpper
                Return (BuiltInParameterGroup.PG_ROTATION_ABOUT)
            Case "PG_SLAB_SHAPE_EDIT", LabelUtils.GetLabelFor(BuiltInParameterGroup.PG_SLAB_SHAPE_EDIT).ToUpper
                Return (BuiltInParameterGroup.PG_SLAB_SHAPE_EDIT)
            Case "PG_STAIR_RISERS", LabelUtils.GetLabelFor(BuiltInParameterGroup.PG_STAIR_RISERS).ToUpper
                Return (BuiltInParameterGroup.PG_STAIR_RISERS)
            Case "PG_STAIR_STRINGERS", LabelUtils.GetLabelFor(BuiltInParameterGroup.PG_STAIR_STRINGERS).ToUpper
                Return (BuiltInParameterGroup.PG_STAIR_STRINGERS)
            Case "PG_STAIR_TREADS", LabelUtils.GetLabelFor(BuiltInParameterGroup.PG_STAIR_TREADS).ToUpper
                Return (BuiltInParameterGroup.PG_STAIR_TREADS)
            ' Like the other name families, PG_STRUCTURAL and PG_STRUCTURAL_ANALYSIS need the
            ' exact full string. A near miss is not matched to the closer name; it falls through
            ' to INVALID.
            Case "PG_STRUCTURAL", LabelUtils.GetLabelFor(BuiltInParameterGroup.PG_STRUCTURAL).ToUpper
                Return (BuiltInParameterGroup.PG_STRUCTURAL)
            Case "PG_STRUCTURAL_ANALYSIS", LabelUtils.GetLabelFor(BuiltInParameterGroup.PG_STRUCTURAL_ANALYSIS).ToUpper
                Return (BuiltInParameterGroup.PG_STRUCTURAL_ANALYSIS)
            Case "PG_SUPPORT", LabelUtils.GetLabelFor(BuiltInParameterGroup.PG_SUPPORT).ToUpper
                Return (BuiltInParameterGroup.PG_SUPPORT)
            Case "PG_SYSTEMTYPE_RISEDROP", LabelUtils.GetLabelFor(BuiltInParameterGroup.PG_SYSTEMTYPE_RISEDROP).ToUpper
                Return (BuiltInParameterGroup.PG_SYSTEMTYPE_RISEDROP)
            Case "PG_TEXT", LabelUtils.GetLabelFor(BuiltInParameterGroup.PG_TEXT).ToUpper
                Return (BuiltInParameterGroup.PG_TEXT)
            Case "PG_TITLE", LabelUtils.GetLabelFor(BuiltInParameterGroup.PG_TITLE).ToUpper
                Return (BuiltInParameterGroup.PG_TITLE)
            Case "PG_TRANSLATION_IN", LabelUtils.GetLabelFor(BuiltInParameterGroup.PG_TRANSLATION_IN).ToUpper
                Return (BuiltInParameterGroup.PG_TRANSLATION_IN)
            Case "PG_TRUSS_FAMILY_BOTTOM_CHORD", LabelUtils.GetLabelFor(BuiltInParameterGroup.PG_TRUSS_FAMILY_BOTTOM_CHORD).ToUpper
                Return (BuiltInParameterGroup.PG_TRUSS_FAMILY_BOTTOM_CHORD)
            Case "PG_TRUSS_FAMILY_DIAG_WEB", LabelUtils.GetLabelFor(BuiltInParameterGroup.PG_TRUSS_FAMILY_DIAG_WEB).ToUpper
                Return (BuiltInParameterGroup.PG_TRUSS_FAMILY_DIAG_WEB)
            Case "PG_TRUSS_FAMILY_TOP_CHORD", LabelUtils.GetLabelFor(BuiltInParameterGroup.PG_TRUSS_FAMILY_TOP_CHORD).ToUpper
                Return (BuiltInParameterGroup.PG_TRUSS_FAMILY_TOP_CHORD)
            Case "PG_TRUSS_FAMILY_VERT_WEB", LabelUtils.GetLabelFor(BuiltInParameterGroup.PG_TRUSS_FAMILY_VERT_WEB).ToUpper
                Return (BuiltInParameterGroup.PG_TRUSS_FAMILY_VERT_WEB)
            Case "PG_VIEW_CAMERA", LabelUtils.GetLabelFor(BuiltInParameterGroup.PG_VIEW_CAMERA).ToUpper
                Return (BuiltInParameterGroup.PG_VIEW_CAMERA)
            Case "PG_VIEW_EXTENTS", LabelUtils.GetLabelFor(BuiltInParameterGroup.PG_VIEW_EXTENTS).ToUpper
                Return (BuiltInParameterGroup.PG_VIEW_EXTENTS)
            ' This is the 75th and last case. Reaching PG_VISIBILITY by internal name costs 74
            ' label lookups in the earlier cases. A string that matches nothing walks through all
            ' 75 cases, performing 75 lookups after the full first pass, before it reaches the
            ' final return.
            Case "PG_VISIBILITY", LabelUtils.GetLabelFor(BuiltInParameterGroup.PG_VISIBILITY).ToUpper
                ' A matching case returns directly from the function, so the final Return v after
                ' the Select Case is skipped.
                Return (BuiltInParameterGroup.PG_VISIBILITY)
        End Select
        ' This line is reached only when neither the label pass nor the Select Case found a match.
        Return v
    End Function

End Class
