' Shared helpers on the partial Utils class that look up sheets, sheet sets, title blocks, text
' note types, property set elements and updaters in a Revit document, and that show small input
' dialogs. Most lookups take an optional document and fall back to MYactiveDoc.doc when none is
' passed; getTextNoteTypebyName and getTypebyName always use it. Each lookup builds a fresh
' FilteredElementCollector, so results reflect the document at the moment of the call and nothing
' is cached between calls. The dialog helpers return the entered value together with the dialog
' result through ByRef arguments, so callers must check that result and not just the returned
' text.
Imports System.Reflection
Imports System.Xml
Imports System.Xml.Serialization
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.DB.Electrical
Imports Autodesk.Revit.DB.Mechanical
Imports Autodesk.Revit.DB.Structure
Imports Autodesk.Revit.UI
Imports System.Runtime.InteropServices
Imports Autodesk.Revit.UI.Selection

Partial Public Class Utils
    ''' <summary>
    ''' Returns the first sheet whose number matches, compared in lower case; with exactMatch the
    ''' numbers must be equal, otherwise the sheet number only has to contain shtNumber, so "a1"
    ''' would match both "A101" and "XA1". A sheet whose id equals ignoreView's id is skipped and
    ''' the search moves on to the next sheet. Returns Nothing when no sheet qualifies; which sheet
    ''' wins among several follows the collector's iteration order.
    ''' </summary>
    Shared Function getSheetByNumber(shtNumber As String, Optional localDoc As Document = Nothing, Optional ignoreView As View = Nothing, Optional exactMatch As Boolean = True) As View
        If localDoc Is Nothing Then
            localDoc = MYactiveDoc.doc
        End If
        shtNumber = LCase(shtNumber)
        Dim myEFilter As ElementClassFilter = New ElementClassFilter(GetType(ViewSheet))
        Dim myCollector As FilteredElementCollector = New FilteredElementCollector(localDoc)
        myCollector.WherePasses(myEFilter)
        Dim myIterator As FilteredElementIterator = myCollector.GetElementIterator()
        myIterator.Reset()
        myIterator.Reset()
        While myIterator.MoveNext()
            Dim myElement As ViewSheet = CType(myIterator.Current, ViewSheet)
            If myElement IsNot Nothing Then
                If exactMatch Then
                    ' In exact mode a non-matching number or the ignored view both skip to the
                    ' next sheet, so the Return below is reached only by a qualifying sheet.
                    If myElement.SheetNumber.ToLower <> shtNumber.ToLower Then
                        Continue While
                    End If
                    If ignoreView IsNot Nothing Then
                        If ignoreView.Id.IntegerValue = myElement.Id.IntegerValue Then
                            Continue While
                        End If
                    End If
                    Return myElement
                Else
                    If myElement.SheetNumber.ToLower.Contains(shtNumber.ToLower) Then
                        If ignoreView IsNot Nothing Then
                            If ignoreView.Id.IntegerValue <> myElement.Id.IntegerValue Then
                                Return myElement
                            End If
                        Else
                            Return myElement
                        End If
                    End If
                End If
            End If
        End While
        Return Nothing
    End Function

    ''' <summary>
    ''' Same matching rules as getSheetByNumber, but every qualifying sheet is collected instead of
    ''' the first one. The result is an empty list, never Nothing, when no sheet matches.
    ''' </summary>
    Shared Function getSheetsByNumber(shtNumber As String, Optional localDoc As Document = Nothing, Optional ignoreView As View = Nothing, Optional exactMatch As Boolean = True) As List(Of View)
        If localDoc Is Nothing Then
            localDoc = MYactiveDoc.doc
        End If
        shtNumber = LCase(shtNumber)
        Dim myEFilter As ElementClassFilter = New ElementClassFilter(GetType(ViewSheet))
        Dim myCollector As FilteredElementCollector = New FilteredElementCollector(localDoc)
        myCollector.WherePasses(myEFilter)
        Dim myIterator As FilteredElementIterator = myCollector.GetElementIterator()
        myIterator.Reset()
        myIterator.Reset()
        Dim myElement As ViewSheet
        Dim retList As New List(Of View)
        While myIterator.MoveNext()
            myElement = CType(myIterator.Current, ViewSheet)
            If myElement IsNot Nothing Then
                If exactMatch Then
                    If myElement.SheetNumber.ToLower = shtNumber.ToLower Then
                        If ignoreView IsNot Nothing Then
                            If ignoreView.Id.IntegerValue <> myElement.Id.IntegerValue Then
                                retList.Add(myElement)
                            End If
                        Else
                            retList.Add(myElement)
                        End If
                    End If
                Else
                    If myElement.SheetNumber.ToLower.Contains(shtNumber.ToLower) Then
                        If ignoreView IsNot Nothing Then
                            If ignoreView.Id.IntegerValue <> myElement.Id.IntegerValue Then
                                retList.Add(myElement)
                            End If
                        Else
                            retList.Add(myElement)
                        End If
                    End If
                End If
            End If
        End While
        Return retList
    End Function

    ''' <summary>
    ''' Lists the names of all sheet sets in the document, in collector order; duplicates are kept
    ''' as they are.
    ''' </summary>
    Shared Function getSheetSetNames(Optional localdoc As Document = Nothing) As Generic.List(Of String)
        If localdoc Is Nothing Then localdoc = MYactiveDoc.doc
        Dim retList As New List(Of String)
        For Each vss As ViewSheetSet In New FilteredElementCollector(localdoc).OfClass(GetType(ViewSheetSet)).WhereElementIsNotElementType.ToElements
            retList.Add(vss.Name)
        Next
        Return retList
    End Function

    ''' <summary>
    ''' Finds a property set element by exact, case-sensitive name and reports how many share that
    ''' name through the ByRef count. A single match is returned as is, without checking its kind.
    ''' With several matches, an element whose UniqueId equals uniqueID is returned at once;
    ''' otherwise the first element that has no built-in parameter whose enum name starts with
    ''' "THERM" is returned, that is, the first one not recognised as thermal.
    ''' </summary>
    Shared Function getStructuralPropertySetElementInDocument(name As String, Optional doc As Document = Nothing, Optional ByRef count As Integer = 0, Optional uniqueID As String = Nothing) As PropertySetElement
        If doc Is Nothing Then doc = MYactiveDoc.doc
        Dim retList As IEnumerable(Of Element) = New FilteredElementCollector(doc).OfClass(GetType(PropertySetElement)).Where(Function(e) e.Name.Equals(name)).Select(Function(element) element)
        count = retList.Count
        Select Case retList.Count
            Case 0
                Return Nothing
            Case 1
                Return retList.First
            Case Else
                For Each item As Element In retList
                    ' The UniqueId check runs before the thermal test, so a matching uniqueID is
                    ' returned even when that element is thermal.
                    If item.UniqueId.ToString.Equals(uniqueID) Then Return item
                    Dim propertySet As PropertySetElement = CType(item, PropertySetElement)
                    Dim isThermal As Boolean = False
                    For Each par As Parameter In propertySet.Parameters
                        Dim definition As InternalDefinition = TryCast(par.Definition, InternalDefinition)
                        If definition IsNot Nothing Then
                            ' Only parameters with an InternalDefinition carry a BuiltInParameter;
                            ' shared or project parameters are skipped by the TryCast above.
                            If CType(definition, InternalDefinition).BuiltInParameter.ToString.Substring(0, 5).Equals("THERM") Then
                                isThermal = True
                                Exit For
                            End If
                        End If
                    Next
                    If isThermal Then Continue For
                    Return item
                Next
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' Collects every title block type in the document as FamilySymbol; the TryCast drops any
    ''' element that is not one.
    ''' </summary>
    Shared Function getTblockFamilies(Optional localdoc As Document = Nothing) As List(Of FamilySymbol)
        If localdoc Is Nothing Then localdoc = MYactiveDoc.doc
        Dim col1 As List(Of Element) = New FilteredElementCollector(localdoc).OfClass(GetType(FamilySymbol)).OfCategory(BuiltInCategory.OST_TitleBlocks).WhereElementIsElementType.ToElements
        Dim retList As New List(Of FamilySymbol)
        For Each elem As Element In col1
            Dim fs As FamilySymbol = TryCast(elem, FamilySymbol)
            If fs IsNot Nothing Then retList.Add(fs)
        Next
        Return retList
    End Function

    ''' <summary>
    ''' Expects tblockName as "Family:Type", for example "A1 Sheet:Default", where part 0 is
    ''' compared with the family name and part 1 with the type name. A name without a colon returns
    ''' Nothing at once; only the first two parts of the split are ever used.
    ''' </summary>
    Shared Function getTblockFamily(tblockName As String, Optional firstIfNone As Boolean = False, Optional localDoc As Document = Nothing) As FamilySymbol
        If localDoc Is Nothing Then localDoc = MYactiveDoc.doc
        If Not tblockName.Contains(":") Then
            Return Nothing
        End If
        Dim mystring() As String = tblockName.Split(":")
        Dim retFS As FamilySymbol = Nothing
        Dim col1 As List(Of Element) = New FilteredElementCollector(localDoc).OfClass(GetType(FamilySymbol)).OfCategory(BuiltInCategory.OST_TitleBlocks).WhereElementIsElementType.ToElements
        Dim colID As New List(Of ElementId)
        For Each elem As Element In col1
            Dim fs As FamilySymbol = TryCast(elem, FamilySymbol)
            If fs IsNot Nothing Then
                colID.Add(fs.Id)
                ' Remembers the first title block type found so it can be returned as the fallback
                ' when firstIfNone is True and no name matches.
                If retFS Is Nothing Then retFS = fs
            End If
        Next
        For Each addlElId As ElementId In colID
            ' Each collected id is resolved again through myGetElement before its names are
            ' compared.
            Dim addlItem As FamilySymbol = myGetElement(addlElId, Nothing)
            If addlItem.Name = mystring(1) And addlItem.Family.Name = mystring(0) Then
                Return addlItem
            End If
        Next
        If firstIfNone Then
            Return retFS
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the first title block instance found in the view by
    ''' collectorsAR.collectorElemInView, or Nothing when the view contains none; the document is
    ''' taken from the view itself.
    ''' </summary>
    Shared Function getTblockFamily(v As View, Optional firstIfNone As Boolean = False) As FamilyInstance
        Dim doc As Document = v.Document
        Dim tblocks As ICollection(Of Element) = collectorsAR.collectorElemInView(v.Id, doc).OfCategory(BuiltInCategory.OST_TitleBlocks).WhereElementIsNotElementType.ToElements
        If tblocks.Count > 0 Then
            ' First returns an Element, which is converted implicitly to the FamilyInstance return
            ' type.
            Return tblocks.First
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Searches only the active document and returns the first text note type whose name equals
    ''' typeName, or Nothing when none matches.
    ''' </summary>
    Shared Function getTextNoteTypebyName(typeName As String) As TextNoteType
        Dim textNoteTypes As List(Of Element) = New FilteredElementCollector(MYactiveDoc.doc).OfClass(GetType(TextNoteType)).WhereElementIsElementType.ToElements
        If textNoteTypes.Count = 0 Then Return Nothing

        For Each tnt As Element In textNoteTypes
            If tnt.Name = typeName Then
                Return CType(tnt, TextNoteType)
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' With a blank or whitespace typeName, returns every text note type; otherwise returns only
    ''' those named typeName.
    ''' </summary>
    Shared Function getTextNoteTypes(localdoc As Document, Optional typeName As String = Nothing) As Generic.List(Of TextNoteType)
        setToMyActiveDocIfNothing(localdoc)
        Dim textNoteTypes As List(Of Element) = New FilteredElementCollector(localdoc).OfClass(GetType(TextNoteType)).WhereElementIsElementType.ToElements
        ' A document with no text note types gives Nothing, while a name filter that matches
        ' nothing gives an empty list, so callers must handle both.
        If textNoteTypes.Count = 0 Then Return Nothing
        Dim retList As New List(Of TextNoteType)
        If String.IsNullOrWhiteSpace(typeName) Then
            For Each tnt As Element In textNoteTypes
                retList.Add(TryCast(tnt, TextNoteType))
            Next
            Return retList
        Else
            For Each tnt As Element In textNoteTypes
                If tnt.Name = typeName Then
                    retList.Add(TryCast(tnt, TextNoteType))
                End If
            Next
            Return retList
        End If
    End Function

    Shared Function getThermalPropertySetElementInDocument(name As String, Optional doc As Document = Nothing, Optional ByRef count As Integer = 0, Optional uniqueID As String = Nothing) As PropertySetElement
        If doc Is Nothing Then doc = MYactiveDoc.doc
        Dim retList As IEnumerable(Of Element) = New FilteredElementCollector(doc).OfClass(GetType(PropertySetElement)).Where(Function(e) e.Name.Equals(name)).Select(Function(element) element)
        count = retList.Count
        Select Case retList.Count
            Case 0
                Return Nothing
            Case 1
                Return retList.First
            Case Else
                For Each item As Element In retList
                    If item.UniqueId.ToString.Equals(uniqueID) Then Return item
                    Dim propertySet As PropertySetElement = CType(item, PropertySetElement)
                    For Each par As Parameter In propertySet.Parameters
                        Dim definition As InternalDefinition = TryCast(par.Definition, InternalDefinition)
                        If definition IsNot Nothing Then
                            If CType(definition, InternalDefinition).BuiltInParameter.ToString.Substring(0, 5).Equals("THERM") Then
                                Return propertySet
                            End If
                        End If
                    Next
                Next
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' Builds a readable report of registered dynamic model updaters: all of them when doc is
    ''' Nothing, or just those registered for doc. The list is also handed back through
    ''' retUpdaterInfos.
    ''' </summary>
    Shared Function getTriggers(Optional doc As Document = Nothing, Optional ByRef retUpdaterInfos As List(Of UpdaterInfo) = Nothing) As String
        Dim retStr = ""
        If doc Is Nothing Then
            retUpdaterInfos = UpdaterRegistry.GetRegisteredUpdaterInfos
        Else
            retUpdaterInfos = UpdaterRegistry.GetRegisteredUpdaterInfos(doc)
        End If
        For Each info As UpdaterInfo In retUpdaterInfos
            ' Each updater adds three labelled lines and a blank line, so an empty registry yields
            ' an empty string.
            retStr &= "Updater Name: " & info.UpdaterName & vbCrLf
            retStr &= "App Name    : " & info.ApplicationName & vbCrLf
            retStr &= "Extra Info  : " & info.AdditionalInformation & vbCrLf & vbCrLf
        Next
        Return retStr
    End Function

    ''' <summary>
    ''' Walks every element type in the active document and returns the runtime .NET class of the
    ''' first one whose class name equals typeName, for example "WallType". Returns Nothing if no
    ''' element type in the document has that class.
    ''' </summary>
    Shared Function getTypebyName(typeName As String) As Type
        Dim typeInstances As List(Of Element) = New FilteredElementCollector(MYactiveDoc.doc).WhereElementIsElementType.ToElements
        Dim myTypes As New List(Of Type)
        If typeInstances.Count = 0 Then Return Nothing
        For Each tntp As Element In typeInstances
            Dim typ As Type = CType(tntp, Object).GetType
            If typ.Name.Equals(typeName) Then
                Return typ
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Reflects over the Revit API assembly that defines ElementId. With no name it returns a
    ''' List(Of Type) of every type; with a name it returns the single matching Type, or the empty
    ''' list if none matches, so the declared result is Object and callers must check which they
    ''' got.
    ''' </summary>
    Shared Function getTypes(Optional name As String = Nothing)
        Dim myAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetAssembly(GetType(ElementId))
        Dim myTypes() As Type = myAssembly.GetTypes
        Dim returnTypes As New List(Of Type)
        For Each t As Type In myTypes
            If name Is Nothing Then
                returnTypes.Add(t)
            Else
                If t.Name.Equals(name) Then
                    Return t
                End If
            End If
        Next
        Return returnTypes
    End Function

    ''' <summary>
    ''' Returns a SortedList keyed by "parameter name:parameter id:value", so the entries come back
    ''' ordered by that key and a parameter whose whole key repeats is stored only once, keeping the
    ''' first one seen.
    ''' </summary>
    Shared Function getUniquePars(e As Element, Optional MustBeWritable As Boolean = False, Optional ignoreBuiltinPars As Boolean = False)
        Dim doc As Document = e.Document
        Dim namesCol As New SortedList(Of String, Parameter)
        Dim curCellname As String
        Dim curCellValue As String
        Dim cnt As Integer
        For Each par As Parameter In e.Parameters
            If MustBeWritable Then
                If par.IsReadOnly Then
                    Continue For
                End If
            End If
            Dim definition As InternalDefinition = TryCast(par.Definition, InternalDefinition)
            ' With ignoreBuiltinPars, any parameter whose definition maps to a real
            ' BuiltInParameter is skipped; parameters whose definition is not an
            ' InternalDefinition are always kept.
            If ignoreBuiltinPars AndAlso definition IsNot Nothing Then
                If Not CType(definition, InternalDefinition).BuiltInParameter.Equals(BuiltInParameter.INVALID) Then
                    Continue For
                End If
            End If
            ' The name part comes from getHoriVertParName and the value part from myParVal, so key
            ' order depends on what those helpers return.
            curCellname = getHoriVertParName(par)
            curCellValue = par.Id.ToString
            Dim mystring As String = curCellname & ":" & curCellValue & ":" & myParVal(par)
            If namesCol.ContainsKey(mystring) = False Then
                namesCol.Add(mystring, par)
            End If
            cnt += 1
        Next
        Return namesCol
    End Function


    ''' <summary>
    ''' Shows InputLineForm either as a text box or, when spinner is True, as a numeric up-down
    ''' limited to min..max. The entered text or number is returned whether the user confirms or
    ''' cancels; only res tells them apart, for example a cancel returns the current text with res
    ''' set to Cancel.
    ''' </summary>
    Shared Function getUserInput(
        formtitle As String,
        request As String,
        value As String,
        Optional ByRef res As System.Windows.Forms.DialogResult = Windows.Forms.DialogResult.OK,
        Optional ByRef spinner As Boolean = False,
        Optional ByRef min As Integer = 0,
        Optional ByRef max As Integer = 10
        ) As String

        Using form As InputLineForm = New InputLineForm(formtitle, request)
        form.TextBox1.Text = value
        Try
            ' CDec throws for text that is not numeric and NumericUpDown rejects values outside
            ' its range, and either failure is swallowed so the spinner keeps its default and the
            ' dialog still opens.
            form.NumericUpDown1.Value = CDec(value)
        Catch ex As Exception

        End Try

        If Not spinner Then
            form.ShowDialog()
            If form.DialogResult = System.Windows.Forms.DialogResult.OK Then
                res = System.Windows.Forms.DialogResult.OK
                Return form.TextBox1.Text
            Else
                res = form.DialogResult
                Return form.TextBox1.Text
            End If
        Else
            ' The spinner's Maximum and Minimum are set only here, after the initial value was
            ' assigned.
            form.TextBox1.Visible = False

            form.NumericUpDown1.Visible = True
            form.NumericUpDown1.Maximum = max
            form.NumericUpDown1.Minimum = min
            form.ShowDialog()
            If form.DialogResult = System.Windows.Forms.DialogResult.OK Then
                res = System.Windows.Forms.DialogResult.OK
                ' The spinner's decimal value is returned as a string, so callers parse it back if
                ' they need a number.
                Return CStr(form.NumericUpDown1.Value)
            Else
                res = form.DialogResult
                Return CStr(form.NumericUpDown1.Value)
            End If
        End If
        End Using
    End Function

    ''' <summary>
    ''' Returns Yes only when the form closes with OK and then copies the default checkbox into
    ''' useAsDefault. Any other result returns Cancel and leaves useAsDefault unchanged.
    ''' </summary>
    Public Shared Function getUserInputYesNo(formtitle As String,
        message As String, Optional ByRef useAsDefault As Boolean = False) As MsgBoxResult

        Using form As msgboxyesnodefaultform = New msgboxyesnodefaultform(formtitle, message, useAsDefault)
        form.ShowDialog()
        If form.DialogResult = System.Windows.Forms.DialogResult.OK Then
            useAsDefault = form.cbDefault.Checked
            Return MsgBoxResult.Yes
        End If
        Return MsgBoxResult.Cancel
        End Using
    End Function

    ''' <summary>
    ''' Works like getUserInput but shows a combo box filled from dropVals in place of the text box.
    ''' The combo box's Text is returned, so a typed value can come back as well as a listed one,
    ''' again whatever the dialog result.
    ''' </summary>
    Shared Function getUserInputDropDown(
        formtitle As String,
        request As String,
        value As String,
        Optional ByRef res As System.Windows.Forms.DialogResult = Windows.Forms.DialogResult.OK,
        Optional ByRef spinner As Boolean = False,
        Optional ByRef min As Integer = 0,
        Optional ByRef max As Integer = 10,
        Optional dropVals As List(Of String) = Nothing
        ) As String

        Using form As InputLineFormDropDown = New InputLineFormDropDown(formtitle, request, dropVals)
        ' Setting the combo box's Text before the dialog opens preselects value as the shown
        ' entry.
        form.comboBox1.Text = value
        Try
            form.NumericUpDown1.Value = CDec(value)
        Catch ex As Exception

        End Try

        If Not spinner Then
            form.ShowDialog()
            If form.DialogResult = System.Windows.Forms.DialogResult.OK Then
                res = System.Windows.Forms.DialogResult.OK
                Return form.comboBox1.Text
            Else
                res = form.DialogResult
                Return form.comboBox1.Text
            End If
        Else
            form.comboBox1.Visible = False

            form.NumericUpDown1.Visible = True
            form.NumericUpDown1.Maximum = max
            form.NumericUpDown1.Minimum = min
            form.ShowDialog()
            If form.DialogResult = System.Windows.Forms.DialogResult.OK Then
                res = System.Windows.Forms.DialogResult.OK
                Return CStr(form.NumericUpDown1.Value)
            Else
                res = form.DialogResult
                Return CStr(form.NumericUpDown1.Value)
            End If
        End If
        End Using
    End Function
End Class
