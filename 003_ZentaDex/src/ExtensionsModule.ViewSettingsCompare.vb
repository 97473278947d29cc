' Compares pairs of Revit view settings and reports whether they match, while appending each
' difference to a caller-supplied ByRef log string. Each log entry is a run of fields separated by
' "{" and ended by "}", for example "Cut Line Colors are not the same{(255,0,0){(0,0,0)}". The
' view-level functions myCompareViewCategoryOverrides and myCompareViewFilters pass each category
' or filter's OverrideGraphicSettings to myCompareOverrideGraphics, which relies on myColCompare
' and mycolorstring for colour fields and on myGetElement to turn pattern ids into names. The
' other functions in the module are small helpers for colours, strings, grid columns, 2-D string
' arrays and lists.
Imports System.Runtime.CompilerServices
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.UI
Imports System.IO
Imports System.Windows
Imports Autodesk.Revit.DB.ExtensibleStorage
Imports System.Windows.Documents
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Security.Cryptography

Imports Autodesk.Revit.Exceptions
Imports Autodesk.Revit.UI.Events
Imports System.Text.RegularExpressions



Partial Module ExtensionsModule

        ''' <summary>
        ''' Colours are compared by their Red, Green and Blue channels rather than by reference, so
        ''' two separate Color objects with the same channels count as equal.
        ''' </summary>
        Public Function myColCompare(ByVal value As Autodesk.Revit.DB.Color, ByVal compCol As Autodesk.Revit.DB.Color) As Boolean
            Dim v1 As Boolean = value.IsValid
            Dim v2 As Boolean = compCol.IsValid
            ' Two invalid colours count as equal. If only one of the two is valid they differ, and
            ' no channel comparison is made.
            If Not v1 And Not v2 Then
                Return True
            ElseIf Not v1 Or Not v2 Then
                Return False
            ElseIf value Is Nothing And compCol Is Nothing Then
                Return True
            ElseIf value Is Nothing Or compCol Is Nothing Then
                Return False
            ElseIf Not value.Blue = compCol.Blue Then
                Return False
            ElseIf Not value.Red = compCol.Red Then
                Return False
            ElseIf Not value.Green = compCol.Green Then
                Return False
            Else
                Return True
            End If
        End Function

        ''' <summary>
        ''' Formats a colour for the difference log. With the defaults, red 255, green 0 and blue 0
        ''' gives "(255,0,0)". With withBrackets False and sepChar ";", it gives "255;0;0".
        ''' </summary>
        <Runtime.CompilerServices.Extension()> _
        Public Function mycolorstring(ByVal value As Autodesk.Revit.DB.Color, Optional ByVal withBrackets As Boolean = True, Optional ByVal sepChar As String = ",") As String
            ' An invalid colour is shown as "Not Set", which is the same placeholder the
            ' pattern-name entries use.
            If Not value.IsValid Then Return "Not Set"
            ' When value is Nothing, the If block takes its empty branch and the function falls
            ' through to Return Nothing.
            If value Is Nothing Then
            ElseIf withBrackets Then
                Return "(" & value.Red & sepChar & value.Green & sepChar & value.Blue & ")"
            Else
                Return value.Red & sepChar & value.Green & sepChar & value.Blue
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Returns the row index that contains a cell that matches the 's'. 
        ''' If no match found, returns -1
        ''' </summary>
        ''' <param name="col"></param>
        ''' <param name="s">String you are looking for</param>
        ''' <param name="exactMatch">False will return rows having a cell that contains 's'. default = true (return rows having cells matching 's')</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <Runtime.CompilerServices.Extension()> Public Function myColumnContains(ByVal col As DataGridViewColumn, ByVal s As String, Optional ByVal exactMatch As Boolean = True) As Integer
            ' The column's Index is used to pick the matching cell in each row of the grid that
            ' owns the column.
            Dim i As Integer = col.Index
            ' Rows are scanned in grid order and the first match wins, so duplicate values return
            ' the lowest matching row index.
            For Each row As DataGridViewRow In col.DataGridView.Rows
                Dim dcc As DataGridViewCell = row.Cells(i)
                If exactMatch Then
                    ' Exact mode uses Object.Equals against the string, so a cell holding a
                    ' non-string value such as the Integer 5 does not match "5". Empty cells
                    ' (Nothing) are skipped.
                    If dcc.Value Is Nothing OrElse Not dcc.Value.Equals(s) Then
                        Continue For
                    Else
                        Return row.Index
                    End If
                Else
                    ' Partial mode runs String.Contains on the result of myValue for the cell. The
                    ' test is case-sensitive, and it matches any cell when s is empty.
                    If myValue(dcc).Contains(s) Then Return row.Index
                End If
                Continue For
            Next

            ' Reached only when no row matched.
            Return -1
        End Function

        ''' <summary>
        ''' Outputs entire row of array. Values that are null or whitespace are skipped. 
        ''' Call this method by declaring str.myCombine(1)
        ''' </summary>
        ''' <param name="str">Value assigned when you declair array. DIM foo(a,b) AS String</param>
        ''' <param name="row">Row index of the string array variable</param>
        ''' <param name="splitChar">Text used to separate each value in the array</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <Runtime.CompilerServices.Extension()> _
        Public Function myCombine(ByVal str As String(,), ByVal row As Integer, Optional ByVal splitChar As String = "{") As String
            ' row must be within the first dimension of the array, or the indexer throws
            ' IndexOutOfRangeException.
            If str Is Nothing Then Return Nothing
            Dim r As String = ""
            ' Walks every column of the chosen row. For the row {"a", "", " ", "b"} with the
            ' default separator, r becomes "a{b{" before trimEnd runs, because blank and
            ' whitespace-only cells are dropped.
            For i As Integer = 0 To str.GetUpperBound(1)
                If Not String.IsNullOrWhiteSpace(str(row, i)) Then
                    r &= str(row, i) & splitChar
                End If
            Next
            ' The joined text always ends with splitChar when anything was appended. It is handed
            ' to trimEnd together with that separator.
            Return trimEnd(r, splitChar)
        End Function

        ''' <summary>
        ''' If present, returns true. Blank and nothing strings are not true.
        ''' </summary>
        ''' <param name="value"></param>
        ''' <param name="compareTo"></param>
        ''' <param name="wild">If string is contained within the value, returns true</param>
        ''' <param name="exact">Compares with case if set at true. Default=false (case is ignored)</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <Runtime.CompilerServices.Extension()> Public Function myCompare( _
        value As String, compareTo As String, Optional wild As Boolean = False, _
        Optional exact As Boolean = False) As Boolean
            ' A missing value is never a match, but a missing compareTo matches anything. The
            ' order of these two checks therefore decides that (Nothing, Nothing) returns False.
            If value Is Nothing Then Return False
            If compareTo Is Nothing Then Return True
            ' In case-insensitive mode both strings are lowered with the current culture's ToLower
            ' before comparing. The parameters are ByVal, so the caller's strings are not changed.
            If Not exact Then
                compareTo = compareTo.ToLower
                value = value.ToLower
            End If
            ' In wild mode, "Wall Type" matches "wall". Without wild, only an equal string
            ' matches. An empty compareTo matches every non-null value in wild mode, because every
            ' string contains the empty string.
            If wild Then
                If value.Contains(compareTo) Then Return True
            ElseIf value.Equals(compareTo) Then
                Return True
            End If

            Return False
        End Function

        ''' <summary>
        ''' Compares 2 override graphicssettings for a category, returns true if category settings are the same
        ''' </summary>
        ''' <param name="og1">Override Graphics settings of category in activeview</param>
        ''' <param name="og2">Override Graphics settings of category in compare/template view</param>
        ''' <param name="returnOnFirst">Determines whether to quit after the first difference is found or to log all</param>
        ''' <param name="log">log of differences between selview and template</param>
        ''' <param name="prefix">Used to create the prefix to each difference log entry</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <Runtime.CompilerServices.Extension()> Public Function myCompareOverrideGraphics(ByVal og1 As OverrideGraphicSettings, ByVal og2 As OverrideGraphicSettings, Optional ByVal returnOnFirst As Boolean = True, Optional ByRef log As String = "", Optional ByVal prefix As String = "") As Boolean

            ' Fields are checked in a fixed order: cut colours and patterns, cut line, detail
            ' level, halftone, pattern visibilities, surface colours and patterns, projection
            ' line, then transparency. With returnOnFirst, the first differing field decides the
            ' result.
            If Not myColCompare(og1.CutForegroundPatternColor, og2.CutForegroundPatternColor) Then
                ' Returning early here means nothing is written to log. Callers that want the text
                ' of a difference must pass returnOnFirst False, as the view-level comparisons in
                ' this module do.
                If returnOnFirst Then Return False
                ' The entry puts og1's value before og2's, so the log's column order follows the
                ' argument order.
                log &= prefix & "Cut Foreground fill colors are not the same{" & _
                    mycolorstring(og1.CutForegroundPatternColor) & "{" & _
                    mycolorstring(og2.CutForegroundPatternColor) & "}"
            End If
            If Not myColCompare(og1.CutBackgroundPatternColor, og2.CutBackgroundPatternColor) Then
                If returnOnFirst Then Return False
                log &= prefix & "Cut Background fill colors are not the same{" & _
                    mycolorstring(og1.CutBackgroundPatternColor) & "{" & _
                    mycolorstring(og2.CutBackgroundPatternColor) & "}"
            End If
            ' Pattern ids are compared by IntegerValue. Two different pattern elements with
            ' identical settings therefore still count as a difference.
            If Not og1.CutForegroundPatternId.IntegerValue = og2.CutForegroundPatternId.IntegerValue Then
                If returnOnFirst Then Return False
                Dim f1name As String = "Not Set"
                Dim f2name As String = "Not Set"
                ' The ids are turned into element names only to make the log readable. "Not Set"
                ' stays in place when myGetElement returns Nothing.
                Dim ele1 As Element = myGetElement(og1.CutForegroundPatternId, Nothing)
                Dim ele2 As Element = myGetElement(og2.CutForegroundPatternId, Nothing)
                If Not ele1 Is Nothing Then f1name = ele1.Name
                If Not ele2 Is Nothing Then f2name = ele2.Name
                log &= prefix & "Cut Foreground fill patterns are not the same{" & f1name & "{" & f2name & "}"
            End If
            If Not og1.CutBackgroundPatternId.IntegerValue = og2.CutBackgroundPatternId.IntegerValue Then
                If returnOnFirst Then Return False
                Dim f1name As String = "Not Set"
                Dim f2name As String = "Not Set"
                Dim ele1 As Element = myGetElement(og1.CutBackgroundPatternId, Nothing)
                Dim ele2 As Element = myGetElement(og2.CutBackgroundPatternId, Nothing)
                If Not ele1 Is Nothing Then f1name = ele1.Name
                If Not ele2 Is Nothing Then f2name = ele2.Name
                log &= prefix & "Cut Background fill patterns are not the same{" & f1name & "{" & f2name & "}"
            End If

            If Not myColCompare(og1.CutLineColor, og2.CutLineColor) Then
                If returnOnFirst Then Return False
                log &= prefix & "Cut Line Colors are not the same{" & _
                    mycolorstring(og1.CutLineColor) & "{" & _
                    mycolorstring(og2.CutLineColor) & "}"
            End If

            If Not og1.CutLinePatternId.IntegerValue = og2.CutLinePatternId.IntegerValue Then
                If returnOnFirst Then Return False
                Dim f1name As String = "Not Set"
                Dim f2name As String = "Not Set"
                Dim ele1 As Element = myGetElement(og1.CutLinePatternId, Nothing)
                Dim ele2 As Element = myGetElement(og2.CutLinePatternId, Nothing)
                If Not ele1 Is Nothing Then f1name = ele1.Name
                If Not ele2 Is Nothing Then f2name = ele2.Name
                log &= prefix & "Cut line patterns are not the same{" & f1name & "{" & f2name & "}"
            End If

            ' Line weights are plain integers, and both values are written into the log entry as
            ' numbers.
            If Not og1.CutLineWeight = og2.CutLineWeight Then
                If returnOnFirst Then Return False
                log &= prefix & "Cut Line Weights are not the same{" & og1.CutLineWeight & "{" & og2.CutLineWeight & "}"
            End If
            ' DetailLevel is compared with Equals and logged with ToString, so the log shows the
            ' enum member names.
            If Not og1.DetailLevel.Equals(og2.DetailLevel) Then
                If returnOnFirst Then Return False
                log &= prefix & "Detail Levels are not the same{" & og1.DetailLevel.ToString & "{" & og2.DetailLevel.ToString & "}"
            End If
            If Not og1.Halftone = og2.Halftone Then
                If returnOnFirst Then Return False
                log &= prefix & "Half Tone values are not the same{" & og1.Halftone & "{" & og2.Halftone & "}"
            End If
            If Not og1.IsCutForegroundPatternVisible = og2.IsCutForegroundPatternVisible Then
                If returnOnFirst Then Return False
                log &= prefix & "Foreground Cut fill pattern visibility is not the same{" & og1.IsCutForegroundPatternVisible & "{" & og2.IsCutForegroundPatternVisible & "}"
            End If
            If Not og1.IsCutBackgroundPatternVisible = og2.IsCutBackgroundPatternVisible Then
                If returnOnFirst Then Return False
                log &= prefix & "Background Cut fill pattern visibility is not the same{" & og1.IsCutBackgroundPatternVisible & "{" & og2.IsCutBackgroundPatternVisible & "}"
            End If
            If Not og1.IsSurfaceForegroundPatternVisible = og2.IsSurfaceForegroundPatternVisible Then
                If returnOnFirst Then Return False
                log &= prefix & "Surface Foreground fill pattern visibility is not the same{" & og1.IsSurfaceForegroundPatternVisible & "{" & og2.IsSurfaceForegroundPatternVisible & "}"
            End If
            If Not og1.IsSurfaceBackgroundPatternVisible = og2.IsSurfaceBackgroundPatternVisible Then
                If returnOnFirst Then Return False
                log &= prefix & "Surface Background fill pattern visibility is not the same{" & og1.IsSurfaceBackgroundPatternVisible & "{" & og2.IsSurfaceBackgroundPatternVisible & "}"
            End If

            If Not myColCompare(og1.SurfaceForegroundPatternColor, og2.SurfaceForegroundPatternColor) Then
                If returnOnFirst Then Return False
                log &= prefix & "Surface Foreground fill colors are not the same{" & _
                    mycolorstring(og1.SurfaceForegroundPatternColor) & "{" & _
                    mycolorstring(og2.SurfaceForegroundPatternColor) & "}"
            End If

            If Not og1.SurfaceForegroundPatternId.IntegerValue = og2.SurfaceForegroundPatternId.IntegerValue Then
                If returnOnFirst Then Return False
                Dim f1name As String = "Not Set"
                Dim f2name As String = "Not Set"
                Dim ele1 As Element = myGetElement(og1.SurfaceForegroundPatternId, Nothing)
                Dim ele2 As Element = myGetElement(og2.SurfaceForegroundPatternId, Nothing)
                If Not ele1 Is Nothing Then f1name = ele1.Name
                If Not ele2 Is Nothing Then f2name = ele2.Name
                log &= prefix & "Surface Foreground fill patterns are not the same{" & f1name & "{" & f2name & "}"
            End If
            If Not og1.SurfaceBackgroundPatternId.IntegerValue = og2.SurfaceBackgroundPatternId.IntegerValue Then
                If returnOnFirst Then Return False
                Dim f1name As String = "Not Set"
                Dim f2name As String = "Not Set"
                Dim ele1 As Element = myGetElement(og1.SurfaceBackgroundPatternId, Nothing)
                Dim ele2 As Element = myGetElement(og2.SurfaceBackgroundPatternId, Nothing)
                If Not ele1 Is Nothing Then f1name = ele1.Name
                If Not ele2 Is Nothing Then f2name = ele2.Name
                log &= prefix & "Surface Background fill patterns are not the same{" & f1name & "{" & f2name & "}"
            End If

            If Not myColCompare(og1.ProjectionLineColor, og2.ProjectionLineColor) Then
                If returnOnFirst Then Return False
                log &= prefix & "Projection line colors are not the same{" & _
                    mycolorstring(og1.ProjectionLineColor) & "{" & _
                    mycolorstring(og2.ProjectionLineColor) & "}"
            End If

            If Not og1.ProjectionLinePatternId.IntegerValue = og2.ProjectionLinePatternId.IntegerValue Then
                If returnOnFirst Then Return False
                Dim f1name As String = "Not Set"
                Dim f2name As String = "Not Set"
                Dim ele1 As Element = myGetElement(og1.ProjectionLinePatternId, Nothing)
                Dim ele2 As Element = myGetElement(og2.ProjectionLinePatternId, Nothing)
                If Not ele1 Is Nothing Then f1name = ele1.Name
                If Not ele2 Is Nothing Then f2name = ele2.Name
                log &= prefix & "Projection line patterns are not the same{" & f1name & "{" & f2name & "}"
            End If
            If Not og1.ProjectionLineWeight = og2.ProjectionLineWeight Then
                If returnOnFirst Then Return False
                log &= prefix & "Projection line weights are not the same{" & og1.ProjectionLineWeight & "{" & og2.ProjectionLineWeight & "}"
            End If

            ' Transparency is the last field checked, so with returnOnFirst False every difference
            ' above has already been logged when this line runs.
            If Not og1.Transparency = og2.Transparency Then
                If returnOnFirst Then Return False
                log &= prefix & "Transparency is not the same{" & og1.Transparency & "{" & og2.Transparency & "}"
            End If
            ' The result is decided by log, not by a separate flag. A caller that passes in a log
            ' which already holds text gets False even when og1 and og2 match, so the callers here
            ' pass a fresh empty string and append it to their own log afterwards.
            If String.IsNullOrWhiteSpace(log) Then
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' The return type is Object. It returns True when both settings are Nothing and returns
        ''' Nothing in every other case, and it never writes to log or reads prefix.
        ''' </summary>
        Public Function mycompareSunShadSettings(ByVal v1ss As Autodesk.Revit.DB.SunAndShadowSettings, ByVal v2ss As Autodesk.Revit.DB.SunAndShadowSettings, Optional ByRef log As String = "", Optional ByVal prefix As String = "") As Object
            ' Uses the non-short-circuit And, so both null checks always run.
            If v1ss Is Nothing And v2ss Is Nothing Then Return True
            Return Nothing
        End Function

        ''' <summary>
        ''' Determines if the two ViewDisplayBackgrounds are same
        ''' </summary>
        ''' <param name="v1b"></param>
        ''' <param name="v2b"></param>
        ''' <param name="log"></param>
        ''' <returns></returns>
        ''' <remarks>The main log test should contain {differs} when using this function</remarks>
        Public Function myCompareViewBackgrounds(ByVal v1b As ViewDisplayBackground, ByVal v2b As ViewDisplayBackground, Optional ByRef log As String = "") As Boolean

            ' Two invalid backgrounds count as matching. The check uses IsValidObject rather than
            ' a Nothing test.
            If Not v1b.IsValidObject And Not v2b.IsValidObject Then Return True
            myCompareViewBackgrounds = True
            ' Only when both backgrounds are valid are their fields compared. If exactly one is
            ' valid, the Else branch logs a bare "Background{Differs}" entry.
            If v1b.IsValidObject And v2b.IsValidObject Then
                ' A type mismatch is logged on its own and returns at once. The colour, image and
                ' offset fields are not compared when the background types differ.
                If Not v1b.Type = v2b.Type Then
                    log &= "Background{Type Differs{" & v1b.Type.ToString & "{" & v2b.Type.ToString & "}"
                    myCompareViewBackgrounds = False
                    Return False
                Else
                    ' When the types match, every remaining field is checked without stopping, and
                    ' each difference adds its own "Background{...}" entry and clears the result.
                    If Not myColCompare(v1b.BackgroundColor, v2b.BackgroundColor) Then log &= "Background{Background Color differs{" & mycolorstring(v1b.BackgroundColor) & "{" & mycolorstring(v2b.BackgroundColor) & "}" : myCompareViewBackgrounds = False
                    If Not myColCompare(v1b.GroundColor, v2b.GroundColor) Then log &= "Background{Ground Color differs{" & mycolorstring(v1b.GroundColor) & "{" & mycolorstring(v2b.GroundColor) & "}" : myCompareViewBackgrounds = False
                    If Not myColCompare(v1b.SkyColor, v2b.SkyColor) Then log &= "Background{Sky Color differs{" & mycolorstring(v1b.SkyColor) & "{" & mycolorstring(v2b.SkyColor) & "}" : myCompareViewBackgrounds = False
                    If Not v1b.HorizontalImageOffset = v2b.HorizontalImageOffset Then log &= "Background{Horizontal Image Offset{" & v1b.HorizontalImageOffset & "{" & v2b.HorizontalImageOffset & "}" : myCompareViewBackgrounds = False
                    If Not v1b.HorizontalImageScale = v2b.HorizontalImageScale Then log &= "Background{Horizontal Image Scale{" & v1b.HorizontalImageScale & "{" & v2b.HorizontalImageScale & "}" : myCompareViewBackgrounds = False
                    If Not v1b.VerticalImageOffset = v2b.VerticalImageOffset Then myCompareViewBackgrounds = False : log &= "Background{Vertical Image Offset{" & v1b.VerticalImageOffset & "{" & v2b.VerticalImageOffset & "}"
                    If Not v1b.VerticalImageScale = v2b.VerticalImageScale Then myCompareViewBackgrounds = False : log &= "Background{Vertical Image Scale{" & v1b.VerticalImageScale & "{" & v2b.VerticalImageScale & "}"
                    If Not v1b.ImagePath = v2b.ImagePath Then myCompareViewBackgrounds = False : log &= "Background{Image Path{" & v1b.ImagePath & "{" & v2b.ImagePath & "}"
                    ' ImageFlags are logged as their integer value rather than their enum names.
                    If Not v1b.ImageFlags = v2b.ImageFlags Then myCompareViewBackgrounds = False : log &= "Background{Image Flags{" & CInt(v1b.ImageFlags) & "{" & CInt(v2b.ImageFlags) & "}"
                    myCompareViewBackgrounds = myCompareViewBackgrounds
                End If
            Else
                ' This entry has no values after "Differs" because one side has no valid
                ' background to report.
                log &= "Background{Differs}"
                myCompareViewBackgrounds = False
                Return False
            End If

        End Function

        ''' <summary>
        ''' Comparing each view category's
        ''' </summary>
        ''' <param name="v1"></param>
        ''' <param name="v2"></param>
        ''' <param name="log"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <Extension()> _
        Public Function myCompareViewCategoryOverrides(ByVal v1 As View, ByVal v2 As View, ByRef log As String, Optional ByVal catType As CategoryType = CategoryType.Invalid, _
                                                  Optional ByVal importedCats As Utils.includeImportedCategories = Utils.includeImportedCategories.Dont_test_Imported_Categories) As Boolean
            ' If either view is missing, the result is False and nothing is logged.
            If v1 Is Nothing Or v2 Is Nothing Then Return False
            myCompareViewCategoryOverrides = True
            ' Categories come from v1's document only, filtered by catType and the
            ' imported-category option, so a category that exists only in v2's document is never
            ' checked.
            Dim catList As List(Of Category) = getallcats2017(v1.Document, catType, importedCats, False)
            For Each cat As Category In catList
                Dim w1 As String = ""
                ' Only categories that v1 reports as overridable are compared. Every other
                ' category is passed over silently and cannot make the result False.
                If v1.IsCategoryOverridable(cat.Id) Then
                    ' The visibility entry lists v1's value first and v2's second.
                    If cat.Visible(v2) <> cat.Visible(v1) Then
                        log &= "Category Visibility differs{" & cat.Name & "{" & cat.Visible(v1) & "{" & cat.Visible(v2) & "}"
                        myCompareViewCategoryOverrides = False
                    End If
                    ' v2's overrides are passed as og1 and v1's as og2. The graphics entries from
                    ' this step therefore list v2's value before v1's, and each entry is prefixed
                    ' with the category name and "{".
                    If Not myCompareOverrideGraphics(v2.GetCategoryOverrides(cat.Id), v1.GetCategoryOverrides(cat.Id), False, w1, cat.Name & "{") Then
                        log &= w1
                        myCompareViewCategoryOverrides = False
                    End If
                End If
            Next

        End Function

        ''' <summary>
        ''' log defaults to Nothing. The &amp; operator treats Nothing as an empty string, so the
        ''' first entry simply starts the string.
        ''' </summary>
        Public Function myCompareViewDisplayModel(ByVal vd1 As ViewDisplayModel, ByVal vd2 As ViewDisplayModel, Optional ByRef log As String = Nothing, Optional ByVal prefix As String = "Model Display{") As Boolean
            ' Both missing counts as equal and only one missing counts as different. Neither case
            ' writes to the log.
            If vd1 Is Nothing And vd2 Is Nothing Then Return True
            If vd1 Is Nothing Or vd2 Is Nothing Then Return False
            myCompareViewDisplayModel = True
            ' Each field is checked without early exit, so every difference is logged and the
            ' result ends up False if any field differs.
            If Not vd1.EnableSilhouettes = vd2.EnableSilhouettes Then log &= prefix & "Enable Silhouettes{" & vd1.EnableSilhouettes & "{" & vd2.EnableSilhouettes & "}" : myCompareViewDisplayModel = False
            ' ShowHiddenLines and Transparency are logged as integers via CInt, while the boolean
            ' fields are logged as True or False.
            If Not vd1.ShowHiddenLines = vd2.ShowHiddenLines Then log &= prefix & "Show Hidden Lines{" & CInt(vd1.ShowHiddenLines) & "{" & CInt(vd2.ShowHiddenLines) & "}" : myCompareViewDisplayModel = False
            ' The silhouette edge style is compared by id, and myGetElement is used to turn each
            ' id into a name for the log entry.
            If Not vd1.SilhouetteEdgesGStyleId.IntegerValue = vd2.SilhouetteEdgesGStyleId.IntegerValue Then
                Dim f1name As String = "Not Set"
                Dim f2name As String = "Not Set"

                Dim ele1 As Element = myGetElement(vd1.SilhouetteEdgesGStyleId, Nothing)
                Dim ele2 As Element = myGetElement(vd2.SilhouetteEdgesGStyleId, Nothing)

                If Not ele1 Is Nothing Then f1name = ele1.Name
                If Not ele2 Is Nothing Then f2name = ele2.Name
                log &= prefix & "Silhouette Edge Style Differs{" & f1name & "{" & f2name & "}"
                myCompareViewDisplayModel = False
            End If
            If Not vd1.SmoothEdges = vd2.SmoothEdges Then log &= prefix & "Smooth Edges{" & vd1.SmoothEdges & "{" & vd2.SmoothEdges & "}" : myCompareViewDisplayModel = False
            If Not vd1.Transparency = vd2.Transparency Then log &= prefix & "Transparency{" & CInt(vd1.Transparency) & "{" & CInt(vd2.Transparency) & "}" : myCompareViewDisplayModel = False
            myCompareViewDisplayModel = myCompareViewDisplayModel

        End Function

        ''' <summary>
        ''' Compares the filters applied to the two views.
        ''' Log contains the differences of the views filters
        ''' </summary>
        ''' <param name="v1"></param>
        ''' <param name="v2"></param>
        ''' <param name="log"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <Runtime.CompilerServices.Extension()> _
        Public Function myCompareViewFilters(ByVal v1 As View, ByVal v2 As View, Optional ByRef log As String = "") As Boolean


            Dim f As List(Of ElementId) = v1.GetFilters
            Dim f2 As List(Of ElementId) = v2.GetFilters
            ' The log's starting content is saved so that only entries added by this call decide
            ' the result. This lets several comparisons share one log.
            Dim startLog As String = log


            ' If myEqualsElementIDList reports the two filter lists as different, the loops below
            ' find filters applied to only one view and compare the rest one by one.
            If Not myEqualsElementIDList(f, f2) Then
                ' First pass: every filter in v1 is either reported as missing from v2 or, when
                ' both views have it, compared for visibility and overrides.
                For Each id As ElementId In f
                    ' myContainsElementID tests membership in v2's filter list. A filter that v1
                    ' has and v2 lacks is logged as "Applied{Not Applied".
                    If Not myContainsElementID(f2, id) Then
                        log &= "View Filter Application Differs{" & _
                        ZentaDex.myGetElement(id, Nothing).Name & "{Applied{Not Applied}"
                    Else
                        ' The element is looked up once so its name can be used both in the
                        ' visibility entry and in the override prefix.
                        Dim f1E As Element = ZentaDex.myGetElement(id, Nothing)
                        If Not v1.GetFilterVisibility(id) = v2.GetFilterVisibility(id) Then
                            log &= "Filter Visibility - " & f1E.Name & "{Differs{" & v1.GetFilterVisibility(id) & "{" & v2.GetFilterVisibility(id) & "}"
                        End If

                        ' Each shared filter's overrides are compared with returnOnFirst False
                        ' into a fresh string w, so every differing field is collected. w is
                        ' appended only when myCompareOverrideGraphics reports a difference.
                        Dim ogs1 As OverrideGraphicSettings = v1.GetFilterOverrides(id)
                        Dim ogs2 As OverrideGraphicSettings = v2.GetFilterOverrides(id)
                        Dim w As String = ""
                        If Not ogs1.myCompareOverrideGraphics(ogs2, False, w, "Filter Overrides - " & f1E.Name & "{") Then

                            log &= w
                        End If
                    End If
                Next
                ' Second pass: filters that v2 has and v1 lacks are logged in the reverse order,
                ' as "Not Applied{Applied". Filters shared by both views were already handled by
                ' the first pass.
                For Each id As ElementId In f2
                    If Not myContainsElementID(f, id) Then
                        log &= "View Filter Application Differs{" & _
                        ZentaDex.myGetElement(id, Nothing).Name & "{Not Applied{Applied}"
                    End If

                Next
            Else
                ' When the lists are reported as the same, only v1's ids are walked. Here the
                ' visibility entry has no filter name, unlike the entry in the first branch.
                For Each id As ElementId In f
                    Dim f1E As Element = ZentaDex.myGetElement(id, Nothing)
                    If Not v1.GetFilterVisibility(id) = v2.GetFilterVisibility(id) Then
                        log &= "Filter Visibility{Differs{" & v1.GetFilterVisibility(id) & "{" & v2.GetFilterVisibility(id) & "}"
                    End If
                    Dim ogs1 As OverrideGraphicSettings = v1.GetFilterOverrides(id)
                    Dim ogs2 As OverrideGraphicSettings = v2.GetFilterOverrides(id)
                    Dim w As String = ""
                    If Not ogs1.myCompareOverrideGraphics(ogs2, False, w, "Filter Overrides - " & f1E.Name & "{") Then
                        log &= w
                    End If
                Next

            End If
            ' True exactly when this call added nothing to log. For example, a log passed in as
            ' "x{" that comes back unchanged gives True.
            myCompareViewFilters = (log = startLog)

        End Function

        ''' <summary>
        ''' The result starts as True and is cleared by any field that differs. All three fields are
        ''' always checked, so each difference is logged.
        ''' </summary>
        Public Function myCompareViewSketchyLines(ByVal vs1 As ViewDisplaySketchyLines, ByVal vs2 As ViewDisplaySketchyLines, Optional ByRef log As String = "") As Boolean
            myCompareViewSketchyLines = True
            ' Both Nothing counts as equal and only one Nothing counts as different, and neither
            ' case is logged.
            If vs1 Is Nothing And vs2 Is Nothing Then Return True
            If vs1 Is Nothing Or vs2 Is Nothing Then Return False
            If Not vs1.EnableSketchyLines = vs2.EnableSketchyLines Then
                log &= "Sketchy Lines{Enabled{" & vs1.EnableSketchyLines & "{" & vs2.EnableSketchyLines & "}"
                myCompareViewSketchyLines = False
            End If
            ' Extension and Jitter are compared with =, and both values are written into the log
            ' entry.
            If Not vs1.Extension = vs2.Extension Then
                log &= "Sketchy Lines{Extension{" & vs1.Extension & "{" & vs2.Extension & "}"
                myCompareViewSketchyLines = False
            End If
            If Not vs1.Jitter = vs2.Jitter Then
                log &= "Sketchy Lines{Jitter{" & vs1.Jitter & "{" & vs2.Jitter & "}"
                myCompareViewSketchyLines = False
            End If
            myCompareViewSketchyLines = myCompareViewSketchyLines
        End Function

        ''' <summary>
        ''' Parameters are matched by Id rather than by reference, so two FamilyParameter objects
        ''' for the same parameter count as the same.
        ''' </summary>
        <System.Runtime.CompilerServices.Extension()> Public Function myContains(ByVal fpl As List(Of FamilyParameter), ByVal fp As FamilyParameter) As Boolean
            For Each fps As FamilyParameter In fpl
                ' Returns as soon as the first matching Id is found.
                If fps.Id = fp.Id Then Return True
            Next
            Return False
        End Function

        ''' <summary>
        ''' Looks up an import/export settings entry by its Name.
        ''' </summary>
        <System.Runtime.CompilerServices.Extension()> Public Function myContains(ByVal iesList As List(Of impExpSetClass), ByVal name As String) As Boolean
            ' An empty or missing list, or a blank name, returns False before any search is made.
            If iesList Is Nothing OrElse iesList.Count = 0 Then Return False
            If String.IsNullOrWhiteSpace(name) Then Return False
            ' Returns True at the first item whose Name equals name using the = operator.
            For Each ies As impExpSetClass In iesList
                If ies.Name = name Then Return True
            Next
            Return False
        End Function


    End Module
