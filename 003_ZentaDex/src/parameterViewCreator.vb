' A Revit command that starts from a 3D view carrying one view filter with a single NOT rule. For
' each value the filter's parameter takes within the filter's categories, it duplicates the view
' and gives the copy its own filter, with the rule set to that value. Execute sets up shared
' document state, runs the license check and then hands control to main. main reads the parameter,
' rule and categories through getFirstFilterParameterName and gathers the values. Inside one
' transaction it then creates or reuses one view per value, calling swapViewParFilterElementString
' to replace each copy's filter. Outcomes are collected into a brace-delimited string that is
' shown in a result box, and up to 30 of the views can then be opened.
Imports Autodesk.Revit
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.ApplicationServices


''' <summary>
''' Manual transaction mode means Revit opens no transaction for the command, so every model change
''' must happen between the transStart and transStop calls made by this code.
''' </summary>
<Transaction(TransactionMode.Manual)> _
<Regeneration(RegenerationOption.Manual)> _
<Journaling(JournalingMode.NoCommandData)> _
Public Class parameterViewCreator


    Implements IExternalCommand
    ''' <summary>
    ''' Shared across the class and overwritten with the active UI document every time Execute runs.
    ''' </summary>
    Public Shared mdoc As UIDocument
    Public Shared app As Application
    Public Shared commandData As ExternalCommandData
    ''' <summary>
    ''' Three-way outcome of swapViewParFilterElementString: ResTrue means the new filter was
    ''' created and applied, ResFalse means creating or applying it threw, and ResFailed means the
    ''' view or rule shape is unsupported, which makes main stop processing values.
    ''' </summary>
    Public Enum TrueFalseFailed
        ResTrue = 1
        ResFalse = 0
        ResFailed = -1
    End Enum

    ''' <summary>
    ''' The order is fixed: set the shared UI document, initialise through myDocInit, run the
    ''' license check, then run main; transStop is called again after main returns, with the same
    ''' arguments main uses at its own exit.
    ''' </summary>
    Public Function Execute(ByVal commandData As Autodesk.Revit.UI.ExternalCommandData, ByRef message As String, ByVal elements As Autodesk.Revit.DB.ElementSet) As Autodesk.Revit.UI.Result Implements Autodesk.Revit.UI.IExternalCommand.Execute
        Dim uiApp As Autodesk.Revit.ApplicationServices.Application = commandData.Application.Application
        Dim doc1 As Document = commandData.Application.ActiveUIDocument.Document


        mdoc = commandData.Application.ActiveUIDocument
        myDocInit(commandData)
        timedLicenseCheck.regularCheckLicense()


        main()

        transStop(True, False, False)

    End Function

    ''' <summary>
    ''' Walks from the view's single filter down to its single parameter rule and returns that
    ''' parameter's name, handing back the rule, the filter, the category ids and a joined
    ''' category-name string through the ByRef arguments; each unsupported shape shows a message and
    ''' returns Nothing.
    ''' </summary>
    Public Shared Function getFirstFilterParameterName(av As View, ByRef retParID As ElementId, ByRef returnElementParFilter As ElementParameterFilter,
                                                       ByRef returnFilterRule As FilterRule, ByRef retCats As String, ByRef catIDS As List(Of ElementId)
                                                       ) As String
        If av Is Nothing Then Return Nothing
        Dim viewFilterIDs As List(Of ElementId) = av.GetFilters
        If ((viewFilterIDs Is Nothing) OrElse (viewFilterIDs.Count = 0)) Then
            MsgBox("No ViewFilters have been applied to the current view.")
            Return Nothing
        End If
        If viewFilterIDs.Count <> 1 Then
            MsgBox("Multiple ViewFilters are assigned to the current view. Only one ViewFilter is supported.")
            Return Nothing
        End If
        Dim pfe As ParameterFilterElement = myGetElement(viewFilterIDs(0), Nothing)
        catIDS = pfe.GetCategories
        ' Builds names such as "Walls+Doors+" for two categories; ids that resolve to no category
        ' are skipped.
        For Each elid As ElementId In catIDS
            Dim thisCat As Category = getCatbyID(elid.IntegerValue, Nothing)
            If (thisCat IsNot Nothing) Then
                retCats = retCats & thisCat.Name & "+"
            End If
        Next
        ' The loop leaves a trailing "+", which is passed to trimEnd.
        retCats = trimEnd(retCats, "+")
        Dim filter As ElementFilter = pfe.GetElementFilter
        If (filter Is Nothing) Then
            Return Nothing
        End If
        Dim lfilter As ElementLogicalFilter = TryCast(filter, ElementLogicalFilter)
        If (lfilter Is Nothing) Then
            Return Nothing
        End If
        Dim filters As List(Of ElementFilter) = lfilter.GetFilters
        ' A logical filter with no child filters skips the loop below, and the function then ends
        ' returning Nothing without a message.
        If (filters.Count > 1) Then
            MsgBox("Multiple AND/OR filters is not supported. Ensure you have a single Filter statement.")
            Return Nothing
        End If

        For Each f As ElementFilter In filters
            Dim epf As ElementParameterFilter = TryCast(f, ElementParameterFilter)
            ' Assigned before the type check, so the caller can receive Nothing here; main checks
            ' for that.
            returnElementParFilter = epf
            If epf Is Nothing Then
                MsgBox("Filter applied to this view is NOT an Element Parameter Filter.")
                Return Nothing
            End If
            Dim rules As List(Of FilterRule) = epf.GetRules
            If (rules.Count <> 1) Then
                MsgBox("Only a single filter Rule is currently supported.")
                Return Nothing
            End If
            For Each rule As FilterRule In rules
                Dim Id As ElementId = rule.GetRuleParameter
                returnFilterRule = rule
                retParID = Id
                ' Negative ids are built-in parameters and are resolved by their integer value;
                ' other ids are parameter elements in the view's document, whose element name is
                ' returned. Both loops return on their first pass.
                If Id.IntegerValue < 0 Then
                    Return getBuiltInParameterNameByID(Id.IntegerValue)
                Else
                    Return myGetElement(retParID, av.Document).Name
                End If
            Next
        Next

    End Function

    ''' <summary>
    ''' Replaces the view's single filter with a newly created one that reuses the old filter's
    ''' categories and the old rule's comparison, with the value changed to newValue. The new filter
    ''' is named rulePrefix plus the value text plus catNames.
    ''' </summary>
    Public Shared Function swapViewParFilterElementString(ByRef av As View, newValue As String,
                                                          rulePrefix As String,
                                                        elementParFilter As ElementParameterFilter,
                                                       filterRule As FilterRule,
                                                       catNames As String) As TrueFalseFailed

        Dim viewFilterIDs As List(Of ElementId) = av.GetFilters


        If viewFilterIDs.Count <> 1 Then
            MsgBox("This routine currently only supports a view with a single view filter.")
            Return TrueFalseFailed.ResFailed
        End If
        Dim pfe As ParameterFilterElement = myGetElement(viewFilterIDs(0), Nothing)
        ' Only a NOT rule is accepted, and its inner rule must compare a string, an integer or a
        ' double.
        Dim iRule As FilterInverseRule = TryCast(filterRule, FilterInverseRule)
        If iRule IsNot Nothing Then
            Dim sRule As FilterStringRule = TryCast(iRule.GetInnerRule, FilterStringRule)
            Dim iRuleI As FilterIntegerRule = TryCast(iRule.GetInnerRule, FilterIntegerRule)
            Dim iRuleD As FilterDoubleRule = TryCast(iRule.GetInnerRule, FilterDoubleRule)
            If (sRule IsNot Nothing) Then
                ' This changes the rule object that main passes unchanged on every iteration, so
                ' each call overwrites the previous value before wrapping it in a fresh inverse
                ' rule.
                sRule.RuleString = newValue                    'set new value to string rule
                Dim invsRule As New FilterInverseRule(sRule)       'assign rule to NOT rule
                Dim elementParameterFilterInstance = New ElementParameterFilter(invsRule)
                Try
                    ' With rulePrefix "NOT-Mark-", value "A" and catNames " Walls+Doors", the
                    ' filter is named "NOT-Mark-A Walls+Doors"; any exception from creating or
                    ' applying it yields ResFalse.
                    Dim ViewFilt As ParameterFilterElement = ParameterFilterElement.Create(av.Document, rulePrefix & newValue & catNames, pfe.GetCategories, elementParameterFilterInstance)
                    av.RemoveFilter(pfe.Id)                            'dont change order
                    av.AddFilter(ViewFilt.Id)
                    ' Hiding elements that pass the filter means elements that fail the inner rule
                    ' are hidden.
                    av.SetFilterVisibility(ViewFilt.Id, False)

                    Return TrueFalseFailed.ResTrue
                Catch ex As Exception
                    Return TrueFalseFailed.ResFalse
                End Try
            ElseIf (iRuleI IsNot Nothing) Then
                ' Numeric values arrive as "number{label}": for "5{X", RuleValue becomes 5 and "X"
                ' goes into the filter name.
                Dim valueParts As String() = newValue.Split("{")
                iRuleI.RuleValue = CInt(valueParts(0))
                Dim invrule As New FilterInverseRule(iRuleI)
                Dim elementParameterFilterInstance = New ElementParameterFilter(invrule)
                Try
                    Dim ViewFilt As ParameterFilterElement = ParameterFilterElement.Create(av.Document, rulePrefix & valueParts(1) & catNames, pfe.GetCategories, elementParameterFilterInstance)
                    av.RemoveFilter(pfe.Id)                            'dont change order
                    av.AddFilter(ViewFilt.Id)
                    av.SetFilterVisibility(ViewFilt.Id, False)

                    Return TrueFalseFailed.ResTrue
                Catch ex As Exception
                    Return TrueFalseFailed.ResFalse
                End Try
            ElseIf (iRuleD IsNot Nothing) Then
                Dim valueParts As String() = newValue.Split("{")
                iRuleD.RuleValue = CDbl(valueParts(0))
                Dim invrule As New FilterInverseRule(iRuleD)
                Dim elementParameterFilterInstance = New ElementParameterFilter(invrule)
                Try
                    Dim ViewFilt As ParameterFilterElement = ParameterFilterElement.Create(av.Document, rulePrefix & valueParts(1) & catNames, pfe.GetCategories, elementParameterFilterInstance)
                    av.RemoveFilter(pfe.Id)                            'dont change order
                    av.AddFilter(ViewFilt.Id)
                    av.SetFilterVisibility(ViewFilt.Id, False)
                    Return TrueFalseFailed.ResTrue
                Catch ex As Exception
                    Return TrueFalseFailed.ResFalse
                End Try
            Else
                MsgBox("Rule needs to be a string / integer / double comparison rule.")
                Return TrueFalseFailed.ResFailed
            End If
        Else
            MsgBox("Rule needs to make items Invisible if met")
            Return TrueFalseFailed.ResFailed
        End If

    End Function


    ''' <summary>
    ''' Drives the whole run: it validates the view, collects the parameter values, makes one view
    ''' per value inside a single transaction, reports the results and offers to open the views.
    ''' </summary>
    Private Sub main()

        Dim av As View3D = TryCast(setActiveView(Nothing, Nothing), View3D)
        If av Is Nothing Then
            MsgBox("Active View must be a 3D View with one ViewFilter applied")
            Exit Sub
        End If
        Dim retParID As ElementId = Nothing
        Dim FilterRule As FilterRule = Nothing
        Dim myelementParFilter As ElementParameterFilter = Nothing
        Dim retCats As String = Nothing
        Dim catIDs As List(Of ElementId)
        Dim retParName As String = getFirstFilterParameterName(av, retParID, myelementParFilter, FilterRule, retCats, catIDs)
        If String.IsNullOrWhiteSpace(retParName) OrElse myelementParFilter Is Nothing OrElse FilterRule Is Nothing Then
            MsgBox("Unable to find a View Filter or the Name of the parameter in use. Make sure a SINGLE view filter is applied to the current view.")
            Exit Sub
        End If
        ' Entries are used either as plain text or, for integer and double rules, as
        ' "value{label}" pairs.
        Dim AllValuesForPar As List(Of String) = parameterValueColoriser.getAllValuesForAParameter(retParName, retParID, catIDs, av.Document, True)
        ' Every view and filter created below belongs to this one transaction, which is closed at
        ' earlyOut.
        transStart("Parameter Isolator", False)
        Dim resString As String = ""
        Dim newViews As New List(Of View)
        Dim count As Integer = 0
        For Each par As String In AllValuesForPar
            count += 1
            ' When authCounter returns False, the loop stops before this value's view is made; the
            ' results gathered so far are still closed off and reported.
            If Not authCounter(3, 10, count) Then MsgBox("This trial version only allows for processing of 10 items.") : GoTo earlyOut

            Dim newViewName As String = par

            If par.Contains("{") Then
                newViewName = par.Split("{")(1)
            End If
            ' For parameter "Mark", value "5{X" and categories "Walls+Doors", the view name is
            ' "Mark-X-Walls+Doors".
            newViewName = retParName & "-" & newViewName & "-" & retCats

            Dim newell As View3D = Nothing

            ' When a view with this name exists, its view is returned through newell; it is listed
            ' and skipped, and its filter is left as it is.
            If Not (chkViewExists_Delete(newViewName, False, newell, ViewType.Undefined, Nothing, False, Nothing, Nothing, Nothing)) Then
                newell = myGetElement(av.Duplicate(ViewDuplicateOption.Duplicate), Nothing)
            Else
                resString = resString & "View exists{" & newViewName & "}"
                newViews.Add(newell)
                Continue For
            End If

            newell.Name = newViewName
            If newell IsNot Nothing Then
                resString = resString & "Created{" & newViewName & "}"
                newViews.Add(newell)
                ' ResFailed stops the loop, leaving this duplicated and renamed view, and all
                ' earlier ones, in the transaction closed at earlyOut.
                Select Case swapViewParFilterElementString(newell, par, "NOT-" & retParName & "-", myelementParFilter, FilterRule, " " & retCats)
                    Case TrueFalseFailed.ResFailed
                        GoTo earlyOut            'bail!!!
                    Case TrueFalseFailed.ResFalse
                        ' Each record opens as "Status{name" and the filter outcome closes it with
                        ' "}", for example "Created{Mark-X-Walls+Doors}Created and applied view
                        ' filter.}".
                        resString = resString & "FAILED Creation of view filter.}"
                        Continue For
                    Case TrueFalseFailed.ResTrue
                        resString = resString & "Created and applied view filter.}"
                        Continue For
                End Select
            Else
                resString = resString & "Failed to create view{" & newViewName & "}"
                Continue For
            End If

        Next

' Reached when the loop ends normally, when the trial limit is hit, or when
' swapViewParFilterElementString returns ResFailed.
earlyOut:
        transStop(True, False, False)

        ' The "{" and "}" delimiters and the "Result{Name" header passed here match the record
        ' format built into resString.
        Call advancedErrorlogbox(resString, "Parameter value Isolator", "OK", "{", "}", "Result{Name", False, "PARAMETER VIEW CREATOR", False, 1.0, 0, 0, Nothing, False, True, Nothing, True, True, True, "", False, False, Nothing, False, Nothing, False)

        If newViews.Count > 0 Then

            If MsgBoxResult.Yes = MsgBox("Open the isolated parameter views?", MsgBoxStyle.YesNo) Then

                Dim counter As Integer = 0
                For Each v As Autodesk.Revit.DB.View In newViews
                    counter = counter + 1
                    ' At most 30 views are opened; the rest stay closed.
                    If counter > 30 Then Exit Sub
                    openView(v.Id, Nothing, "", False)
                Next

            End If
        End If

    End Sub

End Class
