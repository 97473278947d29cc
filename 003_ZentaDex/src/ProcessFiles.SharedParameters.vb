' Adds shared parameter definitions from the loaded shared parameter file to a family document
' through its FamilyManager, or replaces an existing family parameter with one of them. The
' parameter group comes either from a group name the caller supplies or automatically from the
' definition's data type and name. Both instance methods walk every group and definition of
' m_sharedFile and select definitions by a case-insensitive name match, or take all of them for
' "All". They share m_manager, m_familyFilePath and fdoc_shared with the rest of the class and
' append one line per outcome to errlogString. The shared helper repeats the automatic group rules
' as a standalone function, but there the first matching rule decides instead of the last.
Imports System.IO
Imports Autodesk.Revit
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Selection
Imports Autodesk.Revit.DB.Events
Imports IFilterDoc = Autodesk.Revit.UI.IExternalCommand
Imports myUIAppl = Autodesk.Revit.UI.UIApplication

Partial Public Class ProcessFiles


    ''' <summary>
    ''' Returns True when every attempted addition succeeded, and also when no definition matched or
    ''' all were already present. A failed addition sets the result to False, but the loop carries
    ''' on with the remaining definitions. The whole pass is bracketed by Utils.transStart and
    ''' Utils.transStop.
    ''' </summary>
    Private Function AddSharedParameterForge(Optional parName As String = "All", Optional BuiltInGroup As String = Nothing, Optional asInstance As Boolean = True, Optional localDoc As Document = Nothing) As Boolean
        ' The target document falls back to fdoc_shared and then to the active document, so an
        ' explicit localDoc always wins.
        If localDoc Is Nothing Then localDoc = fdoc_shared
        If localDoc Is Nothing Then localDoc = MYactiveDoc.doc

        Utils.transStart("addSharedParameters", False)
        Dim result As Boolean = True

        '7a: set shared parameters from the shared parameter text file
        m_familyFilePath = localDoc.PathName
        ' Groups and definitions are visited in the file's order, which sets the order of the
        ' additions and of the log lines.
        For Each dgroup As DefinitionGroup In m_sharedFile.Groups
            For Each definition As ExternalDefinition In dgroup.Definitions
                ' Matching ignores case, so "firerating" selects a definition named "FireRating".
                ' "All" itself is compared case-sensitively, so "all" only matches a definition of
                ' that name.
                If parName = "All" OrElse parName.ToLower() = definition.Name.ToLower() Then

                    ' m_manager is taken from localDoc only while it is still unset, so a manager
                    ' left from an earlier call is reused even if localDoc is a different
                    ' document.
                    If m_manager Is Nothing Then m_manager = localDoc.FamilyManager

                    ' Definitions already present in the family are skipped without a log line.
                    ' Each matching definition that is missing is added, also with "All".
                    If m_manager.Parameter(definition.Name) Is Nothing Then
                        ' pgroup is what AddParameter receives. pgrp checks a user-chosen group
                        ' name, and when it matches, pgroup is taken from it.
                        Dim pgrp As BuiltInParameterGroup = BuiltInParameterGroup.INVALID
                        ' Data is the group used when no rule below applies, and also when a
                        ' requested group name fails its check.
                        Dim pgroup As ForgeTypeId = GroupTypeId.Data
                        Try
                            ' An empty string, Nothing or "Automatic" all select the automatic
                            ' rules in the Else branch.
                            If BuiltInGroup IsNot Nothing AndAlso BuiltInGroup.Length > 0 AndAlso BuiltInGroup <> "Automatic" Then
                                pgrp = getBuiltInParameterGroup(BuiltInGroup.ToUpper())
                                ' The requested name is accepted if it equals either the enum name
                                ' (e.g. "PG_MATERIALS") or the displayed label, with both sides
                                ' compared in upper case.
                                If (pgrp.ToString.ToUpper <> BuiltInGroup.ToUpper) And _
                                    (LabelUtils.GetLabelFor(pgrp).ToUpper <> BuiltInGroup.ToUpper) Then
                                    ' After the message the loop goes on, and the parameter is
                                    ' still added in the Data group.
                                    MsgBox("No such parameter group " + BuiltInGroup.ToUpper)
                                Else
                                    pgroup = ParameterUtils.GetParameterGroupTypeId(pgrp)
                                End If

                            Else
                                ' Data-type rules run first and set both pgrp and pgroup. The name
                                ' rules that follow may overwrite them, and a definition that
                                ' matches no rule keeps the Data group.
                                If definition.GetDataType = SpecTypeId.Length Then
                                    pgrp = BuiltInParameterGroup.PG_GEOMETRY
                                    pgroup = GroupTypeId.Geometry
                                End If
                                If definition.GetDataType() = SpecTypeId.String.Text Then
                                    pgrp = BuiltInParameterGroup.PG_TEXT
                                    pgroup = GroupTypeId.Text
                                End If
                                If definition.GetDataType = SpecTypeId.Reference.Material Then
                                    pgrp = BuiltInParameterGroup.PG_MATERIALS
                                    pgroup = GroupTypeId.Materials
                                End If
                                If definition.GetDataType = SpecTypeId.Int.Integer Then
                                    pgrp = BuiltInParameterGroup.PG_GENERAL
                                    pgroup = GroupTypeId.General
                                End If
                                If definition.GetDataType = SpecTypeId.Wattage Then
                                    pgrp = BuiltInParameterGroup.PG_ELECTRICAL_LIGHTING
                                    pgroup = GroupTypeId.ElectricalLighting
                                End If

                                'fine groups from name
                                If definition.Name().Contains("Finish") Then pgrp = BuiltInParameterGroup.PG_MATERIALS : pgroup = GroupTypeId.Materials
                                If definition.Name().Contains("OperationalSpace") Then pgrp = BuiltInParameterGroup.PG_CONSTRAINTS : pgroup = GroupTypeId.Constraints
                                If definition.Name().Contains("SafetyZone") Then pgrp = BuiltInParameterGroup.PG_CONSTRAINTS : pgroup = GroupTypeId.Constraints
                                If definition.Name().Contains("WallOrSafety") Then pgrp = BuiltInParameterGroup.PG_CONSTRAINTS : pgroup = GroupTypeId.Constraints
                                If definition.Name().Contains("SalvageOrReuse") Then pgrp = BuiltInParameterGroup.PG_GREEN_BUILDING : pgroup = GroupTypeId.GreenBuilding
                                If definition.Name().Contains("Voltage") Then pgrp = BuiltInParameterGroup.PG_ELECTRICAL_LIGHTING : pgroup = GroupTypeId.ElectricalLighting
                                If definition.Name().Contains("NumberOfLamps") Then pgrp = BuiltInParameterGroup.PG_ELECTRICAL_LIGHTING : pgroup = GroupTypeId.ElectricalLighting
                                If definition.Name().Contains("AccousticRating") Then pgrp = BuiltInParameterGroup.PG_ANALYSIS_RESULTS : pgroup = GroupTypeId.AnalysisResults
                                If definition.Name().Contains("FireRating") Then pgrp = BuiltInParameterGroup.PG_FIRE_PROTECTION : pgroup = GroupTypeId.FireProtection
                                If definition.Name().Contains("InstallationGroup") Then pgrp = BuiltInParameterGroup.PG_GENERAL : pgroup = GroupTypeId.General
                                ' Each name rule overwrites the previous one, so the last matching
                                ' line decides. For example, "GlazingType" first gets IdentityData
                                ' from "Type" and then Materials from "GlazingType", while
                                ' "FinishType" ends in IdentityData. Unlike the two lists below,
                                ' this one has no FilterObject rule.
                                If definition.Name().Contains("Type") Then pgrp = BuiltInParameterGroup.PG_IDENTITY_DATA : pgroup = GroupTypeId.IdentityData
                                If definition.Name().Contains("BowlCapacity") Then pgrp = BuiltInParameterGroup.PG_PLUMBING : pgroup = GroupTypeId.Plumbing
                                If definition.Name().Contains("Tapholes") Then pgrp = BuiltInParameterGroup.PG_PLUMBING : pgroup = GroupTypeId.Plumbing
                                If definition.Name().Contains("Trap") Then pgrp = BuiltInParameterGroup.PG_PLUMBING : pgroup = GroupTypeId.Plumbing
                                If definition.Name().Contains("Flush") Then pgrp = BuiltInParameterGroup.PG_IDENTITY_DATA : pgroup = GroupTypeId.IdentityData
                                If definition.Name().Contains("WasteOutlet") Then pgrp = BuiltInParameterGroup.PG_GEOMETRY : pgroup = GroupTypeId.Geometry
                                If definition.Name().Contains("WELSRating") Then pgrp = BuiltInParameterGroup.PG_IDENTITY_DATA : pgroup = GroupTypeId.IdentityData
                                If definition.Name().Contains("GlazingType") Then pgrp = BuiltInParameterGroup.PG_MATERIALS : pgroup = GroupTypeId.Materials

                            End If

                            '8)add the parameter from the sharedParametersFile to the active document
                            'check if its a family doc with categoryParam
                            Dim defDataType = definition.GetDataType()
                            ' These labels are used only for the log text. They are computed
                            ' before the add so that the success line can be written right after
                            ' it.
                            Dim paramDataType As String = LabelUtils.GetLabelForSpec(defDataType)

                            Dim paramTypeString As String = LabelUtils.GetLabelForGroup(pgroup)

                            ' True when the spec is a category, i.e. a Family Type parameter. A
                            ' failure here is logged and makes the result False without the
                            ' Data-group retry in the outer Catch.
                            If Category.IsBuiltInCategory(defDataType) Then
                                Utils.getCatbyID(Category.GetBuiltInCategory(defDataType), Nothing)
                                Try
                                    m_manager.AddParameter(definition, pgroup, asInstance)
                                    errlogString += (errFiller + "added Shared Parameter: " + definition.Name + ", type: " + paramDataType + ", to group: " + paramTypeString + Chr(13) + Chr(10))
                                    ' Continue For moves to the next definition, so the general
                                    ' AddParameter below does not run a second time for a category
                                    ' spec.
                                    Continue For
                                Catch ex As Exception
                                    errlogString += (errFiller + "FAILED adding 'Family Type' Shared Parameter: " + definition.Name + ", type: " + paramDataType + ", to group: " + paramTypeString + Chr(13) + Chr(10))
                                    errlogString += (errFiller + "FAILED - Make sure to have some nested families of the correct type" + Chr(13) + Chr(10))
                                    result = False
                                    Continue For
                                End Try
                            End If
                            ' Every non-category spec is added here. An exception from this call,
                            ' or from any step above such as the group lookup or the label
                            ' lookups, falls into the Catch that retries with Data.
                            m_manager.AddParameter(definition, pgroup, asInstance)
                            errlogString += (errFiller + "added Shared Parameter: " + definition.Name + ", type: " + paramDataType + ", to group: " + paramTypeString + Chr(13) + Chr(10))
                        Catch ex As Exception
                            ' The labels are rebuilt because the ones in the Try block are out of
                            ' scope here. pgroup still holds the group that was first tried, so
                            ' the success line names that group even though Data is used.
                            Dim paramDataType As String = LabelUtils.GetLabelForSpec(definition.GetDataType())

                            Dim paramTypeString As String = LabelUtils.GetLabelForGroup(pgroup)
                            Try
                                ' This is the second attempt, in the Data group. If it also
                                ' throws, the definition is logged as failed and result becomes
                                ' False.
                                m_manager.AddParameter(definition, GroupTypeId.Data, asInstance)
                                errlogString += (errFiller + "added Shared Parameter: " + definition.Name + ", type: " + paramDataType + ", to group: " + paramTypeString + Chr(13) + Chr(10))
                            Catch ex1 As Exception
                                errlogString += (errFiller + "FAILED adding Shared Parameter: " + definition.Name + ", type: " + paramDataType + ", to group: " + paramTypeString)
                                result = False
                            End Try

                        End Try

                    End If

                End If
            Next
        Next

        ' This call pairs with transStart at the top and is reached whenever the loops finish
        ' without an exception escaping them.
        Utils.transStop(False, False, Nothing)
        Return (result)
    End Function

    ''' <summary>
    ''' Replaces pOld with the shared definition named pNew, or with the first definition not yet
    ''' in the family for "All".
    ''' BuiltInGroup picks the group; Nothing picks it from data type and name. Returns False on the
    ''' first failure, and True otherwise, including when nothing matched.
    ''' </summary>
    Private Function replaceSharedParameter(pOld As FamilyParameter, pNew As String, Optional BuiltInGroup As String = Nothing) As Boolean
        '7a: set shared parameters
        If fdoc_shared Is Nothing Then fdoc_shared = MYactiveDoc.doc
        ' fdoc_shared is assigned here, not just read, so later calls keep the document chosen
        ' now. Only its path is used in this method.
        m_familyFilePath = fdoc_shared.PathName
        For Each dgroup As DefinitionGroup In m_sharedFile.Groups

            For Each definition As ExternalDefinition In dgroup.Definitions
                If pNew = "All" OrElse pNew.ToLower() = definition.Name.ToLower() Then
                    ' m_manager must already be set, because this method does not create it, and
                    ' this check sits outside the Try, so a failure here reaches the caller. A
                    ' definition already in the family is skipped, so "All" moves on to the first
                    ' one not present.
                    If m_manager.Parameter(definition.Name) Is Nothing Then 'no BuiltIn
                        Try
                            Dim pgrp As BuiltInParameterGroup = BuiltInParameterGroup.INVALID

                            ' Any group name that is not Nothing, including an empty one, goes to
                            ' getBuiltInParameterGroup. Only the displayed label is checked, not
                            ' the enum name, and after the message the replace still proceeds with
                            ' the returned group.
                            If BuiltInGroup IsNot Nothing Then
                                pgrp = getBuiltInParameterGroup(BuiltInGroup.ToUpper())
                                If (LabelUtils.GetLabelFor(pgrp).ToUpper <> BuiltInGroup.ToUpper) Then
                                    MsgBox("No such parameter group " + BuiltInGroup.ToUpper)
                                End If
                            Else
                                ' The precedence is the same as in AddSharedParameterForge: data
                                ' type first, then name rules with the last match winning. INVALID
                                ' is kept when nothing applies.
                                If definition.GetDataType = SpecTypeId.Length Then
                                    pgrp = BuiltInParameterGroup.PG_GEOMETRY
                                End If
                                If definition.GetDataType = SpecTypeId.String.Text Then
                                    pgrp = BuiltInParameterGroup.PG_TEXT
                                End If
                                If definition.GetDataType = SpecTypeId.Reference.Material Then
                                    pgrp = BuiltInParameterGroup.PG_MATERIALS
                                End If
                                If definition.GetDataType = SpecTypeId.Int.Integer Then
                                    pgrp = BuiltInParameterGroup.PG_GENERAL
                                End If
                                If definition.GetDataType = SpecTypeId.Wattage Then
                                    pgrp = BuiltInParameterGroup.PG_ELECTRICAL_LIGHTING
                                End If

                                'fine groups from name
                                If definition.Name().Contains("Finish") Then pgrp = BuiltInParameterGroup.PG_MATERIALS
                                If definition.Name().Contains("OperationalSpace") Then pgrp = BuiltInParameterGroup.PG_CONSTRAINTS
                                If definition.Name().Contains("SafetyZone") Then pgrp = BuiltInParameterGroup.PG_CONSTRAINTS
                                If definition.Name().Contains("WallOrSafety") Then pgrp = BuiltInParameterGroup.PG_CONSTRAINTS
                                If definition.Name().Contains("SalvageOrReuse") Then pgrp = BuiltInParameterGroup.PG_GREEN_BUILDING
                                If definition.Name().Contains("Voltage") Then pgrp = BuiltInParameterGroup.PG_ELECTRICAL_LIGHTING
                                If definition.Name().Contains("NumberOfLamps") Then pgrp = BuiltInParameterGroup.PG_ELECTRICAL_LIGHTING
                                If definition.Name().Contains("AccousticRating") Then pgrp = BuiltInParameterGroup.PG_ANALYSIS_RESULTS
                                If definition.Name().Contains("FilterObject") Then pgrp = BuiltInParameterGroup.PG_CONSTRAINTS
                                If definition.Name().Contains("FireRating") Then pgrp = BuiltInParameterGroup.PG_FIRE_PROTECTION
                                If definition.Name().Contains("InstallationGroup") Then pgrp = BuiltInParameterGroup.PG_GENERAL
                                ' Example: "FilterObjectType" gets PG_CONSTRAINTS from the
                                ' FilterObject rule and then ends in PG_IDENTITY_DATA from this
                                ' line.
                                If definition.Name().Contains("Type") Then pgrp = BuiltInParameterGroup.PG_IDENTITY_DATA
                                If definition.Name().Contains("BowlCapacity") Then pgrp = BuiltInParameterGroup.PG_PLUMBING
                                If definition.Name().Contains("Tapholes") Then pgrp = BuiltInParameterGroup.PG_PLUMBING
                                If definition.Name().Contains("Trap") Then pgrp = BuiltInParameterGroup.PG_PLUMBING
                                If definition.Name().Contains("Flush") Then pgrp = BuiltInParameterGroup.PG_IDENTITY_DATA
                                If definition.Name().Contains("WasteOutlet") Then pgrp = BuiltInParameterGroup.PG_GEOMETRY
                                If definition.Name().Contains("WELSRating") Then pgrp = BuiltInParameterGroup.PG_IDENTITY_DATA
                                If definition.Name().Contains("GlazingType") Then pgrp = BuiltInParameterGroup.PG_MATERIALS

                            End If

                            '8)add the parameter from the sharedParametersFile to the active document
                            If pOld.Id.IntegerValue > 0 Then
                                ' Only parameters with a positive element id are replaced.
                                ' Built-in parameters carry negative ids in Revit and take the
                                ' Else branch.
                                Dim errLStr As String = errFiller + "replacing parameter: " + pOld.Definition.Name + _
                                                                    ", with: " + definition.Name() + _
                                                                    ", type: " + myGetForgeName(definition.GetDataType, True) + _
                                                                    ", to group: " + LabelUtils.GetLabelFor(pgrp) + Chr(13) + Chr(10)
                                ' The instance or type setting is copied from pOld.IsInstance, not
                                ' taken from a caller argument. As a document change, this call
                                ' needs a transaction that the caller has already opened, since
                                ' none is started here.
                                m_manager.ReplaceParameter(pOld, definition, pgrp, pOld.IsInstance)
                                ' The message is appended only after ReplaceParameter returns, so
                                ' a replace that throws leaves no log line and falls to the dialog
                                ' below.
                                errlogString += errLStr
                                ' Returning here stops both loops after the first successful
                                ' replacement, which is why "All" uses only one definition.
                                Return True
                            Else
                                ' The loop continues after this line, so with "All" this message
                                ' is logged once for every definition not yet in the family.
                                errlogString += (errFiller + "Unable to replace BuiltInParameter " + pOld.Definition.Name + Chr(13) + Chr(10))

                            End If
                        Catch ex As Exception
                            ' Any exception shows its message and stack trace in a dialog and ends
                            ' the whole search with False.
                            MsgBox(ex.Message + ex.StackTrace)
                            Return False
                        End Try

                    End If

                End If
            Next
        Next

        ' Reached when no definition was used for a replacement: nothing matched, every match was
        ' already in the family, or pOld was a built-in parameter.
        Return (True)
    End Function
    ''' <summary>
    ''' Unlike the inline rules in the two methods above, each test here returns at once. The data
    ''' type therefore beats the name, and among names the earliest listed rule wins.
    ''' </summary>
    Public Shared Function getAutoBuiltInParameterGroup(ByVal parameterType As ForgeTypeId, Optional name As String = "") As BuiltInParameterGroup
        'autoassign the builtin parametergroup based on parameter typename or parameter name
        If Not parameterType Is Nothing Then
            ' A recognised data type decides on its own: a Text parameter named "WallFinish"
            ' returns PG_TEXT, not PG_MATERIALS.
            If parameterType = SpecTypeId.Length Then
                Return BuiltInParameterGroup.PG_GEOMETRY
            ElseIf parameterType = SpecTypeId.String.Text Then
                Return BuiltInParameterGroup.PG_TEXT
            ElseIf parameterType = SpecTypeId.Reference.Material Then
                Return BuiltInParameterGroup.PG_MATERIALS
            ElseIf parameterType = SpecTypeId.Int.Integer Then
                Return BuiltInParameterGroup.PG_GENERAL
            ElseIf parameterType = SpecTypeId.Wattage Then
                Return BuiltInParameterGroup.PG_ELECTRICAL_LIGHTING
            End If
        End If

        ' In VB, Nothing compares equal to "", so both return INVALID here.
        If name = "" Then Return BuiltInParameterGroup.INVALID
        ' A Nothing parameterType, or a data type with no rule, lands here. Contains is
        ' case-sensitive, so a lower-case "finish" matches no rule.
        If name.Contains("Finish") Then Return BuiltInParameterGroup.PG_MATERIALS
        If name.Contains("OperationalSpace") Then Return BuiltInParameterGroup.PG_CONSTRAINTS
        If name.Contains("SafetyZone") Then Return BuiltInParameterGroup.PG_CONSTRAINTS
        If name.Contains("WallOrSafety") Then Return BuiltInParameterGroup.PG_CONSTRAINTS
        If name.Contains("SalvageOrReuse") Then Return BuiltInParameterGroup.PG_GREEN_BUILDING
        If name.Contains("Voltage") Then Return BuiltInParameterGroup.PG_ELECTRICAL_LIGHTING
        If name.Contains("NumberOfLamps") Then Return BuiltInParameterGroup.PG_ELECTRICAL_LIGHTING
        If name.Contains("AccousticRating") Then Return BuiltInParameterGroup.PG_ANALYSIS_RESULTS
        If name.Contains("FilterObject") Then Return BuiltInParameterGroup.PG_CONSTRAINTS
        If name.Contains("FireRating") Then Return BuiltInParameterGroup.PG_FIRE_PROTECTION
        If name.Contains("InstallationGroup") Then Return BuiltInParameterGroup.PG_GENERAL
        ' Order matters here. "GlazingType" returns PG_IDENTITY_DATA from this line before its own
        ' rule is reached, whereas the loops above give it PG_MATERIALS. "FinishType" returns
        ' PG_MATERIALS here but PG_IDENTITY_DATA there.
        If name.Contains("Type") Then Return BuiltInParameterGroup.PG_IDENTITY_DATA
        If name.Contains("BowlCapacity") Then Return BuiltInParameterGroup.PG_PLUMBING
        If name.Contains("Tapholes") Then Return BuiltInParameterGroup.PG_PLUMBING
        If name.Contains("Trap") Then Return BuiltInParameterGroup.PG_PLUMBING
        If name.Contains("Flush") Then Return BuiltInParameterGroup.PG_IDENTITY_DATA
        If name.Contains("WasteOutlet") Then Return BuiltInParameterGroup.PG_GEOMETRY
        If name.Contains("WELSRating") Then Return BuiltInParameterGroup.PG_IDENTITY_DATA
        If name.Contains("GlazingType") Then Return BuiltInParameterGroup.PG_MATERIALS

        ' INVALID is the result for any name that matches no rule, so callers have to treat it as
        ' "no automatic group".
        Return BuiltInParameterGroup.INVALID

    End Function

End Class
