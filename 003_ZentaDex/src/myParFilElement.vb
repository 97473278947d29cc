' Wraps a Revit view and its parameter filters, and turns them into text and drawn legends. The
' filters come from a list given to the constructor. When that list is Nothing or empty, they come
' from the view itself, and ViewFilters and ViewFiltersAsParFilElement each fall back to the other
' form. LegViewName, getCatsDescription and getRuleDescription build readable names from a
' filter's parameters, categories and rules. createLegend draws a coloured filled region and a
' text note for each filter into a legend view. FilterCount, HasFilters and getOGS read View
' directly, so they need it set.
Imports Autodesk.Revit

Public Class myParFilElement

    Public Property View As DB.View

    ''' <summary>
    ''' Creates new myParFilElement class from supplied view, gathering filter as parameterfilterelements, not Element Id as per standard API
    ''' </summary>
    ''' <param name="mView"></param>
    ''' <param name="pfl"></param>
    Sub New(mView As DB.View, pfl As List(Of DB.ParameterFilterElement))
        ' Passing Nothing or an empty list here makes ViewFilters and ViewFiltersAsParFilElement
        ' fall back to the view's own filters.
        View = mView
        m_ViewFiltersAsParFilElement = pfl

    End Sub

    ''' <summary>
    ''' Builds a title from each filter's parameter names and categories, keeping one entry per
    ''' distinct text. For example, single-parameter filters on Mark over Walls and Comments over
    ''' Doors give "Filter Legend - Mark - Walls/Comments - Doors".
    ''' </summary>
    Public ReadOnly Property LegViewName As String
        Get

            Dim retstring As String


            Dim mylist As List(Of String) = New List(Of String)
            For Each filter As DB.ParameterFilterElement In Me.ViewFiltersAsParFilElement
                Dim catsDesc As String
                Dim paramNames As List(Of String) = Me.getParameterNamesinUse(filter)
                ' A single-parameter filter yields "Param - categories", and an identical entry
                ' from an earlier filter is not repeated.
                If paramNames.Count = 1 Then
                    catsDesc = Me.getCatsDescription(filter)
                    Dim abc As String = paramNames.First & " - " & catsDesc
                    If Not mylist.Contains(abc) Then mylist.Add(abc)
                Else

                    Dim abc As String = ""
                    For Each pnme As String In paramNames
                        If Not mylist.Contains(pnme) Then
                            mylist.Add(pnme)
                            abc = abc & pnme & "/"
                        End If
                    Next
                    catsDesc = Me.getCatsDescription(filter)

                    abc = abc & " - " & catsDesc
                    ' A filter with other than one parameter adds its own entry after those
                    ' gathered so far, and its parameter part lists only names not already in
                    ' the list, each followed by "/".
                    mylist.RemoveAll(Function(s) paramNames.Contains(s))
                    ' For parameters Mark and Comments on Walls the entry is "Mark/Comments/ -
                    ' Walls", with the last slash kept before the separator.
                    mylist.Add(abc)


                End If

            Next


            ' One entry is returned as it stands; several are joined by "/" and the final slash is
            ' trimmed.
            retstring = mylist.First
            If mylist.Count > 1 Then
                retstring = ""
                For Each m As String In mylist
                    retstring = retstring & m & "/"
                Next
                retstring = retstring.trimEnd("/")
            End If


            Return "Filter Legend - " & retstring

        End Get
    End Property


    Public Property LegView As DB.View = Nothing


    ''' <summary>
    ''' Ids come from the stored filter list when it has items, else from the view's GetFilters.
    ''' With no list and no view, the getter ends without a Return and yields Nothing.
    ''' </summary>
    Public ReadOnly Property ViewFilters As List(Of DB.ElementId)
        Get

            If m_ViewFiltersAsParFilElement IsNot Nothing AndAlso m_ViewFiltersAsParFilElement.Count > 0 Then
                Dim pfel As New List(Of DB.ElementId)
                For Each pf As DB.ParameterFilterElement In ViewFiltersAsParFilElement
                    pfel.Add(pf.Id)

                Next
                Return pfel
            ElseIf Me.View IsNot Nothing Then
                Return Me.View.GetFilters
            End If



        End Get
    End Property

    ''' <summary>
    ''' Private variable for storing list of filters in the form of parameterfilterelements rather tnan element ids
    ''' </summary>
    Private m_ViewFiltersAsParFilElement As List(Of DB.ParameterFilterElement)


    ''' <summary>
    ''' Reads return the stored list when it has items, or when it is empty and no view is set;
    ''' otherwise the filters are rebuilt from ViewFilters.
    ''' </summary>
    Public Property ViewFiltersAsParFilElement As List(Of DB.ParameterFilterElement)
        Get
            'return the the private variable containing a list of parameterfilterelement, if it has been initialised with items, otherwise gather the list of filter as parameterfilterelements
            If Me.m_ViewFiltersAsParFilElement Is Nothing OrElse (Me.m_ViewFiltersAsParFilElement.Count = 0 AndAlso Me.View IsNot Nothing) Then
                Dim pfel As New List(Of DB.ParameterFilterElement)
                ' The rebuilt list is not stored, so each read looks the filters up again. This
                ' does not loop, because ViewFilters uses the view's filters while the field is
                ' Nothing or empty.
                For Each fid As DB.ElementId In Me.ViewFilters
                    pfel.Add(CType(fid.myGetElement(Nothing), DB.ParameterFilterElement))
                Next
                Return pfel

            Else
                Return Me.m_ViewFiltersAsParFilElement

            End If

        End Get
        Set(value As List(Of DB.ParameterFilterElement))
            ' Setting Nothing or an empty list sends later reads back to the view's filters
            ' whenever View is set.
            m_ViewFiltersAsParFilElement = value
        End Set
    End Property

    ''' <summary>
    ''' Counts the view's own filters, not the stored list, so it can differ from ViewFilters.Count
    ''' when a list was supplied.
    ''' </summary>
    Public ReadOnly Property FilterCount As Integer
        Get
            Return Me.View.GetFilters.Count
        End Get
    End Property


    Public ReadOnly Property HasFilters As Boolean
        Get
            Return Me.View.GetFilters.Count > 0
        End Get
    End Property

    ''' <summary>
    ''' Each name is listed once, in the order the filter's id set enumerates its parameters.
    ''' </summary>
    Public Function getParameterNamesinUse(ByVal pfe As DB.ParameterFilterElement) As List(Of String)
        ' get the names of all the parameters used by the filter
        Dim filterParameterIds As ISet(Of DB.ElementId) = pfe.GetElementFilterParameters
        Dim p As New List(Of String)
        For Each pId As DB.ElementId In filterParameterIds
            ' Positive ids are parameter elements named through their element; zero or negative
            ' ids are treated as built-in parameters and given their common name.
            If pId.IntegerValue > 0 Then
                Dim pName As String = (pId.myGetElement(Nothing).Name)
                If Not p.Contains(pName) Then p.Add(pName)
            Else
                Dim pName As String = getBuiltInParameterCommonName(getBuiltInParameterByID(pId.IntegerValue))
                If Not p.Contains(pName) Then p.Add(pName)
            End If

        Next
        Return p

    End Function

    Public Function getRuleParameterName(ByVal fr As DB.FilterRule) As String

        Dim pId As DB.ElementId = fr.GetRuleParameter

        ' Uses the same split between positive ids and built-in parameters as
        ' getParameterNamesinUse, but for the one parameter a rule tests.
        If pId.IntegerValue > 0 Then
            Return pId.myGetElement(Nothing).Name
        Else
            Return getBuiltInParameterCommonName(getBuiltInParameterByID(pId.IntegerValue))
        End If

    End Function
    Public Function getrules(pfe As DB.ParameterFilterElement) As List(Of DB.FilterRule)

        Return pfe.myGetRules(Nothing, Nothing)
    End Function
    Public Function getOGS(pfe As DB.ParameterFilterElement) As DB.OverrideGraphicSettings

        ' Reads the overrides from View, not from the source view that createLegend receives as an
        ' argument.
        Return Me.View.GetFilterOverrides(pfe.Id)

    End Function


    ''' <summary>
    ''' Builds text such as "Comments contains Fire" from the rule's parameter name, a behaviour
    ''' label and its value; a Nothing rule returns Nothing.
    ''' </summary>
    Public Function getRuleDescription(ByVal fr As DB.FilterRule, ByVal legText As parameterValueColoriser.legTextType) As String
        'define function to get string describing what a rule is doing

        'default string to return in case not able to have better gues at what's going on
        If fr Is Nothing Then Return Nothing
        Dim ruleBehaviour As String = ""
        Dim ruleValue As String = ""
        Dim ruleCats As String = ""

        Dim paramName As String = getRuleParameterName(fr)


        ' Matches the exact runtime type, so only these six rule classes get a label. For any
        ' other type, behaviour and value stay empty, and Full text is the parameter name followed
        ' by two spaces.
        Select Case CType(fr, Object).GetType
            Case GetType(DB.FilterCategoryRule)
                Dim fcr As DB.FilterCategoryRule = fr
                For Each catId As DB.ElementId In fcr.GetCategories
                    ruleCats = ruleCats & catId.myGetElement(Nothing).Name & "/"
                Next
                ' Category names are joined with "/", for example "Walls/Doors".
                ruleCats = ruleCats.trimEnd("/")
                ruleBehaviour = "Category Rule"
                ruleValue = ruleCats

            Case GetType(DB.FilterInverseRule)

                Dim fetr As DB.FilterInverseRule = fr
                ' An inverse rule gets only the label "Inverse"; its inner rule is not described,
                ' so the value stays empty.
                ruleBehaviour = "Inverse"

            Case GetType(DB.FilterStringRule)
                Dim fetr As DB.FilterStringRule = fr
                ruleBehaviour = "String Rule"
                ruleValue = fetr.RuleString
                ' The evaluator's class picks the wording, and an unlisted evaluator leaves the
                ' generic "String Rule" label.
                Dim rulevaltype As Type = CType(fetr.GetEvaluator, Object).GetType
                If rulevaltype Is GetType(DB.FilterStringBeginsWith) Then
                    ruleBehaviour = "begins with"
                ElseIf rulevaltype Is GetType(DB.FilterStringContains) Then
                    ruleBehaviour = "contains"
                ElseIf rulevaltype Is GetType(DB.FilterStringEndsWith) Then
                    ruleBehaviour = "ends with"
                ElseIf rulevaltype Is GetType(DB.FilterStringEquals) Then
                    ruleBehaviour = "equals"
                ElseIf rulevaltype Is GetType(DB.FilterStringGreater) Then
                    ruleBehaviour = "greater"
                ElseIf rulevaltype Is GetType(DB.FilterStringGreaterOrEqual) Then
                    ruleBehaviour = "greater or equal"
                ElseIf rulevaltype Is GetType(DB.FilterStringLess) Then
                    ruleBehaviour = "less"
                ElseIf rulevaltype Is GetType(DB.FilterStringLessOrEqual) Then
                    ruleBehaviour = "less or equal"

                End If

            Case GetType(DB.FilterDoubleRule)
                ruleBehaviour = "Double Rule"
                Dim fdr As DB.FilterDoubleRule = fr
                ' The native value is passed as text to unitsNativetoProjDisplay with 2, and the
                ' result is parsed back to Double before printing.
                Dim dblValue As Double = CDbl(unitsNativetoProjDisplay(CStr(fdr.RuleValue), Nothing, 2))
                ruleValue = dblValue.ToString

                ' Numeric evaluators map to symbols, so a greater-than rule reads as "parameter >
                ' value".
                Dim rulevaltype As Type = CType(CType(fdr, DB.FilterNumericValueRule).GetEvaluator, Object).GetType
                If rulevaltype Is GetType(DB.FilterNumericEquals) Then
                    ruleBehaviour = "="
                ElseIf rulevaltype Is GetType(DB.FilterNumericGreater) Then
                    ruleBehaviour = ">"
                ElseIf rulevaltype Is GetType(DB.FilterNumericGreaterOrEqual) Then
                    ruleBehaviour = ">="
                ElseIf rulevaltype Is GetType(DB.FilterNumericLess) Then
                    ruleBehaviour = "<"
                ElseIf rulevaltype Is GetType(DB.FilterNumericLessOrEqual) Then
                    ruleBehaviour = "<="

                End If

            Case GetType(DB.FilterElementIdRule)
                Dim feitr As DB.FilterElementIdRule = fr
                ruleBehaviour = "By Element"
                ' The value shown is the name of the element that the rule's id points to.
                ruleValue = feitr.RuleValue.myGetElement(Nothing).Name

            Case GetType(DB.FilterIntegerRule)
                Dim filr As DB.FilterIntegerRule = fr
                Dim intValue As Integer = filr.RuleValue
                ruleValue = intValue.ToString

                ruleBehaviour = "Number Rule"
                Dim rulevalue2 As Double = filr.RuleValue
                ruleValue = rulevalue2.ToString

                Dim rulevaltype As Type = CType(CType(filr, DB.FilterNumericValueRule).GetEvaluator, Object).GetType
                If rulevaltype Is GetType(DB.FilterNumericEquals) Then
                    ruleBehaviour = "="
                ElseIf rulevaltype Is GetType(DB.FilterNumericGreater) Then
                    ruleBehaviour = ">"
                ElseIf rulevaltype Is GetType(DB.FilterNumericGreaterOrEqual) Then
                    ruleBehaviour = ">="
                ElseIf rulevaltype Is GetType(DB.FilterNumericLess) Then
                    ruleBehaviour = "<"
                ElseIf rulevaltype Is GetType(DB.FilterNumericLessOrEqual) Then
                    ruleBehaviour = "<="

                End If


        End Select

        ' Full and ValAndParameter give the same text, ValueOnly returns just the value, and any
        ' other choice falls through to Nothing.
        Select Case legText


            Case parameterValueColoriser.legTextType.Full

                Return paramName & " " & ruleBehaviour & " " & ruleValue

            Case parameterValueColoriser.legTextType.ValAndParameter

                Return paramName & " " & ruleBehaviour & " " & ruleValue

            Case parameterValueColoriser.legTextType.ValueOnly

                Return ruleValue
            Case Else


        End Select



        Return Nothing

    End Function

    Public Function getCats(pfe As DB.ParameterFilterElement) As List(Of DB.ElementId)
        ' Returns the filter's category ids as a list.
        Return CType(pfe.GetCategories, List(Of DB.ElementId))
    End Function
    Public Function getCatsDescription(ByVal pfe As DB.ParameterFilterElement) As String

        Dim catlist As List(Of DB.ElementId) = CType(pfe.GetCategories, List(Of DB.ElementId))

        Dim catnames As New List(Of String)


        For Each ID As DB.ElementId In catlist

            ' Each category id is cast to a BuiltInCategory so the category can be looked up for
            ' its name.
            Dim cat As DB.Category = getCatbyID(CType(ID.IntegerValue, DB.BuiltInCategory), Nothing)
            catnames.Add(cat.Name)

        Next
        ' Sorting makes the text independent of the order in which the filter stores its
        ' categories.
        catnames.Sort()

        Dim retstring As String = ""
        Dim ctr As Integer = 0
        For Each cname As String In catnames
            retstring = retstring & cname & "/"
            ctr = ctr + 1
            ' Once five names are written, "etal../" is added and the rest are skipped. Five sorted names
            ' A to E give "A/B/C/D/E/etal..", since the trailing slash is trimmed.
            If ctr > 4 Then
                retstring = retstring & "etal../"
                Exit For
            End If
        Next

        ' With no categories the result is an empty string.
        retstring = retstring.trimEnd("/")

        Return retstring
    End Function

    ''' <summary>
    ''' Draws one swatch row per filter into legview, ordered by filter name, and returns a log of
    ''' the regions and notes created.
    ''' </summary>
    Public Function createLegend(sourceView As DB.View, legview As DB.View, SwatchSize As Double, textNoteType As DB.TextNoteType, fillpatName As parameterValueColoriser.fillPatType, LegendText As parameterValueColoriser.legTextType) As String

        Dim logString As String = ""
        ' SwatchSize is multiplied by the legend view's scale, so 0.02 at scale 50 gives swatches
        ' 1.0 across in model units.
        Dim adjustSwatchSize As Double = SwatchSize * legview.Scale
        Dim widthSwatchSize As Double = adjustSwatchSize

        Dim offsetLegend As New DB.XYZ

        Dim currColIndex As Integer = 0
        Dim usedColoursList As New List(Of DB.Color)

        ' First collects the colours the source view already assigns as surface foreground pattern
        ' colours, so generated colours skip them.
        For Each pefid As DB.ElementId In Me.ViewFilters
            Dim pe As DB.ParameterFilterElement = pefid.myGetElement(Nothing)
            Dim col As DB.Color = sourceView.GetFilterOverrides(pe.Id).SurfaceForegroundPatternColor
            If col.IsValid Then usedColoursList.Add(col)
        Next
        Dim PEList As New List(Of DB.ParameterFilterElement)
        For Each pefid As DB.ElementId In Me.ViewFilters
            Dim pe As DB.ParameterFilterElement = pefid.myGetElement(Nothing)
            PEList.Add(pe)

        Next
        ' Sorting by name with elementNameComparer fixes the row order, whatever order ViewFilters
        ' returns.
        PEList.Sort(New elementNameComparer)
        For Each filterEl As DB.ParameterFilterElement In PEList
            Dim primarycolor As DB.Color = sourceView.GetFilterOverrides(filterEl.Id).SurfaceForegroundPatternColor

            ' A filter without a valid colour takes the next palette colour from getPrimaryColor.
            ' The index steps past any colour already used, as judged by myColorComparer.
            If primarycolor.IsValid = False Then
                primarycolor = getPrimaryColor(currColIndex)
                While usedColoursList.Contains(primarycolor, New myColorComparer)
                    currColIndex += 1
                    primarycolor = getPrimaryColor(currColIndex)
                End While

            End If
            ' Every chosen colour is recorded, including a filter's own, so later generated
            ' colours avoid it.
            usedColoursList.Add(primarycolor)

            Dim paramValue As String = getCatsDescription(filterEl)
            Dim RecList As List(Of DB.CurveLoop) = parameterValueColoriser.createCrvLoopList(offsetLegend, adjustSwatchSize, widthSwatchSize)

            Dim frTypeName As String = filterEl.Name
            If fillpatName = parameterValueColoriser.fillPatType.Simple Then
                ' In Simple mode the filled region type is named by its colour, so red 255,0,0
                ' gives "Solid-255-0-0"; otherwise the filter's name is used.
                frTypeName = "Solid" & "-" & primarycolor.Red & "-" & primarycolor.Green & "-" & primarycolor.Blue
            End If
            parameterValueColoriser.createFilledRegion(parameterValueColoriser.createFilledRegionType(frTypeName, primarycolor, Nothing), legview.Id, RecList, Nothing)
            logString = logString & "Creating filled region for{" & filterEl.Name & "}"

            logString = logString & "Placing note{" & filterEl.Name & "}"
            ' The note sits 1.5 swatch widths right of, and half a swatch above, the row's offset
            ' point.
            placeNote(filterEl.Name, 4, legview, False, offsetLegend.Add(New DB.XYZ(1.5 * adjustSwatchSize, widthSwatchSize / 2, 0)), "Location for note", textNoteType)
            ' The palette index advances after every filter, even one that kept its own colour.
            currColIndex += 1

            ' Each row drops 1.5 swatch heights, so with 1.0 swatches the rows start at y 0, -1.5
            ' and -3.0.
            offsetLegend = offsetLegend.Add(New DB.XYZ(0, -widthSwatchSize * 1.5, 0))
        Next

        ' The log runs its entries together with no separator between them.
        Return logString
    End Function

End Class
