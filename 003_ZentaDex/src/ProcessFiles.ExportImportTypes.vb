' Reads element types of a Revit document out as comma-separated text, renames text types after
' their formatting, writes table values back onto types, and places walls and door instances.
' exportTypes, buildTextname and importTypes each resolve a class from a type name through
' Utils.getTypebyName and collect its elements. Each sorts text types by name first and appends
' its messages to the shared errlogString. createWall and placeDoor add every level they find to
' the shared levels collection, keyed by elevation, before creating elements.
Imports System.IO
Imports Autodesk.Revit
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports Microsoft.Win32
Imports ZentaDex.ExtensionsModule
Imports Autodesk.Revit.DB.Structure
Imports Autodesk.Revit.DB.Lighting

Partial Public Class ProcessFiles
    Implements IExternalCommand


    ''' <summary>
    ''' Returns a block of rows: a header made of prefix, "Name" and the parameter list of the first
    ''' element, then one prefix,name,values row per element. It returns Nothing when typename is
    ''' empty, does not resolve to a class, or matches no elements; only the last case is logged.
    ''' When localDoc is omitted, the active document in MYactiveDoc is used.
    ''' </summary>
    Private Function exportTypes(ByVal typename As String, Optional ByVal prefix As String = "", Optional ByVal localDoc As Document = Nothing) As String
        If IsNothing(localDoc) Then
            localDoc = MYactiveDoc.doc
        End If
        ' VB compares Nothing as equal to "", so the second test alone already catches a null
        ' name, and Or evaluates both tests.
        If (typename Is Nothing Or typename = "") Then
            Return Nothing
        End If

        Dim collector = New FilteredElementCollector(localDoc)
        Dim mytype As Type = Utils.getTypebyName(typename)
        If mytype Is Nothing Then
            Return Nothing
        End If
        Dim col4 As List(Of Element)
        Dim ennonhosted As IEnumerable(Of Element) = Nothing

        col4 = collector.OfClass(mytype).ToElements()
        ' Text types are reordered by name with CompareStrings, and other classes keep collector
        ' order; col4 is cleared and refilled with the same elements, so the code below works on
        ' one list either way.
        If mytype.Equals(GetType(TextElementType)) Then
            Dim TETlist As List(Of TextElementType) = New List(Of TextElementType)

            For Each ttpe As TextElementType In col4
                TETlist.Add(ttpe)
            Next

            Dim sortedTextTypes = TETlist.OrderBy(Function(a) a.Name.ToString, New CompareStrings)
            col4.Clear()
            For Each tpe As TextElementType In sortedTextTypes
                col4.Add(tpe)
            Next
        ElseIf mytype.Equals(GetType(TextNoteType)) Then
            Dim TEAlist As List(Of TextNoteType) = New List(Of TextNoteType)

            For Each ttpe As TextNoteType In col4
                TEAlist.Add(ttpe)
            Next

            Dim sortedTextTypes = TEAlist.OrderBy(Function(a) a.Name.ToString, New CompareStrings)
            col4.Clear()
            For Each tpe As TextNoteType In sortedTextTypes
                col4.Add(tpe)
            Next
        End If

        If col4.Count = 0 Then
            errlogString = errlogString & errFiller & "No items defined for type: " & typename & vbCrLf
            Return Nothing
        End If

        ' The header comes from the first element only, with the third ListPars argument False, so
        ' value rows line up with it only if every element lists its parameters in the same order.
        Dim isfirstone = True
        Dim retval = ""
        For Each elem As Element In col4
            If isfirstone Then
                retval = Utils.ListPars(elem.Parameters, "", False, True).ToString & vbCrLf
                retval = prefix & ",Name," & retval
                isfirstone = False
            End If

            ' Every element, the first included, adds a value row built with that argument True.
            Dim itempar = Utils.ListPars(elem.Parameters, "", True, True).ToString & vbCrLf

            retval = retval & prefix & "," & elem.Name & "," & itempar

            ' Finds types of the same class whose name and category match this element; the first
            ' match's Id feeds a FamilyInstanceFilter that gathers its placed instances.
            ennonhosted = New FilteredElementCollector(localDoc).OfClass(mytype).Where(Function(x) x.Category IsNot Nothing AndAlso elem.Category IsNot Nothing AndAlso x.Name + " *" + x.Category.Name = elem.Name + " *" + elem.Category.Name)
            Dim ccollect2 = ennonhosted.Select(Function(element) element).ToList

            If ccollect2.Count > 0 Then
                Dim familyId = ccollect2.Item(0).Id
                Dim myfilter As FamilyInstanceFilter
                myfilter = New FamilyInstanceFilter(localDoc, familyId)
                Dim myinstances = New FilteredElementCollector(localDoc).WherePasses(myfilter).ToElements
                ' easy to match, filter against familyInstanceFilter with familyId in Revit.
            End If

        Next
        Return retval
    End Function
    ''' <summary>
    ''' Renames each type of the named class to a label built from size, font, bold, italic, width
    ''' factor and border, in that order. For example, size "2.5 mm", font Arial, Bold 1, Italic 0,
    ''' width factor 0.8 and border 1 give "2.50 mm Arial Bold WF_0.80 Boxed". It returns False only
    ''' for an empty or unknown type name or when no elements match.
    ''' </summary>
    Private Function buildTextname(ByVal typename As String, ByVal localDoc As Document) As Boolean
        If (typename Is Nothing Or typename = "") Then
            Return False
        End If

        Dim collector = New FilteredElementCollector(localDoc)
        Dim mytype As Type = Utils.getTypebyName(typename)
        If mytype Is Nothing Then
            Return False

        End If
        Dim col4 As List(Of Element) = collector.OfClass(mytype).ToElements()


        If mytype.Equals(GetType(TextElementType)) Then
            Dim TETlist As List(Of TextElementType) = New List(Of TextElementType)

            For Each ttpe As TextElementType In col4
                TETlist.Add(ttpe)
            Next

            Dim sortedTextTypes = TETlist.OrderBy(Function(a) a.Name.ToString, New CompareStrings)
            col4.Clear()
            For Each tpe As TextElementType In sortedTextTypes
                col4.Add(tpe)
            Next
        ElseIf mytype.Equals(GetType(TextNoteType)) Then
            Dim TEAlist As List(Of TextNoteType) = New List(Of TextNoteType)

            For Each ttpe As TextNoteType In col4
                TEAlist.Add(ttpe)
            Next

            Dim sortedTextTypes = TEAlist.OrderBy(Function(a) a.Name.ToString, New CompareStrings)
            col4.Clear()
            For Each tpe As TextNoteType In sortedTextTypes
                col4.Add(tpe)
            Next
        End If


        If col4.Count = 0 Then
            errlogString = errlogString & errFiller & "No items found for type: " & typename & vbCrLf
            Return False
        End If

        For Each elem As Element In col4
            ' textSize,Font,Bold,Italic,WF,Border
            Dim mytextFont = Utils.GetSetParVal(elem, "Text Font", "NotSet")
            Dim mytextSize = Utils.GetSetParVal(elem, "Text Size", "NotSet")
            ' Cuts the last three characters (" mm") before parsing, so "2.5 mm" becomes 2.5 and
            ' is written back as "2.50 mm"; a size without "mm" is used as read.
            If mytextSize.Contains("mm") Then
                Dim folddouble As Double = CType(mytextSize.Substring(0, mytextSize.Length - 3), Double)
                mytextSize = String.Format("{0:N2}", folddouble) & " mm"
            End If

            Dim bold_val = Utils.GetSetParVal(elem, "Bold", "NotSet")
            ' Only the exact text "1" counts as set, and anything else, "NotSet" included, leaves
            ' the word out; italic and border follow the same rule.
            If bold_val = "1" Then
                bold_val = " Bold"
            Else
                bold_val = ""
            End If
            Dim italic_val = Utils.GetSetParVal(elem, "Italic", "NotSet")
            If italic_val = "1" Then
                italic_val = " Italic"
            Else
                italic_val = ""
            End If
            Dim WF_val As Double = CDbl(Utils.GetSetParVal(elem, "Width Factor", "NotSet"))
            Dim WF_text As String
            ' A width factor of exactly 1 adds nothing; any other value is added with two
            ' decimals, so 0.75 gives " WF_0.75".
            If WF_val = 1 Then
                WF_text = ""
            Else
                WF_text = " WF_" & FormatNumber(WF_val, 2)
            End If
            Dim show_border = Utils.GetSetParVal(elem, "Show Border", "NotSet")
            If Not show_border = "1" Then
                show_border = ""
            Else
                show_border = " Boxed"
            End If
            Dim newName As String = mytextSize & " " & mytextFont & bold_val & italic_val & WF_text & show_border
            ' Types that already carry the computed name are skipped. A rename that throws is
            ' logged as FAILED, and the loop goes on with the next type.
            If Not elem.Name = newName Then
                Try
                    ' The log strips the "Autodesk.Revit.DB." namespace from the class name so
                    ' entries stay short.
                    errlogString = errlogString & errFiller & "Renaming " & elem.GetType().ToString.Replace("Autodesk.Revit.DB.", "") & ": " & elem.Name & " to " & newName & vbCrLf
                    elem.Name = newName
                Catch ex As Exception
                    errlogString = errlogString & errFiller & "FAILED: Renaming " & elem.GetType().ToString.Replace("Autodesk.Revit.DB.", "") & ": " & elem.Name & " to " & newName & vbCrLf
                End Try

            End If


        Next
        Return True
    End Function

    ''' <summary>
    ''' Applies the fixText table to types of the named class. Row 0 holds parameter names from
    ''' column 2 on. In every row, column 0 is compared with the type name, column 1 gives the
    ''' category scope and the remaining columns give values.
    ''' </summary>
    Private Function importTypes(ByVal typename As String, ByVal localDoc As Document) As Boolean

        If (typename Is Nothing Or typename = "") Then
            Return False
        End If
        Dim collector = New FilteredElementCollector(localDoc)
        Dim mytype As Type = Utils.getTypebyName(typename)
        If mytype Is Nothing Then
            Return False

        End If
        Dim col4 As List(Of Element) = collector.OfClass(mytype).ToElements()
        If mytype.Equals(GetType(TextElementType)) Then
            Dim TETlist As List(Of TextElementType) = New List(Of TextElementType)

            For Each ttpe As TextElementType In col4
                TETlist.Add(ttpe)
            Next

            Dim sortedTextTypes = TETlist.OrderBy(Function(a) a.Name.ToString, New CompareStrings)
            col4.Clear()
            For Each tpe As TextElementType In sortedTextTypes
                col4.Add(tpe)
            Next
        ElseIf mytype.Equals(GetType(TextNoteType)) Then
            Dim TEAlist As List(Of TextNoteType) = New List(Of TextNoteType)

            For Each ttpe As TextNoteType In col4
                TEAlist.Add(ttpe)
            Next

            Dim sortedTextTypes = TEAlist.OrderBy(Function(a) a.Name.ToString, New CompareStrings)
            col4.Clear()
            For Each tpe As TextNoteType In sortedTextTypes
                col4.Add(tpe)
            Next
        End If

        If col4.Count = 0 Then
            errlogString = errlogString & errFiller & "No items found for type: " & typename & vbCrLf
            Return False
        End If

        For Each elem As Element In col4
            For k = 0 To fixText.GetUpperBound(0)
                ' A row applies when its name matches and its scope is "all" or
                ' "multiplecategories" in any case, or equals the category of the family owning
                ' localDoc. And and Or do not short-circuit, so
                ' localDoc.OwnerFamily.FamilyCategory is read for every row of the table, not only
                ' for rows whose name matches.
                If elem.Name = fixText(k, 0) And (fixText(k, 1).ToLower = "all" Or fixText(k, 1) = localDoc.OwnerFamily.FamilyCategory.Name Or fixText(k, 1).ToLower = "multiplecategories") Then
                    ' For each column from 2 on, passes the parameter named in row 0 of that
                    ' column and this row's value to GetSetParVal; for example, fixText(0, 3)
                    ' names the parameter and fixText(k, 3) supplies its value.
                    For i = 2 To fixText.GetUpperBound(1)
                        Utils.GetSetParVal(elem, fixText(0, i), fixText(k, i))
                    Next
                End If
            Next


        Next
        Return True
    End Function


    ''' <summary>
    ''' Collects every level of mdoc.Document and adds each to levels keyed by elevation. It then
    ''' draws a straight wall from p1 to p2 on the level the loop visited last. Missing points
    ''' default to the origin and (10000, 3000, 0).
    ''' </summary>
    Public Sub createWall(ByVal p1 As XYZ, ByVal p2 As XYZ, ByVal levelID As ElementId, ByVal height As Double)
        Dim fecLevels = New ElementClassFilter(GetType(Level))


        Dim cat_collector As FilteredElementCollector = New FilteredElementCollector(mdoc.Document)
        cat_collector.WherePasses(fecLevels)
        Dim listLevels As ICollection(Of Element) = cat_collector.ToElements()

        Dim theLevel As Level = Nothing
        For Each i In listLevels
            Dim CurLevel As Level = CType(i, Level)
            If CurLevel IsNot Nothing Then
                levels.Add(CurLevel.Elevation, CurLevel)
                theLevel = CurLevel
                System.Diagnostics.Debug.WriteLine(CurLevel.Name)
            End If
        Next

        If p1 Is Nothing Then
            p1 = XYZ.Zero
        End If
        If p2 Is Nothing Then
            p2 = New XYZ(10000.0, 3000.0, 0)
        End If

        Dim line As Line = Line.CreateBound(p1, p2)

        ' The final True makes Wall.Create build a structural wall.
        Wall.Create(mdoc.Document, line, theLevel.Id, True)

    End Sub

    ''' <summary>
    ''' Loads the door family from filename into document. Only when LoadFamily reports success does
    ''' it place one instance of each of the family's symbols, hosted in wall, on the active view's
    ''' level.
    ''' </summary>
    Public Sub placeDoor(ByVal filename As String, ByVal wall As Wall, ByVal pts As XYZ, ByVal document As Document)
        Dim fecLevels = New ElementClassFilter(GetType(Level))


        Dim cat_collector As FilteredElementCollector = New FilteredElementCollector(document)
        cat_collector.WherePasses(fecLevels)
        Dim listLevels As ICollection(Of Element) = cat_collector.ToElements()

        Dim theLevel As Level = Nothing
        For Each i In listLevels
            Dim CurLevel As Level = CType(i, Level)
            If CurLevel IsNot Nothing Then
                levels.Add(CurLevel.Elevation, CurLevel)
                theLevel = CurLevel
                System.Diagnostics.Debug.WriteLine(CurLevel.Name)
            End If
        Next

        ' For simplicity, start and end points are hard-coded.

        Dim p1 As XYZ = XYZ.Zero
        Dim p2 As XYZ = New XYZ(10000.0, 3000.0, 0)

        Dim line As Line = Line.CreateBound(p1, p2)

        Dim level As Level

        Dim spacing_x As Double = 0
        Dim spacing_y As Double = 0
        Dim spacing_z As Double = 0
        Dim myDoorFamilyFile As Family = Nothing

        If document.LoadFamily(filename, myDoorFamilyFile) Then

            ' The level comes from the active view's LevelId, not from the levels loop above.
            level = myGetElement(document.ActiveView.LevelId)

            spacing_x = 0
            spacing_y = 0
            spacing_z = 0
            For Each id In myDoorFamilyFile.Symbols
                Dim symbol As FamilySymbol = myGetElement(id)

                ' Instances step 2000 along X from the origin: the first symbol at (0, 0, 0), the
                ' second at (2000, 0, 0), the third at (4000, 0, 0), while Y and Z stay 0.
                Dim p3 As XYZ = New XYZ(spacing_x, spacing_y, spacing_z)
                document.Create.NewFamilyInstance(p3, symbol, wall, level, StructuralType.NonStructural)
                spacing_x = spacing_x + 2000.0
                spacing_y = spacing_y + 0
                spacing_z = spacing_z + 0
            Next

        End If
    End Sub

End Class
