' Shared helpers on the Utils class for four jobs: showing delimited text as a filterable grid
' dialog, building Revit category sets, listing the categories and .NET types used in the active
' document, and opening paths in Explorer, Notepad or the keynote tool. The grid dialog turns a
' delimited string into a 2-D array and loads it into a dataViewGridForm. It sets shared fields on
' that form class (split characters, filters, selection) before showing it, then reads the shared
' returnValue back. It also saves the user's selection under a per-caller key so the next call can
' restore it. The Explorer helpers walk up a missing path to the deepest folder that exists, and
' one helper joins array rows into pipe-separated lines.
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports System.Windows.Forms
Imports Autodesk.Revit.Attributes
Imports ZentaDex.AppEntryCommands
Imports System.Drawing
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Drawing
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.CustomProperties
Imports ZentaDex.Utils
Imports ZentaDex.Constants
Imports ZentaDex.ExtensionsModule
Imports Autodesk.Revit.UI.Selection
Imports System.Collections.Generic
Imports WF = System.Windows.Forms
Imports ZentaDex.ZentaDex_FieldDefinitions
Imports ZentaDex.time
Imports WF_Utils_AR
Imports String_Utils_AR
Imports dataGridView_funcs_AR


Partial Public Class Utils
#Region "Dialogs"

    ''' <summary>
    ''' Returns an Object: WF.DialogResult.OK without opening a form when there is nothing to show;
    ''' the DialogResult from ShowDialog in most cases; or the selected rows' string when
    ''' returnSelection is set and the form produced a returnValue. Callers must check which type
    ''' they got back. The widths and addedCMS arguments are ByRef, and widths is overwritten with
    ''' the final column widths after the dialog closes.
    ''' </summary>
    Public Shared Function advancedErrorlogbox(dataString As String, titleText As String, Optional cmdButton As String = "Apply", Optional fieldSplitChar As String = ",", Optional rowSplitChar As String = vbCr, Optional header As String = vbNullString, Optional returnSelection As Boolean = False, Optional helpReference As String = vbNullString,
                            Optional hideId As Boolean = False, Optional widthMultiplier As Double = 1.0, Optional sortCol As Integer = 0, Optional timerSecs As Integer = 0, Optional nullMessage As String = vbNullString, Optional horizScroll As Boolean = False, Optional sortable As Boolean = True, Optional ByRef widths As String() = Nothing, Optional showHeaders As Boolean = True, Optional addFilters As Boolean = True, Optional sortReturnValues As Boolean = True,
                            Optional saveSuffix As String = "", Optional addPickParsCmd As Boolean = False, Optional simpleForm As Boolean = False, Optional ByRef addedCMS As dynamicCMS = Nothing,
                            Optional highlightVals As Boolean = False, Optional valsForHighlight As String() = Nothing, Optional previousSelectByFirstCellOnly As Boolean = False) As Object
        'datastring: matrix represented as a string split by the newline characters and the split-chars
        'titleText: data grid caption
        'cmdButton: OK buttontext
        'fieldSplitChar is the separator between columns in the matrix
        'rowSplitChar is the separator between rows in the matrix
        'header is a string that is to be split by fieldSplitChar and used as the headers in the dataGridView
        'third overload with dialog result as output added 2016 feb 12
        'hideID Boolean toggle added 2017 July 0
        'widthMultiplier multiplies the autosize of the dialog form to vary the width at which it would show by default. Useful to widen if more than two columns exist. 2017 July 12
        'sortCol determines default sort column, 2017 JulY 27
        'timerSecs, if not zero, determines the number of seconds to wait and then return DialogResult.Ignore. Added 2017 August 19
        'nullMessage, if not empty, is displayed when there are no items and causes dialog to simply show the null message and return DialogResult.OK, upon click of cmdButton, if given. 2017 August 19
        'setting hoz scroll to true causes column width to be optimally sized and the user can scroll left or right. Added 2019 March 30
        'added sortable boolean option 2019.06.30
        'ByRef widths As String(): For items that are returned via selection, any class calling this function should provide to here a string array that when converted to int32 is of the widths of each column in the form. Upon return, if this array is passed back, the dialog-modified widths of the fields are returned to the caller as an array. This is crude, but it works.
        'sortReturnValues, release 8.5
        'added saveSuffix for savestrings option
        'addPickParsCmd: for release 9.1, v 1.3
        'simpleForm: set this to true to use without some of the column visibility options, 2020, 12, 07
        'dynamicCMS.vb added, 2022.10.09
#Region "call dialog"
        ' When no suffix is given, the key comes from getCallingRoutine(3). Saved selections are
        ' then kept separately for each calling routine rather than shared by every caller.
        If saveSuffix = "" Then
            saveSuffix = dgAddFilters.getCallingRoutine(3) 'ok
        End If
        ' A nullMessage only takes effect when the data is blank. The message itself becomes the
        ' single row to show, and the button is relabelled OK, so the dialog acts as a plain
        ' notice.
        If Not String.IsNullOrWhiteSpace(nullMessage) AndAlso String.IsNullOrWhiteSpace(dataString) Then
            dataString = nullMessage
            cmdButton = "OK"
        End If
        ' Reached with blank data only when no nullMessage was given, because the block above
        ' fills dataString otherwise.
        If String.IsNullOrWhiteSpace(dataString) Then
            Return System.Windows.Forms.DialogResult.OK 'return Ok and don't open form.
        End If

        ' The -1 arguments leave the array size to stringToArray. Either split character may be
        ' passed as null.
        Dim dataArray(,) As String = stringToArray(dataString, False, rowSplitChar, fieldSplitChar, -1, -1)
        '2012 10 13 allows sending null rowsplit or fieldsplit as needed
        Dim dialogForm As New dataViewGridForm(timerSecs, True, sortReturnValues, saveSuffix, addPickParsCmd, simpleForm, hideId, False)

        ' With no caller-supplied menu, a purge context menu is built on the grid. With one
        ' supplied, it is wired in further down instead.
        If IsNothing(addedCMS) Then
            Dim purgeCms As New dynamicCMS(dialogForm.DataGridView, "cmsPurge", True, True)
        End If

        If horizScroll Then dialogForm.DataGridView.ScrollBars = ScrollBars.Both

        If helpReference IsNot Nothing Then
            dialogForm.HelpProvider1.SetHelpKeyword(dialogForm, helpReference)
        End If
        ' fieldsplitchar and rowsplitchar are shared fields on the form class, not instance
        ' fields. They must be set before the form is shown, and each call overwrites the values
        ' left by the previous one.
        dataViewGridForm.fieldsplitchar = fieldSplitChar
        dataViewGridForm.rowsplitchar = rowSplitChar
        dialogForm.Text = titleText
        dialogForm.cmdOK.Text = cmdButton
        ' widthMultiplier scales the form's default width. For example, 1.5 on a 600-pixel form
        ' gives 900, and CInt rounds any fraction.
        dialogForm.Width = CInt(dialogForm.Width * widthMultiplier)
#Region "stuff the dialog"
        Dim headerArray() As String
        If Not IsNothing(header) Then
            ' CChar uses only the first character of fieldSplitChar, so a multi-character
            ' separator splits the header on its first character alone.
            headerArray = header.Split(CChar(fieldSplitChar))
        Else
            ' With no header supplied, row 0 of the data supplies the column titles. The array is
            ' then passed to myStripFirstRow before the grid is filled.
            ReDim headerArray(dataArray.GetUpperBound(1))
            For i As Integer = 0 To headerArray.GetUpperBound(0)
                headerArray(i) = dataArray(0, i)
            Next
            dataArray = myStripFirstRow(dataArray)
        End If
        ' An unsortable grid is bound directly to a DataTable. The sortable path goes through
        ' dataGridViewStuffer, which also receives hideId and the header array.
        If sortable = False Then
            dialogForm.DataGridView.DataSource = arrayToDataTable(dataArray, headerArray)
        Else
            formControls.dataGridViewStuffer(dataArray, dialogForm.DataGridView, False, 64, hideId, headerArray, False, False, False, False, Nothing, True)
        End If

        If hideId Then
            For i As Integer = 0 To dialogForm.DataGridView.ColumnCount - 1
                ' The match is case-sensitive and partial, so any header containing "ID" is
                ' hidden, such as "Element ID". Headers like "Id" stay visible.
                If dialogForm.DataGridView.Columns.Item(i).HeaderText.Contains("ID") Then
                    dialogForm.DataGridView.Columns.Item(i).Visible = False
                End If
            Next
        End If

        ' Without horizontal scrolling, columns share the form width (Fill). WrapMode lets long
        ' cell text wrap within that width.
        For i As Integer = 0 To dialogForm.DataGridView.Columns.Count - 1
            If horizScroll = False Then
                dialogForm.DataGridView.Columns(i).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            End If
            dialogForm.DataGridView.Columns(i).DefaultCellStyle.WrapMode = DataGridViewTriState.True
        Next
        For i As Integer = 0 To dialogForm.DataGridView.Columns.Count - 1
            ' Above 300 rows, each Fill column is replaced by a fixed width measured from all its
            ' cells. For example, a 500-row grid ends with AutoSizeMode None and pixel widths,
            ' while a 200-row grid keeps Fill.
            If horizScroll = False AndAlso dialogForm.DataGridView.RowCount > 300 Then
                Dim columnWidth = dialogForm.DataGridView.Columns.Item(i).GetPreferredWidth(DataGridViewAutoSizeColumnMode.AllCells, False)
                dialogForm.DataGridView.Columns.Item(i).AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                dialogForm.DataGridView.Columns.Item(i).Width = columnWidth
            End If
        Next

        ' sortCol is one-based, and 0 means no default sort. For example, sortCol = 2 sorts the
        ' second column (index 1) ascending.
        If sortCol > 0 Then
            Dim defn As New List(Of DataGridComparer.SortColDefn)
            defn.Add(New DataGridComparer.SortColDefn(sortCol - 1, SortOrder.Ascending, ""))
            dialogForm.DataGridView.SortedColumnDoubleClick = False
            dialogForm.DataGridView.SortedColumns = defn
        End If

        For i = 0 To dialogForm.DataGridView.Columns.Count - 1
            ' Columns whose header contains "Color" have each cell parsed as a colour, using ":"
            ' as the separator. A cell that does not parse gives the default Color and keeps its
            ' normal background.
            If dialogForm.DataGridView.Columns.Item(i).HeaderText.Contains("Color") Then
                For j As Integer = 0 To dialogForm.DataGridView.RowCount - 1
                    Dim colr As System.Drawing.Color = string2drawingColor(CStr(dialogForm.DataGridView.Item(i, j).Value), ":", False)
                    If colr <> Nothing Then
                        dialogForm.DataGridView.Item(i, j).Style.BackColor = colr
                    End If
                Next
            End If
        Next

        If widths IsNot Nothing Then
            ' Caller widths are applied only up to the smaller of the array length and the column
            ' count. For example, 3 widths on a 5-column grid set columns 0 to 2 and leave 3 and 4
            ' as sized above.
            For i = 0 To System.Math.Min(widths.GetUpperBound(0), dialogForm.DataGridView.ColumnCount - 1)
                dialogForm.DataGridView.Columns(i).Width = CInt(widths(i))
            Next
        End If


        If showHeaders = False Then
            dialogForm.DataGridView.ColumnHeadersVisible = False
        End If

        ' The filter object is stored in a shared field on the form class, so the form reaches it
        ' through that field rather than through this instance.
        If addFilters = True Then
            'add filters
            Dim dgFilters As New dgAddFiltersNew(dialogForm.DataGridView, dataArray, True, True, 0, False, Nothing, False)
            dataViewGridForm.dgFilters = dgFilters
            If simpleForm Then
                dataViewGridForm.dgFilters.clearAllFilters(Nothing, Nothing)
            End If
        End If

        ' A caller-supplied menu is pointed at this grid and form before its cmsPub strip becomes
        ' the grid's context menu. The same menu object can therefore be reused across calls.
        If addedCMS IsNot Nothing Then
            addedCMS.DataGridView = dialogForm.DataGridView
            addedCMS.Form = dialogForm
            dialogForm.DataGridView.ContextMenuStrip = addedCMS.cmsPub
        End If

        ' With no highlight list given, four default words are used. Each non-empty cell's text is
        ' lowercased before the check, so the list entries must be lowercase to match.
        If highlightVals Then
            If valsForHighlight Is Nothing Then
                ReDim valsForHighlight(3)
                valsForHighlight(0) = "unable"
                valsForHighlight(1) = "fail"
                valsForHighlight(2) = "not found"
                valsForHighlight(3) = "warning"
            End If

            For Each dgrow As WF.DataGridViewRow In dialogForm.DataGridView.Rows
                For Each dgCell As WF.DataGridViewCell In dgrow.Cells
                    If dgCell.Value IsNot Nothing Then
                        If myContainsValue(myValue(dgCell).ToLower, valsForHighlight, False) Then
                            dgCell.Style.BackColor = System.Drawing.Color.Red
                        End If
                    End If
                Next
            Next


        End If

        ' The last saved selection for this saveSuffix is read, parsed with "}" as the row
        ' separator and "{" as the field separator, and used to preselect rows. The string is also
        ' stored in selectVal so the form has the previous selection.
        If returnSelection Then 'try to check for saved selection
            Dim saveString As String = ""
            getSetStrVar(saveSuffix, saveString, "Selection", False, "", False, Nothing)
            If Not String.IsNullOrWhiteSpace(saveString) Then
                Dim saveArray As String(,) = stringToArray(saveString, False, "}", "{", -1, -1)
                selectDataGridRowsByArray(dialogForm.DataGridView, saveArray, previousSelectByFirstCellOnly)
                dataViewGridForm.selectVal = saveString
            End If
        End If


        Dim dlgResult As WF.DialogResult = dialogForm.ShowDialog()
        ' Retry returns at once. The widths write-back and the saving of the selection below are
        ' skipped.
        If dlgResult = WF.DialogResult.Retry Then
            Return dlgResult
        End If
#End Region

#End Region

        ' Every column width is joined with "{" and split back into the caller's array. For
        ' example, widths 80, 120 and 60 produce the string "80{120{60", which becomes the array
        ' {"80","120","60"}.
        If Not widths Is Nothing Then
            'only for system forms
            Dim csv As String = ""
            For Each col As System.Windows.Forms.DataGridViewColumn In dialogForm.DataGridView.Columns
                csv += col.Width.ToString & "{"
            Next
            widths = stringToSingleArray(trimEnd(csv, "{"), "{")
        End If
        ' The returned selection is saved under the same key and "Selection" name that were read
        ' before the dialog, so the next call from the same routine can restore it.
        If returnSelection And dataViewGridForm.returnValue <> Nothing Then
            getSetStrVar(saveSuffix, dataViewGridForm.returnValue, "Selection", True, "", False, Nothing)
            Return dataViewGridForm.returnValue ' string
        End If
        Return dlgResult 'just the dialog result (OK or Cancel)

    End Function

#End Region
#Region "bindable"
    ''' <summary>
    ''' Builds a CategorySet from the active document according to items. For every items value,
    ''' categories that do not allow bound parameters are removed before the items = 4 additions and
    ''' the generic-annotation category are added. Those late additions are therefore kept even when
    ''' they are not bindable.
    ''' </summary>
    Public Shared Function allCatsBindable(Optional ListSubCats As Boolean = False, Optional items As Integer = 0, Optional addGenAnnotations As Boolean = False) As CategorySet
        'items:
        '-1 = all categories
        '0 = all bindable categories
        '1 = model categories such as casework, furniture, equipment, site and stairs
        '2 = 1 + walls, floors, roofs, structure, rooms, levels, grids, sheets and views
        '3 = model categories for which we typically want to add parameters or filter on
        '4 = 0 + text notes, dimensions and one further category
        'categories that do not allow bound parameters are removed before 4 and addGenAnnotations are added
        Dim docSettings As Settings = MYactiveDoc.doc.Settings
        Dim cat As Category
        Dim catSet As CategorySet = MYactiveUIDoc.uidoc.Document.Application.Create.NewCategorySet
        Dim docCats As Categories
        Dim myIt As CategorySetIterator
        ' Failures on a category are swallowed by the Try, so that category is simply missing from
        ' the set. The bindable-only pass below still runs for -1, so -1 also ends up holding only
        ' bindable categories.
        If items = -1 Then
            For Each cat In docSettings.Categories
                Try
                    catSet.Insert(cat)
                    If ListSubCats = True Then
                        For Each subcat As Category In cat.SubCategories
                            catSet.Insert(subcat)
                        Next
                    End If
                Catch ex As Exception
                End Try
            Next
        End If
        If items = 0 Or items = 4 Then
            For Each cat In docSettings.Categories
                Try
                    ' A parent category that is not bindable is skipped together with all its
                    ' subcategories. The Continue For passes over the subcategory loop.
                    If cat.AllowsBoundParameters Then
                        catSet.Insert(cat)
                    Else
                        Continue For
                    End If
                    If ListSubCats = True Then
                        For Each subcat As Category In cat.SubCategories
                            If subcat.AllowsBoundParameters Then catSet.Insert(subcat)
                        Next
                    End If
                Catch ex As Exception

                End Try
            Next
        End If
        docCats = MYactiveUIDoc.uidoc.Document.Settings.Categories
        ' Items = 2 inserts these structural and architectural categories and then also falls into
        ' the items = 1 block below. Level 2 is therefore a superset of level 1.
        If items = 2 Then
            With docCats
                catSet.Insert(.Item(BuiltInCategory.OST_Ceilings))
                catSet.Insert(.Item(BuiltInCategory.OST_Columns))
                catSet.Insert(.Item(BuiltInCategory.OST_Doors))
                catSet.Insert(.Item(BuiltInCategory.OST_Floors))
                catSet.Insert(.Item(BuiltInCategory.OST_Grids))
                catSet.Insert(.Item(BuiltInCategory.OST_Levels))
                catSet.Insert(.Item(BuiltInCategory.OST_Roofs))
                catSet.Insert(.Item(BuiltInCategory.OST_Rooms))
                catSet.Insert(.Item(BuiltInCategory.OST_ShaftOpening))
                catSet.Insert(.Item(BuiltInCategory.OST_Sheets))
                catSet.Insert(.Item(BuiltInCategory.OST_StructuralColumns))
                catSet.Insert(.Item(BuiltInCategory.OST_StructuralFoundation))
                catSet.Insert(.Item(BuiltInCategory.OST_StructuralFraming))
                catSet.Insert(.Item(BuiltInCategory.OST_StructuralFramingSystem))
                catSet.Insert(.Item(BuiltInCategory.OST_Views))
                catSet.Insert(.Item(BuiltInCategory.OST_Walls))
                catSet.Insert(.Item(BuiltInCategory.OST_Windows))

            End With
        End If
        If items = 1 Or items = 2 Then
            With docCats
                catSet.Insert(.Item(BuiltInCategory.OST_Casework))
                catSet.Insert(.Item(BuiltInCategory.OST_CurtainWallPanels))
                catSet.Insert(.Item(BuiltInCategory.OST_CurtainWallMullions))
                catSet.Insert(.Item(BuiltInCategory.OST_ElectricalEquipment))
                catSet.Insert(.Item(BuiltInCategory.OST_ElectricalFixtures))
                catSet.Insert(.Item(BuiltInCategory.OST_Furniture))
                catSet.Insert(.Item(BuiltInCategory.OST_FurnitureSystems))
                catSet.Insert(.Item(BuiltInCategory.OST_GenericModel))
                catSet.Insert(.Item(BuiltInCategory.OST_LightingFixtures))
                catSet.Insert(.Item(BuiltInCategory.OST_Mass))
                catSet.Insert(.Item(BuiltInCategory.OST_Materials))
                catSet.Insert(.Item(BuiltInCategory.OST_MechanicalEquipment))
                catSet.Insert(.Item(BuiltInCategory.OST_Parking))
                catSet.Insert(.Item(BuiltInCategory.OST_Parts))
                catSet.Insert(.Item(BuiltInCategory.OST_Planting))
                catSet.Insert(.Item(BuiltInCategory.OST_PlumbingFixtures))
                catSet.Insert(.Item(BuiltInCategory.OST_Ramps))
                catSet.Insert(.Item(BuiltInCategory.OST_Roads))
                catSet.Insert(.Item(BuiltInCategory.OST_Site))
                catSet.Insert(.Item(BuiltInCategory.OST_SpecialityEquipment))
                catSet.Insert(.Item(BuiltInCategory.OST_Stairs))
                catSet.Insert(.Item(BuiltInCategory.OST_Topography))
            End With
        End If

        ' Items = 3 is a separate hand-picked list that does not include the level 1 or level 2
        ' blocks.
        If items = 3 Then
            'Objects for which we typically want to add parameters or filter on
            catSet.Insert(docCats(BuiltInCategory.OST_Casework))
            catSet.Insert(docCats(BuiltInCategory.OST_Columns))
            catSet.Insert(docCats(BuiltInCategory.OST_CurtainWallPanels))
            catSet.Insert(docCats(BuiltInCategory.OST_Doors))
            catSet.Insert(docCats(BuiltInCategory.OST_ElectricalEquipment))
            catSet.Insert(docCats(BuiltInCategory.OST_ElectricalFixtures))
            catSet.Insert(docCats(BuiltInCategory.OST_Furniture))
            catSet.Insert(docCats(BuiltInCategory.OST_FurnitureSystems))
            catSet.Insert(docCats(BuiltInCategory.OST_GenericModel))
            catSet.Insert(docCats(BuiltInCategory.OST_LightingFixtures))
            catSet.Insert(docCats(BuiltInCategory.OST_Mass))
            catSet.Insert(docCats(BuiltInCategory.OST_MechanicalEquipment))
            catSet.Insert(docCats(BuiltInCategory.OST_Parking))
            catSet.Insert(docCats(BuiltInCategory.OST_Planting))
            catSet.Insert(docCats(BuiltInCategory.OST_PlumbingFixtures))
            catSet.Insert(docCats(BuiltInCategory.OST_Roofs))
            catSet.Insert(docCats(BuiltInCategory.OST_SpecialityEquipment))
            catSet.Insert(docCats(BuiltInCategory.OST_StructuralColumns))
            catSet.Insert(docCats(BuiltInCategory.OST_Windows))
        End If

        ' Categories to remove are collected first and erased afterwards, so the set is not
        ' changed while its iterator is walking it.
        myIt = catSet.ForwardIterator
        myIt.Reset()
        Dim toErase As New List(Of Category)
        Do While myIt.MoveNext
            Dim temp As Category = myIt.Current
            If Not IsNothing(temp) Then
                If Not temp.AllowsBoundParameters Then
                    toErase.Add(temp)
                End If
            End If
        Loop
        For Each eraseCat As Category In toErase
            catSet.Erase(eraseCat)
        Next
        ' These three are added after the bindable filter, so they stay in the set whatever their
        ' AllowsBoundParameters value. The third is cast from a raw integer value.
        If items = 4 Then
            With docCats
                catSet.Insert(.Item(BuiltInCategory.OST_TextNotes))
                catSet.Insert(.Item(BuiltInCategory.OST_Dimensions))
                catSet.Insert(.Item(CType(-2001352, BuiltInCategory)))
            End With
        End If
        If addGenAnnotations = True Then catSet.Insert(docCats.Item(BuiltInCategory.OST_GenericAnnotation))
        Return catSet
    End Function
#End Region
#Region "used"
    ''' <summary>
    ''' Gathers the categories of element types in the document, optionally limited to one
    ''' CategoryType. Doc defaults to the active document.
    ''' </summary>
    Public Shared Function allUsedCategories(Optional doc As Document = Nothing, Optional catType As CategoryType = Nothing) As CategorySet
        If doc Is Nothing Then
            doc = MYactiveDoc.doc
        End If
        Dim fec As New FilteredElementCollector(doc)
        fec.WhereElementIsElementType()
        Dim fec2 As New FilteredElementCollector(doc)
        fec2.WhereElementIsNotElementType()

        ' The collector is the union of types and instances. Only elements that cast to
        ' ElementType contribute categories, so instance elements are passed over by the TryCast
        ' below.
        Dim fec3 = fec.UnionWith(fec2)

        Dim els As ICollection(Of Element) = fec3.ToElements()
        Dim cat As Category
        Dim cats As New CategorySet
        For Each el As Element In els
            Dim x As ElementType = TryCast(el, ElementType)
            If x IsNot Nothing Then
                cat = x.Category

                If Not IsNothing(cat) Then
                    ' A catType left at the enum's default (zero) means no filtering. Any other
                    ' value keeps only categories of that type, and Contains keeps each category
                    ' once.
                    If (catType.Equals(CType(Nothing, CategoryType))) OrElse cat.CategoryType = catType Then
                        If Not cats.Contains(cat) Then cats.Insert(cat)
                    End If
                End If
            End If
        Next
        Return cats

    End Function

    ''' <summary>
    ''' Maps the short .NET class name of every element, types and instances alike, in the active
    ''' document to its Type. SortedList orders the keys alphabetically, and the first element seen
    ''' for a name supplies the entry.
    ''' </summary>
    Public Shared Function allUsedTypes() As SortedList(Of String, Type)
        Dim doc As Document = MYactiveDoc.doc
        Dim fec As New FilteredElementCollector(doc)
        fec.WhereElementIsElementType()
        Dim fec2 As New FilteredElementCollector(doc)
        fec2.WhereElementIsNotElementType()

        Dim fec3 = fec.UnionWith(fec2)

        Dim els As ICollection(Of Element) = fec3.ToElements()
        Dim el As Element
        Dim myType As Type
        Dim types As New SortedList(Of String, Type)
        For Each el In els
            myType = el.GetType
            If Not types.ContainsKey(myType.Name) Then
                Call types.Add(myType.Name, myType)
            End If
        Next

        Return types

    End Function
