' Compares two view templates chosen by the user and shows their differences in a log window.
' Execute stores the UI document and application in shared fields, runs the licence check and then
' the shared Main. Main picks two templates from those returned by getViewTemplates and sorts each
' template's parameters into controlled and uncontrolled. It reports parameters that only one
' template controls, then passes template 1's controlled parameters to compareVTS for a
' value-by-value comparison. compareVTS uses getBIPParVal, whose "Unable to find builtin
' parameter" text marks settings that are not plain parameters and routes them to dedicated
' comparison helpers. All report text is one string whose fields are separated by "{" and whose
' entries end with "}", the same delimiters handed to advancedErrorlogbox.
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Analysis
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.DB.ExternalService
Imports Autodesk.Revit.DB.Events
Imports Autodesk.Revit.DB.IFC
Imports Autodesk.Revit.DB.Lighting
Imports Autodesk.Revit.DB.Mechanical
Imports Autodesk.Revit.DB.Plumbing
Imports Autodesk.Revit.DB.Structure
Imports Autodesk.Revit.UI
<Transaction(TransactionMode.Manual)>
<Journaling(JournalingMode.UsingCommandData)>
Public Class viewTemplateComparer
    Implements IExternalCommand

    ''' <summary>
    ''' Shared so that the shared Main and its helpers can reach the UI document set by Execute;
    ''' each run of the command overwrites it.
    ''' </summary>
    Public Shared mdoc As UIDocument
    Public Shared app As Application
    Public Shared commandData As ExternalCommandData

    ''' <summary>
    ''' The shared fields are assigned before myDocInit and the licence check run, and transStop is
    ''' called after Main returns, whether Main produced a report or left early.
    ''' </summary>
    Public Function Execute(ByVal commandData As ExternalCommandData, ByRef message As String, ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute
        app = commandData.Application.Application
        Dim doc As Document = commandData.Application.ActiveUIDocument.Document

        mdoc = commandData.Application.ActiveUIDocument
        myDocInit(commandData)

        timedLicenseCheck.regularCheckLicense()

        Main()

        transStop(True, False, False)
    End Function
    Public Shared Function Main() As Boolean

        setActiveView(Nothing, Nothing)
        'Get the list of view templates from the model
        Dim vtList As List(Of View) = getViewTemplates(Nothing)

        'Filter out non-user selected view templates
        Dim selectedVTs As List(Of View)
        Dim templateCount As Integer
' Selection loop: an empty or cancelled selection jumps to nextStep and ends Main with no report,
' while any count other than two shows a message and reopens the picker.
redo:
        selectedVTs = selectViews(vtList, "Select templates to compare", "Select", False, Nothing, False, Nothing, "default", False)
        If selectedVTs Is Nothing OrElse selectedVTs.Count = 0 Then GoTo nextStep

        templateCount = selectedVTs.Count
        If templateCount <> 2 Then
            MsgBox("You must select two templates to compare.")
            GoTo redo
        End If

        ' Which template counts as first follows the order selectViews returns. The report labels,
        ' the Controlled/Uncontrolled direction of each variation and the parameter set passed to
        ' compareVTS all depend on that order.
        Dim viewT1 As View = selectedVTs(0)
        Dim viewT2 As View = selectedVTs(1)

        'Get parameter lists from each template
        Dim parList1 As List(Of ElementId)
        ' GetTemplateParameterIds lists every parameter the template can control, and
        ' GetNonControlledTemplateParameterIds is the subset whose include box is cleared, so the
        ' controlled parameters are the difference between the two lists.
        parList1 = viewT1.GetTemplateParameterIds
        Dim parList2 As List(Of ElementId)
        parList2 = viewT2.GetTemplateParameterIds

        'Identify uncontrolled parameters for each template
        Dim nonCtrlParList1 As List(Of ElementId)
        nonCtrlParList1 = viewT1.GetNonControlledTemplateParameterIds
        Dim nonCtrlParList2 As List(Of ElementId)
        nonCtrlParList2 = viewT2.GetNonControlledTemplateParameterIds

        'create string to hold results
        Dim compStr As String
        ' Header entry in the log's delimited form: a "Comparing" field followed by both template
        ' names, closed by "}".
        compStr = "Comparing{" & viewT1.Name & "{" & viewT2.Name & "}"


        'Create arrays to hold parameters that are controlled in both templates
        Dim ctrPars1 As New List(Of ElementId)
        Dim ctrPars2 As New List(Of ElementId)

        'Comparison string variables
        Dim diffStr As String
        Dim tempStr As String

        diffStr = ""
        'Check Controlled parameters for template 1
        For Each pid In parList1
            ' Label for one parameter: its common name, a "{" field break, then its built-in
            ' parameter name.
            tempStr = getBuiltInParameterCommonName(pid.IntegerValue) & "{" & getBuiltInParameterName(pid.IntegerValue)

            If nonCtrlParList1.myContainsElementID(pid) Then
                diffStr = diffStr & viewT1.Name & "{Uncontrolled{" & tempStr & "}"
            Else
                diffStr = diffStr & viewT1.Name & "{Controlled{" & tempStr & "}"

                ' ctrPars1 ends up holding exactly the ids that template 1 controls; ctrPars2 is
                ' filled the same way for template 2.
                ctrPars1.Add(pid)
            End If

        Next
        'Check Controlled parameters for template 2
        For Each pid In parList2
            tempStr = getBuiltInParameterCommonName(pid.IntegerValue) & "{" & getBuiltInParameterName(pid.IntegerValue)

            If nonCtrlParList2.myContainsElementID(pid) Then
                diffStr = diffStr & viewT2.Name & "{Uncontrolled{" & tempStr & "}"
            Else
                diffStr = diffStr & viewT2.Name & "{Controlled{" & tempStr & "}"
                ctrPars2.Add(pid)
            End If

        Next

        ' diffStr is restarted so that it carries only the control variations gathered by the next
        ' two loops.
        diffStr = ""
        ' A parameter controlled by template 1 but not by template 2 yields an entry such as
        ' "Control Variation{View Range{Controlled{Uncontrolled}". The second loop writes the
        ' reverse order for parameters that only template 2 controls.
        For Each pid In ctrPars1
            If ctrPars2.myContainsElementID(pid) Then

            Else
                tempStr = getBuiltInParameterCommonName(pid.IntegerValue)
                diffStr = diffStr & "Control Variation{" & tempStr & "{Controlled{Uncontrolled}"
            End If
        Next
        For Each pid In ctrPars2
            If ctrPars1.myContainsElementID(pid) Then

            Else
                tempStr = getBuiltInParameterCommonName(pid.IntegerValue)
                diffStr = diffStr & "Control Variation{" & tempStr & "{Uncontrolled{Controlled}"
            End If
        Next
        ' The variation list reaches the log only inside the warning, which is written when the
        ' two uncontrolled lists differ; when they match, diffStr is not used.
        If nonCtrlParList1.myEqualsElementIDList(nonCtrlParList2) = False Then
            compStr = compStr & "WARNING{Templates differ in controlled settings categories}" & diffStr & "}"
        Else
            compStr = compStr & "INFORMATION{Templates control the same settings categories}}"
        End If
        ' Values are compared only for parameters that template 1 controls. A parameter controlled
        ' only by template 2 appears above as a control variation but gets no value comparison.
        compStr = compStr & compareVTS(viewT1, viewT2, ctrPars1)

        ' "{" and "}" are passed as the field and entry delimiters that the strings built above
        ' rely on.
        advancedErrorlogbox(compStr, "Comparison Log", "OK", "{", "}", "Comparing{Templates{" & viewT1.Name & "{" & viewT2.Name, False, "VIEW TEMPLATE COMPARER", False, 1, 0, 0, Nothing, False, False, Nothing, True, False, False, "", False, True, Nothing, False, Nothing, False)

nextStep:
    End Function
    ''' <summary>
    ''' Returns a display string for one built-in parameter of an element. For StorageType.None no
    ''' Case returns, so the function yields Nothing, which compareVTS turns into an empty string.
    ''' </summary>
    Public Shared Function getBIPParVal(ByVal e As Element, ByVal bip As BuiltInParameter) As String
        Dim bipPar As Parameter
        bipPar = e.Parameter(bip)

        If Not bipPar Is Nothing Then

            Select Case bipPar.StorageType
                Case StorageType.Double
                    ' Doubles are returned as raw internal-unit numbers without formatting, so two
                    ' templates match only when the stored values are exactly equal.
                    Return e.Parameter(bip).AsDouble.ToString
                Case StorageType.ElementId
                    Return e.Parameter(bip).AsElementId.myGetElement(Nothing).myName

                Case StorageType.Integer
                    'check for yes/no storage

                    If bipPar.Definition.GetDataType() = SpecTypeId.Boolean.YesNo Then
                        If e.Parameter(bip).AsInteger = 0 Then
                            Return "False"
                        Else
                            Return "True"
                        End If
                    End If
                    Dim tempStr As String
                    ' AsValueString gives the displayed text of an integer setting; when that is
                    ' blank, the raw integer is returned instead.
                    tempStr = e.Parameter(bip).AsValueString

                    If Not String.IsNullOrWhiteSpace(tempStr) Then
                        Return tempStr
                    Else
                        Return e.Parameter(bip).AsInteger.ToString

                    End If
                Case StorageType.String
                    Return e.Parameter(bip).AsString
                Case Else
            End Select
        Else
            ' compareVTS searches for this marker text to recognise settings that a view does not
            ' expose as a parameter.
            Return "Unable to find builtin parameter{" & bip.ToString & "}"
        End If

    End Function
    ''' <summary>
    ''' Returns the concatenated difference entries for the parameters in ids, or a single message
    ''' when a view is missing or the view types differ. An empty string means that no difference
    ''' was found.
    ''' </summary>
    Public Shared Function compareVTS(ByVal v1 As View, ByVal v2 As View, ByVal ids As List(Of ElementId)) As String
        Dim diffStr As String
        diffStr = ""

        Dim bipDictionary As SortedList(Of String, ElementId)
        bipDictionary = New SortedList(Of String, ElementId)


        If v1 Is Nothing Or v2 Is Nothing Then
            Return "You must select two view templates for comparison"
        ElseIf v1.ViewType.ToString <> v2.ViewType.ToString Then
            Return "View Types must be the same for comparison, e.g., both plans"
        End If

        'fill bipDictionary
        For Each pid In ids
            Dim pCName As String = getBuiltInParameterCommonName(pid.IntegerValue)
            If Not String.IsNullOrWhiteSpace(pCName) Then
                bipDictionary.Add(pCName, pid)
            End If
        Next

        Dim pipValue1 As String
        Dim pipValue2 As String
        For Each pid As ElementId In bipDictionary.Values
            Dim parName As String
            Dim bip As BuiltInParameter
            parName = getBuiltInParameterCommonName(pid.IntegerValue)

            ' The integer value of a built-in parameter's ElementId equals its BuiltInParameter
            ' enum value, so the id converts directly into the enum.
            bip = pid.IntegerValue
            Dim bipPar As Parameter
            bipPar = v1.Parameter(bip)
            'get parameter values
            'if values are the same, return nothing
            'if values are different, add text to return value
            pipValue1 = If(getBIPParVal(v1, bip), "")
            pipValue2 = If(getBIPParVal(v2, bip), "")
            ' A parameter with different values produces an entry of the form
            ' name{Differs{value1{value2}.
            If Not pipValue1.Equals(pipValue2) Then
                diffStr = diffStr & parName & "{Differs{" & pipValue1 & "{" & pipValue2 & "}"
            Else
                ' Equal values carry the marker when neither view exposes the setting as a
                ' parameter. Such settings are matched by common name below and compared through
                ' view methods. Equal values without the marker, including two empty strings, add
                ' nothing.
                If pipValue1.Contains("Unable") = True Then

                    Select Case parName
                        Case "Background"
                            Dim backgroundResult As String = ""
                            ' Each comparison helper returns True when the settings match;
                            ' otherwise the text it produced is appended as an entry.
                            If myCompareViewBackgrounds(v1.GetBackground, v2.GetBackground, backgroundResult) = True Then
                                ' same
                            Else
                                diffStr = diffStr & backgroundResult & "}"
                            End If
                        Case "Depth Cueing"
                            ' Depth cueing is read only when the first view is a ViewSection; for
                            ' other views this case adds nothing.
                            Dim v1DepthCueing As ViewSection = TryCast(v1, ViewSection)
                            If v1DepthCueing Is Nothing Then
                            Else
                                Dim v2DepthCueing As ViewSection = TryCast(v2, ViewSection)
                                Dim dc1 As ViewDisplayDepthCueing = v1DepthCueing.GetDepthCueing
                                Dim dc2 As ViewDisplayDepthCueing = v2DepthCueing.GetDepthCueing

                                Dim depthCueingResult As String = ""

                                If myCompareDepthCueing(dc1, dc2, depthCueingResult) = True Then
                                    ' same
                                Else
                                    diffStr = diffStr & depthCueingResult & "}"
                                End If

                            End If
                        ' These settings are not compared; a fixed note is written so that the
                        ' report still mentions them.
                        Case "Color Scheme"
                            diffStr = diffStr & "Color Scheme settings{Unable to compare}"
                        Case "Lighting"
                            diffStr = diffStr & "Sun and Shadow settings{Not compared}"

                        Case "Model Display"

                            Dim v1mdDC As ViewDisplayModel = v1.GetViewDisplayModel
                            Dim v2mdDC As ViewDisplayModel = v2.GetViewDisplayModel

                            Dim displayModelComparisonResults As String = ""

                            If myCompareViewDisplayModel(v1mdDC, v2mdDC, displayModelComparisonResults, "Model Display{") Then
                                'same

                            Else
                                diffStr = diffStr & parName & "{Differs}" & displayModelComparisonResults & "}"
                            End If

                        ' Photographic Exposure is matched but adds nothing to the report.
                        Case "Photographic Exposure"
                        Case "Shadows"
                            ' Shadows are judged only by ShadowIntensity, and an entry lists both
                            ' intensities when they differ.
                            If Not v1.ShadowIntensity = v2.ShadowIntensity Then
                                diffStr = diffStr & parName & "{Differs{" & v1.ShadowIntensity & "{" & v2.ShadowIntensity & "}}"
                            End If
                        Case "Sketchy Lines"
                            Dim v1sl As ViewDisplaySketchyLines = v1.GetSketchyLines
                            Dim v2sl As ViewDisplaySketchyLines = v2.GetSketchyLines


                            Dim viewDisplaySkechyLinesComparison As String = ""

                            If myCompareViewSketchyLines(v1sl, v2sl, viewDisplaySkechyLinesComparison) = True Then
                                'same

                            Else
                                diffStr = diffStr & parName & "{Differs}" & viewDisplaySkechyLinesComparison & "}"

                            End If
                        Case "System Color Schemes"
                            diffStr = diffStr & "System Color Schemes{Unable to compare}"
                        Case "V/G Overrides Analytical Model"
                            Dim overridesComparison As String = ""
                            ' The analytical and annotation category comparisons skip the
                            ' imported-category test.
                            If myCompareViewCategoryOverrides(v1, v2, overridesComparison, CategoryType.AnalyticalModel, includeImportedCategories.Dont_test_Imported_Categories) Then
                                'same
                            Else
                                diffStr = diffStr & "Comparing Analytical Categories}" & overridesComparison & "}"

                            End If
                        Case "V/G Overrides Annotation"
                            Dim overridesComparison As String = ""
                            If myCompareViewCategoryOverrides(v1, v2, overridesComparison, CategoryType.Annotation, includeImportedCategories.Dont_test_Imported_Categories) Then
                                'same
                            Else
                                diffStr = diffStr & "Comparing Annotation Categories}" & overridesComparison & "}"

                            End If
                        Case "V/G Overrides Design Options"
                            diffStr = diffStr & "Design Options{Unable to compare design option settings}"
                        Case "V/G Overrides Filters"
                            Dim filterComparison As String = ""
                            If myCompareViewFilters(v1, v2, filterComparison) = True Then
                                'same
                            Else
                                diffStr = diffStr & "Comparing View Filters}" & filterComparison & "}"

                            End If
                        Case "V/G Overrides Import"
                            Dim overridesComparison As String = ""
                            ' Import and model overrides both use CategoryType.Model and are
                            ' separated by the imported-category option: imported categories only
                            ' here, and imported categories excluded in the "V/G Overrides Model"
                            ' case.
                            If myCompareViewCategoryOverrides(v1, v2, overridesComparison, CategoryType.Model, includeImportedCategories.Must_Be_Imported_Category) Then
                                'same
                            Else
                                diffStr = diffStr & "Comparing Import Categories}" & overridesComparison & "}"

                            End If
                        Case "V/G Overrides Model"
                            Dim overridesComparison As String = ""
                            If myCompareViewCategoryOverrides(v1, v2, overridesComparison, CategoryType.Model, includeImportedCategories.Exclude_Imported_Categories) Then
                                'same
                            Else
                                diffStr = diffStr & "Comparing Model Categories}" & overridesComparison & "}"

                            End If
                        Case "View Range"
                            ' View range exists only on plan views, so nothing is compared unless
                            ' both views cast to ViewPlan.
                            Dim planView1 As ViewPlan = TryCast(v1, ViewPlan)
                            Dim planView2 As ViewPlan = TryCast(v2, ViewPlan)
                            If planView1 Is Nothing Or planView2 Is Nothing Then

                            Else

                                Dim pvr1 As PlanViewRange = planView1.GetViewRange
                                Dim pvr2 As PlanViewRange = planView2.GetViewRange

                                Dim myComp As String = ""
                                If myCompareViewRange(pvr1, pvr2, myComp) = True Then
                                    'same
                                Else
                                    diffStr = diffStr & parName & "{Differs}" & myComp & "}"
                                End If

                            End If

                        Case Else

                            ' A marker-bearing setting with no dedicated case is reported with its
                            ' common name and enum name rather than being silently skipped.
                            diffStr = diffStr & "DEBUG Unknown Parameter{" & parName & "{" & bip.ToString & "}"

                    End Select

                End If
            End If

        Next


        Return diffStr

    End Function
    ''' <summary>
    ''' Uses MYactiveDoc.doc when no document is given. Every View element whose IsTemplate is True
    ''' is kept, and an empty list is returned when the model has no templates.
    ''' </summary>
    Public Shared Function getViewTemplates(Optional ByVal localDoc As Document = Nothing) As List(Of Autodesk.Revit.DB.View)
        Dim vFilter As ElementClassFilter

        If localDoc Is Nothing Then
            localDoc = MYactiveDoc.doc
        End If

        'Create an element class filter for the view class
        vFilter = New ElementClassFilter(GetType(Autodesk.Revit.DB.View))

        'Get the set of elements from the project using the filter
        Dim viewList As IList(Of Autodesk.Revit.DB.Element) = New FilteredElementCollector(localDoc).WherePasses(vFilter).ToElements
        Dim templateList As New List(Of View)
        For Each vt1 As View In viewList
            If vt1.IsTemplate = True Then
                templateList.Add(vt1)
            End If
        Next

        Return templateList

    End Function

End Class