#End Region

    ''' <summary>
    ''' Returns True when Explorer already shows the folder (no new window is opened) or when a new
    ''' Explorer window is started. Returns False when the path is missing, even if a parent folder
    ''' is opened instead.
    ''' </summary>
    Public Shared Function ArExplorer(filepath As String) As Boolean
        'opens a folder in explorer if possible
        'returns true if succesful, else false
        If filepath.Contains(":") AndAlso filepath.Contains("\\") Then 'replace backslashes in network locations
            filepath = filepath.Replace("\\", "\")
        End If

        Dim listofExplorerPaths As List(Of String) = Nothing

        If isExplorerFolderOpen(filepath, listofExplorerPaths) Then

            Return True
        End If

        ' Before asking, the missing path is put on the clipboard so the user can paste it. Only
        ' Yes walks upward, and No or Cancel both return False.
        If Not IO.Directory.Exists(filepath) Then
            Clipboard.SetText(filepath)
            If MsgBoxResult.Yes = MsgBox("Unable to find folder: " & vbCrLf & filepath & vbCrLf & vbCrLf & "Open deepest found folder?" & vbCrLf & vbCrLf & "Note: Path has been copied to clipboard.", MsgBoxStyle.YesNoCancel) Then
                ' The path is trimmed one segment at a time. For example, with "C:\a\b\c" missing,
                ' the loop tries "C:\a\b", then "C:\a", then "C:". It opens the first one that
                ' exists through a recursive call and stops when no backslash is left.
                Dim start As Integer = filepath.LastIndexOf("\")
                Dim newfpath As String = filepath
                While start <> -1
                    newfpath = trimEnd(newfpath.Substring(0, start), "\")
                    If IO.Directory.Exists(newfpath) Then
                        ArExplorer(newfpath)
                        Return False
                    End If
                    start = newfpath.LastIndexOf("\")
                End While
                MsgBox("Unable to find any of this folder path.")
                Return False
            End If
            Return False
        End If
        ' Shell returns the started process ID, and the conversion to Boolean gives True for any
        ' non-zero ID.
        Return Shell("explorer " & filepath, AppWinStyle.NormalFocus)
    End Function

    ''' <summary>
    ''' The sleep runs before anything else, even when waitForMilliSeconds is 0. Three spellings of
    ''' the path are tried in turn (as given, wrapped, and with quotes stripped), and the first
    ''' existing file is selected in a new Explorer window.
    ''' </summary>
    Public Shared Function ArExplorerSelFile(filepath As String, Optional waitForMilliSeconds As Integer = 0) As Boolean
        System.Threading.Thread.Sleep(waitForMilliSeconds)
        'opens a file in its folder if possible (works for specific keynote file, too)
        'returns true if succesful, else false
        If filepath.Contains(":") AndAlso filepath.Contains("\\") Then 'replace backslashes in network locations
            filepath = filepath.Replace("\\", "\")
        End If
        If System.IO.File.Exists(filepath) Then
            Return Shell("explorer /select,""" & filepath & """", AppWinStyle.NormalFocus)
        ElseIf System.IO.File.Exists(wrap(filepath, False, False, ",")) Then
            Return Shell("explorer /select," & wrap(filepath, False, False, ","), AppWinStyle.NormalFocus)
        ElseIf System.IO.File.Exists(stripQuote(filepath)) Then
            Return Shell("explorer /select," & stripQuote(filepath), AppWinStyle.NormalFocus)
        Else
            ' This branch runs only after all three file checks failed. It is therefore taken when
            ' filepath names an existing directory, which is passed through getFileNameOrPath and
            ' opened with ArExplorer.
            If System.IO.File.Exists(filepath) Or System.IO.Directory.Exists(filepath) Then
                Dim fpath As String = getFileNameOrPath(filepath, True, False)
                ArExplorer(fpath)
            Else
                Clipboard.SetText(filepath)
                If MsgBoxResult.Yes = MsgBox("Unable to find file: " & vbCrLf & filepath & vbCrLf & vbCrLf & "Open deepest found folder?" & vbCrLf & vbCrLf & "Note: Path has been copied to clipboard.", MsgBoxStyle.YesNoCancel) Then
                    ' This walk works the same way as in ArExplorer: trim one trailing segment at
                    ' a time, open the first folder that exists, and return False.
                    Dim start As Integer = filepath.LastIndexOf("\")
                    Dim newfpath As String = filepath
                    While start <> -1
                        newfpath = trimEnd(newfpath.Substring(0, start), "\")
                        If IO.Directory.Exists(newfpath) Then
                            ArExplorer(newfpath)
                            Return False
                        End If
                        start = newfpath.LastIndexOf("\")
                    End While
                    MsgBox("Unable to find any of this folder path.")
                    Return False
                End If
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Command.arInstall is joined directly in front of "Keynote.exe", so it must already end with
    ''' a path separator. The result, as with the other Shell helpers, is True for a non-zero
    ''' process ID.
    ''' </summary>
    Public Shared Function ArKeynoteFind(fname As String) As Boolean
        'opens a file with the keynote tool
        'returns true if succesful, else false
        Return Shell(Command.arInstall & "Keynote.exe " & wrap(fname, False, False, ","), AppWinStyle.NormalFocus)
    End Function

    Public Shared Function ArNotepad(fname As String) As Boolean
        'opens a file in notepad if possible
        'returns true if succesful, else false
        Return Shell("notepad " & wrap(fname, False, False, ","), AppWinStyle.NormalFocus)
    End Function

    ''' <summary>
    ''' Joins each row's cells with "|" and trims the trailing pipe. For example, the row
    ''' {"Width","12"} becomes "Width|12". A Nothing array gives an empty list rather than an
    ''' exception.
    ''' </summary>
    Public Shared Function array2LegendParList(arr As String(,)) As List(Of String)
        Dim list As New List(Of String)
        If arr Is Nothing Then Return list
        For i As Integer = 0 To arr.GetUpperBound(0)
            Dim temp As String = ""
            For j As Integer = 0 To arr.GetUpperBound(1)
                temp &= arr(i, j) & "|"
            Next
            temp = trimEnd(temp, "|")
            list.Add(temp)
        Next
        Return list
    End Function

End Class
